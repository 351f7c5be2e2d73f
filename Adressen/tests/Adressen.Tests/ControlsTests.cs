/*
 * Tests helpers for list views, text boxes and grids. It checks that the list-view comparer sorts
 * the text, size and date columns by their values. It checks that the text-box search manager
 * steps through matches without regard to case and wraps at the end. It checks that the HTML print
 * service builds its table from visible grid data only, either one column per grid column or
 * grouped in compact mode.
 */
using System.Text.RegularExpressions;

namespace Adressen.Tests;

public class ControlsTests
{
    private static ListViewItem Doc(string path, string size, string date) => new([path, size, date]);

    [Theory]
    [InlineData(0, SortOrder.Ascending, "a,b,c,d,x")]
    [InlineData(0, SortOrder.Descending, "x,d,c,b,a")]
    [InlineData(1, SortOrder.Ascending, "x,c,a,d,b")]
    [InlineData(1, SortOrder.Descending, "b,d,a,c,x")]
    [InlineData(2, SortOrder.Ascending, "x,d,a,b,c")]
    [InlineData(2, SortOrder.Descending, "c,b,a,d,x")]
    [InlineData(-1, SortOrder.None, "c,b,a,d,x")] // default: newest first
    public void ListViewItemComparer_SortsTextSizeAndDateByValue(int column, SortOrder order, string expected)
    {
        // Sizes are 900 B, 1536 B, 12288 B and 2202010 B, formatted by Utils.FormatBytes, so
        // ascending by size gives x (empty), c, a, d, b. Comparing the formatted text would not
        // give this order. Dates ascending give x, d, a, b, c; plain string order would put c
        // ("02.01.2025") first.
        var items = new List<ListViewItem>
        {
            Doc("c", Utils.FormatBytes(900), "02.01.2025 10:00"),
            Doc("a", Utils.FormatBytes(1536), "15.12.2024 08:00"),
            Doc("x", "", ""),
            Doc("d", Utils.FormatBytes(12 * 1024), "03.03.2023 09:30"),
            Doc("b", Utils.FormatBytes(2_202_010), "20.12.2024 07:15")
        };
        // The parameterless comparer is expected to give the same order as date descending, with
        // the empty row last.
        var comparer = column < 0 ? new ListViewItemComparer() : new ListViewItemComparer(column, order);

        items.Sort(comparer.Compare);

        Assert.Equal(expected, string.Join(",", items.Select(i => i.Text)));
    }

    [Fact]
    public void TextBoxSearchManager_FindNext_FindsFollowingMatchIgnoringCaseAndWraps()
    {
        // The text holds "beta" at 6, "BETA" at 12 (after "Alpha beta" and CRLF) and "beta" at 23,
        // so four calls from the caret at 0 must visit 6, 12 and 23, then wrap back to 6.
        using var textBox = new TextBox { Multiline = true, Text = "Alpha beta\r\nBETA gamma beta" };
        var manager = new TextBoxSearchManager { SearchTerm = "beta" };
        textBox.Select(0, 0);

        var found = new List<int>();
        for (int i = 0; i < 4; i++)
        {
            manager.FindNext(textBox);
            Assert.Equal(4, textBox.SelectionLength);
            found.Add(textBox.SelectionStart);
        }

        Assert.Equal([6, 12, 23, 6], found);
    }

    private static DataGridView Grid(params string[] columns)
    {
        var dgv = new DataGridView();
        foreach (var name in columns) dgv.Columns.Add(name, name);
        return dgv;
    }

    /// <summary>
    /// Each match is non-greedy, so every element of the given tag in the HTML yields its own inner
    /// text, in document order.
    /// </summary>
    private static List<string> Cells(string html, string tag) =>
        Regex.Matches(html, $"<{tag}>(.*?)</{tag}>").Cast<Match>().Select(m => m.Groups[1].Value).ToList();

    [Fact]
    public void HtmlPrintService_BuildHtml_HoldsOnlyVisibleRowsAndColumns_Escaped()
    {
        using var dgv = Grid("Vorname", "Nachname", "Notizen", "Ort");
        dgv.Columns["Notizen"]!.Visible = false;
        dgv.Rows.Add("Jörg", "<Müller & \"Söhne\">", "geheim", "Köln");
        dgv.Rows.Add("Verborgen", "Zeile", "", "Bonn");
        dgv.Rows.Add("Anna", "Berg", "", "");
        // The hidden Notizen column and the hidden second row must both be absent from the output.
        dgv.Rows[1].Visible = false;

        string html = HtmlPrintService.BuildHtml(dgv, "Adressenliste", compact: false);

        Assert.Equal(["Vorname", "Nachname", "Ort"], Cells(html, "th"));
        // The special characters <, &, " and > in the second cell must come out as HTML entities.
        // The third row's empty Ort must still produce an empty td element.
        Assert.Equal(["Jörg", "&lt;Müller &amp; &quot;Söhne&quot;&gt;", "Köln", "Anna", "Berg", ""], Cells(html, "td"));
        Assert.Contains("<title>Adressenliste</title>", html);
    }

    [Fact]
    public void HtmlPrintService_BuildHtml_Compact_GroupsNameAddressAndCommunication()
    {
        using var dgv = Grid("Id", "Vorname", "Nachname", "Strasse", "PLZ", "Ort", "Telefon1", "Mail1");
        dgv.Rows.Add("7", "Jörg", "Müller", "Hauptstr. 1", "50667", "Köln", "", "j@example.org");

        string html = HtmlPrintService.BuildHtml(dgv, "Adressenliste", compact: true);

        // In compact mode the name, address and communication columns are merged into three
        // headers, while the Id column stays as it is.
        Assert.Equal(["Id", "Name", "Anschrift", "Kommunikation"], Cells(html, "th"));
        // The empty Telefon1 is left out, the mail value is prefixed with its column name, and
        // street and postcode with town are joined by a br element.
        Assert.Equal(["7", "Jörg Müller", "Hauptstr. 1<br>50667 Köln", "Mail1: j@example.org"], Cells(html, "td"));
    }
}

/*
 * Tests the dialogs by driving their controls directly, without showing most of them. A test sets
 * cells, check boxes or list items, then reads the result property or method the main window would
 * use. The CSV import writes a real database that is reopened and checked. The print test runs the
 * print handler on a bitmap, and the birthday dialog is shown modally and closed from its Shown
 * event.
 */
using System.Reflection;
using System.Text;
using Adressen.frm;
using Microsoft.Data.Sqlite;

namespace Adressen.Tests;

public class DialogTests
{
    /// <summary>
    /// Grid rows are found by their Tag, which holds a field or group name, not by their position.
    /// </summary>
    private static DataGridViewRow Row(DataGridView grid, string tag) =>
        grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Tag == tag);

    private static Adresse Address(string? ort = null, string? nachname = null, params string[] groups)
    {
        var address = new Adresse { Ort = ort, Nachname = nachname };
        foreach (var name in groups) address.Gruppen.Add(new Gruppe { Name = name });
        return address;
    }

    private static Adresse Person(string id, string vorname, int year, int month, int day) =>
        new() { Id = int.Parse(id), Vorname = vorname, Geburtstag = new DateOnly(year, month, day) };

    [Fact]
    public void ImportCsv_ReadsTheExportFormat_WithGroupsAndBirthday_IntoANewDatabase()
    {
        string dir = Path.Combine(Path.GetTempPath(), "adressen-import-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        try
        {
            // Written as "Exportieren…" writes: UTF-8 with BOM, ";" separated, every value quoted, "" escaped.
            string csv = Path.Combine(dir, "Adressen_Export.csv");
            // The Notizen value shows the export escaping: a ";", doubled quotes and a line break,
            // all inside one quoted field.
            File.WriteAllText(csv,
                "Vorname;Nachname;Notizen;Geburtstag;Erinnerung;Gruppen\r\n" +
                "\"Jürgen\";\"Müller\";\"sagt \"\"Hallo\"\";\r\nzweite Zeile\";\"06.03.1995\";\"False\";\"Familie, Verein\"\r\n" +
                "\"Anna\";\"Schmidt\";\"\";\"\";\"True\";\"Verein\"\r\n", Encoding.UTF8);
            string db = Path.Combine(dir, "Import.adb");
            // The field list includes Id even though the CSV has no Id column.
            var fields = new List<string> { "Id", "Vorname", "Nachname", "Notizen", "Geburtstag", "Erinnerung", "Gruppen" };

            using (var form = new FrmImportCsv(fields, null))
            {
                form.LoadFile(csv);
                // Import returns the number of imported rows, and with newDatabase set the target
                // file is created.
                Assert.Equal(2, form.Import(db, newDatabase: true));
                Assert.Equal(db, form.TargetDatabasePath);
            }

            using (var context = new AdressenDbContext(db))
            {
                var addresses = context.Adressen.Local.OrderBy(a => a.Vorname).ToList();
                Assert.Equal(["Anna", "Jürgen"], addresses.Select(a => a.Vorname));
                var juergen = addresses[1];
                Assert.Equal("Müller", juergen.Nachname);
                Assert.Equal("sagt \"Hallo\";\r\nzweite Zeile", juergen.Notizen);
                Assert.Equal(new DateOnly(1995, 3, 6), juergen.Geburtstag);
                Assert.False(juergen.Erinnerung);
                // The CSV Gruppen cell "Familie, Verein" is split at the comma and the names are
                // trimmed.
                Assert.Equal(["Familie", "Verein"], juergen.Gruppen.Select(g => g.Name).OrderBy(n => n));
                Assert.Null(addresses[0].Geburtstag);
                Assert.Equal(["Verein"], addresses[0].Gruppen.Select(g => g.Name));
                // "Verein" occurs in both rows but is stored as a single group, so there are two
                // groups in total.
                Assert.Equal(2, context.Gruppen.Local.Count);
            }
            using var connection = new SqliteConnection($"Data Source={db}");
            connection.Open();
            using var command = connection.CreateCommand();
            command.CommandText = "PRAGMA user_version";
            // The raw connection checks that the imported file carries version 5, the value a new
            // database gets.
            Assert.Equal(5L, command.ExecuteScalar());
        }
        finally
        {
            // Pools are cleared so the database file is not held open when the folder is deleted.
            SqliteConnection.ClearAllPools();
            Directory.Delete(dir, true);
        }
    }

    [Fact]
    public void GroupsEdit_ReturnsRenamesAndDeletions_AndKeepsTheStar()
    {
        // Column 0 holds the editable name and column 2 the delete flag; the numbers in the
        // dictionary are not used by the assertions.
        using var form = new FrmGroupsEdit(new Dictionary<string, int> { ["★"] = 1, ["Familie"] = 2, ["Alt"] = 0, ["Verein"] = 3 });
        var grid = form.groupsDataGridView;
        Row(grid, "Familie").Cells[0].Value = " Verwandte ";
        Row(grid, "Alt").Cells[2].Value = true;
        Row(grid, "★").Cells[0].Value = "Stern";
        Row(grid, "★").Cells[2].Value = true;

        var map = form.GroupNameMap;

        // Every original group appears in the map once. A rename maps to the trimmed new name, a
        // deletion to the empty string, and an untouched group to itself.
        Assert.Equal(4, map.Count);
        Assert.Equal("Verwandte", map["Familie"]);
        Assert.Equal(string.Empty, map["Alt"]);
        Assert.Equal("Verein", map["Verein"]);
        // The ★ row's rename and delete flag are both ignored.
        Assert.Equal("★", map["★"]);
    }

    [Fact]
    public void GroupFilter_IncludesAndExcludes_AndAGroupIsNeverInBothSets()
    {
        using var form = new FrmGroupFilter(new SortedSet<string> { "Arbeit", "Familie", "Verein" }, false, "dark");
        form.includeListBox.SetItemChecked(0, true);   // Arbeit
        form.includeListBox.SetItemChecked(1, true);   // Familie
        form.excludeListBox.SetItemChecked(2, true);   // Verein
        // Checking a group in the exclude list takes it out of the include list, so a group never
        // ends up in both sets.
        form.excludeListBox.SetItemChecked(0, true);   // Arbeit moves to the excluded groups

        var filter = new GroupFilter { included = form.IncludedGroups, excluded = form.ExcludedGroups };

        Assert.Equal(["Familie"], filter.included);
        Assert.True(filter.AddressPassesFilter(Address(groups: "Familie")));
        Assert.False(filter.AddressPassesFilter(Address(groups: ["Familie", "Verein"])));
        Assert.False(filter.AddressPassesFilter(Address(groups: ["Familie", "Arbeit"])));
        // With Familie required, an address without groups fails, as does any address that also
        // has Verein or Arbeit.
        Assert.False(filter.AddressPassesFilter(Address()));
        Assert.False(form.RefineExistingFilter);
    }

    [Fact]
    public void AdvSearch_BuildsCriteriaThatIncludeAndExclude_AndRestoresThem()
    {
        AdvancedSearchCriteria criteria;
        using (var form = new FrmAdvSearch("blue", true))
        {
            // Cell 1 holds the search text and cell 2 the negate flag of each field row.
            Row(form.criteriaDataGridView, "Ort").Cells[1].Value = "berlin";
            Row(form.criteriaDataGridView, "Nachname").Cells[1].Value = "Meier";
            Row(form.criteriaDataGridView, "Nachname").Cells[2].Value = true;
            criteria = form.BuildCriteria();
        }
        var matches = criteria.BuildAdressePredicate();
        // "berlin" matches "Berlin", so matching ignores case. The negated Nachname condition
        // excludes "Meier".
        Assert.True(matches(Address("Berlin", "Schulz")));
        Assert.False(matches(Address("Berlin", "Meier")));
        Assert.False(matches(Address("Hamburg", "Schulz")));

        using var again = new FrmAdvSearch(null, false);
        again.ApplyCriteria(criteria);
        // Feeding the criteria into a new dialog and building them again must give equal
        // conditions, element by element.
        Assert.Equal(criteria.Conditions, again.BuildCriteria().Conditions);
        Assert.False(again.RefineSearch);
    }

    [Fact]
    public void CopyScheme_FillsTheFields_AndLeavesOutLinesWhoseFieldsAreEmpty()
    {
        // The "\v" in ANSCHRIFT is an inner line break, and Telefon1 is empty on purpose.
        var bookmarks = new Dictionary<string, string> { ["ANSCHRIFT"] = "Max Muster\vWeg 1\v01234 Ort", ["Telefon1"] = "", ["Mail1"] = "m@x.de" };

        string text = FrmCopyScheme.Expand("{ANSCHRIFT}\r\nTelefon: {Telefon1}\r\nE-Mail: {Mail1}\r\nGruß {Unbekannt}", bookmarks);

        // The vertical tabs become separate lines, and the line with the empty Telefon1 is
        // dropped. The unknown placeholder stays as literal text, and lines are joined with
        // Environment.NewLine.
        Assert.Equal(string.Join(Environment.NewLine, "Max Muster", "Weg 1", "01234 Ort", "E-Mail: m@x.de", "Gruß {Unbekannt}"), text);
    }

    [Fact]
    public void Print_CardAndEnvelope_DrawTheirTextAtThePlaceInPoints()
    {
        // No printer here. Mono draws text on a bitmap as on its printing Graphics: one unit a device unit, whatever
        // PageUnit says; a printed page's device unit is the point. Title 1 inch from the corner, recipient 110 mm.
        static int FirstInkRightOf(Form form, Size page, Rectangle margins, int fromX)
        {
            // The private PrintPage handler is called through reflection with a Graphics on a
            // white bitmap. Then the first column from fromX holding a pixel darker than half
            // brightness is returned, or -1 if there is none.
            using var bitmap = new Bitmap(page.Width, page.Height);
            using (var g = Graphics.FromImage(bitmap))
            {
                g.Clear(Color.White);
                form.GetType().GetMethod("PrintDocument_PrintPage", BindingFlags.Instance | BindingFlags.NonPublic)!
                    .Invoke(form, [null, new System.Drawing.Printing.PrintPageEventArgs(g, margins, new Rectangle(Point.Empty, page), null!)]);
            }
            for (int x = fromX; x < page.Width; x++)
                for (int y = 0; y < page.Height; y++)
                    if (bitmap.GetPixel(x, y).GetBrightness() < 0.5F) return x;
            return -1;
        }

        using var card = new FrmSinglePrintPreview(600) { AddressData = new() { Title = "T" } };
        // The page is A4 in points (595 × 842). 72 points make one inch, so the title's first ink
        // lies between 72 and 74, whatever the 100-point margins say.
        Assert.InRange(FirstInkRightOf(card, new Size(595, 842), new Rectangle(100, 100, 627, 969), 0), 72, 74);
        using var envelope = new FrmPrintSetting(new AppSettings(), new() { ["ANSCHRIFT"] = "Herrn Max Muster\vWeg 1" });
        // On a 624 × 312 page, 110 mm is 110 / 25.4 × 72 ≈ 311.8 points, hence 312 to 314. The
        // scan starts at 200 so ink further left is not counted.
        Assert.InRange(FirstInkRightOf(envelope, new Size(624, 312), Rectangle.Empty, 200), 312, 314);
    }

    [Theory]
    [InlineData(1)]
    [InlineData(-1)]
    public void Birthdays_ReturnsTheChosenIndex_OrMinusOneForNone(int chosen)
    {
        var list = Utils.CalculateUpcomingBirthdays(
            [Person("1", "Anna", 1996, 5, 4), Person("2", "Bert", 1985, 5, 6), Person("3", "Cora", 2001, 5, 3)], 3, 14, new DateOnly(2026, 5, 4));
        using var form = new FrmBirthdays(new AppSettings(), list, true);
        // The handler runs once the modal dialog is visible. It sets the selection, or clears it
        // for -1, and presses the accept button so that ShowDialog returns.
        form.Shown += (_, _) =>
        {
            form.birthdaysListView.SelectedItems.Clear();
            if (chosen >= 0) form.birthdaysListView.Items[chosen].Selected = true;
            ((Button)form.AcceptButton).PerformClick();
        };

        Assert.Equal(DialogResult.OK, form.ShowDialog());
        // SelectionIndex must report the selected item's index, or -1 when nothing is selected.
        Assert.Equal(chosen, form.SelectionIndex);
    }
}

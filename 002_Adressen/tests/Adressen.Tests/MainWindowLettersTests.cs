using System.Reflection;
using Newtonsoft.Json.Linq;

namespace Adressen.Tests;

/// <summary>Letters through the main window: Word/Writer transfer, mail merge, bookmark help, envelope.</summary>
public sealed class MainWindowLettersTests : IDisposable
{
    private readonly string _folder = Path.Combine(Path.GetTempPath(), "adr-letters-" + Guid.NewGuid().ToString("N"));
    private readonly string _wordFile;

    public MainWindowLettersTests()
    {
        Directory.CreateDirectory(_folder);
        _wordFile = Path.Combine(_folder, "word.json");
        Environment.SetEnvironmentVariable("ADRESSEN_WORD_STANDIN", _wordFile);
    }

    public void Dispose()
    {
        Environment.SetEnvironmentVariable("ADRESSEN_WORD_STANDIN", null);
        try { Directory.Delete(_folder, true); } catch { }
    }

    private static MainWindow Open(bool? word, string extra = "")
    {
        string choice = word == null ? "" : $",\"WordProcessorProgram\":{word.Value.ToString().ToLowerInvariant()}";
        var w = new MainWindow(settingsJson: "{\"UpdateIndex\":3" + choice + extra + "}");
        w.OpenNewDatabase();
        return w;
    }

    private static void WaitFor(Func<bool> done, int ms = 10000)
    {
        var until = DateTime.Now.AddMilliseconds(ms);
        while (!done() && DateTime.Now < until) MainWindow.Pump(20);
    }

    // The address block of the new database's sample record, lines separated by Word's line break.
    private const string Anschrift = "Herrn Dr. Max Mustermann\vLanger Weg 144\v01234 Entenhausen";

    private JObject WordDocument(int index = 0) => (JObject)JObject.Parse(File.ReadAllText(_wordFile))["Documents"]![index]!;

    [Fact]
    public void CtrlW_WithWord_FillsTheBookmarksOfTheActiveDocument()
    {
        File.WriteAllText(_wordFile, """{"Documents":[{"FullName":"Brief.docx","Bookmarks":{"ANSCHRIFT":"","Nachname":"","Eigene":"bleibt"}}]}""");
        using var w = Open(word: true);

        w.Click("WordTSButton_Click");

        JObject bookmarks = (JObject)WordDocument()["Bookmarks"]!;
        Assert.Equal("Mustermann", (string?)bookmarks["Nachname"]);
        Assert.Equal(Anschrift, (string?)bookmarks["ANSCHRIFT"]);
        Assert.Equal("bleibt", (string?)bookmarks["Eigene"]);
    }

    [Fact]
    public void Serienbrief_WithWord_AttachesTheCsvOfTheShownAddresses()
    {
        File.WriteAllText(_wordFile, """{"Documents":[]}""");
        using var w = Open(word: true);
        w.Answer("Cancel", "Weiter");

        w.Click("SerienbriefToolStripMenuItem_Click");
        WaitFor(() => File.ReadAllText(_wordFile).Contains("MailMergeDataSource\": \""));

        string csv = (string)WordDocument()["MailMergeDataSource"]!;
        Assert.Equal("Adressen.csv", Path.GetFileName(csv));
        string[] lines = File.ReadAllLines(csv);
        Assert.Equal(2, lines.Length);
        Assert.Contains("\"Mustermann\"", lines[1]);
    }

    [Fact]
    public void WordHelp_F11_NamesTheBookmarks()
    {
        using var w = Open(word: null);

        w.Click("WordHelpToolStripMenuItem_Click");

        Assert.Contains(w.DialogTexts, t => t.Contains("ANSCHRIFT") && t.Contains("Grussformel"));
    }

    [Fact]
    public void Envelope_OpensWithTheRecipientAndClosesWhenCancelled()
    {
        using var w = Open(word: null);
        string? recipient = null;
        // The harness would answer the dialog before it is read: its timer pauses meanwhile.
        var answerTimer = (System.Windows.Forms.Timer)typeof(MainWindow).GetField("_answerTimer", BindingFlags.Instance | BindingFlags.NonPublic)!.GetValue(w)!;
        answerTimer.Stop();
        using var read = new System.Windows.Forms.Timer { Interval = 50 };
        read.Tick += (_, _) =>
        {
            if (Application.OpenForms.OfType<Adressen.frm.FrmPrintSetting>().FirstOrDefault(f => f.Visible) is not { } form) return;
            recipient = form.Controls.Find("recipientTextBox", true).Single().Text;
            ((Button)form.Controls.Find("cancelButton", true).Single()).PerformClick();
        };
        read.Start();

        w.Click("EnvelopeTSButton_Click");
        read.Stop();
        answerTimer.Start();

        Assert.Equal(Anschrift.Replace("\v", Environment.NewLine), recipient);
        Assert.Empty(Application.OpenForms.OfType<Adressen.frm.FrmPrintSetting>());
    }
}

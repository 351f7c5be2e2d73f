/*
 * Drives the letter features of the main window end to end. Each test writes the JSON document
 * state that the program is pointed at through ADRESSEN_WORD_STANDIN or ADRESSEN_UNO_STANDIN. It
 * then opens a window on a fresh database whose only record is the sample address and triggers a
 * handler by name. Finally it reads back the JSON file, the written CSV and base files, or the
 * dialog texts the harness collected. LibreOfficeInstallPath registers an install folder for the
 * tests that need one, in a registry a module initializer keeps apart for this run. Environment
 * variables are process-wide, so each test clears what it set in Dispose or in a finally block.
 */
using System.Reflection;
using Newtonsoft.Json.Linq;

namespace Adressen.Tests;

/// <summary>Letters through the main window: Word/Writer transfer, mail merge, bookmark help, envelope.</summary>
public sealed class MainWindowLettersTests : IDisposable
{
    /// <summary>
    /// xunit makes a new instance for every test, so each test gets its own folder and its own
    /// word.json.
    /// </summary>
    private readonly string _folder = Path.Combine(Path.GetTempPath(), "adr-letters-" + Guid.NewGuid().ToString("N"));
    private readonly string _wordFile;

    public MainWindowLettersTests()
    {
        Directory.CreateDirectory(_folder);
        _wordFile = Path.Combine(_folder, "word.json");
        // Set before any window opens. Dispose sets it back to null because the variable is shared
        // by the whole process.
        Environment.SetEnvironmentVariable("ADRESSEN_WORD_STANDIN", _wordFile);
    }

    public void Dispose()
    {
        Environment.SetEnvironmentVariable("ADRESSEN_WORD_STANDIN", null);
        // Cleanup is best effort: a file still held open would throw, and a failed delete must not
        // fail the test.
        try { Directory.Delete(_folder, true); } catch { }
    }

    /// <summary>
    /// A null choice leaves WordProcessorProgram out of the settings; true or false writes it as a
    /// JSON boolean, e.g. word: true gives {"UpdateIndex":3,"WordProcessorProgram":true}.
    /// </summary>
    private static MainWindow Open(bool? word)
    {
        string choice = word == null ? "" : $",\"WordProcessorProgram\":{word.Value.ToString().ToLowerInvariant()}";
        var w = new MainWindow(settingsJson: "{\"UpdateIndex\":3" + choice + "}");
        w.OpenNewDatabase();
        return w;
    }

    /// <summary>
    /// Pumps in 20 ms steps until done holds or ms have passed, without failing on a timeout, so
    /// the assertions that follow report what did not happen.
    /// </summary>
    private static void WaitFor(Func<bool> done, int ms = 10000)
    {
        var until = DateTime.Now.AddMilliseconds(ms);
        while (!done() && DateTime.Now < until) MainWindow.Pump(20);
    }

    // The address block of the new database's sample record, lines separated by Word's line break.
    private const string Anschrift = "Herrn Dr. Max Mustermann\vLanger Weg 144\v01234 Entenhausen";

    /// <summary>
    /// Reads the file afresh on each call and returns the first entry of Documents, so it sees what
    /// the program last wrote.
    /// </summary>
    private JObject WordDocument() => (JObject)JObject.Parse(File.ReadAllText(_wordFile))["Documents"]![0]!;

    [Fact]
    public void CtrlW_WithWord_FillsTheBookmarksOfTheActiveDocument()
    {
        // The active document has ANSCHRIFT and Nachname empty, plus Eigene, which the test
        // expects the transfer to leave as it is.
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
        // An empty Documents list means no document is open, so the merge has to work with a new
        // one.
        File.WriteAllText(_wordFile, """{"Documents":[]}""");
        using var w = Open(word: true);
        w.Answer("Cancel", "Weiter"); // no main document chosen: a new one

        w.Click("SerienbriefToolStripMenuItem_Click");
        // The merge goes on after the click returns; this waits until the key appears with a
        // string value, in the spacing the program writes.
        WaitFor(() => File.ReadAllText(_wordFile).Contains("MailMergeDataSource\": \""));

        string csv = (string)WordDocument()["MailMergeDataSource"]!;
        Assert.Equal("Adressen.csv", Path.GetFileName(csv));
        string[] lines = File.ReadAllLines(csv);
        // One header line plus one line for the single address of the new database.
        Assert.Equal(2, lines.Length);
        Assert.Contains("\"Mustermann\"", lines[1]);
    }

    [Fact]
    public void Serienbrief_WithLibreOffice_WritesTheBaseFileBesideTheCsv()
    {
        // Registers _folder as the install path for this test only; Dispose removes the key again.
        using var office = new LibreOfficeInstallPath(_folder);
        using var w = Open(word: null);
        // Answers are used in dialog order: LibreOffice for the first dialog, Schließen for the
        // message about the saved base file.
        w.Answer("LibreOffice", "Schließen");
        // Two seconds back, so a coarse file time stamp written right at the start still counts as
        // later.
        DateTime start = DateTime.UtcNow.AddSeconds(-2);

        w.Click("SerienbriefToolStripMenuItem_Click");
        // Both dialogs answered means the merge has reached its final message.
        WaitFor(() => w.DialogTexts.Count == 2);

        // A fixed folder under the temp directory, the same for every run, so the write-time check
        // below tells this run's file apart.
        string odb = Path.Combine(Path.GetTempPath(), "Adressen_Serienbrief", "Serienbrief.odb");
        Assert.Contains(w.DialogTexts, t => t.Contains("1 Adressen wurden in der Datenbankdatei gespeichert:\n" + odb));
        Assert.Contains("\"Mustermann\"", File.ReadAllText(Path.Combine(Path.GetDirectoryName(odb)!, "Adressen.csv")));
        Assert.True(File.GetLastWriteTimeUtc(odb) > start);
    }

    [Fact]
    public void CtrlW_WithLibreOffice_RunsLibreHelperOnTheOpenWriterDocument()
    {
        string writerFile = Path.Combine(_folder, "writer.json");
        // The open Writer document as JSON, with a title, a window handle and two empty bookmarks.
        File.WriteAllText(writerFile, """{"Title":"Brief.odt","WindowHandle":4242,"Bookmarks":{"ANSCHRIFT":"","Nachname":""}}""");
        Environment.SetEnvironmentVariable("ADRESSEN_UNO_STANDIN", writerFile);
        using var office = new LibreOfficeInstallPath(_folder);
        using var w = Open(word: false);
        // The program as built, with LibreHelper\LibreOffice.exe beside it (the test host runs elsewhere).
        FieldInfo appPath = typeof(FrmAdressen).GetField("appPath", BindingFlags.Static | BindingFlags.NonPublic)!;
        object hostPath = appPath.GetValue(null)!;
        // Removing the test project segment turns, for example,
        // …/Adressen/tests/Adressen.Tests/bin/Debug/ into …/Adressen/bin/Debug/, the program's own
        // output folder.
        appPath.SetValue(null, Path.Combine(AppContext.BaseDirectory.Replace(Path.Combine("tests", "Adressen.Tests") + "/", ""), "Adressen.exe"));
        try
        {
            w.Click("WordTSButton_Click");
            // Allows 30 s because the helper runs as a separate program; the surname appearing in
            // the file marks the end of its work.
            WaitFor(() => File.ReadAllText(writerFile).Contains("Mustermann"), 30000);
        }
        finally
        {
            // appPath is static, so it is restored in finally; otherwise later windows in the
            // process would see the changed path.
            appPath.SetValue(null, hostPath);
            Environment.SetEnvironmentVariable("ADRESSEN_UNO_STANDIN", null);
        }

        Assert.Empty(w.DialogTexts);
        // Writer receives the address block with plain line feeds where Word receives vertical
        // tabs.
        Assert.Equal(Anschrift.Replace('\v', '\n'), (string?)JObject.Parse(File.ReadAllText(writerFile))["Bookmarks"]!["ANSCHRIFT"]);
    }

    [Fact]
    public void CtrlW_WithLibreOfficeNotInstalled_SaysSo()
    {
        // No LibreOfficeInstallPath here, so no install path is registered.
        using var w = Open(word: false);

        w.Click("WordTSButton_Click");

        // The harness joins each dialog's label texts with " | "; here there are two labels.
        Assert.Equal(["LibreOffice fehlt | LibreOffice Writer wurde nicht gefunden. Bitte installiere es."], w.DialogTexts);
    }

    [Fact]
    public void WordHelp_F11_NamesTheBookmarksAndOpensTheSettings()
    {
        using var w = Open(word: null);
        w.Answer("Einstellungen", "Abbrechen");

        // F11 is sent through ProcessCmdKey with an empty Message, since only the key value
        // matters to the call.
        w.Call("ProcessCmdKey", new Message(), Keys.F11);
        WaitFor(() => w.DialogTexts.Count == 2);

        Assert.Contains("ANSCHRIFT", w.DialogTexts[0]);
        Assert.Contains("Grussformel", w.DialogTexts[0]);
        Assert.Contains("Farbschema", w.DialogTexts[1]);
        // The second dialog, answered with Abbrechen, names Farbschema; afterwards no
        // FrmProgSettings window is left open.
        Assert.Empty(Application.OpenForms.OfType<Adressen.frm.FrmProgSettings>());
    }

    [Fact]
    public void Envelope_OpensWithTheRecipientAndClosesWhenCancelled()
    {
        using var w = Open(word: null);
        string? recipient = null;
        // The harness would answer the dialog before it is read: its timer pauses meanwhile.
        var answerTimer = (System.Windows.Forms.Timer)typeof(MainWindow).GetField("_answerTimer", BindingFlags.Instance | BindingFlags.NonPublic)!.GetValue(w)!;
        answerTimer.Stop();
        // A second timer on the same thread reads the recipient box once the print settings form
        // is visible, then clicks its cancel button; ticks before that do nothing.
        using var read = new System.Windows.Forms.Timer { Interval = 50 };
        read.Tick += (_, _) =>
        {
            if (Application.OpenForms.OfType<Adressen.frm.FrmPrintSetting>().FirstOrDefault(f => f.Visible) is not { } form) return;
            recipient = form.Controls.Find("recipientTextBox", true).Single().Text;
            ((Button)form.Controls.Find("cancelButton", true).Single()).PerformClick();
        };
        read.Start();

        // The timers go on ticking while the handler runs, which lets the read timer close the
        // form before Click returns.
        w.Click("EnvelopeTSButton_Click");
        read.Stop();
        answerTimer.Start();

        // The text box shows the address block with Environment.NewLine between lines.
        Assert.Equal(Anschrift.Replace("\v", Environment.NewLine), recipient);
        Assert.Empty(Application.OpenForms.OfType<Adressen.frm.FrmPrintSetting>());
    }
}

/// <summary>
/// LibreOffice's install path in the registry, as its setup writes it. Mono keeps the registry in files that
/// every process of the machine shares; this test run gets its own (set before the registry's first use).
/// </summary>
internal sealed class LibreOfficeInstallPath : IDisposable
{
    /// <summary>
    /// Runs when the test assembly loads, before any test touches the registry, so all registry use
    /// in this run goes to a folder beside the test binaries.
    /// </summary>
    [System.Runtime.CompilerServices.ModuleInitializer]
    internal static void UseOwnRegistry() => Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(AppContext.BaseDirectory, "registry"));

    public LibreOfficeInstallPath(string folder)
    {
        using var key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@"SOFTWARE\LibreOffice\UNO\InstallPath");
        // A null name sets the key's default value, which holds the folder.
        key.SetValue(null, folder);
    }

    /// <summary>
    /// Deletes the whole LibreOffice key, so a later test sees no installation.
    /// </summary>
    public void Dispose() => Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\LibreOffice");
}

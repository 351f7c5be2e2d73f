/*
 * Tests letter filling and mail-merge setup without a running word processor. WordManager works on
 * a JSON file whose path the tests put into ADRESSEN_WORD_STANDIN: each test writes a document
 * with bookmarks there beforehand and reads the changed file back afterwards.
 * MailMergeManager.WriteOdb is checked by opening the zip it writes and inspecting its XML. The
 * helper executable is run as a separate process whose document file is named by
 * ADRESSEN_UNO_STANDIN. Each test instance gets its own temp folder and sets the variable in its
 * constructor; Dispose clears the variable and deletes the folder.
 */
using System.Diagnostics;
using System.IO.Compression;
using System.Xml.Linq;
using Newtonsoft.Json.Linq;

namespace Adressen.Tests;

public sealed class LettersTests : IDisposable
{
    private readonly string _folder = Path.Combine(Path.GetTempPath(), "LettersTests-" + Guid.NewGuid().ToString("N"));
    private readonly string _wordFile;

    public LettersTests()
    {
        Directory.CreateDirectory(_folder);
        _wordFile = Path.Combine(_folder, "word.json");
        Environment.SetEnvironmentVariable("ADRESSEN_WORD_STANDIN", _wordFile);
    }

    public void Dispose()
    {
        Environment.SetEnvironmentVariable("ADRESSEN_WORD_STANDIN", null);
        Directory.Delete(_folder, true);
    }

    // The keys FillWordProcessingDictionary (FrmAdressen.TextProcessing.cs) fills, with the texts of one address.
    private static Dictionary<string, string> Bookmarks()
    {
        string[] keys = ["NAMEN", "EMPFAENGER", "ANSCHRIFT", "Anrede", "Praefix", "Vorname", "Zwischenname", "Nickname", "Nachname",
            "Suffix", "Unternehmen", "Position", "Adresse", "PLZ", "Ort", "Postfach", "Land", "Betreff", "Grussformel", "Schlussformel",
            "Geburtstag", "Mail1", "Mail2", "Telefon1", "Telefon2", "Mobil", "Fax", "Internet"];
        // Every key starts empty and only NAMEN, ANSCHRIFT and Ort get text: NAMEN has embedded
        // quotes to test escaping, and ANSCHRIFT uses \v as its line separator, which the helper
        // test expects to arrive as \n.
        Dictionary<string, string> bookmarks = keys.ToDictionary(key => key, _ => string.Empty);
        bookmarks["NAMEN"] = "Jürgen \"Jo\" Müller";
        bookmarks["ANSCHRIFT"] = "Herrn Jürgen Müller\vHauptstraße 1\v50667 Köln";
        bookmarks["Ort"] = "Köln";
        return bookmarks;
    }

    /// <summary>
    /// The first entry of the Documents array in the JSON file, read again after the call under
    /// test.
    /// </summary>
    private JObject WordDocument() => (JObject)JObject.Parse(File.ReadAllText(_wordFile))["Documents"]![0]!;

    [Fact]
    public void TransferDataToActiveDocument_FillsBookmarksOfTheActiveDocumentAndLeavesUnknownOnes()
    {
        File.WriteAllText(_wordFile, """{"Documents":[{"FullName":"Brief.docx","Bookmarks":{"ANSCHRIFT":"","Ort":"alt","Eigene":"bleibt"}}]}""");

        Assert.True(WordManager.IsWordInstalled);
        // The call returns false here, where matching bookmarks exist; the next test gets true
        // when none match and the settings button is clicked.
        Assert.False(WordManager.TransferDataToActiveDocument(Bookmarks(), IntPtr.Zero));

        JObject bookmarks = (JObject)WordDocument()["Bookmarks"]!;
        // There are still three bookmarks: keys with no bookmark in the document add none, and the
        // unknown Eigene keeps its text.
        Assert.Equal(3, bookmarks.Count);
        Assert.Equal("Herrn Jürgen Müller\vHauptstraße 1\v50667 Köln", (string?)bookmarks["ANSCHRIFT"]);
        Assert.Equal("Köln", (string?)bookmarks["Ort"]);
        Assert.Equal("bleibt", (string?)bookmarks["Eigene"]);
    }

    [Fact]
    public void TransferDataToActiveDocument_WithoutAMatchingBookmarkOffersTheSettings()
    {
        File.WriteAllText(_wordFile, """{"Documents":[{"FullName":"Brief.docx","Bookmarks":{"Eigene":"bleibt"}}]}""");
        string? shown = null;
        // Declared first so that the lambda can remove itself from Application.Idle once it has
        // found the dialog.
        EventHandler answer = null!;
        answer = (_, _) =>
        {
            // Idle is raised inside the modal loop of the dialog the call shows; until a form with
            // the settings button is open, the handler just returns.
            if (Application.OpenForms.Cast<Form>().SelectMany(Controls).OfType<Button>().FirstOrDefault(b => b.Text == "&Einstellungen…") is not Button settings) return;
            Application.Idle -= answer;
            // Records the first text in the dialog that names the document, then clicks the
            // button.
            shown = settings.FindForm()!.Controls.Cast<Control>().SelectMany(Controls).Select(c => c.Text).FirstOrDefault(t => t.Contains("Brief.docx"));
            settings.PerformClick();
        };
        Application.Idle += answer;

        Assert.True(WordManager.TransferDataToActiveDocument(Bookmarks(), IntPtr.Zero));
        Assert.Equal("»Brief.docx« enthält keine passende Textmarke", shown);
        Assert.Equal("bleibt", (string?)WordDocument()["Bookmarks"]!["Eigene"]);
    }

    /// <summary>
    /// Flattens a control tree depth-first, with each control placed before its children.
    /// </summary>
    private static IEnumerable<Control> Controls(Control control) => control.Controls.Cast<Control>().SelectMany(Controls).Prepend(control);

    [Theory]
    [InlineData("Brief.docx", "FullName")]
    [InlineData("Vorlage.dotx", "Template")]
    public void ConnectMailMergeDataSource_AttachesTheCsvToTheMainDocument(string template, string field)
    {
        string templatePath = Path.Combine(_folder, template);
        string csvPath = Path.Combine(_folder, "Adressen.csv");

        WordManager.ConnectMailMergeDataSource(templatePath, csvPath, IntPtr.Zero);

        JObject document = WordDocument();
        // A .docx path is expected under FullName and a .dotx path under Template.
        Assert.Equal(templatePath, (string?)document[field]);
        Assert.Equal(csvPath, (string?)document["MailMergeDataSource"]);
        Assert.Equal(0, (int)document["MainDocumentType"]!);
    }

    [Fact]
    public void WriteOdb_WritesABaseFileWhoseTextDataSourceIsTheFolder()
    {
        string odbPath = Path.Combine(_folder, "Serienbrief.odb");

        MailMergeManager.WriteOdb(odbPath, _folder);

        using ZipArchive zip = new(File.OpenRead(odbPath));
        // The mimetype entry must be the first entry in the archive, as ODF packages require.
        ZipArchiveEntry mimetype = zip.Entries[0];
        Assert.Equal("mimetype", mimetype.FullName);
        using (StreamReader reader = new(mimetype.Open())) Assert.Equal("application/vnd.oasis.opendocument.base", reader.ReadToEnd());
        XNamespace db = "urn:oasis:names:tc:opendocument:xmlns:database:1.0";
        XDocument content = XDocument.Load(zip.GetEntry("content.xml")!.Open());
        XElement source = content.Descendants(db + "file-based-database").Single();
        Assert.Equal(new Uri(_folder + Path.DirectorySeparatorChar).AbsoluteUri, (string?)source.Attribute(XName.Get("href", "http://www.w3.org/1999/xlink")));
        Assert.Equal("text/csv", (string?)source.Attribute(db + "media-type"));
        Assert.Equal(";", (string?)content.Descendants(db + "delimiter").Single().Attribute(db + "field"));
        Assert.Contains("\"/\"", new StreamReader(zip.GetEntry("META-INF/manifest.xml")!.Open()).ReadToEnd());
    }

    [Fact]
    public void WriteOdb_OnAFileStillOpenReportsASharingViolation()
    {
        string odbPath = Path.Combine(_folder, "Serienbrief.odb");
        using FileStream open = new(odbPath, FileMode.Create, FileAccess.ReadWrite, FileShare.None);

        IOException error = Assert.ThrowsAny<IOException>(() => MailMergeManager.WriteOdb(odbPath, _folder));
        // The low 16 bits of HResult hold the Win32 error code, which must be 32.
        Assert.Equal(32, error.HResult & 0xFFFF);
    }

    [Fact]
    public void LibreHelper_FillsTheWriterBookmarksFromItsJsonArgument()
    {
        string documentFile = Path.Combine(_folder, "writer.json");
        File.WriteAllText(documentFile, """{"Title":"Brief.odt","WindowHandle":4242,"Bookmarks":{"NAMEN":"","ANSCHRIFT":"","Eigene":"bleibt"}}""");
        // The argument as LibreProcess (FrmAdressen.TextProcessing.cs) builds it.
        string arguments = $"\"{System.Text.Json.JsonSerializer.Serialize(Bookmarks()).Replace("\"", "\\\"")}\"";
        // The JSON is passed as one quoted argument with every inner quote escaped as \", so
        // command-line parsing hands it to the helper unchanged. UseShellExecute must be false for
        // EnvironmentVariables to take effect.
        ProcessStartInfo start = new(Path.Combine(AppContext.BaseDirectory, "LibreOffice.exe"), arguments) { UseShellExecute = false, CreateNoWindow = true };
        start.EnvironmentVariables["ADRESSEN_UNO_STANDIN"] = documentFile;

        using Process helper = Process.Start(start)!;
        Assert.True(helper.WaitForExit(60000));

        Assert.Equal(0, helper.ExitCode);
        JObject bookmarks = (JObject)JObject.Parse(File.ReadAllText(documentFile))["Bookmarks"]!;
        Assert.Equal("Jürgen \"Jo\" Müller", (string?)bookmarks["NAMEN"]);
        // The \v separators from Bookmarks() arrive as \n.
        Assert.Equal("Herrn Jürgen Müller\nHauptstraße 1\n50667 Köln", (string?)bookmarks["ANSCHRIFT"]);
        Assert.Equal("bleibt", (string?)bookmarks["Eigene"]);
        Assert.Equal(3, bookmarks.Count);
    }
}

// Stand-in for Microsoft Word's automation object "Word.Application" (Word is a host program and is not
// rebuilt here). Visual Basic's CreateObject finds this class by its ProgId, so WordManager reaches it
// exactly as it reaches Word. It offers only the members WordManager calls and models the running Word:
// its open documents with their bookmarks and mail-merge data source are kept in a JSON file, so that a run
// can set up an open document and read back what was written into it. The file is the one named by the
// environment variable ADRESSEN_WORD_STANDIN, else WordStandIn.json in the temp folder; no file means that
// Word runs without a document.
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Text.Json;

namespace WordStandIn;

[ProgId("Word.Application")]
public sealed class Application
{
    private readonly string _statePath;
    internal readonly WordState State;

    public Application()
    {
        _statePath = Environment.GetEnvironmentVariable("ADRESSEN_WORD_STANDIN") is { Length: > 0 } path
            ? path : Path.Combine(Path.GetTempPath(), "WordStandIn.json");
        State = File.Exists(_statePath) ? JsonSerializer.Deserialize<WordState>(File.ReadAllText(_statePath)) ?? new() : new();
        Documents = new Documents(this);
    }

    public Documents Documents { get; }

    public Document ActiveDocument => State.Documents.Count > 0
        ? new Document(this, State.Documents[State.Documents.Count - 1])
        : throw new COMException("Dieser Befehl ist nicht verfügbar, weil kein Dokument geöffnet ist.");

    public bool Visible { get => State.Visible; set { State.Visible = value; Save(); } }

    public void Activate() { State.Activated = true; Save(); }

    internal void Save() => File.WriteAllText(_statePath, JsonSerializer.Serialize(State, new JsonSerializerOptions { WriteIndented = true }));
}

public sealed class Documents
{
    private readonly Application _word;
    internal Documents(Application word) => _word = word;

    public int Count => _word.State.Documents.Count;

    public Document Open(string FileName) => AddDocument(new DocumentState { FullName = Path.GetFullPath(FileName) });

    public Document Add(string Template = "") => AddDocument(new DocumentState { FullName = "Dokument" + (Count + 1), Template = Template });

    private Document AddDocument(DocumentState document)
    {
        _word.State.Documents.Add(document);
        _word.Save();
        return new Document(_word, document);
    }
}

public sealed class Document
{
    internal Document(Application word, DocumentState state)
    {
        Name = Path.GetFileName(state.FullName);
        Bookmarks = new Bookmarks(word, state);
        MailMerge = new MailMerge(word, state);
    }

    public string Name { get; }
    public Bookmarks Bookmarks { get; }
    public MailMerge MailMerge { get; }
}

public sealed class Bookmarks(Application word, DocumentState document)
{
    public bool Exists(string Name) => document.Bookmarks.ContainsKey(Name);

    public Bookmark Item(string Index) => document.Bookmarks.ContainsKey(Index)
        ? new Bookmark(new Range(word, document, Index))
        : throw new COMException("Das angeforderte Mitglied der Sammlung existiert nicht.");

    public Bookmark Add(string Name, Range Range)
    {
        document.Bookmarks[Name] = Range.Text;
        word.Save();
        return new Bookmark(new Range(word, document, Name));
    }
}

public sealed class Bookmark(Range range)
{
    public Range Range { get; } = range;
}

public sealed class Range(Application word, DocumentState document, string bookmarkName)
{
    private string _text = document.Bookmarks[bookmarkName];

    /// <summary>
    /// As in Word, replacing the text of a bookmark's range removes the bookmark; the text stays in the
    /// document (here: in this range) until a bookmark is added over it again.
    /// </summary>
    public string Text
    {
        get => _text;
        set
        {
            _text = value;
            document.Bookmarks.Remove(bookmarkName);
            word.Save();
        }
    }
}

public sealed class MailMerge(Application word, DocumentState document)
{
    /// <summary>WdMailMergeMainDocType: -1 not a merge document, 0 form letters.</summary>
    public int MainDocumentType { get => document.MainDocumentType; set { document.MainDocumentType = value; word.Save(); } }

    public void OpenDataSource(string Name)
    {
        document.MailMergeDataSource = Path.GetFullPath(Name);
        document.MainDocumentType = document.MainDocumentType == -1 ? 0 : document.MainDocumentType;
        word.Save();
    }
}

public sealed class WordState
{
    public bool Visible { get; set; }
    public bool Activated { get; set; }
    public List<DocumentState> Documents { get; set; } = [];
}

public sealed class DocumentState
{
    public string FullName { get; set; } = string.Empty;
    public string Template { get; set; } = string.Empty;
    public Dictionary<string, string> Bookmarks { get; set; } = [];
    public int MainDocumentType { get; set; } = -1;
    public string? MailMergeDataSource { get; set; }
}

using System.IO.Compression;
using System.Text;
using System.Xml.Linq;

namespace Adressen.cls;

/// <summary>
/// Writes the LibreOffice Base file that makes the CSV files of a folder a text data source for a mail
/// merge in Writer; each file is a table of its name ("Adressen" for Adressen.csv).
/// </summary>
public static class MailMergeManager
{
    private static readonly XNamespace Office = "urn:oasis:names:tc:opendocument:xmlns:office:1.0";
    private static readonly XNamespace Database = "urn:oasis:names:tc:opendocument:xmlns:database:1.0";
    private static readonly XNamespace XLink = "http://www.w3.org/1999/xlink";
    private static readonly XNamespace Manifest = "urn:oasis:names:tc:opendocument:xmlns:manifest:1.0";
    private const string MediaType = "application/vnd.oasis.opendocument.base";

    /// <summary>
    /// Writes odbPath anew. The CSV files are read as the export writes them: UTF-8, a header line,
    /// fields separated by semicolons and enclosed in double quotes, German number format.
    /// An IOException of a file still open elsewhere reaches the caller.
    /// </summary>
    public static void WriteOdb(string odbPath, string folder)
    {
        string folderUrl = new Uri(Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar).AbsoluteUri;

        XDocument content = new(new XElement(Office + "document-content",
            new XAttribute(XNamespace.Xmlns + "office", Office),
            new XAttribute(XNamespace.Xmlns + "db", Database),
            new XAttribute(XNamespace.Xmlns + "xlink", XLink),
            new XAttribute(Office + "version", "1.2"),
            new XElement(Office + "body",
                new XElement(Office + "database",
                    new XElement(Database + "data-source",
                        new XElement(Database + "connection-data",
                            new XElement(Database + "database-description",
                                new XElement(Database + "file-based-database",
                                    new XAttribute(XLink + "href", folderUrl),
                                    new XAttribute(Database + "media-type", "text/csv"),
                                    new XAttribute(Database + "extension", "csv"))),
                            new XElement(Database + "login", new XAttribute(Database + "is-password-required", "false"))),
                        new XElement(Database + "driver-settings",
                            new XElement(Database + "table-settings",
                                new XElement(Database + "table-setting",
                                    new XAttribute(Database + "is-first-row-header-line", "true"),
                                    new XAttribute(Database + "show-deleted", "false"),
                                    new XElement(Database + "delimiter",
                                        new XAttribute(Database + "field", ";"),
                                        new XAttribute(Database + "string", "\""),
                                        new XAttribute(Database + "decimal", ","),
                                        new XAttribute(Database + "thousand", ".")),
                                    new XElement(Database + "character-set", new XAttribute(Database + "encoding", "utf-8"))))))))));

        XDocument manifest = new(new XElement(Manifest + "manifest",
            new XAttribute(XNamespace.Xmlns + "manifest", Manifest),
            new XAttribute(Manifest + "version", "1.2"),
            FileEntry("/", MediaType),
            FileEntry("content.xml", "text/xml")));

        using FileStream stream = new(odbPath, FileMode.Create, FileAccess.Write, FileShare.None);
        using ZipArchive zip = new(stream, ZipArchiveMode.Create);
        // The media type comes first, as ODF asks. ODF also asks for it uncompressed, but ZipArchive
        // deflates even at NoCompression; LibreOffice opens such a file all the same.
        WriteEntry(zip, "mimetype", CompressionLevel.NoCompression, s => s.Write(Encoding.ASCII.GetBytes(MediaType), 0, MediaType.Length));
        WriteEntry(zip, "content.xml", CompressionLevel.Optimal, content.Save);
        WriteEntry(zip, "META-INF/manifest.xml", CompressionLevel.Optimal, manifest.Save);
    }

    private static XElement FileEntry(string path, string mediaType) => new(Manifest + "file-entry",
        new XAttribute(Manifest + "full-path", path),
        new XAttribute(Manifest + "media-type", mediaType));

    private static void WriteEntry(ZipArchive zip, string name, CompressionLevel level, Action<Stream> write)
    {
        using Stream entry = zip.CreateEntry(name, level).Open();
        write(entry);
    }
}

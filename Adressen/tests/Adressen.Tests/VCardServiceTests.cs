/*
 * Checks VCardService in both directions. An Adresse is exported, the text is written to a
 * temporary file and imported again, and the test then requires every string field, the birthday,
 * the groups and the photo to come back unchanged. Two foreign cards, a 3.0 card with item
 * prefixes and an Outlook-style 2.1 card with quoted-printable values, hold the same person. Both
 * must land in the same fields of the Contact when imported with forGoogle set.
 */
using System.Text;

namespace Adressen.Tests;

public class VCardServiceTests
{
    /// <summary>
    /// VCardService.Import takes a path, so the text goes through a temporary file. The file is
    /// written without a byte order mark, so its first bytes are the card itself, and it is deleted
    /// even when Import throws.
    /// </summary>
    private static VCardImportResult ImportText(string text, bool forGoogle)
    {
        string path = Path.GetTempFileName();
        try
        {
            File.WriteAllText(path, text, new UTF8Encoding(false));
            return VCardService.Import(path, forGoogle);
        }
        finally { File.Delete(path); }
    }

    [Fact]
    public void ExportAdresse_ThenImport_GivesBackEveryField_Groups_Birthday_AndPhoto()
    {
        // Each value carries something the vCard writer must escape or fold: commas, semicolons, a
        // backslash, a CRLF inside the notes, umlauts and an en dash. The birthday is 29 February
        // of the leap year 1968, and the photo is 3002 bytes long.
        var adresse = new Adresse
        {
            Anrede = "Herr", Praefix = "Dr.", Vorname = "Jürgen", Zwischenname = "Maria", Nachname = "Müller-Lüdenscheidt",
            Nickname = "Jü", Suffix = "jun.", Firma = "Bäckerei Öztürk & Söhne", Position = "Geschäftsführer",
            Strasse = "Große Straße 12; Hinterhaus", Postfach = "Postfach 1234", PLZ = "50667", Ort = "Köln", Land = "Deutschland",
            Betreff = "Ihr Schreiben, Ihre Nachricht", Grussformel = "Sehr geehrter Herr Dr. Müller-Lüdenscheidt,",
            Schlussformel = "Mit freundlichen Grüßen", Geburtstag = new DateOnly(1968, 2, 29),
            Mail1 = "juergen@example.org", Mail2 = "j.mueller@example.com", Telefon1 = "0221 123456", Telefon2 = "0221 654321",
            Mobil = "0171 2345678", Fax = "0221 123457", Internet = "https://example.org/jü",
            Notizen = "Erste Zeile\r\nZweite Zeile mit Komma, Semikolon; Backslash \\ und Umlauten äöüß – Ende",
            Foto = new Foto { Fotodaten = [0xFF, 0xD8, .. Enumerable.Range(0, 3000).Select(i => (byte)(i * 7))] }
        };
        adresse.Gruppen.Add(new Gruppe { Name = "Familie" });
        // The comma inside this group name must survive, although CATEGORIES separates its names
        // with commas.
        adresse.Gruppen.Add(new Gruppe { Name = "Kunden, Köln" });

        string text = VCardService.ExportAdresse(adresse, includePhoto: true);
        var result = ImportText(text, forGoogle: false);

        // The limit counts UTF-8 bytes, not characters, so each umlaut uses two of the 75. The
        // empty piece after the final CRLF passes trivially.
        Assert.All(text.Split(["\r\n"], StringSplitOptions.None), line => Assert.True(Encoding.UTF8.GetByteCount(line) <= 75, line));
        Assert.NotNull(result.Adresse);
        // Reflection picks up every writable string property. A string property added to Adresse
        // later must therefore also survive export and import, or this test fails.
        foreach (var property in typeof(Adresse).GetProperties().Where(p => p.PropertyType == typeof(string) && p.CanWrite))
            Assert.Equal(property.GetValue(adresse), property.GetValue(result.Adresse));
        Assert.Equal(adresse.Geburtstag, result.Adresse!.Geburtstag);
        Assert.Equal(["Familie", "Kunden, Köln"], result.GruppenNamen);
        Assert.Equal(adresse.Foto.Fotodaten, result.FotoBytes);
        Assert.Null(result.Contact);
    }

    /// <summary>
    /// The raw literal strips the common indentation, so the NOTE continuation line starts with two
    /// spaces. Unfolding removes the line break and one space, which leaves "damit der".
    /// </summary>
    private const string AddressBook30 = """
        BEGIN:VCARD
        VERSION:3.0
        PRODID:-//Example//Adressbuch 17.0//DE
        N:Schröder;Anna;;Frau Prof.;
        FN:Frau Prof. Anna Schröder
        ORG:Müller GmbH;Vertrieb
        TITLE:Leiterin
        item1.EMAIL;type=INTERNET;type=pref:anna@privat.example
        EMAIL;type=INTERNET;type=WORK:a.schroeder@firma.example
        TEL;type=CELL;type=VOICE;type=pref:+49 171 1111111
        TEL;type=WORK;type=VOICE:+49 30 2222222
        TEL;type=HOME;type=VOICE:+49 30 3333333
        TEL;type=WORK;type=FAX:+49 30 4444444
        item2.ADR;type=HOME;type=pref:;;Lindenstraße 5;Berlin;;10969;Deutschland
        URL;type=pref:https://anna.example
        BDAY:1980-07-14
        NOTE:Eine sehr lange Notiz\, die über mehrere Zeilen gefaltet wurde\, damit
          der Import sie wieder zusammensetzt.
        CATEGORIES:Freunde,Kollegen
        END:VCARD
        """;

    /// <summary>
    /// Quoted-printable with a soft break: "der=" at the end joins the next line, and the space
    /// before "Import" must be kept. The BDAY uses the basic form without hyphens.
    /// </summary>
    private const string Outlook21 = """
        BEGIN:VCARD
        VERSION:2.1
        N;CHARSET=utf-8:Schröder;Anna;;Frau Prof.
        FN;CHARSET=utf-8:Anna Schröder
        ORG;CHARSET=utf-8:Müller GmbH;Vertrieb
        TITLE:Leiterin
        TEL;WORK;VOICE:+49 30 2222222
        TEL;HOME;VOICE:+49 30 3333333
        TEL;CELL;VOICE:+49 171 1111111
        TEL;WORK;FAX:+49 30 4444444
        ADR;HOME;ENCODING=QUOTED-PRINTABLE;CHARSET=utf-8:;;Lindenstra=C3=9Fe 5;Berlin;;10969;Deutschland
        URL;HOME:https://anna.example
        BDAY:19800714
        EMAIL;PREF;INTERNET:anna@privat.example
        EMAIL;INTERNET;WORK:a.schroeder@firma.example
        NOTE;ENCODING=QUOTED-PRINTABLE;CHARSET=utf-8:Eine sehr lange Notiz, die =C3=BCber mehrere Zeilen gefaltet wurde, damit der=
         Import sie wieder zusammensetzt.
        CATEGORIES:Freunde,Kollegen
        END:VCARD
        """;

    /// <summary>
    /// Both cards describe the same person, so a single set of assertions covers both formats.
    /// </summary>
    [Theory]
    [InlineData(AddressBook30)]
    [InlineData(Outlook21)]
    public void Import_ForeignCard_PutsFoldedLinesAndTypedNumbersIntoTheRightFields(string card)
    {
        var result = ImportText(card, forGoogle: true);

        var c = result.Contact!;
        Assert.Null(result.Adresse);
        // The fourth N component, "Frau Prof.", is split into Anrede and Praefix.
        Assert.Equal(("Frau", "Prof.", "Anna", "Schröder"), (c.Anrede, c.Praefix, c.Vorname, c.Nachname));
        // The second ORG component, "Vertrieb", does not appear in Firma.
        Assert.Equal(("Müller GmbH", "Leiterin"), (c.Firma, c.Position));
        Assert.Equal(("Lindenstraße 5", "10969", "Berlin", "Deutschland"), (c.Strasse, c.PLZ, c.Ort, c.Land));
        // The numbers are mapped by their type and not by their order: HOME goes to Telefon1, WORK
        // VOICE to Telefon2, CELL to Mobil and WORK FAX to Fax. The two cards list them in
        // different orders.
        Assert.Equal(("+49 30 3333333", "+49 30 2222222", "+49 171 1111111", "+49 30 4444444"), (c.Telefon1, c.Telefon2, c.Mobil, c.Fax));
        // The preferred address becomes Mail1 in both cards, although only the 3.0 card carries an
        // item prefix on it.
        Assert.Equal(("anna@privat.example", "a.schroeder@firma.example"), (c.Mail1, c.Mail2));
        Assert.Equal("https://anna.example", c.Internet);
        Assert.Equal(new DateOnly(1980, 7, 14), c.Geburtstag);
        Assert.Equal("Eine sehr lange Notiz, die über mehrere Zeilen gefaltet wurde, damit der Import sie wieder zusammensetzt.", c.Notizen);
        Assert.Equal(["Freunde", "Kollegen"], result.GruppenNamen);
        Assert.Equal(["Freunde", "Kollegen"], c.GroupNames);
    }
}

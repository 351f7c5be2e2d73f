/*
 * Converts the program's address records to vCard text and back. Export builds a version 3.0 card
 * by reading string properties by name through reflection, and WriteLine folds every line at 75
 * UTF-8 bytes with CRLF endings. Import first decodes the file as strict UTF-8, falling back to
 * code page 1252. It then unfolds the lines, joins quoted-printable soft breaks, and keeps only
 * the properties of the first BEGIN:VCARD block. Values go into a dictionary keyed by property
 * names of Adresse or Contact, which reflection finally copies onto a new instance. The type pairs
 * used by export match the mapping used by import, so each phone number and mail address returns
 * to its own field.
 */
using System.Globalization;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;

namespace Adressen.cls
{
    /// <summary>Was <see cref="VCardService.Import"/> aus einer vCard-Datei liest.</summary>
    public sealed class VCardImportResult
    {
        /// <summary>Die gelesene Adresse (Import in die lokalen Adressen), sonst null.</summary>
        public Adresse? Adresse { get; set; }

        /// <summary>Der gelesene Kontakt (Import in die Google-Kontakte), sonst null.</summary>
        public Contact? Contact { get; set; }

        /// <summary>Die Gruppen aus CATEGORIES.</summary>
        public List<string> GruppenNamen { get; } = [];

        /// <summary>Die Bilddaten aus PHOTO (eingebettet, als data:-URI oder heruntergeladen), sonst null.</summary>
        public byte[]? FotoBytes { get; set; }
    }

    /// <summary>
    /// vCard-Export (Version 3.0) und -Import (Versionen 2.1, 3.0 und 4.0, wie Adressbücher sie
    /// schreiben: gefaltete Zeilen, mehrere TEL/EMAIL mit Typen, CATEGORIES, PHOTO als Base64 oder
    /// URI, BDAY, QUOTED-PRINTABLE). Felder ohne vCard-Gegenstück (Anrede, Betreff, Gruß- und
    /// Schlussformel) stehen in X-Eigenschaften.
    /// </summary>
    public static class VCardService
    {
        /// <summary>
        /// Longest physical line in bytes; continuation lines get one byte less because their
        /// leading space counts toward the line.
        /// </summary>
        private const int MaxLineOctets = 75;
        /// <summary>
        /// Only the first word of the name prefix is compared against these, ignoring case.
        /// </summary>
        private static readonly string[] Salutations = ["Herr", "Herrn", "Frau", "Mr.", "Mrs.", "Ms."];

        // Fields that vCard has no property for.
        private static readonly (string Property, string Field)[] ExtraFields =
        [
            ("X-ANREDE", "Anrede"), ("X-BETREFF", "Betreff"), ("X-GRUSSFORMEL", "Grussformel"), ("X-SCHLUSSFORMEL", "Schlussformel")
        ];

        /// <summary>
        /// WriteFields leaves the card open, so the PHOTO line can still go in before END:VCARD is
        /// written here.
        /// </summary>
        public static string ExportAdresse(Adresse adresse, bool includePhoto)
        {
            var card = new StringBuilder();
            WriteFields(card, adresse, adresse.DisplayName, adresse.Gruppen.Select(g => g.Name));
            if (includePhoto && adresse.Foto?.Fotodaten is { Length: > 0 } photo)
            {
                // The type is decided only by the PNG signature check, so all other image data is
                // labelled JPEG.
                string type = IsPng(photo) ? "PNG" : "JPEG";
                // The long Base64 line is folded by WriteLine into continuation lines of at most
                // 74 bytes plus the leading space.
                WriteLine(card, $"PHOTO;ENCODING=b;TYPE={type}:{Convert.ToBase64String(photo)}");
            }
            WriteLine(card, "END:VCARD");
            return card.ToString();
        }

        /// <summary>
        /// The photo is only referenced by its URL; nothing is fetched or embedded.
        /// </summary>
        public static string ExportContact(Contact contact, bool includePhotoUrl)
        {
            var card = new StringBuilder();
            WriteFields(card, contact, contact.DisplayName, contact.GroupNames);
            if (includePhotoUrl && !string.IsNullOrWhiteSpace(contact.PhotoUrl))
                WriteLine(card, $"PHOTO;VALUE=uri:{contact.PhotoUrl}");
            WriteLine(card, "END:VCARD");
            return card.ToString();
        }

        /// <summary>
        /// Liest die erste vCard der Datei: als <see cref="Contact"/>, wenn <paramref name="forGoogle"/>,
        /// sonst als <see cref="Adresse"/>.
        /// </summary>
        public static VCardImportResult Import(string path, bool forGoogle)
        {
            // Parse returns only the first card's properties; without an N or FN line the import
            // stops with InvalidDataException.
            var properties = Parse(ReadText(path));
            if (!properties.Any(p => p.Name == "N" || p.Name == "FN"))
                throw new InvalidDataException($"Die Datei enthält keine vCard mit Namen: {path}");

            // Keys are property names of Adresse or Contact; a key with no matching property is
            // skipped later, because GetProperty returns null.
            var fields = new Dictionary<string, string?>();
            var result = new VCardImportResult();
            // Kept apart from the string dictionary because the target property is a DateOnly.
            DateOnly? birthday = null;
            foreach (var p in properties)
            {
                switch (p.Name)
                {
                    case "N":
                        // Padding to five parts makes the indexing safe; a later N line overwrites
                        // these fields instead of being ignored.
                        var n = SplitStructured(p.Value, 5);
                        fields["Nachname"] = n[0];
                        fields["Vorname"] = n[1];
                        fields["Zwischenname"] = n[2];
                        fields["Praefix"] = n[3];
                        fields["Suffix"] = n[4];
                        break;
                    // SetOnce keeps the first non-blank value, so a repeated NICKNAME, TITLE or
                    // NOTE is ignored.
                    case "NICKNAME": SetOnce(fields, "Nickname", Unescape(p.Value)); break;
                    // Only the organisation name before the first unescaped ";" is kept; unit
                    // parts are dropped.
                    case "ORG": SetOnce(fields, "Firma", SplitStructured(p.Value, 1)[0]); break;
                    case "TITLE": SetOnce(fields, "Position", Unescape(p.Value)); break;
                    case "NOTE": SetOnce(fields, "Notizen", Unescape(p.Value)); break;
                    // The first BDAY that parses wins; one that does not parse gives null, so a
                    // later BDAY can still fill it.
                    case "BDAY": birthday ??= ParseBirthday(p.Value); break;
                    case "CATEGORIES":
                        // Several CATEGORIES lines add up; duplicates are compared without case
                        // and the first spelling stays.
                        foreach (var name in SplitList(p.Value))
                            if (!result.GruppenNamen.Contains(name, StringComparer.OrdinalIgnoreCase)) result.GruppenNamen.Add(name);
                        break;
                    // ReadPhoto returns null on failure, so a later PHOTO line can still supply
                    // the bytes.
                    case "PHOTO": result.FotoBytes ??= ReadPhoto(p); break;
                    default:
                        // With no match FirstOrDefault gives the default tuple, whose Field is
                        // null, hence the check.
                        var extra = ExtraFields.FirstOrDefault(x => x.Property == p.Name);
                        if (extra.Field != null) SetOnce(fields, extra.Field, Unescape(p.Value));
                        break;
                }
            }

            // Only without N: the First call cannot fail, because the check above guarantees an
            // FN. Example: "Anna Maria Schmidt" gives Vorname "Anna Maria" and Nachname "Schmidt".
            if (!properties.Any(p => p.Name == "N")) SplitFormattedName(fields, Unescape(properties.First(p => p.Name == "FN").Value));
            // Runs after the loop, so an X-ANREDE value read there already blocks the split.
            SplitSalutation(fields);
            ReadAddress(fields, properties.Where(p => p.Name == "ADR").ToList());
            // FAX is tested first, so "HOME,FAX" lands in Fax, and fax numbers never spill into
            // other fields. Example: HOME "1", HOME "2", untyped "3" gives Telefon1 "1"; "2" and
            // "3" wait and then fill Telefon2 and Mobil in that order.
            Distribute(fields, properties.Where(p => p.Name == "TEL").ToList(), ["Telefon1", "Telefon2", "Mobil"],
                p => p.HasType("FAX") ? "Fax" : p.HasType("CELL") || p.HasType("MOBILE") || p.HasType("IPHONE") ? "Mobil"
                    : p.HasType("WORK") ? "Telefon2" : p.HasType("HOME") ? "Telefon1" : null,
                p => p.HasType("FAX"));
            // WORK goes to Mail2 and HOME to Mail1; untyped or surplus addresses take whichever of
            // the two is still free.
            Distribute(fields, properties.Where(p => p.Name == "EMAIL").ToList(), ["Mail1", "Mail2"],
                p => p.HasType("WORK") ? "Mail2" : p.HasType("HOME") ? "Mail1" : null, _ => false);
            // URL has no typed field: the first value fills Internet and the loop drops the rest.
            Distribute(fields, properties.Where(p => p.Name == "URL").ToList(), ["Internet"], _ => null, _ => false);

            // Blank values are skipped, so empty N parts leave the target property untouched; the
            // others are trimmed before they are set.
            object entity = forGoogle ? new Contact() : new Adresse();
            foreach (var field in fields.Where(f => !string.IsNullOrWhiteSpace(f.Value)))
                entity.GetType().GetProperty(field.Key)?.SetValue(entity, field.Value!.Trim());
            // Set even when null; both target types need a Geburtstag property, otherwise the
            // null-forgiving lookup leads to a NullReferenceException.
            entity.GetType().GetProperty("Geburtstag")!.SetValue(entity, birthday);

            if (entity is Contact contact)
            {
                // A copy, so the contact and the result do not share one list.
                contact.GroupNames = [.. result.GruppenNamen];
                result.Contact = contact;
            }
            else
            {
                result.Adresse = (Adresse)entity;
            }
            return result;
        }

        #region Export

        /// <summary>
        /// Properties that are missing or not strings read as null and are then written empty or
        /// left out.
        /// </summary>
        private static void WriteFields(StringBuilder card, object entity, string displayName, IEnumerable<string> groups)
        {
            string? Get(string name) => entity.GetType().GetProperty(name)?.GetValue(entity) as string;

            WriteLine(card, "BEGIN:VCARD");
            WriteLine(card, "VERSION:3.0");
            // N and FN are written even when all their parts are empty, giving for example
            // "N:;;;;".
            WriteLine(card, "N:" + string.Join(";", new[] { "Nachname", "Vorname", "Zwischenname", "Praefix", "Suffix" }.Select(f => Escape(Get(f)))));
            WriteLine(card, "FN:" + Escape(displayName));
            WriteIfSet(card, "NICKNAME", Get("Nickname"));
            WriteIfSet(card, "ORG", Get("Firma"));
            WriteIfSet(card, "TITLE", Get("Position"));
            // ADR is written only when at least one of these fields has text.
            if (new[] { "Postfach", "Strasse", "Ort", "PLZ", "Land" }.Any(f => !string.IsNullOrWhiteSpace(Get(f))))
            {
                // post office box; extended address; street; locality; region; postal code; country
                WriteLine(card, "ADR;TYPE=HOME:" + string.Join(";", Escape(Get("Postfach")), "", Escape(Get("Strasse")),
                    Escape(Get("Ort")), "", Escape(Get("PLZ")), Escape(Get("Land"))));
            }
            // These types are the ones Distribute maps back to the same fields on import.
            WriteIfSet(card, "TEL;TYPE=HOME,VOICE", Get("Telefon1"));
            WriteIfSet(card, "TEL;TYPE=WORK,VOICE", Get("Telefon2"));
            WriteIfSet(card, "TEL;TYPE=CELL", Get("Mobil"));
            WriteIfSet(card, "TEL;TYPE=HOME,FAX", Get("Fax"));
            WriteIfSet(card, "EMAIL;TYPE=INTERNET,HOME", Get("Mail1"));
            WriteIfSet(card, "EMAIL;TYPE=INTERNET,WORK", Get("Mail2"));
            WriteIfSet(card, "URL", Get("Internet"));
            // ISO date, which ParseBirthday reads back with its "yyyy-MM-dd" format.
            if (entity.GetType().GetProperty("Geburtstag")?.GetValue(entity) is DateOnly birthday)
                WriteLine(card, "BDAY:" + birthday.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture));
            WriteIfSet(card, "NOTE", Get("Notizen"));
            // Read back by the default branch of the switch in Import.
            foreach (var (property, field) in ExtraFields) WriteIfSet(card, property, Get(field));
            var groupList = groups.Where(g => !string.IsNullOrWhiteSpace(g)).ToList();
            // Each name is escaped, so a comma inside a group name becomes "\," and SplitList
            // keeps the name whole.
            if (groupList.Count > 0) WriteLine(card, "CATEGORIES:" + string.Join(",", groupList.Select(Escape)));
        }

        private static void WriteIfSet(StringBuilder card, string property, string? value)
        {
            // The trimmed value is escaped before writing.
            if (!string.IsNullOrWhiteSpace(value)) WriteLine(card, property + ":" + Escape(value!.Trim()));
        }

        /// <summary>
        /// Backslashes are doubled first, so the backslashes added before ";" and "," are not
        /// doubled again. Every line-break form becomes the two characters "\n".
        /// </summary>
        private static string Escape(string? value) => (value ?? string.Empty)
            .Replace("\\", "\\\\").Replace(";", "\\;").Replace(",", "\\,").Replace("\r\n", "\\n").Replace("\n", "\\n").Replace("\r", "\\n");

        /// <summary>Schreibt eine Zeile, gefaltet nach höchstens 75 Bytes (UTF-8), mit CRLF.</summary>
        private static void WriteLine(StringBuilder card, string line)
        {
            // Example: 80 ASCII characters give 75 on the first line, then CRLF, a space and the
            // last 5 characters.
            int octets = 0;
            int limit = MaxLineOctets;
            for (int i = 0; i < line.Length; i++)
            {
                // A surrogate pair is one character of four bytes and is never split.
                int length = char.IsHighSurrogate(line[i]) && i + 1 < line.Length ? 2 : 1;
                // ASCII takes the fast path; otherwise the real UTF-8 size counts, e.g. "ü" counts
                // 2 bytes and a surrogate pair counts 4.
                int size = line[i] < 0x80 ? 1 : Encoding.UTF8.GetByteCount(line.ToCharArray(i, length));
                if (octets + size > limit)
                {
                    card.Append("\r\n ");
                    octets = 0;
                    limit = MaxLineOctets - 1;
                }
                card.Append(line, i, length);
                octets += size;
                // Skips the low surrogate already appended with its pair.
                i += length - 1;
            }
            card.Append("\r\n");
        }

        /// <summary>
        /// Compares the first four bytes of the PNG file signature.
        /// </summary>
        private static bool IsPng(byte[] data) => data.Length > 4 && data[0] == 0x89 && data[1] == 0x50 && data[2] == 0x4E && data[3] == 0x47;

        #endregion

        #region Import

        /// <summary>Eine Inhaltszeile: Name (ohne Gruppenpräfix, groß geschrieben), Parameter und Wert.</summary>
        private sealed class VCardProperty(string name, List<(string Name, string Value)> parameters, string value)
        {
            /// <summary>
            /// Upper case, invariant culture, with any group prefix removed by ParseLine.
            /// </summary>
            public string Name { get; } = name;
            public List<(string Name, string Value)> Parameters { get; } = parameters;
            /// <summary>
            /// Settable so ParseLine can replace a quoted-printable value with its decoded text.
            /// </summary>
            public string Value { get; set; } = value;

            /// <summary>
            /// Gives null when the parameter is absent, because the default tuple's Value is null;
            /// a bare parameter gives "".
            /// </summary>
            public string? Parameter(string name) => Parameters.FirstOrDefault(p => p.Name == name).Value;

            /// <summary>TYPE=HOME,VOICE, TYPE=HOME;TYPE=VOICE and 2.1's bare HOME;VOICE all count.</summary>
            public bool HasType(string type) => Parameters.Any(p =>
                (p.Name == "TYPE" && p.Value.Split(',').Any(v => v.Trim().Equals(type, StringComparison.OrdinalIgnoreCase)))
                || (p.Value.Length == 0 && p.Name == type));

            /// <summary>
            /// Covers TYPE=PREF, a bare PREF and PREF=n; the number itself is not compared.
            /// </summary>
            public bool IsPreferred => HasType("PREF") || Parameter("PREF") != null;
        }

        /// <summary>
        /// Decoding with throwOnInvalidBytes set makes any non-UTF-8 byte throw, which triggers the
        /// fallback. GetString does not drop a byte-order mark, hence the TrimStart.
        /// </summary>
        private static string ReadText(string path)
        {
            byte[] bytes = File.ReadAllBytes(path);
            try
            {
                return new UTF8Encoding(false, true).GetString(bytes).TrimStart('\uFEFF');
            }
            catch (DecoderFallbackException)
            {
                // Older programs write the system code page.
                return Encoding.GetEncoding(1252).GetString(bytes);
            }
        }

        /// <summary>Die Eigenschaften der ersten vCard, entfaltet und dekodiert.</summary>
        private static List<VCardProperty> Parse(string text)
        {
            // The first pass joins physical lines into logical ones; the second pass turns them
            // into properties.
            var lines = new List<string>();
            var current = new StringBuilder();
            bool softBreak = false;
            // Accepts CRLF, LF and CR line endings, also mixed.
            foreach (var raw in Regex.Split(text, "\r\n|\n|\r"))
            {
                if (softBreak)
                {
                    // A quoted-printable line ending in "=" continues on the next line as it is.
                    current.Length--;
                    // Appended unchanged, so leading spaces of the next line stay part of the
                    // value.
                    current.Append(raw);
                }
                else if (current.Length > 0 && raw.Length > 0 && (raw[0] == ' ' || raw[0] == '\t'))
                {
                    // Exactly one leading space or tab is removed from a folded continuation.
                    current.Append(raw, 1, raw.Length - 1);
                }
                else
                {
                    // Empty lines start an empty logical line, which is never added.
                    if (current.Length > 0) lines.Add(current.ToString());
                    current.Clear().Append(raw);
                }
                // Joins only when the part before the first colon names QUOTED-PRINTABLE, so
                // Base64 padding such as "==" at the end of a PHOTO line does not glue lines
                // together.
                softBreak = current.Length > 0 && current[current.Length - 1] == '='
                    && Regex.IsMatch(current.ToString(), @"^[^:]*QUOTED-PRINTABLE[^:]*:", RegexOptions.IgnoreCase);
            }
            if (current.Length > 0) lines.Add(current.ToString());

            var properties = new List<VCardProperty>();
            bool inCard = false;
            foreach (var line in lines)
            {
                var property = ParseLine(line);
                if (property == null) continue;
                // Lines before BEGIN:VCARD are ignored.
                if (property.Name == "BEGIN" && property.Value.Equals("VCARD", StringComparison.OrdinalIgnoreCase)) { inCard = true; continue; }
                // The first END:VCARD ends reading, so later cards in the file are ignored;
                // without an END all lines after BEGIN count.
                if (property.Name == "END" && property.Value.Equals("VCARD", StringComparison.OrdinalIgnoreCase)) break;
                if (inCard) properties.Add(property);
            }
            return properties;
        }

        private static VCardProperty? ParseLine(string line)
        {
            // The value starts at the first colon outside a quoted parameter value.
            int colon = -1;
            bool quoted = false;
            for (int i = 0; i < line.Length && colon < 0; i++)
            {
                if (line[i] == '"') quoted = !quoted;
                else if (line[i] == ':' && !quoted) colon = i;
            }
            // Lines without a colon, or with nothing before it, are skipped.
            if (colon <= 0) return null;

            var head = line.Substring(0, colon).Split(';');
            // "item1.TEL" becomes "TEL"; with no dot LastIndexOf gives -1 and the whole head is
            // kept.
            string name = head[0].Substring(head[0].LastIndexOf('.') + 1).Trim().ToUpperInvariant();
            // "TYPE=HOME,VOICE" becomes ("TYPE", "HOME,VOICE"); a bare "HOME" becomes ("HOME",
            // ""). Quotes around values are removed.
            var parameters = head.Skip(1).Select(p =>
            {
                int equals = p.IndexOf('=');
                return equals < 0 ? (p.Trim().ToUpperInvariant(), string.Empty)
                                  : (p.Substring(0, equals).Trim().ToUpperInvariant(), p.Substring(equals + 1).Trim().Trim('"'));
            }).ToList();
            var property = new VCardProperty(name, parameters, line.Substring(colon + 1));

            // Version 2.1 writes QUOTED-PRINTABLE as a bare parameter, which HasType matches by
            // its name.
            if (string.Equals(property.Parameter("ENCODING"), "QUOTED-PRINTABLE", StringComparison.OrdinalIgnoreCase)
                || property.HasType("QUOTED-PRINTABLE"))
            {
                // Decoded before any unescaping; CHARSET picks the byte encoding.
                property.Value = DecodeQuotedPrintable(property.Value, property.Parameter("CHARSET"));
            }
            return property;
        }

        /// <summary>
        /// Example: "=C3=BC" collects the bytes C3 BC, which UTF-8 turns into "ü". Any other
        /// character is added as its UTF-8 bytes.
        /// </summary>
        private static string DecodeQuotedPrintable(string value, string? charset)
        {
            var bytes = new List<byte>();
            for (int i = 0; i < value.Length; i++)
            {
                if (value[i] == '=' && i + 2 < value.Length
                    && byte.TryParse(value.Substring(i + 1, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out byte b))
                {
                    bytes.Add(b);
                    i += 2;
                }
                else
                {
                    bytes.AddRange(Encoding.UTF8.GetBytes(value[i].ToString()));
                }
            }
            Encoding encoding;
            // An unknown charset name falls back to UTF-8.
            try { encoding = string.IsNullOrEmpty(charset) ? Encoding.UTF8 : Encoding.GetEncoding(charset); }
            catch (ArgumentException) { encoding = Encoding.UTF8; }
            // Decoded line breaks become escaped ones, so that the value is read like any other.
            return encoding.GetString(bytes.ToArray()).Replace("\r\n", "\\n").Replace("\n", "\\n");
        }

        /// <summary>
        /// "\n" or "\N" becomes CRLF, and any other escaped character stands for itself, e.g. "\;"
        /// gives ";". A lone backslash at the end is kept.
        /// </summary>
        private static string Unescape(string value)
        {
            var result = new StringBuilder(value.Length);
            for (int i = 0; i < value.Length; i++)
            {
                if (value[i] == '\\' && i + 1 < value.Length)
                {
                    char next = value[++i];
                    result.Append(next is 'n' or 'N' ? "\r\n" : next.ToString());
                }
                else
                {
                    result.Append(value[i]);
                }
            }
            return result.ToString();
        }

        /// <summary>Teilt an nicht maskierten Trennzeichen und hebt die Maskierung der Teile auf.</summary>
        private static List<string> SplitEscaped(string value, char separator)
        {
            // The character after a backslash is skipped, so "\;" never splits. Unescaping comes
            // after splitting: "Müller\;Meier;Anna" gives "Müller;Meier" and "Anna".
            var parts = new List<string>();
            int start = 0;
            for (int i = 0; i < value.Length; i++)
            {
                if (value[i] == '\\') { i++; continue; }
                if (value[i] == separator)
                {
                    parts.Add(value.Substring(start, i - start));
                    start = i + 1;
                }
            }
            parts.Add(value.Substring(start));
            return parts.Select(Unescape).ToList();
        }

        /// <summary>Die Teile eines strukturierten Wertes (N, ADR, ORG), mindestens <paramref name="count"/>.</summary>
        private static string[] SplitStructured(string value, int count)
        {
            // Surplus parts are kept; missing ones become empty strings.
            var parts = SplitEscaped(value, ';');
            while (parts.Count < count) parts.Add(string.Empty);
            return parts.ToArray();
        }

        /// <summary>
        /// Parts are trimmed and empty ones are dropped.
        /// </summary>
        private static IEnumerable<string> SplitList(string value) =>
            SplitEscaped(value, ',').Select(s => s.Trim()).Where(s => s.Length > 0);

        private static void SetOnce(Dictionary<string, string?> fields, string field, string? value)
        {
            // A blank existing value can still be replaced.
            if (!fields.TryGetValue(field, out var existing) || string.IsNullOrWhiteSpace(existing)) fields[field] = value;
        }

        private static DateOnly? ParseBirthday(string value)
        {
            // 1975-03-08, 19750308, 1975-03-08T00:00:00Z, 08.03.1975; "--0308" (no year) cannot be stored.
            string text = value.Trim();
            // A time part is cut off: "1975-03-08T00:00:00Z" becomes "1975-03-08". A "T" at
            // position 0 is not treated as a time part.
            int time = text.IndexOf('T');
            if (time > 0) text = text.Substring(0, time);
            string[] formats = ["yyyy-MM-dd", "yyyyMMdd", "dd.MM.yyyy"];
            return DateTime.TryParseExact(text, formats, CultureInfo.InvariantCulture, DateTimeStyles.None, out var date)
                ? DateOnly.FromDateTime(date) : null;
        }

        private static void SplitFormattedName(Dictionary<string, string?> fields, string formattedName)
        {
            // Splits on spaces only; a single word becomes Nachname, with an empty Vorname.
            var words = formattedName.Split([' '], StringSplitOptions.RemoveEmptyEntries);
            if (words.Length == 0) return;
            fields["Nachname"] = words[words.Length - 1];
            fields["Vorname"] = string.Join(" ", words.Take(words.Length - 1));
        }

        /// <summary>Ohne X-ANREDE wird eine Anrede am Anfang des Namenspräfixes („Herr Dr.“) zur Anrede.</summary>
        private static void SplitSalutation(Dictionary<string, string?> fields)
        {
            // An explicit Anrede from X-ANREDE is kept as it is.
            if (fields.TryGetValue("Anrede", out var anrede) && !string.IsNullOrWhiteSpace(anrede)) return;
            if (!fields.TryGetValue("Praefix", out var prefix) || string.IsNullOrWhiteSpace(prefix)) return;
            // At most two parts: "Herr Dr." gives Anrede "Herr" and Praefix "Dr."; "Frau" alone
            // leaves Praefix null.
            var words = prefix!.Trim().Split([' '], 2);
            if (!Salutations.Contains(words[0], StringComparer.OrdinalIgnoreCase)) return;
            fields["Anrede"] = words[0];
            fields["Praefix"] = words.Length > 1 ? words[1] : null;
        }

        private static void ReadAddress(Dictionary<string, string?> fields, List<VCardProperty> addresses)
        {
            // The preferred address comes first, then the first HOME address, then the first of
            // any kind; all other ADR lines are ignored.
            var address = addresses.FirstOrDefault(a => a.IsPreferred) ?? addresses.FirstOrDefault(a => a.HasType("HOME")) ?? addresses.FirstOrDefault();
            if (address == null) return;
            var parts = SplitStructured(address.Value, 7);
            // The street field built next has street (part 2) first and extended address (part 1)
            // second, e.g. "Hauptstr. 1, Hinterhaus".
            fields["Postfach"] = parts[0];
            // Several street lines become one.
            fields["Strasse"] = string.Join(", ", new[] { parts[2], parts[1] }.Where(s => !string.IsNullOrWhiteSpace(s))
                .Select(s => s.Replace("\r\n", ", ").Trim()));
            fields["Ort"] = parts[3];
            // Part 4, the region, is not taken over.
            fields["PLZ"] = parts[5];
            fields["Land"] = parts[6];
        }

        /// <summary>
        /// Verteilt mehrere Werte (TEL, EMAIL, URL) auf die Felder: zuerst jeden in das Feld seines
        /// Typs, dann die übrigen in die noch freien Felder <paramref name="freeFields"/>. Bevorzugte
        /// Werte (PREF) kommen zuerst.
        /// </summary>
        private static void Distribute(Dictionary<string, string?> fields, List<VCardProperty> values, string[] freeFields,
            Func<VCardProperty, string?> fieldOfType, Func<VCardProperty, bool> onlyOwnField)
        {
            var pending = new List<(VCardProperty Property, string Value)>();
            // OrderBy is stable, so values of equal preference keep their order in the file.
            foreach (var property in values.OrderBy(p => p.IsPreferred ? 0 : 1))
            {
                string value = Unescape(property.Value).Trim();
                // Strips the URI prefixes that version 4.0 values can carry.
                if (value.StartsWith("tel:", StringComparison.OrdinalIgnoreCase)) value = value.Substring(4);
                if (value.StartsWith("mailto:", StringComparison.OrdinalIgnoreCase)) value = value.Substring(7);
                if (value.Length == 0) continue;
                string? field = fieldOfType(property);
                // A typed field is taken only when its key is not yet in the dictionary; otherwise
                // the value waits for a free field.
                if (field != null && !fields.ContainsKey(field)) fields[field] = value;
                else if (!onlyOwnField(property)) pending.Add((property, value));
            }
            foreach (var (_, value) in pending)
            {
                // Free fields are filled in array order; once all are taken, the remaining values
                // are dropped.
                string? free = freeFields.FirstOrDefault(f => !fields.ContainsKey(f));
                if (free == null) break;
                fields[free] = value;
            }
        }

        private static byte[]? ReadPhoto(VCardProperty photo)
        {
            string value = photo.Value.Trim();
            try
            {
                string? encoding = photo.Parameter("ENCODING");
                if (string.Equals(encoding, "b", StringComparison.OrdinalIgnoreCase) || string.Equals(encoding, "BASE64", StringComparison.OrdinalIgnoreCase)
                    || photo.HasType("BASE64"))
                {
                    // Whitespace left over from unfolding is removed before decoding.
                    return Convert.FromBase64String(Regex.Replace(value, @"\s", string.Empty));
                }
                if (value.StartsWith("data:", StringComparison.OrdinalIgnoreCase))
                {
                    int comma = value.IndexOf(',');
                    // Only a data: URI marked ";base64" is decoded; any other data: URI gives
                    // null.
                    return comma > 0 && value.Substring(0, comma).EndsWith(";base64", StringComparison.OrdinalIgnoreCase)
                        ? Convert.FromBase64String(value.Substring(comma + 1)) : null;
                }
                if (value.StartsWith("http://", StringComparison.OrdinalIgnoreCase) || value.StartsWith("https://", StringComparison.OrdinalIgnoreCase))
                {
                    // A photo that cannot be fetched within a few seconds is left out; the contact data still counts.
                    using var cancel = new CancellationTokenSource(TimeSpan.FromSeconds(10));
                    // Waits synchronously on the shared client, blocking the calling thread for at
                    // most the 10 seconds of the token.
                    using var response = HttpService.Client.GetAsync(value, cancel.Token).GetAwaiter().GetResult();
                    // A status outside the success range gives null.
                    return response.IsSuccessStatusCode ? response.Content.ReadAsByteArrayAsync().GetAwaiter().GetResult() : null;
                }
            }
            catch (Exception ex) when (ex is FormatException or HttpRequestException or OperationCanceledException)
            {
            }
            // Relative or other URIs and caught decoding or download errors all end here with
            // null.
            return null;
        }

        #endregion
    }
}

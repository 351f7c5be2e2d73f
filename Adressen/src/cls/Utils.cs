using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Globalization;
using System.Media;
using System.Text;

namespace Adressen.cls
{
    /// <summary>
    /// Helfer des Hauptfensters. Die Dateien Utils.*.cs teilen sich die Klasse nach Themen:
    /// Dialoge, Bilder, Sicherungen, Listen und Update-Prüfung.
    /// </summary>
    public static partial class Utils
    {
        private static readonly CultureInfo German = CultureInfo.GetCultureInfo("de-DE");

        /// <summary>Größe in Byte als kurzer Text, z. B. "0 B", "512 B", "1,5 KB", "12,3 MB".</summary>
        public static string FormatBytes(long bytes)
        {
            string[] units = ["B", "KB", "MB", "GB", "TB"];
            double size = bytes;
            int unit = 0;
            while (Math.Abs(size) >= 1024 && unit < units.Length - 1)
            {
                size /= 1024;
                unit++;
            }
            return unit == 0 ? $"{bytes} B" : $"{size.ToString("0.#", German)} {units[unit]}";
        }

        /// <summary>
        /// Ersetzt Zeichen, die in Dateinamen unter Windows nicht erlaubt sind, durch "_" (auch auf
        /// Systemen, die weniger Zeichen verbieten, damit die Namen überall gültig sind).
        /// </summary>
        public static string SanitizeFileName(string fileName)
        {
            var invalid = new HashSet<char>(Path.GetInvalidFileNameChars()) { '<', '>', ':', '"', '/', '\\', '|', '?', '*' };
            var builder = new StringBuilder(fileName.Length);
            foreach (char c in fileName)
            {
                builder.Append(invalid.Contains(c) || char.IsControl(c) ? '_' : c);
            }
            // Windows entfernt Punkte und Leerzeichen am Ende stillschweigend.
            return builder.ToString().TrimEnd('.', ' ');
        }

        /// <summary>Legt den Text in die Zwischenablage; ein leerer Text leert sie.</summary>
        public static void SetClipboardText(string text)
        {
            if (string.IsNullOrEmpty(text)) Clipboard.Clear();
            else Clipboard.SetText(text);
        }

        /// <summary>Ist die Zeile vollständig in den sichtbaren Bereich gescrollt?</summary>
        public static bool RowIsVisible(DataGridView dgv, DataGridViewRow row)
        {
            int first = dgv.FirstDisplayedScrollingRowIndex;
            if (row.Index < 0 || first < 0) return false;
            return row.Index >= first && row.Index < first + dgv.DisplayedRowCount(false);
        }

        /// <summary>
        /// Bringt eine Rufnummer in eine vergleichbare Form: nur Ziffern, deutsche Vorwahl (+49,
        /// 0049, auch mit "(0)") als führende 0, andere Ländervorwahlen mit 00. Ohne Ziffern: "".
        /// Beispiele: "+49 (0)30 123-45" → "03012345", "0049 171 2345" → "01712345",
        /// "+43 1 234" → "00431234".
        /// </summary>
        public static string NormalizePhoneNumber(string number)
        {
            if (string.IsNullOrWhiteSpace(number)) return string.Empty;
            string text = number.Trim().Replace("(0)", string.Empty);
            var digits = new StringBuilder(text.Length + 1);
            if (text.StartsWith("+", StringComparison.Ordinal)) digits.Append("00");
            foreach (char c in text)
            {
                if (c >= '0' && c <= '9') digits.Append(c);
            }
            string result = digits.ToString();
            if (result.StartsWith("0049", StringComparison.Ordinal)) result = "0" + result.Substring(4);
            return result;
        }

        /// <summary>
        /// Spielt den Klingelton für eingehende Anrufe: die Datei "Anruf.wav" im Programmordner,
        /// sonst den Systemklang. Ein Fehler beim Abspielen stört die Anrufanzeige nicht.
        /// </summary>
        public static void PlayIncomingCallSound(string startupPath)
        {
            try
            {
                string soundFile = Path.Combine(startupPath, "Anruf.wav");
                if (File.Exists(soundFile))
                {
                    using var player = new SoundPlayer(soundFile);
                    player.Play();
                }
                else
                {
                    SystemSounds.Asterisk.Play();
                }
            }
            catch (Exception ex) when (ex is IOException or InvalidOperationException or TimeoutException)
            {
                System.Diagnostics.Trace.TraceWarning($"Anrufklang: {ex.Message}");
            }
        }

        /// <summary>
        /// Liest ein Datum im Format TT.MM.JJJJ aus dem Text eines MaskedTextBox (Leerstellen der
        /// Maske werden entfernt, z. B. " 1. 2.2024").
        /// </summary>
        public static bool TryParseInput(string text, out DateTime result)
        {
            string compact = (text ?? string.Empty).Replace(" ", string.Empty);
            return DateTime.TryParseExact(compact, ["d.M.yyyy", "dd.MM.yyyy"], German, DateTimeStyles.None, out result);
        }

        /// <summary>Bringt ein offenes Writer-Fenster von LibreOffice nach vorn; false, wenn keines offen ist.</summary>
        public static bool TryFocusOpenWriter()
        {
            nint hwnd = NativeMethods.GetLastVisibleHandleByTitleEnd("– LibreOffice Writer");
            if (hwnd == 0) return false;
            NativeMethods.SetForegroundWindow(hwnd);
            return true;
        }

        /// <summary>Alle Steuerelemente unterhalb von <paramref name="root"/>, auch verschachtelte.</summary>
        public static IEnumerable<Control> GetAllControls(Control root)
        {
            foreach (Control child in root.Controls)
            {
                yield return child;
                foreach (Control grandChild in GetAllControls(child))
                {
                    yield return grandChild;
                }
            }
        }

        /// <summary>Zeichnet einen Text (z. B. ein Sonderzeichen) zentriert in ein neues Bild.</summary>
        public static Image CreateIconFromText(string text, Font font, Color color, Size size)
        {
            var bitmap = new Bitmap(Math.Max(1, size.Width), Math.Max(1, size.Height));
            using (var graphics = Graphics.FromImage(bitmap))
            using (var brush = new SolidBrush(color))
            using (var format = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
            {
                graphics.Clear(Color.Transparent);
                graphics.TextRenderingHint = TextRenderingHint.AntiAliasGridFit;
                graphics.DrawString(text, font, brush, new RectangleF(0, 0, bitmap.Width, bitmap.Height), format);
            }
            return bitmap;
        }

        /// <summary>
        /// Beginnt die Datei mit der Kennung einer SQLite-Datenbank ("SQLite format 3\0")? Eine
        /// fehlende, leere oder unlesbare Datei ergibt false.
        /// </summary>
        public static bool IsSQLite(string path)
        {
            byte[] header = Encoding.ASCII.GetBytes("SQLite format 3\0");
            try
            {
                if (!File.Exists(path)) return false;
                using var stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
                var buffer = new byte[header.Length];
                int read = 0;
                while (read < buffer.Length)
                {
                    int n = stream.Read(buffer, read, buffer.Length - read);
                    if (n == 0) return false;
                    read += n;
                }
                return buffer.SequenceEqual(header);
            }
            catch (Exception ex) when (ex is IOException or UnauthorizedAccessException or ArgumentException or NotSupportedException)
            {
                return false;
            }
        }

        /// <summary>
        /// Bereitet die Graphics einer Druckseite vor und gibt ihre Einheiten je 1/100 Zoll zurück. Windows druckt in
        /// 1/100 Zoll (PageUnit Display). Monos Druck-Graphics zeichnet jede Einheit als Punkt, welche PageUnit auch
        /// gilt, misst Schriften aber wie auf einem 96-dpi-Bildschirm: um 72/96 skaliert ist ihre Einheit 1/96 Zoll, und
        /// die Buchstaben haben ihre Punktgröße. PageUnit Point braucht Mono nur, damit DrawString im Rechteck an dessen
        /// Rand abschneidet (bei Display schon bei 72/96 davon); Font.GetHeight gibt dann Punkte statt 1/96 Zoll.
        /// </summary>
        public static float PreparePrintGraphics(Graphics g)
        {
            if (Type.GetType("Mono.Runtime") == null) return 1F;
            g.ScaleTransform(72F / 96, 72F / 96);
            g.PageUnit = GraphicsUnit.Point;
            return 0.96F;
        }

        /// <summary>Umriss eines Rechtecks mit abgerundeten Ecken (Radius in Pixel).</summary>
        public static GraphicsPath GetRoundedRectanglePath(Rectangle rect, int radius)
        {
            var path = new GraphicsPath();
            int diameter = Math.Min(radius * 2, Math.Min(rect.Width, rect.Height));
            if (diameter <= 0)
            {
                path.AddRectangle(rect);
                return path;
            }
            var arc = new Rectangle(rect.Location, new Size(diameter, diameter));
            path.AddArc(arc, 180, 90);
            arc.X = rect.Right - diameter;
            path.AddArc(arc, 270, 90);
            arc.Y = rect.Bottom - diameter;
            path.AddArc(arc, 0, 90);
            arc.X = rect.Left;
            path.AddArc(arc, 90, 90);
            path.CloseFigure();
            return path;
        }

        /// <summary>
        /// Ist eine Update-Prüfung fällig? UpdateIndex 0 = täglich (an einem neuen Tag),
        /// 1 = wöchentlich, 2 = monatlich, 3 = niemals; andere Werte gelten wie täglich.
        /// </summary>
        public static bool IsUpdateCheckDue(int updateIndex, DateTime lastUpdateCheck)
        {
            DateTime now = DateTime.Now;
            return updateIndex switch
            {
                1 => now >= lastUpdateCheck.AddDays(7),
                2 => now >= lastUpdateCheck.AddMonths(1),
                3 => false,
                _ => now.Date > lastUpdateCheck.Date,
            };
        }
    }
}

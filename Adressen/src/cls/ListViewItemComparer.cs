/*
 * Sorts list items by the text of one column. Compare reads both cells through CellText, ranks
 * them with CompareValues, and negates the result for descending order. CompareValues tries a date
 * comparison first, then a size comparison, and otherwise falls back to culture-aware text that
 * ignores case.
 */
using System.Collections;
using System.Globalization;
using System.Text.RegularExpressions;

namespace Adressen.cls
{
    /// <summary>
    /// Sortiert die Dokumentenliste nach einer Spalte. Datumsangaben („dd.MM.yyyy HH:mm“) und
    /// Dateigrößen („12 Bytes“, „1,5 KB“ …) werden nach ihrem Wert verglichen, alles andere als Text.
    /// Leere Zellen (Datei nicht gefunden) gelten als kleinster Wert.
    /// </summary>
    public class ListViewItemComparer : IComparer
    {
        private const int DateColumn = 2;
        /// <summary>
        /// Captures the number with its separators and the unit, so "1,5 KB" gives "1,5" and "KB".
        /// </summary>
        private static readonly Regex SizePattern = new(@"^\s*(\d+(?:[.,]\d+)*)\s*(Bytes?|B|KB|KiB|MB|MiB|GB|GiB|TB|TiB)\s*$", RegexOptions.IgnoreCase);
        private static readonly string[] DateFormats = ["dd.MM.yyyy HH:mm", "dd.MM.yyyy HH:mm:ss", "dd.MM.yyyy"];

        private readonly int _column;
        private readonly SortOrder _order;

        /// <summary>Neueste Dokumente zuerst (Änderungsdatum absteigend).</summary>
        public ListViewItemComparer() : this(DateColumn, SortOrder.Descending) { }

        public ListViewItemComparer(int column, SortOrder order)
        {
            _column = column;
            _order = order;
        }

        public int Compare(object? x, object? y)
        {
            string textX = CellText(x as ListViewItem);
            string textY = CellText(y as ListViewItem);
            int result = CompareValues(textX, textY);
            // Negating also reverses empty cells, so they sort last when descending.
            return _order == SortOrder.Descending ? -result : result;
        }

        private string CellText(ListViewItem? item)
        {
            // A missing item or an out-of-range column yields empty text, which ranks lowest.
            if (item == null || _column < 0 || _column >= item.SubItems.Count) return string.Empty;
            return item.SubItems[_column].Text ?? string.Empty;
        }

        private static int CompareValues(string x, string y)
        {
            bool emptyX = string.IsNullOrWhiteSpace(x), emptyY = string.IsNullOrWhiteSpace(y);
            // Two empty cells are equal; one empty cell is smaller than any text.
            if (emptyX || emptyY) return emptyX == emptyY ? 0 : (emptyX ? -1 : 1);

            // Both cells must parse as the same kind; a date against a size or plain text falls
            // through to text comparison.
            if (TryParseDate(x, out var dateX) && TryParseDate(y, out var dateY)) return dateX.CompareTo(dateY);
            if (TryParseSize(x, out var sizeX) && TryParseSize(y, out var sizeY)) return sizeX.CompareTo(sizeY);
            return string.Compare(x, y, StringComparison.CurrentCultureIgnoreCase);
        }

        private static bool TryParseDate(string text, out DateTime date) =>
            DateTime.TryParseExact(text.Trim(), DateFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, out date);

        /// <summary>Liest eine formatierte Dateigröße als Anzahl Bytes.</summary>
        internal static bool TryParseSize(string text, out double bytes)
        {
            bytes = 0;
            var match = SizePattern.Match(text);
            if (!match.Success) return false;
            string number = match.Groups[1].Value;
            string unit = match.Groups[2].Value.ToUpperInvariant();
            // This covers "B", "Byte" and "Bytes", so "1.234 Bytes" becomes 1234.
            if (unit.StartsWith("B"))
            {
                // Whole bytes: every separator is a thousands separator.
                number = number.Replace(".", string.Empty).Replace(",", string.Empty);
            }
            else if (number.Contains(','))
            {
                // German style: comma for decimals, dot for thousands.
                number = number.Replace(".", string.Empty).Replace(',', '.');
            }
            // Without a comma a dot stays a decimal point ("1.5 MB" gives 1.5), while "1.234.567
            // KB" fails to parse and returns false.
            if (!double.TryParse(number, NumberStyles.Float, CultureInfo.InvariantCulture, out double value)) return false;
            // K, M, G and T give powers 1 to 4, so "1,5 KB" becomes 1.5 × 1024 = 1536.
            int power = unit.StartsWith("B") ? 0 : "KMGT".IndexOf(unit[0]) + 1;
            bytes = value * Math.Pow(1024, power);
            return true;
        }
    }
}

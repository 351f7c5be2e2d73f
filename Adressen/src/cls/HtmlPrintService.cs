using System.Globalization;
using System.Text;

namespace Adressen.cls
{
    /// <summary>
    /// „Liste drucken“: schreibt die sichtbaren Zeilen und Spalten einer Tabelle als HTML-Datei in
    /// den Temp-Ordner und öffnet sie im Browser, der gleich den Druckdialog zeigt (Drucken oder
    /// „Als PDF speichern“).
    /// </summary>
    public static class HtmlPrintService
    {
        // Compact layout: these columns are merged into one column each, at the place of the first
        // visible member. Names are matched against the column's property name or its name.
        private static readonly (string Header, string[] Members, bool OneLine, bool Labels)[] CompactGroups =
        [
            ("Name", ["Anrede", "Praefix", "Vorname", "Zwischenname", "Nickname", "Nachname", "Suffix"], true, false),
            ("Anschrift", ["Firma", "Unternehmen", "Position", "Strasse", "Postfach", "PLZ", "Ort", "Land"], false, false),
            ("Kommunikation", ["Telefon1", "Telefon2", "Mobil", "Fax", "Mail1", "Mail2", "Internet"], false, true)
        ];

        public static void ExportToHtmlAndPrint(DataGridView dgv, string name, bool compact)
        {
            string fileName = string.Concat(name.Split(Path.GetInvalidFileNameChars()));
            string path = Path.Combine(Path.GetTempPath(), $"{fileName}_{DateTime.Now:yyyyMMdd_HHmmss}.html");
            try
            {
                File.WriteAllText(path, BuildHtml(dgv, name, compact), new UTF8Encoding(false));
                Utils.ShellOpen(path);
            }
            catch (Exception ex)
            {
                MessageBox.Show(dgv.FindForm(), $"Die Liste konnte nicht an den Browser übergeben werden.\n\n{path}\n\n{ex.Message}",
                    "HTML-Export", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>Das HTML-Dokument mit den sichtbaren Zeilen und Spalten von <paramref name="dgv"/>.</summary>
        internal static string BuildHtml(DataGridView dgv, string name, bool compact)
        {
            var columns = dgv.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).OrderBy(c => c.DisplayIndex).ThenBy(c => c.Index).ToList();
            var rows = dgv.Rows.Cast<DataGridViewRow>().Where(r => r.Visible && !r.IsNewRow).ToList();
            var layout = BuildLayout(columns, compact);

            var html = new StringBuilder();
            html.AppendLine("<!DOCTYPE html>");
            html.AppendLine("<html lang=\"de\">");
            html.AppendLine("<head>");
            html.AppendLine("<meta charset=\"utf-8\">");
            html.AppendLine($"<title>{Encode(name)}</title>");
            html.AppendLine("<style>");
            html.AppendLine("body { font-family: 'Segoe UI', Arial, sans-serif; font-size: 10pt; margin: 1em; }");
            html.AppendLine("h1 { font-size: 14pt; margin: 0 0 0.2em 0; } p.info { color: #555; margin: 0 0 1em 0; }");
            html.AppendLine("table { border-collapse: collapse; width: 100%; }");
            html.AppendLine("th, td { border: 1px solid #999; padding: 3px 5px; text-align: left; vertical-align: top; }");
            html.AppendLine("th { background: #e8e8e8; } tr:nth-child(even) td { background: #f6f6f6; }");
            html.AppendLine("thead { display: table-header-group; } tr { page-break-inside: avoid; }");
            html.AppendLine($"@page {{ size: {(layout.Count > 6 ? "landscape" : "portrait")}; margin: 1.5cm; }}");
            html.AppendLine("</style>");
            html.AppendLine("</head>");
            html.AppendLine("<body onload=\"window.print()\">");
            html.AppendLine($"<h1>{Encode(name)}</h1>");
            html.AppendLine($"<p class=\"info\">{rows.Count} Einträge, Stand {DateTime.Now.ToString("dd.MM.yyyy HH:mm", CultureInfo.InvariantCulture)}</p>");
            html.AppendLine("<table>");
            html.Append("<thead><tr>");
            foreach (var column in layout) html.Append("<th>").Append(Encode(column.Header)).Append("</th>");
            html.AppendLine("</tr></thead>");
            html.AppendLine("<tbody>");
            foreach (var row in rows)
            {
                html.Append("<tr>");
                foreach (var column in layout) html.Append("<td>").Append(column.Render(row)).Append("</td>");
                html.AppendLine("</tr>");
            }
            html.AppendLine("</tbody>");
            html.AppendLine("</table>");
            html.AppendLine("</body>");
            html.AppendLine("</html>");
            return html.ToString();
        }

        private sealed class OutputColumn(string header, Func<DataGridViewRow, string> render)
        {
            public string Header { get; } = header;
            public Func<DataGridViewRow, string> Render { get; } = render;
        }

        private static List<OutputColumn> BuildLayout(List<DataGridViewColumn> columns, bool compact)
        {
            var layout = new List<OutputColumn>();
            var done = new HashSet<DataGridViewColumn>();
            foreach (var column in columns)
            {
                if (done.Contains(column)) continue;
                var group = compact ? CompactGroups.FirstOrDefault(g => g.Members.Contains(KeyOf(column), StringComparer.OrdinalIgnoreCase)) : default;
                if (group.Members == null)
                {
                    done.Add(column);
                    layout.Add(new OutputColumn(column.HeaderText, row => Encode(CellText(row, column))));
                    continue;
                }
                // Members in the group's own order, so that e.g. PLZ comes before Ort.
                var members = group.Members
                    .Select(m => columns.FirstOrDefault(c => string.Equals(KeyOf(c), m, StringComparison.OrdinalIgnoreCase)))
                    .Where(c => c != null).Cast<DataGridViewColumn>().ToList();
                foreach (var member in members) done.Add(member);
                layout.Add(new OutputColumn(group.Header, row => RenderGroup(row, members, group.OneLine, group.Labels)));
            }
            return layout;
        }

        private static string RenderGroup(DataGridViewRow row, List<DataGridViewColumn> members, bool oneLine, bool labels)
        {
            var parts = new List<string>();
            for (int i = 0; i < members.Count; i++)
            {
                string value = CellText(row, members[i]);
                if (string.IsNullOrWhiteSpace(value)) continue;
                string key = KeyOf(members[i]);
                // PLZ and Ort share a line.
                if (!oneLine && key.Equals("Ort", StringComparison.OrdinalIgnoreCase) && i > 0
                    && KeyOf(members[i - 1]).Equals("PLZ", StringComparison.OrdinalIgnoreCase) && !string.IsNullOrWhiteSpace(CellText(row, members[i - 1])))
                {
                    parts[parts.Count - 1] += " " + Encode(value);
                    continue;
                }
                parts.Add(labels ? $"{Encode(members[i].HeaderText)}: {Encode(value)}" : Encode(value));
            }
            return string.Join(oneLine ? " " : "<br>", parts);
        }

        private static string KeyOf(DataGridViewColumn column) =>
            string.IsNullOrEmpty(column.DataPropertyName) ? column.Name : column.DataPropertyName;

        private static string CellText(DataGridViewRow row, DataGridViewColumn column)
        {
            var cell = row.Cells[column.Index];
            object? value;
            try { value = cell.FormattedValue; }
            catch (Exception) { value = cell.Value; }
            return value switch
            {
                null or DBNull or Image => string.Empty,
                bool flag => flag ? "✓" : string.Empty,
                CheckState state => state == CheckState.Checked ? "✓" : string.Empty,
                _ => value.ToString()?.Trim() ?? string.Empty
            };
        }

        // Only the markup characters are replaced; umlauts stay readable in the UTF-8 file.
        private static string Encode(string text) => text
            .Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("\"", "&quot;")
            .Replace("\r\n", "<br>").Replace("\n", "<br>");
    }
}

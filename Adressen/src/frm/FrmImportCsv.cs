/*
 * Reads a delimited text file, lets the user map each column to an address field, and writes the
 * data rows as address records into the open database or a newly created one. LoadFile parses the
 * file through ReadCsv into _rows and fills the mapping grid from the header row and the first
 * data row. Changing the separator or encoding reads the file again. ImportButton_Click checks the
 * input, then Import turns the grid into a column-to-field list, builds Adresse objects through
 * SetField and group lookups, saves them once, and sets TargetDatabasePath.
 */
using System.Globalization;
using System.Reflection;
using System.Text;
using Microsoft.Data.Sqlite;
using Microsoft.EntityFrameworkCore;

namespace Adressen.frm
{
    /// <summary>
    /// Imports a CSV file (at least the format of "Exportieren…": ";" separated, quoted, UTF-8 with BOM,
    /// a header of field names) into the open database or a new .adb file. Each CSV column is mapped to a
    /// field; "Gruppen" is a comma list of group names and "Id" is never imported.
    /// </summary>
    public partial class FrmImportCsv : Form
    {
        /// <summary>
        /// Marks a column to skip in the grid's field column; Import turns this entry into null.
        /// </summary>
        private const string NotImported = "(nicht importieren)";
        /// <summary>
        /// TryParseExact tries these in order before the general German parse, so "3.4.2021" fails
        /// the first format but matches "d.M.yyyy".
        /// </summary>
        private static readonly string[] DateFormats = ["dd.MM.yyyy", "d.M.yyyy", "yyyy-MM-dd", "dd.MM.yy"];
        /// <summary>
        /// Also used by Convert.ChangeType, so a number such as "3,5" reads as 3.5.
        /// </summary>
        private static readonly CultureInfo German = CultureInfo.GetCultureInfo("de-DE");

        private readonly List<string> _fields;
        private readonly string? _dbPath;
        /// <summary>
        /// The whole parsed file: index 0 is the header and the rest are records. Fewer than two
        /// rows means there is nothing to import.
        /// </summary>
        private List<string[]> _rows = [];

        public FrmImportCsv(List<string> fields, string? dbPath)
        {
            InitializeComponent();
            // Id is dropped in any casing so no column can be mapped onto it.
            _fields = fields.Where(f => !string.Equals(f, "Id", StringComparison.OrdinalIgnoreCase)).ToList();
            _dbPath = dbPath;
            fieldColumn.Items.Add(NotImported);
            fieldColumn.Items.AddRange(_fields.ToArray());
            separatorComboBox.SelectedIndex = 0;
            encodingComboBox.SelectedIndex = 0;
            // The open-database option is offered only when the path names an existing file;
            // otherwise the new-database option is preselected.
            bool hasOpenDb = !string.IsNullOrEmpty(dbPath) && File.Exists(dbPath);
            openDbRadioButton.Enabled = hasOpenDb;
            openDbRadioButton.Text = hasOpenDb ? $"In geöffnete Datenbank ({Path.GetFileName(dbPath)})" : "In geöffnete Datenbank (keine geöffnet)";
            openDbRadioButton.Checked = hasOpenDb;
            newDbRadioButton.Checked = !hasOpenDb;
        }

        /// <summary>
        /// The database file the records were written into.
        /// </summary>
        public string? TargetDatabasePath { get; private set; }

        /// <summary>
        /// Index 0 and any unknown index both give ';'. The cases must follow the item order of the
        /// combo box.
        /// </summary>
        private char Separator => separatorComboBox.SelectedIndex switch
        {
            1 => ',',
            2 => '\t',
            3 => '|',
            _ => ';'
        };

        /// <summary>
        /// Index 0 is UTF-8 without a BOM, 1 is code page 1252 and 2 is UTF-16 little endian. A BOM
        /// in the file still overrides this choice in ReadCsv.
        /// </summary>
        private Encoding SelectedEncoding => encodingComboBox.SelectedIndex switch
        {
            1 => Encoding.GetEncoding(1252),
            2 => Encoding.Unicode,
            _ => new UTF8Encoding(false)
        };

        /// <summary>
        /// Reads the file with the chosen separator and encoding and maps each column whose header
        /// names a field to that field.
        /// </summary>
        internal void LoadFile(string path)
        {
            fileTextBox.Text = path;
            _rows = ReadCsv(path, Separator, SelectedEncoding);
            // The grid is cleared before the empty-file return, so an empty file leaves no old
            // mapping behind.
            mappingDataGridView.Rows.Clear();
            if (_rows.Count == 0) return;
            string[] header = _rows[0];
            // A sample row shorter than the header shows an empty example for the missing columns.
            string[]? sample = _rows.Count > 1 ? _rows[1] : null;
            for (int i = 0; i < header.Length; i++)
            {
                string name = header[i].Trim();
                // Headers match field names ignoring case, so "nachname" maps to "Nachname";
                // unmatched headers start as not imported.
                string field = _fields.FirstOrDefault(f => string.Equals(f, name, StringComparison.OrdinalIgnoreCase)) ?? NotImported;
                string example = sample != null && i < sample.Length ? sample[i] : string.Empty;
                mappingDataGridView.Rows.Add(name, example, field);
            }
            // The count excludes the header but includes blank rows, which Import skips, so the
            // imported total can be lower.
            countLabel.Text = $"{_rows.Count - 1} Datensätze";
        }

        /// <summary>
        /// Writes every data row into the target file (a new database is made as "Neue Datenbank" makes one)
        /// and returns the number of records imported.
        /// </summary>
        internal int Import(string targetPath, bool newDatabase)
        {
            // List position equals CSV column index because the grid rows were added in header
            // order. An empty cell yields null, which means skip.
            var mapping = mappingDataGridView.Rows.Cast<DataGridViewRow>()
                .Select(r => r.Cells[fieldColumn.Index].Value as string)
                .Select(f => f == NotImported ? null : f)
                .ToList();

            if (newDatabase)
            {
                // Releases pooled connections so the target file can be deleted and later
                // reopened.
                SqliteConnection.ClearAllPools();
                if (File.Exists(targetPath)) File.Delete(targetPath);
                using var createContext = new AdressenDbContext(targetPath);
                createContext.Database.EnsureCreated();
                createContext.Database.ExecuteSqlRaw("PRAGMA user_version = 5");
            }

            int count = 0;
            using (var context = new AdressenDbContext(targetPath))
            {
                // Existing groups are keyed by name ignoring case, so "Familie" in the file reuses
                // the stored group "familie".
                var groups = context.Gruppen.ToList().ToDictionary(g => g.Name, StringComparer.OrdinalIgnoreCase);
                foreach (var row in _rows.Skip(1))
                {
                    // A blank line in the middle of the file parses as a single empty cell and is
                    // skipped here.
                    if (row.All(string.IsNullOrWhiteSpace)) continue;
                    var adresse = new Adresse();
                    // Cells beyond the mapping are ignored, and short rows leave the remaining
                    // properties at their defaults.
                    for (int i = 0; i < mapping.Count && i < row.Length; i++)
                    {
                        string? field = mapping[i];
                        string value = row[i].Trim();
                        // Empty cells never overwrite a default. If two columns map to one field,
                        // the later non-empty one wins.
                        if (field == null || value.Length == 0) continue;
                        if (field == "Gruppen")
                        {
                            // "A, b ,a" yields "A" and "b"; "a" is dropped as a case-insensitive
                            // duplicate.
                            foreach (string name in value.Split(',').Select(n => n.Trim()).Where(n => n.Length > 0).Distinct(StringComparer.OrdinalIgnoreCase))
                            {
                                if (!groups.TryGetValue(name, out var gruppe))
                                {
                                    gruppe = new Gruppe { Name = name };
                                    context.Gruppen.Add(gruppe);
                                    // New groups are remembered so later rows in the same import
                                    // share one entity instead of creating another.
                                    groups[name] = gruppe;
                                }
                                adresse.Gruppen.Add(gruppe);
                            }
                        }
                        else
                        {
                            SetField(adresse, field, value);
                        }
                    }
                    context.Adressen.Add(adresse);
                    count++;
                }
                // One SaveChanges call writes all records and new groups; its exceptions reach
                // ImportButton_Click.
                context.SaveChanges();
            }
            SqliteConnection.ClearAllPools();
            TargetDatabasePath = targetPath;
            return count;
        }

        /// <summary>
        /// Sets a property of the address from its text; a value the property's type cannot take is left out.
        /// </summary>
        private static void SetField(Adresse adresse, string field, string value)
        {
            // A case-sensitive public lookup: a field with no writable property of that exact name
            // is ignored.
            PropertyInfo? property = typeof(Adresse).GetProperty(field);
            if (property == null || !property.CanWrite) return;
            // Unwraps Nullable so that, for example, int? is converted as int.
            Type type = Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType;
            object? converted = null;
            if (type == typeof(string))
            {
                converted = value;
            }
            else if (type == typeof(DateOnly) || type == typeof(DateTime))
            {
                if (DateTime.TryParseExact(value, DateFormats, German, DateTimeStyles.None, out var date)
                    || DateTime.TryParse(value, German, DateTimeStyles.None, out date))
                {
                    converted = type == typeof(DateOnly) ? DateOnly.FromDateTime(date) : date;
                }
            }
            else if (type == typeof(bool))
            {
                // bool.TryParse accepts "true" and "false" in any case. Any other text is true
                // only for the listed words and false otherwise, so an unknown value is set rather
                // than skipped.
                if (bool.TryParse(value, out bool flag)) converted = flag;
                else converted = value is "1" or "ja" or "Ja" or "wahr" or "Wahr";
            }
            else
            {
                // A failed conversion leaves converted null, and the property keeps its value.
                try { converted = Convert.ChangeType(value, type, German); }
                catch (Exception ex) when (ex is FormatException or InvalidCastException or OverflowException) { }
            }
            if (converted != null) property.SetValue(adresse, converted);
        }

        /// <summary>
        /// Splits CSV text into rows: fields in double quotes may hold separators and line breaks, and
        /// "" inside quotes stands for one quote. A byte-order mark decides the encoding when present.
        /// </summary>
        internal static List<string[]> ReadCsv(string path, char separator, Encoding encoding)
        {
            string text;
            // With BOM detection on, a byte-order mark selects the encoding instead of the chosen
            // one and is not part of the text.
            using (var reader = new StreamReader(path, encoding, true)) text = reader.ReadToEnd();
            var rows = new List<string[]>();
            var fields = new List<string>();
            var field = new StringBuilder();
            bool inQuotes = false;
            for (int i = 0; i < text.Length; i++)
            {
                char c = text[i];
                if (inQuotes)
                {
                    // Inside quotes, "a""b" yields a"b; a single quote closes the quoted part.
                    if (c == '"' && i + 1 < text.Length && text[i + 1] == '"') { field.Append('"'); i++; }
                    else if (c == '"') inQuotes = false;
                    else field.Append(c);
                }
                else if (c == '"') inQuotes = true;
                else if (c == separator) { fields.Add(field.ToString()); field.Clear(); }
                else if (c == '\r' || c == '\n')
                {
                    // CRLF counts as one line break; a lone CR or LF also ends the row.
                    if (c == '\r' && i + 1 < text.Length && text[i + 1] == '\n') i++;
                    fields.Add(field.ToString());
                    field.Clear();
                    rows.Add(fields.ToArray());
                    fields.Clear();
                }
                else field.Append(c);
            }
            // Keeps a last line that has no line break. Text ending in a line break adds no empty
            // row, and an unclosed quote makes the rest of the text one field.
            if (field.Length > 0 || fields.Count > 0)
            {
                fields.Add(field.ToString());
                rows.Add(fields.ToArray());
            }
            return rows;
        }

        private void BrowseButton_Click(object sender, EventArgs e)
        {
            using var openDialog = new OpenFileDialog { Filter = "CSV-Datei (*.csv)|*.csv|Alle Dateien (*.*)|*.*" };
            if (openDialog.ShowDialog(this) == DialogResult.OK) ReloadFile(openDialog.FileName);
        }

        private void FormatComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Rereading rebuilds the grid, so mapping changes made by hand are lost when the
            // format changes.
            if (File.Exists(fileTextBox.Text)) ReloadFile(fileTextBox.Text);
        }

        /// <summary>
        /// Only file access errors are reported here; other exceptions pass to the caller.
        /// </summary>
        private void ReloadFile(string path)
        {
            try
            {
                LoadFile(path);
            }
            catch (Exception ex) when (ex is IOException or UnauthorizedAccessException)
            {
                MessageBox.Show(this, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void NewDbBrowseButton_Click(object sender, EventArgs e)
        {
            // Picking a file also selects the new-database option.
            using var saveDialog = new SaveFileDialog { Filter = "Adressen-Datenbank (*.adb)|*.adb", DefaultExt = "adb", FileName = "Import.adb" };
            if (saveDialog.ShowDialog(this) == DialogResult.OK)
            {
                newDbTextBox.Text = saveDialog.FileName;
                newDbRadioButton.Checked = true;
            }
        }

        private void ImportButton_Click(object sender, EventArgs e)
        {
            // Commits a combo box edit still open in the grid so Import reads the latest mapping.
            mappingDataGridView.EndEdit();
            bool newDatabase = newDbRadioButton.Checked;
            // The open-database option can only be checked when _dbPath named an existing file in
            // the constructor.
            string target = newDatabase ? newDbTextBox.Text.Trim() : _dbPath!;
            // Needs a header plus at least one data row, and a non-empty target path.
            if (_rows.Count < 2 || string.IsNullOrEmpty(target))
            {
                MessageBox.Show(this, _rows.Count < 2 ? "Bitte eine CSV-Datei mit Datensätzen wählen." : "Bitte eine Zieldatei angeben.",
                    Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }
            try
            {
                Cursor = Cursors.WaitCursor;
                int count = Import(target, newDatabase);
                Cursor = Cursors.Default;
                MessageBox.Show(this, $"{count} Datensätze wurden importiert.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                // Closes the modal dialog with OK; the caller can then read TargetDatabasePath.
                DialogResult = DialogResult.OK;
            }
            catch (Exception ex)
            {
                // On any failure the cursor is reset and the dialog stays open for another try.
                Cursor = Cursors.Default;
                MessageBox.Show(this, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }
}

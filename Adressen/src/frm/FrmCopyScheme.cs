/*
 * Edits a working copy of the stored copy schemes, each a name and a template with {field}
 * placeholders filled from the bookmark dictionary passed in. Picking a scheme loads its name and
 * template into the text boxes. Edits write back into the working copy and refresh the preview
 * through Expand. The _loading flag stops the list box and the text boxes from re-running each
 * other's change handlers. The copy button hands the list to the settings, with the scheme used
 * moved to the front.
 */
using System.Text.RegularExpressions;

namespace Adressen.frm
{
    /// <summary>
    /// Copy schemes: texts with {Feld} placeholders for the bookmark fields of the current record. The dialog
    /// shows the result for the current record and puts it on the clipboard itself; the schemes are kept in
    /// the settings object it is given.
    /// </summary>
    public partial class FrmCopyScheme : Form
    {
        /// <summary>
        /// Group 1 is the text between one pair of braces, so "{NAMEN}" yields NAMEN; in "{{x}}"
        /// only the inner "{x}" matches.
        /// </summary>
        private static readonly Regex Placeholder = new(@"\{([^{}]+)\}");
        private readonly AppSettings _settings;
        private readonly Dictionary<string, string> _bookmarks;
        private readonly List<CopyScheme> _schemes;
        private bool _loading;

        public FrmCopyScheme(AppSettings settings, Dictionary<string, string> bookmarks)
        {
            InitializeComponent();
            _settings = settings;
            _bookmarks = bookmarks;
            DialogColorScheme.Apply(this, settings.ColorScheme);
            // Each scheme is copied, so edits change the settings only when the copy button
            // assigns the list back.
            _schemes = settings.CopySchemes.Select(s => new CopyScheme { Name = s.Name, Template = s.Template }).ToList();
            if (_schemes.Count == 0)
            {
                // With nothing stored these defaults are added, so the list is never empty when
                // index 0 is selected below.
                _schemes.Add(new CopyScheme { Name = "Anschrift", Template = "{ANSCHRIFT}" });
                _schemes.Add(new CopyScheme { Name = "Name", Template = "{NAMEN}" });
                _schemes.Add(new CopyScheme { Name = "Kontakt", Template = "{NAMEN}\r\nTelefon: {Telefon1}\r\nMobil: {Mobil}\r\nE-Mail: {Mail1}" });
            }
            fieldsListBox.Items.AddRange(bookmarks.Keys.ToArray());
            foreach (var scheme in _schemes) schemesListBox.Items.Add(scheme.Name);
            schemesListBox.SelectedIndex = 0;
        }

        /// <summary>
        /// Fills in the placeholders; line breaks of the address block (\v) become new lines. A line whose
        /// placeholders are all empty is left out.
        /// </summary>
        internal static string Expand(string template, Dictionary<string, string> bookmarks)
        {
            var lines = new List<string>();
            foreach (string line in template.Replace("\r\n", "\n").Split('\n'))
            {
                bool hasPlaceholder = false, anyFilled = false;
                string expanded = Placeholder.Replace(line, m =>
                {
                    // Names missing from the bookmarks stay as literal text and do not count as
                    // placeholders, so such a line is never dropped.
                    if (!bookmarks.TryGetValue(m.Groups[1].Value, out var value)) return m.Value;
                    hasPlaceholder = true;
                    anyFilled |= !string.IsNullOrWhiteSpace(value);
                    return (value ?? string.Empty).Replace("\v", Environment.NewLine);
                });
                // "Mobil: {Mobil}" with an empty Mobil has a placeholder but none filled, so the
                // line is dropped. "Telefon: {Telefon1}" with a value is kept, as is any line
                // without known placeholders, blank lines included.
                if (!hasPlaceholder || anyFilled) lines.Add(expanded.TrimEnd());
            }
            return string.Join(Environment.NewLine, lines);
        }

        /// <summary>
        /// Null when nothing is selected, for example after the last scheme is deleted.
        /// </summary>
        private CopyScheme? Current => schemesListBox.SelectedIndex >= 0 ? _schemes[schemesListBox.SelectedIndex] : null;

        private void SchemesListBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Renaming replaces the list item, which must not reload the text boxes being typed in.
            if (_loading) return;
            _loading = true;
            nameTextBox.Text = Current?.Name ?? string.Empty;
            templateTextBox.Text = Current?.Template ?? string.Empty;
            _loading = false;
            UpdatePreview();
        }

        private void NameTextBox_TextChanged(object sender, EventArgs e)
        {
            if (_loading || Current == null) return;
            Current.Name = nameTextBox.Text;
            _loading = true;
            schemesListBox.Items[schemesListBox.SelectedIndex] = nameTextBox.Text;
            _loading = false;
        }

        private void TemplateTextBox_TextChanged(object sender, EventArgs e)
        {
            // While loading, the text comes from the scheme itself, so only the preview is
            // refreshed.
            if (!_loading && Current != null) Current.Template = templateTextBox.Text;
            UpdatePreview();
        }

        private void UpdatePreview() => previewTextBox.Text = Expand(templateTextBox.Text, _bookmarks);

        private void FieldsListBox_DoubleClick(object sender, EventArgs e)
        {
            if (fieldsListBox.SelectedItem is not string field) return;
            templateTextBox.SelectedText = "{" + field + "}";
            templateTextBox.Focus();
        }

        private void NewButton_Click(object sender, EventArgs e)
        {
            _schemes.Add(new CopyScheme { Name = "Neues Schema", Template = string.Empty });
            schemesListBox.Items.Add("Neues Schema");
            // Selecting the new entry runs SchemesListBox_SelectedIndexChanged, which loads its
            // name and empty template.
            schemesListBox.SelectedIndex = _schemes.Count - 1;
            nameTextBox.Focus();
        }

        private void DeleteButton_Click(object sender, EventArgs e)
        {
            int index = schemesListBox.SelectedIndex;
            if (index < 0) return;
            _schemes.RemoveAt(index);
            schemesListBox.Items.RemoveAt(index);
            // Keeps the same position or moves to the new last entry: deleting index 2 of 3
            // selects index 1. With none left, the handler runs directly and clears the boxes
            // because Current is null.
            if (_schemes.Count > 0) schemesListBox.SelectedIndex = Math.Min(index, _schemes.Count - 1);
            else SchemesListBox_SelectedIndexChanged(sender, e);
        }

        private void CopyButton_Click(object sender, EventArgs e)
        {
            if (Current is { } used)
            {
                // The scheme used last comes first next time.
                _schemes.Remove(used);
                _schemes.Insert(0, used);
            }
            // The working list itself is stored, now in most-recently-used order.
            _settings.CopySchemes = _schemes;
            // Clipboard.SetText rejects an empty string, so an empty preview leaves the clipboard
            // as it was.
            if (previewTextBox.TextLength > 0) Clipboard.SetText(previewTextBox.Text);
            DialogResult = DialogResult.OK;
        }
    }
}

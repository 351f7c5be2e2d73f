namespace Adressen.cls
{
    /// <summary>
    /// Suchen und Weitersuchen in einer (mehrzeiligen) TextBox: Strg+F bzw. „Suchen…“ fragt den
    /// Suchbegriff ab, F3 bzw. „Weitersuchen“ springt zum nächsten Treffer und beginnt am Ende
    /// wieder oben. Groß- und Kleinschreibung werden nicht unterschieden.
    /// </summary>
    public class TextBoxSearchManager
    {
        /// <summary>Der zuletzt eingegebene Suchbegriff.</summary>
        internal string SearchTerm { get; set; } = string.Empty;

        /// <summary>Fragt den Suchbegriff ab und markiert den nächsten Treffer ab der Einfügemarke.</summary>
        public void ShowSearchDialogAndSearch(TextBox textBox)
        {
            // A short single-line selection is the likely search term.
            string proposal = textBox.SelectionLength is > 0 and <= 100 && !textBox.SelectedText.Contains('\n')
                ? textBox.SelectedText
                : SearchTerm;

            // The search begins at the start of a selection, so a selected term is found itself.
            int start = textBox.SelectionStart;
            string? term = AskSearchTerm(textBox.FindForm(), proposal);
            if (string.IsNullOrEmpty(term)) return;
            SearchTerm = term!;

            // When the dialog closes, the main window restores the box's old selection through a
            // posted call (FrmAdressen_Activated). Posting the search as well lets it run after that.
            if (textBox.IsHandleCreated)
                textBox.BeginInvoke(new Action(() => { if (!textBox.IsDisposed) Find(textBox, start); }));
            else
                Find(textBox, start);
        }

        /// <summary>Sucht den letzten Suchbegriff hinter der aktuellen Auswahl; fragt ihn ab, falls es noch keinen gibt.</summary>
        public void FindNext(TextBox textBox)
        {
            if (string.IsNullOrEmpty(SearchTerm))
            {
                ShowSearchDialogAndSearch(textBox);
                return;
            }
            Find(textBox, textBox.SelectionStart + textBox.SelectionLength);
        }

        /// <summary>Markiert den ersten Treffer ab <paramref name="start"/>, sonst den ersten von oben.</summary>
        private void Find(TextBox textBox, int start)
        {
            string text = textBox.Text;
            start = Math.Min(Math.Max(start, 0), text.Length);
            int index = text.IndexOf(SearchTerm, start, StringComparison.CurrentCultureIgnoreCase);
            if (index < 0 && start > 0)
                index = text.IndexOf(SearchTerm, 0, StringComparison.CurrentCultureIgnoreCase);

            if (index < 0)
            {
                MessageBox.Show(textBox.FindForm(), $"„{SearchTerm}“ wurde nicht gefunden.", "Suchen",
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }

            textBox.Focus();
            textBox.Select(index, SearchTerm.Length);
            textBox.ScrollToCaret();
        }

        private static string? AskSearchTerm(IWin32Window? owner, string proposal)
        {
            using var dialog = new Form
            {
                Text = "Suchen",
                FormBorderStyle = FormBorderStyle.FixedDialog,
                StartPosition = owner == null ? FormStartPosition.CenterScreen : FormStartPosition.CenterParent,
                MinimizeBox = false,
                MaximizeBox = false,
                ShowInTaskbar = false,
                ClientSize = new Size(360, 92)
            };
            var label = new Label { Text = "Suchen &nach:", AutoSize = true, Location = new Point(12, 15) };
            var input = new TextBox { Text = proposal, Location = new Point(100, 12), Width = 248 };
            var okButton = new Button { Text = "&Suchen", DialogResult = DialogResult.OK, Location = new Point(192, 54), Size = new Size(75, 26) };
            var cancelButton = new Button { Text = "Abbrechen", DialogResult = DialogResult.Cancel, Location = new Point(273, 54), Size = new Size(75, 26) };
            dialog.Controls.AddRange([label, input, okButton, cancelButton]);
            dialog.AcceptButton = okButton;
            dialog.CancelButton = cancelButton;
            dialog.Shown += (_, _) => { input.Focus(); input.SelectAll(); };

            return dialog.ShowDialog(owner) == DialogResult.OK ? input.Text : null;
        }
    }
}

namespace Adressen.frm
{
    /// <summary>
    /// Advanced search: a search text per field, each optionally negated ("nicht"); a record matches when all
    /// filled-in fields match. The search can run over the whole list or refine the rows shown.
    /// </summary>
    public partial class FrmAdvSearch : Form
    {
        /// <summary>The searchable fields: property name (of Adresse and Contact, or "Gruppen") and caption.</summary>
        private static readonly (string Field, string Caption)[] SearchFields =
        [
            ("Anrede", "Anrede"), ("Praefix", "Titel"), ("Vorname", "Vorname"), ("Zwischenname", "Zwischenname"),
            ("Nachname", "Nachname"), ("Nickname", "Nickname"), ("Suffix", "Suffix"), ("Firma", "Unternehmen"),
            ("Position", "Position"), ("Strasse", "Adresse"), ("Postfach", "Postfach"), ("PLZ", "PLZ"), ("Ort", "Ort"),
            ("Land", "Land"), ("Telefon1", "Telefon 1"), ("Telefon2", "Telefon 2"), ("Mobil", "Mobil"), ("Fax", "Fax"),
            ("Mail1", "E-Mail 1"), ("Mail2", "E-Mail 2"), ("Internet", "Webseite"), ("Geburtstag", "Geburtstag (TT.MM.JJJJ)"),
            ("Gruppen", "Gruppen"), ("Notizen", "Notizen")
        ];

        public FrmAdvSearch(string? colorScheme, bool filterActive)
        {
            InitializeComponent();
            DialogColorScheme.Apply(this, colorScheme);
            foreach (var (field, caption) in SearchFields)
            {
                int index = criteriaDataGridView.Rows.Add(caption, string.Empty, false);
                criteriaDataGridView.Rows[index].Tag = field;
            }
            // Refining searches only the rows shown, so it needs an active filter or search.
            refineCheckBox.Enabled = filterActive;
        }

        public bool RefineSearch => refineCheckBox.Enabled && refineCheckBox.Checked;

        /// <summary>Fills the fields with earlier criteria.</summary>
        public void ApplyCriteria(AdvancedSearchCriteria criteria)
        {
            foreach (DataGridViewRow row in criteriaDataGridView.Rows)
            {
                var condition = criteria.Conditions.FirstOrDefault(c => c.Field == (string)row.Tag);
                row.Cells[textColumn.Index].Value = condition?.Text ?? string.Empty;
                row.Cells[negateColumn.Index].Value = condition?.Negate ?? false;
            }
        }

        /// <summary>The criteria of every field that has a search text.</summary>
        public AdvancedSearchCriteria BuildCriteria()
        {
            criteriaDataGridView.EndEdit();
            var criteria = new AdvancedSearchCriteria();
            foreach (DataGridViewRow row in criteriaDataGridView.Rows)
            {
                string text = (row.Cells[textColumn.Index].Value as string ?? string.Empty).Trim();
                if (text.Length == 0) continue;
                criteria.Conditions.Add(new AdvancedSearchCriteria.Condition((string)row.Tag, text, row.Cells[negateColumn.Index].Value is true));
            }
            return criteria;
        }

        private void CriteriaDataGridView_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            if (criteriaDataGridView.IsCurrentCellDirty) criteriaDataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        private void ClearButton_Click(object sender, EventArgs e)
        {
            criteriaDataGridView.CancelEdit();
            ApplyCriteria(new AdvancedSearchCriteria());
        }
    }
}

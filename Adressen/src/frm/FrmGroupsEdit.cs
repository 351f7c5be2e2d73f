namespace Adressen.frm
{
    /// <summary>
    /// Lists every group with its member count; a group can be renamed in place or marked for deletion.
    /// The reserved group "★" cannot be changed.
    /// </summary>
    public partial class FrmGroupsEdit : Form
    {
        private const string ReservedGroup = "★";

        public FrmGroupsEdit(Dictionary<string, int> groupCounts)
        {
            InitializeComponent();
            foreach (var group in groupCounts.OrderBy(g => g.Key, StringComparer.CurrentCultureIgnoreCase))
            {
                int index = groupsDataGridView.Rows.Add(group.Key, group.Value, false);
                var row = groupsDataGridView.Rows[index];
                row.Tag = group.Key;
                row.ReadOnly = group.Key == ReservedGroup;
            }
        }

        /// <summary>
        /// One entry per group: old name → new name; an empty value means delete, an unchanged name maps to itself.
        /// </summary>
        public Dictionary<string, string> GroupNameMap
        {
            get
            {
                var map = new Dictionary<string, string>();
                foreach (DataGridViewRow row in groupsDataGridView.Rows)
                {
                    string oldName = (string)row.Tag;
                    string newName = (row.Cells[nameColumn.Index].Value as string ?? string.Empty).Trim();
                    bool delete = row.Cells[deleteColumn.Index].Value is true;
                    map[oldName] = oldName == ReservedGroup ? oldName : delete ? string.Empty : newName;
                }
                return map;
            }
        }

        private void GroupsDataGridView_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            // A ticked check box counts at once, not only when the cell is left.
            if (groupsDataGridView.IsCurrentCellDirty) groupsDataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        private void OkButton_Click(object sender, EventArgs e)
        {
            groupsDataGridView.EndEdit();
            // Two groups with the same name cannot be stored, so a rename onto another remaining name is refused.
            var duplicate = GroupNameMap.Values.Where(n => n.Length > 0)
                .GroupBy(n => n, StringComparer.OrdinalIgnoreCase).FirstOrDefault(g => g.Count() > 1);
            if (duplicate != null)
            {
                MessageBox.Show(this, $"Der Gruppenname \"{duplicate.Key}\" kommt mehrfach vor.", Text,
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            DialogResult = DialogResult.OK;
        }
    }
}

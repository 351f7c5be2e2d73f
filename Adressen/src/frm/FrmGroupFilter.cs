namespace Adressen.frm
{
    /// <summary>
    /// Filters the list by group membership: each group can be included, excluded or left out.
    /// Both sets empty means no group filter.
    /// </summary>
    public partial class FrmGroupFilter : Form
    {
        public FrmGroupFilter(SortedSet<string> groups, bool filterActive, string colorScheme)
        {
            InitializeComponent();
            DialogColorScheme.Apply(this, colorScheme);
            // The items are copied: the contact set passed in can keep changing while the dialog is open.
            var names = groups.ToArray();
            includeListBox.Items.AddRange(names);
            excludeListBox.Items.AddRange(names);
            // Refining only makes sense when a filter or search already narrows the list.
            refineCheckBox.Enabled = filterActive;
        }

        public HashSet<string> IncludedGroups => CheckedNames(includeListBox);

        public HashSet<string> ExcludedGroups => CheckedNames(excludeListBox);

        public bool RefineExistingFilter => refineCheckBox.Enabled && refineCheckBox.Checked;

        private static HashSet<string> CheckedNames(CheckedListBox listBox) =>
            new(listBox.CheckedItems.Cast<string>(), StringComparer.OrdinalIgnoreCase);

        private void IncludeListBox_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            // A group cannot be included and excluded at once.
            if (e.NewValue == CheckState.Checked) excludeListBox.SetItemChecked(e.Index, false);
        }

        private void ExcludeListBox_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            if (e.NewValue == CheckState.Checked) includeListBox.SetItemChecked(e.Index, false);
        }

        private void ResetButton_Click(object sender, EventArgs e)
        {
            for (int i = 0; i < includeListBox.Items.Count; i++)
            {
                includeListBox.SetItemChecked(i, false);
                excludeListBox.SetItemChecked(i, false);
            }
        }
    }
}

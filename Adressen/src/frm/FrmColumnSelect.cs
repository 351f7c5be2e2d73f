namespace Adressen.frm
{
    /// <summary>
    /// Column chooser behind "Spalten auswählen…" and a right-click on a column header: a checked list of
    /// the grid's columns; OK shows the ticked ones and hides the others.
    /// </summary>
    public partial class FrmColumnSelect : Form
    {
        private readonly List<DataGridViewColumn> _columns;

        public FrmColumnSelect(DataGridView grid)
        {
            InitializeComponent();
            _columns = grid.Columns.Cast<DataGridViewColumn>().OrderBy(c => c.DisplayIndex).ToList();
            foreach (var column in _columns)
            {
                string caption = string.IsNullOrWhiteSpace(column.HeaderText) ? column.Name : column.HeaderText;
                columnsListBox.Items.Add(caption, column.Visible);
            }
        }

        private void OkButton_Click(object sender, EventArgs e)
        {
            for (int i = 0; i < _columns.Count; i++)
            {
                _columns[i].Visible = columnsListBox.GetItemChecked(i);
            }
        }
    }
}

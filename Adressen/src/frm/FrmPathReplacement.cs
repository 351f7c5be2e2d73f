namespace Adressen.frm
{
    /// <summary>
    /// Asks for a path part to search in the paths of missing documents and the text that replaces it.
    /// </summary>
    public partial class FrmPathReplacement : Form
    {
        public FrmPathReplacement()
        {
            InitializeComponent();
        }

        public string SearchText
        {
            get => searchTextBox.Text;
            set => searchTextBox.Text = value ?? string.Empty;
        }

        public string ReplaceText => replaceTextBox.Text;

        private void SearchTextBox_TextChanged(object sender, EventArgs e)
        {
            // An empty search text would match every path, so OK waits for one.
            okButton.Enabled = !string.IsNullOrWhiteSpace(searchTextBox.Text);
        }

        private void BrowseButton_Click(object sender, EventArgs e)
        {
            using var folderDialog = new FolderBrowserDialog { Description = "Neuen Ordner auswählen" };
            if (Directory.Exists(replaceTextBox.Text)) folderDialog.SelectedPath = replaceTextBox.Text;
            if (folderDialog.ShowDialog(this) == DialogResult.OK)
            {
                replaceTextBox.Text = folderDialog.SelectedPath;
            }
        }
    }
}

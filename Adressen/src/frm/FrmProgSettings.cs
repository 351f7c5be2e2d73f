/*
 * Loads each AppSettings value into its control, clamping or mapping it first so that an
 * out-of-range or unknown stored value still opens the dialog with a valid choice. OkButton_Click
 * then writes every control back into the same object the caller passed in and sets DialogResult,
 * so the caller sees the changes through its own reference. The browse buttons go through
 * BrowseFolder or BrowseFile, which only change a text box. A chosen path therefore reaches the
 * settings only when OK is pressed. The font and hotkey lists are filled before their values are
 * selected, because a selection can only match items already in a list.
 */
namespace Adressen.frm
{
    /// <summary>
    /// Program settings: appearance, start-up, saving and backups, documents and word processing,
    /// birthdays and the call monitor. The dialog edits the settings object it is given only on OK.
    /// </summary>
    public partial class FrmProgSettings : Form
    {
        /// <summary>
        /// The index in this array is used directly as colorSchemeComboBox.SelectedIndex in both
        /// directions, so the combo's items must keep the same order; index 0 stands for the empty
        /// scheme name.
        /// </summary>
        private static readonly string[] ColorSchemes = ["", "blue", "pale", "dark"];
        /// <summary>
        /// Held by reference and changed in place by OkButton_Click; the constructor only reads it.
        /// </summary>
        private readonly AppSettings _settings;

        public FrmProgSettings(AppSettings settings)
        {
            InitializeComponent();
            _settings = settings;
            DialogColorScheme.Apply(this, settings.ColorScheme);

            // The list holds installed font families, but Text is assigned below, so a stored name
            // that is not installed is still shown and saved back as typed.
            fontComboBox.Items.AddRange(FontFamily.Families.Select(f => f.Name).ToArray());
            // Hotkey keys: letters, digits and function keys, stored by their Keys name.
            hotkeyComboBox.Items.AddRange(Enumerable.Range('A', 26).Select(c => ((Keys)c).ToString())
                .Concat(Enumerable.Range(0, 10).Select(d => $"D{d}"))
                .Concat(Enumerable.Range(1, 12).Select(f => $"F{f}")).ToArray());

            // IndexOf returns -1 for an unknown name and Max turns that into 0; a null scheme is
            // looked up as the empty string, which is index 0.
            colorSchemeComboBox.SelectedIndex = Math.Max(0, Array.IndexOf(ColorSchemes, settings.ColorScheme ?? ""));
            fontComboBox.Text = string.IsNullOrWhiteSpace(settings.AppFontName) ? "Segoe UI" : settings.AppFontName;
            // A NumericUpDown throws when Value is set outside its range, so the size is clamped
            // to 9..12 first; a stored 14 shows and is saved back as 12, a stored 8 as 9.
            fontSizeNumericUpDown.Value = (decimal)Math.Min(12, Math.Max(9, settings.AppFontSize));
            showPlaceholderCheckBox.Checked = settings.ShowPlaceholderText;
            balloonTipCheckBox.Checked = settings.ShowBalloonTipMin2Tray;
            hotkeyCheckBox.Checked = settings.GlobalHotkeyEnabled;
            // Only a key name that is present in the list is selected; any other name, including
            // null, selects "A".
            hotkeyComboBox.SelectedItem = hotkeyComboBox.Items.Contains(settings.GlobalHotkeyKey ?? "") ? settings.GlobalHotkeyKey : "A";
            // Clamped to the four entries 0..3, so a stored -1 shows entry 0 and a stored 7 shows
            // entry 3.
            updateComboBox.SelectedIndex = Math.Min(3, Math.Max(0, settings.UpdateIndex));

            reloadRecentCheckBox.Checked = settings.ReloadRecent;
            standardFileTextBox.Text = settings.StandardFile ?? string.Empty;
            noAutoloadCheckBox.Checked = settings.NoAutoload;
            contactsAutoloadCheckBox.Checked = settings.ContactsAutoload;
            databaseFolderTextBox.Text = settings.DatabaseFolder ?? string.Empty;

            askBeforeSaveCheckBox.Checked = settings.AskBeforeSaveSQL;
            askBeforeSaveExpanderCheckBox.Checked = settings.AskBeforeSaveSQLExpander;
            neverAskForSaveCheckBox.Checked = settings.NeverAskForSave;
            askBeforeDeleteCheckBox.Checked = settings.AskBeforeDelete;
            dailyBackupCheckBox.Checked = settings.DailyBackup;
            backupDirectoryTextBox.Text = settings.BackupDirectory ?? string.Empty;
            zipBackupCheckBox.Checked = settings.AddZipBackup;
            zipDirectoryTextBox.Text = settings.AddZipDirectory ?? string.Empty;

            documentFolderTextBox.Text = settings.DocumentFolder ?? string.Empty;
            watchFolderCheckBox.Checked = settings.WatchFolder;
            // The nullable flag maps to three entries: null to 0, true to 1, false to 2.
            // OkButton_Click maps them back the same way, so both places must change together.
            wordProcessorComboBox.SelectedIndex = settings.WordProcessorProgram switch { true => 1, false => 2, null => 0 };
            mailMergeHintCheckBox.Checked = settings.ShowWordMailMergeHint;
            mailMergeTemplateTextBox.Text = settings.MailMergeTemplatePath ?? string.Empty;

            birthdayAddressShowCheckBox.Checked = settings.BirthdayAddressShow;
            birthdayContactShowCheckBox.Checked = settings.BirthdayContactShow;
            birthdayRemindDailyCheckBox.Checked = settings.BirthdayRemindDaily;
            // Clamped to 0 and the control's Maximum so that setting Value cannot throw; a stored
            // -3 shows as 0. The limit below is handled the same way.
            remindAfterNumericUpDown.Value = Math.Min(remindAfterNumericUpDown.Maximum, Math.Max(0, settings.BirthdayRemindAfter));
            remindLimitNumericUpDown.Value = Math.Min(remindLimitNumericUpDown.Maximum, Math.Max(0, settings.BirthdayRemindLimit));

            fritzEnabledCheckBox.Checked = settings.FritzMonitorEnabled;
            fritzHostTextBox.Text = settings.FritzBoxHost ?? string.Empty;
            fritzNumbersTextBox.Text = settings.FritzCalledNumbers ?? string.Empty;
            fritzContactsFirstCheckBox.Checked = settings.FritzContactsFirst;
            fritzSoundCheckBox.Checked = settings.FritzMonitorPlaySound;
        }

        /// <summary>Opens the dialog on the call-monitor page.</summary>
        public void SelectAnrufMonTab() => tabControl.SelectedTab = anrufMonTabPage;

        private void OkButton_Click(object sender, EventArgs e)
        {
            // The constructor never leaves the index below 0, so the lookup yields a scheme name,
            // and index 0 stores the empty string.
            _settings.ColorScheme = ColorSchemes[colorSchemeComboBox.SelectedIndex];
            // Text entries are trimmed, so a blank entry is stored as an empty string rather than
            // null; for the font, the constructor treats that as "use the default".
            _settings.AppFontName = fontComboBox.Text.Trim();
            _settings.AppFontSize = (float)fontSizeNumericUpDown.Value;
            _settings.ShowPlaceholderText = showPlaceholderCheckBox.Checked;
            _settings.ShowBalloonTipMin2Tray = balloonTipCheckBox.Checked;
            _settings.GlobalHotkeyEnabled = hotkeyCheckBox.Checked;
            // Null when nothing is selected.
            _settings.GlobalHotkeyKey = hotkeyComboBox.SelectedItem as string;
            _settings.UpdateIndex = updateComboBox.SelectedIndex;

            _settings.ReloadRecent = reloadRecentCheckBox.Checked;
            _settings.StandardFile = standardFileTextBox.Text.Trim();
            _settings.NoAutoload = noAutoloadCheckBox.Checked;
            _settings.ContactsAutoload = contactsAutoloadCheckBox.Checked;
            _settings.DatabaseFolder = databaseFolderTextBox.Text.Trim();

            _settings.AskBeforeSaveSQL = askBeforeSaveCheckBox.Checked;
            _settings.AskBeforeSaveSQLExpander = askBeforeSaveExpanderCheckBox.Checked;
            _settings.NeverAskForSave = neverAskForSaveCheckBox.Checked;
            _settings.AskBeforeDelete = askBeforeDeleteCheckBox.Checked;
            _settings.DailyBackup = dailyBackupCheckBox.Checked;
            _settings.BackupDirectory = backupDirectoryTextBox.Text.Trim();
            _settings.AddZipBackup = zipBackupCheckBox.Checked;
            _settings.AddZipDirectory = zipDirectoryTextBox.Text.Trim();

            _settings.DocumentFolder = documentFolderTextBox.Text.Trim();
            _settings.WatchFolder = watchFolderCheckBox.Checked;
            // Any index other than 1 or 2 stores null, including -1 for no selection.
            _settings.WordProcessorProgram = wordProcessorComboBox.SelectedIndex switch { 1 => true, 2 => false, _ => null };
            _settings.ShowWordMailMergeHint = mailMergeHintCheckBox.Checked;
            _settings.MailMergeTemplatePath = mailMergeTemplateTextBox.Text.Trim();

            _settings.BirthdayAddressShow = birthdayAddressShowCheckBox.Checked;
            _settings.BirthdayContactShow = birthdayContactShowCheckBox.Checked;
            _settings.BirthdayRemindDaily = birthdayRemindDailyCheckBox.Checked;
            // The decimal values are cast to int, which drops any fraction.
            _settings.BirthdayRemindAfter = (int)remindAfterNumericUpDown.Value;
            _settings.BirthdayRemindLimit = (int)remindLimitNumericUpDown.Value;

            _settings.FritzMonitorEnabled = fritzEnabledCheckBox.Checked;
            _settings.FritzBoxHost = fritzHostTextBox.Text.Trim();
            _settings.FritzCalledNumbers = fritzNumbersTextBox.Text.Trim();
            _settings.FritzContactsFirst = fritzContactsFirstCheckBox.Checked;
            _settings.FritzMonitorPlaySound = fritzSoundCheckBox.Checked;

            // Setting DialogResult closes the modal dialog and tells the caller that the settings
            // were changed.
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// The dialog starts in the current folder only when the text names an existing one.
        /// Cancelling leaves the text unchanged.
        /// </summary>
        private void BrowseFolder(TextBox target)
        {
            using var folderDialog = new FolderBrowserDialog();
            if (Directory.Exists(target.Text)) folderDialog.SelectedPath = target.Text;
            if (folderDialog.ShowDialog(this) == DialogResult.OK) target.Text = folderDialog.SelectedPath;
        }

        /// <summary>
        /// CheckFileExists only accepts an existing file. The current text is preselected only when
        /// it is an existing file, and cancelling leaves the text unchanged.
        /// </summary>
        private void BrowseFile(TextBox target, string filter)
        {
            using var openDialog = new OpenFileDialog { Filter = filter, CheckFileExists = true };
            if (File.Exists(target.Text)) openDialog.FileName = target.Text;
            if (openDialog.ShowDialog(this) == DialogResult.OK) target.Text = openDialog.FileName;
        }

        /// <summary>
        /// The database filter comes first, so it is the one preselected when the dialog opens.
        /// </summary>
        private void StandardFileButton_Click(object sender, EventArgs e) =>
            BrowseFile(standardFileTextBox, "Adressen-Datenbank (*.adb)|*.adb|Alle Dateien (*.*)|*.*");

        private void DatabaseFolderButton_Click(object sender, EventArgs e) => BrowseFolder(databaseFolderTextBox);

        private void BackupDirectoryButton_Click(object sender, EventArgs e) => BrowseFolder(backupDirectoryTextBox);

        private void ZipDirectoryButton_Click(object sender, EventArgs e) => BrowseFolder(zipDirectoryTextBox);

        private void DocumentFolderButton_Click(object sender, EventArgs e) => BrowseFolder(documentFolderTextBox);

        /// <summary>
        /// One filter entry covers all listed template types, with a catch-all entry as the second
        /// choice.
        /// </summary>
        private void MailMergeTemplateButton_Click(object sender, EventArgs e) =>
            BrowseFile(mailMergeTemplateTextBox, "Dokumente (*.docx;*.dotx;*.doc;*.odt;*.ott)|*.docx;*.dotx;*.doc;*.odt;*.ott|Alle Dateien (*.*)|*.*");
    }
}

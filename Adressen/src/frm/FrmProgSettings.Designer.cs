namespace Adressen.frm
{
    partial class FrmProgSettings
    {
        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// </summary>
        private void InitializeComponent()
        {
            tabControl = new TabControl();
            appearanceTabPage = new TabPage();
            startTabPage = new TabPage();
            saveTabPage = new TabPage();
            documentsTabPage = new TabPage();
            birthdayTabPage = new TabPage();
            anrufMonTabPage = new TabPage();
            colorSchemeLabel = new Label();
            colorSchemeComboBox = new ComboBox();
            fontLabel = new Label();
            fontComboBox = new ComboBox();
            fontSizeLabel = new Label();
            fontSizeNumericUpDown = new NumericUpDown();
            showPlaceholderCheckBox = new CheckBox();
            balloonTipCheckBox = new CheckBox();
            hotkeyCheckBox = new CheckBox();
            hotkeyComboBox = new ComboBox();
            updateLabel = new Label();
            updateComboBox = new ComboBox();
            reloadRecentCheckBox = new CheckBox();
            standardFileLabel = new Label();
            standardFileTextBox = new TextBox();
            standardFileButton = new Button();
            noAutoloadCheckBox = new CheckBox();
            contactsAutoloadCheckBox = new CheckBox();
            databaseFolderLabel = new Label();
            databaseFolderTextBox = new TextBox();
            databaseFolderButton = new Button();
            askBeforeSaveCheckBox = new CheckBox();
            askBeforeSaveExpanderCheckBox = new CheckBox();
            neverAskForSaveCheckBox = new CheckBox();
            askBeforeDeleteCheckBox = new CheckBox();
            dailyBackupCheckBox = new CheckBox();
            backupDirectoryTextBox = new TextBox();
            backupDirectoryButton = new Button();
            zipBackupCheckBox = new CheckBox();
            zipDirectoryTextBox = new TextBox();
            zipDirectoryButton = new Button();
            documentFolderLabel = new Label();
            documentFolderTextBox = new TextBox();
            documentFolderButton = new Button();
            watchFolderCheckBox = new CheckBox();
            wordProcessorLabel = new Label();
            wordProcessorComboBox = new ComboBox();
            mailMergeHintCheckBox = new CheckBox();
            mailMergeTemplateLabel = new Label();
            mailMergeTemplateTextBox = new TextBox();
            mailMergeTemplateButton = new Button();
            birthdayAddressShowCheckBox = new CheckBox();
            birthdayContactShowCheckBox = new CheckBox();
            birthdayRemindDailyCheckBox = new CheckBox();
            remindAfterLabel = new Label();
            remindAfterNumericUpDown = new NumericUpDown();
            remindLimitLabel = new Label();
            remindLimitNumericUpDown = new NumericUpDown();
            fritzEnabledCheckBox = new CheckBox();
            fritzHostLabel = new Label();
            fritzHostTextBox = new TextBox();
            fritzNumbersLabel = new Label();
            fritzNumbersTextBox = new TextBox();
            fritzContactsFirstCheckBox = new CheckBox();
            fritzSoundCheckBox = new CheckBox();
            okButton = new Button();
            cancelButton = new Button();
            tabControl.SuspendLayout();
            appearanceTabPage.SuspendLayout();
            startTabPage.SuspendLayout();
            saveTabPage.SuspendLayout();
            documentsTabPage.SuspendLayout();
            birthdayTabPage.SuspendLayout();
            anrufMonTabPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)fontSizeNumericUpDown).BeginInit();
            ((System.ComponentModel.ISupportInitialize)remindAfterNumericUpDown).BeginInit();
            ((System.ComponentModel.ISupportInitialize)remindLimitNumericUpDown).BeginInit();
            SuspendLayout();
            // 
            // tabControl
            // 
            tabControl.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            tabControl.Controls.Add(appearanceTabPage);
            tabControl.Controls.Add(startTabPage);
            tabControl.Controls.Add(saveTabPage);
            tabControl.Controls.Add(documentsTabPage);
            tabControl.Controls.Add(birthdayTabPage);
            tabControl.Controls.Add(anrufMonTabPage);
            tabControl.Location = new Point(12, 12);
            tabControl.Name = "tabControl";
            tabControl.SelectedIndex = 0;
            tabControl.Size = new Size(546, 300);
            tabControl.TabIndex = 0;
            // 
            // appearanceTabPage
            // 
            appearanceTabPage.Controls.Add(colorSchemeLabel);
            appearanceTabPage.Controls.Add(colorSchemeComboBox);
            appearanceTabPage.Controls.Add(fontLabel);
            appearanceTabPage.Controls.Add(fontComboBox);
            appearanceTabPage.Controls.Add(fontSizeLabel);
            appearanceTabPage.Controls.Add(fontSizeNumericUpDown);
            appearanceTabPage.Controls.Add(showPlaceholderCheckBox);
            appearanceTabPage.Controls.Add(balloonTipCheckBox);
            appearanceTabPage.Controls.Add(hotkeyCheckBox);
            appearanceTabPage.Controls.Add(hotkeyComboBox);
            appearanceTabPage.Controls.Add(updateLabel);
            appearanceTabPage.Controls.Add(updateComboBox);
            appearanceTabPage.Name = "appearanceTabPage";
            appearanceTabPage.Padding = new Padding(3);
            appearanceTabPage.TabIndex = 0;
            appearanceTabPage.Text = "Darstellung";
            appearanceTabPage.UseVisualStyleBackColor = true;
            // 
            // colorSchemeLabel
            // 
            colorSchemeLabel.AutoSize = true;
            colorSchemeLabel.Location = new Point(12, 17);
            colorSchemeLabel.Name = "colorSchemeLabel";
            colorSchemeLabel.Text = "&Farbschema:";
            // 
            // colorSchemeComboBox
            // 
            colorSchemeComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            colorSchemeComboBox.Items.AddRange(new object[] { "Standard", "Blau", "Hell", "Dunkel" });
            colorSchemeComboBox.Location = new Point(250, 14);
            colorSchemeComboBox.Name = "colorSchemeComboBox";
            colorSchemeComboBox.Size = new Size(270, 25);
            colorSchemeComboBox.TabIndex = 2;
            // 
            // fontLabel
            // 
            fontLabel.AutoSize = true;
            fontLabel.Location = new Point(12, 53);
            fontLabel.Name = "fontLabel";
            fontLabel.Text = "&Schriftart:";
            // 
            // fontComboBox
            // 
            fontComboBox.Location = new Point(250, 50);
            fontComboBox.Name = "fontComboBox";
            fontComboBox.Size = new Size(270, 25);
            fontComboBox.TabIndex = 4;
            // 
            // fontSizeLabel
            // 
            fontSizeLabel.AutoSize = true;
            fontSizeLabel.Location = new Point(12, 89);
            fontSizeLabel.Name = "fontSizeLabel";
            fontSizeLabel.Text = "Schrift&größe (pt):";
            // 
            // fontSizeNumericUpDown
            // 
            fontSizeNumericUpDown.Location = new Point(250, 86);
            fontSizeNumericUpDown.Maximum = new decimal(new int[] { 12, 0, 0, 0 });
            fontSizeNumericUpDown.Minimum = new decimal(new int[] { 9, 0, 0, 0 });
            fontSizeNumericUpDown.Name = "fontSizeNumericUpDown";
            fontSizeNumericUpDown.Size = new Size(80, 25);
            fontSizeNumericUpDown.TabIndex = 6;
            // 
            // showPlaceholderCheckBox
            // 
            showPlaceholderCheckBox.AutoSize = true;
            showPlaceholderCheckBox.Location = new Point(12, 124);
            showPlaceholderCheckBox.Name = "showPlaceholderCheckBox";
            showPlaceholderCheckBox.TabIndex = 7;
            showPlaceholderCheckBox.Text = "&Platzhaltertexte in leeren Feldern anzeigen";
            showPlaceholderCheckBox.UseVisualStyleBackColor = true;
            // 
            // balloonTipCheckBox
            // 
            balloonTipCheckBox.AutoSize = true;
            balloonTipCheckBox.Location = new Point(12, 160);
            balloonTipCheckBox.Name = "balloonTipCheckBox";
            balloonTipCheckBox.TabIndex = 8;
            balloonTipCheckBox.Text = "&Hinweis beim Minimieren in den Infobereich";
            balloonTipCheckBox.UseVisualStyleBackColor = true;
            // 
            // hotkeyCheckBox
            // 
            hotkeyCheckBox.AutoSize = true;
            hotkeyCheckBox.Location = new Point(12, 196);
            hotkeyCheckBox.Name = "hotkeyCheckBox";
            hotkeyCheckBox.TabIndex = 9;
            hotkeyCheckBox.Text = "Globale &Tastenkombination Strg+Alt+";
            hotkeyCheckBox.UseVisualStyleBackColor = true;
            // 
            // hotkeyComboBox
            // 
            hotkeyComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            hotkeyComboBox.Location = new Point(350, 194);
            hotkeyComboBox.Name = "hotkeyComboBox";
            hotkeyComboBox.Size = new Size(170, 25);
            hotkeyComboBox.TabIndex = 10;
            // 
            // updateLabel
            // 
            updateLabel.AutoSize = true;
            updateLabel.Location = new Point(12, 233);
            updateLabel.Name = "updateLabel";
            updateLabel.Text = "Nach &Updates suchen:";
            // 
            // updateComboBox
            // 
            updateComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            updateComboBox.Items.AddRange(new object[] { "täglich", "wöchentlich", "monatlich", "nie" });
            updateComboBox.Location = new Point(250, 230);
            updateComboBox.Name = "updateComboBox";
            updateComboBox.Size = new Size(270, 25);
            updateComboBox.TabIndex = 12;
            // 
            // startTabPage
            // 
            startTabPage.Controls.Add(reloadRecentCheckBox);
            startTabPage.Controls.Add(standardFileLabel);
            startTabPage.Controls.Add(standardFileTextBox);
            startTabPage.Controls.Add(standardFileButton);
            startTabPage.Controls.Add(noAutoloadCheckBox);
            startTabPage.Controls.Add(contactsAutoloadCheckBox);
            startTabPage.Controls.Add(databaseFolderLabel);
            startTabPage.Controls.Add(databaseFolderTextBox);
            startTabPage.Controls.Add(databaseFolderButton);
            startTabPage.Name = "startTabPage";
            startTabPage.Padding = new Padding(3);
            startTabPage.TabIndex = 1;
            startTabPage.Text = "Start";
            startTabPage.UseVisualStyleBackColor = true;
            // 
            // reloadRecentCheckBox
            // 
            reloadRecentCheckBox.AutoSize = true;
            reloadRecentCheckBox.Location = new Point(12, 16);
            reloadRecentCheckBox.Name = "reloadRecentCheckBox";
            reloadRecentCheckBox.TabIndex = 1;
            reloadRecentCheckBox.Text = "&Zuletzt geöffnete Datenbank laden";
            reloadRecentCheckBox.UseVisualStyleBackColor = true;
            // 
            // standardFileLabel
            // 
            standardFileLabel.AutoSize = true;
            standardFileLabel.Location = new Point(12, 53);
            standardFileLabel.Name = "standardFileLabel";
            standardFileLabel.Text = "&Standarddatenbank:";
            // 
            // standardFileTextBox
            // 
            standardFileTextBox.Location = new Point(250, 50);
            standardFileTextBox.Name = "standardFileTextBox";
            standardFileTextBox.Size = new Size(234, 25);
            standardFileTextBox.TabIndex = 3;
            // 
            // standardFileButton
            // 
            standardFileButton.Location = new Point(490, 49);
            standardFileButton.Name = "standardFileButton";
            standardFileButton.Size = new Size(30, 27);
            standardFileButton.TabIndex = 4;
            standardFileButton.Text = "…";
            standardFileButton.UseVisualStyleBackColor = true;
            standardFileButton.Click += StandardFileButton_Click;
            // 
            // noAutoloadCheckBox
            // 
            noAutoloadCheckBox.AutoSize = true;
            noAutoloadCheckBox.Location = new Point(12, 88);
            noAutoloadCheckBox.Name = "noAutoloadCheckBox";
            noAutoloadCheckBox.TabIndex = 5;
            noAutoloadCheckBox.Text = "&Keine Datenbank automatisch laden";
            noAutoloadCheckBox.UseVisualStyleBackColor = true;
            // 
            // contactsAutoloadCheckBox
            // 
            contactsAutoloadCheckBox.AutoSize = true;
            contactsAutoloadCheckBox.Location = new Point(12, 124);
            contactsAutoloadCheckBox.Name = "contactsAutoloadCheckBox";
            contactsAutoloadCheckBox.TabIndex = 6;
            contactsAutoloadCheckBox.Text = "&Google-Kontakte beim Start laden";
            contactsAutoloadCheckBox.UseVisualStyleBackColor = true;
            // 
            // databaseFolderLabel
            // 
            databaseFolderLabel.AutoSize = true;
            databaseFolderLabel.Location = new Point(12, 161);
            databaseFolderLabel.Name = "databaseFolderLabel";
            databaseFolderLabel.Text = "&Datenbankordner:";
            // 
            // databaseFolderTextBox
            // 
            databaseFolderTextBox.Location = new Point(250, 158);
            databaseFolderTextBox.Name = "databaseFolderTextBox";
            databaseFolderTextBox.Size = new Size(234, 25);
            databaseFolderTextBox.TabIndex = 8;
            // 
            // databaseFolderButton
            // 
            databaseFolderButton.Location = new Point(490, 157);
            databaseFolderButton.Name = "databaseFolderButton";
            databaseFolderButton.Size = new Size(30, 27);
            databaseFolderButton.TabIndex = 9;
            databaseFolderButton.Text = "…";
            databaseFolderButton.UseVisualStyleBackColor = true;
            databaseFolderButton.Click += DatabaseFolderButton_Click;
            // 
            // saveTabPage
            // 
            saveTabPage.Controls.Add(askBeforeSaveCheckBox);
            saveTabPage.Controls.Add(askBeforeSaveExpanderCheckBox);
            saveTabPage.Controls.Add(neverAskForSaveCheckBox);
            saveTabPage.Controls.Add(askBeforeDeleteCheckBox);
            saveTabPage.Controls.Add(dailyBackupCheckBox);
            saveTabPage.Controls.Add(backupDirectoryTextBox);
            saveTabPage.Controls.Add(backupDirectoryButton);
            saveTabPage.Controls.Add(zipBackupCheckBox);
            saveTabPage.Controls.Add(zipDirectoryTextBox);
            saveTabPage.Controls.Add(zipDirectoryButton);
            saveTabPage.Name = "saveTabPage";
            saveTabPage.Padding = new Padding(3);
            saveTabPage.TabIndex = 2;
            saveTabPage.Text = "Speichern";
            saveTabPage.UseVisualStyleBackColor = true;
            // 
            // askBeforeSaveCheckBox
            // 
            askBeforeSaveCheckBox.AutoSize = true;
            askBeforeSaveCheckBox.Location = new Point(12, 16);
            askBeforeSaveCheckBox.Name = "askBeforeSaveCheckBox";
            askBeforeSaveCheckBox.TabIndex = 1;
            askBeforeSaveCheckBox.Text = "Vor dem &Speichern fragen";
            askBeforeSaveCheckBox.UseVisualStyleBackColor = true;
            // 
            // askBeforeSaveExpanderCheckBox
            // 
            askBeforeSaveExpanderCheckBox.AutoSize = true;
            askBeforeSaveExpanderCheckBox.Location = new Point(12, 52);
            askBeforeSaveExpanderCheckBox.Name = "askBeforeSaveExpanderCheckBox";
            askBeforeSaveExpanderCheckBox.TabIndex = 2;
            askBeforeSaveExpanderCheckBox.Text = "Änderungs&details in der Speicherfrage zeigen";
            askBeforeSaveExpanderCheckBox.UseVisualStyleBackColor = true;
            // 
            // neverAskForSaveCheckBox
            // 
            neverAskForSaveCheckBox.AutoSize = true;
            neverAskForSaveCheckBox.Location = new Point(12, 88);
            neverAskForSaveCheckBox.Name = "neverAskForSaveCheckBox";
            neverAskForSaveCheckBox.TabIndex = 3;
            neverAskForSaveCheckBox.Text = "Beim Beenden &anbieten, die Speicherfrage abzuschalten";
            neverAskForSaveCheckBox.UseVisualStyleBackColor = true;
            // 
            // askBeforeDeleteCheckBox
            // 
            askBeforeDeleteCheckBox.AutoSize = true;
            askBeforeDeleteCheckBox.Location = new Point(12, 124);
            askBeforeDeleteCheckBox.Name = "askBeforeDeleteCheckBox";
            askBeforeDeleteCheckBox.TabIndex = 4;
            askBeforeDeleteCheckBox.Text = "Vor dem &Löschen fragen";
            askBeforeDeleteCheckBox.UseVisualStyleBackColor = true;
            // 
            // dailyBackupCheckBox
            // 
            dailyBackupCheckBox.AutoSize = true;
            dailyBackupCheckBox.Location = new Point(12, 160);
            dailyBackupCheckBox.Name = "dailyBackupCheckBox";
            dailyBackupCheckBox.TabIndex = 5;
            dailyBackupCheckBox.Text = "&Tägliche Sicherung in:";
            dailyBackupCheckBox.UseVisualStyleBackColor = true;
            // 
            // backupDirectoryTextBox
            // 
            backupDirectoryTextBox.Location = new Point(250, 158);
            backupDirectoryTextBox.Name = "backupDirectoryTextBox";
            backupDirectoryTextBox.Size = new Size(234, 25);
            backupDirectoryTextBox.TabIndex = 6;
            // 
            // backupDirectoryButton
            // 
            backupDirectoryButton.Location = new Point(490, 157);
            backupDirectoryButton.Name = "backupDirectoryButton";
            backupDirectoryButton.Size = new Size(30, 27);
            backupDirectoryButton.TabIndex = 7;
            backupDirectoryButton.Text = "…";
            backupDirectoryButton.UseVisualStyleBackColor = true;
            backupDirectoryButton.Click += BackupDirectoryButton_Click;
            // 
            // zipBackupCheckBox
            // 
            zipBackupCheckBox.AutoSize = true;
            zipBackupCheckBox.Location = new Point(12, 196);
            zipBackupCheckBox.Name = "zipBackupCheckBox";
            zipBackupCheckBox.TabIndex = 8;
            zipBackupCheckBox.Text = "&ZIP-Sicherung in:";
            zipBackupCheckBox.UseVisualStyleBackColor = true;
            // 
            // zipDirectoryTextBox
            // 
            zipDirectoryTextBox.Location = new Point(250, 194);
            zipDirectoryTextBox.Name = "zipDirectoryTextBox";
            zipDirectoryTextBox.Size = new Size(234, 25);
            zipDirectoryTextBox.TabIndex = 9;
            // 
            // zipDirectoryButton
            // 
            zipDirectoryButton.Location = new Point(490, 193);
            zipDirectoryButton.Name = "zipDirectoryButton";
            zipDirectoryButton.Size = new Size(30, 27);
            zipDirectoryButton.TabIndex = 10;
            zipDirectoryButton.Text = "…";
            zipDirectoryButton.UseVisualStyleBackColor = true;
            zipDirectoryButton.Click += ZipDirectoryButton_Click;
            // 
            // documentsTabPage
            // 
            documentsTabPage.Controls.Add(documentFolderLabel);
            documentsTabPage.Controls.Add(documentFolderTextBox);
            documentsTabPage.Controls.Add(documentFolderButton);
            documentsTabPage.Controls.Add(watchFolderCheckBox);
            documentsTabPage.Controls.Add(wordProcessorLabel);
            documentsTabPage.Controls.Add(wordProcessorComboBox);
            documentsTabPage.Controls.Add(mailMergeHintCheckBox);
            documentsTabPage.Controls.Add(mailMergeTemplateLabel);
            documentsTabPage.Controls.Add(mailMergeTemplateTextBox);
            documentsTabPage.Controls.Add(mailMergeTemplateButton);
            documentsTabPage.Name = "documentsTabPage";
            documentsTabPage.Padding = new Padding(3);
            documentsTabPage.TabIndex = 3;
            documentsTabPage.Text = "Dokumente";
            documentsTabPage.UseVisualStyleBackColor = true;
            // 
            // documentFolderLabel
            // 
            documentFolderLabel.AutoSize = true;
            documentFolderLabel.Location = new Point(12, 17);
            documentFolderLabel.Name = "documentFolderLabel";
            documentFolderLabel.Text = "&Dokumentordner:";
            // 
            // documentFolderTextBox
            // 
            documentFolderTextBox.Location = new Point(250, 14);
            documentFolderTextBox.Name = "documentFolderTextBox";
            documentFolderTextBox.Size = new Size(234, 25);
            documentFolderTextBox.TabIndex = 2;
            // 
            // documentFolderButton
            // 
            documentFolderButton.Location = new Point(490, 13);
            documentFolderButton.Name = "documentFolderButton";
            documentFolderButton.Size = new Size(30, 27);
            documentFolderButton.TabIndex = 3;
            documentFolderButton.Text = "…";
            documentFolderButton.UseVisualStyleBackColor = true;
            documentFolderButton.Click += DocumentFolderButton_Click;
            // 
            // watchFolderCheckBox
            // 
            watchFolderCheckBox.AutoSize = true;
            watchFolderCheckBox.Location = new Point(12, 52);
            watchFolderCheckBox.Name = "watchFolderCheckBox";
            watchFolderCheckBox.TabIndex = 4;
            watchFolderCheckBox.Text = "Dokumentordner ü&berwachen";
            watchFolderCheckBox.UseVisualStyleBackColor = true;
            // 
            // wordProcessorLabel
            // 
            wordProcessorLabel.AutoSize = true;
            wordProcessorLabel.Location = new Point(12, 89);
            wordProcessorLabel.Name = "wordProcessorLabel";
            wordProcessorLabel.Text = "&Textverarbeitung:";
            // 
            // wordProcessorComboBox
            // 
            wordProcessorComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            wordProcessorComboBox.Items.AddRange(new object[] { "Jedes Mal fragen", "Microsoft Word", "LibreOffice" });
            wordProcessorComboBox.Location = new Point(250, 86);
            wordProcessorComboBox.Name = "wordProcessorComboBox";
            wordProcessorComboBox.Size = new Size(270, 25);
            wordProcessorComboBox.TabIndex = 6;
            // 
            // mailMergeHintCheckBox
            // 
            mailMergeHintCheckBox.AutoSize = true;
            mailMergeHintCheckBox.Location = new Point(12, 124);
            mailMergeHintCheckBox.Name = "mailMergeHintCheckBox";
            mailMergeHintCheckBox.TabIndex = 7;
            mailMergeHintCheckBox.Text = "&Hinweis zum Serienbrief zeigen";
            mailMergeHintCheckBox.UseVisualStyleBackColor = true;
            // 
            // mailMergeTemplateLabel
            // 
            mailMergeTemplateLabel.AutoSize = true;
            mailMergeTemplateLabel.Location = new Point(12, 161);
            mailMergeTemplateLabel.Name = "mailMergeTemplateLabel";
            mailMergeTemplateLabel.Text = "Serienbrief-&Vorlage:";
            // 
            // mailMergeTemplateTextBox
            // 
            mailMergeTemplateTextBox.Location = new Point(250, 158);
            mailMergeTemplateTextBox.Name = "mailMergeTemplateTextBox";
            mailMergeTemplateTextBox.Size = new Size(234, 25);
            mailMergeTemplateTextBox.TabIndex = 9;
            // 
            // mailMergeTemplateButton
            // 
            mailMergeTemplateButton.Location = new Point(490, 157);
            mailMergeTemplateButton.Name = "mailMergeTemplateButton";
            mailMergeTemplateButton.Size = new Size(30, 27);
            mailMergeTemplateButton.TabIndex = 10;
            mailMergeTemplateButton.Text = "…";
            mailMergeTemplateButton.UseVisualStyleBackColor = true;
            mailMergeTemplateButton.Click += MailMergeTemplateButton_Click;
            // 
            // birthdayTabPage
            // 
            birthdayTabPage.Controls.Add(birthdayAddressShowCheckBox);
            birthdayTabPage.Controls.Add(birthdayContactShowCheckBox);
            birthdayTabPage.Controls.Add(birthdayRemindDailyCheckBox);
            birthdayTabPage.Controls.Add(remindAfterLabel);
            birthdayTabPage.Controls.Add(remindAfterNumericUpDown);
            birthdayTabPage.Controls.Add(remindLimitLabel);
            birthdayTabPage.Controls.Add(remindLimitNumericUpDown);
            birthdayTabPage.Name = "birthdayTabPage";
            birthdayTabPage.Padding = new Padding(3);
            birthdayTabPage.TabIndex = 4;
            birthdayTabPage.Text = "Geburtstage";
            birthdayTabPage.UseVisualStyleBackColor = true;
            // 
            // birthdayAddressShowCheckBox
            // 
            birthdayAddressShowCheckBox.AutoSize = true;
            birthdayAddressShowCheckBox.Location = new Point(12, 16);
            birthdayAddressShowCheckBox.Name = "birthdayAddressShowCheckBox";
            birthdayAddressShowCheckBox.TabIndex = 1;
            birthdayAddressShowCheckBox.Text = "Bei &lokalen Adressen an Geburtstage erinnern";
            birthdayAddressShowCheckBox.UseVisualStyleBackColor = true;
            // 
            // birthdayContactShowCheckBox
            // 
            birthdayContactShowCheckBox.AutoSize = true;
            birthdayContactShowCheckBox.Location = new Point(12, 52);
            birthdayContactShowCheckBox.Name = "birthdayContactShowCheckBox";
            birthdayContactShowCheckBox.TabIndex = 2;
            birthdayContactShowCheckBox.Text = "Bei &Google-Kontakten an Geburtstage erinnern";
            birthdayContactShowCheckBox.UseVisualStyleBackColor = true;
            // 
            // birthdayRemindDailyCheckBox
            // 
            birthdayRemindDailyCheckBox.AutoSize = true;
            birthdayRemindDailyCheckBox.Location = new Point(12, 88);
            birthdayRemindDailyCheckBox.Name = "birthdayRemindDailyCheckBox";
            birthdayRemindDailyCheckBox.TabIndex = 3;
            birthdayRemindDailyCheckBox.Text = "&Täglich erinnern";
            birthdayRemindDailyCheckBox.UseVisualStyleBackColor = true;
            // 
            // remindAfterLabel
            // 
            remindAfterLabel.AutoSize = true;
            remindAfterLabel.Location = new Point(12, 125);
            remindAfterLabel.Name = "remindAfterLabel";
            remindAfterLabel.Text = "Tage &danach noch zeigen:";
            // 
            // remindAfterNumericUpDown
            // 
            remindAfterNumericUpDown.Location = new Point(250, 122);
            remindAfterNumericUpDown.Maximum = new decimal(new int[] { 30, 0, 0, 0 });
            remindAfterNumericUpDown.Minimum = new decimal(new int[] { 0, 0, 0, 0 });
            remindAfterNumericUpDown.Name = "remindAfterNumericUpDown";
            remindAfterNumericUpDown.Size = new Size(80, 25);
            remindAfterNumericUpDown.TabIndex = 5;
            // 
            // remindLimitLabel
            // 
            remindLimitLabel.AutoSize = true;
            remindLimitLabel.Location = new Point(12, 161);
            remindLimitLabel.Name = "remindLimitLabel";
            remindLimitLabel.Text = "Tage &vorher zeigen:";
            // 
            // remindLimitNumericUpDown
            // 
            remindLimitNumericUpDown.Location = new Point(250, 158);
            remindLimitNumericUpDown.Maximum = new decimal(new int[] { 365, 0, 0, 0 });
            remindLimitNumericUpDown.Minimum = new decimal(new int[] { 0, 0, 0, 0 });
            remindLimitNumericUpDown.Name = "remindLimitNumericUpDown";
            remindLimitNumericUpDown.Size = new Size(80, 25);
            remindLimitNumericUpDown.TabIndex = 7;
            // 
            // anrufMonTabPage
            // 
            anrufMonTabPage.Controls.Add(fritzEnabledCheckBox);
            anrufMonTabPage.Controls.Add(fritzHostLabel);
            anrufMonTabPage.Controls.Add(fritzHostTextBox);
            anrufMonTabPage.Controls.Add(fritzNumbersLabel);
            anrufMonTabPage.Controls.Add(fritzNumbersTextBox);
            anrufMonTabPage.Controls.Add(fritzContactsFirstCheckBox);
            anrufMonTabPage.Controls.Add(fritzSoundCheckBox);
            anrufMonTabPage.Name = "anrufMonTabPage";
            anrufMonTabPage.Padding = new Padding(3);
            anrufMonTabPage.TabIndex = 5;
            anrufMonTabPage.Text = "Anrufmonitor";
            anrufMonTabPage.UseVisualStyleBackColor = true;
            // 
            // fritzEnabledCheckBox
            // 
            fritzEnabledCheckBox.AutoSize = true;
            fritzEnabledCheckBox.Location = new Point(12, 16);
            fritzEnabledCheckBox.Name = "fritzEnabledCheckBox";
            fritzEnabledCheckBox.TabIndex = 1;
            fritzEnabledCheckBox.Text = "&Anrufmonitor (FRITZ!Box) einschalten";
            fritzEnabledCheckBox.UseVisualStyleBackColor = true;
            // 
            // fritzHostLabel
            // 
            fritzHostLabel.AutoSize = true;
            fritzHostLabel.Location = new Point(12, 53);
            fritzHostLabel.Name = "fritzHostLabel";
            fritzHostLabel.Text = "FRITZ!Box-&Adresse:";
            // 
            // fritzHostTextBox
            // 
            fritzHostTextBox.Location = new Point(250, 50);
            fritzHostTextBox.Name = "fritzHostTextBox";
            fritzHostTextBox.Size = new Size(270, 25);
            fritzHostTextBox.TabIndex = 3;
            // 
            // fritzNumbersLabel
            // 
            fritzNumbersLabel.AutoSize = true;
            fritzNumbersLabel.Location = new Point(12, 89);
            fritzNumbersLabel.Name = "fritzNumbersLabel";
            fritzNumbersLabel.Text = "Eigene &Rufnummern (leer = alle):";
            // 
            // fritzNumbersTextBox
            // 
            fritzNumbersTextBox.Location = new Point(250, 86);
            fritzNumbersTextBox.Name = "fritzNumbersTextBox";
            fritzNumbersTextBox.Size = new Size(270, 25);
            fritzNumbersTextBox.TabIndex = 5;
            // 
            // fritzContactsFirstCheckBox
            // 
            fritzContactsFirstCheckBox.AutoSize = true;
            fritzContactsFirstCheckBox.Location = new Point(12, 124);
            fritzContactsFirstCheckBox.Name = "fritzContactsFirstCheckBox";
            fritzContactsFirstCheckBox.TabIndex = 6;
            fritzContactsFirstCheckBox.Text = "Zuerst in &Google-Kontakten suchen";
            fritzContactsFirstCheckBox.UseVisualStyleBackColor = true;
            // 
            // fritzSoundCheckBox
            // 
            fritzSoundCheckBox.AutoSize = true;
            fritzSoundCheckBox.Location = new Point(12, 160);
            fritzSoundCheckBox.Name = "fritzSoundCheckBox";
            fritzSoundCheckBox.TabIndex = 7;
            fritzSoundCheckBox.Text = "&Ton bei Anruf";
            fritzSoundCheckBox.UseVisualStyleBackColor = true;
            // 
            // okButton
            // 
            okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            okButton.Location = new Point(372, 324);
            okButton.Name = "okButton";
            okButton.Size = new Size(90, 30);
            okButton.TabIndex = 1;
            okButton.Text = "OK";
            okButton.UseVisualStyleBackColor = true;
            okButton.Click += OkButton_Click;
            // 
            // cancelButton
            // 
            cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            cancelButton.DialogResult = DialogResult.Cancel;
            cancelButton.Location = new Point(468, 324);
            cancelButton.Name = "cancelButton";
            cancelButton.Size = new Size(90, 30);
            cancelButton.TabIndex = 2;
            cancelButton.Text = "Abbrechen";
            cancelButton.UseVisualStyleBackColor = true;
            // 
            // FrmProgSettings
            // 
            AcceptButton = okButton;
            AutoScaleDimensions = new SizeF(7F, 17F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = cancelButton;
            ClientSize = new Size(570, 366);
            Controls.Add(tabControl);
            Controls.Add(okButton);
            Controls.Add(cancelButton);
            Font = new Font("Segoe UI", 10F);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "FrmProgSettings";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Einstellungen";
            tabControl.ResumeLayout(false);
            appearanceTabPage.ResumeLayout(false);
            appearanceTabPage.PerformLayout();
            startTabPage.ResumeLayout(false);
            startTabPage.PerformLayout();
            saveTabPage.ResumeLayout(false);
            saveTabPage.PerformLayout();
            documentsTabPage.ResumeLayout(false);
            documentsTabPage.PerformLayout();
            birthdayTabPage.ResumeLayout(false);
            birthdayTabPage.PerformLayout();
            anrufMonTabPage.ResumeLayout(false);
            anrufMonTabPage.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)fontSizeNumericUpDown).EndInit();
            ((System.ComponentModel.ISupportInitialize)remindAfterNumericUpDown).EndInit();
            ((System.ComponentModel.ISupportInitialize)remindLimitNumericUpDown).EndInit();
            ResumeLayout(false);
        }

        #endregion

        private TabControl tabControl;
        private TabPage appearanceTabPage;
        private TabPage startTabPage;
        private TabPage saveTabPage;
        private TabPage documentsTabPage;
        private TabPage birthdayTabPage;
        private TabPage anrufMonTabPage;
        private Label colorSchemeLabel;
        private ComboBox colorSchemeComboBox;
        private Label fontLabel;
        private ComboBox fontComboBox;
        private Label fontSizeLabel;
        private NumericUpDown fontSizeNumericUpDown;
        private CheckBox showPlaceholderCheckBox;
        private CheckBox balloonTipCheckBox;
        private CheckBox hotkeyCheckBox;
        private ComboBox hotkeyComboBox;
        private Label updateLabel;
        private ComboBox updateComboBox;
        private CheckBox reloadRecentCheckBox;
        private Label standardFileLabel;
        private TextBox standardFileTextBox;
        private Button standardFileButton;
        private CheckBox noAutoloadCheckBox;
        private CheckBox contactsAutoloadCheckBox;
        private Label databaseFolderLabel;
        private TextBox databaseFolderTextBox;
        private Button databaseFolderButton;
        private CheckBox askBeforeSaveCheckBox;
        private CheckBox askBeforeSaveExpanderCheckBox;
        private CheckBox neverAskForSaveCheckBox;
        private CheckBox askBeforeDeleteCheckBox;
        private CheckBox dailyBackupCheckBox;
        private TextBox backupDirectoryTextBox;
        private Button backupDirectoryButton;
        private CheckBox zipBackupCheckBox;
        private TextBox zipDirectoryTextBox;
        private Button zipDirectoryButton;
        private Label documentFolderLabel;
        private TextBox documentFolderTextBox;
        private Button documentFolderButton;
        private CheckBox watchFolderCheckBox;
        private Label wordProcessorLabel;
        private ComboBox wordProcessorComboBox;
        private CheckBox mailMergeHintCheckBox;
        private Label mailMergeTemplateLabel;
        private TextBox mailMergeTemplateTextBox;
        private Button mailMergeTemplateButton;
        private CheckBox birthdayAddressShowCheckBox;
        private CheckBox birthdayContactShowCheckBox;
        private CheckBox birthdayRemindDailyCheckBox;
        private Label remindAfterLabel;
        private NumericUpDown remindAfterNumericUpDown;
        private Label remindLimitLabel;
        private NumericUpDown remindLimitNumericUpDown;
        private CheckBox fritzEnabledCheckBox;
        private Label fritzHostLabel;
        private TextBox fritzHostTextBox;
        private Label fritzNumbersLabel;
        private TextBox fritzNumbersTextBox;
        private CheckBox fritzContactsFirstCheckBox;
        private CheckBox fritzSoundCheckBox;
        private Button okButton;
        private Button cancelButton;
    }
}

using System.Drawing;
using System.Windows.Forms;


namespace Adressen {
    public partial class FrmAdressen : Form {
        private void InitializeComponentPart2()
        {
            // 
            // addressCompleteMinusToolStripMenuItem
            // 
            addressCompleteMinusToolStripMenuItem.Size = new Size(251, 22);
            addressCompleteMinusToolStripMenuItem.Text = "Alle mit unvollständiger Anschrift";
            addressCompleteMinusToolStripMenuItem.Click += AddressCompleteMinusToolStripMenuItem_Click;
            // 
            // addressCompleteTSSeparator
            // 
            addressCompleteTSSeparator.Name = "addressCompleteTSSeparator";
            addressCompleteTSSeparator.Size = new Size(248, 6);
            // 
            // todayModifiedToolStripMenuItem
            // 
            todayModifiedToolStripMenuItem.Name = "todayModifiedToolStripMenuItem";
            todayModifiedToolStripMenuItem.Size = new Size(251, 22);
            todayModifiedToolStripMenuItem.Text = "Alle heute bearbeiteten";
            todayModifiedToolStripMenuItem.Click += TodayModifiedToolStripMenuItem_Click;
            // 
            // modifiedLast7DaysToolStripMenuItem
            // 
            modifiedLast7DaysToolStripMenuItem.Name = "modifiedLast7DaysToolStripMenuItem";
            modifiedLast7DaysToolStripMenuItem.Size = new Size(251, 22);
            modifiedLast7DaysToolStripMenuItem.Text = "Alle der letzten 7 Tage";
            modifiedLast7DaysToolStripMenuItem.Click += ModifiedLast7DaysToolStripMenuItem_Click;
            // 
            // modifiedLast30DaysToolStripMenuItem
            // 
            modifiedLast30DaysToolStripMenuItem.Name = "modifiedLast30DaysToolStripMenuItem";
            modifiedLast30DaysToolStripMenuItem.Size = new Size(251, 22);
            modifiedLast30DaysToolStripMenuItem.Text = "Alle der letzten 30 Tage";
            modifiedLast30DaysToolStripMenuItem.Click += ModifiedLast30DaysToolStripMenuItem_Click;
            // 
            // toolStripSeparator18
            // 
            toolStripSeparator18.Name = "toolStripSeparator18";
            toolStripSeparator18.Size = new Size(248, 6);
            // 
            // orphanedDocumentsToolStripMenuItem
            // 
            orphanedDocumentsToolStripMenuItem.Name = "orphanedDocumentsToolStripMenuItem";
            orphanedDocumentsToolStripMenuItem.Size = new Size(251, 22);
            orphanedDocumentsToolStripMenuItem.Text = "Verwaiste Verknüpfungen…";
            orphanedDocumentsToolStripMenuItem.Click += OrphanedDocumentsToolStripMenuItem_Click;
            // 
            // findDuplicatesToolStripMenuItem
            // 
            findDuplicatesToolStripMenuItem.Name = "findDuplicatesToolStripMenuItem";
            findDuplicatesToolStripMenuItem.Size = new Size(251, 22);
            findDuplicatesToolStripMenuItem.Text = "Alle doppelt vorkommenden";
            findDuplicatesToolStripMenuItem.Click += FindDuplicatesToolStripMenuItem_Click;
            // 
            // extraToolStripMenuItem
            // 
            extraToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { birthdaysToolStripMenuItem, toolStripSeparator17, optionsToolStripMenuItem, toolStripSeparator3, authentMenuItem, browserPeopleMenuItem});
            extraToolStripMenuItem.Name = "extraToolStripMenuItem";
            extraToolStripMenuItem.Size = new Size(49, 20);
            extraToolStripMenuItem.Text = "Extras";
            extraToolStripMenuItem.DropDownClosed += MainToolStripMenuItem_DropDownClosed;
            extraToolStripMenuItem.DropDownOpening += ExtraToolStripMenuItem_DropDownOpening;
            extraToolStripMenuItem.DropDownOpened += MainToolStripMenuItem_DropDownOpened;
            // 
            // birthdaysToolStripMenuItem
            // 
            birthdaysToolStripMenuItem.Name = "birthdaysToolStripMenuItem";
            birthdaysToolStripMenuItem.ShortcutKeyDisplayString = "Strg+B";
            birthdaysToolStripMenuItem.Size = new Size(263, 22);
            birthdaysToolStripMenuItem.Text = "Anstehende &Geburtstage…";
            birthdaysToolStripMenuItem.Click += BirthdaysToolStripMenuItem_Click;
            // 
            // toolStripSeparator17
            // 
            toolStripSeparator17.Name = "toolStripSeparator17";
            toolStripSeparator17.Size = new Size(260, 6);
            // 
            // optionsToolStripMenuItem
            // 
            optionsToolStripMenuItem.Name = "optionsToolStripMenuItem";
            optionsToolStripMenuItem.ShortcutKeyDisplayString = "Strg+E";
            optionsToolStripMenuItem.Size = new Size(263, 22);
            optionsToolStripMenuItem.Text = "&Einstellungen…";
            optionsToolStripMenuItem.Click += OptionsToolStripMenuItem_Click;
            // 
            // toolStripSeparator3
            // 
            toolStripSeparator3.Name = "toolStripSeparator3";
            toolStripSeparator3.Size = new Size(260, 6);
            // 
            // authentMenuItem
            // 
            authentMenuItem.Name = "authentMenuItem";
            authentMenuItem.Size = new Size(263, 22);
            authentMenuItem.Text = "Google-&Authentifizierung entfernen";
            authentMenuItem.ToolTipText = "Danach ist eine neue Anmeldung erfoderlich, um auf Ihre Kontakte zu laden";
            authentMenuItem.Click += AuthentMenuItem_Click;
            // 
            // browserPeopleMenuItem
            // 
            browserPeopleMenuItem.Name = "browserPeopleMenuItem";
            browserPeopleMenuItem.Size = new Size(263, 22);
            browserPeopleMenuItem.Text = "Google-&Kontakte im Browser";
            browserPeopleMenuItem.Click += BrowserPeopleMenuItem_Click;
            // 
            // helpToolStripMenuItem
            // 
            helpToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { helpdokuTSMenuItem, wordHelpToolStripMenuItem, toolStripSeparator12, termsofuseToolStripMenuItem, privacypolicyToolStripMenuItem, licenseTxtToolStripMenuItem, toolStripSeparator19, updateCheckToolStripMenuItem, websiteToolStripMenuItem, githubToolStripMenuItem, pWAToolStripMenuItem, toolStripSeparator5, aboutToolStripMenuItem});
            helpToolStripMenuItem.Name = "helpToolStripMenuItem";
            helpToolStripMenuItem.Size = new Size(44, 20);
            helpToolStripMenuItem.Text = "Hilfe";
            helpToolStripMenuItem.DropDownClosed += MainToolStripMenuItem_DropDownClosed;
            helpToolStripMenuItem.DropDownOpened += MainToolStripMenuItem_DropDownOpened;
            // 
            // helpdokuTSMenuItem
            // 
            helpdokuTSMenuItem.Name = "helpdokuTSMenuItem";
            helpdokuTSMenuItem.ShortcutKeyDisplayString = "F1";
            helpdokuTSMenuItem.Size = new Size(261, 22);
            helpdokuTSMenuItem.Text = "&Hilfe und Dokumentation";
            helpdokuTSMenuItem.Click += HelpdokuTSMenuItem_Click;
            // 
            // wordHelpToolStripMenuItem
            // 
            wordHelpToolStripMenuItem.Name = "wordHelpToolStripMenuItem";
            wordHelpToolStripMenuItem.ShortcutKeyDisplayString = "F11";
            wordHelpToolStripMenuItem.Size = new Size(261, 22);
            wordHelpToolStripMenuItem.Text = "Hilfe für die &Briefschreibung";
            wordHelpToolStripMenuItem.Click += WordHelpToolStripMenuItem_Click;
            // 
            // toolStripSeparator12
            // 
            toolStripSeparator12.Name = "toolStripSeparator12";
            toolStripSeparator12.Size = new Size(258, 6);
            // 
            // termsofuseToolStripMenuItem
            // 
            termsofuseToolStripMenuItem.Name = "termsofuseToolStripMenuItem";
            termsofuseToolStripMenuItem.Size = new Size(261, 22);
            termsofuseToolStripMenuItem.Text = "&Nutzungsbedingungen";
            termsofuseToolStripMenuItem.Click += TermsofuseToolStripMenuItem_Click;
            // 
            // privacypolicyToolStripMenuItem
            // 
            privacypolicyToolStripMenuItem.Name = "privacypolicyToolStripMenuItem";
            privacypolicyToolStripMenuItem.Size = new Size(261, 22);
            privacypolicyToolStripMenuItem.Text = "&Datenschutzbestimmungen";
            privacypolicyToolStripMenuItem.Click += PrivacypolicyToolStripMenuItem_Click;
            // 
            // licenseTxtToolStripMenuItem
            // 
            licenseTxtToolStripMenuItem.Name = "licenseTxtToolStripMenuItem";
            licenseTxtToolStripMenuItem.Size = new Size(261, 22);
            licenseTxtToolStripMenuItem.Text = "&Lizenzvereinbarung";
            licenseTxtToolStripMenuItem.Click += LicenseTxtToolStripMenuItem_Click;
            // 
            // toolStripSeparator19
            // 
            toolStripSeparator19.Name = "toolStripSeparator19";
            toolStripSeparator19.Size = new Size(258, 6);
            // 
            // updateCheckToolStripMenuItem
            // 
            updateCheckToolStripMenuItem.Name = "updateCheckToolStripMenuItem";
            updateCheckToolStripMenuItem.Size = new Size(261, 22);
            updateCheckToolStripMenuItem.Text = "Prüfe auf &Updates…";
            updateCheckToolStripMenuItem.Click += UpdateCheckToolStripMenuItem_Click;
            // 
            // websiteToolStripMenuItem
            // 
            websiteToolStripMenuItem.Name = "websiteToolStripMenuItem";
            websiteToolStripMenuItem.Size = new Size(261, 22);
            websiteToolStripMenuItem.Text = "&Projekthomepage";
            websiteToolStripMenuItem.Click += WebsiteToolStripMenuItem_Click;
            // 
            // githubToolStripMenuItem
            // 
            githubToolStripMenuItem.Name = "githubToolStripMenuItem";
            githubToolStripMenuItem.Size = new Size(261, 22);
            githubToolStripMenuItem.Text = "Sourcecode bei &GitHub";
            githubToolStripMenuItem.Click += GithubToolStripMenuItem_Click;
            // 
            // pWAToolStripMenuItem
            // 
            pWAToolStripMenuItem.Name = "pWAToolStripMenuItem";
            pWAToolStripMenuItem.Size = new Size(261, 22);
            pWAToolStripMenuItem.Text = " &Mobilapp für lokale Adressen";
            pWAToolStripMenuItem.Click += PWAToolStripMenuItem_Click;
            // 
            // toolStripSeparator5
            // 
            toolStripSeparator5.Name = "toolStripSeparator5";
            toolStripSeparator5.Size = new Size(258, 6);
            // 
            // aboutToolStripMenuItem
            // 
            aboutToolStripMenuItem.Name = "aboutToolStripMenuItem";
            aboutToolStripMenuItem.ShortcutKeyDisplayString = "Strg+I";
            aboutToolStripMenuItem.Size = new Size(261, 22);
            aboutToolStripMenuItem.Text = "Über &Adressen && Kontakte…";
            aboutToolStripMenuItem.Click += AboutToolStripMenuItem_Click;
            // 
            // filterRemoveToolStripMenuItem
            // 
            filterRemoveToolStripMenuItem.Alignment = ToolStripItemAlignment.Right;
            filterRemoveToolStripMenuItem.BackColor = Color.IndianRed;
            filterRemoveToolStripMenuItem.ForeColor = Color.White;
            filterRemoveToolStripMenuItem.Name = "filterRemoveToolStripMenuItem";
            filterRemoveToolStripMenuItem.ShortcutKeyDisplayString = "F10";
            filterRemoveToolStripMenuItem.Size = new Size(145, 20);
            filterRemoveToolStripMenuItem.Text = "Filter zurücksetzen (F10)";
            filterRemoveToolStripMenuItem.ToolTipText = "F10 oder Strg++";
            filterRemoveToolStripMenuItem.Visible = false;
            filterRemoveToolStripMenuItem.Click += FilterRemoveToolStripMenuItem_Click;
            // 
            // toolStrip
            // 
            toolStrip.GripStyle = ToolStripGripStyle.Hidden;
            toolStrip.ImageScalingSize = new Size(24, 24);
            toolStrip.Items.AddRange(new ToolStripItem[] { openTSButton, googleTSButton, toolStripSeparator4, saveTSButton, toolStripSeparator2, searchTSTextBox, tsClearLabel, searchTSButton, toolStripSeparator, newTSButton, copyTSButton, detailSeparator1, deleteTSButton, detailSeparator2, clipboardTSButton, wordTSButton, envelopeTSButton, dokuPlusTSButton, dokuSeparator1, dokuMinusTSButton, dokuSeparator2, dokuShowTSButton, min2TrayTSButton });
            toolStrip.Location = new Point(0, 24);
            toolStrip.Name = "toolStrip";
            toolStrip.Size = new Size(1237, 25);
            toolStrip.TabIndex = 1;
            toolStrip.Paint += ToolStrip_Paint;
            toolStrip.Resize += ToolStrip_Resize;
            // 
            // openTSButton
            // 
            openTSButton.ImageTransparentColor = Color.Magenta;
            openTSButton.Name = "openTSButton";
            openTSButton.Size = new Size(84, 22);
            openTSButton.Text = "Öffnen (lokal)";
            openTSButton.ToolTipText = "Adressendatenbank öffnen (Strg+O)";
            openTSButton.Click += OpenTSButton_Click;
            // 
            // googleTSButton
            //
            googleTSButton.ImageTransparentColor = Color.Magenta;
            googleTSButton.Name = "googleTSButton";
            googleTSButton.Size = new Size(92, 22);
            googleTSButton.Text = "Laden (Google)";
            googleTSButton.ToolTipText = "Google-Kontakte laden (Strg+G)";
            googleTSButton.Click += GoogleTSButton_Click;
            // 
            // toolStripSeparator4
            // 
            toolStripSeparator4.Name = "toolStripSeparator4";
            toolStripSeparator4.Size = new Size(6, 25);
            // 
            // saveTSButton
            // 
            saveTSButton.Enabled = false;
            saveTSButton.ImageTransparentColor = Color.Magenta;
            saveTSButton.Name = "saveTSButton";
            saveTSButton.Size = new Size(63, 22);
            saveTSButton.Text = "Speichern";
            saveTSButton.ToolTipText = "Speichern (Strg+S)";
            saveTSButton.Click += SaveTSButton_Click;
            // 
            // toolStripSeparator2
            // 
            toolStripSeparator2.Name = "toolStripSeparator2";
            toolStripSeparator2.Size = new Size(6, 25);
            // 
            // searchTSTextBox
            // 
            searchTSTextBox.AutoSize = false;
            searchTSTextBox.BorderStyle = BorderStyle.FixedSingle;
            searchTSTextBox.Font = new Font("Segoe UI", 10F);
            searchTSTextBox.Name = "searchTSTextBox";
            searchTSTextBox.Size = new Size(183, 25);
            searchTSTextBox.Enter += SearchTSTextBox_Enter;
            searchTSTextBox.Leave += SearchTSTextBox_Leave;
            searchTSTextBox.KeyDown += SearchTSTextBox_KeyDown;
            searchTSTextBox.TextChanged += SearchTSTextBox_TextChanged;
            // 
            // tsClearLabel
            // 
            tsClearLabel.Font = new Font("Segoe UI", 10F);
            tsClearLabel.Name = "tsClearLabel";
            tsClearLabel.Size = new Size(23, 22);
            tsClearLabel.Text = "🗙";
            tsClearLabel.Click += TsClearLabel_Click;
            tsClearLabel.VisibleChanged += TsClearLabel_VisibleChanged;
            // 
            // searchTSButton
            // 
            searchTSButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            searchTSButton.ImageTransparentColor = Color.Magenta;
            searchTSButton.Margin = new Padding(2, 1, 0, 2);
            searchTSButton.Name = "searchTSButton";
            searchTSButton.Size = new Size(23, 22);
            searchTSButton.Text = "Suche";
            searchTSButton.ToolTipText = "Erweiterte Suche (Shift+Strg+F)";
            searchTSButton.Click += SearchTSButton_Click;
            // 
            // toolStripSeparator
            // 
            toolStripSeparator.Name = "toolStripSeparator";
            toolStripSeparator.Size = new Size(6, 25);
            // 
            // newTSButton
            // 
            newTSButton.Enabled = false;
            newTSButton.ImageTransparentColor = Color.Magenta;
            newTSButton.Name = "newTSButton";
            newTSButton.Size = new Size(33, 22);
            newTSButton.Text = "Neu";
            newTSButton.ToolTipText = "Neuer Datensatz (Strg+N)";
            newTSButton.Click += NewTSButton_Click;
            // 
            // copyTSButton
            // 
            copyTSButton.Enabled = false;
            copyTSButton.ImageTransparentColor = Color.Magenta;
            copyTSButton.Name = "copyTSButton";
            copyTSButton.Size = new Size(70, 22);
            copyTSButton.Text = "Duplizieren";
            copyTSButton.ToolTipText = "Datensatz duplizieren (Strg+D)";
            copyTSButton.Click += CopyTSButton_Click;
            // 
            // detailSeparator1
            // 
            detailSeparator1.Name = "detailSeparator1";
            detailSeparator1.Size = new Size(6, 25);
            // 
            // deleteTSButton
            // 
            deleteTSButton.Enabled = false;
            deleteTSButton.Name = "deleteTSButton";
            deleteTSButton.Size = new Size(55, 22);
            deleteTSButton.Text = "Löschen";
            deleteTSButton.ToolTipText = "Datensatz löschen (Strg+Entf)";
            deleteTSButton.Click += DeleteTSButton_Click;
            // 
            // detailSeparator2
            // 
            detailSeparator2.Name = "detailSeparator2";
            detailSeparator2.Size = new Size(6, 25);
            // 
            // clipboardTSButton
            // 
            clipboardTSButton.Enabled = false;
            clipboardTSButton.ImageTransparentColor = Color.Magenta;
            clipboardTSButton.Name = "clipboardTSButton";
            clipboardTSButton.Size = new Size(58, 22);
            clipboardTSButton.Text = "Kopieren";
            clipboardTSButton.ToolTipText = "In Zwischenablage kopieren";
            clipboardTSButton.Click += ClipboardTSButton_Click;
            // 
            // wordTSButton
            // 
            wordTSButton.Enabled = false;
            wordTSButton.Name = "wordTSButton";
            wordTSButton.Size = new Size(98, 22);
            wordTSButton.Text = "In Brief einfügen";
            wordTSButton.ToolTipText = "Adressdaten nach Microsoft Word übernehmen (Strg+W)";
            wordTSButton.Click += WordTSButton_Click;
            // 
            // envelopeTSButton
            // 
            envelopeTSButton.Enabled = false;
            envelopeTSButton.Name = "envelopeTSButton";
            envelopeTSButton.Size = new Size(110, 22);
            envelopeTSButton.Text = "Umschlag drucken";
            envelopeTSButton.ToolTipText = "Umschlag drucken (Strg+U)";
            envelopeTSButton.Click += EnvelopeTSButton_Click;
            // 
            // dokuPlusTSButton
            // 
            dokuPlusTSButton.ImageTransparentColor = Color.Magenta;
            dokuPlusTSButton.Name = "dokuPlusTSButton";
            dokuPlusTSButton.Size = new Size(73, 22);
            dokuPlusTSButton.Text = "Hinzufügen";
            dokuPlusTSButton.Visible = false;
            dokuPlusTSButton.Click += DokuPlusTSButton_Click;
            // 
            // dokuSeparator1
            // 
            dokuSeparator1.Name = "dokuSeparator1";
            dokuSeparator1.Size = new Size(6, 25);
            dokuSeparator1.Visible = false;
            // 
            // dokuMinusTSButton
            // 
            dokuMinusTSButton.Enabled = false;
            dokuMinusTSButton.ImageTransparentColor = Color.Magenta;
            dokuMinusTSButton.Name = "dokuMinusTSButton";
            dokuMinusTSButton.Size = new Size(62, 22);
            dokuMinusTSButton.Text = "Entfernen";
            dokuMinusTSButton.Visible = false;
            dokuMinusTSButton.Click += DokuMinusTSButton_Click;
            // 
            // dokuSeparator2
            // 
            dokuSeparator2.Name = "dokuSeparator2";
            dokuSeparator2.Size = new Size(6, 25);
            dokuSeparator2.Visible = false;
            // 
            // dokuShowTSButton
            // 
            dokuShowTSButton.Enabled = false;
            dokuShowTSButton.ImageTransparentColor = Color.Magenta;
            dokuShowTSButton.Name = "dokuShowTSButton";
            dokuShowTSButton.Size = new Size(48, 22);
            dokuShowTSButton.Text = "Öffnen";
            dokuShowTSButton.Visible = false;
            dokuShowTSButton.Click += DokuShowTSButton_Click;
            // 
            // min2TrayTSButton
            // 
            min2TrayTSButton.Alignment = ToolStripItemAlignment.Right;
            min2TrayTSButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            min2TrayTSButton.ImageTransparentColor = Color.Magenta;
            min2TrayTSButton.Margin = new Padding(0, 1, 4, 2);
            min2TrayTSButton.Name = "min2TrayTSButton";
            min2TrayTSButton.Size = new Size(23, 22);
            min2TrayTSButton.Text = "Ins Tray minimieren";
            min2TrayTSButton.ToolTipText = "Ins Tray minimieren (Strg+H).\r\nOrdnerüberwachung ist aktiv.\r\n⇒ Einstellungen: Dokumente.";
            min2TrayTSButton.Visible = false;
            min2TrayTSButton.Click += Min2TrayTSButton_Click;
            // 
            // statusStrip
            // 
            statusStrip.Items.AddRange(new ToolStripItem[] { sepTSStatusLabel, toolStripStatusLabel, toolStripProgressBar, springSpacer, tsBtnFritzMonitor, btnUpdateAvailable });
            statusStrip.LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow;
            statusStrip.Location = new Point(0, 794);
            statusStrip.Name = "statusStrip";
            statusStrip.Size = new Size(1237, 22);
            statusStrip.TabIndex = 2;
            // 
            // sepTSStatusLabel
            // 
            sepTSStatusLabel.AutoSize = false;
            sepTSStatusLabel.Name = "sepTSStatusLabel";
            sepTSStatusLabel.Size = new Size(35, 17);
            // 
            // toolStripStatusLabel
            // 
            toolStripStatusLabel.AutoSize = false;
            toolStripStatusLabel.Name = "toolStripStatusLabel";
            toolStripStatusLabel.Size = new Size(624, 17);
            toolStripStatusLabel.Text = "0 Adressen";
            toolStripStatusLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // toolStripProgressBar
            // 
            toolStripProgressBar.MarqueeAnimationSpeed = 30;
            toolStripProgressBar.Name = "toolStripProgressBar";
            toolStripProgressBar.Size = new Size(200, 16);
            toolStripProgressBar.Style = ProgressBarStyle.Continuous;
            toolStripProgressBar.Value = 15;
            toolStripProgressBar.Visible = false;
            // 
            // springSpacer
            //
            springSpacer.Name = "springSpacer";
            springSpacer.Size = new Size(0, 17);
            springSpacer.Spring = true;
            // 
            // tsBtnFritzMonitor
            // 
            tsBtnFritzMonitor.Alignment = ToolStripItemAlignment.Right;
            tsBtnFritzMonitor.ImageTransparentColor = Color.Magenta;
            tsBtnFritzMonitor.Name = "tsBtnFritzMonitor";
            tsBtnFritzMonitor.Size = new Size(169, 20);
            tsBtnFritzMonitor.Text = "FRITZ!Box-Anrufmonitor aktiv";
            tsBtnFritzMonitor.ToolTipText = "Bei Anruf hier klicken um Suche zu starten";
            tsBtnFritzMonitor.Visible = false;
            tsBtnFritzMonitor.Click += TsBtnFritzMonitor_Click;
            // 
            // btnUpdateAvailable
            // 
            btnUpdateAvailable.Alignment = ToolStripItemAlignment.Right;
            btnUpdateAvailable.ImageTransparentColor = Color.Magenta;
            btnUpdateAvailable.Name = "btnUpdateAvailable";
            btnUpdateAvailable.Size = new Size(103, 20);
            btnUpdateAvailable.Text = "Update verfügbar";
            btnUpdateAvailable.Visible = false;
            btnUpdateAvailable.Click += BtnUpdateAvailable_ButtonClick;
            // 
            // splitContainer
            // 
            splitContainer.BackColor = SystemColors.ControlLightLight;
            splitContainer.BorderStyle = BorderStyle.FixedSingle;
            splitContainer.Dock = DockStyle.Fill;
            splitContainer.Location = new Point(0, 49);
            splitContainer.Name = "splitContainer";
            // 
            // splitContainer.Panel1
            // 
            splitContainer.Panel1.BackColor = SystemColors.ControlDark;
            splitContainer.Panel1.Controls.Add(tabControl);
            splitContainer.Panel1MinSize = 410;
            // 
            // splitContainer.Panel2
            // 
            splitContainer.Panel2.BackColor = SystemColors.ControlLightLight;
            splitContainer.Panel2.Controls.Add(tabulation);
            splitContainer.Panel2MinSize = 550;
            splitContainer.Size = new Size(1237, 745);
            splitContainer.SplitterDistance = 656;
            splitContainer.SplitterWidth = 5;
            splitContainer.TabIndex = 3;
            splitContainer.SplitterMoved += SplitContainer_SplitterMoved;
            //
            // tabControl
            //
            tabControl.Alignment = TabAlignment.Bottom;
            tabControl.Controls.Add(addressTabPage);
            tabControl.Controls.Add(contactTabPage);
            tabControl.Dock = DockStyle.Fill;
            tabControl.ItemSize = new Size(150, 30);
            tabControl.Location = new Point(0, 0);
            tabControl.Multiline = true;
            tabControl.Name = "tabControl";
            tabControl.SelectedIndex = 0;
            tabControl.ShowToolTips = true;
            tabControl.Size = new Size(654, 743);
            tabControl.SizeMode = TabSizeMode.Fixed;
            tabControl.TabIndex = 0;
            tabControl.SelectedIndexChanged += TabControl_SelectedIndexChanged;
            tabControl.Selecting += TabControl_Selecting;
            // 
            // addressTabPage
            // 
            addressTabPage.BackColor = Color.Transparent;
            addressTabPage.Controls.Add(addressDGV);
            addressTabPage.Font = new Font("Segoe UI", 10F);
            addressTabPage.Location = new Point(4, 4);
            addressTabPage.Name = "addressTabPage";
            addressTabPage.Padding = new Padding(3);
            addressTabPage.Size = new Size(646, 705);
            addressTabPage.TabIndex = 0;
            addressTabPage.Text = " Lokale Adressen";
            addressTabPage.ToolTipText = "F5 oder Strg+Enter";
            // 
            // addressDGV
            // 
            addressDGV.AllowUserToAddRows = false;
            addressDGV.AllowUserToDeleteRows = false;
            addressDGV.AllowUserToResizeRows = false;
            addressDGV.BorderStyle = BorderStyle.None;
            addressDGV.CellBorderStyle = DataGridViewCellBorderStyle.None;
            addressDGV.ClipboardCopyMode = DataGridViewClipboardCopyMode.Disable;
            addressDGV.ColumnHeadersDefaultCellStyle = new DataGridViewCellStyle
            {
                Alignment = DataGridViewContentAlignment.MiddleLeft,
                BackColor = SystemColors.Control,
                Font = new Font("Segoe UI", 10F),
                ForeColor = SystemColors.WindowText,
                SelectionBackColor = SystemColors.Highlight,
                SelectionForeColor = SystemColors.HighlightText,
                WrapMode = DataGridViewTriState.True
            };
            addressDGV.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            addressDGV.DefaultCellStyle = new DataGridViewCellStyle
            {
                Alignment = DataGridViewContentAlignment.MiddleLeft,
                BackColor = Color.FloralWhite,
                Font = new Font("Segoe UI", 10F),
                ForeColor = SystemColors.ControlText,
                SelectionBackColor = SystemColors.Highlight,
                SelectionForeColor = SystemColors.HighlightText,
                WrapMode = DataGridViewTriState.False
            };
            addressDGV.Dock = DockStyle.Fill;
            addressDGV.EditMode = DataGridViewEditMode.EditProgrammatically;
            addressDGV.EnableHeadersVisualStyles = false;
            addressDGV.Location = new Point(3, 3);
            addressDGV.MultiSelect = false;
            addressDGV.Name = "addressDGV";
            addressDGV.ReadOnly = true;
            addressDGV.RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single;
            addressDGV.RowHeadersDefaultCellStyle = new DataGridViewCellStyle
            {
                Alignment = DataGridViewContentAlignment.MiddleLeft,
                BackColor = SystemColors.Control,
                Font = new Font("Segoe UI", 9.75F, FontStyle.Regular, GraphicsUnit.Point, 0),
                ForeColor = SystemColors.WindowText,
                SelectionBackColor = Color.FromArgb(0xB0, 0x7D, 0x47),
                SelectionForeColor = SystemColors.HighlightText,
                WrapMode = DataGridViewTriState.True
            };
            addressDGV.RowHeadersWidth = 26;
            addressDGV.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            addressDGV.RowsDefaultCellStyle = new DataGridViewCellStyle
            {
                SelectionBackColor = Color.FromArgb(0xB0, 0x7D, 0x47)
            };
            addressDGV.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            addressDGV.Size = new Size(640, 699);
            addressDGV.TabIndex = 0;
            addressDGV.TabStop = false;
			addressDGV.DataSourceChanged += AddressDGV_DataSourceChanged;
			addressDGV.CellClick += AddressDGV_CellClick;
            addressDGV.CellMouseDown += DGV_CellMouseDown_SelectRow;
            addressDGV.ColumnHeaderMouseClick += AddressDGV_ColumnHeaderMouseClick;
			addressDGV.DataBindingComplete += AddressDGV_DataBindingComplete;
			addressDGV.DataError += AddressDGV_DataError;
			addressDGV.MouseDown += AddressDGV_MouseDown;
			addressDGV.RowPrePaint += AddressDGV_RowPrePaint;
			addressDGV.RowsAdded += AddressDGV_RowsAdded;
			addressDGV.RowsRemoved += AddressDGV_RowsRemoved;
			addressDGV.Scroll += AddressDGV_Scroll;
			addressDGV.SelectionChanged += AddressDGV_SelectionChanged;
			addressDGV.KeyDown += AddressDGV_KeyDown;
            // 
            // contactTabPage
            // 
            contactTabPage.BackColor = Color.Transparent;
            contactTabPage.Controls.Add(contactDGV);
            contactTabPage.Location = new Point(4, 4);
            contactTabPage.Name = "contactTabPage";
            contactTabPage.Padding = new Padding(3);
            contactTabPage.Size = new Size(646, 705);
            contactTabPage.TabIndex = 1;
            contactTabPage.Text = " Google Kontakte";
            contactTabPage.ToolTipText = "F6 oder Strg+Enter";
            // 
            // contactDGV
            // 
            contactDGV.AllowUserToAddRows = false;
            contactDGV.AllowUserToDeleteRows = false;
            contactDGV.AllowUserToResizeRows = false;
            contactDGV.BorderStyle = BorderStyle.None;
            contactDGV.CellBorderStyle = DataGridViewCellBorderStyle.None;
            contactDGV.ClipboardCopyMode = DataGridViewClipboardCopyMode.Disable;
            contactDGV.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            contactDGV.DefaultCellStyle = new DataGridViewCellStyle
            {
                Alignment = DataGridViewContentAlignment.MiddleLeft,
                BackColor = Color.AliceBlue,
                Font = new Font("Segoe UI", 10F),
                ForeColor = SystemColors.ControlText,
                SelectionBackColor = SystemColors.Highlight,
                SelectionForeColor = SystemColors.HighlightText,
                WrapMode = DataGridViewTriState.False
            };
            contactDGV.Dock = DockStyle.Fill;
            contactDGV.EditMode = DataGridViewEditMode.EditProgrammatically;
            contactDGV.EnableHeadersVisualStyles = false;
            contactDGV.Location = new Point(3, 3);
            contactDGV.MultiSelect = false;
            contactDGV.Name = "contactDGV";
            contactDGV.ReadOnly = true;
            contactDGV.RowHeadersWidth = 26;
            contactDGV.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            contactDGV.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            contactDGV.Size = new Size(640, 699);
            contactDGV.TabIndex = 0;
			contactDGV.CellClick += ContactDGV_CellClick;
            contactDGV.CellMouseDown += DGV_CellMouseDown_SelectRow;
            contactDGV.ColumnHeaderMouseClick += ContactDGV_ColumnHeaderMouseClick;
			contactDGV.DataBindingComplete += ContactDGV_DataBindingComplete;
			contactDGV.DataError += ContactDGV_DataError;
			contactDGV.RowPrePaint += ContactDGV_RowPrePaint;
			contactDGV.RowValidating += ContactDGV_RowValidating;
			contactDGV.Scroll += ContactDGV_Scroll;
			contactDGV.SelectionChanged += ContactDGV_SelectionChanged;
			contactDGV.KeyDown += ContactDGV_KeyDown;
			contactDGV.MouseDown += ContactDGV_MouseDown;
			// 
			// tabulation
			// 
			tabulation.Alignment = TabAlignment.Bottom;
			tabulation.Controls.Add(tabPageDetail);
            tabulation.Controls.Add(tabPageDoku);
            tabulation.Dock = DockStyle.Fill;
            tabulation.ImageList = imageList;
            tabulation.ItemSize = new Size(150, 30);
            tabulation.Location = new Point(0, 0);
            tabulation.Name = "tabulation";
            tabulation.SelectedIndex = 0;
            tabulation.ShowToolTips = true;
            tabulation.Size = new Size(574, 743);
            tabulation.SizeMode = TabSizeMode.Fixed;
            tabulation.TabIndex = 0;
            tabulation.TabStop = false;
            tabulation.SelectedIndexChanged += Tabulation_SelectedIndexChanged;
            tabulation.Selecting += Tabulation_Selecting;
            // 
            // tabPageDetail
            // 
            tabPageDetail.Controls.Add(editSplitContainer);
            tabPageDetail.Location = new Point(4, 4);
            tabPageDetail.Name = "tabPageDetail";
            tabPageDetail.Padding = new Padding(3);
            tabPageDetail.Size = new Size(566, 705);
            tabPageDetail.TabIndex = 0;
            tabPageDetail.Text = "Details";
            tabPageDetail.ToolTipText = "F7";
            tabPageDetail.UseVisualStyleBackColor = true;
            // 
            // editSplitContainer
            // 
            editSplitContainer.Dock = DockStyle.Fill;
            editSplitContainer.FixedPanel = FixedPanel.Panel1;
            editSplitContainer.Location = new Point(3, 3);
            editSplitContainer.Name = "editSplitContainer";
            editSplitContainer.Orientation = Orientation.Horizontal;
            // 
            // editSplitContainer.Panel1
            // 
            editSplitContainer.Panel1.BackColor = SystemColors.ControlLightLight;
            editSplitContainer.Panel1.Controls.Add(tableLayoutPanel);
            // 
            // editSplitContainer.Panel2
            // 
            editSplitContainer.Panel2.BackColor = SystemColors.ControlLightLight;
            editSplitContainer.Panel2.Controls.Add(panelTBNotizenFrame);
            editSplitContainer.Panel2.Controls.Add(spacerPanel);
            editSplitContainer.Panel2.Controls.Add(panelPictBox);
            editSplitContainer.Panel2.Padding = new Padding(0, 9, 13, 9);
            editSplitContainer.Size = new Size(560, 699);
            editSplitContainer.SplitterDistance = 538;
            editSplitContainer.SplitterWidth = 3;
            editSplitContainer.TabIndex = 0;
            editSplitContainer.TabStop = false;
            // 
            // tableLayoutPanel
            // 
            tableLayoutPanel.BackColor = SystemColors.ButtonFace;
            tableLayoutPanel.ColumnCount = 7;
            tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 76F));
            tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 75F));
            tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 25F));
            tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 25F));
            tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 18F));
            tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 9F));
            tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 23F));
            tableLayoutPanel.Controls.Add(tbPostfach, 2, 6);
            tableLayoutPanel.Controls.Add(tbPosition, 4, 3);
            tableLayoutPanel.Controls.Add(tbNickname, 6, 1);
            tableLayoutPanel.Controls.Add(tbZwischenname, 4, 1);
            tableLayoutPanel.Controls.Add(anredetitelLabel, 0, 0);
            tableLayoutPanel.Controls.Add(cbAnrede, 2, 0);
            tableLayoutPanel.Controls.Add(cbPraefix, 4, 0);
            tableLayoutPanel.Controls.Add(vornameLabel, 0, 1);
            tableLayoutPanel.Controls.Add(tbVorname, 2, 1);
            tableLayoutPanel.Controls.Add(nachnameLabel, 0, 2);
            tableLayoutPanel.Controls.Add(tbNachname, 2, 2);
            tableLayoutPanel.Controls.Add(tbSuffix, 5, 2);
            tableLayoutPanel.Controls.Add(firmaLabel, 0, 3);
            tableLayoutPanel.Controls.Add(tbFirma, 2, 3);
            tableLayoutPanel.Controls.Add(strasseLabel, 0, 4);
            tableLayoutPanel.Controls.Add(plzortLabel, 0, 5);
            tableLayoutPanel.Controls.Add(tbStrasse, 2, 4);
            tableLayoutPanel.Controls.Add(cbPLZ, 2, 5);
            tableLayoutPanel.Controls.Add(cbOrt, 3, 5);
            tableLayoutPanel.Controls.Add(landLabel, 0, 6);
            tableLayoutPanel.Controls.Add(cbLand, 3, 6);
            tableLayoutPanel.Controls.Add(labelBetreff, 0, 7);
            tableLayoutPanel.Controls.Add(tbBetreff, 2, 7);
            tableLayoutPanel.Controls.Add(GrussformelLabel, 0, 8);
            tableLayoutPanel.Controls.Add(cbGrussformel, 2, 8);
            tableLayoutPanel.Controls.Add(schlussformelLabel, 0, 9);
            tableLayoutPanel.Controls.Add(cbSchlussformel, 2, 9);
            tableLayoutPanel.Controls.Add(geburtstagLabel, 0, 10);
            tableLayoutPanel.Controls.Add(mail1LinkLabel, 0, 11);
            tableLayoutPanel.Controls.Add(mail2LinkLabel, 1, 11);
            tableLayoutPanel.Controls.Add(tbMail1, 2, 11);
            tableLayoutPanel.Controls.Add(tbMail2, 4, 11);
            tableLayoutPanel.Controls.Add(tel1LinkLabel, 0, 12);
            tableLayoutPanel.Controls.Add(tel2LinkLabel, 1, 12);
            tableLayoutPanel.Controls.Add(tbTelefon1, 2, 12);
            tableLayoutPanel.Controls.Add(tbTelefon2, 4, 12);
            tableLayoutPanel.Controls.Add(mobilLinkLabel, 0, 13);
            tableLayoutPanel.Controls.Add(faxLabel, 1, 13);
            tableLayoutPanel.Controls.Add(tbMobil, 2, 13);
            tableLayoutPanel.Controls.Add(tbFax, 4, 13);
            tableLayoutPanel.Controls.Add(btnEditContact, 0, 14);
            tableLayoutPanel.Controls.Add(internetLinkLabel, 1, 14);
            tableLayoutPanel.Controls.Add(tbInternet, 2, 14);
            tableLayoutPanel.Controls.Add(ageLabel, 4, 10);
            tableLayoutPanel.Controls.Add(panelBirthdayContainer, 2, 10);
            tableLayoutPanel.Controls.Add(flowLayoutPanel, 2, 15);
            tableLayoutPanel.Controls.Add(tagPanel, 0, 15);
            tableLayoutPanel.Controls.Add(panelBirthdayClearRemind, 3, 10);
            tableLayoutPanel.Dock = DockStyle.Fill;
            tableLayoutPanel.GrowStyle = TableLayoutPanelGrowStyle.FixedSize;
            tableLayoutPanel.Location = new Point(0, 0);
            tableLayoutPanel.Margin = new Padding(2, 3, 3, 3);
            tableLayoutPanel.Name = "tableLayoutPanel";
            tableLayoutPanel.Padding = new Padding(0, 6, 10, 10);
            tableLayoutPanel.RowCount = 17;
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 52F));
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 1F));
            tableLayoutPanel.Size = new Size(560, 538);
            tableLayoutPanel.TabIndex = 99;
            // 
            // tbPostfach
            // 
            tbPostfach.BorderStyle = BorderStyle.FixedSingle;
            tbPostfach.ContextMenuStrip = this.contextTextBox;
            tbPostfach.Dock = DockStyle.Fill;
            tbPostfach.Location = new Point(154, 201);
            tbPostfach.Name = "tbPostfach";
            tbPostfach.Size = new Size(93, 25);
            tbPostfach.TabIndex = 13;
            tbPostfach.Tag = "Postfach";
            tbPostfach.TextChanged += TextBox_TextChanged;
            tbPostfach.Enter += TextBox_Enter;
            tbPostfach.KeyDown += TextBox_KeyDown;
            tbPostfach.Leave += TextBox_Leave;
            // 
            // contextTextBox
            //
            this.contextTextBox.Items.AddRange(new ToolStripItem[] { this.undoTextBoxMenuItem, this.tbMenuSeparator1, this.cutTextBoxMenuItem, this.copyTextBoxMenuItem, this.pasteTextBoxMenuItem, this.deleteTextBoxMenuItem, this.tbMenuSeparator2, this.searchTextBoxMenuItem, this.furtherTextBoxMenuItem, this.specialCharactersToolStripMenuItem, this.tbMenuSeparator3, this.selectAllTextBoxMenuItem});
            this.contextTextBox.Name = "contextTextBox";
            this.contextTextBox.ShowImageMargin = false;
            this.contextTextBox.Size = new Size(178, 220);
            this.contextTextBox.Opening += this.ContextTextBox_Opening;
        }
    }
}

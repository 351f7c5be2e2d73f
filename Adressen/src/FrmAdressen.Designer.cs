using System.Windows.Forms;
using System.Resources;
using System.ComponentModel;
using Adressen.data;
using Adressen.cls;

namespace Adressen
{
    public partial class FrmAdressen
    {
        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            menuStrip = new System.Windows.Forms.MenuStrip();
            fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            newDBToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator10 = new System.Windows.Forms.ToolStripSeparator();
            openToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            recentToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            googleToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            importToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator8 = new System.Windows.Forms.ToolStripSeparator();
            serienbriefToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            printToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            saveSelectionToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            exportToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            googlebackupToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
            exitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            editToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            clipboardTSMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator14 = new System.Windows.Forms.ToolStripSeparator();
            newToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            duplicateToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
            deleteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            hideToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator13 = new System.Windows.Forms.ToolStripSeparator();
            copyToOtherDGVTSMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator16 = new System.Windows.Forms.ToolStripSeparator();
            globalSearchToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            rejectChangesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            vcardTSSeparator = new System.Windows.Forms.ToolStripSeparator();
            vcardImportToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            vcardExportToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            wordToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            envelopeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator21 = new System.Windows.Forms.ToolStripSeparator();
            mailWriteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            printSingleToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            viewToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            columnSelectToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            columnWidthsResetToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            splitterAutomaticToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator11 = new System.Windows.Forms.ToolStripSeparator();
            statusbarToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            filterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            groupFilterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            manageGroupsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator9 = new System.Windows.Forms.ToolStripSeparator();
            adressenMitBriefToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            adressenOhneBriefToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator20 = new System.Windows.Forms.ToolStripSeparator();
            photoPlusFilterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            photoMinusFilterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator22 = new System.Windows.Forms.ToolStripSeparator();
            mailPlusFilterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            mailMinusFilterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator23 = new System.Windows.Forms.ToolStripSeparator();
            telephonePlusFilterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            telephoneMinusFilterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator24 = new System.Windows.Forms.ToolStripSeparator();
            mobilePlusFilterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            mobileMinusFilterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            faxTSSeparator = new System.Windows.Forms.ToolStripSeparator();
            faxPlusFilterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            faxMinusFilterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator25 = new System.Windows.Forms.ToolStripSeparator();
            internetPlusToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            internetMinusToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            internetTSSeparator = new System.Windows.Forms.ToolStripSeparator();
            companyPlusFilterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            companyMinusFilterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            companyTSSeparator = new System.Windows.Forms.ToolStripSeparator();
            datePlusFilterMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            dateMinusFilterMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator26 = new System.Windows.Forms.ToolStripSeparator();
            addressCompletePlusToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            addressCompleteMinusToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            addressCompleteTSSeparator = new System.Windows.Forms.ToolStripSeparator();
            todayModifiedToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            modifiedLast7DaysToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            modifiedLast30DaysToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator18 = new System.Windows.Forms.ToolStripSeparator();
            orphanedDocumentsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            findDuplicatesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            extraToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            birthdaysToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator17 = new System.Windows.Forms.ToolStripSeparator();
            optionsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            authentMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            browserPeopleMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            helpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            helpdokuTSMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            wordHelpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator12 = new System.Windows.Forms.ToolStripSeparator();
            termsofuseToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            privacypolicyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            licenseTxtToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator19 = new System.Windows.Forms.ToolStripSeparator();
            updateCheckToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            websiteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            githubToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            pWAToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            aboutToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            filterRemoveToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStrip = new System.Windows.Forms.ToolStrip();
            openTSButton = new System.Windows.Forms.ToolStripButton();
            googleTSButton = new System.Windows.Forms.ToolStripButton();
            toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            saveTSButton = new System.Windows.Forms.ToolStripButton();
            toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            searchTSTextBox = new System.Windows.Forms.ToolStripTextBox();
            tsClearLabel = new System.Windows.Forms.ToolStripLabel();
            searchTSButton = new System.Windows.Forms.ToolStripButton();
            toolStripSeparator = new System.Windows.Forms.ToolStripSeparator();
            newTSButton = new System.Windows.Forms.ToolStripButton();
            copyTSButton = new System.Windows.Forms.ToolStripButton();
            detailSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            deleteTSButton = new System.Windows.Forms.ToolStripButton();
            detailSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            clipboardTSButton = new System.Windows.Forms.ToolStripButton();
            wordTSButton = new System.Windows.Forms.ToolStripButton();
            envelopeTSButton = new System.Windows.Forms.ToolStripButton();
            dokuPlusTSButton = new System.Windows.Forms.ToolStripButton();
            dokuSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            dokuMinusTSButton = new System.Windows.Forms.ToolStripButton();
            dokuSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            dokuShowTSButton = new System.Windows.Forms.ToolStripButton();
            min2TrayTSButton = new System.Windows.Forms.ToolStripButton();
            statusStrip = new System.Windows.Forms.StatusStrip();
            sepTSStatusLabel = new System.Windows.Forms.ToolStripStatusLabel();
            toolStripStatusLabel = new System.Windows.Forms.ToolStripStatusLabel();
            toolStripProgressBar = new System.Windows.Forms.ToolStripProgressBar();
            springSpacer = new System.Windows.Forms.ToolStripStatusLabel();
            tsBtnFritzMonitor = new System.Windows.Forms.ToolStripButton();
            btnUpdateAvailable = new System.Windows.Forms.ToolStripButton();
            splitContainer = new System.Windows.Forms.SplitContainer();
            tabControl = new System.Windows.Forms.TabControl();
            addressTabPage = new System.Windows.Forms.TabPage();
            addressDGV = new System.Windows.Forms.DataGridView();
            contactTabPage = new System.Windows.Forms.TabPage();
            contactDGV = new System.Windows.Forms.DataGridView();
            tabulation = new System.Windows.Forms.TabControl();
            tabPageDetail = new System.Windows.Forms.TabPage();
            editSplitContainer = new System.Windows.Forms.SplitContainer();
            tableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            tbPostfach = new cls.PaddedTextBox();
            contextTextBox = new System.Windows.Forms.ContextMenuStrip(components);
            undoTextBoxMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            tbMenuSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            cutTextBoxMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            copyTextBoxMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            pasteTextBoxMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            deleteTextBoxMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            tbMenuSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            searchTextBoxMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            furtherTextBoxMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            specialCharactersToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            tbMenuSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            selectAllTextBoxMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            tbPosition = new cls.PaddedTextBox();
            tbNickname = new cls.PaddedTextBox();
            tbZwischenname = new cls.PaddedTextBox();
            anredetitelLabel = new System.Windows.Forms.Label();
            cbAnrede = new cls.PaddedTextBox();
            cbPraefix = new cls.PaddedTextBox();
            vornameLabel = new System.Windows.Forms.Label();
            tbVorname = new cls.PaddedTextBox();
            nachnameLabel = new System.Windows.Forms.Label();
            tbNachname = new cls.PaddedTextBox();
            tbSuffix = new cls.PaddedTextBox();
            firmaLabel = new System.Windows.Forms.Label();
            tbFirma = new cls.PaddedTextBox();
            strasseLabel = new System.Windows.Forms.Label();
            plzortLabel = new System.Windows.Forms.Label();
            tbStrasse = new cls.PaddedTextBox();
            cbPLZ = new cls.PaddedTextBox();
            cbOrt = new cls.PaddedTextBox();
            landLabel = new System.Windows.Forms.Label();
            cbLand = new cls.PaddedTextBox();
            labelBetreff = new System.Windows.Forms.Label();
            tbBetreff = new cls.PaddedTextBox();
            GrussformelLabel = new System.Windows.Forms.Label();
            cbGrussformel = new cls.PaddedTextBox();
            schlussformelLabel = new System.Windows.Forms.Label();
            cbSchlussformel = new cls.PaddedTextBox();
            geburtstagLabel = new System.Windows.Forms.Label();
            mail1LinkLabel = new System.Windows.Forms.LinkLabel();
            mail2LinkLabel = new System.Windows.Forms.LinkLabel();
            tbMail1 = new cls.PaddedTextBox();
            tbMail2 = new cls.PaddedTextBox();
            tel1LinkLabel = new System.Windows.Forms.LinkLabel();
            tel2LinkLabel = new System.Windows.Forms.LinkLabel();
            tbTelefon1 = new cls.PaddedTextBox();
            tbTelefon2 = new cls.PaddedTextBox();
            mobilLinkLabel = new System.Windows.Forms.LinkLabel();
            faxLabel = new System.Windows.Forms.Label();
            tbMobil = new cls.PaddedTextBox();
            tbFax = new cls.PaddedTextBox();
            btnEditContact = new System.Windows.Forms.Button();
            internetLinkLabel = new System.Windows.Forms.LinkLabel();
            tbInternet = new cls.PaddedTextBox();
            ageLabel = new System.Windows.Forms.Label();
            panelBirthdayContainer = new System.Windows.Forms.Panel();
            panelVerticalBar = new System.Windows.Forms.Panel();
            panelBirthdayTextbox = new System.Windows.Forms.Panel();
            maskedTextBox = new cls.PaddedMaskedTextBox();
            btnCalendar = new System.Windows.Forms.Button();
            flowLayoutPanel = new System.Windows.Forms.FlowLayoutPanel();
            tagPanel = new System.Windows.Forms.Panel();
            tagButton = new System.Windows.Forms.Button();
            tagComboBox = new System.Windows.Forms.ComboBox();
            panelBirthdayClearRemind = new System.Windows.Forms.Panel();
            btnResetDate = new System.Windows.Forms.Button();
            ckbReminding = new System.Windows.Forms.CheckBox();
            panelTBNotizenFrame = new System.Windows.Forms.Panel();
            tbNotizen = new cls.PaddedTextBox();
            spacerPanel = new System.Windows.Forms.Panel();
            panelPictBox = new System.Windows.Forms.Panel();
            pictboxToolStrip = new System.Windows.Forms.ToolStrip();
            addPictboxToolStripButton = new System.Windows.Forms.ToolStripButton();
            delPictboxToolStripButton = new System.Windows.Forms.ToolStripButton();
            topAlignZoomPictureBox = new cls.TopAlignZoomPictureBox();
            contextPhotoMenu = new System.Windows.Forms.ContextMenuStrip(components);
            copyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            pasteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            labelLastMod = new System.Windows.Forms.Label();
            tabPageDoku = new System.Windows.Forms.TabPage();
            dokuListView = new System.Windows.Forms.ListView();
            nameColumnHeader = new System.Windows.Forms.ColumnHeader();
            sizeColumnHeader = new System.Windows.Forms.ColumnHeader();
            modifiedColumnHeader = new System.Windows.Forms.ColumnHeader();
            dokuImages = new System.Windows.Forms.ImageList(components);
            dokuTopPanel = new System.Windows.Forms.Panel();
            searchPictureBox = new System.Windows.Forms.PictureBox();
            searchTextBox = new PaddedTextBox();
            imageList = new System.Windows.Forms.ImageList(components);
            contextDgvMenu = new System.Windows.Forms.ContextMenuStrip(components);
            newTSMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            dupTSMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            delTSMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            addressTSSeparator = new System.Windows.Forms.ToolStripSeparator();
            clipTSMenuItem = new ToolStripMenuItem();
            copyCellToolStripMenuItem = new ToolStripMenuItem();
            copy2OtherDGVSeparator = new ToolStripSeparator();
            copy2OtherDGVMenuItem = new ToolStripMenuItem();
            toolStripSeparator15 = new ToolStripSeparator();
            wordTSMenuItem = new ToolStripMenuItem();
            envelopeTSMenuItem = new ToolStripMenuItem();
            openFileDialog = new OpenFileDialog();
            toolTip = new ToolTip(components);
            saveFileDialog = new SaveFileDialog();
            debounceTimer = new System.Windows.Forms.Timer(components);
            fileSysWatcher = new System.IO.FileSystemWatcher();
            addressBSource = new BindingSource(components);
            contactBSource = new BindingSource(components);
            searchTimer = new System.Windows.Forms.Timer(components);
            notifyIcon = new System.Windows.Forms.NotifyIcon(components);
            trayMenu = new System.Windows.Forms.ContextMenuStrip(components);
            openTrayMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            trayMenuSeparator = new System.Windows.Forms.ToolStripSeparator();
            exitTrayMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            detailTimer = new System.Windows.Forms.Timer(components);

            menuStrip.SuspendLayout();
            toolStrip.SuspendLayout();
            statusStrip.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)splitContainer).BeginInit();
            splitContainer.Panel1.SuspendLayout();
            splitContainer.Panel2.SuspendLayout();
            splitContainer.SuspendLayout();
            tabControl.SuspendLayout();
            addressTabPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)addressDGV).BeginInit();
            contactTabPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)contactDGV).BeginInit();
            tabulation.SuspendLayout();
            tabPageDetail.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)editSplitContainer).BeginInit();
            editSplitContainer.Panel1.SuspendLayout();
            editSplitContainer.Panel2.SuspendLayout();
            editSplitContainer.SuspendLayout();
            tableLayoutPanel.SuspendLayout();
            contextTextBox.SuspendLayout();
            panelBirthdayContainer.SuspendLayout();
            panelBirthdayTextbox.SuspendLayout();
            tagPanel.SuspendLayout();
            panelBirthdayClearRemind.SuspendLayout();
            panelTBNotizenFrame.SuspendLayout();
            panelPictBox.SuspendLayout();
            pictboxToolStrip.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)topAlignZoomPictureBox).BeginInit();
            contextPhotoMenu.SuspendLayout();
            tabPageDoku.SuspendLayout();
            dokuTopPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)searchPictureBox).BeginInit();
            contextDgvMenu.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)fileSysWatcher).BeginInit();
            ((System.ComponentModel.ISupportInitialize)addressBSource).BeginInit();
            ((System.ComponentModel.ISupportInitialize)contactBSource).BeginInit();
            trayMenu.SuspendLayout();
            SuspendLayout();
            // 
            // menuStrip
            // 
            menuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { fileToolStripMenuItem, editToolStripMenuItem, viewToolStripMenuItem, filterToolStripMenuItem, extraToolStripMenuItem, helpToolStripMenuItem, filterRemoveToolStripMenuItem });
            menuStrip.Location = new System.Drawing.Point(0, 0);
            menuStrip.Name = "menuStrip";
            menuStrip.Size = new System.Drawing.Size(1237, 24);
            menuStrip.TabIndex = 0;
            // 
            // fileToolStripMenuItem
            // 
            fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { newDBToolStripMenuItem, toolStripSeparator10, openToolStripMenuItem, recentToolStripMenuItem, googleToolStripMenuItem, importToolStripMenuItem, toolStripSeparator8, serienbriefToolStripMenuItem, printToolStripMenuItem, saveSelectionToolStripMenuItem, exportToolStripMenuItem, googlebackupToolStripMenuItem, toolStripSeparator6, exitToolStripMenuItem });
            fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            fileToolStripMenuItem.Size = new System.Drawing.Size(46, 20);
            fileToolStripMenuItem.Text = "Datei";
            fileToolStripMenuItem.DropDownClosed += MainToolStripMenuItem_DropDownClosed;
            fileToolStripMenuItem.DropDownOpened += MainToolStripMenuItem_DropDownOpened;
            // 
            // newDBToolStripMenuItem
            // 
            newDBToolStripMenuItem.Name = "newDBToolStripMenuItem";
            newDBToolStripMenuItem.Size = new System.Drawing.Size(233, 22);
            newDBToolStripMenuItem.Text = "&Neue Datenbank erstellen";
            newDBToolStripMenuItem.Click += NewDBToolStripMenuItem_Click;
            // 
            // toolStripSeparator10
            // 
            toolStripSeparator10.Name = "toolStripSeparator10";
            toolStripSeparator10.Size = new System.Drawing.Size(230, 6);
            // 
            // openToolStripMenuItem
            // 
            openToolStripMenuItem.Name = "openToolStripMenuItem";
            openToolStripMenuItem.Size = new System.Drawing.Size(233, 22);
            openToolStripMenuItem.Text = "Lokale &Datenbank öffnen";
            openToolStripMenuItem.Click += OpenToolStripMenuItem_Click;
            // 
            // recentToolStripMenuItem
            // 
            recentToolStripMenuItem.Name = "recentToolStripMenuItem";
            recentToolStripMenuItem.Size = new System.Drawing.Size(233, 22);
            recentToolStripMenuItem.Text = "Zu&letzt geöffnet…";
            recentToolStripMenuItem.DropDownOpening += RecentToolStripMenuItem_DropDownOpening;
            // 
            // googleToolStripMenuItem
            // 
            googleToolStripMenuItem.Name = "googleToolStripMenuItem";
            googleToolStripMenuItem.Size = new System.Drawing.Size(233, 22);
            googleToolStripMenuItem.Text = "&Google-Kontakte laden";
            googleToolStripMenuItem.Click += GoogleToolStripMenuItem_ClickAsync;
            // 
            // importToolStripMenuItem
            // 
            importToolStripMenuItem.Name = "importToolStripMenuItem";
            importToolStripMenuItem.Size = new System.Drawing.Size(233, 22);
            importToolStripMenuItem.Text = "&CSV-Datei lokal importieren…";
            importToolStripMenuItem.Click += ImportToolStripMenuItem_Click;
            // 
            // toolStripSeparator8
            // 
            toolStripSeparator8.Name = "toolStripSeparator8";
            toolStripSeparator8.Size = new System.Drawing.Size(230, 6);
            // 
            // serienbriefToolStripMenuItem
            // 
            serienbriefToolStripMenuItem.Name = "serienbriefToolStripMenuItem";
            serienbriefToolStripMenuItem.Size = new System.Drawing.Size(233, 22);
            serienbriefToolStripMenuItem.Text = "&Serienbrief (Word/LibreOffice)";
            serienbriefToolStripMenuItem.Click += SerienbriefToolStripMenuItem_Click;
            // 
            // printToolStripMenuItem
            // 
            printToolStripMenuItem.Name = "printToolStripMenuItem";
            printToolStripMenuItem.Size = new System.Drawing.Size(233, 22);
            printToolStripMenuItem.Text = "&HTML-Export (Drucken/PDF)";
            printToolStripMenuItem.Click += PrintToolStripMenuItem_Click;
            // 
            // saveSelectionToolStripMenuItem
            // 
            saveSelectionToolStripMenuItem.Name = "saveSelectionToolStripMenuItem";
            saveSelectionToolStripMenuItem.Size = new System.Drawing.Size(233, 22);
            saveSelectionToolStripMenuItem.Text = "&Auswahl lokal speichern…";
            saveSelectionToolStripMenuItem.Click += SaveSelectionToolStripMenuItem_Click;
            // 
            // exportToolStripMenuItem
            // 
            exportToolStripMenuItem.Name = "exportToolStripMenuItem";
            exportToolStripMenuItem.Size = new System.Drawing.Size(233, 22);
            exportToolStripMenuItem.Text = "&Export der lokalen Adressen";
            exportToolStripMenuItem.Click += ExportToolStripMenuItem_Click;
            // 
            // googlebackupToolStripMenuItem
            // 
            googlebackupToolStripMenuItem.Enabled = false;
            googlebackupToolStripMenuItem.Name = "googlebackupToolStripMenuItem";
            googlebackupToolStripMenuItem.Size = new System.Drawing.Size(233, 22);
            googlebackupToolStripMenuItem.Text = "Backup der Google-&Kontakte";
            googlebackupToolStripMenuItem.Click += GooglebackupToolStripMenuItem_Click;
            // 
            // toolStripSeparator6
            // 
            toolStripSeparator6.Name = "toolStripSeparator6";
            toolStripSeparator6.Size = new System.Drawing.Size(230, 6);
            // 
            // exitToolStripMenuItem
            // 
            exitToolStripMenuItem.Name = "exitToolStripMenuItem";
            exitToolStripMenuItem.Size = new System.Drawing.Size(233, 22);
            exitToolStripMenuItem.Text = "&Beenden";
            exitToolStripMenuItem.Click += ExitToolStripMenuItem_Click;
            // 
            // editToolStripMenuItem
            // 
            editToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { clipboardTSMenuItem, toolStripSeparator14, newToolStripMenuItem, duplicateToolStripMenuItem, toolStripSeparator7, deleteToolStripMenuItem, hideToolStripMenuItem, toolStripSeparator13, copyToOtherDGVTSMenuItem, toolStripSeparator16, globalSearchToolStripMenuItem, rejectChangesToolStripMenuItem, vcardTSSeparator, vcardImportToolStripMenuItem, vcardExportToolStripMenuItem, toolStripSeparator1, wordToolStripMenuItem, envelopeToolStripMenuItem, toolStripSeparator21, mailWriteToolStripMenuItem, printSingleToolStripMenuItem });
            editToolStripMenuItem.Name = "editToolStripMenuItem";
            editToolStripMenuItem.Size = new System.Drawing.Size(75, 20);
            editToolStripMenuItem.Text = "Bearbeiten";
            editToolStripMenuItem.DropDownClosed += MainToolStripMenuItem_DropDownClosed;
            editToolStripMenuItem.DropDownOpened += MainToolStripMenuItem_DropDownOpened;
            // 
            // clipboardTSMenuItem
            // 
            clipboardTSMenuItem.Name = "clipboardTSMenuItem";
            clipboardTSMenuItem.ShortcutKeyDisplayString = "Strg+C";
            clipboardTSMenuItem.Size = new System.Drawing.Size(282, 22);
            clipboardTSMenuItem.Text = "In &Zwischenablage kopieren…";
            clipboardTSMenuItem.Click += ClipboardTSMenuItem_Click;
            // 
            // toolStripSeparator14
            // 
            toolStripSeparator14.Name = "toolStripSeparator14";
            toolStripSeparator14.Size = new System.Drawing.Size(279, 6);
            // 
            // newToolStripMenuItem
            // 
            newToolStripMenuItem.Enabled = false;
            newToolStripMenuItem.Name = "newToolStripMenuItem";
            newToolStripMenuItem.ShortcutKeyDisplayString = "Strg+N";
            newToolStripMenuItem.Size = new System.Drawing.Size(282, 22);
            newToolStripMenuItem.Text = "Adresse hi&nzufügen";
            newToolStripMenuItem.Click += NewToolStripMenuItem_Click;
            // 
            // duplicateToolStripMenuItem
            // 
            duplicateToolStripMenuItem.Enabled = false;
            duplicateToolStripMenuItem.Name = "duplicateToolStripMenuItem";
            duplicateToolStripMenuItem.ShortcutKeyDisplayString = "Strg+D";
            duplicateToolStripMenuItem.Size = new System.Drawing.Size(282, 22);
            duplicateToolStripMenuItem.Text = "Adresse &duplizieren";
            duplicateToolStripMenuItem.Click += DuplicateToolStripMenuItem_Click;
            // 
            // toolStripSeparator7
            // 
            toolStripSeparator7.Name = "toolStripSeparator7";
            toolStripSeparator7.Size = new System.Drawing.Size(279, 6);
            // 
            // deleteToolStripMenuItem
            // 
            deleteToolStripMenuItem.Enabled = false;
            deleteToolStripMenuItem.Name = "deleteToolStripMenuItem";
            deleteToolStripMenuItem.ShortcutKeyDisplayString = "Strg+Entf";
            deleteToolStripMenuItem.Size = new System.Drawing.Size(282, 22);
            deleteToolStripMenuItem.Text = "Adresse &löschen";
            deleteToolStripMenuItem.Click += DeleteToolStripMenuItem_Click;
            // 
            // hideToolStripMenuItem
            // 
            hideToolStripMenuItem.Enabled = false;
            hideToolStripMenuItem.Name = "hideToolStripMenuItem";
            hideToolStripMenuItem.ShortcutKeyDisplayString = "Strg+−";
            hideToolStripMenuItem.Size = new System.Drawing.Size(282, 22);
            hideToolStripMenuItem.Text = "Adresse ausblenden";
            hideToolStripMenuItem.Click += HideToolStripMenuItem_Click;
            // 
            // toolStripSeparator13
            // 
            toolStripSeparator13.Name = "toolStripSeparator13";
            toolStripSeparator13.Size = new System.Drawing.Size(279, 6);
            // 
            // copyToOtherDGVTSMenuItem
            // 
            copyToOtherDGVTSMenuItem.Enabled = false;
            copyToOtherDGVTSMenuItem.Name = "copyToOtherDGVTSMenuItem";
            copyToOtherDGVTSMenuItem.ShortcutKeyDisplayString = "Strg+K";
            copyToOtherDGVTSMenuItem.Size = new System.Drawing.Size(282, 22);
            copyToOtherDGVTSMenuItem.Text = "Nach Lokale Adressen &kopieren";
            copyToOtherDGVTSMenuItem.Click += CopyToOtherDGVMenuItem_Click;
            // 
            // toolStripSeparator16
            // 
            toolStripSeparator16.Name = "toolStripSeparator16";
            toolStripSeparator16.Size = new System.Drawing.Size(279, 6);
            // 
            // globalSearchToolStripMenuItem
            // 
            globalSearchToolStripMenuItem.Name = "globalSearchToolStripMenuItem";
            globalSearchToolStripMenuItem.ShortcutKeyDisplayString = "Shift+Strg+F";
            globalSearchToolStripMenuItem.Size = new System.Drawing.Size(282, 22);
            globalSearchToolStripMenuItem.Text = "Erweiterte &Suche…";
            globalSearchToolStripMenuItem.Click += GlobalSearchToolStripMenuItem_Click;
            // 
            // rejectChangesToolStripMenuItem
            // 
            rejectChangesToolStripMenuItem.Enabled = false;
            rejectChangesToolStripMenuItem.Name = "rejectChangesToolStripMenuItem";
            rejectChangesToolStripMenuItem.ShortcutKeyDisplayString = "Shift+Strg+Z";
            rejectChangesToolStripMenuItem.Size = new System.Drawing.Size(282, 22);
            rejectChangesToolStripMenuItem.Text = "&Änderungen verwerfen";
            rejectChangesToolStripMenuItem.Click += RejectChangesToolStripMenuItem_Click;
            // 
            // vcardTSSeparator
            // 
            vcardTSSeparator.Name = "vcardTSSeparator";
            vcardTSSeparator.Size = new System.Drawing.Size(279, 6);
            // 
            // vcardImportToolStripMenuItem
            // 
            vcardImportToolStripMenuItem.Name = "vcardImportToolStripMenuItem";
            vcardImportToolStripMenuItem.Size = new System.Drawing.Size(282, 22);
            vcardImportToolStripMenuItem.Text = "Übernahme aus &vCard-Datei…";
            vcardImportToolStripMenuItem.Click += VcardImportToolStripMenuItem_Click;
            // 
            // vcardExportToolStripMenuItem
            // 
            vcardExportToolStripMenuItem.Name = "vcardExportToolStripMenuItem";
            vcardExportToolStripMenuItem.Size = new System.Drawing.Size(282, 22);
            vcardExportToolStripMenuItem.Text = "Als v&Card-Datei speichern…";
            vcardExportToolStripMenuItem.Click += VcardExportToolStripMenuItem_Click;
            // 
            // toolStripSeparator1
            // 
            toolStripSeparator1.Name = "toolStripSeparator1";
            toolStripSeparator1.Size = new System.Drawing.Size(279, 6);
            // 
            // wordToolStripMenuItem
            // 
            wordToolStripMenuItem.Name = "wordToolStripMenuItem";
            wordToolStripMenuItem.ShortcutKeyDisplayString = "Strg+W";
            wordToolStripMenuItem.Size = new System.Drawing.Size(282, 22);
            wordToolStripMenuItem.Text = "In &Word-Dokument einfügen";
            wordToolStripMenuItem.Click += WordToolStripMenuItem_Click;
            // 
            // envelopeToolStripMenuItem
            // 
            envelopeToolStripMenuItem.Name = "envelopeToolStripMenuItem";
            envelopeToolStripMenuItem.ShortcutKeyDisplayString = "Strg+U";
            envelopeToolStripMenuItem.Size = new System.Drawing.Size(282, 22);
            envelopeToolStripMenuItem.Text = "Brief&umschlag adressieren…";
            envelopeToolStripMenuItem.Click += EnvelopeToolStripMenuItem_Click;
            // 
            // toolStripSeparator21
            // 
            toolStripSeparator21.Name = "toolStripSeparator21";
            toolStripSeparator21.Size = new System.Drawing.Size(279, 6);
            // 
            // mailWriteToolStripMenuItem
            // 
            mailWriteToolStripMenuItem.Name = "mailWriteToolStripMenuItem";
            mailWriteToolStripMenuItem.ShortcutKeyDisplayString = "Strg+M";
            mailWriteToolStripMenuItem.Size = new System.Drawing.Size(282, 22);
            mailWriteToolStripMenuItem.Text = "&E-Mail schreiben…";
            mailWriteToolStripMenuItem.Click += MailWriteToolStripMenuItem_Click;
            // 
            // printSingleToolStripMenuItem
            // 
            printSingleToolStripMenuItem.Name = "printSingleToolStripMenuItem";
            printSingleToolStripMenuItem.ShortcutKeyDisplayString = "Strg+P";
            printSingleToolStripMenuItem.Size = new System.Drawing.Size(282, 22);
            printSingleToolStripMenuItem.Text = "&Aktuelle Adresse drucken…";
            printSingleToolStripMenuItem.Click += PrintSingleToolStripMenuItem_Click;
            // 
            // viewToolStripMenuItem
            // 
            viewToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { columnSelectToolStripMenuItem, columnWidthsResetToolStripMenuItem, splitterAutomaticToolStripMenuItem, toolStripSeparator11, statusbarToolStripMenuItem });
            viewToolStripMenuItem.Name = "viewToolStripMenuItem";
            viewToolStripMenuItem.Size = new System.Drawing.Size(59, 20);
            viewToolStripMenuItem.Text = "Ansicht";
            viewToolStripMenuItem.DropDownClosed += MainToolStripMenuItem_DropDownClosed;
            viewToolStripMenuItem.DropDownOpened += MainToolStripMenuItem_DropDownOpened;
            // 
            // columnSelectToolStripMenuItem
            // 
            columnSelectToolStripMenuItem.Name = "columnSelectToolStripMenuItem";
            columnSelectToolStripMenuItem.Size = new System.Drawing.Size(214, 22);
            columnSelectToolStripMenuItem.Text = "Spalten &auswählen…";
            columnSelectToolStripMenuItem.Click += ColumnSelectToolStripMenuItem_Click;
            // 
            // columnWidthsResetToolStripMenuItem
            // 
            columnWidthsResetToolStripMenuItem.Name = "columnWidthsResetToolStripMenuItem";
            columnWidthsResetToolStripMenuItem.Size = new System.Drawing.Size(214, 22);
            columnWidthsResetToolStripMenuItem.Text = "Spalten&breite zurücksetzen";
            columnWidthsResetToolStripMenuItem.Click += ColumnWidthsResetToolStripMenuItem_Click;
            // 
            // splitterAutomaticToolStripMenuItem
            // 
            splitterAutomaticToolStripMenuItem.Name = "splitterAutomaticToolStripMenuItem";
            splitterAutomaticToolStripMenuItem.Size = new System.Drawing.Size(214, 22);
            splitterAutomaticToolStripMenuItem.Text = "&Splitter zurücksetzen";
            splitterAutomaticToolStripMenuItem.Click += SplitterAutomaticToolStripMenuItem_Click;
            // 
            // toolStripSeparator11
            // 
            toolStripSeparator11.Name = "toolStripSeparator11";
            toolStripSeparator11.Size = new System.Drawing.Size(211, 6);
            // 
            // statusbarToolStripMenuItem
            // 
            statusbarToolStripMenuItem.Checked = true;
            statusbarToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            statusbarToolStripMenuItem.Name = "statusbarToolStripMenuItem";
            statusbarToolStripMenuItem.Size = new System.Drawing.Size(214, 22);
            statusbarToolStripMenuItem.Text = "Status&zeile";
            statusbarToolStripMenuItem.Click += StatusbarToolStripMenuItem_Click;
            // 
            // filterToolStripMenuItem
            // 
            filterToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { groupFilterToolStripMenuItem, manageGroupsToolStripMenuItem, toolStripSeparator9, adressenMitBriefToolStripMenuItem, adressenOhneBriefToolStripMenuItem, toolStripSeparator20, photoPlusFilterToolStripMenuItem, photoMinusFilterToolStripMenuItem, toolStripSeparator22, mailPlusFilterToolStripMenuItem, mailMinusFilterToolStripMenuItem, toolStripSeparator23, telephonePlusFilterToolStripMenuItem, telephoneMinusFilterToolStripMenuItem, toolStripSeparator24, mobilePlusFilterToolStripMenuItem, mobileMinusFilterToolStripMenuItem, faxTSSeparator, faxPlusFilterToolStripMenuItem, faxMinusFilterToolStripMenuItem, toolStripSeparator25, internetPlusToolStripMenuItem, internetMinusToolStripMenuItem, internetTSSeparator, companyPlusFilterToolStripMenuItem, companyMinusFilterToolStripMenuItem, companyTSSeparator, datePlusFilterMenuItem, dateMinusFilterMenuItem, toolStripSeparator26, addressCompletePlusToolStripMenuItem, addressCompleteMinusToolStripMenuItem, addressCompleteTSSeparator, todayModifiedToolStripMenuItem, modifiedLast7DaysToolStripMenuItem, modifiedLast30DaysToolStripMenuItem, toolStripSeparator18, orphanedDocumentsToolStripMenuItem, findDuplicatesToolStripMenuItem });
            filterToolStripMenuItem.Name = "filterToolStripMenuItem";
            filterToolStripMenuItem.Size = new System.Drawing.Size(45, 20);
            filterToolStripMenuItem.Text = "Filter";
            filterToolStripMenuItem.DropDownOpening += FilterToolStripMenuItem_DropDownOpening;
            // 
            // groupFilterToolStripMenuItem
            // 
            groupFilterToolStripMenuItem.Name = "groupFilterToolStripMenuItem";
            groupFilterToolStripMenuItem.ShortcutKeyDisplayString = "F9";
            groupFilterToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            groupFilterToolStripMenuItem.Text = "Nach &Gruppenzugehörigkeit…";
            groupFilterToolStripMenuItem.Click += GroupFilterToolStripMenuItem_Click;
            // 
            // manageGroupsToolStripMenuItem
            // 
            manageGroupsToolStripMenuItem.Enabled = false;
            manageGroupsToolStripMenuItem.Name = "manageGroupsToolStripMenuItem";
            manageGroupsToolStripMenuItem.ShortcutKeyDisplayString = "Strg+F9";
            manageGroupsToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            manageGroupsToolStripMenuItem.Text = "Gruppen &bearbeiten…";
            manageGroupsToolStripMenuItem.Click += ManageGroupsToolStripMenuItem_Click;
            // 
            // toolStripSeparator9
            // 
            toolStripSeparator9.Name = "toolStripSeparator9";
            toolStripSeparator9.Size = new System.Drawing.Size(248, 6);
            // 
            // adressenMitBriefToolStripMenuItem
            // 
            adressenMitBriefToolStripMenuItem.Name = "adressenMitBriefToolStripMenuItem";
            adressenMitBriefToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            adressenMitBriefToolStripMenuItem.Text = "Alle mit Briefen";
            adressenMitBriefToolStripMenuItem.Click += AdressenMitBriefToolStripMenuItem_Click;
            // 
            // adressenOhneBriefToolStripMenuItem
            // 
            adressenOhneBriefToolStripMenuItem.Name = "adressenOhneBriefToolStripMenuItem";
            adressenOhneBriefToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            adressenOhneBriefToolStripMenuItem.Text = "Alle ohne Briefe";
            adressenOhneBriefToolStripMenuItem.Click += AdressenOhneBriefToolStripMenuItem_Click;
            // 
            // toolStripSeparator20
            // 
            toolStripSeparator20.Name = "toolStripSeparator20";
            toolStripSeparator20.Size = new System.Drawing.Size(248, 6);
            // 
            // photoPlusFilterToolStripMenuItem
            // 
            photoPlusFilterToolStripMenuItem.Name = "photoPlusFilterToolStripMenuItem";
            photoPlusFilterToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            photoPlusFilterToolStripMenuItem.Text = "Alle mit Bild";
            photoPlusFilterToolStripMenuItem.Click += PhotoPlusFilterToolStripMenuItem_Click;
            // 
            // photoMinusFilterToolStripMenuItem
            // 
            photoMinusFilterToolStripMenuItem.Name = "photoMinusFilterToolStripMenuItem";
            photoMinusFilterToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            photoMinusFilterToolStripMenuItem.Text = "Alle ohne Bild";
            photoMinusFilterToolStripMenuItem.Click += PhotoMinusFilterToolStripMenuItem_Click;
            // 
            // toolStripSeparator22
            // 
            toolStripSeparator22.Name = "toolStripSeparator22";
            toolStripSeparator22.Size = new System.Drawing.Size(248, 6);
            // 
            // mailPlusFilterToolStripMenuItem
            // 
            mailPlusFilterToolStripMenuItem.Name = "mailPlusFilterToolStripMenuItem";
            mailPlusFilterToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            mailPlusFilterToolStripMenuItem.Text = "Alle mit E-Mail-Adresse";
            mailPlusFilterToolStripMenuItem.Click += MailPlusFilterToolStripMenuItem_Click;
            // 
            // mailMinusFilterToolStripMenuItem
            // 
            mailMinusFilterToolStripMenuItem.Name = "mailMinusFilterToolStripMenuItem";
            mailMinusFilterToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            mailMinusFilterToolStripMenuItem.Text = "Alle ohne E-Mail-Adresse";
            mailMinusFilterToolStripMenuItem.Click += MailMinusFilterToolStripMenuItem_Click;
            // 
            // toolStripSeparator23
            // 
            toolStripSeparator23.Name = "toolStripSeparator23";
            toolStripSeparator23.Size = new System.Drawing.Size(248, 6);
            // 
            // telephonePlusFilterToolStripMenuItem
            // 
            telephonePlusFilterToolStripMenuItem.Name = "telephonePlusFilterToolStripMenuItem";
            telephonePlusFilterToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            telephonePlusFilterToolStripMenuItem.Text = "Alle mit Telefonnummer";
            telephonePlusFilterToolStripMenuItem.Click += TelephonePlusFilterToolStripMenuItem_Click;
            // 
            // telephoneMinusFilterToolStripMenuItem
            // 
            telephoneMinusFilterToolStripMenuItem.Name = "telephoneMinusFilterToolStripMenuItem";
            telephoneMinusFilterToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            telephoneMinusFilterToolStripMenuItem.Text = "Alle ohne Telefonummer";
            telephoneMinusFilterToolStripMenuItem.Click += TelephoneMinusFilterToolStripMenuItem_Click;
            // 
            // toolStripSeparator24
            // 
            toolStripSeparator24.Name = "toolStripSeparator24";
            toolStripSeparator24.Size = new System.Drawing.Size(248, 6);
            // 
            // mobilePlusFilterToolStripMenuItem
            // 
            mobilePlusFilterToolStripMenuItem.Name = "mobilePlusFilterToolStripMenuItem";
            mobilePlusFilterToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            mobilePlusFilterToolStripMenuItem.Text = "Alle mit Mobiltelefonnummer";
            mobilePlusFilterToolStripMenuItem.Click += MobilePlusFilterToolStripMenuItem_Click;
            // 
            // mobileMinusFilterToolStripMenuItem
            // 
            mobileMinusFilterToolStripMenuItem.Name = "mobileMinusFilterToolStripMenuItem";
            mobileMinusFilterToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            mobileMinusFilterToolStripMenuItem.Text = "Alle ohne Mobiltelefonnummer";
            mobileMinusFilterToolStripMenuItem.Click += MobileMinusFilterToolStripMenuItem_Click;
            // 
            // faxTSSeparator
            // 
            faxTSSeparator.Name = "faxTSSeparator";
            faxTSSeparator.Size = new System.Drawing.Size(248, 6);
            // 
            // faxPlusFilterToolStripMenuItem
            // 
            faxPlusFilterToolStripMenuItem.Name = "faxPlusFilterToolStripMenuItem";
            faxPlusFilterToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            faxPlusFilterToolStripMenuItem.Text = "Alle mit Faxnummer";
            faxPlusFilterToolStripMenuItem.Click += FaxPlusFilterToolStripMenuItem_Click;
            // 
            // faxMinusFilterToolStripMenuItem
            // 
            faxMinusFilterToolStripMenuItem.Name = "faxMinusFilterToolStripMenuItem";
            faxMinusFilterToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            faxMinusFilterToolStripMenuItem.Text = "Alle ohne Faxnummer";
            faxMinusFilterToolStripMenuItem.Click += FaxMinusFilterToolStripMenuItem_Click;
            // 
            // toolStripSeparator25
            // 
            toolStripSeparator25.Name = "toolStripSeparator25";
            toolStripSeparator25.Size = new System.Drawing.Size(248, 6);
            // 
            // internetPlusToolStripMenuItem
            // 
            internetPlusToolStripMenuItem.Name = "internetPlusToolStripMenuItem";
            internetPlusToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            internetPlusToolStripMenuItem.Text = "Alle mit Internetadresse";
            internetPlusToolStripMenuItem.Click += InternetPlusToolStripMenuItem_Click;
            // 
            // internetMinusToolStripMenuItem
            // 
            internetMinusToolStripMenuItem.Name = "internetMinusToolStripMenuItem";
            internetMinusToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            internetMinusToolStripMenuItem.Text = "Alle ohne Internetadresse";
            internetMinusToolStripMenuItem.Click += InternetMinusToolStripMenuItem_Click;
            // 
            // internetTSSeparator
            // 
            internetTSSeparator.Name = "internetTSSeparator";
            internetTSSeparator.Size = new System.Drawing.Size(248, 6);
            // 
            // companyPlusFilterToolStripMenuItem
            // 
            companyPlusFilterToolStripMenuItem.Name = "companyPlusFilterToolStripMenuItem";
            companyPlusFilterToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            companyPlusFilterToolStripMenuItem.Text = "Alle mit Unternehmensangabe";
            companyPlusFilterToolStripMenuItem.Click += CompanyPlusFilterToolStripMenuItem_Click;
            // 
            // companyMinusFilterToolStripMenuItem
            // 
            companyMinusFilterToolStripMenuItem.Name = "companyMinusFilterToolStripMenuItem";
            companyMinusFilterToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            companyMinusFilterToolStripMenuItem.Text = "Alle ohne Unternehmensangabe";
            companyMinusFilterToolStripMenuItem.Click += CompanyMinusFilterToolStripMenuItem_Click;
            // 
            // companyTSSeparator
            // 
            companyTSSeparator.Name = "companyTSSeparator";
            companyTSSeparator.Size = new System.Drawing.Size(248, 6);
            // 
            // datePlusFilterMenuItem
            // 
            datePlusFilterMenuItem.Name = "datePlusFilterMenuItem";
            datePlusFilterMenuItem.RightToLeftAutoMirrorImage = true;
            datePlusFilterMenuItem.Size = new System.Drawing.Size(251, 22);
            datePlusFilterMenuItem.Text = "Alle mit Geburtsdatum";
            datePlusFilterMenuItem.Click += DatePlusFilterMenuItem_Click;
            // 
            // dateMinusFilterMenuItem
            // 
            dateMinusFilterMenuItem.Name = "dateMinusFilterMenuItem";
            dateMinusFilterMenuItem.Size = new System.Drawing.Size(251, 22);
            dateMinusFilterMenuItem.Text = "Alle ohne Geburtsdatum";
            dateMinusFilterMenuItem.Click += DateMinusFilterMenuItem_Click;
            // 
            // toolStripSeparator26
            // 
            toolStripSeparator26.Name = "toolStripSeparator26";
            toolStripSeparator26.Size = new System.Drawing.Size(248, 6);
            // 
            // addressCompletePlusToolStripMenuItem
            // 
            addressCompletePlusToolStripMenuItem.Name = "addressCompletePlusToolStripMenuItem";
            addressCompletePlusToolStripMenuItem.Size = new System.Drawing.Size(251, 22);
            addressCompletePlusToolStripMenuItem.Text = "Alle mit kompletter Anschrift";
            addressCompletePlusToolStripMenuItem.Click += AddressCompletePlusToolStripMenuItem_Click;
            // 
            // addressCompleteMinusToolStripMenuItem
            // 
            addressCompleteMinusToolStripMenuItem.Name = "addressCompleteMinusToolStripMenuItem";
            InitializeComponentPart2();
            InitializeComponentPart3();
            InitializeComponentPart4();
        }

        #endregion
    }
}

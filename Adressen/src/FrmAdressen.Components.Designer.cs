namespace Adressen;

partial class FrmAdressen {
  private void InitializeComponentPart4() {
    System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmAdressen));
    flowLayoutPanel.MouseDoubleClick += FlowLayoutPanel_MouseDoubleClick;
    // 
    // tagPanel
    // 
    tableLayoutPanel.SetColumnSpan(tagPanel, 2);
    tagPanel.Controls.Add(tagButton);
    tagPanel.Controls.Add(tagComboBox);
    tagPanel.Dock = DockStyle.Fill;
    tagPanel.Location = new Point(3, 486);
    tagPanel.Margin = new Padding(3, 0, 3, 0);
    tagPanel.Name = "tagPanel";
    tagPanel.Padding = new Padding(0, 3, 0, 3);
    tagPanel.Size = new Size(145, 52);
    tagPanel.TabIndex = 27;
    // 
    // tagButton
    // 
    tagButton.BackColor = SystemColors.MenuBar;
    tagButton.Dock = DockStyle.Bottom;
    tagButton.Enabled = false;
    tagButton.FlatAppearance.MouseDownBackColor = SystemColors.ActiveCaption;
    tagButton.FlatAppearance.MouseOverBackColor = SystemColors.GradientActiveCaption;
    tagButton.FlatStyle = FlatStyle.Flat;
    tagButton.Font = new Font("Segoe UI", 9F);
    tagButton.Location = new Point(0, 27);
    tagButton.Margin = new Padding(3, 0, 3, 0);
    tagButton.Name = "tagButton";
    tagButton.Size = new Size(145, 22);
    tagButton.TabIndex = 0;
    tagButton.TabStop = false;
    tagButton.Text = "Übernehmen";
    tagButton.UseVisualStyleBackColor = false;
    tagButton.Click += TagButton_Click;
    // 
    // tagComboBox
    // 
    tagComboBox.Dock = DockStyle.Fill;
    tagComboBox.FormattingEnabled = true;
    tagComboBox.ItemHeight = 17;
    tagComboBox.Location = new Point(0, 3);
    tagComboBox.Margin = new Padding(3, 0, 3, 0);
    tagComboBox.Name = "tagComboBox";
    tagComboBox.Size = new Size(145, 25);
    tagComboBox.TabIndex = 27;
    tagComboBox.TextChanged += TagComboBox_TextChanged;
    tagComboBox.Enter += TagComboBox_Enter;
    tagComboBox.KeyDown += TagComboBox_KeyDown;
    tagComboBox.Leave += TagComboBox_Leave;
    // 
    // panelBirthdayClearRemind
    // 
    panelBirthdayClearRemind.Controls.Add(btnResetDate);
    panelBirthdayClearRemind.Controls.Add(ckbReminding);
    panelBirthdayClearRemind.Dock = DockStyle.Fill;
    panelBirthdayClearRemind.Location = new Point(253, 329);
    panelBirthdayClearRemind.Name = "panelBirthdayClearRemind";
    panelBirthdayClearRemind.Size = new Size(93, 26);
    panelBirthdayClearRemind.TabIndex = 51;
    panelBirthdayClearRemind.Resize += PanelBirthdayClearRemind_Resize;
    // 
    // btnResetDate
    // 
    btnResetDate.Dock = DockStyle.Left;
    btnResetDate.Location = new Point(71, 0);
    btnResetDate.Margin = new Padding(3, 2, 3, 1);
    btnResetDate.Name = "btnResetDate";
    btnResetDate.Size = new Size(26, 26);
    btnResetDate.TabIndex = 0;
    btnResetDate.TabStop = false;
    toolTip.SetToolTip(btnResetDate, "Datum löschen");
    btnResetDate.UseVisualStyleBackColor = true;
    btnResetDate.Click += BtnResetDate_Click;
    // 
    // ckbReminding
    // 
    ckbReminding.AutoSize = true;
    ckbReminding.Dock = DockStyle.Left;
    ckbReminding.Enabled = false;
    ckbReminding.Location = new Point(0, 0);
    ckbReminding.Name = "ckbReminding";
    ckbReminding.Padding = new Padding(0, 2, 0, 0);
    ckbReminding.Size = new Size(71, 26);
    ckbReminding.TabIndex = 0;
    ckbReminding.TabStop = false;
    ckbReminding.Text = "remind";
    toolTip.SetToolTip(ckbReminding, "Datum für Geburtstagserinnerung verwenden");
    ckbReminding.UseVisualStyleBackColor = true;
    ckbReminding.CheckedChanged += CkbReminding_CheckedChanged;
    ckbReminding.EnabledChanged += CkbReminding_EnabledChanged;
    // 
    // panelTBNotizenFrame
    // 
    panelTBNotizenFrame.BorderStyle = BorderStyle.FixedSingle;
    panelTBNotizenFrame.Controls.Add(tbNotizen);
    panelTBNotizenFrame.Dock = DockStyle.Fill;
    panelTBNotizenFrame.Location = new Point(154, 9);
    panelTBNotizenFrame.Name = "panelTBNotizenFrame";
    panelTBNotizenFrame.Size = new Size(393, 140);
    panelTBNotizenFrame.TabIndex = 31;
    // 
    // tbNotizen
    // 
    tbNotizen.BorderStyle = BorderStyle.None;
    tbNotizen.ContextMenuStrip = contextTextBox;
    tbNotizen.Dock = DockStyle.Fill;
    tbNotizen.Location = new Point(0, 0);
    tbNotizen.Multiline = true;
    tbNotizen.Name = "tbNotizen";
    tbNotizen.ScrollBars = ScrollBars.Vertical;
    tbNotizen.Size = new Size(391, 138);
    tbNotizen.TabIndex = 28;
    tbNotizen.Tag = "Notizen";
    tbNotizen.Text = "                                                                                                                                               ";
    tbNotizen.TextChanged += TextBox_TextChanged;
    tbNotizen.Enter += TbNotizen_Enter;
    tbNotizen.Leave += TextBox_Leave;
    // 
    // spacerPanel
    // 
    spacerPanel.Dock = DockStyle.Left;
    spacerPanel.Location = new Point(150, 9);
    spacerPanel.Name = "spacerPanel";
    spacerPanel.Size = new Size(4, 140);
    spacerPanel.TabIndex = 25;
    // 
    // panelPictBox
    // 
    panelPictBox.Controls.Add(pictboxToolStrip);
    panelPictBox.Controls.Add(topAlignZoomPictureBox);
    panelPictBox.Controls.Add(labelLastMod);
    panelPictBox.Dock = DockStyle.Left;
    panelPictBox.Location = new Point(0, 9);
    panelPictBox.Name = "panelPictBox";
    panelPictBox.Size = new Size(150, 140);
    panelPictBox.TabIndex = 26;
    // 
    // pictboxToolStrip
    // 
    pictboxToolStrip.AutoSize = false;
    pictboxToolStrip.CanOverflow = false;
    pictboxToolStrip.GripMargin = new Padding(0);
    pictboxToolStrip.GripStyle = ToolStripGripStyle.Hidden;
    pictboxToolStrip.Items.AddRange(new ToolStripItem[] { addPictboxToolStripButton, delPictboxToolStripButton });
    pictboxToolStrip.Location = new Point(0, 100);
    pictboxToolStrip.Name = "pictboxToolStrip";
    pictboxToolStrip.Size = new Size(150, 25);
    pictboxToolStrip.Stretch = true;
    pictboxToolStrip.TabIndex = 0;
    // 
    // addPictboxToolStripButton
    // 
    addPictboxToolStripButton.AutoSize = false;
    addPictboxToolStripButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
    addPictboxToolStripButton.ImageTransparentColor = Color.Magenta;
    addPictboxToolStripButton.Name = "addPictboxToolStripButton";
    addPictboxToolStripButton.Overflow = ToolStripItemOverflow.Never;
    addPictboxToolStripButton.Size = new Size(75, 22);
    addPictboxToolStripButton.ToolTipText = "Bild hinzufügen, falls vorhanden ändern";
    addPictboxToolStripButton.Click += AddPictboxToolStripButton_Click;
    // 
    // delPictboxToolStripButton
    // 
    delPictboxToolStripButton.AutoSize = false;
    delPictboxToolStripButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
    delPictboxToolStripButton.Enabled = false;
    delPictboxToolStripButton.ImageTransparentColor = Color.Magenta;
    delPictboxToolStripButton.Name = "delPictboxToolStripButton";
    delPictboxToolStripButton.Overflow = ToolStripItemOverflow.Never;
    delPictboxToolStripButton.Size = new Size(74, 22);
    delPictboxToolStripButton.ToolTipText = "Bild löschen";
    delPictboxToolStripButton.Click += DelPictboxToolStripButton_Click;
    // 
    // topAlignZoomPictureBox
    // 
    topAlignZoomPictureBox.ContextMenuStrip = contextPhotoMenu;
    topAlignZoomPictureBox.Dock = DockStyle.Top;
    topAlignZoomPictureBox.Image = null;
    topAlignZoomPictureBox.Location = new Point(0, 0);
    topAlignZoomPictureBox.Name = "topAlignZoomPictureBox";
    topAlignZoomPictureBox.Size = new Size(150, 100);
    topAlignZoomPictureBox.TabIndex = 0;
    topAlignZoomPictureBox.TabStop = false;
    topAlignZoomPictureBox.MouseDoubleClick += TopAlignZoomPictureBox_MouseDoubleClick;
    // 
    // contextPhotoMenu
    // 
    contextPhotoMenu.Items.AddRange(new ToolStripItem[] { copyToolStripMenuItem, pasteToolStripMenuItem });
    contextPhotoMenu.Name = "contextPhotoMenu";
    contextPhotoMenu.Size = new Size(277, 48);
    contextPhotoMenu.Opening += ContextPhotoMenu_Opening;
    // 
    // copyToolStripMenuItem
    // 
    copyToolStripMenuItem.Name = "copyToolStripMenuItem";
    copyToolStripMenuItem.Size = new Size(276, 22);
    copyToolStripMenuItem.Text = "Bild in die Zwischenablage &kopieren";
    copyToolStripMenuItem.Click += CopyToolStripMenuItem_Click;
    // 
    // pasteToolStripMenuItem
    // 
    pasteToolStripMenuItem.Name = "pasteToolStripMenuItem";
    pasteToolStripMenuItem.Size = new Size(276, 22);
    pasteToolStripMenuItem.Text = "Bild aus der  Zwischenablage &einfügen";
    pasteToolStripMenuItem.Click += PasteToolStripMenuItem_Click;
    // 
    // labelLastMod
    // 
    labelLastMod.Dock = DockStyle.Bottom;
    labelLastMod.Font = new Font("Segoe UI", 9F);
    labelLastMod.Location = new Point(0, 125);
    labelLastMod.Name = "labelLastMod";
    labelLastMod.Size = new Size(150, 15);
    labelLastMod.TabIndex = 0;
    labelLastMod.TextAlign = ContentAlignment.MiddleCenter;
    toolTip.SetToolTip(labelLastMod, "Zuletzt geändert");
    // 
    // tabPageDoku
    // 
    tabPageDoku.Controls.Add(dokuListView);
    tabPageDoku.Controls.Add(dokuTopPanel);
    tabPageDoku.Location = new Point(4, 4);
    tabPageDoku.Name = "tabPageDoku";
    tabPageDoku.Padding = new Padding(3);
    tabPageDoku.Size = new Size(566, 705);
    tabPageDoku.TabIndex = 1;
    tabPageDoku.Text = "Briefe";
    tabPageDoku.ToolTipText = "F8";
    tabPageDoku.UseVisualStyleBackColor = true;
    // 
    // dokuListView
    // 
    dokuListView.Columns.AddRange(new ColumnHeader[] { nameColumnHeader, sizeColumnHeader, modifiedColumnHeader });
    dokuListView.Dock = DockStyle.Fill;
    dokuListView.Font = new Font("Segoe UI", 10F);
    dokuListView.FullRowSelect = true;
    dokuListView.Location = new Point(3, 43);
    dokuListView.Margin = new Padding(30, 3, 3, 3);
    dokuListView.MultiSelect = false;
    dokuListView.Name = "dokuListView";
    dokuListView.ShowItemToolTips = true;
    dokuListView.Size = new Size(560, 659);
    dokuListView.SmallImageList = dokuImages;
    dokuListView.TabIndex = 4;
    dokuListView.UseCompatibleStateImageBehavior = false;
    dokuListView.View = View.Details;
    dokuListView.ColumnClick += DokuListView_ColumnClick;
    dokuListView.SelectedIndexChanged += DokuListView_SelectedIndexChanged;
    dokuListView.MouseDoubleClick += DokuListView_MouseDoubleClick;
    dokuListView.MouseMove += DokuListView_MouseMove;
    dokuListView.Resize += DokuListView_Resize;
    // 
    // nameColumnHeader
    // 
    nameColumnHeader.Text = "Name";
    nameColumnHeader.Width = 250;
    // 
    // sizeColumnHeader
    // 
    sizeColumnHeader.Text = "Größe";
    sizeColumnHeader.TextAlign = HorizontalAlignment.Right;
    sizeColumnHeader.Width = 80;
    // 
    // modifiedColumnHeader
    // 
    modifiedColumnHeader.Text = "Geändert";
    modifiedColumnHeader.TextAlign = HorizontalAlignment.Right;
    modifiedColumnHeader.Width = 120;
    // 
    // dokuImages
    // 
    dokuImages.ColorDepth = ColorDepth.Depth32Bit;
    dokuImages.ImageSize = new Size(16, 16);
    dokuImages.TransparentColor = Color.Transparent;
    // 
    // dokuTopPanel
    // 
    dokuTopPanel.BackColor = SystemColors.ControlLightLight;
    dokuTopPanel.Controls.Add(searchPictureBox);
    dokuTopPanel.Controls.Add(searchTextBox);
    dokuTopPanel.Dock = DockStyle.Top;
    dokuTopPanel.Location = new Point(3, 3);
    dokuTopPanel.Name = "dokuTopPanel";
    dokuTopPanel.Size = new Size(560, 40);
    dokuTopPanel.TabIndex = 5;
    // 
    // searchPictureBox
    // 
    searchPictureBox.Anchor = AnchorStyles.Top | AnchorStyles.Right;
    searchPictureBox.Location = new Point(535, 9);
    searchPictureBox.Name = "searchPictureBox";
    searchPictureBox.Size = new Size(25, 25);
    searchPictureBox.SizeMode = PictureBoxSizeMode.CenterImage;
    searchPictureBox.TabIndex = 0;
    searchPictureBox.TabStop = false;
    searchPictureBox.Click += SearchPictureBox_Click;
    // 
    // searchTextBox
    // 
    searchTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
    searchTextBox.BackColor = Color.WhiteSmoke;
    searchTextBox.BorderStyle = BorderStyle.None;
    searchTextBox.Cursor = Cursors.IBeam;
    searchTextBox.Location = new Point(0, 9);
    searchTextBox.Name = "searchTextBox";
    searchTextBox.Size = new Size(538, 18);
    searchTextBox.TabIndex = 2;
    searchTextBox.TextChanged += SearchTextBox_TextChanged;
    searchTextBox.Enter += SearchTextBox_Enter;
    searchTextBox.KeyDown += SearchTextBox_KeyDown;
    searchTextBox.Leave += SearchTextBox_Leave;
    // 
    // imageList
    // 
    imageList.ColorDepth = ColorDepth.Depth32Bit;
    imageList.ImageSize = new Size(24, 24);
    imageList.TransparentColor = Color.Transparent;
    // 
    // contextMenuStrip
    // 
    contextDgvMenu.Items.AddRange(new ToolStripItem[] { newTSMenuItem, dupTSMenuItem, delTSMenuItem, addressTSSeparator, clipTSMenuItem, copyCellToolStripMenuItem, copy2OtherDGVSeparator, copy2OtherDGVMenuItem, toolStripSeparator15, wordTSMenuItem, envelopeTSMenuItem });
    contextDgvMenu.Name = "contextMenuStrip";
    contextDgvMenu.Size = new Size(240, 198);
    contextDgvMenu.Opening += ContextMenu_Opening;
    // 
    // newTSMenuItem
    // 
    newTSMenuItem.Name = "newTSMenuItem";
    newTSMenuItem.Size = new Size(239, 22);
    newTSMenuItem.Text = "Adresse hinzufügen";
    newTSMenuItem.Click += NewTSMenuItem_Click;
    // 
    // dupTSMenuItem
    // 
    dupTSMenuItem.Name = "dupTSMenuItem";
    dupTSMenuItem.Size = new Size(239, 22);
    dupTSMenuItem.Text = "Adresse duplizieren";
    dupTSMenuItem.Click += DupTSMenuItem_Click;
    // 
    // delTSMenuItem
    // 
    delTSMenuItem.Name = "delTSMenuItem";
    delTSMenuItem.Size = new Size(239, 22);
    delTSMenuItem.Text = "Adresse löschen";
    delTSMenuItem.Click += DelTSMenuItem_Click;
    // 
    // addressTSSeparator
    // 
    addressTSSeparator.Name = "addressTSSeparator";
    addressTSSeparator.Size = new Size(236, 6);
    // 
    // clipTSMenuItem
    // 
    clipTSMenuItem.Name = "clipTSMenuItem";
    clipTSMenuItem.Size = new Size(239, 22);
    clipTSMenuItem.Text = "In Zwischenablage kopieren…";
    clipTSMenuItem.Click += ClipTSMenuItem_Click;
    // 
    // copyCellToolStripMenuItem
    // 
    copyCellToolStripMenuItem.Name = "copyCellToolStripMenuItem";
    copyCellToolStripMenuItem.Size = new Size(239, 22);
    copyCellToolStripMenuItem.Text = "Kopiere Zelle unter Mauszeiger";
    copyCellToolStripMenuItem.Click += CopyCellToolStripMenuItem_Click;
    // 
    // copy2OtherDGVSeparator
    // 
    copy2OtherDGVSeparator.Name = "copy2OtherDGVSeparator";
    copy2OtherDGVSeparator.Size = new Size(236, 6);
    copy2OtherDGVSeparator.Visible = false;
    // 
    // copy2OtherDGVMenuItem
    // 
    copy2OtherDGVMenuItem.Name = "copy2OtherDGVMenuItem";
    copy2OtherDGVMenuItem.Size = new Size(239, 22);
    copy2OtherDGVMenuItem.Text = "Nach Lokale Adressen kopieren";
    copy2OtherDGVMenuItem.Visible = false;
    copy2OtherDGVMenuItem.Click += Copy2OtherDGVMenuItem_Click;
    // 
    // toolStripSeparator15
    // 
    toolStripSeparator15.Name = "toolStripSeparator15";
    toolStripSeparator15.Size = new Size(236, 6);
    // 
    // wordTSMenuItem
    // 
    wordTSMenuItem.Name = "wordTSMenuItem";
    wordTSMenuItem.Size = new Size(239, 22);
    wordTSMenuItem.Text = "In Word-Dokument einfügen";
    wordTSMenuItem.Click += WordTSMenuItem_Click;
    // 
    // envelopeTSMenuItem
    // 
    envelopeTSMenuItem.Name = "envelopeTSMenuItem";
    envelopeTSMenuItem.Size = new Size(239, 22);
    envelopeTSMenuItem.Text = "Briefumschlag adressieren…";
    envelopeTSMenuItem.Click += EnvelopeTSMenuItem_Click;
    // 
    // openFileDialog
    // 
    openFileDialog.DefaultExt = "adb";
    openFileDialog.FileName = "Adressen.adb";
    openFileDialog.Filter = "Adressen-Datenbank (*.adb)|*.adb|Alle Dateien (*.*)|*.*";
    openFileDialog.InitialDirectory = Environment.CurrentDirectory;
    openFileDialog.Title = "Open SQLite Database File";
    // 
    // saveFileDialog
    // 
    saveFileDialog.DefaultExt = "adb";
    saveFileDialog.Filter = "Adressen-Datenbank (*.adb)|*.adb|Alle Dateien (*.*)|*.*";
    // 
    // debounceTimer
    // 
    debounceTimer.Interval = 500;
    debounceTimer.Tick += DebounceTimer_Tick;
    // 
    // fileSysWatcher
    // 
    fileSysWatcher.EnableRaisingEvents = true;
    fileSysWatcher.IncludeSubdirectories = true;
    fileSysWatcher.NotifyFilter = NotifyFilters.FileName | NotifyFilters.LastWrite | NotifyFilters.CreationTime;
    fileSysWatcher.SynchronizingObject = this;
    fileSysWatcher.Changed += FileSystemWatcher_OnChanged;
    fileSysWatcher.Created += FileSystemWatcher_OnChanged;
    fileSysWatcher.Renamed += FileSystemWatcher_OnRenamed;
    // 
    // addressBSource
    // 
    addressBSource.CurrentChanged += AddressBindingSource_CurrentChanged;
    addressBSource.ListChanged += AddressBindingSource_ListChanged;
    // 
    // contactBSource
    // 
    contactBSource.CurrentChanged += ContactBindingSource_CurrentChanged;
    contactBSource.ListChanged += ContactBindingSource_ListChanged;
    // 
    // searchTimer
    // 
    searchTimer.Interval = 200;
    searchTimer.Tick += SearchTimer_Tick;
    // 
    // notifyIcon
    // 
    notifyIcon.ContextMenuStrip = trayMenu;
    notifyIcon.Icon = (Icon)resources.GetObject("notifyIcon.Icon");
    notifyIcon.Text = "Adressen & Kontakte";
    notifyIcon.MouseClick += NotifyIcon_MouseClick;
    // 
    // trayMenu
    // 
    trayMenu.Font = new Font("Segoe UI", 10F);
    trayMenu.Items.AddRange(new ToolStripItem[] { openTrayMenuItem, trayMenuSeparator, exitTrayMenuItem });
    trayMenu.Name = "trayMenu";
    trayMenu.Size = new Size(135, 58);
    trayMenu.Opened += TrayMenu_Opened;
    // 
    // openTrayMenuItem
    // 
    openTrayMenuItem.Name = "openTrayMenuItem";
    openTrayMenuItem.Size = new Size(134, 24);
    openTrayMenuItem.Text = "Anzeigen";
    openTrayMenuItem.Click += OpenTrayMenuItem_Click;
    // 
    // trayMenuSeparator
    // 
    trayMenuSeparator.Name = "trayMenuSeparator";
    trayMenuSeparator.Size = new Size(131, 6);
    // 
    // exitTrayMenuItem
    // 
    exitTrayMenuItem.Name = "exitTrayMenuItem";
    exitTrayMenuItem.Size = new Size(134, 24);
    exitTrayMenuItem.Text = "Beenden";
    exitTrayMenuItem.Click += ExitTrayMenuItem_Click;
    // 
    // detailTimer
    // 
    detailTimer.Interval = 200;
    detailTimer.Tick += DetailTimer_Tick;
    // 
    // FrmAdressen
    // 
    AutoScaleDimensions = new SizeF(7F, 17F);
    AutoScaleMode = AutoScaleMode.Font;
    ClientSize = new Size(1237, 816);
    Controls.Add(splitContainer);
    Controls.Add(statusStrip);
    Controls.Add(toolStrip);
    Controls.Add(menuStrip);
    DoubleBuffered = true;
    Font = new Font("Segoe UI", 10F);
    Icon = (Icon)resources.GetObject("$this.Icon");
    MainMenuStrip = menuStrip;
    MinimumSize = new Size(932, 576);
    Name = "FrmAdressen";
    Opacity = 0D;
    Text = "Adressen & Kontakte";
    Activated += FrmAdressen_Activated;
    Deactivate += FrmAdressen_Deactivate;
    FormClosing += FrmAdressen_FormClosing;
    Load += FrmAdressen_Load;
    Shown += FrmAdressen_Shown;
    Resize += FrmAdressen_Resize;
    menuStrip.ResumeLayout(false);
    menuStrip.PerformLayout();
    toolStrip.ResumeLayout(false);
    toolStrip.PerformLayout();
    statusStrip.ResumeLayout(false);
    statusStrip.PerformLayout();
    splitContainer.Panel1.ResumeLayout(false);
    splitContainer.Panel2.ResumeLayout(false);
    ((System.ComponentModel.ISupportInitialize)splitContainer).EndInit();
    splitContainer.ResumeLayout(false);
    tabControl.ResumeLayout(false);
    addressTabPage.ResumeLayout(false);
    ((System.ComponentModel.ISupportInitialize)addressDGV).EndInit();
    contactTabPage.ResumeLayout(false);
    ((System.ComponentModel.ISupportInitialize)contactDGV).EndInit();
    tabulation.ResumeLayout(false);
    tabPageDetail.ResumeLayout(false);
    editSplitContainer.Panel1.ResumeLayout(false);
    editSplitContainer.Panel2.ResumeLayout(false);
    ((System.ComponentModel.ISupportInitialize)editSplitContainer).EndInit();
    editSplitContainer.ResumeLayout(false);
    tableLayoutPanel.ResumeLayout(false);
    tableLayoutPanel.PerformLayout();
    contextTextBox.ResumeLayout(false);
    panelBirthdayContainer.ResumeLayout(false);
    panelBirthdayTextbox.ResumeLayout(false);
    panelBirthdayTextbox.PerformLayout();
    tagPanel.ResumeLayout(false);
    panelBirthdayClearRemind.ResumeLayout(false);
    panelBirthdayClearRemind.PerformLayout();
    panelTBNotizenFrame.ResumeLayout(false);
    panelTBNotizenFrame.PerformLayout();
    panelPictBox.ResumeLayout(false);
    pictboxToolStrip.ResumeLayout(false);
    pictboxToolStrip.PerformLayout();
    ((System.ComponentModel.ISupportInitialize)topAlignZoomPictureBox).EndInit();
    contextPhotoMenu.ResumeLayout(false);
    tabPageDoku.ResumeLayout(false);
    dokuTopPanel.ResumeLayout(false);
    dokuTopPanel.PerformLayout();
    ((System.ComponentModel.ISupportInitialize)searchPictureBox).EndInit();
    contextDgvMenu.ResumeLayout(false);
    ((System.ComponentModel.ISupportInitialize)fileSysWatcher).EndInit();
    ((System.ComponentModel.ISupportInitialize)addressBSource).EndInit();
    ((System.ComponentModel.ISupportInitialize)contactBSource).EndInit();
    trayMenu.ResumeLayout(false);
    ResumeLayout(false);
    PerformLayout();
  }
}

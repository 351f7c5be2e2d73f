namespace Adressen.frm
{
    partial class FrmImportCsv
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
            fileLabel = new Label();
            fileTextBox = new TextBox();
            browseButton = new Button();
            separatorLabel = new Label();
            separatorComboBox = new ComboBox();
            encodingLabel = new Label();
            encodingComboBox = new ComboBox();
            mappingDataGridView = new DataGridView();
            csvColumn = new DataGridViewTextBoxColumn();
            sampleColumn = new DataGridViewTextBoxColumn();
            fieldColumn = new DataGridViewComboBoxColumn();
            countLabel = new Label();
            targetGroupBox = new GroupBox();
            openDbRadioButton = new RadioButton();
            newDbRadioButton = new RadioButton();
            newDbTextBox = new TextBox();
            newDbBrowseButton = new Button();
            importButton = new Button();
            cancelButton = new Button();
            ((System.ComponentModel.ISupportInitialize)mappingDataGridView).BeginInit();
            targetGroupBox.SuspendLayout();
            SuspendLayout();
            // 
            // fileLabel
            // 
            fileLabel.AutoSize = true;
            fileLabel.Location = new Point(12, 15);
            fileLabel.Name = "fileLabel";
            fileLabel.Text = "CSV-&Datei:";
            // 
            // fileTextBox
            // 
            fileTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            fileTextBox.Location = new Point(110, 12);
            fileTextBox.Name = "fileTextBox";
            fileTextBox.ReadOnly = true;
            fileTextBox.Size = new Size(462, 25);
            fileTextBox.TabIndex = 0;
            // 
            // browseButton
            // 
            browseButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            browseButton.Location = new Point(578, 11);
            browseButton.Name = "browseButton";
            browseButton.Size = new Size(30, 27);
            browseButton.TabIndex = 1;
            browseButton.Text = "…";
            browseButton.UseVisualStyleBackColor = true;
            browseButton.Click += BrowseButton_Click;
            // 
            // separatorLabel
            // 
            separatorLabel.AutoSize = true;
            separatorLabel.Location = new Point(12, 50);
            separatorLabel.Name = "separatorLabel";
            separatorLabel.Text = "&Trennzeichen:";
            // 
            // separatorComboBox
            // 
            separatorComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            separatorComboBox.Items.AddRange(new object[] { "Semikolon (;)", "Komma (,)", "Tabulator", "Senkrechter Strich (|)" });
            separatorComboBox.Location = new Point(110, 47);
            separatorComboBox.Name = "separatorComboBox";
            separatorComboBox.Size = new Size(170, 25);
            separatorComboBox.TabIndex = 2;
            separatorComboBox.SelectedIndexChanged += FormatComboBox_SelectedIndexChanged;
            // 
            // encodingLabel
            // 
            encodingLabel.AutoSize = true;
            encodingLabel.Location = new Point(300, 50);
            encodingLabel.Name = "encodingLabel";
            encodingLabel.Text = "&Zeichensatz:";
            // 
            // encodingComboBox
            // 
            encodingComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            encodingComboBox.Items.AddRange(new object[] { "UTF-8", "Windows-1252 (ANSI)", "UTF-16" });
            encodingComboBox.Location = new Point(390, 47);
            encodingComboBox.Name = "encodingComboBox";
            encodingComboBox.Size = new Size(170, 25);
            encodingComboBox.TabIndex = 3;
            encodingComboBox.SelectedIndexChanged += FormatComboBox_SelectedIndexChanged;
            // 
            // mappingDataGridView
            // 
            mappingDataGridView.AllowUserToAddRows = false;
            mappingDataGridView.AllowUserToDeleteRows = false;
            mappingDataGridView.AllowUserToResizeRows = false;
            mappingDataGridView.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            mappingDataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            mappingDataGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            mappingDataGridView.Columns.AddRange(new DataGridViewColumn[] { csvColumn, sampleColumn, fieldColumn });
            mappingDataGridView.EditMode = DataGridViewEditMode.EditOnEnter;
            mappingDataGridView.Location = new Point(12, 84);
            mappingDataGridView.Name = "mappingDataGridView";
            mappingDataGridView.RowHeadersVisible = false;
            mappingDataGridView.Size = new Size(596, 258);
            mappingDataGridView.TabIndex = 4;
            // 
            // csvColumn
            // 
            csvColumn.HeaderText = "CSV-Spalte";
            csvColumn.Name = "csvColumn";
            csvColumn.ReadOnly = true;
            // 
            // sampleColumn
            // 
            sampleColumn.HeaderText = "Erster Datensatz";
            sampleColumn.Name = "sampleColumn";
            sampleColumn.ReadOnly = true;
            // 
            // fieldColumn
            // 
            fieldColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox;
            fieldColumn.HeaderText = "Feld";
            fieldColumn.Name = "fieldColumn";
            // 
            // countLabel
            // 
            countLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            countLabel.AutoSize = true;
            countLabel.Location = new Point(12, 350);
            countLabel.Name = "countLabel";
            countLabel.Text = "Keine Datei gewählt";
            // 
            // targetGroupBox
            // 
            targetGroupBox.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            targetGroupBox.Controls.Add(openDbRadioButton);
            targetGroupBox.Controls.Add(newDbRadioButton);
            targetGroupBox.Controls.Add(newDbTextBox);
            targetGroupBox.Controls.Add(newDbBrowseButton);
            targetGroupBox.Location = new Point(12, 374);
            targetGroupBox.Name = "targetGroupBox";
            targetGroupBox.Size = new Size(596, 92);
            targetGroupBox.TabIndex = 5;
            targetGroupBox.TabStop = false;
            targetGroupBox.Text = "Ziel";
            // 
            // openDbRadioButton
            // 
            openDbRadioButton.AutoSize = true;
            openDbRadioButton.Location = new Point(12, 24);
            openDbRadioButton.Name = "openDbRadioButton";
            openDbRadioButton.TabIndex = 0;
            openDbRadioButton.Text = "In geöffnete Datenbank";
            openDbRadioButton.UseVisualStyleBackColor = true;
            // 
            // newDbRadioButton
            // 
            newDbRadioButton.AutoSize = true;
            newDbRadioButton.Location = new Point(12, 56);
            newDbRadioButton.Name = "newDbRadioButton";
            newDbRadioButton.TabIndex = 1;
            newDbRadioButton.Text = "In neue Datenbank:";
            newDbRadioButton.UseVisualStyleBackColor = true;
            // 
            // newDbTextBox
            // 
            newDbTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            newDbTextBox.Location = new Point(170, 54);
            newDbTextBox.Name = "newDbTextBox";
            newDbTextBox.Size = new Size(378, 25);
            newDbTextBox.TabIndex = 2;
            // 
            // newDbBrowseButton
            // 
            newDbBrowseButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            newDbBrowseButton.Location = new Point(554, 53);
            newDbBrowseButton.Name = "newDbBrowseButton";
            newDbBrowseButton.Size = new Size(30, 27);
            newDbBrowseButton.TabIndex = 3;
            newDbBrowseButton.Text = "…";
            newDbBrowseButton.UseVisualStyleBackColor = true;
            newDbBrowseButton.Click += NewDbBrowseButton_Click;
            // 
            // importButton
            // 
            importButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            importButton.Location = new Point(422, 478);
            importButton.Name = "importButton";
            importButton.Size = new Size(90, 30);
            importButton.TabIndex = 6;
            importButton.Text = "&Importieren";
            importButton.UseVisualStyleBackColor = true;
            importButton.Click += ImportButton_Click;
            // 
            // cancelButton
            // 
            cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            cancelButton.DialogResult = DialogResult.Cancel;
            cancelButton.Location = new Point(518, 478);
            cancelButton.Name = "cancelButton";
            cancelButton.Size = new Size(90, 30);
            cancelButton.TabIndex = 7;
            cancelButton.Text = "Abbrechen";
            cancelButton.UseVisualStyleBackColor = true;
            // 
            // FrmImportCsv
            // 
            AutoScaleDimensions = new SizeF(7F, 17F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = cancelButton;
            ClientSize = new Size(620, 520);
            Controls.Add(fileLabel);
            Controls.Add(fileTextBox);
            Controls.Add(browseButton);
            Controls.Add(separatorLabel);
            Controls.Add(separatorComboBox);
            Controls.Add(encodingLabel);
            Controls.Add(encodingComboBox);
            Controls.Add(mappingDataGridView);
            Controls.Add(countLabel);
            Controls.Add(targetGroupBox);
            Controls.Add(importButton);
            Controls.Add(cancelButton);
            Font = new Font("Segoe UI", 10F);
            MinimizeBox = false;
            MinimumSize = new Size(560, 440);
            Name = "FrmImportCsv";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "CSV-Datei importieren";
            ((System.ComponentModel.ISupportInitialize)mappingDataGridView).EndInit();
            targetGroupBox.ResumeLayout(false);
            targetGroupBox.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion

        private Label fileLabel;
        private TextBox fileTextBox;
        private Button browseButton;
        private Label separatorLabel;
        private ComboBox separatorComboBox;
        private Label encodingLabel;
        private ComboBox encodingComboBox;
        private DataGridView mappingDataGridView;
        private DataGridViewTextBoxColumn csvColumn;
        private DataGridViewTextBoxColumn sampleColumn;
        private DataGridViewComboBoxColumn fieldColumn;
        private Label countLabel;
        private GroupBox targetGroupBox;
        private RadioButton openDbRadioButton;
        private RadioButton newDbRadioButton;
        private TextBox newDbTextBox;
        private Button newDbBrowseButton;
        private Button importButton;
        private Button cancelButton;
    }
}

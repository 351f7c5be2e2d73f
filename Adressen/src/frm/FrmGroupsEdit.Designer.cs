namespace Adressen.frm
{
    partial class FrmGroupsEdit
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
            groupsDataGridView = new DataGridView();
            nameColumn = new DataGridViewTextBoxColumn();
            countColumn = new DataGridViewTextBoxColumn();
            deleteColumn = new DataGridViewCheckBoxColumn();
            hintLabel = new Label();
            okButton = new Button();
            cancelButton = new Button();
            ((System.ComponentModel.ISupportInitialize)groupsDataGridView).BeginInit();
            SuspendLayout();
            // 
            // groupsDataGridView
            // 
            groupsDataGridView.AllowUserToAddRows = false;
            groupsDataGridView.AllowUserToDeleteRows = false;
            groupsDataGridView.AllowUserToResizeRows = false;
            groupsDataGridView.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            groupsDataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            groupsDataGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            groupsDataGridView.Columns.AddRange(new DataGridViewColumn[] { nameColumn, countColumn, deleteColumn });
            groupsDataGridView.Location = new Point(12, 12);
            groupsDataGridView.MultiSelect = false;
            groupsDataGridView.Name = "groupsDataGridView";
            groupsDataGridView.RowHeadersVisible = false;
            groupsDataGridView.Size = new Size(396, 300);
            groupsDataGridView.TabIndex = 0;
            groupsDataGridView.CurrentCellDirtyStateChanged += GroupsDataGridView_CurrentCellDirtyStateChanged;
            // 
            // nameColumn
            // 
            nameColumn.FillWeight = 70F;
            nameColumn.HeaderText = "Gruppe";
            nameColumn.Name = "nameColumn";
            // 
            // countColumn
            // 
            countColumn.FillWeight = 15F;
            countColumn.HeaderText = "Anzahl";
            countColumn.Name = "countColumn";
            countColumn.ReadOnly = true;
            // 
            // deleteColumn
            // 
            deleteColumn.FillWeight = 15F;
            deleteColumn.HeaderText = "Löschen";
            deleteColumn.Name = "deleteColumn";
            // 
            // hintLabel
            // 
            hintLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            hintLabel.AutoSize = true;
            hintLabel.Location = new Point(12, 324);
            hintLabel.Name = "hintLabel";
            hintLabel.Text = "Namen ändern = umbenennen";
            // 
            // okButton
            // 
            okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            okButton.Location = new Point(222, 318);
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
            cancelButton.Location = new Point(318, 318);
            cancelButton.Name = "cancelButton";
            cancelButton.Size = new Size(90, 30);
            cancelButton.TabIndex = 2;
            cancelButton.Text = "Abbrechen";
            cancelButton.UseVisualStyleBackColor = true;
            // 
            // FrmGroupsEdit
            // 
            AutoScaleDimensions = new SizeF(7F, 17F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = cancelButton;
            ClientSize = new Size(420, 360);
            Controls.Add(groupsDataGridView);
            Controls.Add(hintLabel);
            Controls.Add(okButton);
            Controls.Add(cancelButton);
            Font = new Font("Segoe UI", 10F);
            MinimizeBox = false;
            MinimumSize = new Size(360, 260);
            Name = "FrmGroupsEdit";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Gruppen bearbeiten";
            ((System.ComponentModel.ISupportInitialize)groupsDataGridView).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion

        internal DataGridView groupsDataGridView;
        private DataGridViewTextBoxColumn nameColumn;
        private DataGridViewTextBoxColumn countColumn;
        private DataGridViewCheckBoxColumn deleteColumn;
        private Label hintLabel;
        private Button okButton;
        private Button cancelButton;
    }
}

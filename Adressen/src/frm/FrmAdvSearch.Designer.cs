namespace Adressen.frm
{
    partial class FrmAdvSearch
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
            criteriaDataGridView = new DataGridView();
            fieldColumn = new DataGridViewTextBoxColumn();
            textColumn = new DataGridViewTextBoxColumn();
            negateColumn = new DataGridViewCheckBoxColumn();
            refineCheckBox = new CheckBox();
            clearButton = new Button();
            okButton = new Button();
            cancelButton = new Button();
            ((System.ComponentModel.ISupportInitialize)criteriaDataGridView).BeginInit();
            SuspendLayout();
            // 
            // criteriaDataGridView
            // 
            criteriaDataGridView.AllowUserToAddRows = false;
            criteriaDataGridView.AllowUserToDeleteRows = false;
            criteriaDataGridView.AllowUserToResizeRows = false;
            criteriaDataGridView.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            criteriaDataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            criteriaDataGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            criteriaDataGridView.Columns.AddRange(new DataGridViewColumn[] { fieldColumn, textColumn, negateColumn });
            criteriaDataGridView.EditMode = DataGridViewEditMode.EditOnEnter;
            criteriaDataGridView.Location = new Point(12, 12);
            criteriaDataGridView.MultiSelect = false;
            criteriaDataGridView.Name = "criteriaDataGridView";
            criteriaDataGridView.RowHeadersVisible = false;
            criteriaDataGridView.Size = new Size(456, 420);
            criteriaDataGridView.TabIndex = 0;
            criteriaDataGridView.CurrentCellDirtyStateChanged += CriteriaDataGridView_CurrentCellDirtyStateChanged;
            // 
            // fieldColumn
            // 
            fieldColumn.FillWeight = 35F;
            fieldColumn.HeaderText = "Feld";
            fieldColumn.Name = "fieldColumn";
            fieldColumn.ReadOnly = true;
            // 
            // textColumn
            // 
            textColumn.FillWeight = 50F;
            textColumn.HeaderText = "enthält";
            textColumn.Name = "textColumn";
            // 
            // negateColumn
            // 
            negateColumn.FillWeight = 15F;
            negateColumn.HeaderText = "nicht";
            negateColumn.Name = "negateColumn";
            // 
            // refineCheckBox
            // 
            refineCheckBox.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            refineCheckBox.AutoSize = true;
            refineCheckBox.Location = new Point(12, 442);
            refineCheckBox.Name = "refineCheckBox";
            refineCheckBox.TabIndex = 1;
            refineCheckBox.Text = "&In bestehendem Ergebnis suchen";
            refineCheckBox.UseVisualStyleBackColor = true;
            // 
            // clearButton
            // 
            clearButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            clearButton.Location = new Point(12, 474);
            clearButton.Name = "clearButton";
            clearButton.Size = new Size(110, 30);
            clearButton.TabIndex = 2;
            clearButton.Text = "&Alles leeren";
            clearButton.UseVisualStyleBackColor = true;
            clearButton.Click += ClearButton_Click;
            // 
            // okButton
            // 
            okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            okButton.DialogResult = DialogResult.OK;
            okButton.Location = new Point(282, 474);
            okButton.Name = "okButton";
            okButton.Size = new Size(90, 30);
            okButton.TabIndex = 3;
            okButton.Text = "&Suchen";
            okButton.UseVisualStyleBackColor = true;
            // 
            // cancelButton
            // 
            cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            cancelButton.DialogResult = DialogResult.Cancel;
            cancelButton.Location = new Point(378, 474);
            cancelButton.Name = "cancelButton";
            cancelButton.Size = new Size(90, 30);
            cancelButton.TabIndex = 4;
            cancelButton.Text = "Abbrechen";
            cancelButton.UseVisualStyleBackColor = true;
            // 
            // FrmAdvSearch
            // 
            AcceptButton = okButton;
            AutoScaleDimensions = new SizeF(7F, 17F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = cancelButton;
            ClientSize = new Size(480, 516);
            Controls.Add(criteriaDataGridView);
            Controls.Add(refineCheckBox);
            Controls.Add(clearButton);
            Controls.Add(okButton);
            Controls.Add(cancelButton);
            Font = new Font("Segoe UI", 10F);
            MinimizeBox = false;
            MinimumSize = new Size(420, 360);
            Name = "FrmAdvSearch";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Erweiterte Suche";
            ((System.ComponentModel.ISupportInitialize)criteriaDataGridView).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion

        internal DataGridView criteriaDataGridView;
        private DataGridViewTextBoxColumn fieldColumn;
        private DataGridViewTextBoxColumn textColumn;
        private DataGridViewCheckBoxColumn negateColumn;
        private CheckBox refineCheckBox;
        private Button clearButton;
        private Button okButton;
        private Button cancelButton;
    }
}

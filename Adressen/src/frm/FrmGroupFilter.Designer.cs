namespace Adressen.frm
{
    partial class FrmGroupFilter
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
            includeLabel = new Label();
            includeListBox = new CheckedListBox();
            excludeLabel = new Label();
            excludeListBox = new CheckedListBox();
            refineCheckBox = new CheckBox();
            resetButton = new Button();
            okButton = new Button();
            cancelButton = new Button();
            SuspendLayout();
            // 
            // includeLabel
            // 
            includeLabel.AutoSize = true;
            includeLabel.Location = new Point(12, 12);
            includeLabel.Name = "includeLabel";
            includeLabel.Text = "&Mitglied in:";
            // 
            // includeListBox
            // 
            includeListBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            includeListBox.CheckOnClick = true;
            includeListBox.IntegralHeight = false;
            includeListBox.Location = new Point(12, 34);
            includeListBox.Name = "includeListBox";
            includeListBox.Size = new Size(220, 260);
            includeListBox.TabIndex = 0;
            includeListBox.ItemCheck += IncludeListBox_ItemCheck;
            // 
            // excludeLabel
            // 
            excludeLabel.AutoSize = true;
            excludeLabel.Location = new Point(244, 12);
            excludeLabel.Name = "excludeLabel";
            excludeLabel.Text = "&Nicht Mitglied in:";
            // 
            // excludeListBox
            // 
            excludeListBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            excludeListBox.CheckOnClick = true;
            excludeListBox.IntegralHeight = false;
            excludeListBox.Location = new Point(244, 34);
            excludeListBox.Name = "excludeListBox";
            excludeListBox.Size = new Size(220, 260);
            excludeListBox.TabIndex = 1;
            excludeListBox.ItemCheck += ExcludeListBox_ItemCheck;
            // 
            // refineCheckBox
            // 
            refineCheckBox.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            refineCheckBox.AutoSize = true;
            refineCheckBox.Location = new Point(12, 304);
            refineCheckBox.Name = "refineCheckBox";
            refineCheckBox.TabIndex = 2;
            refineCheckBox.Text = "&Bestehenden Filter verfeinern";
            refineCheckBox.UseVisualStyleBackColor = true;
            // 
            // resetButton
            // 
            resetButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            resetButton.Location = new Point(12, 336);
            resetButton.Name = "resetButton";
            resetButton.Size = new Size(110, 30);
            resetButton.TabIndex = 3;
            resetButton.Text = "&Zurücksetzen";
            resetButton.UseVisualStyleBackColor = true;
            resetButton.Click += ResetButton_Click;
            // 
            // okButton
            // 
            okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            okButton.DialogResult = DialogResult.OK;
            okButton.Location = new Point(278, 336);
            okButton.Name = "okButton";
            okButton.Size = new Size(90, 30);
            okButton.TabIndex = 4;
            okButton.Text = "OK";
            okButton.UseVisualStyleBackColor = true;
            // 
            // cancelButton
            // 
            cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            cancelButton.DialogResult = DialogResult.Cancel;
            cancelButton.Location = new Point(374, 336);
            cancelButton.Name = "cancelButton";
            cancelButton.Size = new Size(90, 30);
            cancelButton.TabIndex = 5;
            cancelButton.Text = "Abbrechen";
            cancelButton.UseVisualStyleBackColor = true;
            // 
            // FrmGroupFilter
            // 
            AcceptButton = okButton;
            AutoScaleDimensions = new SizeF(7F, 17F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = cancelButton;
            ClientSize = new Size(476, 378);
            Controls.Add(includeLabel);
            Controls.Add(includeListBox);
            Controls.Add(excludeLabel);
            Controls.Add(excludeListBox);
            Controls.Add(refineCheckBox);
            Controls.Add(resetButton);
            Controls.Add(okButton);
            Controls.Add(cancelButton);
            Font = new Font("Segoe UI", 10F);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "FrmGroupFilter";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Nach Gruppenzugehörigkeit filtern";
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion

        internal CheckedListBox includeListBox;
        internal CheckedListBox excludeListBox;
        private Label includeLabel;
        private Label excludeLabel;
        private CheckBox refineCheckBox;
        private Button resetButton;
        private Button okButton;
        private Button cancelButton;
    }
}

namespace Adressen.frm
{
    partial class FrmPathReplacement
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
            searchLabel = new Label();
            searchTextBox = new TextBox();
            replaceLabel = new Label();
            replaceTextBox = new TextBox();
            browseButton = new Button();
            okButton = new Button();
            cancelButton = new Button();
            SuspendLayout();
            // 
            // searchLabel
            // 
            searchLabel.AutoSize = true;
            searchLabel.Location = new Point(12, 15);
            searchLabel.Name = "searchLabel";
            searchLabel.Text = "&Suchen nach:";
            // 
            // searchTextBox
            // 
            searchTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            searchTextBox.Location = new Point(12, 37);
            searchTextBox.Name = "searchTextBox";
            searchTextBox.Size = new Size(456, 25);
            searchTextBox.TabIndex = 0;
            searchTextBox.TextChanged += SearchTextBox_TextChanged;
            // 
            // replaceLabel
            // 
            replaceLabel.AutoSize = true;
            replaceLabel.Location = new Point(12, 75);
            replaceLabel.Name = "replaceLabel";
            replaceLabel.Text = "&Ersetzen durch:";
            // 
            // replaceTextBox
            // 
            replaceTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            replaceTextBox.Location = new Point(12, 97);
            replaceTextBox.Name = "replaceTextBox";
            replaceTextBox.Size = new Size(420, 25);
            replaceTextBox.TabIndex = 1;
            // 
            // browseButton
            // 
            browseButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            browseButton.Location = new Point(438, 96);
            browseButton.Name = "browseButton";
            browseButton.Size = new Size(30, 27);
            browseButton.TabIndex = 2;
            browseButton.Text = "…";
            browseButton.UseVisualStyleBackColor = true;
            browseButton.Click += BrowseButton_Click;
            // 
            // okButton
            // 
            okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            okButton.DialogResult = DialogResult.OK;
            okButton.Enabled = false;
            okButton.Location = new Point(282, 142);
            okButton.Name = "okButton";
            okButton.Size = new Size(90, 30);
            okButton.TabIndex = 3;
            okButton.Text = "OK";
            okButton.UseVisualStyleBackColor = true;
            // 
            // cancelButton
            // 
            cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            cancelButton.DialogResult = DialogResult.Cancel;
            cancelButton.Location = new Point(378, 142);
            cancelButton.Name = "cancelButton";
            cancelButton.Size = new Size(90, 30);
            cancelButton.TabIndex = 4;
            cancelButton.Text = "Abbrechen";
            cancelButton.UseVisualStyleBackColor = true;
            // 
            // FrmPathReplacement
            // 
            AcceptButton = okButton;
            AutoScaleDimensions = new SizeF(7F, 17F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = cancelButton;
            ClientSize = new Size(480, 184);
            Controls.Add(searchLabel);
            Controls.Add(searchTextBox);
            Controls.Add(replaceLabel);
            Controls.Add(replaceTextBox);
            Controls.Add(browseButton);
            Controls.Add(okButton);
            Controls.Add(cancelButton);
            Font = new Font("Segoe UI", 10F);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "FrmPathReplacement";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Dateipfade anpassen";
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion

        private Label searchLabel;
        private TextBox searchTextBox;
        private Label replaceLabel;
        private TextBox replaceTextBox;
        private Button browseButton;
        private Button okButton;
        private Button cancelButton;
    }
}

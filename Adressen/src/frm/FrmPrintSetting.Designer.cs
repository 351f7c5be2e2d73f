namespace Adressen.frm
{
    partial class FrmPrintSetting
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
            recipientLabel = new Label();
            recipientTextBox = new TextBox();
            senderLabel = new Label();
            senderTextBox = new TextBox();
            printerLabel = new Label();
            printerComboBox = new ComboBox();
            sizeLabel = new Label();
            sizeComboBox = new ComboBox();
            fontLabel = new Label();
            fontButton = new Button();
            leftLabel = new Label();
            leftNumericUpDown = new NumericUpDown();
            topLabel = new Label();
            topNumericUpDown = new NumericUpDown();
            previewPictureBox = new PictureBox();
            printDocument = new System.Drawing.Printing.PrintDocument();
            printButton = new Button();
            cancelButton = new Button();
            ((System.ComponentModel.ISupportInitialize)leftNumericUpDown).BeginInit();
            ((System.ComponentModel.ISupportInitialize)topNumericUpDown).BeginInit();
            ((System.ComponentModel.ISupportInitialize)previewPictureBox).BeginInit();
            SuspendLayout();
            // 
            // recipientLabel
            // 
            recipientLabel.AutoSize = true;
            recipientLabel.Location = new Point(12, 10);
            recipientLabel.Name = "recipientLabel";
            recipientLabel.Text = "&Empfänger:";
            // 
            // recipientTextBox
            // 
            recipientTextBox.AcceptsReturn = true;
            recipientTextBox.Location = new Point(12, 32);
            recipientTextBox.Multiline = true;
            recipientTextBox.Name = "recipientTextBox";
            recipientTextBox.Size = new Size(318, 110);
            recipientTextBox.TabIndex = 0;
            recipientTextBox.TextChanged += Options_Changed;
            // 
            // senderLabel
            // 
            senderLabel.AutoSize = true;
            senderLabel.Location = new Point(12, 150);
            senderLabel.Name = "senderLabel";
            senderLabel.Text = "&Absender:";
            // 
            // senderTextBox
            // 
            senderTextBox.AcceptsReturn = true;
            senderTextBox.Location = new Point(12, 172);
            senderTextBox.Multiline = true;
            senderTextBox.Name = "senderTextBox";
            senderTextBox.Size = new Size(318, 60);
            senderTextBox.TabIndex = 1;
            senderTextBox.TextChanged += Options_Changed;
            // 
            // printerLabel
            // 
            printerLabel.AutoSize = true;
            printerLabel.Location = new Point(12, 244);
            printerLabel.Name = "printerLabel";
            printerLabel.Text = "&Drucker:";
            // 
            // printerComboBox
            // 
            printerComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            printerComboBox.Location = new Point(110, 241);
            printerComboBox.Name = "printerComboBox";
            printerComboBox.Size = new Size(220, 25);
            printerComboBox.TabIndex = 2;
            // 
            // sizeLabel
            // 
            sizeLabel.AutoSize = true;
            sizeLabel.Location = new Point(12, 278);
            sizeLabel.Name = "sizeLabel";
            sizeLabel.Text = "&Umschlag:";
            // 
            // sizeComboBox
            // 
            sizeComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            sizeComboBox.Location = new Point(110, 275);
            sizeComboBox.Name = "sizeComboBox";
            sizeComboBox.Size = new Size(220, 25);
            sizeComboBox.TabIndex = 3;
            sizeComboBox.SelectedIndexChanged += Options_Changed;
            // 
            // fontLabel
            // 
            fontLabel.AutoSize = true;
            fontLabel.Location = new Point(12, 312);
            fontLabel.Name = "fontLabel";
            fontLabel.Text = "Schrift:";
            // 
            // fontButton
            // 
            fontButton.Location = new Point(110, 308);
            fontButton.Name = "fontButton";
            fontButton.Size = new Size(220, 28);
            fontButton.TabIndex = 4;
            fontButton.UseVisualStyleBackColor = true;
            fontButton.Click += FontButton_Click;
            // 
            // leftLabel
            // 
            leftLabel.AutoSize = true;
            leftLabel.Location = new Point(12, 348);
            leftLabel.Name = "leftLabel";
            leftLabel.Text = "Abstand &links (mm):";
            // 
            // leftNumericUpDown
            // 
            leftNumericUpDown.Location = new Point(180, 345);
            leftNumericUpDown.Maximum = new decimal(new int[] { 300, 0, 0, 0 });
            leftNumericUpDown.Name = "leftNumericUpDown";
            leftNumericUpDown.Size = new Size(70, 25);
            leftNumericUpDown.TabIndex = 5;
            leftNumericUpDown.ValueChanged += Options_Changed;
            // 
            // topLabel
            // 
            topLabel.AutoSize = true;
            topLabel.Location = new Point(12, 380);
            topLabel.Name = "topLabel";
            topLabel.Text = "Abstand &oben (mm):";
            // 
            // topNumericUpDown
            // 
            topNumericUpDown.Location = new Point(180, 377);
            topNumericUpDown.Maximum = new decimal(new int[] { 220, 0, 0, 0 });
            topNumericUpDown.Name = "topNumericUpDown";
            topNumericUpDown.Size = new Size(70, 25);
            topNumericUpDown.TabIndex = 6;
            topNumericUpDown.ValueChanged += Options_Changed;
            // 
            // previewPictureBox
            // 
            previewPictureBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            previewPictureBox.BackColor = SystemColors.ControlDark;
            previewPictureBox.Location = new Point(342, 12);
            previewPictureBox.Name = "previewPictureBox";
            previewPictureBox.Size = new Size(466, 376);
            previewPictureBox.SizeMode = PictureBoxSizeMode.Zoom;
            previewPictureBox.TabStop = false;
            // 
            // printDocument
            // 
            printDocument.DocumentName = "Briefumschlag";
            printDocument.PrintPage += PrintDocument_PrintPage;
            // 
            // printButton
            // 
            printButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            printButton.Location = new Point(622, 398);
            printButton.Name = "printButton";
            printButton.Size = new Size(90, 30);
            printButton.TabIndex = 8;
            printButton.Text = "Dr&ucken";
            printButton.UseVisualStyleBackColor = true;
            printButton.Click += PrintButton_Click;
            // 
            // cancelButton
            // 
            cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            cancelButton.DialogResult = DialogResult.Cancel;
            cancelButton.Location = new Point(718, 398);
            cancelButton.Name = "cancelButton";
            cancelButton.Size = new Size(90, 30);
            cancelButton.TabIndex = 9;
            cancelButton.Text = "Abbrechen";
            cancelButton.UseVisualStyleBackColor = true;
            // 
            // FrmPrintSetting
            // 
            AutoScaleDimensions = new SizeF(7F, 17F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = cancelButton;
            ClientSize = new Size(820, 440);
            Controls.Add(recipientLabel);
            Controls.Add(recipientTextBox);
            Controls.Add(senderLabel);
            Controls.Add(senderTextBox);
            Controls.Add(printerLabel);
            Controls.Add(printerComboBox);
            Controls.Add(sizeLabel);
            Controls.Add(sizeComboBox);
            Controls.Add(fontLabel);
            Controls.Add(fontButton);
            Controls.Add(leftLabel);
            Controls.Add(leftNumericUpDown);
            Controls.Add(topLabel);
            Controls.Add(topNumericUpDown);
            Controls.Add(previewPictureBox);
            Controls.Add(printButton);
            Controls.Add(cancelButton);
            Font = new Font("Segoe UI", 10F);
            MinimizeBox = false;
            MinimumSize = new Size(700, 480);
            Name = "FrmPrintSetting";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Text = "Briefumschlag adressieren";
            ((System.ComponentModel.ISupportInitialize)leftNumericUpDown).EndInit();
            ((System.ComponentModel.ISupportInitialize)topNumericUpDown).EndInit();
            ((System.ComponentModel.ISupportInitialize)previewPictureBox).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion

        private Label recipientLabel;
        private TextBox recipientTextBox;
        private Label senderLabel;
        private TextBox senderTextBox;
        private Label printerLabel;
        private ComboBox printerComboBox;
        private Label sizeLabel;
        private ComboBox sizeComboBox;
        private Label fontLabel;
        private Button fontButton;
        private Label leftLabel;
        private NumericUpDown leftNumericUpDown;
        private Label topLabel;
        private NumericUpDown topNumericUpDown;
        private PictureBox previewPictureBox;
        private System.Drawing.Printing.PrintDocument printDocument;
        private Button printButton;
        private Button cancelButton;
    }
}

namespace Adressen.frm
{
    partial class FrmBirthdays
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
            birthdaysListView = new ListView();
            nameColumnHeader = new ColumnHeader();
            dateColumnHeader = new ColumnHeader();
            ageColumnHeader = new ColumnHeader();
            daysColumnHeader = new ColumnHeader();
            emptyLabel = new Label();
            showCheckBox = new CheckBox();
            dailyCheckBox = new CheckBox();
            afterLabel = new Label();
            afterNumericUpDown = new NumericUpDown();
            limitLabel = new Label();
            limitNumericUpDown = new NumericUpDown();
            okButton = new Button();
            cancelButton = new Button();
            ((System.ComponentModel.ISupportInitialize)afterNumericUpDown).BeginInit();
            ((System.ComponentModel.ISupportInitialize)limitNumericUpDown).BeginInit();
            SuspendLayout();
            // 
            // birthdaysListView
            // 
            birthdaysListView.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            birthdaysListView.Columns.AddRange(new ColumnHeader[] { nameColumnHeader, dateColumnHeader, ageColumnHeader, daysColumnHeader });
            birthdaysListView.FullRowSelect = true;
            birthdaysListView.HideSelection = false;
            birthdaysListView.Location = new Point(12, 12);
            birthdaysListView.MultiSelect = false;
            birthdaysListView.Name = "birthdaysListView";
            birthdaysListView.Size = new Size(456, 240);
            birthdaysListView.TabIndex = 0;
            birthdaysListView.UseCompatibleStateImageBehavior = false;
            birthdaysListView.View = View.Details;
            birthdaysListView.DoubleClick += BirthdaysListView_DoubleClick;
            // 
            // nameColumnHeader
            // 
            nameColumnHeader.Text = "Name";
            nameColumnHeader.Width = 170;
            // 
            // dateColumnHeader
            // 
            dateColumnHeader.Text = "Datum";
            dateColumnHeader.Width = 120;
            // 
            // ageColumnHeader
            // 
            ageColumnHeader.Text = "Alter";
            ageColumnHeader.TextAlign = HorizontalAlignment.Right;
            ageColumnHeader.Width = 55;
            // 
            // daysColumnHeader
            // 
            daysColumnHeader.Text = "Wann";
            daysColumnHeader.Width = 100;
            // 
            // emptyLabel
            // 
            emptyLabel.AutoSize = true;
            emptyLabel.BackColor = SystemColors.Window;
            emptyLabel.Location = new Point(24, 44);
            emptyLabel.Name = "emptyLabel";
            emptyLabel.Text = "Keine Geburtstage im gewählten Zeitraum.";
            emptyLabel.Visible = false;
            // 
            // showCheckBox
            // 
            showCheckBox.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            showCheckBox.AutoSize = true;
            showCheckBox.Location = new Point(12, 262);
            showCheckBox.Name = "showCheckBox";
            showCheckBox.TabIndex = 1;
            showCheckBox.Text = "Beim &Laden der Liste erinnern";
            showCheckBox.UseVisualStyleBackColor = true;
            // 
            // dailyCheckBox
            // 
            dailyCheckBox.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            dailyCheckBox.AutoSize = true;
            dailyCheckBox.Location = new Point(12, 290);
            dailyCheckBox.Name = "dailyCheckBox";
            dailyCheckBox.TabIndex = 2;
            dailyCheckBox.Text = "&Täglich erinnern";
            dailyCheckBox.UseVisualStyleBackColor = true;
            // 
            // afterLabel
            // 
            afterLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            afterLabel.AutoSize = true;
            afterLabel.Location = new Point(12, 323);
            afterLabel.Name = "afterLabel";
            afterLabel.Text = "Tage &danach noch zeigen:";
            // 
            // afterNumericUpDown
            // 
            afterNumericUpDown.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            afterNumericUpDown.Location = new Point(200, 320);
            afterNumericUpDown.Maximum = new decimal(new int[] { 30, 0, 0, 0 });
            afterNumericUpDown.Name = "afterNumericUpDown";
            afterNumericUpDown.Size = new Size(60, 25);
            afterNumericUpDown.TabIndex = 3;
            // 
            // limitLabel
            // 
            limitLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            limitLabel.AutoSize = true;
            limitLabel.Location = new Point(12, 355);
            limitLabel.Name = "limitLabel";
            limitLabel.Text = "Tage &vorher zeigen:";
            // 
            // limitNumericUpDown
            // 
            limitNumericUpDown.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            limitNumericUpDown.Location = new Point(200, 352);
            limitNumericUpDown.Maximum = new decimal(new int[] { 365, 0, 0, 0 });
            limitNumericUpDown.Name = "limitNumericUpDown";
            limitNumericUpDown.Size = new Size(60, 25);
            limitNumericUpDown.TabIndex = 4;
            // 
            // okButton
            // 
            okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            okButton.Location = new Point(282, 350);
            okButton.Name = "okButton";
            okButton.Size = new Size(90, 30);
            okButton.TabIndex = 5;
            okButton.Text = "&Anzeigen";
            okButton.UseVisualStyleBackColor = true;
            okButton.Click += OkButton_Click;
            // 
            // cancelButton
            // 
            cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            cancelButton.DialogResult = DialogResult.Cancel;
            cancelButton.Location = new Point(378, 350);
            cancelButton.Name = "cancelButton";
            cancelButton.Size = new Size(90, 30);
            cancelButton.TabIndex = 6;
            cancelButton.Text = "Schließen";
            cancelButton.UseVisualStyleBackColor = true;
            // 
            // FrmBirthdays
            // 
            AcceptButton = okButton;
            AutoScaleDimensions = new SizeF(7F, 17F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = cancelButton;
            ClientSize = new Size(480, 392);
            Controls.Add(emptyLabel);
            Controls.Add(birthdaysListView);
            Controls.Add(showCheckBox);
            Controls.Add(dailyCheckBox);
            Controls.Add(afterLabel);
            Controls.Add(afterNumericUpDown);
            Controls.Add(limitLabel);
            Controls.Add(limitNumericUpDown);
            Controls.Add(okButton);
            Controls.Add(cancelButton);
            Font = new Font("Segoe UI", 10F);
            MinimizeBox = false;
            MinimumSize = new Size(440, 360);
            Name = "FrmBirthdays";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Geburtstage";
            ((System.ComponentModel.ISupportInitialize)afterNumericUpDown).EndInit();
            ((System.ComponentModel.ISupportInitialize)limitNumericUpDown).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion

        internal ListView birthdaysListView;
        private ColumnHeader nameColumnHeader;
        private ColumnHeader dateColumnHeader;
        private ColumnHeader ageColumnHeader;
        private ColumnHeader daysColumnHeader;
        private Label emptyLabel;
        private CheckBox showCheckBox;
        private CheckBox dailyCheckBox;
        private Label afterLabel;
        private NumericUpDown afterNumericUpDown;
        private Label limitLabel;
        private NumericUpDown limitNumericUpDown;
        private Button okButton;
        private Button cancelButton;
    }
}

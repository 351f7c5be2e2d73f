namespace Adressen.frm
{
    partial class FrmCopyScheme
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
            schemesLabel = new Label();
            schemesListBox = new ListBox();
            newButton = new Button();
            deleteButton = new Button();
            nameLabel = new Label();
            nameTextBox = new TextBox();
            templateLabel = new Label();
            templateTextBox = new TextBox();
            fieldsLabel = new Label();
            fieldsListBox = new ListBox();
            previewLabel = new Label();
            previewTextBox = new TextBox();
            copyButton = new Button();
            cancelButton = new Button();
            SuspendLayout();
            // 
            // schemesLabel
            // 
            schemesLabel.AutoSize = true;
            schemesLabel.Location = new Point(12, 10);
            schemesLabel.Name = "schemesLabel";
            schemesLabel.Text = "&Schemata:";
            // 
            // schemesListBox
            // 
            schemesListBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            schemesListBox.IntegralHeight = false;
            schemesListBox.Location = new Point(12, 32);
            schemesListBox.Name = "schemesListBox";
            schemesListBox.Size = new Size(160, 330);
            schemesListBox.TabIndex = 0;
            schemesListBox.SelectedIndexChanged += SchemesListBox_SelectedIndexChanged;
            // 
            // newButton
            // 
            newButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            newButton.Location = new Point(12, 370);
            newButton.Name = "newButton";
            newButton.Size = new Size(76, 30);
            newButton.TabIndex = 1;
            newButton.Text = "&Neu";
            newButton.UseVisualStyleBackColor = true;
            newButton.Click += NewButton_Click;
            // 
            // deleteButton
            // 
            deleteButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            deleteButton.Location = new Point(96, 370);
            deleteButton.Name = "deleteButton";
            deleteButton.Size = new Size(76, 30);
            deleteButton.TabIndex = 2;
            deleteButton.Text = "&Löschen";
            deleteButton.UseVisualStyleBackColor = true;
            deleteButton.Click += DeleteButton_Click;
            // 
            // nameLabel
            // 
            nameLabel.AutoSize = true;
            nameLabel.Location = new Point(184, 10);
            nameLabel.Name = "nameLabel";
            nameLabel.Text = "N&ame:";
            // 
            // nameTextBox
            // 
            nameTextBox.Location = new Point(244, 7);
            nameTextBox.Name = "nameTextBox";
            nameTextBox.Size = new Size(236, 25);
            nameTextBox.TabIndex = 3;
            nameTextBox.TextChanged += NameTextBox_TextChanged;
            // 
            // templateLabel
            // 
            templateLabel.AutoSize = true;
            templateLabel.Location = new Point(184, 40);
            templateLabel.Name = "templateLabel";
            templateLabel.Text = "&Vorlage:";
            // 
            // templateTextBox
            // 
            templateTextBox.AcceptsReturn = true;
            templateTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            templateTextBox.Location = new Point(184, 62);
            templateTextBox.Multiline = true;
            templateTextBox.Name = "templateTextBox";
            templateTextBox.ScrollBars = ScrollBars.Vertical;
            templateTextBox.Size = new Size(296, 140);
            templateTextBox.TabIndex = 4;
            templateTextBox.TextChanged += TemplateTextBox_TextChanged;
            // 
            // fieldsLabel
            // 
            fieldsLabel.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            fieldsLabel.AutoSize = true;
            fieldsLabel.Location = new Point(492, 10);
            fieldsLabel.Name = "fieldsLabel";
            fieldsLabel.Text = "&Felder (Doppelklick):";
            // 
            // fieldsListBox
            // 
            fieldsListBox.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            fieldsListBox.IntegralHeight = false;
            fieldsListBox.Location = new Point(492, 32);
            fieldsListBox.Name = "fieldsListBox";
            fieldsListBox.Size = new Size(136, 170);
            fieldsListBox.TabIndex = 5;
            fieldsListBox.DoubleClick += FieldsListBox_DoubleClick;
            // 
            // previewLabel
            // 
            previewLabel.AutoSize = true;
            previewLabel.Location = new Point(184, 212);
            previewLabel.Name = "previewLabel";
            previewLabel.Text = "Vorschau für den aktuellen Datensatz:";
            // 
            // previewTextBox
            // 
            previewTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            previewTextBox.Location = new Point(184, 234);
            previewTextBox.Multiline = true;
            previewTextBox.Name = "previewTextBox";
            previewTextBox.ReadOnly = true;
            previewTextBox.ScrollBars = ScrollBars.Vertical;
            previewTextBox.Size = new Size(444, 166);
            previewTextBox.TabIndex = 6;
            // 
            // copyButton
            // 
            copyButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            copyButton.Location = new Point(442, 418);
            copyButton.Name = "copyButton";
            copyButton.Size = new Size(90, 30);
            copyButton.TabIndex = 7;
            copyButton.Text = "&Kopieren";
            copyButton.UseVisualStyleBackColor = true;
            copyButton.Click += CopyButton_Click;
            // 
            // cancelButton
            // 
            cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            cancelButton.DialogResult = DialogResult.Cancel;
            cancelButton.Location = new Point(538, 418);
            cancelButton.Name = "cancelButton";
            cancelButton.Size = new Size(90, 30);
            cancelButton.TabIndex = 8;
            cancelButton.Text = "Abbrechen";
            cancelButton.UseVisualStyleBackColor = true;
            // 
            // FrmCopyScheme
            // 
            AutoScaleDimensions = new SizeF(7F, 17F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = cancelButton;
            ClientSize = new Size(640, 460);
            Controls.Add(schemesLabel);
            Controls.Add(schemesListBox);
            Controls.Add(newButton);
            Controls.Add(deleteButton);
            Controls.Add(nameLabel);
            Controls.Add(nameTextBox);
            Controls.Add(templateLabel);
            Controls.Add(templateTextBox);
            Controls.Add(fieldsLabel);
            Controls.Add(fieldsListBox);
            Controls.Add(previewLabel);
            Controls.Add(previewTextBox);
            Controls.Add(copyButton);
            Controls.Add(cancelButton);
            Font = new Font("Segoe UI", 10F);
            MinimizeBox = false;
            MinimumSize = new Size(600, 400);
            Name = "FrmCopyScheme";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Text = "In Zwischenablage kopieren";
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion

        private Label schemesLabel;
        private ListBox schemesListBox;
        private Button newButton;
        private Button deleteButton;
        private Label nameLabel;
        private TextBox nameTextBox;
        private Label templateLabel;
        private TextBox templateTextBox;
        private Label fieldsLabel;
        private ListBox fieldsListBox;
        private Label previewLabel;
        private TextBox previewTextBox;
        private Button copyButton;
        private Button cancelButton;
    }
}

namespace Adressen.frm
{
    partial class FrmSinglePrintPreview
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
            components = new System.ComponentModel.Container();
            toolStrip = new ToolStrip();
            printButton = new ToolStripButton();
            toolStripSeparator1 = new ToolStripSeparator();
            zoomInButton = new ToolStripButton();
            zoomOutButton = new ToolStripButton();
            zoomFitButton = new ToolStripButton();
            closeButton = new ToolStripButton();
            previewPanel = new Panel();
            previewPictureBox = new PictureBox();
            printDocument = new System.Drawing.Printing.PrintDocument();
            toolStrip.SuspendLayout();
            previewPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)previewPictureBox).BeginInit();
            SuspendLayout();
            // 
            // toolStrip
            // 
            toolStrip.GripStyle = ToolStripGripStyle.Hidden;
            toolStrip.Items.AddRange(new ToolStripItem[] { printButton, toolStripSeparator1, zoomInButton, zoomOutButton, zoomFitButton, closeButton });
            toolStrip.Location = new Point(0, 0);
            toolStrip.Name = "toolStrip";
            toolStrip.Size = new Size(560, 25);
            toolStrip.TabIndex = 0;
            // 
            // printButton
            // 
            printButton.DisplayStyle = ToolStripItemDisplayStyle.Text;
            printButton.Name = "printButton";
            printButton.Text = "&Drucken…";
            printButton.Click += PrintButton_Click;
            // 
            // toolStripSeparator1
            // 
            toolStripSeparator1.Name = "toolStripSeparator1";
            // 
            // zoomInButton
            // 
            zoomInButton.DisplayStyle = ToolStripItemDisplayStyle.Text;
            zoomInButton.Name = "zoomInButton";
            zoomInButton.Text = "Vergrößern";
            zoomInButton.Click += ZoomInButton_Click;
            // 
            // zoomOutButton
            // 
            zoomOutButton.DisplayStyle = ToolStripItemDisplayStyle.Text;
            zoomOutButton.Name = "zoomOutButton";
            zoomOutButton.Text = "Verkleinern";
            zoomOutButton.Click += ZoomOutButton_Click;
            // 
            // zoomFitButton
            // 
            zoomFitButton.DisplayStyle = ToolStripItemDisplayStyle.Text;
            zoomFitButton.Name = "zoomFitButton";
            zoomFitButton.Text = "Ganze Seite";
            zoomFitButton.Click += ZoomFitButton_Click;
            // 
            // closeButton
            // 
            closeButton.Alignment = ToolStripItemAlignment.Right;
            closeButton.DisplayStyle = ToolStripItemDisplayStyle.Text;
            closeButton.Name = "closeButton";
            closeButton.Text = "&Schließen";
            closeButton.Click += CloseButton_Click;
            // 
            // previewPanel
            // 
            previewPanel.AutoScroll = true;
            previewPanel.BackColor = SystemColors.ControlDark;
            previewPanel.Controls.Add(previewPictureBox);
            previewPanel.Dock = DockStyle.Fill;
            previewPanel.Name = "previewPanel";
            previewPanel.TabIndex = 1;
            // 
            // previewPictureBox
            // 
            previewPictureBox.Dock = DockStyle.Fill;
            previewPictureBox.Name = "previewPictureBox";
            previewPictureBox.SizeMode = PictureBoxSizeMode.Zoom;
            previewPictureBox.TabStop = false;
            // 
            // printDocument
            // 
            printDocument.DocumentName = "Adresse";
            printDocument.PrintPage += PrintDocument_PrintPage;
            // 
            // FrmSinglePrintPreview
            // 
            AutoScaleDimensions = new SizeF(7F, 17F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(560, 700);
            Controls.Add(previewPanel);
            Controls.Add(toolStrip);
            Font = new Font("Segoe UI", 10F);
            MinimizeBox = false;
            MinimumSize = new Size(400, 480);
            Name = "FrmSinglePrintPreview";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Druckvorschau";
            toolStrip.ResumeLayout(false);
            toolStrip.PerformLayout();
            previewPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)previewPictureBox).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion

        private ToolStrip toolStrip;
        private ToolStripButton printButton;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripButton zoomInButton;
        private ToolStripButton zoomOutButton;
        private ToolStripButton zoomFitButton;
        private ToolStripButton closeButton;
        private Panel previewPanel;
        private PictureBox previewPictureBox;
        private System.Drawing.Printing.PrintDocument printDocument;
    }
}

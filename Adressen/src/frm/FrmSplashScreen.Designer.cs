namespace Adressen.frm
{
    partial class FrmSplashScreen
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
            splashPictureBox = new PictureBox();
            ((System.ComponentModel.ISupportInitialize)splashPictureBox).BeginInit();
            SuspendLayout();
            // 
            // splashPictureBox
            // 
            splashPictureBox.Dock = DockStyle.Fill;
            splashPictureBox.Name = "splashPictureBox";
            splashPictureBox.SizeMode = PictureBoxSizeMode.Zoom;
            splashPictureBox.TabStop = false;
            // 
            // FrmSplashScreen
            // 
            AutoScaleDimensions = new SizeF(7F, 17F);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = SystemColors.Window;
            ClientSize = new Size(480, 300);
            Controls.Add(splashPictureBox);
            FormBorderStyle = FormBorderStyle.None;
            Name = "FrmSplashScreen";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Text = "Adressen";
            ((System.ComponentModel.ISupportInitialize)splashPictureBox).EndInit();
            ResumeLayout(false);
        }

        #endregion

        private PictureBox splashPictureBox;
    }
}

namespace Adressen.frm
{
    /// <summary>
    /// Borderless start picture without a taskbar entry, shown while the program starts and for a
    /// moment when the window comes back from the tray.
    /// </summary>
    public partial class FrmSplashScreen : Form
    {
        public FrmSplashScreen()
        {
            InitializeComponent();
            splashPictureBox.Image = Properties.Resources.SplashScreen;
        }
    }
}

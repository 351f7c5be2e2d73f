using System.Threading;

namespace Adressen;

internal static class Program
{
    /// <summary>
    /// Starts the address book; a file path on the command line is opened, "/min" starts in the tray.
    /// </summary>
    [STAThread]
    private static void Main(string[] args)
    {
        // A second start leaves the window of the running one alone: this platform has no way to
        // post the hand-over message (0x8001) to another process's window.
        using var mutex = new Mutex(true, "Adressen.SingleInstance", out bool isFirst);
        if (!isFirst) return;
        Application.EnableVisualStyles();
        Application.SetCompatibleTextRenderingDefault(false);
        Application.Run(new FrmAdressen(args));
    }
}

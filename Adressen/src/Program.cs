using System.Threading;
using Adressen.cls;

namespace Adressen;

internal static class Program
{
    /// <summary>
    /// Starts the address book; a file path on the command line is opened, "/min" starts in the tray.
    /// </summary>
    [STAThread]
    private static void Main(string[] args)
    {
        // A second start hands over to the running window (UWM_RESTORE, see FrmAdressen.WndProc) and ends.
        // Mono's named mutexes are per process: there every start is the first and opens a window of its own.
        using var mutex = new Mutex(true, "Adressen.SingleInstance", out bool isFirst);
        if (!isFirst)
        {
            nint running = NativeMethods.GetFirstHandleByTitleStart("Adressen - ");
            if (running != 0) NativeMethods.PostMessage(running, 0x8001, 0, 0);
            return;
        }
        Application.EnableVisualStyles();
        Application.SetCompatibleTextRenderingDefault(false);
        Application.Run(new FrmAdressen(args));
    }
}

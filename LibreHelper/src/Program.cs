using System;
using System.Collections.Generic;
using uno;
using uno.util;
using unoidl.com.sun.star.awt;
using unoidl.com.sun.star.lang;
using unoidl.com.sun.star.frame;
using unoidl.com.sun.star.container;
using System.Runtime.InteropServices;
using Newtonsoft.Json;
using unoidl.com.sun.star.text;
using unoidl.com.sun.star.uno;

internal class Program
{
    [DllImport("user32.dll")]
    public static extern bool SetForegroundWindow(IntPtr hWnd);

    /// <summary>
    /// Writes the texts of the JSON object in the one argument (bookmark name → text) into the bookmarks
    /// of those names in the current Writer document of the running office; other bookmarks stay as they
    /// are. Then brings the document's window to the front.
    /// </summary>
    static int Main(string[] args)
    {
        if (args.Length != 1) return 1;
        Dictionary<string, string> texts = JsonConvert.DeserializeObject<Dictionary<string, string>>(args[0]);

        XComponentContext context = Bootstrap.bootstrap();
        XDesktop desktop = (XDesktop)context.getServiceManager().createInstanceWithContext("com.sun.star.frame.Desktop", context);
        if (desktop.getCurrentComponent() is not XBookmarksSupplier document) return 2;

        XNameAccess bookmarks = document.getBookmarks();
        foreach (KeyValuePair<string, string> text in texts)
        {
            if (!bookmarks.hasByName(text.Key)) continue;
            XTextContent bookmark = (XTextContent)bookmarks.getByName(text.Key).Value;
            // Word's line break "\v" becomes a line feed, which Writer keeps as a line break inside the
            // paragraph (a carriage return would start a new paragraph).
            bookmark.getAnchor().setString(text.Value.Replace('\v', '\n'));
        }
        TrySetForeground(desktop.getCurrentFrame().getContainerWindow() as XWindowPeer);
        return 0;
    }

    static void TrySetForeground(XWindowPeer xWindow)
    {
        if (xWindow is XSystemDependentWindowPeer systemWindow)
        {
            // The empty array stands for the process id argument; a peer from another system type
            // yields no usable handle here.
            var handleValue = systemWindow.getWindowHandle(new byte[] { }, SystemDependent.SYSTEM_WIN32).Value;
            IntPtr hWnd = IntPtr.Zero;
            // The handle arrives boxed as either a long or an int; any other type leaves hWnd zero
            // and skips the call.
            if (handleValue is long handleLong)
            {
                hWnd = new IntPtr(handleLong);
            }
            else if (handleValue is int handleInt)
            {
                hWnd = new IntPtr(handleInt);
            }
            if (hWnd != IntPtr.Zero)
            {
                // The return value is ignored, so a refused foreground request fails silently.
                SetForegroundWindow(hWnd);
            }
        }
    }
}

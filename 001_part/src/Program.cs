using System;
using uno;
using uno.util;
using unoidl.com.sun.star.awt;
using unoidl.com.sun.star.accessibility;
using unoidl.com.sun.star.beans;
using unoidl.com.sun.star.lang;
using unoidl.com.sun.star.frame;
using unoidl.com.sun.star.bridge;
using unoidl.com.sun.star.container;
using System.Runtime.InteropServices;
using Newtonsoft.Json;
using unoidl.com.sun.star.table;

internal class Program
{
    [DllImport("user32.dll")]
    public static extern bool SetForegroundWindow(IntPtr hWnd);

    static void TrySetForeground(XWindowPeer xWindow)
    {
        if (xWindow is XSystemDependentWindowPeer systemWindow)
        {
            // The empty array stands for the process id argument, and 1 selects the Windows system
            // type; a peer from another system type yields no usable handle here.
            var anyHandle = systemWindow.getWindowHandle(new byte[] { }, 1);
            var handleValue = anyHandle.Value;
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

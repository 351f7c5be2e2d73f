using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Text;

namespace Adressen.cls
{
    /// <summary>
    /// Aufrufe in user32 (Fenster, Tastenkürzel, Nachrichten) und vier Helfer, die Fenster über
    /// EnumWindows suchen. Die Einsprungpunkte sind in ExactSpelling angegeben, damit ein Ersatz
    /// für user32 genau diese Namen exportieren kann.
    /// </summary>
    internal static class NativeMethods
    {
        private const string User32 = "user32.dll";

        public const uint EM_CANUNDO = 0x00C6;
        public const int WM_HOTKEY = 0x0312;
        public const int WM_SETTINGCHANGE = 0x001A;
        public const int SW_HIDE = 0;
        public const int SW_RESTORE = 9;
        public const uint SWP_NOSIZE = 0x0001;
        public const uint SWP_NOMOVE = 0x0002;
        public const uint SWP_NOACTIVATE = 0x0010;
        public static readonly nint HWND_TOPMOST = -1;

        /// <summary>Fensterklasse der Vorschlagsliste von AutoComplete (SuggestAppend).</summary>
        private const string AutoCompleteDropdownClass = "Auto-Suggest Dropdown";

        private delegate bool EnumWindowsProc(nint hWnd, nint lParam);

        [DllImport(User32, EntryPoint = "SendMessageW", ExactSpelling = true)]
        public static extern nint SendMessage(nint hWnd, uint msg, nint wParam, nint lParam);

        [DllImport(User32, EntryPoint = "PostMessageW", ExactSpelling = true)]
        [return: MarshalAs(UnmanagedType.Bool)]
        public static extern bool PostMessage(nint hWnd, uint msg, nint wParam, nint lParam);

        [DllImport(User32, ExactSpelling = true)]
        [return: MarshalAs(UnmanagedType.Bool)]
        public static extern bool SetForegroundWindow(nint hWnd);

        [DllImport(User32, ExactSpelling = true)]
        public static extern nint GetActiveWindow();

        [DllImport(User32, ExactSpelling = true)]
        [return: MarshalAs(UnmanagedType.Bool)]
        public static extern bool SetWindowPos(nint hWnd, nint hWndInsertAfter, int X, int Y, int cx, int cy, uint uFlags);

        [DllImport(User32, ExactSpelling = true)]
        [return: MarshalAs(UnmanagedType.Bool)]
        public static extern bool ShowWindow(nint hWnd, int nCmdShow);

        [DllImport(User32, ExactSpelling = true)]
        [return: MarshalAs(UnmanagedType.Bool)]
        public static extern bool RegisterHotKey(nint hWnd, int id, int fsModifiers, int vk);

        [DllImport(User32, ExactSpelling = true)]
        [return: MarshalAs(UnmanagedType.Bool)]
        public static extern bool UnregisterHotKey(nint hWnd, int id);

        [DllImport(User32, ExactSpelling = true)]
        [return: MarshalAs(UnmanagedType.Bool)]
        public static extern bool SetCursorPos(int X, int Y);

        [DllImport(User32, ExactSpelling = true)]
        [return: MarshalAs(UnmanagedType.Bool)]
        private static extern bool EnumWindows(EnumWindowsProc lpEnumFunc, nint lParam);

        [DllImport(User32, ExactSpelling = true)]
        [return: MarshalAs(UnmanagedType.Bool)]
        private static extern bool IsWindowVisible(nint hWnd);

        [DllImport(User32, EntryPoint = "GetWindowTextW", ExactSpelling = true, CharSet = CharSet.Unicode)]
        private static extern int GetWindowText(nint hWnd, StringBuilder lpString, int nMaxCount);

        [DllImport(User32, EntryPoint = "GetWindowTextLengthW", ExactSpelling = true)]
        private static extern int GetWindowTextLength(nint hWnd);

        [DllImport(User32, EntryPoint = "GetClassNameW", ExactSpelling = true, CharSet = CharSet.Unicode)]
        private static extern int GetClassName(nint hWnd, StringBuilder lpClassName, int nMaxCount);

        [DllImport(User32, ExactSpelling = true)]
        private static extern uint GetWindowThreadProcessId(nint hWnd, out uint lpdwProcessId);

        /// <summary>
        /// Liefert das letzte sichtbare Fenster, dessen Titel auf <paramref name="titleEnd"/> endet
        /// oder auf <paramref name="titleEnd"/> und ein weiteres Wort (den Modulnamen). So findet
        /// "LibreOffice" auch "Tabelle1 – LibreOffice Calc" und "Brief – LibreOffice Writer", während
        /// "– LibreOffice Writer" nur Writer-Fenster findet. Kein Treffer: nint.Zero.
        /// </summary>
        public static nint GetLastVisibleHandleByTitleEnd(string titleEnd)
        {
            nint found = 0;
            EnumWindows((hWnd, _) =>
            {
                if (IsWindowVisible(hWnd) && TitleEndsWith(GetWindowTitle(hWnd), titleEnd))
                {
                    found = hWnd;
                }
                return true;
            }, 0);
            return found;
        }

        /// <summary>
        /// Liefert das erste Fenster, sichtbar oder nicht (im Tray verborgen), dessen Titel mit
        /// <paramref name="titleStart"/> beginnt. Kein Treffer: nint.Zero.
        /// </summary>
        public static nint GetFirstHandleByTitleStart(string titleStart)
        {
            nint found = 0;
            EnumWindows((hWnd, _) =>
            {
                if (GetWindowTitle(hWnd).StartsWith(titleStart, StringComparison.Ordinal)) found = hWnd;
                return found == 0;
            }, 0);
            return found;
        }

        private static bool TitleEndsWith(string title, string titleEnd)
        {
            int index = title.LastIndexOf(titleEnd, StringComparison.Ordinal);
            if (index < 0 || titleEnd.Length == 0) return false;
            string rest = title.Substring(index + titleEnd.Length);
            // Nichts mehr oder genau ein Wort, durch ein Leerzeichen abgesetzt.
            return rest.Length == 0 || (rest[0] == ' ' && rest.Trim().Length > 0 && rest.Trim().IndexOf(' ') < 0);
        }

        private static string GetWindowTitle(nint hWnd)
        {
            int length = GetWindowTextLength(hWnd);
            if (length <= 0) return string.Empty;
            var builder = new StringBuilder(length + 1);
            GetWindowText(hWnd, builder, builder.Capacity);
            return builder.ToString();
        }

        /// <summary>Ist eine Vorschlagsliste von AutoComplete dieses Prozesses sichtbar?</summary>
        public static bool IsAutoCompleteDropdownOpen() => FindAutoCompleteDropdowns().Count > 0;

        /// <summary>Blendet die sichtbaren Vorschlagslisten von AutoComplete dieses Prozesses aus.</summary>
        public static void HideAutoCompleteDropdown()
        {
            foreach (nint hWnd in FindAutoCompleteDropdowns())
            {
                ShowWindow(hWnd, SW_HIDE);
            }
        }

        private static List<nint> FindAutoCompleteDropdowns()
        {
            uint ownProcessId = (uint)Process.GetCurrentProcess().Id;
            var result = new List<nint>();
            EnumWindows((hWnd, _) =>
            {
                if (IsWindowVisible(hWnd))
                {
                    GetWindowThreadProcessId(hWnd, out uint processId);
                    if (processId == ownProcessId)
                    {
                        var className = new StringBuilder(64);
                        GetClassName(hWnd, className, className.Capacity);
                        if (className.ToString() == AutoCompleteDropdownClass) result.Add(hWnd);
                    }
                }
                return true;
            }, 0);
            return result;
        }
    }
}

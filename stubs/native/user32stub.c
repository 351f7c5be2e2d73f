/*
 * Stand-in for user32.dll and winspool.drv, which do not exist on Linux (Mono maps neither).
 * Exports the functions the program's NativeMethods (002_Adressen/src/cls/NativeMethods.cs), LibreHelper
 * (001_part/src/Program.cs) and the Termine form (src/WindowsApplication1/Form2.vb) declare, answering as a
 * Windows desktop would on which no other program has a window:
 *   - EnumWindows enumerates nothing; window text, class name, visibility and owner process of any handle are
 *     empty / FALSE / 0; GetActiveWindow gives NULL; SendMessage answers 0; SetForegroundWindow, SetWindowPos
 *     and ShowWindow find no such window (FALSE / "was hidden").
 *   - RegisterHotKey / UnregisterHotKey keep a real table: a key combination can be held by one (window, id)
 *     at a time, a second registration of it fails, unregistering an unknown (window, id) fails.
 *   - SetCursorPos moves the X pointer of $DISPLAY (libX11 loaded at run time); FALSE without a display.
 *   - SetDefaultPrinter (winspool.drv) sets the process's PRINTER variable, which CUPS takes as the default
 *     printer of this process.
 * Built by stubs/native/native.targets with gcc into the output folder as libuser32stub.so; the program's
 * App.config maps user32.dll and winspool.drv to it (<dllmap>).
 */
#include <dlfcn.h>
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

#define EXPORT __attribute__((visibility("default")))

typedef int BOOL;
typedef intptr_t HWND;
typedef intptr_t LPARAM;
typedef intptr_t WPARAM;
typedef intptr_t LRESULT;
typedef uint16_t WCHAR;
typedef BOOL (*WNDENUMPROC)(HWND hWnd, LPARAM lParam);

/* ---- windows: no window of another program exists ---- */

EXPORT LRESULT SendMessageW(HWND hWnd, unsigned int msg, WPARAM wParam, LPARAM lParam)
{
    (void)hWnd; (void)msg; (void)wParam; (void)lParam;
    return 0;
}

EXPORT BOOL SetForegroundWindow(HWND hWnd)
{
    (void)hWnd;
    return 0;
}

EXPORT HWND GetActiveWindow(void)
{
    return 0;
}

EXPORT BOOL SetWindowPos(HWND hWnd, HWND hWndInsertAfter, int x, int y, int cx, int cy, unsigned int flags)
{
    (void)hWnd; (void)hWndInsertAfter; (void)x; (void)y; (void)cx; (void)cy; (void)flags;
    return 0;
}

/* Returns whether the window was visible before: there is no such window, so it was not. */
EXPORT BOOL ShowWindow(HWND hWnd, int nCmdShow)
{
    (void)hWnd; (void)nCmdShow;
    return 0;
}

EXPORT BOOL EnumWindows(WNDENUMPROC lpEnumFunc, LPARAM lParam)
{
    (void)lpEnumFunc; (void)lParam;
    return 1;
}

EXPORT BOOL IsWindowVisible(HWND hWnd)
{
    (void)hWnd;
    return 0;
}

EXPORT int GetWindowTextLengthW(HWND hWnd)
{
    (void)hWnd;
    return 0;
}

EXPORT int GetWindowTextW(HWND hWnd, WCHAR *lpString, int nMaxCount)
{
    (void)hWnd;
    if (lpString != NULL && nMaxCount > 0) lpString[0] = 0;
    return 0;
}

EXPORT int GetClassNameW(HWND hWnd, WCHAR *lpClassName, int nMaxCount)
{
    (void)hWnd;
    if (lpClassName != NULL && nMaxCount > 0) lpClassName[0] = 0;
    return 0;
}

EXPORT unsigned int GetWindowThreadProcessId(HWND hWnd, unsigned int *lpdwProcessId)
{
    (void)hWnd;
    if (lpdwProcessId != NULL) *lpdwProcessId = 0;
    return 0;
}

/* ---- hot keys: a real table, so a key combination is held once ---- */

#define MAX_HOTKEYS 64

struct hotkey
{
    HWND hWnd;
    int id;
    unsigned int modifiers;
    unsigned int vk;
};

static struct hotkey hotkeys[MAX_HOTKEYS];
static int hotkeyCount;
static pthread_mutex_t hotkeyLock = PTHREAD_MUTEX_INITIALIZER;

/* MOD_NOREPEAT (0x4000) does not change which key combination is meant. */
#define MODIFIER_MASK 0x000F

EXPORT BOOL RegisterHotKey(HWND hWnd, int id, unsigned int fsModifiers, unsigned int vk)
{
    BOOL result = 1;
    pthread_mutex_lock(&hotkeyLock);
    for (int i = 0; i < hotkeyCount; i++)
    {
        if (hotkeys[i].modifiers == (fsModifiers & MODIFIER_MASK) && hotkeys[i].vk == vk)
            result = 0;
    }
    if (result && hotkeyCount == MAX_HOTKEYS)
        result = 0;
    if (result)
    {
        hotkeys[hotkeyCount].hWnd = hWnd;
        hotkeys[hotkeyCount].id = id;
        hotkeys[hotkeyCount].modifiers = fsModifiers & MODIFIER_MASK;
        hotkeys[hotkeyCount].vk = vk;
        hotkeyCount++;
    }
    pthread_mutex_unlock(&hotkeyLock);
    return result;
}

EXPORT BOOL UnregisterHotKey(HWND hWnd, int id)
{
    BOOL result = 0;
    pthread_mutex_lock(&hotkeyLock);
    for (int i = 0; i < hotkeyCount; i++)
    {
        if (hotkeys[i].hWnd == hWnd && hotkeys[i].id == id)
        {
            hotkeys[i] = hotkeys[--hotkeyCount];
            result = 1;
            break;
        }
    }
    pthread_mutex_unlock(&hotkeyLock);
    return result;
}

/* ---- mouse pointer: moved on the X display ---- */

typedef void *(*XOpenDisplayFn)(const char *);
typedef int (*XCloseDisplayFn)(void *);
typedef unsigned long (*XDefaultRootWindowFn)(void *);
typedef int (*XWarpPointerFn)(void *, unsigned long, unsigned long, int, int, unsigned int, unsigned int, int, int);
typedef int (*XFlushFn)(void *);

EXPORT BOOL SetCursorPos(int x, int y)
{
    void *x11 = dlopen("libX11.so.6", RTLD_LAZY);
    if (x11 == NULL) return 0;
    XOpenDisplayFn openDisplay = (XOpenDisplayFn)dlsym(x11, "XOpenDisplay");
    XCloseDisplayFn closeDisplay = (XCloseDisplayFn)dlsym(x11, "XCloseDisplay");
    XDefaultRootWindowFn defaultRootWindow = (XDefaultRootWindowFn)dlsym(x11, "XDefaultRootWindow");
    XWarpPointerFn warpPointer = (XWarpPointerFn)dlsym(x11, "XWarpPointer");
    XFlushFn flush = (XFlushFn)dlsym(x11, "XFlush");
    BOOL result = 0;
    if (openDisplay && closeDisplay && defaultRootWindow && warpPointer && flush)
    {
        void *display = openDisplay(NULL);
        if (display != NULL)
        {
            warpPointer(display, 0, defaultRootWindow(display), 0, 0, 0, 0, x, y);
            flush(display);
            closeDisplay(display);
            result = 1;
        }
    }
    dlclose(x11);
    return result;
}

/* ---- winspool.drv ---- */

EXPORT BOOL SetDefaultPrinter(const char *pszPrinter)
{
    if (pszPrinter == NULL || pszPrinter[0] == 0)
        return unsetenv("PRINTER") == 0;
    return setenv("PRINTER", pszPrinter, 1) == 0;
}


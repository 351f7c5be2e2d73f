/*
 * Stand-in for user32.dll and winspool.drv, which do not exist on Linux (Mono maps neither).
 * Exports the functions the program's NativeMethods (Adressen/src/cls/NativeMethods.cs), LibreHelper
 * (LibreHelper/src/Program.cs) and the Termine form (src/WindowsApplication1/Form2.vb) declare, answering as a
 * Windows desktop would on which no other program but the stand-in office has a window:
 *   - EnumWindows enumerates nothing but, while the office of the UNO stand-in (stubs/Uno) has a document open,
 *     its Writer window (title and visibility; SetForegroundWindow finds it); window text, class name,
 *     visibility and owner process of any other handle are empty / FALSE / 0; GetActiveWindow gives NULL;
 *     SendMessage answers 0; SetWindowPos and ShowWindow find no such window (FALSE / "was hidden").
 *   - RegisterHotKey / UnregisterHotKey keep a real table: a key combination can be held by one (window, id)
 *     at a time, a second registration of it fails, unregistering an unknown (window, id) fails. On $DISPLAY
 *     the key is grabbed on the root window (refused when another client holds it), and each press is posted
 *     to the window as WM_HOTKEY (see "hot keys" below).
 *   - SetCursorPos moves the X pointer of $DISPLAY (libX11 loaded at run time); FALSE without a display.
 *   - SetDefaultPrinter (winspool.drv) sets the process's PRINTER variable, which CUPS takes as the default
 *     printer of this process.
 * Built by stubs/native/native.targets with gcc into the output folder as libuser32stub.so; the program's
 * App.config maps user32.dll and winspool.drv to it (<dllmap>).
 */
#include <X11/Xlib.h>
#include <X11/keysym.h>
#include <dlfcn.h>
#include <poll.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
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

/* ---- the office of the UNO stand-in (stubs/Uno): its Writer window ----
 * While that office has a document open (the JSON file named by ADRESSEN_UNO_STANDIN, else UnoStandIn.json in
 * the temp folder, exists), the desktop shows one window: handle "WindowHandle" (1 when 0), visible, titled
 * "<Title> – LibreOffice Writer" as LibreOffice titles it. */

#define TITLE_CAPACITY 512

/* Reads the window from the stand-in's file; returns its handle, or 0 when no document is open. */
static HWND office_window(WCHAR *title, int capacity)
{
    const char *path = getenv("ADRESSEN_UNO_STANDIN");
    char fallback[1024];
    if (path == NULL || path[0] == 0)
    {
        const char *tmp = getenv("TMPDIR");
        if (tmp == NULL || tmp[0] == 0) tmp = "/tmp";
        size_t length = strlen(tmp);
        snprintf(fallback, sizeof fallback, "%s%sUnoStandIn.json", tmp, tmp[length - 1] == '/' ? "" : "/");
        path = fallback;
    }
    FILE *file = fopen(path, "rb");
    if (file == NULL) return 0;
    char *json = malloc(65536);
    if (json == NULL) { fclose(file); return 0; }
    size_t size = fread(json, 1, 65535, file);
    fclose(file);
    json[size] = 0;

    long long handle = 0;
    const char *field = strstr(json, "\"WindowHandle\"");
    if (field != NULL && (field = strchr(field, ':')) != NULL) handle = strtoll(field + 1, NULL, 10);

    /* The title: a JSON string in UTF-8 (escapes \" \\ \/ \uXXXX), written as UTF-16. */
    static const char suffix[] = " \xE2\x80\x93 LibreOffice Writer";
    int n = 0;
    const char *c = strstr(json, "\"Title\"");
    if (c != NULL && (c = strchr(c + 7, '"')) != NULL)
    {
        for (c++; *c != 0 && *c != '"' && n < capacity - (int)sizeof suffix; n++)
        {
            unsigned int code = (unsigned char)*c++;
            if (code == '\\')
            {
                char escaped = *c++;
                if (escaped == 'u')
                {
                    char hex[5] = { c[0], c[1], c[2], c[3], 0 };
                    code = (unsigned int)strtoul(hex, NULL, 16);
                    c += 4;
                }
                else code = escaped == 'n' ? '\n' : escaped == 't' ? '\t' : (unsigned char)escaped;
            }
            else if (code >= 0xE0) { code = ((code & 0x0F) << 12) | ((c[0] & 0x3F) << 6) | (c[1] & 0x3F); c += 2; }
            else if (code >= 0xC0) { code = ((code & 0x1F) << 6) | (c[0] & 0x3F); c += 1; }
            title[n] = (WCHAR)code;
        }
    }
    free(json);
    /* The suffix is ASCII but for the en dash. */
    for (const char *s = suffix; *s != 0; s++)
    {
        if ((unsigned char)*s == 0xE2) { title[n++] = 0x2013; s += 2; }
        else title[n++] = (WCHAR)*s;
    }
    title[n] = 0;
    return handle != 0 ? (HWND)handle : 1;
}

static int office_title(HWND hWnd, WCHAR *title)
{
    if (hWnd == 0 || office_window(title, TITLE_CAPACITY) != hWnd) return -1;
    int n = 0;
    while (title[n] != 0) n++;
    return n;
}

/* ---- windows: no window of another program exists but the office's ---- */

EXPORT LRESULT SendMessageW(HWND hWnd, unsigned int msg, WPARAM wParam, LPARAM lParam)
{
    (void)hWnd; (void)msg; (void)wParam; (void)lParam;
    return 0;
}

EXPORT BOOL SetForegroundWindow(HWND hWnd)
{
    WCHAR title[TITLE_CAPACITY];
    return office_title(hWnd, title) >= 0;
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
    WCHAR title[TITLE_CAPACITY];
    HWND office = office_window(title, TITLE_CAPACITY);
    if (office != 0) lpEnumFunc(office, lParam);
    return 1;
}

EXPORT BOOL IsWindowVisible(HWND hWnd)
{
    WCHAR title[TITLE_CAPACITY];
    return office_title(hWnd, title) >= 0;
}

EXPORT int GetWindowTextLengthW(HWND hWnd)
{
    WCHAR title[TITLE_CAPACITY];
    int length = office_title(hWnd, title);
    return length < 0 ? 0 : length;
}

EXPORT int GetWindowTextW(HWND hWnd, WCHAR *lpString, int nMaxCount)
{
    WCHAR title[TITLE_CAPACITY];
    int length = office_title(hWnd, title);
    if (lpString == NULL || nMaxCount <= 0) return 0;
    if (length < 0) length = 0;
    if (length > nMaxCount - 1) length = nMaxCount - 1;
    memcpy(lpString, title, (size_t)length * sizeof(WCHAR));
    lpString[length] = 0;
    return length;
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

/* ---- hot keys: a real table, so a key combination is held once ----
 * With an X display (libX11 loaded at run time), a registration grabs its key on the root window through a
 * connection of the stand-in's own, and a reader thread posts each press to the registered window as Mono's
 * X11 driver takes a posted message: a ClientMessage of type _SWF_PostMessageAtom with data.l[] = hwnd, msg,
 * wParam, lParam (the hwnd a Mono control gives out is its X window). */

#define MAX_HOTKEYS 64
#define WM_HOTKEY 0x0312

struct hotkey
{
    HWND hWnd;
    int id;
    unsigned int modifiers;
    unsigned int vk;
    KeyCode keycode;
    unsigned int mask;
};

static struct hotkey hotkeys[MAX_HOTKEYS];
static int hotkeyCount;
static pthread_mutex_t hotkeyLock = PTHREAD_MUTEX_INITIALIZER;

/* MOD_NOREPEAT (0x4000) does not change which key combination is meant. */
#define MODIFIER_MASK 0x000F

#define X11_FUNCTIONS(F) F(XOpenDisplay) F(XDefaultRootWindow) F(XKeysymToKeycode) F(XGrabKey) F(XUngrabKey) \
    F(XSync) F(XSetErrorHandler) F(XPending) F(XNextEvent) F(XInternAtom) F(XSendEvent) F(XFlush) F(XConnectionNumber)
#define X11_POINTER(name) static __typeof__(name) *x##name;
X11_FUNCTIONS(X11_POINTER)

static Display *hotkeyDisplay;
static Atom postMessageAtom;
static XErrorHandler previousErrorHandler;
static int grabRefused;

/* The grab variants: with NumLock (Mod2) and CapsLock on, the same keys arrive with these added. */
static const unsigned int lockMasks[] = { 0, LockMask, Mod2Mask, LockMask | Mod2Mask };

static int grab_error(Display *display, XErrorEvent *error)
{
    if (display != hotkeyDisplay) return previousErrorHandler(display, error);
    if (error->error_code == BadAccess) grabRefused = 1;
    return 0;
}

static void *hotkey_reader(void *unused)
{
    (void)unused;
    struct pollfd connection = { xXConnectionNumber(hotkeyDisplay), POLLIN, 0 };
    for (;;)
    {
        pthread_mutex_lock(&hotkeyLock);
        while (xXPending(hotkeyDisplay))
        {
            XEvent event;
            xXNextEvent(hotkeyDisplay, &event);
            unsigned int mask = event.xkey.state & (ShiftMask | ControlMask | Mod1Mask | Mod4Mask);
            for (int i = 0; event.type == KeyPress && i < hotkeyCount; i++)
            {
                if (hotkeys[i].keycode != event.xkey.keycode || hotkeys[i].mask != mask) continue;
                XEvent message = { .xclient = { .type = ClientMessage, .window = (Window)hotkeys[i].hWnd,
                                                .message_type = postMessageAtom, .format = 32 } };
                message.xclient.data.l[0] = (long)hotkeys[i].hWnd;
                message.xclient.data.l[1] = WM_HOTKEY;
                message.xclient.data.l[2] = hotkeys[i].id;
                message.xclient.data.l[3] = (long)(hotkeys[i].modifiers | hotkeys[i].vk << 16);
                xXSendEvent(hotkeyDisplay, (Window)hotkeys[i].hWnd, False, 0, &message);
            }
            xXFlush(hotkeyDisplay);
        }
        pthread_mutex_unlock(&hotkeyLock);
        /* A grab or ungrab may have read a press into the queue: look again at least every 100 ms. */
        poll(&connection, 1, 100);
    }
    return NULL;
}

/* Opens the stand-in's connection and starts the reader once; FALSE without libX11 or a display. */
static BOOL hotkey_display(void)
{
    if (hotkeyDisplay != NULL) return 1;
    void *x11 = dlopen("libX11.so.6", RTLD_LAZY);
    if (x11 == NULL) return 0;
#define X11_LOAD(name) if ((x##name = (__typeof__(name) *)dlsym(x11, #name)) == NULL) return 0;
    X11_FUNCTIONS(X11_LOAD)
    hotkeyDisplay = xXOpenDisplay(NULL);
    if (hotkeyDisplay == NULL) return 0;
    postMessageAtom = xXInternAtom(hotkeyDisplay, "_SWF_PostMessageAtom", False);
    pthread_t reader;
    pthread_create(&reader, NULL, hotkey_reader, NULL);
    pthread_detach(reader);
    return 1;
}

/* The X key of a Windows virtual key: letters, digits, F1-F12; 0 when there is none. */
static KeyCode hotkey_keycode(unsigned int vk)
{
    KeySym keysym = vk >= 'A' && vk <= 'Z' ? XK_a + (vk - 'A')
                  : vk >= '0' && vk <= '9' ? XK_0 + (vk - '0')
                  : vk >= 0x70 && vk <= 0x7B ? XK_F1 + (vk - 0x70) : NoSymbol;
    return keysym == NoSymbol ? 0 : xXKeysymToKeycode(hotkeyDisplay, keysym);
}

/* Grabs (or releases) the key with all lock variants; a grab another client holds is refused (FALSE). */
static BOOL hotkey_grab(struct hotkey *key, BOOL grab)
{
    Window root = xXDefaultRootWindow(hotkeyDisplay);
    grabRefused = 0;
    previousErrorHandler = xXSetErrorHandler(grab_error);
    for (int i = 0; i < 4; i++)
    {
        if (grab) xXGrabKey(hotkeyDisplay, key->keycode, key->mask | lockMasks[i], root, False, GrabModeAsync, GrabModeAsync);
        else xXUngrabKey(hotkeyDisplay, key->keycode, key->mask | lockMasks[i], root);
    }
    xXSync(hotkeyDisplay, False);
    xXSetErrorHandler(previousErrorHandler);
    if (!grabRefused) return 1;
    if (grab) hotkey_grab(key, 0);
    return 0;
}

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
        /* MOD_ALT, MOD_CONTROL, MOD_SHIFT, MOD_WIN */
        hotkeys[hotkeyCount].mask = (fsModifiers & 1 ? Mod1Mask : 0) | (fsModifiers & 2 ? ControlMask : 0)
                                  | (fsModifiers & 4 ? ShiftMask : 0) | (fsModifiers & 8 ? Mod4Mask : 0);
        hotkeys[hotkeyCount].keycode = hotkey_display() ? hotkey_keycode(vk) : 0;
        if (hotkeys[hotkeyCount].keycode == 0 || hotkey_grab(&hotkeys[hotkeyCount], 1))
            hotkeyCount++;
        else
            result = 0;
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
            if (hotkeys[i].keycode != 0)
                hotkey_grab(&hotkeys[i], 0);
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


/*
 * Stand-in for user32.dll (and GetDeviceCaps of gdi32.dll), the Windows calls the program makes
 * through Zenvitor.WinAPI.User32 (005_Zenvitor/src/Zenvitor/AudioRecorder/WinAPI/User32.cs).
 * Mono loads it as libuser32.so beside Zenvitor.exe (gdi32 through a dllmap in its .config).
 * The screen reports 96 DPI (no scaling). Hotkeys are kept in a table: one key combination
 * belongs to one registration, as on Windows, so a second RegisterHotKey for a combination in
 * use fails. It also does the host's part of a hotkey: on its own connection to $DISPLAY it grabs
 * the key (letters, digits, F1-F24; other keys stay in the table only) with its modifiers on the
 * root window (XGrabKey; a key another client holds fails the registration), and a thread waits
 * for the presses. Each one is sent to the registering window as the ClientMessage that Mono's
 * Windows Forms X11 driver (XplatUIX11) posts for PostMessage (type "_SWF_PostMessageAtom",
 * data hwnd, message, wParam, lParam), so the program's WndProc gets WM_HOTKEY from its queue.
 * Without a display nothing is grabbed.
 */
#include <stdint.h>
#include <pthread.h>
#include <X11/Xlib.h>
#include <X11/Xproto.h>
#include <X11/keysym.h>

#define MAX_HOTKEYS 64
#define WM_HOTKEY 0x0312

struct hotkey { void *hwnd; int id; unsigned mods, vk; int used; KeyCode key; };
static struct hotkey table[MAX_HOTKEYS];
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static Display *display;
static Atom post_atom;
static int opened, grab_failed;
static int (*other_errors)(Display *, XErrorEvent *);
/* CapsLock and NumLock (Mod2) don't change a hotkey, so each is grabbed with and without them. */
static const unsigned lock_masks[] = { 0, LockMask, Mod2Mask, LockMask | Mod2Mask };

int SetProcessDPIAware(void) { return 1; }

void *GetDC(void *hwnd) { (void)hwnd; return (void *)(intptr_t)1; }

int ReleaseDC(void *hwnd, void *hdc) { (void)hwnd; return hdc != 0; }

/* 88 = LOGPIXELSX, 90 = LOGPIXELSY; other indexes are not asked for and give 0. */
int GetDeviceCaps(void *hdc, int index)
{
    if (hdc == 0) return 0;
    return (index == 88 || index == 90) ? 96 : 0;
}

/* Errors of this connection are noted (a failed grab) or ignored; the program's go to its handler. */
static int on_error(Display *d, XErrorEvent *e)
{
    if (d != display) return other_errors ? other_errors(d, e) : 0;
    if (e->request_code == X_GrabKey) grab_failed = 1;
    return 0;
}

/* MOD_ALT 1, MOD_CONTROL 2, MOD_SHIFT 4, MOD_WIN 8 as X modifier masks. */
static unsigned x_mods(unsigned mods)
{
    return (mods & 1 ? Mod1Mask : 0) | (mods & 2 ? ControlMask : 0) | (mods & 4 ? ShiftMask : 0) | (mods & 8 ? Mod4Mask : 0);
}

static KeyCode x_key(unsigned vk)
{
    if (vk >= 'A' && vk <= 'Z') return XKeysymToKeycode(display, XK_a + vk - 'A');
    if (vk >= '0' && vk <= '9') return XKeysymToKeycode(display, XK_0 + vk - '0');
    if (vk >= 0x70 && vk <= 0x87) return XKeysymToKeycode(display, XK_F1 + vk - 0x70);
    return 0;
}

static void *wait_for_keys(void *arg)
{
    XEvent ev;
    int i;
    (void)arg;
    for (;;) {
        XNextEvent(display, &ev);
        if (ev.type != KeyPress) continue;
        pthread_mutex_lock(&lock);
        for (i = 0; i < MAX_HOTKEYS; i++) {
            if (!table[i].used || table[i].key != ev.xkey.keycode
                || x_mods(table[i].mods) != (ev.xkey.state & (Mod1Mask | ControlMask | ShiftMask | Mod4Mask))) continue;
            XClientMessageEvent m = { .type = ClientMessage, .window = (Window)table[i].hwnd,
                                      .message_type = post_atom, .format = 32 };
            m.data.l[0] = (long)table[i].hwnd;
            m.data.l[1] = WM_HOTKEY;
            m.data.l[2] = table[i].id;
            m.data.l[3] = (long)(table[i].vk << 16 | (table[i].mods & 0xffff));
            /* Event mask 0: the event goes to the client that created the window, the program. */
            XSendEvent(display, m.window, False, 0, (XEvent *)&m);
            XFlush(display);
        }
        pthread_mutex_unlock(&lock);
    }
    return 0;
}

/* The first registration opens the connection and starts the thread that waits for the keys. */
static void open_display(void)
{
    pthread_t thread;
    opened = 1;
    if (!XInitThreads() || !(display = XOpenDisplay(0))) return;
    post_atom = XInternAtom(display, "_SWF_PostMessageAtom", False);
    other_errors = XSetErrorHandler(on_error);
    if (pthread_create(&thread, 0, wait_for_keys, 0) != 0) { XCloseDisplay(display); display = 0; return; }
    pthread_detach(thread);
}

/* Grabs (grab = 1) or releases a hotkey's key; gives 0 when another client holds it. */
static int grab_key(const struct hotkey *h, int grab)
{
    unsigned i;
    if (!display || !h->key) return 1;
    grab_failed = 0;
    for (i = 0; i < 4; i++) {
        if (grab) XGrabKey(display, h->key, x_mods(h->mods) | lock_masks[i], DefaultRootWindow(display), False, GrabModeAsync, GrabModeAsync);
        else XUngrabKey(display, h->key, x_mods(h->mods) | lock_masks[i], DefaultRootWindow(display));
    }
    XSync(display, False);
    return !grab_failed;
}

int RegisterHotKey(void *hwnd, int id, unsigned mods, unsigned vk)
{
    int i, free_slot = -1, ok = 0;
    pthread_mutex_lock(&lock);
    if (!opened) open_display();
    for (i = 0; i < MAX_HOTKEYS; i++) {
        if (!table[i].used) { if (free_slot < 0) free_slot = i; continue; }
        if (table[i].mods == mods && table[i].vk == vk) { free_slot = -1; break; }
        if (table[i].hwnd == hwnd && table[i].id == id) free_slot = i;
    }
    if (free_slot >= 0) {
        if (table[free_slot].used) grab_key(&table[free_slot], 0);
        table[free_slot] = (struct hotkey){ hwnd, id, mods, vk, 1, display ? x_key(vk) : 0 };
        ok = grab_key(&table[free_slot], 1);
        if (!ok) { grab_key(&table[free_slot], 0); table[free_slot].used = 0; }
    }
    pthread_mutex_unlock(&lock);
    return ok;
}

int UnregisterHotKey(void *hwnd, int id)
{
    int i, ok = 0;
    pthread_mutex_lock(&lock);
    for (i = 0; i < MAX_HOTKEYS && !ok; i++)
        if (table[i].used && table[i].hwnd == hwnd && table[i].id == id) { grab_key(&table[i], 0); table[i].used = 0; ok = 1; }
    pthread_mutex_unlock(&lock);
    return ok;
}

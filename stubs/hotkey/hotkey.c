/* Stand-in for the Windows calls of SafePass's HotKey class: user32's RegisterHotKey and
 * UnregisterHotKey and kernel32's GlobalAddAtomA and GlobalDeleteAtom, on X11. Mono maps user32 and
 * kernel32 to this library (SafePass.exe.config). A registered key is grabbed on the display's root
 * window; a thread with its own connection waits for its presses and posts WM_HOTKEY to the window
 * as a Mono message (a ClientMessage of type _SWF_PostMessageAtom). */
#include <X11/Xlib.h>
#include <X11/keysym.h>
#include <poll.h>
#include <pthread.h>
#include <stdlib.h>
#include <string.h>

#define MOD_ALT 1
#define MOD_CONTROL 2
#define MOD_SHIFT 4
#define WM_HOTKEY 0x312
#define MAX_ATOMS 256
#define MAX_KEYS 64
#define FIRST_ATOM 0xC000

struct hotkey {
    int used;
    long hwnd;
    int id;
    KeyCode code;
    unsigned int mods;
};

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static char *atom_names[MAX_ATOMS];
static int atom_refs[MAX_ATOMS];
static struct hotkey keys[MAX_KEYS];
static Display *dpy;
static int grab_failed;

int GlobalAddAtomA(const char *name)
{
    int i, free_slot = -1;
    if (!name) return 0;
    pthread_mutex_lock(&lock);
    for (i = 0; i < MAX_ATOMS; i++) {
        if (atom_names[i] && strcmp(atom_names[i], name) == 0) {
            atom_refs[i]++;
            pthread_mutex_unlock(&lock);
            return FIRST_ATOM + i;
        }
        if (!atom_names[i] && free_slot < 0) free_slot = i;
    }
    if (free_slot >= 0) {
        atom_names[free_slot] = strdup(name);
        atom_refs[free_slot] = 1;
    }
    pthread_mutex_unlock(&lock);
    return free_slot < 0 ? 0 : FIRST_ATOM + free_slot;
}

/* Returns 0 on success, the atom itself when it was not found. */
int GlobalDeleteAtom(int atom)
{
    int i = atom - FIRST_ATOM;
    if (i < 0 || i >= MAX_ATOMS || !atom_names[i]) return atom;
    pthread_mutex_lock(&lock);
    if (--atom_refs[i] == 0) {
        free(atom_names[i]);
        atom_names[i] = NULL;
    }
    pthread_mutex_unlock(&lock);
    return 0;
}

static KeySym keysym_of(int vk)
{
    if (vk >= 'A' && vk <= 'Z') return XK_a + (vk - 'A');
    if (vk >= '0' && vk <= '9') return XK_0 + (vk - '0');
    if (vk >= 0x70 && vk <= 0x87) return XK_F1 + (vk - 0x70);
    return NoSymbol;
}

static unsigned int x_mods(int mods)
{
    return ((mods & MOD_ALT) ? Mod1Mask : 0) | ((mods & MOD_CONTROL) ? ControlMask : 0) |
           ((mods & MOD_SHIFT) ? ShiftMask : 0);
}

/* Caps Lock and Num Lock must not stop a hotkey, so each key is grabbed with them too. */
static const unsigned int lock_masks[] = {0, LockMask, Mod2Mask, LockMask | Mod2Mask};

static int on_error(Display *d, XErrorEvent *e)
{
    (void)d;
    (void)e;
    grab_failed = 1;
    return 0;
}

static void post_hotkey(const struct hotkey *k)
{
    XEvent ev;
    memset(&ev, 0, sizeof ev);
    ev.xclient.type = ClientMessage;
    ev.xclient.window = (Window)k->hwnd;
    ev.xclient.message_type = XInternAtom(dpy, "_SWF_PostMessageAtom", False);
    ev.xclient.format = 32;
    ev.xclient.data.l[0] = k->hwnd;
    ev.xclient.data.l[1] = WM_HOTKEY;
    ev.xclient.data.l[2] = k->id;
    XSendEvent(dpy, (Window)k->hwnd, False, NoEventMask, &ev);
    XFlush(dpy);
}

static void *listen_keys(void *arg)
{
    struct pollfd pfd;
    XEvent ev;
    int i;
    (void)arg;
    pfd.fd = ConnectionNumber(dpy);
    pfd.events = POLLIN;
    for (;;) {
        poll(&pfd, 1, 100);
        pthread_mutex_lock(&lock);
        while (XPending(dpy)) {
            XNextEvent(dpy, &ev);
            if (ev.type != KeyPress) continue;
            for (i = 0; i < MAX_KEYS; i++) {
                if (keys[i].used && keys[i].code == ev.xkey.keycode &&
                    keys[i].mods == (ev.xkey.state & (ShiftMask | ControlMask | Mod1Mask)))
                    post_hotkey(&keys[i]);
            }
        }
        pthread_mutex_unlock(&lock);
    }
    return NULL;
}

/* Opens the connection and starts the listener once; called with the lock held. */
static int connect_display(void)
{
    pthread_t thread;
    if (dpy) return 1;
    dpy = XOpenDisplay(NULL);
    if (!dpy) return 0;
    XSetErrorHandler(on_error);
    if (pthread_create(&thread, NULL, listen_keys, NULL) != 0) return 0;
    pthread_detach(thread);
    return 1;
}

int RegisterHotKey(long hwnd, int id, unsigned int modifiers, unsigned int vk)
{
    int i, slot = -1, ok = 0;
    unsigned int j;
    KeySym sym = keysym_of((int)vk);
    if (sym == NoSymbol) return 0;
    pthread_mutex_lock(&lock);
    if (connect_display()) {
        KeyCode code = XKeysymToKeycode(dpy, sym);
        unsigned int mods = x_mods((int)modifiers);
        for (i = 0; i < MAX_KEYS; i++) {
            if (keys[i].used && ((keys[i].code == code && keys[i].mods == mods) ||
                                 (keys[i].hwnd == hwnd && keys[i].id == id)))
                slot = -2;
            if (!keys[i].used && slot == -1) slot = i;
        }
        if (slot >= 0 && code) {
            Window root = DefaultRootWindow(dpy);
            grab_failed = 0;
            for (j = 0; j < sizeof lock_masks / sizeof lock_masks[0]; j++)
                XGrabKey(dpy, code, mods | lock_masks[j], root, False, GrabModeAsync, GrabModeAsync);
            XSync(dpy, False);
            if (grab_failed) {
                for (j = 0; j < sizeof lock_masks / sizeof lock_masks[0]; j++)
                    XUngrabKey(dpy, code, mods | lock_masks[j], root);
                XSync(dpy, False);
            } else {
                keys[slot].used = 1;
                keys[slot].hwnd = hwnd;
                keys[slot].id = id;
                keys[slot].code = code;
                keys[slot].mods = mods;
                ok = 1;
            }
        }
    }
    pthread_mutex_unlock(&lock);
    return ok;
}

int UnregisterHotKey(long hwnd, int id)
{
    int i, ok = 0;
    unsigned int j;
    pthread_mutex_lock(&lock);
    for (i = 0; i < MAX_KEYS; i++) {
        if (keys[i].used && keys[i].hwnd == hwnd && keys[i].id == id) {
            for (j = 0; j < sizeof lock_masks / sizeof lock_masks[0]; j++)
                XUngrabKey(dpy, keys[i].code, keys[i].mods | lock_masks[j], DefaultRootWindow(dpy));
            XSync(dpy, False);
            keys[i].used = 0;
            ok = 1;
        }
    }
    pthread_mutex_unlock(&lock);
    return ok;
}

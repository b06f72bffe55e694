/* Stand-in for the Windows user32.dll functions that LorbeTro calls, built into libuser32.so for
   Linux and X11: the pointer, the window under it and its owner's process id (X Resource
   extension), and hotkeys grabbed on the root window and posted to their window as WM_HOTKEY. */
#include <X11/Xlib.h>
#include <X11/extensions/XRes.h>
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>

#define WM_HOTKEY 0x312

typedef struct { int x, y; } POINT;

typedef struct hotkey {
    Window hwnd;
    int id, mods, vk;
    KeyCode code;
    unsigned mask;
    struct hotkey *next;
} hotkey;

static Display *dpy;
static hotkey *hotkeys;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static Display *display(void)
{
    if (!dpy) dpy = XOpenDisplay(NULL);
    return dpy;
}

int SetProcessDPIAware(void)
{
    return 1;
}

int GetCursorPos(POINT *p)
{
    Window root, child;
    int x, y;
    unsigned mask;
    return display() && XQueryPointer(dpy, DefaultRootWindow(dpy), &root, &child, &p->x, &p->y, &x, &y, &mask);
}

/* The deepest mapped window at the point, the root where there is no other. */
void *WindowFromPoint(POINT p)
{
    Window root, w, child;
    int x, y;
    if (!display()) return NULL;
    root = w = DefaultRootWindow(dpy);
    while (XTranslateCoordinates(dpy, root, w, p.x, p.y, &x, &y, &child) && child != None) w = child;
    return (void *)w;
}

/* The process id of the X client that owns the window; the process's id stands for its thread's. */
int GetWindowThreadProcessId(void *hwnd, int *pid)
{
    XResClientIdSpec spec = { (XID)hwnd, XRES_CLIENT_ID_PID_MASK };
    XResClientIdValue *ids;
    long n, i;
    *pid = 0;
    if (display() && XResQueryClientIds(dpy, 1, &spec, &n, &ids) == Success) {
        for (i = 0; i < n; i++)
            if (XResGetClientIdType(&ids[i]) == XRES_CLIENT_ID_PID) *pid = XResGetClientPid(&ids[i]);
        XResClientIdsDestroy(n, ids);
    }
    return *pid;
}

/* Posts WM_HOTKEY to the window of each hotkey pressed, as the ClientMessage that Mono's X11
   driver takes for a posted message. */
static void *listen(void *unused)
{
    XEvent e, m = { .xclient = { .type = ClientMessage, .format = 32 } };
    hotkey *h;
    m.xclient.message_type = XInternAtom(dpy, "_SWF_PostMessageAtom", False);
    for (;;) {
        XNextEvent(dpy, &e);
        if (e.type != KeyPress) continue;
        pthread_mutex_lock(&lock);
        for (h = hotkeys; h; h = h->next) {
            if (h->code != e.xkey.keycode || h->mask != (e.xkey.state & (ShiftMask | ControlMask | Mod1Mask | Mod4Mask))) continue;
            m.xclient.window = h->hwnd;
            m.xclient.data.l[0] = h->hwnd;
            m.xclient.data.l[1] = WM_HOTKEY;
            m.xclient.data.l[2] = h->id;
            m.xclient.data.l[3] = h->mods | h->vk << 16;
            XSendEvent(dpy, h->hwnd, False, 0, &m);
        }
        XFlush(dpy);
        pthread_mutex_unlock(&lock);
    }
    return NULL;
}

int RegisterHotKey(void *hwnd, int id, int mods, int vk)
{
    static pthread_t thread;
    hotkey *h;
    if (!display()) return 0;
    h = calloc(1, sizeof *h);
    h->hwnd = (Window)hwnd;
    h->id = id;
    h->mods = mods;
    h->vk = vk;
    h->code = XKeysymToKeycode(dpy, vk);
    h->mask = (mods & 1 ? Mod1Mask : 0) | (mods & 2 ? ControlMask : 0) | (mods & 4 ? ShiftMask : 0) | (mods & 8 ? Mod4Mask : 0);
    pthread_mutex_lock(&lock);
    XGrabKey(dpy, h->code, h->mask, DefaultRootWindow(dpy), False, GrabModeAsync, GrabModeAsync);
    XFlush(dpy);
    h->next = hotkeys;
    hotkeys = h;
    if (!thread) pthread_create(&thread, NULL, listen, NULL);
    pthread_mutex_unlock(&lock);
    return 1;
}

int UnregisterHotKey(void *hwnd, int id)
{
    hotkey **p, *h;
    pthread_mutex_lock(&lock);
    for (p = &hotkeys; (h = *p) && !(h->hwnd == (Window)hwnd && h->id == id); p = &h->next);
    if (h) {
        XUngrabKey(dpy, h->code, h->mask, DefaultRootWindow(dpy));
        XFlush(dpy);
        *p = h->next;
        free(h);
    }
    pthread_mutex_unlock(&lock);
    return h != NULL;
}

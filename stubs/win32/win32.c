/* STAND-IN for the Windows DLLs (user32, dwmapi) that the Projector and op4 call, over Xlib on the
 * X display. Windows are X windows and top-level windows are the root's children. Only the
 * functions that the code calls are here. PostMessage sends a _SWF_PostMessageAtom client message,
 * which Mono's X11 driver hands to the form's WndProc. */
#include <X11/Xlib.h>
#include <X11/Xatom.h>
#include <X11/Xutil.h>
#include <X11/cursorfont.h>
#include <pthread.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define GWL_STYLE -16
#define WS_VISIBLE 0x10000000L
#define WS_CAPTION 0x00C00000L
#define GW_HWNDNEXT 2
#define SW_MINIMIZE 6
#define SW_RESTORE 9
#define WM_MOUSEMOVE 0x200
#define WM_LBUTTONUP 0x202
#define SPI_GETSCREENSAVEACTIVE 16
#define SPI_SETSCREENSAVEACTIVE 17

typedef struct { int x, y; } POINT;
typedef struct { int left, top, right, bottom; } RECT;
typedef struct { int length, flags, showCmd; POINT minPosition, maxPosition; RECT normalPosition; } WINDOWPLACEMENT;
typedef int (*EnumProc)(Window hwnd, void *lParam);

static Display *dpy;
static int failed;

static int ignoreError(Display *d, XErrorEvent *e) { failed = 1; return 0; }

/* Each call opens the display once, and X errors (a window that is gone) are noted, not fatal. */
static Display *display(void) {
    if (!dpy) dpy = XOpenDisplay(NULL);
    return dpy;
}

static int (*previousHandler)(Display *, XErrorEvent *);
static void begin(void) { failed = 0; previousHandler = XSetErrorHandler(ignoreError); }
static long end(long result) { XSync(dpy, False); XSetErrorHandler(previousHandler); return failed ? 0 : result; }

static Window parentOf(Display *d, Window w, Window *root) {
    Window parent = 0, *children = NULL; unsigned int n;
    if (!XQueryTree(d, w, root, &parent, &children, &n)) return 0;
    if (children) XFree(children);
    return parent;
}

/* The top-level window (a child of the root) that holds w. */
static Window topLevel(Display *d, Window w) {
    Window root, parent;
    while (w && (parent = parentOf(d, w, &root)) && parent != root) w = parent;
    return w;
}

/* As GetWindowText does, the title and one NUL are written and the rest of buf is left alone. */
static int nameOf(Display *d, Window w, char *buf, int max) {
    char *name = NULL;
    int n = 0;
    if (max > 0 && XFetchName(d, w, &name) && name) {
        n = strlen(name);
        if (n > max - 1) n = max - 1;
        memcpy(buf, name, n); buf[n] = 0;
        XFree(name);
    }
    return n;
}

/* A form's client window has no title of its own: it takes its top-level parent's. */
static int titleOf(Display *d, Window w, char *buf, int max) {
    Window root, parent;
    int n = nameOf(d, w, buf, max);
    if (!n && (parent = parentOf(d, w, &root)) && parent != root && parentOf(d, parent, &root) == root)
        n = nameOf(d, parent, buf, max);
    return n;
}

static long wmState(Display *d, Window w) {
    Atom type; int format; unsigned long n, after; unsigned char *data = NULL; long state = 0;
    Atom WM_STATE = XInternAtom(d, "WM_STATE", False);
    if (XGetWindowProperty(d, w, WM_STATE, 0, 2, False, WM_STATE, &type, &format, &n, &after, &data) == Success && data) {
        if (n) state = ((long *)data)[0];
        XFree(data);
    }
    return state;
}

static void setWmState(Display *d, Window w, long state) {
    long data[2] = { state, None };
    Atom WM_STATE = XInternAtom(d, "WM_STATE", False);
    XChangeProperty(d, w, WM_STATE, WM_STATE, 32, PropModeReplace, (unsigned char *)data, 2);
}

static int rectOf(Display *d, Window w, RECT *r) {
    XWindowAttributes a; Window child; int x, y;
    if (!XGetWindowAttributes(d, w, &a)) return 0;
    XTranslateCoordinates(d, w, a.root, 0, 0, &x, &y, &child);
    r->left = x; r->top = y; r->right = x + a.width; r->bottom = y + a.height;
    return 1;
}

static long post(Display *d, Window w, long msg, long wParam, long lParam) {
    XEvent e;
    Window root, *children = NULL; unsigned int n;
    Window target = w;
    char title[256];
    /* A titled top-level passes the message on to its client window. */
    if (parentOf(d, w, &root) == root && nameOf(d, w, title, sizeof title) &&
        XQueryTree(d, w, &root, &root, &children, &n) && n) target = children[0];
    if (children) XFree(children);
    memset(&e, 0, sizeof e);
    e.xclient.type = ClientMessage;
    e.xclient.window = target;
    e.xclient.message_type = XInternAtom(d, "_SWF_PostMessageAtom", False);
    e.xclient.format = 32;
    e.xclient.data.l[0] = target; e.xclient.data.l[1] = msg;
    e.xclient.data.l[2] = wParam; e.xclient.data.l[3] = lParam;
    return XSendEvent(d, target, False, NoEventMask, &e) ? 1 : 0;
}

/* As on Windows, a NULL title matches any window; the class is not looked at. */
long FindWindowA(const char *className, const char *title) {
    Display *d = display(); Window root, parent, *children = NULL, found = 0; unsigned int n, i;
    char name[256];
    begin();
    if (XQueryTree(d, DefaultRootWindow(d), &root, &parent, &children, &n))
        for (i = n; i-- > 0 && !found;)
            if (!title || (nameOf(d, children[i], name, sizeof name) && !strcmp(name, title))) found = children[i];
    if (children) XFree(children);
    return end(found);
}

long EnumDesktopWindows(void *desktop, EnumProc proc, void *lParam) {
    Display *d = display(); Window root, parent, *children = NULL; unsigned int n, i;
    begin();
    XQueryTree(d, DefaultRootWindow(d), &root, &parent, &children, &n);
    end(0);
    /* Top first, as Windows lists them. */
    for (i = n; i-- > 0;) if (!proc(children[i], lParam)) break;
    if (children) XFree(children);
    return 1;
}

long GetWindowTextA(Window w, char *buf, int max) {
    long n;
    begin();
    n = titleOf(display(), w, buf, max);
    return end(n);
}

long GetWindowLong(Window w, int index) {
    Display *d = display(); XWindowAttributes a; char name[256]; long style = 0;
    begin();
    if (index == GWL_STYLE && XGetWindowAttributes(d, w, &a)) {
        if (a.map_state == IsViewable) style |= WS_VISIBLE;
        if (titleOf(d, w, name, sizeof name)) style |= WS_CAPTION;
    }
    return end(style);
}

long GetWindowRect(Window w, RECT *r) {
    long ok;
    begin();
    ok = rectOf(display(), w, r);
    return end(ok);
}

long GetWindowPlacement(Window w, WINDOWPLACEMENT *wp) {
    Display *d = display(); long ok;
    begin();
    ok = rectOf(d, w, &wp->normalPosition);
    wp->showCmd = wmState(d, topLevel(d, w)) == IconicState ? 2 : 1;
    return end(ok);
}

long IsIconic(Window w) {
    Display *d = display(); long iconic;
    begin();
    iconic = wmState(d, topLevel(d, w)) == IconicState;
    return end(iconic);
}

long IsChild(Window parent, Window w) {
    Display *d = display(); Window root; long found = 0;
    begin();
    while (w && !found && (w = parentOf(d, w, &root)) && w != root) found = (w == parent);
    return end(found);
}

long GetParent(Window w) {
    Display *d = display(); Window root, parent;
    begin();
    parent = parentOf(d, w, &root);
    return end(parent == root ? 0 : parent);
}

/* The sibling just below w in the stacking order, or 0 at the bottom. */
long GetWindow(Window w, int cmd) {
    Display *d = display(); Window root, parent = 0, *children = NULL, next = 0; unsigned int n, i;
    begin();
    if (cmd == GW_HWNDNEXT && (parent = parentOf(d, w, &root)) && XQueryTree(d, parent, &root, &parent, &children, &n))
        for (i = 1; i < n; i++) if (children[i] == w) next = children[i - 1];
    if (children) XFree(children);
    return end(next);
}

long WindowFromPoint(POINT pt) {
    Display *d = display(); Window root = DefaultRootWindow(d), w = root, child = 0; int x, y;
    begin();
    while (XTranslateCoordinates(d, root, w, pt.x, pt.y, &x, &y, &child) && child) w = child;
    return end(w == root ? 0 : w);
}

long GetCursorPos(POINT *pt) {
    Display *d = display(); Window root, child; int wx, wy; unsigned int mask; long ok;
    begin();
    ok = XQueryPointer(d, DefaultRootWindow(d), &root, &child, &pt->x, &pt->y, &wx, &wy, &mask);
    return end(ok);
}

long GetWindowThreadProcessId(Window w, int *pid) {
    Display *d = display(); Atom type; int format; unsigned long n, after; unsigned char *data = NULL; long id = 0;
    begin();
    if (XGetWindowProperty(d, topLevel(d, w), XInternAtom(d, "_NET_WM_PID", False), 0, 1, False, XA_CARDINAL,
                           &type, &format, &n, &after, &data) == Success && data) {
        if (n) id = ((long *)data)[0];
        XFree(data);
    }
    if (pid) *pid = id;
    return end(id);
}

long AttachThreadInput(int idAttach, int idAttachTo, int attach) { return 1; }

long DwmEnableComposition(int enable) { return 0; }

long SetForegroundWindow(Window w) {
    Display *d = display(); Window top;
    begin();
    top = topLevel(d, w);
    XRaiseWindow(d, top);
    XSetInputFocus(d, top, RevertToParent, CurrentTime);
    return end(1);
}

/* The top-level window that holds the input focus. Where the focus follows the pointer (PointerRoot,
 * as on a bare Xvfb), the top-level window under the pointer; 0 where there is none. */
long GetForegroundWindow(void) {
    Display *d = display(); Window focus = 0, root, child = 0; int revert, x, y, wx, wy; unsigned int mask;
    begin();
    XGetInputFocus(d, &focus, &revert);
    if (focus == PointerRoot) focus = XQueryPointer(d, DefaultRootWindow(d), &root, &child, &x, &y, &wx, &wy, &mask) ? child : 0;
    return end(focus && focus != DefaultRootWindow(d) ? topLevel(d, focus) : 0);
}

/* Without a window manager this acts as one: minimise unmaps and marks iconic, restore maps back. */
long ShowWindow(Window w, long cmd) {
    Display *d = display(); Window top; XWindowAttributes a; long wasVisible = 0;
    begin();
    top = topLevel(d, w);
    if (XGetWindowAttributes(d, top, &a)) wasVisible = a.map_state == IsViewable;
    if (cmd == SW_MINIMIZE) {
        setWmState(d, top, IconicState);
        XUnmapWindow(d, top);
    } else if (cmd) {
        setWmState(d, top, NormalState);
        XMapRaised(d, top);
    }
    return end(wasVisible);
}

long PostMessageA(Window w, int msg, long wParam, long lParam) {
    long ok;
    begin();
    ok = post(display(), w, msg, wParam, lParam);
    return end(ok);
}

long LoadCursorFromFileA(const char *path) {
    char unixPath[1024]; char *p; long cursor;
    strncpy(unixPath, path, sizeof unixPath - 1); unixPath[sizeof unixPath - 1] = 0;
    for (p = unixPath; *p; p++) if (*p == '\\') *p = '/';
    if (access(unixPath, R_OK)) return 0;
    begin();
    cursor = XCreateFontCursor(display(), XC_crosshair);
    return end(cursor);
}

/* Capture: a thread on its own connection watches the pointer and posts what Windows would send. */
static volatile Window captureWindow;
static pthread_t captureThread;
static Cursor currentCursor;

static void *watchPointer(void *arg) {
    Display *d = XOpenDisplay(NULL);
    Window root, child, w; int x, y, wx, wy, lastX = -1, lastY = -1; unsigned int mask, lastMask = 0;
    XQueryPointer(d, DefaultRootWindow(d), &root, &child, &lastX, &lastY, &wx, &wy, &lastMask);
    while ((w = captureWindow)) {
        XQueryPointer(d, DefaultRootWindow(d), &root, &child, &x, &y, &wx, &wy, &mask);
        if (x != lastX || y != lastY) post(d, w, WM_MOUSEMOVE, 0, (y << 16) | (x & 0xffff));
        if ((lastMask & Button1Mask) && !(mask & Button1Mask)) post(d, w, WM_LBUTTONUP, 0, (y << 16) | (x & 0xffff));
        XFlush(d);
        lastX = x; lastY = y; lastMask = mask;
        usleep(20000);
    }
    XCloseDisplay(d);
    return NULL;
}

long ReleaseCapture(void) {
    Window w = captureWindow;
    captureWindow = 0;
    if (w) pthread_join(captureThread, NULL);
    return 1;
}

long SetCapture(Window w) {
    Window previous = captureWindow;
    if (previous) ReleaseCapture();
    captureWindow = w;
    if (w) pthread_create(&captureThread, NULL, watchPointer, NULL);
    return previous;
}

long SetCursor(long cursor) {
    Display *d = display(); long previous = currentCursor;
    begin();
    currentCursor = cursor;
    if (captureWindow) XDefineCursor(d, topLevel(d, captureWindow), cursor);
    end(0);
    return previous;
}

/* The screensaver flag is the X server's screensaver timeout: 0 is off. */
static int savedTimeout = 600;

long SystemParametersInfoA(int action, int uParam, int *pvParam, int winIni) {
    Display *d = display(); int timeout, interval, blanking, exposures;
    begin();
    XGetScreenSaver(d, &timeout, &interval, &blanking, &exposures);
    if (action == SPI_GETSCREENSAVEACTIVE) {
        *pvParam = timeout > 0;
    } else if (action == SPI_SETSCREENSAVEACTIVE) {
        if (timeout > 0) savedTimeout = timeout;
        XSetScreenSaver(d, uParam ? savedTimeout : 0, interval, blanking, exposures);
    }
    return end(1);
}

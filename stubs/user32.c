/*
 * Stand-in for Windows' user32.dll, built as libuser32.so beside the program's exe so that its
 * `Lib "user32"` Declares bind here under Mono. It exports only the calls the program declares and
 * does their work on the X display: a window handle is an X window id.
 * Build: gcc -shared -fPIC -o libuser32.so user32.c -lX11 -lXtst
 */
#include <X11/Xlib.h>
#include <X11/Xatom.h>
#include <X11/Xutil.h>
#include <X11/extensions/XTest.h>
#include <string.h>

typedef struct { int left, top, right, bottom; } RECT;
typedef int (*EnumWindowsProc)(Window hwnd, void *lParam);

static Display *dpy;

static Display *display(void)
{
    if (!dpy) dpy = XOpenDisplay(NULL);
    return dpy;
}

/* The child of the root that holds w: the top-level window that the window manager stacks. */
static Window toplevel(Window w)
{
    Window root, parent, *children;
    unsigned int n;
    while (XQueryTree(display(), w, &root, &parent, &children, &n)) {
        if (children) XFree(children);
        if (parent == root || parent == None) break;
        w = parent;
    }
    return w;
}

static int raiseWindow(Window w)
{
    if (!display()) return 0;
    XRaiseWindow(dpy, toplevel(w));
    XFlush(dpy);
    return 1;
}

int SetWindowPos(Window hwnd, void *after, int x, int y, int cx, int cy, unsigned int flags)
{
    return raiseWindow(hwnd);
}

int SetForegroundWindow(Window hwnd)
{
    return raiseWindow(hwnd);
}

int SetCursorPos(int x, int y)
{
    if (!display()) return 0;
    XTestFakeMotionEvent(dpy, -1, x, y, CurrentTime);
    XFlush(dpy);
    return 1;
}

/* Flags as on Windows: 2/4 left down/up, 8/16 right down/up. */
void mouse_event(unsigned int flags, int dx, int dy, unsigned int data, void *extra)
{
    if (!display()) return;
    if (flags & 2) XTestFakeButtonEvent(dpy, 1, True, CurrentTime);
    if (flags & 4) XTestFakeButtonEvent(dpy, 1, False, CurrentTime);
    if (flags & 8) XTestFakeButtonEvent(dpy, 3, True, CurrentTime);
    if (flags & 16) XTestFakeButtonEvent(dpy, 3, False, CurrentTime);
    XFlush(dpy);
}

int EnumWindows(EnumWindowsProc proc, void *lParam)
{
    Window root, parent, *children;
    unsigned int n, i;
    int go = 1;
    if (!display() || !XQueryTree(dpy, DefaultRootWindow(dpy), &root, &parent, &children, &n))
        return 0;
    for (i = 0; i < n && go; i++) go = proc(children[i], lParam);
    if (children) XFree(children);
    return 1;
}

static int copy(char *to, int max, const char *from)
{
    if (max <= 0) return 0;
    strncpy(to, from ? from : "", max - 1);
    to[max - 1] = 0;
    return (int)strlen(to);
}

int GetWindowText(Window hwnd, char *text, int max)
{
    char *name = NULL;
    int n;
    if (!display()) return copy(text, max, "");
    XFetchName(dpy, hwnd, &name);
    n = copy(text, max, name);
    if (name) XFree(name);
    return n;
}

int GetClassName(Window hwnd, char *text, int max)
{
    XClassHint hint = { NULL, NULL };
    int n;
    if (!display()) return copy(text, max, "");
    XGetClassHint(dpy, hwnd, &hint);
    n = copy(text, max, hint.res_class);
    if (hint.res_name) XFree(hint.res_name);
    if (hint.res_class) XFree(hint.res_class);
    return n;
}

/* The pid comes from _NET_WM_PID where the window carries it, else 0. No thread id is known. */
int GetWindowThreadProcessId(Window hwnd, int *pid)
{
    Atom type;
    int format;
    unsigned long count, after;
    unsigned char *data = NULL;
    if (pid) *pid = 0;
    if (!display()) return 0;
    if (XGetWindowProperty(dpy, hwnd, XInternAtom(dpy, "_NET_WM_PID", False), 0, 1, False,
                           XA_CARDINAL, &type, &format, &count, &after, &data) == Success
        && data && count == 1 && pid)
        *pid = (int)*(unsigned long *)data;
    if (data) XFree(data);
    return 0;
}

int GetWindowRect(Window hwnd, RECT *rect)
{
    XWindowAttributes attr;
    Window child;
    int x, y;
    if (!display() || !XGetWindowAttributes(dpy, hwnd, &attr)) return 0;
    XTranslateCoordinates(dpy, hwnd, attr.root, 0, 0, &x, &y, &child);
    rect->left = x;
    rect->top = y;
    rect->right = x + attr.width;
    rect->bottom = y + attr.height;
    return 1;
}

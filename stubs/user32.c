/* Stand-in for the Windows DLL user32.dll on X (Xlib), built into libuser32.so: the four calls
   that Form1 declares, for running the program under Mono where Windows is not to be had. */
#include <X11/Xlib.h>
#include <X11/Xatom.h>

static Display *display(void)
{
    static Display *d;
    if (!d)
        d = XOpenDisplay(NULL);
    return d;
}

/* The X window that holds the input focus now, or 0. A Mono form takes the focus on its
   top-level window, while its Handle names the one window that this holds: that one is named. */
void *GetForegroundWindow(void)
{
    Display *d = display();
    Window w = None, root, parent, *children = NULL;
    unsigned int count = 0;
    int revert;
    if (d)
        XGetInputFocus(d, &w, &revert);
    if (w == PointerRoot)
        return NULL;
    if (w != None && XQueryTree(d, w, &root, &parent, &children, &count) && count == 1)
        w = children[0];
    if (children)
        XFree(children);
    return (void *)w;
}

/* Raises the top-level window that holds hWnd and gives it the input focus; nonzero on success. */
int SetForegroundWindow(void *hWnd)
{
    Display *d = display();
    Window w = (Window)hWnd, root, parent, *children;
    unsigned int count;
    if (!d || !w)
        return 0;
    while (XQueryTree(d, w, &root, &parent, &children, &count)) {
        if (children)
            XFree(children);
        if (parent == root)
            break;
        w = parent;
    }
    XRaiseWindow(d, w);
    XSetInputFocus(d, w, RevertToParent, CurrentTime);
    XSync(d, False);
    return 1;
}

/* X has no threads to name: the process that owns the window, where it says so, else 0. */
int GetWindowThreadProcessId(void *hWnd, int *lpdwProcessId)
{
    Display *d = display();
    int pid = 0;
    Atom type;
    int format;
    unsigned long count, rest;
    unsigned char *data = NULL;
    if (d && hWnd && XGetWindowProperty(d, (Window)hWnd, XInternAtom(d, "_NET_WM_PID", False), 0, 1,
                                        False, XA_CARDINAL, &type, &format, &count, &rest, &data) == Success) {
        if (data && count == 1)
            pid = (int)*(unsigned long *)data;
        XFree(data);
    }
    if (lpdwProcessId)
        *lpdwProcessId = pid;
    return pid;
}

/* X has no per-thread input to join: nothing to do. */
int AttachThreadInput(int idAttach, int idAttachTo, int fAttach)
{
    return 1;
}

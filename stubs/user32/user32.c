/* Stand-in for the two calls that ZalveLia.CallAPI makes into Windows' user32.dll,
   built as libuser32.so. An X11 window stands for a Win32 window: FindWindowA matches
   the window's WM_NAME and WM_CLASS, and WM_CLOSE becomes WM_DELETE_WINDOW, as when a
   window's close box is clicked. It opens the display named by DISPLAY. */
#include <stdint.h>
#include <string.h>
#include <X11/Xlib.h>
#include <X11/Xutil.h>

#define WM_CLOSE 0x10

static Window find(Display *d, Window w, const char *cls, const char *title)
{
    Window root, parent, *children, found = 0;
    unsigned int n, i;
    char *name = NULL;
    XClassHint hint;

    if (XFetchName(d, w, &name) && strcmp(name, title) == 0) {
        if (cls == NULL)
            found = w;
        else if (XGetClassHint(d, w, &hint)) {
            if (strcmp(hint.res_name, cls) == 0 || strcmp(hint.res_class, cls) == 0)
                found = w;
            XFree(hint.res_name);
            XFree(hint.res_class);
        }
    }
    if (name)
        XFree(name);
    if (!found && XQueryTree(d, w, &root, &parent, &children, &n)) {
        for (i = 0; i < n && !found; i++)
            found = find(d, children[i], cls, title);
        if (children)
            XFree(children);
    }
    return found;
}

/* a window of another program may close while it is looked at or sent to */
static int ignore_error(Display *d, XErrorEvent *e)
{
    return 0;
}

static Display *open_display(void)
{
    XSetErrorHandler(ignore_error);
    return XOpenDisplay(NULL);
}

intptr_t FindWindowA(const char *cls, const char *title)
{
    Display *d;
    Window found;

    if (title == NULL || (d = open_display()) == NULL)
        return 0;
    found = find(d, DefaultRootWindow(d), cls, title);
    XCloseDisplay(d);
    return found;
}

intptr_t SendMessage(intptr_t hwnd, unsigned int msg, intptr_t wparam, intptr_t lparam)
{
    Display *d;
    XEvent e;

    if (msg != WM_CLOSE || (d = open_display()) == NULL)
        return 0;
    memset(&e, 0, sizeof e);
    e.xclient.type = ClientMessage;
    e.xclient.window = hwnd;
    e.xclient.message_type = XInternAtom(d, "WM_PROTOCOLS", False);
    e.xclient.format = 32;
    e.xclient.data.l[0] = XInternAtom(d, "WM_DELETE_WINDOW", False);
    e.xclient.data.l[1] = CurrentTime;
    XSendEvent(d, hwnd, False, NoEventMask, &e);
    XCloseDisplay(d);
    return 0;
}

/* Stand-in for user32's FindWindowA, built as libuser32.so beside the program: it looks for a
   window of that class (WM_CLASS) and title on the X display. */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <string.h>

static int find(Display *display, Window window, const char *className, const char *windowName)
{
    XClassHint hint;
    char *name = NULL;
    int found = 0;
    if (XGetClassHint(display, window, &hint)) {
        found = strcmp(hint.res_class, className) == 0 && XFetchName(display, window, &name)
                && strcmp(name, windowName) == 0;
        XFree(hint.res_name);
        XFree(hint.res_class);
        if (name)
            XFree(name);
    }
    Window root, parent, *children;
    unsigned int count;
    if (!found && XQueryTree(display, window, &root, &parent, &children, &count)) {
        for (unsigned int i = 0; i < count && !found; i++)
            found = find(display, children[i], className, windowName);
        if (children)
            XFree(children);
    }
    return found;
}

/* 1 while such a window exists, else 0: the form reads the result as a Short. */
short FindWindowA(const char *className, const char *windowName)
{
    Display *display = XOpenDisplay(NULL);
    if (!display)
        return 0;
    int found = find(display, DefaultRootWindow(display), className, windowName);
    XCloseDisplay(display);
    return found;
}

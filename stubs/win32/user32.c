/* Stand-in for Windows' user32.dll: the window functions that Form1 declares, over the X display's
   window tree. The taskbar's task list (Shell_TrayWnd, MSTaskListWClass) is the root window, so
   every X window stands for a task; its WM_CLASS class is its class name, its name its title. */
#include <string.h>
#include <X11/Xlib.h>
#include <X11/Xutil.h>

typedef int (*EnumProc)(Window hwnd, int lparam);

/* A window that has gone away is no error here. */
static int ignore(Display *d, XErrorEvent *e) { return 0; }

static Display *display(void)
{
    static Display *d;
    if (!d && (d = XOpenDisplay(NULL))) XSetErrorHandler(ignore);
    return d;
}

int FindWindowA(const char *cls, const char *name)
{
    return cls && !strcmp(cls, "Shell_TrayWnd") && display() ? (int)DefaultRootWindow(display()) : 0;
}

Window FindWindowExA(int parent, int after, const char *cls, const char *name)
{
    return parent && cls && !strcmp(cls, "MSTaskListWClass") ? (Window)parent : 0;
}

/* Calls back for every window below parent, depth first; 0 once the callback returns 0. */
static int walk(Window parent, EnumProc proc, int lparam)
{
    Window root, up, *children;
    unsigned int n, go = 1;
    if (!XQueryTree(display(), parent, &root, &up, &children, &n)) return 1;
    for (unsigned int i = 0; i < n && go; i++)
        go = proc(children[i], lparam) && walk(children[i], proc, lparam);
    if (children) XFree(children);
    return go;
}

int EnumChildWindows(Window parent, EnumProc proc, int lparam)
{
    return parent && display() ? walk(parent, proc, lparam) : 0;
}

/* Copies at most size - 1 bytes of text and a NUL; returns the count copied. */
static int copy(const char *text, char *out, int size)
{
    int n = text ? strlen(text) : 0;
    if (size <= 0) return 0;
    if (n > size - 1) n = size - 1;
    memcpy(out, text ? text : "", n);
    out[n] = 0;
    return n;
}

int GetClassNameA(Window hwnd, char *out, int size)
{
    XClassHint hint = {0};
    int n = copy(display() && XGetClassHint(display(), hwnd, &hint) ? hint.res_class : NULL, out, size);
    if (hint.res_name) XFree(hint.res_name);
    if (hint.res_class) XFree(hint.res_class);
    return n;
}

/* The window's name in UTF-8 (WM_NAME, whatever its encoding), or "". */
static int title(Window hwnd, char *out, int size)
{
    XTextProperty prop;
    char **list = NULL;
    int count = 0, n;
    if (display() && XGetWMName(display(), hwnd, &prop)) {
        Xutf8TextPropertyToTextList(display(), &prop, &list, &count);
        XFree(prop.value);
    }
    const char *text = count > 0 ? list[0] : "";
    n = out ? copy(text, out, size) : (int)strlen(text);
    if (list) XFreeStringList(list);
    return n;
}

int GetWindowTextLengthA(Window hwnd) { return title(hwnd, NULL, 0); }

int GetWindowTextA(Window hwnd, char *out, int size) { return title(hwnd, out, size); }

int IsWindowVisible(Window hwnd)
{
    XWindowAttributes a;
    return display() && XGetWindowAttributes(display(), hwnd, &a) && a.map_state == IsViewable;
}

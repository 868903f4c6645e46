/*
 * Stand-in for the Windows DLLs user32, shell32 and kernel32, which can't be had off Windows:
 * only the calls that TaskTrayExec makes, done on the X window system through Xlib. Built into
 * libuser32.so, libshell32.so and libkernel32.so (see the Makefile); Mono finds them for
 * "user32.dll" and the others when this folder is on LD_LIBRARY_PATH.
 *
 * A window handle is the X id of a top-level client window: under a window manager the window
 * that carries WM_STATE inside each child of the root, with none the child of the root itself.
 * FindExecutable reads the file associations from the text file "associations" beside it.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <libgen.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <unistd.h>
#include <X11/Xatom.h>
#include <X11/Xlib.h>
#include <X11/Xutil.h>

#ifdef USER32
#define GW_HWNDNEXT 2
#define SW_HIDE 0
#define WM_GETTEXT 0x0D
#define WM_CLOSE 0x10
#define IconicState 3
#define XID(hwnd) ((Window)(unsigned int)(hwnd))

static Display *dpy;
static Atom wm_state, net_wm_pid, wm_protocols, wm_delete_window;
static int (*previous_handler)(Display *, XErrorEvent *);

/* An error on this connection is about a window that has gone: ignored, never fatal. */
static int on_error(Display *d, XErrorEvent *e)
{
    if (d == dpy || !previous_handler)
        return 0;
    return previous_handler(d, e);
}

static Display *display(void)
{
    if (!dpy && (dpy = XOpenDisplay(NULL))) {
        wm_state = XInternAtom(dpy, "WM_STATE", False);
        net_wm_pid = XInternAtom(dpy, "_NET_WM_PID", False);
        wm_protocols = XInternAtom(dpy, "WM_PROTOCOLS", False);
        wm_delete_window = XInternAtom(dpy, "WM_DELETE_WINDOW", False);
        previous_handler = XSetErrorHandler(on_error);
    }
    return dpy;
}

/* The first 32-bit item of a window's property, or -1 where it has none. */
static long property(Window w, Atom name, Atom type)
{
    Atom actual;
    int format;
    unsigned long count, after;
    unsigned char *data = NULL;
    long value = -1;
    if (XGetWindowProperty(dpy, w, name, 0, 1, False, type, &actual, &format, &count, &after, &data) == Success
        && data && count > 0 && format == 32)
        value = *(long *)data;
    if (data)
        XFree(data);
    return value;
}

static Window client_inside(Window w)
{
    Window root, parent, *children = NULL, found = 0;
    unsigned int n;
    if (property(w, wm_state, wm_state) != -1)
        return w;
    if (!XQueryTree(dpy, w, &root, &parent, &children, &n))
        return 0;
    for (unsigned int i = n; i-- > 0 && !found;)
        found = client_inside(children[i]);
    if (children)
        XFree(children);
    return found;
}

/* The top-level windows, topmost first, as FindWindowA last listed them. */
static Window *toplevels;
static unsigned int toplevel_count;

static void list_toplevels(void)
{
    Window root, parent, *children = NULL;
    unsigned int n = 0;
    free(toplevels);
    toplevels = NULL;
    toplevel_count = 0;
    if (!XQueryTree(dpy, DefaultRootWindow(dpy), &root, &parent, &children, &n))
        return;
    toplevels = malloc(sizeof(Window) * (n ? n : 1));
    for (unsigned int i = n; i-- > 0;) {
        Window client = client_inside(children[i]);
        toplevels[toplevel_count++] = client ? client : children[i];
    }
    if (children)
        XFree(children);
}

/* The child of the root that holds w: its frame under a window manager. */
static Window frame_of(Window w)
{
    Window root, parent, *children;
    unsigned int n;
    while (XQueryTree(dpy, w, &root, &parent, &children, &n)) {
        if (children)
            XFree(children);
        if (parent == root || parent == 0)
            break;
        w = parent;
    }
    return w;
}

int FindWindowA(const char *class_name, const char *window_name)
{
    (void)class_name;
    (void)window_name;
    if (!display())
        return 0;
    list_toplevels();
    return toplevel_count ? (int)toplevels[0] : 0;
}

int GetWindow(int hwnd, int cmd)
{
    if (!display() || cmd != GW_HWNDNEXT)
        return 0;
    for (int pass = 0; pass < 2; pass++) {
        for (unsigned int i = 0; i < toplevel_count; i++)
            if (toplevels[i] == XID(hwnd))
                return i + 1 < toplevel_count ? (int)toplevels[i + 1] : 0;
        list_toplevels();
    }
    return 0;
}

int GetParent(int hwnd)
{
    Window root, parent = 0, *children = NULL;
    unsigned int n;
    if (!display() || property(XID(hwnd), wm_state, wm_state) != -1)
        return 0;
    if (XQueryTree(dpy, XID(hwnd), &root, &parent, &children, &n) && children)
        XFree(children);
    return parent == root ? 0 : (int)parent;
}

int IsWindowVisible(int hwnd)
{
    XWindowAttributes attributes;
    return display() && XGetWindowAttributes(dpy, XID(hwnd), &attributes)
        && attributes.map_state == IsViewable;
}

int IsIconic(int hwnd)
{
    return display() && property(XID(hwnd), wm_state, wm_state) == IconicState;
}

int GetWindowThreadProcessId(int hwnd, int *process_id)
{
    long pid = display() ? property(XID(hwnd), net_wm_pid, XA_CARDINAL) : -1;
    if (process_id)
        *process_id = pid == -1 ? 0 : (int)pid;
    return pid == -1 ? 0 : (int)pid;
}

/* SW_HIDE withdraws the window; SW_SHOW maps it, and SW_RESTORE maps it out of the iconic state. */
int ShowWindow(int hwnd, int cmd)
{
    int was_visible = IsWindowVisible(hwnd);
    if (!dpy)
        return 0;
    if (cmd == SW_HIDE)
        XWithdrawWindow(dpy, XID(hwnd), DefaultScreen(dpy));
    else
        XMapWindow(dpy, XID(hwnd));
    XSync(dpy, False);
    return was_visible;
}

int ShowWindowAsync(int hwnd, int cmd)
{
    ShowWindow(hwnd, cmd);
    return 1;
}

int SetForegroundWindow(int hwnd)
{
    if (!display())
        return 0;
    XRaiseWindow(dpy, frame_of(XID(hwnd)));
    XSetInputFocus(dpy, XID(hwnd), RevertToParent, CurrentTime);
    XSync(dpy, False);
    return 1;
}

/* No icon handle exists here: WM_GETICON answers 0, as GetClassLongA does. */
int SendMessageA(int hwnd, int msg, int wparam, void *lparam)
{
    if (!display())
        return 0;
    if (msg == WM_GETTEXT && lparam && wparam > 0) {
        char *title = NULL;
        int length = 0;
        if (XFetchName(dpy, XID(hwnd), &title) && title) {
            length = strlen(title) < (size_t)wparam ? (int)strlen(title) : wparam - 1;
            memcpy(lparam, title, length);
            XFree(title);
        }
        ((char *)lparam)[length] = 0;
        return length;
    }
    if (msg == WM_CLOSE) {
        XEvent event = {0};
        event.xclient.type = ClientMessage;
        event.xclient.window = XID(hwnd);
        event.xclient.message_type = wm_protocols;
        event.xclient.format = 32;
        event.xclient.data.l[0] = wm_delete_window;
        event.xclient.data.l[1] = CurrentTime;
        XSendEvent(dpy, XID(hwnd), False, NoEventMask, &event);
        XSync(dpy, False);
    }
    return 0;
}

int GetClassLongA(int hwnd, int index)
{
    (void)hwnd;
    (void)index;
    return 0;
}
#endif

#ifdef SHELL32
#define MAX_PATH 260
#define SE_ERR_FNF 2
#define SE_ERR_NOASSOC 31

/* The program that the table "associations" (lines ".ext program") names for extension. */
static int associated_program(const char *extension, char *program)
{
    Dl_info info;
    char table[MAX_PATH + 32], line[MAX_PATH + 32], ext[64], found[MAX_PATH];
    FILE *file;
    int ok = 0;
    if (!dladdr((void *)associated_program, &info) || strlen(info.dli_fname) > MAX_PATH)
        return 0;
    strcpy(line, info.dli_fname);
    snprintf(table, sizeof table, "%s/associations", dirname(line));
    if (!(file = fopen(table, "r")))
        return 0;
    while (!ok && fgets(line, sizeof line, file))
        if (sscanf(line, "%63s %259[^\n]", ext, found) == 2 && strcasecmp(ext, extension) == 0) {
            strcpy(program, found);
            ok = 1;
        }
    fclose(file);
    return ok;
}

int FindExecutable(const char *file, const char *directory, char *result)
{
    char path[2 * MAX_PATH];
    struct stat st;
    const char *name, *dot;
    result[0] = 0;
    if (directory && *directory && file[0] != '/')
        snprintf(path, sizeof path, "%s/%s", directory, file);
    else
        snprintf(path, sizeof path, "%s", file);
    if (stat(path, &st) != 0)
        return SE_ERR_FNF;
    if (S_ISREG(st.st_mode) && access(path, X_OK) == 0) {
        snprintf(result, MAX_PATH, "%s", file);
        return 42;
    }
    name = strrchr(path, '/');
    dot = strrchr(name ? name : path, '.');
    return dot && associated_program(dot, result) ? 42 : SE_ERR_NOASSOC;
}
#endif

#ifdef KERNEL32
/* There are no short names here: an existing path is its own long form. */
int GetLongPathName(const char *path, char *long_path, int length)
{
    struct stat st;
    int needed = (int)strlen(path);
    if (stat(path, &st) != 0)
        return 0;
    if (needed >= length)
        return needed + 1;
    strcpy(long_path, path);
    return needed;
}
#endif

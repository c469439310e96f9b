/* Stand-in for user32.dll, built into libuser32.so beside the program: there are no Windows
   windows here. The calls on a window (find one by its title, raise it and give it the focus,
   read which has the focus, put it inside another, move it, list the top-level windows with their
   title and process) and the mouse buttons answer from
   the X display, through libX11 loaded at run time, a handle being the X window id; with no
   display they fail as Windows does for a missing window, and so do the other window calls.
   Registered messages and hooks are kept as Windows keeps them. */
#define _GNU_SOURCE
#include <string.h>
#include <stdlib.h>
#include <dlfcn.h>

typedef unsigned long XID;
static void *dpy;
static XID (*x_root)(void *);
static int (*x_query_tree)(void *, XID, XID *, XID *, XID **, unsigned int *);
static int (*x_fetch_name)(void *, XID, char **);
static int (*x_free)(void *);
static int (*x_raise)(void *, XID);
static int (*x_set_focus)(void *, XID, int, unsigned long);
static int (*x_get_focus)(void *, XID *, int *);
static int (*x_reparent)(void *, XID, XID, int, int);
static int (*x_move_resize)(void *, XID, int, int, unsigned int, unsigned int);
static int (*x_sync)(void *, int);
static void *(*x_error_handler)(void *);
static unsigned long (*x_intern_atom)(void *, const char *, int);
static int (*x_send_event)(void *, XID, int, long, void *);
static int (*x_get_property)(void *, XID, unsigned long, long, long, int, unsigned long, unsigned long *, int *,
                             unsigned long *, unsigned long *, unsigned char **);

static int ignore_error(void *display, void *event) { return 0; }

/* The display of $DISPLAY, opened once; 0 when there is none. */
static int x_open(void)
{
    void *x11, *(*open_display)(const char *);
    if (dpy) return 1;
    if (!(x11 = dlopen("libX11.so.6", RTLD_LAZY))) return 0;
    x_root = dlsym(x11, "XDefaultRootWindow"); x_query_tree = dlsym(x11, "XQueryTree");
    x_fetch_name = dlsym(x11, "XFetchName"); x_free = dlsym(x11, "XFree"); x_raise = dlsym(x11, "XRaiseWindow");
    x_set_focus = dlsym(x11, "XSetInputFocus"); x_get_focus = dlsym(x11, "XGetInputFocus");
    x_reparent = dlsym(x11, "XReparentWindow"); x_move_resize = dlsym(x11, "XMoveResizeWindow");
    x_sync = dlsym(x11, "XSync"); x_error_handler = dlsym(x11, "XSetErrorHandler");
    x_intern_atom = dlsym(x11, "XInternAtom"); x_get_property = dlsym(x11, "XGetWindowProperty");
    x_send_event = dlsym(x11, "XSendEvent");
    open_display = dlsym(x11, "XOpenDisplay");
    dpy = open_display(0);
    return dpy != 0;
}

/* Waits for the display to carry out the requests; a window gone meanwhile is no error. */
static void x_flush(void)
{
    void *previous = x_error_handler(ignore_error);
    x_sync(dpy, 0);
    x_error_handler(previous);
}

static XID find_titled(XID window, const char *title)
{
    XID root, parent, *children = 0, found = 0;
    unsigned int count = 0, i;
    char *name;
    if (!x_query_tree(dpy, window, &root, &parent, &children, &count)) return 0;
    for (i = 0; i < count && !found; i++) {
        name = 0;
        if (x_fetch_name(dpy, children[i], &name) && name) {
            if (strcmp(name, title) == 0) found = children[i];
            x_free(name);
        }
        if (!found) found = find_titled(children[i], title);
    }
    if (children) x_free(children);
    return found;
}

static char *messages[0x3FFF];
static int message_count = 0;
static int hook_count = 0;

/* Only a title is looked for; a class name alone finds no window here. */
void *FindWindowA(const char *class_name, const char *window_name)
{
    void *previous;
    XID found;
    if (!window_name || !*window_name || !x_open()) return 0;
    previous = x_error_handler(ignore_error);
    found = find_titled(x_root(dpy), window_name);
    x_sync(dpy, 0);
    x_error_handler(previous);
    return (void *)found;
}
void *FindWindowW(const void *class_name, const void *window_name) { return 0; }
void *FindWindow(const char *class_name, const char *window_name) { return FindWindowA(class_name, window_name); }
int ShowWindow(void *hwnd, int cmd) { return 0; }
/* The top-level windows (the root's children), until the callback returns 0. */
int EnumWindows(int (*proc)(void *, void *), void *lparam)
{
    XID root, parent, *children = 0;
    unsigned int count = 0, i;
    if (!proc || !x_open() || !x_query_tree(dpy, x_root(dpy), &root, &parent, &children, &count)) return 0;
    for (i = 0; i < count && proc((void *)children[i], lparam); i++);
    if (children) x_free(children);
    return 1;
}
/* The process is the window's _NET_WM_PID, its main thread's id the same number (as on Linux); 0
   for a window without it. */
unsigned int GetWindowThreadProcessId(void *hwnd, unsigned int *process_id)
{
    unsigned long type, count, after;
    unsigned char *data = 0;
    unsigned int pid = 0;
    int format;
    void *previous;
    if (!hwnd || !x_open()) return 0;
    previous = x_error_handler(ignore_error);
    if (x_get_property(dpy, (XID)hwnd, x_intern_atom(dpy, "_NET_WM_PID", 0), 0, 1, 0, 6 /* XA_CARDINAL */, &type,
                       &format, &count, &after, &data) == 0 && data && count == 1)
        pid = (unsigned int)*(unsigned long *)data;
    x_sync(dpy, 0);
    x_error_handler(previous);
    if (data) x_free(data);
    if (process_id) *process_id = pid;
    return pid;
}
/* The window's title, cut to fit the buffer; its length, 0 when it has none. */
int GetWindowTextA(void *hwnd, char *text, int max)
{
    char *name = 0;
    void *previous;
    if (!text || max <= 0) return 0;
    *text = 0;
    if (!hwnd || !x_open()) return 0;
    previous = x_error_handler(ignore_error);
    if (x_fetch_name(dpy, (XID)hwnd, &name) && name) {
        strncat(text, name, max - 1);
        x_free(name);
    }
    x_sync(dpy, 0);
    x_error_handler(previous);
    return strlen(text);
}
int SetForegroundWindow(void *hwnd)
{
    if (!hwnd || !x_open()) return 0;
    x_raise(dpy, (XID)hwnd);
    x_set_focus(dpy, (XID)hwnd, 2, 0);
    x_flush();
    return 1;
}
void *GetForegroundWindow(void)
{
    XID focus = 0;
    int revert;
    if (!x_open()) return 0;
    x_get_focus(dpy, &focus, &revert);
    return focus > 1 ? (void *)focus : 0;
}
/* Returns the former parent (taken as the root window), as Windows does. */
void *SetParent(void *child, void *parent)
{
    if (!child || !parent || !x_open()) return 0;
    x_reparent(dpy, (XID)child, (XID)parent, 0, 0);
    x_flush();
    return (void *)x_root(dpy);
}
int MoveWindow(void *hwnd, int x, int y, int w, int h, int repaint)
{
    if (!hwnd || w <= 0 || h <= 0 || !x_open()) return 0;
    x_move_resize(dpy, (XID)hwnd, x, y, w, h);
    x_flush();
    return 1;
}
/* WM_CLOSE (0x10) asks the window to close as its window manager would (WM_DELETE_WINDOW); other
   messages reach no window. */
long SendMessageA(void *hwnd, int msg, long wparam, long lparam)
{
    struct { int type; unsigned long serial; int send_event; void *display; XID window, message_type; int format; long data[5]; char pad[96]; } event = {0};
    if (msg != 0x10 || !hwnd || !x_open()) return 0;
    event.type = 33; /* ClientMessage */
    event.window = (XID)hwnd;
    event.message_type = x_intern_atom(dpy, "WM_PROTOCOLS", 0);
    event.format = 32;
    event.data[0] = x_intern_atom(dpy, "WM_DELETE_WINDOW", 0);
    x_send_event(dpy, (XID)hwnd, 0, 0, &event);
    x_flush();
    return 0;
}
int GetWindowLongA(void *hwnd, int index) { return 0; }
int SetWindowLongA(void *hwnd, int index, int value) { return 0; }
/* The buttons pressed and released at the cursor are made on the X display through the XTest
   extension (libXtst loaded at run time); moves and the wheel are not made. */
void mouse_event(int flags, int dx, int dy, int buttons, int extra)
{
    static int (*fake_button)(void *, unsigned int, int, unsigned long);
    static const int downs[] = {0x2, 0x8, 0x20}, ups[] = {0x4, 0x10, 0x40}, x_buttons[] = {1, 3, 2};
    void *xtst;
    int i;
    if (!x_open()) return;
    if (!fake_button) {
        if (!(xtst = dlopen("libXtst.so.6", RTLD_LAZY))) return;
        fake_button = dlsym(xtst, "XTestFakeButtonEvent");
    }
    for (i = 0; i < 3; i++) {
        if (flags & downs[i]) fake_button(dpy, x_buttons[i], 1, 0);
        if (flags & ups[i]) fake_button(dpy, x_buttons[i], 0, 0);
    }
    x_flush();
}

/* The same string always gives the same message number, from 0xC000 up. */
unsigned int RegisterWindowMessageA(const char *name)
{
    int i;
    if (!name || !*name) return 0;
    for (i = 0; i < message_count; i++)
        if (strcmp(messages[i], name) == 0) return 0xC000 + i;
    if (message_count >= 0x3FFF) return 0;
    messages[message_count] = strdup(name);
    return 0xC000 + message_count++;
}
unsigned int RegisterWindowMessage(const char *name) { return RegisterWindowMessageA(name); }

/* A hook is installed and gets a handle; no Windows message ever reaches it here. */
int SetWindowsHookExA(int id, void *proc, void *module, int thread) { return proc ? ++hook_count : 0; }
int SetWindowsHookEx(int id, void *proc, void *module, int thread) { return SetWindowsHookExA(id, proc, module, thread); }
int UnhookWindowsHookEx(int hook) { return hook > 0 && hook <= hook_count; }
int CallNextHookEx(int hook, int code, long wparam, long lparam) { return 0; }

/* The machine is not turned off: the request is appended to power_requests.txt beside this
   library. */
#include <dlfcn.h>
#include <stdio.h>
int ExitWindowsEx(unsigned int flags, unsigned int reason)
{
    Dl_info info;
    char path[4096];
    FILE *f;
    if (!dladdr((void *)ExitWindowsEx, &info) || !info.dli_fname) return 0;
    snprintf(path, sizeof path, "%s", info.dli_fname);
    strcpy(strrchr(path, '/') ? strrchr(path, '/') + 1 : path, "power_requests.txt");
    if (!(f = fopen(path, "a"))) return 0;
    fprintf(f, "ExitWindowsEx flags=0x%x\n", flags);
    fclose(f);
    return 1;
}

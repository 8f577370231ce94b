/*
 * Stand-in for the Windows DLLs user32 and kernel32, which can't be had under Mono: only the
 * functions that 003 (Hook/Hook.vb), 009 (TipFrm.vb) and 018 (WinAPIClass.vb) declare and that a
 * job calls, built with gcc against libX11 (which Mono's Windows Forms draws on) and mapped to by
 * the <dllmap> of each assembly's .dll.config.
 * A Mono form's Handle is its X window, so GetWindowRect asks the X server. GetModuleHandle finds
 * a module mapped into the process. The low-level keyboard and mouse hooks have no counterpart: X
 * delivers its key and mouse events to Mono's own connection, never to a hook, so
 * SetWindowsHookEx answers as Windows does on success (a hook handle) and its procedure is never
 * called; UnhookWindowsHookEx answers True for such a handle. No key or mouse event is faked.
 */
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>
#include <X11/Xlib.h>

typedef struct { int left, top, right, bottom; } RECT;

static Display *display;
static int x_failed;

static int on_x_error(Display *d, XErrorEvent *e) { x_failed = 1; return 0; }

/* The window's rectangle in screen coordinates; FALSE (0) for a handle that is no window. */
int GetWindowRect(void *hwnd, RECT *rect)
{
    XWindowAttributes a;
    Window child;
    int x = 0, y = 0;
    if (!display && !(display = XOpenDisplay(NULL))) return 0;
    /* Xlib's error handler is the process's, shared with Mono's: set only for these requests. */
    XErrorHandler before = XSetErrorHandler(on_x_error);
    x_failed = 0;
    if (!XGetWindowAttributes(display, (Window)hwnd, &a) ||
        !XTranslateCoordinates(display, (Window)hwnd, a.root, 0, 0, &x, &y, &child)) x_failed = 1;
    XSetErrorHandler(before);
    if (x_failed) return 0;
    rect->left = x;
    rect->top = y;
    rect->right = x + a.width;
    rect->bottom = y + a.height;
    return 1;
}

/* The load address of the named module of this process (of the program itself for NULL): the
   start of its first mapping, where Mono maps assemblies as the system maps libraries; NULL where
   none is loaded. */
void *GetModuleHandle(const char *name)
{
    char exe[4096], line[4608];
    unsigned long start;
    void *found = NULL;
    FILE *maps = fopen("/proc/self/maps", "r");
    if (!name) {
        ssize_t n = readlink("/proc/self/exe", exe, sizeof exe - 1);
        exe[n < 0 ? 0 : n] = 0;
        name = strrchr(exe, '/') ? strrchr(exe, '/') + 1 : exe;
    }
    while (maps && !found && fgets(line, sizeof line, maps)) {
        char *file = strrchr(line, '/');
        if (!file || sscanf(line, "%lx", &start) != 1) continue;
        file[strcspn(file, "\n")] = 0;
        if (strcasecmp(file + 1, name) == 0) found = (void *)start;
    }
    if (maps) fclose(maps);
    return found;
}

/* Hook handles are Integer where the callers declare them. */
static int last_hook;

int SetWindowsHookEx(int id_hook, void *proc, void *module, unsigned thread_id)
{
    return proc ? ++last_hook : 0;
}

int UnhookWindowsHookEx(int hook)
{
    return hook > 0 && hook <= last_hook;
}

/* Stand-in for user32.dll, built into libuser32.so beside the program: there are no Windows
   windows here, so every window lookup finds none and every window call fails as it does on
   Windows for a missing window. Registered messages and hooks are kept as Windows keeps them. */
#define _GNU_SOURCE
#include <string.h>
#include <stdlib.h>

static char *messages[0x3FFF];
static int message_count = 0;
static int hook_count = 0;

void *FindWindowA(const char *class_name, const char *window_name) { return 0; }
void *FindWindowW(const void *class_name, const void *window_name) { return 0; }
void *FindWindow(const char *class_name, const char *window_name) { return 0; }
int ShowWindow(void *hwnd, int cmd) { return 0; }
int SetForegroundWindow(void *hwnd) { return 0; }
void *GetForegroundWindow(void) { return 0; }
void *SetParent(void *child, void *parent) { return 0; }
int MoveWindow(void *hwnd, int x, int y, int w, int h, int repaint) { return 0; }
long SendMessageA(void *hwnd, int msg, long wparam, long lparam) { return 0; }
int GetWindowLongA(void *hwnd, int index) { return 0; }
int SetWindowLongA(void *hwnd, int index, int value) { return 0; }
void mouse_event(int flags, int dx, int dy, int buttons, int extra) { }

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

/*
 * Stand-in for the calculation program's native connection library TBKConnect64.dll and for the
 * Windows calls of user32, shell32 and kernel32 that the add-in declares. Mono's dllmap
 * (galbedor.dll.config) maps all of them to this library.
 *
 * It keeps real state: the callback, the logged-in account (checked against the accounts of the
 * file that TBK_ACCOUNTS names, one "user password" a line), the current module, the data handed
 * to it and the windows with their rectangles. It calls back as the connection library does:
 * event 3 once a module has started, 4 when its window is moved, 6 when it is closed.
 * ShellExecute prints what it was asked to open; LoadLibrary answers for a file that exists.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

typedef void (*tbk_callback)(void *callee, int eventType, const char *moduleName, const char *calculationData);
typedef int (*enum_proc)(int hwnd, int lParam);
typedef struct { int left, top, right, bottom; } rect_t;
typedef struct { int handle; char title[128]; rect_t rect; } window_t;

enum { DESKTOP = 1, HOST_WINDOW = 2, EA_WINDOW = 3, URL_WINDOW = 4, WM_CLOSE = 0x10, MAX_WINDOWS = 8 };

static tbk_callback callback;
static void *caller;
static int created, logged_in, started;
static char account[128], module[128], data[65536], opened[1024];
static window_t windows[MAX_WINDOWS] = {{HOST_WINDOW, "Solid Edge", {0, 0, 1600, 1000}}};
static int window_count = 1, foreground = HOST_WINDOW;

static void say(const char *what, const char *text) {
    printf("[%s] %s\n", what, text);
    fflush(stdout);
}

static window_t *find_window(int handle) {
    for (int i = 0; i < window_count; i++)
        if (windows[i].handle == handle) return &windows[i];
    return NULL;
}

static window_t *open_window(int handle, const char *title) {
    window_t *w = find_window(handle);
    if (!w && window_count < MAX_WINDOWS) w = &windows[window_count++];
    if (!w) return NULL;
    w->handle = handle;
    snprintf(w->title, sizeof w->title, "%s", title);
    return w;
}

static void close_window(int handle) {
    for (int i = 0; i < window_count; i++)
        if (windows[i].handle == handle) {
            windows[i] = windows[--window_count];
            return;
        }
}

/* A string the marshaller sent as UTF-16, kept as UTF-8 (BMP only, as the add-in's texts are). */
static void from_utf16(const uint16_t *s, char *out, size_t size) {
    size_t n = 0;
    for (; s && *s && n + 4 < size; s++) {
        uint16_t c = *s;
        if (c < 0x80) out[n++] = (char)c;
        else if (c < 0x800) { out[n++] = (char)(0xC0 | c >> 6); out[n++] = (char)(0x80 | (c & 0x3F)); }
        else { out[n++] = (char)(0xE0 | c >> 12); out[n++] = (char)(0x80 | (c >> 6 & 0x3F)); out[n++] = (char)(0x80 | (c & 0x3F)); }
    }
    out[n] = 0;
}

/* Windows paths as this machine writes them. */
static void local_path(const char *path, char *out, size_t size) {
    snprintf(out, size, "%s", path ? path : "");
    for (char *p = out; *p; p++)
        if (*p == '\\') *p = '/';
}

static int account_known(const char *user, const char *pass) {
    const char *file = getenv("TBK_ACCOUNTS");
    FILE *f = file ? fopen(file, "r") : NULL;
    char u[128], p[128];
    int found = 0;
    while (f && !found && fscanf(f, "%127s %127s", u, p) == 2)
        found = strcmp(u, user) == 0 && strcmp(p, pass) == 0;
    if (f) fclose(f);
    return found;
}

static void raise_event(int event) {
    if (callback) callback(caller, event, module, "");
}

/* ---- TBKConnect64.dll ---- */

int EA_create(const char *domain, const char *user, const char *pass, const char *loglevel, void *callee, tbk_callback cb) {
    char line[512];
    snprintf(line, sizeof line, "EA_create %s user=%s", domain ? domain : "", user ? user : "");
    say("TBKConnect", line);
    if (!cb) return 1;
    callback = cb;
    caller = callee;
    created = 1;
    return 0;
}

int TBK_ea_login(const uint16_t *user, const uint16_t *pass) {
    char u[128], p[128], line[256];
    from_utf16(user, u, sizeof u);
    from_utf16(pass, p, sizeof p);
    logged_in = created && account_known(u, p);
    if (logged_in) snprintf(account, sizeof account, "%s", u);
    snprintf(line, sizeof line, "login %s %s", u, logged_in ? "accepted" : "refused");
    say("TBKConnect", line);
    return logged_in;
}

int TBK_ea_IsLoggedIn(void) { return logged_in; }

void TBK_ea_logout(void) {
    if (logged_in) say("TBKConnect", "logout");
    logged_in = 0;
    account[0] = 0;
}

long TBK_startFromPlugin(const char *lang, int hidden) {
    char line[128];
    if (!logged_in) return 0;
    snprintf(line, sizeof line, "started, language %s", lang ? lang : "");
    say("TBKConnect", line);
    open_window(EA_WINDOW, "eAssistant");
    return EA_WINDOW;
}

void TBK_startModule(const char *moduleName) {
    char line[256];
    if (!logged_in || !find_window(EA_WINDOW)) return;
    snprintf(module, sizeof module, "%s", moduleName ? moduleName : "");
    data[0] = 0;
    started = 1;
    snprintf(line, sizeof line, "module %s", module);
    say("TBKConnect", line);
    raise_event(3);
}

void TBK_setCalculationDataWchar(const uint16_t *calculationData) {
    if (!started) return;
    from_utf16(calculationData, data, sizeof data);
    say("TBKConnect", "data handed to the module:");
    say("TBKConnect", data);
}

const char *TBK_getCurrentModuleName(void) {
    /* Mono frees a returned string, so it gets its own copy. */
    return strdup(started ? module : "");
}

static void quit_module(void) {
    if (!started) return;
    say("TBKConnect", "module closed");
    raise_event(6);
    started = 0;
    module[0] = 0;
}

void TBK_quitCurrentModule(void) { quit_module(); }
void TBK_quit(void) { quit_module(); }

int TBK_destroy(void) {
    if (!created) return 1;
    quit_module();
    close_window(EA_WINDOW);
    callback = NULL;
    created = 0;
    say("TBKConnect", "destroyed");
    return 0;
}

/* What the user does with the eAssistant window; the host stand-in and the tests call these. */
void stub_move_window(int left, int top, int right, int bottom) {
    window_t *w = find_window(EA_WINDOW);
    if (!w) return;
    w->rect = (rect_t){left, top, right, bottom};
    raise_event(4);
}

void stub_close_window(void) {
    quit_module();
    close_window(EA_WINDOW);
}

const char *stub_account(void) { return strdup(account); }
const char *stub_data(void) { return strdup(data); }
const char *stub_opened(void) { return strdup(opened); }

/* ---- shell32, user32, kernel32 ---- */

int ShellExecuteA(int hwnd, const char *operation, const char *file, const char *parameters, const char *directory, int show) {
    char path[1024], line[1200];
    snprintf(opened, sizeof opened, "%s", file ? file : "");
    snprintf(line, sizeof line, "%s %s", operation ? operation : "", opened);
    say("shell", line);
    if (strstr(opened, "://")) {
        if (strstr(opened, "module=")) open_window(URL_WINDOW, "eAssistant - GALBEDOR Technology GmbH");
        return 42;
    }
    local_path(opened, path, sizeof path);
    return access(path, F_OK) == 0 ? 42 : 2;
}

int GetDesktopWindow(void) { return DESKTOP; }

int SetWindowPos(intptr_t hwnd, intptr_t after, int x, int y, int cx, int cy, int flags) {
    window_t *w = find_window((int)hwnd);
    if (!w) return 0;
    w->rect = (rect_t){x, y, x + cx, y + cy};
    return 1;
}

int EnumWindows(enum_proc proc, int lParam) {
    int handles[MAX_WINDOWS], n = window_count;
    for (int i = 0; i < n; i++) handles[i] = windows[i].handle;
    for (int i = 0; i < n; i++)
        if (!proc(handles[i], lParam)) break;
    return 1;
}

int GetWindowTextLengthA(int hwnd) {
    window_t *w = find_window(hwnd);
    return w ? (int)strlen(w->title) : 0;
}

int GetWindowTextA(int hwnd, char *buffer, int size) {
    window_t *w = find_window(hwnd);
    if (!w || size <= 0) return 0;
    snprintf(buffer, (size_t)size, "%s", w->title);
    return (int)strlen(buffer);
}

int SetForegroundWindow(int hwnd) {
    if (!find_window(hwnd)) return 0;
    foreground = hwnd;
    return 1;
}

int GetForegroundWindow(void) { return foreground; }

int PostMessageA(int hwnd, int msg, int wParam, int lParam) {
    if (!find_window(hwnd)) return 0;
    if (msg == WM_CLOSE) {
        if (hwnd == EA_WINDOW) quit_module();
        close_window(hwnd);
        say("user32", "window closed");
    }
    return 1;
}

int GetWindowRect(intptr_t hwnd, rect_t *rect) {
    window_t *w = find_window((int)hwnd);
    if (!w) return 0;
    *rect = w->rect;
    return 1;
}

intptr_t LoadLibraryA(const char *file) {
    char path[1024];
    local_path(file, path, sizeof path);
    return access(path, F_OK) == 0 ? 0x10000 : 0;
}

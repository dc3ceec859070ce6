/* Stand-in for the Windows user32.dll (outside code), built by win32.proj into bin/libuser32.so: the
   functions the client declares, with the plain result a Windows desktop without input gives, but
   keyboard hooks, SendInput, PostMessageW and SendMessageA, which work on Mono's message queue and
   windows, and the window list and stock icons, which are this process's forms and System.Drawing's
   icons (see below).
   MessageBoxExA shows the box as a WinForms message box (Win32Input's MessageBoxes) and answers with the
   button the user picks; where that half cannot be reached it writes the box to stderr and answers
   with its default button, as Enter would. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>

typedef int32_t BOOL;
typedef void *HANDLE;
typedef intptr_t LRESULT;
typedef int (*HOOKPROC)(int, intptr_t, intptr_t);

/* Windows' input queue is, under Mono, Mono's WinForms message queue. Its managed half is
   Win32Input.dll beside this library (stubs/win32/Win32Input): loaded through the Mono embedding API
   the first time a keyboard hook is set, input or a message is sent or the windows are asked for,
   it filters the message loop so that every key message passes the WH_KEYBOARD hooks
   (user32_run_keyboard_hooks), it posts SendInput's key events and PostMessageW's messages to that
   queue, and it hands SendMessageA's messages to the window. */
typedef void *(*mono_fn)();
static int (*post_key)(int message, int vk, intptr_t lParam);
static int (*post_message)(intptr_t hWnd, int message, intptr_t wParam, intptr_t lParam);

void user32_set_input_queue(void *postKey, void *postMessage)
{
    post_key = (int (*)(int, int, intptr_t))postKey;
    post_message = (int (*)(intptr_t, int, intptr_t, intptr_t))postMessage;
}

static int (*show_message_box)(const char *text, const char *caption, uint32_t type);

void user32_set_message_box(void *showMessageBox)
{
    show_message_box = (int (*)(const char *, const char *, uint32_t))showMessageBox;
}

static int load_input_queue(void)
{
    static int tried;
    if (post_key) return 1;
    if (tried) return 0;
    tried = 1;
    mono_fn domain_get = (mono_fn)dlsym(RTLD_DEFAULT, "mono_domain_get");
    mono_fn assembly_open = (mono_fn)dlsym(RTLD_DEFAULT, "mono_domain_assembly_open");
    mono_fn get_image = (mono_fn)dlsym(RTLD_DEFAULT, "mono_assembly_get_image");
    mono_fn class_from_name = (mono_fn)dlsym(RTLD_DEFAULT, "mono_class_from_name");
    mono_fn method_from_name = (mono_fn)dlsym(RTLD_DEFAULT, "mono_class_get_method_from_name");
    mono_fn runtime_invoke = (mono_fn)dlsym(RTLD_DEFAULT, "mono_runtime_invoke");
    if (!domain_get || !assembly_open || !get_image || !class_from_name || !method_from_name || !runtime_invoke) return 0;
    Dl_info info;
    char path[4096];
    if (!dladdr((void *)load_input_queue, &info) || !info.dli_fname) return 0;
    snprintf(path, sizeof path, "%s", info.dli_fname);
    char *slash = strrchr(path, '/');
    if (slash) slash[1] = 0; else path[0] = 0;
    strncat(path, "Win32Input.dll", sizeof path - strlen(path) - 1);
    void *assembly = assembly_open(domain_get(), path);
    if (!assembly) { fprintf(stderr, "[user32] %s cannot be loaded\n", path); return 0; }
    void *klass = class_from_name(get_image(assembly), "Win32Input", "KeyboardInput");
    void *install = klass ? method_from_name(klass, "Install", 0) : 0;
    if (!install) return 0;
    void *exc = 0;
    runtime_invoke(install, (void *)0, (void *)0, &exc);
    void *boxes = class_from_name(get_image(assembly), "Win32Input", "MessageBoxes");
    void *boxesInstall = boxes ? method_from_name(boxes, "Install", 0) : 0;
    if (boxesInstall) runtime_invoke(boxesInstall, (void *)0, (void *)0, &exc);
    return post_key != 0;
}

/* Hooks: the handle is the slot + 1. The keyboard hooks (WH_KEYBOARD) are called by the message
   loop through user32_run_keyboard_hooks, the most recently set first. */
#define MAX_HOOKS 64
#define WH_KEYBOARD 2
static HOOKPROC hooks[MAX_HOOKS];
static int hook_types[MAX_HOOKS];
static int hook_order[MAX_HOOKS], hook_serial;

HANDLE SetWindowsHookExA(int idHook, HOOKPROC lpfn, HANDLE hMod, uint32_t dwThreadId)
{
    if (idHook == WH_KEYBOARD) load_input_queue();
    for (int i = 0; i < MAX_HOOKS; i++)
        if (!hooks[i]) { hooks[i] = lpfn; hook_types[i] = idHook; hook_order[i] = ++hook_serial; return (HANDLE)(intptr_t)(i + 1); }
    return 0;
}
HANDLE SetWindowsHookExW(int idHook, HOOKPROC lpfn, HANDLE hMod, uint32_t dwThreadId)
{
    return SetWindowsHookExA(idHook, lpfn, hMod, dwThreadId);
}
BOOL UnhookWindowsHookEx(HANDLE hhk)
{
    intptr_t i = (intptr_t)hhk - 1;
    if (i < 0 || i >= MAX_HOOKS || !hooks[i]) return 0;
    hooks[i] = 0;
    return 1;
}
/* The rest of the chain is run by user32_run_keyboard_hooks itself. */
LRESULT CallNextHookEx(HANDLE hhk, int nCode, intptr_t wParam, intptr_t lParam) { return 0; }

int user32_run_keyboard_hooks(int code, intptr_t wParam, intptr_t lParam)
{
    int done[MAX_HOOKS] = {0};
    for (;;) {
        int next = -1;
        for (int i = 0; i < MAX_HOOKS; i++)
            if (hooks[i] && hook_types[i] == WH_KEYBOARD && !done[i] && (next < 0 || hook_order[i] > hook_order[next])) next = i;
        if (next < 0) return 0;
        done[next] = 1;
        if (hooks[next](code, wParam, lParam)) return 1;
    }
}

/* The keys SendInput has pressed and not released, for GetAsyncKeyState and GetKeyState. */
static uint8_t key_down[256];

/* Keyboard INPUTs (type 1) become WM_KEYDOWN/WM_KEYUP for the focused window: the virtual key, or
   VK_PACKET for a KEYEVENTF_UNICODE character; lParam holds repeat count 1, the scan code, the
   extended flag and, for a release, the previous-state and transition bits. */
uint32_t SendInput(uint32_t nInputs, void *pInputs, int cbSize)
{
    uint32_t sent = 0;
    if (!pInputs || cbSize < 24 || !load_input_queue()) return 0;
    for (uint32_t n = 0; n < nInputs; n++) {
        uint8_t *input = (uint8_t *)pInputs + (size_t)n * cbSize;
        if (*(int32_t *)input != 1) continue;
        uint16_t vk = *(uint16_t *)(input + 8), scan = *(uint16_t *)(input + 10);
        uint32_t flags = *(uint32_t *)(input + 12);
        int up = (flags & 2) != 0;
        if (vk == 0 && (flags & 4)) vk = 0xE7;
        key_down[vk & 0xFF] = !up;
        uintptr_t lParam = 1 | ((uintptr_t)(scan & 0xFF) << 16) | ((flags & 1) ? (1u << 24) : 0) | (up ? 0xC0000000u : 0);
        if (post_key(up ? 0x101 : 0x100, vk, (intptr_t)(int32_t)lParam)) sent++;
    }
    return sent;
}

/* Down: a key SendInput pressed (no toggle is on). */
int16_t GetAsyncKeyState(int vKey) { return key_down[vKey & 0xFF] ? (int16_t)0x8000 : 0; }
int16_t GetKeyState(int nVirtKey) { return key_down[nVirtKey & 0xFF] ? (int16_t)0x8000 : 0; }
BOOL GetKeyboardState(uint8_t *lpKeyState)
{
    if (!lpKeyState) return 0;
    for (int i = 0; i < 256; i++) lpKeyState[i] = key_down[i] ? 0x80 : 0;
    return 1;
}
BOOL SetKeyboardState(const uint8_t *lpKeyState) { return 1; }
intptr_t GetMessageExtraInfo(void) { return 0; }

/* The GDI and USER handle counts are not kept here. */
uint32_t GetGuiResources(HANDLE hProcess, uint32_t uiFlags) { return 0; }

BOOL SystemParametersInfoA(uint32_t uiAction, uint32_t uiParam, intptr_t pvParam, uint32_t fWinIni) { return 1; }

/* The standard Windows colours (COLOR_* indexes), as 0x00BBGGRR. */
uint32_t GetSysColor(int nIndex)
{
    static const uint32_t colors[] = {
        0xC8C8C8, 0x000000, 0xD1B499, 0xDBCDBF, 0xF0F0F0, 0xFFFFFF, 0x646464, 0x000000,
        0x000000, 0x000000, 0xB4B4B4, 0xFCF7F4, 0xABABAB, 0xFF9933, 0xFFFFFF, 0xF0F0F0,
        0xA0A0A0, 0x6D6D6D, 0x000000, 0x000000, 0xFFFFFF, 0x696969, 0xE3E3E3, 0x000000,
        0xE1FFFF, 0x000000, 0xCC6600, 0xEAD1B9, 0xF2E4D7, 0xFF9933, 0xF0F0F0 };
    if (nIndex < 0 || nIndex >= (int)(sizeof colors / sizeof colors[0])) return 0;
    return colors[nIndex];
}

BOOL CreateCaret(intptr_t hWnd, intptr_t hBitmap, int nWidth, int nHeight) { return 1; }
BOOL ShowCaret(intptr_t hWnd) { return 1; }

/* SendMessageA: the window's procedure in Mono's WinForms handles the message at once (on the
   window's own thread) and its result is returned; a handle that is no window of this process gets
   0. PostMessageA: there is no Windows window to post to. */
static intptr_t (*send_message)(intptr_t hWnd, int message, intptr_t wParam, intptr_t lParam);

void user32_set_send_message(void *sendMessage)
{
    send_message = (intptr_t (*)(intptr_t, int, intptr_t, intptr_t))sendMessage;
}

LRESULT SendMessageA(intptr_t hWnd, uint32_t Msg, intptr_t wParam, intptr_t lParam)
{
    if (!load_input_queue() || !send_message) return 0;
    return send_message(hWnd, (int)Msg, wParam, lParam);
}
BOOL PostMessageA(intptr_t hWnd, uint32_t Msg, intptr_t wParam, intptr_t lParam) { return 0; }
/* SendMessageTimeoutA: the setup broadcasts WM_SETTINGCHANGE (HWND_BROADCAST) once the COBOL run-time
   is installed; no Windows window is there to take it, so the broadcast ends at once, done, result 0. */
LRESULT SendMessageTimeoutA(intptr_t hWnd, uint32_t Msg, intptr_t wParam, intptr_t lParam, uint32_t fuFlags, uint32_t uTimeout, intptr_t *lpdwResult)
{
    if (lpdwResult) *lpdwResult = 0;
    return 1;
}
intptr_t GetActiveWindow(void) { return 0; }
intptr_t SetActiveWindow(intptr_t hWnd) { return 0; }

/* Button sets by MB_ type (low 4 bits), as the IDs their buttons return. */
int MessageBoxExA(intptr_t hWnd, const char *lpText, const char *lpCaption, uint32_t uType, uint16_t wLanguageId)
{
    static const int sets[7][3] = { {1, 0, 0}, {1, 2, 0}, {3, 4, 5}, {6, 7, 2}, {6, 7, 0}, {4, 2, 0}, {2, 10, 11} };
    uint32_t set = uType & 0xF, def = (uType >> 8) & 0xF;
    if (set > 6) set = 0;
    if (def > 2 || sets[set][def] == 0) def = 0;
    fprintf(stderr, "[MessageBox] %s: %s\n", lpCaption ? lpCaption : "", lpText ? lpText : "");
    load_input_queue();
    if (show_message_box) return show_message_box(lpText ? lpText : "", lpCaption ? lpCaption : "", uType);
    return sets[set][def];
}

/* The caret: Mono's text boxes draw their own, so these keep only the position that was set. */
static int caret_x, caret_y;
BOOL DestroyCaret(void) { return 1; }
BOOL HideCaret(intptr_t hWnd) { return 1; }
BOOL SetCaretBlinkTime(uint32_t uMSeconds) { return 1; }
BOOL SetCaretPos(int x, int y) { caret_x = x; caret_y = y; return 1; }
BOOL GetCaretPos(int32_t *lpPoint) { if (!lpPoint) return 0; lpPoint[0] = caret_x; lpPoint[1] = caret_y; return 1; }

/* Mono's windows have no Windows system menu: GetSystemMenu finds none (NULL), so callers leave the
   menu alone; the calls on a menu handle fail as they do for an invalid one. */
intptr_t GetSystemMenu(intptr_t hWnd, BOOL bRevert) { return 0; }
BOOL GetMenuItemInfoA(intptr_t hMenu, uint32_t uItem, BOOL fByPosition, void *lpmii) { return 0; }
BOOL SetMenuItemInfoA(intptr_t hMenu, uint32_t uItem, BOOL fByPosition, const void *lpmii) { return 0; }
BOOL DrawMenuBar(intptr_t hWnd) { return 0; }

/* The message joins the queue of the window's thread in Mono's WinForms. */
BOOL PostMessageW(intptr_t hWnd, uint32_t Msg, intptr_t wParam, intptr_t lParam)
{
    if (!load_input_queue() || !post_message) return 0;
    return post_message(hWnd, (int)Msg, wParam, lParam);
}

/* LoadImageA: no system bitmaps here, so no image (the callers then draw none). GetFocus: no native
   window has the focus (Mono's WinForms keeps its own), so zero. */
HANDLE LoadImageA(HANDLE hInst, intptr_t name, uint32_t type, int cx, int cy, uint32_t flags) { return NULL; }
HANDLE GetFocus(void) { return NULL; }

/* GetScrollInfo: Mono's controls have no native scroll bars to report on, so it fails (zero). */
BOOL GetScrollInfo(intptr_t hWnd, int nBar, void *lpsi) { return 0; }

/* The windows of this process (Mono's WinForms forms; the managed half answers for them):
   EnumWindows hands each top-level window, topmost first, to the callback until it returns FALSE;
   GetWindowTextA copies the window's title; BringWindowToTop raises it. LoadIconA gives the system's
   stock icons (a NULL module and an IDI_ number) as the icon handles System.Drawing makes under Mono;
   modules here carry no icon resources. */
typedef BOOL (*WNDENUMPROC)(intptr_t hWnd, intptr_t lParam);
static int (*list_windows)(intptr_t *handles, int max);
static int (*window_text)(intptr_t hWnd, char *buffer, int max);
static BOOL (*raise_window)(intptr_t hWnd);
static intptr_t (*stock_icon)(int id);

void user32_set_windows(void *listWindows, void *windowText, void *raiseWindow, void *stockIcon)
{
    list_windows = (int (*)(intptr_t *, int))listWindows;
    window_text = (int (*)(intptr_t, char *, int))windowText;
    raise_window = (BOOL (*)(intptr_t))raiseWindow;
    stock_icon = (intptr_t (*)(int))stockIcon;
}

BOOL EnumWindows(WNDENUMPROC lpEnumFunc, intptr_t lParam)
{
    intptr_t handles[1024];
    if (!lpEnumFunc || !load_input_queue() || !list_windows) return 0;
    int count = list_windows(handles, 1024);
    for (int i = 0; i < count; i++)
        if (!lpEnumFunc(handles[i], lParam)) break;
    return 1;
}

int GetWindowTextA(intptr_t hWnd, char *lpString, int nMaxCount)
{
    if (!lpString || nMaxCount <= 0) return 0;
    lpString[0] = 0;
    if (!load_input_queue() || !window_text) return 0;
    return window_text(hWnd, lpString, nMaxCount);
}

BOOL BringWindowToTop(intptr_t hWnd)
{
    if (!load_input_queue() || !raise_window) return 0;
    return raise_window(hWnd);
}

HANDLE LoadIconA(HANDLE hInstance, intptr_t lpIconName)
{
    if (hInstance || (uintptr_t)lpIconName > 0xFFFF || !load_input_queue() || !stock_icon) return NULL;
    return (HANDLE)stock_icon((int)lpIconName);
}

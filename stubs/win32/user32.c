/* Stand-in for the Windows user32.dll (outside code), built by win32.proj into bin/libuser32.so: the
   functions the client declares, with the plain result a Windows desktop without input gives.
   MessageBoxExA writes the box to stderr and answers with its default button, as Enter would. */
#include <stdint.h>
#include <stdio.h>
#include <string.h>

typedef int32_t BOOL;
typedef void *HANDLE;
typedef intptr_t LRESULT;
typedef int (*HOOKPROC)(int, intptr_t, intptr_t);

/* Hooks: the handle is the slot + 1; no window system calls them here. */
#define MAX_HOOKS 64
static HOOKPROC hooks[MAX_HOOKS];

HANDLE SetWindowsHookExA(int idHook, HOOKPROC lpfn, HANDLE hMod, uint32_t dwThreadId)
{
    for (int i = 0; i < MAX_HOOKS; i++)
        if (!hooks[i]) { hooks[i] = lpfn; return (HANDLE)(intptr_t)(i + 1); }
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
LRESULT CallNextHookEx(HANDLE hhk, int nCode, intptr_t wParam, intptr_t lParam) { return 0; }

/* No events can be put into an input stream here. */
uint32_t SendInput(uint32_t nInputs, void *pInputs, int cbSize) { return 0; }

/* No key is down and no toggle is on. */
int16_t GetAsyncKeyState(int vKey) { return 0; }
int16_t GetKeyState(int nVirtKey) { return 0; }
BOOL GetKeyboardState(uint8_t *lpKeyState) { if (lpKeyState) memset(lpKeyState, 0, 256); return 1; }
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

/* There is no Windows window to send or post to. */
LRESULT SendMessageA(intptr_t hWnd, uint32_t Msg, intptr_t wParam, intptr_t lParam) { return 0; }
BOOL PostMessageA(intptr_t hWnd, uint32_t Msg, intptr_t wParam, intptr_t lParam) { return 0; }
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
    return sets[set][def];
}

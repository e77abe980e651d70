/* Stand-in for the Windows keyboard API (user32.dll and kernel32.dll) that the online help
   of COM_Kit calls through P/Invoke: a WH_KEYBOARD hook, GetKeyState, GetActiveWindow and
   the thread and module look-ups. Linux has no such input path, so keybd_event is how a
   program or a test plays the keyboard: it updates the key state and calls the installed
   hooks, newest first, as Windows does for the thread's keyboard messages. It calls them
   on the caller's thread, which therefore should be the UI thread that installed them.
   Mono maps the dll names to this library through COM_Kit.dll.config. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdint.h>
#include <unistd.h>

typedef int (*HOOKPROC)(int nCode, intptr_t wParam, intptr_t lParam);

#define MAX_HOOKS 16
static HOOKPROC hooks[MAX_HOOKS];     /* slot i holds the hook whose handle is i + 1 */
static unsigned char keys[256];       /* bit 0x80: down, bit 0x01: toggled */
static intptr_t active_window;

int SetWindowsHookEx(int idHook, HOOKPROC lpfn, void *hMod, int threadId)
{
    if (idHook != 2 || !lpfn) return 0; /* WH_KEYBOARD only */
    for (int i = 0; i < MAX_HOOKS; i++)
        if (!hooks[i]) { hooks[i] = lpfn; return i + 1; }
    return 0;
}

int UnhookWindowsHookEx(int hhk)
{
    if (hhk < 1 || hhk > MAX_HOOKS || !hooks[hhk - 1]) return 0;
    hooks[hhk - 1] = 0;
    return 1;
}

/* Calls the hook installed before hhk (handles grow with time, so the next older one). */
static int call_from(int below, int nCode, intptr_t wParam, intptr_t lParam)
{
    for (int i = below - 1; i >= 0; i--)
        if (hooks[i]) return hooks[i](nCode, wParam, lParam);
    return 0;
}

int CallNextHookEx(int hhk, int nCode, intptr_t wParam, intptr_t lParam)
{
    return call_from(hhk - 1, nCode, wParam, lParam);
}

short GetKeyState(int nVirtKey)
{
    unsigned char s = keys[nVirtKey & 0xFF];
    return (short)(((s & 0x80) ? 0x8000 : 0) | (s & 0x01));
}

#define KEYEVENTF_EXTENDEDKEY 1
#define KEYEVENTF_KEYUP 2

void keybd_event(unsigned char bVk, unsigned char bScan, unsigned int dwFlags, uintptr_t dwExtraInfo)
{
    int up = (dwFlags & KEYEVENTF_KEYUP) != 0, was_down = (keys[bVk] & 0x80) != 0;
    if (up) keys[bVk] &= ~0x80;
    else { if (!was_down) keys[bVk] ^= 0x01; keys[bVk] |= 0x80; }
    /* lParam: repeat count 1, scan code, extended flag, ALT (VK_MENU 18) context,
       previous state (bit 30) and transition state (bit 31, set on release). */
    uint32_t lp = 1 | ((uint32_t)bScan << 16) | ((dwFlags & KEYEVENTF_EXTENDEDKEY) ? 1u << 24 : 0)
                | ((keys[18] & 0x80) ? 1u << 29 : 0) | (was_down ? 1u << 30 : 0) | (up ? 1u << 31 : 0);
    call_from(MAX_HOOKS, 0 /* HC_ACTION */, bVk, (intptr_t)(int32_t)lp);
}

/* Form handles are Mono's own, unknown here: 0 until a program tells which window is
   active through SetActiveWindow, as a click would on Windows. */
intptr_t GetActiveWindow(void) { return active_window; }

intptr_t SetActiveWindow(intptr_t hWnd)
{
    intptr_t old = active_window;
    active_window = hWnd;
    return old;
}

int GetCurrentThreadId(void) { return (int)gettid(); }

void *GetModuleHandle(const char *lpModuleName)
{
    return lpModuleName ? dlopen(lpModuleName, RTLD_LAZY | RTLD_NOLOAD) : dlopen(0, RTLD_LAZY);
}

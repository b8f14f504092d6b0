/*
 * Stand-in for Windows' user32.dll, for running the calculator under Mono on Linux.
 * The Windows low-level keyboard hook is part of the host and is not rebuilt: these three
 * calls only answer the ones SimpleCalc makes, so that me_Load, the hook callback and the
 * close run on.
 * No hook is installed, so F9 pressed in another application does nothing here.
 * src/app.config maps user32.dll to the library built from this file.
 */
#include <stdint.h>

/* Returns a non-zero hook handle. */
intptr_t SetWindowsHookEx(int idHook, void *lpfn, intptr_t hMod, unsigned int dwThreadId)
{
    return 1;
}

/* Returns success. */
intptr_t UnhookWindowsHookEx(intptr_t hhk)
{
    return 1;
}

/* No other hook is installed here, so there is no next hook to call; returns 0. */
intptr_t CallNextHookEx(intptr_t hhk, int nCode, intptr_t wParam, intptr_t lParam)
{
    return 0;
}

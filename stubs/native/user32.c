/* Stands in for user32.dll (Windows) under Mono on Linux: the entry points our code declares.
   Mono's WinForms keeps its windows to itself, so no window here takes a Win32 message: each call
   answers as a window that does not handle it. */
#include <stdint.h>

/* SendMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam): CharSet Ansi (014 UiFreezeScope,
   AutoSizingTextBox). SendMessage(IntPtr, int, IntPtr, string lp): CharSet Unicode (004, 014, 026
   cue banners). 0 is the "not handled" answer (DefWindowProc's for these messages). */
intptr_t SendMessageA(void *hWnd, int msg, intptr_t wParam, intptr_t lParam) { return 0; }
intptr_t SendMessageW(void *hWnd, int msg, intptr_t wParam, const uint16_t *lParam) { return 0; }

/* bool HideCaret(IntPtr hWnd): no caret of ours to hide, so FALSE as for a window without one. */
int HideCaret(void *hWnd) { return 0; }

/*
 * Stand-in for the Windows window manager library user32.dll, which does not exist under Mono.
 * Built as libuser32.so; holds only the four functions that WinAPI declares, for
 * frmMain.ForceMeToForeground: no active window is reported, and the others succeed.
 */
#include <string.h>

typedef struct { int left, top, right, bottom; } Win32Rect;
typedef struct {
    int cbSize, flags;
    void *hwndActive, *hwndFocus, *hwndCapture, *hwndMenuOwner, *hwndMoveSize, *hwndCaret;
    Win32Rect rcCaret;
} GUITHREADINFO;

int GetGUIThreadInfo(int idThread, GUITHREADINFO *info)
{
    (void)idThread;
    if (!info || info->cbSize != (int)sizeof(GUITHREADINFO)) return 0;
    memset(&info->flags, 0, sizeof(GUITHREADINFO) - sizeof(int));
    return 1;
}

int SetForegroundWindow(void *hWnd) { (void)hWnd; return 1; }

int GetWindowThreadProcessId(void *hWnd, int *processId)
{
    (void)hWnd;
    if (processId) *processId = 0;
    return 0;
}

int AttachThreadInput(int idAttach, int idAttachTo, int attach)
{
    (void)idAttach; (void)idAttachTo; (void)attach;
    return 1;
}

/*
 * Stand-in for the user32.dll calls that HSTouchTool (009_GarroVik) makes to bring its window to
 * the front (FrmMain.SetForegroundWindowEx). Under Mono the windows belong to the X11 driver of
 * System.Windows.Forms, which already raises the form (BringToFront); there is no Win32 window
 * manager to ask, so this library answers as a desktop where no other application owns the
 * foreground: there is no foreground window, every window of the program belongs to the
 * calling thread, and attaching input queues or raising a window succeeds without more to do.
 * Built by stubs/User32/User32.targets into libuser32stub.so; the program's .exe.config maps
 * User32.dll to it.
 */
#include <stdint.h>
#include <unistd.h>
#include <sys/syscall.h>

void *GetForegroundWindow(void) { return 0; }

/* The id of the thread that owns the window: none for a null window, else the caller's. */
intptr_t GetWindowThreadProcessId(void *hwnd, void *lpdwProcessId)
{
    (void)lpdwProcessId;
    return hwnd ? (intptr_t)syscall(SYS_gettid) : 0;
}

int AttachThreadInput(intptr_t idAttach, intptr_t idAttachTo, int fAttach)
{
    (void)idAttach; (void)idAttachTo; (void)fAttach;
    return 1;
}

int SetForegroundWindow(void *hwnd) { return hwnd != 0; }

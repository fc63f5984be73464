/* Stand-in for the Windows user32 functions that the program declares and calls itself
 * ("Declare Function ... Lib "user32""), which Mono cannot find on Linux. Built as libuser32.so
 * next to the program (Native.targets), where Mono looks for a library named "user32".
 * Only the functions on the program's paths are here: GetInputState, LockWindowUpdate,
 * SetActiveWindow, ReleaseCapture.
 * X11 has no redraw lock, so the window still paints; the lock itself keeps the Windows rules. */

/* The window whose drawing is locked; 0 when none is. */
static int locked_window = 0;

/* LockWindowUpdate: one window at a time may be locked. Locking while another lock is held
 * fails (0); 0 as the handle releases the lock. */
int LockWindowUpdate(int hwnd)
{
    if (hwnd == 0) {
        locked_window = 0;
        return 1;
    }
    if (locked_window != 0)
        return 0;
    locked_window = hwnd;
    return 1;
}

/* GetInputState: nonzero when mouse or keyboard input waits in the thread's queue. Mono's
 * Windows Forms keeps its own X11 queue, out of this library's sight, so none waits here (0)
 * and the callers skip their DoEvents. */
int GetInputState(void)
{
    return 0;
}

/* The window last made active through SetActiveWindow; 0 when none was. */
static int active_window = 0;

/* SetActiveWindow: makes hwnd the active window and returns the one active before it (0 when
 * none). Mono's own window manager connection is out of reach, so only the record changes. */
int SetActiveWindow(int hwnd)
{
    int previous = active_window;
    active_window = hwnd;
    return previous;
}

/* ReleaseCapture: releases the mouse capture. This library holds none (Mono's Windows Forms
 * keeps its own), so there is nothing to release and it succeeds (nonzero), as Windows does. */
int ReleaseCapture(void)
{
    return 1;
}

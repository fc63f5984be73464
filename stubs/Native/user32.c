/* Stand-in for the Windows user32 functions that the program declares and calls itself
 * ("Declare Function ... Lib "user32""), which Mono cannot find on Linux. Built as libuser32.so
 * next to the program (user32.targets), where Mono looks for a library named "user32".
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

/* Stand-in for the Windows user32 functions that the program declares and calls itself
 * ("Declare Function ... Lib "user32""), which Mono cannot find on Linux. Built as libuser32.so
 * next to the program (Native.targets), where Mono looks for a library named "user32".
 * Only the functions on the program's paths are here: GetInputState, LockWindowUpdate,
 * SetActiveWindow, ReleaseCapture, DestroyIcon.
 * X11 has no redraw lock, so the window still paints; the lock itself keeps the Windows rules.
 * GetInputState answers from the X display, over a connection of its own (libX11): nonzero
 * while a pointer button or a key is held down, or was at the previous call; 0 without a display. */
#include <X11/Xlib.h>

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
 * Windows Forms keeps its own X11 queue, out of this library's sight, so this library asks the
 * X display over a connection of its own (opened at the first call): input waits while a
 * pointer button or a key is held down now, or was held at the previous call, whose release
 * then still waits. A click shorter than the time between two calls is not seen. Without a
 * display, 0. */
int GetInputState(void)
{
    static Display *display;
    static int opened, held_before;
    Window root, child;
    int root_x, root_y, x, y, held = 0, i, result;
    unsigned int mask = 0;
    char keys[32];

    if (!opened) {
        opened = 1;
        display = XOpenDisplay(NULL);
    }
    if (display == NULL)
        return 0;
    XQueryPointer(display, DefaultRootWindow(display), &root, &child, &root_x, &root_y, &x, &y, &mask);
    held = (mask & (Button1Mask | Button2Mask | Button3Mask | Button4Mask | Button5Mask)) != 0;
    XQueryKeymap(display, keys);
    for (i = 0; i < 32; i++)
        held |= keys[i] != 0;
    result = held || held_before;
    held_before = held;
    return result;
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

/* DestroyIcon: destroys an icon handle made by Bitmap.GetHicon. Under Mono that handle is a
 * libgdiplus image of its own (Icon.FromHandle copies it again), so it is freed as an image. */
int GdipDisposeImage(void *image);

int DestroyIcon(void *hicon)
{
    return GdipDisposeImage(hicon) == 0;
}

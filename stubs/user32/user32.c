/* Stand-in for Windows' user32.dll LockWindowUpdate, as 001 and 008 call it, and SetActiveWindow, as 002's frmExporter
 * calls it, for Mono on Linux (whose WinForms has no user32). LockWindowUpdate(hwnd) locks one window at a time against
 * drawing: it fails (0) while another window is locked, and 0 as the handle releases the lock. The drawing itself is
 * Mono's, which this cannot hold back. SetActiveWindow(hwnd) keeps the handle as the active window and returns the one
 * before (0 at first); which window the window manager activates stays Mono's and its.
 * Build: gcc -shared -fPIC -o libuser32.so user32.c (see build.sh). */
static int locked, active;

/* The callers declare the handle as a 32-bit Integer. */
int LockWindowUpdate(int hwnd)
{
    if (hwnd == 0) { locked = 0; return 1; }
    if (locked != 0 && locked != hwnd) return 0;
    locked = hwnd;
    return 1;
}

int SetActiveWindow(int hwnd)
{
    int before = active;
    active = hwnd;
    return before;
}

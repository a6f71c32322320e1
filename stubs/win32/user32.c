/* Stand-in for user32.dll (not to be had here). Window placement, styles and shapes belong to
 * the window system (X11 under Mono): these answer plainly so that the programs' code goes on.
 * There are no native windows to find or enumerate. */
#include <string.h>

int SetWindowPos(int hwnd, int after, int x, int y, int cx, int cy, int flags) { return 1; }
int GetWindowLongA(int hwnd, int index) { return 0; }
int SetWindowLongA(int hwnd, int index, int value) { return 0; }
int SetWindowRgn(int hwnd, int rgn, int redraw) { return 1; }
int GetSystemMetrics(int index) { return 0; }
int FindWindowA(const char *cls, const char *title) { return 0; }
int EnumWindows(void *callback, int param) { return 1; }
int GetWindowThreadProcessId(int hwnd, int *pid) { if (pid) *pid = 0; return 0; }
int GetClassNameA(int hwnd, char *buf, int size) { if (buf && size > 0) *buf = 0; return 0; }
int GetWindowTextA(int hwnd, char *buf, int size) { if (buf && size > 0) *buf = 0; return 0; }

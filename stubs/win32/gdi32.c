/* Stand-in for gdi32.dll (not to be had here). Window regions belong to the window system:
 * regions are handed out as handles and combining answers "complex region", so that the
 * programs' code goes on. */
static int last_region;

int CreateRectRgn(int x1, int y1, int x2, int y2) { return ++last_region; }
int CombineRgn(int dest, int src1, int src2, int mode) { return 3; }
int DeleteObject(int obj) { return 1; }

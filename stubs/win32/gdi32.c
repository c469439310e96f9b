/* Stand-in for gdi32.dll's BitBlt, built into libgdi32.so: the handles given are not Windows
   device contexts, so the copy fails as Windows fails it (FALSE). */
int BitBlt(void *dest, int x, int y, int w, int h, void *src, int xs, int ys, int rop) { return 0; }

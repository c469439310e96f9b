/* Stand-in for mpcinfo.dll (Media Player Classic's now-playing helper), built into libmpcinfo.so:
   Media Player Classic can't run here, so no player window is ever found and every export
   returns 0, returning no data. */
int file(void *h1, void *h2, char *data, char *parms, int b1, int b2) { return 0; }
int size(void *h1, void *h2, char *data, char *parms, int b1, int b2) { return 0; }
int pos(void *h1, void *h2, char *data, char *parms, int b1, int b2) { return 0; }
int info(void *h1, void *h2, char *data, char *parms, int b1, int b2) { return 0; }
int stopped(void *h1, void *h2, char *data, char *parms, int b1, int b2) { return 0; }
int paused(void *h1, void *h2, char *data, char *parms, int b1, int b2) { return 0; }
int running(void *h1, void *h2, char *data, char *parms, int b1, int b2) { return 0; }

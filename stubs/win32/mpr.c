/* Stand-in for mpr.dll, built into libmpr.so: no drive here is a network connection, so
   Windows' ERROR_NOT_CONNECTED (2250) is the answer. */
int WNetGetConnectionA(const char *local, char *remote, int *length) { return 2250; }

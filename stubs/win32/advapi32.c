/* Stand-in for the advapi32.dll token calls, built into libadvapi32.so: there is no Windows
   token here, so the process is taken to hold every privilege it asks for, as an administrator's
   does. */
int OpenProcessToken(void *process, int access, void **token) { if (token) *token = (void *)1; return 1; }
int LookupPrivilegeValueA(const char *system, const char *name, long long *luid) { if (luid) *luid = 19; return name != 0; }
int AdjustTokenPrivileges(void *token, int disable_all, void *state, int length, void *previous, void *returned) { return token != 0; }

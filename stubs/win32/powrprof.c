/* Stand-in for powrprof.dll's SetSuspendState, built into libpowrprof.so: the machine is not put
   to sleep; the request is appended to power_requests.txt beside this library. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdio.h>
#include <string.h>

int SetSuspendState(int hibernate, int force_critical, int disable_wake_event)
{
    Dl_info info;
    char path[4096];
    FILE *f;
    if (!dladdr((void *)SetSuspendState, &info) || !info.dli_fname) return 0;
    snprintf(path, sizeof path, "%s", info.dli_fname);
    strcpy(strrchr(path, '/') ? strrchr(path, '/') + 1 : path, "power_requests.txt");
    if (!(f = fopen(path, "a"))) return 0;
    fprintf(f, "SetSuspendState hibernate=%d\n", hibernate);
    fclose(f);
    return 1;
}

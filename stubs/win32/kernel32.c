/* Stand-in for the kernel32.dll drive call, built into libkernel32.so: an existing folder
   answers as a fixed drive (3), anything else as a path with no drive (1), as Windows does. */
#include <sys/stat.h>

int GetDriveTypeA(const char *root)
{
    struct stat st;
    if (root && stat(root, &st) == 0 && S_ISDIR(st.st_mode)) return 3;
    return 1;
}

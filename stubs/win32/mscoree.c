/* Stand-in for mscoree.dll's GetCORSystemDirectory, built into libmscoree.so: answers with the
   folder of this machine's framework (Mono's 4.5 profile), as a UTF-16 string. */
#include <string.h>

int GetCORSystemDirectory(unsigned short *buffer, int size, int *length)
{
    const char *dir = "/usr/lib/mono/4.5/";
    int i, n = strlen(dir);
    if (length) *length = n + 1;
    if (!buffer || size < n + 1) return 0x8007007A; /* ERROR_INSUFFICIENT_BUFFER */
    for (i = 0; i <= n; i++) buffer[i] = (unsigned char)dir[i];
    return 0;
}

/* Stand-in for Windows' kernel32.dll: CloseHandle on a Linux file descriptor. */
#include <stdint.h>
#include <unistd.h>

int CloseHandle(void *handle)
{
    return close((int)(intptr_t)handle) == 0;
}

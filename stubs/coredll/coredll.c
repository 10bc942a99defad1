/* Stand-in for Windows CE's coredll.dll, with only the two functions that TAutoinstall calls.
 * The build compiles it into libcoredll.so beside TAutoinstall.exe.
 * The device's OEM name is taken from the environment variable OEMINFO; with none set the
 * query fails, as it does on a device that has no OEM name. */
#include <stdint.h>
#include <stdlib.h>
#include <time.h>

#define SPI_GETOEMINFO 258

void Sleep(uint32_t milliseconds)
{
    struct timespec wait = { milliseconds / 1000, (milliseconds % 1000) * 1000000L };
    nanosleep(&wait, NULL);
}

/* Writes the OEM name as UTF-16 (little-endian) with a closing zero into the buffer of
 * bufferSize bytes and returns TRUE; returns FALSE for other actions or when no name is set. */
int SystemParametersInfo(int action, int bufferSize, unsigned char *buffer, int winIni)
{
    const char *name = getenv("OEMINFO");
    int i;
    if (action != SPI_GETOEMINFO || name == NULL || name[0] == 0)
        return 0;
    for (i = 0; name[i] != 0 && 2 * i + 3 < bufferSize; i++) {
        buffer[2 * i] = (unsigned char)name[i];
        buffer[2 * i + 1] = 0;
    }
    buffer[2 * i] = 0;
    buffer[2 * i + 1] = 0;
    return 1;
}

/* A plain stand-in for Windows' avicap32.dll and user32, so that UsingWebcam runs under Mono
 * on a machine with no Windows DLLs and no webcam. Mono loads it for Lib "avicap32.dll" as
 * libavicap32.so, found on LD_LIBRARY_PATH.
 *
 * Its capture drivers are named by the user in AVICAP32_DRIVERS, separated by ';'
 * (for example "USB Camera;Laptop Camera"); unset or empty means no camera.
 * Each call that it takes is told in one line on standard error. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

/* Copies the name of driver index into buf (size n); 0 where no driver has that index. */
static int driver_name(int index, char *buf, int n)
{
    const char *p = getenv("AVICAP32_DRIVERS");
    size_t len;

    if (p == NULL || *p == '\0' || index < 0 || index > 9)
        return 0;
    for (; index > 0; index--) {
        p = strchr(p, ';');
        if (p == NULL)
            return 0;
        p++;
    }
    len = strcspn(p, ";");
    if (n > 0) {
        if (len > (size_t)n - 1)
            len = n - 1;
        memcpy(buf, p, len);
        buf[len] = '\0';
    }
    return 1;
}

int capGetDriverDescriptionA(short index, char *name, int cbName, char *ver, int cbVer)
{
    if (!driver_name(index, name, cbName)) {
        fprintf(stderr, "avicap32: capGetDriverDescriptionA(%d): no driver\n", index);
        return 0;
    }
    if (cbVer > 0)
        snprintf(ver, cbVer, "stand-in 1.0");
    fprintf(stderr, "avicap32: capGetDriverDescriptionA(%d): \"%s\"\n", index, name);
    return 1;
}

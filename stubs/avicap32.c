/* A plain stand-in for Windows' avicap32.dll and user32, so that UsingWebcam runs under Mono
 * on a machine with no Windows DLLs and no webcam. Mono loads it for Lib "avicap32.dll" as
 * libavicap32.so and for Lib "user32" as libuser32.so, a link to the same file, found on
 * LD_LIBRARY_PATH; so both share one table of capture windows.
 *
 * Its capture drivers are named by the user in AVICAP32_DRIVERS, separated by ';'
 * (for example "USB Camera;Laptop Camera"); unset or empty means no camera.
 * It shows no video: each call that it takes is told in one line on standard error. */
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

#define WM_CAP_START 0x400
#define WM_CAP_DRIVER_CONNECT (WM_CAP_START + 10)
#define WM_CAP_DRIVER_DISCONNECT (WM_CAP_START + 11)
#define WM_CAP_FILE_SAVEAS (WM_CAP_START + 23)
#define WM_CAP_SET_PREVIEW (WM_CAP_START + 50)
#define WM_CAP_SET_PREVIEWRATE (WM_CAP_START + 52)
#define WM_CAP_SET_SCALE (WM_CAP_START + 53)
#define WM_CAP_SEQUENCE (WM_CAP_START + 62)
#define MAX_WINDOWS 64

/* A capture window; hwnd 0 marks a free place. */
struct capture_window {
    int hwnd, parent, width, height;
    int driver; /* the connected driver's index, or -1 */
};

static struct capture_window windows[MAX_WINDOWS];
static int last_hwnd;

/* The window with that handle; with 0, a free place. */
static struct capture_window *find_window(int hwnd)
{
    int i;

    for (i = 0; i < MAX_WINDOWS; i++)
        if (windows[i].hwnd == hwnd)
            return &windows[i];
    return NULL;
}

int capCreateCaptureWindowA(const char *title, int style, int x, int y, int width, short height,
                            int parent, int id)
{
    struct capture_window *w = find_window(0);

    if (w == NULL) {
        fprintf(stderr, "avicap32: capCreateCaptureWindowA(\"%s\"): no room\n", title);
        return 0;
    }
    w->hwnd = ++last_hwnd;
    w->parent = parent;
    w->width = width;
    w->height = height;
    w->driver = -1;
    fprintf(stderr, "avicap32: capCreateCaptureWindowA(\"%s\", style 0x%x, %d,%d %dx%d, parent %d, id %d): hwnd %d\n",
            title, style, x, y, width, height, parent, id, w->hwnd);
    return w->hwnd;
}

/* The capture file: the real default is C:\CAPTURE.AVI; here it is CAPTURE.AVI in the temp folder. */
static const char *capture_file(void)
{
    static char path[4096];
    const char *tmp = getenv("TMPDIR");

    snprintf(path, sizeof path, "%s/CAPTURE.AVI", tmp != NULL && *tmp != '\0' ? tmp : "/tmp");
    return path;
}

static void put32(FILE *f, unsigned v)
{
    fputc(v & 0xff, f);
    fputc(v >> 8 & 0xff, f);
    fputc(v >> 16 & 0xff, f);
    fputc(v >> 24, f);
}

static void put16(FILE *f, unsigned v)
{
    fputc(v & 0xff, f);
    fputc(v >> 8 & 0xff, f);
}

#define WIDTH 160
#define HEIGHT 120
#define FRAMES 10
#define FRAME_SIZE (WIDTH * HEIGHT * 3)

/* Records FRAMES frames of a moving pattern as an uncompressed AVI at 10 frames a second. */
static int record(const char *path)
{
    FILE *f = fopen(path, "wb");
    unsigned movi = 4 + FRAMES * (8 + FRAME_SIZE), hdrl = 4 + 64 + 12 + 64 + 48;
    int i, x, y;

    if (f == NULL)
        return 0;
    fputs("RIFF", f);
    put32(f, 4 + 8 + hdrl + 8 + movi + 8 + FRAMES * 16);
    fputs("AVI LIST", f);
    put32(f, hdrl);
    fputs("hdrlavih", f);
    put32(f, 56);
    put32(f, 100000);                 /* microseconds a frame */
    put32(f, FRAME_SIZE * 10);        /* bytes a second */
    put32(f, 0);
    put32(f, 0x10);                   /* AVIF_HASINDEX */
    put32(f, FRAMES);
    put32(f, 0);
    put32(f, 1);                      /* streams */
    put32(f, FRAME_SIZE);
    put32(f, WIDTH);
    put32(f, HEIGHT);
    for (i = 0; i < 4; i++)
        put32(f, 0);
    fputs("LIST", f);
    put32(f, 4 + 64 + 48);
    fputs("strlstrh", f);
    put32(f, 56);
    fputs("vidsDIB ", f);
    put32(f, 0);                      /* flags */
    put32(f, 0);                      /* priority and language */
    put32(f, 0);                      /* initial frames */
    put32(f, 1);                      /* scale */
    put32(f, 10);                     /* rate: 10 / 1 frames a second */
    put32(f, 0);                      /* start */
    put32(f, FRAMES);
    put32(f, FRAME_SIZE);
    put32(f, 0xffffffff);             /* quality */
    put32(f, 0);                      /* sample size */
    put16(f, 0);
    put16(f, 0);
    put16(f, WIDTH);
    put16(f, HEIGHT);
    fputs("strf", f);
    put32(f, 40);                     /* BITMAPINFOHEADER */
    put32(f, 40);
    put32(f, WIDTH);
    put32(f, HEIGHT);
    put16(f, 1);
    put16(f, 24);
    put32(f, 0);                      /* BI_RGB */
    put32(f, FRAME_SIZE);
    for (i = 0; i < 4; i++)
        put32(f, 0);
    fputs("LIST", f);
    put32(f, movi);
    fputs("movi", f);
    for (i = 0; i < FRAMES; i++) {
        fputs("00db", f);
        put32(f, FRAME_SIZE);
        for (y = 0; y < HEIGHT; y++)
            for (x = 0; x < WIDTH; x++) {
                fputc((x + i * 16) & 0xff, f);
                fputc(y * 2, f);
                fputc(i * 25, f);
            }
    }
    fputs("idx1", f);
    put32(f, FRAMES * 16);
    for (i = 0; i < FRAMES; i++) {
        fputs("00db", f);
        put32(f, 0x10);               /* AVIIF_KEYFRAME */
        put32(f, 4 + i * (8 + FRAME_SIZE));
        put32(f, FRAME_SIZE);
    }
    return fclose(f) == 0;
}

/* Copies the capture file to path. */
static int save_as(const char *path)
{
    FILE *in = fopen(capture_file(), "rb"), *out;
    char buf[8192];
    size_t n;
    int ok;

    if (in == NULL)
        return 0;
    out = fopen(path, "wb");
    if (out == NULL) {
        fclose(in);
        return 0;
    }
    while ((n = fread(buf, 1, sizeof buf, in)) > 0 && fwrite(buf, 1, n, out) == n)
        ;
    ok = !ferror(in) && !ferror(out);
    fclose(in);
    return fclose(out) == 0 && ok;
}

int SendMessageA(int hwnd, int msg, int wParam, long lParam)
{
    struct capture_window *w = hwnd != 0 ? find_window(hwnd) : NULL;
    char name[80];

    if (w == NULL) {
        fprintf(stderr, "user32: SendMessageA(hwnd %d, 0x%x): no such window\n", hwnd, msg);
        return 0;
    }
    if (msg == WM_CAP_DRIVER_CONNECT) {
        if (!driver_name(wParam, name, sizeof name)) {
            fprintf(stderr, "user32: SendMessageA(hwnd %d, WM_CAP_DRIVER_CONNECT, %d): no driver\n", hwnd, wParam);
            return 0;
        }
        w->driver = wParam;
        fprintf(stderr, "user32: SendMessageA(hwnd %d, WM_CAP_DRIVER_CONNECT, %d): connected to \"%s\"\n",
                hwnd, wParam, name);
        return 1;
    }
    if (msg == WM_CAP_FILE_SAVEAS) {
        int ok = save_as((const char *)lParam);

        fprintf(stderr, "user32: SendMessageA(hwnd %d, WM_CAP_FILE_SAVEAS, \"%s\"): %s\n",
                hwnd, (const char *)lParam, ok ? "saved" : "not saved");
        return ok;
    }
    if (w->driver < 0) {
        fprintf(stderr, "user32: SendMessageA(hwnd %d, 0x%x): no driver connected\n", hwnd, msg);
        return 0;
    }
    switch (msg) {
    case WM_CAP_DRIVER_DISCONNECT:
        fprintf(stderr, "user32: SendMessageA(hwnd %d, WM_CAP_DRIVER_DISCONNECT): driver %d disconnected\n",
                hwnd, w->driver);
        w->driver = -1;
        return 1;
    case WM_CAP_SET_SCALE:
        fprintf(stderr, "user32: SendMessageA(hwnd %d, WM_CAP_SET_SCALE, %d)\n", hwnd, wParam);
        return 1;
    case WM_CAP_SET_PREVIEWRATE:
        fprintf(stderr, "user32: SendMessageA(hwnd %d, WM_CAP_SET_PREVIEWRATE, %d ms)\n", hwnd, wParam);
        return 1;
    case WM_CAP_SET_PREVIEW:
        fprintf(stderr, "user32: SendMessageA(hwnd %d, WM_CAP_SET_PREVIEW, %d)\n", hwnd, wParam);
        return 1;
    case WM_CAP_SEQUENCE:
        if (!record(capture_file())) {
            fprintf(stderr, "user32: SendMessageA(hwnd %d, WM_CAP_SEQUENCE): cannot write %s\n", hwnd, capture_file());
            return 0;
        }
        fprintf(stderr, "user32: SendMessageA(hwnd %d, WM_CAP_SEQUENCE): %d frames of %dx%d from driver %d in %s\n",
                hwnd, FRAMES, WIDTH, HEIGHT, w->driver, capture_file());
        return 1;
    }
    fprintf(stderr, "user32: SendMessageA(hwnd %d, 0x%x): not taken\n", hwnd, msg);
    return 0;
}

int SetWindowPos(int hwnd, int after, int x, int y, int cx, int cy, int flags)
{
    struct capture_window *w = hwnd != 0 ? find_window(hwnd) : NULL;

    if (w == NULL) {
        fprintf(stderr, "user32: SetWindowPos(hwnd %d): no such window\n", hwnd);
        return 0;
    }
    w->width = cx;
    w->height = cy;
    fprintf(stderr, "user32: SetWindowPos(hwnd %d, flags 0x%x): sized to %dx%d in parent %d\n",
            hwnd, flags, w->width, w->height, w->parent);
    return 1;
}

int DestroyWindow(int hwnd)
{
    struct capture_window *w = hwnd != 0 ? find_window(hwnd) : NULL;

    fprintf(stderr, "user32: DestroyWindow(hwnd %d)%s\n", hwnd, w == NULL ? ": no such window" : "");
    if (w == NULL)
        return 0;
    w->hwnd = 0;
    return 1;
}

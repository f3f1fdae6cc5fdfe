/*
 * Stand-in for the Windows entry points the project imports (kernel32, user32), built as
 * libwinstub.so and reached through Mono dllmap entries in each importing assembly's
 * <name>.dll.config. Not Windows: each call does the nearest real thing on Linux.
 */
#include <dlfcn.h>
#include <fcntl.h>
#include <stdint.h>
#include <unistd.h>

/* kernel32 _lopen: opens the file with the requested access; -1 (HFILE_ERROR) when it cannot. */
intptr_t _lopen(const char *path, int mode)
{
    int flags = (mode & 3) == 2 ? O_RDWR : (mode & 3) == 1 ? O_WRONLY : O_RDONLY;
    return open(path, flags | O_CLOEXEC);
}

int CloseHandle(intptr_t handle)
{
    return close((int)handle) == 0;
}

/*
 * user32 GetDC/ReleaseDC: a device context is a libgdiplus graphics over a small screen-like
 * bitmap, which Graphics.FromHdc accepts; it measures and draws as a 96 dpi screen would.
 */
typedef int (*gdip_fn)();
static void *gdiplus;

static gdip_fn gdip(const char *name)
{
    if (!gdiplus)
        gdiplus = dlopen("libgdiplus.so.0", RTLD_NOW | RTLD_GLOBAL);
    return gdiplus ? (gdip_fn)dlsym(gdiplus, name) : 0;
}

void *GetDC(void *hwnd)
{
    void *bitmap = 0, *graphics = 0, *hdc = 0;
    (void)hwnd;
    if (!gdip("GdipCreateBitmapFromScan0"))
        return 0;
    if (gdip("GdipCreateBitmapFromScan0")(1, 1, 0, 0x26200A, (void *)0, &bitmap) != 0)
        return 0;
    if (gdip("GdipGetImageGraphicsContext")(bitmap, &graphics) != 0
        || gdip("GdipGetDC")(graphics, &hdc) != 0)
        return 0;
    return hdc;
}

int ReleaseDC(void *hwnd, void *hdc)
{
    (void)hwnd;
    if (!hdc || !gdip("GdipReleaseDC"))
        return 0;
    /* For a bitmap's graphics the device context is the graphics itself. */
    gdip("GdipReleaseDC")(hdc, hdc);
    gdip("GdipDeleteGraphics")(hdc);
    return 1;
}

/* user32 GetAsyncKeyState: no keyboard is read here, so no key is ever down. */
short GetAsyncKeyState(int key)
{
    (void)key;
    return 0;
}

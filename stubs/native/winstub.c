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

/*
 * Snow's canvas (added for its tests; the renderer issue owns the real versions): a plain GL
 * "context" that lets the code run without drawing anywhere. gl* calls go to Mesa's libGL, which
 * ignores them while no context is current.
 */
#include <string.h>
#include <strings.h>

void *LoadLibrary(const char *name)
{
    return dlopen(name && strcasecmp(name, "opengl32.dll") == 0 ? "libGL.so.1" : name, RTLD_NOW | RTLD_GLOBAL);
}

int ChoosePixelFormat(void *hdc, const void *pfd) { (void)hdc; (void)pfd; return 1; }
int SetPixelFormat(void *hdc, int format, const void *pfd) { (void)hdc; (void)format; (void)pfd; return 1; }
int SwapBuffers(void *hdc) { (void)hdc; return 1; }
int wglDescribePixelFormat(void *hdc, int format, unsigned size, void *pfd) { (void)hdc; (void)format; (void)size; (void)pfd; return 1; }
void *wglCreateContext(void *hdc) { (void)hdc; return (void *)1; }
int wglDeleteContext(void *hglrc) { (void)hglrc; return 1; }
int wglMakeCurrent(void *hdc, void *hglrc) { (void)hdc; (void)hglrc; return 1; }
void *ImmGetContext(void *hwnd) { (void)hwnd; return 0; }
void *ImmAssociateContext(void *hwnd, void *himc) { (void)hwnd; (void)himc; return 0; }
/* No key is reported down: the control sees only the keys its window events bring. */
short GetAsyncKeyState(int vkey) { (void)vkey; return 0; }

/* user32 MapVirtualKey, MAPVK_VK_TO_CHAR (2) only: the character a US keyboard key types. */
unsigned MapVirtualKey(unsigned code, unsigned type)
{
    static const char oem[] = ";=,-./`";
    if (type != 2) return 0;
    if ((code >= '0' && code <= '9') || (code >= 'A' && code <= 'Z') || code == ' ') return code;
    if (code >= 0x60 && code <= 0x69) return '0' + code - 0x60;
    if (code >= 0xBA && code <= 0xC0) return (unsigned char)oem[code - 0xBA];
    switch (code) { case 0x6A: return '*'; case 0x6B: return '+'; case 0x6D: return '-'; case 0x6E: return '.'; case 0x6F: return '/'; }
    return 0;
}

/*
 * Stand-in for the Windows entry points the project imports (kernel32, user32, gdi32, imm32 and
 * opengl32's wgl*), built as libwinstub.so and reached through the Mono dllmap in winstub.dll.config
 * (or an importing assembly's own <name>.dll.config); gl* and glu* go to Mesa's libGL/libGLU.
 * Not Windows: each call does the nearest real thing on Linux.
 */
#include <dlfcn.h>
#include <fcntl.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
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

/*
 * A window's device context (GetDC of a real window) is an X window instead: under Mono a
 * control's Handle is its X window id. wgl* and SwapBuffers draw into it through GLX, over a
 * display connection of our own on $DISPLAY.
 */
#define XDC_MAGIC 0x58444357u
struct xdc { unsigned magic; int format; unsigned long win; struct { void *visual; unsigned long id; char rest[48]; } *vi; };
static void *x11, *libgl, *dpy;

static void *xsym(const char *name)
{
    void *f = x11 ? dlsym(x11, name) : 0;
    return f ? f : libgl ? dlsym(libgl, name) : 0;
}
#define XP(name) ((void *(*)())xsym(name))
#define XI(name) ((int (*)())xsym(name))

static void *display(void)
{
    static int tried;
    if (!tried) {
        tried = 1;
        x11 = dlopen("libX11.so.6", RTLD_NOW | RTLD_GLOBAL);
        libgl = dlopen("libGL.so.1", RTLD_NOW | RTLD_GLOBAL);
        if (xsym("XOpenDisplay") && xsym("glXCreateContext"))
            dpy = XP("XOpenDisplay")((void *)0);
    }
    return dpy;
}

static struct xdc *as_xdc(void *hdc)
{
    return hdc && ((struct xdc *)hdc)->magic == XDC_MAGIC ? hdc : 0;
}

/* The window's own visual is the one pixel format (index 1) a window offers, if GLX can draw with it. */
static int window_format(struct xdc *dc)
{
    struct { int geometry[6]; void *visual; char rest[128]; } wa;
    int n, gl = 0;
    if (!dc->vi && XI("XGetWindowAttributes")(dpy, dc->win, &wa)) {
        unsigned long tmpl[8] = { 0, (unsigned long)XP("XVisualIDFromVisual")(wa.visual) };
        dc->vi = XP("XGetVisualInfo")(dpy, 1L /* VisualIDMask */, tmpl, &n);
    }
    return dc->vi && XI("glXGetConfig")(dpy, dc->vi, 1 /* GLX_USE_GL */, &gl) == 0 && gl;
}

void *GetDC(void *hwnd)
{
    void *bitmap = 0, *graphics = 0, *hdc = 0;
    if (hwnd && display()) {
        struct xdc *dc = calloc(1, sizeof *dc);
        dc->magic = XDC_MAGIC;
        dc->win = (unsigned long)hwnd;
        return dc;
    }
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
    struct xdc *dc = as_xdc(hdc);
    (void)hwnd;
    if (dc) {
        if (dc->vi)
            XI("XFree")(dc->vi);
        free(dc);
        return 1;
    }
    if (!hdc || !gdip("GdipReleaseDC"))
        return 0;
    /* For a bitmap's graphics the device context is the graphics itself. */
    gdip("GdipReleaseDC")(hdc, hdc);
    gdip("GdipDeleteGraphics")(hdc);
    return 1;
}

/* gdi32 pixel formats: index 1 is the window's visual; 0 (no format) when GLX cannot use it. */
int ChoosePixelFormat(void *hdc, const void *pfd)
{
    struct xdc *dc = as_xdc(hdc);
    (void)pfd;
    return dc && window_format(dc) ? 1 : 0;
}

int SetPixelFormat(void *hdc, int format, const void *pfd)
{
    struct xdc *dc = as_xdc(hdc);
    (void)pfd;
    if (!dc || format != 1 || !window_format(dc))
        return 0;
    dc->format = format;
    return 1;
}

/* Fills a PIXELFORMATDESCRIPTOR with what GLX reports for the window's visual. */
int wglDescribePixelFormat(void *hdc, int format, unsigned size, unsigned char *pfd)
{
    struct xdc *dc = as_xdc(hdc);
    int v[6] = { 0 }, i;
    static const int attrs[6] = { 5 /* DOUBLEBUFFER */, 2 /* BUFFER_SIZE */, 8, 9, 10, 11 /* RGBA */ };
    if (!dc || !window_format(dc))
        return 0;
    if (pfd && format == 1 && size >= 40) {
        for (i = 0; i < 6; i++)
            XI("glXGetConfig")(dpy, dc->vi, attrs[i], &v[i]);
        memset(pfd, 0, 40);
        pfd[0] = 40;                                      /* nSize */
        pfd[2] = 1;                                       /* nVersion */
        pfd[4] = 0x24 | (v[0] ? 1 : 0);                   /* draw to window, OpenGL, double buffer */
        pfd[9] = v[1];                                    /* cColorBits; iPixelType 0 = RGBA */
        for (i = 0; i < 4; i++)
            pfd[10 + 2 * i] = v[2 + i];                   /* red, green, blue, alpha bits */
        XI("glXGetConfig")(dpy, dc->vi, 12 /* DEPTH_SIZE */, &v[0]);
        XI("glXGetConfig")(dpy, dc->vi, 13 /* STENCIL_SIZE */, &v[1]);
        pfd[23] = v[0];
        pfd[24] = v[1];
    }
    return 1;
}

/* opengl32 wgl*: a GLX context on the window's visual; none (0) without a pixel format, and then
   gl* calls have no current context and do nothing. */
void *wglCreateContext(void *hdc)
{
    struct xdc *dc = as_xdc(hdc);
    return dc && dc->format == 1 ? XP("glXCreateContext")(dpy, dc->vi, (void *)0, 1) : 0;
}

int wglMakeCurrent(void *hdc, void *hglrc)
{
    struct xdc *dc = as_xdc(hdc);
    if (!hglrc)
        return dpy ? XI("glXMakeCurrent")(dpy, 0UL, (void *)0) : 1;
    return dc && dpy ? XI("glXMakeCurrent")(dpy, dc->win, hglrc) : 0;
}

int wglDeleteContext(void *hglrc)
{
    if (!hglrc || !dpy)
        return 0;
    XI("glXDestroyContext")(dpy, hglrc);
    return 1;
}

/*
 * A static field of Mono's WinForms X11 driver (XplatUIX11), read through Mono's embedding API in
 * this process; 0 before WinForms has started.
 */
#define MONO(name) ((void *(*)())dlsym(RTLD_DEFAULT, name))

static void *x11_driver(const char *field)
{
    void *image, *cls, *value = 0;
    if (MONO("mono_image_loaded") && (image = MONO("mono_image_loaded")("System.Windows.Forms"))
        && (cls = MONO("mono_class_from_name")(image, "System.Windows.Forms", "XplatUIX11")))
        MONO("mono_field_static_get_value")(MONO("mono_class_vtable")(MONO("mono_domain_get")(), cls),
            MONO("mono_class_get_field_from_name")(cls, field), &value);
    return value;
}

int SwapBuffers(void *hdc)
{
    struct xdc *dc = as_xdc(hdc);
    void *winforms = x11_driver("DisplayHandle");
    if (!dc || !dpy)
        return 0;
    /* What WinForms drew on its own display connection (a paint's background, filled before
       OnPaint draws the frame) reaches the window first, so the frame lands on top, as on Windows. */
    if (winforms)
        XI("XSync")(winforms, 0);
    /* A single-buffered visual ignores the swap: finishing pushes what was drawn to the window. */
    XI("glFinish")();
    XI("glXSwapBuffers")(dpy, dc->win);
    return 1;
}

/* kernel32 LoadLibrary: the Windows GL libraries are Mesa's here. */
void *LoadLibrary(const char *name)
{
    if (!strcasecmp(name, "opengl32.dll"))
        name = "libGL.so.1";
    else if (!strcasecmp(name, "glu32.dll"))
        name = "libGLU.so.1";
    return dlopen(name, RTLD_NOW | RTLD_GLOBAL);
}

/*
 * user32 GetAsyncKeyState: read from the key state table that Mono's WinForms message loop keeps
 * from X key events (XplatUIX11.Keyboard.key_state_table, by virtual key, 0x80 = down). 0 before
 * WinForms has started.
 */
short GetAsyncKeyState(int vkey)
{
    void *keyboard = vkey < 0 || vkey > 255 ? 0 : x11_driver("Keyboard"), *table = 0;
    if (keyboard)
        MONO("mono_field_get_value")(keyboard, MONO("mono_class_get_field_from_name")(
            MONO("mono_object_get_class")(keyboard), "key_state_table"), &table);
    if (!table)
        return 0;
    return *(unsigned char *)MONO("mono_array_addr_with_size")(table, 1, (uintptr_t)vkey) & 0x80 ? (short)0x8000 : 0;
}

/* user32 MapVirtualKey, type 2 (MAPVK_VK_TO_CHAR) as a US keyboard maps it; 0 for keys without a character. */
int MapVirtualKey(unsigned code, unsigned type)
{
    static const char oem[] = ";=,-./`";                 /* VK_OEM_1 (0xBA) .. VK_OEM_3 (0xC0) */
    static const char oem2[] = "[\\]'";                 /* VK_OEM_4 (0xDB) .. VK_OEM_7 (0xDE) */
    if (type != 2)
        return 0;
    if ((code >= '0' && code <= '9') || (code >= 'A' && code <= 'Z') || code == ' ' || code == 8 || code == 9 || code == 13 || code == 27)
        return code;
    if (code >= 0x60 && code <= 0x69)
        return '0' + code - 0x60;                         /* number pad digits */
    if (code >= 0x6A && code <= 0x6F)
        return "*+,-./"[code - 0x6A];
    if (code >= 0xBA && code <= 0xC0)
        return oem[code - 0xBA];
    if (code >= 0xDB && code <= 0xDE)
        return oem2[code - 0xDB];
    return 0;
}

/* imm32: no input method runs here; each window keeps the input context associated with it (its
   own default one until ImmAssociateContext changes it). */
static struct { void *hwnd, *himc; } imm[64];

static int imm_slot(void *hwnd)
{
    int i;
    for (i = 0; i < 64 && imm[i].hwnd && imm[i].hwnd != hwnd; i++)
        ;
    if (i < 64 && !imm[i].hwnd) {
        imm[i].hwnd = hwnd;
        imm[i].himc = hwnd;
    }
    return hwnd && i < 64 ? i : -1;
}

void *ImmGetContext(void *hwnd)
{
    int i = imm_slot(hwnd);
    return i < 0 ? 0 : imm[i].himc;
}

void *ImmAssociateContext(void *hwnd, void *himc)
{
    int i = imm_slot(hwnd);
    void *old = i < 0 ? 0 : imm[i].himc;
    if (i >= 0)
        imm[i].himc = himc;
    return old;
}

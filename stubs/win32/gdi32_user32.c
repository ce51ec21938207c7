/*
 * Stand-in for the parts of gdi32.dll and user32.dll that 013 (Ixnetra.News.UI.Components) calls:
 * CurrentMachine (CreateDC, GetDeviceCaps, DeleteDC: the colour depth of the screen) and Window
 * (SendMessage: WM_SETREDRAW and the rich edit event mask around bulk updates).
 *
 * A display DC is a connection to the X server named by $DISPLAY (libX11 is loaded at run time),
 * and GetDeviceCaps answers from that screen. SendMessage cannot reach a Windows Forms window from
 * native code under Mono (Mono's forms deliver their messages in managed code), so it delivers
 * nothing and answers 0: redraw stays on and an event mask reads as none set.
 */
#include <dlfcn.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

#define EXPORT __attribute__((visibility("default")))

/* GetDeviceCaps indexes */
#define GDC_HORZSIZE   4
#define GDC_VERTSIZE   6
#define GDC_HORZRES    8
#define GDC_VERTRES   10
#define GDC_BITSPIXEL 12
#define GDC_PLANES    14
#define GDC_LOGPIXELSX 88
#define GDC_LOGPIXELSY 90

typedef void *(*x_open_display_fn)(const char *);
typedef int (*x_close_display_fn)(void *);
typedef int (*x_default_screen_fn)(void *);
typedef int (*x_screen_int_fn)(void *, int);

typedef struct display_dc {
    uint32_t magic;
    void *display;
    int screen;
} display_dc;

#define DISPLAY_DC_MAGIC 0x44435831u /* "DCX1" */

static void *x11;
static x_open_display_fn x_open_display;
static x_close_display_fn x_close_display;
static x_default_screen_fn x_default_screen;
static x_screen_int_fn x_default_depth, x_display_width, x_display_height, x_display_width_mm, x_display_height_mm;

static int load_x11(void)
{
    if (x11) return 1;
    x11 = dlopen("libX11.so.6", RTLD_NOW | RTLD_LOCAL);
    if (!x11) return 0;
    x_open_display = (x_open_display_fn)dlsym(x11, "XOpenDisplay");
    x_close_display = (x_close_display_fn)dlsym(x11, "XCloseDisplay");
    x_default_screen = (x_default_screen_fn)dlsym(x11, "XDefaultScreen");
    x_default_depth = (x_screen_int_fn)dlsym(x11, "XDefaultDepth");
    x_display_width = (x_screen_int_fn)dlsym(x11, "XDisplayWidth");
    x_display_height = (x_screen_int_fn)dlsym(x11, "XDisplayHeight");
    x_display_width_mm = (x_screen_int_fn)dlsym(x11, "XDisplayWidthMM");
    x_display_height_mm = (x_screen_int_fn)dlsym(x11, "XDisplayHeightMM");
    if (!x_open_display || !x_close_display || !x_default_screen || !x_default_depth ||
        !x_display_width || !x_display_height || !x_display_width_mm || !x_display_height_mm) {
        dlclose(x11);
        x11 = NULL;
        return 0;
    }
    return 1;
}

/* The driver name arrives as 8-bit or as UTF-16 text depending on how the runtime marshals
   CharSet.Auto; "DISPLAY" is recognised in both. */
static int is_display_driver(const void *driver)
{
    static const char name[] = "DISPLAY";
    const unsigned char *p = (const unsigned char *)driver;
    size_t i;
    if (!p) return 0;
    if (p[0] && !p[1]) { /* UTF-16LE */
        const uint16_t *w = (const uint16_t *)driver;
        for (i = 0; name[i]; i++)
            if (w[i] != (uint16_t)name[i] && w[i] != (uint16_t)(name[i] + 32)) return 0;
        return w[i] == 0;
    }
    for (i = 0; name[i]; i++)
        if (p[i] != (unsigned char)name[i] && p[i] != (unsigned char)(name[i] + 32)) return 0;
    return p[i] == 0;
}

static void *create_display_dc(const void *driver)
{
    display_dc *dc;
    void *display;
    if (!is_display_driver(driver) || !load_x11()) return NULL;
    display = x_open_display(NULL);
    if (!display) return NULL;
    dc = (display_dc *)calloc(1, sizeof *dc);
    if (!dc) {
        x_close_display(display);
        return NULL;
    }
    dc->magic = DISPLAY_DC_MAGIC;
    dc->display = display;
    dc->screen = x_default_screen(display);
    return dc;
}

EXPORT void *CreateDC(const void *driver, const void *device, const void *output, const void *devmode)
{
    (void)device; (void)output; (void)devmode;
    return create_display_dc(driver);
}

EXPORT void *CreateDCA(const char *driver, const char *device, const char *output, const void *devmode)
{
    return CreateDC(driver, device, output, devmode);
}

EXPORT void *CreateDCW(const uint16_t *driver, const uint16_t *device, const uint16_t *output, const void *devmode)
{
    return CreateDC(driver, device, output, devmode);
}

EXPORT int DeleteDC(void *hdc)
{
    display_dc *dc = (display_dc *)hdc;
    if (!dc || dc->magic != DISPLAY_DC_MAGIC) return 0;
    dc->magic = 0;
    x_close_display(dc->display);
    free(dc);
    return 1;
}

EXPORT int GetDeviceCaps(void *hdc, int index)
{
    display_dc *dc = (display_dc *)hdc;
    if (!dc || dc->magic != DISPLAY_DC_MAGIC) return 0;
    switch (index) {
    case GDC_BITSPIXEL: return x_default_depth(dc->display, dc->screen);
    case GDC_PLANES: return 1;
    case GDC_HORZRES: return x_display_width(dc->display, dc->screen);
    case GDC_VERTRES: return x_display_height(dc->display, dc->screen);
    case GDC_HORZSIZE: return x_display_width_mm(dc->display, dc->screen);
    case GDC_VERTSIZE: return x_display_height_mm(dc->display, dc->screen);
    case GDC_LOGPIXELSX: {
        int mm = x_display_width_mm(dc->display, dc->screen);
        return mm > 0 ? (int)(x_display_width(dc->display, dc->screen) * 25.4 / mm + 0.5) : 96;
    }
    case GDC_LOGPIXELSY: {
        int mm = x_display_height_mm(dc->display, dc->screen);
        return mm > 0 ? (int)(x_display_height(dc->display, dc->screen) * 25.4 / mm + 0.5) : 96;
    }
    default: return 0;
    }
}

EXPORT intptr_t SendMessage(void *hwnd, int msg, intptr_t wparam, void *lparam)
{
    (void)hwnd; (void)msg; (void)wparam; (void)lparam;
    return 0;
}

EXPORT intptr_t SendMessageA(void *hwnd, int msg, intptr_t wparam, void *lparam)
{
    return SendMessage(hwnd, msg, wparam, lparam);
}

EXPORT intptr_t SendMessageW(void *hwnd, int msg, intptr_t wparam, void *lparam)
{
    return SendMessage(hwnd, msg, wparam, lparam);
}

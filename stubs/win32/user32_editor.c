/*
 * Stand-in for the parts of user32.dll that 002 (the editor, Ixnetra.News.Client) calls:
 * GetAsyncKeyState (ApplicationEditor.BytesReceived checks Escape while a call to the service
 * transfers data, to let the user stop it) and IsWindowEnabled/EnableWindow (ReportView disables
 * the editor's window while an asynchronous pivot query runs and enables it again).
 *
 * GetAsyncKeyState asks the X server named by $DISPLAY (libX11 is loaded at run time) whether the
 * key is down now: bit 15 while it is down, bit 0 when it went down since the previous call for
 * that key. Without a display every key reads as up.
 *
 * Mono's windows live in managed code, so a native call cannot disable one; EnableWindow and
 * IsWindowEnabled keep the enabled state of each handle here, so the editor reads back what it
 * set (a handle never disabled is enabled).
 */
#include <dlfcn.h>
#include <stdint.h>
#include <stdlib.h>
#include <pthread.h>

#define EXPORT __attribute__((visibility("default")))

typedef void *(*ed_open_display_fn)(const char *);
typedef int (*ed_query_keymap_fn)(void *, char *);
typedef unsigned char (*ed_keysym_to_keycode_fn)(void *, unsigned long);

static pthread_mutex_t ed_lock = PTHREAD_MUTEX_INITIALIZER;
static void *ed_x11;
static void *ed_display;
static ed_query_keymap_fn ed_query_keymap;
static ed_keysym_to_keycode_fn ed_keysym_to_keycode;
static unsigned char ed_was_down[256];

static int ed_load_display(void)
{
    if (ed_display) return 1;
    if (!ed_x11) {
        ed_x11 = dlopen("libX11.so.6", RTLD_NOW | RTLD_LOCAL);
        if (!ed_x11) return 0;
    }
    ed_open_display_fn open_display = (ed_open_display_fn)dlsym(ed_x11, "XOpenDisplay");
    ed_query_keymap = (ed_query_keymap_fn)dlsym(ed_x11, "XQueryKeymap");
    ed_keysym_to_keycode = (ed_keysym_to_keycode_fn)dlsym(ed_x11, "XKeysymToKeycode");
    if (!open_display || !ed_query_keymap || !ed_keysym_to_keycode) return 0;
    ed_display = open_display(NULL);
    return ed_display != NULL;
}

/* Windows virtual-key code to X keysym, for the keys a Windows keyboard names the same way. */
static unsigned long ed_keysym(int vk)
{
    if (vk >= '0' && vk <= '9') return (unsigned long)vk;
    if (vk >= 'A' && vk <= 'Z') return (unsigned long)(vk + 32);
    switch (vk) {
    case 0x08: return 0xff08; /* VK_BACK */
    case 0x09: return 0xff09; /* VK_TAB */
    case 0x0D: return 0xff0d; /* VK_RETURN */
    case 0x10: return 0xffe1; /* VK_SHIFT */
    case 0x11: return 0xffe3; /* VK_CONTROL */
    case 0x12: return 0xffe9; /* VK_MENU */
    case 0x1B: return 0xff1b; /* VK_ESCAPE */
    case 0x20: return 0x0020; /* VK_SPACE */
    case 0x2E: return 0xffff; /* VK_DELETE */
    default: return 0;
    }
}

/* The key is a 32-bit int, as user32's GetAsyncKeyState takes it. */
EXPORT short GetAsyncKeyState(int vKey)
{
    int vk = (int)(vKey & 0xff);
    short state = 0;
    pthread_mutex_lock(&ed_lock);
    unsigned long keysym = ed_keysym(vk);
    if (keysym && ed_load_display()) {
        char keys[32];
        unsigned char code = ed_keysym_to_keycode(ed_display, keysym);
        if (code && ed_query_keymap(ed_display, keys)) {
            int down = (keys[code >> 3] >> (code & 7)) & 1;
            if (down) state = (short)0x8000;
            if (down && !ed_was_down[vk]) state |= 1;
            ed_was_down[vk] = (unsigned char)down;
        }
    }
    pthread_mutex_unlock(&ed_lock);
    return state;
}

/* Handles the editor disabled, most recent last. */
static int32_t *ed_disabled;
static int ed_disabled_count, ed_disabled_size;

static int ed_find_disabled(int32_t hwnd)
{
    for (int i = 0; i < ed_disabled_count; i++)
        if (ed_disabled[i] == hwnd) return i;
    return -1;
}

EXPORT int IsWindowEnabled(int32_t hwnd)
{
    pthread_mutex_lock(&ed_lock);
    int enabled = ed_find_disabled(hwnd) < 0;
    pthread_mutex_unlock(&ed_lock);
    return enabled;
}

/* Returns nonzero when the window was disabled before the call, as user32 does. */
EXPORT int EnableWindow(int32_t hwnd, int enable)
{
    pthread_mutex_lock(&ed_lock);
    int i = ed_find_disabled(hwnd);
    int was_disabled = i >= 0;
    if (enable && was_disabled) {
        ed_disabled[i] = ed_disabled[--ed_disabled_count];
    } else if (!enable && !was_disabled) {
        if (ed_disabled_count == ed_disabled_size) {
            int size = ed_disabled_size ? ed_disabled_size * 2 : 8;
            int32_t *grown = (int32_t *)realloc(ed_disabled, (size_t)size * sizeof(int32_t));
            if (!grown) {
                pthread_mutex_unlock(&ed_lock);
                return was_disabled;
            }
            ed_disabled = grown;
            ed_disabled_size = size;
        }
        ed_disabled[ed_disabled_count++] = hwnd;
    }
    pthread_mutex_unlock(&ed_lock);
    return was_disabled;
}

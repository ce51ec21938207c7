/*
 * Stand-in for the parts of user32.dll that the editor's script console (002 Scripting Host.SetOwner)
 * calls to make the console an owned window of the editor's top-level window: GetParent and
 * SetWindowLong(GWL_HWNDPARENT).
 *
 * Mono's window handles are X windows, so both work on the X server named by $DISPLAY (libX11 is
 * loaded at run time, on a connection of its own): GetParent gives the X parent of a window, or 0
 * for a top-level window (one whose parent is the root), as Windows gives 0 for a window that has
 * no parent; SetWindowLong(GWL_HWNDPARENT) makes the window's top-level window transient for the
 * owner (WM_TRANSIENT_FOR, the X form of an owned window) and returns the previous owner. Other
 * indexes are not called and change nothing. X errors (a window unknown to the server) are
 * swallowed while these calls run, and the call then answers 0; without a display both answer 0.
 */
#include <dlfcn.h>
#include <stdint.h>
#include <pthread.h>

#define EXPORT __attribute__((visibility("default")))
#define GWL_HWNDPARENT (-8)

typedef void *(*co_open_display_fn)(const char *);
typedef int (*co_error_handler)(void *, void *);
typedef co_error_handler (*co_set_error_handler_fn)(co_error_handler);
typedef int (*co_query_tree_fn)(void *, unsigned long, unsigned long *, unsigned long *, unsigned long **, unsigned int *);
typedef int (*co_get_transient_for_fn)(void *, unsigned long, unsigned long *);
typedef int (*co_set_transient_for_fn)(void *, unsigned long, unsigned long);
typedef int (*co_sync_fn)(void *, int);
typedef int (*co_free_fn)(void *);

static pthread_mutex_t co_lock = PTHREAD_MUTEX_INITIALIZER;
static void *co_x11;
static void *co_display;
static co_set_error_handler_fn co_set_error_handler;
static co_query_tree_fn co_query_tree;
static co_get_transient_for_fn co_get_transient_for;
static co_set_transient_for_fn co_set_transient_for;
static co_sync_fn co_sync;
static co_free_fn co_free;
static int co_failed;

static int co_ignore_error(void *display, void *event)
{
    (void)display; (void)event;
    co_failed = 1;
    return 0;
}

static int co_load_display(void)
{
    if (co_display) return 1;
    if (!co_x11) {
        co_x11 = dlopen("libX11.so.6", RTLD_NOW | RTLD_LOCAL);
        if (!co_x11) return 0;
    }
    co_open_display_fn open_display = (co_open_display_fn)dlsym(co_x11, "XOpenDisplay");
    co_set_error_handler = (co_set_error_handler_fn)dlsym(co_x11, "XSetErrorHandler");
    co_query_tree = (co_query_tree_fn)dlsym(co_x11, "XQueryTree");
    co_get_transient_for = (co_get_transient_for_fn)dlsym(co_x11, "XGetTransientForHint");
    co_set_transient_for = (co_set_transient_for_fn)dlsym(co_x11, "XSetTransientForHint");
    co_sync = (co_sync_fn)dlsym(co_x11, "XSync");
    co_free = (co_free_fn)dlsym(co_x11, "XFree");
    if (!open_display || !co_set_error_handler || !co_query_tree || !co_get_transient_for
        || !co_set_transient_for || !co_sync || !co_free) return 0;
    co_display = open_display(NULL);
    return co_display != NULL;
}

/* The X parent of w, or 0 when w is top-level (its parent is the root) or unknown. */
static unsigned long co_parent(unsigned long w)
{
    unsigned long root = 0, parent = 0, *children = 0;
    unsigned int count = 0;
    co_failed = 0;
    if (!co_query_tree(co_display, w, &root, &parent, &children, &count) || co_failed) return 0;
    if (children) co_free(children);
    return parent == root ? 0 : parent;
}

EXPORT intptr_t GetParent(intptr_t hWnd)
{
    unsigned long parent = 0;
    pthread_mutex_lock(&co_lock);
    if (hWnd && co_load_display()) {
        co_error_handler previous = co_set_error_handler(co_ignore_error);
        parent = co_parent((unsigned long)hWnd);
        co_sync(co_display, 0);
        co_set_error_handler(previous);
    }
    pthread_mutex_unlock(&co_lock);
    return (intptr_t)parent;
}

EXPORT intptr_t SetWindowLong(intptr_t hWnd, int nIndex, intptr_t dwNewLong)
{
    unsigned long previousOwner = 0;
    pthread_mutex_lock(&co_lock);
    if (hWnd && nIndex == GWL_HWNDPARENT && co_load_display()) {
        co_error_handler previous = co_set_error_handler(co_ignore_error);
        unsigned long top = (unsigned long)hWnd, up;
        while ((up = co_parent(top)) != 0)
            top = up;
        co_failed = 0;
        if (!co_get_transient_for(co_display, top, &previousOwner) || co_failed)
            previousOwner = 0;
        co_set_transient_for(co_display, top, (unsigned long)dwNewLong);
        co_sync(co_display, 0);
        co_set_error_handler(previous);
    }
    pthread_mutex_unlock(&co_lock);
    return (intptr_t)previousOwner;
}

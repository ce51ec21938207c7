/*
 * Stand-in for the two gdi32.dll calls 022's PDFControl makes to free the handles it hands the engine
 * (the assembly's .dll.config maps gdi32.dll to this library). Under Mono, Metafile.GetHenhmetafile
 * returns the metafile's own libgdiplus image, which its Dispose frees, so DeleteEnhMetaFile has nothing
 * to free; Bitmap.GetHbitmap returns a new libgdiplus image, which DeleteObject frees.
 */
#include <dlfcn.h>
#include <stddef.h>

typedef int (*dispose_image_fn)(void *image);

int DeleteEnhMetaFile(void *hemf)
{
    return hemf != NULL;
}

int DeleteObject(void *object)
{
    static dispose_image_fn dispose_image;
    if (!dispose_image)
    {
        void *gdiplus = dlopen("libgdiplus.so.0", RTLD_LAZY);
        if (gdiplus) dispose_image = (dispose_image_fn)dlsym(gdiplus, "GdipDisposeImage");
    }
    return object && dispose_image && dispose_image(object) == 0;
}

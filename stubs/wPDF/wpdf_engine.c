/*
 * Stand-in for the native wPDF engine (wPDFControl02.DLL and wRTF2PDF02.DLL), which is a renderer that
 * can't be had here. It exports the entry points 022's wPDFAPI.cs / wRTF2PDFDLL.cs declare and keeps
 * what the wrapper needs to run: engines, callbacks, documents and their pages. EndDoc writes a minimal
 * valid PDF (one empty page per StartPage/EndPage, with the page's size and rotation) to the file named
 * in BeginDoc, or through the OnStreamWrite callback. Nothing is rendered: metafiles, bitmaps, JPEGs
 * and watermarks are accepted and dropped. The licence call accepts no key (always "unlicensed").
 * ExecCommand knows no command (0), so RTF2PDF's command check fails.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef void (*wpdf_callback)(int env, int number, void *buffer, int bufsize);

enum { CB_STREAM_OPEN = 1, CB_STREAM_WRITE = 2, CB_STREAM_CLOSE = 3, CB_ERROR = 4, CB_MESSAGE = 5, CB_COUNT = 7 };
enum { MSG_BEFORE_BEGIN = 1, MSG_AFTER_END = 2, MSG_AFTER_BEGIN = 24, MSG_BEFORE_END = 25, MSG_AFTER_PAGE = 26 };

typedef struct { int w, h, rotation; } page;

typedef struct {
    wpdf_callback callbacks[CB_COUNT];
    FILE *file;
    char *name;
    int use_stream, open, in_page, in_watermark;
    page *pages;
    int page_count, page_cap;
} engine;

#define MAX_ENGINES 256
static engine *engines[MAX_ENGINES];

static engine *get(int env)
{
    return env > 0 && env <= MAX_ENGINES ? engines[env - 1] : NULL;
}

static void message(engine *e, int env, int number)
{
    if (e->callbacks[CB_MESSAGE])
        e->callbacks[CB_MESSAGE](env, number, NULL, 0);
}

int SetLicenseKey(unsigned int number, const char *name, const char *code)
{
    return 0;
}

int InitializeEngine(void)
{
    for (int i = 0; i < MAX_ENGINES; i++)
        if (!engines[i]) {
            engines[i] = calloc(1, sizeof(engine));
            return engines[i] ? i + 1 : 0;
        }
    return 0;
}

void FinalizeEngine(int env)
{
    engine *e = get(env);
    if (!e) return;
    if (e->file) fclose(e->file);
    free(e->name);
    free(e->pages);
    free(e);
    engines[env - 1] = NULL;
}

void SetCallback(int env, int id, wpdf_callback callback)
{
    engine *e = get(env);
    if (e && id > 0 && id < CB_COUNT)
        e->callbacks[id] = callback;
}

void SetSProp(int env, int id, const char *value) {}
void SetIProp(int env, int id, int value) {}

int BeginDoc(int env, const char *fileName, int useStream)
{
    engine *e = get(env);
    if (!e || e->open) return 0;
    message(e, env, MSG_BEFORE_BEGIN);
    e->use_stream = useStream;
    e->name = strdup(fileName ? fileName : "");
    if (useStream) {
        if (e->callbacks[CB_STREAM_OPEN])
            e->callbacks[CB_STREAM_OPEN](env, 0, e->name, (int)strlen(e->name));
    } else if (!(e->file = fopen(e->name, "wb"))) {
        if (e->callbacks[CB_ERROR])
            e->callbacks[CB_ERROR](env, 1, e->name, (int)strlen(e->name));
        free(e->name);
        e->name = NULL;
        return 0;
    }
    e->open = 1;
    e->page_count = 0;
    message(e, env, MSG_AFTER_BEGIN);
    return 1;
}

void StartPage(int env, int width, int height, int rotation)
{
    engine *e = get(env);
    if (!e || !e->open) return;
    if (e->page_count == e->page_cap) {
        int cap = e->page_cap ? e->page_cap * 2 : 8;
        page *p = realloc(e->pages, cap * sizeof(page));
        if (!p) return;
        e->pages = p;
        e->page_cap = cap;
    }
    e->pages[e->page_count].w = width;
    e->pages[e->page_count].h = height;
    e->pages[e->page_count].rotation = rotation;
    e->page_count++;
    e->in_page = 1;
    message(e, env, MSG_AFTER_PAGE);
}

/* EndPage also closes a watermark (PDFControl.EndWatermark calls EndPage); a watermark is no page. */
void EndPage(int env)
{
    engine *e = get(env);
    if (!e) return;
    if (e->in_watermark) e->in_watermark = 0;
    else e->in_page = 0;
}

void StartWatermark(int env, const char *name, int width, int height)
{
    engine *e = get(env);
    if (e && e->open) e->in_watermark = 1;
}

void EndWatermark(int env) { EndPage(env); }
void DrawWatermark(int env, const char *name, int rotation) {}
void *GetDC(int env) { return NULL; }
void DrawMetafile(int env, void *meta, int x, int y, int w, int h, int xres, int yres) {}
int DrawBMP(int env, int x, int y, int w, int h, void *bitmap) { return 1; }
int DrawJPEG(int env, int x, int y, int w, int h, int jw, int jh, const unsigned char *buffer, int buflen) { return 1; }
int DrawBitmapFile(int env, int x, int y, int w, int h, const char *fileName) { return 1; }
int DrawBitmapClone(int env, int x, int y, int w, int h, int id) { return 1; }
int ExecCommand(int env, int id, int value, const char *text, int textLen) { return 0; }
int ExecXCommand(int env, int id, int value, void *buffer, int bufferLen) { return 0; }

/* The PDF is built in memory (so the xref offsets are known) and then written out in one piece. */
typedef struct { char *data; size_t len, cap; } buf;

static void put(buf *b, const char *fmt, int a, int c, int d, int f)
{
    char tmp[256];
    int n = snprintf(tmp, sizeof tmp, fmt, a, c, d, f);
    if (b->len + n + 1 > b->cap) {
        size_t cap = (b->cap + n + 1) * 2;
        char *p = realloc(b->data, cap);
        if (!p) return;
        b->data = p;
        b->cap = cap;
    }
    memcpy(b->data + b->len, tmp, n);
    b->len += n;
}

void EndDoc(int env)
{
    engine *e = get(env);
    if (!e || !e->open) return;
    message(e, env, MSG_BEFORE_END);
    int objects = 2 + 2 * e->page_count;
    long *offsets = calloc(objects + 1, sizeof(long));
    buf b = { 0 };
    put(&b, "%%PDF-1.4\n", 0, 0, 0, 0);
    offsets[1] = (long)b.len;
    put(&b, "1 0 obj\n<< /Type /Catalog /Pages 2 0 R >>\nendobj\n", 0, 0, 0, 0);
    offsets[2] = (long)b.len;
    put(&b, "2 0 obj\n<< /Type /Pages /Kids [", 0, 0, 0, 0);
    for (int i = 0; i < e->page_count; i++)
        put(&b, " %d 0 R", 3 + 2 * i, 0, 0, 0);
    put(&b, " ] /Count %d >>\nendobj\n", e->page_count, 0, 0, 0);
    for (int i = 0; i < e->page_count; i++) {
        page *p = &e->pages[i];
        offsets[3 + 2 * i] = (long)b.len;
        put(&b, "%d 0 obj\n<< /Type /Page /Parent 2 0 R /MediaBox [0 0 %d %d] /Rotate %d", 3 + 2 * i, p->w, p->h, p->rotation);
        put(&b, " /Resources << >> /Contents %d 0 R >>\nendobj\n", 4 + 2 * i, 0, 0, 0);
        offsets[4 + 2 * i] = (long)b.len;
        put(&b, "%d 0 obj\n<< /Length 0 >>\nstream\n\nendstream\nendobj\n", 4 + 2 * i, 0, 0, 0);
    }
    int xref = (int)b.len;
    put(&b, "xref\n0 %d\n0000000000 65535 f \n", objects + 1, 0, 0, 0);
    for (int i = 1; i <= objects; i++)
        put(&b, "%010d 00000 n \n", (int)offsets[i], 0, 0, 0);
    put(&b, "trailer\n<< /Size %d /Root 1 0 R >>\nstartxref\n%d\n%%%%EOF\n", objects + 1, xref, 0, 0);
    free(offsets);

    if (e->use_stream) {
        if (e->callbacks[CB_STREAM_WRITE])
            e->callbacks[CB_STREAM_WRITE](env, 0, b.data, (int)b.len);
        if (e->callbacks[CB_STREAM_CLOSE])
            e->callbacks[CB_STREAM_CLOSE](env, 0, e->name, (int)strlen(e->name));
    } else {
        fwrite(b.data, 1, b.len, e->file);
        fclose(e->file);
        e->file = NULL;
    }
    free(b.data);
    free(e->name);
    e->name = NULL;
    e->open = e->in_page = e->in_watermark = 0;
    message(e, env, MSG_AFTER_END);
}

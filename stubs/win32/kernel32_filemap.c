/* Stand-in for the Windows kernel32/advapi32 calls of 015 MemoryMappedCache (ApiHelper.vb): named file
   mappings backed by the paging file, named mutexes and the security descriptor they are created with.
   Built into libixwin32.so (Win32.targets); Mono's dllmap sends kernel32/advapi32 here.

   - A named mapping is a POSIX shared memory object "/ixwin32.map.<name>", a named mutex a robust,
     recursive, process-shared pthread mutex in its own object "/ixwin32.mutex.<name>": another process
     opens either by the same name.
   - A HANDLE is an opaque pointer to a record of this process (checked against its list).
   - Lifetime as on Windows: an object lives while any handle or view on it is open in any process. Each
     holder keeps a shared flock on the object; when a holder lets go and no flock is left, the object is
     unlinked; objects whose holders' processes ended go at the next open by name, or when a process loads
     this library. Opening, creating and letting go by name are serialised across processes by a flock on
     "/ixwin32.names".
   - Errors: the Win32 error code is left in errno, which Mono saves for Marshal.GetLastWin32Error
     (SetLastError:=True); FormatMessageA gives the system text of the codes set here.
   - The security descriptor this code builds is a NULL DACL (access for everyone): objects created with a
     descriptor get mode 0666, without one 0600. The descriptor's memory is not read (the caller passes the
     address of an unpinned copy). */
#define _GNU_SOURCE
#include <errno.h>
#include <fcntl.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <dirent.h>
#include <sys/file.h>
#include <sys/mman.h>
#include <sys/stat.h>
#include <time.h>
#include <unistd.h>

typedef int BOOL;
typedef uint32_t DWORD;
typedef void *HANDLE;

#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_TOO_MANY_OPEN_FILES 4
#define ERROR_ACCESS_DENIED 5
#define ERROR_INVALID_HANDLE 6
#define ERROR_NOT_ENOUGH_MEMORY 8
#define ERROR_GEN_FAILURE 31
#define ERROR_INVALID_PARAMETER 87
#define ERROR_ALREADY_EXISTS 183
#define ERROR_FILENAME_EXCED_RANGE 206
#define ERROR_NOT_OWNER 288
#define ERROR_MR_MID_NOT_FOUND 317
#define ERROR_INVALID_ADDRESS 487
#define ERROR_MAPPED_ALIGNMENT 1132
#define ERROR_UNKNOWN_REVISION 1305

#define WAIT_OBJECT_0 0x0
#define WAIT_ABANDONED 0x80
#define WAIT_TIMEOUT 0x102
#define WAIT_FAILED 0xFFFFFFFFu
#define INFINITE 0xFFFFFFFFu
#define FILE_MAP_COPY 0x1
#define FILE_MAP_WRITE 0x2
#define PAGE_READWRITE 0x4
#define PAGE_WRITECOPY 0x8
#define PAGE_EXECUTE_READWRITE 0x40
#define SE_DACL_PRESENT 0x4
#define SE_DACL_DEFAULTED 0x8
#define FORMAT_MESSAGE_FROM_SYSTEM 0x1000

/* The layouts ApiHelper.vb declares. */
typedef struct { uint8_t AclRevision, Sbz1; int16_t AclSize, AceCount, Sbz2; } ACL;
typedef struct { uint8_t Revision, Sbz1; int32_t Control, Owner, Group; ACL Sacl, Dacl; } SECURITY_DESCRIPTOR;
typedef struct { DWORD nLength; void *lpSecurityDescriptor; BOOL bInheritHandle; } SECURITY_ATTRIBUTES;

struct ixmutex { struct ixmutex *next; char shm[256]; int fd; pthread_mutex_t *m; int refs; };
struct ixhandle { struct ixhandle *next; struct ixmutex *mtx; char shm[256]; int fd; int writable; uint64_t size; };
struct ixview { struct ixview *next; char shm[256]; int fd; void *addr; size_t len; };

static pthread_mutex_t lk = PTHREAD_MUTEX_INITIALIZER;
static struct ixmutex *mutexes;
static struct ixhandle *handles;
static struct ixview *views;

static int win_error(int e)
{
    switch (e) {
    case 0: return ERROR_SUCCESS;
    case ENOENT: return ERROR_FILE_NOT_FOUND;
    case EACCES: case EPERM: return ERROR_ACCESS_DENIED;
    case ENOMEM: case ENOSPC: case EFBIG: return ERROR_NOT_ENOUGH_MEMORY;
    case EINVAL: return ERROR_INVALID_PARAMETER;
    case EEXIST: return ERROR_ALREADY_EXISTS;
    case ENAMETOOLONG: return ERROR_FILENAME_EXCED_RANGE;
    case EMFILE: case ENFILE: return ERROR_TOO_MANY_OPEN_FILES;
    default: return ERROR_GEN_FAILURE;
    }
}

static int shm_name(char *out, const char *kind, const char *name)
{
    int n = snprintf(out, 256, "/ixwin32.%s.%s", kind, name);
    if (n >= 256) return 0;
    for (char *p = out + 1; *p; p++) if (*p == '/') *p = '_';
    return 1;
}

static int names_lock(void)
{
    int fd = shm_open("/ixwin32.names", O_RDWR | O_CREAT, 0666);
    if (fd >= 0) { fchmod(fd, 0666); flock(fd, LOCK_EX); }
    return fd;
}

/* Opens the object if some holder keeps it (one left by ended processes only counts as gone) and holds it. */
static int hold_existing(const char *shm)
{
    int fd = shm_open(shm, O_RDWR, 0);
    if (fd < 0) return -1;
    if (flock(fd, LOCK_EX | LOCK_NB) == 0) { shm_unlink(shm); close(fd); errno = ENOENT; return -1; }
    flock(fd, LOCK_SH);
    return fd;
}

static int hold_new(const char *shm, mode_t mode, off_t size)
{
    int fd = shm_open(shm, O_RDWR | O_CREAT | O_EXCL, mode);
    if (fd < 0) return -1;
    fchmod(fd, mode);
    if (ftruncate(fd, size) != 0) { int e = errno; shm_unlink(shm); close(fd); errno = e; return -1; }
    flock(fd, LOCK_SH);
    return fd;
}

/* Lets go of a hold; the object goes when no holder is left. */
static void release_hold(const char *shm, int fd)
{
    close(fd);
    int f = shm_open(shm, O_RDWR, 0);
    if (f < 0) return;
    if (flock(f, LOCK_EX | LOCK_NB) == 0) shm_unlink(shm);
    close(f);
}

/* Objects that only ended processes held: gone, as the kernel closes their handles on Windows. */
__attribute__((constructor)) static void sweep(void)
{
    DIR *d = opendir("/dev/shm");
    if (!d) return;
    int nl = names_lock();
    for (struct dirent *e; (e = readdir(d)); ) {
        char shm[257];
        if (strncmp(e->d_name, "ixwin32.map.", 12) && strncmp(e->d_name, "ixwin32.mutex.", 14)) continue;
        snprintf(shm, sizeof shm, "/%s", e->d_name);
        int fd = hold_existing(shm);
        if (fd >= 0) close(fd);
    }
    if (nl >= 0) close(nl);
    closedir(d);
}

static struct ixhandle *find_handle(HANDLE h)
{
    for (struct ixhandle *p = handles; p; p = p->next) if (p == h) return p;
    return NULL;
}

static mode_t mode_of(const SECURITY_ATTRIBUTES *sa)
{
    return sa && sa->lpSecurityDescriptor ? 0666 : 0600;
}

BOOL InitializeSecurityDescriptor(SECURITY_DESCRIPTOR *sd, DWORD revision)
{
    if (revision != 1) { errno = ERROR_UNKNOWN_REVISION; return 0; }
    memset(sd, 0, sizeof *sd);
    sd->Revision = 1;
    errno = ERROR_SUCCESS;
    return 1;
}

BOOL SetSecurityDescriptorDacl(SECURITY_DESCRIPTOR *sd, BOOL present, ACL *dacl, BOOL defaulted)
{
    if (sd->Revision != 1) { errno = ERROR_UNKNOWN_REVISION; return 0; }
    sd->Control &= ~(SE_DACL_PRESENT | SE_DACL_DEFAULTED);
    if (present) sd->Control |= SE_DACL_PRESENT | (defaulted ? SE_DACL_DEFAULTED : 0);
    if (present && dacl) sd->Dacl = *dacl; else memset(&sd->Dacl, 0, sizeof sd->Dacl);
    errno = ERROR_SUCCESS;
    return 1;
}

HANDLE CreateMutexA(SECURITY_ATTRIBUTES *sa, BOOL initialOwner, const char *name)
{
    char shm[256];
    struct ixmutex *x;
    int existed = 1, err = 0;
    if (!name || !shm_name(shm, "mutex", name)) { errno = name ? ERROR_FILENAME_EXCED_RANGE : ERROR_INVALID_PARAMETER; return NULL; }
    pthread_mutex_lock(&lk);
    for (x = mutexes; x && strcmp(x->shm, shm); x = x->next) ;
    if (!x) {
        int nl = names_lock();
        int fd = hold_existing(shm);
        if (fd < 0 && errno == ENOENT) { existed = 0; fd = hold_new(shm, mode_of(sa), sizeof(pthread_mutex_t)); }
        void *m = fd < 0 ? MAP_FAILED : mmap(NULL, sizeof(pthread_mutex_t), PROT_READ | PROT_WRITE, MAP_SHARED, fd, 0);
        if (m == MAP_FAILED) err = errno;
        else if (!existed) {
            pthread_mutexattr_t a;
            pthread_mutexattr_init(&a);
            pthread_mutexattr_setpshared(&a, PTHREAD_PROCESS_SHARED);
            pthread_mutexattr_setrobust(&a, PTHREAD_MUTEX_ROBUST);
            pthread_mutexattr_settype(&a, PTHREAD_MUTEX_RECURSIVE);
            pthread_mutex_init(m, &a);
            pthread_mutexattr_destroy(&a);
        }
        if (m != MAP_FAILED) {
            x = calloc(1, sizeof *x);
            strcpy(x->shm, shm); x->fd = fd; x->m = m; x->next = mutexes; mutexes = x;
        } else if (fd >= 0) release_hold(shm, fd);
        if (nl >= 0) close(nl);
    }
    struct ixhandle *h = NULL;
    if (x) {
        x->refs++;
        h = calloc(1, sizeof *h);
        h->mtx = x; h->fd = -1; h->next = handles; handles = h;
    }
    pthread_mutex_unlock(&lk);
    if (h && initialOwner && !existed) pthread_mutex_lock(x->m);
    errno = h ? (existed ? ERROR_ALREADY_EXISTS : ERROR_SUCCESS) : win_error(err);
    return h;
}

DWORD WaitForSingleObject(HANDLE handle, DWORD ms)
{
    pthread_mutex_lock(&lk);
    struct ixhandle *h = find_handle(handle);
    pthread_mutex_t *m = h && h->mtx ? h->mtx->m : NULL;
    pthread_mutex_unlock(&lk);
    if (!m) { errno = ERROR_INVALID_HANDLE; return WAIT_FAILED; }
    int r;
    if (ms == INFINITE) r = pthread_mutex_lock(m);
    else {
        struct timespec t;
        clock_gettime(CLOCK_REALTIME, &t);
        t.tv_sec += ms / 1000;
        t.tv_nsec += (long)(ms % 1000) * 1000000L;
        if (t.tv_nsec >= 1000000000L) { t.tv_sec++; t.tv_nsec -= 1000000000L; }
        r = pthread_mutex_timedlock(m, &t);
    }
    if (r == EOWNERDEAD) { pthread_mutex_consistent(m); errno = ERROR_SUCCESS; return WAIT_ABANDONED; }
    if (r == ETIMEDOUT) { errno = ERROR_SUCCESS; return WAIT_TIMEOUT; }
    errno = win_error(r);
    return r ? WAIT_FAILED : WAIT_OBJECT_0;
}

BOOL ReleaseMutex(HANDLE handle)
{
    pthread_mutex_lock(&lk);
    struct ixhandle *h = find_handle(handle);
    pthread_mutex_t *m = h && h->mtx ? h->mtx->m : NULL;
    pthread_mutex_unlock(&lk);
    if (!m) { errno = ERROR_INVALID_HANDLE; return 0; }
    int r = pthread_mutex_unlock(m);
    errno = r == EPERM ? ERROR_NOT_OWNER : win_error(r);
    return r == 0;
}

static HANDLE mapping_handle(const char *shm, int fd, int writable)
{
    struct stat st;
    fstat(fd, &st);
    struct ixhandle *h = calloc(1, sizeof *h);
    strcpy(h->shm, shm); h->fd = fd; h->writable = writable; h->size = (uint64_t)st.st_size;
    h->next = handles; handles = h;
    return h;
}

HANDLE CreateFileMappingA(HANDLE file, SECURITY_ATTRIBUTES *sa, DWORD protect, DWORD sizeHigh, DWORD sizeLow, const char *name)
{
    char shm[256];
    uint64_t size = ((uint64_t)sizeHigh << 32) | sizeLow;
    /* Only mappings of the paging file (INVALID_HANDLE_VALUE) with a name are made here. */
    if (file != (HANDLE)(intptr_t)-1) { errno = ERROR_INVALID_HANDLE; return NULL; }
    if (!name || size == 0) { errno = ERROR_INVALID_PARAMETER; return NULL; }
    if (!shm_name(shm, "map", name)) { errno = ERROR_FILENAME_EXCED_RANGE; return NULL; }
    pthread_mutex_lock(&lk);
    int nl = names_lock();
    int existed = 1, fd = hold_existing(shm);
    if (fd < 0 && errno == ENOENT) { existed = 0; fd = hold_new(shm, mode_of(sa), (off_t)size); }
    int err = errno;
    HANDLE h = fd < 0 ? NULL : mapping_handle(shm, fd, protect == PAGE_READWRITE || protect == PAGE_WRITECOPY || protect == PAGE_EXECUTE_READWRITE);
    if (nl >= 0) close(nl);
    pthread_mutex_unlock(&lk);
    errno = h ? (existed ? ERROR_ALREADY_EXISTS : ERROR_SUCCESS) : win_error(err);
    return h;
}

HANDLE OpenFileMappingA(DWORD access, BOOL inherit, const char *name)
{
    char shm[256];
    if (!name) { errno = ERROR_INVALID_PARAMETER; return NULL; }
    if (!shm_name(shm, "map", name)) { errno = ERROR_FILENAME_EXCED_RANGE; return NULL; }
    pthread_mutex_lock(&lk);
    int nl = names_lock();
    int fd = hold_existing(shm), err = errno;
    HANDLE h = fd < 0 ? NULL : mapping_handle(shm, fd, (access & FILE_MAP_WRITE) != 0);
    if (nl >= 0) close(nl);
    pthread_mutex_unlock(&lk);
    errno = h ? ERROR_SUCCESS : win_error(err);
    return h;
}

void *MapViewOfFile(HANDLE handle, DWORD access, DWORD offHigh, DWORD offLow, DWORD bytes)
{
    uint64_t off = ((uint64_t)offHigh << 32) | offLow;
    void *addr = NULL;
    int err = ERROR_SUCCESS;
    pthread_mutex_lock(&lk);
    struct ixhandle *h = find_handle(handle);
    int write = (access & FILE_MAP_WRITE) != 0, copy = !write && (access & FILE_MAP_COPY);
    if (!h || h->mtx) err = ERROR_INVALID_HANDLE;
    else if (write && !h->writable) err = ERROR_ACCESS_DENIED;
    else if (off % 65536) err = ERROR_MAPPED_ALIGNMENT;
    else if (off >= h->size || (bytes && bytes > h->size - off)) err = ERROR_ACCESS_DENIED;
    else {
        size_t len = bytes ? bytes : (size_t)(h->size - off);
        int fd = dup(h->fd);  /* shares the handle's hold, so the view keeps the object alive */
        addr = fd < 0 ? MAP_FAILED : mmap(NULL, len, PROT_READ | (write || copy ? PROT_WRITE : 0), copy ? MAP_PRIVATE : MAP_SHARED, fd, (off_t)off);
        if (addr == MAP_FAILED) {
            err = win_error(errno);
            if (fd >= 0) close(fd);
            addr = NULL;
        } else {
            struct ixview *v = calloc(1, sizeof *v);
            strcpy(v->shm, h->shm); v->fd = fd; v->addr = addr; v->len = len; v->next = views; views = v;
        }
    }
    pthread_mutex_unlock(&lk);
    errno = err;
    return addr;
}

BOOL UnmapViewOfFile(void *addr)
{
    struct ixview **pv, *v;
    pthread_mutex_lock(&lk);
    for (pv = &views; (v = *pv) && v->addr != addr; pv = &v->next) ;
    if (v) {
        *pv = v->next;
        munmap(v->addr, v->len);
        int nl = names_lock();
        release_hold(v->shm, v->fd);
        if (nl >= 0) close(nl);
        free(v);
    }
    pthread_mutex_unlock(&lk);
    errno = v ? ERROR_SUCCESS : ERROR_INVALID_ADDRESS;
    return v != NULL;
}

BOOL CloseHandle(HANDLE handle)
{
    struct ixhandle **ph, *h;
    pthread_mutex_lock(&lk);
    for (ph = &handles; (h = *ph) && h != handle; ph = &h->next) ;
    if (h) {
        *ph = h->next;
        int nl = names_lock();
        if (!h->mtx) release_hold(h->shm, h->fd);
        else if (--h->mtx->refs == 0) {
            struct ixmutex **px;
            for (px = &mutexes; *px != h->mtx; px = &(*px)->next) ;
            *px = h->mtx->next;
            munmap(h->mtx->m, sizeof(pthread_mutex_t));
            release_hold(h->mtx->shm, h->mtx->fd);
            free(h->mtx);
        }
        if (nl >= 0) close(nl);
        free(h);
    }
    pthread_mutex_unlock(&lk);
    errno = h ? ERROR_SUCCESS : ERROR_INVALID_HANDLE;
    return h != NULL;
}

DWORD FormatMessageA(DWORD flags, const void *source, DWORD id, DWORD lang, char *buffer, DWORD size, void *args)
{
    static const struct { DWORD id; const char *text; } texts[] = {
        { ERROR_SUCCESS, "The operation completed successfully." },
        { ERROR_FILE_NOT_FOUND, "The system cannot find the file specified." },
        { ERROR_TOO_MANY_OPEN_FILES, "The system cannot open the file." },
        { ERROR_ACCESS_DENIED, "Access is denied." },
        { ERROR_INVALID_HANDLE, "The handle is invalid." },
        { ERROR_NOT_ENOUGH_MEMORY, "Not enough storage is available to process this command." },
        { ERROR_GEN_FAILURE, "A device attached to the system is not functioning." },
        { ERROR_INVALID_PARAMETER, "The parameter is incorrect." },
        { ERROR_ALREADY_EXISTS, "Cannot create a file when that file already exists." },
        { ERROR_FILENAME_EXCED_RANGE, "The filename or extension is too long." },
        { ERROR_NOT_OWNER, "Attempt to release mutex not owned by caller." },
        { ERROR_INVALID_ADDRESS, "Attempt to access invalid address." },
        { ERROR_MAPPED_ALIGNMENT, "The base address or the file offset specified does not have the proper alignment." },
        { ERROR_UNKNOWN_REVISION, "The revision level is unknown." },
    };
    if (flags & FORMAT_MESSAGE_FROM_SYSTEM)
        for (size_t i = 0; i < sizeof texts / sizeof texts[0]; i++)
            if (texts[i].id == id) {
                int n = snprintf(buffer, size, "%s\r\n", texts[i].text);
                if (n >= (int)size) { buffer[0] = 0; errno = 122; return 0; }  /* ERROR_INSUFFICIENT_BUFFER */
                errno = ERROR_SUCCESS;
                return (DWORD)n;
            }
    errno = ERROR_MR_MID_NOT_FOUND;
    return 0;
}

/*
 * Stand-in for the Windows DLLs kernel32.dll and advapi32.dll on this machine, built as
 * libkernel32.so and libadvapi32.so. It holds only the entry points that
 * 002_Se/src/SecurityAttributes.vb declares, doing their work with POSIX calls:
 * named mutexes and events are a table of this process, CreateFile makes a real file,
 * RegCreateKeyEx makes the key where Mono's Microsoft.Win32.Registry keeps it.
 * Mono passes strings as UTF-16 and reads the last error from errno, so every path sets
 * errno last: 0 on success, else a Win32 error code.
 */
#include <errno.h>
#include <fcntl.h>
#include <limits.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>

#define ERROR_FILE_NOT_FOUND 2
#define ERROR_PATH_NOT_FOUND 3
#define ERROR_ACCESS_DENIED 5
#define ERROR_INVALID_HANDLE 6
#define ERROR_NOT_ENOUGH_MEMORY 8
#define ERROR_FILE_EXISTS 80
#define ERROR_INVALID_PARAMETER 87
#define ERROR_NEGATIVE_SEEK 131
#define ERROR_ALREADY_EXISTS 183

typedef int BOOL;
typedef uint16_t WCHAR;

/* Every handle given back starts with 4 zero bytes: Mono reads a handle as its own record. */
struct object { int32_t zero; int kind; WCHAR *name; struct object *next; };
struct file { int32_t zero; int64_t position; char path[PATH_MAX]; };
struct key { int32_t zero; char path[PATH_MAX]; };

enum { KIND_MUTEX = 1, KIND_EVENT = 2 };
static struct object *objects;

static int win32_error(int e)
{
    switch (e) {
    case 0: return 0;
    case ENOENT: case ENOTDIR: return ERROR_PATH_NOT_FOUND;
    case EACCES: case EPERM: case EROFS: return ERROR_ACCESS_DENIED;
    case EEXIST: return ERROR_FILE_EXISTS;
    case ENOMEM: return ERROR_NOT_ENOUGH_MEMORY;
    default: return ERROR_INVALID_PARAMETER;
    }
}

static size_t wlen(const WCHAR *s) { size_t n = 0; while (s[n]) n++; return n; }

static int wequal(const WCHAR *a, const WCHAR *b)
{
    size_t n = wlen(a);
    return n == wlen(b) && memcmp(a, b, n * sizeof(WCHAR)) == 0;
}

/* UTF-16 to UTF-8, lower-casing ASCII when asked; 0 when it does not fit. */
static int utf8(const WCHAR *s, char *out, size_t size, int lower)
{
    size_t o = 0;
    for (size_t i = 0; s[i]; i++) {
        uint32_t c = s[i];
        if (c >= 0xD800 && c < 0xDC00 && s[i + 1] >= 0xDC00 && s[i + 1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (s[++i] - 0xDC00);
        if (lower && c >= 'A' && c <= 'Z') c += 'a' - 'A';
        if (o + 5 > size) return 0;
        if (c < 0x80) out[o++] = (char)c;
        else if (c < 0x800) { out[o++] = 0xC0 | c >> 6; out[o++] = 0x80 | (c & 0x3F); }
        else if (c < 0x10000) { out[o++] = 0xE0 | c >> 12; out[o++] = 0x80 | (c >> 6 & 0x3F); out[o++] = 0x80 | (c & 0x3F); }
        else { out[o++] = 0xF0 | c >> 18; out[o++] = 0x80 | (c >> 12 & 0x3F); out[o++] = 0x80 | (c >> 6 & 0x3F); out[o++] = 0x80 | (c & 0x3F); }
    }
    out[o] = 0;
    return 1;
}

static struct object *find(const WCHAR *name)
{
    for (struct object *o = objects; o; o = o->next)
        if (wequal(o->name, name)) return o;
    return NULL;
}

/* Creates the named object, or gives back an existing one of the same kind with 183. */
static void *create(int kind, const WCHAR *name)
{
    struct object *o = name ? find(name) : NULL;
    if (o) {
        if (o->kind != kind) { errno = ERROR_INVALID_HANDLE; return NULL; }
        errno = ERROR_ALREADY_EXISTS;
        return o;
    }
    o = calloc(1, sizeof *o);
    if (!o) { errno = ERROR_NOT_ENOUGH_MEMORY; return NULL; }
    o->kind = kind;
    if (name) {
        size_t n = (wlen(name) + 1) * sizeof(WCHAR);
        o->name = malloc(n);
        if (!o->name) { free(o); errno = ERROR_NOT_ENOUGH_MEMORY; return NULL; }
        memcpy(o->name, name, n);
        o->next = objects;
        objects = o;
    }
    errno = 0;
    return o;
}

static void *open_existing(int kind, const WCHAR *name)
{
    struct object *o = name ? find(name) : NULL;
    if (!o) { errno = ERROR_FILE_NOT_FOUND; return NULL; }
    if (o->kind != kind) { errno = ERROR_INVALID_HANDLE; return NULL; }
    errno = 0;
    return o;
}

void *CreateMutex(void *attributes, BOOL initial_owner, const WCHAR *name)
{
    (void)attributes; (void)initial_owner;
    return create(KIND_MUTEX, name);
}

void *OpenMutex(int access, BOOL inherit, const WCHAR *name)
{
    (void)access; (void)inherit;
    return open_existing(KIND_MUTEX, name);
}

void *CreateEvent(void *attributes, BOOL manual_reset, BOOL initial_state, const WCHAR *name)
{
    (void)attributes; (void)manual_reset; (void)initial_state;
    return create(KIND_EVENT, name);
}

void *OpenEvent(int access, BOOL inherit, const WCHAR *name)
{
    (void)access; (void)inherit;
    return open_existing(KIND_EVENT, name);
}

#define CREATE_NEW 1
#define CREATE_ALWAYS 2
#define OPEN_EXISTING 3

/* Mono never closes a handle through this library, so the descriptor is closed here and the
   handle keeps the path for SetEndOfFile. */
void *CreateFile(const WCHAR *name, int access, int share, void *attributes, int disposition, int flags, int template_file)
{
    (void)access; (void)share; (void)attributes; (void)flags; (void)template_file;
    struct file *f = calloc(1, sizeof *f);
    if (!f) { errno = ERROR_NOT_ENOUGH_MEMORY; return NULL; }
    if (!utf8(name, f->path, sizeof f->path, 0)) { free(f); errno = ERROR_INVALID_PARAMETER; return NULL; }
    int mode = disposition == CREATE_NEW ? O_CREAT | O_EXCL : disposition == CREATE_ALWAYS ? O_CREAT | O_TRUNC : 0;
    int fd = open(f->path, O_RDWR | mode, 0666);
    if (fd < 0) {
        int e = errno;
        free(f);
        errno = e == EEXIST ? ERROR_FILE_EXISTS : e == ENOENT && disposition == OPEN_EXISTING ? ERROR_FILE_NOT_FOUND : win32_error(e);
        return NULL;
    }
    close(fd);
    errno = 0;
    return f;
}

BOOL SetFilePointerEx(struct file *f, int64_t distance, int64_t *new_position, int method)
{
    struct stat st;
    int64_t base = 0;
    if (!f) { errno = ERROR_INVALID_HANDLE; return 0; }
    if (method == 1) base = f->position;
    else if (method == 2) {
        if (stat(f->path, &st) != 0) { errno = win32_error(errno); return 0; }
        base = st.st_size;
    } else if (method != 0) { errno = ERROR_INVALID_PARAMETER; return 0; }
    if (base + distance < 0) { errno = ERROR_NEGATIVE_SEEK; return 0; }
    f->position = base + distance;
    if (new_position) *new_position = f->position;
    errno = 0;
    return 1;
}

BOOL SetEndOfFile(struct file *f)
{
    if (!f) { errno = ERROR_INVALID_HANDLE; return 0; }
    if (truncate(f->path, f->position) != 0) { errno = win32_error(errno); return 0; }
    errno = 0;
    return 1;
}

/* The folder in which Mono's registry keeps a predefined root, or NULL. */
static int root_folder(int32_t root, char *out, size_t size)
{
    const char *home = getenv("HOME");
    switch ((uint32_t)root) {
    case 0x80000000u: return snprintf(out, size, "/etc/mono/registry/ClassesRoot") < (int)size;
    case 0x80000001u: return home && snprintf(out, size, "%s/.mono/registry/CurrentUser", home) < (int)size;
    case 0x80000002u: return snprintf(out, size, "/etc/mono/registry/LocalMachine") < (int)size;
    case 0x80000003u: return snprintf(out, size, "/etc/mono/registry/Users") < (int)size;
    case 0x80000005u: return snprintf(out, size, "/etc/mono/registry/CurrentConfig") < (int)size;
    default: return 0;
    }
}

/* Creates the key and its parents as lower-case folders; disposition 1 new, 2 existing. */
int RegCreateKeyEx(void *parent, const WCHAR *sub_key, int reserved, const WCHAR *class_name, int options,
                   int desired, void *attributes, struct key **result, int *disposition)
{
    (void)reserved; (void)class_name; (void)options; (void)desired; (void)attributes;
    char sub[PATH_MAX];
    struct stat st;
    struct key *k = calloc(1, sizeof *k);
    int e = 0;
    if (!k) e = ERROR_NOT_ENOUGH_MEMORY;
    else if (!root_folder((int32_t)(intptr_t)parent, k->path, sizeof k->path)) e = ERROR_INVALID_HANDLE;
    else if (!sub_key || !utf8(sub_key, sub, sizeof sub, 1)) e = ERROR_INVALID_PARAMETER;
    else {
        size_t len = strlen(k->path);
        int existed = 1;
        for (char *part = strtok(sub, "\\"); part && !e; part = strtok(NULL, "\\")) {
            if (len + strlen(part) + 2 > sizeof k->path) { e = ERROR_INVALID_PARAMETER; break; }
            len += (size_t)sprintf(k->path + len, "/%s", part);
        }
        /* Each folder on the way down is made where it is missing. */
        for (size_t i = 1; !e && i <= len; i++) {
            if (k->path[i] != '/' && k->path[i] != 0) continue;
            char c = k->path[i];
            k->path[i] = 0;
            if (stat(k->path, &st) != 0) {
                existed = 0;
                if (mkdir(k->path, 0700) != 0 && errno != EEXIST) e = win32_error(errno);
            }
            k->path[i] = c;
        }
        if (!e) {
            *disposition = existed ? 2 : 1;
            *result = k;
        }
    }
    if (e) free(k);
    errno = e;
    return e;
}

int RegCloseKey(struct key *k)
{
    if (!k) { errno = ERROR_INVALID_HANDLE; return ERROR_INVALID_HANDLE; }
    free(k);
    errno = 0;
    return 0;
}

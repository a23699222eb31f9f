/* Stands in for kernel32.dll (Windows) under Mono on Linux: the entry points our code declares
   (014 Controls/Extensions, 011 ConsoleHost, 016 IniFileHelper, 003 UnmanagedFile).
   Their declarations use CharSet.Unicode, which Mono passes as UTF-16: paths go to the file system
   as UTF-8, with '\' read as the separator; INI files are read and written as ANSI (Latin-1), as
   the old suite's Windows INI files are. Where a declaration sets SetLastError, Mono keeps errno
   after the call, so errno carries the Windows error code. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <link.h>
#include <errno.h>
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <unistd.h>

typedef uint16_t WCHAR;

enum { ERROR_FILE_NOT_FOUND = 2, ERROR_PATH_NOT_FOUND = 3, ERROR_ACCESS_DENIED = 5, ERROR_INVALID_HANDLE = 6,
       ERROR_GEN_FAILURE = 31, ERROR_FILE_EXISTS = 80, ERROR_INVALID_PARAMETER = 87,
       ERROR_INSUFFICIENT_BUFFER = 122, ERROR_MOD_NOT_FOUND = 126 };

static int win_error(int e)
{
    switch (e) {
    case ENOENT: return ERROR_FILE_NOT_FOUND;
    case ENOTDIR: return ERROR_PATH_NOT_FOUND;
    case EACCES: case EPERM: case EISDIR: case EROFS: return ERROR_ACCESS_DENIED;
    case EEXIST: return ERROR_FILE_EXISTS;
    case EINVAL: return ERROR_INVALID_PARAMETER;
    default: return ERROR_GEN_FAILURE;
    }
}

/* UTF-16 to UTF-8, or to Latin-1 bytes with '?' for what Latin-1 lacks; for a path, '\' becomes '/'. */
static char *narrow(const WCHAR *w, int latin1, int path)
{
    size_t n = 0;
    while (w[n]) n++;
    char *s = malloc(n * 3 + 1), *p = s;
    for (size_t i = 0; i < n; i++) {
        uint32_t c = w[i];
        if (c >= 0xD800 && c < 0xDC00 && w[i + 1] >= 0xDC00 && w[i + 1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (w[++i] - 0xDC00);
        if (path && c == '\\') c = '/';
        if (latin1) *p++ = c < 0x100 ? c : '?';
        else if (c < 0x80) *p++ = c;
        else if (c < 0x800) { *p++ = 0xC0 | c >> 6; *p++ = 0x80 | (c & 0x3F); }
        else if (c < 0x10000) { *p++ = 0xE0 | c >> 12; *p++ = 0x80 | (c >> 6 & 0x3F); *p++ = 0x80 | (c & 0x3F); }
        else { *p++ = 0xF0 | c >> 18; *p++ = 0x80 | (c >> 12 & 0x3F); *p++ = 0x80 | (c >> 6 & 0x3F); *p++ = 0x80 | (c & 0x3F); }
    }
    *p = 0;
    return s;
}

/* UTF-8 to UTF-16; returns the number of units (never more than strlen(s)). */
static size_t widen(const char *s, WCHAR *w)
{
    size_t n = 0;
    for (const unsigned char *p = (const unsigned char *)s; *p;) {
        uint32_t c = *p++;
        int more = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : c >= 0xC0 ? 1 : 0;
        if (more) c &= 0x3F >> more;
        while (more-- && (*p & 0xC0) == 0x80) c = c << 6 | (*p++ & 0x3F);
        if (c >= 0x10000) { w[n++] = 0xD800 + ((c - 0x10000) >> 10); c = 0xDC00 + (c & 0x3FF); }
        w[n++] = c;
    }
    return n;
}

/* ---- Modules (014 Controls/Extensions.IsComctl6Active) ---- */

/* GetModuleHandle(string lpModuleName): a library already loaded into the process, by its file
   name; NULL gives the program itself. A Windows module such as comctl32.dll is never loaded here,
   so it is not found (ERROR_MOD_NOT_FOUND), as for a module that is not loaded. */
void *GetModuleHandleW(const WCHAR *name)
{
    if (!name) return dlopen(NULL, RTLD_LAZY);
    char *s = narrow(name, 0, 0);
    void *h = dlopen(s, RTLD_LAZY | RTLD_NOLOAD);
    free(s);
    if (h) dlclose(h); else errno = ERROR_MOD_NOT_FOUND;
    return h;
}

/* GetModuleFileName(IntPtr hModule, StringBuilder lpFilename, int nSize): the module's path (the
   program's own for NULL). A longer path is cut to nSize - 1 characters and nSize is returned,
   with ERROR_INSUFFICIENT_BUFFER, as on Windows. */
uint32_t GetModuleFileNameW(void *module, WCHAR *buf, uint32_t size)
{
    char exe[4096] = "";
    const char *path = exe;
    struct link_map *lm;
    if (module) {
        if (dlinfo(module, RTLD_DI_LINKMAP, &lm) != 0) { errno = ERROR_MOD_NOT_FOUND; return 0; }
        path = lm->l_name;
    }
    if (!*path) {
        ssize_t n = readlink("/proc/self/exe", exe, sizeof exe - 1);
        exe[n > 0 ? n : 0] = 0;
        path = exe;
    }
    WCHAR *w = malloc((strlen(path) + 1) * sizeof(WCHAR));
    uint32_t n = widen(path, w);
    if (n >= size) {
        if (size) { memcpy(buf, w, (size - 1) * sizeof(WCHAR)); buf[size - 1] = 0; }
        free(w);
        errno = ERROR_INSUFFICIENT_BUFFER;
        return size;
    }
    memcpy(buf, w, n * sizeof(WCHAR));
    buf[n] = 0;
    free(w);
    return n;
}

/* ---- Console (011 ConsoleHost) ---- */

/* SetConsoleCtrlHandler(ConsoleCtrlDelegate handler, bool add): accepted. Linux has no console
   close, logoff or shutdown event to pass on, and Ctrl+C reaches Console.CancelKeyPress. */
int SetConsoleCtrlHandler(void *handler, int add) { return 1; }

/* ---- INI files (016 IniFileHelper) ---- */

/* The file's bytes, NUL-terminated; empty when it cannot be read. */
static char *load(const char *path, size_t *len)
{
    FILE *f = fopen(path, "rb");
    char *s = NULL;
    long n = 0;
    *len = 0;
    if (f && fseek(f, 0, SEEK_END) == 0 && (n = ftell(f)) > 0) {
        rewind(f);
        s = malloc(n + 1);
        *len = fread(s, 1, n, f);
    }
    if (f) fclose(f);
    if (!s) s = malloc(1);
    s[*len] = 0;
    return s;
}

static void trim(const char *s, size_t *a, size_t *b)
{
    while (*a < *b && (s[*a] == ' ' || s[*a] == '\t' || s[*a] == '\r')) (*a)++;
    while (*b > *a && (s[*b - 1] == ' ' || s[*b - 1] == '\t' || s[*b - 1] == '\r')) (*b)--;
}

static int same(const char *s, size_t a, size_t b, const char *name)
{
    trim(s, &a, &b);
    return strlen(name) == b - a && strncasecmp(s + a, name, b - a) == 0;
}

/* Where [section] and its key stand: sec = start of the header line, ins = end of the section's
   last non-blank line, stop = start of the next section, key/next = the key's line; -1 when absent.
   Names match without regard to case, and the first of a repeated section or key counts. */
struct hit { long sec, ins, stop, key, next; size_t v, vlen; };

static void find(const char *s, size_t len, const char *section, const char *key, struct hit *h)
{
    int in = 0;
    h->sec = h->key = -1;
    h->stop = len;
    for (size_t at = 0, next; at < len; at = next) {
        const char *eol = memchr(s + at, '\n', len - at);
        size_t a = at, b = eol ? (size_t)(eol - s) : len;
        next = eol ? b + 1 : len;
        trim(s, &a, &b);
        if (a < b && s[a] == '[') {
            if (in) { h->stop = at; return; }
            const char *close = memchr(s + a, ']', b - a);
            if (same(s, a + 1, close ? (size_t)(close - s) : b, section)) { in = 1; h->sec = at; h->ins = next; }
        } else if (in && a < b) {
            const char *eq = memchr(s + a, '=', b - a);
            h->ins = next;
            if (eq && h->key < 0 && same(s, a, eq - s, key)) {
                size_t v = eq - s + 1;
                trim(s, &v, &b);
                /* A value in matching single or double quotes comes back without them. */
                if (b - v >= 2 && (s[v] == '"' || s[v] == '\'') && s[b - 1] == s[v]) { v++; b--; }
                h->key = at; h->next = next; h->v = v; h->vlen = b - v;
            }
        }
    }
}

/* GetPrivateProfileString(string Section, string Key, string Default, StringBuilder RetVal,
   int Size, string FilePath): the key's value, else Default (trailing blanks dropped), cut to
   Size - 1 characters; returns the characters copied. Section and Key are both given by our
   callers; the lists Windows gives for a NULL section or key are not stood in for. */
uint32_t GetPrivateProfileStringW(const WCHAR *section, const WCHAR *key, const WCHAR *def, WCHAR *ret,
                                  uint32_t size, const WCHAR *file)
{
    if (!ret || !size) return 0;
    uint32_t n = 0;
    struct hit h = { .key = -1 };
    if (section && key && file) {
        char *path = narrow(file, 0, 1), *sec = narrow(section, 1, 0), *k = narrow(key, 1, 0);
        size_t len;
        char *s = load(path, &len);
        find(s, len, sec, k, &h);
        for (; h.key >= 0 && n < h.vlen && n < size - 1; n++) ret[n] = (unsigned char)s[h.v + n];
        free(path); free(sec); free(k); free(s);
    }
    if (h.key < 0 && def) {
        size_t m = 0;
        while (def[m]) m++;
        while (m && def[m - 1] == ' ') m--;
        for (; n < m && n < size - 1; n++) ret[n] = def[n];
    }
    ret[n] = 0;
    return n;
}

/* WritePrivateProfileString(string Section, string Key, string Value, string FilePath), declared
   returning long: sets Key=Value in [Section], adding the key after the section's last line or the
   section at the end of the file (made if missing); a NULL Value removes the key, a NULL Key the
   whole section. Other lines stay as they are; new lines end in CR LF. */
long WritePrivateProfileStringW(const WCHAR *section, const WCHAR *key, const WCHAR *value, const WCHAR *file)
{
    if (!section || !file) return 0;
    char *path = narrow(file, 0, 1), *sec = narrow(section, 1, 0);
    char *k = key ? narrow(key, 1, 0) : NULL, *v = value ? narrow(value, 1, 0) : NULL, *add = NULL;
    size_t len;
    char *s = load(path, &len);
    struct hit h;
    find(s, len, sec, k ? k : "", &h);
    /* The bytes [cut, resume) give way to add. */
    size_t cut = len, resume = len;
    if (!k) {
        if (h.sec >= 0) { cut = h.sec; resume = h.stop; }
    } else if (h.key >= 0) {
        cut = h.key; resume = h.next;
        if (v && asprintf(&add, "%s=%s\r\n", k, v) < 0) add = NULL;
    } else if (v) {
        if (h.sec >= 0) cut = resume = h.ins;
        if ((h.sec >= 0 ? asprintf(&add, "%s=%s\r\n", k, v) : asprintf(&add, "[%s]\r\n%s=%s\r\n", sec, k, v)) < 0) add = NULL;
    }
    long ok = 1;
    if (add || cut != resume) {
        FILE *f = fopen(path, "wb");
        if (f) {
            fwrite(s, 1, cut, f);
            if (add && cut && s[cut - 1] != '\n') fputs("\r\n", f);
            if (add) fputs(add, f);
            fwrite(s + resume, 1, len - resume, f);
            ok = fclose(f) == 0;
        } else {
            ok = 0;
        }
    }
    int e = ok ? 0 : win_error(errno);
    free(path); free(sec); free(k); free(v); free(add); free(s);
    if (!ok) errno = e;
    return ok;
}

/* ---- Files (003 UnmanagedFile) ---- */

/* CreateFile(string lpFileName, int dwDesiredAccess, int dwShareMode, IntPtr lpSecurityAttributes,
   int dwCreationDisposition, int dwFlagsAndAttributes, IntPtr hTemplateFile) As SafeFileHandle:
   opens the file with the access and disposition asked; the handle is the file descriptor. The
   share mode is not enforced. A failure gives -1 (INVALID_HANDLE_VALUE) and the Windows error code
   (a missing file ERROR_FILE_NOT_FOUND, a missing folder ERROR_PATH_NOT_FOUND). Mono's
   SafeFileHandle does not know this descriptor, so releasing it leaves the descriptor open. */
intptr_t CreateFileW(const WCHAR *name, uint32_t access, uint32_t share, void *security, uint32_t disposition,
                     uint32_t flags, void *templ)
{
    static const int how[] = { 0, O_CREAT | O_EXCL, O_CREAT | O_TRUNC, 0, O_CREAT, O_TRUNC };
    int mode = access & 0x40000000 ? (access & 0x80000000 ? O_RDWR : O_WRONLY) : O_RDONLY;
    char *path = narrow(name, 0, 1);
    int fd = disposition >= 1 && disposition <= 5 ? open(path, mode | how[disposition] | O_CLOEXEC, 0666) : (errno = EINVAL, -1);
    int e = errno;
    if (fd < 0 && e == ENOENT) {
        char *slash = strrchr(path, '/');
        struct stat st;
        if (slash && slash != path) { *slash = 0; if (stat(path, &st) != 0) e = ENOTDIR; }
    }
    free(path);
    if (fd < 0) errno = win_error(e);
    return fd;
}

/* GetFileInformationByHandle(IntPtr hFile, ByRef BY_HANDLE_FILE_INFORMATION): filled in the
   layout that declaration reads, ten 32-bit fields whose three FILETIMEs are declared Int32, so
   each holds the low half of its FILETIME (100 ns units since 1601). Windows' own structure, with
   64-bit FILETIMEs, would not fit the declared one. */
int GetFileInformationByHandle(intptr_t file, int32_t *info)
{
    struct stat st;
    if (fstat(file, &st) != 0) { errno = ERROR_INVALID_HANDLE; return 0; }
    struct timespec t[3] = { st.st_ctim, st.st_atim, st.st_mtim };
    int attributes = (S_ISDIR(st.st_mode) ? 0x10 : 0) | (st.st_mode & 0222 ? 0 : 0x01);
    info[0] = attributes ? attributes : 0x80;
    for (int i = 0; i < 3; i++) info[1 + i] = (uint64_t)(t[i].tv_sec + 11644473600LL) * 10000000 + t[i].tv_nsec / 100;
    info[4] = st.st_dev;
    info[5] = (uint64_t)st.st_size >> 32; info[6] = st.st_size;
    info[7] = st.st_nlink;
    info[8] = (uint64_t)st.st_ino >> 32; info[9] = st.st_ino;
    return 1;
}

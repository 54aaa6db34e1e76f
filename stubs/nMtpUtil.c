/* Stand-in for Plugins\x86\nMtpUtil.DLL (a Windows DLL for file access on MTP devices such as
 * cameras and phones; it is not available here).  A local folder plays the devices: the folder
 * named by the environment variable NMTP_ROOT (default "Devices" in the current folder) holds one
 * subfolder per device.  A path whose first part names such a device ("Camera\DCIM\a.jpg") is a
 * device path and lies under that folder; any other path is an ordinary local path.
 * Strings come back UTF-16.  Strings passed in are UTF-16 from the DllImport declarations, but Mono
 * passes those of the VB Declare statements (ByRef VBByRefStr) as UTF-8, so each one is read as
 * UTF-8 unless it looks like UTF-16 (a zero second byte, or bytes that are not UTF-8).
 * Errors are reported through errno
 * with the Windows codes that src/nMtp reads with Marshal.GetLastWin32Error.
 * The dialogs cannot ask anybody: they answer from the folder they are given (the file named, or
 * the files that match the filter), as a user who accepts what is offered. */
#include <ctype.h>
#include <dirent.h>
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
typedef struct { uint32_t low, high; } FILETIME;
typedef struct {
    uint32_t attributes;
    FILETIME creation, access, write;
    uint32_t size_high, size_low, reserved0, reserved1;
    WCHAR name[260];
    WCHAR alternate[14];
} FIND_DATA;

enum { E_FILE_NOT_FOUND = 2, E_PATH_NOT_FOUND = 3, E_ACCESS_DENIED = 5, E_FILE_EXISTS = 80,
       E_CANNOT_MAKE = 82, E_DIR_NOT_EMPTY = 145 };
enum { COPY_FAIL_EXISTS = 1, COPY_NEWER = 16, COPY_SUB_FOLDER = 256, COPY_ALL_NO_RESULT = 8192,
       ALLOW_MULTI_SELECT = 0x200 };
#define INVALID_HANDLE ((void *)(intptr_t)-1)

/* ---- strings and paths ---- */
static void utf16_to_utf8(const WCHAR *w, char *out, size_t size)
{
    size_t n = 0;
    for (; w && *w && n + 4 < size; w++) {
        uint32_t c = *w;
        if (c >= 0xD800 && c < 0xDC00 && w[1] >= 0xDC00 && w[1] < 0xE000) { c = 0x10000 + ((c - 0xD800) << 10) + (w[1] - 0xDC00); w++; }
        if (c < 0x80) out[n++] = c;
        else if (c < 0x800) { out[n++] = 0xC0 | c >> 6; out[n++] = 0x80 | (c & 0x3F); }
        else if (c < 0x10000) { out[n++] = 0xE0 | c >> 12; out[n++] = 0x80 | (c >> 6 & 0x3F); out[n++] = 0x80 | (c & 0x3F); }
        else { out[n++] = 0xF0 | c >> 18; out[n++] = 0x80 | (c >> 12 & 0x3F); out[n++] = 0x80 | (c >> 6 & 0x3F); out[n++] = 0x80 | (c & 0x3F); }
    }
    out[n] = 0;
}

static int is_utf8(const unsigned char *b)
{
    if (b[0] && !b[1]) return 0;
    while (*b) {
        int n = *b < 0x80 ? 0 : *b >= 0xF0 && *b < 0xF8 ? 3 : *b >= 0xE0 ? 2 : *b >= 0xC2 ? 1 : -1;
        if (n < 0 || (*b >= 0xF8)) return 0;
        for (b++; n > 0; n--, b++) if ((*b & 0xC0) != 0x80) return 0;
    }
    return 1;
}

/* A string passed in, as UTF-8. */
static void to_utf8(const WCHAR *w, char *out, size_t size)
{
    if (w && is_utf8((const unsigned char *)w)) snprintf(out, size, "%s", (const char *)w);
    else utf16_to_utf8(w, out, size);
}

static void to_utf16(const char *s, WCHAR *out, size_t size)
{
    const unsigned char *p = (const unsigned char *)s;
    size_t n = 0;
    while (*p && n + 2 < size) {
        uint32_t c = *p++;
        if (c >= 0xF0) { c = (c & 7) << 18 | (p[0] & 0x3F) << 12 | (p[1] & 0x3F) << 6 | (p[2] & 0x3F); p += 3; }
        else if (c >= 0xE0) { c = (c & 15) << 12 | (p[0] & 0x3F) << 6 | (p[1] & 0x3F); p += 2; }
        else if (c >= 0xC0) { c = (c & 31) << 6 | (p[0] & 0x3F); p += 1; }
        if (c >= 0x10000) { c -= 0x10000; out[n++] = 0xD800 + (c >> 10); out[n++] = 0xDC00 + (c & 0x3FF); }
        else out[n++] = c;
    }
    out[n] = 0;
}

static const char *root(void)
{
    const char *r = getenv("NMTP_ROOT");
    return r && *r ? r : "Devices";
}

/* The device name at the start of a path, or 0 when the path is not a device path. */
static int device_of(const char *path, char *device, size_t size)
{
    size_t n = strcspn(path, "\\/");
    struct stat st;
    char dir[4096];
    if (n == 0 || n >= size || strchr(path, ':') || path[0] == '.') return 0;
    memcpy(device, path, n);
    device[n] = 0;
    snprintf(dir, sizeof(dir), "%s/%s", root(), device);
    return stat(dir, &st) == 0 && S_ISDIR(st.st_mode);
}

/* Local file system path of a device or local path: backslashes become slashes. */
static void local_path(const WCHAR *w, char *out, size_t size)
{
    char path[4096], device[512];
    to_utf8(w, path, sizeof(path));
    for (char *p = path; *p; p++) if (*p == '\\') *p = '/';
    size_t n = strlen(path);
    while (n > 1 && path[n - 1] == '/') path[--n] = 0;
    if (device_of(path, device, sizeof(device))) snprintf(out, size, "%s/%s", root(), path);
    else snprintf(out, size, "%s", path);
}

static int fail(int code) { errno = code; return 0; }

static int missing_code(const char *path)
{
    char parent[4096];
    struct stat st;
    snprintf(parent, sizeof(parent), "%s", path);
    char *slash = strrchr(parent, '/');
    if (!slash) return E_FILE_NOT_FOUND;
    *slash = 0;
    return (*parent == 0 || (stat(parent, &st) == 0 && S_ISDIR(st.st_mode))) ? E_FILE_NOT_FOUND : E_PATH_NOT_FOUND;
}

/* ---- wildcard match (* and ?, case-insensitive as on Windows) ---- */
static int match(const char *pattern, const char *name)
{
    if (!strcmp(pattern, "*") || !strcmp(pattern, "*.*")) return 1;
    if (*pattern == 0) return *name == 0;
    if (*pattern == '*') return match(pattern + 1, name) || (*name && match(pattern, name + 1));
    if (*name == 0) return 0;
    if (*pattern == '?' || tolower((unsigned char)*pattern) == tolower((unsigned char)*name)) return match(pattern + 1, name + 1);
    return 0;
}

int NMtpWildcardMatch(const WCHAR *pattern, const WCHAR *name)
{
    char p[1024], n[1024];
    to_utf8(pattern, p, sizeof(p));
    to_utf8(name, n, sizeof(n));
    return match(p, n);
}

int NMtpCheckDevicePathName(const WCHAR *path_name)
{
    char path[4096], device[512];
    to_utf8(path_name, path, sizeof(path));
    return device_of(path, device, sizeof(device));
}

/* ---- status ---- */
static void file_time(time_t t, FILETIME *ft)
{
    uint64_t v = ((uint64_t)t + 11644473600ULL) * 10000000ULL;
    ft->low = (uint32_t)v;
    ft->high = (uint32_t)(v >> 32);
}

static int fill(const char *path, const char *name, FIND_DATA *data)
{
    struct stat st;
    if (stat(path, &st) != 0) return 0;
    memset(data, 0, sizeof(*data));
    data->attributes = S_ISDIR(st.st_mode) ? 0x10 : ((st.st_mode & S_IWUSR) ? 0x20 : 0x21);
    file_time(st.st_ctime, &data->creation);
    file_time(st.st_atime, &data->access);
    file_time(st.st_mtime, &data->write);
    data->size_high = (uint32_t)((uint64_t)st.st_size >> 32);
    data->size_low = (uint32_t)st.st_size;
    to_utf16(name, data->name, 260);
    return 1;
}

int NMtpGetStatus(const WCHAR *path_name, FIND_DATA *data)
{
    char path[4096];
    local_path(path_name, path, sizeof(path));
    const char *slash = strrchr(path, '/');
    if (!fill(path, slash ? slash + 1 : path, data)) return fail(missing_code(path));
    return 1;
}

/* ---- find ---- */
typedef struct { DIR *dir; char folder[4096]; char pattern[1024]; int device; } FIND;

static int find_next(FIND *f, FIND_DATA *data)
{
    struct dirent *e;
    char path[8192];
    while ((e = readdir(f->dir)) != NULL) {
        /* An ordinary folder lists "." and ".." as Windows does; a device has neither. */
        if ((f->device && (!strcmp(e->d_name, ".") || !strcmp(e->d_name, ".."))) || !match(f->pattern, e->d_name)) continue;
        snprintf(path, sizeof(path), "%s/%s", f->folder, e->d_name);
        if (fill(path, e->d_name, data)) return 1;
    }
    return fail(18); /* ERROR_NO_MORE_FILES */
}

void *NMtpFindFirstFile(const WCHAR *file_name, FIND_DATA *data)
{
    char path[4096];
    local_path(file_name, path, sizeof(path));
    FIND *f = calloc(1, sizeof(FIND));
    f->device = NMtpCheckDevicePathName(file_name);
    char *slash = strrchr(path, '/');
    snprintf(f->pattern, sizeof(f->pattern), "%s", slash ? slash + 1 : path);
    if (slash) *slash = 0;
    snprintf(f->folder, sizeof(f->folder), "%s", slash ? (*path ? path : "/") : ".");
    f->dir = opendir(f->folder);
    if (!f->dir) { free(f); fail(E_PATH_NOT_FOUND); return INVALID_HANDLE; }
    if (!find_next(f, data)) { closedir(f->dir); free(f); fail(E_FILE_NOT_FOUND); return INVALID_HANDLE; }
    return f;
}

int NMtpFindNextFile(void *handle, FIND_DATA *data) { return find_next(handle, data); }

int NMtpFindClose(void *handle)
{
    FIND *f = handle;
    closedir(f->dir);
    free(f);
    return 1;
}

/* ---- devices ---- */
void *NMtpFindDeviceFirst(void)
{
    DIR *dir = opendir(root());
    return dir ? (void *)dir : INVALID_HANDLE;
}

int NMtpFindDeviceNext(void *handle, WCHAR *name, int length)
{
    struct dirent *e;
    char path[8192];
    struct stat st;
    while ((e = readdir((DIR *)handle)) != NULL) {
        snprintf(path, sizeof(path), "%s/%s", root(), e->d_name);
        if (e->d_name[0] == '.' || stat(path, &st) != 0 || !S_ISDIR(st.st_mode)) continue;
        to_utf16(e->d_name, name, length);
        return 1;
    }
    return 0;
}

int NMtpFindDeviceClose(void *handle) { closedir((DIR *)handle); return 1; }

/* ---- files ---- */
static int copy_file(const char *src, const char *dst, int flag)
{
    struct stat s, d;
    if (stat(src, &s) != 0 || S_ISDIR(s.st_mode)) return fail(missing_code(src));
    int exists = stat(dst, &d) == 0;
    if (exists && (flag & COPY_FAIL_EXISTS)) return fail(E_FILE_EXISTS);
    if (exists && (flag & COPY_NEWER) && s.st_mtime <= d.st_mtime) return fail(E_FILE_EXISTS);
    int in = open(src, O_RDONLY);
    int out = open(dst, O_WRONLY | O_CREAT | O_TRUNC, 0644);
    if (in < 0 || out < 0) {
        if (in >= 0) close(in);
        if (out >= 0) close(out);
        return fail(out < 0 ? missing_code(dst) : E_ACCESS_DENIED);
    }
    char buf[65536];
    ssize_t n;
    while ((n = read(in, buf, sizeof(buf))) > 0) write(out, buf, n);
    close(in);
    close(out);
    return 1;
}

int NMtpCopyFile(const WCHAR *src, const WCHAR *dst, int fail_exists)
{
    char s[4096], d[4096];
    local_path(src, s, sizeof(s));
    local_path(dst, d, sizeof(d));
    return copy_file(s, d, fail_exists);
}

int NMtpMoveFile(const WCHAR *src, const WCHAR *dst)
{
    char s[4096], d[4096];
    struct stat st;
    local_path(src, s, sizeof(s));
    local_path(dst, d, sizeof(d));
    if (stat(s, &st) != 0) return fail(missing_code(s));
    if (stat(d, &st) == 0) return fail(E_FILE_EXISTS);
    if (rename(s, d) == 0) return 1;
    if (!copy_file(s, d, COPY_FAIL_EXISTS)) return 0;
    unlink(s);
    return 1;
}

int NMtpDeleteFile(const WCHAR *path_name)
{
    char p[4096];
    local_path(path_name, p, sizeof(p));
    return unlink(p) == 0 ? 1 : fail(errno == ENOENT ? missing_code(p) : E_ACCESS_DENIED);
}

/* ---- folders ---- */
int NMtpCreateFolder(const WCHAR *path_name)
{
    char p[4096];
    local_path(path_name, p, sizeof(p));
    if (mkdir(p, 0755) == 0) return 1;
    return fail(errno == ENOENT ? E_PATH_NOT_FOUND : errno == EEXIST ? E_FILE_EXISTS : E_CANNOT_MAKE);
}

int NMtpRemoveFolder(const WCHAR *path_name)
{
    char p[4096];
    local_path(path_name, p, sizeof(p));
    if (rmdir(p) == 0) return 1;
    return fail(errno == ENOENT ? E_PATH_NOT_FOUND : errno == ENOTEMPTY ? E_DIR_NOT_EMPTY : E_ACCESS_DENIED);
}

static int remove_tree(const char *path)
{
    DIR *dir = opendir(path);
    struct dirent *e;
    char child[8192];
    struct stat st;
    if (!dir) return 0;
    while ((e = readdir(dir)) != NULL) {
        if (!strcmp(e->d_name, ".") || !strcmp(e->d_name, "..")) continue;
        snprintf(child, sizeof(child), "%s/%s", path, e->d_name);
        if (lstat(child, &st) == 0 && S_ISDIR(st.st_mode)) remove_tree(child); else unlink(child);
    }
    closedir(dir);
    return rmdir(path) == 0;
}

int NMtpDeleteFolder(const WCHAR *path_name)
{
    char p[4096];
    struct stat st;
    local_path(path_name, p, sizeof(p));
    if (stat(p, &st) != 0 || !S_ISDIR(st.st_mode)) return fail(E_PATH_NOT_FOUND);
    return remove_tree(p) ? 1 : fail(E_ACCESS_DENIED);
}

/* ---- folder copy: the matching files are listed first, then copied one per Next ---- */
typedef struct { char src[4096], dst[4096]; WCHAR wsrc[4096], wdst[4096]; } COPY_ITEM;
typedef struct { COPY_ITEM *items; int count, next, flag; } COPY;

static void list_copy(COPY *c, const char *src, const char *dst, const WCHAR *wsrc_root, const char *rel, const char *pattern)
{
    DIR *dir = opendir(src);
    struct dirent *e;
    struct stat st;
    if (!dir) return;
    while ((e = readdir(dir)) != NULL) {
        char s[4096], d[4096], r[4096];
        if (!strcmp(e->d_name, ".") || !strcmp(e->d_name, "..")) continue;
        snprintf(s, sizeof(s), "%s/%s", src, e->d_name);
        snprintf(d, sizeof(d), "%s/%s", dst, e->d_name);
        snprintf(r, sizeof(r), "%s%s%s", rel, *rel ? "\\" : "", e->d_name);
        if (stat(s, &st) != 0) continue;
        if (S_ISDIR(st.st_mode)) {
            if (c->flag & COPY_SUB_FOLDER) list_copy(c, s, d, wsrc_root, r, pattern);
        } else if (match(pattern, e->d_name)) {
            c->items = realloc(c->items, sizeof(COPY_ITEM) * (c->count + 1));
            COPY_ITEM *it = &c->items[c->count++];
            snprintf(it->src, sizeof(it->src), "%s", s);
            snprintf(it->dst, sizeof(it->dst), "%s", d);
            to_utf16(r, it->wsrc, 4096);
            to_utf16(r, it->wdst, 4096);
        }
    }
    closedir(dir);
}

static void make_parents(const char *file)
{
    char p[4096];
    snprintf(p, sizeof(p), "%s", file);
    for (char *s = p + 1; *s; s++) if (*s == '/') { *s = 0; mkdir(p, 0755); *s = '/'; }
}

static int copy_next(COPY *c, int *result, int *error_code)
{
    if (c->next >= c->count) return 0;
    COPY_ITEM *it = &c->items[c->next++];
    make_parents(it->dst);
    *result = copy_file(it->src, it->dst, c->flag);
    *error_code = *result ? 0 : errno;
    return 1;
}

void *NMtpCopyFolderFirst(const WCHAR *src, const WCHAR *dst, int flag)
{
    char s[4096], d[4096], pattern[1024] = "*";
    struct stat st;
    local_path(src, s, sizeof(s));
    local_path(dst, d, sizeof(d));
    if (stat(s, &st) != 0 || !S_ISDIR(st.st_mode)) {       /* "folder\*.jpg": the pattern is the last part */
        char *slash = strrchr(s, '/');
        if (!slash || !strpbrk(slash, "*?")) { fail(E_PATH_NOT_FOUND); return INVALID_HANDLE; }
        snprintf(pattern, sizeof(pattern), "%s", slash + 1);
        *slash = 0;
        if (stat(s, &st) != 0 || !S_ISDIR(st.st_mode)) { fail(E_PATH_NOT_FOUND); return INVALID_HANDLE; }
    }
    COPY *c = calloc(1, sizeof(COPY));
    c->flag = flag;
    list_copy(c, s, d, src, "", pattern);
    if (flag & COPY_ALL_NO_RESULT) {
        int result, error_code;
        while (copy_next(c, &result, &error_code)) {}
    }
    return c;
}

int NMtpCopyFolderCount(void *handle) { return ((COPY *)handle)->count; }

int NMtpCopyFolderNext(void *handle, WCHAR *src_name, int src_length, WCHAR *dst_name, int dst_length, int *result, int *error_code)
{
    COPY *c = handle;
    if (c->next >= c->count) return 0;
    COPY_ITEM *it = &c->items[c->next];
    char s[4096];
    utf16_to_utf8(it->wsrc, s, sizeof(s));
    to_utf16(s, src_name, src_length);
    to_utf16(s, dst_name, dst_length);
    return copy_next(c, result, error_code);
}

int NMtpCopyFolderClose(void *handle)
{
    COPY *c = handle;
    free(c->items);
    free(c);
    return 1;
}

/* ---- dialogs ---- */
#define MAX_DIALOGS 16
static struct { char **names; int count, next; } dialogs[MAX_DIALOGS];

/* The pattern list of filter entry index ("画像|*.jpg;*.png|すべて|*.*", index 1 = "*.jpg;*.png"). */
static void filter_patterns(const WCHAR *filter, int index, char *out, size_t size)
{
    char f[4096];
    to_utf8(filter, f, sizeof(f));
    snprintf(out, size, "*");
    char *part = strtok(f, "|");
    for (int i = 1; part; i++) {
        char *patterns = strtok(NULL, "|");
        if (!patterns) break;
        if (i == (index > 0 ? index : 1)) { snprintf(out, size, "%s", patterns); return; }
        part = strtok(NULL, "|");
    }
}

static int matches_any(char *patterns, const char *name)
{
    char copy[1024];
    snprintf(copy, sizeof(copy), "%s", patterns);
    for (char *p = strtok(copy, ";"); p; p = strtok(NULL, ";")) if (match(p, name)) return 1;
    return 0;
}

static int cmp(const void *a, const void *b) { return strcmp(*(char **)a, *(char **)b); }

int NMtpOpenDialog(void *wnd, const WCHAR *title, const WCHAR *folder, const WCHAR *name, const WCHAR *filter,
                   int index, const WCHAR *ext, WCHAR *filename, uint32_t length, uint32_t flag)
{
    char dir[4096], shown[4096], wanted[1024], patterns[1024];
    local_path(folder && *folder ? folder : (const WCHAR *)u".", dir, sizeof(dir));
    to_utf8(folder && *folder ? folder : (const WCHAR *)u".", shown, sizeof(shown));
    to_utf8(name, wanted, sizeof(wanted));
    filter_patterns(filter, index, patterns, sizeof(patterns));
    int slot = 0;
    while (slot < MAX_DIALOGS && dialogs[slot].names) slot++;
    if (slot == MAX_DIALOGS) return 0;

    DIR *d = opendir(dir);
    struct dirent *e;
    struct stat st;
    char path[8192];
    if (!d) return 0;
    while ((e = readdir(d)) != NULL) {
        snprintf(path, sizeof(path), "%s/%s", dir, e->d_name);
        if (stat(path, &st) != 0 || S_ISDIR(st.st_mode)) continue;
        if (*wanted ? strcasecmp(wanted, e->d_name) != 0 : !matches_any(patterns, e->d_name)) continue;
        dialogs[slot].names = realloc(dialogs[slot].names, sizeof(char *) * (dialogs[slot].count + 1));
        char *full = malloc(strlen(shown) + strlen(e->d_name) + 2);
        sprintf(full, "%s\\%s", shown, e->d_name);
        dialogs[slot].names[dialogs[slot].count++] = full;
    }
    closedir(d);
    if (dialogs[slot].count == 0) { free(dialogs[slot].names); dialogs[slot].names = NULL; return 0; }
    qsort(dialogs[slot].names, dialogs[slot].count, sizeof(char *), cmp);
    if (!(flag & ALLOW_MULTI_SELECT)) dialogs[slot].count = 1;
    to_utf16(dialogs[slot].names[0], filename, length);
    dialogs[slot].next = 1;
    return slot + 1;
}

int NMtpOpenDialogNext(int handle, WCHAR *filename, uint32_t length)
{
    if (handle < 1 || handle > MAX_DIALOGS || !dialogs[handle - 1].names) return 0;
    if (dialogs[handle - 1].next >= dialogs[handle - 1].count) return 0;
    to_utf16(dialogs[handle - 1].names[dialogs[handle - 1].next++], filename, length);
    return 1;
}

int NMtpOpenDialogClose(int handle)
{
    if (handle < 1 || handle > MAX_DIALOGS || !dialogs[handle - 1].names) return 0;
    for (int i = 0; i < dialogs[handle - 1].count; i++) free(dialogs[handle - 1].names[i]);
    free(dialogs[handle - 1].names);
    dialogs[handle - 1].names = NULL;
    dialogs[handle - 1].count = 0;
    return 1;
}

int NMtpSaveDialog(void *wnd, const WCHAR *title, const WCHAR *folder, const WCHAR *name, const WCHAR *filter,
                   int filter_index, const WCHAR *ext, WCHAR *filename, int length, uint32_t flag)
{
    char dir[4096], shown[4096], n[1024], e[64], full[8192];
    struct stat st;
    to_utf8(name, n, sizeof(n));
    to_utf8(ext, e, sizeof(e));
    if (!*n) return 0;
    local_path(folder && *folder ? folder : (const WCHAR *)u".", dir, sizeof(dir));
    to_utf8(folder && *folder ? folder : (const WCHAR *)u".", shown, sizeof(shown));
    if (stat(dir, &st) != 0 || !S_ISDIR(st.st_mode)) return 0;
    snprintf(full, sizeof(full), "%s\\%s%s%s", shown, n, (*e && !strchr(n, '.')) ? "." : "", (*e && !strchr(n, '.')) ? e : "");
    to_utf16(full, filename, length);
    return 1;
}

int NMtpOpenFolderDialog(void *wnd, const WCHAR *title, const WCHAR *folder, WCHAR *filename, int length, int flag)
{
    char dir[4096], shown[4096];
    struct stat st;
    if (folder && *folder) {
        local_path(folder, dir, sizeof(dir));
        to_utf8(folder, shown, sizeof(shown));
        if (stat(dir, &st) == 0 && S_ISDIR(st.st_mode)) { to_utf16(shown, filename, length); return 1; }
        return 0;
    }
    void *devices = NMtpFindDeviceFirst();              /* no folder given: the first device */
    if (devices == INVALID_HANDLE) return 0;
    int found = NMtpFindDeviceNext(devices, filename, length);
    NMtpFindDeviceClose(devices);
    return found;
}

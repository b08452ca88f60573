/*
 * Stand-in for the Pocket PC's coredll.dll, which these machines do not have (the device is
 * not rebuilt). It exports only what the program calls: the registry functions of
 * Registry.WinApi and KernelIoControl of mGeneral.
 *
 * The registry lasts between runs in the folder named by COREDLL_REGISTRY (default
 * $HOME/.coredll-registry): a folder per root key (HKCR, HKCU, HKLM, HKU), a sub-folder per
 * key, and a file "<name>.value" per value holding its type (4 bytes, little-endian) and then
 * its data. Strings come in as UTF-16, as the device takes them.
 *
 * Build: gcc -shared -fPIC -o libcoredll.so coredll.c
 */
#define _XOPEN_SOURCE 700
#include <dirent.h>
#include <errno.h>
#include <ftw.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>

#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_MORE_DATA 234
#define ERROR_NO_MORE_ITEMS 259
#define SUFFIX ".value"
#define MAX_HANDLES 256

typedef uint16_t WCHAR;

static char *handles[MAX_HANDLES];

/* UTF-16 (null-terminated) to UTF-8, into out of size n. */
static void to_utf8(const WCHAR *s, char *out, size_t n)
{
    size_t o = 0;
    while (s && *s && o + 4 < n) {
        uint32_t c = *s++;
        if (c >= 0xD800 && c < 0xDC00 && *s >= 0xDC00 && *s < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*s++ - 0xDC00);
        if (c < 0x80) out[o++] = (char)c;
        else if (c < 0x800) { out[o++] = 0xC0 | c >> 6; out[o++] = 0x80 | (c & 0x3F); }
        else if (c < 0x10000) { out[o++] = 0xE0 | c >> 12; out[o++] = 0x80 | (c >> 6 & 0x3F); out[o++] = 0x80 | (c & 0x3F); }
        else { out[o++] = 0xF0 | c >> 18; out[o++] = 0x80 | (c >> 12 & 0x3F); out[o++] = 0x80 | (c >> 6 & 0x3F); out[o++] = 0x80 | (c & 0x3F); }
    }
    out[o] = 0;
}

/* UTF-8 of length len to UTF-16 into out (without terminator); returns the code units. */
static size_t to_utf16(const char *s, size_t len, WCHAR *out)
{
    size_t o = 0, i = 0;
    while (i < len) {
        uint32_t c = (unsigned char)s[i++];
        int more = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : c >= 0xC0 ? 1 : 0;
        if (more) c &= 0x3F >> more;
        while (more-- && i < len) c = c << 6 | (s[i++] & 0x3F);
        if (c >= 0x10000) {
            c -= 0x10000;
            if (out) { out[o] = 0xD800 | c >> 10; out[o + 1] = 0xDC00 | (c & 0x3FF); }
            o += 2;
        } else {
            if (out) out[o] = (WCHAR)c;
            o++;
        }
    }
    return o;
}

/* The folder of an open key (root or handle) joined with a sub-key path; NULL if no such handle. */
static char *key_path(int32_t hKey, const WCHAR *subKey)
{
    static const char *roots[] = { "HKCR", "HKCU", "HKLM", "HKU" };
    char base[1024], sub[1024];
    uint32_t h = (uint32_t)hKey;

    if (h >= 0x80000000u && h <= 0x80000003u) {
        const char *dir = getenv("COREDLL_REGISTRY"), *home = getenv("HOME");
        if (dir && *dir)
            snprintf(base, sizeof base, "%s/%s", dir, roots[h - 0x80000000u]);
        else
            snprintf(base, sizeof base, "%s/.coredll-registry/%s", home ? home : ".", roots[h - 0x80000000u]);
    } else if (h >= 1 && h <= MAX_HANDLES && handles[h - 1]) {
        snprintf(base, sizeof base, "%s", handles[h - 1]);
    } else {
        return NULL;
    }
    to_utf8(subKey, sub, sizeof sub);
    for (char *p = sub; *p; p++)
        if (*p == '\\') *p = '/';
    char *full = malloc(strlen(base) + strlen(sub) + 2);
    sprintf(full, *sub ? "%s/%s" : "%s", base, sub);
    return full;
}

static int is_dir(const char *path)
{
    struct stat st;
    return stat(path, &st) == 0 && S_ISDIR(st.st_mode);
}

static int new_handle(char *path, int32_t *phkResult)
{
    for (int i = 0; i < MAX_HANDLES; i++)
        if (!handles[i]) {
            handles[i] = path;
            *phkResult = i + 1;
            return ERROR_SUCCESS;
        }
    free(path);
    return ERROR_INVALID_HANDLE;
}

static char *value_path(int32_t hKey, const WCHAR *name)
{
    char *dir = key_path(hKey, NULL), utf8[1024];
    if (!dir) return NULL;
    to_utf8(name, utf8, sizeof utf8);
    char *path = malloc(strlen(dir) + strlen(utf8) + sizeof SUFFIX + 1);
    sprintf(path, "%s/%s" SUFFIX, dir, utf8);
    free(dir);
    return path;
}

int RegOpenKeyEx(int32_t hKey, const WCHAR *lpSubKey, int32_t ulOptions, int32_t samDesired, int32_t *phkResult)
{
    char *path = key_path(hKey, lpSubKey);
    *phkResult = 0;
    if (!path) return ERROR_INVALID_HANDLE;
    if (!is_dir(path)) { free(path); return ERROR_FILE_NOT_FOUND; }
    return new_handle(path, phkResult);
}

int RegCloseKey(int32_t hKey)
{
    uint32_t h = (uint32_t)hKey;
    if (h < 1 || h > MAX_HANDLES || !handles[h - 1]) return ERROR_INVALID_HANDLE;
    free(handles[h - 1]);
    handles[h - 1] = NULL;
    return ERROR_SUCCESS;
}

int RegCreateKeyEx(int32_t hKey, const WCHAR *lpSubKey, int32_t Reserved, const WCHAR *lpClass, int32_t dwOptions,
                   int32_t samDesired, int32_t *lpSecurityAttributes, int32_t *phkResult, int32_t *lpdwDisposition)
{
    char *path = key_path(hKey, lpSubKey);
    *phkResult = 0;
    if (!path) return ERROR_INVALID_HANDLE;
    int existed = is_dir(path);
    /* Each missing parent is made on the way down. */
    for (char *p = path + 1; ; p++)
        if (*p == '/' || !*p) {
            char c = *p;
            *p = 0;
            if (mkdir(path, 0755) != 0 && errno != EEXIST) { free(path); return errno; }
            *p = c;
            if (!c) break;
        }
    if (lpdwDisposition) *lpdwDisposition = existed ? 2 : 1;
    return new_handle(path, phkResult);
}

static int remove_entry(const char *path, const struct stat *st, int flag, struct FTW *ftw)
{
    return remove(path);
}

int RegDeleteKey(int32_t hKey, const WCHAR *subkeyName)
{
    char *path = key_path(hKey, subkeyName);
    if (!path) return ERROR_INVALID_HANDLE;
    int r = is_dir(path) ? (nftw(path, remove_entry, 16, FTW_DEPTH | FTW_PHYS) == 0 ? ERROR_SUCCESS : errno)
                         : ERROR_FILE_NOT_FOUND;
    free(path);
    return r;
}

/* Reads a value file: its type and a malloc'ed copy of its data. */
static int read_value(const char *path, int32_t *type, unsigned char **data, int32_t *size)
{
    FILE *f = fopen(path, "rb");
    if (!f) return ERROR_FILE_NOT_FOUND;
    fseek(f, 0, SEEK_END);
    long len = ftell(f) - 4;
    fseek(f, 0, SEEK_SET);
    unsigned char t[4] = { 0 };
    *data = malloc(len > 0 ? len : 1);
    if (len < 0 || fread(t, 1, 4, f) != 4 || fread(*data, 1, len, f) != (size_t)len) len = 0;
    fclose(f);
    *type = t[0] | t[1] << 8 | t[2] << 16 | t[3] << 24;
    *size = (int32_t)len;
    return ERROR_SUCCESS;
}

/* Hands a value over as the Win32 calls do: the size alone without a buffer, else the data. */
static int give_data(int32_t type, const unsigned char *data, int32_t size, int32_t *lpType, void *lpData, int32_t *lpcbData)
{
    if (lpType) *lpType = type;
    if (!lpcbData) return ERROR_SUCCESS;
    int r = ERROR_SUCCESS;
    if (lpData) {
        if (*lpcbData < size) r = ERROR_MORE_DATA;
        else memcpy(lpData, data, size);
    }
    *lpcbData = size;
    return r;
}

int RegQueryValueEx(int32_t hKey, const WCHAR *lpValueName, int32_t lpReserved, int32_t *lpType, unsigned char *lpData, int32_t *lpcbData)
{
    char *path = value_path(hKey, lpValueName);
    if (!path) return ERROR_INVALID_HANDLE;
    int32_t type, size;
    unsigned char *data;
    int r = read_value(path, &type, &data, &size);
    free(path);
    if (r != ERROR_SUCCESS) return r;
    r = give_data(type, data, size, lpType, lpData, lpcbData);
    free(data);
    return r;
}

int RegSetValueEx(int32_t hKey, const WCHAR *lpValueName, int32_t lpReserved, int32_t lpType, const unsigned char *lpData, int32_t lpcbData)
{
    char *path = value_path(hKey, lpValueName);
    if (!path) return ERROR_INVALID_HANDLE;
    FILE *f = fopen(path, "wb");
    free(path);
    if (!f) return ERROR_FILE_NOT_FOUND;
    unsigned char t[4] = { lpType & 0xFF, lpType >> 8 & 0xFF, lpType >> 16 & 0xFF, lpType >> 24 & 0xFF };
    fwrite(t, 1, 4, f);
    if (lpData && lpcbData > 0) fwrite(lpData, 1, lpcbData, f);
    fclose(f);
    return ERROR_SUCCESS;
}

static const char *enum_dir;
static int enum_keys;

static int pick(const struct dirent *e)
{
    char path[2048];
    size_t n = strlen(e->d_name), s = strlen(SUFFIX);
    if (e->d_name[0] == '.' && (n == 1 || (n == 2 && e->d_name[1] == '.'))) return 0;
    snprintf(path, sizeof path, "%s/%s", enum_dir, e->d_name);
    if (enum_keys) return is_dir(path);
    return !is_dir(path) && n >= s && strcmp(e->d_name + n - s, SUFFIX) == 0;
}

/* The index-th sub-key (keys) or value file (values) of an open key, in name order. */
static char *nth_entry(int32_t hKey, int32_t index, int keys, char **dir)
{
    struct dirent **list;
    char *name = NULL;
    *dir = key_path(hKey, NULL);
    if (!*dir) return NULL;
    enum_dir = *dir;
    enum_keys = keys;
    int n = scandir(*dir, &list, pick, alphasort);
    for (int i = 0; i < n; i++) {
        if (i == index) name = strdup(list[i]->d_name);
        free(list[i]);
    }
    if (n > 0) free(list);
    return name;
}

/* Copies a name into a caller's buffer whose size *lpcch counts characters. */
static int give_name(const char *name, size_t len, WCHAR *buf, int32_t *lpcch)
{
    size_t n = to_utf16(name, len, NULL);
    if (n + 1 > (size_t)*lpcch) { *lpcch = (int32_t)n; return ERROR_MORE_DATA; }
    to_utf16(name, len, buf);
    buf[n] = 0;
    *lpcch = (int32_t)n;
    return ERROR_SUCCESS;
}

int RegEnumKeyEx(int32_t hKey, int32_t dwIndex, WCHAR *lpName, int32_t *lpcbName, int32_t lpReserved,
                 WCHAR *lpClass, int32_t *lpcbClass, int64_t *lpftLastWriteTime)
{
    char *dir, *name = nth_entry(hKey, dwIndex, 1, &dir);
    free(dir);
    if (!name) return ERROR_NO_MORE_ITEMS;
    int r = give_name(name, strlen(name), lpName, lpcbName);
    free(name);
    if (lpcbClass) *lpcbClass = 0;
    if (lpftLastWriteTime) *lpftLastWriteTime = 0;
    return r;
}

int RegEnumValue(int32_t hKey, int32_t dwIndex, WCHAR *lpValueName, int32_t *lpcbValueName, int32_t lpReserved,
                 int32_t *lpType, unsigned char *lpData, int32_t *lpcbData)
{
    char *dir, *name = nth_entry(hKey, dwIndex, 0, &dir);
    if (!name) { free(dir); return ERROR_NO_MORE_ITEMS; }
    int r = give_name(name, strlen(name) - strlen(SUFFIX), lpValueName, lpcbValueName);
    char *path = malloc(strlen(dir) + strlen(name) + 2);
    sprintf(path, "%s/%s", dir, name);
    int32_t type, size;
    unsigned char *data;
    if (r == ERROR_SUCCESS && read_value(path, &type, &data, &size) == ERROR_SUCCESS) {
        r = give_data(type, data, size, lpType, lpData, lpcbData);
        free(data);
    }
    free(path);
    free(name);
    free(dir);
    return r;
}

/* The device's restart: only the HAL reboot code, CTL_CODE(257, 15, 0, 0), is known. */
int KernelIoControl(int32_t dwIoControlCode, void *lpInBuf, int32_t nInBufSize, void *lpOutBuf,
                    int32_t nOutBufSize, int32_t *lpBytesReturned)
{
    if (dwIoControlCode != (257 << 16 | 15 << 2)) return 0;
    printf("coredll stand-in: soft reset requested (IOCTL_HAL_REBOOT)\n");
    fflush(stdout);
    return 1;
}

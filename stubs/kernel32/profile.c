/*
 * Stand-in for kernel32's GetPrivateProfileString and GetPrivateProfileSection, which Windows
 * has and this machine has not. DallazaDictionary.dll.config maps "kernel32.dll" to this
 * library under Mono, so Dallaza.Dictionary's APIs.vb and Dictionary.vb run unchanged.
 *
 * Mono hands a VB String as a UTF-8 char* and copies what is written here back into it.
 * The .ini file is read as raw bytes in its own code page: every byte above 127 is written
 * back as the UTF-8 form of the character with the same code (U+0080 to U+00FF), which is
 * what Dictionary.GetText expects before it decodes with the language's code page.
 *
 * It also stands in for kernel32's PurgeComm, which Dallaza.Communication's Rs232 calls even on
 * a TCP link (DallazaCommunication.dll.config maps "kernel32.dll" here too).
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

/* Reads the whole file; "\" in the path is taken as "/". Returns NULL when it can't be read. */
static char *read_file(const char *name, long *len)
{
    char *path = strdup(name), *p, *data;
    FILE *f;
    for (p = path; *p; p++)
        if (*p == '\\') *p = '/';
    f = fopen(path, "rb");
    free(path);
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    *len = ftell(f);
    fseek(f, 0, SEEK_SET);
    data = malloc(*len + 1);
    *len = (long)fread(data, 1, *len, f);
    data[*len] = 0;
    fclose(f);
    return data;
}

/* Cuts blanks at both ends of s[0..*n) and returns the new start. */
static char *trim(char *s, long *n)
{
    while (*n > 0 && isspace((unsigned char)*s)) { s++; (*n)--; }
    while (*n > 0 && isspace((unsigned char)s[*n - 1])) (*n)--;
    return s;
}

static int same(const char *a, long n, const char *b)
{
    return (long)strlen(b) == n && strncasecmp(a, b, n) == 0;
}

/* Output buffer of size characters (and as many bytes) that always stays NUL ended. */
typedef struct { char *buf; int size; int bytes; int chars; int full; } out_t;

/* Adds one byte of the file, as UTF-8 when it is above 127; nothing once the buffer is full. */
static void put(out_t *o, unsigned char c, int reserve)
{
    int need = c > 127 ? 2 : 1;
    if (o->full || o->chars + 2 + reserve > o->size || o->bytes + need + 1 + reserve > o->size) {
        o->full = 1;
        return;
    }
    if (c > 127) {
        o->buf[o->bytes++] = (char)(0xC0 | (c >> 6));
        o->buf[o->bytes++] = (char)(0x80 | (c & 0x3F));
    } else {
        o->buf[o->bytes++] = (char)c;
    }
    o->chars++;
}

/*
 * Calls back for each key=value line of the section named app (case ignored), with the line
 * already trimmed. Lines starting with ';' are comments. Returns 0 when the file is missing.
 */
typedef void (*line_fn)(char *line, long n, void *ctx);

static int each_line(const char *file, const char *app, line_fn fn, void *ctx)
{
    long len, n;
    char *data = read_file(file, &len), *p, *end, *line;
    int inside = 0;
    if (!data) return 0;
    for (p = data; p < data + len; p = end + 1) {
        end = p;
        while (end < data + len && *end != '\n') end++;
        n = end - p;
        line = trim(p, &n);
        if (n == 0 || line[0] == ';') continue;
        if (line[0] == '[') {
            char *close = memchr(line, ']', n);
            long sn = close ? close - line - 1 : n - 1;
            char *sec = trim(line + 1, &sn);
            inside = same(sec, sn, app);
            continue;
        }
        if (inside) fn(line, n, ctx);
    }
    free(data);
    return 1;
}

typedef struct { const char *key; char *value; long n; } find_t;

static void find_key(char *line, long n, void *ctx)
{
    find_t *f = ctx;
    char *eq = memchr(line, '=', n), *k;
    long kn, vn;
    if (!eq || f->value) return;
    kn = eq - line;
    k = trim(line, &kn);
    if (!same(k, kn, f->key)) return;
    vn = n - (eq + 1 - line);
    eq = trim(eq + 1, &vn);
    f->n = vn;
    f->value = strndup(eq, vn);
}

int GetPrivateProfileString(const char *app, const char *key, const char *def,
                            char *ret, int size, const char *file)
{
    find_t f = { key, NULL, 0 };
    out_t o = { ret, size, 0, 0, 0 };
    const char *src;
    long n, i;
    if (size <= 0) return 0;
    if (app && key) each_line(file, app, find_key, &f);
    src = f.value ? f.value : (def ? def : "");
    n = f.value ? f.n : (long)strlen(src);
    if (f.value) {
        for (i = 0; i < n; i++) put(&o, (unsigned char)src[i], 0);
    } else {
        /* The default comes from the caller, already UTF-8: copied as it is. */
        while (n > 0 && o.bytes + 1 < size) { ret[o.bytes++] = *src++; n--; }
        o.chars = o.bytes;
    }
    ret[o.bytes] = 0;
    free(f.value);
    return o.chars;
}

static void add_line(char *line, long n, void *ctx)
{
    out_t *o = ctx;
    long i;
    if (o->full) return;
    /* Each entry keeps room for its own NUL and the final one. */
    for (i = 0; i < n; i++) put(o, (unsigned char)line[i], 1);
    if (!o->full) { o->buf[o->bytes++] = 0; o->chars++; }
}

int GetPrivateProfileSection(const char *app, char *ret, int size, const char *file)
{
    out_t o = { ret, size, 0, 0, 0 };
    if (size < 2) return 0;
    each_line(file, app, add_line, &o);
    ret[o.bytes] = 0;
    if (o.bytes == 0) ret[1] = 0;
    return o.chars;
}

/*
 * This library opens no COM port, so every handle is unknown to it: as on Windows for a handle
 * that is not a COM port, the call fails and returns 0.
 */
int PurgeComm(int handle, int flags)
{
    (void)handle;
    (void)flags;
    return 0;
}

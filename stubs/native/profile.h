/* The ini-file ("private profile") engine of the stand-ins kernel32.c and cdrs_ini.c, written from
   what their callers expect of the Windows functions:
   - a missing file, section or key gives the default (trailing blanks cut), the return value is the
     number of bytes put in the buffer (without the closing zero); a value longer than the buffer is cut;
   - section and key names are compared without case; a value loses its surrounding blanks and one pair
     of surrounding quotes;
   - writing a value replaces the key's line or adds the key at the end of its section (the section at
     the end of the file); a null value deletes the key, a null key deletes the section; the rest of the
     file stays byte for byte;
   - the files are in the Windows ANSI code page (932, Shift_JIS) while Mono hands "ANSI" strings over
     as UTF-8, so names and values are converted on the way in and out and the file keeps its bytes;
   - a path may use backslashes, and a name not found as written is looked up without case, folder by
     folder (as MONO_IOMAP=all does for managed code); a relative name is taken from the current folder. */
#include <ctype.h>
#include <dirent.h>
#include <errno.h>
#include <iconv.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>

/* s converted between encodings (a new string); a character that has no place in the target becomes "?". */
static char *profile_convert(const char *s, const char *to, const char *from)
{
    size_t in_left = strlen(s), out_left = in_left * 3 + 1;
    char *out = malloc(out_left), *in = (char *)s, *o = out;
    iconv_t cd = iconv_open(to, from);
    if (cd == (iconv_t)-1) { strcpy(out, s); return out; }
    while (in_left > 0 && iconv(cd, &in, &in_left, &o, &out_left) == (size_t)-1) {
        if (errno != EILSEQ && errno != EINVAL) break;
        *o++ = '?'; out_left--;
        do { in++; in_left--; } while (in_left > 0 && strcmp(from, "UTF-8") == 0 && (*in & 0xC0) == 0x80);
    }
    *o = 0;
    iconv_close(cd);
    return out;
}

static char *profile_path(const char *name)
{
    char *rest = strdup(name), *path = malloc(strlen(name) + 3), *part, *save;
    struct stat st;
    for (part = rest; *part; part++) if (*part == '\\') *part = '/';
    strcpy(path, rest);
    if (stat(path, &st) == 0 || !*rest) { free(rest); return path; }
    strcpy(path, rest[0] == '/' ? "/" : "");
    for (part = strtok_r(rest, "/", &save); part; part = strtok_r(NULL, "/", &save)) {
        size_t at = strlen(path);
        strcpy(path + at, part);
        if (stat(path, &st) != 0) {
            DIR *dir;
            struct dirent *e = NULL;
            path[at] = 0;
            dir = opendir(at ? path : ".");
            while (dir && (e = readdir(dir)) && strcasecmp(e->d_name, part) != 0) ;
            strcpy(path + at, e ? e->d_name : part);
            if (dir) closedir(dir);
        }
        strcat(path, "/");
    }
    path[strlen(path) - 1] = 0;
    free(rest);
    return path;
}

/* The file's bytes with a closing zero, or NULL when it can't be read. */
static char *profile_load(const char *path, size_t *len)
{
    FILE *f = fopen(path, "rb");
    char *text;
    long n;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    fseek(f, 0, SEEK_SET);
    text = malloc(n + 1);
    *len = fread(text, 1, n, f);
    text[*len] = 0;
    fclose(f);
    return text;
}

/* Names compared without case; the second byte of a double-byte Shift_JIS character is compared as is. */
static int profile_same(const char *a, size_t n, const char *b)
{
    size_t i;
    if (strlen(b) != n) return 0;
    for (i = 0; i < n; i++) {
        unsigned char c = a[i], d = b[i];
        if (c != d && (c >= 0x80 || tolower(c) != tolower(d))) return 0;
        if (((c >= 0x81 && c <= 0x9F) || (c >= 0xE0 && c <= 0xFC)) && ++i < n && a[i] != b[i]) return 0;
    }
    return 1;
}

static void profile_trim(const char *t, size_t *b, size_t *e)
{
    while (*b < *e && (t[*b] == ' ' || t[*b] == '\t' || t[*b] == '\r')) (*b)++;
    while (*e > *b && (t[*e - 1] == ' ' || t[*e - 1] == '\t' || t[*e - 1] == '\r')) (*e)--;
}

/* Where a section and a key stand in the text: offsets of line starts; -1 when missing. */
struct profile_pos {
    long section;        /* the section's header line */
    size_t body_end;     /* just past the section's last line that isn't blank: where a new key goes */
    size_t section_end;  /* the next section's header line, or the end of the text */
    long key;            /* the key's line */
    size_t key_end;      /* the line after the key's */
    size_t name, name_len, value, value_len;
};

static void profile_find(const char *t, size_t len, const char *app, const char *key, struct profile_pos *p)
{
    size_t at = 0, eol, next, b, e;
    int inside = 0;
    p->section = p->key = -1;
    p->section_end = len;
    for (; at < len; at = next) {
        for (eol = at; eol < len && t[eol] != '\n'; eol++) ;
        next = eol < len ? eol + 1 : len;
        b = at; e = eol;
        profile_trim(t, &b, &e);
        if (b < e && t[b] == '[') {
            size_t nb = b + 1, ne = nb;
            if (inside) { p->section_end = at; return; }
            while (ne < e && t[ne] != ']') ne++;
            profile_trim(t, &nb, &ne);
            if (profile_same(t + nb, ne - nb, app)) { inside = 1; p->section = at; p->body_end = next; }
        } else if (inside && b < e) {
            size_t eq = b, kb = b, ke, vb, ve = e;
            p->body_end = next;
            while (eq < e && t[eq] != '=') eq++;
            ke = eq;
            profile_trim(t, &kb, &ke);
            if (p->key < 0 && key && profile_same(t + kb, ke - kb, key)) {
                vb = eq < e ? eq + 1 : e;
                profile_trim(t, &vb, &ve);
                if (ve - vb >= 2 && (t[vb] == '"' || t[vb] == '\'') && t[ve - 1] == t[vb]) { vb++; ve--; }
                p->key = at; p->key_end = next;
                p->name = kb; p->name_len = ke - kb; p->value = vb; p->value_len = ve - vb;
            }
        }
    }
}

static int profile_get(const char *file, const char *app, const char *key, const char *def, char *out, int size)
{
    char *path, *text, *capp, *ckey, *value = NULL;
    size_t len, n;
    struct profile_pos p;
    if (!out || size <= 0) return 0;
    if (file && app && key) {
        path = profile_path(file);
        text = profile_load(path, &len);
        free(path);
        if (text) {
            capp = profile_convert(app, "CP932", "UTF-8");
            ckey = profile_convert(key, "CP932", "UTF-8");
            profile_find(text, len, capp, ckey, &p);
            if (p.key >= 0) {
                text[p.value + p.value_len] = 0;
                value = profile_convert(text + p.value, "UTF-8", "CP932");
            }
            free(capp); free(ckey); free(text);
        }
    }
    if (!value) {
        value = strdup(def ? def : "");
        for (n = strlen(value); n > 0 && value[n - 1] == ' '; n--) value[n - 1] = 0;
    }
    n = strlen(value);
    if (n > (size_t)size - 1) {
        n = size - 1;
        while (n > 0 && (value[n] & 0xC0) == 0x80) n--;   /* not inside a UTF-8 character */
    }
    memcpy(out, value, n);
    out[n] = 0;
    free(value);
    return (int)n;
}

/* Nonzero when done (also when there was nothing to delete), zero when the file can't be written. */
static int profile_write(const char *file, const char *app, const char *key, const char *value)
{
    char *path, *text, *capp, *ckey = NULL, *cvalue = NULL, *line;
    size_t len = 0, from, to, nl;
    struct profile_pos p;
    FILE *f;
    int done;
    if (!file || !app) return 0;
    path = profile_path(file);
    text = profile_load(path, &len);
    if (!text) text = calloc(1, 1);
    capp = profile_convert(app, "CP932", "UTF-8");
    if (key) ckey = profile_convert(key, "CP932", "UTF-8");
    if (key && value) cvalue = profile_convert(value, "CP932", "UTF-8");
    profile_find(text, len, capp, ckey, &p);
    line = malloc(strlen(capp) + (ckey ? strlen(ckey) : 0) + (cvalue ? strlen(cvalue) : 0) + 16);
    line[0] = 0;
    if (!key) { from = p.section < 0 ? len : (size_t)p.section; to = p.section < 0 ? len : p.section_end; }
    else if (!value) { from = p.key < 0 ? len : (size_t)p.key; to = p.key < 0 ? len : p.key_end; }
    else if (p.key >= 0) {
        from = p.key; to = p.key_end;
        sprintf(line, "%.*s=%s\r\n", (int)p.name_len, text + p.name, cvalue);
    } else {
        from = to = p.section < 0 ? len : p.body_end;
        nl = from > 0 && text[from - 1] != '\n';
        sprintf(line, "%s%s%s%s%s=%s\r\n", nl ? "\r\n" : "", p.section < 0 ? "[" : "", p.section < 0 ? capp : "",
                p.section < 0 ? "]\r\n" : "", ckey, cvalue);
    }
    done = from == to && !line[0];
    if (!done && (f = fopen(path, "wb"))) {
        fwrite(text, 1, from, f);
        fputs(line, f);
        fwrite(text + to, 1, len - to, f);
        done = fclose(f) == 0;
    }
    free(path); free(text); free(capp); free(ckey); free(cvalue); free(line);
    return done;
}

/* The value as a number: an optional sign, then decimal, or hexadecimal after 0x; reading stops at the
   first other character ("12ab" is 12, "ab" is 0). A missing or empty value gives the default. */
static int profile_get_int(const char *file, const char *app, const char *key, int def)
{
    char buf[64], *s = buf;
    long v = 0;
    int base = 10, digit, negative;
    if (profile_get(file, app, key, "", buf, sizeof buf) == 0) return def;
    negative = *s == '-';
    if (*s == '-' || *s == '+') s++;
    if (s[0] == '0' && (s[1] == 'x' || s[1] == 'X')) { base = 16; s += 2; }
    for (; *s; s++) {
        digit = isdigit((unsigned char)*s) ? *s - '0' : isxdigit((unsigned char)*s) ? tolower((unsigned char)*s) - 'a' + 10 : base;
        if (digit >= base) break;
        v = v * base + digit;
    }
    return (int)(negative ? -v : v);
}

/* Stand-in for kernel32's profile-string calls, for systems without Windows: Mono loads it as
 * libkernel32.so in place of the DLL. Only GetPrivateProfileStringA and WritePrivateProfileStringA,
 * on INI files read and written as UTF-8; names match without regard to case. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct { char **line; int n; } ini;

/* the file name as the program builds it, with \ read as / */
static char *unix_path(const char *name)
{
    char *p = strdup(name), *c;
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    return p;
}

/* Mono copies each string back after the call by its length in characters, which cuts UTF-8 text
 * mid-character; blanking the strings that are only read keeps that copy whole (they are the
 * Declare's own copies) */
static void blank(const char *s)
{
    memset((char *)s, ' ', strlen(s));
}

static void ini_read(ini *f, const char *path)
{
    FILE *fp = fopen(path, "r");
    char *buf = NULL;
    size_t cap = 0;
    ssize_t len;
    f->line = NULL;
    f->n = 0;
    if (!fp) return;
    while ((len = getline(&buf, &cap, fp)) != -1) {
        while (len > 0 && (buf[len - 1] == '\n' || buf[len - 1] == '\r')) buf[--len] = 0;
        f->line = realloc(f->line, (f->n + 1) * sizeof(char *));
        f->line[f->n++] = strdup(buf);
    }
    free(buf);
    fclose(fp);
}

static void ini_free(ini *f)
{
    int i;
    for (i = 0; i < f->n; i++) free(f->line[i]);
    free(f->line);
}

/* trims the blanks off [*b, *e) */
static void trim(const char **b, const char **e)
{
    while (*b < *e && isspace((unsigned char)**b)) (*b)++;
    while (*e > *b && isspace((unsigned char)(*e)[-1])) (*e)--;
}

/* is [b, e), trimmed, the name, case aside? */
static int same(const char *b, const char *e, const char *name)
{
    trim(&b, &e);
    return (size_t)(e - b) == strlen(name) && strncasecmp(b, name, e - b) == 0;
}

/* gives the key's line in [section], or -1; *sec is the section's header line (-1 when missing),
 * *end the line after the section's last non-blank line (the file's end when missing) */
static int ini_find(ini *f, const char *section, const char *key, int *sec, int *end)
{
    int i, in = 0;
    *sec = -1;
    *end = f->n;
    for (i = 0; i < f->n; i++) {
        const char *b = f->line[i], *c;
        while (isspace((unsigned char)*b)) b++;
        if (*b == '[') {
            if (in) break;
            c = strchr(b, ']');
            in = c && same(b + 1, c, section);
            if (in) *sec = i, *end = i + 1;
        } else if (in && *b) {
            *end = i + 1;
            c = strchr(b, '=');
            if (c && same(b, c, key)) return i;
        }
    }
    return -1;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buf, int size, const char *file)
{
    ini f;
    int sec, end, k, n = 0;
    const char *b = def ? def : "", *e;
    char *path = unix_path(file);
    ini_read(&f, path);
    free(path);
    k = ini_find(&f, section, key, &sec, &end);
    if (k >= 0) b = strchr(f.line[k], '=') + 1;
    e = b + strlen(b);
    trim(&b, &e);
    if (size > 0) {
        n = e - b < size - 1 ? (int)(e - b) : size - 1;
        memcpy(buf, b, n);
        buf[n] = 0;
    }
    ini_free(&f);
    blank(section), blank(key), blank(file);
    if (def) blank(def);
    return n;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    ini f;
    int sec, end, k, i, ok;
    char *path = unix_path(file);
    FILE *fp;
    ini_read(&f, path);
    k = ini_find(&f, section, key, &sec, &end);
    fp = fopen(path, "w");
    free(path);
    for (i = 0; fp && i <= f.n; i++) {
        if (i == end && k < 0) {
            if (sec < 0) fprintf(fp, "[%s]\n", section);
            fprintf(fp, "%s=%s\n", key, value);
        }
        if (i == f.n) break;
        if (i == k) fprintf(fp, "%s=%s\n", key, value);
        else fprintf(fp, "%s\n", f.line[i]);
    }
    ok = fp && fclose(fp) == 0;
    ini_free(&f);
    blank(section), blank(key), blank(value), blank(file);
    return ok;
}

/* Stand-in for the Windows kernel32 functions that part 007 calls (INI files and the temp folder).
 * Built into libkernel32.so by 007's project; Mono loads it in place of kernel32.dll through the
 * <dllmap> in PowerSolutionDOTNetOLE.dll.config. ANSI entry points only, as 007 declares them.
 * Backslashes in file names are read as '/'. Sections and keys match ignoring case. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unixpath(const char *p)
{
    char *s = strdup(p), *c;
    for (c = s; *c; c++) if (*c == '\\') *c = '/';
    return s;
}

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* Reads the whole file into lines (without line ends); returns the count, -1 if it cannot be read. */
static int readlines(const char *file, char ***lines)
{
    char *path = unixpath(file), buf[4096];
    FILE *f = fopen(path, "r");
    int n = 0;
    free(path);
    *lines = NULL;
    if (!f) return -1;
    while (fgets(buf, sizeof buf, f)) {
        buf[strcspn(buf, "\r\n")] = 0;
        *lines = realloc(*lines, (n + 1) * sizeof(char *));
        (*lines)[n++] = strdup(buf);
    }
    fclose(f);
    return n;
}

static void freelines(char **lines, int n)
{
    while (n > 0) free(lines[--n]);
    free(lines);
}

/* Is line a "[section]" header; if name is given, of that section? */
static int is_section(const char *line, const char *name)
{
    char tmp[4096], *t, *e;
    strncpy(tmp, line, sizeof tmp - 1);
    tmp[sizeof tmp - 1] = 0;
    t = trim(tmp);
    if (*t != '[' || !(e = strchr(t, ']'))) return 0;
    *e = 0;
    return !name || strcasecmp(trim(t + 1), name) == 0;
}

/* Does line hold "key=..."? Sets *value to the trimmed text after '=' (in buf). */
static int is_key(const char *line, const char *key, char *buf, size_t size, char **value)
{
    char *eq;
    strncpy(buf, line, size - 1);
    buf[size - 1] = 0;
    if (!(eq = strchr(buf, '='))) return 0;
    *eq = 0;
    if (strcasecmp(trim(buf), key) != 0) return 0;
    *value = trim(eq + 1);
    return 1;
}

unsigned int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                                      char *ret, unsigned int size, const char *file)
{
    char **lines, buf[4096], *value = NULL;
    const char *found = def ? def : "";
    int n = readlines(file, &lines), i, in = 0;
    size_t len;
    for (i = 0; i < n && app && key && !value; i++) {
        if (is_section(lines[i], NULL)) in = is_section(lines[i], app);
        else if (in && is_key(lines[i], key, buf, sizeof buf, &value)) found = value;
    }
    if (size == 0) { freelines(lines, n); return 0; }
    len = strlen(found);
    if (len > size - 1) len = size - 1;
    memcpy(ret, found, len);
    ret[len] = 0;
    freelines(lines, n);
    return (unsigned int)len;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *str, const char *file)
{
    char **lines, buf[4096], *value, *path;
    int n = readlines(file, &lines), i, in = 0, at = -1, last = -1, replace = 0;
    FILE *f;
    if (!app || !key || !str) { freelines(lines, n); return 0; }
    if (n < 0) n = 0;
    for (i = 0; i < n && !replace; i++) {
        if (is_section(lines[i], NULL)) in = is_section(lines[i], app);
        if (!in) continue;
        if (is_key(lines[i], key, buf, sizeof buf, &value)) { at = i; replace = 1; }
        else if (*trim(strcpy(buf, lines[i]))) last = i;   /* last non-blank line of the section */
    }
    if (!replace) at = last < 0 ? -1 : last + 1;
    path = unixpath(file);
    f = fopen(path, "w");
    free(path);
    if (!f) { freelines(lines, n); return 0; }
    for (i = 0; i < n; i++) {
        if (i == at) fprintf(f, "%s=%s\r\n", key, str);
        if (!(i == at && replace)) fprintf(f, "%s\r\n", lines[i]);
    }
    if (last < 0) fprintf(f, "[%s]\r\n%s=%s\r\n", app, key, str);   /* new section at the end */
    else if (at == n) fprintf(f, "%s=%s\r\n", key, str);
    fclose(f);
    freelines(lines, n);
    return 1;
}

unsigned int GetTempPathA(unsigned int size, char *buf)
{
    const char *dir = getenv("TMPDIR");
    size_t len;
    if (!dir || !*dir) dir = "/tmp";
    len = strlen(dir);
    if (len + 2 > size) return (unsigned int)(len + 2);
    strcpy(buf, dir);
    if (buf[len - 1] != '/') { buf[len++] = '/'; buf[len] = 0; }
    return (unsigned int)len;
}

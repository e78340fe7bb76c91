/*
 * Stand-in for the Windows API calls the programs make (not Windows itself):
 * kernel32 INI functions (GetPrivateProfileString / WritePrivateProfileString /
 * GetPrivateProfileInt, plain, A and W-less names) with the Windows semantics the callers
 * rely on, and user32's window calls as no-ops that fail.
 * Built by the build with cc into libwinapi.so and mapped with <dllmap> in each App.config.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define LINE_MAX_LEN 4096

typedef struct { char **line; int count; } ini_t;

/* Windows paths: backslashes become slashes. */
static void ini_path(const char *file, char *out, size_t size)
{
    size_t i;
    snprintf(out, size, "%s", file ? file : "");
    for (i = 0; out[i]; i++) if (out[i] == '\\') out[i] = '/';
}

static char *trim(char *s)
{
    char *e;
    while (*s && isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

static void ini_load(const char *file, ini_t *ini)
{
    char path[LINE_MAX_LEN], buf[LINE_MAX_LEN];
    FILE *f;
    ini->line = NULL; ini->count = 0;
    ini_path(file, path, sizeof path);
    if (!(f = fopen(path, "r"))) return;
    while (fgets(buf, sizeof buf, f)) {
        buf[strcspn(buf, "\r\n")] = 0;
        ini->line = realloc(ini->line, sizeof(char *) * (ini->count + 1));
        ini->line[ini->count++] = strdup(buf);
    }
    fclose(f);
}

static int ini_save(const char *file, ini_t *ini)
{
    char path[LINE_MAX_LEN];
    FILE *f;
    int i;
    ini_path(file, path, sizeof path);
    if (!(f = fopen(path, "w"))) return 0;
    for (i = 0; i < ini->count; i++) fprintf(f, "%s\r\n", ini->line[i]);
    fclose(f);
    return 1;
}

static void ini_free(ini_t *ini)
{
    int i;
    for (i = 0; i < ini->count; i++) free(ini->line[i]);
    free(ini->line);
}

static int is_blank(const char *s)
{
    while (*s && isspace((unsigned char)*s)) s++;
    return *s == 0;
}

/* The section name of a "[name]" line, or NULL. */
static int is_section(const char *line, char *name, size_t size)
{
    char tmp[LINE_MAX_LEN], *s, *e;
    snprintf(tmp, sizeof tmp, "%s", line);
    s = trim(tmp);
    if (*s != '[' || !(e = strchr(s, ']'))) return 0;
    *e = 0;
    snprintf(name, size, "%s", trim(s + 1));
    return 1;
}

/* The key of a "key=value" line; value points into the line. */
static int is_key(const char *line, char *key, size_t size, const char **value)
{
    char tmp[LINE_MAX_LEN], *eq;
    const char *p = line;
    while (*p && isspace((unsigned char)*p)) p++;
    if (*p == ';' || *p == '[' || !(eq = strchr(p, '='))) return 0;
    snprintf(tmp, sizeof tmp, "%.*s", (int)(eq - p), p);
    snprintf(key, size, "%s", trim(tmp));
    *value = eq + 1;
    return 1;
}

/* Index of the section's header line, and its end (first line after it), -1 when absent. */
static int find_section(ini_t *ini, const char *section, int *end)
{
    char name[LINE_MAX_LEN];
    int i, start = -1;
    for (i = 0; i < ini->count; i++) {
        if (!is_section(ini->line[i], name, sizeof name)) continue;
        if (start >= 0) break;
        if (strcasecmp(name, section) == 0) start = i;
    }
    *end = i;
    return start;
}

static int find_key(ini_t *ini, int start, int end, const char *key, const char **value)
{
    char name[LINE_MAX_LEN];
    int i;
    for (i = start + 1; i < end; i++)
        if (is_key(ini->line[i], name, sizeof name, value) && strcasecmp(name, key) == 0) return i;
    return -1;
}

/* Copies s into buf as Windows does: truncated to size-1, returns the characters copied. */
static int copy_out(char *buf, int size, const char *s)
{
    int n = (int)strlen(s);
    if (size <= 0 || !buf) return 0;
    if (n > size - 1) n = size - 1;
    memcpy(buf, s, n);
    buf[n] = 0;
    return n;
}

/* A list of names, each ended by a null, the list by a second null. */
static int list_out(char *buf, int size, char **names, int count)
{
    int i, n = 0, len;
    if (size < 2 || !buf) return 0;
    for (i = 0; i < count; i++) {
        len = (int)strlen(names[i]);
        if (n + len + 1 > size - 1) break;
        memcpy(buf + n, names[i], len + 1);
        n += len + 1;
    }
    buf[n] = 0;
    if (n == 0) buf[1] = 0;
    return n;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def,
                            char *buf, int size, const char *file)
{
    ini_t ini;
    char name[LINE_MAX_LEN], value[LINE_MAX_LEN], *v, *names[1024];
    const char *raw;
    int start, end, i, n = 0, result;
    size_t len;

    ini_load(file, &ini);
    if (!section) {
        for (i = 0; i < ini.count && n < 1024; i++)
            if (is_section(ini.line[i], name, sizeof name)) names[n++] = strdup(name);
        result = list_out(buf, size, names, n);
    } else if ((start = find_section(&ini, section, &end)) >= 0 && !key) {
        for (i = start + 1; i < end && n < 1024; i++)
            if (is_key(ini.line[i], name, sizeof name, &raw)) names[n++] = strdup(name);
        result = list_out(buf, size, names, n);
    } else if (start >= 0 && find_key(&ini, start, end, key, &raw) >= 0) {
        snprintf(value, sizeof value, "%s", raw);
        v = trim(value);
        len = strlen(v);
        if (len >= 2 && (v[0] == '"' || v[0] == '\'') && v[len - 1] == v[0]) {
            v[len - 1] = 0;
            v++;
        }
        result = copy_out(buf, size, v);
    } else if (!key) {
        result = list_out(buf, size, names, 0);
    } else {
        snprintf(value, sizeof value, "%s", def ? def : "");
        len = strlen(value);
        while (len > 0 && value[len - 1] == ' ') value[--len] = 0;
        result = copy_out(buf, size, value);
    }
    for (i = 0; i < n; i++) free(names[i]);
    ini_free(&ini);
    return result;
}

int WritePrivateProfileString(const char *section, const char *key, const char *str,
                              const char *file)
{
    ini_t ini;
    char line[LINE_MAX_LEN];
    const char *raw;
    int start, end, at, i, result;

    if (!section) return 0;
    ini_load(file, &ini);
    start = find_section(&ini, section, &end);
    if (!key) {                                  /* delete the section */
        if (start >= 0) {
            for (i = start; i < end; i++) free(ini.line[i]);
            memmove(ini.line + start, ini.line + end, sizeof(char *) * (ini.count - end));
            ini.count -= end - start;
        }
    } else {
        if (start < 0) {                         /* new section at the end */
            snprintf(line, sizeof line, "[%s]", section);
            ini.line = realloc(ini.line, sizeof(char *) * (ini.count + 1));
            ini.line[ini.count++] = strdup(line);
            start = ini.count - 1;
            end = ini.count;
        }
        at = find_key(&ini, start, end, key, &raw);
        if (!str) {                              /* delete the key */
            if (at >= 0) {
                free(ini.line[at]);
                memmove(ini.line + at, ini.line + at + 1, sizeof(char *) * (ini.count - at - 1));
                ini.count--;
            }
        } else {
            snprintf(line, sizeof line, "%s=%s", key, str);
            if (at >= 0) {
                free(ini.line[at]);
                ini.line[at] = strdup(line);
            } else {                             /* after the section's last non-blank line */
                at = end;
                while (at - 1 > start && is_blank(ini.line[at - 1])) at--;
                ini.line = realloc(ini.line, sizeof(char *) * (ini.count + 1));
                memmove(ini.line + at + 1, ini.line + at, sizeof(char *) * (ini.count - at));
                ini.line[at] = strdup(line);
                ini.count++;
            }
        }
    }
    result = ini_save(file, &ini);
    ini_free(&ini);
    return result;
}

unsigned int GetPrivateProfileInt(const char *section, const char *key, int def, const char *file)
{
    char buf[LINE_MAX_LEN];
    if (GetPrivateProfileString(section, key, "", buf, sizeof buf, file) == 0 || !key) return def;
    return (unsigned int)strtol(buf, NULL, 10);
}

int GetPrivateProfileStringA(const char *s, const char *k, const char *d, char *b, int n, const char *f)
{ return GetPrivateProfileString(s, k, d, b, n, f); }
int WritePrivateProfileStringA(const char *s, const char *k, const char *v, const char *f)
{ return WritePrivateProfileString(s, k, v, f); }
unsigned int GetPrivateProfileIntA(const char *s, const char *k, int d, const char *f)
{ return GetPrivateProfileInt(s, k, d, f); }

/* user32: there are no other windows to bring forward here. */
int SetForegroundWindow(void *hwnd) { (void)hwnd; return 0; }
int ShowWindowAsync(void *hwnd, int cmd) { (void)hwnd; (void)cmd; return 0; }
int IsIconic(void *hwnd) { (void)hwnd; return 0; }

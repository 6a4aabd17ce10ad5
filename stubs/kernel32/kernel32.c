/*
 * Stand-in for the Windows KERNEL32.DLL functions that IxneLiaSharedCode2 declares
 * (IniFile.vb, MemoryUtil.vb, WindowsUtil.vb), which Mono on Linux lacks. Mapped in by
 * IxneLiaSharedCode2.dll.config. The private-profile functions read and write INI files as
 * Windows does; SetProcessWorkingSetSize only hands free heap back, as Linux has no working set.
 */
#include <malloc.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct { char **line; int count; } Ini;
typedef struct { char *buf; int size, len, full; } List;

/* Native code is handed the path as written; '\' counts as '/'. */
static char *unix_path(const char *file)
{
    char *p = strdup(file), *c;
    for (c = p; *c; c++) if (*c == '\\') *c = '/';
    return p;
}

static char *trim(char *s)
{
    char *e;
    while (*s == ' ' || *s == '\t') s++;
    e = s + strlen(s);
    while (e > s && (e[-1] == ' ' || e[-1] == '\t' || e[-1] == '\r' || e[-1] == '\n')) *--e = 0;
    return s;
}

static void load(Ini *ini, const char *file)
{
    char buf[4096], *path = unix_path(file);
    FILE *f = fopen(path, "r");
    ini->line = NULL; ini->count = 0;
    free(path);
    if (!f) return;
    while (fgets(buf, sizeof buf, f)) {
        ini->line = realloc(ini->line, (ini->count + 1) * sizeof(char *));
        ini->line[ini->count++] = strdup(trim(buf));
    }
    fclose(f);
}

static void unload(Ini *ini)
{
    int i;
    for (i = 0; i < ini->count; i++) free(ini->line[i]);
    free(ini->line);
}

/* Copies the section name of a "[name]" line into name; returns 0 for other lines. */
static int section_of(const char *line, char *name, int size)
{
    const char *end = strchr(line, ']');
    char tmp[4096];
    if (line[0] != '[' || !end || end - line - 1 >= (int)sizeof tmp) return 0;
    memcpy(tmp, line + 1, end - line - 1);
    tmp[end - line - 1] = 0;
    snprintf(name, size, "%s", trim(tmp));
    return 1;
}

/* Splits a "key=value" line into trimmed parts; returns 0 for other lines and comments. */
static int key_of(const char *line, char *key, char *value)
{
    const char *eq = strchr(line, '=');
    char tmp[4096];
    if (!eq || line[0] == ';' || line[0] == '[' || (int)(eq - line) >= (int)sizeof tmp) return 0;
    memcpy(tmp, line, eq - line);
    tmp[eq - line] = 0;
    strcpy(key, trim(tmp));
    snprintf(tmp, sizeof tmp, "%s", eq + 1);
    strcpy(value, trim(tmp));
    return 1;
}

/* Appends one zero-ended string; a list that does not fit is cut, leaving room for two zeros. */
static void put(List *l, const char *s)
{
    int n = strlen(s);
    if (l->full) return;
    if (l->len + n + 2 > l->size) {
        n = l->size - l->len - 2;
        if (n > 0) { memcpy(l->buf + l->len, s, n); l->len += n; l->buf[l->len++] = 0; }
        l->full = 1;
        return;
    }
    memcpy(l->buf + l->len, s, n + 1);
    l->len += n + 1;
}

static int end_list(List *l)
{
    if (l->size < 2) { if (l->size == 1) l->buf[0] = 0; return 0; }
    l->buf[l->len] = 0;
    if (l->len == 0) l->buf[1] = 0;
    return l->full ? l->size - 2 : l->len;
}

/* Lists section names (app NULL), the keys of app (key NULL), or the "key=value" pairs of app (pairs set). */
static int list(const char *app, int pairs, char *buf, int size, const char *file)
{
    Ini ini; List l = { buf, size, 0, 0 };
    char name[4096], key[4096], value[4096], pair[8200];
    int i, inside = 0;
    load(&ini, file);
    for (i = 0; i < ini.count; i++) {
        if (section_of(ini.line[i], name, sizeof name)) {
            inside = app && strcasecmp(name, app) == 0;
            if (!app) put(&l, name);
        } else if (inside && key_of(ini.line[i], key, value)) {
            snprintf(pair, sizeof pair, "%s=%s", key, value);
            put(&l, pairs ? pair : key);
        }
    }
    unload(&ini);
    return end_list(&l);
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def, char *buf, int size, const char *file)
{
    Ini ini;
    char name[4096], k[4096], value[4096];
    const char *found;
    int i, n, inside = 0;
    if (!app || !key) return list(app, 0, buf, size, file);
    if (size <= 0) return 0;
    load(&ini, file);
    found = NULL;
    for (i = 0; i < ini.count && !found; i++) {
        if (section_of(ini.line[i], name, sizeof name)) inside = strcasecmp(name, app) == 0;
        else if (inside && key_of(ini.line[i], k, value) && strcasecmp(k, key) == 0) found = value;
    }
    snprintf(k, sizeof k, "%s", found ? found : (def ? def : ""));
    found = trim(k);
    n = strlen(found);
    if (n > size - 1) n = size - 1;
    memcpy(buf, found, n);
    buf[n] = 0;
    unload(&ini);
    return n;
}

int GetPrivateProfileSectionA(const char *app, char *buf, int size, const char *file)
{
    return list(app, 1, buf, size, file);
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file)
{
    Ini ini;
    char name[4096], k[4096], v[4096], *path;
    int i, start = -1, end = -1, at = -1, ok;
    FILE *f;
    if (!app) return 0;
    load(&ini, file);
    for (i = 0; i < ini.count; i++) {
        if (section_of(ini.line[i], name, sizeof name)) {
            if (start >= 0 && end < 0) end = i;
            if (start < 0 && strcasecmp(name, app) == 0) start = i;
        } else if (start >= 0 && end < 0 && key && at < 0 && key_of(ini.line[i], k, v) && strcasecmp(k, key) == 0) {
            at = i;
        }
    }
    if (start >= 0 && end < 0) end = ini.count;
    while (end > start + 1 && ini.line[end - 1][0] == 0) end--;
    path = unix_path(file);
    f = fopen(path, "w");
    free(path);
    if (!f) { unload(&ini); return 0; }
    for (i = 0; i < ini.count; i++) {
        if (!key && i >= start && i < end) continue;              /* section deleted */
        if (i == at) {
            if (value) fprintf(f, "%s=%s\n", key, value);         /* key replaced, or deleted */
            continue;
        }
        fprintf(f, "%s\n", ini.line[i]);
        if (i == end - 1 && at < 0 && key && value) fprintf(f, "%s=%s\n", key, value);
    }
    if (start < 0 && key && value) fprintf(f, "[%s]\n%s=%s\n", app, key, value);
    ok = fclose(f) == 0;
    unload(&ini);
    return ok;
}

int SetProcessWorkingSetSize(void *process, long minimum, long maximum)
{
    (void)process; (void)minimum; (void)maximum;
    malloc_trim(0);
    return 1;
}

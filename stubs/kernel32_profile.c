/*
 * Stand-in for two functions of Windows' kernel32.dll, GetPrivateProfileStringA and
 * WritePrivateProfileStringA, which clsIniFile declares. kernel32 cannot be had off Windows, so
 * this small library does the same work on the ini file that each call names. It is built into a
 * shared library and preloaded with LD_PRELOAD; Mono looks kernel32's functions up in its own
 * process and finds these.
 *   gcc -shared -fPIC -O2 -o stubs/libkernel32_profile.so stubs/kernel32_profile.c
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct { char **items; size_t count; } lines_t;

static void lines_free(lines_t *l) {
    for (size_t i = 0; i < l->count; i++) free(l->items[i]);
    free(l->items);
    l->items = NULL; l->count = 0;
}

static void lines_insert(lines_t *l, size_t at, const char *text) {
    l->items = realloc(l->items, (l->count + 1) * sizeof(char *));
    memmove(l->items + at + 1, l->items + at, (l->count - at) * sizeof(char *));
    l->items[at] = strdup(text);
    l->count++;
}

static void lines_remove(lines_t *l, size_t at) {
    free(l->items[at]);
    memmove(l->items + at, l->items + at + 1, (l->count - at - 1) * sizeof(char *));
    l->count--;
}

/* Reads the file into lines without their line ends; 0 when it cannot be opened. */
static int lines_read(const char *file, lines_t *l) {
    FILE *f = fopen(file, "rb");
    char *buf = NULL; size_t cap = 0; ssize_t n;
    l->items = NULL; l->count = 0;
    if (!f) return 0;
    while ((n = getline(&buf, &cap, f)) >= 0) {
        while (n > 0 && (buf[n - 1] == '\n' || buf[n - 1] == '\r')) buf[--n] = '\0';
        lines_insert(l, l->count, buf);
    }
    free(buf);
    fclose(f);
    return 1;
}

/* Copies s without the blanks around it into out (of size cap). */
static void trimmed(const char *s, size_t len, char *out, size_t cap) {
    while (len > 0 && isspace((unsigned char)*s)) { s++; len--; }
    while (len > 0 && isspace((unsigned char)s[len - 1])) len--;
    if (len >= cap) len = cap - 1;
    memcpy(out, s, len);
    out[len] = '\0';
}

/* 1 when the line is the header of section app. */
static int is_section(const char *line, const char *app) {
    char name[1024], want[1024];
    const char *open = strchr(line, '['), *close;
    if (!open) return 0;
    for (const char *p = line; p < open; p++) if (!isspace((unsigned char)*p)) return 0;
    if (!(close = strchr(open, ']'))) return 0;
    trimmed(open + 1, close - open - 1, name, sizeof name);
    trimmed(app, strlen(app), want, sizeof want);
    return strcasecmp(name, want) == 0;
}

static int is_header(const char *line) {
    while (isspace((unsigned char)*line)) line++;
    return *line == '[';
}

/* 1 when the line sets key; *value then points at the text after '='. */
static int is_key(const char *line, const char *key, const char **value) {
    char name[1024], want[1024];
    const char *eq = strchr(line, '=');
    if (!eq || is_header(line)) return 0;
    trimmed(line, eq - line, name, sizeof name);
    trimmed(key, strlen(key), want, sizeof want);
    if (strcasecmp(name, want) != 0) return 0;
    *value = eq + 1;
    return 1;
}

/* Index of the section's header, or count when the file lacks it. */
static size_t find_section(lines_t *l, const char *app) {
    size_t i = 0;
    while (i < l->count && !is_section(l->items[i], app)) i++;
    return i;
}

/* Index just past the section's last line. */
static size_t section_end(lines_t *l, size_t header) {
    size_t i = header + 1;
    while (i < l->count && !is_header(l->items[i])) i++;
    return i;
}

static unsigned int copy_out(const char *value, size_t len, char *ret, unsigned int size) {
    if (!ret || size == 0) return 0;
    if (len > size - 1) len = size - 1;
    memcpy(ret, value, len);
    ret[len] = '\0';
    return (unsigned int)len;
}

unsigned int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                                      char *ret, unsigned int size, const char *file) {
    lines_t l;
    const char *found = NULL;
    char value[4096];
    unsigned int n;
    if (!def) def = "";
    if (!app || !key || !file || !lines_read(file, &l))
        return copy_out(def, strlen(def), ret, size);
    size_t header = find_section(&l, app);
    if (header < l.count) {
        size_t end = section_end(&l, header);
        for (size_t i = header + 1; i < end && !found; i++)
            if (is_key(l.items[i], key, &found)) trimmed(found, strlen(found), value, sizeof value);
    }
    n = found ? copy_out(value, strlen(value), ret, size) : copy_out(def, strlen(def), ret, size);
    lines_free(&l);
    return n;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *string,
                               const char *file) {
    lines_t l;
    const char *old;
    FILE *f;
    if (!app || !file) return 0;
    lines_read(file, &l);
    size_t header = find_section(&l, app);
    if (!key) {
        if (header < l.count) {
            size_t end = section_end(&l, header);
            while (end-- > header) lines_remove(&l, header);
        }
    } else {
        char line[4096];
        size_t at, end;
        int found = 0;
        if (header == l.count) {
            if (!string) { lines_free(&l); return 1; }
            snprintf(line, sizeof line, "[%s]", app);
            lines_insert(&l, l.count, line);
        }
        end = section_end(&l, header);
        for (at = header + 1; at < end && !found; at++) found = is_key(l.items[at], key, &old);
        if (found) lines_remove(&l, --at);
        if (string) {
            if (!found) /* a new key goes after the section's last line that is not blank */
                while (at > header + 1 && l.items[at - 1][0] == '\0') at--;
            snprintf(line, sizeof line, "%s=%s", key, string);
            lines_insert(&l, at, line);
        }
    }
    if (!(f = fopen(file, "wb"))) { lines_free(&l); return 0; }
    for (size_t i = 0; i < l.count; i++) fprintf(f, "%s\r\n", l.items[i]);
    fclose(f);
    lines_free(&l);
    return 1;
}

/* Stand-in for kernel32.dll (not to be had here): the functions the programs call.
 * GetPrivateProfileStringA / WritePrivateProfileStringA work on real INI files, with sections and
 * keys matched without regard to case and backslashes in paths taken as '/'. */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <time.h>

static char *unix_path(const char *p)
{
    char *s = strdup(p ? p : ""), *c;
    for (c = s; *c; c++)
        if (*c == '\\') *c = '/';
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

/* Reads the file into an array of lines (without line ends). */
static char **read_lines(const char *path, int *count)
{
    FILE *f = fopen(path, "r");
    char **lines = NULL, *line = NULL;
    size_t cap = 0;
    ssize_t n;
    *count = 0;
    if (!f) return NULL;
    while ((n = getline(&line, &cap, f)) >= 0) {
        while (n > 0 && (line[n - 1] == '\n' || line[n - 1] == '\r')) line[--n] = 0;
        lines = realloc(lines, sizeof(char *) * (*count + 1));
        lines[(*count)++] = strdup(line);
    }
    free(line);
    fclose(f);
    return lines;
}

static void free_lines(char **lines, int count)
{
    int i;
    for (i = 0; i < count; i++) free(lines[i]);
    free(lines);
}

/* Section header "[name]" -> 1 when it names `section`. */
static int is_section(const char *line, const char *section)
{
    char buf[1024], *s, *e;
    snprintf(buf, sizeof buf, "%s", line);
    s = trim(buf);
    if (*s != '[' || !(e = strchr(s, ']'))) return 0;
    *e = 0;
    return section == NULL || strcasecmp(trim(s + 1), section) == 0;
}

/* "key=value" -> value when the key is `key`, else NULL. */
static char *key_value(char *line, const char *key, char *keybuf, size_t size)
{
    char *eq = strchr(line, '=');
    if (!eq || (size_t)(eq - line) >= size) return NULL;
    memcpy(keybuf, line, eq - line);
    keybuf[eq - line] = 0;
    if (strcasecmp(trim(keybuf), key) != 0) return NULL;
    return eq + 1;
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                             char *ret, int size, const char *file)
{
    char *path = unix_path(file), keybuf[1024], *value = NULL, *found = NULL;
    char defbuf[4096];
    int count, i, in = 0, len;
    char **lines = read_lines(path, &count);
    free(path);
    for (i = 0; i < count && app && key; i++) {
        char *line = lines[i];
        if (is_section(line, NULL)) { in = is_section(line, app); continue; }
        if (in && (value = key_value(line, key, keybuf, sizeof keybuf))) { found = trim(value); break; }
    }
    if (!found) {
        snprintf(defbuf, sizeof defbuf, "%s", def ? def : "");
        found = trim(defbuf);
    } else {
        len = strlen(found);
        if (len >= 2 && (found[0] == '"' || found[0] == '\'') && found[len - 1] == found[0]) {
            found[len - 1] = 0;
            found++;
        }
    }
    len = 0;
    if (size > 0) {
        len = strlen(found);
        if (len > size - 1) len = size - 1;
        memcpy(ret, found, len);
        ret[len] = 0;
    }
    free_lines(lines, count);
    return len;
}

/* A NULL key removes the section, a NULL value removes the key. */
int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file)
{
    char *path = unix_path(file), keybuf[1024], copy[4096];
    int count, i, in = 0, section_at = -1, section_end = -1, key_at = -1;
    char **lines = read_lines(path, &count);
    FILE *f;
    if (!app) { free(path); free_lines(lines, count); return 0; }
    for (i = 0; i < count; i++) {
        if (is_section(lines[i], NULL)) {
            if (in) section_end = i;
            in = is_section(lines[i], app);
            if (in) { section_at = i; section_end = -1; }
            continue;
        }
        snprintf(copy, sizeof copy, "%s", lines[i]);
        if (in && key && key_at < 0 && key_value(copy, key, keybuf, sizeof keybuf)) key_at = i;
    }
    if (section_at >= 0 && section_end < 0) section_end = count;
    /* the section's last line that is not blank */
    while (section_end > section_at + 1) {
        snprintf(copy, sizeof copy, "%s", lines[section_end - 1]);
        if (*trim(copy)) break;
        section_end--;
    }
    if (!(f = fopen(path, "w"))) { free(path); free_lines(lines, count); return 0; }
    for (i = 0; i < count; i++) {
        if (section_at >= 0 && !key && i >= section_at && i < section_end) continue;
        if (i == key_at) {
            if (value) fprintf(f, "%s=%s\n", key, value);
            continue;
        }
        if (i == section_end && key && value && key_at < 0) fprintf(f, "%s=%s\n", key, value);
        fprintf(f, "%s\n", lines[i]);
    }
    if (section_at >= 0 && section_end == count && key && value && key_at < 0)
        fprintf(f, "%s=%s\n", key, value);
    if (section_at < 0 && key && value)
        fprintf(f, "[%s]\n%s=%s\n", app, key, value);
    fclose(f);
    free(path);
    free_lines(lines, count);
    return 1;
}

unsigned int GetTickCount(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return (unsigned int)(ts.tv_sec * 1000ULL + ts.tv_nsec / 1000000);
}

/* This is no 64-bit Windows: there is no WOW64 system folder. */
unsigned int GetSystemWow64DirectoryA(char *buffer, unsigned int size)
{
    (void)buffer; (void)size;
    return 0;
}

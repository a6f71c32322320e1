/* Stand-in for advapi32.dll (not to be had here): the registry functions the programs call,
 * reading Mono's own registry store, the one Microsoft.Win32.Registry writes: a folder per key
 * (names lower-cased) holding values.xml. HKLM is /etc/mono/registry/LocalMachine, HKCU is
 * ~/.mono/registry/CurrentUser. */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <dirent.h>
#include <sys/stat.h>

#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_INVALID_PARAMETER 87
#define ERROR_MORE_DATA 234
#define ERROR_NO_MORE_ITEMS 259
#define REG_SZ 1
#define REG_EXPAND_SZ 2
#define REG_DWORD 4
#define REG_MULTI_SZ 7
#define MAX_KEYS 256
#define FIRST_HANDLE 0x1000

static char *open_keys[MAX_KEYS];

static const char *hive_dir(unsigned int hkey, char *buf, size_t size)
{
    const char *home = getenv("HOME");
    switch (hkey) {
    case 0x80000000u: snprintf(buf, size, "/etc/mono/registry/ClassesRoot"); break;
    case 0x80000001u: snprintf(buf, size, "%s/.mono/registry/CurrentUser", home ? home : ""); break;
    case 0x80000002u: snprintf(buf, size, "/etc/mono/registry/LocalMachine"); break;
    case 0x80000003u: snprintf(buf, size, "/etc/mono/registry/Users"); break;
    case 0x80000005u: snprintf(buf, size, "/etc/mono/registry/CurrentConfig"); break;
    default:
        if (hkey >= FIRST_HANDLE && hkey < FIRST_HANDLE + MAX_KEYS && open_keys[hkey - FIRST_HANDLE])
            return open_keys[hkey - FIRST_HANDLE];
        return NULL;
    }
    return buf;
}

static int open_key(unsigned int hkey, const char *sub, int *result)
{
    char root[4096], path[4096], *c;
    const char *base = hive_dir(hkey, root, sizeof root);
    struct stat st;
    int i;
    if (!base) return ERROR_INVALID_HANDLE;
    snprintf(path, sizeof path, "%s/%s", base, sub ? sub : "");
    for (c = path + strlen(base); *c; c++)
        *c = (*c == '\\') ? '/' : tolower((unsigned char)*c);
    if (stat(path, &st) != 0 || !S_ISDIR(st.st_mode)) return ERROR_FILE_NOT_FOUND;
    for (i = 0; i < MAX_KEYS && open_keys[i]; i++) ;
    if (i == MAX_KEYS) return ERROR_INVALID_HANDLE;
    open_keys[i] = strdup(path);
    *result = FIRST_HANDLE + i;
    return ERROR_SUCCESS;
}

int RegOpenKeyExA(unsigned int hkey, const char *sub, int options, int sam, int *result)
{
    (void)options; (void)sam;
    return open_key(hkey, sub, result);
}

int RegOpenKeyA(unsigned int hkey, const char *sub, int *result)
{
    if (!result) return ERROR_INVALID_PARAMETER;
    return open_key(hkey, sub, result);
}

int RegCloseKey(unsigned int hkey)
{
    if (hkey < FIRST_HANDLE || hkey >= FIRST_HANDLE + MAX_KEYS || !open_keys[hkey - FIRST_HANDLE])
        return ERROR_INVALID_HANDLE;
    free(open_keys[hkey - FIRST_HANDLE]);
    open_keys[hkey - FIRST_HANDLE] = NULL;
    return ERROR_SUCCESS;
}

int RegEnumKeyA(unsigned int hkey, int index, char *name, int size)
{
    char root[4096];
    const char *dir = hive_dir(hkey, root, sizeof root);
    struct dirent **list;
    int n, i, k = 0, rc = ERROR_NO_MORE_ITEMS;
    if (!dir) return ERROR_INVALID_HANDLE;
    n = scandir(dir, &list, NULL, alphasort);
    for (i = 0; i < n; i++) {
        if (list[i]->d_type == DT_DIR && list[i]->d_name[0] != '.' && k++ == index) {
            if ((int)strlen(list[i]->d_name) >= size) rc = ERROR_MORE_DATA;
            else { strcpy(name, list[i]->d_name); rc = ERROR_SUCCESS; }
        }
        free(list[i]);
    }
    if (n >= 0) free(list);
    return rc;
}

/* Undoes the XML escapes of values.xml in place. */
static void unescape(char *s)
{
    static const char *ent[] = { "&amp;", "&", "&lt;", "<", "&gt;", ">", "&quot;", "\"", "&apos;", "'" };
    char *r = s, *w = s;
    int i;
    while (*r) {
        for (i = 0; i < 10; i += 2)
            if (strncmp(r, ent[i], strlen(ent[i])) == 0) break;
        if (i < 10) { *w++ = ent[i + 1][0]; r += strlen(ent[i]); }
        else *w++ = *r++;
    }
    *w = 0;
}

/* Attribute `attr="..."` of the tag starting at `tag`, copied into buf. */
static int attribute(const char *tag, const char *end, const char *attr, char *buf, size_t size)
{
    char pat[64];
    const char *a, *q;
    snprintf(pat, sizeof pat, "%s=\"", attr);
    if (!(a = strstr(tag, pat)) || a > end) return 0;
    a += strlen(pat);
    if (!(q = strchr(a, '"')) || (size_t)(q - a) >= size) return 0;
    memcpy(buf, a, q - a);
    buf[q - a] = 0;
    unescape(buf);
    return 1;
}

int RegQueryValueExA(unsigned int hkey, const char *name, int reserved, int *type,
                     unsigned char *data, int *size)
{
    char root[4096], path[4096], vname[1024], vtype[64];
    const char *dir = hive_dir(hkey, root, sizeof root);
    char *xml = NULL, *tag, *gt, *body, *close_tag, *out = NULL;
    size_t len = 0;
    int rc = ERROR_FILE_NOT_FOUND, kind = 0, n = 0;
    FILE *f;
    (void)reserved;
    if (!dir) return ERROR_INVALID_HANDLE;
    snprintf(path, sizeof path, "%s/values.xml", dir);
    if (!(f = fopen(path, "r"))) return ERROR_FILE_NOT_FOUND;
    if (getdelim(&xml, &len, 0, f) < 0) { fclose(f); free(xml); return ERROR_FILE_NOT_FOUND; }
    fclose(f);
    for (tag = strstr(xml, "<value "); tag; tag = strstr(gt, "<value ")) {
        if (!(gt = strchr(tag, '>'))) break;
        if (!attribute(tag, gt, "name", vname, sizeof vname) || strcasecmp(vname, name ? name : "") != 0)
            continue;
        attribute(tag, gt, "type", vtype, sizeof vtype);
        body = gt + 1;
        if (!(close_tag = strstr(body, "</value>"))) break;
        *close_tag = 0;
        out = malloc(close_tag - body + 2);
        if (strcmp(vtype, "int") == 0) {
            unsigned int v = (unsigned int)strtol(body, NULL, 10);
            memcpy(out, &v, 4);
            kind = REG_DWORD; n = 4;
        } else if (strcmp(vtype, "string-array") == 0) {
            char *s = body, *e;
            while ((s = strstr(s, "<string>")) && (e = strstr(s, "</string>"))) {
                s += 8; *e = 0;
                unescape(s);
                strcpy(out + n, s);
                n += strlen(s) + 1;
                s = e + 9;
            }
            out[n++] = 0;
            kind = REG_MULTI_SZ;
        } else {
            unescape(body);
            strcpy(out, body);
            n = strlen(body) + 1;
            kind = strcmp(vtype, "expandstring") == 0 ? REG_EXPAND_SZ : REG_SZ;
        }
        rc = ERROR_SUCCESS;
        break;
    }
    if (rc == ERROR_SUCCESS) {
        if (type) *type = kind;
        if (data && size && *size < n) rc = ERROR_MORE_DATA;
        else if (data) memcpy(data, out, n);
        if (size) *size = n;
    }
    free(out);
    free(xml);
    return rc;
}

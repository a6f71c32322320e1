/* Stand-in for advpack.dll (not to be had here): ExtractFiles unpacks every file of a .cab into
 * a folder, with libmspack. Backslashes in paths are taken as '/'. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <mspack.h>

#define S_OK 0
#define E_FAIL 0x80004005u

static void slashes(char *s)
{
    for (; *s; s++)
        if (*s == '\\') *s = '/';
}

unsigned int ExtractFiles(const char *cab_name, const char *expand_dir, unsigned int flags,
                          const char *file_list, void *reserved, unsigned int dw_reserved)
{
    struct mscab_decompressor *cabd;
    struct mscabd_cabinet *cab;
    struct mscabd_file *file;
    char cab_path[4096], out[4096];
    unsigned int rc = S_OK;
    (void)flags; (void)file_list; (void)reserved; (void)dw_reserved;
    if (!cab_name || !expand_dir) return E_FAIL;
    snprintf(cab_path, sizeof cab_path, "%s", cab_name);
    slashes(cab_path);
    if (!(cabd = mspack_create_cab_decompressor(NULL))) return E_FAIL;
    if (!(cab = cabd->open(cabd, cab_path))) {
        mspack_destroy_cab_decompressor(cabd);
        return E_FAIL;
    }
    for (file = cab->files; file; file = file->next) {
        snprintf(out, sizeof out, "%s/%s", expand_dir, file->filename);
        slashes(out);
        if (cabd->extract(cabd, file, out) != MSPACK_ERR_OK) rc = E_FAIL;
    }
    cabd->close(cabd, cab);
    mspack_destroy_cab_decompressor(cabd);
    return rc;
}

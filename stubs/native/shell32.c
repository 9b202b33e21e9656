/* Stand-in for the Windows library shell32, for cls_FileUtilities on Linux: SHFileOperationA
 * copies, moves (into the target when it is a folder), renames and deletes files and folders (with
 * their contents) for real; ShellExecuteA opens nothing but reports, as Windows does, whether the
 * file could be opened (a value over 32) or not (2, file not found). */
#define _XOPEN_SOURCE 500
#include "recording.h"
#include <ftw.h>
#include <stdio.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>

typedef struct {
    int hwnd;
    int wFunc;
    const char *pFrom;
    const char *pTo;
    short fFlags;
    int fAborted;
    int hNameMaps;
    const char *sProgress;
} SHFILEOPSTRUCT;

enum { FO_MOVE = 1, FO_COPY = 2, FO_DELETE = 3, FO_RENAME = 4 };

static int copy_file(const char *from, const char *to)
{
    char buf[65536];
    size_t n;
    FILE *in = fopen(from, "rb"), *out;
    if (!in)
        return 1;
    if (!(out = fopen(to, "wb"))) {
        fclose(in);
        return 1;
    }
    while ((n = fread(buf, 1, sizeof buf, in)) > 0)
        fwrite(buf, 1, n, out);
    fclose(in);
    return fclose(out) != 0;
}

static int remove_entry(const char *path, const struct stat *st, int flag, struct FTW *ftw)
{
    return remove(path);
}

int SHFileOperationA(SHFILEOPSTRUCT *op)
{
    const char *from = op->pFrom ? op->pFrom : "", *to = op->pTo ? op->pTo : "";
    const char *name = strrchr(from, '/');
    char into[4096];
    struct stat st;
    if (op->wFunc != FO_RENAME && stat(to, &st) == 0 && S_ISDIR(st.st_mode))
        snprintf(into, sizeof into, "%s/%s", to, name ? name + 1 : from), to = into;
    switch (op->wFunc) {
    case FO_COPY:
        return copy_file(from, to);
    case FO_MOVE:
    case FO_RENAME:
        if (rename(from, to) == 0)
            return 0;
        return copy_file(from, to) || unlink(from) != 0;
    case FO_DELETE:
        return nftw(from, remove_entry, 16, FTW_DEPTH | FTW_PHYS) != 0;
    }
    return 1;
}

int ShellExecuteA(int hwnd, const char *operation, const char *file, const char *parameters, const char *directory, int show)
{
    char path[4096];
    if (file && file[0] != '/' && directory && *directory)
        snprintf(path, sizeof path, "%s/%s", directory, file);
    else
        snprintf(path, sizeof path, "%s", file ? file : "");
    return access(path, R_OK) == 0 ? 42 : 2;
}

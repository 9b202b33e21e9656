/* Stand-in for the Windows library kernel32, for cls_FileUtilities on Linux: the profile-string
 * (INI file) functions on real files, the Windows and system folders from the environment
 * (WINDIR, and WINDIR/system32), GetTempFileName creating a unique file, and the long and short
 * path names handed back as given (this file system has no short names).
 * Text outputs are Ansi ByVal String buffers: at most the given size - 1 characters plus NUL. */
#include "recording.h"
#include <fcntl.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

#define MAX_LINES 4096

/* Reads the INI file into lines; returns the count. */
static int read_lines(const char *file, char **lines)
{
    char line[4096];
    int n = 0;
    FILE *f = fopen(file, "r");
    if (!f)
        return 0;
    while (n < MAX_LINES && fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = 0;
        lines[n++] = strdup(line);
    }
    fclose(f);
    return n;
}

static const char *skip_blanks(const char *s)
{
    while (*s == ' ' || *s == '\t')
        s++;
    return s;
}

/* 1 when the line is the header of section, 0 for another header, -1 for no header. */
static int is_section(const char *line, const char *section)
{
    const char *s = skip_blanks(line), *e;
    if (*s != '[' || !(e = strchr(s, ']')))
        return -1;
    return (size_t)(e - s - 1) == strlen(section) && !strncasecmp(s + 1, section, e - s - 1);
}

/* Length of the key name of the line, or 0 when it holds no key=value. */
static size_t key_of(const char *line, const char *key)
{
    const char *s = skip_blanks(line), *eq = strchr(s, '=');
    size_t n;
    if (!eq)
        return 0;
    for (n = eq - s; n > 0 && (s[n - 1] == ' ' || s[n - 1] == '\t'); n--)
        ;
    return n == strlen(key) && !strncasecmp(s, key, n) ? (size_t)(eq - line) : 0;
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def, char *buf, int size, const char *file)
{
    char *lines[MAX_LINES];
    int n = read_lines(file, lines), i, in = 0;
    const char *value = def ? def : "";
    size_t eq;
    for (i = 0; i < n; i++) {
        int sec = is_section(lines[i], app);
        if (sec >= 0)
            in = sec;
        else if (in && key && (eq = key_of(lines[i], key))) {
            value = skip_blanks(lines[i] + eq + 1);
            break;
        }
    }
    put_cstr(buf, size, value);
    for (i = 0; i < n; i++)
        free(lines[i]);
    for (n = 0, i = 0; buf[i]; i++)
        n += ((unsigned char)buf[i] & 0xC0) != 0x80;
    return n; /* characters, not UTF-8 bytes */
}

/* Writes key=value into the section: a NULL value deletes the key, a NULL key the whole section. */
int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file)
{
    char *lines[MAX_LINES];
    int n = read_lines(file, lines), i, in = 0, found = 0, end = n, done = 0;
    FILE *f;
    for (i = 0; i < n; i++) {
        int sec = is_section(lines[i], app);
        if (sec >= 0) {
            if (in && end == n)
                end = i;
            in = sec;
            found |= sec;
            if (key)
                continue;
        }
        if (in && (!key || key_of(lines[i], key))) {
            free(lines[i]);
            lines[i] = NULL;
            if (key && value && !done) {
                lines[i] = malloc(strlen(key) + strlen(value) + 2);
                sprintf(lines[i], "%s=%s", key, value);
                done = 1;
            }
        }
    }
    if (!(f = fopen(file, "w")))
        return 0;
    if (key && value && !done && !found)
        end = n;
    for (i = 0; i <= n; i++) {
        if (i == end && key && value && !done) {
            if (!found)
                fprintf(f, "[%s]\n", app);
            fprintf(f, "%s=%s\n", key, value);
        }
        if (i < n && lines[i])
            fprintf(f, "%s\n", lines[i]);
        if (i < n)
            free(lines[i]);
    }
    fclose(f);
    return 1;
}

static int put_env_dir(char *buf, int size, const char *sub)
{
    char dir[4096];
    const char *windir = getenv("WINDIR");
    snprintf(dir, sizeof dir, "%s%s", windir ? windir : "", windir ? sub : "");
    put_cstr(buf, size, dir);
    return (int)strlen(dir);
}

int GetWindowsDirectoryA(char *buf, int size)
{
    return put_env_dir(buf, size, "");
}

int GetSystemDirectoryA(char *buf, int size)
{
    return put_env_dir(buf, size, "/system32");
}

/* Creates <path>/<first 3 chars of prefix><hex>.TMP and hands back its name. */
int GetTempFileNameA(const char *path, const char *prefix, unsigned unique, char *buf)
{
    char name[4096];
    size_t len = strlen(path);
    const char *sep = len && (path[len - 1] == '/' || path[len - 1] == '\\') ? "" : "/";
    unsigned u = unique ? unique : (unsigned)getpid() & 0xFFFF;
    int tries, fd;
    for (tries = 0; tries < 0x10000; tries++, u = (u + 1) & 0xFFFF) {
        snprintf(name, sizeof name, "%s%s%.3s%X.TMP", path, sep, prefix, u ? u : 1);
        if (unique)
            break;
        if ((fd = open(name, O_CREAT | O_EXCL | O_WRONLY, 0644)) >= 0) {
            close(fd);
            break;
        }
    }
    put_cstr(buf, 260, name);
    return (int)(u ? u : 1);
}

int GetLongPathNameA(const char *shortPath, char *buf, int size)
{
    put_cstr(buf, size, shortPath);
    return (int)strlen(shortPath);
}

int GetShortPathNameA(const char *longPath, char *buf, int size)
{
    return GetLongPathNameA(longPath, buf, size);
}

/* Stand-in support: the recording parser shared by the native stand-ins (see recording.h). */
#include "recording.h"
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

struct recording {
    int n;
    char **keys;
    char **values;
};

#define MAX_HANDLES 256
static recording *handles[MAX_HANDLES];

static char *trim(char *s)
{
    char *e;
    while (*s == ' ' || *s == '\t')
        s++;
    e = s + strlen(s);
    while (e > s && (e[-1] == ' ' || e[-1] == '\t' || e[-1] == '\r' || e[-1] == '\n'))
        *--e = 0;
    return s;
}

int rec_open(const char *path)
{
    FILE *f;
    char line[65536];
    recording *r;
    int h;
    if (!path || !(f = fopen(path, "r")))
        return 0;
    for (h = 1; h < MAX_HANDLES && handles[h]; h++)
        ;
    if (h == MAX_HANDLES) {
        fclose(f);
        return 0;
    }
    r = calloc(1, sizeof *r);
    while (fgets(line, sizeof line, f)) {
        char *s = trim(line), *eq;
        if (*s == '#' || !(eq = strchr(s, '=')))
            continue;
        *eq = 0;
        r->keys = realloc(r->keys, (r->n + 1) * sizeof(char *));
        r->values = realloc(r->values, (r->n + 1) * sizeof(char *));
        r->keys[r->n] = strdup(trim(s));
        r->values[r->n] = strdup(trim(eq + 1));
        r->n++;
    }
    fclose(f);
    handles[h] = r;
    return h;
}

recording *rec_get(int handle)
{
    return handle > 0 && handle < MAX_HANDLES ? handles[handle] : NULL;
}

void rec_close(int handle)
{
    recording *r = rec_get(handle);
    int i;
    if (!r)
        return;
    for (i = 0; i < r->n; i++) {
        free(r->keys[i]);
        free(r->values[i]);
    }
    free(r->keys);
    free(r->values);
    free(r);
    handles[handle] = NULL;
}

static const char *lookup(recording *r, const char *fmt, va_list ap)
{
    char key[256];
    int i;
    vsnprintf(key, sizeof key, fmt, ap);
    if (r)
        for (i = r->n - 1; i >= 0; i--)
            if (!strcmp(r->keys[i], key))
                return r->values[i];
    return "";
}

/* A decimal number, or hexadecimal after 0x. */
static long long number(const char *v)
{
    while (*v == ' ')
        v++;
    return strtoll(v, NULL, (v[0] == '0' && (v[1] == 'x' || v[1] == 'X')) ? 16 : 10);
}

/* Start of item i of a comma-separated list and its length; NULL past the end. */
static const char *item(const char *v, int i, int *len)
{
    const char *e;
    if (!*v)
        return NULL;
    while (i-- > 0) {
        v = strchr(v, ',');
        if (!v)
            return NULL;
        v++;
    }
    e = strchr(v, ',');
    *len = e ? (int)(e - v) : (int)strlen(v);
    return v;
}

#define LOOKUP(fmt) \
    const char *v; \
    va_list ap; \
    va_start(ap, fmt); \
    v = lookup(r, fmt, ap); \
    va_end(ap)

const char *rec_str(recording *r, const char *fmt, ...)
{
    LOOKUP(fmt);
    return v;
}

long long rec_int(recording *r, const char *fmt, ...)
{
    LOOKUP(fmt);
    return number(v);
}

double rec_dbl(recording *r, const char *fmt, ...)
{
    LOOKUP(fmt);
    return strtod(v, NULL);
}

int rec_count(recording *r, const char *fmt, ...)
{
    int n = 0, len;
    LOOKUP(fmt);
    while (item(v, n, &len))
        n++;
    return n;
}

long long rec_item(recording *r, int i, const char *fmt, ...)
{
    int len;
    const char *p;
    LOOKUP(fmt);
    p = item(v, i, &len);
    return p ? number(p) : 0;
}

double rec_itemd(recording *r, int i, const char *fmt, ...)
{
    int len;
    const char *p;
    LOOKUP(fmt);
    p = item(v, i, &len);
    return p ? strtod(p, NULL) : 0;
}

void rec_items(recording *r, int i, char *buf, int size, const char *fmt, ...)
{
    int len = 0;
    const char *p;
    LOOKUP(fmt);
    p = item(v, i, &len);
    if (!p)
        len = 0;
    if (len > size - 1)
        len = size - 1;
    memcpy(buf, p ? p : "", len);
    buf[len] = 0;
}

void put_ansi(char *buf, const char *text)
{
    size_t cap, n;
    if (!buf)
        return;
    cap = strlen(buf);
    n = strlen(text);
    if (n > cap)
        n = cap;
    memcpy(buf, text, n);
    memset(buf + n, ' ', cap - n);
}

void put_u16(uint16_t *buf, int size, const char *text)
{
    const unsigned char *s = (const unsigned char *)text;
    int n = 0;
    if (!buf || size <= 0)
        return;
    while (*s && n < size - 1) {
        unsigned c = *s++;
        if (c >= 0xE0 && s[0] && s[1]) {
            c = ((c & 0x0F) << 12) | ((s[0] & 0x3F) << 6) | (s[1] & 0x3F);
            s += 2;
        } else if (c >= 0xC0 && s[0]) {
            c = ((c & 0x1F) << 6) | (s[0] & 0x3F);
            s++;
        }
        buf[n++] = (uint16_t)c;
    }
    buf[n] = 0;
}

void put_cstr(char *buf, int size, const char *text)
{
    if (!buf || size <= 0)
        return;
    strncpy(buf, text, size - 1);
    buf[size - 1] = 0;
}

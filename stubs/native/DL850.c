/* Stand-in for the maker's DL850 waveform file library ("DL850", WDF files), built as libDL850.so.
 * It exports only the Wdf* functions DL850GetFileElements reads, and answers them from a recording
 * (see recording.h) instead of a WDF file. Keys read, trace t and block b counted from 0:
 *   trace.<t>.traceName        name; traces are counted while trace.<t>.traceName is not empty
 *   trace.<t>.blockSize        list of the block sizes; its item count is the trace's block number
 *   trace.<t>.vDataType        list per block: 16 UINT16, 17 SINT16, 20 LOGIC16 (0x.. also works)
 *   trace.<t>.vOffset, .vResolution, .vIllegalData, .hOffset, .hResolution   lists per block
 *   trace.<t>.vUnit, .hUnit, .date, .time                                     text lists per block
 *   trace.<t>.logicBitName     list of the bit names, index 0 to 7
 * Results: 0 WDF_OK, 1 invalid handle, 100 open error, 300 trace, block or index out of range.
 * Text outputs are StringBuilders of the documented capacity: at most capacity-1 chars plus NUL. */
#include "recording.h"
#include <stdint.h>

#define WDF_OK 0
#define WDF_ERR_InvalidHandle 1
#define WDF_ERR_Open 100
#define WDF_ERR_ParamBoundary 300
#define MAX_WDF_NAME 17
#define MAX_WDF_DATE 33

static int traces(recording *r)
{
    int n = 0;
    while (*rec_str(r, "trace.%d.traceName", n))
        n++;
    return n;
}

/* The recording of handle h, if trace t (and block b, when b >= 0) exists; else the result code. */
static int check(void *h, int t, long long b, recording **r)
{
    *r = rec_get((int)(intptr_t)h);
    if (!*r)
        return WDF_ERR_InvalidHandle;
    if (t < 0 || t >= traces(*r))
        return WDF_ERR_ParamBoundary;
    if (b >= 0 && b >= rec_count(*r, "trace.%d.blockSize", t))
        return WDF_ERR_ParamBoundary;
    return WDF_OK;
}

int WdfOpenFileEx(void **h, const char *filename, unsigned openmode)
{
    int rh = rec_open(filename);
    (void)openmode;
    *h = (void *)(intptr_t)rh;
    return rh ? WDF_OK : WDF_ERR_Open;
}

int WdfCloseFile(void **h)
{
    if (h) {
        rec_close((int)(intptr_t)*h);
        *h = 0;
    }
    return WDF_OK;
}

int WdfGetTraceNumber(void *h, unsigned short *count)
{
    recording *r = rec_get((int)(intptr_t)h);
    if (!r)
        return WDF_ERR_InvalidHandle;
    *count = (unsigned short)traces(r);
    return WDF_OK;
}

int WdfGetTraceName(void *h, unsigned short t, char *name)
{
    recording *r;
    int rc = check(h, t, -1, &r);
    if (rc == WDF_OK)
        put_cstr(name, MAX_WDF_NAME, rec_str(r, "trace.%d.traceName", t));
    return rc;
}

int WdfGetLogicBitName(void *h, int t, int index, char *bitName)
{
    recording *r;
    int rc = check(h, t, -1, &r);
    if (rc == WDF_OK && (index < 0 || index > 7))
        rc = WDF_ERR_ParamBoundary;
    if (rc == WDF_OK)
        rec_items(r, index, bitName, MAX_WDF_NAME, "trace.%d.logicBitName", t);
    return rc;
}

int WdfGetTraceBlockNumber(void *h, unsigned short t, unsigned *blockNumber)
{
    recording *r;
    int rc = check(h, t, -1, &r);
    if (rc == WDF_OK)
        *blockNumber = (unsigned)rec_count(r, "trace.%d.blockSize", t);
    return rc;
}

int WdfGetVDataType(void *h, unsigned short t, unsigned short b, int *vDataType)
{
    recording *r;
    int rc = check(h, t, b, &r);
    if (rc == WDF_OK)
        *vDataType = (int)rec_item(r, b, "trace.%d.vDataType", t);
    return rc;
}

/* The Double getters; each reads item b of trace.<t>.<key>. */
static int dbl(void *h, unsigned short t, unsigned b, double *out, const char *key)
{
    recording *r;
    int rc = check(h, t, b, &r);
    if (rc == WDF_OK)
        *out = rec_itemd(r, (int)b, "trace.%d.%s", t, key);
    return rc;
}

int WdfGetVOffset(void *h, unsigned short t, unsigned short b, double *v) { return dbl(h, t, b, v, "vOffset"); }
int WdfGetVResolution(void *h, unsigned short t, unsigned b, double *v) { return dbl(h, t, b, v, "vResolution"); }
int WdfGetVIllegalData(void *h, unsigned short t, unsigned b, double *v) { return dbl(h, t, b, v, "vIllegalData"); }
int WdfGetHOffset(void *h, unsigned short t, unsigned b, double *v) { return dbl(h, t, b, v, "hOffset"); }
int WdfGetHResolution(void *h, unsigned short t, unsigned b, double *v) { return dbl(h, t, b, v, "hResolution"); }

/* The text getters; each copies item b of trace.<t>.<key> into a buffer of the given capacity. */
static int text(void *h, unsigned short t, unsigned b, char *out, int size, const char *key)
{
    recording *r;
    int rc = check(h, t, b, &r);
    if (rc == WDF_OK)
        rec_items(r, (int)b, out, size, "trace.%d.%s", t, key);
    return rc;
}

int WdfGetVUnit(void *h, unsigned short t, unsigned short b, char *s) { return text(h, t, b, s, MAX_WDF_NAME, "vUnit"); }
int WdfGetHUnit(void *h, unsigned short t, unsigned b, char *s) { return text(h, t, b, s, MAX_WDF_NAME, "hUnit"); }
int WdfGetDate(void *h, unsigned short t, unsigned short b, char *s) { return text(h, t, b, s, MAX_WDF_DATE, "date"); }
int WdfGetTime(void *h, unsigned short t, unsigned b, char *s) { return text(h, t, b, s, MAX_WDF_DATE, "time"); }

int WdfGetBlockSize64(void *h, unsigned short t, unsigned b, int64_t *blockSize)
{
    recording *r;
    int rc = check(h, t, b, &r);
    if (rc == WDF_OK)
        *blockSize = rec_item(r, (int)b, "trace.%d.blockSize", t);
    return rc;
}

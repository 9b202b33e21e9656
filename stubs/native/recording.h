/* Stand-in support: the recording parser shared by the native stand-ins in this folder.
 * A recording is a UTF-8 text file of key=value lines; '#' starts a comment. A key the file lacks
 * reads as 0 or empty text; a list value is comma-separated. */
#ifndef RECORDING_H
#define RECORDING_H
#include <stdint.h>

typedef struct recording recording;

/* Parses the file and hands out a small non-zero handle; 0 when the file cannot be read. */
int rec_open(const char *path);
/* The recording of a handle, or NULL for 0, a closed or an unknown handle. */
recording *rec_get(int handle);
/* Frees the handle; 0 or a closed handle is harmless. */
void rec_close(int handle);

/* Values of the key printf(fmt, ...) names; numbers are decimal, or hexadecimal after 0x. */
const char *rec_str(recording *r, const char *fmt, ...);
long long rec_int(recording *r, const char *fmt, ...);
double rec_dbl(recording *r, const char *fmt, ...);
/* Number of items in a comma-separated list; item i (from 0) as number or text (0 / "" past the end). */
int rec_count(recording *r, const char *fmt, ...);
long long rec_item(recording *r, int i, const char *fmt, ...);
double rec_itemd(recording *r, int i, const char *fmt, ...);
/* Copies item i of a list into buf (at most size-1 chars plus NUL). */
void rec_items(recording *r, int i, char *buf, int size, const char *fmt, ...);

/* Text outputs. Ansi ByVal String buffer: capacity is the incoming length; space-padded, no NUL. */
void put_ansi(char *buf, const char *text);
/* UTF-16 buffer of size units (uint16_t), NUL-terminated. */
void put_u16(uint16_t *buf, int size, const char *text);
/* C string buffer of capacity size: at most size-1 chars plus NUL. */
void put_cstr(char *buf, int size, const char *text);
#endif

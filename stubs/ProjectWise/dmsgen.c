/* Stand-in for the document-management client's dmsgen library: memory and the last error. */
#include "pwstandin.h"
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdarg.h>

static int last_id = 0;
static wch *last_msg = NULL;

void *aaApi_Malloc(int bytes)
{
    /* callers keep a handle in a 4-byte block, so a block is never smaller than a pointer */
    if (bytes <= 0) return NULL;
    return calloc(1, bytes < (int)sizeof(void *) ? sizeof(void *) : (size_t)bytes);
}

BOOL aaApi_Free(void *p)
{
    if (!p) return 0;
    free(p);
    return 1;
}

int aaApi_GetLastErrorId(void) { return last_id; }
const wch *aaApi_GetLastErrorMessage(void) { return last_msg; }

BOOL aaApi_RemoveLastError(void)
{
    pw_clear_error();
    return 1;
}

void pw_clear_error(void)
{
    last_id = 0;
    free(last_msg);
    last_msg = NULL;
}

void pw_set_error(int id, const char *fmt, ...)
{
    char text[1024];
    va_list ap;
    va_start(ap, fmt);
    vsnprintf(text, sizeof text, fmt, ap);
    va_end(ap);
    free(last_msg);
    last_id = id;
    last_msg = utf8_to_u16(text);
}

char *u16_to_utf8(const wch *s)
{
    size_t n = 0, i, o = 0;
    char *r;
    if (!s) return NULL;
    while (s[n]) n++;
    r = malloc(n * 3 + 1);
    for (i = 0; i < n; i++) {
        uint32_t c = s[i];
        if (c >= 0xD800 && c < 0xDC00 && i + 1 < n) { c = 0x10000 + ((c - 0xD800) << 10) + (s[i + 1] - 0xDC00); i++; }
        if (c < 0x80) r[o++] = (char)c;
        else if (c < 0x800) { r[o++] = 0xC0 | (c >> 6); r[o++] = 0x80 | (c & 63); }
        else if (c < 0x10000) { r[o++] = 0xE0 | (c >> 12); r[o++] = 0x80 | ((c >> 6) & 63); r[o++] = 0x80 | (c & 63); }
        else { r = realloc(r, n * 3 + 2 + o); r[o++] = 0xF0 | (c >> 18); r[o++] = 0x80 | ((c >> 12) & 63); r[o++] = 0x80 | ((c >> 6) & 63); r[o++] = 0x80 | (c & 63); }
    }
    r[o] = 0;
    return r;
}

static int decode(const unsigned char **p)
{
    const unsigned char *s = *p;
    int c = *s++;
    if (c >= 0xF0) { c = ((c & 7) << 18) | ((s[0] & 63) << 12) | ((s[1] & 63) << 6) | (s[2] & 63); s += 3; }
    else if (c >= 0xE0) { c = ((c & 15) << 12) | ((s[0] & 63) << 6) | (s[1] & 63); s += 2; }
    else if (c >= 0xC0) { c = ((c & 31) << 6) | (s[0] & 63); s += 1; }
    *p = s;
    return c;
}

int utf8_to_u16_buf(const char *s, wch *buf, int size)
{
    const unsigned char *p = (const unsigned char *)s;
    int o = 0;
    while (*p) {
        int c = decode(&p);
        if (c >= 0x10000) {
            if (o + 2 >= size) { buf[0] = 0; return 0; }
            c -= 0x10000; buf[o++] = 0xD800 + (c >> 10); buf[o++] = 0xDC00 + (c & 1023);
        } else {
            if (o + 1 >= size) { buf[0] = 0; return 0; }
            buf[o++] = (wch)c;
        }
    }
    buf[o] = 0;
    return 1;
}

wch *utf8_to_u16(const char *s)
{
    int size = (int)strlen(s) * 2 + 2;
    wch *r = malloc(size * sizeof(wch));
    utf8_to_u16_buf(s, r, size);
    return r;
}

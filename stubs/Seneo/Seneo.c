/* Stand-in for the SAL IDE's native callback library Seneo.dll (outside code): receives
 * SalDebuggerStopCallBack and shows what it received, one line on standard output, or appended
 * to the file that the SENEO_LOG environment variable names. Built by gcc as libSeneo.so, the
 * name Mono loads for [DllImport("Seneo.dll")]. */
#include <stdio.h>
#include <stdint.h>
#include <stdlib.h>

/* Writes a UTF-16 string (CharSet.Unicode) as UTF-8. */
static void put_utf16(FILE *out, const uint16_t *s)
{
    if (s == NULL) { fputs("(null)", out); return; }
    for (; *s; s++) {
        unsigned c = *s;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*++s - 0xDC00);
        if (c < 0x80) fputc(c, out);
        else if (c < 0x800) { fputc(0xC0 | (c >> 6), out); fputc(0x80 | (c & 0x3F), out); }
        else if (c < 0x10000) { fputc(0xE0 | (c >> 12), out); fputc(0x80 | ((c >> 6) & 0x3F), out); fputc(0x80 | (c & 0x3F), out); }
        else { fputc(0xF0 | (c >> 18), out); fputc(0x80 | ((c >> 12) & 0x3F), out); fputc(0x80 | ((c >> 6) & 0x3F), out); fputc(0x80 | (c & 0x3F), out); }
    }
}

void *SalDebuggerStopCallBack(const uint16_t **errors, int nErrors, const uint16_t *variableName,
                              const uint16_t *file, int stopReason, int hItemLow, int hItemHigh)
{
    const char *log = getenv("SENEO_LOG");
    FILE *out = log ? fopen(log, "a") : stdout;
    if (out == NULL) return NULL;
    fprintf(out, "SalDebuggerStopCallBack stopReason=%d file=", stopReason);
    put_utf16(out, file);
    fprintf(out, " hItemLow=%d hItemHigh=%d variable=", hItemLow, hItemHigh);
    put_utf16(out, variableName);
    fprintf(out, " errors=%d", nErrors);
    for (int i = 0; i < nErrors; i++) { fputs(" | ", out); put_utf16(out, errors[i]); }
    fputc('\n', out);
    if (log) fclose(out); else fflush(out);
    return NULL;
}

/* Stand-in for coredll, the Windows CE system library that SQ4SMP calls: built into
   libcoredll.so beside SQ4SMP.exe. Memory calls really allocate; ShellExecuteEx prints the
   file or address it is asked to open as one line on standard output. */
#include <stdio.h>
#include <stdlib.h>
#include <stdint.h>

typedef struct {
    uint32_t cbSize, fMask;
    void *hwnd, *lpVerb;
    uint16_t *lpFile;
    void *lpParameters, *lpDirectory;
    int32_t nShow;
    void *hInstApp, *lpIDList, *lpClass, *hkeyClass;
    uint32_t dwHotKey;
    void *hIcon, *hProcess;
} SHELLEXECUTEINFO;

void *GetWindow(void *hWnd, int32_t uCmd) { return 0; }
uint16_t SendMessage(void *hWnd, uint16_t msg, uint16_t wParam, uint16_t lParam) { return 0; }

void *LocalAlloc(int32_t flags, int32_t size) { return (flags & 64) ? calloc(1, size) : malloc(size); }
void LocalFree(void *p) { free(p); }

/* Writes lpFile (UTF-16) as UTF-8. */
int32_t ShellExecuteEx(SHELLEXECUTEINFO *ex) {
    for (uint16_t *p = ex->lpFile; p && *p; p++) {
        uint32_t c = *p;
        if (c >= 0xD800 && c < 0xDC00 && p[1] >= 0xDC00 && p[1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*++p - 0xDC00);
        if (c < 0x80) putchar(c);
        else if (c < 0x800) { putchar(0xC0 | c >> 6); putchar(0x80 | (c & 63)); }
        else if (c < 0x10000) { putchar(0xE0 | c >> 12); putchar(0x80 | (c >> 6 & 63)); putchar(0x80 | (c & 63)); }
        else { putchar(0xF0 | c >> 18); putchar(0x80 | (c >> 12 & 63)); putchar(0x80 | (c >> 6 & 63)); putchar(0x80 | (c & 63)); }
    }
    putchar('\n');
    fflush(stdout);
    return 1;
}

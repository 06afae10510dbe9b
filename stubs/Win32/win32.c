/* Stand-in for the Windows system DLLs the product declares (kernel32 GetTickCount, shlwapi
 * PathRelativePathTo, user32 SendMessage), as one small native library (libWin32.so) that a
 * program's or library's .config maps each DLL name to with <dllmap>. Strings arrive as UTF-8
 * (CharSet Auto/Ansi under Mono). */
#include <string.h>
#include <time.h>
#include <stdint.h>

#define FILE_ATTRIBUTE_DIRECTORY 0x10

/* Milliseconds since the system started, wrapping like the 32-bit Windows counter. */
uint32_t GetTickCount(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return (uint32_t)((uint64_t)ts.tv_sec * 1000u + (uint64_t)ts.tv_nsec / 1000000u);
}

static int is_sep(char c) { return c == '/' || c == '\\'; }

static int same_char(char a, char b)
{
    if (is_sep(a) && is_sep(b)) return 1;
    if (a >= 'A' && a <= 'Z') a = (char)(a - 'A' + 'a');
    if (b >= 'A' && b <= 'Z') b = (char)(b - 'A' + 'a');
    return a == b;
}

/* Splits path into components (in place copies), returns their count. */
static int split(const char *path, char parts[][260], int max)
{
    int n = 0, len = 0;
    for (const char *p = path;; p++) {
        if (*p == 0 || is_sep(*p)) {
            if (len > 0 && n < max) { parts[n][len] = 0; n++; }
            len = 0;
            if (*p == 0) break;
        } else if (len < 259 && n < max) {
            parts[n][len++] = *p;
        }
    }
    return n;
}

static int same_part(const char *a, const char *b)
{
    while (*a && *b) { if (!same_char(*a, *b)) return 0; a++; b++; }
    return *a == *b;
}

/* The relative path from pszFrom (a directory when dwAttrFrom has FILE_ATTRIBUTE_DIRECTORY,
 * else a file whose folder counts) to pszTo, written to pszPath (MAX_PATH) as ".\x" or "..\x"
 * with the separator the paths use. FALSE when the two paths share no root. */
static int relative_path(char *pszPath, const char *pszFrom, int dwAttrFrom, const char *pszTo, int dwAttrTo)
{
    static char from[64][260], to[64][260];
    (void)dwAttrTo;
    if (!pszPath || !pszFrom || !pszTo) return 0;
    pszPath[0] = 0;
    int nf = split(pszFrom, from, 64), nt = split(pszTo, to, 64);
    if (!(dwAttrFrom & FILE_ATTRIBUTE_DIRECTORY) && nf > 0) nf--;
    /* Both absolute (leading separator) or both starting with the same drive. */
    if (is_sep(pszFrom[0]) != is_sep(pszTo[0])) return 0;
    if (nf == 0 || nt == 0 || !same_part(from[0], to[0])) return 0;
    int common = 0;
    while (common < nf && common < nt && same_part(from[common], to[common])) common++;
    char sep = strchr(pszFrom, '\\') || strchr(pszTo, '\\') ? '\\' : '/';
    size_t len = 0;
    const size_t cap = 260;
    if (common == nf) { pszPath[len++] = '.'; }
    else {
        for (int i = common; i < nf; i++) {
            if (len + 3 >= cap) return 0;
            if (i > common) pszPath[len++] = sep;
            pszPath[len++] = '.'; pszPath[len++] = '.';
        }
    }
    for (int i = common; i < nt; i++) {
        size_t l = strlen(to[i]);
        if (len + l + 2 >= cap) { pszPath[0] = 0; return 0; }
        pszPath[len++] = sep;
        memcpy(pszPath + len, to[i], l);
        len += l;
    }
    pszPath[len] = 0;
    return 1;
}

int PathRelativePathTo(char *pszPath, const char *pszFrom, int dwAttrFrom, const char *pszTo, int dwAttrTo)
{ return relative_path(pszPath, pszFrom, dwAttrFrom, pszTo, dwAttrTo); }

int PathRelativePathToA(char *pszPath, const char *pszFrom, int dwAttrFrom, const char *pszTo, int dwAttrTo)
{ return relative_path(pszPath, pszFrom, dwAttrFrom, pszTo, dwAttrTo); }

/* user32 SendMessage(hWnd, msg, wParam, lParam), as 028's HourGlass declares it (32-bit values).
 * Under Mono a window's messages are handled inside Windows Forms (managed code), which a native
 * library cannot reach, so no window procedure sees the message and the answer is 0, as Windows
 * gives for a message nothing processed. The one message the product sends, WM_SETCURSOR after
 * Application.UseWaitCursor changed, is left to Mono's Windows Forms, which sets the open forms'
 * cursors itself when UseWaitCursor changes. */
int32_t SendMessage(int32_t hWnd, uint32_t msg, int32_t wParam, int32_t lParam)
{
    (void)hWnd; (void)msg; (void)wParam; (void)lParam;
    return 0;
}

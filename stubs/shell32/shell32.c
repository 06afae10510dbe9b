/* Stand-in for shell32.dll: FindExecutableA, which the LorriLia reports (027) call to find the
 * PDF viewer for a saved report, and SHGetFolderPath, which Prisma (026) calls for the shared
 * documents folder. A program's (or library's) .config maps "shell32.dll" here with <dllmap>.
 * FindExecutableA: The association of every existing file is the viewer stand-in "AcroRd32" beside this
 * library; its path is written into the caller's buffer. Returns as Windows does: above 32 on success, 2 when the
 * file does not exist, 31 (SE_ERR_NOASSOC) when no viewer is there. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <limits.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define SE_ERR_FNF 2
#define SE_ERR_NOASSOC 31
#define MAX_RESULT 256

long long FindExecutableA(const char *lpFile, const char *lpDirectory, char *lpResult)
{
    char path[PATH_MAX];
    Dl_info info;

    if (lpResult) lpResult[0] = 0;
    if (!lpFile || !*lpFile) return SE_ERR_FNF;
    if (lpFile[0] != '/' && lpDirectory && *lpDirectory)
        snprintf(path, sizeof path, "%s/%s", lpDirectory, lpFile);
    else
        snprintf(path, sizeof path, "%s", lpFile);
    if (access(path, F_OK) != 0) return SE_ERR_FNF;

    if (!dladdr((void *)FindExecutableA, &info) || !info.dli_fname) return SE_ERR_NOASSOC;
    snprintf(path, sizeof path, "%s", info.dli_fname);
    char *slash = strrchr(path, '/');
    if (slash) slash[1] = 0; else path[0] = 0;
    strncat(path, "AcroRd32", sizeof path - strlen(path) - 1);
    if (access(path, X_OK) != 0) return SE_ERR_NOASSOC;
    if (lpResult) {
        strncpy(lpResult, path, MAX_RESULT - 1);
        lpResult[MAX_RESULT - 1] = 0;
    }
    return 42;
}

/* SHGetFolderPath, as RalnoVo.GetAllUsersFolder calls it for CSIDL_COMMON_DOCUMENTS (46), the shared
 * documents folder where the templates are kept ("LorriLia Templates"). Here that folder is
 * $PUBLIC/Documents, or /usr/share/Public/Documents without $PUBLIC (Mono's CommonApplicationData
 * is /usr/share). Other folders are not known. */
#define CSIDL_COMMON_DOCUMENTS 46
#define S_OK 0
#define E_INVALIDARG ((int)0x80070057)

int SHGetFolderPath(void *hwnd, int csidl, void *token, int flags, char *path)
{
    const char *pub = getenv("PUBLIC");
    (void)hwnd; (void)token; (void)flags;
    if ((csidl & 0xff) != CSIDL_COMMON_DOCUMENTS || path == NULL) return E_INVALIDARG;
    snprintf(path, 260, "%s/Documents", (pub && *pub) ? pub : "/usr/share/Public");
    return S_OK;
}

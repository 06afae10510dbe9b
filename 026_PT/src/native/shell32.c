/* Stands in for shell32.dll's SHGetFolderPath, which RalnoVo.GetAllUsersFolder calls for
 * CSIDL_COMMON_DOCUMENTS (46), the shared documents folder where the templates are kept
 * ("LorriLia Templates"). Here that folder is $PUBLIC/Documents, or /usr/share/Public/Documents
 * without $PUBLIC (Mono's CommonApplicationData is /usr/share). Other folders are not known. */
#include <stdio.h>
#include <stdlib.h>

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

int SHGetFolderPathA(void *hwnd, int csidl, void *token, int flags, char *path)
{
    return SHGetFolderPath(hwnd, csidl, token, flags, path);
}

/* Stands in for Windows' shell32.dll: SHGetFolderPathW only, for a Windows-style
   profile rooted at $HOME. Built into libshell32.so, which Mono finds as shell32.dll.
   Mono passes the path buffer as UTF-8. */
#include <stdio.h>
#include <stdlib.h>
#include <sys/stat.h>

int SHGetFolderPathW(int hwndOwner, int nFolder, int hToken, int dwFlags, char *pszPath)
{
    const char *folder;
    char *p;
    switch (nFolder) {
    case 0: folder = "Desktop"; break;
    case 26: folder = "AppData/Roaming"; break;
    case 11: folder = "AppData/Roaming/Microsoft/Windows/Start Menu"; break;
    case 7: folder = "AppData/Roaming/Microsoft/Windows/Start Menu/Programs/Startup"; break;
    case 9: folder = "AppData/Roaming/Microsoft/Windows/SendTo"; break;
    default: return (int)0x80070057; /* E_INVALIDARG */
    }
    snprintf(pszPath, 260, "%s/%s", getenv("HOME"), folder);
    /* A real profile has these folders: create each missing one along the path. */
    for (p = pszPath + 1; *p; p++)
        if (*p == '/') { *p = 0; mkdir(pszPath, 0777); *p = '/'; }
    mkdir(pszPath, 0777);
    return 0;
}

/* Stand-in for the Windows shell32 function that the program calls itself
 * (<DllImport("shell32.dll", EntryPoint:="SHGetFolderPath")> in 003's Support.Common, for the
 * data folder), which Mono cannot find on Linux. Built as libshell32.so next to the program
 * (Native.targets), where Mono looks for a library named "shell32.dll"; Mono adds the "A" of
 * the ANSI entry point, as .NET does on Windows.
 * The program asks for one folder only, CSIDL_COMMON_DOCUMENTS (Public Documents on Windows),
 * for which Mono's Environment.GetFolderPath has none. It gets the data folder that Mono gives
 * for LocalApplicationData ($XDG_DATA_HOME, else $HOME/.local/share), made if missing as the
 * Windows folder always exists. Any other CSIDL is refused with E_INVALIDARG. */
#include <errno.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define CSIDL_COMMON_DOCUMENTS 0x002e
#define CSIDL_FOLDER_MASK 0x00ff
#define MAX_PATH 260
#define S_OK 0
#define E_FAIL ((int)0x80004005u)
#define E_INVALIDARG ((int)0x80070057u)

int SHGetFolderPathA(void *owner, int csidl, void *token, unsigned int flags, char *path)
{
    char folder[MAX_PATH];
    const char *base = getenv("XDG_DATA_HOME");
    const char *home = getenv("HOME");
    int length;
    char *p;
    (void)owner; (void)token; (void)flags;

    if (path == NULL)
        return E_INVALIDARG;
    path[0] = '\0';
    if ((csidl & CSIDL_FOLDER_MASK) != CSIDL_COMMON_DOCUMENTS)
        return E_INVALIDARG;
    if (base != NULL && base[0] == '/')
        length = snprintf(folder, sizeof folder, "%s", base);
    else if (home != NULL && home[0] != '\0')
        length = snprintf(folder, sizeof folder, "%s/.local/share", home);
    else
        return E_FAIL;
    if (length <= 0 || length >= MAX_PATH)
        return E_FAIL;
    /* Make each missing folder of the path. */
    for (p = folder + 1; ; p++) {
        if (*p == '/' || *p == '\0') {
            char c = *p;
            *p = '\0';
            if (mkdir(folder, 0755) != 0 && errno != EEXIST)
                return E_FAIL;
            *p = c;
            if (c == '\0')
                break;
        }
    }
    memcpy(path, folder, (size_t)length + 1);
    return S_OK;
}

/* Windows API stand-in (stubs/win32): the shell32 functions that ObsaNia calls. Special folders
   are the folders of this machine that correspond to them; an item ID list is the path of its
   folder in memory below 2 GB. ShellExecute starts a program with its parameters in its folder,
   and opens anything else with xdg-open where that is installed. */
#define _GNU_SOURCE
#include <spawn.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <unistd.h>
#include "win32.h"

#define E_FAIL ((int)0x80004005)
#define SE_ERR_FNF 2
#define SE_ERR_NOASSOC 31
#define SE_SUCCESS 42
#define SEE_MASK_IDLIST 0x4

extern char **environ;

/* The folder of a CSIDL number, or FALSE where this machine has none. */
static BOOL folder_path(int csidl, char *path)
{
    const char *home = getenv("HOME");
    const char *config = getenv("XDG_CONFIG_HOME");
    const char *data = getenv("XDG_DATA_HOME");
    const char *sub = NULL;
    if (home == NULL)
        home = "/";
    switch (csidl & 0xFF) {
    case 0x10: sub = "Desktop"; break;
    case 0x05: sub = "Documents"; break;
    case 0x0D: sub = "Music"; break;
    case 0x0E: sub = "Videos"; break;
    case 0x27: sub = "Pictures"; break;
    case 0x15: sub = "Templates"; break;
    case 0x28: snprintf(path, MAX_PATH, "%s", home); return TRUE;
    case 0x1A:
        if (config && *config) { snprintf(path, MAX_PATH, "%s", config); return TRUE; }
        sub = ".config"; break;
    case 0x1C:
        if (data && *data) { snprintf(path, MAX_PATH, "%s", data); return TRUE; }
        sub = ".local/share"; break;
    case 0x20: sub = ".cache"; break;
    case 0x23: snprintf(path, MAX_PATH, "/usr/share"); return TRUE;
    case 0x14: snprintf(path, MAX_PATH, "/usr/share/fonts"); return TRUE;
    default: return FALSE;
    }
    snprintf(path, MAX_PATH, "%s/%s", home, sub);
    return TRUE;
}

/* CSIDL_FLAG_CREATE (0x8000) in the number, or create, makes a missing folder. */
EXPORT BOOL SHGetSpecialFolderPathA(int hwndOwner, char *path, int csidl, BOOL create)
{
    struct stat info;
    (void)hwndOwner;
    if (!folder_path(csidl, path))
        return FALSE;
    if ((create || (csidl & 0x8000)) && stat(path, &info) != 0)
        mkdir(path, 0755);
    return stat(path, &info) == 0 && S_ISDIR(info.st_mode);
}

EXPORT int SHGetSpecialFolderLocation(int hwndOwner, int csidl, int *ppidl)
{
    char path[MAX_PATH];
    *ppidl = 0;
    if (!SHGetSpecialFolderPathA(hwndOwner, path, csidl, FALSE))
        return E_FAIL;
    char *list = low_alloc(strlen(path) + 1);
    if (list == NULL)
        return E_FAIL;
    strcpy(list, path);
    *ppidl = (int)(uintptr_t)list;
    return 0;
}

/* Starts file with its parameters in directory, or in the file's own folder; Windows' codes. */
static int launch(const char *operation, const char *file, const char *parameters, const char *directory)
{
    struct stat info;
    char folder[MAX_PATH], command[4 * MAX_PATH];
    pid_t pid;
    if (operation && *operation && strcasecmp(operation, "open") && strcasecmp(operation, "explore"))
        return SE_ERR_NOASSOC;
    if (file == NULL || stat(file, &info) != 0)
        return SE_ERR_FNF;
    if (directory && *directory) {
        snprintf(folder, sizeof folder, "%s", directory);
    } else {
        snprintf(folder, sizeof folder, "%s", file);
        char *last = strrchr(folder, '/');
        if (last == NULL)
            strcpy(folder, ".");
        else
            last[last == folder ? 1 : 0] = 0;
    }
    if (S_ISREG(info.st_mode) && access(file, X_OK) == 0)
        snprintf(command, sizeof command, "cd '%s' && exec '%s' %s", folder, file, parameters ? parameters : "");
    else if (system("command -v xdg-open >/dev/null 2>&1") == 0)
        snprintf(command, sizeof command, "cd '%s' && exec xdg-open '%s'", folder, file);
    else
        return SE_ERR_NOASSOC;
    char *argv[] = {"/bin/sh", "-c", command, NULL};
    return posix_spawn(&pid, "/bin/sh", NULL, NULL, argv, environ) == 0 ? SE_SUCCESS : SE_ERR_FNF;
}

EXPORT int ShellExecuteA(int hwnd, const char *operation, const char *file, const char *parameters, const char *directory, int showCmd)
{
    (void)hwnd; (void)showCmd;
    return launch(operation, file, parameters, directory);
}

/* As ObsaNia declares it: handles are 32-bit, strings are pointers. */
typedef struct {
    int cbSize, fMask, hwnd;
    char *lpVerb, *lpFile, *lpParameters, *lpDirectory;
    int nShow, hInstApp, lpIDList;
    char *lpClass;
    int hkeyClass, dwHotKey, hIcon, hProcess;
} SHELLEXECUTEINFOA;

EXPORT BOOL ShellExecuteExA(SHELLEXECUTEINFOA *info)
{
    const char *file = info->lpFile;
    if ((info->fMask & SEE_MASK_IDLIST) && info->lpIDList)
        file = (const char *)(uintptr_t)(unsigned)info->lpIDList;
    info->hInstApp = launch(info->lpVerb, file, info->lpParameters, info->lpDirectory);
    return info->hInstApp > 32;
}

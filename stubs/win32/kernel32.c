/* Windows API stand-in (stubs/win32): the kernel32 functions that ObsaNia calls. */
#define _GNU_SOURCE
#include <errno.h>
#include <fcntl.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/utsname.h>
#include <unistd.h>
#include "win32.h"

EXPORT void RtlMoveMemory(void *dest, const void *source, int length)
{
    memmove(dest, source, (size_t)length);
}

EXPORT int lstrlenA(const char *text)
{
    return text ? (int)strlen(text) : 0;
}

EXPORT int lstrlenW(const uint16_t *text)
{
    int length = 0;
    if (text)
        while (text[length])
            length++;
    return length;
}

/* The temporary folder with a separator at its end. A buffer that is too small gets nothing,
   and the size needed, terminator included, is returned. */
EXPORT unsigned GetTempPathA(unsigned bufferLength, char *buffer)
{
    const char *dir = getenv("TMPDIR");
    char path[MAX_PATH];
    if (dir == NULL || *dir == 0)
        dir = "/tmp";
    snprintf(path, sizeof path, "%s", dir);
    size_t length = strlen(path);
    if (length == 0 || !is_sep(path[length - 1])) {
        path[length++] = sep_of(path);
        path[length] = 0;
    }
    if (bufferLength < length + 1)
        return (unsigned)length + 1;
    memcpy(buffer, path, length + 1);
    return (unsigned)length;
}

/* Makes <path><prefix><hex>.TMP. With unique 0 a number is made up and the file is created;
   the number used is returned, 0 on failure. */
EXPORT unsigned GetTempFileNameA(const char *path, const char *prefix, unsigned unique, char *tempFileName)
{
    char sep[2] = {0, 0};
    size_t length = strlen(path);
    if (length > 0 && !is_sep(path[length - 1]))
        sep[0] = sep_of(path);
    unsigned number = unique ? (unique & 0xFFFF) : (unsigned)((getpid() + rand()) & 0xFFFF);
    for (int tries = 0; tries < 0x10000; tries++) {
        if (number == 0)
            number = 1;
        snprintf(tempFileName, MAX_PATH, "%s%s%.3s%X.TMP", path, sep, prefix ? prefix : "", number);
        if (unique)
            return number;
        int fd = open(tempFileName, O_CREAT | O_EXCL | O_WRONLY, 0600);
        if (fd >= 0) {
            close(fd);
            return number;
        }
        if (errno != EEXIST)
            return 0;
        number = (number + 1) & 0xFFFF;
    }
    return 0;
}

typedef struct {
    int dwOSVersionInfoSize;
    int dwMajorVersion;
    int dwMinorVersion;
    int dwBuildNumber;
    int dwPlatformId;
    char szCSDVersion[128];
} OSVERSIONINFOA;

/* An NT platform, numbered like this machine's kernel. */
EXPORT BOOL GetVersionExA(OSVERSIONINFOA *info)
{
    struct utsname name;
    int major = 0, minor = 0, build = 0;
    if (uname(&name) == 0)
        sscanf(name.release, "%d.%d.%d", &major, &minor, &build);
    info->dwMajorVersion = major;
    info->dwMinorVersion = minor;
    info->dwBuildNumber = build;
    info->dwPlatformId = 2;
    info->szCSDVersion[0] = 0;
    return TRUE;
}

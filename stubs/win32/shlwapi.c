/* Windows API stand-in (stubs/win32): the shlwapi path and string functions that ObsaNia's
   Shell.Lightweight wraps, working on the caller's ANSI buffer in place. '\' and '/' both
   separate; where a separator is added it is the kind the path already uses. The three functions
   that return an address inside the path (PathFindExtension, PathGetArgs, PathFindFileName)
   return it in a copy below 2 GB, since the caller's buffer is gone once the call returns. */
#define _GNU_SOURCE
#include <ctype.h>
#include <dirent.h>
#include <fnmatch.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include "win32.h"

#define E_INVALIDARG ((int)0x80070057)
#define E_POINTER ((int)0x80004003)
/* PathCompactPath has no fonts to measure with; it takes this width in pixels per character. */
#define CHARACTER_WIDTH 7

/* The copy that a found address points into. */
static char *low_copy(const char *text)
{
    static char *buffer;
    if (buffer == NULL)
        buffer = low_alloc(MAX_PATH);
    if (buffer == NULL)
        return NULL;
    snprintf(buffer, MAX_PATH, "%s", text);
    return buffer;
}

/* Where the last part of the path begins; a separator at the end belongs to that part. */
static char *file_part(char *path)
{
    size_t length = strlen(path);
    if (length > 0 && is_sep(path[length - 1]))
        length--;
    for (size_t i = length; i > 0; i--)
        if (is_sep(path[i - 1]) || (i == 2 && path[1] == ':'))
            return path + i;
    return path;
}

/* Where the extension of the last part begins, or the end of the path. */
static char *extension_part(char *path)
{
    char *name = file_part(path);
    char *dot = strrchr(name, '.');
    if (dot == NULL || strpbrk(dot, " \\/"))
        return path + strlen(path);
    return dot;
}

/* The first space that stands outside double quotes, or the end. */
static char *args_part(char *path)
{
    int quoted = 0;
    for (char *c = path; *c; c++) {
        if (*c == '"')
            quoted = !quoted;
        else if (*c == ' ' && !quoted)
            return c;
    }
    return path + strlen(path);
}

static int is_root(const char *path)
{
    size_t length = strlen(path);
    if (length == 1 && is_sep(path[0]))
        return TRUE;
    if (length == 3 && isalpha((unsigned char)path[0]) && path[1] == ':' && is_sep(path[2]))
        return TRUE;
    if (length > 2 && is_sep(path[0]) && is_sep(path[1])) {
        int separators = 0;
        for (size_t i = 2; i < length; i++)
            if (is_sep(path[i]) && i + 1 < length)
                separators++;
        return separators <= 1;
    }
    return FALSE;
}

EXPORT char *PathAddBackslashA(char *path)
{
    size_t length = strlen(path);
    if (length + 1 >= MAX_PATH)
        return NULL;
    if (length > 0 && !is_sep(path[length - 1])) {
        path[length] = sep_of(path);
        path[++length] = 0;
    }
    return path + length;
}

EXPORT char *PathRemoveBackslashA(char *path)
{
    size_t length = strlen(path);
    if (length == 0)
        return path;
    if (is_sep(path[length - 1]) && !is_root(path)) {
        path[--length] = 0;
        return path + length;
    }
    return path + length - 1;
}

EXPORT BOOL PathQuoteSpacesA(char *path)
{
    size_t length = strlen(path);
    if (strchr(path, ' ') == NULL || length + 3 > MAX_PATH)
        return FALSE;
    memmove(path + 1, path, length);
    path[0] = '"';
    path[length + 1] = '"';
    path[length + 2] = 0;
    return TRUE;
}

EXPORT BOOL PathUnquoteSpacesA(char *path)
{
    size_t length = strlen(path);
    if (length < 2 || path[0] != '"' || path[length - 1] != '"')
        return FALSE;
    memmove(path, path + 1, length - 2);
    path[length - 2] = 0;
    return TRUE;
}

/* "532 bytes", "1.50 KB", "120 KB": three significant digits, cut rather than rounded. */
EXPORT char *StrFormatByteSizeA(unsigned size, char *buffer, unsigned bufferLength)
{
    static const char *units[] = {"KB", "MB", "GB"};
    char text[64];
    if (size < 1024) {
        snprintf(text, sizeof text, "%u bytes", size);
    } else {
        double value = size / 1024.0;
        int unit = 0;
        while (value >= 1000 && unit < 2) {
            value /= 1024;
            unit++;
        }
        int decimals = value < 10 ? 2 : value < 100 ? 1 : 0;
        double scale = decimals == 2 ? 100 : decimals == 1 ? 10 : 1;
        snprintf(text, sizeof text, "%.*f %s", decimals, (double)(long)(value * scale) / scale, units[unit]);
    }
    if (strlen(text) + 1 > bufferLength)
        return NULL;
    strcpy(buffer, text);
    return buffer;
}

/* " 1 min 14 sec"; digits counts the significant digits kept from the hours on, so 74000 ms
   with 2 digits is " 1 min 10 sec". Returns the length written. */
EXPORT int StrFromTimeIntervalA(char *buffer, unsigned bufferLength, unsigned milliseconds, int digits)
{
    static const char *names[] = {"hr", "min", "sec"};
    unsigned seconds = milliseconds / 1000;
    unsigned parts[] = {seconds / 3600, seconds / 60 % 60, seconds % 60};
    char text[64] = "";
    int first = parts[0] ? 0 : parts[1] ? 1 : 2;
    int budget = digits > 0 ? digits : 1;
    for (int i = first; i < 3; i++) {
        unsigned value = parts[i];
        int length = snprintf(NULL, 0, "%u", value);
        if (budget <= 0) {
            value = 0;
        } else if (length > budget) {
            unsigned scale = 1;
            for (int d = budget; d < length; d++)
                scale *= 10;
            value = value / scale * scale;
            budget = 0;
        } else {
            budget -= length;
        }
        if (value || i == first)
            snprintf(text + strlen(text), sizeof text - strlen(text), " %u %s", value, names[i]);
    }
    if (strlen(text) + 1 > bufferLength)
        return 0;
    strcpy(buffer, text);
    return (int)strlen(text);
}

EXPORT void PathRemoveArgsA(char *path)
{
    char *args = args_part(path);
    *args = 0;
    while (args > path && args[-1] == ' ')
        *--args = 0;
}

EXPORT void PathRemoveBlanksA(char *path)
{
    size_t start = strspn(path, " ");
    size_t length = strlen(path + start);
    memmove(path, path + start, length + 1);
    while (length > 0 && path[length - 1] == ' ')
        path[--length] = 0;
}

EXPORT void PathRemoveExtensionA(char *path)
{
    *extension_part(path) = 0;
}

EXPORT void PathStripPathA(char *path)
{
    char *name = file_part(path);
    memmove(path, name, strlen(name) + 1);
}

/* "file[2].txt" becomes "file.txt". */
EXPORT void PathUndecorateA(char *path)
{
    char *name = file_part(path);
    char *extension = extension_part(path);
    if (extension - name < 3 || extension[-1] != ']')
        return;
    char *open = extension - 2;
    while (open > name && isdigit((unsigned char)*open))
        open--;
    if (*open != '[' || open == extension - 2)
        return;
    memmove(open, extension, strlen(extension) + 1);
}

/* A path in capitals only is put in lower case. */
EXPORT BOOL PathMakePrettyA(char *path)
{
    for (char *c = path; *c; c++)
        if (islower((unsigned char)*c))
            return FALSE;
    for (char *c = path; *c; c++)
        *c = (char)tolower((unsigned char)*c);
    return TRUE;
}

EXPORT BOOL PathAddExtensionA(char *path, const char *extension)
{
    if (*extension_part(path))
        return FALSE;
    if (extension == NULL || *extension == 0)
        extension = ".exe";
    if (strlen(path) + strlen(extension) + 1 > MAX_PATH)
        return FALSE;
    strcat(path, extension);
    return TRUE;
}

EXPORT BOOL PathRenameExtensionA(char *path, const char *extension)
{
    char *old = extension_part(path);
    if ((size_t)(old - path) + strlen(extension) + 1 > MAX_PATH)
        return FALSE;
    strcpy(old, extension);
    return TRUE;
}

/* Resolves "." and ".." parts; the root (a drive, a leading separator or \\server) stays. */
EXPORT BOOL PathCanonicalizeA(char *buffer, const char *path)
{
    char source[MAX_PATH], result[MAX_PATH] = "";
    char sep = sep_of(path);
    size_t root = 0;
    snprintf(source, sizeof source, "%s", path);
    if (isalpha((unsigned char)source[0]) && source[1] == ':')
        root = is_sep(source[2]) ? 3 : 2;
    else if (is_sep(source[0]))
        root = is_sep(source[1]) ? 2 : 1;
    memcpy(result, source, root);
    result[root] = 0;
    size_t base = root;
    for (char *part = strtok(source + root, "\\/"); part; part = strtok(NULL, "\\/")) {
        if (strcmp(part, ".") == 0)
            continue;
        if (strcmp(part, "..") == 0) {
            char *last = result + strlen(result);
            while (last > result + base && !is_sep(last[-1]))
                last--;
            if (last > result + base)
                last--;
            *last = 0;
            continue;
        }
        size_t length = strlen(result);
        if (length > base)
            result[length++] = sep;
        snprintf(result + length, MAX_PATH - length, "%s", part);
    }
    if (*path && strlen(path) > root && is_sep(path[strlen(path) - 1]) && strlen(result) > base)
        snprintf(result + strlen(result), MAX_PATH - strlen(result), "%c", sep);
    if (*result == 0)
        snprintf(result, sizeof result, "%c", sep);
    strcpy(buffer, result);
    return TRUE;
}

EXPORT BOOL PathAppendA(char *path, const char *more)
{
    char joined[2 * MAX_PATH];
    size_t length = strlen(path);
    while (length > 0 && is_sep(path[length - 1]) && !is_root(path))
        length--;
    while (is_sep(*more))
        more++;
    char sep = strpbrk(path, "\\/") ? sep_of(path) : sep_of(more);
    snprintf(joined, sizeof joined, "%.*s%s%s", (int)length, path, (length && !is_sep(path[length - 1]) && *more) ? (char[]){sep, 0} : "", more);
    if (strlen(joined) + 1 > MAX_PATH)
        return FALSE;
    return PathCanonicalizeA(path, joined);
}

/* A path in the user's profile folder becomes %USERPROFILE%\... */
EXPORT BOOL PathUnExpandEnvStringsA(const char *path, char *buffer, unsigned bufferLength)
{
    const char *home = getenv("HOME");
    size_t length = home ? strlen(home) : 0;
    while (length > 1 && is_sep(home[length - 1]))
        length--;
    if (length == 0 || strncmp(path, home, length) != 0 || (path[length] && !is_sep(path[length])))
        return FALSE;
    if (strlen(path + length) + 14 > bufferLength)
        return FALSE;
    snprintf(buffer, bufferLength, "%%USERPROFILE%%%s", path + length);
    return TRUE;
}

/* Fits the path in maxLength - 1 characters: the start, "..." and the last part, or the last
   part cut with "..." where that alone is too long. */
EXPORT BOOL PathCompactPathExA(char *buffer, const char *path, unsigned maxLength, unsigned flags)
{
    char source[MAX_PATH];
    (void)flags;
    snprintf(source, sizeof source, "%s", path);
    size_t room = maxLength > 0 ? maxLength - 1 : 0;
    size_t length = strlen(source);
    if (length <= room) {
        strcpy(buffer, source);
        return TRUE;
    }
    char *name = file_part(source);
    if (name > source && is_sep(name[-1]))
        name--;
    size_t nameLength = strlen(name);
    if (nameLength + 3 <= room) {
        snprintf(buffer, maxLength, "%.*s...%s", (int)(room - 3 - nameLength), source, name);
    } else if (room >= 3) {
        if (is_sep(*name))
            name++;
        snprintf(buffer, maxLength, "%.*s...", (int)(room - 3), name);
    } else {
        snprintf(buffer, maxLength, "%.*s", (int)room, "...");
    }
    return TRUE;
}

EXPORT BOOL PathCompactPathA(int hDC, char *path, unsigned width)
{
    char result[MAX_PATH];
    (void)hDC;
    PathCompactPathExA(result, path, width / CHARACTER_WIDTH + 1, 0);
    strcpy(path, result);
    return TRUE;
}

/* file:///C:/a%20b gives C:\a b; file:///tmp/x gives /tmp/x; file://server/share gives
   \\server\share. Returns an HRESULT. */
EXPORT int PathCreateFromUrlA(const char *url, char *path, unsigned *pathLength, unsigned flags)
{
    char result[MAX_PATH];
    size_t length = 0;
    (void)flags;
    if (strncasecmp(url, "file:", 5) != 0)
        return E_INVALIDARG;
    const char *c = url + 5;
    int windows = FALSE;
    if (strncmp(c, "//", 2) == 0) {
        c += 2;
        if (*c != '/' && strncasecmp(c, "localhost/", 10) != 0) {
            result[length++] = '\\';
            result[length++] = '\\';
            windows = TRUE;
        } else if (*c != '/') {
            c += 9;
        }
    }
    if (*c == '/' && isalpha((unsigned char)c[1]) && (c[2] == ':' || c[2] == '|')) {
        c++;
        windows = TRUE;
    }
    for (; *c && length + 1 < sizeof result; c++) {
        if (*c == '%' && isxdigit((unsigned char)c[1]) && isxdigit((unsigned char)c[2])) {
            char hex[3] = {c[1], c[2], 0};
            result[length++] = (char)strtol(hex, NULL, 16);
            c += 2;
        } else if (*c == '|' && length == 1) {
            result[length++] = ':';
        } else {
            result[length++] = (*c == '/' && windows) ? '\\' : *c;
        }
    }
    result[length] = 0;
    if (length + 1 > *pathLength)
        return E_POINTER;
    strcpy(path, result);
    *pathLength = (unsigned)length;
    return 0;
}

EXPORT char *PathBuildRootA(char *root, int drive)
{
    if (drive < 0 || drive > 25)
        return NULL;
    snprintf(root, 4, "%c:\\", 'A' + drive);
    return root;
}

EXPORT char *PathFindExtensionA(char *path)
{
    return low_copy(extension_part(path));
}

EXPORT char *PathGetArgsA(char *path)
{
    char *args = args_part(path);
    return low_copy(*args ? args + 1 : args);
}

EXPORT char *PathFindFileNameA(char *path)
{
    return low_copy(file_part(path));
}

/* "shell32.dll,4" keeps "shell32.dll" and returns 4. */
EXPORT int PathParseIconLocationA(char *iconFile)
{
    char *comma = strrchr(iconFile, ',');
    if (comma == NULL)
        return 0;
    char *end;
    long index = strtol(comma + 1, &end, 10);
    if (end == comma + 1 || *end)
        return 0;
    *comma = 0;
    return (int)index;
}

EXPORT BOOL PathIsDirectoryEmptyA(const char *path)
{
    DIR *folder = opendir(path);
    struct dirent *entry;
    BOOL empty = TRUE;
    if (folder == NULL)
        return FALSE;
    while (empty && (entry = readdir(folder)) != NULL)
        if (strcmp(entry->d_name, ".") && strcmp(entry->d_name, ".."))
            empty = FALSE;
    closedir(folder);
    return empty;
}

EXPORT BOOL PathIsFileSpecA(const char *path)
{
    return strpbrk(path, ":\\/") == NULL;
}

/* A long name: more than 8.3 characters, a space or more than one dot. */
EXPORT BOOL PathIsLFNFileSpecA(const char *name)
{
    const char *dot = strchr(name, '.');
    size_t base = dot ? (size_t)(dot - name) : strlen(name);
    if (strchr(name, ' ') || base > 8 || base == 0)
        return TRUE;
    return dot && (strchr(dot + 1, '.') || strlen(dot + 1) > 3);
}

EXPORT BOOL PathIsUNCA(const char *path)
{
    return is_sep(path[0]) && is_sep(path[1]);
}

EXPORT BOOL PathIsNetworkPathA(const char *path)
{
    return PathIsUNCA(path);
}

EXPORT BOOL PathIsUNCServerA(const char *path)
{
    return PathIsUNCA(path) && strpbrk(path + 2, "\\/") == NULL;
}

EXPORT BOOL PathIsUNCServerShareA(const char *path)
{
    if (!PathIsUNCA(path))
        return FALSE;
    const char *share = strpbrk(path + 2, "\\/");
    return share && share > path + 2 && share[1] && strpbrk(share + 1, "\\/") == NULL;
}

EXPORT BOOL PathIsRelativeA(const char *path)
{
    return !is_sep(path[0]) && !(path[0] && path[1] == ':');
}

EXPORT BOOL PathIsRootA(const char *path)
{
    return is_root(path);
}

/* A scheme of two or more characters before a colon; "C:" is a drive, not a URL. */
EXPORT BOOL PathIsURLA(const char *path)
{
    size_t length = 0;
    if (!isalpha((unsigned char)path[0]))
        return FALSE;
    while (isalnum((unsigned char)path[length]) || path[length] == '+' || path[length] == '-' || path[length] == '.')
        length++;
    return length >= 2 && path[length] == ':';
}

/* Folders have no system attribute here: an existing folder is done. */
EXPORT BOOL PathMakeSystemFolderA(const char *path)
{
    struct stat info;
    return stat(path, &info) == 0 && S_ISDIR(info.st_mode);
}

EXPORT BOOL PathUnmakeSystemFolderA(const char *path)
{
    return PathMakeSystemFolderA(path);
}

/* The specification may hold several patterns separated by ';'. Case is ignored, and "*.*"
   matches names without a dot as well. */
EXPORT BOOL PathMatchSpecA(const char *file, const char *spec)
{
    char patterns[MAX_PATH];
    snprintf(patterns, sizeof patterns, "%s", spec);
    for (char *pattern = strtok(patterns, ";"); pattern; pattern = strtok(NULL, ";")) {
        pattern += strspn(pattern, " ");
        if (strcmp(pattern, "*.*") == 0 || fnmatch(pattern, file, FNM_CASEFOLD) == 0)
            return TRUE;
    }
    return FALSE;
}

EXPORT BOOL PathIsHTMLFileA(const char *file)
{
    const char *dot = strrchr(file, '.');
    return dot && (strcasecmp(dot, ".htm") == 0 || strcasecmp(dot, ".html") == 0 || strcasecmp(dot, ".xhtml") == 0);
}

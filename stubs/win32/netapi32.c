/* Windows API stand-in (stubs/win32): the netapi32 functions that ObsaNia calls, answered from
   this machine's account database. Buffers lie below 2 GB and hold 32-bit addresses of UTF-16
   strings, as ObsaNia reads them. */
#define _GNU_SOURCE
#include <grp.h>
#include <pwd.h>
#include <shadow.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <time.h>
#include <unistd.h>
#include "win32.h"

#define NERR_Success 0
#define ERROR_BAD_NETPATH 53
#define ERROR_INVALID_LEVEL 124
#define ERROR_NOT_ENOUGH_MEMORY 8
#define NERR_UserNotFound 2221
#define MAX_GROUPS 256

typedef struct {
    uint32_t name, password, password_age, priv, home_dir, comment, flags, script_path;
    uint32_t auth_flags, full_name, usr_comment, parms, workstations, last_logon, last_logoff;
    uint32_t acct_expires, max_storage, units_per_week, logon_hours, bad_pw_count, num_logons;
    uint32_t logon_server, country_code, code_page, user_id, primary_group_id, profile;
    uint32_t home_dir_drive, password_expired;
} USER_INFO_3;

/* UTF-16 units for UTF-8 text, terminator included. */
static size_t utf16_length(const char *text)
{
    size_t units = 1;
    for (const unsigned char *c = (const unsigned char *)text; *c; c++)
        if ((*c & 0xC0) != 0x80)
            units += (*c >= 0xF0) ? 2 : 1;
    return units;
}

/* Writes text as UTF-16 at *at, moves *at past it and returns its 32-bit address. */
static uint32_t put_utf16(char **at, const char *text)
{
    uint16_t *out = (uint16_t *)*at;
    uint32_t address = (uint32_t)(uintptr_t)out;
    const unsigned char *c = (const unsigned char *)text;
    while (*c) {
        uint32_t code;
        if (*c < 0x80) { code = *c++; }
        else if (*c < 0xE0) { code = (uint32_t)(*c++ & 0x1F) << 6; code |= *c ? (*c++ & 0x3F) : 0; }
        else if (*c < 0xF0) { code = (uint32_t)(*c++ & 0x0F) << 12; for (int i = 1; i >= 0 && *c; i--) code |= (uint32_t)(*c++ & 0x3F) << (6 * i); }
        else { code = (uint32_t)(*c++ & 0x07) << 18; for (int i = 2; i >= 0 && *c; i--) code |= (uint32_t)(*c++ & 0x3F) << (6 * i); }
        if (code >= 0x10000) {
            code -= 0x10000;
            *out++ = (uint16_t)(0xD800 + (code >> 10));
            *out++ = (uint16_t)(0xDC00 + (code & 0x3FF));
        } else {
            *out++ = (uint16_t)code;
        }
    }
    *out++ = 0;
    *at = (char *)out;
    return address;
}

/* NULL, "", this machine's name or localhost, with or without the leading \\, is this machine. */
static BOOL is_local(const char *server)
{
    char host[256];
    if (server == NULL || *server == 0)
        return TRUE;
    while (is_sep(*server))
        server++;
    if (gethostname(host, sizeof host) != 0)
        host[0] = 0;
    return strcasecmp(server, host) == 0 || strcasecmp(server, "localhost") == 0 || strcmp(server, "127.0.0.1") == 0;
}

EXPORT unsigned NetUserGetInfo(const char *serverName, const char *userName, unsigned level, uint32_t *buffer)
{
    *buffer = 0;
    if (!is_local(serverName))
        return ERROR_BAD_NETPATH;
    if (level != 3)
        return ERROR_INVALID_LEVEL;
    struct passwd *account = getpwnam(userName);
    if (account == NULL)
        return NERR_UserNotFound;

    char fullName[256];
    snprintf(fullName, sizeof fullName, "%s", account->pw_gecos ? account->pw_gecos : "");
    char *comma = strchr(fullName, ',');
    if (comma)
        *comma = 0;
    const char *strings[] = {account->pw_name, account->pw_dir, fullName, "", "\\\\*"};
    size_t size = sizeof(USER_INFO_3) + 21;
    for (size_t i = 0; i < sizeof strings / sizeof strings[0]; i++)
        size += 2 * utf16_length(strings[i]);
    char *block = low_alloc(size);
    if (block == NULL)
        return ERROR_NOT_ENOUGH_MEMORY;

    USER_INFO_3 *info = (USER_INFO_3 *)block;
    char *at = block + sizeof(USER_INFO_3);
    memset(info, 0, sizeof *info);
    info->logon_hours = (uint32_t)(uintptr_t)at;
    memset(at, 0xFF, 21);
    at += 21;
    info->name = put_utf16(&at, account->pw_name);
    info->home_dir = put_utf16(&at, account->pw_dir);
    info->full_name = put_utf16(&at, fullName);
    info->comment = info->usr_comment = info->parms = info->workstations = info->script_path = put_utf16(&at, "");
    info->profile = info->home_dir_drive = info->comment;
    info->logon_server = put_utf16(&at, "\\\\*");
    info->priv = account->pw_uid == 0 ? 2 : 1;
    info->flags = 0x201;
    struct spwd *shadow = getspnam(userName);
    if (shadow != NULL && shadow->sp_lstchg > 0)
        info->password_age = (uint32_t)(time(NULL) - shadow->sp_lstchg * 86400L);
    info->acct_expires = 0xFFFFFFFFu;
    info->max_storage = 0xFFFFFFFFu;
    info->units_per_week = 168;
    info->user_id = account->pw_uid;
    info->primary_group_id = account->pw_gid;
    *buffer = (uint32_t)(uintptr_t)block;
    return NERR_Success;
}

EXPORT unsigned NetApiBufferFree(uint32_t buffer)
{
    low_free((void *)(uintptr_t)buffer);
    return NERR_Success;
}

/* The names of the account's groups on this machine, level 0: an array of 32-bit addresses of
   UTF-16 names. */
static unsigned group_names(const char *serverName, const char *userName, unsigned level, uint32_t *buffer, unsigned *entriesRead, unsigned *totalEntries)
{
    *buffer = 0;
    *entriesRead = *totalEntries = 0;
    if (!is_local(serverName))
        return ERROR_BAD_NETPATH;
    if (level != 0)
        return ERROR_INVALID_LEVEL;
    struct passwd *account = getpwnam(userName);
    if (account == NULL)
        return NERR_UserNotFound;
    gid_t groups[MAX_GROUPS];
    int count = MAX_GROUPS;
    if (getgrouplist(account->pw_name, account->pw_gid, groups, &count) < 0)
        count = MAX_GROUPS;

    const char *names[MAX_GROUPS];
    size_t size = 0;
    int found = 0;
    for (int i = 0; i < count; i++) {
        struct group *entry = getgrgid(groups[i]);
        if (entry == NULL)
            continue;
        names[found] = strdupa(entry->gr_name);
        size += 4 + 2 * utf16_length(names[found]);
        found++;
    }
    char *block = low_alloc(size + 4);
    if (block == NULL)
        return ERROR_NOT_ENOUGH_MEMORY;
    char *at = block + 4 * found;
    for (int i = 0; i < found; i++)
        ((uint32_t *)block)[i] = put_utf16(&at, names[i]);
    *buffer = (uint32_t)(uintptr_t)block;
    *entriesRead = *totalEntries = (unsigned)found;
    return NERR_Success;
}

EXPORT unsigned NetUserGetGroups(const char *serverName, const char *userName, unsigned level, uint32_t *buffer, unsigned preferredMaximumLength, unsigned *entriesRead, unsigned *totalEntries)
{
    (void)preferredMaximumLength;
    return group_names(serverName, userName, level, buffer, entriesRead, totalEntries);
}

/* Indirect memberships need no flag here: this machine has no nested groups. */
EXPORT unsigned NetUserGetLocalGroups(const char *serverName, const char *userName, unsigned level, unsigned flags, uint32_t *buffer, unsigned preferredMaximumLength, unsigned *entriesRead, unsigned *totalEntries)
{
    (void)flags; (void)preferredMaximumLength;
    return group_names(serverName, userName, level, buffer, entriesRead, totalEntries);
}

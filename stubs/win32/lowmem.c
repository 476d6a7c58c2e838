/* Windows API stand-in (stubs/win32): memory below 2 GB for addresses that the callers keep in
   32-bit Integers, and the path separator rules of this machine. */
#define _GNU_SOURCE
#include <string.h>
#include <sys/mman.h>
#include "win32.h"

#define HEADER 16

void *low_alloc(size_t size)
{
    size_t total = size + HEADER;
#if defined(__x86_64__)
    char *block = mmap(NULL, total, PROT_READ | PROT_WRITE, MAP_PRIVATE | MAP_ANONYMOUS | MAP_32BIT, -1, 0);
#else
    char *block = mmap((void *)0x10000000, total, PROT_READ | PROT_WRITE, MAP_PRIVATE | MAP_ANONYMOUS, -1, 0);
#endif
    if (block == MAP_FAILED)
        return NULL;
    if ((uintptr_t)block + total > 0x80000000u) {
        munmap(block, total);
        return NULL;
    }
    memcpy(block, &total, sizeof total);
    return block + HEADER;
}

void low_free(void *p)
{
    size_t total;
    if (p == NULL)
        return;
    memcpy(&total, (char *)p - HEADER, sizeof total);
    munmap((char *)p - HEADER, total);
}

int is_sep(char c)
{
    return c == '\\' || c == '/';
}

/* The first separator in the path tells its kind; a path without one takes '\' after a drive
   letter and '/' otherwise. */
char sep_of(const char *path)
{
    for (const char *c = path; *c; c++)
        if (is_sep(*c))
            return *c;
    return (path[0] && path[1] == ':') ? '\\' : '/';
}

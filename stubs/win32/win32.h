/* Windows API stand-in (stubs/win32): what its parts share. Windows DLLs can't be had here;
   ObsaNia.dll.config maps ObsaNia's kernel32, user32, gdi32, shell32, shlwapi and netapi32
   calls to this library. The code keeps addresses in 32-bit Integers, so every address handed
   out to it lies below 2 GB. */
#ifndef WIN32_STUB_H
#define WIN32_STUB_H

#include <stddef.h>
#include <stdint.h>

#define MAX_PATH 260
#define EXPORT __attribute__((visibility("default")))

typedef int BOOL;
#define TRUE 1
#define FALSE 0

/* Memory below 2 GB; low_free releases what low_alloc gave. */
void *low_alloc(size_t size);
void low_free(void *p);

/* '\' and '/' both separate; the kind a path already uses is the one added to it. */
int is_sep(char c);
char sep_of(const char *path);

#endif

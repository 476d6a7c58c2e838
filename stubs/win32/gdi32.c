/* Windows API stand-in (stubs/win32): the gdi32 functions that ObsaNia calls. Nothing is drawn
   with the brushes here, so a brush is only a handle. */
#include "win32.h"

EXPORT int CreateSolidBrush(unsigned color)
{
    static int next = 0x3000;
    (void)color;
    return next++;
}

EXPORT BOOL DeleteObject(int handle)
{
    return handle != 0;
}

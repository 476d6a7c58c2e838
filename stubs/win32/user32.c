/* Windows API stand-in (stubs/win32): the user32 functions that ObsaNia calls. Popup menus are
   kept in memory; as nobody can click here, TrackPopupMenuEx chooses the default item. The
   cursor is a remembered position. */
#include <stdlib.h>
#include <string.h>
#include <unistd.h>
#include "win32.h"

#define MENU_BASE 0x1000
#define MAX_MENUS 256
#define MAX_ITEMS 128

#define MIIM_STATE 0x1
#define MIIM_ID 0x2
#define MIIM_SUBMENU 0x4
#define MIIM_TYPE 0x10
#define MIIM_STRING 0x40
#define MIIM_FTYPE 0x100
#define MF_BYPOSITION 0x400
#define MFS_DEFAULT 0x1000
#define TPM_RETURNCMD 0x100

/* As ObsaNia declares it: handles are 32-bit, the text is a pointer. */
typedef struct {
    unsigned cbSize, fMask, fType, fState, wID;
    int hSubMenu;
    int hbmpChecked, hbmpUnchecked, dwItemData;
    char *dwTypeData;
    unsigned cch;
    int hbmpItem;
} MENUITEMINFOA;

typedef struct {
    unsigned id, type, state;
    int submenu;
    char *text;
} MenuItem;

typedef struct {
    int used;
    int count;
    MenuItem items[MAX_ITEMS];
} Menu;

static Menu menus[MAX_MENUS];

static Menu *menu_of(int handle)
{
    int index = handle - MENU_BASE;
    if (index < 0 || index >= MAX_MENUS || !menus[index].used)
        return NULL;
    return &menus[index];
}

EXPORT int CreatePopupMenu(void)
{
    for (int i = 0; i < MAX_MENUS; i++)
        if (!menus[i].used) {
            memset(&menus[i], 0, sizeof menus[i]);
            menus[i].used = 1;
            return MENU_BASE + i;
        }
    return 0;
}

static void apply(MenuItem *item, const MENUITEMINFOA *info)
{
    if (info->fMask & MIIM_ID)
        item->id = info->wID;
    if (info->fMask & MIIM_SUBMENU)
        item->submenu = info->hSubMenu;
    if (info->fMask & MIIM_STATE)
        item->state = info->fState;
    if (info->fMask & (MIIM_TYPE | MIIM_FTYPE))
        item->type = info->fType;
    if ((info->fMask & MIIM_STRING) || ((info->fMask & MIIM_TYPE) && info->dwTypeData)) {
        free(item->text);
        item->text = info->dwTypeData ? strdup(info->dwTypeData) : NULL;
    }
}

/* The position of an item given by position or, without byPosition, by command ID. */
static int position_of(Menu *menu, unsigned item, int byPosition)
{
    if (byPosition)
        return item < (unsigned)menu->count ? (int)item : -1;
    for (int i = 0; i < menu->count; i++)
        if (menu->items[i].id == item && menu->items[i].submenu == 0)
            return i;
    return -1;
}

EXPORT BOOL InsertMenuItemA(int hMenu, unsigned item, BOOL byPosition, const MENUITEMINFOA *info)
{
    Menu *menu = menu_of(hMenu);
    if (menu == NULL || menu->count >= MAX_ITEMS)
        return FALSE;
    int at = byPosition ? (item > (unsigned)menu->count ? menu->count : (int)item) : position_of(menu, item, FALSE);
    if (at < 0)
        at = menu->count;
    memmove(&menu->items[at + 1], &menu->items[at], (size_t)(menu->count - at) * sizeof(MenuItem));
    memset(&menu->items[at], 0, sizeof(MenuItem));
    apply(&menu->items[at], info);
    menu->count++;
    return TRUE;
}

EXPORT BOOL SetMenuItemInfoA(int hMenu, unsigned item, BOOL byPosition, const MENUITEMINFOA *info)
{
    Menu *menu = menu_of(hMenu);
    int at = menu ? position_of(menu, item, byPosition) : -1;
    if (at < 0)
        return FALSE;
    apply(&menu->items[at], info);
    return TRUE;
}

EXPORT BOOL DeleteMenu(int hMenu, unsigned position, unsigned flags)
{
    Menu *menu = menu_of(hMenu);
    int at = menu ? position_of(menu, position, (flags & MF_BYPOSITION) != 0) : -1;
    if (at < 0)
        return FALSE;
    Menu *submenu = menu_of(menu->items[at].submenu);
    if (submenu)
        submenu->used = 0;
    free(menu->items[at].text);
    memmove(&menu->items[at], &menu->items[at + 1], (size_t)(menu->count - at - 1) * sizeof(MenuItem));
    menu->count--;
    return TRUE;
}

EXPORT int GetMenuItemCount(int hMenu)
{
    Menu *menu = menu_of(hMenu);
    return menu ? menu->count : -1;
}

/* -1 for an item that opens a submenu or a position that isn't there. */
EXPORT int GetMenuItemID(int hMenu, int position)
{
    Menu *menu = menu_of(hMenu);
    if (menu == NULL || position < 0 || position >= menu->count || menu->items[position].submenu)
        return -1;
    return (int)menu->items[position].id;
}

EXPORT int GetSubMenu(int hMenu, int position)
{
    Menu *menu = menu_of(hMenu);
    if (menu == NULL || position < 0 || position >= menu->count)
        return 0;
    return menu->items[position].submenu;
}

EXPORT BOOL SetMenuInfo(int hMenu, const void *info)
{
    (void)info;
    return menu_of(hMenu) != NULL;
}

/* The command of the first default item, in the menu and then in its submenus; 0 without one. */
static unsigned default_command(Menu *menu)
{
    for (int i = 0; i < menu->count; i++)
        if ((menu->items[i].state & MFS_DEFAULT) && menu->items[i].submenu == 0)
            return menu->items[i].id;
    for (int i = 0; i < menu->count; i++) {
        Menu *submenu = menu_of(menu->items[i].submenu);
        unsigned command = submenu ? default_command(submenu) : 0;
        if (command)
            return command;
    }
    return 0;
}

EXPORT int TrackPopupMenuEx(int hMenu, unsigned flags, int x, int y, int hwnd, const void *params)
{
    (void)x; (void)y; (void)hwnd; (void)params;
    Menu *menu = menu_of(hMenu);
    unsigned command = menu ? default_command(menu) : 0;
    if (flags & TPM_RETURNCMD)
        return (int)command;
    return command != 0;
}

typedef struct {
    int x, y;
} POINT;

static POINT cursor;

EXPORT BOOL GetCursorPos(POINT *point)
{
    *point = cursor;
    return TRUE;
}

EXPORT BOOL SetCursorPos(int x, int y)
{
    cursor.x = x;
    cursor.y = y;
    return TRUE;
}

/* Windows aren't known here: client and screen coordinates are the same. */
EXPORT BOOL ClientToScreen(int hwnd, POINT *point)
{
    (void)point;
    return hwnd != 0;
}

EXPORT int GetDesktopWindow(void)
{
    return 0x10010;
}

/* A handle for a cursor file that can be read, 0 for one that can't. */
EXPORT int LoadCursorFromFileA(const char *fileName)
{
    static int next = 0x2000;
    if (fileName == NULL || access(fileName, R_OK) != 0)
        return 0;
    return next++;
}

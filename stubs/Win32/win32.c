/*
 * Stand-in for the Windows API functions that the product calls (shell32.dll, User32.dll,
 * kernel32.dll), built as libshell32.so, libUser32.so and libkernel32.so for Mono's P/Invoke.
 * Strings arrive as UTF-8 (CharSet.Auto under Mono). Popup menus keep their items and can be read
 * back; the icon picker answers with the environment variable PICKICONDLG ("file,index"), and
 * without it the user cancels; icons load from .ico files through libgdiplus; notifications to the
 * shell and to windows do nothing, as no shell runs here.
 */
#include <dlfcn.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct {
    uint32_t cbSize, fMask, fType, fState, wID;
    void *hSubMenu, *hbmpChecked, *hbmpUnchecked;
    uintptr_t dwItemData;
    char *dwTypeData;
    uint32_t cch;
    void *hbmpItem;
} MENUITEMINFO;

enum { MIIM_STATE = 0x1, MIIM_ID = 0x2, MIIM_SUBMENU = 0x4, MIIM_TYPE = 0x10, MIIM_STRING = 0x40,
       MIIM_BITMAP = 0x80, MIIM_FTYPE = 0x100, MFT_SEPARATOR = 0x800 };

typedef struct { uint32_t id, type, state; char *text; void *submenu, *bitmap; } Item;
typedef struct { int count; Item items[64]; } Menu;

void *CreatePopupMenu(void) { return calloc(1, sizeof(Menu)); }

int GetMenuItemCount(Menu *menu) { return menu ? menu->count : -1; }

static Item *find_item(Menu *menu, uint32_t item, int byPosition)
{
    for (int i = 0; i < menu->count; i++)
        if (byPosition ? (uint32_t)i == item : menu->items[i].id == item) return &menu->items[i];
    return NULL;
}

int InsertMenuItem(Menu *menu, uint32_t item, int byPosition, const MENUITEMINFO *info)
{
    if (!menu || menu->count == 64) return 0;
    Item *target = byPosition ? NULL : find_item(menu, item, 0);
    int at = target ? (int)(target - menu->items) : (item < (uint32_t)menu->count ? (int)item : menu->count);
    memmove(&menu->items[at + 1], &menu->items[at], (menu->count - at) * sizeof(Item));
    menu->count++;
    Item *it = &menu->items[at];
    memset(it, 0, sizeof(Item));
    if (info->fMask & (MIIM_TYPE | MIIM_FTYPE)) it->type = info->fType;
    if (info->fMask & (MIIM_STRING | MIIM_TYPE) && !(it->type & MFT_SEPARATOR) && info->dwTypeData)
        it->text = strdup(info->dwTypeData);
    if (info->fMask & MIIM_ID) it->id = info->wID;
    if (info->fMask & MIIM_STATE) it->state = info->fState;
    if (info->fMask & MIIM_SUBMENU) it->submenu = info->hSubMenu;
    if (info->fMask & MIIM_BITMAP) it->bitmap = info->hbmpItem;
    return 1;
}

int GetMenuItemInfo(Menu *menu, uint32_t item, int byPosition, MENUITEMINFO *info)
{
    Item *it = menu ? find_item(menu, item, byPosition) : NULL;
    if (!it) return 0;
    if (info->fMask & (MIIM_TYPE | MIIM_FTYPE)) info->fType = it->type;
    if (info->fMask & MIIM_ID) info->wID = it->id;
    if (info->fMask & MIIM_STATE) info->fState = it->state;
    if (info->fMask & MIIM_SUBMENU) info->hSubMenu = it->submenu;
    if (info->fMask & MIIM_BITMAP) info->hbmpItem = it->bitmap;
    if (info->fMask & (MIIM_STRING | MIIM_TYPE)) {
        const char *text = it->text ? it->text : "";
        if (info->dwTypeData && info->cch > 0) {
            strncpy(info->dwTypeData, text, info->cch - 1);
            info->dwTypeData[info->cch - 1] = 0;
        }
        info->cch = strlen(text);
    }
    return 1;
}

char *lstrcpyn(char *dest, const char *src, int max)
{
    if (max <= 0) return dest;
    strncpy(dest, src ? src : "", max - 1);
    dest[max - 1] = 0;
    return dest;
}

/* UTF-16 to UTF-8, always terminated when size > 0; returns the length of the whole result. */
static size_t utf16_to_utf8(const uint16_t *s, char *out, size_t size)
{
    size_t n = 0;
    for (; *s; s++) {
        uint32_t c = *s;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000) c = 0x10000 + ((c - 0xD800) << 10) + (*++s - 0xDC00);
        char b[4]; int len;
        if (c < 0x80) { b[0] = c; len = 1; }
        else if (c < 0x800) { b[0] = 0xC0 | c >> 6; b[1] = 0x80 | (c & 0x3F); len = 2; }
        else if (c < 0x10000) { b[0] = 0xE0 | c >> 12; b[1] = 0x80 | (c >> 6 & 0x3F); b[2] = 0x80 | (c & 0x3F); len = 3; }
        else { b[0] = 0xF0 | c >> 18; b[1] = 0x80 | (c >> 12 & 0x3F); b[2] = 0x80 | (c >> 6 & 0x3F); b[3] = 0x80 | (c & 0x3F); len = 4; }
        for (int i = 0; i < len; i++, n++) if (n + 1 < size) out[n] = b[i];
    }
    if (size) out[n < size ? n : size - 1] = 0;
    return n;
}

static void utf8_to_utf16(const unsigned char *s, uint16_t *out, size_t size)
{
    size_t n = 0;
    while (*s && n + 2 < size) {
        uint32_t c = *s++;
        if (c >= 0xF0) { c = (c & 0x07) << 18 | (s[0] & 0x3F) << 12 | (s[1] & 0x3F) << 6 | (s[2] & 0x3F); s += 3; }
        else if (c >= 0xE0) { c = (c & 0x0F) << 12 | (s[0] & 0x3F) << 6 | (s[1] & 0x3F); s += 2; }
        else if (c >= 0xC0) { c = (c & 0x1F) << 6 | (s[0] & 0x3F); s += 1; }
        if (c >= 0x10000) { out[n++] = 0xD800 + ((c - 0x10000) >> 10); c = 0xDC00 + ((c - 0x10000) & 0x3FF); }
        out[n++] = c;
    }
    out[n] = 0;
}

/* An HDROP: a DROPFILES header, then the paths, each ended by a zero, the list by another. */
typedef struct { uint32_t pFiles; int32_t x, y, fNC, fWide; } DROPFILES;

uint32_t DragQueryFile(DROPFILES *drop, uint32_t index, char *file, uint32_t cch)
{
    char *p = (char *)drop + drop->pFiles;
    for (uint32_t i = 0;; i++) {
        size_t len = drop->fWide ? 0 : strlen(p);
        if (drop->fWide) while (((uint16_t *)p)[len]) len++;
        if (len == 0) return index == 0xFFFFFFFF ? i : 0;
        if (i == index) {
            if (drop->fWide) return utf16_to_utf8((uint16_t *)p, file, file ? cch : 0);
            if (file && cch) lstrcpyn(file, p, cch);
            return file ? strlen(file) : len;
        }
        p += (len + 1) * (drop->fWide ? 2 : 1);
    }
}

int PickIconDlg(void *hwnd, char *path, uint32_t cch, int *index)
{
    const char *answer = getenv("PICKICONDLG");
    const char *comma = answer ? strrchr(answer, ',') : NULL;
    if (!comma || cch == 0) return 0;
    size_t len = (size_t)(comma - answer) < cch - 1 ? (size_t)(comma - answer) : cch - 1;
    memcpy(path, answer, len);
    path[len] = 0;
    *index = atoi(comma + 1);
    return 1;
}

/* An icon handle here is a libgdiplus bitmap, which Mono's Icon.FromHandle takes and owns. */
static void *load_icon(const char *file)
{
    static int (*startup)(uintptr_t *, const void *, void *);
    static int (*create)(const uint16_t *, void **);
    if (!create) {
        void *gdiplus = dlopen("libgdiplus.so.0", RTLD_NOW);
        if (!gdiplus) return NULL;
        startup = (int (*)(uintptr_t *, const void *, void *))dlsym(gdiplus, "GdiplusStartup");
        create = (int (*)(const uint16_t *, void **))dlsym(gdiplus, "GdipCreateBitmapFromFile");
        struct { uint32_t version; void *callback; int32_t suppressThread, suppressCodecs; } input = { 1, NULL, 0, 0 };
        uintptr_t token;
        startup(&token, &input, NULL);
    }
    uint16_t wide[4096];
    void *bitmap = NULL;
    utf8_to_utf16((const unsigned char *)file, wide, 4096);
    for (uint16_t *c = wide; *c; c++) if (*c == '\\') *c = '/'; /* Windows takes either separator */
    return create(wide, &bitmap) == 0 ? bitmap : NULL;
}

uint32_t ExtractIconEx(const char *file, int index, void **large, void **small, uint32_t count)
{
    const char *ext = strrchr(file, '.');
    /* An .ico holds one icon; the icons inside libraries cannot be read here. */
    if (index != 0 || count == 0 || !ext || strcasecmp(ext, ".ico") != 0) return 0;
    if (large) *large = load_icon(file);
    if (small) *small = load_icon(file);
    return (large && *large) || (small && *small) ? 1 : 0;
}

int DestroyIcon(void *icon) { return 1; }

void SHChangeNotify(int eventId, uint32_t flags, const void *item1, const void *item2) {}

intptr_t SendMessageTimeout(void *hwnd, int msg, intptr_t wParam, intptr_t lParam, int flags, int timeout, intptr_t *result)
{
    if (result) *result = 0;
    return 1;
}

/* Stand-in for Windows' shell32.dll: only SHGetFileInfo, as ExtractIcon calls it.
   Gives a file's display name, and a plain placeholder in place of the shell's icon:
   under Mono an icon handle is a libgdiplus image. Built into libshell32.so beside the program. */
#include <string.h>
#include <strings.h>
#include <sys/stat.h>

#define SHGFI_SMALLICON 0x1
#define SHGFI_ICON 0x100
#define SHGFI_DISPLAYNAME 0x200

typedef struct {
    void *hIcon;
    int iIcon;
    int dwAttributes;
    char szDisplayName[260];
    char szTypeName[80];
} SHFILEINFO;

int GdipCreateBitmapFromScan0(int width, int height, int stride, int format, unsigned char *scan0, void **bitmap);
int GdipBitmapSetPixel(void *bitmap, int x, int y, unsigned int argb);

static void *placeholder(int size)
{
    void *bitmap = 0;
    int x, y;
    if (GdipCreateBitmapFromScan0(size, size, 0, 0x26200A /* 32bpp ARGB */, 0, &bitmap) != 0)
        return 0;
    for (y = 0; y < size; y++)
        for (x = 0; x < size; x++)
            GdipBitmapSetPixel(bitmap, x, y, (x == 0 || y == 0 || x == size - 1 || y == size - 1) ? 0xFF808080 : 0xFFD8D8D8);
    return bitmap;
}

int SHGetFileInfo(const char *file, int attributes, SHFILEINFO *info, int size, int flags)
{
    char path[4096], *name;
    size_t length;
    struct stat st;

    strncpy(path, file, sizeof path - 1);
    path[sizeof path - 1] = 0;
    for (name = path; *name; name++)
        if (*name == '\\')
            *name = '/';
    length = strlen(path);
    while (length > 1 && path[length - 1] == '/')
        path[--length] = 0;
    if (stat(path, &st) != 0)
        return 0;

    if (flags & SHGFI_DISPLAYNAME) {
        name = strrchr(path, '/');
        name = name ? name + 1 : path;
        length = strlen(name);
        if (length > 4 && strcasecmp(name + length - 4, ".lnk") == 0)
            length -= 4;
        if (length > sizeof info->szDisplayName - 1)
            length = sizeof info->szDisplayName - 1;
        memcpy(info->szDisplayName, name, length);
        info->szDisplayName[length] = 0;
    }
    if (flags & SHGFI_ICON)
        info->hIcon = placeholder((flags & SHGFI_SMALLICON) ? 16 : 32);
    return 1;
}

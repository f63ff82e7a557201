/*
 * Stand-in for Windows: the few user32, gdi32, kernel32, uxtheme and shell32 functions that
 * RumShot and Carbon call, for Mono on Linux. The screen is the X display; device contexts,
 * bitmaps and icons are libgdiplus objects, as Mono's own Graphics.GetHdc and icon handles are.
 * There is no layered-window compositor, theme engine or shell association here: those calls
 * succeed and draw nothing.
 */
#include <dlfcn.h>
#include <stdint.h>
#include <stdlib.h>
#include <unistd.h>
#include <X11/Xlib.h>
#include <X11/Xutil.h>

typedef void GpImage;
typedef void GpGraphics;
int GdipCreateBitmapFromScan0(int width, int height, int stride, int format, uint8_t *scan0, GpImage **bitmap);
int GdipCreateBitmapFromFile(const uint16_t *filename, GpImage **bitmap);
int GdipGetImageGraphicsContext(GpImage *image, GpGraphics **graphics);
int GdipDeleteGraphics(GpGraphics *graphics);
int GdipDisposeImage(GpImage *image);
int GdipGetImageThumbnail(GpImage *image, unsigned width, unsigned height, GpImage **thumbnail, void *callback, void *data);

#define PIXEL_FORMAT_32BPP_ARGB 0x26200A
#define CAPTUREBLT 0x40000000

/* The one screen capture that GetWindowDC hands out until ReleaseDC frees it. */
static GpGraphics *capture_graphics;
static GpImage *capture_bitmap;
static uint32_t *capture_pixels;

static GpImage *blank_icon(void)
{
    GpImage *icon = NULL;
    GdipCreateBitmapFromScan0(32, 32, 0, PIXEL_FORMAT_32BPP_ARGB, NULL, &icon);
    return icon;
}

/* user32 */

void *GetDesktopWindow(void)
{
    return (void *)1;
}

/* Copies the X display's root window into a bitmap and returns a graphics on it. */
void *GetWindowDC(void *hwnd)
{
    Display *display = XOpenDisplay(NULL);
    if (display == NULL)
        return NULL;
    XWindowAttributes attributes;
    Window root = DefaultRootWindow(display);
    XGetWindowAttributes(display, root, &attributes);
    XImage *image = XGetImage(display, root, 0, 0, attributes.width, attributes.height, AllPlanes, ZPixmap);
    if (image == NULL) {
        XCloseDisplay(display);
        return NULL;
    }
    capture_pixels = malloc((size_t)image->width * image->height * 4);
    for (int y = 0; y < image->height; y++)
        for (int x = 0; x < image->width; x++)
            capture_pixels[y * image->width + x] = 0xFF000000 | (uint32_t)XGetPixel(image, x, y);
    GdipCreateBitmapFromScan0(image->width, image->height, image->width * 4, PIXEL_FORMAT_32BPP_ARGB,
                              (uint8_t *)capture_pixels, &capture_bitmap);
    GdipGetImageGraphicsContext(capture_bitmap, &capture_graphics);
    XDestroyImage(image);
    XCloseDisplay(display);
    return capture_graphics;
}

int ReleaseDC(void *hwnd, void *hdc)
{
    if (hdc != NULL && hdc == capture_graphics) {
        GdipDeleteGraphics(capture_graphics);
        GdipDisposeImage(capture_bitmap);
        free(capture_pixels);
        capture_graphics = NULL;
        capture_bitmap = NULL;
        capture_pixels = NULL;
    }
    return 1;
}

void *UpdateLayeredWindow(void *hwnd, void *hdcDst, void *pptDst, void *psize, void *hdcSrc,
                          void *pptSrc, void *crKey, void *pblend, int dwFlags)
{
    return (void *)1;
}

int ReleaseCapture(void)
{
    return 1;
}

int SendMessageA(void *hwnd, int msg, int wParam, int lParam)
{
    return 0;
}

int DestroyIcon(void *hIcon)
{
    return 1;
}

/* A stock icon, asked for by a numeric id in the name's place, is a blank icon; named ones are not here. */
void *LoadIconA(int hInstance, const char *name)
{
    return (uintptr_t)name >> 16 == 0 ? blank_icon() : NULL;
}

/* gdi32 */

/* Hands the copy on to libgdiplus' own BitBlt, which refuses the CAPTUREBLT bit. */
int BitBlt(void *hdcDest, int x, int y, int width, int height, void *hdcSrc, int xSrc, int ySrc, int rop)
{
    static int (*gdiplus_bitblt)(void *, int, int, int, int, void *, int, int, int);
    if (gdiplus_bitblt == NULL)
        gdiplus_bitblt = dlsym(dlopen("libgdiplus.so.0", RTLD_LAZY), "BitBlt");
    return gdiplus_bitblt(hdcDest, x, y, width, height, hdcSrc, xSrc, ySrc, rop & ~CAPTUREBLT);
}

void *CreateCompatibleDC(void *hdc)
{
    return (void *)1;
}

void *SelectObject(void *hdc, void *object)
{
    return NULL;
}

void *DeleteObject(void *object)
{
    return (void *)1;
}

void *DeleteDC(void *hdc)
{
    return (void *)1;
}

/* kernel32 */

int SetProcessWorkingSetSize(void *hProcess, int minimum, int maximum)
{
    return 1;
}

/* uxtheme: no visual theme, so callers draw no frame. */

void *OpenThemeData(void *hwnd, const uint16_t *classList)
{
    return NULL;
}

/* shell32 */

/* No shell associations here: every file and folder gets a blank icon in SHFILEINFO.hIcon. */
int SHGetFileInfo(const char *path, int attributes, void **info, int size, int flags)
{
    info[0] = blank_icon();
    return 1;
}

/* The file's own picture, 32 and 16 pixels square, when libgdiplus can load the path; else no icon. */
int ExtractIconExA(const char *file, int index, void **large, void **small, int icons)
{
    uint16_t path[4096];
    int length = 0;
    /* UTF-8 to UTF-16, for the characters of the Basic Multilingual Plane. */
    for (const unsigned char *c = (const unsigned char *)file; *c && length < 4095; length++) {
        if (*c < 0x80)
            path[length] = *c++;
        else if (*c < 0xE0) {
            path[length] = ((c[0] & 0x1F) << 6) | (c[1] & 0x3F);
            c += 2;
        } else {
            path[length] = ((c[0] & 0x0F) << 12) | ((c[1] & 0x3F) << 6) | (c[2] & 0x3F);
            c += 3;
        }
    }
    path[length] = 0;
    GpImage *picture = NULL;
    if (GdipCreateBitmapFromFile(path, &picture) != 0 || picture == NULL)
        return 0;
    GdipGetImageThumbnail(picture, 32, 32, large, NULL, NULL);
    GdipGetImageThumbnail(picture, 16, 16, small, NULL, NULL);
    GdipDisposeImage(picture);
    return 1;
}

/* Windows answers 1 for a file that holds no icons, as a document does, and 0 for a missing one. */
void *ExtractIconA(int hInst, const char *file, int index)
{
    return (void *)(uintptr_t)(access(file, F_OK) == 0);
}

/* The icon associated with an existing file: a blank one, as SHGetFileInfo gives. */
void *ExtractAssociatedIconA(int hInst, const char *path, int *index)
{
    return access(path, F_OK) == 0 ? blank_icon() : NULL;
}

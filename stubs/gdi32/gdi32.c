/*
 * Stand-in for the three gdi32 calls the chart control makes when it paints at 72 dpi
 * (SelectObject, BitBlt, DeleteObject). It is not Windows' gdi32: Mono runs System.Drawing on
 * libgdiplus, where Graphics.GetHdc hands out the GpGraphics pointer and Bitmap.GetHbitmap a
 * GpBitmap, so a "device context" here is a graphics and a "bitmap" an image of libgdiplus.
 * SelectObject remembers the bitmap chosen for a context, BitBlt draws that bitmap onto the
 * destination graphics, DeleteObject disposes the bitmap. CrossingChartsLibrary.dll.config
 * maps the control's gdi32 imports here.
 */
#include <stddef.h>

typedef int GpStatus;
typedef void GpGraphics;
typedef void GpImage;

extern GpStatus GdipGetDC(GpGraphics *graphics, void **hdc);
extern GpStatus GdipReleaseDC(GpGraphics *graphics, void *hdc);
extern GpStatus GdipDisposeImage(GpImage *image);
extern GpStatus GdipDrawImageRectRectI(GpGraphics *graphics, GpImage *image, int dstx, int dsty,
                                       int dstwidth, int dstheight, int srcx, int srcy, int srcwidth,
                                       int srcheight, int srcUnit, const void *imageAttributes,
                                       void *callback, void *callbackData);

#define UNIT_PIXEL 2
#define MAX_SELECTIONS 64

static struct { void *hdc; void *object; } selections[MAX_SELECTIONS];

static int find_selection(void *hdc)
{
    for (int i = 0; i < MAX_SELECTIONS; i++)
        if (selections[i].hdc == hdc)
            return i;
    return -1;
}

/* Returns the object selected before, or NULL. */
void *SelectObject(void *hdc, void *object)
{
    int i = find_selection(hdc);
    void *previous = NULL;
    if (i < 0)
        i = find_selection(NULL);
    if (i < 0)
        return NULL;
    if (selections[i].hdc == hdc)
        previous = selections[i].object;
    selections[i].hdc = hdc;
    selections[i].object = object;
    return previous;
}

/* Copies the source context's bitmap onto the destination graphics; the raster operation is
 * always a plain copy. Returns nonzero on success. */
int BitBlt(void *hdcDest, int x, int y, int width, int height, void *hdcSrc, int xSrc, int ySrc,
           int rop)
{
    void *hdc = NULL;
    int i = find_selection(hdcSrc);
    GpStatus status;
    (void)rop;
    if (i < 0 || selections[i].object == NULL)
        return 0;
    /* GetHdc leaves the graphics busy; drawing needs it released and taken back after. */
    GdipReleaseDC(hdcDest, hdcDest);
    status = GdipDrawImageRectRectI(hdcDest, selections[i].object, x, y, width, height, xSrc, ySrc,
                                    width, height, UNIT_PIXEL, NULL, NULL, NULL);
    GdipGetDC(hdcDest, &hdc);
    return status == 0;
}

/* Disposes the bitmap and forgets every selection of it. Returns nonzero on success. */
int DeleteObject(void *object)
{
    for (int i = 0; i < MAX_SELECTIONS; i++)
        if (selections[i].object == object) {
            selections[i].hdc = NULL;
            selections[i].object = NULL;
        }
    return GdipDisposeImage(object) == 0;
}

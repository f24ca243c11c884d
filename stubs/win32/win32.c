/*
 * Stand-in for the few Windows API entry points (user32, gdi32) that the library calls, for
 * Mono on Linux, where those DLLs do not exist. GunaUI.dll.config maps the DLL names here.
 *
 * CreateRoundRectRgn does the real work: Mono's Region.FromHrgn takes a libgdiplus region, so
 * the rounded rectangle is built as a libgdiplus path and region, which DeleteObject frees. The window manager's side of
 * SendMessage, ReleaseCapture and AnimateWindow is not rebuilt: they return what Windows
 * returns on success and do nothing more.
 */
#include <stdint.h>

typedef void GpPath;
typedef void GpRegion;

extern int GdipCreatePath(int fillMode, GpPath **path);
extern int GdipAddPathArc(GpPath *path, float x, float y, float width, float height, float startAngle, float sweepAngle);
extern int GdipClosePathFigure(GpPath *path);
extern int GdipCreateRegionPath(GpPath *path, GpRegion **region);
extern int GdipDeletePath(GpPath *path);
extern int GdipDeleteRegion(GpRegion *region);

/* The rectangle runs from (x1, y1) up to, not including, (x2, y2); w and h are the width and
 * height of the ellipse that rounds each corner. */
void *CreateRoundRectRgn(int x1, int y1, int x2, int y2, int w, int h)
{
    GpPath *path = 0;
    GpRegion *region = 0;
    float l = x1, t = y1, r = x2, b = y2;
    float ew = w, eh = h;

    if (ew > r - l) ew = r - l;
    if (eh > b - t) eh = b - t;
    if (GdipCreatePath(0, &path) != 0)
        return 0;
    if (ew > 0 && eh > 0) {
        GdipAddPathArc(path, l, t, ew, eh, 180, 90);
        GdipAddPathArc(path, r - ew, t, ew, eh, 270, 90);
        GdipAddPathArc(path, r - ew, b - eh, ew, eh, 0, 90);
        GdipAddPathArc(path, l, b - eh, ew, eh, 90, 90);
    } else {
        GdipAddPathArc(path, l, t, 0, 0, 180, 90);
        GdipAddPathArc(path, r, t, 0, 0, 270, 90);
        GdipAddPathArc(path, r, b, 0, 0, 0, 90);
        GdipAddPathArc(path, l, b, 0, 0, 90, 90);
    }
    GdipClosePathFigure(path);
    GdipCreateRegionPath(path, &region);
    GdipDeletePath(path);
    return region;
}

/* The only objects made here are CreateRoundRectRgn's regions. */
int DeleteObject(void *obj)
{
    return obj != 0 && GdipDeleteRegion(obj) == 0;
}

intptr_t SendMessage(void *hwnd, int msg, intptr_t wParam, intptr_t lParam)
{
    (void)hwnd; (void)msg; (void)wParam; (void)lParam;
    return 0;
}

int ReleaseCapture(void)
{
    return 1;
}

int AnimateWindow(void *hwnd, int time, int flags)
{
    (void)hwnd; (void)time; (void)flags;
    return 1;
}

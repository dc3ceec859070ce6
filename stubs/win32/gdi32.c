/* Stand-in for the Windows gdi32.dll (outside code), built by win32.proj into bin/libgdi32.so: the device
   context functions the report viewer (001 TalmeLio) declares, plus the few other parts call.
   Under Mono a device context handle (Graphics.GetHdc) is the libgdiplus Graphics object itself, so the
   functions here answer from that object: its resolution (libgdiplus) and the size of the surface it
   draws on (cairo: a bitmap, an X11 window or the PostScript page of a print job).
   A printer DC (CreateDCA) is a libgdiplus Graphics on a bitmap of the printer's page at 300 dpi, so
   Graphics.FromHdc works on it as on Windows.
   The viewport origins set on a DC are kept here; the report formatter stand-in (stubs/ReportFormatter)
   asks for them, and for the full handle behind the 32-bit value it was given, through
   GdiStandInResolveDC. */
#include <dlfcn.h>
#include <errno.h>
#include <stdint.h>
#include <string.h>
#include <sys/stat.h>

typedef int32_t BOOL;
typedef struct { int32_t left, top, right, bottom; } RECT;
typedef struct { int32_t x, y; } POINT;

/* ---- libgdiplus and cairo, loaded from the process (Mono has loaded them for System.Drawing) ---- */
static int (*pGdipReleaseDC)(void *, void *);
static int (*pGdipGetDC)(void *, void **);
static int (*pGdipGetDpiX)(void *, float *);
static int (*pGdipGetDpiY)(void *, float *);
static int (*pGdipCreateBitmapFromScan0)(int, int, int, int, void *, void **);
static int (*pGdipBitmapSetResolution)(void *, float, float);
static int (*pGdipGetImageGraphicsContext)(void *, void **);
static int (*pGdipDeleteGraphics)(void *);
static int (*pGdipDisposeImage)(void *);
static int (*pCairoStatus)(void *);
static void *(*pCairoGetTarget)(void *);
static int (*pCairoSurfaceGetType)(void *);
static void (*pCairoSave)(void *), (*pCairoRestore)(void *), (*pCairoIdentity)(void *), (*pCairoResetClip)(void *);
static void (*pCairoClipExtents)(void *, double *, double *, double *, double *);
static void *(*pCairoXlibGetScreen)(void *);
static int (*pXWidthMMOfScreen)(void *), (*pXHeightMMOfScreen)(void *);
static int (*pXWidthOfScreen)(void *), (*pXHeightOfScreen)(void *);

static int load(void)
{
    static int done, ok;
    if (done) return ok;
    done = 1;
    void *g = dlopen("libgdiplus.so.0", RTLD_NOW);
    if (!g) g = dlopen("libgdiplus.so", RTLD_NOW);
    void *c = dlopen("libcairo.so.2", RTLD_NOW);
    void *x = dlopen("libX11.so.6", RTLD_NOW);
    if (!g || !c) return 0;
    pGdipReleaseDC = dlsym(g, "GdipReleaseDC");
    pGdipGetDC = dlsym(g, "GdipGetDC");
    pGdipGetDpiX = dlsym(g, "GdipGetDpiX");
    pGdipGetDpiY = dlsym(g, "GdipGetDpiY");
    pGdipCreateBitmapFromScan0 = dlsym(g, "GdipCreateBitmapFromScan0");
    pGdipBitmapSetResolution = dlsym(g, "GdipBitmapSetResolution");
    pGdipGetImageGraphicsContext = dlsym(g, "GdipGetImageGraphicsContext");
    pGdipDeleteGraphics = dlsym(g, "GdipDeleteGraphics");
    pGdipDisposeImage = dlsym(g, "GdipDisposeImage");
    pCairoStatus = dlsym(c, "cairo_status");
    pCairoGetTarget = dlsym(c, "cairo_get_target");
    pCairoSurfaceGetType = dlsym(c, "cairo_surface_get_type");
    pCairoSave = dlsym(c, "cairo_save");
    pCairoRestore = dlsym(c, "cairo_restore");
    pCairoIdentity = dlsym(c, "cairo_identity_matrix");
    pCairoResetClip = dlsym(c, "cairo_reset_clip");
    pCairoClipExtents = dlsym(c, "cairo_clip_extents");
    pCairoXlibGetScreen = dlsym(c, "cairo_xlib_surface_get_screen");
    if (x) {
        pXWidthMMOfScreen = dlsym(x, "XWidthMMOfScreen");
        pXHeightMMOfScreen = dlsym(x, "XHeightMMOfScreen");
        pXWidthOfScreen = dlsym(x, "XWidthOfScreen");
        pXHeightOfScreen = dlsym(x, "XHeightOfScreen");
    }
    ok = pGdipReleaseDC && pGdipGetDC && pGdipGetDpiX && pGdipGetDpiY && pCairoStatus && pCairoGetTarget &&
         pCairoSurfaceGetType && pCairoSave && pCairoRestore && pCairoIdentity && pCairoResetClip && pCairoClipExtents;
    return ok;
}

/* ---- the DCs this stand-in knows: printer DCs it made, and DCs whose viewport origin was set ---- */
#define MAX_DCS 64
typedef struct {
    void *hdc;
    int used, printer;
    POINT viewport, window;
    void *bitmap;            /* printer DC: the page bitmap the Graphics draws on */
    unsigned long stamp;
} DC;
static DC dcs[MAX_DCS];
static unsigned long clock_;

static DC *find_dc(void *hdc)
{
    for (int i = 0; i < MAX_DCS; i++)
        if (dcs[i].used && dcs[i].hdc == hdc) return &dcs[i];
    return 0;
}

static DC *add_dc(void *hdc)
{
    DC *d = find_dc(hdc);
    if (!d) {
        int oldest = 0;
        for (int i = 0; i < MAX_DCS; i++) {
            if (!dcs[i].used) { oldest = i; break; }
            if (!dcs[i].printer && dcs[i].stamp < dcs[oldest].stamp) oldest = i;
        }
        d = &dcs[oldest];
        memset(d, 0, sizeof *d);
        d->hdc = hdc;
        d->used = 1;
    }
    d->stamp = ++clock_;
    return d;
}

/* The facts of a DC, read from its libgdiplus Graphics. The caller of GetHdc holds the Graphics busy,
   so it is released for the reading and taken again after. */
typedef struct { float dpix, dpiy; double width, height; int type; void *surface; } Facts;

static int facts(void *hdc, Facts *f)
{
    if (!hdc || !load()) return 0;
    int released = pGdipReleaseDC(hdc, hdc) == 0;
    int ok = pGdipGetDpiX(hdc, &f->dpix) == 0 && pGdipGetDpiY(hdc, &f->dpiy) == 0;
    if (ok) {
        /* libgdiplus keeps its cairo context right after the back-end field. */
        void *ct = *(void **)((char *)hdc + sizeof(void *));
        ok = ct && pCairoStatus(ct) == 0;
        if (ok) {
            double x1, y1, x2, y2;
            f->surface = pCairoGetTarget(ct);
            f->type = pCairoSurfaceGetType(f->surface);
            pCairoSave(ct);
            pCairoIdentity(ct);
            pCairoResetClip(ct);
            pCairoClipExtents(ct, &x1, &y1, &x2, &y2);
            pCairoRestore(ct);
            f->width = x2 - x1;
            f->height = y2 - y1;
            if (f->type == 2) {            /* a PostScript page is measured in points */
                f->width = f->width * f->dpix / 72.0;
                f->height = f->height * f->dpiy / 72.0;
            }
        }
    }
    if (released) {
        void *again;
        pGdipGetDC(hdc, &again);
    }
    return ok;
}

/* ---- the gdi32 functions ---- */

enum { HORZSIZE = 4, VERTSIZE = 6, HORZRES = 8, VERTRES = 10, BITSPIXEL = 12, TECHNOLOGY = 2, LOGPIXELSX = 88,
       LOGPIXELSY = 90, PHYSICALWIDTH = 110, PHYSICALHEIGHT = 111, PHYSICALOFFSETX = 112, PHYSICALOFFSETY = 113 };

int GetDeviceCaps(void *hdc, int index)
{
    Facts f;
    if (!facts(hdc, &f)) return 0;
    int xlib = f.type == 3 && pCairoXlibGetScreen;
    void *screen = xlib ? pCairoXlibGetScreen(f.surface) : 0;
    switch (index) {
    case TECHNOLOGY: return f.type == 2 || (find_dc(hdc) && find_dc(hdc)->printer) ? 2 : 1; /* DT_RASPRINTER, DT_RASDISPLAY */
    case BITSPIXEL: return 32;
    case LOGPIXELSX: return (int)(f.dpix + 0.5f);
    case LOGPIXELSY: return (int)(f.dpiy + 0.5f);
    case HORZRES: case PHYSICALWIDTH:
        if (screen && pXWidthOfScreen && index == HORZRES) return pXWidthOfScreen(screen);
        return (int)(f.width + 0.5);
    case VERTRES: case PHYSICALHEIGHT:
        if (screen && pXHeightOfScreen && index == VERTRES) return pXHeightOfScreen(screen);
        return (int)(f.height + 0.5);
    case PHYSICALOFFSETX: case PHYSICALOFFSETY: return 0;   /* no unprintable edge */
    case HORZSIZE:
        if (screen && pXWidthMMOfScreen) return pXWidthMMOfScreen(screen);
        return (int)(f.width * 25.4 / f.dpix + 0.5);
    case VERTSIZE:
        if (screen && pXHeightMMOfScreen) return pXHeightMMOfScreen(screen);
        return (int)(f.height * 25.4 / f.dpiy + 0.5);
    }
    return 0;
}

/* The whole surface is the clip box (in logical units: less the viewport origin). */
int GetClipBox(void *hdc, RECT *rc)
{
    Facts f;
    if (!rc || !facts(hdc, &f)) return 0;                        /* ERROR */
    DC *d = find_dc(hdc);
    int ox = d ? d->viewport.x - d->window.x : 0, oy = d ? d->viewport.y - d->window.y : 0;
    rc->left = -ox;
    rc->top = -oy;
    rc->right = (int)(f.width + 0.5) - ox;
    rc->bottom = (int)(f.height + 0.5) - oy;
    return 2;                                                     /* SIMPLEREGION */
}

BOOL SetViewportOrgEx(void *hdc, int x, int y, POINT *old)
{
    if (!hdc) return 0;
    DC *d = add_dc(hdc);
    if (old) *old = d->viewport;
    d->viewport.x = x;
    d->viewport.y = y;
    return 1;
}

BOOL SetWindowOrgEx(void *hdc, int x, int y, POINT *old)
{
    if (!hdc) return 0;
    DC *d = add_dc(hdc);
    if (old) *old = d->window;
    d->window.x = x;
    d->window.y = y;
    return 1;
}

/* DEVMODEA: dmFields at 40, dmOrientation at 44, dmPaperSize at 46. */
static void page_inches(const uint8_t *devmode, double *w, double *h)
{
    int paper = 1, orientation = 1;
    if (devmode) {
        uint32_t fields;
        memcpy(&fields, devmode + 40, 4);
        if (fields & 1) orientation = devmode[44] | devmode[45] << 8;
        if (fields & 2) paper = devmode[46] | devmode[47] << 8;
    }
    switch (paper) {
    case 4: *w = 17; *h = 11; break;           /* ledger */
    case 5: *w = 8.5; *h = 14; break;          /* legal */
    case 9: *w = 8.27; *h = 11.69; break;      /* A4 */
    case 39: *w = 14.875; *h = 11; break;      /* US standard fanfold */
    default: *w = 8.5; *h = 11; break;         /* letter */
    }
    if (orientation == 2) { double t = *w; *w = *h; *h = t; }
}

/* A printer is one the print system (CUPS) knows; without CUPS every name is taken. */
static int printer_exists(const char *name)
{
    void *cups = dlopen("libcups.so.2", RTLD_NOW);
    if (!cups) return 1;
    void *(*getNamedDest)(void *, const char *, const char *) = dlsym(cups, "cupsGetNamedDest");
    void (*freeDests)(int, void *) = dlsym(cups, "cupsFreeDests");
    if (!getNamedDest || !freeDests) return 1;
    void *dest = getNamedDest(0, name, 0);
    if (dest) freeDests(1, dest);
    return dest != 0;
}

void *CreateDCA(const char *driver, const char *device, const char *output, const uint8_t *devmode)
{
    if (!device || !*device || !load() || !pGdipCreateBitmapFromScan0) { errno = 1801; return 0; }
    if (!printer_exists(device)) { errno = 1801; return 0; }      /* ERROR_INVALID_PRINTER_NAME */
    const float dpi = 300;
    double w, h;
    page_inches(devmode, &w, &h);
    void *bitmap = 0, *graphics = 0;
    if (pGdipCreateBitmapFromScan0((int)(w * dpi), (int)(h * dpi), 0, 0x26200A /* 32bppARGB */, 0, &bitmap) != 0)
        return 0;
    pGdipBitmapSetResolution(bitmap, dpi, dpi);
    if (pGdipGetImageGraphicsContext(bitmap, &graphics) != 0) { pGdipDisposeImage(bitmap); return 0; }
    DC *d = add_dc(graphics);
    d->printer = 1;
    d->bitmap = bitmap;
    return graphics;
}

/* The DEVMODE's orientation and paper are not applied to the page bitmap: nothing is drawn on it. */
void *ResetDCA(void *hdc, const uint8_t *devmode)
{
    return hdc;
}

BOOL DeleteDC(void *hdc)
{
    DC *d = find_dc(hdc);
    if (d) {
        if (d->printer) {
            pGdipDeleteGraphics(d->hdc);
            pGdipDisposeImage(d->bitmap);
        }
        d->used = 0;
    }
    return 1;
}

/* No GDI objects are made here, so there is nothing to free. */
BOOL DeleteObject(void *hObject) { return 1; }

/* Fonts are installed for the session through fontconfig, not added per process. */
int AddFontResourceA(const char *file)
{
    struct stat st;
    return file && stat(file, &st) == 0 ? 1 : 0;
}
BOOL RemoveFontResourceA(const char *file) { return 1; }

/* For the report formatter stand-in: the DC whose handle ends in the 32 bits it was given (the viewer
   passes hdc.ToInt32), with its viewport origin. 0 when no DC of that value is known. */
void *GdiStandInResolveDC(int32_t low, int32_t *originX, int32_t *originY)
{
    DC *best = 0;
    for (int i = 0; i < MAX_DCS; i++)
        if (dcs[i].used && (uint32_t)(uintptr_t)dcs[i].hdc == (uint32_t)low && (!best || dcs[i].stamp > best->stamp))
            best = &dcs[i];
    if (!best) return 0;
    if (originX) *originX = best->viewport.x - best->window.x;
    if (originY) *originY = best->viewport.y - best->window.y;
    return best->hdc;
}

/*
 * Stand-in for the Windows graphics DLLs user32.dll and gdi32.dll, for cFullScreenAPI under Mono
 * on X11. It is not the Windows API: it holds only the members that cGDI, cPOLY, cFont and cWinAuf
 * call, and hands their drawing on to the X server through Xlib, with the GDI rules the library
 * relies on. Handles are small table numbers, so they fit the 32-bit handles cWinAuf declares, and
 * are read as 32-bit values. A window handle is an X window id, 0 the root window (the screen).
 * The display mode is kept here as a device would keep it; the X screen itself keeps its size.
 */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <X11/keysym.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

enum { FREE, DC, BITMAP, PEN, BRUSH };
enum { OPAQUE = 2, STOCK = 0x40000000, NULL_BRUSH = 5, WHITE_PEN = 6, NULL_PEN = 8 };
enum { SRCCOPY = 0xCC0020, SRCAND = 0x8800C6, SRCINVERT = 0x660046 };
#define CLR_INVALID 0xFFFFFFFF

typedef struct { int x, y; } POINT;

/* A DC's pen or brush: the handle selected, its colour, and whether it draws nothing. */
typedef struct { intptr_t handle; int color, null; } TOOL;

typedef struct {
    int kind;
    /* DC: the drawable it draws on (None for a memory DC with no bitmap), its pen and brush. */
    Drawable drawable;
    int window;
    GC gc;
    intptr_t bitmap;
    TOOL pen, brush;
    int text_color, bk_color, bk_mode, x, y;
    /* BITMAP */
    Pixmap pixmap;
    /* PEN, BRUSH */
    int color;
} Obj;

static Display *dpy;
static XFontStruct *font;
static XErrorHandler previous_handler;
static Obj *objs;
static int nobjs;
/* Windows lets a process hold 10000 GDI objects at a time; creating one more fails. */
enum { QUOTA = 10000 };
static int nlive;

static int on_x_error(Display *d, XErrorEvent *e)
{
    /* Errors on this connection (a window that is not shown, a point outside a bitmap) are the
       call's failure, which the call reports itself; they must not end the program. */
    if (d == dpy || previous_handler == NULL)
        return 0;
    return previous_handler(d, e);
}

/* Opens the connection once; the error handler is put back in front of one that the program
   (Mono's Windows Forms) installed since, which still gets the errors of its own connection. */
static int open_display(void)
{
    XErrorHandler handler;
    if (dpy == NULL && (dpy = XOpenDisplay(NULL)) == NULL)
        return 0;
    handler = XSetErrorHandler(on_x_error);
    if (handler != on_x_error)
        previous_handler = handler;
    return 1;
}

static unsigned long to_pixel(int colorref)
{
    return ((colorref & 0xFF) << 16) | (colorref & 0xFF00) | ((colorref >> 16) & 0xFF);
}

static int to_colorref(unsigned long pixel)
{
    return ((pixel & 0xFF) << 16) | (pixel & 0xFF00) | ((pixel >> 16) & 0xFF);
}

static intptr_t new_obj(int kind)
{
    int i;
    if (nlive == QUOTA)
        return 0;
    for (i = 0; i < nobjs && objs[i].kind != FREE; i++)
        ;
    if (i == nobjs) {
        objs = realloc(objs, (nobjs + 64) * sizeof(Obj));
        memset(objs + nobjs, 0, 64 * sizeof(Obj));
        nobjs += 64;
    }
    memset(&objs[i], 0, sizeof(Obj));
    objs[i].kind = kind;
    nlive++;
    return i + 1;
}

static void free_obj(Obj *o)
{
    o->kind = FREE;
    nlive--;
}

static Obj *get(int handle, int kind)
{
    unsigned i = (unsigned)handle - 1;
    return (handle > 0 && i < (unsigned)nobjs && objs[i].kind == kind) ? &objs[i] : NULL;
}

/* Stock objects: brushes 0 white to 4 black and 5 null, pens 6 white, 7 black and 8 null. */
static int stock_color(int n)
{
    static const int gray[] = { 0xFFFFFF, 0xC0C0C0, 0x808080, 0x404040, 0, 0, 0xFFFFFF, 0, 0 };
    return gray[n];
}

static intptr_t new_dc(Drawable drawable, int window)
{
    XGCValues v;
    intptr_t h = new_obj(DC);
    Obj *d = get(h, DC);
    if (d == NULL)
        return 0;
    d->drawable = drawable;
    d->window = window;
    /* A screen DC draws over and reads the windows on it; LineTo leaves out its end point. */
    v.subwindow_mode = IncludeInferiors;
    v.cap_style = CapNotLast;
    v.graphics_exposures = False;
    d->gc = XCreateGC(dpy, window ? drawable : DefaultRootWindow(dpy),
                      GCSubwindowMode | GCCapStyle | GCGraphicsExposures, &v);
    d->pen.handle = STOCK + 7;
    d->brush.handle = STOCK + 0;
    d->brush.color = d->bk_color = 0xFFFFFF;
    d->bk_mode = OPAQUE;
    return h;
}

static void free_dc(Obj *d)
{
    XFreeGC(dpy, d->gc);
    free_obj(d);
}

/* The DC to draw on, or NULL when the handle is no DC or the DC has nothing to draw on. */
static Obj *target(int hdc)
{
    Obj *d = get(hdc, DC);
    return (d != NULL && d->drawable != None) ? d : NULL;
}

static void use(Obj *d, int colorref, int function)
{
    XSetForeground(dpy, d->gc, to_pixel(colorref));
    XSetFunction(dpy, d->gc, function);
}

static int done(Obj *d)
{
    XSetFunction(dpy, d->gc, GXcopy);
    if (d->window)
        XFlush(dpy);
    return 1;
}

/* ---------------------------------------------------------------- user32 */

intptr_t GetDC(int hwnd)
{
    if (!open_display())
        return 0;
    return new_dc(hwnd ? (Drawable)(unsigned)hwnd : DefaultRootWindow(dpy), 1);
}

int ReleaseDC(int hwnd, int hdc)
{
    Obj *d = get(hdc, DC);
    if (d == NULL || !d->window)
        return 0;
    free_dc(d);
    XFlush(dpy);
    return 1;
}

/* The display mode: cWinAuf's DEVMODE, laid out as that structure lays it out. */
typedef struct {
    char dmDeviceName[32];
    short dmSpecVersion, dmDriverVersion, dmSize, dmDriverExtra;
    int dmFields;
    short dmOrientation, dmPaperSize, dmPaperLength, dmPaperWidth, dmScale, dmCopies;
    short dmDefaultSource, dmPrintQuality, dmColor, dmDuplex, dmYResolution, dmTTOption, dmCollate;
    char dmFormName[32];
    short dmUnusedPadding, dmBitsPerPel;
    int dmPelsWidth, dmPelsHeight, dmDisplayFlags, dmDisplayFrequency;
} DEVMODE;

enum { DM_BITSPERPEL = 0x40000, DM_PELSWIDTH = 0x80000, DM_PELSHEIGHT = 0x100000,
       DM_DISPLAYFREQUENCY = 0x400000, CDS_TEST = 4, DISP_CHANGE_BADMODE = -2 };

static DEVMODE mode;

static int read_mode(void)
{
    if (mode.dmSize == 0) {
        if (!open_display())
            return 0;
        strcpy(mode.dmDeviceName, "DISPLAY");
        mode.dmSize = sizeof(DEVMODE);
        mode.dmFields = DM_BITSPERPEL | DM_PELSWIDTH | DM_PELSHEIGHT | DM_DISPLAYFREQUENCY;
        mode.dmBitsPerPel = DefaultDepth(dpy, DefaultScreen(dpy));
        mode.dmPelsWidth = DisplayWidth(dpy, DefaultScreen(dpy));
        mode.dmPelsHeight = DisplayHeight(dpy, DefaultScreen(dpy));
        mode.dmDisplayFrequency = 60;
    }
    return 1;
}

int EnumDisplaySettingsA(int device_name, int mode_num, DEVMODE *dm)
{
    /* dmSize must give the size of the structure handed in, as the API asks. */
    if (mode_num != -1 || dm->dmSize < (short)sizeof(DEVMODE) || !read_mode())
        return 0;
    *dm = mode;
    return 1;
}

/* A mode is good when its size fits the X screen, its depth is 8, 16, 24 or 32 bits and its
   refresh rate 60 Hz; only the fields that dmFields names are read. */
int ChangeDisplaySettingsA(DEVMODE *dm, int flags)
{
    int f = dm->dmFields, bits = dm->dmBitsPerPel;
    if (!read_mode())
        return DISP_CHANGE_BADMODE;
    if (((f & DM_PELSWIDTH) && (dm->dmPelsWidth < 1 || dm->dmPelsWidth > DisplayWidth(dpy, DefaultScreen(dpy))))
        || ((f & DM_PELSHEIGHT) && (dm->dmPelsHeight < 1 || dm->dmPelsHeight > DisplayHeight(dpy, DefaultScreen(dpy))))
        || ((f & DM_BITSPERPEL) && bits != 8 && bits != 16 && bits != 24 && bits != 32)
        || ((f & DM_DISPLAYFREQUENCY) && dm->dmDisplayFrequency != 60))
        return DISP_CHANGE_BADMODE;
    if (flags & CDS_TEST)
        return 0;
    if (f & DM_PELSWIDTH)
        mode.dmPelsWidth = dm->dmPelsWidth;
    if (f & DM_PELSHEIGHT)
        mode.dmPelsHeight = dm->dmPelsHeight;
    if (f & DM_BITSPERPEL)
        mode.dmBitsPerPel = bits;
    return 0;
}

int ShowCursor(int show)
{
    static int counter;
    return show ? ++counter : --counter;
}

int SetWindowPos(int hwnd, int insert_after, int x, int y, int cx, int cy, int flags)
{
    return 1;
}

static KeySym vk_keysym(int vk, int right)
{
    if (vk >= 'A' && vk <= 'Z')
        return XK_a + vk - 'A';
    if (vk >= '0' && vk <= '9')
        return XK_0 + vk - '0';
    switch (vk) {
    case 0x0D: return XK_Return;
    case 0x10: return right ? XK_Shift_R : XK_Shift_L;
    case 0x11: return right ? XK_Control_R : XK_Control_L;
    case 0x1B: return XK_Escape;
    case 0x20: return XK_space;
    case 0x25: return XK_Left;
    case 0x26: return XK_Up;
    case 0x27: return XK_Right;
    case 0x28: return XK_Down;
    }
    return NoSymbol;
}

short GetAsyncKeyState(int vk)
{
    char keys[32];
    int right;
    if (!open_display())
        return 0;
    XQueryKeymap(dpy, keys);
    for (right = 0; right < 2; right++) {
        KeySym sym = vk_keysym(vk, right);
        KeyCode code = sym == NoSymbol ? 0 : XKeysymToKeycode(dpy, sym);
        if (code != 0 && (keys[code / 8] & (1 << (code % 8))))
            return (short)0x8000;
    }
    return 0;
}

/* ---------------------------------------------------------------- gdi32: objects */

int GetDeviceCaps(int hdc, int index)
{
    if (get(hdc, DC) == NULL)
        return 0;
    if (index == 12)
        return DefaultDepth(dpy, DefaultScreen(dpy));
    return index == 14 ? 1 : 0;
}

intptr_t CreateCompatibleDC(int hdc)
{
    if (!open_display())
        return 0;
    return new_dc(None, 0);
}

int DeleteDC(int hdc)
{
    Obj *d = get(hdc, DC);
    if (d == NULL || d->window)
        return 0;
    free_dc(d);
    return 1;
}

intptr_t CreateCompatibleBitmap(int hdc, int width, int height)
{
    GC gc;
    intptr_t h;
    Window root;
    if (get(hdc, DC) == NULL || width < 1 || height < 1)
        return 0;
    root = DefaultRootWindow(dpy);
    if ((h = new_obj(BITMAP)) == 0)
        return 0;
    get(h, BITMAP)->pixmap = XCreatePixmap(dpy, root, width, height, DefaultDepth(dpy, DefaultScreen(dpy)));
    gc = XCreateGC(dpy, root, 0, NULL);
    XSetForeground(dpy, gc, 0);
    XFillRectangle(dpy, get(h, BITMAP)->pixmap, gc, 0, 0, width, height);
    XFreeGC(dpy, gc);
    return h;
}

intptr_t CreatePen(int style, int width, int color)
{
    intptr_t h;
    if (!open_display())
        return 0;
    if ((h = new_obj(PEN)) != 0)
        get(h, PEN)->color = color;
    return h;
}

intptr_t CreateSolidBrush(int color)
{
    intptr_t h;
    if (!open_display())
        return 0;
    if ((h = new_obj(BRUSH)) != 0)
        get(h, BRUSH)->color = color;
    return h;
}

intptr_t GetStockObject(int index)
{
    return (index >= 0 && index <= NULL_PEN) ? STOCK + index : 0;
}

/* Makes the DC draw on a bitmap, or with a pen or brush; returns the handle it replaced. */
int SelectObject(int hdc, int object)
{
    Obj *d = get(hdc, DC), *o;
    TOOL tool = { object, 0, 0 }, *slot;
    intptr_t old;
    if (d == NULL)
        return 0;
    if (object >= STOCK && object <= STOCK + NULL_PEN) {
        int n = object - STOCK;
        slot = n < WHITE_PEN ? &d->brush : &d->pen;
        tool.color = stock_color(n);
        tool.null = n == NULL_BRUSH || n == NULL_PEN;
    } else if ((o = get(object, BITMAP)) != NULL && !d->window) {
        old = d->bitmap;
        d->bitmap = object;
        d->drawable = o->pixmap;
        return old;
    } else if ((o = get(object, PEN)) != NULL || (o = get(object, BRUSH)) != NULL) {
        slot = o->kind == PEN ? &d->pen : &d->brush;
        tool.color = o->color;
    } else
        return 0;
    old = slot->handle;
    *slot = tool;
    return old;
}

/* As in Windows, an object that a DC still holds is not deleted, and the call fails. */
int DeleteObject(int object)
{
    Obj *o;
    int i;
    if (object >= STOCK && object <= STOCK + NULL_PEN)
        return 1;
    for (i = 0; i < nobjs; i++)
        if (objs[i].kind == DC && (objs[i].bitmap == object || objs[i].pen.handle == object
                                   || objs[i].brush.handle == object))
            return 0;
    if ((o = get(object, BITMAP)) != NULL)
        XFreePixmap(dpy, o->pixmap);
    else if ((o = get(object, PEN)) == NULL && (o = get(object, BRUSH)) == NULL)
        return 0;
    free_obj(o);
    return 1;
}

/* ---------------------------------------------------------------- gdi32: drawing */

int GetPixel(int hdc, int x, int y)
{
    Obj *d = target(hdc);
    XImage *img;
    int color;
    if (d == NULL)
        return CLR_INVALID;
    img = XGetImage(dpy, d->drawable, x, y, 1, 1, AllPlanes, ZPixmap);
    if (img == NULL)
        return CLR_INVALID;
    color = to_colorref(XGetPixel(img, 0, 0));
    XDestroyImage(img);
    return color;
}

int SetPixel(int hdc, int x, int y, int color)
{
    Obj *d = target(hdc);
    if (d == NULL)
        return CLR_INVALID;
    use(d, color, GXcopy);
    XDrawPoint(dpy, d->drawable, d->gc, x, y);
    done(d);
    return color;
}

int SetTextColor(int hdc, int color)
{
    Obj *d = get(hdc, DC);
    int old;
    if (d == NULL)
        return CLR_INVALID;
    old = d->text_color;
    d->text_color = color;
    return old;
}

int SetBkColor(int hdc, int color)
{
    Obj *d = get(hdc, DC);
    int old;
    if (d == NULL)
        return CLR_INVALID;
    old = d->bk_color;
    d->bk_color = color;
    return old;
}

int SetBkMode(int hdc, int bk_mode)
{
    Obj *d = get(hdc, DC);
    int old;
    if (d == NULL)
        return 0;
    old = d->bk_mode;
    d->bk_mode = bk_mode;
    return old;
}

/* y is the top of the text; an opaque DC fills behind the text with the background colour. */
int TextOutA(int hdc, int x, int y, const char *text, int count)
{
    Obj *d = target(hdc);
    if (d == NULL || (font == NULL && (font = XLoadQueryFont(dpy, "fixed")) == NULL))
        return 0;
    XSetFont(dpy, d->gc, font->fid);
    use(d, d->text_color, GXcopy);
    if (d->bk_mode == OPAQUE) {
        XSetBackground(dpy, d->gc, to_pixel(d->bk_color));
        XDrawImageString(dpy, d->drawable, d->gc, x, y + font->ascent, text, count);
    } else
        XDrawString(dpy, d->drawable, d->gc, x, y + font->ascent, text, count);
    return done(d);
}

/* Rectangle and Ellipse fill with the brush and outline with the pen, both leaving out the
   right and bottom edge. */
static int shape(int hdc, int x1, int y1, int x2, int y2, int ellipse)
{
    Obj *d = target(hdc);
    int x = x1 < x2 ? x1 : x2, y = y1 < y2 ? y1 : y2, w = abs(x2 - x1), h = abs(y2 - y1);
    if (d == NULL)
        return 0;
    if (!d->brush.null && w > 0 && h > 0) {
        use(d, d->brush.color, GXcopy);
        if (ellipse)
            XFillArc(dpy, d->drawable, d->gc, x, y, w, h, 0, 360 * 64);
        else
            XFillRectangle(dpy, d->drawable, d->gc, x, y, w, h);
    }
    if (!d->pen.null && w > 0 && h > 0) {
        use(d, d->pen.color, GXcopy);
        if (ellipse)
            XDrawArc(dpy, d->drawable, d->gc, x, y, w - 1, h - 1, 0, 360 * 64);
        else
            XDrawRectangle(dpy, d->drawable, d->gc, x, y, w - 1, h - 1);
    }
    return done(d);
}

int Rectangle(int hdc, int x1, int y1, int x2, int y2)
{
    return shape(hdc, x1, y1, x2, y2, 0);
}

int Ellipse(int hdc, int x1, int y1, int x2, int y2)
{
    return shape(hdc, x1, y1, x2, y2, 1);
}

int MoveToEx(int hdc, int x, int y, POINT previous)
{
    Obj *d = get(hdc, DC);
    if (d == NULL)
        return 0;
    d->x = x;
    d->y = y;
    return 1;
}

int LineTo(int hdc, int x, int y)
{
    Obj *d = target(hdc);
    if (d == NULL)
        return 0;
    if (!d->pen.null) {
        use(d, d->pen.color, GXcopy);
        XDrawLine(dpy, d->drawable, d->gc, d->x, d->y, x, y);
    }
    d->x = x;
    d->y = y;
    return done(d);
}

/* Fills the closed figure with the brush (alternate filling) and outlines it with the pen. */
int Polygon(int hdc, const POINT *points, int count)
{
    Obj *d = target(hdc);
    XPoint *p;
    int i;
    if (d == NULL || count < 2)
        return 0;
    p = malloc((count + 1) * sizeof(XPoint));
    for (i = 0; i <= count; i++) {
        p[i].x = points[i % count].x;
        p[i].y = points[i % count].y;
    }
    if (!d->brush.null) {
        use(d, d->brush.color, GXcopy);
        XFillPolygon(dpy, d->drawable, d->gc, p, count, Complex, CoordModeOrigin);
    }
    if (!d->pen.null) {
        use(d, d->pen.color, GXcopy);
        XDrawLines(dpy, d->drawable, d->gc, p, count + 1, CoordModeOrigin);
    }
    free(p);
    return done(d);
}

/* SRCCOPY, SRCAND and SRCINVERT as the X functions copy, and, xor; 0 for any other. */
static int x_function(int rop)
{
    return rop == SRCCOPY ? GXcopy : rop == SRCAND ? GXand : rop == SRCINVERT ? GXxor : -1;
}

int BitBlt(int hdc_dest, int x, int y, int width, int height, int hdc_src, int x_src, int y_src, int rop)
{
    Obj *d = target(hdc_dest), *s = target(hdc_src);
    int function = x_function(rop);
    if (d == NULL || s == NULL || function < 0)
        return 0;
    XSetFunction(dpy, d->gc, function);
    XCopyArea(dpy, s->drawable, d->drawable, d->gc, x_src, y_src, width, height, x, y);
    return done(d);
}

/* Scales to the nearest pixel and applies the raster operation as BitBlt does. */
int StretchBlt(int hdc_dest, int x, int y, int width, int height, int hdc_src, int x_src, int y_src,
               int width_src, int height_src, int rop)
{
    Obj *d = target(hdc_dest), *s = target(hdc_src);
    int function = x_function(rop), i, j;
    XImage *from, *to;
    if (d == NULL || s == NULL || function < 0 || width < 1 || height < 1 || width_src < 1 || height_src < 1)
        return 0;
    from = XGetImage(dpy, s->drawable, x_src, y_src, width_src, height_src, AllPlanes, ZPixmap);
    if (from == NULL)
        return 0;
    to = XCreateImage(dpy, DefaultVisual(dpy, DefaultScreen(dpy)), from->depth, ZPixmap, 0, NULL,
                      width, height, 32, 0);
    to->data = malloc(to->bytes_per_line * height);
    for (j = 0; j < height; j++)
        for (i = 0; i < width; i++)
            XPutPixel(to, i, j, XGetPixel(from, i * width_src / width, j * height_src / height));
    XSetFunction(dpy, d->gc, function);
    XPutImage(dpy, d->drawable, d->gc, to, 0, 0, x, y, width, height);
    XDestroyImage(from);
    XDestroyImage(to);
    return done(d);
}

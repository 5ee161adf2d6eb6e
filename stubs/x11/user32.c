/*
 * Stand-in for the Windows DLLs user32.dll and gdi32.dll, on X11 (Xlib, XTest) under Mono.
 * Only the functions the messenger and the launcher call are here; each works on the X display:
 * windows are Mono's X windows, messages reach a form as Mono's _SWF_PostMessageAtom client
 * message, WM_COPYDATA crosses processes as a property on the target's top-level window, hotkeys
 * are key grabs on the root window, and UpdateLayeredWindow paints the bitmap into the window.
 * Built as libuser32.so; each program's App.config maps user32.dll and gdi32.dll to it.
 */
#define _GNU_SOURCE
#include <X11/Xlib.h>
#include <X11/Xatom.h>
#include <X11/Xutil.h>
#include <X11/keysym.h>
#include <X11/extensions/XTest.h>
#include <X11/extensions/shape.h>
#include <dlfcn.h>
#include <poll.h>
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <sys/mman.h>
#include <unistd.h>

#define WM_GETTEXT 0x0D
#define WM_GETTEXTLENGTH 0x0E
#define WM_COPYDATA 0x4A
#define WM_HOTKEY 0x312

typedef int (*EnumProc)(intptr_t hwnd, int lParam);
typedef struct { int dwData; int cbData; const char *lpData; } SendCopyData;      /* sender's layout */
typedef struct { intptr_t dwData; int cbData; char *lpData; } RecvCopyData;        /* receiver's layout */

static __thread Display *tdpy; /* one connection for each calling thread, kept for its later calls */

static Display *dpy(void) {
    if (!tdpy) tdpy = XOpenDisplay(NULL);
    return tdpy;
}

static Window toplevel(Display *d, Window w) {
    Window root, parent, *kids;
    unsigned int n;
    while (XQueryTree(d, w, &root, &parent, &kids, &n)) {
        if (kids) XFree(kids);
        if (parent == root || parent == 0) return w;
        w = parent;
    }
    return w;
}

/* The title as UTF-8 (_NET_WM_NAME, else WM_NAME); the caller frees it. */
static char *title(Display *d, Window w) {
    Atom type;
    int format;
    unsigned long n, after;
    unsigned char *data = NULL;
    Atom names[2] = { XInternAtom(d, "_NET_WM_NAME", False), XA_WM_NAME };
    for (int i = 0; i < 2; i++) {
        if (XGetWindowProperty(d, w, names[i], 0, 4096, False, AnyPropertyType, &type, &format,
                               &n, &after, &data) == Success && data && format == 8) {
            char *s = strndup((char *)data, n);
            XFree(data);
            return s;
        }
        if (data) XFree(data);
        data = NULL;
    }
    return strdup("");
}

static int topwindows(Display *d, Window **kids) {
    Window root, parent;
    unsigned int n = 0;
    *kids = NULL;
    XQueryTree(d, DefaultRootWindow(d), &root, &parent, kids, &n);
    return (int)n;
}

static void post(Display *d, Window hwnd, long msg, long wParam, long lParam) {
    XEvent ev;
    memset(&ev, 0, sizeof ev);
    ev.xclient.type = ClientMessage;
    ev.xclient.window = hwnd;
    ev.xclient.message_type = XInternAtom(d, "_SWF_PostMessageAtom", False);
    ev.xclient.format = 32;
    ev.xclient.data.l[0] = (long)hwnd;
    ev.xclient.data.l[1] = msg;
    ev.xclient.data.l[2] = wParam;
    ev.xclient.data.l[3] = lParam;
    XSendEvent(d, hwnd, False, 0, &ev);
    XFlush(d);
}

intptr_t FindWindow(const char *cls, const char *name) {
    Display *d = dpy();
    Window *kids, found = 0;
    if (!d || !name) return 0;
    int n = topwindows(d, &kids);
    for (int i = 0; i < n && !found; i++) {
        char *t = title(d, kids[i]);
        if (strcmp(t, name) == 0) found = kids[i];
        free(t);
    }
    if (kids) XFree(kids);
    return (intptr_t)found;
}

int EnumWindows(EnumProc proc, int lParam) {
    Display *d = dpy();
    Window *kids;
    if (!d) return 0;
    int n = topwindows(d, &kids);
    for (int i = 0; i < n; i++)
        if (!proc((intptr_t)kids[i], lParam)) break;
    if (kids) XFree(kids);
    return 1;
}

/* WM_GETTEXTLENGTH and WM_GETTEXT on a window's title, in UTF-8 bytes. */
intptr_t SendMessageA(int hwnd, int msg, int wParam, char *lParam) {
    Display *d = dpy();
    intptr_t ret = 0;
    if (!d) return 0;
    char *t = title(d, (Window)(unsigned int)hwnd);
    if (msg == WM_GETTEXTLENGTH) {
        ret = (intptr_t)strlen(t);
    } else if (msg == WM_GETTEXT && lParam && wParam > 0) {
        ret = (intptr_t)strlen(t);
        if (ret > wParam - 1) ret = wParam - 1;
        memcpy(lParam, t, ret);
        lParam[ret] = 0;
    }
    free(t);
    return ret;
}

/* WM_COPYDATA: the text is set on the target window and waited for until the receiver takes it. */
intptr_t SendMessage(intptr_t hwnd, int msg, int wParam, SendCopyData *cds) {
    if (msg != WM_COPYDATA || !cds || !cds->lpData) return 0;
    Display *d = dpy();
    if (!d) return 0;
    Atom prop = XInternAtom(d, "_USER32_COPYDATA", False);
    XChangeProperty(d, (Window)hwnd, prop, XInternAtom(d, "UTF8_STRING", False), 8, PropModeReplace,
                    (const unsigned char *)cds->lpData, (int)strlen(cds->lpData));
    XSync(d, False);
    int taken = 0;
    for (int i = 0; i < 300 && !taken; i++) { /* at most 3 s */
        Atom type;
        int format;
        unsigned long n, after;
        unsigned char *data = NULL;
        XGetWindowProperty(d, (Window)hwnd, prop, 0, 0, False, AnyPropertyType, &type, &format, &n,
                           &after, &data);
        if (data) XFree(data);
        if (type == None) taken = 1;
        else usleep(10000);
    }
    return taken;
}

/* ---- hotkeys and the receiving side of WM_COPYDATA, one watcher thread per form ---- */

typedef struct Watch {
    struct Watch *next;
    Window hwnd, top;
    int id;
    unsigned int mods, vk, xmods;
    KeyCode code;
    Display *d;
    Window hidden[8];
    int hidden_count;
    volatile int stop;
    pthread_t thread;
} Watch;

static Watch *watches;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static int grab_failed;
static Display *grab_display;
static XErrorHandler previous;

static int on_error(Display *d, XErrorEvent *e) {
    if (d == grab_display) { grab_failed = 1; return 0; }
    return previous ? previous(d, e) : 0;
}

static KeySym keysym_of(unsigned int vk) {
    if (vk >= 'A' && vk <= 'Z') return XK_a + (vk - 'A');
    if (vk >= '0' && vk <= '9') return XK_0 + (vk - '0');
    if (vk >= 0x70 && vk <= 0x7B) return XK_F1 + (vk - 0x70);
    switch (vk) {
    case 0x20: return XK_space;
    case 0x0D: return XK_Return;
    case 0x09: return XK_Tab;
    case 0x1B: return XK_Escape;
    }
    return NoSymbol;
}

static void take_copydata(Watch *w) {
    static void *last;
    static size_t last_size;
    Atom type;
    int format;
    unsigned long n, after;
    unsigned char *data = NULL;
    Atom prop = XInternAtom(w->d, "_USER32_COPYDATA", False);
    if (XGetWindowProperty(w->d, w->top, prop, 0, 1 << 20, True, AnyPropertyType, &type, &format, &n,
                           &after, &data) != Success || !data)
        return;
    /* Mono carries only 32 bits of lParam across X, so the struct lives below 2 GB. */
    size_t size = sizeof(RecvCopyData) + n + 1;
    RecvCopyData *cds = mmap(NULL, size, PROT_READ | PROT_WRITE, MAP_PRIVATE | MAP_ANONYMOUS | MAP_32BIT, -1, 0);
    if (cds != MAP_FAILED) {
        cds->dwData = 0;
        cds->cbData = (int)n + 1;
        cds->lpData = (char *)(cds + 1);
        memcpy(cds->lpData, data, n);
        cds->lpData[n] = 0;
        if (last) munmap(last, last_size);
        last = cds;
        last_size = size;
        post(w->d, w->hwnd, WM_COPYDATA, 0, (long)(intptr_t)cds);
    }
    XFree(data);
}

/* When the window with the focus is hidden, Windows moves the focus and the window's control gets
 * WM_KILLFOCUS. With no window manager X leaves the focus at PointerRoot and Mono never hears of a
 * loss, so a hidden top-level window of this program is told it lost the focus to another window.
 * It is told a moment later, with the server grabbed, and only while it still exists unmapped. */
static void lose_focus(Watch *w) {
    Window fw, root = DefaultRootWindow(w->d), *kids;
    int revert, n, told = 0;
    XGrabServer(w->d);
    XGetInputFocus(w->d, &fw, &revert);
    n = topwindows(w->d, &kids);
    for (int h = 0; h < w->hidden_count && !told && (fw <= PointerRoot || fw == root); h++)
        for (int i = 0; i < n; i++) {
            XWindowAttributes a;
            if (kids[i] != w->hidden[h] || !XGetWindowAttributes(w->d, kids[i], &a) || a.map_state != IsUnmapped || a.override_redirect) continue;
            XEvent ev;
            memset(&ev, 0, sizeof ev);
            ev.xfocus.type = FocusOut;
            ev.xfocus.window = kids[i];
            ev.xfocus.mode = NotifyNormal;
            ev.xfocus.detail = NotifyNonlinear;
            XSendEvent(w->d, kids[i], False, FocusChangeMask, &ev);
            told = 1;
            break;
        }
    if (kids) XFree(kids);
    XUngrabServer(w->d);
    XFlush(w->d);
    w->hidden_count = 0;
}

/* While the hotkey's key is held, its grab brings every key event here, the modifiers' releases
 * among them. Windows takes only the hotkey's own key press, so each other key event goes on to
 * the window with the keyboard, so that its program sees the keys as they are. */
static void pass_key(Watch *w, XEvent *ev) {
    ev->xkey.window = ev->xkey.subwindow ? ev->xkey.subwindow : ev->xkey.root;
    ev->xkey.subwindow = None;
    XSendEvent(w->d, InputFocus, True, ev->type == KeyPress ? KeyPressMask : KeyReleaseMask, ev);
    XFlush(w->d);
}

static void *watch_loop(void *arg) {
    Watch *w = arg;
    struct pollfd pfd = { ConnectionNumber(w->d), POLLIN, 0 };
    Atom prop = XInternAtom(w->d, "_USER32_COPYDATA", False);
    XSelectInput(w->d, w->top, PropertyChangeMask);
    XSelectInput(w->d, DefaultRootWindow(w->d), SubstructureNotifyMask);
    take_copydata(w);
    XFlush(w->d);
    while (!w->stop) {
        while (XPending(w->d)) {
            XEvent ev;
            XNextEvent(w->d, &ev);
            if (ev.type == KeyPress && ev.xkey.keycode == w->code)
                post(w->d, w->hwnd, WM_HOTKEY, w->id, (long)((w->mods & 0xF) | (w->vk << 16)));
            else if (ev.type == KeyPress || ev.type == KeyRelease)
                pass_key(w, &ev);
            else if (ev.type == PropertyNotify && ev.xproperty.atom == prop && ev.xproperty.state == PropertyNewValue)
                take_copydata(w);
            else if (ev.type == UnmapNotify && w->hidden_count < 8 && (ev.xunmap.window & ~0x1FFFFFUL) == (w->hwnd & ~0x1FFFFFUL))
                w->hidden[w->hidden_count++] = ev.xunmap.window;
        }
        if (w->hidden_count) {
            usleep(50000);
            lose_focus(w);
        }
        poll(&pfd, 1, 100);
    }
    unsigned int extra[4] = { 0, LockMask, Mod2Mask, LockMask | Mod2Mask };
    for (int i = 0; i < 4; i++) XUngrabKey(w->d, w->code, w->xmods | extra[i], DefaultRootWindow(w->d));
    XCloseDisplay(w->d);
    return NULL;
}

int RegisterHotKey(intptr_t hwnd, int id, unsigned int mods, unsigned int vk) {
    Display *d = XOpenDisplay(NULL);
    if (!d) return 0;
    KeySym sym = keysym_of(vk);
    KeyCode code = sym == NoSymbol ? 0 : XKeysymToKeycode(d, sym);
    if (!code) { XCloseDisplay(d); return 0; }
    unsigned int xmods = (mods & 1 ? Mod1Mask : 0) | (mods & 2 ? ControlMask : 0) |
                         (mods & 4 ? ShiftMask : 0) | (mods & 8 ? Mod4Mask : 0);
    unsigned int extra[4] = { 0, LockMask, Mod2Mask, LockMask | Mod2Mask };

    pthread_mutex_lock(&lock);
    grab_failed = 0;
    grab_display = d;
    previous = XSetErrorHandler(on_error);
    for (int i = 0; i < 4; i++)
        XGrabKey(d, code, xmods | extra[i], DefaultRootWindow(d), True, GrabModeAsync, GrabModeAsync);
    XSync(d, False);
    XSetErrorHandler(previous);
    grab_display = NULL;
    int failed = grab_failed;
    pthread_mutex_unlock(&lock);
    if (failed) { XCloseDisplay(d); return 0; }

    Watch *w = calloc(1, sizeof *w);
    w->hwnd = (Window)hwnd;
    w->top = toplevel(d, (Window)hwnd);
    w->id = id;
    w->mods = mods;
    w->vk = vk;
    w->xmods = xmods;
    w->code = code;
    w->d = d;
    pthread_mutex_lock(&lock);
    w->next = watches;
    watches = w;
    pthread_mutex_unlock(&lock);
    pthread_create(&w->thread, NULL, watch_loop, w);
    return 1;
}

int UnregisterHotKey(intptr_t hwnd, int id) {
    pthread_mutex_lock(&lock);
    Watch **p = &watches, *w = NULL;
    while (*p) {
        if ((*p)->hwnd == (Window)hwnd && (*p)->id == id) { w = *p; *p = w->next; break; }
        p = &(*p)->next;
    }
    pthread_mutex_unlock(&lock);
    if (!w) return 0;
    w->stop = 1;
    pthread_join(w->thread, NULL);
    free(w);
    return 1;
}

/* ---- GDI: a DC remembers the bitmap selected into it; a bitmap is libgdiplus's image ---- */

typedef struct { void *bitmap; } DC;
static int (*gdip_dispose)(void *);
static int (*gdip_width)(void *, unsigned int *);
static int (*gdip_height)(void *, unsigned int *);
static int (*gdip_pixel)(void *, int, int, uint32_t *);

static void gdiplus(void) {
    if (gdip_pixel) return;
    void *lib = dlopen("libgdiplus.so.0", RTLD_LAZY);
    if (!lib) return;
    gdip_dispose = dlsym(lib, "GdipDisposeImage");
    gdip_width = dlsym(lib, "GdipGetImageWidth");
    gdip_height = dlsym(lib, "GdipGetImageHeight");
    gdip_pixel = dlsym(lib, "GdipBitmapGetPixel");
}

static DC screen_dc;
intptr_t GetDC(intptr_t hwnd) { return (intptr_t)&screen_dc; }
int ReleaseDC(intptr_t hwnd, intptr_t hdc) { return 1; }
intptr_t CreateCompatibleDC(intptr_t hdc) { return (intptr_t)calloc(1, sizeof(DC)); }
int DeleteDC(intptr_t hdc) { free((DC *)hdc); return 1; }

intptr_t SelectObject(intptr_t hdc, intptr_t obj) {
    DC *dc = (DC *)hdc;
    void *old = dc->bitmap;
    dc->bitmap = (void *)obj;
    return (intptr_t)old;
}

int DeleteObject(intptr_t obj) {
    gdiplus();
    return obj && gdip_dispose && gdip_dispose((void *)obj) == 0;
}

typedef struct { unsigned char op, flags, alpha, format; } Blend;
typedef struct Layer { struct Layer *next; Window hwnd, child; } Layer;
static __thread Layer *layers;

/* Moves and sizes the window, and shows the bitmap's alpha over a plain background in it. */
int UpdateLayeredWindow(intptr_t hwnd, intptr_t hdcDst, int *pptDst, int *psize, intptr_t hdcSrc,
                        int *pptSrc, int *crKey, Blend *blend, int flags) {
    Display *d = dpy();
    DC *src = (DC *)hdcSrc;
    gdiplus();
    if (!d || !src || !src->bitmap || !gdip_pixel || !psize) return 0;
    unsigned int w = (unsigned int)psize[0], h = (unsigned int)psize[1];
    if (w == 0 || h == 0) return 0;
    Window top = toplevel(d, (Window)hwnd);
    if (pptDst) XMoveResizeWindow(d, top, pptDst[0], pptDst[1], w, h);
    else XResizeWindow(d, top, w, h);
    if (top != (Window)hwnd) XResizeWindow(d, (Window)hwnd, w, h);

    /* Mono may give the window back its own size later: the shape keeps only the image's area. */
    Window child;
    int cx = 0, cy = 0;
    XTranslateCoordinates(d, (Window)hwnd, top, 0, 0, &cx, &cy, &child);
    XRectangle rect = { (short)cx, (short)cy, (unsigned short)w, (unsigned short)h };
    XShapeCombineRectangles(d, top, ShapeBounding, 0, 0, &rect, 1, ShapeSet, Unsorted);

    Layer *l = layers;
    while (l && l->hwnd != (Window)hwnd) l = l->next;
    if (!l) {
        l = calloc(1, sizeof *l);
        l->hwnd = (Window)hwnd;
        l->child = XCreateSimpleWindow(d, (Window)hwnd, 0, 0, w, h, 0, 0, 0);
        l->next = layers;
        layers = l;
        XMapWindow(d, l->child);
    }
    XResizeWindow(d, l->child, w, h);

    int screen = DefaultScreen(d);
    Visual *vis = DefaultVisual(d, screen);
    int depth = DefaultDepth(d, screen);
    unsigned int bw = 0, bh = 0;
    gdip_width(src->bitmap, &bw);
    gdip_height(src->bitmap, &bh);
    uint32_t *px = malloc((size_t)w * h * 4);
    unsigned int constant = blend ? blend->alpha : 255;
    for (unsigned int y = 0; y < h; y++)
        for (unsigned int x = 0; x < w; x++) {
            uint32_t argb = 0;
            if (x < bw && y < bh) gdip_pixel(src->bitmap, (int)x, (int)y, &argb);
            unsigned int a = ((argb >> 24) * constant) / 255, out = 0;
            for (int s = 0; s < 24; s += 8) {
                unsigned int c = (argb >> s) & 0xFF, bg = 0xE0;
                out |= ((c * a + bg * (255 - a)) / 255) << s;
            }
            px[y * w + x] = out;
        }
    XImage *img = XCreateImage(d, vis, depth, ZPixmap, 0, (char *)px, w, h, 32, 0);
    Pixmap pm = XCreatePixmap(d, l->child, w, h, depth);
    GC gc = XCreateGC(d, pm, 0, NULL);
    XPutImage(d, pm, gc, img, 0, 0, 0, 0, w, h);
    XSetWindowBackgroundPixmap(d, l->child, pm);
    XClearWindow(d, l->child);
    XFreeGC(d, gc);
    XFreePixmap(d, pm);
    XDestroyImage(img);
    XFlush(d);
    return 1;
}

/* ---- input and showing ---- */

int SendInput(int n, unsigned char *inputs, int size) {
    Display *d = dpy();
    if (!d) return 0;
    int ki = size >= 40 ? 8 : 4; /* where MOUSEINPUT starts: after the type, aligned or packed */
    for (int i = 0; i < n; i++) {
        int mflags;
        memcpy(&mflags, inputs + (size_t)i * size + ki + 12, 4);
        if (mflags & 0x02) XTestFakeButtonEvent(d, 1, True, CurrentTime);
        if (mflags & 0x04) XTestFakeButtonEvent(d, 1, False, CurrentTime);
        if (mflags & 0x08) XTestFakeButtonEvent(d, 3, True, CurrentTime);
        if (mflags & 0x10) XTestFakeButtonEvent(d, 3, False, CurrentTime);
    }
    XFlush(d);
    return n;
}

int ShowWindowAsync(intptr_t hwnd, int cmd) {
    Display *d = dpy();
    if (!d) return 0;
    XMapWindow(d, (Window)hwnd);
    XMapWindow(d, toplevel(d, (Window)hwnd));
    XFlush(d);
    return 1;
}

/*
 * Stand-in for Windows' user32, gdi32 and kernel32: only the calls that WelsaVan makes, done on
 * the X display so that the program runs under Mono. It is not Windows. An HWND is an X window id
 * (a top-level window without WM_CLASS is a frame and stands for its first child), an HBITMAP is a
 * libgdiplus bitmap, an HDC handed in from Graphics.GetHdc is a libgdiplus graphics, and a
 * registered hotkey is a key grab on the root window that posts WM_HOTKEY the way Mono's own
 * PostMessage arrives. stubs/win32/mono.config binds the three DLL names to this library, and sends
 * libgdiplus' bitmap allocation through it for the one thing that libgdiplus lacks (16-bit drawing).
 */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <X11/keysym.h>
#include <ctype.h>
#include <poll.h>
#include <pthread.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef int BOOL;
typedef struct { int left, top, right, bottom; } RECT;
typedef BOOL (*ENUMPROC)(void *hwnd, void *lparam);

/* libgdiplus, the library that Mono's System.Drawing uses */
extern int GdipCreateBitmapFromScan0(int w, int h, int stride, int format, unsigned char *scan0, void **bitmap);
extern int GdipDisposeImage(void *image);
extern int GdipDrawImageRectI(void *graphics, void *image, int x, int y, int w, int h);
extern int GdipGetDC(void *graphics, void **hdc);
extern int GdipReleaseDC(void *graphics, void *hdc);
#define PixelFormat16bppRGB555 0x00021005
#define PixelFormat16bppRGB565 0x00021006
#define PixelFormat32bppRGB 0x00022009

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static Display *dpy;
static int failed;
static XErrorHandler chained;

/* An X error on this library's connection fails the call; others go to the handler before it. */
static int on_error(Display *d, XErrorEvent *e)
{
	if (d == dpy) {
		failed = 1;
		return 0;
	}
	return chained ? chained(d, e) : 0;
}

static Display *enter(void)
{
	XErrorHandler previous;
	pthread_mutex_lock(&lock);
	if (!dpy)
		dpy = XOpenDisplay(NULL);
	previous = XSetErrorHandler(on_error);
	if (previous != on_error)
		chained = previous;
	failed = 0;
	return dpy;
}

static int leave(int ok)
{
	if (dpy)
		XSync(dpy, False);
	ok = ok && !failed;
	pthread_mutex_unlock(&lock);
	return ok;
}

static Window *children(Window w, unsigned *n, Window *parent)
{
	Window root, up, *list = NULL;
	*n = 0;
	if (!XQueryTree(dpy, w, &root, &up, &list, n))
		return NULL;
	if (parent)
		*parent = up;
	return list;
}

static Window parent_of(Window w)
{
	unsigned n;
	Window parent = 0, *list = children(w, &n, &parent);
	if (list)
		XFree(list);
	return parent;
}

static Window first_child(Window w)
{
	unsigned n;
	Window *list = children(w, &n, NULL), child = n ? list[0] : 0;
	if (list)
		XFree(list);
	return child;
}

static int class_of(Window w, char *buf, int size)
{
	XClassHint hint;
	if (!XGetClassHint(dpy, w, &hint))
		return 0;
	if (buf && size > 0) {
		strncpy(buf, hint.res_class ? hint.res_class : "", size - 1);
		buf[size - 1] = 0;
	}
	XFree(hint.res_name);
	XFree(hint.res_class);
	return 1;
}

/* A top-level window without WM_CLASS is a frame: it stands for the window it holds. */
static Window framed(Window top)
{
	Window child;
	if (class_of(top, NULL, 0))
		return top;
	child = first_child(top);
	return child ? child : top;
}

/* Pixels of a window, as 0xRRGGBB words, from the X server. */
static unsigned *shot(Window w, int x, int y, int width, int height)
{
	XImage *img;
	unsigned *px;
	unsigned long mask[3];
	int shift[3], i, c, r;
	if (width <= 0 || height <= 0)
		return NULL;
	img = XGetImage(dpy, w, x, y, width, height, AllPlanes, ZPixmap);
	if (!img)
		return NULL;
	mask[0] = img->red_mask, mask[1] = img->green_mask, mask[2] = img->blue_mask;
	for (i = 0; i < 3; i++)
		for (shift[i] = 0; mask[i] && !((mask[i] >> shift[i]) & 1); shift[i]++)
			;
	px = malloc(sizeof(unsigned) * width * height);
	for (r = 0; r < height; r++)
		for (c = 0; c < width; c++) {
			unsigned long p = XGetPixel(img, c, r), out = 0xff;
			for (i = 0; i < 3; i++)
				out = (out << 8) | (mask[i] ? ((p & mask[i]) >> shift[i]) * 255 / (mask[i] >> shift[i]) : 0);
			px[r * width + c] = (unsigned)out;
		}
	XDestroyImage(img);
	return px;
}

/* ---- user32: windows ---- */

void *GetDesktopWindow(void)
{
	Display *d = enter();
	Window root = d ? DefaultRootWindow(d) : 0;
	leave(1);
	return (void *)root;
}

void *GetForegroundWindow(void)
{
	Display *d = enter();
	Window focus = 0, root, parent = 0;
	int revert, rx, ry, wx, wy;
	unsigned mods;
	if (d) {
		root = DefaultRootWindow(d);
		XGetInputFocus(d, &focus, &revert);
		if (focus == PointerRoot || focus == None || focus == root) {
			focus = 0;
			XQueryPointer(d, root, &parent, &focus, &rx, &ry, &wx, &wy, &mods);
		}
		while (focus) {
			parent = parent_of(focus);
			if (!parent || parent == root)
				break;
			focus = parent;
		}
		if (focus)
			focus = framed(focus);
	}
	return leave(1) ? (void *)focus : NULL;
}

int GetWindowText(void *hwnd, char *text, int size)
{
	char *name = NULL;
	int len = 0;
	if (enter() && size > 0 && XFetchName(dpy, (Window)hwnd, &name) && name) {
		strncpy(text, name, size - 1);
		text[size - 1] = 0;
		len = strlen(text);
		XFree(name);
	} else if (size > 0)
		text[0] = 0;
	return leave(1) ? len : 0;
}

int GetClassName(void *hwnd, char *name, int size)
{
	int ok = enter() && class_of((Window)hwnd, name, size);
	if (!ok && size > 0)
		name[0] = 0;
	return leave(ok) ? strlen(name) : 0;
}

BOOL GetWindowRect(void *hwnd, RECT *rect)
{
	XWindowAttributes a;
	Window child;
	int x = 0, y = 0, ok = enter() && XGetWindowAttributes(dpy, (Window)hwnd, &a)
		&& XTranslateCoordinates(dpy, (Window)hwnd, DefaultRootWindow(dpy), 0, 0, &x, &y, &child);
	if (ok) {
		rect->left = x, rect->top = y;
		rect->right = x + a.width, rect->bottom = y + a.height;
	}
	return leave(ok);
}

#define GW_HWNDNEXT 2
#define GW_CHILD 5

/* GW_CHILD: the first child; GW_HWNDNEXT: the sibling after the window, in the same order. */
void *GetWindow(void *hwnd, int cmd)
{
	Window found = 0, parent, *list;
	unsigned n = 0, i;
	if (enter()) {
		if (cmd == GW_CHILD)
			found = first_child((Window)hwnd);
		else if (cmd == GW_HWNDNEXT) {
			parent = parent_of((Window)hwnd);
			list = parent ? children(parent, &n, NULL) : NULL;
			for (i = 0; i + 1 < n; i++)
				if (list[i] == (Window)hwnd)
					found = list[i + 1];
			if (list)
				XFree(list);
		}
	}
	return leave(1) ? (void *)found : NULL;
}

/* The first child of parent (the root for none), after the window after, of that class and name. */
void *FindWindowEx(void *parent, void *after, const char *class_name, const char *title)
{
	Window found = 0, *list = NULL;
	unsigned n = 0, i = 0;
	char cls[256], *name;
	if (enter()) {
		list = children(parent ? (Window)parent : DefaultRootWindow(dpy), &n, NULL);
		if (after)
			while (i < n && list[i++] != (Window)after)
				;
		for (; i < n && !found; i++) {
			name = NULL;
			if ((!class_name || (class_of(list[i], cls, sizeof cls) && !strcmp(cls, class_name)))
				&& (!title || (XFetchName(dpy, list[i], &name) && name && !strcmp(name, title))))
				found = list[i];
			if (name)
				XFree(name);
		}
		if (list)
			XFree(list);
	}
	return leave(1) ? (void *)found : NULL;
}

static void collect(Window w, int deep, Window **out, int *n)
{
	unsigned count, i;
	Window *list = children(w, &count, NULL);
	for (i = 0; i < count; i++) {
		*out = realloc(*out, sizeof(Window) * (*n + 1));
		(*out)[(*n)++] = deep ? list[i] : framed(list[i]);
		if (deep)
			collect(list[i], deep, out, n);
	}
	if (list)
		XFree(list);
}

/* The callback runs with the lock released, so it may call back into this library. */
static BOOL enumerate(Window w, int deep, ENUMPROC proc, void *lparam)
{
	Window *list = NULL;
	int n = 0, i, ok = enter() != NULL;
	if (ok)
		collect(w ? w : DefaultRootWindow(dpy), deep, &list, &n);
	ok = leave(ok);
	for (i = 0; ok && i < n && proc((void *)list[i], lparam); i++)
		;
	free(list);
	return ok;
}

BOOL EnumWindows(ENUMPROC proc, void *lparam)
{
	return enumerate(0, 0, proc, lparam);
}

BOOL EnumChildWindows(void *parent, ENUMPROC proc, void *lparam)
{
	return parent ? enumerate((Window)parent, 1, proc, lparam) : EnumWindows(proc, lparam);
}

/* ---- gdi32: device contexts and bitmaps ---- */

typedef struct { Window window; void *bitmap; } DC;
typedef struct Pixels { void *bitmap; unsigned *px; int width, height; struct Pixels *next; } Pixels;
static Pixels *made;

void *GetWindowDC(void *hwnd)
{
	DC *dc = calloc(1, sizeof(DC));
	dc->window = (Window)hwnd;
	return dc;
}

void *ReleaseDC(void *hwnd, void *hdc)
{
	free(hdc);
	return (void *)1;
}

void *CreateCompatibleDC(void *hdc)
{
	return calloc(1, sizeof(DC));
}

BOOL DeleteDC(void *hdc)
{
	free(hdc);
	return 1;
}

void *SelectObject(void *hdc, void *object)
{
	DC *dc = hdc;
	void *old = dc->bitmap;
	dc->bitmap = object;
	return old;
}

/* A GDI+ bitmap over pixels this library keeps, so that BitBlt can write them. */
void *CreateCompatibleBitmap(void *hdc, int width, int height)
{
	Pixels *p;
	void *bitmap = NULL;
	if (width <= 0 || height <= 0)
		return NULL;
	p = calloc(1, sizeof(Pixels));
	p->px = calloc((size_t)width * height, sizeof(unsigned));
	if (GdipCreateBitmapFromScan0(width, height, width * 4, PixelFormat32bppRGB, (unsigned char *)p->px, &bitmap)) {
		free(p->px);
		free(p);
		return NULL;
	}
	p->bitmap = bitmap, p->width = width, p->height = height;
	pthread_mutex_lock(&lock);
	p->next = made, made = p;
	pthread_mutex_unlock(&lock);
	return bitmap;
}

BOOL DeleteObject(void *object)
{
	Pixels **p, *gone = NULL;
	pthread_mutex_lock(&lock);
	for (p = &made; *p; p = &(*p)->next)
		if ((*p)->bitmap == object) {
			gone = *p, *p = gone->next;
			break;
		}
	pthread_mutex_unlock(&lock);
	if (!object || GdipDisposeImage(object))
		return 0;
	if (gone) {
		free(gone->px);
		free(gone);
	}
	return 1;
}

/* Copies a window's pixels (source: a window DC) into the bitmap selected in a memory DC. */
BOOL BitBlt(void *hdc, int x, int y, int width, int height, void *src, int xs, int ys, int rop)
{
	DC *dst = hdc, *from = src;
	Pixels *p;
	unsigned *px = NULL;
	int r, c;
	if (!enter() || !from || !from->window || !dst)
		return leave(0);
	for (p = made; p && p->bitmap != dst->bitmap; p = p->next)
		;
	if (p)
		px = shot(from->window, xs, ys, width, height);
	for (r = 0; px && r < height; r++)
		for (c = 0; c < width; c++)
			if (x + c >= 0 && x + c < p->width && y + r >= 0 && y + r < p->height)
				p->px[(y + r) * p->width + x + c] = px[r * width + c];
	free(px);
	return leave(px != NULL);
}

/* Windows' GDI+ draws into 16-bit bitmaps and libgdiplus can't: a 16-bit bitmap that GDI+ allocates
   itself is made 32-bit instead (mono.config sends System.Drawing's call here). */
int StandInCreateBitmapFromScan0(int width, int height, int stride, int format, unsigned char *scan0, void **bitmap)
{
	if (!scan0 && (format == PixelFormat16bppRGB555 || format == PixelFormat16bppRGB565))
		format = PixelFormat32bppRGB;
	return GdipCreateBitmapFromScan0(width, height, stride, format, scan0, bitmap);
}

/* ---- user32: PrintWindow draws the window into the graphics whose HDC it is given ---- */

BOOL PrintWindow(void *hwnd, void *hdc, int flags)
{
	XWindowAttributes a;
	unsigned *px = NULL;
	void *image = NULL, *again;
	int ok = enter() && XGetWindowAttributes(dpy, (Window)hwnd, &a)
		&& (px = shot((Window)hwnd, 0, 0, a.width, a.height)) != NULL;
	if (ok)
		ok = !GdipCreateBitmapFromScan0(a.width, a.height, a.width * 4, PixelFormat32bppRGB, (unsigned char *)px, &image)
			&& !GdipReleaseDC(hdc, hdc);
	if (ok) {
		ok = !GdipDrawImageRectI(hdc, image, 0, 0, a.width, a.height);
		GdipGetDC(hdc, &again);
	}
	if (image)
		GdipDisposeImage(image);
	free(px);
	return leave(ok);
}

/* ---- user32: hotkeys ---- */

#define MOD_ALT 1
#define MOD_CONTROL 2
#define MOD_SHIFT 4
#define MOD_WIN 8
#define WM_HOTKEY 0x312

typedef struct { Window window; int id; KeyCode code; unsigned mods; long lparam; } HotKey;
static HotKey keys[64];
static int key_count;
static pthread_t listener;
static const unsigned ignored[] = { 0, LockMask, Mod2Mask, LockMask | Mod2Mask };

static void post_hotkey(HotKey *k)
{
	XEvent e;
	memset(&e, 0, sizeof e);
	e.xclient.type = ClientMessage;
	e.xclient.window = k->window;
	e.xclient.message_type = XInternAtom(dpy, "_SWF_PostMessageAtom", False);
	e.xclient.format = 32;
	e.xclient.data.l[0] = (long)k->window;
	e.xclient.data.l[1] = WM_HOTKEY;
	e.xclient.data.l[2] = k->id;
	e.xclient.data.l[3] = k->lparam;
	XSendEvent(dpy, k->window, False, NoEventMask, &e);
	XFlush(dpy);
}

static void drop_hotkey(int i)
{
	int j;
	for (j = 0; j < 4; j++)
		XUngrabKey(dpy, keys[i].code, keys[i].mods | ignored[j], DefaultRootWindow(dpy));
	keys[i] = keys[--key_count];
}

/* Posts WM_HOTKEY for each press; as on Windows, a window's hotkeys go when the window does. */
static void *listen_keys(void *unused)
{
	XEvent e;
	int i;
	for (;;) {
		struct pollfd p = { ConnectionNumber(dpy), POLLIN, 0 };
		poll(&p, 1, 100);
		pthread_mutex_lock(&lock);
		while (XPending(dpy)) {
			XNextEvent(dpy, &e);
			for (i = key_count - 1; i >= 0; i--)
				if (e.type == KeyPress && keys[i].code == e.xkey.keycode && keys[i].mods == (e.xkey.state & ~(LockMask | Mod2Mask)))
					post_hotkey(&keys[i]);
				else if (e.type == DestroyNotify && keys[i].window == e.xdestroywindow.window)
					drop_hotkey(i);
		}
		pthread_mutex_unlock(&lock);
	}
	return unused;
}

int RegisterHotKey(void *hwnd, int id, int modifiers, int vk)
{
	KeySym sym = vk >= 0x70 && vk <= 0x87 ? XK_F1 + (vk - 0x70) : vk < 128 && isalnum(vk) ? (KeySym)vk : NoSymbol;
	unsigned mods = (modifiers & MOD_ALT ? Mod1Mask : 0) | (modifiers & MOD_CONTROL ? ControlMask : 0)
		| (modifiers & MOD_SHIFT ? ShiftMask : 0) | (modifiers & MOD_WIN ? Mod4Mask : 0);
	KeyCode code;
	int i;
	if (!enter() || sym == NoSymbol || !(code = XKeysymToKeycode(dpy, sym)) || key_count == 64)
		return leave(0);
	/* As on Windows, keys that are already registered fail, even by the same window and id. */
	for (i = 0; i < key_count; i++)
		if (keys[i].code == code && keys[i].mods == mods)
			return leave(0);
	XSelectInput(dpy, (Window)hwnd, StructureNotifyMask);
	for (i = 0; i < 4; i++)
		XGrabKey(dpy, code, mods | ignored[i], DefaultRootWindow(dpy), True, GrabModeAsync, GrabModeAsync);
	keys[key_count++] = (HotKey){ (Window)hwnd, id, code, mods, ((long)vk << 16) | (modifiers & 0xf) };
	XSync(dpy, False);
	if (failed)
		drop_hotkey(key_count - 1);
	else if (!listener)
		pthread_create(&listener, NULL, listen_keys, NULL);
	return leave(1);
}

int UnregisterHotKey(void *hwnd, int id)
{
	int i, found = 0;
	if (enter())
		for (i = 0; i < key_count && !found; i++)
			if (keys[i].window == (Window)hwnd && keys[i].id == id) {
				drop_hotkey(i);
				found = 1;
			}
	return leave(found);
}

/* ---- kernel32: global atoms, &HC000 up, counted ---- */

static struct { char *name; int count; } atoms[0x4000];

unsigned short GlobalAddAtomA(const char *name)
{
	int i, free_slot = -1;
	unsigned short atom = 0;
	if (!name || !*name)
		return 0;
	pthread_mutex_lock(&lock);
	for (i = 0; i < 0x4000 && !atom; i++)
		if (atoms[i].name && !strcasecmp(atoms[i].name, name)) {
			atoms[i].count++;
			atom = 0xC000 + i;
		} else if (!atoms[i].name && free_slot < 0)
			free_slot = i;
	if (!atom && free_slot >= 0) {
		atoms[free_slot].name = strdup(name);
		atoms[free_slot].count = 1;
		atom = 0xC000 + free_slot;
	}
	pthread_mutex_unlock(&lock);
	return atom;
}

unsigned short GlobalDeleteAtom(unsigned short atom)
{
	int i = atom - 0xC000;
	unsigned short result = atom;
	pthread_mutex_lock(&lock);
	if (atom >= 0xC000 && atoms[i].name) {
		if (--atoms[i].count == 0) {
			free(atoms[i].name);
			atoms[i].name = NULL;
		}
		result = 0;
	}
	pthread_mutex_unlock(&lock);
	return result;
}

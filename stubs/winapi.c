/* Stand-in for the Windows DLLs (kernel32, user32, gdi32) that Project1's Declare statements
 * call, for Mono on Linux: src/App.config maps those DLL names to this library. It holds only
 * the eight functions the program calls: INI files for the licence key, rectangle regions and
 * the window outline through the X Shape extension, and the pointer and the window under it. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <X11/Xlib.h>
#include <X11/extensions/shape.h>

/* ---- kernel32: INI files ---- */

typedef struct { long line, value, value_end, next, insert; } IniFind;

static char *ini_path(const char *file, char *path)
{
	char *p;
	strncpy(path, file, 4095);
	path[4095] = 0;
	for (p = path; *p; p++)
		if (*p == '\\') *p = '/';
	return path;
}

static char *ini_load(const char *file)
{
	char path[4096];
	FILE *f = fopen(ini_path(file, path), "rb");
	char *text;
	long n;
	if (!f) return NULL;
	fseek(f, 0, SEEK_END);
	n = ftell(f);
	fseek(f, 0, SEEK_SET);
	text = malloc(n + 1);
	n = (long)fread(text, 1, n, f);
	text[n] = 0;
	fclose(f);
	return text;
}

static void trim(const char *text, long *s, long *e)
{
	while (*s < *e && (text[*s] == ' ' || text[*s] == '\t')) (*s)++;
	while (*e > *s && (text[*e - 1] == ' ' || text[*e - 1] == '\t' || text[*e - 1] == '\r')) (*e)--;
}

static int same(const char *text, long s, long e, const char *name)
{
	return (long)strlen(name) == e - s && strncasecmp(text + s, name, e - s) == 0;
}

/* Finds key in section: f->line >= 0 when the key is there, f->insert >= 0 when the section
 * is (the end of its last non-blank line, where a new key goes). */
static void ini_find(const char *text, const char *section, const char *key, IniFind *f)
{
	long pos = 0, len = (long)strlen(text);
	int in = 0;
	f->line = f->insert = -1;
	while (pos < len) {
		long end = pos, s = pos, e, eq;
		while (end < len && text[end] != '\n') end++;
		e = end;
		trim(text, &s, &e);
		if (s < e && text[s] == '[') {
			long ce = s + 1;
			while (ce < e && text[ce] != ']') ce++;
			s++;
			trim(text, &s, &ce);
			if (in) break;
			in = same(text, s, ce, section);
			if (in) f->insert = end;
		} else if (in && s < e) {
			f->insert = end;
			for (eq = s; eq < e && text[eq] != '='; eq++) ;
			if (eq < e) {
				long ks = s, ke = eq, vs = eq + 1, ve = e;
				trim(text, &ks, &ke);
				trim(text, &vs, &ve);
				if (same(text, ks, ke, key)) {
					f->line = pos; f->value = vs; f->value_end = ve;
					f->next = end > pos && text[end - 1] == '\r' ? end - 1 : end;
					return;
				}
			}
		}
		pos = end + 1;
	}
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
	char *buffer, int size, const char *file)
{
	char *text;
	const char *value = def ? def : "";
	long n = (long)strlen(value);
	IniFind f;
	if (size <= 0) return 0;
	text = ini_load(file);
	if (text) {
		ini_find(text, section, key, &f);
		if (f.line >= 0) { value = text + f.value; n = f.value_end - f.value; }
	}
	if (n > size - 1) n = size - 1;
	memcpy(buffer, value, n);
	buffer[n] = 0;
	free(text);
	return (int)n;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file)
{
	char path[4096];
	char *text = ini_load(file);
	FILE *out;
	IniFind f;
	if (!text) text = calloc(1, 1);
	ini_find(text, section, key, &f);
	out = fopen(ini_path(file, path), "wb");
	if (!out) { free(text); return 0; }
	if (f.line >= 0) {
		fwrite(text, 1, f.line, out);
		fprintf(out, "%s=%s%s", key, value, text + f.next);
	} else if (f.insert >= 0) {
		fwrite(text, 1, f.insert, out);
		fprintf(out, "%s%s=%s\r\n%s", text[f.insert] ? "\n" : "\r\n", key, value,
			text[f.insert] ? text + f.insert + 1 : "");
	} else {
		long n = (long)strlen(text);
		fprintf(out, "%s%s[%s]\r\n%s=%s\r\n", text, n && text[n - 1] != '\n' ? "\r\n" : "", section, key, value);
	}
	fclose(out);
	free(text);
	return 1;
}

/* ---- gdi32: regions as lists of rectangles, right and bottom edges excluded ---- */

typedef struct { int used, count; int (*rects)[4]; } RectList;
static RectList *regions;
static int region_count;

int CreateRectRgn(int left, int top, int right, int bottom)
{
	int i;
	for (i = 0; i < region_count && regions[i].used; i++) ;
	if (i == region_count) {
		regions = realloc(regions, ++region_count * sizeof(RectList));
	}
	regions[i].used = 1;
	regions[i].count = 1;
	regions[i].rects = malloc(sizeof(int[4]));
	regions[i].rects[0][0] = left;
	regions[i].rects[0][1] = top;
	regions[i].rects[0][2] = right;
	regions[i].rects[0][3] = bottom;
	return i + 1;
}

static RectList *region(int handle)
{
	return handle > 0 && handle <= region_count && regions[handle - 1].used ? &regions[handle - 1] : NULL;
}

int DeleteObject(int handle)
{
	RectList *r = region(handle);
	if (!r) return 0;
	free(r->rects);
	r->used = 0;
	return 1;
}

/* Only mode 2 (RGN_OR), the one the program uses: the union of both lists. */
int CombineRgn(int dest, int source1, int source2, int mode)
{
	RectList *d = region(dest), *a = region(source1), *b = region(source2);
	int (*rects)[4];
	if (!d || !a || !b || mode != 2) return 0;
	rects = malloc((a->count + b->count) * sizeof(int[4]));
	memcpy(rects, a->rects, a->count * sizeof(int[4]));
	memcpy(rects + a->count, b->rects, b->count * sizeof(int[4]));
	d->count = a->count + b->count;
	free(d->rects);
	d->rects = rects;
	return d->count > 1 ? 3 : 2;
}

/* ---- user32: the window outline and the pointer, on one X display connection ---- */

static Display *display(void)
{
	static Display *dpy;
	if (!dpy) dpy = XOpenDisplay(NULL);
	return dpy;
}

/* Asks for a repaint of the window and everything in it (Expose events). */
static void redraw_all(Display *dpy, Window w)
{
	Window root, parent, *children = NULL;
	unsigned int i, n = 0;
	XClearArea(dpy, w, 0, 0, 0, 0, True);
	if (XQueryTree(dpy, w, &root, &parent, &children, &n))
		for (i = 0; i < n; i++) redraw_all(dpy, children[i]);
	if (children) XFree(children);
}

/* Shapes the frame window that Mono puts around the window the handle names, and that window
 * at its place in the frame: the region is relative to the whole window, as on Windows. On
 * success the region is the system's, as on Windows: X keeps the shape, so it is freed here. */
int SetWindowRgn(int hwnd, int handle, int redraw)
{
	Display *dpy = display();
	RectList *r = region(handle);
	XRectangle *rects;
	Window w = (Window)(unsigned int)hwnd, root, parent, *children = NULL;
	unsigned int width, height, border, depth, nchildren;
	int i, n = 0, x, y;
	if (!dpy || !r) return 0;
	rects = malloc(r->count * sizeof(XRectangle));
	for (i = 0; i < r->count; i++) {
		if (r->rects[i][2] <= r->rects[i][0] || r->rects[i][3] <= r->rects[i][1]) continue;
		rects[n].x = r->rects[i][0];
		rects[n].y = r->rects[i][1];
		rects[n].width = r->rects[i][2] - r->rects[i][0];
		rects[n].height = r->rects[i][3] - r->rects[i][1];
		n++;
	}
	if (!XQueryTree(dpy, w, &root, &parent, &children, &nchildren)) parent = root;
	if (children) XFree(children);
	x = y = 0;
	if (parent != root) {
		XGetGeometry(dpy, w, &root, &x, &y, &width, &height, &border, &depth);
		XShapeCombineRectangles(dpy, parent, ShapeBounding, 0, 0, rects, n, ShapeSet, Unsorted);
	}
	XShapeCombineRectangles(dpy, w, ShapeBounding, -x, -y, rects, n, ShapeSet, Unsorted);
	if (redraw) redraw_all(dpy, parent != root ? parent : w);
	XFlush(dpy);
	free(rects);
	DeleteObject(handle);
	return 1;
}

int GetCursorPos(int *point)
{
	Display *dpy = display();
	Window root, child;
	int wx, wy;
	unsigned int mask;
	if (!dpy) return 0;
	XQueryPointer(dpy, DefaultRootWindow(dpy), &root, &child, &point[0], &point[1], &wx, &wy, &mask);
	return 1;
}

/* The deepest mapped window under the point, which under Mono is the Handle of the control there. */
int WindowFromPoint(int x, int y)
{
	Display *dpy = display();
	Window w, child;
	int cx, cy;
	if (!dpy) return 0;
	w = DefaultRootWindow(dpy);
	while (XTranslateCoordinates(dpy, DefaultRootWindow(dpy), w, x, y, &cx, &cy, &child) && child != None)
		w = child;
	return (int)w;
}

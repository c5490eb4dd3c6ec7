/* Stand-in for the Windows functions CyviNor calls through its Declares (GL.vb, AS_MultiLing.vb),
 * for Mono on Linux. CyviNor.exe.config maps the DLL names to this library.
 *  user32  GetDC                                   -> the control's X11 window id (Mono's Handle)
 *  gdi32   ChoosePixelFormat, SetPixelFormat        -> the window's own visual is used
 *  gdi32   SwapBuffers                             -> glXSwapBuffers
 *  opengl32 wglCreateContext/MakeCurrent/DeleteContext -> a GLX context of the window's visual
 *  kernel32 Write/GetPrivateProfileString           -> a plain INI file, "\" in the path read as "/"
 */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <GL/glx.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

static Display *dpy;

static Display *display(void)
{
    if (!dpy) dpy = XOpenDisplay(NULL);
    return dpy;
}

void *GetDC(void *hwnd) { return hwnd; }

int ChoosePixelFormat(void *hdc, void *pfd) { return hdc && display() ? 1 : 0; }

int SetPixelFormat(void *hdc, int format, void *pfd) { return 1; }

void *wglCreateContext(void *hdc)
{
    XWindowAttributes wa;
    XVisualInfo tmpl, *vi;
    int n;
    GLXContext ctx;
    if (!display() || !XGetWindowAttributes(dpy, (Window)hdc, &wa)) return NULL;
    tmpl.visualid = XVisualIDFromVisual(wa.visual);
    vi = XGetVisualInfo(dpy, VisualIDMask, &tmpl, &n);
    if (!vi) return NULL;
    ctx = glXCreateContext(dpy, vi, NULL, True);
    XFree(vi);
    return ctx;
}

int wglMakeCurrent(void *hdc, void *ctx)
{
    if (!display()) return 0;
    return glXMakeCurrent(dpy, ctx ? (Window)hdc : None, (GLXContext)ctx);
}

int wglDeleteContext(void *ctx)
{
    if (!display() || !ctx) return 0;
    glXDestroyContext(dpy, (GLXContext)ctx);
    return 1;
}

int SwapBuffers(void *hdc)
{
    if (!display()) return 0;
    glXSwapBuffers(dpy, (Window)hdc);
    return 1;
}

/* ---- INI file ---- */

static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++) if (*c == '\\') *c = '/';
    return p;
}

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* reads the file into an array of lines (without line ends) */
static char **read_lines(const char *path, int *count)
{
    FILE *f = fopen(path, "r");
    char **lines = NULL, buf[4096];
    *count = 0;
    if (!f) return NULL;
    while (fgets(buf, sizeof buf, f)) {
        buf[strcspn(buf, "\r\n")] = 0;
        lines = realloc(lines, (*count + 1) * sizeof *lines);
        lines[(*count)++] = strdup(buf);
    }
    fclose(f);
    return lines;
}

/* is line the header of section? */
static int is_section(const char *line, const char *section)
{
    char tmp[4096], *t;
    size_t n;
    strncpy(tmp, line, sizeof tmp - 1);
    tmp[sizeof tmp - 1] = 0;
    t = trim(tmp);
    n = strlen(t);
    if (n < 2 || t[0] != '[' || t[n - 1] != ']') return -1;
    t[n - 1] = 0;
    return strcasecmp(trim(t + 1), section) == 0;
}

/* index of the '=' when line holds key, else NULL */
static const char *key_value(const char *line, const char *key)
{
    char tmp[4096], *t;
    const char *eq = strchr(line, '=');
    if (!eq || (size_t)(eq - line) >= sizeof tmp) return NULL;
    memcpy(tmp, line, eq - line);
    tmp[eq - line] = 0;
    t = trim(tmp);
    return strcasecmp(t, key) == 0 ? eq + 1 : NULL;
}

long WritePrivateProfileString(const char *section, const char *key, const char *value, const char *file)
{
    char *path = unix_path(file), kbuf[4096], *k = NULL;
    int count, i, in = 0, sec_end = -1, hit = -1;
    char **lines = read_lines(path, &count);
    FILE *f;
    if (!section) { free(path); return 0; }
    if (key) { strncpy(kbuf, key, sizeof kbuf - 1); kbuf[sizeof kbuf - 1] = 0; k = trim(kbuf); }
    for (i = 0; i < count; i++) {
        int s = is_section(lines[i], section);
        if (s >= 0) { if (in) break; in = s; if (in) sec_end = i + 1; continue; }
        if (!in) continue;
        if (lines[i][0]) sec_end = i + 1;
        if (key && key_value(lines[i], k)) { hit = i; break; }
    }
    f = fopen(path, "w");
    free(path);
    if (!f) return 0;
    for (i = 0; i < count; i++) {
        if (i == hit) {
            if (value) fprintf(f, "%s=%s\n", k, value);
        } else {
            fprintf(f, "%s\n", lines[i]);
        }
        if (hit < 0 && key && value && i + 1 == sec_end) fprintf(f, "%s=%s\n", k, value);
        free(lines[i]);
    }
    if (sec_end < 0 && key && value) fprintf(f, "[%s]\n%s=%s\n", section, k, value);
    free(lines);
    fclose(f);
    return 1;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def, char *ret, int size, const char *file)
{
    char *path = unix_path(file), kbuf[4096], vbuf[4096], *k;
    const char *found = def ? def : "";
    int count, i, in = 0;
    char **lines = read_lines(path, &count);
    free(path);
    if (key) { strncpy(kbuf, key, sizeof kbuf - 1); kbuf[sizeof kbuf - 1] = 0; k = trim(kbuf); }
    for (i = 0; i < count && section && key; i++) {
        const char *v;
        int s = is_section(lines[i], section);
        if (s >= 0) { in = s; continue; }
        if (in && (v = key_value(lines[i], k))) {
            strncpy(vbuf, v, sizeof vbuf - 1);
            vbuf[sizeof vbuf - 1] = 0;
            found = trim(vbuf);
            break;
        }
    }
    if (size > 0) { strncpy(ret, found, size - 1); ret[size - 1] = 0; }
    for (i = 0; i < count; i++) free(lines[i]);
    free(lines);
    return size > 0 ? (int)strlen(ret) : 0;
}

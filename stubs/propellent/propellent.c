/* Stand-in for Propellent.dll, the board-loader library that vplib/src/Propellent.vb imports.
 * Mono resolves "Propellent.dll" to libPropellent.so beside the assembly or on LD_LIBRARY_PATH.
 * The board is the board stand-in's port, named by the environment variable PROPELLENT_PORT
 * (default /tmp/ttyBOARD); a board is "found" when that port can be opened for reading and writing.
 * "Compiling" reads the source file and keeps its bytes as the image; nothing is programmed.
 * Build (stubs/build.sh does it): gcc -shared -fPIC -O2 -o libPropellent.so propellent.c */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <errno.h>
#include <unistd.h>

typedef struct { char *ScrFile; unsigned int ScrStart, ScrCount; char *Error; } CompileErr;

static char *rules, *ret, *image_path, *image;
static long image_len;
static CompileErr err;

static const char *port(void)
{
    const char *p = getenv("PROPELLENT_PORT");
    return p && *p ? p : "/tmp/ttyBOARD";
}
static int found(void) { return access(port(), R_OK | W_OK) == 0; }
static void set(char **s, const char *v) { free(*s); *s = strdup(v ? v : ""); }
/* Strings handed back stay valid until the next call that returns one. */
static const char *give(char *s) { free(ret); return ret = s; }

static char *readfile(const char *name, long *len)
{
    FILE *f = fopen(name, "rb");
    char *b;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    *len = ftell(f);
    rewind(f);
    b = malloc(*len + 1);
    *len = (long)fread(b, 1, *len, f);
    b[*len] = 0;
    fclose(f);
    return b;
}

void InitPropellent(void *hwnd, int storeprefs, void *reserved) { (void)hwnd; (void)storeprefs; (void)reserved; }
void FinalizePropellent(void) { free(image); image = NULL; free(image_path); image_path = NULL; }
/* No dialogs, no library folder, one port: these settings change nothing here. */
void SetGUIMode(unsigned char mode) { (void)mode; }
void SetLibraryPath(const char *p) { (void)p; }
void SetSerialSearchMethod(unsigned int m) { (void)m; }
void SetSerialSearchRules(const char *r) { set(&rules, r); }
const char *GetSerialSearchRules(void) { return rules ? rules : ""; }
void ShowEditPorts(void) { fprintf(stderr, "Propellent stand-in: port is %s (set PROPELLENT_PORT)\n", port()); }

/* Comma-separated ports that hold a board: the one configured port, or none. */
const char *GetPorts(int scannable) { (void)scannable; return give(strdup(found() ? port() : "")); }

/* "Port N: chip version V", N being the trailing number of the port's device path. */
const char *GetPropellerVersion(void)
{
    char dev[4096], *s;
    int n = 0;
    if (!found()) return give(strdup("No board found"));
    if (!realpath(port(), dev)) strcpy(dev, port());
    for (s = dev + strlen(dev); s > dev && isdigit((unsigned char)s[-1]); s--) ;
    if (*s) n = atoi(s);
    s = malloc(64);
    snprintf(s, 64, "Port %d: chip version 1", n);
    return give(s);
}

/* NULL on success, else the error record the caller copies. A top object needs a PUB method. */
void *CompileSource(const char *file, int showerror)
{
    long len;
    char *src = readfile(file, &len), *l;
    int pub = 0;
    (void)showerror;
    set(&err.ScrFile, file);
    err.ScrStart = err.ScrCount = 0;
    if (!src) {
        set(&err.Error, strerror(errno));
        return &err;
    }
    for (l = src; l; l = strchr(l, '\n')) {
        while (*l == '\n' || *l == '\r') l++;
        if (strncasecmp(l, "PUB", 3) == 0 && !isalnum((unsigned char)l[3])) pub = 1;
    }
    if (!pub) {
        free(src);
        set(&err.Error, "No PUB routines found");
        return &err;
    }
    free(image);
    image = src;
    image_len = len;
    set(&image_path, file);
    return NULL;
}

/* The documentation: '' comment lines and {{ }} blocks, in order. */
const char *CompileSourceDocs(const char *file)
{
    long len, n = 0;
    char *src = readfile(file, &len), *out, *p, *e;
    if (!src) return NULL;
    out = malloc(len + 1);
    for (p = src; *p; ) {
        if (p[0] == '{' && p[1] == '{') {
            e = strstr(p + 2, "}}");
            if (!e) e = p + strlen(p);
            memcpy(out + n, p + 2, e - p - 2);
            n += e - p - 2;
            out[n++] = '\n';
            p = *e ? e + 2 : e;
            continue;
        }
        e = strchr(p, '\n');
        if (!e) e = p + strlen(p);
        if (p[0] == '\'' && p[1] == '\'') {
            memcpy(out + n, p + 2, e - p - 2);
            n += e - p - 2;
            out[n++] = '\n';
        }
        p = *e ? e + 1 : e;
    }
    out[n] = 0;
    free(src);
    return give(out);
}

/* NUL-terminated entries ending in an empty one; first char a flag (low 4 bits = depth). */
const char *GetSourceHierarchy(void)
{
    size_t n = image_path ? strlen(image_path) : 0;
    char *s = calloc(n + 3, 1);
    if (image_path) {
        s[0] = 0x40;
        memcpy(s + 1, image_path, n);
    }
    return give(s);
}

int SaveImage(int asbinary, const char *file, int showsaveas)
{
    FILE *f;
    int ok;
    (void)asbinary; (void)showsaveas;
    if (!image || !(f = fopen(file, "wb"))) return 0;
    ok = fwrite(image, 1, image_len, f) == (size_t)image_len;
    return fclose(f) == 0 && ok;
}

/* "" loads the last compiled image. Type 1 RAM, 2 EEPROM, 3 EEPROM and run. */
void DownloadToPropeller(const char *file, unsigned char type)
{
    const char *f = file && *file ? file : image_path;
    if (f && found() && access(f, R_OK) == 0)
        fprintf(stderr, "Propellent stand-in: %s loaded to %s (type %d)\n", f, port(), type);
    else
        fprintf(stderr, "Propellent stand-in: nothing loaded (%s, %s)\n", f ? f : "no image", port());
}

/* Stand-in for the Windows print spooler winspool.drv (outside code), built by win32.proj into
   bin/libwinspool.drv.so (Mono finds it for Lib "winspool.drv"). The printers are those of the print
   system here, CUPS (its cups-pdf queue stands in for a printer); a printer handle is a small number, so
   callers that keep it in an Integer work too. The structures are filled as the 64-bit Windows fills
   them. Further winspool functions belong in this file. */
#include <dlfcn.h>
#include <errno.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

typedef int32_t BOOL;

enum { ERROR_INVALID_HANDLE = 6, ERROR_INSUFFICIENT_BUFFER = 122, ERROR_INVALID_PRINTER_NAME = 1801 };

/* ---- CUPS, loaded when present ---- */
typedef struct { char *name; char *value; } cups_option_t;
typedef struct { char *name, *instance; int is_default; int num_options; cups_option_t *options; } cups_dest_t;

static void *cups(const char *symbol)
{
    static void *lib;
    static int tried;
    if (!tried) { tried = 1; lib = dlopen("libcups.so.2", RTLD_NOW); }
    return lib ? dlsym(lib, symbol) : 0;
}

/* The CUPS queue of this name (or the default one for no name); 1 without CUPS. */
static int printer_exists(const char *name, char *resolved, size_t size)
{
    cups_dest_t *(*getNamedDest)(void *, const char *, const char *) = cups("cupsGetNamedDest");
    void (*freeDests)(int, cups_dest_t *) = cups("cupsFreeDests");
    if (!getNamedDest || !freeDests) {
        if (resolved) { strncpy(resolved, name ? name : "", size - 1); resolved[size - 1] = 0; }
        return 1;
    }
    cups_dest_t *dest = getNamedDest(0, name && *name ? name : 0, 0);
    if (!dest) return 0;
    if (resolved) { strncpy(resolved, dest->name, size - 1); resolved[size - 1] = 0; }
    freeDests(1, dest);
    return 1;
}

/* ---- printer handles: slot + 1 ---- */
#define MAX_PRINTERS 64
static char *printers[MAX_PRINTERS];

static const char *printer_of(intptr_t h)
{
    intptr_t i = (intptr_t)(uint32_t)h - 1;
    return i >= 0 && i < MAX_PRINTERS ? printers[i] : 0;
}

/* Only the low 32 bits of the handle are written: some callers keep it in an Integer (the rest of an
   IntPtr they pass is zero, as their handle starts out). */
BOOL OpenPrinterA(const char *name, uint32_t *handle, void *defaults)
{
    char resolved[256];
    if (!handle) { errno = ERROR_INVALID_PRINTER_NAME; return 0; }
    *handle = 0;
    if (!printer_exists(name, resolved, sizeof resolved)) { errno = ERROR_INVALID_PRINTER_NAME; return 0; }
    for (int i = 0; i < MAX_PRINTERS; i++)
        if (!printers[i]) {
            printers[i] = strdup(resolved);
            *handle = (uint32_t)(i + 1);
            return 1;
        }
    errno = ENOMEM;
    return 0;
}

BOOL ClosePrinter(intptr_t h)
{
    intptr_t i = (intptr_t)(uint32_t)h - 1;
    if (i < 0 || i >= MAX_PRINTERS || !printers[i]) { errno = ERROR_INVALID_HANDLE; return 0; }
    free(printers[i]);
    printers[i] = 0;
    return 1;
}

/* PRINTER_INFO_2 (64-bit): 13 string/structure pointers, then 8 DWORDs; the strings follow it in the
   caller's buffer. No share name or security descriptor; the DEVMODE is not given here. */
BOOL GetPrinterA(intptr_t h, uint32_t level, uint8_t *buffer, uint32_t size, uint32_t *needed)
{
    const char *name = printer_of(h);
    if (!name) { errno = ERROR_INVALID_HANDLE; return 0; }
    if (level != 2) { errno = 124; return 0; }                    /* ERROR_INVALID_LEVEL */
    const char *strings[] = { name, "cups", "CUPS", "winprint", "RAW" };
    uint32_t total = 13 * 8 + 8 * 4;
    for (int i = 0; i < 5; i++) total += (uint32_t)strlen(strings[i]) + 1;
    if (needed) *needed = total;
    if (!buffer || size < total) { errno = ERROR_INSUFFICIENT_BUFFER; return 0; }
    memset(buffer, 0, 13 * 8 + 8 * 4);
    char *p = (char *)buffer + 13 * 8 + 8 * 4;
    char *at[5];
    for (int i = 0; i < 5; i++) { at[i] = p; strcpy(p, strings[i]); p += strlen(strings[i]) + 1; }
    char **ptr = (char **)buffer;
    ptr[1] = at[0];        /* pPrinterName */
    ptr[3] = at[1];        /* pPortName */
    ptr[4] = at[2];        /* pDriverName */
    ptr[9] = at[3];        /* pPrintProcessor */
    ptr[10] = at[4];       /* pDatatype */
    uint32_t *dw = (uint32_t *)(buffer + 13 * 8);
    dw[0] = 0x40;          /* Attributes: PRINTER_ATTRIBUTE_LOCAL */
    dw[1] = 1;             /* Priority */
    return 1;
}

/* DEVMODEA, 156 bytes: the device name, then the fields below at their Windows offsets. */
enum { DM_SIZE = 156, DM_ORIENTATION = 1, DM_PAPERSIZE = 2, DM_COPIES = 0x100, DM_DUPLEX = 0x1000 };
enum { DM_OUT_BUFFER = 2, DM_IN_BUFFER = 8 };

static void put16(uint8_t *b, int at, int v) { b[at] = (uint8_t)v; b[at + 1] = (uint8_t)(v >> 8); }
static int get16(const uint8_t *b, int at) { return b[at] | b[at + 1] << 8; }

int DocumentPropertiesA(intptr_t hwnd, intptr_t h, const char *device, uint8_t *out, const uint8_t *in, uint32_t mode)
{
    const char *name = printer_of(h);
    if (!name && device) name = device;
    if (!name) { errno = ERROR_INVALID_HANDLE; return -1; }
    if (mode == 0) return DM_SIZE;                                 /* size of the DEVMODE */
    uint8_t dm[DM_SIZE];
    memset(dm, 0, sizeof dm);
    strncpy((char *)dm, name, 31);
    put16(dm, 32, 0x401);                                          /* dmSpecVersion */
    put16(dm, 36, DM_SIZE);                                        /* dmSize */
    uint32_t fields = DM_ORIENTATION | DM_PAPERSIZE | DM_COPIES | DM_DUPLEX;
    memcpy(dm + 40, &fields, 4);
    put16(dm, 44, 1);                                              /* portrait */
    put16(dm, 46, 1);                                              /* letter */
    put16(dm, 54, 1);                                              /* one copy */
    put16(dm, 56, 1);                                              /* DMDUPLEX_SIMPLEX */
    if ((mode & DM_IN_BUFFER) && in) {
        uint32_t given;
        memcpy(&given, in + 40, 4);
        if (given & DM_ORIENTATION) put16(dm, 44, get16(in, 44));
        if (given & DM_PAPERSIZE) put16(dm, 46, get16(in, 46));
        if (given & DM_COPIES) put16(dm, 54, get16(in, 54));
        if (given & DM_DUPLEX) put16(dm, 56, get16(in, 56));
    }
    if ((mode & DM_OUT_BUFFER) && out) memcpy(out, dm, DM_SIZE);
    return 1;                                                      /* IDOK */
}

/* ---- raw jobs: StartDocPrinterA ... EndDocPrinter (the agent's PRINT) ----
   A raw job goes byte for byte, as WritePrinter gets it, into a file: DOC_INFO_1's pOutputFile when the
   caller gives one, else <spool folder>/<printer>-<process id>-<job id>.prn. The spool folder is
   $WINSPOOL_SPOOL_FOLDER, else the folder Spool beside this library (bin/Spool). While the job is open
   the file is named ....part; EndDocPrinter gives it its name, so a job appears whole. */
#include <stdio.h>
#include <sys/stat.h>
#include <unistd.h>

typedef struct { const char *pDocName, *pOutputFile, *pDatatype; } DOC_INFO_1A;
typedef struct { const char *dli_fname; void *dli_fbase; const char *dli_sname; void *dli_saddr; } spool_dl_info;
extern int dladdr(const void *address, spool_dl_info *info);

enum { ERROR_INVALID_LEVEL = 124, ERROR_INVALID_PRINTER_STATE = 1906 };

static struct { FILE *file; char path[1024]; char part[1040]; } jobs[MAX_PRINTERS];
static uint32_t last_job;

static void spool_folder(char *out, size_t size)
{
    const char *setting = getenv("WINSPOOL_SPOOL_FOLDER");
    spool_dl_info info;
    if (setting && *setting) { snprintf(out, size, "%s", setting); return; }
    if (dladdr((const void *)spool_folder, &info) && info.dli_fname && strrchr(info.dli_fname, '/')) {
        int folder = (int)(strrchr(info.dli_fname, '/') - info.dli_fname);
        snprintf(out, size, "%.*s/Spool", folder, info.dli_fname);
        return;
    }
    snprintf(out, size, "Spool");
}

static intptr_t job_slot(intptr_t h) { return printer_of(h) ? (intptr_t)(uint32_t)h - 1 : -1; }

uint32_t StartDocPrinterA(intptr_t h, uint32_t level, const DOC_INFO_1A *doc)
{
    intptr_t i = job_slot(h);
    if (i < 0) { errno = ERROR_INVALID_HANDLE; return 0; }
    if (level != 1) { errno = ERROR_INVALID_LEVEL; return 0; }
    if (jobs[i].file) { errno = ERROR_INVALID_PRINTER_STATE; return 0; }
    uint32_t job = ++last_job;
    char path[sizeof jobs[i].path];
    if (doc && doc->pOutputFile && *doc->pOutputFile) {
        snprintf(path, sizeof path, "%s", doc->pOutputFile);
    } else {
        char folder[900], printer[64];
        spool_folder(folder, sizeof folder);
        mkdir(folder, 0777);
        snprintf(printer, sizeof printer, "%s", printers[i]);
        for (char *c = printer; *c; c++) if (*c == '/' || *c == '\\') *c = '_';
        snprintf(path, sizeof path, "%s/%s-%d-%u.prn", folder, printer, (int)getpid(), job);
    }
    memcpy(jobs[i].path, path, sizeof path);
    snprintf(jobs[i].part, sizeof jobs[i].part, "%s.part", path);
    jobs[i].file = fopen(jobs[i].part, "wb");
    return jobs[i].file ? job : 0;
}

BOOL StartPagePrinter(intptr_t h)
{
    intptr_t i = job_slot(h);
    if (i < 0 || !jobs[i].file) { errno = ERROR_INVALID_HANDLE; return 0; }
    return 1;
}

BOOL WritePrinter(intptr_t h, const void *buffer, uint32_t count, uint32_t *written)
{
    intptr_t i = job_slot(h);
    if (written) *written = 0;
    if (i < 0 || !jobs[i].file) { errno = ERROR_INVALID_HANDLE; return 0; }
    size_t done = count ? fwrite(buffer, 1, count, jobs[i].file) : 0;
    if (written) *written = (uint32_t)done;
    return done == count;
}

BOOL EndPagePrinter(intptr_t h)
{
    intptr_t i = job_slot(h);
    if (i < 0 || !jobs[i].file) { errno = ERROR_INVALID_HANDLE; return 0; }
    return 1;
}

BOOL EndDocPrinter(intptr_t h)
{
    intptr_t i = job_slot(h);
    if (i < 0 || !jobs[i].file) { errno = ERROR_INVALID_HANDLE; return 0; }
    int failed = fclose(jobs[i].file) != 0;
    jobs[i].file = 0;
    if (rename(jobs[i].part, jobs[i].path) != 0) failed = 1;
    return !failed;
}

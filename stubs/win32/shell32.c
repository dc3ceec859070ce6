/* Stand-in for the Windows shell32.dll (outside code), built by win32.proj into bin/libshell32.so.
   SHFileOperationA with FO_DELETE, the way the client sends a file to the Recycle Bin (007
   WindowStuff.Recycle): each file of the list pFrom (ended by two NULs; Windows backslashes taken as
   separators) goes, with FOF_ALLOWUNDO, into the user's trash folder ($XDG_DATA_HOME/Trash/files,
   else ~/.local/share/Trash/files), under a new name when one of that name is there already;
   without FOF_ALLOWUNDO it is deleted. Other operations are refused. The result is 0 when every file
   went.
   FindExecutable, which names the program registered to open a file. This machine has no Windows file
   associations, so only a program file is its own executable; any other existing file has no
   association (SE_ERR_NOASSOC, an empty result) and the caller falls back to its own choice of program.
   A missing file gives SE_ERR_FNF. */
#include <errno.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>
#include <strings.h>

#define FO_DELETE 3
#define FOF_ALLOWUNDO 0x40

typedef struct {
    int32_t hwnd;
    int32_t wFunc;
    const char *pFrom;
    const char *pTo;
    int16_t fFlags;
    int32_t fAnyOperationsAborted;
    int32_t hNameMappings;
    const char *lpszProgressTitle;
} SHFILEOPSTRUCTA;

static void make_dirs(char *path) {
    for (char *p = path + 1; *p; p++) {
        if (*p == '/') { *p = 0; mkdir(path, 0700); *p = '/'; }
    }
    mkdir(path, 0700);
}

static int copy_file(const char *from, const char *to) {
    FILE *in = fopen(from, "rb"), *out;
    char buffer[65536];
    size_t n;
    if (!in) return -1;
    out = fopen(to, "wb");
    if (!out) { fclose(in); return -1; }
    while ((n = fread(buffer, 1, sizeof buffer, in)) > 0) {
        if (fwrite(buffer, 1, n, out) != n) { fclose(in); fclose(out); return -1; }
    }
    fclose(in);
    return fclose(out);
}

static int to_trash(const char *file) {
    char folder[4096], target[4200];
    const char *data = getenv("XDG_DATA_HOME"), *home = getenv("HOME"), *name = strrchr(file, '/');
    if (data && *data) snprintf(folder, sizeof folder, "%s/Trash/files", data);
    else snprintf(folder, sizeof folder, "%s/.local/share/Trash/files", home ? home : "/tmp");
    make_dirs(folder);
    name = name ? name + 1 : file;
    snprintf(target, sizeof target, "%s/%s", folder, name);
    for (int i = 2; access(target, F_OK) == 0; i++) snprintf(target, sizeof target, "%s/%s.%d", folder, name, i);
    if (rename(file, target) == 0) return 0;
    if (errno != EXDEV || copy_file(file, target) != 0) return -1;
    return unlink(file);
}

int32_t SHFileOperationA(SHFILEOPSTRUCTA *op) {
    int32_t result = 0;
    if (!op || op->wFunc != FO_DELETE || !op->pFrom) return 1;
    for (const char *entry = op->pFrom; *entry; entry += strlen(entry) + 1) {
        char path[4096];
        snprintf(path, sizeof path, "%s", entry);
        for (char *p = path; *p; p++) if (*p == '\\') *p = '/';
        if ((op->fFlags & FOF_ALLOWUNDO) ? to_trash(path) != 0 : unlink(path) != 0) result = 2;
    }
    return result;
}
#define SE_ERR_FNF 2
#define SE_ERR_NOASSOC 31

static int is_program(const char *file)
{
    size_t n = strlen(file);
    return n > 4 && strcasecmp(file + n - 4, ".exe") == 0;
}

int32_t FindExecutableA(const char *lpFile, const char *lpDirectory, char *lpResult)
{
    if (lpResult) lpResult[0] = 0;
    if (lpFile == NULL || access(lpFile, F_OK) != 0) return SE_ERR_FNF;
    if (!is_program(lpFile)) return SE_ERR_NOASSOC;
    if (lpResult) strcpy(lpResult, lpFile);
    return 42;
}

int32_t FindExecutable(const char *lpFile, const char *lpDirectory, char *lpResult)
{
    return FindExecutableA(lpFile, lpDirectory, lpResult);
}

/* The UTF-16 form: the same answer, the file name narrowed to ASCII for the checks. */
int32_t FindExecutableW(const uint16_t *lpFile, const uint16_t *lpDirectory, uint16_t *lpResult)
{
    char file[1024];
    size_t i = 0;
    if (lpResult) lpResult[0] = 0;
    if (lpFile == NULL) return SE_ERR_FNF;
    for (; lpFile[i] && i < sizeof file - 1; i++) file[i] = (char)lpFile[i];
    file[i] = 0;
    int32_t rc = FindExecutableA(file, NULL, NULL);
    if (rc > 32 && lpResult) {
        for (i = 0; lpFile[i]; i++) lpResult[i] = lpFile[i];
        lpResult[i] = 0;
    }
    return rc;
}
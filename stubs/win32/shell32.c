/* Stand-in for the Windows shell32.dll (outside code), built by win32.proj into bin/libshell32.so:
   FindExecutable, which names the program registered to open a file. This machine has no Windows file
   associations, so only a program file is its own executable; any other existing file has no
   association (SE_ERR_NOASSOC, an empty result) and the caller falls back to its own choice of program.
   A missing file gives SE_ERR_FNF. */
#include <stdint.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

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

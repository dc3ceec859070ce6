/* Stand-in for the Windows kernel32.dll (outside code), built by win32.proj into bin/libkernel32.so: the
   functions the client declares, answered from this machine (Linux sysinfo, /proc, uname). */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <sys/sysinfo.h>
#include <time.h>
#include <unistd.h>

typedef int32_t BOOL;

void Sleep(uint32_t dwMilliseconds)
{
    struct timespec ts = { dwMilliseconds / 1000, (long)(dwMilliseconds % 1000) * 1000000L };
    nanosleep(&ts, 0);
}

void *GetCurrentProcess(void) { return (void *)(intptr_t)-1; }

/* Copies s into buf (size in characters); Windows conventions for the length returned. */
static uint32_t put(char *buf, uint32_t size, const char *s)
{
    uint32_t n = (uint32_t)strlen(s);
    if (!buf || size <= n) return n + 1;
    memcpy(buf, s, n + 1);
    return n;
}

BOOL GetComputerNameA(char *lpBuffer, uint32_t *nSize)
{
    char host[256] = "";
    gethostname(host, sizeof host - 1);
    uint32_t n = (uint32_t)strlen(host);
    if (!nSize || !lpBuffer || *nSize <= n) { if (nSize) *nSize = n + 1; return 0; }
    memcpy(lpBuffer, host, n + 1);
    *nSize = n;
    return 1;
}

/* The "system directory" is the folder holding these Windows DLL stand-ins. */
uint32_t GetSystemDirectoryA(char *lpBuffer, uint32_t uSize)
{
    Dl_info info;
    char dir[4096] = "";
    if (dladdr((void *)GetSystemDirectoryA, &info) && info.dli_fname) {
        strncpy(dir, info.dli_fname, sizeof dir - 1);
        char *slash = strrchr(dir, '/');
        if (slash) *slash = 0;
    }
    return put(lpBuffer, uSize, dir);
}

typedef struct {
    uint16_t wProcessorArchitecture, wReserved;
    uint32_t dwPageSize;
    void *lpMinimumApplicationAddress, *lpMaximumApplicationAddress;
    uintptr_t dwActiveProcessorMask;
    uint32_t dwNumberOfProcessors, dwProcessorType, dwAllocationGranularity;
    uint16_t wProcessorLevel, wProcessorRevision;
} SYSTEM_INFO;

void GetSystemInfo(SYSTEM_INFO *si)
{
    long n = sysconf(_SC_NPROCESSORS_ONLN);
    memset(si, 0, sizeof *si);
#if defined(__x86_64__)
    si->wProcessorArchitecture = 9;   /* PROCESSOR_ARCHITECTURE_AMD64 */
    si->dwProcessorType = 8664;       /* PROCESSOR_AMD_X8664 */
#elif defined(__aarch64__)
    si->wProcessorArchitecture = 12;  /* PROCESSOR_ARCHITECTURE_ARM64 */
    si->dwProcessorType = 0;
#else
    si->wProcessorArchitecture = 0;   /* PROCESSOR_ARCHITECTURE_INTEL */
    si->dwProcessorType = 586;
#endif
    si->dwPageSize = (uint32_t)sysconf(_SC_PAGESIZE);
    si->dwNumberOfProcessors = n > 0 ? (uint32_t)n : 1;
    si->dwActiveProcessorMask = n >= (long)(8 * sizeof(uintptr_t)) ? ~(uintptr_t)0 : (((uintptr_t)1 << n) - 1);
    si->dwAllocationGranularity = 65536;
    si->lpMinimumApplicationAddress = (void *)(uintptr_t)65536;
    si->lpMaximumApplicationAddress = (void *)(uintptr_t)(sizeof(void *) == 8 ? 0x7FFFFFFEFFFFULL : 0x7FFEFFFFUL);
}

typedef struct {
    uint32_t dwLength, dwMemoryLoad;
    uint64_t ullTotalPhys, ullAvailPhys, ullTotalPageFile, ullAvailPageFile, ullTotalVirtual, ullAvailVirtual, ullAvailExtendedVirtual;
} MEMORYSTATUSEX;

static uint64_t meminfo_kb(const char *key)
{
    FILE *f = fopen("/proc/meminfo", "r");
    char line[256];
    unsigned long long v = 0;
    size_t kl = strlen(key);
    if (!f) return 0;
    while (fgets(line, sizeof line, f))
        if (!strncmp(line, key, kl) && line[kl] == ':') { sscanf(line + kl + 1, "%llu", &v); break; }
    fclose(f);
    return v;
}

static uint64_t process_vm_bytes(void)
{
    FILE *f = fopen("/proc/self/status", "r");
    char line[256];
    unsigned long long v = 0;
    if (!f) return 0;
    while (fgets(line, sizeof line, f))
        if (!strncmp(line, "VmSize:", 7)) { sscanf(line + 7, "%llu", &v); break; }
    fclose(f);
    return (uint64_t)v * 1024;
}

/* Page file = physical memory plus swap, as Windows counts its commit limit. */
BOOL GlobalMemoryStatusEx(MEMORYSTATUSEX *m)
{
    struct sysinfo si;
    if (!m || sysinfo(&si) != 0) return 0;
    uint64_t unit = si.mem_unit ? si.mem_unit : 1;
    uint64_t total = (uint64_t)si.totalram * unit;
    uint64_t avail = meminfo_kb("MemAvailable") * 1024;
    if (!avail) avail = ((uint64_t)si.freeram + si.bufferram) * unit;
    m->ullTotalPhys = total;
    m->ullAvailPhys = avail;
    m->ullTotalPageFile = total + (uint64_t)si.totalswap * unit;
    m->ullAvailPageFile = avail + (uint64_t)si.freeswap * unit;
    m->ullTotalVirtual = sizeof(void *) == 8 ? 0x7FFFFFFE0000ULL : 0x7FFE0000ULL;
    uint64_t used = process_vm_bytes();
    m->ullAvailVirtual = used < m->ullTotalVirtual ? m->ullTotalVirtual - used : 0;
    m->ullAvailExtendedVirtual = 0;
    m->dwMemoryLoad = total ? (uint32_t)((total - avail) * 100 / total) : 0;
    return 1;
}

/*
 * CopyFileExA and GetLastError, which only the client setup (024 FenriLor, FileCopy) declares. The copy is made with read/write; the progress
 * routine is called as Windows calls it (once with CALLBACK_STREAM_SWITCH, then with
 * CALLBACK_CHUNK_FINISHED after each chunk) and its answer is followed (PROGRESS_CANCEL deletes
 * the copy, PROGRESS_STOP keeps it, both fail the call with ERROR_REQUEST_ABORTED; PROGRESS_QUIET
 * stops the calls). The permission bits and the last write time go with the copy, as Windows
 * copies attributes and times. Windows paths are taken with backslashes turned into slashes.
 */
#include <errno.h>
#include <fcntl.h>
#include <stdint.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>

typedef uint32_t (*LPPROGRESS_ROUTINE)(int64_t TotalFileSize, int64_t TotalBytesTransferred,
                                       int64_t StreamSize, int64_t StreamBytesTransferred,
                                       uint32_t dwStreamNumber, uint32_t dwCallbackReason,
                                       void *hSourceFile, void *hDestinationFile, void *lpData);

#define COPY_FILE_FAIL_IF_EXISTS 0x1
#define CALLBACK_CHUNK_FINISHED 0
#define CALLBACK_STREAM_SWITCH 1
#define PROGRESS_CONTINUE 0
#define PROGRESS_CANCEL 1
#define PROGRESS_STOP 2
#define PROGRESS_QUIET 3
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_PATH_NOT_FOUND 3
#define ERROR_ACCESS_DENIED 5
#define ERROR_WRITE_FAULT 29
#define ERROR_FILE_EXISTS 80
#define ERROR_REQUEST_ABORTED 1235

static __thread uint32_t last_error;

uint32_t GetLastError(void) { return last_error; }

static int local_path(const char *in, char *out, size_t size)
{
    size_t i;
    if (in == NULL || strlen(in) >= size) return 0;
    for (i = 0; in[i] != '\0'; i++) out[i] = in[i] == '\\' ? '/' : in[i];
    out[i] = '\0';
    return 1;
}

static uint32_t error_of(int e)
{
    return e == ENOENT ? ERROR_FILE_NOT_FOUND : e == ENOTDIR ? ERROR_PATH_NOT_FOUND
         : e == EEXIST ? ERROR_FILE_EXISTS : e == EACCES || e == EPERM ? ERROR_ACCESS_DENIED
         : ERROR_WRITE_FAULT;
}

int32_t CopyFileExA(const char *lpExistingFileName, const char *lpNewFileName,
                    LPPROGRESS_ROUTINE lpProgressRoutine, void *lpData, int32_t *pbCancel,
                    uint32_t dwCopyFlags)
{
    char src[4096], dst[4096], buf[65536];
    struct stat st;
    int in, out, quiet = 0, answer = PROGRESS_CONTINUE;
    int64_t done = 0;
    ssize_t n;

    if (!local_path(lpExistingFileName, src, sizeof src) || !local_path(lpNewFileName, dst, sizeof dst)) {
        last_error = ERROR_PATH_NOT_FOUND;
        return 0;
    }
    in = open(src, O_RDONLY);
    if (in < 0 || fstat(in, &st) != 0) {
        last_error = error_of(errno);
        if (in >= 0) close(in);
        return 0;
    }
    out = open(dst, O_WRONLY | O_CREAT | O_TRUNC | ((dwCopyFlags & COPY_FILE_FAIL_IF_EXISTS) ? O_EXCL : 0),
               st.st_mode & 07777);
    if (out < 0) {
        last_error = error_of(errno);
        close(in);
        return 0;
    }
    if (lpProgressRoutine)
        answer = lpProgressRoutine(st.st_size, 0, st.st_size, 0, 1, CALLBACK_STREAM_SWITCH, NULL, NULL, lpData);
    while (answer != PROGRESS_CANCEL && answer != PROGRESS_STOP && !(pbCancel && *pbCancel)) {
        if (answer == PROGRESS_QUIET) quiet = 1;
        n = read(in, buf, sizeof buf);
        if (n == 0) break;
        if (n < 0 || write(out, buf, (size_t)n) != n) {
            last_error = error_of(errno);
            close(in); close(out); unlink(dst);
            return 0;
        }
        done += n;
        if (lpProgressRoutine && !quiet)
            answer = lpProgressRoutine(st.st_size, done, st.st_size, done, 1, CALLBACK_CHUNK_FINISHED, NULL, NULL, lpData);
    }
    close(in);
    if (answer == PROGRESS_CANCEL || answer == PROGRESS_STOP || (pbCancel && *pbCancel)) {
        close(out);
        if (answer != PROGRESS_STOP) unlink(dst);
        last_error = ERROR_REQUEST_ABORTED;
        return 0;
    }
    {
        struct timespec times[2] = { st.st_atim, st.st_mtim };
        futimens(out, times);
    }
    fchmod(out, st.st_mode & 07777);
    close(out);
    return 1;
}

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

/* Stand-in for the Windows advapi32.dll (outside code), built by win32.proj into bin/libadvapi32.so:
   GetUserNameA answers with the signed-on Linux user. */
#include <pwd.h>
#include <stdint.h>
#include <string.h>
#include <unistd.h>

int32_t GetUserNameA(char *lpBuffer, uint32_t *pcbBuffer)
{
    struct passwd *pw = getpwuid(geteuid());
    const char *name = pw && pw->pw_name ? pw->pw_name : "";
    uint32_t n = (uint32_t)strlen(name);
    if (!pcbBuffer || !lpBuffer || *pcbBuffer < n + 1) { if (pcbBuffer) *pcbBuffer = n + 1; return 0; }
    memcpy(lpBuffer, name, n + 1);
    *pcbBuffer = n + 1;
    return 1;
}

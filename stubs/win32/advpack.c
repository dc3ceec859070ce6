/* Stand-in for the Windows advpack.dll (outside code), built by win32.proj into bin/libadvpack.so:
   IsNTAdmin is nonzero when the program runs as the machine's administrator (root). */
#include <stdint.h>
#include <unistd.h>

int32_t IsNTAdmin(uint32_t dwReserved, uint32_t *lpdwReserved) { return geteuid() == 0; }

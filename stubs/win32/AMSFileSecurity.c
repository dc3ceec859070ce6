/*
 * Stand-in for AMSFileSecurity.dll, the native helper the client setup (024 FenriLor,
 * FileSecurity.AddAccessRights) calls to give an account rights on the client's folder.
 * Built into bin/libAMSFileSecurity.so. Here an account's rights become the folder's Unix
 * permission bits: the read, write and execute/traverse parts of the Windows access mask give
 * r, w and x; "Everyone" and "Users" get them as group and others, any other account as owner.
 * A Windows path (backslashes) is taken with its backslashes turned into slashes.
 * Returns TRUE (1) when the permissions were set, FALSE (0) when the path is not there.
 */
#include <string.h>
#include <strings.h>
#include <sys/stat.h>

#define GENERIC_READ    0x80000000u
#define GENERIC_WRITE   0x40000000u
#define GENERIC_EXECUTE 0x20000000u
#define GENERIC_ALL     0x10000000u
#define FILE_READ_DATA  0x0001u
#define FILE_WRITE_DATA 0x0002u
#define FILE_APPEND_DATA 0x0004u
#define FILE_EXECUTE    0x0020u

int AddAccessRights(const char *strFileName, const char *strAccountName, int dwAccessMask)
{
    char path[4096];
    struct stat st;
    unsigned mask = (unsigned)dwAccessMask;
    mode_t bits = 0, mode;
    size_t i;

    if (strFileName == NULL || strlen(strFileName) >= sizeof path)
        return 0;
    for (i = 0; strFileName[i] != '\0'; i++)
        path[i] = strFileName[i] == '\\' ? '/' : strFileName[i];
    path[i] = '\0';
    if (stat(path, &st) != 0)
        return 0;

    if (mask & (GENERIC_ALL | GENERIC_READ | FILE_READ_DATA))
        bits |= 4;
    if (mask & (GENERIC_ALL | GENERIC_WRITE | FILE_WRITE_DATA | FILE_APPEND_DATA))
        bits |= 2;
    if (mask & (GENERIC_ALL | GENERIC_EXECUTE | FILE_EXECUTE))
        bits |= 1;

    if (strAccountName != NULL &&
        (strcasecmp(strAccountName, "Everyone") == 0 || strcasecmp(strAccountName, "Users") == 0))
        mode = st.st_mode | (bits << 3) | bits;
    else
        mode = st.st_mode | (bits << 6);
    return chmod(path, mode & 07777) == 0;
}

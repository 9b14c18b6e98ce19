/* Stand-in for the Windows CE device's Coredll.dll, built as libCoredll.so so that
 * Mono's DllImport("Coredll.dll") finds it. A named mutex is a lock on /tmp/Coredll.<name>.lock:
 * it is seen by every process on the machine and is freed when its handle closes or its process ends.
 * The last error is errno, where Mono's DllImport SetLastError:=True reads it on Linux. */
#include <errno.h>
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <sys/file.h>
#include <unistd.h>

#define ERROR_ALREADY_EXISTS 183

typedef struct {
    int32_t nLength;
    void *lpSecurityDescriptor;
    int32_t bInheritHandle;
} SECURITY_ATTRIBUTES;

intptr_t CreateMutex(SECURITY_ATTRIBUTES *lpsa, int32_t bInitialOwner, const char *lpName)
{
    char path[4096];
    if (lpName == NULL) { /* an unnamed mutex is new every time */
        int fd = open("/dev/null", O_RDONLY | O_CLOEXEC);
        errno = 0;
        return fd < 0 ? 0 : fd;
    }
    snprintf(path, sizeof path, "/tmp/Coredll.%s.lock", lpName);
    int fd = open(path, O_RDONLY | O_CREAT | O_CLOEXEC, 0666);
    if (fd < 0)
        return 0;
    errno = flock(fd, LOCK_EX | LOCK_NB) == 0 ? 0 : ERROR_ALREADY_EXISTS;
    return fd;
}

int32_t GetLastError(void) { return errno; }

int CloseHandle(intptr_t handle) { return close((int)handle) == 0; }

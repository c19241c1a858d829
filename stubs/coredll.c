/* Stand-in for Windows CE's coredll.dll, built as libcoredll.so beside VALDEBEX.exe: only the
 * functions the program calls. A handle is a file descriptor plus one, so 0 stays "no handle".
 * A named event is a lock file in /tmp; a second holder of the name, in this process or
 * another, gets ERROR_ALREADY_EXISTS. A device name such as "GPI5:" opens the path held in
 * the environment variable of that name. */
#include <dlfcn.h>
#include <errno.h>
#include <fcntl.h>
#include <spawn.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/file.h>
#include <unistd.h>

#define ERROR_ALREADY_EXISTS 183

extern char **environ;

intptr_t CreateEvent(void *security, int manualReset, int initialState, const char *name)
{
    char path[4096];
    int fd, exists = 0;

    if (name == NULL)
        fd = open("/dev/null", O_RDONLY | O_CLOEXEC);
    else {
        snprintf(path, sizeof path, "/tmp/coredll-event-%s", name);
        fd = open(path, O_RDWR | O_CREAT | O_CLOEXEC, 0600);
        if (fd >= 0) {
            /* Every holder keeps a shared lock; an exclusive one is free only to the first. */
            exists = flock(fd, LOCK_EX | LOCK_NB) != 0;
            flock(fd, LOCK_SH);
        }
    }
    if (fd < 0)
        return 0;
    errno = exists ? ERROR_ALREADY_EXISTS : 0;
    return fd + 1;
}

int SetEvent(intptr_t event) { return event > 0; }

int ResetEvent(intptr_t event) { return event > 0; }

int CloseHandle(intptr_t handle)
{
    return handle > 0 && close((int)handle - 1) == 0;
}

/* Starts the program found on PATH. The command line is one argument, with CE's backslashes
 * turned into slashes so that a path in it names the same file here. */
int CreateProcess(const char *image, const char *cmdLine, void *pa, void *ta, int inherit,
                  int flags, void *env, void *dir, unsigned char *si, intptr_t *pi)
{
    char *arg = strdup(cmdLine ? cmdLine : "");
    char *argv[] = {(char *)image, arg, NULL};
    pid_t pid;
    int rc;

    for (char *c = arg; *c; c++)
        if (*c == '\\')
            *c = '/';
    rc = posix_spawnp(&pid, image, NULL, NULL, argv, environ);
    free(arg);
    if (rc != 0)
        return 0;
    if (pi) {
        pi[0] = 0;
        pi[1] = 0;
        pi[2] = pid;
        pi[3] = 0;
    }
    return 1;
}

intptr_t CreateFile(const char *device, int access, int share, int security, int create,
                    int flags, int template)
{
    char name[256];
    const char *path;
    int fd;

    snprintf(name, sizeof name, "%s", device);
    name[strcspn(name, ":")] = '\0';
    path = getenv(name);
    if (path == NULL)
        return -1;
    fd = open(path, O_RDWR | O_CLOEXEC);
    return fd < 0 ? -1 : fd + 1;
}

int WriteFile(intptr_t file, const void *data, int size, int *written, int overlapped)
{
    ssize_t n = file > 0 ? write((int)file - 1, data, size) : -1;

    *written = n < 0 ? 0 : (int)n;
    return n >= 0;
}

/* Moves the X pointer; libX11 is loaded only when a dialog asks for this. */
int SetCursorPos(int x, int y)
{
    void *x11 = dlopen("libX11.so.6", RTLD_LAZY);
    void *(*openDisplay)(const char *);
    unsigned long (*rootWindow)(void *);
    int (*warpPointer)(void *, unsigned long, unsigned long, int, int, unsigned, unsigned, int, int);
    int (*closeDisplay)(void *);
    void *display;

    if (x11 == NULL)
        return 0;
    openDisplay = (void *(*)(const char *))dlsym(x11, "XOpenDisplay");
    rootWindow = (unsigned long (*)(void *))dlsym(x11, "XDefaultRootWindow");
    warpPointer = (int (*)(void *, unsigned long, unsigned long, int, int, unsigned, unsigned, int, int))dlsym(x11, "XWarpPointer");
    closeDisplay = (int (*)(void *))dlsym(x11, "XCloseDisplay");
    display = openDisplay ? openDisplay(NULL) : NULL;
    if (display == NULL)
        return 0;
    warpPointer(display, 0, rootWindow(display), 0, 0, 0, 0, x, y);
    closeDisplay(display);
    return 1;
}

/*
 * Stand-in for the Windows kernel32 named-pipe calls that AttachFec's Form1 makes, for Linux.
 * A pipe name \\.\pipe\NAME is the Unix-domain socket NAME in the folder named by the
 * environment variable PIPE_DIR (default /tmp), in message mode (SOCK_SEQPACKET) as a FEC's
 * command pipe is. Handles are socket descriptors.
 * Exports exactly the entry points AttachFec declares in Kernel32.vb.
 */
#include <errno.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>
#include <sys/eventfd.h>
#include <sys/ioctl.h>
#include <sys/socket.h>
#include <sys/un.h>

static int pipe_connect(const char *pipeName)
{
    struct sockaddr_un addr;
    const char *dir = getenv("PIPE_DIR");
    const char *name = strrchr(pipeName, '\\');
    int fd;

    name = name ? name + 1 : pipeName;
    memset(&addr, 0, sizeof addr);
    addr.sun_family = AF_UNIX;
    snprintf(addr.sun_path, sizeof addr.sun_path, "%s/%s", dir ? dir : "/tmp", name);
    if ((fd = socket(AF_UNIX, SOCK_SEQPACKET, 0)) < 0)
        return -1;
    if (connect(fd, (struct sockaddr *)&addr, sizeof addr) < 0) {
        int err = errno;
        close(fd);
        errno = err;
        return -1;
    }
    return fd;
}

/* answers whether a server listens on the pipe */
int WaitNamedPipe(const char *name, int timeout)
{
    int fd = pipe_connect(name);
    (void)timeout;
    if (fd < 0)
        return 0;
    close(fd);
    return 1;
}

/* connects to the pipe; -1 (invalid handle) with errno set otherwise */
intptr_t CreateFile(const char *name, int access, int share, void *sa, int disposition, int flags, void *tmpl)
{
    (void)access; (void)share; (void)sa; (void)disposition; (void)flags; (void)tmpl;
    return pipe_connect(name);
}

intptr_t WriteFile(intptr_t h, const char *buf, int n, int *written, void *overlapped)
{
    ssize_t sent = 0, r;
    (void)overlapped;
    while (sent < n) {
        r = send((int)h, buf + sent, n - sent, MSG_NOSIGNAL);
        if (r < 0)
            break;
        sent += r;
    }
    *written = (int)sent;
    return sent == n;
}

/* reads up to n bytes and ends the text with a NUL */
intptr_t ReadFile(intptr_t h, char *buf, int n, int *nread, void *overlapped)
{
    ssize_t r = read((int)h, buf, n);
    (void)overlapped;
    *nread = r > 0 ? (int)r : 0;
    buf[*nread] = 0;
    return r > 0;
}

/* answers in *avail how many bytes wait to be read */
int PeekNamedPipe(intptr_t h, char *buf, int size, int bytesRead, int *avail, int bytesLeft)
{
    int n = 0;
    (void)buf; (void)size; (void)bytesRead; (void)bytesLeft;
    if (h <= 0 || ioctl((int)h, FIONREAD, &n) < 0) {
        *avail = 0;
        return 0;
    }
    *avail = n;
    return 1;
}

int CreateEvent(void *sa, int manualReset, int initialState, const char *name)
{
    (void)sa; (void)manualReset; (void)name;
    return eventfd(initialState ? 1 : 0, 0);
}

int CloseHandle(intptr_t h)
{
    return close((int)h) == 0;
}

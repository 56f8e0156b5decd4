/* Stand-in for a serial line's modem-control lines on a pseudo-terminal, so that Mono's
 * SerialPort.Open succeeds on the adapter stand-in's pty: a pty refuses the modem-line ioctls
 * (TIOCMGET, TIOCMBIS, TIOCMBIC, TIOCMSET) with ENOTTY, and this answers them as a serial line
 * with no lines set. Loaded with LD_PRELOAD; every other ioctl goes through unchanged. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <unistd.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real)(int, unsigned long, ...);
    va_list ap;
    void *arg;
    int r;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real)
        real = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    r = real(fd, request, arg);
    if (r == -1 && errno == ENOTTY && isatty(fd) &&
        (request == TIOCMGET || request == TIOCMBIS || request == TIOCMBIC || request == TIOCMSET)) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return r;
}

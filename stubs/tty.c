/* Stand-in for a serial line's settings and modem-control lines on a pseudo-terminal, so that
 * Mono's SerialPort.Open succeeds on the adapter stand-in's pty, each time it is opened. A pty
 * refuses the modem-line ioctls (TIOCMGET, TIOCMBIS, TIOCMBIC, TIOCMSET) with ENOTTY: these are
 * answered as a serial line with no lines set. A pty also keeps its own character size and parity,
 * which glibc's tcsetattr reports as EINVAL: the other settings have been applied, so that is
 * answered as done. Loaded with LD_PRELOAD; everything else goes through unchanged. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <sys/stat.h>
#include <sys/sysmacros.h>
#include <termios.h>

/* Unix98 pty slaves have the major device numbers 136 to 143. */
static int is_pty(int fd)
{
    struct stat st;
    return fstat(fd, &st) == 0 && S_ISCHR(st.st_mode) && major(st.st_rdev) >= 136 && major(st.st_rdev) <= 143;
}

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
    if (r == -1 && errno == ENOTTY && is_pty(fd) &&
        (request == TIOCMGET || request == TIOCMBIS || request == TIOCMBIC || request == TIOCMSET)) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return r;
}

int tcsetattr(int fd, int actions, const struct termios *settings)
{
    static int (*real)(int, int, const struct termios *);
    int r;

    if (!real)
        real = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
    r = real(fd, actions, settings);
    if (r == -1 && errno == EINVAL && is_pty(fd))
        return 0;
    return r;
}

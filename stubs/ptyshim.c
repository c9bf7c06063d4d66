/*
 * Stand-in for a serial adapter's modem-control lines and parity bit, loaded with LD_PRELOAD by
 * stubs/devices.
 * Mono's SerialPort.Open sets DTR and RTS through the TIOCM* ioctls, which a pseudo-terminal
 * refuses with ENOTTY. This lets just those requests succeed on a terminal that refuses them (a
 * pty), reporting no line raised, and passes every other call on unchanged. A pty also has no
 * parity bit: glibc's tcsetattr finds PARENB dropped and reports EINVAL, which fails the second
 * SerialPort.Open with parity in one process; on a pty that report is taken as success.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <string.h>
#include <sys/ioctl.h>
#include <termios.h>
#include <unistd.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list args;
    void *arg;
    int rc;

    va_start(args, request);
    arg = va_arg(args, void *);
    va_end(args);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    rc = real_ioctl(fd, request, arg);
    if (rc == -1 && errno == ENOTTY && isatty(fd)
        && (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return rc;
}

int tcsetattr(int fd, int actions, const struct termios *termios)
{
    static int (*real_tcsetattr)(int, int, const struct termios *);
    const char *name;
    int rc;

    if (!real_tcsetattr)
        real_tcsetattr = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
    rc = real_tcsetattr(fd, actions, termios);
    name = ttyname(fd);
    if (rc == -1 && errno == EINVAL && name && strncmp(name, "/dev/pts/", 9) == 0)
        return 0;
    return rc;
}

/*
 * Stand-in for the modem lines of a serial device. The serial devices that the program talks to
 * (the EAS unit and the monitors) stand in here as pseudo-terminal pairs from socat; a
 * pseudo-terminal has no DTR or RTS line, so the ioctls that set or read those lines fail with
 * ENOTTY, and Mono's SerialPort then refuses to open the port. Preloaded (LD_PRELOAD) by
 * tests/run, this makes those calls succeed on such a device, every line reading low; any other
 * call goes through unchanged.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    va_start(ap, request);
    void *arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    int rc = real_ioctl(fd, request, arg);
    if (rc == -1 && errno == ENOTTY &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return rc;
}

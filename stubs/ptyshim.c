/* Stand-in for a serial port's modem lines and baud-rate divisor, which a pseudo-terminal lacks.
 * Loaded with LD_PRELOAD into mono, it turns an ENOTTY failure of the modem-line and serial-info
 * ioctls into success (a zeroed result for the two GETs), so that SerialPort.Open() and a custom
 * rate such as 1,000,000 baud work on the device stand-in's pty.
 * Build: gcc -shared -fPIC -o ptyshim.so ptyshim.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <string.h>
#include <sys/ioctl.h>
#include <linux/serial.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    void *arg;
    int ret;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    ret = real_ioctl(fd, request, arg);
    if (ret != -1 || errno != ENOTTY)
        return ret;
    switch (request) {
    case TIOCMGET:
        memset(arg, 0, sizeof(int));
        return 0;
    case TIOCGSERIAL:
        memset(arg, 0, sizeof(struct serial_struct));
        return 0;
    case TIOCMSET:
    case TIOCMBIS:
    case TIOCMBIC:
    case TIOCSSERIAL:
        return 0;
    }
    return ret;
}

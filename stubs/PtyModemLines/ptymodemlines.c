/* Stand-in for a serial line's modem lines on a pseudo-terminal (LD_PRELOAD, README.md).
 * Mono's SerialPort reads and sets the modem lines (DTR, RTS) with ioctl when it opens a port.
 * A pseudo-terminal has none: newer kernels answer ENOTTY there, which Mono turns into
 * "Inappropriate ioctl for device". Where the real call fails so, this answers as a line
 * with no modem lines set. Build: gcc -shared -fPIC -o ptymodemlines.so ptymodemlines.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, void *);
    va_list args;
    va_start(args, request);
    void *arg = va_arg(args, void *);
    va_end(args);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    int result = real_ioctl(fd, request, arg);
    if (result == -1 && errno == ENOTTY &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return result;
}

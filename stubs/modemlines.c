/* Stand-in for a serial port's modem lines (DTR, RTS, ...), which a pseudo-terminal lacks: answers
   TIOCMGET, TIOCMSET, TIOCMBIS and TIOCMBIC with success when the real ioctl fails with ENOTTY, so
   that SerialPort.Open works on the pty of the sensor stand-in. Preloaded into mono (LD_PRELOAD). */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list arguments;
    void *argument;
    int result;

    va_start(arguments, request);
    argument = va_arg(arguments, void *);
    va_end(arguments);
    if (!real_ioctl) real_ioctl = dlsym(RTLD_NEXT, "ioctl");

    result = real_ioctl(fd, request, argument);
    if (result == -1 && errno == ENOTTY
        && (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET) *(int *)argument = 0;
        return 0;
    }
    return result;
}

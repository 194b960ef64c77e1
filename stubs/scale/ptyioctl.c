/* LD_PRELOAD helper for the scale simulator. Mono's SerialPort asks for the modem lines
 * (TIOCMGET/TIOCMSET/TIOCMBIS/TIOCMBIC) when it opens a port; a pseudo-terminal has none and
 * answers "Inappropriate ioctl for device", so the open fails. When the real call fails for one
 * of those four requests this answers success (DTR, RTS, CTS, DSR and CD up); every other call
 * goes to the real ioctl unchanged. Built by stubs/start.sh. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    void *arg;
    int r;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    r = real_ioctl(fd, request, arg);
    if (r == -1 && (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET && arg)
            *(int *)arg = TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR | TIOCM_CD;
        return 0;
    }
    return r;
}

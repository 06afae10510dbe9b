/* Stand-in for a serial line's modem-control hardware on a pseudo-terminal.
 * Mono's SerialPort sets DTR/RTS (TIOCMBIS/TIOCMBIC) and reads the pins (TIOCMGET) when it opens a
 * port; a pty has no such lines and the kernel answers ENOTTY (EINVAL before Linux 5.13), so Open
 * fails. Loaded with LD_PRELOAD, this library keeps the output pins per descriptor and reports the
 * far end's pins (CTS, DSR, CD) as present, the way a cable to a powered device does. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <termios.h>
#include <unistd.h>

#define MAXFD 4096
static int pins[MAXFD];

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real)(int, unsigned long, ...);
    va_list ap;
    void *arg;
    int rc, saved;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real)
        real = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    rc = real(fd, request, arg);
    if (rc != -1 || (errno != ENOTTY && errno != EINVAL) || fd < 0 || fd >= MAXFD)
        return rc;
    if (request != TIOCMGET && request != TIOCMSET && request != TIOCMBIS && request != TIOCMBIC)
        return rc;
    saved = errno;
    if (!isatty(fd)) {
        errno = saved;
        return rc;
    }
    switch (request) {
    case TIOCMGET: *(int *)arg = pins[fd] | TIOCM_CTS | TIOCM_DSR | TIOCM_CD; break;
    case TIOCMSET: pins[fd] = *(int *)arg & (TIOCM_DTR | TIOCM_RTS); break;
    case TIOCMBIS: pins[fd] |= *(int *)arg & (TIOCM_DTR | TIOCM_RTS); break;
    case TIOCMBIC: pins[fd] &= ~*(int *)arg; break;
    }
    errno = 0;
    return 0;
}

/* Stand-in for a serial line's modem-control hardware on a pseudo-terminal.
 * Mono's SerialPort sets DTR/RTS (TIOCMBIS/TIOCMBIC) and reads the pins (TIOCMGET) when it opens a
 * port; a pty has no such lines and the kernel answers ENOTTY (EINVAL before Linux 5.13), so Open
 * fails. Loaded with LD_PRELOAD, this library keeps the output pins per descriptor and reports the
 * far end's pins (CTS, DSR, CD) as present, the way a cable to a powered device does.
 * A pty keeps the program's settings after it closes the line (the stand-in holds it open), and it
 * drops PARENB but keeps PARODD, which glibc's tcsetattr then refuses at the next open with Odd or
 * Even parity (EINVAL): so the settings are put back as they were before the program first set
 * them when it closes the descriptor. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <termios.h>
#include <unistd.h>

#define MAXFD 4096
static int pins[MAXFD];
static struct termios saved[MAXFD];
static char changed[MAXFD];

static int (*real_tcsetattr)(int, int, const struct termios *);

int tcsetattr(int fd, int action, const struct termios *t)
{
    if (!real_tcsetattr)
        real_tcsetattr = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
    if (fd >= 0 && fd < MAXFD && !changed[fd] && tcgetattr(fd, &saved[fd]) == 0)
        changed[fd] = 1;
    return real_tcsetattr(fd, action, t);
}

int close(int fd)
{
    static int (*real)(int);
    int saved_errno = errno;

    if (!real)
        real = (int (*)(int))dlsym(RTLD_NEXT, "close");
    if (fd >= 0 && fd < MAXFD && changed[fd]) {
        changed[fd] = 0;
        if (isatty(fd))
            real_tcsetattr(fd, TCSANOW, &saved[fd]);
        errno = saved_errno;
    }
    return real(fd);
}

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

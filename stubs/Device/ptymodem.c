/*
 * Stand-in for the TIB and motor: the modem-line part.
 *
 * Preloaded (LD_PRELOAD) into a program that talks to the device stand-in over a
 * pseudo-terminal. A pty has no modem lines, so the kernel refuses TIOCMGET, TIOCMSET,
 * TIOCMBIS and TIOCMBIC on it ("Inappropriate ioctl for device") and Mono's SerialPort
 * cannot open it. Where the kernel refuses one of these on a pty, this library answers it
 * from a line state it keeps per file descriptor; every other ioctl, and these four on any
 * other device, go through unchanged. A real serial adapter needs no such library.
 *
 * The programming interface resets when RTS is pulsed. Each change of RTS or DTR on a pty
 * is passed to the stand-in as one byte ('R'/'r' RTS on/off, 'D'/'d' DTR on/off) written to
 * the FIFO $DEVICE_LINES_DIR/tib-pts<N>.lines (default directory /tmp), where <N> is the
 * pty's number; the stand-in creates that FIFO. Without a reader the byte is dropped.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <fcntl.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <sys/ioctl.h>
#include <sys/stat.h>
#include <sys/sysmacros.h>
#include <unistd.h>

#define MAX_FD 4096
#define HOST_LINES (TIOCM_DTR | TIOCM_RTS)

static int line_state[MAX_FD];
static dev_t line_dev[MAX_FD];

/* The pty's number (N of /dev/pts/N), or -1 when fd is not a pty slave. */
static int pty_number(int fd, dev_t *dev)
{
    struct stat st;
    if (fstat(fd, &st) != 0 || !S_ISCHR(st.st_mode))
        return -1;
    unsigned int maj = major(st.st_rdev);
    if (maj < 136 || maj > 143)
        return -1;
    *dev = st.st_rdev;
    return (int)((maj - 136) * 256 + minor(st.st_rdev));
}

static void tell_stand_in(int pts, char what)
{
    const char *dir = getenv("DEVICE_LINES_DIR");
    char path[512];
    snprintf(path, sizeof path, "%s/tib-pts%d.lines", (dir && *dir) ? dir : "/tmp", pts);
    int f = open(path, O_WRONLY | O_NONBLOCK | O_CLOEXEC);
    if (f >= 0) {
        ssize_t n = write(f, &what, 1);
        (void)n;
        close(f);
    }
}

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    va_start(ap, request);
    void *arg = va_arg(ap, void *);
    va_end(ap);

    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");

    int result = real_ioctl(fd, request, arg);
    if (result != -1)
        return result;
    int err = errno;
    if ((err != ENOTTY && err != EINVAL) || arg == NULL || fd < 0 || fd >= MAX_FD ||
        (request != TIOCMGET && request != TIOCMSET && request != TIOCMBIS && request != TIOCMBIC)) {
        errno = err;
        return result;
    }
    dev_t dev;
    int pts = pty_number(fd, &dev);
    if (pts < 0) {
        errno = err;
        return result;
    }
    if (line_dev[fd] != dev) {          /* a new pty on this descriptor: lines start low */
        line_dev[fd] = dev;
        line_state[fd] = 0;
    }

    int old = line_state[fd];
    int *bits = (int *)arg;
    switch (request) {
    case TIOCMGET:
        /* The interface is there: it holds CTS, DSR and CD up. */
        *bits = old | TIOCM_CTS | TIOCM_DSR | TIOCM_CAR;
        return 0;
    case TIOCMSET:
        line_state[fd] = *bits & HOST_LINES;
        break;
    case TIOCMBIS:
        line_state[fd] = old | (*bits & HOST_LINES);
        break;
    case TIOCMBIC:
        line_state[fd] = old & ~(*bits & HOST_LINES);
        break;
    }
    int now = line_state[fd];
    if ((old ^ now) & TIOCM_RTS)
        tell_stand_in(pts, (now & TIOCM_RTS) ? 'R' : 'r');
    if ((old ^ now) & TIOCM_DTR)
        tell_stand_in(pts, (now & TIOCM_DTR) ? 'D' : 'd');
    return 0;
}

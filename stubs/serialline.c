/* Stand-in for the serial line driver of a real RS-232 port (LD_PRELOAD library for Mono's SerialPort).
 * A pseudo-terminal refuses the modem-line ioctls that SerialPort.Open sends for DTR/RTS: they are
 * answered with success here. On the descriptor where that happened (the serial port), received bytes
 * are kept in a 65536-byte queue, as the Windows driver does for ReadBufferSize = 65536, so that
 * BytesToRead (FIONREAD) can report a whole dump and not only the 4095 bytes a Linux tty holds.
 * Output counts as sent at once, as on a real line, so discarding the output buffer loses nothing.
 * Build: gcc -shared -fPIC -o serialline.so serialline.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <poll.h>
#include <stdarg.h>
#include <string.h>
#include <sys/ioctl.h>
#include <termios.h>
#include <unistd.h>

#define QSIZE 65536
static int serial_fd = -1;
static unsigned char queue[QSIZE];
static int qstart, qlen;

static ssize_t (*real_read)(int, void *, size_t);
static int (*real_ioctl)(int, unsigned long, void *);
static int (*real_poll)(struct pollfd *, nfds_t, int);
static int (*real_tcflush)(int, int);
static int (*real_close)(int);

static void init(void) {
    if (real_read) return;
    real_ioctl = dlsym(RTLD_NEXT, "ioctl");
    real_poll = dlsym(RTLD_NEXT, "poll");
    real_tcflush = dlsym(RTLD_NEXT, "tcflush");
    real_close = dlsym(RTLD_NEXT, "close");
    real_read = dlsym(RTLD_NEXT, "read");
}

/* move what the line holds into the queue */
static void drain(void) {
    int avail = 0;
    while (qlen < QSIZE && real_ioctl(serial_fd, FIONREAD, &avail) == 0 && avail > 0) {
        if (qstart + qlen >= QSIZE) { memmove(queue, queue + qstart, qlen); qstart = 0; }
        int room = QSIZE - qstart - qlen;
        ssize_t n = real_read(serial_fd, queue + qstart + qlen, avail < room ? avail : room);
        if (n <= 0) break;
        qlen += n;
    }
}

int ioctl(int fd, unsigned long req, ...) {
    va_list ap;
    va_start(ap, req);
    void *arg = va_arg(ap, void *);
    va_end(ap);
    init();
    if (fd == serial_fd && req == FIONREAD) {
        drain();
        *(int *)arg = qlen;
        return 0;
    }
    int r = real_ioctl(fd, req, arg);
    if (r == -1 && errno == ENOTTY &&
        (req == TIOCMGET || req == TIOCMSET || req == TIOCMBIS || req == TIOCMBIC)) {
        if (req == TIOCMGET) *(int *)arg = 0;
        serial_fd = fd;
        return 0;
    }
    return r;
}

ssize_t read(int fd, void *buf, size_t count) {
    init();
    if (fd == serial_fd && qlen > 0) {
        size_t n = count < (size_t)qlen ? count : (size_t)qlen;
        memcpy(buf, queue + qstart, n);
        qstart += n;
        qlen -= n;
        if (qlen == 0) qstart = 0;
        return n;
    }
    return real_read(fd, buf, count);
}

int poll(struct pollfd *fds, nfds_t nfds, int timeout) {
    init();
    if (serial_fd >= 0 && qlen > 0) {
        for (nfds_t i = 0; i < nfds; i++) {
            if (fds[i].fd == serial_fd && (fds[i].events & POLLIN)) {
                for (nfds_t j = 0; j < nfds; j++) fds[j].revents = 0;
                fds[i].revents = POLLIN;
                return 1;
            }
        }
    }
    return real_poll(fds, nfds, timeout);
}

int tcflush(int fd, int which) {
    init();
    if (fd != serial_fd) return real_tcflush(fd, which);
    /* what was written has left, as on a real line: only the input side is discarded */
    if (which == TCOFLUSH) return 0;
    qstart = qlen = 0;
    return real_tcflush(fd, TCIFLUSH);
}

int close(int fd) {
    init();
    if (fd == serial_fd) { serial_fd = -1; qstart = qlen = 0; }
    return real_close(fd);
}

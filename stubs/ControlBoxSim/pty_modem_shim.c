/*
 * Stand-in for the modem control lines of a serial port (part of the UART control box stand-in,
 * stubs/ControlBoxSim): loaded with LD_PRELOAD into a Mono program, it answers the requests for
 * the DTR/RTS/CTS/DSR lines (TIOCMGET/SET/BIS/BIC) that a pseudo-terminal refuses with ENOTTY, so
 * that Mono's SerialPort opens the pseudo-terminal that SimSerialPort serves. Every other request,
 * and these on a real serial port, go to the C library unchanged.
 * Discarding the output buffer (tcflush TCOFLUSH, Mono's DiscardOutBuffer) would drop, on a
 * pseudo-terminal, bytes already written but not yet read by the simulated device, which a UART has
 * long sent; on a pseudo-terminal only the input is discarded.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <string.h>
#include <termios.h>
#include <unistd.h>

static int lines = TIOCM_DSR | TIOCM_CTS | TIOCM_CD;

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    va_start(ap, request);
    void *arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl) real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    int r = real_ioctl(fd, request, arg);
    if (r == -1 && errno == ENOTTY && arg) {
        switch (request) {
        case TIOCMGET: *(int *)arg = lines; return 0;
        case TIOCMSET: lines = *(int *)arg; return 0;
        case TIOCMBIS: lines |= *(int *)arg; return 0;
        case TIOCMBIC: lines &= ~*(int *)arg; return 0;
        }
    }
    return r;
}

int tcflush(int fd, int queue)
{
    static int (*real_tcflush)(int, int);
    char name[64];
    if (!real_tcflush) real_tcflush = (int (*)(int, int))dlsym(RTLD_NEXT, "tcflush");
    if (queue != TCIFLUSH && ttyname_r(fd, name, sizeof name) == 0 && strncmp(name, "/dev/pts/", 9) == 0) {
        /* the near end of a pseudo-terminal: what was written stays on its way */
        return queue == TCIOFLUSH ? real_tcflush(fd, TCIFLUSH) : 0;
    }
    return real_tcflush(fd, queue);
}

/*
 * Stand-in for a serial port's line signals on a pseudo-terminal (LD_PRELOAD library).
 * Mono's SerialPort sets and reads DTR, RTS and carrier detect with TIOCMGET / TIOCMSET /
 * TIOCMBIS / TIOCMBIC, which a pty refuses. For a pty this answers them instead: the lines set
 * are kept per descriptor, and carrier detect is on while the modem stand-in's file
 * $MODEM_STUB_STATE/ptsN.cd (N the pty's number) holds "1". Every other ioctl goes to libc.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/ioctl.h>
#include <unistd.h>

static int lines[1024];

static int pty_number(int fd)
{
    char name[64];
    if (ttyname_r(fd, name, sizeof name) != 0 || strncmp(name, "/dev/pts/", 9) != 0)
        return -1;
    return atoi(name + 9);
}

static int carrier(int pts)
{
    char path[512];
    const char *dir = getenv("MODEM_STUB_STATE");
    snprintf(path, sizeof path, "%s/pts%d.cd", dir ? dir : "/tmp", pts);
    FILE *f = fopen(path, "r");
    int on = f && fgetc(f) == '1';
    if (f) fclose(f);
    return on ? TIOCM_CD : 0;
}

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real)(int, unsigned long, void *);
    va_list ap;
    va_start(ap, request);
    void *arg = va_arg(ap, void *);
    va_end(ap);
    if (!real)
        real = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    if ((request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)
        && fd >= 0 && fd < 1024) {
        int pts = pty_number(fd);
        if (pts >= 0) {
            int *bits = arg;
            switch (request) {
            case TIOCMGET: *bits = (lines[fd] & ~TIOCM_CD) | TIOCM_DSR | TIOCM_CTS | carrier(pts); break;
            case TIOCMSET: lines[fd] = *bits; break;
            case TIOCMBIS: lines[fd] |= *bits; break;
            case TIOCMBIC: lines[fd] &= ~*bits; break;
            }
            return 0;
        }
    }
    return real(fd, request, arg);
}

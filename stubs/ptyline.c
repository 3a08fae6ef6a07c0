/*
 * Stand-in for a serial port's line signals on a pseudo-terminal (LD_PRELOAD library).
 * Mono's SerialPort sets and reads DTR, RTS and carrier detect with TIOCMGET / TIOCMSET /
 * TIOCMBIS / TIOCMBIC, which a pty refuses. For a pty this answers them instead: the lines set
 * are kept per descriptor, and carrier detect is on while the modem stand-in's file
 * $MODEM_STUB_STATE/ptsN.cd (N the pty's number) holds "1". A pty also keeps only 8 data bits
 * and no parity, so the frame a program sets with tcsetattr is kept in ptsN.cflag, given back
 * by tcgetattr, and read there by the stand-in. Everything else goes to libc.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/ioctl.h>
#include <termios.h>
#include <unistd.h>

static int lines[1024];

static int pty_number(int fd)
{
    char name[64];
    if (ttyname_r(fd, name, sizeof name) != 0 || strncmp(name, "/dev/pts/", 9) != 0)
        return -1;
    return atoi(name + 9);
}

static FILE *state(int pts, const char *kind, const char *mode)
{
    char path[512];
    const char *dir = getenv("MODEM_STUB_STATE");
    snprintf(path, sizeof path, "%s/pts%d.%s", dir ? dir : "/tmp", pts, kind);
    return fopen(path, mode);
}

static int carrier(int pts)
{
    FILE *f = state(pts, "cd", "r");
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

#define FRAME (CSIZE | PARENB | PARODD | CSTOPB | CBAUD)

int tcsetattr(int fd, int action, const struct termios *t)
{
    static int (*real)(int, int, const struct termios *);
    if (!real)
        real = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
    int pts = pty_number(fd);
    if (pts < 0)
        return real(fd, action, t);
    /* The pty takes only CS8 without PARENB (glibc then reports EINVAL), so it is given that. */
    struct termios kept = *t;
    kept.c_cflag = (kept.c_cflag & ~(CSIZE | PARENB)) | CS8;
    int r = real(fd, action, &kept);
    FILE *f = r == 0 ? state(pts, "cflag", "w") : NULL;
    if (f) {
        fprintf(f, "%u\n", (unsigned)t->c_cflag);
        fclose(f);
    }
    return r;
}

int tcgetattr(int fd, struct termios *t)
{
    static int (*real)(int, struct termios *);
    if (!real)
        real = (int (*)(int, struct termios *))dlsym(RTLD_NEXT, "tcgetattr");
    int r = real(fd, t), pts = pty_number(fd);
    unsigned cflag;
    FILE *f = r == 0 && pts >= 0 ? state(pts, "cflag", "r") : NULL;
    if (f) {
        if (fscanf(f, "%u", &cflag) == 1)
            t->c_cflag = (t->c_cflag & ~FRAME) | (cflag & FRAME);
        fclose(f);
    }
    return r;
}

/* Stand-in part (preload library): lets Mono's SerialPort open a pseudo-terminal, which has no
   modem lines. TIOCMGET/TIOCMSET/TIOCMBIS/TIOCMBIC that fail on a terminal are answered from a
   remembered value, and the DTR state is written ("1" or "0") to the file named by DH8TWIN_DTR,
   where the device stand-in (DH8TwinDevice) reads it. Build: gcc -shared -fPIC -o ptymodem.so ptymodem.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <sys/ioctl.h>
#include <unistd.h>

static int lines = TIOCM_DTR | TIOCM_RTS;

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    va_start(ap, request);
    int *arg = va_arg(ap, int *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = dlsym(RTLD_NEXT, "ioctl");
    int result = real_ioctl(fd, request, arg);
    if (result == 0 || !isatty(fd))
        return result;
    switch (request) {
    case TIOCMGET: *arg = lines; return 0;
    case TIOCMSET: lines = *arg; break;
    case TIOCMBIS: lines |= *arg; break;
    case TIOCMBIC: lines &= ~*arg; break;
    default: return result;
    }
    const char *path = getenv("DH8TWIN_DTR");
    FILE *f = path ? fopen(path, "w") : NULL;
    if (f) {
        fputs(lines & TIOCM_DTR ? "1" : "0", f);
        fclose(f);
    }
    errno = 0;
    return 0;
}

/*
 * Stand-in delle linee modem di una porta seriale, caricato con LD_PRELOAD.
 * La SerialPort di Mono imposta DTR e RTS quando apre la porta; uno pseudo-terminale (socat)
 * non ha linee modem e a quegli ioctl risponde ENOTTY, così Open fallisce. Questa libreria
 * risponde con successo a TIOCMBIS, TIOCMBIC, TIOCMGET e TIOCMSET quando il dispositivo dice
 * ENOTTY, e passa invariata ogni altra chiamata.
 *   gcc -shared -fPIC -o stubs/ptyshim.so stubs/ptyshim.c -ldl
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*ioctl_reale)(int, unsigned long, ...) = 0;
    va_list ap;
    void *arg;
    int r;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!ioctl_reale)
        ioctl_reale = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    r = ioctl_reale(fd, request, arg);
    if (r == -1 && errno == ENOTTY &&
        (request == TIOCMBIS || request == TIOCMBIC || request == TIOCMGET || request == TIOCMSET)) {
        if (request == TIOCMGET && arg)
            *(int *)arg = 0;
        return 0;
    }
    return r;
}

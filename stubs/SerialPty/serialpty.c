/* Stand-in for a serial port's modem lines on a pseudo terminal (socat pty pairs), loaded with
 * LD_PRELOAD. Mono's SerialPort.Open sets DTR and RTS through TIOCMGET/TIOCMSET, which a Linux pty
 * refuses with ENOTTY; here those calls succeed on a pty and report no modem lines raised, as a port
 * with nothing wired to its control lines would. Every other ioctl goes to the C library as is. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
	static int (*next)(int, unsigned long, ...);
	va_list args;
	va_start(args, request);
	void *argument = va_arg(args, void *);
	va_end(args);
	if (!next)
		next = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
	int result = next(fd, request, argument);
	if (result == -1 && errno == ENOTTY &&
	    (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
		if (request == TIOCMGET)
			*(int *)argument = 0;
		return 0;
	}
	return result;
}

/* Windows CE serial API (coredll.dll) stand-in for vbADOdemo, not the real library: the calls that
 * modSerialPort makes, with the signatures it declares, over the file in the working directory
 * named after the port without its colon (COM1: -> COM1), a FIFO or a link to a serial port that
 * is already set up. Mono loads it as libcoredll.so, beside the exe, for Lib "coredll.dll".
 * Build: gcc -shared -fPIC -o libcoredll.so coredll.c */
#include <errno.h>
#include <fcntl.h>
#include <stdint.h>
#include <string.h>
#include <unistd.h>

intptr_t CreateFile(const char *name, int access, int share, void *security, int disposition,
                    int flags, void *template_file)
{
    char path[4096];
    size_t n = strlen(name);
    if (n >= sizeof path) return -1;
    memcpy(path, name, n + 1);
    if (n > 0 && path[n - 1] == ':') path[n - 1] = '\0';
    return open(path, O_RDWR | O_NOCTTY);
}

/* A FIFO has no line settings or timeouts: these only check the handle. */
static int valid(intptr_t h) { return fcntl((int)h, F_GETFD) != -1; }
int GetCommState(intptr_t h, void *dcb) { return valid(h); }
int SetCommState(intptr_t h, void *dcb) { return valid(h); }
int GetCommTimeouts(intptr_t h, void *timeouts) { return valid(h); }
int SetCommTimeouts(intptr_t h, void *timeouts) { return valid(h); }

/* Every timeout is zero, which means wait until all the bytes asked for have arrived. */
int ReadFile(intptr_t h, unsigned char *buffer, int count, int *read_count, void *overlapped)
{
    int done = 0;
    while (done < count) {
        ssize_t n = read((int)h, buffer + done, count - done);
        if (n < 0 && errno == EINTR) continue;
        if (n <= 0) break;
        done += n;
    }
    *read_count = done;
    return done == count;
}

int CloseHandle(intptr_t h) { return close((int)h) == 0; }

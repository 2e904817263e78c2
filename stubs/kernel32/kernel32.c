/* Stand-in for the three kernel32 functions NonRccDel declares (CreateFileW, WriteFile,
 * CloseHandle), over POSIX open/write/close. The handle is the file descriptor, -1 on failure.
 * CreateFileW's UTF-16 name is turned into the UTF-8 name that open() takes.
 * Built into libkernel32.so beside NonRccDel.exe by the build; never committed as a binary. */
#include <fcntl.h>
#include <unistd.h>
#include <stdint.h>
#include <stdlib.h>
#include <iconv.h>

#define GENERIC_READ 0x80000000u
#define GENERIC_WRITE 0x40000000u
#define CREATE_NEW 1
#define CREATE_ALWAYS 2
#define OPEN_EXISTING 3
#define OPEN_ALWAYS 4
#define TRUNCATE_EXISTING 5
#define FILE_FLAG_WRITE_THROUGH 0x80000000u

int CreateFileW(const uint16_t *wide, int32_t access, int32_t share, int32_t security,
                int32_t disposition, int32_t flags, int32_t template_file)
{
    int how, fd;
    size_t len = 0, inleft, outleft;
    char *name, *in, *out;
    iconv_t conv;
    uint32_t acc = (uint32_t)access;
    (void)share; (void)security; (void)template_file;
    if ((acc & GENERIC_READ) && (acc & GENERIC_WRITE)) how = O_RDWR;
    else if (acc & GENERIC_WRITE) how = O_WRONLY;
    else how = O_RDONLY;
    switch (disposition) {
    case CREATE_NEW: how |= O_CREAT | O_EXCL; break;
    case CREATE_ALWAYS: how |= O_CREAT | O_TRUNC; break;
    case OPEN_EXISTING: break;
    case OPEN_ALWAYS: how |= O_CREAT; break;
    case TRUNCATE_EXISTING: how |= O_TRUNC; break;
    default: return -1;
    }
    if ((uint32_t)flags & FILE_FLAG_WRITE_THROUGH) how |= O_SYNC;
    while (wide[len]) len++;
    name = malloc(len * 3 + 1);
    if (!name) return -1;
    /* Mono hands the name over in the machine's byte order: little-endian on x86 and Arm. */
    conv = iconv_open("UTF-8", "UTF-16LE");
    in = (char *)wide; inleft = len * 2;
    out = name; outleft = len * 3;
    iconv(conv, &in, &inleft, &out, &outleft);
    iconv_close(conv);
    *out = 0;
    fd = open(name, how, 0666);
    free(name);
    return fd;
}

int WriteFile(int32_t handle, const unsigned char *buffer, int32_t count, int32_t *written,
              int32_t overlapped)
{
    int32_t done = 0;
    (void)overlapped;
    while (done < count) {
        ssize_t n = write(handle, buffer + done, (size_t)(count - done));
        if (n < 0) break;
        done += (int32_t)n;
    }
    if (written) *written = done;
    return done == count;
}

int CloseHandle(int32_t handle)
{
    return close(handle) == 0;
}

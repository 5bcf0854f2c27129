/* Stands in for kernel32.dll on Linux under Mono: the three calls of LorbeLio's Win32Functions,
   done with POSIX calls. Each returns what the Windows call returns and leaves errno set on failure. */
#include <errno.h>
#include <fcntl.h>
#include <stdint.h>
#include <stdlib.h>
#include <sys/stat.h>
#include <unistd.h>

/* A UTF-16 string, as CharSet.Unicode passes it, as a UTF-8 path; the caller frees it. */
static char *utf8(const uint16_t *s)
{
    size_t n = 0;
    while (s[n])
        n++;
    char *out = malloc(n * 3 + 1), *p = out;
    for (size_t i = 0; i < n; i++) {
        uint32_t c = s[i];
        if (c >= 0xD800 && c < 0xDC00 && s[i + 1] >= 0xDC00 && s[i + 1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (s[++i] - 0xDC00);
        if (c < 0x80) {
            *p++ = c;
        } else if (c < 0x800) {
            *p++ = 0xC0 | c >> 6;
            *p++ = 0x80 | (c & 0x3F);
        } else if (c < 0x10000) {
            *p++ = 0xE0 | c >> 12;
            *p++ = 0x80 | (c >> 6 & 0x3F);
            *p++ = 0x80 | (c & 0x3F);
        } else {
            *p++ = 0xF0 | c >> 18;
            *p++ = 0x80 | (c >> 12 & 0x3F);
            *p++ = 0x80 | (c >> 6 & 0x3F);
            *p++ = 0x80 | (c & 0x3F);
        }
    }
    *p = 0;
    return out;
}

/* CharSet.Auto: Mono passes UTF-8. The first name is the new one. */
int CreateHardLink(const char *newName, const char *existingName, void *securityAttributes)
{
    return link(existingName, newName) == 0;
}

int CopyFile(const uint16_t *existingName, const uint16_t *newName, int failIfExists)
{
    char *from = utf8(existingName), *to = utf8(newName), buffer[65536];
    int in = open(from, O_RDONLY), out = -1, ok = 0;
    if (in >= 0)
        out = open(to, O_WRONLY | O_CREAT | O_TRUNC | (failIfExists ? O_EXCL : 0), 0666);
    if (out >= 0) {
        ssize_t n;
        while ((n = read(in, buffer, sizeof buffer)) > 0 && write(out, buffer, n) == n)
            ;
        ok = n == 0;
    }
    int error = errno;
    if (in >= 0)
        close(in);
    if (out >= 0)
        close(out);
    free(from);
    free(to);
    errno = error;
    return ok;
}

/* The Windows attribute bits of a path, or -1 (INVALID_FILE_ATTRIBUTES) where stat fails. */
int GetFileAttributes(const uint16_t *fileName)
{
    struct stat st;
    char *path = utf8(fileName);
    int failed = stat(path, &st), error = errno;
    free(path);
    errno = error;
    if (failed)
        return -1;
    int attributes = (S_ISDIR(st.st_mode) ? 0x10 : 0) | (st.st_mode & S_IWUSR ? 0 : 0x1);
    return attributes ? attributes : 0x80;
}

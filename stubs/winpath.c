/* Stand-in for Windows' path rules (a '\' in a path is a separator, as MONO_IOMAP once made it under
   Mono) at the OS boundary: LD_PRELOAD=libwinpath.so mono ProRead.exe. Each wrapper turns every '\'
   in its path arguments into '/' and calls the real libc function (dlsym RTLD_NEXT). mkdir also makes
   the missing parents of a path that had a '\', since Mono walks the parents by '/' only.
   Build: cc -shared -fPIC -O2 -o libwinpath.so stubs/winpath.c -ldl */
#define _GNU_SOURCE
#include <dirent.h>
#include <dlfcn.h>
#include <errno.h>
#include <fcntl.h>
#include <limits.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/statfs.h>
#include <sys/statvfs.h>
#include <sys/time.h>
#include <unistd.h>
#include <utime.h>

/* p with every '\' made '/', copied to b; p itself when it has none. */
static const char *fix(const char *p, char *b)
{
    if (!p || !strchr(p, '\\') || strlen(p) >= PATH_MAX) return p;
    for (char *q = strcpy(b, p); *q; q++) if (*q == '\\') *q = '/';
    return b;
}

#define REAL(f) static __typeof__(f) *real; if (!real) real = (__typeof__(f) *)dlsym(RTLD_NEXT, #f)
/* W: a wrapper; its call may use F(p) and G(p), each with a buffer of its own. */
#define W(ret, f, params, args) ret f params { char b[PATH_MAX], c[PATH_MAX]; (void)c; REAL(f); return real args; }
#define F(p) fix(p, b)
#define G(p) fix(p, c)
/* open's third argument is there only when the flags create a file */
#define MODE(fl) mode_t m = 0; if ((fl & O_CREAT) || (fl & O_TMPFILE) == O_TMPFILE) { va_list ap; va_start(ap, fl); m = va_arg(ap, int); va_end(ap); }

int open(const char *p, int fl, ...) { MODE(fl) char b[PATH_MAX]; REAL(open); return real(F(p), fl, m); }
int open64(const char *p, int fl, ...) { MODE(fl) char b[PATH_MAX]; REAL(open64); return real(F(p), fl, m); }
int openat(int d, const char *p, int fl, ...) { MODE(fl) char b[PATH_MAX]; REAL(openat); return real(d, F(p), fl, m); }
int openat64(int d, const char *p, int fl, ...) { MODE(fl) char b[PATH_MAX]; REAL(openat64); return real(d, F(p), fl, m); }
W(int, creat, (const char *p, mode_t m), (F(p), m))
W(FILE *, fopen, (const char *p, const char *md), (F(p), md))
W(FILE *, fopen64, (const char *p, const char *md), (F(p), md))
W(int, stat, (const char *p, struct stat *s), (F(p), s))
W(int, lstat, (const char *p, struct stat *s), (F(p), s))
W(int, stat64, (const char *p, struct stat64 *s), (F(p), s))
W(int, lstat64, (const char *p, struct stat64 *s), (F(p), s))
W(int, fstatat, (int d, const char *p, struct stat *s, int fl), (d, F(p), s, fl))
W(int, fstatat64, (int d, const char *p, struct stat64 *s, int fl), (d, F(p), s, fl))
W(int, statx, (int d, const char *p, int fl, unsigned int mk, struct statx *s), (d, F(p), fl, mk, s))
W(int, access, (const char *p, int md), (F(p), md))
W(int, faccessat, (int d, const char *p, int md, int fl), (d, F(p), md, fl))
W(int, mkdirat, (int d, const char *p, mode_t m), (d, F(p), m))
W(int, rmdir, (const char *p), (F(p)))
W(int, unlink, (const char *p), (F(p)))
W(int, unlinkat, (int d, const char *p, int fl), (d, F(p), fl))
W(int, remove, (const char *p), (F(p)))
W(int, rename, (const char *p, const char *q), (F(p), G(q)))
W(int, renameat, (int d, const char *p, int e, const char *q), (d, F(p), e, G(q)))
W(int, renameat2, (int d, const char *p, int e, const char *q, unsigned int fl), (d, F(p), e, G(q), fl))
W(int, link, (const char *p, const char *q), (F(p), G(q)))
W(int, symlink, (const char *p, const char *q), (F(p), G(q)))
W(ssize_t, readlink, (const char *p, char *o, size_t n), (F(p), o, n))
W(DIR *, opendir, (const char *p), (F(p)))
W(char *, realpath, (const char *p, char *o), (F(p), o))
W(int, chdir, (const char *p), (F(p)))
W(int, chmod, (const char *p, mode_t m), (F(p), m))
W(int, utime, (const char *p, const struct utimbuf *t), (F(p), t))
W(int, utimes, (const char *p, const struct timeval t[2]), (F(p), t))
W(int, utimensat, (int d, const char *p, const struct timespec t[2], int fl), (d, F(p), t, fl))
W(int, truncate, (const char *p, off_t n), (F(p), n))
W(int, statfs, (const char *p, struct statfs *s), (F(p), s))
W(int, statvfs, (const char *p, struct statvfs *s), (F(p), s))

int mkdir(const char *p, mode_t m)
{
    char b[PATH_MAX];
    const char *f = F(p);
    REAL(mkdir);
    int r = real(f, m);
    if (r && errno == ENOENT && f == b) {
        for (char *s = b; (s = strchr(s + 1, '/')); *s = '/') { *s = 0; real(b, m); }
        r = real(f, m);
    }
    return r;
}

/* the stat entry points of binaries built for glibc before 2.33 (x86_64: the version is 1) */
int __xstat(int v, const char *p, struct stat *s) { return stat(p, s); }
int __lxstat(int v, const char *p, struct stat *s) { return lstat(p, s); }
int __xstat64(int v, const char *p, struct stat64 *s) { return stat64(p, s); }
int __lxstat64(int v, const char *p, struct stat64 *s) { return lstat64(p, s); }
int __fxstatat(int v, int d, const char *p, struct stat *s, int fl) { return fstatat(d, p, s, fl); }
int __fxstatat64(int v, int d, const char *p, struct stat64 *s, int fl) { return fstatat64(d, p, s, fl); }

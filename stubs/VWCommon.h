/* Shared by the stand-ins VWSound.c and VWFileConvert.c: paths arrive as UTF-16 and are
   handed on to Debian's ffmpeg programs, run with an argument vector and no shell. */
#include <iconv.h>
#include <spawn.h>
#include <stdint.h>
#include <stdlib.h>
#include <unistd.h>

extern char **environ;

/* A NUL-terminated UTF-16 string as a new UTF-8 string; the caller frees it. */
static char *to_utf8(const uint16_t *s)
{
    size_t n = 0;
    while (s[n])
        n++;
    size_t inleft = n * 2, outleft = n * 3 + 1;
    char *in = (char *)s, *out = calloc(outleft, 1), *o = out;
    iconv_t cd = iconv_open("UTF-8", "UTF-16LE");
    iconv(cd, &in, &inleft, &o, &outleft);
    iconv_close(cd);
    return out;
}

/* Starts argv[0] from PATH; with out, its standard output is read there. Returns its pid, or -1. */
static pid_t spawn(char *const argv[], int *out)
{
    int fds[2] = {-1, -1};
    posix_spawn_file_actions_t actions;
    posix_spawn_file_actions_init(&actions);
    posix_spawn_file_actions_addopen(&actions, 0, "/dev/null", 0, 0);
    if (out && pipe(fds) == 0) {
        posix_spawn_file_actions_adddup2(&actions, fds[1], 1);
        posix_spawn_file_actions_addclose(&actions, fds[0]);
    }
    pid_t pid;
    if (posix_spawnp(&pid, argv[0], &actions, NULL, argv, environ) != 0)
        pid = -1;
    posix_spawn_file_actions_destroy(&actions);
    if (fds[1] >= 0)
        close(fds[1]);
    if (out)
        *out = fds[0];
    return pid;
}

/* Stand-in for VWFileConvert.dll, the product's own Windows DLL, which can't be had here.
   Only the functions FormMain declares: ffmpeg decodes a file into a 16-bit PCM WAV. */
#include <sys/wait.h>
#include "VWCommon.h"

typedef struct {
    pid_t pid;
    int failed;
} converter;

void *VWFileConvertInit(void)
{
    return calloc(1, sizeof(converter));
}

/* Starts the conversion of from into to and returns at once; 0 when it started, else -1. */
int VWFileConvert(converter *handle, const uint16_t *from, const uint16_t *to, int codec,
                  int samp, int bit, int rate, void *hwnd)
{
    char *source = to_utf8(from), *target = to_utf8(to);
    char *argv[] = {"ffmpeg", "-nostdin", "-v", "error", "-y", "-i", source,
                    "-vn", "-c:a", "pcm_s16le", "-f", "wav", target, NULL};
    handle->pid = spawn(argv, NULL);
    handle->failed = handle->pid < 0;
    free(source);
    free(target);
    return handle->failed ? -1 : 0;
}

/* Sets n to 0 while the conversion runs and to 100 once it has ended well. Once it has failed,
   returns -1 and leaves n below 100. */
int VWFileConvertGetStatus(converter *handle, int *n)
{
    int status;
    if (handle->pid > 0) {
        pid_t ended = waitpid(handle->pid, &status, WNOHANG);
        if (ended == 0) {
            *n = 0;
            return 0;
        }
        handle->pid = 0;
        handle->failed = ended < 0 || !WIFEXITED(status) || WEXITSTATUS(status) != 0;
    }
    if (handle->failed)
        return -1;
    *n = 100;
    return 0;
}

int VWFileConvertUnInit(converter *handle)
{
    if (handle->pid > 0)
        waitpid(handle->pid, NULL, 0);
    free(handle);
    return 0;
}

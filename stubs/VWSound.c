/* Stand-in for VWSound.dll, the product's own Windows DLL, which can't be had here.
   Only the functions FormMain declares: a file is probed with ffprobe. */
#include <stdio.h>
#include <string.h>
#include <sys/wait.h>
#include "VWCommon.h"

typedef struct {
    int64_t TotalTime;
    int32_t BitsPerSec, SamplesPerSec, BitsPerSample, Channels, FormatTag, bVBR;
} VWFILEINFO;

/* Probes the first audio stream of filename; returns a handle, or zero when it can't be read. */
void *VWSoundOpen(const uint16_t *filename, int64_t nstart, int64_t nend, void *hwnd)
{
    char *path = to_utf8(filename);
    char *argv[] = {"ffprobe", "-v", "error", "-select_streams", "a:0", "-show_entries",
                    "stream=bit_rate,sample_rate,bits_per_sample,channels,codec_tag:format=duration",
                    "-of", "default=noprint_wrappers=1", path, NULL};
    int fd, status;
    pid_t pid = spawn(argv, &fd);
    free(path);
    if (pid < 0)
        return NULL;
    VWFILEINFO *info = calloc(1, sizeof *info);
    FILE *f = fdopen(fd, "r");
    char line[256];
    int found = 0;
    while (fgets(line, sizeof line, f)) {
        char *value = strchr(line, '=');
        if (!value)
            continue;
        *value++ = '\0';
        if (!strcmp(line, "duration"))
            info->TotalTime = (int64_t)(atof(value) * 1000);
        else if (!strcmp(line, "bit_rate"))
            info->BitsPerSec = atoi(value);
        else if (!strcmp(line, "sample_rate"))
            info->SamplesPerSec = atoi(value), found = 1;
        else if (!strcmp(line, "bits_per_sample"))
            info->BitsPerSample = atoi(value);
        else if (!strcmp(line, "channels"))
            info->Channels = atoi(value);
        else if (!strcmp(line, "codec_tag"))
            info->FormatTag = (int32_t)strtol(value, NULL, 16);
    }
    fclose(f);
    if (waitpid(pid, &status, 0) != pid || status != 0 || !found) {
        free(info);
        return NULL;
    }
    return info;
}

/* Copies the probe into fileinfo; returns 0, or -1 for a zero handle. */
int VWSoundGetFileInfo(void *handle, VWFILEINFO *fileinfo)
{
    if (!handle)
        return -1;
    *fileinfo = *(VWFILEINFO *)handle;
    return 0;
}

int VWSoundClose(void *handle)
{
    free(handle);
    return 0;
}

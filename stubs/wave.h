/*
 * Part of the sound stand-ins of stubs/ (winmm.c, midas11.c): their clock, and the header of a
 * RIFF/WAVE file. Not a Windows or MIDAS file.
 */
#include <stdio.h>
#include <string.h>
#include <time.h>

/* Seconds on a clock that real time moves on. */
static double now(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec + t.tv_nsec / 1e9;
}

typedef struct { int channels, sample_rate, byte_rate, block_align; long data_size; } WAVE;

static unsigned le(const unsigned char *p, int n)
{
    unsigned v = 0;
    while (n--)
        v = v << 8 | p[n];
    return v;
}

/* Fills w from the file's fmt and data chunks; 0 when the file is no RIFF/WAVE file. */
static int read_wave(const char *file, WAVE *w)
{
    unsigned char h[12], c[8], fmt[16];
    int have_fmt = 0;
    FILE *f = file ? fopen(file, "rb") : NULL;
    if (f == NULL)
        return 0;
    memset(w, 0, sizeof(WAVE));
    if (fread(h, 1, 12, f) == 12 && !memcmp(h, "RIFF", 4) && !memcmp(h + 8, "WAVE", 4)) {
        while (fread(c, 1, 8, f) == 8) {
            long size = le(c + 4, 4);
            if (!memcmp(c, "fmt ", 4) && size >= 16 && fread(fmt, 1, 16, f) == 16) {
                w->channels = le(fmt + 2, 2);
                w->sample_rate = le(fmt + 4, 4);
                w->byte_rate = le(fmt + 8, 4);
                w->block_align = le(fmt + 12, 2);
                have_fmt = 1;
                size -= 16;
            } else if (!memcmp(c, "data", 4)) {
                w->data_size = size;
                break;
            }
            fseek(f, size + (size & 1), SEEK_CUR);
        }
    }
    fclose(f);
    return have_fmt && w->byte_rate > 0 && w->block_align > 0 && w->sample_rate > 0;
}

/*
 * Stand-in for the Windows multimedia DLL winmm.dll, for cFullScreenAPI's cMedia under Mono. It is
 * not the Windows API: it holds only sndPlaySoundA (WAV files) and the MCI string commands cMedia
 * sends for MIDI files. Nothing is heard: each sound plays silently in real time, its length taken
 * from the file, and one line on standard error tells of each sound it starts or stops.
 */
#include <stdlib.h>
#include <unistd.h>
#include "wave.h"

enum { SND_ASYNC = 0x1, SND_LOOP = 0x8, SND_NOSTOP = 0x10 };
enum { MCIERR_INVALID_DEVICE_NAME = 263, MCIERR_UNRECOGNIZED_KEYWORD = 259,
       MCIERR_UNRECOGNIZED_COMMAND = 261, MCIERR_FILE_NOT_FOUND = 275,
       MCIERR_DUPLICATE_ALIAS = 289, MCIERR_INVALID_FILE = 296 };

/* ---------------------------------------------------------------- sndPlaySoundA */

static char wave_file[1024];
static double wave_end;
static int wave_loop;

static int wave_playing(void)
{
    return wave_file[0] && (wave_loop || now() < wave_end);
}

static void wave_stop(void)
{
    if (wave_playing())
        fprintf(stderr, "winmm: stop %s\n", wave_file);
    wave_file[0] = 0;
}

/* An empty name stops the sound that plays. */
int sndPlaySoundA(const char *name, int flags)
{
    WAVE w;
    double seconds;
    if (name == NULL || name[0] == 0) {
        wave_stop();
        return 1;
    }
    if (((flags & SND_NOSTOP) && wave_playing()) || !read_wave(name, &w))
        return 0;
    wave_stop();
    seconds = (double)w.data_size / w.byte_rate;
    fprintf(stderr, "winmm: play %s (%.3f s%s%s)\n", name, seconds,
            flags & SND_ASYNC ? ", async" : "", flags & SND_LOOP ? ", loop" : "");
    if (!(flags & SND_ASYNC)) {
        usleep(seconds * 1e6);
        return 1;
    }
    snprintf(wave_file, sizeof wave_file, "%s", name);
    wave_end = now() + seconds;
    wave_loop = (flags & SND_LOOP) != 0;
    return 1;
}

/* ---------------------------------------------------------------- MIDI files */

static long vlq(const unsigned char **p, const unsigned char *end)
{
    long v = 0;
    while (*p < end) {
        unsigned char b = *(*p)++;
        v = v << 7 | (b & 0x7F);
        if (!(b & 0x80))
            return v;
    }
    return -1;
}

/* The playing time of a Standard MIDI File in milliseconds, from its division and tempo events;
   -1 when the file is none. */
static double midi_length(const char *file)
{
    static unsigned char data[1 << 20];
    long tempo_tick[256], tempo_value[256], max_tick = 0;
    int tempos = 0, division, i, j;
    double ms = 0, tempo = 500000;
    long last = 0, size;
    const unsigned char *p, *end;
    FILE *f = fopen(file, "rb");
    if (f == NULL)
        return -1;
    size = fread(data, 1, sizeof data, f);
    fclose(f);
    if (size < 14 || memcmp(data, "MThd", 4) || data[4] || data[5] || data[6] || data[7] < 6
        || (division = data[12] << 8 | data[13]) == 0)
        return -1;
    p = data + 8 + data[7];
    end = data + size;
    while (p + 8 <= end && !memcmp(p, "MTrk", 4)) {
        const unsigned char *track_end = p + 8 + (p[4] << 24 | p[5] << 16 | p[6] << 8 | p[7]);
        long tick = 0, d;
        int status = 0;
        if (track_end > end)
            return -1;
        for (p += 8; p < track_end; ) {
            if ((d = vlq(&p, track_end)) < 0 || p >= track_end)
                return -1;
            tick += d;
            if (*p & 0x80)
                status = *p++;
            if (status == 0xFF) {
                int type = *p++;
                long len = vlq(&p, track_end);
                if (len < 0 || p + len > track_end)
                    return -1;
                if (type == 0x51 && len == 3 && tempos < 256) {
                    tempo_tick[tempos] = tick;
                    tempo_value[tempos++] = p[0] << 16 | p[1] << 8 | p[2];
                }
                p += len;
                status = 0;
            } else if (status == 0xF0 || status == 0xF7) {
                long len = vlq(&p, track_end);
                if (len < 0)
                    return -1;
                p += len;
                status = 0;
            } else if (status >= 0x80)
                p += ((status & 0xE0) == 0xC0) ? 1 : 2;
            else
                return -1;
        }
        if (tick > max_tick)
            max_tick = tick;
        p = track_end;
    }
    if (division & 0x8000)
        return max_tick * 1000.0 / (-(signed char)(division >> 8) * (division & 0xFF));
    for (i = 0; i < tempos; i++) {
        int first = i;
        for (j = i + 1; j < tempos; j++)
            if (tempo_tick[j] < tempo_tick[first])
                first = j;
        long t = tempo_tick[first], v = tempo_value[first];
        tempo_tick[first] = tempo_tick[i], tempo_value[first] = tempo_value[i];
        if (t > max_tick)
            break;
        ms += (t - last) * tempo / division / 1000;
        last = t;
        tempo = v;
    }
    return ms + (max_tick - last) * tempo / division / 1000;
}

/* ---------------------------------------------------------------- mciSendStringA */

typedef struct { char alias[64], file[1024]; double length, position, started; int playing; } DEVICE;

static DEVICE devices[16];

static double position(DEVICE *d)
{
    double p = d->position + (d->playing ? (now() - d->started) * 1000 : 0);
    return p < d->length ? p : d->length;
}

static void stop(DEVICE *d)
{
    if (d->playing && position(d) < d->length)
        fprintf(stderr, "winmm: stop %s\n", d->file);
    d->position = position(d);
    d->playing = 0;
}

static DEVICE *device(const char *alias)
{
    int i;
    for (i = 0; i < 16; i++)
        if (devices[i].alias[0] && !strcmp(devices[i].alias, alias))
            return &devices[i];
    return NULL;
}

static int open_device(const char *command)
{
    char file[1024], alias[64];
    DEVICE *d;
    double length;
    int i;
    if (sscanf(command, "open \"%1023[^\"]\" alias %63s", file, alias) != 2
        && sscanf(command, "open %1023s alias %63s", file, alias) != 2)
        return MCIERR_UNRECOGNIZED_KEYWORD;
    if (device(alias) != NULL)
        return MCIERR_DUPLICATE_ALIAS;
    if (access(file, R_OK) != 0)
        return MCIERR_FILE_NOT_FOUND;
    for (i = 0; i < 16 && devices[i].alias[0]; i++)
        ;
    if (i == 16 || (length = midi_length(file)) < 0)
        return MCIERR_INVALID_FILE;
    d = &devices[i];
    memset(d, 0, sizeof(DEVICE));
    strcpy(d->alias, alias);
    strcpy(d->file, file);
    d->length = (long)length;
    return 0;
}

/* The commands cMedia sends: open, set time format, seek, play, stop, close and status. */
int mciSendStringA(const char *command, char *answer, int answer_length, int callback)
{
    char verb[16], alias[64], rest[64] = "";
    double to;
    DEVICE *d;
    if (sscanf(command, "%15s", verb) != 1)
        return MCIERR_UNRECOGNIZED_COMMAND;
    if (!strcmp(verb, "open"))
        return open_device(command);
    if (sscanf(command, "%*s %63s %63[^\n]", alias, rest) < 1 || (d = device(alias)) == NULL)
        return MCIERR_INVALID_DEVICE_NAME;
    if (!strcmp(verb, "set"))
        return strcmp(rest, "time format milliseconds") ? MCIERR_UNRECOGNIZED_KEYWORD : 0;
    if (!strcmp(verb, "seek")) {
        if (sscanf(rest, "to %lf", &to) != 1 || to < 0)
            return MCIERR_UNRECOGNIZED_KEYWORD;
        stop(d);
        d->position = to < d->length ? to : d->length;
    } else if (!strcmp(verb, "play")) {
        stop(d);
        fprintf(stderr, "winmm: play %s from %ld ms of %ld ms\n", d->file, (long)d->position, (long)d->length);
        d->playing = 1;
        d->started = now();
    } else if (!strcmp(verb, "stop"))
        stop(d);
    else if (!strcmp(verb, "close")) {
        stop(d);
        d->alias[0] = 0;
    } else if (!strcmp(verb, "status") && (!strcmp(rest, "position") || !strcmp(rest, "length"))) {
        if (answer != NULL && answer_length > 0)
            snprintf(answer, answer_length, "%ld", (long)(rest[0] == 'p' ? position(d) : d->length));
    } else
        return MCIERR_UNRECOGNIZED_COMMAND;
    return 0;
}

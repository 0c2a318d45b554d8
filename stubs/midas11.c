/*
 * Stand-in for midas11.dll, the MIDAS sound system, for cFullScreenAPI's cMedia under Mono. It is
 * not MIDAS: it holds only the calls cMedia makes (mapped from their decorated names such as
 * "_MIDASstartup@0" in cFullScreenAPI.dll.config), checks what they are given and keeps the
 * engine's, modules' and samples' state. Nothing is heard: sounds play silently in real time, and
 * one line on standard error tells of each sound it starts or stops.
 */
#include <unistd.h>
#include "wave.h"

enum { FREE, MODULE, MUSIC, SAMPLE, SOUND, ENTRIES = 256 };

typedef struct {
    int kind, of, loop, channel;
    char file[1024];
    long frames;
    double end;
} ENTRY;

static ENTRY table[ENTRIES];
static int started, initialized, background, channels;

/* The entry of a live handle: a sample's sound lives until it is stopped or has played out. */
static ENTRY *live(int handle, int kind)
{
    ENTRY *e = (handle > 0 && handle <= ENTRIES) ? &table[handle - 1] : NULL;
    if (e == NULL || e->kind != kind || (kind == SOUND && !e->loop && now() >= e->end))
        return NULL;
    return e;
}

static int add(int kind, const char *file)
{
    int i;
    for (i = 0; i < ENTRIES; i++)
        if (table[i].kind == FREE || (table[i].kind == SOUND && !live(i + 1, SOUND))) {
            memset(&table[i], 0, sizeof(ENTRY));
            table[i].kind = kind;
            snprintf(table[i].file, sizeof table[i].file, "%s", file);
            return i + 1;
        }
    return 0;
}

static int volume_ok(int volume)
{
    return volume >= 0 && volume <= 64;
}

static int panning_ok(int panning)
{
    return (panning >= -64 && panning <= 64) || panning == 128;
}

/* ---------------------------------------------------------------- the engine */

int MIDASstartup(void)
{
    started = 1;
    return 1;
}

int MIDASsetOption(int option, int value)
{
    return started && !initialized && option >= 1 && option <= 13;
}

int MIDASinit(void)
{
    if (!started || initialized)
        return 0;
    initialized = 1;
    return 1;
}

int MIDASstartBackgroundPlay(int poll_rate)
{
    if (!initialized || background || poll_rate < 0)
        return 0;
    background = 1;
    return 1;
}

int MIDASopenChannels(int count)
{
    if (!initialized || channels || count < 1 || count > 64)
        return 0;
    channels = count;
    return 1;
}

int MIDAScloseChannels(void)
{
    if (!channels)
        return 0;
    channels = 0;
    return 1;
}

int MIDASstopBackgroundPlay(void)
{
    if (!background)
        return 0;
    background = 0;
    return 1;
}

int MIDASclose(void)
{
    if (!initialized)
        return 0;
    memset(table, 0, sizeof table);
    initialized = background = channels = 0;
    return 1;
}

/* ---------------------------------------------------------------- modules */

int MIDASloadModule(const char *file)
{
    return (initialized && file != NULL && access(file, R_OK) == 0) ? add(MODULE, file) : 0;
}

int MIDASplayModule(int module, int loop)
{
    ENTRY *m = live(module, MODULE);
    int h = m ? add(MUSIC, m->file) : 0;
    if (h) {
        table[h - 1].of = module;
        fprintf(stderr, "midas11: play module %s%s\n", m->file, loop ? ", looping" : "");
    }
    return h;
}

int MIDASsetMusicVolume(int play_handle, int volume)
{
    return live(play_handle, MUSIC) && volume_ok(volume);
}

int MIDASstopModule(int play_handle)
{
    ENTRY *e = live(play_handle, MUSIC);
    if (e == NULL)
        return 0;
    fprintf(stderr, "midas11: stop module %s\n", e->file);
    e->kind = FREE;
    return 1;
}

int MIDASfreeModule(int module)
{
    ENTRY *e = live(module, MODULE);
    if (e == NULL)
        return 0;
    e->kind = FREE;
    return 1;
}

/* ---------------------------------------------------------------- samples */

int MIDASloadWaveSample(const char *file, int loop)
{
    WAVE w;
    int h;
    if (!initialized || !read_wave(file, &w) || (h = add(SAMPLE, file)) == 0)
        return 0;
    table[h - 1].frames = w.data_size / w.block_align;
    table[h - 1].loop = loop != 0;
    return h;
}

int MIDASplaySample(int sample, int channel, int priority, int rate, int volume, int panning)
{
    ENTRY *s = live(sample, SAMPLE);
    int h;
    if (s == NULL || channel < 0 || channel >= channels || rate < 1 || !volume_ok(volume)
        || !panning_ok(panning) || (h = add(SOUND, s->file)) == 0)
        return 0;
    table[h - 1].of = sample;
    table[h - 1].channel = channel;
    table[h - 1].loop = s->loop;
    table[h - 1].end = now() + (double)s->frames / rate;
    fprintf(stderr, "midas11: play sample %s on channel %d, %d Hz, volume %d, panning %d%s\n",
            s->file, channel, rate, volume, panning, s->loop ? ", looping" : "");
    return h;
}

int MIDASstopSample(int play_handle)
{
    ENTRY *e = live(play_handle, SOUND);
    if (e == NULL)
        return 0;
    fprintf(stderr, "midas11: stop sample %s on channel %d\n", e->file, e->channel);
    e->kind = FREE;
    return 1;
}

int MIDASfreeSample(int sample)
{
    ENTRY *e = live(sample, SAMPLE);
    if (e == NULL)
        return 0;
    e->kind = FREE;
    return 1;
}

int MIDASsetSampleVolume(int play_handle, int volume)
{
    return live(play_handle, SOUND) && volume_ok(volume);
}

int MIDASsetSamplePanning(int play_handle, int panning)
{
    return live(play_handle, SOUND) && panning_ok(panning);
}

int MIDASsetSampleRate(int play_handle, int rate)
{
    return live(play_handle, SOUND) && rate > 0;
}

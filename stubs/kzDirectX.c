// LIBS: -lavformat -lavutil
/* kzDirectX.dll: a plain stand-in for the DirectShow playback device (no sound is made here).
 * A file is "played" by the clock: the position runs from where it was started until the
 * length, then the player stops. The length of a MIDI file comes from its own events and tempo
 * changes; that of any other file (AVI) is its audio stream's duration, read with Debian's
 * libavformat; a file with nothing to play (no audio, no length) does not open. Volume (0-100) is
 * only kept. Status: 0 stopped, 1 playing, 2 paused. Without an open file, the position is -1. */
#include <libavformat/avformat.h>
#include <iconv.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

typedef struct {
    int length, state, volume;
    double base, since;            /* position (ms) at the clock time since (ms) */
} Player;

static double now_ms(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec * 1000.0 + t.tv_nsec / 1e6;
}

/* The path arrives as UTF-16LE code units ending with a 0 unit. */
static char *utf8_path(const uint16_t *w)
{
    size_t n = 0, out;
    char *s, *o, *in = (char *)w;
    iconv_t cd = iconv_open("UTF-8", "UTF-16LE");
    while (w[n]) n++;
    n *= 2;
    out = n * 2;
    s = o = calloc(1, out + 1);
    iconv(cd, &in, &n, &o, &out);
    iconv_close(cd);
    return s;
}

static uint32_t be(const unsigned char *p, int n)
{
    uint32_t v = 0;
    while (n--) v = v << 8 | *p++;
    return v;
}

static int vlq(const unsigned char *p, long len, long *i, uint32_t *v)
{
    *v = 0;
    for (int k = 0; k < 4 && *i < len; k++) {
        unsigned char b = p[(*i)++];
        *v = *v << 7 | (b & 0x7F);
        if (!(b & 0x80)) return 0;
    }
    return -1;
}

typedef struct { uint32_t tick, usq; } Tempo;

static int by_tick(const void *a, const void *b)
{
    uint32_t x = ((const Tempo *)a)->tick, y = ((const Tempo *)b)->tick;
    return x < y ? -1 : x > y;
}

/* Length in ms of a Standard MIDI File: the last event of any track, through the tempo map. */
static int midi_length(const unsigned char *p, long len)
{
    Tempo *tm = NULL;
    int ntm = 0, cap = 0, division, ntrk, t;
    uint32_t last = 0;
    long pos;
    double ms = 0;
    if (len < 14 || memcmp(p, "MThd", 4)) return -1;
    ntrk = be(p + 10, 2);
    division = be(p + 12, 2);
    pos = 8 + be(p + 4, 4);
    for (t = 0; t < ntrk && pos + 8 <= len; t++) {
        long i = pos + 8, end = pos + 8 + be(p + pos + 4, 4);
        uint32_t tick = 0, d;
        unsigned char run = 0;
        if (end > len) end = len;
        if (!memcmp(p + pos, "MTrk", 4)) {
            while (i < end && !vlq(p, end, &i, &d)) {
                unsigned char st;
                tick += d;
                if (i >= end) break;
                st = p[i];
                if (st & 0x80) i++; else st = run;
                if (st == 0xFF) {
                    uint32_t type = i < end ? p[i++] : 0, n;
                    if (vlq(p, end, &i, &n)) break;
                    if (type == 0x51 && n == 3 && i + 3 <= end) {
                        if (ntm == cap) tm = realloc(tm, (cap = cap * 2 + 8) * sizeof *tm);
                        tm[ntm++] = (Tempo){tick, be(p + i, 3)};
                    }
                    i += n;
                    if (type == 0x2F) break;
                } else if (st == 0xF0 || st == 0xF7) {
                    uint32_t n;
                    if (vlq(p, end, &i, &n)) break;
                    i += n;
                } else if (st >= 0x80) {
                    run = st;
                    i += (st & 0xF0) == 0xC0 || (st & 0xF0) == 0xD0 ? 1 : 2;
                } else break;
            }
            if (tick > last) last = tick;
        }
        pos = end;
    }
    if (division & 0x8000) {       /* SMPTE: frames a second times ticks a frame */
        int fps = -(int8_t)(division >> 8);
        ms = last * 1000.0 / ((fps == 29 ? 29.97 : fps) * (division & 0xFF));
    } else if (division > 0) {
        uint32_t at = 0, usq = 500000;
        qsort(tm, ntm, sizeof *tm, by_tick);
        for (int k = 0; k < ntm && tm[k].tick < last; k++) {
            ms += (double)(tm[k].tick - at) * usq / division / 1000;
            at = tm[k].tick;
            usq = tm[k].usq;
        }
        ms += (double)(last - at) * usq / division / 1000;
    }
    free(tm);
    return (int)(ms + 0.5);
}

/* The duration in ms of the file's audio stream (0 with none). */
static int audio_length(const char *path)
{
    AVFormatContext *fmt = NULL;
    int ms = -1, si;
    if (avformat_open_input(&fmt, path, NULL, NULL) < 0) return -1;
    if (avformat_find_stream_info(fmt, NULL) >= 0) {
        si = av_find_best_stream(fmt, AVMEDIA_TYPE_AUDIO, -1, -1, NULL, 0);
        if (si < 0) ms = 0;
        else if (fmt->streams[si]->duration != AV_NOPTS_VALUE)
            ms = (int)av_rescale_q(fmt->streams[si]->duration, fmt->streams[si]->time_base, (AVRational){1, 1000});
        else if (fmt->duration != AV_NOPTS_VALUE)
            ms = (int)(fmt->duration / 1000);
    }
    avformat_close_input(&fmt);
    return ms;
}

int kzDxPlayer_FileOpen(void **handle, const uint16_t *bytWFilePath)
{
    char *path = utf8_path(bytWFilePath);
    FILE *f = fopen(path, "rb");
    unsigned char head[4] = {0};
    int len = -1;
    *handle = NULL;
    if (f) {
        if (fread(head, 1, 4, f) == 4 && !memcmp(head, "MThd", 4)) {
            long n;
            unsigned char *buf;
            fseek(f, 0, SEEK_END);
            n = ftell(f);
            buf = malloc(n);
            fseek(f, 0, SEEK_SET);
            if (fread(buf, 1, n, f) == (size_t)n) len = midi_length(buf, n);
            free(buf);
        } else {
            len = audio_length(path);
        }
        fclose(f);
    }
    free(path);
    if (len <= 0) return -1;       /* nothing to play */
    Player *pl = calloc(1, sizeof *pl);
    pl->length = len;
    pl->volume = 100;
    *handle = pl;
    return 0;
}

/* Brings base up to the clock; a player that has reached the end stops there. */
static Player *tick(void **handle)
{
    Player *pl = *handle;
    if (pl && pl->state == 1) {
        double t = now_ms();
        pl->base += t - pl->since;
        pl->since = t;
        if (pl->base >= pl->length) { pl->base = pl->length; pl->state = 0; }
    }
    return pl;
}

int kzDxPlayer_Play(void **handle)
{
    Player *pl = tick(handle);
    if (!pl) return -1;
    if (pl->state != 1) {
        if (pl->base >= pl->length) pl->base = 0;
        pl->state = 1;
        pl->since = now_ms();
    }
    return 0;
}

int kzDxPlayer_Pause(void **handle)
{
    Player *pl = tick(handle);
    if (!pl) return -1;
    if (pl->state == 1) pl->state = 2;
    return 0;
}

int kzDxPlayer_Stop(void **handle)
{
    Player *pl = tick(handle);
    if (!pl) return -1;
    pl->state = 0;
    pl->base = 0;
    return 0;
}

int kzDxPlayer_SetPosition(void **handle, int NewPos)
{
    Player *pl = tick(handle);
    if (!pl) return -1;
    pl->base = NewPos < 0 ? 0 : NewPos > pl->length ? pl->length : NewPos;
    pl->since = now_ms();
    return 0;
}

int kzDxPlayer_GetPosition(void **handle)
{
    Player *pl = tick(handle);
    return pl ? (int)pl->base : -1;
}

int kzDxPlayer_GetPlayStatus(void **handle)
{
    Player *pl = tick(handle);
    return pl ? pl->state : 0;
}

int kzDxPlayer_GetLength(void **handle)
{
    Player *pl = *handle;
    return pl ? pl->length : -1;
}

int kzDxPlayer_GetVolume(void **handle)
{
    Player *pl = *handle;
    return pl ? pl->volume : 0;
}

int kzDxPlayer_SetVolume(void **handle, int VolPercent)
{
    Player *pl = *handle;
    if (!pl) return -1;
    pl->volume = VolPercent < 0 ? 0 : VolPercent > 100 ? 100 : VolPercent;
    return 0;
}

int kzDxPlayer_FileClose(void **handle)
{
    Player *pl = *handle;
    if (!pl) return -1;
    free(pl);
    *handle = NULL;
    return 0;
}

// LIBS:
/*
 * winmm.dll: a plain stand-in for the sound device. This machine has no sound card, so the
 * stand-in plays with no sound.
 *
 * waveOut: one output device (ID 0 or WAVE_MAPPER). It takes the PCM format it is opened with and the
 * written buffers in order, and plays each one at the format's real rate (its byte count over
 * nAvgBytesPerSec) on its own thread; then it marks the header done and calls the callback
 * (CALLBACK_FUNCTION) with WOM_DONE from that thread. The position counts the bytes played since
 * open or reset; pause holds it, restart resumes, reset returns every queued buffer as done (before
 * it returns) and clears the pause. The volume is kept for the device and read back.
 *
 * mci: a waveaudio capture device ("open new type waveaudio alias NAME", set, record, stop, save,
 * close). It records what this machine's input gives, which is silence, for the time between
 * record and stop, in the format set, and save writes it as a PCM WAV file with a 44-byte header.
 *
 * The structures are those of the callers' Declares: WAVEHDR has a pointer-sized lpData followed
 * by seven 32-bit fields, and MMTIME is three 32-bit fields.
 */
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <time.h>

#define MMSYSERR_NOERROR 0
#define MMSYSERR_BADDEVICEID 2
#define MMSYSERR_INVALHANDLE 5
#define MMSYSERR_NOMEM 7
#define MMSYSERR_INVALFLAG 10
#define MMSYSERR_INVALPARAM 11
#define WAVERR_BADFORMAT 32
#define WAVERR_STILLPLAYING 33
#define WAVERR_UNPREPARED 34

#define WHDR_DONE 0x1
#define WHDR_PREPARED 0x2
#define WHDR_INQUEUE 0x10
#define WOM_DONE 0x3BD
#define CALLBACK_TYPEMASK 0x70000
#define CALLBACK_NULL 0
#define CALLBACK_FUNCTION 0x30000
#define TIME_BYTES 4
#define WAVE_MAPPER ((unsigned)-1)

#pragma pack(push, 2)
typedef struct {
    int16_t wFormatTag, nChannels;
    int32_t nSamplesPerSec, nAvgBytesPerSec;
    int16_t nBlockAlign, wBitsPerSample, cbSize;
} WAVEFORMAT;
#pragma pack(pop)

typedef struct {
    void *lpData;
    int32_t dwBufferLength, dwBytesRecorded, dwUser, dwFlags, dwLoops, lpNext, Reserved;
} WAVEHDR;

typedef struct { int32_t wType, u, x; } MMTIME;

typedef void (*WAVECALLBACK)(void *hwo, uint32_t uMsg, uintptr_t dwInstance, WAVEHDR *hdr, uintptr_t dwParam2);

typedef struct Device {
    struct Device *next;
    pthread_mutex_t mu;
    pthread_cond_t wake, idle;
    pthread_t thread;
    int quit, detached, paused, in_callback;
    WAVEFORMAT fmt;
    WAVECALLBACK callback;
    uintptr_t instance;
    WAVEHDR **queue; int nqueue, cap;      /* written, not yet played; queue[0] is playing */
    WAVEHDR **returned; int nreturned;     /* taken back by reset, callbacks still due */
    double head_start, paused_at;          /* when queue[0] began playing; when pause began */
    int head_started;
    uint64_t played;                       /* bytes of the buffers done since open or reset */
} Device;

static pthread_mutex_t devices_mu = PTHREAD_MUTEX_INITIALIZER;
static Device *devices;
static uint32_t volume = 0xFFFFFFFFu;

static double now(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return ts.tv_sec + ts.tv_nsec / 1e9;
}

static Device *find(void *h)
{
    Device *d;
    pthread_mutex_lock(&devices_mu);
    for (d = devices; d && d != h; d = d->next) ;
    pthread_mutex_unlock(&devices_mu);
    return d;
}

/* Calls back for a finished header without holding the lock; the callback writes again. */
static void deliver(Device *d, WAVEHDR *h)
{
    h->dwFlags = (h->dwFlags & ~WHDR_INQUEUE) | WHDR_DONE;
    if (!d->callback) return;
    d->in_callback = 1;
    pthread_mutex_unlock(&d->mu);
    d->callback(d, WOM_DONE, d->instance, h, 0);
    pthread_mutex_lock(&d->mu);
    d->in_callback = 0;
    pthread_cond_broadcast(&d->idle);
}

static void *play_thread(void *arg)
{
    Device *d = arg;
    pthread_mutex_lock(&d->mu);
    while (!d->quit) {
        if (d->nreturned > 0) {
            WAVEHDR *h = d->returned[0];
            memmove(d->returned, d->returned + 1, --d->nreturned * sizeof *d->returned);
            deliver(d, h);
            continue;
        }
        if (d->nqueue == 0 || d->paused) {
            pthread_cond_wait(&d->wake, &d->mu);
            continue;
        }
        if (!d->head_started) { d->head_start = now(); d->head_started = 1; }
        WAVEHDR *h = d->queue[0];
        double end = d->head_start + (double)h->dwBufferLength / d->fmt.nAvgBytesPerSec;
        if (now() < end) {
            struct timespec ts = { (time_t)end, (long)((end - (time_t)end) * 1e9) };
            pthread_cond_timedwait(&d->wake, &d->mu, &ts);
            continue;
        }
        memmove(d->queue, d->queue + 1, --d->nqueue * sizeof *d->queue);
        d->played += h->dwBufferLength;
        d->head_start = end;                /* the next buffer follows on without a gap */
        d->head_started = d->nqueue > 0;
        deliver(d, h);
    }
    pthread_mutex_unlock(&d->mu);
    if (d->detached) {   /* closed from its own callback: the thread frees the device last */
        free(d->queue);
        free(d->returned);
        free(d);
    }
    return NULL;
}

int waveOutOpen(void **phwo, uint32_t uDeviceID, const WAVEFORMAT *fmt, uintptr_t dwCallback,
                uintptr_t dwInstance, uint32_t fdwOpen)
{
    if (uDeviceID != 0 && uDeviceID != WAVE_MAPPER) return MMSYSERR_BADDEVICEID;
    if (!phwo || !fmt) return MMSYSERR_INVALPARAM;
    if ((fdwOpen & CALLBACK_TYPEMASK) != CALLBACK_FUNCTION && (fdwOpen & CALLBACK_TYPEMASK) != CALLBACK_NULL)
        return MMSYSERR_INVALFLAG;
    if (fmt->wFormatTag != 1 || fmt->nChannels <= 0 || fmt->nSamplesPerSec <= 0 || fmt->nBlockAlign <= 0
        || (fmt->wBitsPerSample != 8 && fmt->wBitsPerSample != 16 && fmt->wBitsPerSample != 24 && fmt->wBitsPerSample != 32)
        || fmt->nAvgBytesPerSec != fmt->nSamplesPerSec * fmt->nBlockAlign)
        return WAVERR_BADFORMAT;
    Device *d = calloc(1, sizeof *d);
    if (!d) return MMSYSERR_NOMEM;
    pthread_condattr_t ca;
    pthread_condattr_init(&ca);
    pthread_condattr_setclock(&ca, CLOCK_MONOTONIC);
    pthread_mutex_init(&d->mu, NULL);
    pthread_cond_init(&d->wake, &ca);
    pthread_cond_init(&d->idle, NULL);
    d->fmt = *fmt;
    if ((fdwOpen & CALLBACK_TYPEMASK) == CALLBACK_FUNCTION) d->callback = (WAVECALLBACK)dwCallback;
    d->instance = dwInstance;
    if (pthread_create(&d->thread, NULL, play_thread, d) != 0) { free(d); return MMSYSERR_NOMEM; }
    pthread_mutex_lock(&devices_mu);
    d->next = devices;
    devices = d;
    pthread_mutex_unlock(&devices_mu);
    *phwo = d;
    return MMSYSERR_NOERROR;
}

int waveOutPrepareHeader(void *hwo, WAVEHDR *h, uint32_t cb)
{
    (void)cb;
    if (!find(hwo)) return MMSYSERR_INVALHANDLE;
    if (!h) return MMSYSERR_INVALPARAM;
    h->dwFlags |= WHDR_PREPARED;
    return MMSYSERR_NOERROR;
}

int waveOutUnprepareHeader(void *hwo, WAVEHDR *h, uint32_t cb)
{
    (void)cb;
    if (!find(hwo)) return MMSYSERR_INVALHANDLE;
    if (!h) return MMSYSERR_INVALPARAM;
    if (h->dwFlags & WHDR_INQUEUE) return WAVERR_STILLPLAYING;
    h->dwFlags &= ~WHDR_PREPARED;
    return MMSYSERR_NOERROR;
}

int waveOutWrite(void *hwo, WAVEHDR *h, uint32_t cb)
{
    Device *d = find(hwo);
    (void)cb;
    if (!d) return MMSYSERR_INVALHANDLE;
    if (!h) return MMSYSERR_INVALPARAM;
    if (!(h->dwFlags & WHDR_PREPARED)) return WAVERR_UNPREPARED;
    if (h->dwFlags & WHDR_INQUEUE) return WAVERR_STILLPLAYING;
    pthread_mutex_lock(&d->mu);
    if (d->nqueue == d->cap) {
        int cap = d->cap ? d->cap * 2 : 16;
        WAVEHDR **q = realloc(d->queue, cap * sizeof *q), **r = realloc(d->returned, cap * sizeof *r);
        if (q) d->queue = q;
        if (r) d->returned = r;
        if (!q || !r) { pthread_mutex_unlock(&d->mu); return MMSYSERR_NOMEM; }
        d->cap = cap;
    }
    h->dwFlags = (h->dwFlags & ~WHDR_DONE) | WHDR_INQUEUE;
    d->queue[d->nqueue++] = h;
    pthread_cond_signal(&d->wake);
    pthread_mutex_unlock(&d->mu);
    return MMSYSERR_NOERROR;
}

int waveOutPause(void *hwo)
{
    Device *d = find(hwo);
    if (!d) return MMSYSERR_INVALHANDLE;
    pthread_mutex_lock(&d->mu);
    if (!d->paused) { d->paused = 1; d->paused_at = now(); }
    pthread_mutex_unlock(&d->mu);
    return MMSYSERR_NOERROR;
}

int waveOutRestart(void *hwo)
{
    Device *d = find(hwo);
    if (!d) return MMSYSERR_INVALHANDLE;
    pthread_mutex_lock(&d->mu);
    if (d->paused) {
        d->paused = 0;
        d->head_start += now() - d->paused_at;   /* the paused time is not played */
        pthread_cond_signal(&d->wake);
    }
    pthread_mutex_unlock(&d->mu);
    return MMSYSERR_NOERROR;
}

int waveOutReset(void *hwo)
{
    Device *d = find(hwo);
    if (!d) return MMSYSERR_INVALHANDLE;
    pthread_mutex_lock(&d->mu);
    memcpy(d->returned + d->nreturned, d->queue, d->nqueue * sizeof *d->queue);
    d->nreturned += d->nqueue;
    d->nqueue = 0;
    d->head_started = 0;
    d->played = 0;
    d->paused = 0;
    if (pthread_equal(pthread_self(), d->thread)) {
        /* called from within a callback: hand the buffers back here */
        while (d->nreturned > 0) {
            WAVEHDR *h = d->returned[0];
            memmove(d->returned, d->returned + 1, --d->nreturned * sizeof *d->returned);
            deliver(d, h);
        }
        d->in_callback = 1;   /* still inside the outer callback */
    } else {
        pthread_cond_signal(&d->wake);
        while (d->nreturned > 0 || d->in_callback) pthread_cond_wait(&d->idle, &d->mu);
    }
    pthread_mutex_unlock(&d->mu);
    return MMSYSERR_NOERROR;
}

int waveOutClose(void *hwo)
{
    Device *d = find(hwo), **p;
    if (!d) return MMSYSERR_INVALHANDLE;
    pthread_mutex_lock(&devices_mu);
    for (p = &devices; *p != d; p = &(*p)->next) ;
    *p = d->next;
    pthread_mutex_unlock(&devices_mu);
    pthread_mutex_lock(&d->mu);
    d->quit = 1;
    for (int i = 0; i < d->nqueue; i++) d->queue[i]->dwFlags = (d->queue[i]->dwFlags & ~WHDR_INQUEUE) | WHDR_DONE;
    d->nqueue = 0;
    pthread_cond_signal(&d->wake);
    if (pthread_equal(pthread_self(), d->thread)) {
        d->detached = 1;
        pthread_detach(d->thread);
        pthread_mutex_unlock(&d->mu);
        return MMSYSERR_NOERROR;
    }
    pthread_mutex_unlock(&d->mu);
    pthread_join(d->thread, NULL);
    free(d->queue);
    free(d->returned);
    free(d);
    return MMSYSERR_NOERROR;
}

/* Bytes played since open or reset: the finished buffers and what has played of the queued ones. */
int waveOutGetPosition(void *hwo, MMTIME *t, uint32_t cb)
{
    Device *d = find(hwo);
    (void)cb;
    if (!d) return MMSYSERR_INVALHANDLE;
    if (!t) return MMSYSERR_INVALPARAM;
    pthread_mutex_lock(&d->mu);
    uint64_t pos = d->played;
    if (d->nqueue > 0 && d->head_started) {
        /* counted from the clock over the whole queue, so a late wake of the thread holds nothing up */
        double queued = 0, played = ((d->paused ? d->paused_at : now()) - d->head_start) * d->fmt.nAvgBytesPerSec;
        for (int i = 0; i < d->nqueue; i++) queued += d->queue[i]->dwBufferLength;
        if (played > queued) played = queued;
        if (played > 0) pos += (uint64_t)played - (uint64_t)played % d->fmt.nBlockAlign;
    }
    pthread_mutex_unlock(&d->mu);
    t->wType = TIME_BYTES;   /* bytes is the form this device gives, as the callers ask */
    t->u = (int32_t)pos;
    return MMSYSERR_NOERROR;
}

/* One device: its ID 0 or an open handle of it. */
static int is_device(void *id) { return id == NULL || find(id); }

int waveOutSetVolume(void *hwo, uint32_t dwVolume)
{
    if (!is_device(hwo)) return MMSYSERR_INVALHANDLE;
    volume = dwVolume;
    return MMSYSERR_NOERROR;
}

int waveOutGetVolume(void *hwo, uint32_t *pdwVolume)
{
    if (!is_device(hwo)) return MMSYSERR_INVALHANDLE;
    if (!pdwVolume) return MMSYSERR_INVALPARAM;
    *pdwVolume = volume;
    return MMSYSERR_NOERROR;
}

/* The device list waveOut.GetAudioDeviceList asks for: one device, with a name. The layout is the
 * callers' WAVEOUTCAPS (szPname 64 bytes, dwSupport 16-bit). */
typedef struct {
    uint16_t wMid, wPid;
    uint32_t vDriverVersion;
    char szPname[64];
    uint32_t dwFormats;
    uint16_t wChannels, dwSupport;
} WAVEOUTCAPS;

int waveOutGetNumDevs(void) { return 1; }

int waveOutGetDevCapsA(uint32_t uDeviceID, WAVEOUTCAPS *caps, uint32_t cb)
{
    if (uDeviceID != 0 && uDeviceID != WAVE_MAPPER) return MMSYSERR_BADDEVICEID;
    if (!caps) return MMSYSERR_INVALPARAM;
    memset(caps, 0, sizeof *caps);
    strcpy(caps->szPname, "Silent waveOut stand-in");
    caps->dwFormats = 0xFFFFF;
    caps->wChannels = 2;
    caps->dwSupport = 0x0C; /* WAVECAPS_VOLUME | WAVECAPS_LRVOLUME */
    return MMSYSERR_NOERROR;
}

/* ---- mci: the waveaudio capture device ---- */

#define MCIERR_INVALID_DEVICE_NAME 263
#define MCIERR_UNRECOGNIZED_KEYWORD 259
#define MCIERR_UNRECOGNIZED_COMMAND 261
#define MCIERR_DEVICE_OPEN 265
#define MCIERR_MISSING_COMMAND_STRING 267
#define MCIERR_BAD_INTEGER 270
#define MCIERR_MISSING_PARAMETER 273
#define MCIERR_UNSUPPORTED_FUNCTION 274
#define MCIERR_OUTOFRANGE 282
#define MCIERR_FILE_NOT_SAVED 286
#define MCIERR_DEVICE_TYPE_REQUIRED 287

static const struct { int code; const char *text; } mci_errors[] = {
    { MCIERR_UNRECOGNIZED_KEYWORD, "The driver cannot recognize the specified command parameter." },
    { MCIERR_UNRECOGNIZED_COMMAND, "The driver cannot recognize the specified command." },
    { MCIERR_INVALID_DEVICE_NAME, "The specified device is not open or is not recognized by MCI." },
    { MCIERR_DEVICE_OPEN, "The device name is already being used as an alias by this application. Use a unique alias." },
    { MCIERR_MISSING_COMMAND_STRING, "No command was specified." },
    { MCIERR_BAD_INTEGER, "The specified integer is invalid for this command." },
    { MCIERR_MISSING_PARAMETER, "The specified command requires a parameter. Please supply one." },
    { MCIERR_UNSUPPORTED_FUNCTION, "The MCI device you are using does not support the specified command." },
    { MCIERR_OUTOFRANGE, "The specified parameter is out of range for the specified command." },
    { MCIERR_FILE_NOT_SAVED, "The file was not saved. Make sure your system has sufficient disk space or has an intact network connection." },
    { MCIERR_DEVICE_TYPE_REQUIRED, "The specified device cannot be found. Make sure it is installed or that the device name is spelled correctly." },
};

typedef struct Capture {
    struct Capture *next;
    char alias[64];
    int rate, bits, channels, alignment;
    int recording;
    double started, recorded;   /* seconds */
} Capture;

static pthread_mutex_t mci_mu = PTHREAD_MUTEX_INITIALIZER;
static Capture *captures;

/* Splits the next word off *s: a quoted string or a run of non-blank characters. */
static int word(const char **s, char *out, size_t n)
{
    const char *p = *s;
    size_t k = 0;
    while (isspace((unsigned char)*p)) p++;
    if (!*p) return 0;
    if (*p == '"') {
        for (p++; *p && *p != '"'; p++) if (k + 1 < n) out[k++] = *p;
        if (*p) p++;
    } else {
        for (; *p && !isspace((unsigned char)*p); p++) if (k + 1 < n) out[k++] = *p;
    }
    out[k] = 0;
    *s = p;
    return 1;
}

static int integer(const char **s, int *v)
{
    char w[32], *end;
    if (!word(s, w, sizeof w)) return MCIERR_MISSING_PARAMETER;
    long x = strtol(w, &end, 10);
    if (*end || end == w) return MCIERR_BAD_INTEGER;
    *v = (int)x;
    return 0;
}

static Capture *capture(const char *alias)
{
    Capture *c;
    for (c = captures; c && strcasecmp(c->alias, alias); c = c->next) ;
    return c;
}

static double recorded(Capture *c) { return c->recorded + (c->recording ? now() - c->started : 0); }

static int save(Capture *c, const char *path)
{
    int align = c->channels * c->bits / 8;
    uint32_t bytes = (uint32_t)(recorded(c) * c->rate) * align;
    FILE *f = fopen(path, "wb");
    if (!f) return MCIERR_FILE_NOT_SAVED;
    struct __attribute__((packed)) {
        char riff[4]; uint32_t size; char wave[4], fmt[4]; uint32_t fmtsize;
        uint16_t tag, channels; uint32_t rate, avg; uint16_t align, bits; char data[4]; uint32_t datasize;
    } hdr = { "RIFF", 36 + bytes, "WAVE", "fmt ", 16, 1, c->channels, c->rate, c->rate * align, align, c->bits, "data", bytes };
    fwrite(&hdr, sizeof hdr, 1, f);
    char buf[4096];
    memset(buf, c->bits == 8 ? 0x80 : 0, sizeof buf);   /* silence */
    for (uint32_t left = bytes; left > 0; ) {
        size_t n = left < sizeof buf ? left : sizeof buf;
        if (fwrite(buf, 1, n, f) != n) break;
        left -= n;
    }
    int bad = ferror(f);
    return fclose(f) == 0 && !bad ? 0 : MCIERR_FILE_NOT_SAVED;
}

static int set(Capture *c, const char *s)
{
    char w[64];
    int v, err;
    while (word(&s, w, sizeof w)) {
        if (!strcasecmp(w, "samplespersec")) {
            if ((err = integer(&s, &v))) return err;
            if (v < 1000 || v > 192000) return MCIERR_OUTOFRANGE;
            c->rate = v;
        } else if (!strcasecmp(w, "bitspersample")) {
            if ((err = integer(&s, &v))) return err;
            if (v != 8 && v != 16) return MCIERR_OUTOFRANGE;
            c->bits = v;
        } else if (!strcasecmp(w, "channels")) {
            if ((err = integer(&s, &v))) return err;
            if (v < 1 || v > 2) return MCIERR_OUTOFRANGE;
            c->channels = v;
        } else if (!strcasecmp(w, "alignment")) {
            if ((err = integer(&s, &v))) return err;
            if (v < 1) return MCIERR_OUTOFRANGE;
            c->alignment = v;
        } else if (!strcasecmp(w, "format")) {
            if (!word(&s, w, sizeof w) || strcasecmp(w, "tag")) return MCIERR_MISSING_PARAMETER;
            if (!word(&s, w, sizeof w)) return MCIERR_MISSING_PARAMETER;
            if (strcasecmp(w, "pcm") && strcmp(w, "1")) return MCIERR_OUTOFRANGE;
        } else if (!strcasecmp(w, "time")) {
            if (!word(&s, w, sizeof w) || strcasecmp(w, "format")) return MCIERR_MISSING_PARAMETER;
            if (!word(&s, w, sizeof w)) return MCIERR_MISSING_PARAMETER;
            if (strcasecmp(w, "milliseconds") && strcasecmp(w, "ms") && strcasecmp(w, "bytes") && strcasecmp(w, "samples"))
                return MCIERR_OUTOFRANGE;
        } else {
            return MCIERR_UNRECOGNIZED_KEYWORD;
        }
    }
    return 0;
}

static int command(const char *s)
{
    char cmd[32], name[64], w[1024];
    if (!word(&s, cmd, sizeof cmd)) return MCIERR_MISSING_COMMAND_STRING;
    if (!word(&s, name, sizeof name)) return MCIERR_MISSING_PARAMETER;
    if (!strcasecmp(cmd, "open")) {
        /* open new type waveaudio alias NAME */
        char alias[64] = "";
        int waveaudio = 0;
        if (strcasecmp(name, "new")) return MCIERR_UNSUPPORTED_FUNCTION;
        while (word(&s, w, sizeof w)) {
            if (!strcasecmp(w, "type")) {
                if (!word(&s, w, sizeof w)) return MCIERR_MISSING_PARAMETER;
                if (strcasecmp(w, "waveaudio")) return MCIERR_DEVICE_TYPE_REQUIRED;
                waveaudio = 1;
            } else if (!strcasecmp(w, "alias")) {
                if (!word(&s, alias, sizeof alias)) return MCIERR_MISSING_PARAMETER;
            } else {
                return MCIERR_UNRECOGNIZED_KEYWORD;
            }
        }
        if (!waveaudio) return MCIERR_DEVICE_TYPE_REQUIRED;
        if (!*alias) strcpy(alias, "new");
        if (capture(alias)) return MCIERR_DEVICE_OPEN;
        Capture *c = calloc(1, sizeof *c);
        strcpy(c->alias, alias);
        c->rate = 11025; c->bits = 8; c->channels = 1; c->alignment = 1;   /* waveaudio's defaults */
        c->next = captures;
        captures = c;
        return 0;
    }
    Capture *c = capture(name);
    if (!c) return MCIERR_INVALID_DEVICE_NAME;
    if (!strcasecmp(cmd, "set")) return set(c, s);
    if (!strcasecmp(cmd, "record")) {
        if (!c->recording) { c->recording = 1; c->started = now(); }
        return 0;
    }
    if (!strcasecmp(cmd, "stop")) {
        if (c->recording) { c->recorded += now() - c->started; c->recording = 0; }
        return 0;
    }
    if (!strcasecmp(cmd, "save")) {
        if (!word(&s, w, sizeof w)) return MCIERR_MISSING_PARAMETER;
        return save(c, w);
    }
    if (!strcasecmp(cmd, "close")) {
        Capture **p;
        for (p = &captures; *p != c; p = &(*p)->next) ;
        *p = c->next;
        free(c);
        return 0;
    }
    return MCIERR_UNRECOGNIZED_COMMAND;
}

int mciSendStringA(const char *lpstrCommand, char *lpstrReturnString, int uReturnLength, int hwndCallback)
{
    (void)hwndCallback;
    if (lpstrReturnString && uReturnLength > 0) lpstrReturnString[0] = 0;
    if (!lpstrCommand) return MCIERR_MISSING_COMMAND_STRING;
    pthread_mutex_lock(&mci_mu);
    int err = command(lpstrCommand);
    pthread_mutex_unlock(&mci_mu);
    return err;
}

int mciGetErrorStringA(int dwError, char *lpstrBuffer, int uLength)
{
    const char *text = dwError == 0 ? "The specified command was carried out." : NULL;
    for (size_t i = 0; !text && i < sizeof mci_errors / sizeof *mci_errors; i++)
        if (mci_errors[i].code == dwError) text = mci_errors[i].text;
    if (!lpstrBuffer || uLength <= 0) return 0;
    if (!text) { lpstrBuffer[0] = 0; return 0; }
    snprintf(lpstrBuffer, uLength, "%s", text);
    return 1;
}

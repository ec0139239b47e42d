// LIBS: -lmpg123
/* kzMAD.dll replacement: MPEG audio (layer 1/2/3) decoding handed on to Debian's libmpg123,
 * giving 16-bit interleaved PCM. Exports kzMAD_init, kzMAD_decode, kzMAD_GetTimeLength,
 * kzMAD_SetPosition and kzMAD_close in the forms of the ConverterModule Declares; every Handle is
 * passed ByRef (void **). */
#include <stdio.h>
#include <stdlib.h>
#include <mpg123.h>

typedef struct {
    mpg123_handle *mh;
    long rate;
    int channels;
    unsigned char *buf;
    int bufsize;
} dec_t;

static int time_length(dec_t *d)
{
    off_t n = mpg123_length(d->mh);
    return n < 0 ? 0 : (int)((long long)n * 1000 / d->rate);
}

static void dec_free(dec_t *d)
{
    if (d->mh) {
        mpg123_close(d->mh);
        mpg123_delete(d->mh);
    }
    free(d->buf);
    free(d);
}

/* 0: open, with the rate, channels, length (ms) and samples per frame (AudioBlockDecoder asks
   for four bytes per sample of that in each decode). -1: the file can't be opened. -2: it holds
   no MPEG audio. */
int kzMAD_init(void **handle, const char *path, int *rate, int *channels, int *timeLength, int *blockSize)
{
    dec_t *d;
    const long *rates;
    size_t nrates, i;
    int enc, ch, err;
    FILE *f;

    *handle = NULL;
    if (!path || !(f = fopen(path, "rb"))) return -1;
    fclose(f);
    mpg123_init();
    d = calloc(1, sizeof *d);
    d->mh = mpg123_new(NULL, &err);
    if (!d->mh) {
        free(d);
        return -2;
    }
    mpg123_param(d->mh, MPG123_ADD_FLAGS, MPG123_QUIET, 0);
    mpg123_format_none(d->mh);
    mpg123_rates(&rates, &nrates);
    for (i = 0; i < nrates; i++)
        mpg123_format(d->mh, rates[i], MPG123_MONO | MPG123_STEREO, MPG123_ENC_SIGNED_16);
    if (mpg123_open(d->mh, path) != MPG123_OK) {
        dec_free(d);
        return -1;
    }
    if (mpg123_getformat(d->mh, &d->rate, &ch, &enc) != MPG123_OK || d->rate <= 0
        || mpg123_scan(d->mh) != MPG123_OK || mpg123_length(d->mh) <= 0) {
        dec_free(d);
        return -2;
    }
    d->channels = ch;
    *rate = (int)d->rate;
    *channels = ch;
    *timeLength = time_length(d);
    *blockSize = mpg123_spf(d->mh) > 0 ? mpg123_spf(d->mh) : 1152;
    *handle = d;
    return 0;
}

/* Decodes up to byteSize bytes into a buffer kept until the next call or close; returns the
   byte count, 0 at the end, a negative value on failure. */
int kzMAD_decode(void **handle, void **pointer, int byteSize)
{
    dec_t *d = handle ? *handle : NULL;
    size_t done = 0, got;
    int r = MPG123_OK;

    if (!d || byteSize <= 0) return -1;
    if (byteSize > d->bufsize) {
        free(d->buf);
        d->buf = malloc(byteSize);
        d->bufsize = byteSize;
    }
    *pointer = d->buf;
    while (done < (size_t)byteSize) {
        r = mpg123_read(d->mh, d->buf + done, byteSize - done, &got);
        done += got;
        if (r == MPG123_DONE || (r != MPG123_OK && r != MPG123_NEW_FORMAT)) break;
    }
    return done > 0 ? (int)done : (r == MPG123_DONE ? 0 : -1);
}

int kzMAD_GetTimeLength(void **handle)
{
    dec_t *d = handle ? *handle : NULL;
    return d ? time_length(d) : 0;
}

/* Moves to newMSec from the start; 0 on success. */
int kzMAD_SetPosition(void **handle, int newMSec)
{
    dec_t *d = handle ? *handle : NULL;
    if (!d || newMSec < 0) return -1;
    return mpg123_seek(d->mh, (off_t)((long long)newMSec * d->rate / 1000), SEEK_SET) < 0 ? -1 : 0;
}

int kzMAD_close(void **handle, void **pointer)
{
    dec_t *d = handle ? *handle : NULL;
    if (!d) return -1;
    dec_free(d);
    *handle = NULL;
    if (pointer) *pointer = NULL;
    return 0;
}

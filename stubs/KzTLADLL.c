// LIBS:
// KzTLADLL.dll stand-in: a plain stand-in, NOT the KzT lossless decoder. It does not read the
// real codec's stream. It decodes only the stand-in's own container: one ASCII line
// "KZTSTUB <rate> <channels>\n" followed by 16-bit little-endian interleaved PCM to the end of
// the file. Such a file can be made with, e.g.:
//   { printf 'KZTSTUB 44100 2\n'; ffmpeg -v error -i in.wav -f s16le -ar 44100 -ac 2 -; } > song.kzt
#include <stdio.h>
#include <stdlib.h>
#include <stdint.h>

#define FRAMES 4096     /* sample frames per KzTLA_Process */

typedef struct {
    FILE *f;
    int rate, channels;
    long dataStart;
    int64_t totalFrames;
    short pcm[FRAMES * 8];
    int32_t out[FRAMES * 8];
} Kzt;

/* Returns 1 when the file is open, 0 when it cannot be opened or is not such a container. */
int KzTLA_Init(void **handle, const char *path)
{
    Kzt *k;
    FILE *f;
    long end;
    int rate = 0, ch = 0, n = 0;
    *handle = NULL;
    if (!path || !(f = fopen(path, "rb"))) return 0;
    if (fscanf(f, "KZTSTUB %d %d%n", &rate, &ch, &n) != 2 || n == 0 || fgetc(f) != '\n' ||
        rate <= 0 || ch < 1 || ch > 8 || !(k = calloc(1, sizeof *k))) {
        fclose(f);
        return 0;
    }
    k->f = f; k->rate = rate; k->channels = ch;
    k->dataStart = ftell(f);
    fseek(f, 0, SEEK_END);
    end = ftell(f);
    k->totalFrames = (end - k->dataStart) / (2 * ch);
    fseek(f, k->dataStart, SEEK_SET);
    *handle = k;
    return 1;
}

/* length: the playing time in ms. */
void KzTLA_getInfo(void *handle, int *sampling, short *bits, short *channels, int64_t *length)
{
    Kzt *k = handle;
    if (!k) return;
    *sampling = k->rate; *bits = 16; *channels = (short)k->channels;
    *length = k->totalFrames * 1000 / k->rate;
}

/* Hands out the next block as 32-bit samples; readedSize is their count. Returns that count, 0 at
   the end. */
int KzTLA_Process(void *handle, int32_t **buffer, int *readedSize)
{
    Kzt *k = handle;
    size_t got, i;
    *readedSize = 0;
    if (!k) return 0;
    got = fread(k->pcm, 2 * k->channels, FRAMES, k->f) * k->channels;
    for (i = 0; i < got; i++) k->out[i] = k->pcm[i];
    *buffer = k->out;
    *readedSize = (int)got;
    return (int)got;
}

/* newPos in ms. */
int KzTLA_Seek(void *handle, int64_t newPos)
{
    Kzt *k = handle;
    int64_t frame;
    if (!k) return -1;
    frame = (newPos < 0 ? 0 : newPos) * k->rate / 1000;
    if (frame > k->totalFrames) frame = k->totalFrames;
    return fseek(k->f, k->dataStart + (long)(frame * 2 * k->channels), SEEK_SET) == 0 ? 0 : -1;
}

void KzTLA_Close(void *handle)
{
    Kzt *k = handle;
    if (!k) return;
    fclose(k->f);
    free(k);
}

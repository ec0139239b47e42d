// LIBS:
// kzTvq.dll stand-in: a plain stand-in, NOT a TwinVQ codec. It does not read or write the real
// codec's bitstream. Its files keep the TwinVQ chunk layout that TagInfoManager reads and
// rewrites: "TWIN97012000", the big-endian size of the chunks that follow, a COMM chunk (16
// bytes: channels - 1, bitrate in kbps, sampling rate in kHz, security level; all big-endian),
// any NAME/AUTH/COMT/ALBM/YEAR/TRAC chunks, then "DATA" and, in place of the coded stream, the
// 16-bit little-endian PCM the encoder was given, unchanged, to the end of the file. The encoder
// takes the PCM in chunks of FRAMES(rate) sample frames, so a decoded file is as long as its
// input rounded up to a whole chunk (AudioBlockEncoder pads the last one with silence).
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>

#define FRAMES(khz) ((khz) >= 44 ? 512 : (khz) >= 16 ? 256 : 128)

typedef struct {
    FILE *f;
    int khz, channels, chunk;   /* chunk: shorts per encode or decode call */
    int rate;                   /* Hz */
    long dataStart;
    int64_t totalFrames, frame; /* decoder */
    short *buf;
} Tvq;

static int rateHz(int khz)
{
    switch (khz) {
    case 11: return 11025;
    case 22: return 22050;
    case 44: return 44100;
    default: return khz * 1000;
    }
}

static void be32(unsigned char *p, uint32_t v) { p[0] = v >> 24; p[1] = v >> 16; p[2] = v >> 8; p[3] = v; }
static uint32_t rbe32(const unsigned char *p) { return (uint32_t)p[0] << 24 | p[1] << 16 | p[2] << 8 | p[3]; }

/* SamplingRate is in kHz, as AudioConverterCore gives it (8, 11, 16, 22 or 44); Bitrate in kbps
   for all channels; N_CAN (the search depth) is not used. Returns the shorts the encoder takes
   per tvqEncoderEncode call; -1 the file cannot be made, -2 a refused setting, -3 the header
   could not be written. */
int tvqEncoderInit(void **handle, const char *path, int channels, int samplingRate, int bitrate, int nCan)
{
    unsigned char h[48];
    Tvq *t;
    (void)nCan;
    *handle = NULL;
    if ((channels != 1 && channels != 2) || bitrate <= 0 ||
        (samplingRate != 8 && samplingRate != 11 && samplingRate != 16 && samplingRate != 22 && samplingRate != 44))
        return -2;
    if (!path || !(t = calloc(1, sizeof *t))) return -1;
    if (!(t->f = fopen(path, "wb"))) { free(t); return -1; }
    memcpy(h, "TWIN97012000", 12);
    be32(h + 12, 24);                   /* the COMM chunk below */
    memcpy(h + 16, "COMM", 4);
    be32(h + 20, 16);
    be32(h + 24, channels - 1);
    be32(h + 28, bitrate);
    be32(h + 32, samplingRate);
    be32(h + 36, 0);
    memcpy(h + 40, "DATA", 4);
    if (fwrite(h, 1, 44, t->f) != 44) { fclose(t->f); free(t); return -3; }
    t->chunk = FRAMES(samplingRate) * channels;
    *handle = t;
    return t->chunk;
}

/* Buffer holds exactly the chunk tvqEncoderInit asked for. */
int tvqEncoderEncode(void **handle, const short *buffer)
{
    Tvq *t = handle ? *handle : NULL;
    if (!t || !buffer) return -1;
    return fwrite(buffer, sizeof(short), t->chunk, t->f) == (size_t)t->chunk ? 0 : -1;
}

int tvqEncoderClose(void **handle)
{
    Tvq *t = handle ? *handle : NULL;
    int r;
    if (!t) return -1;
    r = fclose(t->f);
    free(t);
    *handle = NULL;
    return r ? -1 : 0;
}

/* Returns the stream's bitrate in kbps (AudioBlockDecoder works the length out from it) and the
   rate in Hz, the channels and the shorts each tvqDecoderDecode delivers; -1 the file cannot be
   opened, -2 a broken header. */
int tvqDecoderInit(void **handle, const char *path, int *samplingRate, int *channels, int *bufSize)
{
    unsigned char b[20];
    uint32_t headerSize, pos = 16;
    int khz = 0, ch = 0, comm = 0;
    long end;
    Tvq *t;
    FILE *f;
    *handle = NULL;
    if (!path || !(f = fopen(path, "rb"))) return -1;
    if (fread(b, 1, 16, f) != 16 || memcmp(b, "TWIN97012000", 12) != 0) { fclose(f); return -2; }
    headerSize = rbe32(b + 12);
    while (pos < 16 + headerSize) {
        uint32_t size;
        if (fseek(f, pos, SEEK_SET) != 0 || fread(b, 1, 8, f) != 8) break;
        size = rbe32(b + 4);
        if (memcmp(b, "COMM", 4) == 0 && size >= 12 && fread(b + 8, 1, 12, f) == 12) {
            ch = (int)rbe32(b + 8) + 1;
            khz = (int)rbe32(b + 16);
            comm = 1;
        }
        pos += 8 + size;
    }
    if (fseek(f, 16 + headerSize, SEEK_SET) != 0 || fread(b, 1, 4, f) != 4 || memcmp(b, "DATA", 4) != 0 ||
        !comm || (ch != 1 && ch != 2) || khz <= 0 || !(t = calloc(1, sizeof *t))) {
        fclose(f);
        return -2;
    }
    t->f = f;
    t->khz = khz; t->channels = ch; t->rate = rateHz(khz);
    t->chunk = FRAMES(khz) * ch;
    t->dataStart = 16 + headerSize + 4;
    fseek(f, 0, SEEK_END);
    end = ftell(f);
    t->totalFrames = (end - t->dataStart) / (2 * ch);
    fseek(f, t->dataStart, SEEK_SET);
    if (!(t->buf = malloc(t->chunk * sizeof(short)))) { fclose(f); free(t); return -2; }
    *samplingRate = t->rate; *channels = ch; *bufSize = t->chunk;
    *handle = t;
    return t->rate * ch * 16 / 1000;
}

/* 0 and a chunk of shorts while there is data (the last one padded with silence), 1 at the end. */
int tvqDecoderDecode(void **handle, short **buffer)
{
    Tvq *t = handle ? *handle : NULL;
    int64_t frames;
    size_t got;
    if (!t) return -1;
    frames = t->totalFrames - t->frame;
    if (frames <= 0) return 1;
    if (frames > t->chunk / t->channels) frames = t->chunk / t->channels;
    got = fread(t->buf, 2 * t->channels, (size_t)frames, t->f);
    if (got == 0) return 1;
    memset(t->buf + got * t->channels, 0, (t->chunk - got * t->channels) * sizeof(short));
    t->frame += got;
    *buffer = t->buf;
    return 0;
}

int tvqDecoderSetTimePosition(void **handle, int newPos)
{
    Tvq *t = handle ? *handle : NULL;
    int64_t frame;
    if (!t) return -1;
    frame = (int64_t)(newPos < 0 ? 0 : newPos) * t->rate / 1000;
    if (frame > t->totalFrames) frame = t->totalFrames;
    frame -= frame % (t->chunk / t->channels);     /* to the start of its chunk, as encoded */
    if (fseek(t->f, t->dataStart + (long)(frame * 2 * t->channels), SEEK_SET) != 0) return -1;
    t->frame = frame;
    return 0;
}

int tvqDecoderGetTimeLength(void **handle)
{
    Tvq *t = handle ? *handle : NULL;
    return t ? (int)(t->totalFrames * 1000 / t->rate) : 0;
}

int tvqDecoderClose(void **handle)
{
    Tvq *t = handle ? *handle : NULL;
    if (!t) return -1;
    fclose(t->f);
    free(t->buf);
    free(t);
    *handle = NULL;
    return 0;
}

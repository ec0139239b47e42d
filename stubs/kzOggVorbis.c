// LIBS: -lvorbisfile -lvorbisenc -lvorbis -logg
/*
 * kzOggVorbis: a replacement for kzOggVorbis.dll, handing the work on to Debian's libvorbis,
 * libvorbisenc, libvorbisfile and libogg. Written from the project's Declares and their callers
 * (AudioBlockEncoder, AudioConverterCore, AudioBlockDecoder, TagInfoManager); it exports only
 * the functions they call.
 *
 * Encoder: 16-bit interleaved PCM to an Ogg Vorbis file (quality, ABR or CBR).
 * Decoder: an Ogg Vorbis file to 16-bit little-endian interleaved PCM blocks.
 * Comments: reads the comment header, and writes a copy of the file whose comment header is
 * replaced; the identification and setup headers and the audio pages are copied unchanged
 * (only the page numbers of the stream after the headers follow the new header pages).
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <limits.h>
#include <time.h>
#include <vorbis/codec.h>
#include <vorbis/vorbisenc.h>
#include <vorbis/vorbisfile.h>

/* ---------------------------------------------------------------- encoder */

/* VB's encode_info: sequential layout, the Byte is followed by three padding bytes. */
typedef struct {
    char OutputFile[512];
    unsigned char ManagementMode; /* 0 quality, 1 ABR (min/nom/max), 2 CBR (nom) */
    int MinBitrate, NomBitrate, MaxBitrate; /* bits per second, -1 for none */
    float Quality;                /* -0.1 .. 1.0 */
} encode_info;

typedef struct {
    int SamplesPerSec, BitPerSample, Channels;
} in_wave_info;

typedef struct {
    FILE *f;
    int channels;
    vorbis_info vi;
    vorbis_comment vc;
    vorbis_dsp_state vd;
    vorbis_block vb;
    ogg_stream_state os;
} enc_t;

static int write_pages(enc_t *e, int flush)
{
    ogg_page og;
    while (flush ? ogg_stream_flush(&e->os, &og) : ogg_stream_pageout(&e->os, &og)) {
        if (fwrite(og.header, 1, og.header_len, e->f) != (size_t)og.header_len ||
            fwrite(og.body, 1, og.body_len, e->f) != (size_t)og.body_len)
            return -1;
    }
    return 0;
}

/* Analyses what has been written into the dsp state and writes the full pages. */
static int enc_drain(enc_t *e)
{
    ogg_packet op;
    while (vorbis_analysis_blockout(&e->vd, &e->vb) == 1) {
        vorbis_analysis(&e->vb, NULL);
        vorbis_bitrate_addblock(&e->vb);
        while (vorbis_bitrate_flushpacket(&e->vd, &op)) {
            ogg_stream_packetin(&e->os, &op);
            if (write_pages(e, 0)) return -1;
        }
    }
    return 0;
}

/* Returns 0 on success; *Handle gets the encoder. */
int kzOgg_Vorbis_EncoderInit(void **Handle, encode_info *ei, in_wave_info *iwi)
{
    enc_t *e;
    int ret;
    ogg_packet h1, h2, h3;
    char path[513];

    *Handle = NULL;
    if (iwi->Channels < 1 || iwi->SamplesPerSec < 1 || iwi->BitPerSample != 16) return -1;
    e = calloc(1, sizeof *e);
    if (!e) return -1;
    e->channels = iwi->Channels;
    vorbis_info_init(&e->vi);
    switch (ei->ManagementMode) {
    case 0:
        ret = vorbis_encode_init_vbr(&e->vi, iwi->Channels, iwi->SamplesPerSec, ei->Quality);
        break;
    case 1:
        ret = vorbis_encode_init(&e->vi, iwi->Channels, iwi->SamplesPerSec,
                                 ei->MaxBitrate, ei->NomBitrate, ei->MinBitrate);
        break;
    case 2: /* constant: the nominal rate is also the floor and the ceiling */
        ret = vorbis_encode_init(&e->vi, iwi->Channels, iwi->SamplesPerSec,
                                 ei->NomBitrate, ei->NomBitrate, ei->NomBitrate);
        break;
    default:
        ret = -1;
    }
    if (ret) { vorbis_info_clear(&e->vi); free(e); return -2; }

    memcpy(path, ei->OutputFile, 512);
    path[512] = 0;
    e->f = fopen(path, "wb");
    if (!e->f) { vorbis_info_clear(&e->vi); free(e); return -3; }

    vorbis_comment_init(&e->vc);
    vorbis_analysis_init(&e->vd, &e->vi);
    vorbis_block_init(&e->vd, &e->vb);
    ogg_stream_init(&e->os, rand() ^ (int)time(NULL));
    vorbis_analysis_headerout(&e->vd, &e->vc, &h1, &h2, &h3);
    ogg_stream_packetin(&e->os, &h1);
    ogg_stream_packetin(&e->os, &h2);
    ogg_stream_packetin(&e->os, &h3);
    /* the audio starts on a fresh page */
    if (write_pages(e, 1)) { *Handle = e; return -4; }
    *Handle = e;
    return 0;
}

/* Buffer holds SampleCount interleaved 16-bit frames. Returns 0 on success. */
int kzOgg_Vorbis_EncoderEncode(void **Handle, const short *Buffer, int BufferSize, int SampleCount)
{
    enc_t *e = *Handle;
    float **in;
    int i, c;
    (void)BufferSize;
    if (!e || !e->f) return -1;
    if (SampleCount <= 0) return 0;
    in = vorbis_analysis_buffer(&e->vd, SampleCount);
    for (i = 0; i < SampleCount; i++)
        for (c = 0; c < e->channels; c++)
            in[c][i] = Buffer[i * e->channels + c] / 32768.0f;
    vorbis_analysis_wrote(&e->vd, SampleCount);
    return enc_drain(e);
}

/* Ends the stream, writes what is left and frees the encoder. */
int kzOgg_Vorbis_EncoderClose(void **Handle)
{
    enc_t *e = *Handle;
    int ret = 0;
    if (!e) return -1;
    if (e->f) {
        vorbis_analysis_wrote(&e->vd, 0);
        ret = enc_drain(e);
        if (write_pages(e, 1)) ret = -1;
        if (fclose(e->f)) ret = -1;
    }
    ogg_stream_clear(&e->os);
    vorbis_block_clear(&e->vb);
    vorbis_dsp_clear(&e->vd);
    vorbis_comment_clear(&e->vc);
    vorbis_info_clear(&e->vi);
    free(e);
    *Handle = NULL;
    return ret;
}

/* ---------------------------------------------------------------- decoder */

typedef struct {
    OggVorbis_File vf;
    int rate, channels;
    char *buf;
    int bufsize;
} dec_t;

/* Returns the length in samples per channel (> 0), or 0 / a negative value on failure. */
int kzOgg_Vorbis_DecoderInit(void **Handle, const char *OggPath, int *SamplingRate, int *Channels)
{
    dec_t *d;
    vorbis_info *vi;
    ogg_int64_t total;

    *Handle = NULL;
    d = calloc(1, sizeof *d);
    if (!d) return -1;
    if (ov_fopen(OggPath, &d->vf)) { free(d); return -1; }
    vi = ov_info(&d->vf, -1);
    d->rate = vi->rate;
    d->channels = vi->channels;
    *SamplingRate = d->rate;
    *Channels = d->channels;
    *Handle = d;
    total = ov_pcm_total(&d->vf, -1);
    if (total < 0) return -2;
    return total > INT_MAX ? INT_MAX : (int)total;
}

/* Decodes up to *ByteSize bytes into a buffer kept until the next call or Close.
 * Returns 0 with *Pointer / *ByteSize set, or 1 at the end of the stream (-1 on an error). */
int kzOgg_Vorbis_DecoderDecode(void **Handle, char **Pointer, int *ByteSize)
{
    dec_t *d = *Handle;
    int want, got = 0, frame, bs, r;
    if (!d || *ByteSize <= 0) return -1;
    frame = 2 * d->channels;
    want = *ByteSize - *ByteSize % frame;
    if (want > d->bufsize) {
        char *nb = realloc(d->buf, want);
        if (!nb) return -1;
        d->buf = nb;
        d->bufsize = want;
    }
    while (want - got >= frame) {
        r = ov_read(&d->vf, d->buf + got, want - got, 0, 2, 1, &bs);
        if (r == OV_HOLE) continue;
        if (r < 0) return -1;
        if (r == 0) break;
        got += r;
    }
    *Pointer = d->buf;
    *ByteSize = got;
    return got > 0 ? 0 : 1;
}

int kzOgg_Vorbis_DecoderSetTimePosition(void **Handle, int NewMsec)
{
    dec_t *d = *Handle;
    if (!d) return -1;
    if (NewMsec < 0) NewMsec = 0;
    return ov_pcm_seek(&d->vf, (ogg_int64_t)NewMsec * d->rate / 1000);
}

/* The length in milliseconds. */
int kzOgg_Vorbis_DecoderGetTimeLength(void **Handle)
{
    dec_t *d = *Handle;
    ogg_int64_t total;
    if (!d || d->rate <= 0) return 0;
    total = ov_pcm_total(&d->vf, -1);
    if (total < 0) return 0;
    return (int)(total * 1000 / d->rate);
}

int kzOgg_Vorbis_DecoderClose(void **Handle, char **Pointer)
{
    dec_t *d = *Handle;
    if (d) {
        ov_clear(&d->vf);
        free(d->buf);
        free(d);
    }
    *Handle = NULL;
    *Pointer = NULL;
    return 0;
}

/* ---------------------------------------------------------------- comments */

typedef struct {
    char *path;
    vorbis_info vi;
    vorbis_comment vc;
    ogg_packet head[3];       /* copies of the three header packets */
    char *value;              /* the last field handed out by CommentRead */
} com_t;

static int read_page(FILE *f, ogg_sync_state *oy, ogg_page *og)
{
    int r;
    while ((r = ogg_sync_pageout(oy, og)) != 1) {
        char *b;
        size_t n;
        if (r < 0) continue; /* skipped bytes before a page */
        b = ogg_sync_buffer(oy, 4096);
        n = fread(b, 1, 4096, f);
        if (n == 0) return 0;
        ogg_sync_wrote(oy, n);
    }
    return 1;
}

static void com_free(com_t *c)
{
    int i;
    for (i = 0; i < 3; i++) free(c->head[i].packet);
    vorbis_comment_clear(&c->vc);
    vorbis_info_clear(&c->vi);
    free(c->value);
    free(c->path);
    free(c);
}

/* Reads the headers of the first Vorbis stream. Returns 0 on success. */
int kzOgg_Vorbis_CommentInit(void **Handle, const char *VorbisFile)
{
    com_t *c;
    FILE *f;
    ogg_sync_state oy;
    ogg_stream_state os;
    ogg_page og;
    ogg_packet op;
    int n = 0, started = 0, bad = 0;

    *Handle = NULL;
    f = fopen(VorbisFile, "rb");
    if (!f) return -1;
    c = calloc(1, sizeof *c);
    c->path = strdup(VorbisFile);
    vorbis_info_init(&c->vi);
    vorbis_comment_init(&c->vc);
    ogg_sync_init(&oy);
    while (n < 3 && !bad && read_page(f, &oy, &og)) {
        if (!started) {
            if (!ogg_page_bos(&og)) { bad = 1; break; }
            ogg_stream_init(&os, ogg_page_serialno(&og));
            started = 1;
        }
        if (ogg_page_serialno(&og) != os.serialno) continue;
        ogg_stream_pagein(&os, &og);
        while (n < 3 && ogg_stream_packetout(&os, &op) == 1) {
            if (vorbis_synthesis_headerin(&c->vi, &c->vc, &op)) { bad = 1; break; }
            c->head[n] = op;
            c->head[n].packet = malloc(op.bytes);
            memcpy(c->head[n].packet, op.packet, op.bytes);
            n++;
        }
    }
    if (started) ogg_stream_clear(&os);
    ogg_sync_clear(&oy);
    fclose(f);
    if (n < 3) { com_free(c); return -2; }
    *Handle = c;
    return 0;
}

/* Finds the first comment FIELDNAME=value (the name case-insensitive). Returns 0 with
 * *FieldValue pointing at the whole "NAME=value" text (UTF-8, kept until the next call or
 * Close) and *FieldSize its length in bytes; 1 when there is no such field. An empty name
 * only releases the last value. */
int kzOgg_Vorbis_CommentRead(void **Handle, const char *FieldName, int FieldNameSize,
                             char **FieldValue, int *FieldSize)
{
    com_t *c = *Handle;
    int i;
    size_t n;
    if (!c) return -1;
    free(c->value);
    c->value = NULL;
    n = FieldName ? strlen(FieldName) : 0;
    if (FieldNameSize >= 0 && (size_t)FieldNameSize < n) n = FieldNameSize;
    if (n == 0) return 1;
    for (i = 0; i < c->vc.comments; i++) {
        const char *s = c->vc.user_comments[i];
        int len = c->vc.comment_lengths[i];
        if ((size_t)len > n && s[n] == '=' && !strncasecmp(s, FieldName, n)) {
            c->value = malloc(len + 1);
            memcpy(c->value, s, len);
            c->value[len] = 0;
            *FieldValue = c->value;
            *FieldSize = len;
            return 0;
        }
    }
    return 1;
}

/* Field is a "NAME=value" UTF-8 text ending in a zero byte. */
void kzOgg_Vorbis_CommentAdd(void **Handle, const char *Field)
{
    com_t *c = *Handle;
    if (c && Field) vorbis_comment_add(&c->vc, Field);
}

/* Removes every comment. */
void kzOgg_Vorbis_CommentClear(void **Handle)
{
    com_t *c = *Handle;
    if (!c) return;
    vorbis_comment_clear(&c->vc);
    vorbis_comment_init(&c->vc);
}

static int put_page(FILE *f, ogg_page *og)
{
    return fwrite(og->header, 1, og->header_len, f) != (size_t)og->header_len ||
           fwrite(og->body, 1, og->body_len, f) != (size_t)og->body_len;
}

/* Writes the file to TempPath with the comment header made from the current comments. */
void kzOgg_Vorbis_CommentSave(void **Handle, const char *TempPath)
{
    com_t *c = *Handle;
    FILE *in, *out;
    ogg_sync_state oy;
    ogg_stream_state os, ns;
    ogg_page og;
    ogg_packet op, comm;
    int serial = 0, started = 0, n = 0, oldpages = 0, newpages = 0, bad = 0;

    if (!c) return;
    in = fopen(c->path, "rb");
    if (!in) return;
    out = fopen(TempPath, "wb");
    if (!out) { fclose(in); return; }
    ogg_sync_init(&oy);
    while (!bad && read_page(in, &oy, &og)) {
        if (!started) {
            serial = ogg_page_serialno(&og);
            ogg_stream_init(&os, serial);
            started = 1;
        }
        if (ogg_page_serialno(&og) != serial) { bad = put_page(out, &og); continue; }
        if (n >= 3) {
            /* audio pages: unchanged but for their number */
            if (newpages != oldpages) {
                long no = ogg_page_pageno(&og) - oldpages + newpages;
                og.header[18] = no & 0xff;
                og.header[19] = (no >> 8) & 0xff;
                og.header[20] = (no >> 16) & 0xff;
                og.header[21] = (no >> 24) & 0xff;
                ogg_page_checksum_set(&og);
            }
            bad = put_page(out, &og);
            continue;
        }
        oldpages++;
        ogg_stream_pagein(&os, &og);
        while (n < 3 && ogg_stream_packetout(&os, &op) == 1) n++;
        if (n < 3) continue;
        /* all three headers read: write them again with the new comment header */
        ogg_stream_init(&ns, serial);
        vorbis_commentheader_out(&c->vc, &comm);
        ogg_stream_packetin(&ns, &c->head[0]);
        while (!bad && ogg_stream_flush(&ns, &og)) { bad = put_page(out, &og); newpages++; }
        ogg_stream_packetin(&ns, &comm);
        ogg_stream_packetin(&ns, &c->head[2]);
        while (!bad && ogg_stream_flush(&ns, &og)) { bad = put_page(out, &og); newpages++; }
        ogg_packet_clear(&comm);
        ogg_stream_clear(&ns);
    }
    if (started) ogg_stream_clear(&os);
    ogg_sync_clear(&oy);
    fclose(in);
    fclose(out);
}

void kzOgg_Vorbis_CommentClose(void **Handle)
{
    if (*Handle) com_free(*Handle);
    *Handle = NULL;
}

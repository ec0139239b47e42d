// LIBS: -lmp3lame
/* kzLAME.dll replacement: MP3 encoding handed on to Debian's libmp3lame.
 * Exports LameEncoderInit, LameEncoderEncode and LameEncoderClose in the forms of the
 * ConverterModule Declares; every Handle is passed ByRef (void **). */
#include <stdio.h>
#include <stdlib.h>
#include <lame/lame.h>

/* The VB lame_config structure: sequential, Boolean as 4-byte BOOL, nVbrMethod as Integer. */
typedef struct {
    int dwSampleRate, dwReSampleRate, nMode, dwBitrate, dwMaxBitrate, dwMpegVersion,
        dwPsyModel, dwEmphasis;
    int bPrivate, bCRC, bCopyright, bOriginal, bWriteVBRHeader, bEnableVBR;
    int nVBRQuality, dwVbrAbr_bps, nVbrMethod;
    int bNoRes, bStrictIso;
    short nQuality;
} lame_config;

typedef struct {
    lame_global_flags *gf;
    FILE *out;
    int channels, vbrtag;
    unsigned char *mp3;
    int mp3size;
} enc_t;

static int write_out(enc_t *e, int n)
{
    return (n < 0 || (n > 0 && fwrite(e->mp3, 1, n, e->out) != (size_t)n)) ? -1 : 0;
}

/* Returns 0 when the encoder and the output file are open, a negative value otherwise. */
int LameEncoderInit(void **handle, const char *outFile, const lame_config *c)
{
    enc_t *e;
    lame_global_flags *gf;
    FILE *f;

    *handle = NULL;
    if (!outFile || !c || c->dwSampleRate <= 0) return -1;
    gf = lame_init();
    if (!gf) return -2;
    /* The structure has no channel count: SetEncodeQuality gives mode 3 (mono) exactly when
       the input has one channel. */
    lame_set_num_channels(gf, c->nMode == 3 ? 1 : 2);
    lame_set_in_samplerate(gf, c->dwSampleRate);
    lame_set_out_samplerate(gf, c->dwReSampleRate > 0 ? c->dwReSampleRate : c->dwSampleRate);
    lame_set_mode(gf, (MPEG_mode)c->nMode);
    lame_set_quality(gf, c->nQuality);
    lame_set_emphasis(gf, c->dwEmphasis);
    lame_set_extension(gf, c->bPrivate != 0);
    lame_set_error_protection(gf, c->bCRC != 0);
    lame_set_copyright(gf, c->bCopyright != 0);
    lame_set_original(gf, c->bOriginal != 0);
    lame_set_disable_reservoir(gf, c->bNoRes != 0);
    lame_set_strict_ISO(gf, c->bStrictIso != 0);
    lame_set_bWriteVbrTag(gf, c->bWriteVBRHeader != 0);
    if (!c->bEnableVBR || c->nVbrMethod == -1) {
        lame_set_VBR(gf, vbr_off);
        lame_set_brate(gf, c->dwBitrate);
    } else {
        /* Bitrates come in kbps; the ABR average is filled as kbps * 1024. */
        lame_set_VBR(gf, c->nVbrMethod == 4 ? vbr_abr : c->nVbrMethod == 1 ? vbr_rh : vbr_mtrh);
        lame_set_VBR_quality(gf, (float)c->nVBRQuality);
        if (c->nVbrMethod == 4) lame_set_VBR_mean_bitrate_kbps(gf, (c->dwVbrAbr_bps + 512) / 1024);
        if (c->dwBitrate > 0) lame_set_VBR_min_bitrate_kbps(gf, c->dwBitrate);
        if (c->dwMaxBitrate > 0) lame_set_VBR_max_bitrate_kbps(gf, c->dwMaxBitrate);
    }
    if (lame_init_params(gf) < 0) {
        lame_close(gf);
        return -3;
    }
    f = fopen(outFile, "wb");
    if (!f) {
        lame_close(gf);
        return -4;
    }
    e = calloc(1, sizeof *e);
    e->gf = gf;
    e->out = f;
    e->channels = lame_get_num_channels(gf);
    e->vbrtag = c->bWriteVBRHeader != 0;
    *handle = e;
    return 0;
}

/* Buffer holds count interleaved 16-bit values (the caller passes pBuffer.Length).
   Returns 0 on success, a negative value on failure. */
int LameEncoderEncode(void **handle, const short *buffer, int count)
{
    enc_t *e = handle ? *handle : NULL;
    int frames, need, n;

    if (!e) return -1;
    if (count <= 0) return 0;
    frames = count / e->channels;
    need = frames * 5 / 4 + 7200;
    if (need > e->mp3size) {
        free(e->mp3);
        e->mp3 = malloc(need);
        e->mp3size = need;
    }
    if (e->channels == 2)
        n = lame_encode_buffer_interleaved(e->gf, (short *)buffer, frames, e->mp3, e->mp3size);
    else
        n = lame_encode_buffer(e->gf, buffer, buffer, frames, e->mp3, e->mp3size);
    return write_out(e, n);
}

/* Flushes the encoder, puts the VBR header frame in place where it was asked for and closes. */
int LameEncoderClose(void **handle)
{
    enc_t *e = handle ? *handle : NULL;
    unsigned char tag[2880];
    size_t t;
    int ret;

    if (!e) return -1;
    if (e->mp3size < 7200) {
        free(e->mp3);
        e->mp3 = malloc(7200);
        e->mp3size = 7200;
    }
    ret = write_out(e, lame_encode_flush(e->gf, e->mp3, e->mp3size));
    if (e->vbrtag) {
        t = lame_get_lametag_frame(e->gf, tag, sizeof tag);
        if (t > 0 && t <= sizeof tag && fseek(e->out, 0, SEEK_SET) == 0)
            fwrite(tag, 1, t, e->out);
    }
    if (fclose(e->out) != 0) ret = -1;
    lame_close(e->gf);
    free(e->mp3);
    free(e);
    *handle = NULL;
    return ret;
}

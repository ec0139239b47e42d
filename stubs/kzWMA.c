// LIBS: -lavformat -lavcodec -lswresample -lavutil
/* Replacement for kzWMA.dll (a wrapper of the Windows Media Format SDK), handing on to Debian's
 * ffmpeg libraries: the encoder writes WMA v2 (libavcodec's wmav2) into an ASF file (libavformat's
 * asf muxer); the decoder reads the first audio stream of an ASF file (.wma/.asf/.wmv) with
 * libavformat and libavcodec's WMA decoders, as 16-bit interleaved PCM.
 * Paths come as UTF-16LE bytes ending in a NUL character.
 * Encoder modes (encMode, encPara1, encPara2 as AudioConverterCore.SetEncodeQuality sets them):
 *   0 CBR, 1 two-pass CBR: encPara1 kbps (the first pass is taken and not needed);
 *   2 one-pass VBR, 3 two-pass VBR: encPara1 quality 0-100, encoded at the served bitrate nearest
 *     2 kbps per quality step; 4 two-pass VBR by bitrate: encPara1 kbps (encPara2, the peak, unused);
 *   5 lossless: no served encoder, answers 5 (unknown codec).
 * Init answers: 0 ok, 5 unknown codec, 90 rate/channels/bitrate refused by the encoder,
 *   100 stream not added, 110 writer not made, 120 file not written. */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <libavformat/avformat.h>
#include <libavcodec/avcodec.h>
#include <libswresample/swresample.h>

static char *utf16_path(const uint8_t *p)
{
    size_t n = 0, o = 0;
    while (p[2 * n] | p[2 * n + 1]) n++;
    char *s = malloc(n * 4 + 1);
    for (size_t i = 0; i < n; i++) {
        uint32_t c = p[2 * i] | p[2 * i + 1] << 8;
        if (c >= 0xD800 && c < 0xDC00 && i + 1 < n) {
            uint32_t d = p[2 * i + 2] | p[2 * i + 3] << 8;
            if (d >= 0xDC00 && d < 0xE000) { c = 0x10000 + ((c - 0xD800) << 10) + (d - 0xDC00); i++; }
        }
        if (c < 0x80) s[o++] = c;
        else if (c < 0x800) { s[o++] = 0xC0 | c >> 6; s[o++] = 0x80 | (c & 63); }
        else if (c < 0x10000) { s[o++] = 0xE0 | c >> 12; s[o++] = 0x80 | (c >> 6 & 63); s[o++] = 0x80 | (c & 63); }
        else { s[o++] = 0xF0 | c >> 18; s[o++] = 0x80 | (c >> 12 & 63); s[o++] = 0x80 | (c >> 6 & 63); s[o++] = 0x80 | (c & 63); }
    }
    s[o] = 0;
    return s;
}

/* ---------------------------------------------------------------- encoder */
typedef struct {
    AVFormatContext *fmt;
    AVCodecContext *cc;
    AVFrame *frame;
    AVPacket *pkt;
    int channels, filled, started, ended;
    int64_t pts;
} WmaEnc;

static void enc_free(WmaEnc *e)
{
    if (!e) return;
    if (e->fmt) {
        if (e->fmt->pb) avio_closep(&e->fmt->pb);
        avformat_free_context(e->fmt);
    }
    avcodec_free_context(&e->cc);
    av_frame_free(&e->frame);
    av_packet_free(&e->pkt);
    free(e);
}

static int enc_send(WmaEnc *e, AVFrame *f)
{
    if (avcodec_send_frame(e->cc, f) < 0) return -1;
    while (avcodec_receive_packet(e->cc, e->pkt) == 0) {
        av_packet_rescale_ts(e->pkt, e->cc->time_base, e->fmt->streams[0]->time_base);
        e->pkt->stream_index = 0;
        if (av_interleaved_write_frame(e->fmt, e->pkt) < 0) return -1;
    }
    return 0;
}

static int enc_frame(WmaEnc *e)
{
    e->frame->nb_samples = e->filled;
    e->frame->pts = e->pts;
    e->pts += e->filled;
    e->filled = 0;
    return enc_send(e, e->frame);
}

static int enc_padded(WmaEnc *e)
{
    if (av_frame_make_writable(e->frame) < 0) return -1;
    for (int c = 0; c < e->channels; c++)
        memset((float *)e->frame->extended_data[c] + e->filled, 0, (e->cc->frame_size - e->filled) * sizeof(float));
    e->filled = e->cc->frame_size;
    return enc_frame(e);
}

int WMAEncoderInit(void **h, int rate, int ch, int mode, int para1, int para2, const uint8_t *outFile)
{
    static const int served[] = {32, 48, 64, 96, 128, 160, 192, 256, 320};
    int kbps = para1;
    (void)para2;
    *h = NULL;
    av_log_set_level(AV_LOG_FATAL);
    if (mode < 0 || mode > 4) return 5;
    if (mode == 2 || mode == 3) {
        int best = served[0];
        for (unsigned i = 1; i < sizeof served / sizeof *served; i++)
            if (abs(served[i] - 2 * para1) < abs(best - 2 * para1)) best = served[i];
        kbps = best;
    }
    const AVCodec *codec = avcodec_find_encoder(AV_CODEC_ID_WMAV2);
    if (!codec) return 5;
    WmaEnc *e = calloc(1, sizeof *e);
    e->channels = ch;
    e->cc = avcodec_alloc_context3(codec);
    e->cc->sample_rate = rate;
    e->cc->sample_fmt = AV_SAMPLE_FMT_FLTP;
    e->cc->bit_rate = (int64_t)kbps * 1000;
    e->cc->time_base = (AVRational){1, rate > 0 ? rate : 1};
    av_channel_layout_default(&e->cc->ch_layout, ch > 0 ? ch : 1);
    if (rate <= 0 || ch <= 0 || avcodec_open2(e->cc, codec, NULL) < 0) { enc_free(e); return 90; }

    char *path = utf16_path(outFile);
    int r = 0;
    if (avformat_alloc_output_context2(&e->fmt, NULL, "asf", path) < 0) r = 110;
    else {
        AVStream *st = avformat_new_stream(e->fmt, NULL);
        if (!st) r = 100;
        else {
            avcodec_parameters_from_context(st->codecpar, e->cc);
            st->time_base = e->cc->time_base;
            if (avio_open(&e->fmt->pb, path, AVIO_FLAG_WRITE) < 0) r = 120;
        }
    }
    free(path);
    if (r) { enc_free(e); return r; }
    e->frame = av_frame_alloc();
    e->pkt = av_packet_alloc();
    e->frame->format = AV_SAMPLE_FMT_FLTP;
    e->frame->nb_samples = e->cc->frame_size;
    av_channel_layout_copy(&e->frame->ch_layout, &e->cc->ch_layout);
    if (av_frame_get_buffer(e->frame, 0) < 0) { enc_free(e); return -10; }
    *h = e;
    return 0;
}

int WMAEncoderBeginWrite(void **h)
{
    WmaEnc *e = *h;
    if (!e) return -1;
    if (e->started) return 0;
    if (avformat_write_header(e->fmt, NULL) < 0) return 120;
    e->started = 1;
    /* The decoder's first output starts one frame into the coded samples: a silent frame goes
     * first, so the samples handed in are decoded from their very start. */
    return enc_padded(e) < 0 ? -1 : 0;
}

/* The first pass of the two-pass modes: the served encoder needs none, so the samples are taken
 * and dropped. */
int WMAEncoderBeginPreprocess(void **h) { return *h ? 0 : -1; }
int WMAEncoderPreprocess(void **h, const int16_t *sample, int size) { (void)sample; (void)size; return *h ? 0 : -1; }
int WMAEncoderEndPreprocess(void **h) { return *h ? 0 : -1; }

/* size is in bytes of 16-bit interleaved samples. */
int WMAEncoderWriteSample(void **h, const int16_t *sample, int size)
{
    WmaEnc *e = *h;
    if (!e || !e->started || e->ended) return -1;
    int frames = size / 2 / e->channels;
    if (av_frame_make_writable(e->frame) < 0) return -1;
    for (int i = 0; i < frames; i++) {
        for (int c = 0; c < e->channels; c++)
            ((float *)e->frame->extended_data[c])[e->filled] = sample[i * e->channels + c] / 32768.0f;
        if (++e->filled == e->cc->frame_size) {
            if (enc_frame(e) < 0) return -1;
            if (av_frame_make_writable(e->frame) < 0) return -1;
        }
    }
    return 0;
}

int WMAEncoderEndWrite(void **h)
{
    WmaEnc *e = *h;
    if (!e || !e->started) return -1;
    if (e->ended) return 0;
    e->ended = 1;
    /* The last frame is filled up with silence. */
    if (e->filled && enc_padded(e) < 0) return -1;
    if (enc_send(e, NULL) < 0) return -1;
    return av_write_trailer(e->fmt) < 0 ? -1 : 0;
}

int WMAEncoderClose(void **h)
{
    enc_free(*h);
    *h = NULL;
    return 0;
}

/* ---------------------------------------------------------------- decoder */
typedef struct {
    AVFormatContext *fmt;
    AVCodecContext *cc;
    SwrContext *swr;
    AVPacket *pkt;
    AVFrame *frame;
    int index, channels, pending;
    int64_t first;   /* timestamp (ms) of the first decoded sample: positions count from it */
    int64_t target;  /* after a seek, the wanted timestamp (ms); samples before it are dropped */
    int16_t *buf;
    int cap;
} WmaDec;

static void dec_free(WmaDec *d)
{
    if (!d) return;
    avformat_close_input(&d->fmt);
    avcodec_free_context(&d->cc);
    swr_free(&d->swr);
    av_packet_free(&d->pkt);
    av_frame_free(&d->frame);
    free(d->buf);
    free(d);
}

static int64_t frame_ms(WmaDec *d)
{
    return av_rescale_q(d->frame->best_effort_timestamp, d->fmt->streams[d->index]->time_base, (AVRational){1, 1000});
}

/* Decodes packets until some samples come out; answers their count per channel in d->buf. */
static int dec_more(WmaDec *d)
{
    int out = 0;
    while (!out) {
        int r = av_read_frame(d->fmt, d->pkt);
        if (r < 0) avcodec_send_packet(d->cc, NULL);
        else if (d->pkt->stream_index != d->index) { av_packet_unref(d->pkt); continue; }
        else { avcodec_send_packet(d->cc, d->pkt); av_packet_unref(d->pkt); }
        while (avcodec_receive_frame(d->cc, d->frame) == 0) {
            int need = (out + d->frame->nb_samples) * d->channels;
            if (need > d->cap) { d->cap = need * 2; d->buf = realloc(d->buf, d->cap * sizeof(int16_t)); }
            uint8_t *dst = (uint8_t *)(d->buf + out * d->channels);
            int n = swr_convert(d->swr, &dst, d->frame->nb_samples, (const uint8_t **)d->frame->extended_data, d->frame->nb_samples);
            int64_t at = d->frame->best_effort_timestamp;
            if (d->first == AV_NOPTS_VALUE) d->first = at != AV_NOPTS_VALUE ? frame_ms(d) : 0;
            if (n > 0 && d->target != AV_NOPTS_VALUE && at != AV_NOPTS_VALUE) {
                int64_t drop = (d->target - frame_ms(d)) * d->cc->sample_rate / 1000;
                if (drop >= n) continue;
                if (drop > 0) { memmove(dst, dst + drop * d->channels * 2, (n - drop) * d->channels * 2); n -= drop; }
                d->target = AV_NOPTS_VALUE;
            }
            if (n > 0) out += n;
        }
        if (r < 0) break;
    }
    return out;
}

/* Answers the length in ms (at least 1), or -1 not opened, -2 no audio stream, -3 no decoder.
 * The first samples are decoded here, to learn where they start, and handed out by the first
 * WMADecoderDecode. */
int WMADecoderInit(void **h, const uint8_t *wmaFile, int *rate, int *ch, int *streamNumber)
{
    *h = NULL;
    av_log_set_level(AV_LOG_FATAL);
    WmaDec *d = calloc(1, sizeof *d);
    char *path = utf16_path(wmaFile);
    int r = avformat_open_input(&d->fmt, path, NULL, NULL);
    free(path);
    if (r < 0 || avformat_find_stream_info(d->fmt, NULL) < 0) { dec_free(d); return -1; }
    const AVCodec *codec = NULL;
    d->index = av_find_best_stream(d->fmt, AVMEDIA_TYPE_AUDIO, -1, -1, &codec, 0);
    if (d->index < 0) { r = d->index; dec_free(d); return r == AVERROR_DECODER_NOT_FOUND ? -3 : -2; }
    AVStream *st = d->fmt->streams[d->index];
    d->cc = avcodec_alloc_context3(codec);
    avcodec_parameters_to_context(d->cc, st->codecpar);
    if (avcodec_open2(d->cc, codec, NULL) < 0) { dec_free(d); return -3; }
    d->channels = d->cc->ch_layout.nb_channels;
    if (swr_alloc_set_opts2(&d->swr, &d->cc->ch_layout, AV_SAMPLE_FMT_S16, d->cc->sample_rate,
                            &d->cc->ch_layout, d->cc->sample_fmt, d->cc->sample_rate, 0, NULL) < 0
        || swr_init(d->swr) < 0) { dec_free(d); return -3; }
    d->pkt = av_packet_alloc();
    d->frame = av_frame_alloc();
    d->first = d->target = AV_NOPTS_VALUE;
    d->pending = dec_more(d);
    *rate = d->cc->sample_rate;
    *ch = d->channels;
    *streamNumber = st->id;
    *h = d;
    int64_t ms = d->fmt->duration != AV_NOPTS_VALUE ? d->fmt->duration / 1000 : 0;
    return ms > 0 ? (int)ms : 1;
}

/* Decodes the next packets of the stream Init opened (its number was handed out there);
 * answers the bytes of 16-bit PCM at *pBuffer (valid until the next call or close), 0 at the end. */
int WMADecoderDecode(void **h, int streamNumber, void **pBuffer)
{
    WmaDec *d = *h;
    (void)streamNumber;
    if (!d) return 0;
    int out = d->pending ? d->pending : dec_more(d);
    d->pending = 0;
    *pBuffer = d->buf;
    return out * d->channels * 2;
}

int WMADecoderGetTimeLength(void **h)
{
    WmaDec *d = *h;
    return d && d->fmt->duration != AV_NOPTS_VALUE ? (int)(d->fmt->duration / 1000) : 0;
}

/* Moves to newMSec counted from the first sample; the decoding goes on from exactly there. */
int WMADecoderSetTimePosition(void **h, int newMSec)
{
    WmaDec *d = *h;
    if (!d) return -1;
    int64_t ms = newMSec + d->first;
    /* A little before: after a flush the decoder's first output again starts a frame in. */
    int64_t at = (ms - 200 > d->first ? ms - 200 : d->first) * 1000;
    if (avformat_seek_file(d->fmt, -1, INT64_MIN, at, at, 0) < 0) return -1;
    avcodec_flush_buffers(d->cc);
    d->pending = 0;
    d->target = ms;
    return 0;
}

int WMADecoderClose(void **h, void **pBuffer)
{
    dec_free(*h);
    *h = NULL;
    *pBuffer = NULL;
    return 0;
}

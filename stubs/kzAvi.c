// LIBS: -lavformat -lavcodec -lswresample -lavutil
/* kzAvi.dll: a replacement that writes the audio track of an AVI (or any file libavformat reads)
 * as a 16-bit PCM WAV, handing the reading and decoding on to Debian's libavformat, libavcodec
 * and libswresample. Rate kept, channels kept (more than two are mixed down to two).
 * Progress (in ms of audio) and the stop request are kept here, for a caller on another thread.
 * Result codes: 0 done, 1 input not opened, 2 no audio stream, 3 no decoder, 4 output not
 * created, 5 header not written, 6 read/decode error, 7 write error, 8 header not finished,
 * 9 stopped. */
#include <libavcodec/avcodec.h>
#include <libavformat/avformat.h>
#include <libswresample/swresample.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>

static volatile int g_end, g_cur, g_stop;

static void put32(unsigned char *p, uint32_t v) { p[0] = v; p[1] = v >> 8; p[2] = v >> 16; p[3] = v >> 24; }

static int write_header(FILE *f, int rate, int ch, uint32_t bytes)
{
    unsigned char h[44];
    memcpy(h, "RIFF\0\0\0\0WAVEfmt \x10\0\0\0\x01\0", 22);
    put32(h + 4, 36 + bytes);
    h[22] = ch; h[23] = 0;
    put32(h + 24, rate);
    put32(h + 28, rate * ch * 2);
    h[32] = ch * 2; h[33] = 0; h[34] = 16; h[35] = 0;
    memcpy(h + 36, "data", 4);
    put32(h + 40, bytes);
    return fseek(f, 0, SEEK_SET) == 0 && fwrite(h, 1, 44, f) == 44 ? 0 : -1;
}

/* Converts and writes one decoded frame (or flushes the resampler with fr NULL). */
static int put_frame(SwrContext *swr, AVFrame *fr, int ch, int rate, FILE *out, uint32_t *bytes)
{
    int max = swr_get_out_samples(swr, fr ? fr->nb_samples : 0), n;
    uint8_t *buf;
    if (max <= 0) return 0;
    buf = av_malloc((size_t)max * ch * 2);
    n = swr_convert(swr, &buf, max, fr ? (const uint8_t **)fr->extended_data : NULL, fr ? fr->nb_samples : 0);
    if (n > 0 && fwrite(buf, 2 * ch, n, out) != (size_t)n) n = -1;
    av_free(buf);
    if (n < 0) return -1;
    *bytes += n * ch * 2;
    g_cur = (int)((double)*bytes / (2 * ch) * 1000 / rate);
    return 0;
}

int AviReader_WritePCM(const char *InFile, const char *OutFile)
{
    AVFormatContext *fmt = NULL;
    AVCodecContext *dec = NULL;
    SwrContext *swr = NULL;
    AVPacket *pkt = NULL;
    AVFrame *fr = NULL;
    AVChannelLayout lay;
    const AVCodec *codec;
    FILE *out = NULL;
    uint32_t bytes = 0;
    int si, ch, rate, rc = 0, r;

    g_stop = 0;
    g_cur = 0;
    g_end = 0;
    if (avformat_open_input(&fmt, InFile, NULL, NULL) < 0) return 1;
    if (avformat_find_stream_info(fmt, NULL) < 0) { rc = 1; goto done; }
    si = av_find_best_stream(fmt, AVMEDIA_TYPE_AUDIO, -1, -1, NULL, 0);
    if (si < 0) { rc = 2; goto done; }
    codec = avcodec_find_decoder(fmt->streams[si]->codecpar->codec_id);
    if (!codec) { rc = 3; goto done; }
    dec = avcodec_alloc_context3(codec);
    if (avcodec_parameters_to_context(dec, fmt->streams[si]->codecpar) < 0 || avcodec_open2(dec, codec, NULL) < 0) { rc = 3; goto done; }
    if (dec->ch_layout.order == AV_CHANNEL_ORDER_UNSPEC)
        av_channel_layout_default(&dec->ch_layout, dec->ch_layout.nb_channels);
    ch = dec->ch_layout.nb_channels > 2 ? 2 : dec->ch_layout.nb_channels;
    rate = dec->sample_rate;
    av_channel_layout_default(&lay, ch);
    if (ch <= 0 || rate <= 0 || swr_alloc_set_opts2(&swr, &lay, AV_SAMPLE_FMT_S16, rate, &dec->ch_layout, dec->sample_fmt, rate, 0, NULL) < 0 || swr_init(swr) < 0) { rc = 3; goto done; }

    out = fopen(OutFile, "wb");
    if (!out) { rc = 4; goto done; }
    if (write_header(out, rate, ch, 0)) { rc = 5; goto done; }

    {
        AVStream *st = fmt->streams[si];
        int64_t ms = st->duration != AV_NOPTS_VALUE ? av_rescale_q(st->duration, st->time_base, (AVRational){1, 1000})
                   : fmt->duration != AV_NOPTS_VALUE ? fmt->duration / 1000 : 0;
        g_end = ms > 0 ? (int)ms : 1;
    }

    pkt = av_packet_alloc();
    fr = av_frame_alloc();
    for (;;) {
        if (g_stop) { rc = 9; goto done; }
        r = av_read_frame(fmt, pkt);
        if (r == AVERROR_EOF) break;
        if (r < 0) { rc = 6; goto done; }
        if (pkt->stream_index == si) {
            r = avcodec_send_packet(dec, pkt);
            if (r < 0 && r != AVERROR(EAGAIN) && r != AVERROR_INVALIDDATA) { av_packet_unref(pkt); rc = 6; goto done; }
            while (avcodec_receive_frame(dec, fr) >= 0)
                if (put_frame(swr, fr, ch, rate, out, &bytes)) { av_packet_unref(pkt); rc = 7; goto done; }
        }
        av_packet_unref(pkt);
    }
    avcodec_send_packet(dec, NULL);
    while (avcodec_receive_frame(dec, fr) >= 0)
        if (put_frame(swr, fr, ch, rate, out, &bytes)) { rc = 7; goto done; }
    if (put_frame(swr, NULL, ch, rate, out, &bytes)) { rc = 7; goto done; }
    if (write_header(out, rate, ch, bytes)) { rc = 8; goto done; }
    g_cur = g_end;

done:
    if (out && fclose(out) && rc == 0) rc = 7;
    av_frame_free(&fr);
    av_packet_free(&pkt);
    swr_free(&swr);
    avcodec_free_context(&dec);
    avformat_close_input(&fmt);
    return rc;
}

int AviReader_GetEndPoint(void) { return g_end; }

int AviReader_GetCurrentPos(void) { return g_cur; }

void AviReader_Stop(void) { g_stop = 1; }

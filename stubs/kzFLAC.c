// LIBS: -lFLAC
/* kzFLAC.dll replacement: FLAC encoding, decoding and the Vorbis comment tags, handed on to
 * Debian's libFLAC. Only the calls the VB code makes, in the forms of its Declares. Every
 * handle is passed by reference (void **); the Close calls free it and set it to NULL. */
#include <stdlib.h>
#include <string.h>
#include <FLAC/stream_encoder.h>
#include <FLAC/stream_decoder.h>
#include <FLAC/metadata.h>

/* ---- encoder: 16-bit interleaved shorts in, a FLAC file out ---- */

typedef struct {
    FLAC__StreamEncoder *enc;
    FLAC__StreamMetadata *padding;
    FLAC__int32 *buf;
    int bufsize, channels;
} Enc;

/* Returns 0 on success. The last five are the preset SetEncodeQuality fills: the maximum LPC
 * order, the block size, mid-side stereo, exhaustive model search and the maximum Rice
 * partition order. */
int kzFLAC_EncoderInit(void **handle, const char *outpath, int rate, int bits, int channels,
                       int lpc, int blocksize, unsigned char midside, unsigned char modelsearch,
                       int riceorder)
{
    Enc *e;
    FLAC__StreamEncoderInitStatus st;
    *handle = NULL;
    if (!outpath || channels < 1) return -1;
    e = calloc(1, sizeof *e);
    if (!e || !(e->enc = FLAC__stream_encoder_new())) { free(e); return -2; }
    e->channels = channels;
    FLAC__stream_encoder_set_channels(e->enc, channels);
    FLAC__stream_encoder_set_bits_per_sample(e->enc, bits);
    FLAC__stream_encoder_set_sample_rate(e->enc, rate);
    FLAC__stream_encoder_set_max_lpc_order(e->enc, lpc);
    FLAC__stream_encoder_set_blocksize(e->enc, blocksize);
    FLAC__stream_encoder_set_do_mid_side_stereo(e->enc, midside != 0 && channels == 2);
    FLAC__stream_encoder_set_loose_mid_side_stereo(e->enc, 0);
    FLAC__stream_encoder_set_do_exhaustive_model_search(e->enc, modelsearch != 0);
    FLAC__stream_encoder_set_min_residual_partition_order(e->enc, 0);
    FLAC__stream_encoder_set_max_residual_partition_order(e->enc, riceorder);
    /* Room for the tags written afterwards, so they go in without rewriting the audio. */
    if ((e->padding = FLAC__metadata_object_new(FLAC__METADATA_TYPE_PADDING))) {
        e->padding->length = 4096;
        FLAC__stream_encoder_set_metadata(e->enc, &e->padding, 1);
    }
    st = FLAC__stream_encoder_init_file(e->enc, outpath, NULL, NULL);
    if (st != FLAC__STREAM_ENCODER_INIT_STATUS_OK) {
        FLAC__stream_encoder_delete(e->enc);
        if (e->padding) FLAC__metadata_object_delete(e->padding);
        free(e);
        return 100 + (int)st;
    }
    *handle = e;
    return 0;
}

/* NumSamples counts samples per channel. Returns 0 on success. */
int kzFLAC_EncoderProcess(void **handle, const short *buffer, int numsamples)
{
    Enc *e = handle ? *handle : NULL;
    int n, i;
    if (!e) return -1;
    if (numsamples <= 0) return 0;
    n = numsamples * e->channels;
    if (n > e->bufsize) {
        FLAC__int32 *b = realloc(e->buf, n * sizeof *b);
        if (!b) return -2;
        e->buf = b;
        e->bufsize = n;
    }
    for (i = 0; i < n; i++) e->buf[i] = buffer[i];
    return FLAC__stream_encoder_process_interleaved(e->enc, e->buf, numsamples) ? 0 : -3;
}

/* Finishes the file (STREAMINFO gets its length and MD5). Returns 0 on success. */
int kzFLAC_EncoderClose(void **handle)
{
    Enc *e = handle ? *handle : NULL;
    int ok;
    if (!e) return -1;
    ok = FLAC__stream_encoder_finish(e->enc);
    FLAC__stream_encoder_delete(e->enc);
    if (e->padding) FLAC__metadata_object_delete(e->padding);
    free(e->buf);
    free(e);
    *handle = NULL;
    return ok ? 0 : -2;
}

/* ---- decoder: a FLAC file out as 16-bit interleaved shorts, one frame per call ---- */

typedef struct {
    FLAC__StreamDecoder *dec;
    FLAC__uint64 total, end;   /* total samples (0: unknown); sample after the last decoded */
    unsigned rate, channels;
    short *buf;
    int bufsize, count;        /* count: samples per channel waiting in buf */
    int pending, eof;          /* pending: buf holds the frame a seek decoded */
} Dec;

static FLAC__StreamDecoderWriteStatus dec_write(const FLAC__StreamDecoder *d, const FLAC__Frame *f,
                                                const FLAC__int32 *const ch[], void *cd)
{
    Dec *p = cd;
    unsigned n = f->header.blocksize, c, i, nc = p->channels, bits = f->header.bits_per_sample;
    (void)d;
    if ((int)(n * nc) > p->bufsize) {
        short *b = realloc(p->buf, n * nc * sizeof *b);
        if (!b) return FLAC__STREAM_DECODER_WRITE_STATUS_ABORT;
        p->buf = b;
        p->bufsize = n * nc;
    }
    for (i = 0; i < n; i++)
        for (c = 0; c < nc; c++) {
            FLAC__int32 v = ch[c < f->header.channels ? c : 0][i];
            p->buf[i * nc + c] = (short)(bits > 16 ? v >> (bits - 16) : v * (1 << (16 - bits)));
        }
    p->count = n;
    p->end = f->header.number.sample_number + n;
    return FLAC__STREAM_DECODER_WRITE_STATUS_CONTINUE;
}

static void dec_meta(const FLAC__StreamDecoder *d, const FLAC__StreamMetadata *m, void *cd)
{
    Dec *p = cd;
    (void)d;
    if (m->type != FLAC__METADATA_TYPE_STREAMINFO) return;
    p->total = m->data.stream_info.total_samples;
    p->rate = m->data.stream_info.sample_rate;
    p->channels = m->data.stream_info.channels;
}

static void dec_error(const FLAC__StreamDecoder *d, FLAC__StreamDecoderErrorStatus s, void *cd)
{
    (void)d; (void)s; (void)cd;
}

/* Returns the length in samples per channel (the caller's progress maximum; at least 1 for a
 * file of unknown length), or 0 or less when the file cannot be opened. The samples come as
 * 16 bits whatever the file holds, so BitsPerSample is given as 16. */
int kzFLAC_DecoderInit(void **handle, const char *path, int *rate, int *bits, int *channels)
{
    Dec *p;
    *handle = NULL;
    if (!path) return -1;
    p = calloc(1, sizeof *p);
    if (!p || !(p->dec = FLAC__stream_decoder_new())) { free(p); return -2; }
    if (FLAC__stream_decoder_init_file(p->dec, path, dec_write, dec_meta, dec_error, p)
            != FLAC__STREAM_DECODER_INIT_STATUS_OK
        || !FLAC__stream_decoder_process_until_end_of_metadata(p->dec) || p->channels == 0) {
        FLAC__stream_decoder_delete(p->dec);
        free(p);
        return -3;
    }
    *rate = p->rate;
    *bits = 16;
    *channels = p->channels;
    *handle = p;
    if (p->total == 0) return 1;
    return p->total > 0x7fffffff ? 0x7fffffff : (int)p->total;
}

/* Gives one block: *Buffer points at it (valid until the next call or close) and
 * *ReadedSamples is its length in samples per channel. Returns 0, or 1 when this block is the
 * last one (possibly empty), or -1 on a decoding error. */
int kzFLAC_DecoderDecodeSamples(void **handle, short **buffer, int *readsamples)
{
    Dec *p = handle ? *handle : NULL;
    static short none[1];
    if (!p) return -1;
    *buffer = p->buf ? p->buf : none;
    *readsamples = 0;
    if (!p->pending) {
        p->count = 0;
        while (!p->eof && p->count == 0) {
            if (!FLAC__stream_decoder_process_single(p->dec)) return -1;
            if (FLAC__stream_decoder_get_state(p->dec) == FLAC__STREAM_DECODER_END_OF_STREAM)
                p->eof = 1;
        }
    }
    p->pending = 0;
    *buffer = p->buf ? p->buf : none;
    *readsamples = p->count;
    if (p->total && p->end >= p->total) p->eof = 1;
    return p->eof ? 1 : 0;
}

/* Length in ms. */
int kzFLAC_DecoderGetTimeLength(void **handle)
{
    Dec *p = handle ? *handle : NULL;
    if (!p || !p->rate) return 0;
    return (int)(p->total * 1000 / p->rate);
}

/* Moves to NewPos ms; the next block starts there. Returns 0, or -1 when the seek failed. */
int kzFLAC_DecoderSetPosition(void **handle, int newpos)
{
    Dec *p = handle ? *handle : NULL;
    FLAC__uint64 target;
    if (!p) return -1;
    target = newpos > 0 ? (FLAC__uint64)newpos * p->rate / 1000 : 0;
    p->pending = 0;
    p->count = 0;
    if (p->total && target >= p->total) {   /* at or past the end: nothing more to give */
        p->eof = 1;
        p->end = p->total;
        return 0;
    }
    p->eof = 0;
    if (!FLAC__stream_decoder_seek_absolute(p->dec, target)) {
        if (FLAC__stream_decoder_get_state(p->dec) == FLAC__STREAM_DECODER_SEEK_ERROR)
            FLAC__stream_decoder_flush(p->dec);
        return -1;
    }
    p->pending = p->count > 0;
    return 0;
}

int kzFLAC_DecoderClose(void **handle)
{
    Dec *p = handle ? *handle : NULL;
    if (!p) return -1;
    FLAC__stream_decoder_finish(p->dec);
    FLAC__stream_decoder_delete(p->dec);
    free(p->buf);
    free(p);
    *handle = NULL;
    return 0;
}

/* ---- tag manager: the file's Vorbis comment block ("NAME=value" entries) ---- */

typedef struct {
    FLAC__Metadata_Chain *chain;
} Tag;

/* The file's first Vorbis comment block, or NULL. */
static FLAC__StreamMetadata *tag_block(Tag *t)
{
    FLAC__Metadata_Iterator *it = FLAC__metadata_iterator_new();
    FLAC__StreamMetadata *b = NULL;
    if (!it) return NULL;
    FLAC__metadata_iterator_init(it, t->chain);
    do {
        if (FLAC__metadata_iterator_get_block_type(it) == FLAC__METADATA_TYPE_VORBIS_COMMENT) {
            b = FLAC__metadata_iterator_get_block(it);
            break;
        }
    } while (FLAC__metadata_iterator_next(it));
    FLAC__metadata_iterator_delete(it);
    return b;
}

/* Reads the file's metadata. Returns 0 on success. */
int kzFLAC_TagMgrOpen(void **handle, const char *path)
{
    Tag *t;
    *handle = NULL;
    if (!path) return -1;
    t = calloc(1, sizeof *t);
    if (!t || !(t->chain = FLAC__metadata_chain_new())) { free(t); return -2; }
    if (!FLAC__metadata_chain_read(t->chain, path)) {
        int st = FLAC__metadata_chain_status(t->chain);
        FLAC__metadata_chain_delete(t->chain);
        free(t);
        return 100 + st;
    }
    *handle = t;
    return 0;
}

/* Copies the first entry named FieldName (any case), "NAME=value", into Buffer as a
 * NUL-terminated string; the callers' buffer holds 512 bytes, so at most 511 are copied (cut at
 * a UTF-8 character boundary). Returns 0, or -1 when there is no such entry. */
int kzFLAC_TagMgrRead(void **handle, const char *name, char *buffer)
{
    Tag *t = handle ? *handle : NULL;
    FLAC__StreamMetadata *b;
    FLAC__StreamMetadata_VorbisComment_Entry *en;
    unsigned n;
    int i;
    if (!t || !name || !buffer || !(b = tag_block(t))) return -1;
    i = FLAC__metadata_object_vorbiscomment_find_entry_from(b, 0, name);
    if (i < 0) return -1;
    en = &b->data.vorbis_comment.comments[i];
    n = en->length;
    if (n > 511) {
        n = 511;
        while (n > 0 && (en->entry[n] & 0xC0) == 0x80) n--;
    }
    memcpy(buffer, en->entry, n);
    buffer[n] = 0;
    return 0;
}

/* Removes every Vorbis comment block. Returns the number removed. */
int kzFLAC_TagMgrDeleteAll(void **handle)
{
    Tag *t = handle ? *handle : NULL;
    FLAC__Metadata_Iterator *it;
    int n = 0;
    if (!t || !(it = FLAC__metadata_iterator_new())) return -1;
    FLAC__metadata_iterator_init(it, t->chain);
    do {
        while (FLAC__metadata_iterator_get_block_type(it) == FLAC__METADATA_TYPE_VORBIS_COMMENT
               && FLAC__metadata_iterator_delete_block(it, 0))
            n++;
    } while (FLAC__metadata_iterator_next(it));
    FLAC__metadata_iterator_delete(it);
    return n;
}

/* Adds an empty Vorbis comment block after STREAMINFO. Returns 0 on success. */
int kzFLAC_TagMgrCreate(void **handle)
{
    Tag *t = handle ? *handle : NULL;
    FLAC__Metadata_Iterator *it;
    FLAC__StreamMetadata *b;
    int ok;
    if (!t) return -1;
    if (tag_block(t)) return 0;
    if (!(b = FLAC__metadata_object_new(FLAC__METADATA_TYPE_VORBIS_COMMENT))) return -2;
    if (!(it = FLAC__metadata_iterator_new())) { FLAC__metadata_object_delete(b); return -2; }
    FLAC__metadata_iterator_init(it, t->chain);
    ok = FLAC__metadata_iterator_insert_block_after(it, b);
    FLAC__metadata_iterator_delete(it);
    if (!ok) { FLAC__metadata_object_delete(b); return -3; }
    return 0;
}

/* Appends the NUL-terminated "NAME=value" Field. Returns 0 on success. */
int kzFLAC_TagMgrAddField(void **handle, const char *field)
{
    Tag *t = handle ? *handle : NULL;
    FLAC__StreamMetadata *b;
    FLAC__StreamMetadata_VorbisComment_Entry en;
    if (!t || !field || !(b = tag_block(t))) return -1;
    en.entry = (FLAC__byte *)field;
    en.length = strlen(field);
    if (!FLAC__format_vorbiscomment_entry_is_legal(en.entry, en.length)) return -2;
    return FLAC__metadata_object_vorbiscomment_append_comment(b, en, 1) ? 0 : -3;
}

/* Writes the changed metadata back into the file. Returns 0 on success. */
int kzFLAC_TagMgrSave(void **handle)
{
    Tag *t = handle ? *handle : NULL;
    if (!t) return -1;
    FLAC__metadata_chain_sort_padding(t->chain);
    if (!FLAC__metadata_chain_write(t->chain, 1, 0))
        return 100 + FLAC__metadata_chain_status(t->chain);
    return 0;
}

int kzFLAC_TagMgrClose(void **handle)
{
    Tag *t = handle ? *handle : NULL;
    if (!t) return -1;
    FLAC__metadata_chain_delete(t->chain);
    free(t);
    *handle = NULL;
    return 0;
}

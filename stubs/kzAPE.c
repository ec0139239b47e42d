// LIBS:
// kzAPE.dll stand-in: a plain stand-in, NOT a Monkey's Audio codec. It does not read or write
// the real codec's stream. Its "compressor" writes a 28-byte header of its own (see ApeHead)
// followed by the PCM it is given, unchanged; its "decompressor" reads such files back sample for
// sample. The tag functions are real: they read and rewrite an APEv2 tag at the end of any file
// (before an ID3v1 tag if there is one), as TagInfoManager's ReadApeTag and WriteApeTag use them.
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>
#include <strings.h>
#include <unistd.h>

/* ---- the stand-in's stream: "APE-STUB", then little-endian fields, then raw PCM ---- */
#pragma pack(push, 1)
typedef struct {
    char magic[8];      /* "APE-STUB" */
    int32_t rate;
    int16_t bits;
    int16_t channels;
    int32_t level;      /* the compression level asked for; kept, not used */
    int64_t dataBytes;  /* PCM bytes after the header; an APE tag may follow them */
} ApeHead;
#pragma pack(pop)

typedef struct {
    FILE *f;
    ApeHead h;
    int64_t pos;        /* decoder: PCM bytes read so far */
    char *buf;          /* decoder: the block handed out by kzAPE_Decompress */
    size_t bufSize;
} ApeCodec;

int kzAPE_InitComp(void **handle, const char *path, int rate, int bits, int channels, int maxBuf, int level)
{
    ApeCodec *c;
    (void)maxBuf;
    *handle = NULL;
    if (!path || rate <= 0 || (bits != 8 && bits != 16 && bits != 24) || channels <= 0) return -1;
    c = calloc(1, sizeof *c);
    if (!c || !(c->f = fopen(path, "wb"))) { free(c); return -1; }
    memcpy(c->h.magic, "APE-STUB", 8);
    c->h.rate = rate; c->h.bits = (int16_t)bits; c->h.channels = (int16_t)channels; c->h.level = level;
    if (fwrite(&c->h, sizeof c->h, 1, c->f) != 1) { fclose(c->f); free(c); return -1; }
    *handle = c;
    return 0;
}

int kzAPE_Compress(void **handle, const short *buffer, int bytes)
{
    ApeCodec *c = handle ? *handle : NULL;
    if (!c || !buffer || bytes < 0) return -1;
    if (fwrite(buffer, 1, (size_t)bytes, c->f) != (size_t)bytes) return -1;
    c->h.dataBytes += bytes;
    return 0;
}

void kzAPE_FreeComp(void **handle)
{
    ApeCodec *c = handle ? *handle : NULL;
    if (!c) return;
    fseek(c->f, 0, SEEK_SET);
    fwrite(&c->h, sizeof c->h, 1, c->f);
    fclose(c->f);
    free(c);
    *handle = NULL;
}

/* Returns the PCM length in bytes (what AudioBlockDecoder counts its progress in), 0 or less on
   failure. BlockSize gets the bytes of one sample frame. */
int kzAPE_InitDecomp(void **handle, const char *path, int *rate, int *bits, int *channels, int *blockSize)
{
    ApeCodec *c;
    int64_t fileLen;
    *handle = NULL;
    if (!path) return -1;
    c = calloc(1, sizeof *c);
    if (!c || !(c->f = fopen(path, "rb"))) { free(c); return -1; }
    fseek(c->f, 0, SEEK_END);
    fileLen = ftell(c->f);
    fseek(c->f, 0, SEEK_SET);
    if (fread(&c->h, sizeof c->h, 1, c->f) != 1 || memcmp(c->h.magic, "APE-STUB", 8) != 0 ||
        c->h.rate <= 0 || (c->h.bits != 8 && c->h.bits != 16 && c->h.bits != 24) || c->h.channels <= 0 ||
        c->h.dataBytes < 0 || c->h.dataBytes > fileLen - (int64_t)sizeof c->h || c->h.dataBytes > INT32_MAX) {
        fclose(c->f); free(c); return -2;
    }
    *rate = c->h.rate; *bits = c->h.bits; *channels = c->h.channels;
    *blockSize = c->h.channels * c->h.bits / 8;
    *handle = c;
    return (int)c->h.dataBytes;
}

/* BlockCount: sample frames wanted in, frames delivered out (fewer at the end, 0 past it). */
int kzAPE_Decompress(void **handle, void **pointer, int *blockCount)
{
    ApeCodec *c = handle ? *handle : NULL;
    int64_t frame, want, left;
    size_t got;
    if (!c || !blockCount || *blockCount < 0) return -1;
    frame = c->h.channels * c->h.bits / 8;
    want = (int64_t)*blockCount * frame;
    left = c->h.dataBytes - c->pos;
    if (want > left) want = left - left % frame;
    if ((size_t)want > c->bufSize) {
        char *b = realloc(c->buf, (size_t)want);
        if (!b) return -1;
        c->buf = b; c->bufSize = (size_t)want;
    }
    got = want ? fread(c->buf, 1, (size_t)want, c->f) : 0;
    got -= got % frame;
    c->pos += got;
    *pointer = c->buf;
    *blockCount = (int)(got / frame);
    return 0;
}

int kzAPE_GetTimeLength(void **handle)
{
    ApeCodec *c = handle ? *handle : NULL;
    if (!c) return 0;
    return (int)(c->h.dataBytes / (c->h.channels * c->h.bits / 8) * 1000 / c->h.rate);
}

int kzAPE_SetTimePosition(void **handle, int newMSec)
{
    ApeCodec *c = handle ? *handle : NULL;
    int64_t frame, pos;
    if (!c) return -1;
    frame = c->h.channels * c->h.bits / 8;
    pos = (int64_t)(newMSec < 0 ? 0 : newMSec) * c->h.rate / 1000 * frame;
    if (pos > c->h.dataBytes) pos = c->h.dataBytes - c->h.dataBytes % frame;
    if (fseek(c->f, (long)(sizeof c->h + pos), SEEK_SET) != 0) return -1;
    c->pos = pos;
    return 0;
}

/* Frees the decoder with the block it handed out. */
void kzAPE_FreeDecomp(void **handle, void **pointer)
{
    ApeCodec *c = handle ? *handle : NULL;
    if (pointer) *pointer = NULL;
    if (!c) return;
    fclose(c->f);
    free(c->buf);
    free(c);
    *handle = NULL;
}

/* ---- APEv2 tags ---- */
typedef struct {
    char *key;
    uint32_t flags;
    uint32_t size;
    char *value;
} ApeItem;

typedef struct {
    char *path;
    long tagStart;      /* where the APE tag starts (or would start): end of the audio */
    int hasId3v1;
    unsigned char id3v1[128];
    ApeItem *items;
    int count;
    char *given;        /* the value last handed out by ReadTag; kzAPE_FreePointer frees it */
} ApeTag;

static uint32_t le32(const unsigned char *p) { return p[0] | p[1] << 8 | p[2] << 16 | (uint32_t)p[3] << 24; }
static void put32(unsigned char *p, uint32_t v) { p[0] = v; p[1] = v >> 8; p[2] = v >> 16; p[3] = v >> 24; }

static void clearItems(ApeTag *t)
{
    for (int i = 0; i < t->count; i++) { free(t->items[i].key); free(t->items[i].value); }
    free(t->items);
    t->items = NULL;
    t->count = 0;
}

static int findItem(ApeTag *t, const char *key)
{
    for (int i = 0; i < t->count; i++)
        if (strcasecmp(t->items[i].key, key) == 0) return i;
    return -1;
}

static int addItem(ApeTag *t, const char *key, uint32_t flags, const char *value, uint32_t size)
{
    ApeItem *n = realloc(t->items, (t->count + 1) * sizeof *n);
    if (!n) return -1;
    t->items = n;
    n = &t->items[t->count];
    n->key = strdup(key);
    n->value = malloc(size ? size : 1);
    if (!n->key || !n->value) { free(n->key); free(n->value); return -1; }
    memcpy(n->value, value, size);
    n->flags = flags; n->size = size;
    t->count++;
    return 0;
}

/* Reads the tag found before the file's end (or before its ID3v1 tag). Returns 0, or -1 when the
   file cannot be opened. A file without a tag opens with no fields. */
int kzAPE_TagReaderInit(void **handle, const char *path)
{
    ApeTag *t;
    FILE *f;
    long end;
    unsigned char foot[32];
    *handle = NULL;
    if (!path || !(f = fopen(path, "rb"))) return -1;
    t = calloc(1, sizeof *t);
    if (!t || !(t->path = strdup(path))) { free(t); fclose(f); return -1; }
    fseek(f, 0, SEEK_END);
    end = ftell(f);
    if (end >= 128 && fseek(f, end - 128, SEEK_SET) == 0 && fread(t->id3v1, 1, 128, f) == 128 &&
        memcmp(t->id3v1, "TAG", 3) == 0) {
        t->hasId3v1 = 1;
        end -= 128;
    }
    t->tagStart = end;
    if (end >= 32 && fseek(f, end - 32, SEEK_SET) == 0 && fread(foot, 1, 32, f) == 32 &&
        memcmp(foot, "APETAGEX", 8) == 0) {
        uint32_t version = le32(foot + 8), size = le32(foot + 12), count = le32(foot + 16), flags = le32(foot + 20);
        long itemsStart = end - (long)size;
        if ((version == 1000 || version == 2000) && size >= 32 && size <= (uint32_t)end) {
            uint32_t len = size - 32;
            unsigned char *data = malloc(len ? len : 1);
            if (data && fseek(f, itemsStart, SEEK_SET) == 0 && fread(data, 1, len, f) == len) {
                uint32_t p = 0;
                for (uint32_t i = 0; i < count && p + 9 <= len; i++) {
                    uint32_t vsize = le32(data + p), iflags = le32(data + p + 4);
                    char *key = (char *)data + p + 8;
                    size_t klen = strnlen(key, len - p - 8);
                    if (p + 8 + klen + 1 > len || vsize > len - (p + 8 + klen + 1)) break;
                    addItem(t, key, iflags, key + klen + 1, vsize);
                    p += 8 + klen + 1 + vsize;
                }
                t->tagStart = itemsStart;
                if (version == 2000 && (flags & 0x80000000u) && itemsStart >= 32) t->tagStart -= 32;
            }
            free(data);
        }
    }
    fclose(f);
    *handle = t;
    return 0;
}

/* Returns 0 and the value (not NUL-counted) when the field is there, -1 when it is not. The value
   lives until the next ReadTag on this handle or kzAPE_FreePointer. */
int kzAPE_TagReaderReadTag(void **handle, const char *name, char **value, int *size)
{
    ApeTag *t = handle ? *handle : NULL;
    int i;
    if (size) *size = 0;
    if (!t || !name || (i = findItem(t, name)) < 0) return -1;
    free(t->given);
    if (!(t->given = malloc(t->items[i].size + 1))) return -1;
    memcpy(t->given, t->items[i].value, t->items[i].size);
    t->given[t->items[i].size] = 0;
    *value = t->given;
    if (size) *size = (int)t->items[i].size;
    return 0;
}

void kzAPE_FreePointer(void **pointer)
{
    if (!pointer) return;
    free(*pointer);
    *pointer = NULL;
}

/* Sets a text field, replacing one of the same name; an empty value removes the field. */
void kzAPE_TagReaderAddField(void **handle, const char *name, const char *value)
{
    ApeTag *t = handle ? *handle : NULL;
    int i;
    if (!t || !name || !*name) return;
    if ((i = findItem(t, name)) >= 0) {
        free(t->items[i].key); free(t->items[i].value);
        memmove(&t->items[i], &t->items[i + 1], (t->count - i - 1) * sizeof *t->items);
        t->count--;
    }
    if (value && *value) addItem(t, name, 0, value, (uint32_t)strlen(value));
}

void kzAPE_TagReaderClearTag(void **handle)
{
    ApeTag *t = handle ? *handle : NULL;
    if (t) clearItems(t);
}

static void header(unsigned char *b, uint32_t size, uint32_t count, uint32_t flags)
{
    memset(b, 0, 32);
    memcpy(b, "APETAGEX", 8);
    put32(b + 8, 2000); put32(b + 12, size); put32(b + 16, count); put32(b + 20, flags);
}

/* Writes the fields as an APEv2 tag (header and footer) in place of the old one; with no fields
   the tag is removed. An ID3v1 tag at the end is kept after it. */
void kzAPE_TagReaderSave(void **handle)
{
    ApeTag *t = handle ? *handle : NULL;
    FILE *f;
    uint32_t itemsLen = 0;
    unsigned char b[32];
    if (!t || !(f = fopen(t->path, "r+b"))) return;
    for (int i = 0; i < t->count; i++) itemsLen += 8 + strlen(t->items[i].key) + 1 + t->items[i].size;
    fseek(f, t->tagStart, SEEK_SET);
    if (t->count) {
        header(b, itemsLen + 32, t->count, 0xA0000000u);
        fwrite(b, 1, 32, f);
        for (int i = 0; i < t->count; i++) {
            unsigned char ih[8];
            put32(ih, t->items[i].size); put32(ih + 4, t->items[i].flags);
            fwrite(ih, 1, 8, f);
            fwrite(t->items[i].key, 1, strlen(t->items[i].key) + 1, f);
            fwrite(t->items[i].value, 1, t->items[i].size, f);
        }
        header(b, itemsLen + 32, t->count, 0x80000000u);
        fwrite(b, 1, 32, f);
    }
    if (t->hasId3v1) fwrite(t->id3v1, 1, 128, f);
    fflush(f);
    if (ftruncate(fileno(f), ftell(f)) != 0) perror("kzAPE_TagReaderSave");
    fclose(f);
}

void kzAPE_TagReaderClose(void **handle)
{
    ApeTag *t = handle ? *handle : NULL;
    if (!t) return;
    clearItems(t);
    free(t->path);
    free(t);
    *handle = NULL;
}

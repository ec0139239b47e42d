// LIBS:
/* kzAkRip.dll: a plain stand-in for the CD drive (no CD hardware here).
 * The one drive ("CD0") holds the disc named by the environment variable KZAKRIP_DISC: a folder
 * whose WAV files (44.1 kHz, 16-bit, stereo), in name order, are the audio tracks. Track start
 * addresses are in frames (75 a second, 2352 bytes each), the first at 150, each track rounded up
 * to whole frames (the tail filled with silence); the lead-out follows the last track. The disc
 * ID is the one CDDB computes from that table. With KZAKRIP_DISC unset there is no drive. */
#include <dirent.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define FRAME 2352
#define MAXTRK 99

typedef struct {
    int ntracks;
    int adrs[MAXTRK + 1];          /* start of each track, then the lead-out */
    char *path[MAXTRK];
    long dataofs[MAXTRK];          /* where the PCM data begins in the file */
    long databytes[MAXTRK];
    int maxframes;
    unsigned char *buf;
} Disc;

static char g_list[4200];

static uint32_t rd32(const unsigned char *p) { return p[0] | p[1] << 8 | p[2] << 16 | (uint32_t)p[3] << 24; }

/* Finds the PCM data of a 44.1 kHz 16-bit stereo WAV file; 0 on success. */
static int wav_data(const char *path, long *ofs, long *bytes)
{
    FILE *f = fopen(path, "rb");
    unsigned char h[12], c[8], fmt[16];
    int ok = 0, fmtok = 0;
    if (!f) return -1;
    if (fread(h, 1, 12, f) == 12 && !memcmp(h, "RIFF", 4) && !memcmp(h + 8, "WAVE", 4)) {
        while (fread(c, 1, 8, f) == 8) {
            uint32_t n = rd32(c + 4);
            if (!memcmp(c, "fmt ", 4) && n >= 16 && fread(fmt, 1, 16, f) == 16) {
                fmtok = (fmt[0] | fmt[1] << 8) == 1 && (fmt[2] | fmt[3] << 8) == 2 &&
                        rd32(fmt + 4) == 44100 && (fmt[14] | fmt[15] << 8) == 16;
                n -= 16;
            } else if (!memcmp(c, "data", 4)) {
                long pos = ftell(f);
                fseek(f, 0, SEEK_END);
                *ofs = pos;
                *bytes = ftell(f) - pos < (long)n ? ftell(f) - pos : (long)n;
                ok = fmtok;
                break;
            }
            if (fseek(f, n + (n & 1), SEEK_CUR)) break;
        }
    }
    fclose(f);
    return ok ? 0 : -1;
}

static int by_name(const struct dirent **a, const struct dirent **b) { return strcmp((*a)->d_name, (*b)->d_name); }

static int is_wav(const struct dirent *e)
{
    size_t n = strlen(e->d_name);
    return n > 4 && !strcasecmp(e->d_name + n - 4, ".wav");
}

int kzAkRip_GetCDList(char **List, int *ListSize)
{
    const char *disc = getenv("KZAKRIP_DISC");
    *ListSize = 0;
    if (!disc || !*disc) return -1;
    /* Names are separated and ended by '%', the caller drops the last one. */
    snprintf(g_list, sizeof g_list, "CD0 (%s)%%", disc);
    *List = g_list;
    *ListSize = (int)strlen(g_list) + 1;
    return 0;
}

int kzAkRip_OpenCD(void **handle, int DriveIndex, int MaxNumFrames, int JitterON)
{
    const char *disc = getenv("KZAKRIP_DISC");
    struct dirent **ents;
    int n, i;
    Disc *d;
    (void)JitterON;
    if (!disc || !*disc || DriveIndex != 0 || MaxNumFrames <= 0) return -1;
    n = scandir(disc, &ents, is_wav, by_name);
    if (n < 0) return -1;
    d = calloc(1, sizeof *d);
    d->maxframes = MaxNumFrames;
    d->buf = malloc((size_t)MaxNumFrames * FRAME);
    d->adrs[0] = 150;
    for (i = 0; i < n; i++) {
        char p[4096];
        snprintf(p, sizeof p, "%s/%s", disc, ents[i]->d_name);
        free(ents[i]);
        if (d->ntracks == MAXTRK || wav_data(p, &d->dataofs[d->ntracks], &d->databytes[d->ntracks])) continue;
        d->path[d->ntracks] = strdup(p);
        d->adrs[d->ntracks + 1] = d->adrs[d->ntracks] + (int)((d->databytes[d->ntracks] + FRAME - 1) / FRAME);
        d->ntracks++;
    }
    free(ents);
    *handle = d;
    return 0;
}

int kzAkRip_GetTrackNum(void **handle)
{
    Disc *d = *handle;
    return d ? d->ntracks : -1;
}

/* TrackNum counts from 0; TrackNum == the track count gives the lead-out. */
int kzAkRip_GetTrackAdrs(void **handle, int TrackNum)
{
    Disc *d = *handle;
    if (!d || TrackNum < 0 || TrackNum > d->ntracks) return -1;
    return d->adrs[TrackNum];
}

static int digit_sum(int n)
{
    int s = 0;
    for (; n > 0; n /= 10) s += n % 10;
    return s;
}

/* The CDDB disc ID, lowest byte first. */
int kzAkRip_GetDiskID(void **handle, unsigned char *Id1, unsigned char *Id2, unsigned char *Id3, unsigned char *Id4)
{
    Disc *d = *handle;
    uint32_t n = 0, t, id;
    int i;
    if (!d || d->ntracks == 0) return -1;
    for (i = 0; i < d->ntracks; i++) n += digit_sum(d->adrs[i] / 75);
    t = d->adrs[d->ntracks] / 75 - d->adrs[0] / 75;
    id = (n % 0xff) << 24 | t << 8 | (uint32_t)d->ntracks;
    *Id1 = id & 0xff;
    *Id2 = id >> 8 & 0xff;
    *Id3 = id >> 16 & 0xff;
    *Id4 = id >> 24;
    return 0;
}

/* Reads up to FrameNum frames (no more than MaxNumFrames) from address StartFrame, never past
 * the lead-out; returns the frames read, their bytes in byteSize and the data in Buffer. */
int kzAkRip_ReadFrames(void *handle, int StartFrame, int FrameNum, int *byteSize, void **Buffer)
{
    Disc *d = handle;
    int f, k = 0;
    *byteSize = 0;
    if (!d || StartFrame < d->adrs[0] || StartFrame >= d->adrs[d->ntracks] || FrameNum <= 0) return -1;
    if (FrameNum > d->maxframes) FrameNum = d->maxframes;
    if (FrameNum > d->adrs[d->ntracks] - StartFrame) FrameNum = d->adrs[d->ntracks] - StartFrame;
    memset(d->buf, 0, (size_t)FrameNum * FRAME);
    for (f = StartFrame; f < StartFrame + FrameNum;) {
        FILE *fp;
        long ofs, len;
        int upto;
        while (f >= d->adrs[k + 1]) k++;
        upto = d->adrs[k + 1] < StartFrame + FrameNum ? d->adrs[k + 1] : StartFrame + FrameNum;
        ofs = (long)(f - d->adrs[k]) * FRAME;
        len = (long)(upto - f) * FRAME;
        if (ofs + len > d->databytes[k]) len = d->databytes[k] - ofs;
        fp = fopen(d->path[k], "rb");
        if (!fp) return -1;
        fseek(fp, d->dataofs[k] + ofs, SEEK_SET);
        if (len > 0 && fread(d->buf + (long)(f - StartFrame) * FRAME, 1, len, fp) != (size_t)len) {
            fclose(fp);
            return -1;
        }
        fclose(fp);
        f = upto;
    }
    *byteSize = FrameNum * FRAME;
    *Buffer = d->buf;
    return FrameNum;
}

int kzAkRip_CloseCD(void **handle)
{
    Disc *d = *handle;
    int i;
    if (!d) return -1;
    for (i = 0; i < d->ntracks; i++) free(d->path[i]);
    free(d->buf);
    free(d);
    *handle = NULL;
    return 0;
}

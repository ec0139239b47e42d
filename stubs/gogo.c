// LIBS: -lmp3lame
/* gogo.dll replacement: the MPGE_*VB calls AudioBlockEncoder makes, with the MP3 encoding handed
 * on to Debian's libmp3lame (CBR 128 kbps, the encoder's own default). PCM comes from the user
 * input function (MC_INPUTFILE / MC_INPDEV_USERFUNC) one frame per MPGE_processFrameVB; the
 * MP3 goes to the output file (MC_OUTPUTFILE / MC_OUTDEV_FILE). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <lame/lame.h>

#define ME_NOERR 0
#define ME_EMPTYSTREAM 1
#define ME_INTERNALERROR 10
#define ME_PARAMERROR 11
#define ME_OUTFILE_NOFOUND 14
#define ME_WAVETYPE_ERR 17
#define ME_WRITEERROR 24

/* MCP_INPDEV_USERFUNC: the delegate as a function pointer, then four Integers. */
typedef int (*userfunc_t)(void *buf, int length);
typedef struct {
    userfunc_t pUserFunc;
    int nSize, nBit, nFreq, nChn;
} userfunc_cfg;

static struct {
    userfunc_cfg in;
    char *outPath;
    FILE *out;
    lame_global_flags *gf;
    int frame;            /* samples per channel in one frame */
    short *pcm;
    unsigned char mp3[16384];
} g;

int MPGE_endCoderVB(void);

int MPGE_initializeWorkVB(void)
{
    MPGE_endCoderVB();
    return ME_NOERR;
}

/* mode 1 with MC_INPDEV_USERFUNC takes the structure's address, mode 2 with MC_OUTDEV_FILE the
   path; nothing else is asked for by the code. */
int MPGE_setConfigureVB(int mode, int para1, void *para2)
{
    if (mode == 1 && para1 == 2 && para2) {
        g.in = *(userfunc_cfg *)para2;
        return ME_NOERR;
    }
    if (mode == 2 && para1 == 0 && para2) {
        free(g.outPath);
        g.outPath = strdup((const char *)para2);
        return ME_NOERR;
    }
    return ME_PARAMERROR;
}

int MPGE_detectConfigureVB(void)
{
    if (!g.in.pUserFunc || !g.outPath) return ME_PARAMERROR;
    if (g.in.nBit != 16 || g.in.nChn < 1 || g.in.nChn > 2 || g.in.nFreq <= 0) return ME_WAVETYPE_ERR;
    g.gf = lame_init();
    if (!g.gf) return ME_INTERNALERROR;
    lame_set_num_channels(g.gf, g.in.nChn);
    lame_set_in_samplerate(g.gf, g.in.nFreq);
    lame_set_out_samplerate(g.gf, g.in.nFreq);
    lame_set_mode(g.gf, g.in.nChn == 1 ? MONO : STEREO);
    lame_set_brate(g.gf, 128);
    lame_set_bWriteVbrTag(g.gf, 0);
    if (lame_init_params(g.gf) < 0) {
        lame_close(g.gf);
        g.gf = NULL;
        return ME_PARAMERROR;
    }
    g.out = fopen(g.outPath, "wb");
    if (!g.out) {
        lame_close(g.gf);
        g.gf = NULL;
        return ME_OUTFILE_NOFOUND;
    }
    g.frame = lame_get_framesize(g.gf);
    g.pcm = malloc(g.frame * g.in.nChn * sizeof(short));
    return ME_NOERR;
}

/* Asks the user function for one frame of PCM (it is always called, as the caller waits for it)
   and encodes it; a short last frame is filled with silence. ME_EMPTYSTREAM when it has none. */
int MPGE_processFrameVB(void)
{
    short silent[1152 * 2];
    short *buf = g.pcm ? g.pcm : silent;
    int len = (g.pcm ? g.frame : 1152) * (g.in.nChn == 1 ? 1 : 2) * (int)sizeof(short);
    int n;

    if (!g.in.pUserFunc) return ME_PARAMERROR;
    memset(buf, 0, len);
    if (g.in.pUserFunc(buf, len) != 0) return ME_EMPTYSTREAM;
    if (!g.gf) return ME_INTERNALERROR;
    if (g.in.nChn == 2)
        n = lame_encode_buffer_interleaved(g.gf, buf, g.frame, g.mp3, sizeof g.mp3);
    else
        n = lame_encode_buffer(g.gf, buf, buf, g.frame, g.mp3, sizeof g.mp3);
    if (n < 0) return ME_INTERNALERROR;
    if (n > 0 && fwrite(g.mp3, 1, n, g.out) != (size_t)n) return ME_WRITEERROR;
    return ME_NOERR;
}

/* Flushes the encoder and closes the output file. */
int MPGE_closeCoderVB(void)
{
    int ret = ME_NOERR, n;

    if (g.gf && g.out) {
        n = lame_encode_flush(g.gf, g.mp3, sizeof g.mp3);
        if (n > 0 && fwrite(g.mp3, 1, n, g.out) != (size_t)n) ret = ME_WRITEERROR;
    }
    if (g.out && fclose(g.out) != 0) ret = ME_WRITEERROR;
    g.out = NULL;
    return ret;
}

int MPGE_endCoderVB(void)
{
    if (g.out) fclose(g.out);
    if (g.gf) lame_close(g.gf);
    free(g.pcm);
    free(g.outPath);
    memset(&g, 0, sizeof g);
    return ME_NOERR;
}

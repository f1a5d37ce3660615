/*
 * Stand-in for acrcloud_extr_windows.dll, the ACRCloud audio fingerprint extractor that
 * 001_ZenvitorAudioIdentify calls through VB Declare (create_fingerprint / free_fingerprint).
 * It computes a simple fingerprint of its own, not ACRCloud's: the PCM of the WAV it is given
 * (or the raw buffer as 16-bit little-endian mono when there is no RIFF header) is cut into
 * windows of 1/8 s; each window gives two bytes, its loudness (log energy, 0-255 over 0-96 dB)
 * and its zero-crossing rate (0-255). Layout: "ZFP1", sample rate (uint32 LE), window count
 * (uint32 LE), then the byte pairs.
 */
#include <math.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

static uint32_t rd32(const unsigned char *p) { return p[0] | p[1] << 8 | p[2] << 16 | (uint32_t)p[3] << 24; }
static void wr32(unsigned char *p, uint32_t v) { p[0] = v; p[1] = v >> 8; p[2] = v >> 16; p[3] = v >> 24; }

int create_fingerprint(const unsigned char *pcm, int len, unsigned char **fps)
{
    const unsigned char *data = pcm;
    long size = len;
    uint32_t rate = 8000, channels = 1, bits = 16;

    if (!pcm || len <= 0 || !fps)
        return -1;
    *fps = NULL;
    if (len >= 12 && !memcmp(pcm, "RIFF", 4) && !memcmp(pcm + 8, "WAVE", 4)) {
        long pos = 12;
        size = 0;
        while (pos + 8 <= len) {
            uint32_t csize = rd32(pcm + pos + 4);
            if (!memcmp(pcm + pos, "fmt ", 4) && csize >= 16 && pos + 24 <= len) {
                channels = pcm[pos + 10] | pcm[pos + 11] << 8;
                rate = rd32(pcm + pos + 12);
                bits = pcm[pos + 22] | pcm[pos + 23] << 8;
            } else if (!memcmp(pcm + pos, "data", 4)) {
                data = pcm + pos + 8;
                size = csize < (uint32_t)(len - pos - 8) ? (long)csize : len - pos - 8;
                break;
            }
            pos += 8 + csize + (csize & 1);
        }
    }
    if (bits != 16 || channels == 0 || rate == 0)
        return -1;

    long frames = size / (2 * channels);
    long win = rate / 8;
    long count = win ? frames / win : 0;
    if (count <= 0)
        return 0;

    unsigned char *out = malloc(12 + 2 * count);
    if (!out)
        return -1;
    memcpy(out, "ZFP1", 4);
    wr32(out + 4, rate);
    wr32(out + 8, (uint32_t)count);
    for (long w = 0; w < count; w++) {
        double energy = 0;
        long crossings = 0;
        int prev = 0;
        for (long i = 0; i < win; i++) {
            long sum = 0;
            for (uint32_t c = 0; c < channels; c++) {
                const unsigned char *s = data + ((w * win + i) * channels + c) * 2;
                sum += (int16_t)(s[0] | s[1] << 8);
            }
            int v = (int)(sum / (long)channels);
            energy += (double)v * v;
            if (i > 0 && ((v >= 0) != (prev >= 0)))
                crossings++;
            prev = v;
        }
        double db = 10 * log10(energy / win + 1);
        out[12 + 2 * w] = (unsigned char)(db >= 96 ? 255 : db * 255 / 96);
        out[13 + 2 * w] = (unsigned char)(crossings * 255 / win);
    }
    *fps = out;
    return (int)(12 + 2 * count);
}

void free_fingerprint(unsigned char *fps)
{
    free(fps);
}

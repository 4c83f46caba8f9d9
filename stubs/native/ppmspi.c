/*
 * Stand-in Susie plug-in (a native library named ppm.spi) with the Susie 00IN API, so that
 * OzSPI.OzSpi runs on real input here: it decodes binary PPM ("P6", maxval up to 255), which
 * GDI+ does not read. GetPicture hands back a BITMAPINFO (24-bit, bottom-up) and the bits as
 * malloc'd blocks, which the kernel32 stand-in's LocalLock/LocalFree take as local handles.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

static const char *info[] = { "00IN", "PPM (P6) stand-in plug-in", "*.ppm", "Portable Pixmap (P6)" };

int GetPluginInfo(int infono, char *buf, int buflen)
{
    if (infono < 0 || infono > 3 || buflen <= 0) return 0;
    strncpy(buf, info[infono], (size_t)buflen - 1);
    buf[buflen - 1] = 0;
    return (int)strlen(buf);
}

/* Reads the next header number, skipping white space and # comments. */
static int number(const unsigned char *p, size_t n, size_t *pos, int *value)
{
    while (*pos < n) {
        if (p[*pos] == '#') { while (*pos < n && p[*pos] != '\n') (*pos)++; }
        else if (p[*pos] == ' ' || p[*pos] == '\t' || p[*pos] == '\r' || p[*pos] == '\n') (*pos)++;
        else break;
    }
    if (*pos >= n || p[*pos] < '0' || p[*pos] > '9') return 0;
    *value = 0;
    while (*pos < n && p[*pos] >= '0' && p[*pos] <= '9') *value = *value * 10 + (p[(*pos)++] - '0');
    return 1;
}

static int header(const unsigned char *p, size_t n, int *w, int *h, size_t *pos)
{
    int maxval;
    *pos = 2;
    if (n < 2 || p[0] != 'P' || p[1] != '6') return 0;
    if (!number(p, n, pos, w) || !number(p, n, pos, h) || !number(p, n, pos, &maxval)) return 0;
    (*pos)++;
    return *w > 0 && *h > 0 && maxval > 0 && maxval < 256;
}

/* dw points to the first 2 KB of the file. */
int IsSupported(const char *filename, const unsigned char *dw)
{
    int w, h;
    size_t pos;
    return dw != NULL && header(dw, 2048, &w, &h, &pos);
}

/* flag 0: buf is a file name and len the offset of the image in it. */
int GetPicture(const char *buf, intptr_t len, unsigned int flag, void **pHBInfo, void **pHBm, void *progress, intptr_t lData)
{
    FILE *f;
    unsigned char *data, *bits;
    long size;
    int w, h, stride;
    size_t pos;
    if ((flag & 7) != 0 || (f = fopen(buf, "rb")) == NULL) return 6;
    fseek(f, 0, SEEK_END);
    size = ftell(f) - (long)len;
    fseek(f, (long)len, SEEK_SET);
    data = malloc((size_t)size);
    if (data == NULL || fread(data, 1, (size_t)size, f) != (size_t)size) { fclose(f); free(data); return 6; }
    fclose(f);
    if (!header(data, (size_t)size, &w, &h, &pos) || (size_t)size - pos < (size_t)w * h * 3) { free(data); return 2; }
    stride = (w * 3 + 3) & ~3;
    bits = calloc((size_t)stride, (size_t)h);
    int32_t *bi = calloc(1, 40);
    for (int y = 0; y < h; y++) {
        const unsigned char *src = data + pos + (size_t)y * w * 3;
        unsigned char *dst = bits + (size_t)(h - 1 - y) * stride;
        for (int x = 0; x < w; x++) {
            dst[x * 3] = src[x * 3 + 2];
            dst[x * 3 + 1] = src[x * 3 + 1];
            dst[x * 3 + 2] = src[x * 3];
        }
    }
    free(data);
    bi[0] = 40;                              /* biSize */
    bi[1] = w;                               /* biWidth */
    bi[2] = h;                               /* biHeight: bottom-up */
    ((int16_t *)bi)[6] = 1;                  /* biPlanes */
    ((int16_t *)bi)[7] = 24;                 /* biBitCount */
    bi[5] = stride * h;                      /* biSizeImage */
    *pHBInfo = bi;
    *pHBm = bits;
    return 0;
}

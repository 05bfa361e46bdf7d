/* Stand-in for the part of GDI+ (gdiplus.dll) that libgdiplus lacks: multi-frame TIFF. An Image
   saved as TIFF with the SaveFlag MultiFrame starts a file that SaveAdd(image, FrameDimensionPage)
   adds pages to and SaveAdd(Flush) closes; the pages are written with libtiff as RGB. Built as
   libgdiplus.so.0 and found first through LD_LIBRARY_PATH, it hands every other call on to
   Debian's libgdiplus (its dependency under the name libgdiplus.so.0.0.0). Windows paths get
   their backslashes turned into slashes. */
#include <dlfcn.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <tiffio.h>

/* libgdiplus fills fields of its own after the public ones: room is left for them. */
typedef struct { uint32_t Width, Height; int32_t Stride; int32_t PixelFormat; void *Scan0; uintptr_t Reserved; char Privati[128]; } BitmapData;
typedef struct { int32_t X, Y, Width, Height; } GpRect;

extern int GdipGetImageWidth(void *image, uint32_t *width);
extern int GdipGetImageHeight(void *image, uint32_t *height);
extern int GdipGetImageHorizontalResolution(void *image, float *resolution);
extern int GdipBitmapLockBits(void *bitmap, const GpRect *rect, uint32_t flags, int32_t format, BitmapData *data);
extern int GdipBitmapUnlockBits(void *bitmap, BitmapData *data);

enum { Ok = 0, GenericError = 1, InvalidParameter = 2, PixelFormat24bppRGB = 0x21808, ImageLockModeRead = 1,
       EncoderValueMultiFrame = 18, EncoderValueFlush = 20, EncoderValueFrameDimensionPage = 23 };
static const unsigned char CLSID_TIFF[16] = {0x05, 0xf4, 0x7c, 0x55, 0x04, 0x1a, 0xd3, 0x11, 0x9a, 0x73, 0x00, 0x00, 0xf8, 0x1e, 0xf3, 0x2e};
static const unsigned char GUID_SAVEFLAG[16] = {0xfc, 0x66, 0x22, 0x29, 0x40, 0xac, 0xbf, 0x47, 0x8c, 0xfc, 0xa8, 0x5b, 0x89, 0xa6, 0x55, 0xde};

static void *immagine_aperta; /* the image whose multi-frame file is open */
static TIFF *tiff_aperto;

/* The SaveFlag value among the parameters, -1 when there is none. The array follows the count
   at offset 4 (as Mono lays it out) or 8 (natural alignment); each entry is 32 bytes. */
static int saveflag(const unsigned char *parametri)
{
    uint32_t n, i, valori;
    size_t inizio;
    void *valore;
    if (!parametri) return -1;
    memcpy(&n, parametri, 4);
    for (inizio = 4; inizio <= 8; inizio += 4)
        for (i = 0; i < n; i++) {
            const unsigned char *p = parametri + inizio + 32 * i;
            if (memcmp(p, GUID_SAVEFLAG, 16)) continue;
            memcpy(&valori, p + 16, 4);
            memcpy(&valore, p + 24, sizeof valore);
            return valori && valore ? (int)*(uint32_t *)valore : -1;
        }
    return -1;
}

static int scrivi_pagina(void *immagine)
{
    uint32_t largo, alto, y, x;
    float dpi = 96;
    BitmapData dati;
    GpRect rett;
    unsigned char *riga;
    if (GdipGetImageWidth(immagine, &largo) || GdipGetImageHeight(immagine, &alto)) return GenericError;
    GdipGetImageHorizontalResolution(immagine, &dpi);
    rett.X = rett.Y = 0;
    rett.Width = largo;
    rett.Height = alto;
    if (GdipBitmapLockBits(immagine, &rett, ImageLockModeRead, PixelFormat24bppRGB, &dati)) return GenericError;
    TIFFSetField(tiff_aperto, TIFFTAG_IMAGEWIDTH, largo);
    TIFFSetField(tiff_aperto, TIFFTAG_IMAGELENGTH, alto);
    TIFFSetField(tiff_aperto, TIFFTAG_BITSPERSAMPLE, 8);
    TIFFSetField(tiff_aperto, TIFFTAG_SAMPLESPERPIXEL, 3);
    TIFFSetField(tiff_aperto, TIFFTAG_PHOTOMETRIC, PHOTOMETRIC_RGB);
    TIFFSetField(tiff_aperto, TIFFTAG_PLANARCONFIG, PLANARCONFIG_CONTIG);
    TIFFSetField(tiff_aperto, TIFFTAG_COMPRESSION, COMPRESSION_LZW);
    TIFFSetField(tiff_aperto, TIFFTAG_ROWSPERSTRIP, 16);
    TIFFSetField(tiff_aperto, TIFFTAG_RESOLUTIONUNIT, RESUNIT_INCH);
    TIFFSetField(tiff_aperto, TIFFTAG_XRESOLUTION, dpi > 0 ? dpi : 96);
    TIFFSetField(tiff_aperto, TIFFTAG_YRESOLUTION, dpi > 0 ? dpi : 96);
    TIFFSetField(tiff_aperto, TIFFTAG_SUBFILETYPE, FILETYPE_PAGE);
    riga = malloc(largo * 3 + 1);
    for (y = 0; y < alto; y++) {
        const unsigned char *bgr = (const unsigned char *)dati.Scan0 + (intptr_t)y * dati.Stride;
        for (x = 0; x < largo; x++) {
            riga[x * 3] = bgr[x * 3 + 2];
            riga[x * 3 + 1] = bgr[x * 3 + 1];
            riga[x * 3 + 2] = bgr[x * 3];
        }
        TIFFWriteScanline(tiff_aperto, riga, y, 0);
    }
    free(riga);
    GdipBitmapUnlockBits(immagine, &dati);
    return TIFFWriteDirectory(tiff_aperto) ? Ok : GenericError;
}

int GdipSaveImageToFile(void *immagine, const uint16_t *file, const unsigned char *clsid, const unsigned char *parametri)
{
    static int (*originale)(void *, const uint16_t *, const unsigned char *, const unsigned char *);
    char percorso[4096];
    size_t i;
    if (!clsid || memcmp(clsid, CLSID_TIFF, 16) || saveflag(parametri) != EncoderValueMultiFrame) {
        if (!originale) originale = dlsym(dlopen("libgdiplus.so.0.0.0", RTLD_LAZY | RTLD_NOLOAD), "GdipSaveImageToFile");
        return originale(immagine, file, clsid, parametri);
    }
    for (i = 0; file[i] && i < sizeof percorso - 1; i++) /* the program's paths are plain ASCII */
        percorso[i] = file[i] == '\\' ? '/' : (char)file[i];
    percorso[i] = 0;
    if (tiff_aperto) TIFFClose(tiff_aperto);
    if (!(tiff_aperto = TIFFOpen(percorso, "w"))) return GenericError;
    immagine_aperta = immagine;
    return scrivi_pagina(immagine);
}

int GdipSaveAddImage(void *immagine, void *nuova, const unsigned char *parametri)
{
    if (!tiff_aperto || immagine != immagine_aperta || !nuova || saveflag(parametri) != EncoderValueFrameDimensionPage)
        return InvalidParameter;
    return scrivi_pagina(nuova);
}

int GdipSaveAdd(void *immagine, const unsigned char *parametri)
{
    if (!tiff_aperto || immagine != immagine_aperta || saveflag(parametri) != EncoderValueFlush) return InvalidParameter;
    TIFFClose(tiff_aperto);
    tiff_aperto = NULL;
    immagine_aperta = NULL;
    return Ok;
}

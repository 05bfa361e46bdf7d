/* Stand-in for the TWAIN source manager (twain_32.dll) and a scanner, which can't be had here.
   Its one source "scans" the .bmp files (1, 8, 24 or 32 bits) of the folder named by the
   environment variable TWAIN_PAGES, in name order, and hands each page over as a DIB: the file
   without its 14-byte header. GlobalLock and GlobalFree (kernel32.dll) serve those DIB handles.
   An empty or missing folder acts as a user who closes the scanner's window. */
#include <dirent.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#pragma pack(push, 2)
typedef struct { uint16_t MajorNum, MinorNum, Language, Country; char Info[34]; } TW_VERSION;
typedef struct {
    uint32_t Id; TW_VERSION Version; uint16_t ProtocolMajor, ProtocolMinor; uint32_t SupportedGroups;
    char Manufacturer[34], ProductFamily[34], ProductName[34];
} TW_IDENTITY;
typedef struct { void *pEvent; uint16_t TWMessage; } TW_EVENT;
typedef struct { uint16_t Count; uint32_t EOJ; } TW_PENDINGXFERS;
#pragma pack(pop)

enum {
    DG_IMAGE = 2, DAT_EVENT = 2, DAT_IDENTITY = 3, DAT_PARENT = 4, DAT_PENDINGXFERS = 5,
    DAT_USERINTERFACE = 9, DAT_IMAGENATIVEXFER = 0x104, MSG_GETDEFAULT = 3, MSG_XFERREADY = 0x101,
    MSG_CLOSEDSREQ = 0x102, MSG_OPENDSM = 0x301, MSG_OPENDS = 0x401, MSG_CLOSEDS = 0x402,
    MSG_USERSELECT = 0x403, MSG_ENABLEDS = 0x502, MSG_ENDXFER = 0x701,
    TWRC_SUCCESS = 0, TWRC_FAILURE = 1, TWRC_DSEVENT = 4, TWRC_NOTDSEVENT = 5, TWRC_XFERDONE = 6
};

static char pagine[100][512];
static int npagine, prossima, aperta, pronta;

static int confronta(const void *a, const void *b) { return strcmp(a, b); }

static void leggi_cartella(void)
{
    const char *cartella = getenv("TWAIN_PAGES");
    DIR *d = cartella ? opendir(cartella) : NULL;
    struct dirent *e;
    npagine = prossima = 0;
    while (d && (e = readdir(d)) && npagine < 100) {
        size_t n = strlen(e->d_name);
        if (n > 4 && strcasecmp(e->d_name + n - 4, ".bmp") == 0)
            snprintf(pagine[npagine++], 512, "%s/%s", cartella, e->d_name);
    }
    if (d) closedir(d);
    qsort(pagine, npagine, 512, confronta);
}

static void *carica_dib(const char *file)
{
    FILE *f = fopen(file, "rb");
    char *dib = NULL;
    long n;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f) - 14;
    fseek(f, 14, SEEK_SET);
    if (n > 0 && (dib = malloc(n)) && fread(dib, 1, n, f) != (size_t)n) { free(dib); dib = NULL; }
    fclose(f);
    return dib;
}

void *GlobalLock(void *h) { return h; }
void *GlobalFree(void *h) { free(h); return NULL; }

static void sorgente(TW_IDENTITY *id)
{
    memset(id, 0, sizeof *id);
    id->Id = 1;
    id->Version.MajorNum = 1;
    id->ProtocolMajor = 1;
    id->ProtocolMinor = 9;
    id->SupportedGroups = 3;
    strcpy(id->Manufacturer, "stubs");
    strcpy(id->ProductFamily, "TWAIN_PAGES");
    strcpy(id->ProductName, "Scanner da cartella");
}

uint16_t DSM_Entry(TW_IDENTITY *orig, TW_IDENTITY *dest, uint32_t dg, uint16_t dat, uint16_t msg, void *dati)
{
    (void)dest;
    if (dat == DAT_PARENT) {
        orig->Id = msg == MSG_OPENDSM ? 100 : 0;
        return TWRC_SUCCESS;
    }
    if (dat == DAT_IDENTITY) {
        if (msg == MSG_GETDEFAULT || msg == MSG_USERSELECT || msg == MSG_OPENDS) sorgente(dati);
        else if (msg != MSG_CLOSEDS) return TWRC_FAILURE;
        aperta = msg == MSG_OPENDS;
        pronta = 0;
        return TWRC_SUCCESS;
    }
    if (dat == DAT_EVENT) {
        if (!aperta || !pronta) return TWRC_NOTDSEVENT;
        pronta = 0;
        ((TW_EVENT *)dati)->TWMessage = npagine ? MSG_XFERREADY : MSG_CLOSEDSREQ;
        return TWRC_DSEVENT;
    }
    if (!aperta) return TWRC_FAILURE;
    if (dat == DAT_USERINTERFACE) {
        if ((pronta = msg == MSG_ENABLEDS)) leggi_cartella();
        return TWRC_SUCCESS;
    }
    if (dg == DG_IMAGE && dat == DAT_IMAGENATIVEXFER) {
        void *dib = prossima < npagine ? carica_dib(pagine[prossima]) : NULL;
        if (!dib) return TWRC_FAILURE;
        prossima++;
        *(void **)dati = dib;
        return TWRC_XFERDONE;
    }
    if (dat == DAT_PENDINGXFERS && msg == MSG_ENDXFER) {
        ((TW_PENDINGXFERS *)dati)->Count = npagine - prossima;
        return TWRC_SUCCESS;
    }
    return TWRC_FAILURE;
}

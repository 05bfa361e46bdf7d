/* Stand-in for Simple MAPI (MAPI32.DLL) and the mail client behind it, which can't be had here.
   The address book is the file named by the environment variable MAPI_ADDRESSBOOK, one
   "Name <address>" a line: the address "dialog" answers with its entries in turn, and a recipient
   given by name alone is looked up there. A send writes one RFC 822 message, with its attachments
   in base64, into the folder named by MAPI_OUTBOX. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>

typedef struct {
    uint32_t ulReserved, ulRecipClass; char *lpszName, *lpszAddress; uint32_t ulEIDSize; void *lpEntryID;
} MapiRecipDesc;
typedef struct {
    uint32_t ulReserved, flFlags, nPosition; char *lpszPathName, *lpszFileName; void *lpFileType;
} MapiFileDesc;
typedef struct {
    uint32_t ulReserved; char *lpszSubject, *lpszNoteText, *lpszMessageType, *lpszDateReceived,
    *lpszConversationID; uint32_t flFlags; MapiRecipDesc *lpOriginator; uint32_t nRecipCount;
    MapiRecipDesc *lpRecips; uint32_t nFileCount; MapiFileDesc *lpFiles;
} MapiMessage;

enum { MAPI_E_FAILURE = 2, MAPI_E_ATTACHMENT_NOT_FOUND = 11, MAPI_E_UNKNOWN_RECIPIENT = 14, MAPI_E_INVALID_RECIPS = 25 };

/* Entry n of the address book (n < 0: the one named nome); 0 when there is none. */
static int voce(int n, char *nome, char *indirizzo)
{
    const char *rubrica = getenv("MAPI_ADDRESSBOOK");
    FILE *f = rubrica ? fopen(rubrica, "r") : NULL;
    char riga[512], *apre, *chiude;
    int trovata = 0, i = 0;
    while (f && !trovata && fgets(riga, sizeof riga, f)) {
        if (!(apre = strchr(riga, '<')) || !(chiude = strchr(apre, '>'))) continue;
        *chiude = 0;
        while (apre > riga && apre[-1] == ' ') apre--;
        *apre = 0;
        if (n < 0 ? strcasecmp(riga, nome) == 0 : i++ == n) {
            strcpy(nome, riga);
            strcpy(indirizzo, apre + 1 + strspn(apre + 1, " <"));
            trovata = 1;
        }
    }
    if (f) fclose(f);
    return trovata;
}

uint32_t MAPIAddress(uintptr_t sess, uintptr_t ui, char *titolo, uint32_t ncampi, char *etichette, uint32_t nrecips,
                     MapiRecipDesc *recips, uint32_t flags, uint32_t riservato, uint32_t *nnuovi, MapiRecipDesc **nuovi)
{
    static int prossima;
    char nome[512], indirizzo[512];
    MapiRecipDesc *r;
    if (!voce(prossima, nome, indirizzo) && !voce(prossima = 0, nome, indirizzo)) return MAPI_E_FAILURE;
    prossima++;
    r = calloc(1, sizeof *r + strlen(nome) + strlen(indirizzo) + 2);
    r->lpszName = strcpy((char *)(r + 1), nome);
    r->lpszAddress = strcpy(r->lpszName + strlen(nome) + 1, indirizzo);
    r->ulRecipClass = !etichette ? 1 : strcasecmp(etichette, "CC") == 0 ? 2 : strcasecmp(etichette, "BCC") == 0 ? 3 : 1;
    *nnuovi = 1;
    *nuovi = r;
    return 0;
}

uint32_t MAPIFreeBuffer(void *p) { free(p); return 0; }

static char *percorso(const char *windows)
{
    char *p = strdup(windows), *c;
    for (c = p; *c; c++) if (*c == '\\') *c = '/';
    return p;
}

static void base64(FILE *in, FILE *out)
{
    static const char alfabeto[] = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/";
    unsigned char b[57];
    size_t n, i;
    while ((n = fread(b, 1, sizeof b, in)) > 0) {
        for (i = 0; i < n; i += 3) {
            unsigned v = b[i] << 16 | (i + 1 < n ? b[i + 1] << 8 : 0) | (i + 2 < n ? b[i + 2] : 0);
            fprintf(out, "%c%c%c%c", alfabeto[v >> 18], alfabeto[v >> 12 & 63],
                    i + 1 < n ? alfabeto[v >> 6 & 63] : '=', i + 2 < n ? alfabeto[v & 63] : '=');
        }
        fputs("\r\n", out);
    }
}

uint32_t MAPISendMail(uintptr_t sess, uintptr_t ui, MapiMessage *m, uint32_t flags, uint32_t riservato)
{
    static const char *intestazioni[] = {"", "To: ", "Cc: ", "Bcc: "};
    static int contatore;
    char nome[512], indirizzo[512], file[1024], *p;
    const char *uscita = getenv("MAPI_OUTBOX");
    FILE *out, *in;
    uint32_t c, i, primo;
    if (!uscita) return MAPI_E_FAILURE;
    if (!m->nRecipCount) return MAPI_E_INVALID_RECIPS;
    for (i = 0; i < m->nRecipCount; i++) {
        strcpy(nome, m->lpRecips[i].lpszName ? m->lpRecips[i].lpszName : "");
        if (!(m->lpRecips[i].lpszAddress && *m->lpRecips[i].lpszAddress) && !voce(-1, nome, indirizzo))
            return MAPI_E_UNKNOWN_RECIPIENT;
    }
    for (i = 0; i < m->nFileCount; i++) {
        in = fopen(p = percorso(m->lpFiles[i].lpszPathName), "rb");
        free(p);
        if (!in) return MAPI_E_ATTACHMENT_NOT_FOUND;
        fclose(in);
    }
    snprintf(file, sizeof file, "%s/%ld-%d.eml", uscita, (long)time(NULL), ++contatore);
    if (!(out = fopen(file, "wb"))) return MAPI_E_FAILURE;
    for (c = 1; c <= 3; c++) {
        for (i = 0, primo = 1; i < m->nRecipCount; i++) {
            if (m->lpRecips[i].ulRecipClass != c) continue;
            strcpy(nome, m->lpRecips[i].lpszName ? m->lpRecips[i].lpszName : "");
            if (m->lpRecips[i].lpszAddress && *m->lpRecips[i].lpszAddress) strcpy(indirizzo, m->lpRecips[i].lpszAddress);
            else voce(-1, nome, indirizzo);
            fprintf(out, "%s\"%s\" <%s>", primo ? intestazioni[c] : ", ", nome, indirizzo);
            primo = 0;
        }
        if (!primo) fputs("\r\n", out);
    }
    fprintf(out, "Subject: %s\r\nMIME-Version: 1.0\r\nContent-Type: multipart/mixed; boundary=\"=_parte\"\r\n\r\n"
                 "--=_parte\r\nContent-Type: text/plain; charset=utf-8\r\n\r\n%s\r\n",
            m->lpszSubject ? m->lpszSubject : "", m->lpszNoteText ? m->lpszNoteText : "");
    for (i = 0; i < m->nFileCount; i++) {
        const char *nomefile = m->lpFiles[i].lpszFileName ? m->lpFiles[i].lpszFileName : "allegato";
        fprintf(out, "--=_parte\r\nContent-Type: application/octet-stream; name=\"%s\"\r\n"
                     "Content-Transfer-Encoding: base64\r\nContent-Disposition: attachment; filename=\"%s\"\r\n\r\n",
                nomefile, nomefile);
        in = fopen(p = percorso(m->lpFiles[i].lpszPathName), "rb");
        free(p);
        base64(in, out);
        fclose(in);
    }
    fputs("--=_parte--\r\n", out);
    fclose(out);
    return 0;
}

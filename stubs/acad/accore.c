/* Stand-in for AutoCAD's accore.dll: acedPutSym keeps each AutoLISP variable that it is given as a
 * resbuf chain and echoes it; acedGetSym gives it back. Strings are UTF-16 (ObjectARX's ACHAR). */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define RTSTR 5005
#define RTNORM 5100
#define RTERROR (-5001)

struct resbuf {
    struct resbuf *rbnext;
    short restype;
    union { double rpoint[3]; uint16_t *rstring; } resval;
};

struct simbolo {
    uint16_t *nome;
    struct resbuf *valor;
    struct simbolo *prox;
};

static struct simbolo *simbolos;

static size_t tamanho(const uint16_t *s)
{
    size_t n = 0;
    while (s[n])
        n++;
    return n;
}

static uint16_t *copia(const uint16_t *s)
{
    size_t n = (tamanho(s) + 1) * sizeof(uint16_t);
    return memcpy(malloc(n), s, n);
}

/* Writes a UTF-16 string to standard output as UTF-8. */
static void escreve(const uint16_t *s)
{
    for (; *s; s++) {
        uint32_t c = *s;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*++s - 0xDC00);
        if (c < 0x80)
            putchar(c);
        else if (c < 0x800)
            printf("%c%c", 0xC0 | c >> 6, 0x80 | (c & 0x3F));
        else if (c < 0x10000)
            printf("%c%c%c", 0xE0 | c >> 12, 0x80 | (c >> 6 & 0x3F), 0x80 | (c & 0x3F));
        else
            printf("%c%c%c%c", 0xF0 | c >> 18, 0x80 | (c >> 12 & 0x3F), 0x80 | (c >> 6 & 0x3F), 0x80 | (c & 0x3F));
    }
}

static struct simbolo *procura(const uint16_t *nome)
{
    struct simbolo *s;
    for (s = simbolos; s; s = s->prox)
        if (tamanho(s->nome) == tamanho(nome) && !memcmp(s->nome, nome, tamanho(nome) * sizeof(uint16_t)))
            return s;
    return NULL;
}

int acedPutSym(const uint16_t *nome, const struct resbuf *valor)
{
    struct simbolo *s = procura(nome);
    struct resbuf **fim;
    if (!s) {
        s = calloc(1, sizeof *s);
        s->nome = copia(nome);
        s->prox = simbolos;
        simbolos = s;
    }
    s->valor = NULL;
    fim = &s->valor;
    escreve(nome);
    printf(" =");
    for (; valor; valor = valor->rbnext) {
        *fim = calloc(1, sizeof **fim);
        (*fim)->restype = valor->restype;
        (*fim)->resval = valor->resval;
        printf(" ");
        if (valor->restype == RTSTR) {
            (*fim)->resval.rstring = copia(valor->resval.rstring);
            printf("\"");
            escreve(valor->resval.rstring);
            printf("\"");
        } else {
            printf("%g", valor->resval.rpoint[0]);
        }
        fim = &(*fim)->rbnext;
    }
    printf("\n");
    fflush(stdout);
    return RTNORM;
}

int acedGetSym(const uint16_t *nome, struct resbuf **valor)
{
    struct simbolo *s = procura(nome);
    *valor = s ? s->valor : NULL;
    return s ? RTNORM : RTERROR;
}

/* Stand-in for the native PDF library that part 016 wraps (libDL210PDFLPINVOKE): the object factory
   and exception registrations, and the entry points that part 054's jobs reach. Plain: a document
   is read from the PDF file or stream as far as its objects, pages, page sizes, info dictionary and
   XMP metadata go (every "n g obj" of the file; classic trailer or cross-reference stream
   dictionary; no object streams, no encryption: an encrypted file is refused). Page content is split
   into text, path, image, form and marked-content elements, written back on UpdateContent; a page
   renders as a blank (white) image of its size at the asked resolution; pages are inserted, replaced
   and deleted by copying their objects; Save writes a whole new PDF of the pages held (to a stream,
   after what the stream already holds, as an update that readers take as the file). The optimizer
   Flate-compresses the streams that have no filter; it recompresses no image. PDF/A conversion is a
   copy whose XMP metadata names the part and conformance asked for. Linearization is reported
   from the file but not written. Objects are never freed. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>
#include <wchar.h>
#include <zlib.h>
#include "factories.h"

typedef void (*factory_fn)(void *obj, unsigned char owned);
#define X(T) static factory_fn fac_##T; void SWIGRegister##T##ObjectFactoryCallback_PDFL(factory_fn f) { fac_##T = f; }
FACTORY_TYPES
#undef X
#define MAKE(T, p) (fac_##T((void *)(p), 1))

typedef void (*exception_fn)(int code, wchar_t *message);
static exception_fn raise_fn;
void SWIGRegisterLibraryExceptionCallback_PDFL(exception_fn f) { raise_fn = f; }
/* Strings handed back are left, not freed: the stand-in lets them leak. */
void SWIGFreeMallocdData_PDFL(void *p) { (void)p; }

enum { ERR_OPEN = 1, ERR_FORMAT = 2, ERR_RANGE = 3, ERR_PASSWORD = 4, ERR_SAVE = 5 };

static wchar_t *wdup(const char *s, int len)
{
    wchar_t *w = malloc((len + 1) * sizeof(wchar_t));
    int i;
    for (i = 0; i < len; i++) w[i] = (unsigned char)s[i];
    w[len] = 0;
    return w;
}
static wchar_t *wstr(const char *s) { return wdup(s, (int)strlen(s)); }

static void fail(int code, const char *msg)
{
    if (raise_fn) raise_fn(code, wstr(msg));
}

/* Latin-1 copy of a UTF-32 string from the wrapper. */
static char *narrow(const wchar_t *w)
{
    size_t n = w ? wcslen(w) : 0, i;
    char *s = malloc(n + 1);
    for (i = 0; i < n; i++) s[i] = w[i] < 256 ? (char)w[i] : '?';
    s[n] = 0;
    return s;
}

/* ---- objects ---- */
enum { T_NULL, T_BOOL, T_INT, T_REAL, T_STR, T_NAME, T_ARR, T_DICT, T_STREAM, T_REF };
struct doc;
typedef struct pobj {
    int t, num;            /* num: object number when indirect */
    struct doc *doc;
    double n;              /* bool, int, real; ref: object number */
    char *s; int len;      /* string bytes, name */
    int cnt, cap;          /* array items, dict entries */
    struct pobj **items; char **keys;
    struct pobj *dict;     /* stream */
    unsigned char *data; int dlen;
} pobj;

typedef struct doc {
    char *path;
    pobj **objs; int nobjs;
    pobj *root, *info;
    pobj **pages; int npages;
    int minor, linearized, encrypted;
} doc;

static pobj *mk(int t, doc *d) { pobj *o = calloc(1, sizeof(pobj)); o->t = t; o->doc = d; return o; }
static pobj *mkname(const char *s, doc *d) { pobj *o = mk(T_NAME, d); o->s = strdup(s); o->len = (int)strlen(s); return o; }
static pobj *mknum(double v, doc *d) { pobj *o = mk(T_INT, d); o->n = v; return o; }
static pobj *mkref(int num, doc *d) { pobj *o = mk(T_REF, d); o->n = num; return o; }

static pobj *resolve(pobj *o)
{
    int k = 0;
    while (o && o->t == T_REF && k++ < 32) {
        int num = (int)o->n;
        o = (num > 0 && num < o->doc->nobjs) ? o->doc->objs[num] : NULL;
    }
    return o;
}

static int add_indirect(doc *d, pobj *o)
{
    d->objs = realloc(d->objs, (d->nobjs + 1) * sizeof(pobj *));
    if (d->nobjs == 0) { d->objs[0] = NULL; d->nobjs = 1; d->objs = realloc(d->objs, 2 * sizeof(pobj *)); }
    o->num = d->nobjs;
    d->objs[d->nobjs++] = o;
    return o->num;
}

static void push(pobj *a, const char *key, pobj *v)
{
    if (a->cnt == a->cap) {
        a->cap = a->cap ? a->cap * 2 : 8;
        a->items = realloc(a->items, a->cap * sizeof(pobj *));
        a->keys = realloc(a->keys, a->cap * sizeof(char *));
    }
    a->keys[a->cnt] = key ? strdup(key) : NULL;
    a->items[a->cnt++] = v;
}

static pobj *dget(pobj *d, const char *key)
{
    int i;
    d = resolve(d);
    if (d && d->t == T_STREAM) d = d->dict;
    if (!d || d->t != T_DICT) return NULL;
    for (i = 0; i < d->cnt; i++)
        if (strcmp(d->keys[i], key) == 0) return d->items[i];
    return NULL;
}
static pobj *dgetr(pobj *d, const char *key) { return resolve(dget(d, key)); }

static void dput(pobj *d, const char *key, pobj *v)
{
    int i;
    if (d->t == T_STREAM) d = d->dict;
    for (i = 0; i < d->cnt; i++)
        if (strcmp(d->keys[i], key) == 0) { d->items[i] = v; return; }
    push(d, key, v);
}

static void dremove(pobj *d, const char *key)
{
    int i;
    if (d->t == T_STREAM) d = d->dict;
    for (i = 0; i < d->cnt; i++)
        if (strcmp(d->keys[i], key) == 0) {
            memmove(d->keys + i, d->keys + i + 1, (d->cnt - i - 1) * sizeof(char *));
            memmove(d->items + i, d->items + i + 1, (d->cnt - i - 1) * sizeof(pobj *));
            d->cnt--;
            return;
        }
}

static int isname(pobj *o, const char *s) { o = resolve(o); return o && o->t == T_NAME && strcmp(o->s, s) == 0; }
static double numof(pobj *o) { o = resolve(o); return o && (o->t == T_INT || o->t == T_REAL) ? o->n : 0; }

/* ---- lexer and parser ---- */
typedef struct { const unsigned char *b; int n, p; doc *d; } lex;

static int isws(int c) { return c == ' ' || c == '\n' || c == '\r' || c == '\t' || c == '\f' || c == 0; }
static int isdelim(int c) { return strchr("()<>[]{}/%", c) != NULL && c != 0; }
static void skipws(lex *l)
{
    while (l->p < l->n) {
        if (isws(l->b[l->p])) l->p++;
        else if (l->b[l->p] == '%') { while (l->p < l->n && l->b[l->p] != '\n' && l->b[l->p] != '\r') l->p++; }
        else break;
    }
}
static int hexval(int c) { return c >= '0' && c <= '9' ? c - '0' : c >= 'a' && c <= 'f' ? c - 'a' + 10 : c >= 'A' && c <= 'F' ? c - 'A' + 10 : -1; }

static pobj *parse(lex *l);

static pobj *parse_string(lex *l)
{
    pobj *o = mk(T_STR, l->d);
    char *s = malloc(l->n - l->p + 1);
    int len = 0, depth = 1;
    l->p++;
    while (l->p < l->n && depth > 0) {
        int c = l->b[l->p++];
        if (c == '(') depth++;
        else if (c == ')') { if (--depth == 0) break; }
        else if (c == '\\' && l->p < l->n) {
            c = l->b[l->p++];
            switch (c) {
            case 'n': c = '\n'; break; case 'r': c = '\r'; break; case 't': c = '\t'; break;
            case 'b': c = '\b'; break; case 'f': c = '\f'; break;
            case '\r': if (l->p < l->n && l->b[l->p] == '\n') l->p++; continue;
            case '\n': continue;
            default:
                if (c >= '0' && c <= '7') {
                    int v = c - '0', k;
                    for (k = 0; k < 2 && l->p < l->n && l->b[l->p] >= '0' && l->b[l->p] <= '7'; k++) v = v * 8 + l->b[l->p++] - '0';
                    c = v & 255;
                }
            }
        }
        s[len++] = (char)c;
    }
    o->s = s; o->len = len;
    return o;
}

static pobj *parse_hex(lex *l)
{
    pobj *o = mk(T_STR, l->d);
    char *s = malloc((l->n - l->p) / 2 + 2);
    int len = 0, hi = -1;
    l->p++;
    while (l->p < l->n && l->b[l->p] != '>') {
        int v = hexval(l->b[l->p++]);
        if (v < 0) continue;
        if (hi < 0) hi = v; else { s[len++] = (char)(hi * 16 + v); hi = -1; }
    }
    if (hi >= 0) s[len++] = (char)(hi * 16);
    l->p++;
    o->s = s; o->len = len;
    return o;
}

static char *read_name(lex *l)
{
    char *s = malloc(l->n - l->p + 1);
    int len = 0;
    l->p++;
    while (l->p < l->n && !isws(l->b[l->p]) && !isdelim(l->b[l->p])) {
        int c = l->b[l->p++];
        if (c == '#' && l->p + 1 < l->n && hexval(l->b[l->p]) >= 0 && hexval(l->b[l->p + 1]) >= 0) {
            c = hexval(l->b[l->p]) * 16 + hexval(l->b[l->p + 1]);
            l->p += 2;
        }
        s[len++] = (char)c;
    }
    s[len] = 0;
    return s;
}

/* A bare word (number, keyword); returns its length at l->p without moving. */
static int word_len(lex *l)
{
    int k = l->p;
    while (k < l->n && !isws(l->b[k]) && !isdelim(l->b[k])) k++;
    return k - l->p;
}

static pobj *parse(lex *l)
{
    int c, wl;
    skipws(l);
    if (l->p >= l->n) return NULL;
    c = l->b[l->p];
    if (c == '(') return parse_string(l);
    if (c == '/') { pobj *o = mk(T_NAME, l->d); o->s = read_name(l); o->len = (int)strlen(o->s); return o; }
    if (c == '[') {
        pobj *a = mk(T_ARR, l->d);
        l->p++;
        for (;;) {
            pobj *v;
            skipws(l);
            if (l->p >= l->n) break;
            if (l->b[l->p] == ']') { l->p++; break; }
            v = parse(l);
            if (!v) { l->p++; continue; }
            push(a, NULL, v);
        }
        return a;
    }
    if (c == '<' && l->p + 1 < l->n && l->b[l->p + 1] == '<') {
        pobj *d = mk(T_DICT, l->d);
        l->p += 2;
        for (;;) {
            char *key;
            pobj *v;
            skipws(l);
            if (l->p >= l->n) break;
            if (l->b[l->p] == '>') { l->p += 2; break; }
            if (l->b[l->p] != '/') { l->p++; continue; }
            key = read_name(l);
            v = parse(l);
            if (v && v->t != T_NULL) dput(d, key, v);
            free(key);
        }
        return d;
    }
    if (c == '<') return parse_hex(l);
    wl = word_len(l);
    if (wl == 0) { l->p++; return NULL; }
    if ((c >= '0' && c <= '9') || c == '-' || c == '+' || c == '.') {
        char buf[64];
        int save, isint = 1, k;
        snprintf(buf, sizeof buf, "%.*s", wl < 63 ? wl : 63, l->b + l->p);
        for (k = 0; buf[k]; k++) if (buf[k] == '.') isint = 0;
        l->p += wl;
        if (isint) {
            /* "n g R" */
            save = l->p;
            skipws(l);
            if (l->p < l->n && l->b[l->p] >= '0' && l->b[l->p] <= '9') {
                int gl = word_len(l);
                int p2 = l->p + gl;
                l->p = p2;
                skipws(l);
                if (l->p < l->n && l->b[l->p] == 'R' && (l->p + 1 >= l->n || isws(l->b[l->p + 1]) || isdelim(l->b[l->p + 1]))) {
                    l->p++;
                    return mkref(atoi(buf), l->d);
                }
            }
            l->p = save;
            return mknum(atof(buf), l->d);
        }
        { pobj *o = mknum(atof(buf), l->d); o->t = T_REAL; return o; }
    }
    if (wl == 4 && memcmp(l->b + l->p, "true", 4) == 0) { pobj *o = mk(T_BOOL, l->d); o->n = 1; l->p += 4; return o; }
    if (wl == 5 && memcmp(l->b + l->p, "false", 5) == 0) { pobj *o = mk(T_BOOL, l->d); l->p += 5; return o; }
    if (wl == 4 && memcmp(l->b + l->p, "null", 4) == 0) { l->p += 4; return mk(T_NULL, l->d); }
    return NULL; /* a keyword: the caller looks at it */
}

static unsigned char *memfind(const unsigned char *b, int n, const char *s, int from)
{
    int k = (int)strlen(s), i;
    for (i = from; i + k <= n; i++)
        if (b[i] == (unsigned char)s[0] && memcmp(b + i, s, k) == 0) return (unsigned char *)b + i;
    return NULL;
}

/* Reads every "n g obj ... endobj" of the file; later definitions win. */
static doc *read_pdf(const unsigned char *b, int n)
{
    doc *d = calloc(1, sizeof(doc));
    lex l = { b, n, 0, d };
    pobj *trailer = NULL;
    int i;
    unsigned char *h = memfind(b, n < 1024 ? n : 1024, "%PDF-1.", 0);
    if (!h) return NULL;
    d->minor = h[7] - '0';
    d->linearized = memfind(b, n < 1024 ? n : 1024, "/Linearized", 0) != NULL;
    d->nobjs = 1;
    d->objs = calloc(1, sizeof(pobj *));
    for (i = 0; i + 3 < n; i++) {
        int s, num, e;
        pobj *o;
        if (!(b[i] == 'o' && b[i + 1] == 'b' && b[i + 2] == 'j' && (i + 3 >= n || isws(b[i + 3]) || isdelim(b[i + 3])))) continue;
        /* back over "num gen " */
        s = i - 1;
        while (s >= 0 && isws(b[s])) s--;
        while (s >= 0 && b[s] >= '0' && b[s] <= '9') s--;
        while (s >= 0 && isws(b[s])) s--;
        e = s;
        while (s >= 0 && b[s] >= '0' && b[s] <= '9') s--;
        if (e == s) continue;
        num = atoi((const char *)b + s + 1);
        if (num <= 0 || num > 10000000) continue;
        l.p = i + 3;
        o = parse(&l);
        if (!o) continue;
        skipws(&l);
        if (l.p + 6 < n && memcmp(b + l.p, "stream", 6) == 0) {
            int start = l.p + 6, len;
            pobj *st = mk(T_STREAM, d);
            unsigned char *end;
            if (b[start] == '\r') start++;
            if (b[start] == '\n') start++;
            len = (int)numof(dget(o, "Length"));
            if (!(dget(o, "Length") && dget(o, "Length")->t == T_INT && start + len <= n && memfind(b, start + len + 12 < n ? start + len + 12 : n, "endstream", start + len))) {
                /* the length is an indirect object (set right below, once all are read) or wrong:
                   the data ends with the end of line before "endstream" */
                end = memfind(b, n, "endstream", start);
                len = end ? (int)(end - b) - start : 0;
                if (len > 0 && b[start + len - 1] == '\n') len--;
                if (len > 0 && b[start + len - 1] == '\r') len--;
            }
            st->dict = o;
            st->data = malloc(len + 1);
            memcpy(st->data, b + start, len);
            st->dlen = len;
            o = st;
            l.p = start + len;
        }
        while (num >= d->nobjs) { d->objs = realloc(d->objs, (d->nobjs + 1) * sizeof(pobj *)); d->objs[d->nobjs++] = NULL; }
        o->num = num;
        d->objs[num] = o;
        if (o->t == T_STREAM && isname(dget(o, "Type"), "XRef")) trailer = o->dict;
        i = l.p - 1;
    }
    for (i = 1; i < d->nobjs; i++) {
        pobj *st = d->objs[i], *len = st && st->t == T_STREAM ? dget(st, "Length") : NULL;
        if (len && len->t == T_REF && resolve(len) && resolve(len)->t == T_INT && numof(len) <= st->dlen) st->dlen = (int)numof(len);
    }
    {
        unsigned char *t = NULL, *p = (unsigned char *)b;
        while ((p = memfind(b, n, "trailer", (int)(p - b))) != NULL) { t = p; p++; }
        if (t) { l.p = (int)(t - b) + 7; trailer = parse(&l); }
    }
    if (!trailer || trailer->t != T_DICT) return NULL;
    d->root = dgetr(trailer, "Root");
    d->info = dgetr(trailer, "Info");
    d->encrypted = dget(trailer, "Encrypt") != NULL;
    if (!d->root || d->root->t != T_DICT) return NULL;
    if (dgetr(d->root, "Version") && dgetr(d->root, "Version")->t == T_NAME) {
        const char *v = dgetr(d->root, "Version")->s;
        if (strlen(v) == 3 && v[2] - '0' > d->minor) d->minor = v[2] - '0';
    }
    return d;
}

static const char *inherit[] = { "MediaBox", "CropBox", "Resources", "Rotate" };

static void collect_pages(doc *d, pobj *node, pobj *parent, int depth)
{
    pobj *kids;
    int i;
    node = resolve(node);
    if (!node || node->t != T_DICT || depth > 64) return;
    if (parent)
        for (i = 0; i < 4; i++)
            if (!dget(node, inherit[i]) && dget(parent, inherit[i])) dput(node, inherit[i], dget(parent, inherit[i]));
    kids = dgetr(node, "Kids");
    if (kids && kids->t == T_ARR && !isname(dget(node, "Type"), "Page")) {
        for (i = 0; i < kids->cnt; i++) collect_pages(d, kids->items[i], node, depth + 1);
        return;
    }
    d->pages = realloc(d->pages, (d->npages + 1) * sizeof(pobj *));
    d->pages[d->npages++] = node;
}

static doc *open_bytes(const unsigned char *b, int n, const char *path)
{
    doc *d = read_pdf(b, n);
    if (!d) { fail(ERR_FORMAT, "The file is not a PDF document or is damaged."); return NULL; }
    if (d->encrypted) { fail(ERR_PASSWORD, "The document is encrypted: a password is required to open it."); return NULL; }
    collect_pages(d, dget(d->root, "Pages"), NULL, 0);
    d->path = path ? strdup(path) : NULL;
    return d;
}

static unsigned char *read_file(const char *path, int *n)
{
    FILE *f = fopen(path, "rb");
    unsigned char *b;
    long len;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    len = ftell(f);
    fseek(f, 0, SEEK_SET);
    b = malloc(len + 1);
    *n = (int)fread(b, 1, len, f);
    fclose(f);
    return b;
}

/* ---- stream data ---- */
static unsigned char *inflate_data(const unsigned char *in, int n, int *outlen)
{
    z_stream z;
    int cap = n * 4 + 1024, r;
    unsigned char *out = malloc(cap);
    memset(&z, 0, sizeof z);
    inflateInit(&z);
    z.next_in = (unsigned char *)in; z.avail_in = n;
    for (;;) {
        z.next_out = out + z.total_out; z.avail_out = cap - (int)z.total_out;
        r = inflate(&z, Z_NO_FLUSH);
        if (r == Z_STREAM_END || (r != Z_OK && r != Z_BUF_ERROR) || (r == Z_BUF_ERROR && z.avail_in == 0)) break;
        if (z.avail_out == 0) { cap *= 2; out = realloc(out, cap); }
    }
    *outlen = (int)z.total_out;
    inflateEnd(&z);
    return out;
}

/* The decoded bytes of a stream: none or FlateDecode only. */
static unsigned char *decoded(pobj *st, int *len)
{
    pobj *f = dgetr(st, "Filter");
    if (f && f->t == T_ARR && f->cnt == 1) f = resolve(f->items[0]);
    if (!f) { *len = st->dlen; return st->data; }
    if (isname(f, "FlateDecode")) return inflate_data(st->data, st->dlen, len);
    *len = 0;
    return NULL;
}

static void set_data(pobj *st, const unsigned char *b, int n, int compress)
{
    dremove(st, "Filter");
    dremove(st, "DecodeParms");
    if (compress) {
        uLongf cl = compressBound(n);
        st->data = malloc(cl);
        compress2(st->data, &cl, b, n, 9);
        st->dlen = (int)cl;
        dput(st, "Filter", mkname("FlateDecode", st->doc));
    } else {
        st->data = malloc(n + 1);
        memcpy(st->data, b, n);
        st->dlen = n;
    }
}

/* ---- writer ---- */
typedef struct { unsigned char *b; int n, cap; } buf;
static void put(buf *o, const void *p, int n)
{
    if (o->n + n > o->cap) { o->cap = (o->n + n) * 2 + 4096; o->b = realloc(o->b, o->cap); }
    memcpy(o->b + o->n, p, n);
    o->n += n;
}
static void puts_(buf *o, const char *s) { put(o, s, (int)strlen(s)); }
static void putnum(buf *o, double v)
{
    char t[64];
    if (v == (long long)v) snprintf(t, sizeof t, "%lld", (long long)v);
    else {
        int k;
        snprintf(t, sizeof t, "%.5f", v);
        k = (int)strlen(t);
        while (k > 0 && t[k - 1] == '0') t[--k] = 0;
        if (k > 0 && t[k - 1] == '.') t[--k] = 0;
    }
    puts_(o, t);
}
static void putname(buf *o, const char *s)
{
    puts_(o, "/");
    for (; *s; s++) {
        unsigned char c = (unsigned char)*s;
        if (c <= 32 || c >= 127 || c == '#' || isdelim(c)) { char t[4]; snprintf(t, sizeof t, "#%02X", c); puts_(o, t); }
        else put(o, &c, 1);
    }
}

typedef struct { doc *d; int *map; pobj **order; int n; } wctx;

static int wnum(wctx *w, int num)
{
    if (num <= 0 || num >= w->d->nobjs || !w->d->objs[num]) return 0;
    if (!w->map[num]) { w->map[num] = ++w->n; w->order[w->n] = w->d->objs[num]; }
    return w->map[num];
}

static void write_obj(buf *o, pobj *v, wctx *w)
{
    int i;
    char t[8];
    if (!v) { puts_(o, "null"); return; }
    switch (v->t) {
    case T_NULL: puts_(o, "null"); break;
    case T_BOOL: puts_(o, v->n ? "true" : "false"); break;
    case T_INT: case T_REAL: putnum(o, v->n); break;
    case T_NAME: putname(o, v->s); break;
    case T_STR:
        puts_(o, "<");
        for (i = 0; i < v->len; i++) { snprintf(t, sizeof t, "%02X", (unsigned char)v->s[i]); puts_(o, t); }
        puts_(o, ">");
        break;
    case T_ARR:
        puts_(o, "[");
        for (i = 0; i < v->cnt; i++) { if (i) puts_(o, " "); write_obj(o, v->items[i], w); }
        puts_(o, "]");
        break;
    case T_DICT:
        puts_(o, "<<");
        for (i = 0; i < v->cnt; i++) { putname(o, v->keys[i]); puts_(o, " "); write_obj(o, v->items[i], w); puts_(o, "\n"); }
        puts_(o, ">>");
        break;
    case T_STREAM:
        dput(v->dict, "Length", mknum(v->dlen, v->doc));
        write_obj(o, v->dict, w);
        puts_(o, "\nstream\n");
        put(o, v->data, v->dlen);
        puts_(o, "\nendstream");
        break;
    case T_REF: {
        int m = wnum(w, (int)v->n);
        if (!m) puts_(o, "null");
        else { putnum(o, m); puts_(o, " 0 R"); }
        break;
    }
    }
}

static pobj *ref_to(pobj *o)
{
    if (!o->num) add_indirect(o->doc, o);
    return mkref(o->num, o->doc);
}

/* The document's pages under one new page tree, then every object reached from the catalog and
   the info dictionary, renumbered; offsets start at base. */
static buf serialize(doc *d, int base)
{
    buf o = { 0 };
    wctx w;
    pobj *tree = mk(T_DICT, d), *kids = mk(T_ARR, d);
    int i, *offs, xref;
    char t[64];
    pobj *oldtree = dgetr(d->root, "Pages");
    dput(tree, "Type", mkname("Pages", d));
    dput(tree, "Kids", kids);
    dput(tree, "Count", mknum(d->npages, d));
    if (oldtree && oldtree->num) { d->objs[oldtree->num] = tree; tree->num = oldtree->num; }
    for (i = 0; i < d->npages; i++) {
        push(kids, NULL, ref_to(d->pages[i]));
        dput(d->pages[i], "Parent", ref_to(tree));
    }
    dput(d->root, "Pages", ref_to(tree));
    ref_to(d->root);
    if (d->info) ref_to(d->info);
    w.d = d; w.map = calloc(d->nobjs + 1, sizeof(int)); w.order = calloc(d->nobjs + 2, sizeof(pobj *)); w.n = 0;
    snprintf(t, sizeof t, "%%PDF-1.%d\n%%\xE2\xE3\xCF\xD3\n", d->minor > 0 ? d->minor : 4);
    puts_(&o, t);
    wnum(&w, d->root->num);
    if (d->info) wnum(&w, d->info->num);
    offs = calloc(d->nobjs + 2, sizeof(int));
    for (i = 1; i <= w.n; i++) {
        offs[i] = base + o.n;
        snprintf(t, sizeof t, "%d 0 obj\n", i);
        puts_(&o, t);
        write_obj(&o, w.order[i], &w);
        puts_(&o, "\nendobj\n");
    }
    xref = base + o.n;
    snprintf(t, sizeof t, "xref\n0 %d\n0000000000 65535 f \n", w.n + 1);
    puts_(&o, t);
    for (i = 1; i <= w.n; i++) { snprintf(t, sizeof t, "%010d 00000 n \n", offs[i]); puts_(&o, t); }
    snprintf(t, sizeof t, "trailer\n<</Size %d /Root %d 0 R", w.n + 1, w.map[d->root->num]);
    puts_(&o, t);
    if (d->info) { snprintf(t, sizeof t, " /Info %d 0 R", w.map[d->info->num]); puts_(&o, t); }
    snprintf(t, sizeof t, ">>\nstartxref\n%d\n%%%%EOF\n", xref);
    puts_(&o, t);
    return o;
}

static int save_to(doc *d, const char *path)
{
    buf o = serialize(d, 0);
    FILE *f = path ? fopen(path, "wb") : NULL;
    if (!f) { fail(ERR_SAVE, "The document cannot be saved to that path."); return 0; }
    fwrite(o.b, 1, o.n, f);
    fclose(f);
    return 1;
}

/* ---- copying objects between documents ---- */
static pobj *copy_obj(pobj *v, doc *dst, int *map, doc *src)
{
    pobj *c;
    int i;
    if (!v) return NULL;
    if (v->t == T_REF) {
        int num = (int)v->n;
        pobj *t = resolve(v);
        if (!t) return mk(T_NULL, dst);
        if (!map[num]) {
            pobj *cp;
            map[num] = -1;
            cp = copy_obj(t, dst, map, src);
            add_indirect(dst, cp);
            map[num] = cp->num;
        }
        if (map[num] < 0) return mk(T_NULL, dst);
        return mkref(map[num], dst);
    }
    c = mk(v->t, dst);
    c->n = v->n;
    if (v->s) { c->s = malloc(v->len + 1); memcpy(c->s, v->s, v->len + 1 > 0 ? v->len : 0); c->s[v->len] = 0; c->len = v->len; }
    for (i = 0; i < v->cnt; i++) {
        if (v->t == T_DICT && (strcmp(v->keys[i], "Parent") == 0 || strcmp(v->keys[i], "P") == 0)) continue;
        push(c, v->keys[i], copy_obj(v->items[i], dst, map, src));
    }
    if (v->t == T_STREAM) {
        c->dict = copy_obj(v->dict, dst, map, src);
        c->data = v->data; c->dlen = v->dlen;
    }
    return c;
}

static pobj *import_obj(pobj *v, doc *dst)
{
    int *map;
    pobj *c;
    if (!v || v->doc == dst) return v;
    map = calloc(v->doc->nobjs + 1, sizeof(int));
    if (v->num) {
        pobj *r = mkref(v->num, v->doc);
        c = resolve(copy_obj(r, dst, map, v->doc));
    } else c = copy_obj(v, dst, map, v->doc);
    free(map);
    return c;
}

static int insert_pages(doc *d, int after, doc *src, int start, int count)
{
    int *map, i;
    if (count == -3) count = src->npages - start;
    if (start < 0 || count < 0 || start + count > src->npages || after < -1 || after >= d->npages) { fail(ERR_RANGE, "Page range is out of bounds."); return 0; }
    map = calloc(src->nobjs + 1, sizeof(int));
    d->pages = realloc(d->pages, (d->npages + count) * sizeof(pobj *));
    memmove(d->pages + after + 1 + count, d->pages + after + 1, (d->npages - after - 1) * sizeof(pobj *));
    for (i = 0; i < count; i++) {
        pobj *p = src->pages[start + i], *c;
        if (p->num) c = resolve(copy_obj(mkref(p->num, src), d, map, src));
        else { c = copy_obj(p, d, map, src); add_indirect(d, c); }
        d->pages[after + 1 + i] = c;
    }
    d->npages += count;
    free(map);
    return 1;
}

/* ---- content elements ---- */
enum { E_TEXT, E_PATH, E_IMAGE, E_FORM, E_CONTAINER, E_GROUP };
struct content;
typedef struct elem {
    int kind;
    double m[6];
    char *ops; int opslen;      /* text, path: state, colour and the element's own operators */
    pobj *xobj, *res;           /* image, form; the resources the element was read with */
    struct content *content;    /* container, group, form */
    char *tag;
    char fillcs[64], strokecs[64];
    int w, h, comps;            /* rendered page image */
} elem;
typedef struct content { int n, cap; elem **e; } content;

static void cadd(content *c, elem *e, int at)
{
    if (c->n == c->cap) { c->cap = c->cap ? c->cap * 2 : 8; c->e = realloc(c->e, c->cap * sizeof(elem *)); }
    if (at < 0 || at > c->n) at = c->n;
    memmove(c->e + at + 1, c->e + at, (c->n - at) * sizeof(elem *));
    c->e[at] = e;
    c->n++;
}

static void matmul(const double *a, const double *b, double *r)
{
    double t[6];
    t[0] = a[0] * b[0] + a[1] * b[2]; t[1] = a[0] * b[1] + a[1] * b[3];
    t[2] = a[2] * b[0] + a[3] * b[2]; t[3] = a[2] * b[1] + a[3] * b[3];
    t[4] = a[4] * b[0] + a[5] * b[2] + b[4]; t[5] = a[4] * b[1] + a[5] * b[3] + b[5];
    memcpy(r, t, sizeof t);
}

typedef struct gstate { double m[6]; char fill[128], stroke[128], other[512], fillcs[64], strokecs[64]; } gstate;

static void parse_content(const unsigned char *b, int n, pobj *res, content *top);

/* A text or path element: the transformation, graphics state and colours that stand when it is
   drawn, then its own operators. */
static void add_ops_elem(content *c, int kind, gstate *g, const unsigned char *ops, int n, pobj *res)
{
    elem *e = calloc(1, sizeof(elem));
    char m[200];
    int sl;
    snprintf(m, sizeof m, "%.5f %.5f %.5f %.5f %.5f %.5f cm\n", g->m[0], g->m[1], g->m[2], g->m[3], g->m[4], g->m[5]);
    sl = (int)(strlen(m) + strlen(g->other) + strlen(g->fill) + strlen(g->stroke));
    e->kind = kind;
    memcpy(e->m, g->m, sizeof e->m);
    e->ops = malloc(sl + n + 4);
    sprintf(e->ops, "%s%s%s%s", m, g->other, g->fill, g->stroke);
    memcpy(e->ops + sl, ops, n);
    e->opslen = sl + n;
    strcpy(e->fillcs, g->fillcs); strcpy(e->strokecs, g->strokecs);
    e->res = res;
    cadd(c, e, -1);
}

static content *form_content(elem *e)
{
    if (!e->content) {
        int len;
        unsigned char *data = decoded(e->xobj, &len);
        pobj *res = dgetr(e->xobj, "Resources");
        e->content = calloc(1, sizeof(content));
        if (data) parse_content(data, len, res ? res : e->res, e->content);
    }
    return e->content;
}

static void strapp(char *dst, int cap, const unsigned char *s, int n)
{
    int k = (int)strlen(dst);
    if (k + n + 2 < cap) { memcpy(dst + k, s, n); dst[k + n] = '\n'; dst[k + n + 1] = 0; }
}

static void parse_content(const unsigned char *b, int n, pobj *res, content *top)
{
    lex l = { b, n, 0, NULL };
    gstate st[64];
    int sp = 0, opstart = 0, pathstart = -1, textstart = -1, csp = 0;
    content *cs[32];
    double nums[6];
    int nnums = 0;
    char lastname[256] = "";
    doc *d = res ? res->doc : NULL;
    l.d = d;
    memset(&st[0], 0, sizeof(gstate));
    st[0].m[0] = st[0].m[3] = 1;
    strcpy(st[0].fillcs, "DeviceGray"); strcpy(st[0].strokecs, "DeviceGray");
    cs[0] = top;
    for (;;) {
        int wl, c;
        skipws(&l);
        if (l.p >= n) break;
        c = b[l.p];
        wl = word_len(&l);
        if (c == '/' || c == '(' || c == '<' || c == '[' || ((c >= '0' && c <= '9') || c == '-' || c == '+' || c == '.')) {
            pobj *o;
            if (textstart < 0 && pathstart < 0 && nnums == 0 && !lastname[0]) opstart = l.p;
            o = parse(&l);
            if (o && (o->t == T_INT || o->t == T_REAL)) { if (nnums < 6) nums[nnums] = o->n; nnums++; }
            if (o && o->t == T_NAME) snprintf(lastname, sizeof lastname, "%s", o->s);
            if (!o) l.p++;
            continue;
        }
        if (wl == 0) { l.p++; continue; }
        {
            char op[8];
            gstate *g = &st[sp];
            int opend = l.p + wl;
            snprintf(op, sizeof op, "%.*s", wl < 7 ? wl : 7, b + l.p);
            l.p = opend;
            if (textstart >= 0) {
                if (strcmp(op, "ET") == 0) {
                    add_ops_elem(cs[csp], E_TEXT, g, b + textstart, opend - textstart, res);
                    textstart = -1;
                }
            } else if (strcmp(op, "BT") == 0) {
                textstart = opend - 2;
            } else if (strcmp(op, "q") == 0) {
                if (sp < 63) { st[sp + 1] = st[sp]; sp++; }
            } else if (strcmp(op, "Q") == 0) {
                if (sp > 0) sp--;
            } else if (strcmp(op, "cm") == 0 && nnums >= 6) {
                matmul(nums, g->m, g->m);
            } else if (strcmp(op, "g") == 0 || strcmp(op, "rg") == 0 || strcmp(op, "k") == 0 || strcmp(op, "sc") == 0 || strcmp(op, "scn") == 0 || strcmp(op, "cs") == 0) {
                if (op[0] == 'g') strcpy(g->fillcs, "DeviceGray");
                else if (op[0] == 'r') strcpy(g->fillcs, "DeviceRGB");
                else if (op[0] == 'k') strcpy(g->fillcs, "DeviceCMYK");
                else if (strcmp(op, "cs") == 0) { snprintf(g->fillcs, sizeof g->fillcs, "%s", lastname); g->fill[0] = 0; }
                if (strcmp(op, "cs") != 0 && strncmp(op, "sc", 2) != 0) g->fill[0] = 0;
                strapp(g->fill, sizeof g->fill, b + opstart, opend - opstart);
            } else if (strcmp(op, "G") == 0 || strcmp(op, "RG") == 0 || strcmp(op, "K") == 0 || strcmp(op, "SC") == 0 || strcmp(op, "SCN") == 0 || strcmp(op, "CS") == 0) {
                if (op[0] == 'G') strcpy(g->strokecs, "DeviceGray");
                else if (op[0] == 'R') strcpy(g->strokecs, "DeviceRGB");
                else if (op[0] == 'K') strcpy(g->strokecs, "DeviceCMYK");
                else if (strcmp(op, "CS") == 0) { snprintf(g->strokecs, sizeof g->strokecs, "%s", lastname); g->stroke[0] = 0; }
                if (strcmp(op, "CS") != 0 && strncmp(op, "SC", 2) != 0) g->stroke[0] = 0;
                strapp(g->stroke, sizeof g->stroke, b + opstart, opend - opstart);
            } else if (strchr("wJjMdi", op[0]) && (op[1] == 0) ) {
                strapp(g->other, sizeof g->other, b + opstart, opend - opstart);
            } else if (strcmp(op, "ri") == 0 || strcmp(op, "gs") == 0) {
                strapp(g->other, sizeof g->other, b + opstart, opend - opstart);
            } else if (strcmp(op, "m") == 0 || strcmp(op, "l") == 0 || strcmp(op, "c") == 0 || strcmp(op, "v") == 0 || strcmp(op, "y") == 0 || strcmp(op, "h") == 0 || strcmp(op, "re") == 0 || strcmp(op, "W") == 0 || strcmp(op, "W*") == 0) {
                if (pathstart < 0) pathstart = opstart;
                nnums = 0; lastname[0] = 0;
                continue;
            } else if (strchr("SsfFBbn", op[0]) && pathstart >= 0) {
                add_ops_elem(cs[csp], E_PATH, g, b + pathstart, opend - pathstart, res);
                pathstart = -1;
            } else if (strcmp(op, "Do") == 0 && res) {
                pobj *xo = dgetr(dgetr(res, "XObject"), lastname);
                if (xo && xo->t == T_STREAM) {
                    elem *e = calloc(1, sizeof(elem));
                    e->kind = isname(dget(xo, "Subtype"), "Image") ? E_IMAGE : E_FORM;
                    memcpy(e->m, g->m, sizeof e->m);
                    e->xobj = xo;
                    e->res = res;
                    cadd(cs[csp], e, -1);
                }
            } else if ((strcmp(op, "BMC") == 0 || strcmp(op, "BDC") == 0) && csp < 31) {
                elem *e = calloc(1, sizeof(elem));
                e->kind = E_CONTAINER;
                e->content = calloc(1, sizeof(content));
                /* the tag is the first name of the operands */
                {
                    lex t = { b, opend, opstart, d };
                    pobj *tag = parse(&t);
                    e->tag = strdup(tag && tag->t == T_NAME ? tag->s : "Span");
                }
                memcpy(e->m, g->m, sizeof e->m);
                cadd(cs[csp], e, -1);
                cs[++csp] = e->content;
            } else if (strcmp(op, "EMC") == 0) {
                if (csp > 0) csp--;
            }
            nnums = 0; lastname[0] = 0;
            if (pathstart < 0) opstart = l.p;
        }
    }
}

/* The fonts, graphics states, colour spaces, patterns and shadings that a text or path may name,
   taken into the page's resources (imported from the element's document). */
static void merge_resources(pobj *pres, pobj *from, doc *d)
{
    static const char *cats[] = { "Font", "ExtGState", "ColorSpace", "Pattern", "Shading" };
    int k, i;
    if (!from) return;
    from = resolve(from);
    if (!from || from == pres) return;
    for (k = 0; k < 5; k++) {
        pobj *src = dgetr(from, cats[k]), *dst;
        if (!src || src->t != T_DICT) continue;
        dst = dgetr(pres, cats[k]);
        if (!dst) { dst = mk(T_DICT, d); dput(pres, cats[k], dst); }
        for (i = 0; i < src->cnt; i++)
            if (!dget(dst, src->keys[i])) {
                pobj *v = src->items[i];
                dput(dst, src->keys[i], v->doc == d ? v : (resolve(v) ? ref_to(import_obj(resolve(v), d)) : mk(T_NULL, d)));
            }
    }
}

static int xcount;
static void write_content(buf *o, content *c, pobj *pres, doc *d)
{
    int i;
    char t[64];
    for (i = 0; i < c->n; i++) {
        elem *e = c->e[i];
        switch (e->kind) {
        case E_TEXT: case E_PATH:
            puts_(o, "q ");
            put(o, e->ops, e->opslen);
            puts_(o, "\nQ\n");
            merge_resources(pres, e->res, d);
            break;
        case E_IMAGE: case E_FORM: {
            pobj *xo = import_obj(e->xobj, d), *xd = dgetr(pres, "XObject");
            int k;
            if (e->kind == E_FORM && e->content) {
                buf fb = { 0 };
                pobj *fres = dgetr(xo, "Resources");
                if (!fres) { fres = mk(T_DICT, d); dput(xo, "Resources", fres); }
                write_content(&fb, e->content, fres, d);
                set_data(xo, fb.b ? fb.b : (unsigned char *)"", fb.n, 0);
            }
            if (!xd) { xd = mk(T_DICT, d); dput(pres, "XObject", xd); }
            snprintf(t, sizeof t, "SX%d", ++xcount);
            dput(xd, t, ref_to(xo));
            puts_(o, "q ");
            for (k = 0; k < 6; k++) { putnum(o, e->m[k]); puts_(o, " "); }
            puts_(o, "cm ");
            putname(o, t);
            puts_(o, " Do Q\n");
            break;
        }
        case E_CONTAINER:
            putname(o, e->tag ? e->tag : "Span");
            puts_(o, " BMC\n");
            write_content(o, e->content, pres, d);
            puts_(o, "EMC\n");
            break;
        case E_GROUP:
            puts_(o, "q\n");
            write_content(o, e->content, pres, d);
            puts_(o, "Q\n");
            break;
        }
    }
}

/* ---- wrapper handles ---- */
typedef struct { doc *d; pobj *page; content *content; } page_h;
typedef struct { char name[64]; } cs_h;
typedef struct { int h, v; char cs[64]; } pip_h;
typedef struct { char **s; int n; } strvec;
typedef struct { unsigned char *b; int n, cap; } bytevec;
typedef void *(*sf_read)(unsigned int);
typedef void (*sf_write)(void *);
typedef unsigned long long (*sf_u64)(void);
typedef void (*sf_seek)(unsigned long long);
typedef struct { sf_read read; sf_write write; sf_u64 eof; sf_seek seek; sf_u64 pos; void *call; } streamfile;
typedef unsigned char (*enum_fn)(void *, void *);
typedef struct { enum_fn call; } enumproc;

static void make_obj(pobj *o)
{
    o = resolve(o);
    if (!o) return;
    switch (o->t) {
    case T_DICT: MAKE(PDFDict, o); break;
    case T_STREAM: MAKE(PDFStream, o); break;
    case T_NAME: MAKE(PDFName, o); break;
    case T_STR: MAKE(PDFString, o); break;
    case T_BOOL: MAKE(PDFBoolean, o); break;
    case T_INT: MAKE(PDFInteger, o); break;
    case T_REAL: MAKE(PDFReal, o); break;
    case T_ARR: MAKE(PDFArray, o); break;
    default: break;
    }
}

static void make_elem(elem *e)
{
    switch (e->kind) {
    case E_TEXT: MAKE(Text, e); break;
    case E_PATH: MAKE(Path, e); break;
    case E_IMAGE: MAKE(Image, e); break;
    case E_FORM: MAKE(Form, e); break;
    case E_CONTAINER: MAKE(Container, e); break;
    default: MAKE(Group, e); break;
    }
}

static void make_cs(const char *name)
{
    cs_h *c = calloc(1, sizeof(cs_h));
    snprintf(c->name, sizeof c->name, "%s", name);
    MAKE(NamedColorSpace, c);
}

/* SWIG upcasts: a handle is the same pointer for every base class. */
#define UPCAST(T) void *T##_SWIGUpcast(void *p) { return p; }
UPCAST(Image) UPCAST(Path) UPCAST(Text) UPCAST(Form) UPCAST(Container) UPCAST(Group) UPCAST(PDFDict)
UPCAST(PDFString) UPCAST(PDFName) UPCAST(PDFStream) UPCAST(PDFBoolean) UPCAST(NamedColorSpace) UPCAST(LinkAnnotation)
UPCAST(PDFInteger) UPCAST(PDFReal) UPCAST(PDFArray)
#undef UPCAST

/* Nothing is freed: handles stay valid as long as the process runs. */
#define NOFREE(T) void delete_##T(void *p) { (void)p; }
NOFREE(Library) NOFREE(StringVector) NOFREE(Document) NOFREE(CDotNetStreamFile) NOFREE(ByteVector) NOFREE(Page)
NOFREE(Rect) NOFREE(Content) NOFREE(Element) NOFREE(Image) NOFREE(Path) NOFREE(Text) NOFREE(Form) NOFREE(Container)
NOFREE(Group) NOFREE(Matrix) NOFREE(GraphicState) NOFREE(Color) NOFREE(ColorSpace) NOFREE(NamedColorSpace)
NOFREE(PDFObject) NOFREE(PDFDict) NOFREE(PDFString) NOFREE(PDFName) NOFREE(PDFStream) NOFREE(PDFBoolean)
NOFREE(PDFInteger) NOFREE(PDFReal) NOFREE(PDFArray) NOFREE(PDFObjectPtrVector) NOFREE(PageImageParams)
NOFREE(PDFOptimizer) NOFREE(PDFAConvertParams) NOFREE(PDFObjectEnumProc) NOFREE(Annotation) NOFREE(LinkAnnotation)
NOFREE(Action)
#undef NOFREE
#define NOCHILDREN(T) void T##_DisposeChildren(void *p) { (void)p; }
NOCHILDREN(Document) NOCHILDREN(CDotNetStreamFile) NOCHILDREN(Element) NOCHILDREN(Image) NOCHILDREN(Container)
NOCHILDREN(Group) NOCHILDREN(ColorSpace) NOCHILDREN(GraphicState) NOCHILDREN(PDFObject) NOCHILDREN(PDFName)
NOCHILDREN(PDFObjectEnumProc)
#undef NOCHILDREN

/* Library */
static char *temp_path;
void *new_Library(strvec *fonts, wchar_t *cmap, wchar_t *unicode, wchar_t *profiles, int flags)
{
    void *lib = calloc(1, 16);
    (void)fonts; (void)cmap; (void)unicode; (void)profiles; (void)flags;
    MAKE(Library, lib);
    return lib;
}
void Library_DefaultTempPath_set(void *lib, wchar_t *path) { (void)lib; temp_path = path ? narrow(path) : NULL; }
void Library_Terminate(void *lib) { (void)lib; }
wchar_t *Library_APDFLVersion_get(void) { return wstr("PDFL stand-in 1.0"); }

void *new_StringVector__SWIG_0(void) { return calloc(1, sizeof(strvec)); }
void StringVector_Add(strvec *v, wchar_t *s) { v->s = realloc(v->s, (v->n + 1) * sizeof(char *)); v->s[v->n++] = narrow(s); }

void *new_ByteVector__SWIG_0(void) { return calloc(1, sizeof(bytevec)); }
void ByteVector_Add(bytevec *v, unsigned char x) { buf *b = (buf *)v; put(b, &x, 1); }
int ByteVector_Count_get(bytevec *v) { return v->n; }
void *ByteVector_Base_get(bytevec *v) { return v->b; }

void *new_CDotNetStreamFile(void) { return calloc(1, sizeof(streamfile)); }
void CDotNetStreamFile_director_connect(streamfile *f, sf_read r, sf_write w, sf_u64 eof, sf_seek seek, sf_u64 pos, void *call)
{
    f->read = r; f->write = w; f->eof = eof; f->seek = seek; f->pos = pos; f->call = call;
}

/* Document */
void *new_Document__SWIG_0(void)
{
    doc *d = calloc(1, sizeof(doc));
    d->nobjs = 1;
    d->objs = calloc(1, sizeof(pobj *));
    d->minor = 7;
    d->root = mk(T_DICT, d);
    dput(d->root, "Type", mkname("Catalog", d));
    add_indirect(d, d->root);
    MAKE(Document, d);
    return d;
}

void *new_Document__SWIG_1(wchar_t *wpath)
{
    char *path = narrow(wpath);
    int n;
    unsigned char *b = read_file(path, &n);
    doc *d;
    if (!b) { fail(ERR_OPEN, "The file cannot be opened: it does not exist or cannot be read."); return NULL; }
    d = open_bytes(b, n, path);
    if (d) MAKE(Document, d);
    return d;
}

void *new_Document__SWIG_4(streamfile *f)
{
    unsigned long long n = f->eof();
    bytevec *v;
    doc *d;
    f->seek(0);
    v = f->read((unsigned int)n);
    d = open_bytes(v ? v->b : NULL, v ? v->n : 0, NULL);
    if (d) MAKE(Document, d);
    return d;
}

void Document_Save__SWIG_0(doc *d, int flags, wchar_t *path) { (void)flags; save_to(d, narrow(path)); }
void Document_Save__SWIG_2(doc *d, int flags)
{
    (void)flags;
    if (!d->path) { fail(ERR_SAVE, "The document has no file to be saved to."); return; }
    save_to(d, d->path);
}
/* A stream can't be shortened through the wrapper: the document is written after what the stream
   holds, and its cross-reference table, the last in the stream, is the one readers take. */
void Document_Save__SWIG_5(doc *d, int flags, streamfile *f)
{
    unsigned long long end = f->eof();
    buf o;
    (void)flags;
    f->seek(end);
    o = serialize(d, (int)end);
    f->write(&o);
}
void Document_Save__SWIG_4(doc *d, int flags, streamfile *f, void *progress, void *cancel)
{
    (void)progress; (void)cancel;
    Document_Save__SWIG_5(d, flags, f);
}
void Document_Close(doc *d) { (void)d; }
int Document_NumPages_get(doc *d) { return d->npages; }

void Document_GetPage(doc *d, int n)
{
    page_h *p;
    if (n < 0 || n >= d->npages) { fail(ERR_RANGE, "Page number is out of range."); return; }
    p = calloc(1, sizeof(page_h));
    p->d = d; p->page = d->pages[n];
    MAKE(Page, p);
}

void Document_InsertPages__SWIG_0(doc *d, int after, doc *src, int start, int count, int flags)
{
    (void)flags;
    if (src) insert_pages(d, after, src, start, count);
}

void Document_ReplacePages(doc *d, int start, doc *src, int start2, int count, unsigned char merge)
{
    (void)merge;
    if (start < 0 || start + count > d->npages || start2 < 0 || start2 + count > src->npages) { fail(ERR_RANGE, "Page range is out of bounds."); return; }
    memmove(d->pages + start, d->pages + start + count, (d->npages - start - count) * sizeof(pobj *));
    d->npages -= count;
    insert_pages(d, start - 1, src, start2, count);
}

void Document_DeletePages__SWIG_0(doc *d, int first, int last)
{
    if (first < 0 || last < first || last >= d->npages) { fail(ERR_RANGE, "Page range is out of bounds."); return; }
    memmove(d->pages + first, d->pages + last + 1, (d->npages - last - 1) * sizeof(pobj *));
    d->npages -= last - first + 1;
}

static pobj *info_of(doc *d)
{
    if (!d->info) { d->info = mk(T_DICT, d); add_indirect(d, d->info); }
    return d->info;
}
void Document_InfoDict_get(doc *d) { MAKE(PDFDict, info_of(d)); }
void Document_Root_get(doc *d) { MAKE(PDFDict, d->root); }

static pobj *mkstring(const wchar_t *w, doc *d)
{
    pobj *o = mk(T_STR, d);
    size_t n = w ? wcslen(w) : 0, i;
    int wide = 0;
    for (i = 0; i < n; i++) if (w[i] > 255) wide = 1;
    if (!wide) { o->s = narrow(w); o->len = (int)n; return o; }
    o->s = malloc(2 + n * 4);
    o->s[0] = (char)0xFE; o->s[1] = (char)0xFF; o->len = 2;
    for (i = 0; i < n; i++) {
        unsigned int c = (unsigned int)w[i];
        if (c > 0xFFFF) {
            unsigned int hi = 0xD800 + ((c - 0x10000) >> 10), lo = 0xDC00 + ((c - 0x10000) & 0x3FF);
            o->s[o->len++] = (char)(hi >> 8); o->s[o->len++] = (char)hi; c = lo;
        }
        o->s[o->len++] = (char)(c >> 8); o->s[o->len++] = (char)c;
    }
    return o;
}

void Document_SetInfo(doc *d, wchar_t *key, wchar_t *value)
{
    char *k = narrow(key);
    dput(info_of(d), k, mkstring(value, d));
}

static char *xmp_of(doc *d, int *len)
{
    pobj *m = dgetr(d->root, "Metadata");
    unsigned char *b;
    char *s;
    if (!m || m->t != T_STREAM) return NULL;
    b = decoded(m, len);
    if (!b) return NULL;
    s = malloc(*len + 1);
    memcpy(s, b, *len);
    s[*len] = 0;
    return s;
}

/* XMP is UTF-8: decoded into the wrapper's UTF-32. */
static wchar_t *from_utf8(const char *s, int n)
{
    wchar_t *w = malloc((n + 1) * sizeof(wchar_t));
    int i = 0, k = 0;
    while (i < n) {
        unsigned char c = (unsigned char)s[i];
        unsigned int v;
        int extra = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : c >= 0xC0 ? 1 : 0;
        v = extra == 3 ? c & 7 : extra == 2 ? c & 15 : extra == 1 ? c & 31 : c;
        i++;
        while (extra-- > 0 && i < n) v = (v << 6) | ((unsigned char)s[i++] & 63);
        w[k++] = (wchar_t)v;
    }
    w[k] = 0;
    return w;
}

wchar_t *Document_XMPMetadata_get(doc *d)
{
    int len;
    char *s = xmp_of(d, &len);
    return s ? from_utf8(s, len) : wstr("");
}

void Document_XMPMetadata_set(doc *d, wchar_t *value)
{
    size_t n = value ? wcslen(value) : 0, i;
    unsigned char *u = malloc(n * 4 + 1);
    int k = 0;
    pobj *m = dgetr(d->root, "Metadata");
    for (i = 0; i < n; i++) {
        unsigned int c = (unsigned int)value[i];
        if (c < 0x80) u[k++] = (unsigned char)c;
        else if (c < 0x800) { u[k++] = 0xC0 | (c >> 6); u[k++] = 0x80 | (c & 63); }
        else if (c < 0x10000) { u[k++] = 0xE0 | (c >> 12); u[k++] = 0x80 | ((c >> 6) & 63); u[k++] = 0x80 | (c & 63); }
        else { u[k++] = 0xF0 | (c >> 18); u[k++] = 0x80 | ((c >> 12) & 63); u[k++] = 0x80 | ((c >> 6) & 63); u[k++] = 0x80 | (c & 63); }
    }
    if (!m || m->t != T_STREAM) {
        m = mk(T_STREAM, d);
        m->dict = mk(T_DICT, d);
        dput(m->dict, "Type", mkname("Metadata", d));
        dput(m->dict, "Subtype", mkname("XML", d));
        dput(d->root, "Metadata", ref_to(m));
    }
    set_data(m, u, k, 0);
}

/* A property of the XMP as an attribute (path="value") or an element (<path>value</path>). */
wchar_t *Document_GetXMPMetadataProperty(doc *d, wchar_t *ns, wchar_t *wpath)
{
    int len;
    char *s = xmp_of(d, &len), *path = narrow(wpath), pat[300], *p;
    (void)ns;
    if (!s) return wstr("");
    snprintf(pat, sizeof pat, "%s=\"", path);
    if ((p = strstr(s, pat)) != NULL) {
        char *e = strchr(p + strlen(pat), '"');
        if (e) return from_utf8(p + strlen(pat), (int)(e - p - strlen(pat)));
    }
    snprintf(pat, sizeof pat, "<%s>", path);
    if ((p = strstr(s, pat)) != NULL) {
        char *e = strchr(p + strlen(pat), '<');
        if (e) return from_utf8(p + strlen(pat), (int)(e - p - strlen(pat)));
    }
    return wstr("");
}

unsigned char Document_IsLinearized_get(doc *d) { return (unsigned char)d->linearized; }
short Document_MinorVersion_get(doc *d) { return (short)d->minor; }
void Document_MinorVersion_set(doc *d, short v) { d->minor = v; }
/* An encrypted document is never opened, so every permission is granted. */
unsigned char Document_PermRequest__SWIG_0(doc *d, wchar_t *password, int perms) { (void)d; (void)password; (void)perms; return 1; }
void Document_Unsecure(doc *d) { d->encrypted = 0; }

/* The PDF/A identification of each conversion type, in the wrapper's numbering: two types in a
   row a part and conformance (the callers name the first of each pair). */
static const struct { int part; const char *conformance; } pdfa_types[] = {
    {1, "A"}, {1, "B"}, {2, "A"}, {2, "B"}, {2, "U"}, {3, "A"}, {3, "B"}, {3, "U"}, {4, ""}, {4, "E"}, {4, "F"} };

/* Drops the pdfaid properties of an XMP packet, in attribute (pdfaid:x="v" or 'v') and element form. */
static void drop_pdfaid(char *s)
{
    char *p = s, *e;
    while ((p = strstr(p, "pdfaid:")) != NULL) {
        if (p > s && p[-1] == '<' && (e = strstr(p, "</pdfaid:")) != NULL && (e = strchr(e, '>')) != NULL)
            memmove(p - 1, e + 1, strlen(e + 1) + 1), p--;
        else if (p - s >= 6 && !strncmp(p - 6, "xmlns:", 6)) p += 7;
        else if ((e = strchr(p, '=')) != NULL && (e[1] == '"' || e[1] == '\'') && (e = strchr(e + 2, e[1])) != NULL)
            memmove(p, e + 1, strlen(e + 1) + 1);
        else break;
    }
}

/* The clone is a copy whose XMP names the PDF/A part and conformance of the type asked for, in
   place of any the document named. */
void Document_CloneAsPDFADocumentInternal(doc *d, int type, void *params)
{
    doc *c;
    int *map, len, part;
    char *xmp, *rdf, *out, desc[300];
    const char *conf;
    wchar_t *w;
    (void)params;
    if (type < 0 || type / 2 >= (int)(sizeof pdfa_types / sizeof pdfa_types[0])) { fail(ERR_RANGE, "Unknown PDF/A conversion type."); return; }
    part = pdfa_types[type / 2].part; conf = pdfa_types[type / 2].conformance;
    c = calloc(1, sizeof(doc));
    map = calloc(d->nobjs + 1, sizeof(int));
    c->nobjs = 1; c->objs = calloc(1, sizeof(pobj *)); c->minor = d->minor; c->linearized = d->linearized;
    c->root = resolve(copy_obj(ref_to(d->root), c, map, d));
    if (d->info) c->info = resolve(copy_obj(ref_to(d->info), c, map, d));
    insert_pages(c, -1, d, 0, d->npages);
    snprintf(desc, sizeof desc, "<rdf:Description rdf:about=\"\" xmlns:pdfaid=\"http://www.aiim.org/pdfa/ns/id/\" pdfaid:part=\"%d\"%s%s%s%s/>",
             part, part == 4 ? " pdfaid:rev=\"2020\"" : "", *conf ? " pdfaid:conformance=\"" : "", conf, *conf ? "\"" : "");
    xmp = xmp_of(c, &len);
    rdf = xmp ? strstr(xmp, "<rdf:RDF") : NULL;
    if (rdf && (rdf = strchr(rdf, '>')) != NULL) {
        drop_pdfaid(rdf);
        out = malloc(strlen(xmp) + strlen(desc) + 1);
        sprintf(out, "%.*s%s%s", (int)(rdf + 1 - xmp), xmp, desc, rdf + 1);
    } else {
        out = malloc(strlen(desc) + 300);
        sprintf(out, "<?xpacket begin=\"\" id=\"W5M0MpCehiHzreSzNTczkc9d\"?><x:xmpmeta xmlns:x=\"adobe:ns:meta/\">"
                "<rdf:RDF xmlns:rdf=\"http://www.w3.org/1999/02/22-rdf-syntax-ns#\">%s</rdf:RDF></x:xmpmeta><?xpacket end=\"w\"?>", desc);
    }
    w = from_utf8(out, (int)strlen(out));
    Document_XMPMetadata_set(c, w);
    MAKE(Document, c);
}
/* A clone has no file of its own to add to: it is saved in full (1), linearized (4) when the
   document it was made from was. */
int Document_RetrieveCloneAsPDFADocumentSaveFlags(doc *d) { return (d->path ? 0 : 1) | (d->linearized ? 4 : 0); }

unsigned char Document_EnumIndirectPDFObjects(doc *d, enumproc *proc)
{
    int i;
    for (i = 1; i < d->nobjs; i++)
        if (d->objs[i] && proc->call && !proc->call(d->objs[i], d->objs[i])) return 0;
    return 1;
}
void Document_FindPDFObjectByID(doc *d, int id) { if (id > 0 && id < d->nobjs) make_obj(d->objs[id]); }

void *new_PDFObjectEnumProc(void) { enumproc *p = calloc(1, sizeof(enumproc)); MAKE(PDFObjectEnumProc, p); return p; }
void PDFObjectEnumProc_director_connect(enumproc *p, enum_fn f) { p->call = f; }
void PDFObject_fromCPtr(pobj *o) { make_obj(o); }

/* Page */
void Page_Content_get(page_h *p)
{
    if (!p->content) {
        pobj *c = dgetr(p->page, "Contents");
        pobj *res = dgetr(p->page, "Resources");
        int i;
        p->content = calloc(1, sizeof(content));
        if (!res) { res = mk(T_DICT, p->d); dput(p->page, "Resources", res); }
        if (c) {
            buf all = { 0 };
            int count = c->t == T_ARR ? c->cnt : 1;
            for (i = 0; i < count; i++) {
                pobj *s = c->t == T_ARR ? resolve(c->items[i]) : c;
                int len;
                unsigned char *b = s && s->t == T_STREAM ? decoded(s, &len) : NULL;
                if (b) { put(&all, b, len); puts_(&all, "\n"); }
            }
            parse_content(all.b, all.n, res, p->content);
        }
    }
    MAKE(Content, p->content);
}

static double *box_of(pobj *page)
{
    pobj *b = dgetr(page, "CropBox");
    double *r = calloc(4, sizeof(double));
    int i;
    if (!b || b->t != T_ARR || b->cnt < 4) b = dgetr(page, "MediaBox");
    if (b && b->t == T_ARR && b->cnt >= 4) for (i = 0; i < 4; i++) r[i] = numof(b->items[i]);
    else { r[2] = 612; r[3] = 792; }
    return r;
}
void Page_CropBox_get(page_h *p) { MAKE(Rect, box_of(p->page)); }
double Rect_Width_get(double *r) { return r[2] - r[0]; }
double Rect_Height_get(double *r) { return r[3] - r[1]; }

void Page_UpdateContent(page_h *p)
{
    buf o = { 0 };
    pobj *res = dgetr(p->page, "Resources"), *st;
    if (!p->content) return;
    if (!res) { res = mk(T_DICT, p->d); dput(p->page, "Resources", res); }
    {
        /* the page gets resources of its own (they may be shared); image and form names are given anew */
        pobj *own = mk(T_DICT, p->d);
        int i;
        for (i = 0; i < res->cnt; i++)
            if (strcmp(res->keys[i], "XObject") != 0) push(own, res->keys[i], res->items[i]);
        res = own;
        dput(p->page, "Resources", res);
    }
    write_content(&o, p->content, res, p->d);
    st = mk(T_STREAM, p->d);
    st->dict = mk(T_DICT, p->d);
    set_data(st, o.b ? o.b : (unsigned char *)"", o.n, 1);
    dput(p->page, "Contents", ref_to(st));
}

/* A blank (white) image of the rectangle's size at the asked resolution. */
void Page_GetImage(page_h *p, double *rect, pip_h *params)
{
    elem *e = calloc(1, sizeof(elem));
    (void)p;
    e->kind = E_IMAGE;
    e->w = (int)((rect[2] - rect[0]) / 72.0 * params->h);
    e->h = (int)((rect[3] - rect[1]) / 72.0 * params->v);
    snprintf(e->fillcs, sizeof e->fillcs, "%s", params->cs[0] ? params->cs : "DeviceRGB");
    e->comps = strcmp(e->fillcs, "DeviceGray") == 0 ? 1 : strcmp(e->fillcs, "DeviceCMYK") == 0 ? 4 : 3;
    e->m[0] = rect[2] - rect[0]; e->m[3] = rect[3] - rect[1];
    MAKE(Image, e);
}

static pobj *annots(page_h *p) { pobj *a = dgetr(p->page, "Annots"); return a && a->t == T_ARR ? a : NULL; }
int Page_NumAnnotations_get(page_h *p) { pobj *a = annots(p); return a ? a->cnt : 0; }
void Page_GetAnnotation(page_h *p, int i)
{
    pobj *a = annots(p), *an;
    if (!a || i < 0 || i >= a->cnt) { fail(ERR_RANGE, "Annotation index is out of range."); return; }
    an = resolve(a->items[i]);
    if (isname(dget(an, "Subtype"), "Link")) MAKE(LinkAnnotation, an); else MAKE(Annotation, an);
}
static wchar_t *string_value(pobj *o);
wchar_t *LinkAnnotation_Contents_get(pobj *a) { pobj *c = dgetr(a, "Contents"); return c && c->t == T_STR ? string_value(c) : wstr(""); }
void LinkAnnotation_Contents_set(pobj *a, wchar_t *v) { dput(a, "Contents", mkstring(v, a->doc)); }
void LinkAnnotation_Destination_get(pobj *a) { (void)a; }
void LinkAnnotation_Action_get(pobj *a) { pobj *act = dgetr(a, "A"); if (act && act->t == T_DICT) MAKE(Action, act); }
wchar_t *Action_Subtype_get(pobj *act) { pobj *s = dgetr(act, "S"); return wstr(s && s->t == T_NAME ? s->s : ""); }
void Action_PDFDict_get(pobj *act) { MAKE(PDFDict, act); }

/* Content */
void *new_Content(void) { content *c = calloc(1, sizeof(content)); MAKE(Content, c); return c; }
int Content_NumElements_get(content *c) { return c->n; }
void Content_GetElement(content *c, int i)
{
    if (i < 0 || i >= c->n) { fail(ERR_RANGE, "Element index is out of range."); return; }
    make_elem(c->e[i]);
}
/* A copy of the element is added, as the library does. */
void Content_AddElement__SWIG_1(content *c, elem *e, int after)
{
    elem *k = malloc(sizeof(elem));
    *k = *e;
    cadd(c, k, after + 1);
}
void Content_AddElement__SWIG_0(content *c, elem *e) { Content_AddElement__SWIG_1(c, e, c->n - 1); }
void Content_RemoveElement(content *c, int i)
{
    if (i < 0 || i >= c->n) { fail(ERR_RANGE, "Element index is out of range."); return; }
    memmove(c->e + i, c->e + i + 1, (c->n - i - 1) * sizeof(elem *));
    c->n--;
}

static content *clone_content(content *c)
{
    content *k = calloc(1, sizeof(content));
    int i;
    for (i = 0; c && i < c->n; i++) {
        elem *e = malloc(sizeof(elem));
        *e = *c->e[i];
        if (e->content && e->kind != E_FORM) e->content = clone_content(e->content);
        cadd(k, e, -1);
    }
    return k;
}
void Element_Clone__SWIG_0(elem *e)
{
    elem *k = malloc(sizeof(elem));
    *k = *e;
    if (e->kind == E_FORM) { form_content(e); k->xobj = import_obj(e->xobj, e->xobj->doc); }
    if (e->content) k->content = clone_content(e->content);
    if (e->kind == E_FORM && e->xobj->num) {
        /* a form clone gets its own stream */
        pobj *x = mk(T_STREAM, e->xobj->doc);
        *x = *e->xobj;
        x->num = 0;
        k->xobj = x;
    }
    make_elem(k);
}
void Container_Clone__SWIG_0(elem *e) { Element_Clone__SWIG_0(e); }
void Group_Clone__SWIG_0(elem *e) { Element_Clone__SWIG_0(e); }

void Element_Matrix_get(elem *e) { double *m = malloc(6 * sizeof(double)); memcpy(m, e->m, sizeof e->m); MAKE(Matrix, m); }
double Matrix_A_get(double *m) { return m[0]; }
double Matrix_D_get(double *m) { return m[3]; }

void *new_Container__SWIG_0(void)
{
    elem *e = calloc(1, sizeof(elem));
    e->kind = E_CONTAINER;
    e->m[0] = e->m[3] = 1;
    e->content = calloc(1, sizeof(content));
    MAKE(Container, e);
    return e;
}
void Container_Content_get(elem *e) { MAKE(Content, e->content); }
void Container_Content_set(elem *e, content *c) { e->content = clone_content(c); }
void Container_MarkedContentTag_set(elem *e, wchar_t *tag) { e->tag = narrow(tag); }
void Group_Content_get(elem *e) { MAKE(Content, e->content); }
void Form_Content_get(elem *e) { MAKE(Content, form_content(e)); }

/* Image */
static pobj *image_cs(elem *e)
{
    pobj *c = dgetr(e->xobj, "ColorSpace");
    if (c && c->t == T_ARR && c->cnt > 0) c = resolve(c->items[0]);
    return c;
}
int Image_Width_get(elem *e) { return e->xobj ? (int)numof(dget(e->xobj, "Width")) : e->w; }
int Image_Height_get(elem *e) { return e->xobj ? (int)numof(dget(e->xobj, "Height")) : e->h; }
int Image_BitsPerComponent_get(elem *e)
{
    pobj *m = dgetr(e->xobj, "ImageMask");
    if (!e->xobj) return 8;
    if (m && m->t == T_BOOL && m->n) return 1;
    return (int)numof(dget(e->xobj, "BitsPerComponent"));
}
void Image_ColorSpace_get(elem *e)
{
    pobj *c = e->xobj ? image_cs(e) : NULL;
    make_cs(!e->xobj ? e->fillcs : c && c->t == T_NAME ? c->s : "DeviceGray");
}
int Image_NumberComponents_get(elem *e)
{
    const char *n;
    pobj *c;
    if (!e->xobj) return e->comps;
    c = image_cs(e);
    n = c && c->t == T_NAME ? c->s : "DeviceGray";
    return strcmp(n, "DeviceGray") == 0 || strcmp(n, "CalGray") == 0 ? 1 : strcmp(n, "DeviceCMYK") == 0 ? 4 : 3;
}
void Image_Stream_get(elem *e) { if (e->xobj) MAKE(PDFStream, e->xobj); }
void Image_SKGetData(elem *e, unsigned char *data, unsigned int len, unsigned char bgr)
{
    (void)e; (void)bgr;
    memset(data, 255, len);
}

/* Path, colours */
void Path_GraphicState_get(elem *e) { MAKE(GraphicState, e); }
void GraphicState_FillColor_get(elem *e) { char *c = strdup(e->fillcs); MAKE(Color, c); }
void GraphicState_StrokeColor_get(elem *e) { char *c = strdup(e->strokecs); MAKE(Color, c); }
void Color_Space_get(char *c) { make_cs(c); }
void *new_NamedColorSpace(wchar_t *name, unsigned char b)
{
    cs_h *c = calloc(1, sizeof(cs_h));
    char *n = narrow(name);
    (void)b;
    snprintf(c->name, sizeof c->name, "%s", n);
    MAKE(NamedColorSpace, c);
    return c;
}
wchar_t *ColorSpace_Name_get(cs_h *c) { return wstr(c->name); }

/* PDF objects */
void *new_PDFDict(doc *d, unsigned char indirect)
{
    pobj *o = mk(T_DICT, d);
    if (indirect) add_indirect(d, o);
    MAKE(PDFDict, o);
    return o;
}
void *new_PDFString(wchar_t *v, doc *d, unsigned char indirect, unsigned char hex)
{
    pobj *o = mkstring(v, d);
    (void)hex;
    if (indirect) add_indirect(d, o);
    MAKE(PDFString, o);
    return o;
}
void *new_PDFName__SWIG_0(wchar_t *v, doc *d, unsigned char indirect)
{
    char *s = narrow(v);
    pobj *o = mkname(s, d);
    if (indirect) add_indirect(d, o);
    MAKE(PDFName, o);
    return o;
}
void *new_PDFName__SWIG_1(wchar_t *v, pobj *from, unsigned char indirect) { return new_PDFName__SWIG_0(v, from->doc, indirect); }
wchar_t *PDFName_Value_get(pobj *o) { return wstr(o->s); }

static wchar_t *string_value(pobj *o)
{
    if (o->len >= 2 && (unsigned char)o->s[0] == 0xFE && (unsigned char)o->s[1] == 0xFF) {
        wchar_t *w = malloc((o->len / 2 + 1) * sizeof(wchar_t));
        int i, k = 0;
        for (i = 2; i + 1 < o->len; i += 2) {
            unsigned int c = ((unsigned char)o->s[i] << 8) | (unsigned char)o->s[i + 1];
            if (c >= 0xD800 && c < 0xDC00 && i + 3 < o->len) {
                unsigned int lo = ((unsigned char)o->s[i + 2] << 8) | (unsigned char)o->s[i + 3];
                c = 0x10000 + ((c - 0xD800) << 10) + (lo - 0xDC00);
                i += 2;
            }
            w[k++] = (wchar_t)c;
        }
        w[k] = 0;
        return w;
    }
    return wdup(o->s, o->len);
}
wchar_t *PDFString_Value_get(pobj *o) { return string_value(o); }
unsigned char PDFBoolean_Value_get(pobj *o) { return o->n != 0; }
int PDFObject_ID_get(pobj *o) { return o->num; }
void PDFStream_Dict_get(pobj *o) { MAKE(PDFDict, o->dict); }
int PDFStream_Length_get(pobj *o) { return o->dlen; }

/* A value from another document is copied in; an indirect one is put by reference. */
static pobj *value_for(pobj *dict, pobj *v)
{
    if (v->doc != dict->doc) v = import_obj(v, dict->doc);
    return v->num ? mkref(v->num, dict->doc) : v;
}
void PDFDict_Get__SWIG_1(pobj *d, wchar_t *key) { make_obj(dget(d, narrow(key))); }
void PDFDict_Get__SWIG_0(pobj *d, pobj *key) { make_obj(dget(d, key->s)); }
void PDFDict_Put__SWIG_0(pobj *d, wchar_t *key, pobj *v) { dput(d, narrow(key), value_for(d, v)); }
void PDFDict_Put__SWIG_1(pobj *d, pobj *key, pobj *v) { dput(d, key->s, value_for(d, v)); }
void PDFDict_Remove(pobj *d, wchar_t *key) { dremove(d, narrow(key)); }

/* Page image parameters */
void *new_PageImageParams(void) { pip_h *p = calloc(1, sizeof(pip_h)); p->h = p->v = 300; MAKE(PageImageParams, p); return p; }
void PageImageParams_HorizontalResolution_set(pip_h *p, int v) { p->h = v; }
void PageImageParams_VerticalResolution_set(pip_h *p, int v) { p->v = v; }
void PageImageParams_ImageColorSpace_set(pip_h *p, cs_h *c) { snprintf(p->cs, sizeof p->cs, "%s", c ? c->name : ""); }

/* Optimizer: every stream without a filter is Flate-compressed; images are not recompressed. */
void *new_PDFOptimizer(void) { void *o = calloc(1, 16); MAKE(PDFOptimizer, o); return o; }
void PDFOptimizer_SetOption(void *o, int option, unsigned char v) { (void)o; (void)option; (void)v; }
void PDFOptimizer_SetRecompressionType(void *o, int kind, int type) { (void)o; (void)kind; (void)type; }
void PDFOptimizer_SetCompressionQuality(void *o, int kind, int quality) { (void)o; (void)kind; (void)quality; }
void PDFOptimizer_Optimize(void *o, doc *d, wchar_t *path)
{
    int i;
    (void)o;
    for (i = 1; i < d->nobjs; i++) {
        pobj *s = d->objs[i];
        if (s && s->t == T_STREAM && !dget(s, "Filter")) {
            unsigned char *b = s->data;
            set_data(s, b, s->dlen, 1);
        }
    }
    save_to(d, narrow(path));
}

void *new_PDFAConvertParams(void) { void *p = calloc(1, 16); MAKE(PDFAConvertParams, p); return p; }
void PDFAConvertParams_AbortIfXFAIsPresent_set(void *p, unsigned char v) { (void)p; (void)v; }

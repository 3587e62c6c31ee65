/* Stand-in for the native IFC engine IFCEngine.dll, which can't be had: a plain replacement, built
 * by the build with gcc as libIFCEngine.so, which Mono loads where the code names "IFCEngine.dll".
 * It exports the functions the program declares. It reads a STEP (ISO 10303-21) file's header and
 * instances, maps attribute names to positions through the EXPRESS schema file the call names,
 * creates instances and writes STEP files. It holds no geometry kernel: the geometry and modelling
 * calls answer empty. Handles are pointers; integers are 64-bit; Unicode text is UTF-16. */
#define _GNU_SOURCE
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <pthread.h>
#include <dlfcn.h>

typedef int64_t I;
enum { sdaiADB = 1, sdaiAGGR, sdaiBINARY, sdaiBOOLEAN, sdaiENUM, sdaiINSTANCE, sdaiINTEGER, sdaiLOGICAL,
       sdaiREAL, sdaiSTRING, sdaiUNICODE };
enum { V_NULL, V_DERIVED, V_INT, V_REAL, V_STR, V_ENUM, V_BIN, V_REF, V_LIST, V_TYPED };

typedef struct Arena { struct Arena *prev; size_t used, size; } Arena;
typedef struct Val { int kind, n, cap; I i; double d; char *s; uint16_t *w; struct Val **items; struct Inst *ref; struct Model *m; } Val;
typedef struct Attr { char *name, *invEnt, *invFor; int pos; } Attr;
typedef struct Ent { char *name, *parentName; struct Ent *parent; Attr *attrs; int nattr, ninv, base, extentN; Attr *inv; struct Val *extent; } Ent;
typedef struct Back { struct Inst *src; int pos; struct Back *next; } Back;
typedef struct Inst { I id; int index; Ent *ent; Val *args; struct Model *m; Back *back; } Inst;
typedef struct Model { Arena *arena; Inst **inst; int n, cap; Ent **ents, **tab; int nent, entcap, tabsize; char *schema;
                       Val *hdr[3]; Inst **byId; I maxId; int backDone; } Model;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER, backLock = PTHREAD_MUTEX_INITIALIZER;
static Arena *globalArena;

/* Everything a model holds comes from its arena and goes with it on close. */
static void *al(Model *m, size_t n) {
    Arena **a = m ? &m->arena : &globalArena;
    n = (n + 15) & ~(size_t)15;
    pthread_mutex_lock(&lock);
    if (!*a || (*a)->used + n > (*a)->size) {
        size_t size = n > 65536 ? n : 65536;
        Arena *b = malloc(32 + size);               /* header, then 16-byte aligned blocks */
        b->prev = *a; b->used = 0; b->size = size; *a = b;
    }
    char *p = (char *)*a + 32 + (*a)->used;
    (*a)->used += n;
    pthread_mutex_unlock(&lock);
    return memset(p, 0, n);
}
static char *dup(Model *m, const char *s, size_t n) { char *d = al(m, n + 1); memcpy(d, s, n); return d; }
static Val *val(Model *m, int kind) { Val *v = al(m, sizeof(Val)); v->kind = kind; v->m = m; return v; }
static void push(Val *list, Val *item) {
    if (list->n == list->cap) {
        Val **items = al(list->m, sizeof(Val *) * (list->cap = list->cap ? list->cap * 2 : 4));
        if (list->n) memcpy(items, list->items, sizeof(Val *) * list->n);
        list->items = items;
    }
    list->items[list->n++] = item;
}
static char *readFile(const char *path, size_t *len) {
    char *p = strdup(path);
    for (char *c = p; *c; c++) if (*c == '\\') *c = '/';
    FILE *f = fopen(p, "rb");
    free(p);
    if (!f) return NULL;
    fseek(f, 0, SEEK_END); *len = ftell(f); fseek(f, 0, SEEK_SET);
    char *b = malloc(*len + 1);
    *len = fread(b, 1, *len, f); b[*len] = 0;
    fclose(f);
    return b;
}
static char *utf8(const uint16_t *w) {             /* UTF-16 text from the caller, as UTF-8 */
    size_t n = 0; while (w && w[n]) n++;
    char *s = malloc(n * 3 + 1), *o = s;
    for (size_t i = 0; i < n; i++) {
        uint32_t c = w[i];
        if (c >= 0xD800 && c < 0xDC00 && i + 1 < n) c = 0x10000 + ((c - 0xD800) << 10) + (w[++i] - 0xDC00);
        if (c < 0x80) *o++ = c;
        else if (c < 0x800) { *o++ = 0xC0 | c >> 6; *o++ = 0x80 | (c & 63); }
        else if (c < 0x10000) { *o++ = 0xE0 | c >> 12; *o++ = 0x80 | (c >> 6 & 63); *o++ = 0x80 | (c & 63); }
        else { *o++ = 0xF0 | c >> 18; *o++ = 0x80 | (c >> 12 & 63); *o++ = 0x80 | (c >> 6 & 63); *o++ = 0x80 | (c & 63); }
    }
    *o = 0;
    return s;
}
static void putCode(char **o, uint32_t c) { uint16_t w[3] = { c, 0, 0 }; if (c > 0xFFFF) { w[0] = 0xD800 + ((c - 0x10000) >> 10); w[1] = 0xDC00 + (c & 0x3FF); } char *s = utf8(w); *o = stpcpy(*o, s); free(s); }

/* ---- EXPRESS schema: entities, their supertype, explicit and inverse attributes ---- */
static unsigned hash(const char *s) { unsigned h = 5381; while (*s) h = h * 33 + toupper((unsigned char)*s++); return h; }
static Ent *findEnt(Model *m, const char *name) {
    const char *dot = strchr(name, '.');
    if (dot) name = dot + 1;                        /* "IFC4.IFCWALL" */
    for (unsigned h = m->tabsize ? hash(name) : 0; m->tabsize && m->tab[h &= m->tabsize - 1]; h++)
        if (!strcasecmp(m->tab[h]->name, name)) return m->tab[h];
    return NULL;
}
static Ent *addEnt(Model *m, const char *name, size_t n) {
    pthread_mutex_lock(&lock);
    if (m->nent == m->entcap) m->ents = realloc(m->ents, sizeof(Ent *) * (m->entcap = m->entcap * 2 + 64));
    if (2 * m->nent >= m->tabsize) {
        free(m->tab);
        m->tab = calloc(m->tabsize = m->tabsize ? m->tabsize * 2 : 1024, sizeof(Ent *));
        for (int k = 0; k < m->nent; k++) { unsigned h = hash(m->ents[k]->name); while (m->tab[h &= m->tabsize - 1]) h++; m->tab[h] = m->ents[k]; }
    }
    pthread_mutex_unlock(&lock);
    Ent *e = al(m, sizeof(Ent));
    e->name = dup(m, name, n);
    unsigned h = hash(e->name);
    while (m->tab[h &= m->tabsize - 1]) h++;
    m->tab[h] = e;
    return m->ents[m->nent++] = e;
}
static int base(Ent *e) { return e->parent ? base(e->parent) + e->parent->nattr : 0; }
static char *word(char *p, char **end) {            /* next identifier at or after p */
    while (*p && !(isalnum((unsigned char)*p) || *p == '_')) p++;
    *end = p; while (isalnum((unsigned char)**end) || **end == '_') (*end)++;
    return p;
}
static int starts(const char *p, const char *kw) { size_t n = strlen(kw); return !strncasecmp(p, kw, n) && !isalnum((unsigned char)p[n]) && p[n] != '_'; }

static void loadSchema(Model *m, const char *path) {
    size_t len; char *b = path && *path ? readFile(path, &len) : NULL, *p, *e;
    if (!b) return;
    for (p = b; *p; p++) {                          /* blank out comments */
        if (p[0] == '(' && p[1] == '*') { for (; *p && !(p[0] == '*' && p[1] == ')'); p++) *p = ' '; if (*p) { *p++ = ' '; *p = ' '; } }
        else if (p[0] == '-' && p[1] == '-') for (; *p && *p != '\n'; p++) *p = ' ';
    }
    for (p = b; (p = word(p, &e)) < e; p = e) {
        if (starts(p, "SCHEMA") && !m->schema) { p = word(e, &e); m->schema = dup(m, p, e - p); continue; }
        if (!starts(p, "ENTITY")) continue;
        p = word(e, &e);
        Ent *ent = addEnt(m, p, e - p);
        char *stmt = e, *semi;
        int section = 0;                            /* 0 header, 1 explicit, 2 inverse, 3 other */
        int cap = 0, icap = 0;
        for (; (semi = strchr(stmt, ';')); stmt = semi + 1) {
            *semi = 0;
            char *s = stmt; while (isspace((unsigned char)*s)) s++;
            if (starts(s, "END_ENTITY")) break;
            if (section == 0) {
                char *sub = strcasestr(s, "SUBTYPE OF");
                if (sub) { char *pe, *pn = word(strchr(sub, '(') ? strchr(sub, '(') : sub + 10, &pe); ent->parentName = dup(m, pn, pe - pn); }
                section = 1; continue;
            }
            if (starts(s, "DERIVE") || starts(s, "UNIQUE") || starts(s, "WHERE")) section = 3;
            else if (starts(s, "INVERSE")) { section = 2; s += 7; }
            char *colon = strchr(s, ':');
            if (!colon || section == 3 || strchr(s, '\\')) continue;
            *colon = 0;
            if (section == 1) {
                for (char *ne, *n = word(s, &ne); n < ne; n = word(ne, &ne)) {
                    if (ent->nattr == cap) { Attr *a = al(m, sizeof(Attr) * (cap = cap * 2 + 8)); if (ent->nattr) memcpy(a, ent->attrs, sizeof(Attr) * ent->nattr); ent->attrs = a; }
                    ent->attrs[ent->nattr++].name = dup(m, n, ne - n);
                }
            } else {
                if (ent->ninv == icap) { Attr *a = al(m, sizeof(Attr) * (icap = icap * 2 + 4)); if (ent->ninv) memcpy(a, ent->inv, sizeof(Attr) * ent->ninv); ent->inv = a; }
                Attr *a = &ent->inv[ent->ninv++];
                char *ne, *n = word(s, &ne), *of = strcasestr(colon + 1, " OF "), *fr = strcasestr(colon + 1, " FOR ");
                a->name = dup(m, n, ne - n);
                while (of && strcasestr(of + 4, " OF ") && strcasestr(of + 4, " OF ") < fr) of = strcasestr(of + 4, " OF ");
                if (of) { n = word(of + 4, &ne); a->invEnt = dup(m, n, ne - n); }
                if (fr) { n = word(fr + 5, &ne); a->invFor = dup(m, n, ne - n); }
                a->pos = -1;
            }
        }
        e = semi ? semi + 1 : stmt + strlen(stmt);
    }
    for (int i = 0; i < m->nent; i++) if (m->ents[i]->parentName) m->ents[i]->parent = findEnt(m, m->ents[i]->parentName);
    for (int i = 0; i < m->nent; i++) { Ent *x = m->ents[i]; x->base = base(x); for (int k = 0; k < x->nattr; k++) x->attrs[k].pos = x->base + k; }
    free(b);
}
static Attr *findAttr(Ent *e, const char *name) {
    for (; e; e = e->parent) {
        for (int k = 0; k < e->nattr; k++) if (!strcasecmp(e->attrs[k].name, name)) return &e->attrs[k];
        for (int k = 0; k < e->ninv; k++) if (!strcasecmp(e->inv[k].name, name)) return &e->inv[k];
    }
    return NULL;
}
static int isa(Ent *e, Ent *t) { for (; e; e = e->parent) if (e == t) return 1; return 0; }

/* ---- STEP physical file ---- */
static void ws(char **p) {
    for (;;) {
        while (isspace((unsigned char)**p)) (*p)++;
        if ((*p)[0] == '/' && (*p)[1] == '*') { char *e = strstr(*p + 2, "*/"); *p = e ? e + 2 : *p + strlen(*p); }
        else return;
    }
}
static int hex(const char *p, int n) { int v = 0; while (n--) v = v * 16 + (isdigit((unsigned char)*p) ? *p - '0' : (toupper((unsigned char)*p) - 'A' + 10)), p++; return v; }
static char *stepString(Model *m, char **pp) {      /* after the opening quote; decodes to UTF-8 */
    char *p = *pp, *e = p, *out, *o;
    while (*e && (*e != '\'' || e[1] == '\'')) e += *e == '\'' ? 2 : 1;
    out = o = malloc(e - p + 8);                    /* decoding never lengthens the text */
    for (;;) {
        if (!*p) break;
        if (*p == '\'') { if (p[1] == '\'') { *o++ = '\''; p += 2; continue; } p++; break; }
        if (*p == '\\' && p[1] == '\\') { *o++ = '\\'; p += 2; }
        else if (!strncmp(p, "\\X2\\", 4) || !strncmp(p, "\\X4\\", 4)) {
            int n = p[2] == '2' ? 4 : 8;
            for (p += 4; isxdigit((unsigned char)*p); p += n) putCode(&o, hex(p, n));
            if (!strncmp(p, "\\X0\\", 4)) p += 4;
        } else if (!strncmp(p, "\\X\\", 3) && isxdigit((unsigned char)p[3])) { putCode(&o, hex(p + 3, 2)); p += 5; }
        else if (!strncmp(p, "\\S\\", 3) && p[3]) { putCode(&o, (unsigned char)p[3] + 128); p += 4; }
        else if (!strncmp(p, "\\P", 2) && p[2] && p[3] == '\\') p += 4;
        else *o++ = *p++;
    }
    *pp = p;
    char *s = dup(m, out, o - out);
    free(out);
    return s;
}
static Val *parseVal(Model *m, char **pp) {
    char *p = *pp; Val *v;
    ws(&p);
    if (*p == '$') { v = val(m, V_NULL); p++; }
    else if (*p == '*') { v = val(m, V_DERIVED); p++; }
    else if (*p == '#') { v = val(m, V_REF); v->i = strtoll(p + 1, &p, 10); }
    else if (*p == '\'') { p++; v = val(m, V_STR); v->s = stepString(m, &p); }
    else if (*p == '"') { char *e = strchr(p + 1, '"'); if (!e) e = p + strlen(p); v = val(m, V_BIN); v->s = dup(m, p + 1, e - p - 1); p = *e ? e + 1 : e; }
    else if (*p == '.') { char *e = strchr(p + 1, '.'); if (!e) e = p + strlen(p); v = val(m, V_ENUM); v->s = dup(m, p + 1, e - p - 1); p = *e ? e + 1 : e; }
    else if (*p == '(') {
        v = val(m, V_LIST); p++; ws(&p);
        while (*p && *p != ')') { push(v, parseVal(m, &p)); ws(&p); if (*p == ',') p++; ws(&p); }
        if (*p) p++;
    } else if (isalpha((unsigned char)*p) || *p == '_') {
        char *e = p; while (isalnum((unsigned char)*e) || *e == '_' || *e == '-') e++;
        v = val(m, V_TYPED); v->s = dup(m, p, e - p); p = e; ws(&p);
        if (*p == '(') { Val *l = parseVal(m, &p); v->items = l->items; v->n = v->cap = l->n; }
    } else if (*p == '-' || *p == '+' || isdigit((unsigned char)*p)) {
        char *e; long long i = strtoll(p, &e, 10);
        if (*e == '.' || *e == 'E' || *e == 'e') { v = val(m, V_REAL); v->d = strtod(p, &e); } else { v = val(m, V_INT); v->i = i; v->d = i; }
        p = e;
    } else { v = val(m, V_NULL); if (*p) p++; }
    *pp = p;
    return v;
}
static Inst *addInst(Model *m, I id, Ent *ent, Val *args) {
    Inst *x = al(m, sizeof(Inst));
    x->id = id; x->ent = ent; x->args = args; x->m = m;
    pthread_mutex_lock(&lock);
    if (m->n == m->cap) m->inst = realloc(m->inst, sizeof(Inst *) * (m->cap = m->cap * 2 + 256));
    x->index = m->n; m->inst[m->n++] = x;
    if (id > m->maxId) m->maxId = id;
    pthread_mutex_unlock(&lock);
    return x;
}
static Ent *entOf(Model *m, const char *name) { Ent *e = findEnt(m, name); return e ? e : addEnt(m, name, strlen(name)); }
static int byId(const void *a, const void *b) { I x = (*(Inst *const *)a)->id, y = (*(Inst *const *)b)->id; return (x > y) - (x < y); }
static void resolve(Model *m, Val *v) {
    if (v->kind == V_REF) { Inst key = { .id = v->i }, *k = &key, **f = bsearch(&k, m->byId, m->n, sizeof(Inst *), byId); v->ref = f ? *f : NULL; }
    else for (int k = 0; k < v->n; k++) resolve(m, v->items[k]);
}
static Model *newModel(const char *schemaPath) {
    Model *m = calloc(1, sizeof(Model));
    loadSchema(m, schemaPath);
    return m;
}
static int loadStep(Model *m, const char *path) {
    size_t len; char *b = readFile(path, &len), *p;
    if (!b || !strstr(b, "ISO-10303-21")) { free(b); return 0; }
    char *data = strstr(b, "DATA;"), *h = strstr(b, "HEADER;");
    for (p = h ? h + 7 : b; h && p < (data ? data : b + len); ) {     /* FILE_DESCRIPTION, FILE_NAME, FILE_SCHEMA */
        ws(&p);
        if (starts(p, "ENDSEC")) break;
        Val *v = parseVal(m, &p);
        if (v->kind == V_TYPED) for (int k = 0; k < 3; k++) if (!strcasecmp(v->s, (const char *[]){ "FILE_DESCRIPTION", "FILE_NAME", "FILE_SCHEMA" }[k])) m->hdr[k] = v;
        ws(&p); if (*p == ';') p++; else if (*p) p++;
    }
    /* When no schema file could be read, the schema that FILE_SCHEMA names (IFC4, IFC2X3) is read
     * from the folder this library was loaded from. */
    if (!m->nent && m->hdr[2] && m->hdr[2]->n && m->hdr[2]->items[0]->kind == V_LIST && m->hdr[2]->items[0]->n) {
        Dl_info self;
        char path[4096], *name = m->hdr[2]->items[0]->items[0]->s;
        if (name && dladdr((void *)loadStep, &self) && strrchr(self.dli_fname, '/')) {
            snprintf(path, sizeof path, "%.*s/%s.exp", (int)(strrchr(self.dli_fname, '/') - self.dli_fname), self.dli_fname, name);
            loadSchema(m, path);
        }
    }
    for (p = data ? data + 5 : b + len; (p = strchr(p, '#')); ) {
        I id = strtoll(p + 1, &p, 10);
        ws(&p); if (*p != '=') continue;
        p++;
        Val *v = parseVal(m, &p);
        if (v->kind == V_LIST && v->n && v->items[0]->kind == V_TYPED) {   /* complex instance: parts joined */
            Val *all = val(m, V_LIST);
            for (int k = 0; k < v->n; k++) for (int j = 0; j < v->items[k]->n; j++) push(all, v->items[k]->items[j]);
            all->s = v->items[0]->s; v = all;
        }
        if (!v->s) continue;
        Val *args = val(m, V_LIST); args->items = v->items; args->n = args->cap = v->n;
        addInst(m, id, entOf(m, v->s), args);
        ws(&p); if (*p == ';') p++;
    }
    free(b);
    m->byId = malloc(sizeof(Inst *) * (m->n + 1));
    memcpy(m->byId, m->inst, sizeof(Inst *) * m->n);
    qsort(m->byId, m->n, sizeof(Inst *), byId);
    for (int k = 0; k < m->n; k++) resolve(m, m->inst[k]->args);
    return 1;
}
static void hdrDefaults(Model *m) {
    char buf[512], *p = buf;
    snprintf(buf, sizeof buf, "FILE_DESCRIPTION((''),'2;1') FILE_NAME('','',(''),(''),'','','') FILE_SCHEMA(('%s'))", m->schema ? m->schema : "");
    for (int k = 0; k < 3; k++) if (!m->hdr[k]) m->hdr[k] = parseVal(m, &p); else parseVal(m, &p);
}

static void writeVal(FILE *f, Val *v) {
    switch (v ? v->kind : V_NULL) {
    case V_NULL: fputc('$', f); break;
    case V_DERIVED: fputc('*', f); break;
    case V_INT: fprintf(f, "%lld", (long long)v->i); break;
    case V_REAL: { char s[40]; snprintf(s, 32, "%.15G", v->d); if (!strpbrk(s, ".EN")) strcat(s, "."); else if (!strchr(s, '.') && strchr(s, 'E')) { char *e = strchr(s, 'E'); memmove(e + 1, e, strlen(e) + 1); *e = '.'; } fputs(s, f); break; }
    case V_ENUM: fprintf(f, ".%s.", v->s); break;
    case V_BIN: fprintf(f, "\"%s\"", v->s); break;
    case V_REF: fprintf(f, "#%lld", (long long)(v->ref ? v->ref->id : v->i)); break;
    case V_STR: {
        fputc('\'', f);
        for (const unsigned char *s = (const unsigned char *)v->s; *s; s++) {
            if (*s == '\'') fputs("''", f);
            else if (*s == '\\') fputs("\\\\", f);
            else if (*s < 0x80) fputc(*s, f);
            else {
                uint32_t c = 0; int extra = *s >= 0xF0 ? 3 : *s >= 0xE0 ? 2 : 1;
                c = *s & (0x3F >> extra);
                while (extra-- && (s[1] & 0xC0) == 0x80) c = c << 6 | (*++s & 63);
                if (c > 0xFFFF) fprintf(f, "\\X4\\%08X\\X0\\", c); else fprintf(f, "\\X2\\%04X\\X0\\", c);
            }
        }
        fputc('\'', f); break;
    }
    case V_TYPED: fputs(v->s, f); /* fall through */
    case V_LIST:
        fputc('(', f);
        for (int k = 0; k < v->n; k++) { if (k) fputc(',', f); writeVal(f, v->items[k]); }
        fputc(')', f); break;
    }
}
static char *entName(Ent *e) { static char up[256]; size_t k = 0; for (; e->name[k] && k < 255; k++) up[k] = toupper((unsigned char)e->name[k]); up[k] = 0; return up; }

/* ---- reading values ---- */
static uint16_t *wide(Model *m, const char *s) {
    uint16_t *w = al(m, (strlen(s) + 1) * 2), *o = w;
    for (const unsigned char *p = (const unsigned char *)s; *p; p++) {
        uint32_t c = *p; int extra = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : c >= 0xC0 ? 1 : 0;
        c &= extra ? 0x3F >> extra : 0xFF;
        while (extra-- && (p[1] & 0xC0) == 0x80) c = c << 6 | (*++p & 63);
        if (c > 0xFFFF) { *o++ = 0xD800 + ((c - 0x10000) >> 10); *o++ = 0xDC00 + (c & 0x3FF); } else *o++ = c;
    }
    return w;
}
static I getv(Val *v, I type, void *out) {
    if (!v || v->kind == V_NULL || v->kind == V_DERIVED) { *(I *)out = 0; return 0; }
    if (type == sdaiADB) { *(I *)out = (I)v; return (I)out; }
    while (v && v->kind == V_TYPED && v->n == 1) v = v->items[0];
    I *o = out; double *d = out;
    if (!v || v->kind == V_NULL || v->kind == V_DERIVED) { *o = 0; return 0; }
    switch (type) {
    case sdaiINSTANCE: *o = v->kind == V_REF ? (I)v->ref : 0; return *o ? (I)out : 0;
    case sdaiAGGR: *o = v->kind == V_LIST ? (I)v : 0; return *o ? (I)out : 0;
    case sdaiREAL: if (v->kind != V_REAL && v->kind != V_INT) return *d = 0, 0; *d = v->kind == V_INT ? (double)v->i : v->d; return (I)out;
    case sdaiINTEGER: case sdaiBOOLEAN:
        if (v->kind == V_INT) *o = v->i; else if (v->kind == V_REAL) *o = (I)v->d;
        else if (v->kind == V_ENUM && (v->s[0] == 'T' || v->s[0] == 'F') && !v->s[1]) *o = v->s[0] == 'T';
        else return *o = 0, 0;
        return (I)out;
    default:
        if (!v->s) {                                 /* numbers and references read as text */
            char s[40];
            if (v->kind == V_INT) snprintf(s, 40, "%lld", (long long)v->i);
            else if (v->kind == V_REAL) snprintf(s, 40, "%.15G", v->d);
            else if (v->kind == V_REF) snprintf(s, 40, "#%lld", (long long)(v->ref ? v->ref->id : v->i));
            else return *o = 0, 0;
            v->s = dup(v->m, s, strlen(s));
        }
        if (type == sdaiUNICODE) { if (!v->w) v->w = wide(v->m, v->s); *o = (I)v->w; }
        else *o = (I)v->s;
        return (I)out;
    }
}
static void backRefs(Model *m, Inst *src, Val *v, int pos) {
    if (v->kind == V_REF && v->ref) { Back *b = al(m, sizeof(Back)); b->src = src; b->pos = pos; b->next = v->ref->back; v->ref->back = b; }
    else if (v->kind == V_LIST) for (int k = 0; k < v->n; k++) backRefs(m, src, v->items[k], pos);
}
static I getAttr(Inst *x, Attr *a, I type, void *out) {
    if (!x || !a) { *(I *)out = 0; return 0; }
    if (a->pos >= 0) return a->pos < x->args->n ? getv(x->args->items[a->pos], type, out) : (*(I *)out = 0);
    Model *m = x->m;                                 /* inverse attribute: instances pointing here */
    pthread_mutex_lock(&backLock);
    if (!m->backDone) { for (int k = 0; k < m->n; k++) for (int j = 0; j < m->inst[k]->args->n; j++) backRefs(m, m->inst[k], m->inst[k]->args->items[j], j); m->backDone = 1; }
    pthread_mutex_unlock(&backLock);
    Ent *t = a->invEnt ? findEnt(m, a->invEnt) : NULL;
    Val *list = val(m, V_LIST);
    for (Back *b = x->back; b; b = b->next) {
        Attr *f = t && a->invFor ? findAttr(b->src->ent, a->invFor) : NULL;
        if (f && isa(b->src->ent, t) && f->pos == b->pos) { Val *r = val(m, V_REF); r->ref = b->src; r->i = b->src->id; push(list, r); }
    }
    return getv(list, type == sdaiADB ? sdaiADB : sdaiAGGR, out);
}

/* ---- writing values ---- */
static Val *makeVal(Model *m, I type, I value) {
    Val *v;
    switch (type) {
    case sdaiINSTANCE: v = val(m, value ? V_REF : V_NULL); v->ref = (Inst *)value; if (value) v->i = v->ref->id; return v;
    case sdaiAGGR: case sdaiADB: return value ? (Val *)value : val(m, V_NULL);
    case sdaiREAL: v = val(m, V_REAL); v->d = value ? *(double *)value : 0; return v;
    case sdaiINTEGER: v = val(m, V_INT); v->i = value ? *(I *)value : 0; return v;
    case sdaiBOOLEAN: v = val(m, V_ENUM); v->s = value ? "T" : "F"; return v;
    case sdaiUNICODE: { char *s = utf8((const uint16_t *)value); v = val(m, V_STR); v->s = dup(m, s, strlen(s)); free(s); return v; }
    default:
        if (!value) return val(m, V_NULL);
        v = val(m, type == sdaiENUM || type == sdaiLOGICAL ? V_ENUM : type == sdaiBINARY ? V_BIN : V_STR);
        v->s = dup(m, (const char *)value, strlen((const char *)value));
        return v;
    }
}
static Val **slot(Inst *x, const char *name) {
    Attr *a = x ? findAttr(x->ent, name) : NULL;
    if (!a || a->pos < 0) return NULL;
    while (x->args->n <= a->pos) push(x->args, val(x->m, V_NULL));
    return &x->args->items[a->pos];
}

/* ---- the sdai / engine calls the program declares ---- */
I sdaiCreateModelBN(I repository, const char *fileName, const char *schemaName) { (void)repository; (void)fileName; Model *m = newModel(schemaName); hdrDefaults(m); return (I)m; }
I sdaiCreateModelBNUnicode(I repository, const uint16_t *fileName, const uint16_t *schemaName) {
    char *s = utf8(schemaName); I m = sdaiCreateModelBN(repository, NULL, s); free(s); (void)fileName; return m;
}
void sdaiCloseModel(I model) {
    Model *m = (Model *)model;
    if (!m) return;
    while (m->arena) { Arena *a = m->arena; m->arena = a->prev; free(a); }
    free(m->inst); free(m->ents); free(m->tab); free(m->byId); free(m);
}
static I openUnicode(const uint16_t *file, const uint16_t *schema) {
    char *f = utf8(file), *s = utf8(schema);
    Model *m = newModel(s);
    int ok = loadStep(m, f);
    free(f); free(s);
    if (!ok) { sdaiCloseModel((I)m); return 0; }
    return (I)m;
}
I sdaiOpenModelBNUnicode(I repository, const uint16_t *fileName, const uint16_t *schemaName) { (void)repository; return openUnicode(fileName, schemaName); }
void sdaiSaveModelBN(I model, const char *fileName) {
    Model *m = (Model *)model;
    if (!m || !fileName) return;
    char *p = strdup(fileName);
    for (char *c = p; *c; c++) if (*c == '\\') *c = '/';
    FILE *f = fopen(p, "wb");
    free(p);
    if (!f) return;
    hdrDefaults(m);
    fputs("ISO-10303-21;\nHEADER;\n", f);
    for (int k = 0; k < 3; k++) { writeVal(f, m->hdr[k]); fputs(";\n", f); }
    fputs("ENDSEC;\n\nDATA;\n", f);
    for (int k = 0; k < m->n; k++) { Inst *x = m->inst[k]; fprintf(f, "#%lld= %s", (long long)x->id, entName(x->ent)); writeVal(f, x->args); fputs(";\n", f); }
    fputs("ENDSEC;\n\nEND-ISO-10303-21;\n", f);
    fclose(f);
}
I sdaiGetEntity(I model, const char *entityName) { return model && entityName ? (I)findEnt((Model *)model, entityName) : 0; }
I sdaiGetEntityExtentBN(I model, const char *entityName) {
    Model *m = (Model *)model;
    Ent *t = m && entityName ? findEnt(m, entityName) : NULL;
    if (!t) return 0;
    if (t->extent && t->extentN == m->n) return (I)t->extent;
    Val *list = val(m, V_LIST);
    for (int k = 0; k < m->n; k++) if (isa(m->inst[k]->ent, t)) { Val *r = val(m, V_REF); r->ref = m->inst[k]; r->i = r->ref->id; push(list, r); }
    t->extentN = m->n;
    return (I)(t->extent = list);
}
I sdaiGetMemberCount(I aggregate) { return aggregate ? ((Val *)aggregate)->n : 0; }
I engiGetAggrElement(I aggregate, I index, I valueType, void *value) {
    Val *l = (Val *)aggregate;
    if (!l || index < 0 || index >= l->n) { *(I *)value = 0; return 0; }
    return getv(l->items[index], valueType, value);
}
I sdaiGetAttrBN(I instance, const char *attributeName, I valueType, void *value) {
    Inst *x = (Inst *)instance;
    return getAttr(x, x && attributeName ? findAttr(x->ent, attributeName) : NULL, valueType, value);
}
I sdaiGetAttrDefinition(I entity, const char *attributeName) { return entity && attributeName ? (I)findAttr((Ent *)entity, attributeName) : 0; }
I sdaiGetAttr(I instance, I attribute, I valueType, void *value) { return getAttr((Inst *)instance, (Attr *)attribute, valueType, value); }
I sdaiGetInstanceType(I instance) { return instance ? (I)((Inst *)instance)->ent : 0; }
I engiGetInstanceClassInfo(I instance) { return instance ? (I)((Inst *)instance)->ent->name : 0; }
I engiGetInstanceLocalId(I instance) { return instance ? ((Inst *)instance)->id : 0; }
I internalGetP21Line(I instance) { return instance ? ((Inst *)instance)->id : 0; }
I iterateOverInstances(I model, I instance, I *entity, I *attributeCount) {
    Model *m = (Model *)model;
    int next = instance ? ((Inst *)instance)->index + 1 : 0;
    Inst *x = m && next < m->n ? m->inst[next] : NULL;
    if (entity) *entity = x ? (I)x->ent : 0;
    if (attributeCount) *attributeCount = x ? x->args->n : 0;
    return (I)x;
}
I sdaiGetADBType(I adb) {
    Val *v = (Val *)adb;
    while (v && v->kind == V_TYPED && v->n == 1) v = v->items[0];
    if (!v) return 0;
    static const int types[] = { 0, 0, sdaiINTEGER, sdaiREAL, sdaiSTRING, sdaiENUM, sdaiBINARY, sdaiINSTANCE, sdaiAGGR, sdaiADB };
    return v->kind == V_ENUM && (!strcmp(v->s, "T") || !strcmp(v->s, "F")) ? sdaiBOOLEAN : types[v->kind];
}
I sdaiGetADBTypePath(I adb, I typeNameNumber) { Val *v = (Val *)adb; (void)typeNameNumber; return v && v->kind == V_TYPED ? (I)v->s : 0; }
I sdaiGetADBValue(I adb, I valueType, void *value) { return getv((Val *)adb, valueType, value); }

/* Header items by index: description, implementation level, name, time stamp, author,
 * organization, preprocessor version, originating system, authorization, file schema. */
static Val **hdrSlot(Model *m, I index, I sub, int grow) {
    static const int at[10][3] = { {0,0,1}, {0,1,0}, {1,0,0}, {1,1,0}, {1,2,1}, {1,3,1}, {1,4,0}, {1,5,0}, {1,6,0}, {2,0,1} };
    if (!m || index < 0 || index > 9 || sub < 0) return NULL;
    Val *h = m->hdr[at[index][0]];
    if (!h || at[index][1] >= h->n) return NULL;
    Val **s = &h->items[at[index][1]];
    if (!at[index][2]) return sub ? NULL : s;
    if ((*s)->kind != V_LIST) return NULL;
    while (grow && (*s)->n <= sub) push(*s, val(m, V_NULL));
    return sub < (*s)->n ? &(*s)->items[sub] : NULL;
}
I GetSPFFHeaderItem(I model, I itemIndex, I itemSubIndex, I valueType, void *value) {
    Val **s = hdrSlot((Model *)model, itemIndex, itemSubIndex, 0);
    if (!s || !getv(*s, valueType == sdaiUNICODE ? sdaiUNICODE : sdaiSTRING, value)) { *(I *)value = 0; return 1; }
    return 0;
}
I SetSPFFHeaderItem(I model, I itemIndex, I itemSubIndex, I valueType, I value) {
    Model *m = (Model *)model;
    if (m) hdrDefaults(m);
    Val **s = hdrSlot(m, itemIndex, itemSubIndex, 1);
    if (!s) return 1;
    *s = makeVal(m, valueType == sdaiUNICODE ? sdaiUNICODE : sdaiSTRING, value);
    return 0;
}
I sdaiCreateInstanceBN(I model, const char *entityName) {
    Model *m = (Model *)model;
    Ent *e = m && entityName ? findEnt(m, entityName) : NULL;
    if (!e) return 0;
    Val *args = val(m, V_LIST);
    for (int k = base(e) + e->nattr; k > 0; k--) push(args, val(m, V_NULL));
    return (I)addInst(m, m->maxId + 1, e, args);
}
void sdaiPutAttrBN(I instance, const char *attributeName, I valueType, I value) {
    Val **s = instance && attributeName ? slot((Inst *)instance, attributeName) : NULL;
    if (s) *s = makeVal(((Inst *)instance)->m, valueType, value);
}
I sdaiCreateAggrBN(I instance, const char *attributeName) {
    Inst *x = (Inst *)instance;
    Val *list = val(x ? x->m : NULL, V_LIST), **s = x && attributeName ? slot(x, attributeName) : NULL;
    if (s) *s = list;
    return (I)list;
}
void sdaiAppend(I aggregate, I valueType, I value) { if (aggregate) push((Val *)aggregate, makeVal(((Val *)aggregate)->m, valueType, value)); }
I sdaiCreateADB(I valueType, I value) { return (I)makeVal(NULL, valueType, value); }
void sdaiPutADBTypePath(I adb, I pathCount, const char *path) {
    Val *v = (Val *)adb;
    if (!v || !path || pathCount < 1) return;
    Val *inner = val(v->m, V_NULL);
    *inner = *v;
    memset(v, 0, sizeof(Val));
    v->m = inner->m; v->kind = V_TYPED; v->s = dup(v->m, path, strlen(path));
    push(v, inner);
}

/* ---- settings and modelling: no geometry kernel, so these answer empty ---- */
I setFormat() { return 0; }
I setFilter() { return 0; }
I setPostProcessing() { return 0; }
I circleSegments() { return 0; }
I cleanMemory() { return 0; }
I initializeModellingInstance(I model, I *noVertices, I *noIndices, double scale, I instance) {
    (void)model; (void)scale; (void)instance; *noVertices = 0; *noIndices = 0; return 0;
}
I finalizeModelling() { return 0; }
void getInstanceDerivedTransformationMatrix(I model, I instance, double *m11, double *m12, double *m13, double *m14,
        double *m21, double *m22, double *m23, double *m24, double *m31, double *m32, double *m33, double *m34,
        double *m41, double *m42, double *m43, double *m44) {
    double *m[16] = { m11, m12, m13, m14, m21, m22, m23, m24, m31, m32, m33, m34, m41, m42, m43, m44 };
    (void)model; (void)instance;
    for (int k = 0; k < 16; k++) *m[k] = k % 5 == 0;
}
void owlGetModel(I model, I *owlModel) { (void)model; *owlModel = 0; }
void owlGetInstance(I model, I instance, I *owlInstance) { (void)model; (void)instance; *owlInstance = 0; }
void owlBuildInstance(I model, I instance, I *owlInstance) { (void)model; (void)instance; *owlInstance = 0; }
void owlGetMappedItem(I owlInstance, I op, I *mapped, double *matrix) { (void)owlInstance; (void)op; (void)matrix; *mapped = 0; }

/* The geometry kernel's own calls (part 010's GeometryKernel and the launcher's first call). */
I OpenModel() { return 0; }
I OpenModelW() { return 0; }
I OpenModelS() { return 0; }
I ImportModelS() { return 0; }
I CloseModel() { return 0; }
I SaveModel() { return 0; }
I SaveModelS() { return 0; }
I SaveInstanceTree() { return 0; }
I SaveInstanceTreeS() { return 0; }
I SetFormat() { return 0; }
I GetFormat() { return 0; }
I RemoveInstance() { return 0; }
I RemoveInstances() { return 0; }
I RemoveInstanceRecursively() { return 0; }
void AddState() {}
I GetClassByName() { return 0; }
I GetPropertyByName() { return 0; }
I CreateInstance() { return 0; }
I GetInstanceClass() { return 0; }
I SetDataTypeProperty() { return 0; }
I SetObjectTypeProperty() { return 0; }
static I noValue(I *value, I *card) { *value = 0; *card = 0; return 0; }
I GetObjectTypeProperty(I model, I property, I *value, I *card) { (void)model; (void)property; return noValue(value, card); }
I GetObjectProperty(I instance, I property, I *value, I *card) { (void)instance; (void)property; return noValue(value, card); }
I GetDatatypeProperty(I instance, I property, I *value, I *card) { (void)instance; (void)property; return noValue(value, card); }
I GetInstancesByIterator() { return 0; }
I GetInstanceInverseReferencesByIterator() { return 0; }
double GetVolume() { return 0; }
double GetArea() { return 0; }
I CalculateInstance(I instance, I *vertexBufferSize, I *indexBufferSize, I *transformationBufferSize) {
    (void)instance; *vertexBufferSize = *indexBufferSize = 0; if (transformationBufferSize) *transformationBufferSize = 0; return 0;
}
I UpdateInstance() { return 0; }
I InferenceInstance() { return 0; }
I GetBoundingBox() { return 0; }
I UpdateInstanceVertexBuffer() { return 0; }
I UpdateInstanceIndexBuffer() { return 0; }
void ClearedInstanceExternalBuffers() {}
void ClearedExternalBuffers() {}
void CleanMemory() {}
I GetConceptualFaceCnt() { return 0; }
I GetConceptualFaceEx(I instance, I index, I *a, I *b, I *c, I *d, I *e, I *f, I *g, I *h, I *i, I *j) {
    I *all[10] = { a, b, c, d, e, f, g, h, i, j };
    (void)instance; (void)index;
    for (int k = 0; k < 10; k++) *all[k] = 0;
    return 0;
}
I GetLines(I instance, I *startIndex, I *noLines, I *startVertex, I *firstNotUsedVertex) {
    (void)instance; *startIndex = *noLines = *startVertex = *firstNotUsedVertex = 0; return 0;
}

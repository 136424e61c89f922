/*
 * Stand-in for CygnusOM, the telephone system's maintenance library (a Windows DLL that talks to
 * the telephone system over the network). Neither can be had here, so this library plays the
 * telephone system itself: it holds the system's data in the plain text file named by the
 * environment variable CYGNUS_OM_DATA (one record a line, fields separated by '|', see
 * cygnus.txt), reads it on every request and writes every change back to it.
 *
 * Each entry point takes the arguments and data layouts that OandM.OMLib passes, copies them,
 * returns 1 at once and answers later through the callback it was given, on a thread of its own.
 * Result codes: 1 success, 101 value out of range, 200 unknown extension, 201 nothing answers at
 * that address or port, 202 not logged in or wrong user or password, 205 wrong destination.
 */
#include <pthread.h>
#include <stdarg.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define OK 1
#define RANGE 101
#define NOT_FOUND 200
#define NO_ANSWER 201
#define NOT_LOGIN 202
#define DESTINATION 205

#define MAX_RECS 2048
#define MAX_FIELDS 12
#define FIELD 520

/* Field positions of an extension record:
 * ext|number|password|name|full name|language|dnd|greeting|my text no|my text data|follow-me on */
enum { E_NO = 1, E_PASSWORD, E_NAME, E_FULLNAME, E_LANGUAGE, E_DND, E_GREETING, E_MYTEXTNO, E_MYTEXT, E_FOLLOWME, E_FIELDS };

typedef struct { int n; char f[MAX_FIELDS][FIELD]; } rec;

static rec recs[MAX_RECS];
static int nrec;
static int registered;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

typedef struct job {
    void (*run)(struct job *);
    void *cb;
    char *s[4];
    unsigned u[2];
    unsigned char *items;
    unsigned count;
} job;

typedef void (*set_cb)(int rc, int func);
typedef void (*list_cb)(int rc, void *items, unsigned count);
typedef void (*ext_list_cb)(int rc, const char *ext, void *items, unsigned count);
typedef void (*no_list_cb)(int rc, unsigned no, void *items, unsigned count);
typedef void (*name_cb)(int rc, const char *ext, const char *name, const char *full);
typedef void (*value_cb)(int rc, const char *ext, int value);
typedef void (*text_cb)(int rc, const char *ext, int no, const char *text);

/* ---- the data file ---- */

static void load(void)
{
    const char *path = getenv("CYGNUS_OM_DATA");
    FILE *fp = fopen(path ? path : "cygnus.txt", "r");
    char line[MAX_FIELDS * FIELD];
    nrec = 0;
    if (!fp) return;
    while (nrec < MAX_RECS && fgets(line, sizeof line, fp)) {
        rec *r = &recs[nrec];
        char *p = line, *bar;
        line[strcspn(line, "\r\n")] = 0;
        if (!*line) continue;
        r->n = 0;
        do {
            bar = strchr(p, '|');
            if (bar) *bar = 0;
            snprintf(r->f[r->n++], FIELD, "%s", p);
            p = bar + 1;
        } while (bar && r->n < MAX_FIELDS);
        nrec++;
    }
    fclose(fp);
}

static void save(void)
{
    const char *path = getenv("CYGNUS_OM_DATA");
    FILE *fp = fopen(path ? path : "cygnus.txt", "w");
    if (!fp) return;
    for (int i = 0; i < nrec; i++)
        for (int k = 0; k < recs[i].n; k++)
            fprintf(fp, "%s%c", recs[i].f[k], k + 1 < recs[i].n ? '|' : '\n');
    fclose(fp);
}

/* A record of this type whose first field after the type is key (any, when key is NULL). */
static int matches(const rec *r, const char *type, const char *key)
{
    return r->n > 1 && !strcmp(r->f[0], type) && (!key || !strcmp(r->f[1], key));
}

static rec *find(const char *type, const char *key)
{
    for (int i = 0; i < nrec; i++)
        if (matches(&recs[i], type, key)) return &recs[i];
    return NULL;
}

static void removeall(const char *type, const char *key)
{
    int kept = 0;
    for (int i = 0; i < nrec; i++)
        if (!matches(&recs[i], type, key)) recs[kept++] = recs[i];
    nrec = kept;
}

/* Adds a record of n fields, each given as a string. */
static void add(int n, ...)
{
    va_list ap;
    if (nrec == MAX_RECS) return;
    va_start(ap, n);
    recs[nrec].n = n;
    for (int k = 0; k < n; k++) snprintf(recs[nrec].f[k], FIELD, "%s", va_arg(ap, const char *));
    va_end(ap);
    nrec++;
}

static unsigned num(const rec *r, int k) { return k < r->n ? (unsigned)strtoul(r->f[k], NULL, 10) : 0; }
static const char *str(const rec *r, int k) { return k < r->n ? r->f[k] : ""; }

static void setfield(rec *r, int k, const char *value)
{
    while (r->n <= k) r->f[r->n++][0] = 0;
    snprintf(r->f[k], FIELD, "%s", value);
}

static const char *itoa_(unsigned v, char *buf) { sprintf(buf, "%u", v); return buf; }

/* Copies a string into a fixed zero-padded field of width bytes, keeping the last one zero. */
static void put(unsigned char *dst, const char *src, size_t width)
{
    strncpy((char *)dst, src, width - 1);
}

/* Reads a fixed field of width bytes that need not end in zero. */
static const char *get(const unsigned char *src, size_t width, char *buf)
{
    memcpy(buf, src, width);
    buf[width] = 0;
    return buf;
}

static uint32_t u32(const unsigned char *p) { uint32_t v; memcpy(&v, p, 4); return v; }
static void put32(unsigned char *p, uint32_t v) { memcpy(p, &v, 4); }

/* Starts the request: locks and loads the data. Returns 202 before a successful Register, 200
 * when ext is given and unknown, else 1; *e gets the extension's record. */
static int begin(const char *ext, rec **e)
{
    pthread_mutex_lock(&lock);
    load();
    if (!registered) return NOT_LOGIN;
    if (ext && !(*e = find("ext", ext))) return NOT_FOUND;
    return OK;
}

static void finish(int changed)
{
    if (changed) save();
    pthread_mutex_unlock(&lock);
}

/* ---- requests ---- */

static void *worker(void *arg)
{
    job *j = arg;
    j->run(j);
    for (int k = 0; k < 4; k++) free(j->s[k]);
    free(j->items);
    free(j);
    return NULL;
}

static int go(void (*run)(job *), void *cb, const char *s0, const char *s1, const char *s2, const char *s3,
              unsigned u0, unsigned u1, const void *items, unsigned count, size_t stride)
{
    pthread_t t;
    job *j = calloc(1, sizeof *j);
    const char *s[4] = { s0, s1, s2, s3 };
    j->run = run;
    j->cb = cb;
    for (int k = 0; k < 4; k++) j->s[k] = strdup(s[k] ? s[k] : "");
    j->u[0] = u0;
    j->u[1] = u1;
    j->count = count;
    if (items && count) {
        j->items = malloc(count * stride);
        memcpy(j->items, items, count * stride);
    }
    pthread_create(&t, NULL, worker, j);
    pthread_detach(t);
    return OK;
}

static void run_register(job *j)
{
    rec *sys, *user;
    int rc = OK;
    pthread_mutex_lock(&lock);
    load();
    sys = find("system", NULL);
    if (strncmp(j->s[0], "127.", 4) && strcmp(j->s[0], "::1") && strcmp(j->s[0], "localhost"))
        rc = NO_ANSWER;
    else if (!sys || strcmp(str(sys, 1), j->s[1]))
        rc = NO_ANSWER;
    else if (num(sys, 2) != j->u[0])
        rc = DESTINATION;
    else if (!(user = find("ext", j->s[2])) || strcmp(str(user, E_PASSWORD), j->s[3]))
        rc = NOT_LOGIN;
    registered = rc == OK;
    pthread_mutex_unlock(&lock);
    ((set_cb)j->cb)(rc, 11);
}

int OM_RegistCygnusData(set_cb cb, const char *ip, const char *port, int ipv6, unsigned dest, const char *user, const char *password)
{
    return go(run_register, cb, ip, port, user, password, dest, 0, NULL, 0, 0);
}

/* Lists every record of a type, with the given fixed layout, for the list callbacks. */
typedef void (*fill_fn)(unsigned char *item, const rec *r);

static void run_list(job *j, const char *type, const char *key, size_t stride, fill_fn fill, int kind)
{
    rec *e;
    unsigned n = 0;
    int rc = begin(NULL, &e);
    unsigned char *buf = calloc(nrec + 1, stride);
    for (int i = 0; rc == OK && i < nrec; i++)
        if (matches(&recs[i], type, key)) fill(buf + stride * n++, &recs[i]);
    finish(0);
    if (rc != OK) n = 0;
    if (kind == 0) ((list_cb)j->cb)(rc, buf, n);
    else if (kind == 1) ((ext_list_cb)j->cb)(rc, j->s[0], buf, n);
    else ((no_list_cb)j->cb)(rc, j->u[0], buf, n);
    free(buf);
}

static void fill_svc(unsigned char *p, const rec *r) { put(p, str(r, 1), 9); put(p + 9, str(r, 2), 9); }
static void fill_trunk(unsigned char *p, const rec *r) { put32(p, num(r, 1)); }
static void fill_slot(unsigned char *p, const rec *r) { put(p, str(r, 1), 9); }
static void fill_name(unsigned char *p, const rec *r) { put(p, str(r, 1), 9); put(p + 9, str(r, E_NAME), 49); put(p + 58, str(r, E_FULLNAME), 49); }
/* Function and DSS keys: number, function code[4], expansion data[25], function name[128]. */
static void fill_key(unsigned char *p, const rec *r) { put32(p, num(r, 2)); put(p + 4, str(r, 3), 4); put(p + 8, str(r, 4), 25); put(p + 33, str(r, 5), 128); }
static void fill_text(unsigned char *p, const rec *r) { put32(p, num(r, 1)); put(p + 4, str(r, 2), 97); }
static void fill_pair(unsigned char *p, const rec *r) { put32(p, num(r, 2)); put32(p + 4, num(r, 3)); }
static void fill_night(unsigned char *p, const rec *r) { put32(p, num(r, 1)); put32(p + 4, num(r, 2)); }
static void fill_ring(unsigned char *p, const rec *r) { for (int k = 0; k < 4; k++) put32(p + 4 * k, num(r, 2 + k)); }
static void fill_fwd(unsigned char *p, const rec *r) { put(p, str(r, 3), 9); put32(p + 9, num(r, 2)); }
static void fill_follow(unsigned char *p, const rec *r) { put(p, str(r, 2), 9); }

static void run_svc(job *j) { run_list(j, "svc", NULL, 18, fill_svc, 0); }
static void run_trunks(job *j) { run_list(j, "trunk", NULL, 4, fill_trunk, 0); }
static void run_exts(job *j) { run_list(j, "ext", NULL, 9, fill_slot, 0); }
static void run_vexts(job *j) { run_list(j, "vext", NULL, 9, fill_slot, 0); }
static void run_names(job *j) { run_list(j, "ext", NULL, 107, fill_name, 0); }
static void run_texts(job *j) { run_list(j, "text", NULL, 101, fill_text, 0); }
static void run_night(job *j) { run_list(j, "night", NULL, 8, fill_night, 0); }

int OM_GetServiceCodeList(void *cb) { return go(run_svc, cb, 0, 0, 0, 0, 0, 0, NULL, 0, 0); }
int OM_GetTrunkNoDevCaps(void *cb) { return go(run_trunks, cb, 0, 0, 0, 0, 0, 0, NULL, 0, 0); }
int OM_GetExtNoDevCaps(void *cb) { return go(run_exts, cb, 0, 0, 0, 0, 0, 0, NULL, 0, 0); }
int OM_GetVirtualExtNoDevCaps(void *cb) { return go(run_vexts, cb, 0, 0, 0, 0, 0, 0, NULL, 0, 0); }
int OM_GetAllExtensionName(void *cb) { return go(run_names, cb, 0, 0, 0, 0, 0, 0, NULL, 0, 0); }
int OM_GetTextMessagesSetup(void *cb) { return go(run_texts, cb, 0, 0, 0, 0, 0, 0, NULL, 0, 0); }
int OM_GetNightModeSwitching(void *cb) { return go(run_night, cb, 0, 0, 0, 0, 0, 0, NULL, 0, 0); }

/* Lists of one extension, answered with the extension first; an unknown one gives 200. */
static void run_ext_list(job *j, const char *type, size_t stride, fill_fn fill)
{
    rec *e;
    unsigned n = 0;
    int rc = begin(j->s[0], &e);
    unsigned char *buf = calloc(nrec + 1, stride);
    int ordered = !strcmp(type, "key");     /* keys answer in button order, the rest as stored */
    for (unsigned button = 0; rc == OK && button <= (ordered ? 48 : 0); button++)
        for (int i = 0; i < nrec; i++)
            if (matches(&recs[i], type, j->s[0]) && (!ordered || num(&recs[i], 2) == button))
                fill(buf + stride * n++, &recs[i]);
    finish(0);
    ((ext_list_cb)j->cb)(rc, j->s[0], buf, n);
    free(buf);
}

/* Keys come packed, 161 bytes a key, as SetProgrammableKeys sends them. */
static void run_keys(job *j) { run_ext_list(j, "key", 161, fill_key); }
static void run_acd(job *j) { run_ext_list(j, "acd", 8, fill_pair); }
static void run_fwd(job *j) { run_ext_list(j, "fwd", 13, fill_fwd); }
/* Follow-me numbers come in slots of the extension's width, 9 bytes. */
static void run_follow(job *j) { run_ext_list(j, "follow", 9, fill_follow); }

int OM_GetProgrammableFunctionKey(void *cb, const char *ext) { return go(run_keys, cb, ext, 0, 0, 0, 0, 0, NULL, 0, 0); }
int OM_GetACDAgentExtForACDGrp(void *cb, const char *ext) { return go(run_acd, cb, ext, 0, 0, 0, 0, 0, NULL, 0, 0); }
int OM_GetCallForward(void *cb, const char *ext) { return go(run_fwd, cb, ext, 0, 0, 0, 0, 0, NULL, 0, 0); }
int OM_GetFollowMe(void *cb, const char *ext) { return go(run_follow, cb, ext, 0, 0, 0, 0, 0, NULL, 0, 0); }

/* DSS keys of one console and incoming ring group assignments, answered with the number. */
static void run_numbered(job *j, const char *type, unsigned max, size_t stride, fill_fn fill)
{
    char key[16];
    if (j->u[0] < 1 || j->u[0] > max) {
        ((no_list_cb)j->cb)(RANGE, j->u[0], NULL, 0);
        return;
    }
    run_list(j, type, itoa_(j->u[0], key), stride, fill, 2);
}

static void run_dss(job *j) { run_numbered(j, "dss", 32, 161, fill_key); }
static void run_ring(job *j) { run_numbered(j, "ring", 100, 16, fill_ring); }

int OM_GetDSSKeyAssignment(void *cb, unsigned console) { return go(run_dss, cb, 0, 0, 0, 0, console, 0, NULL, 0, 0); }
int OM_GetIncomingGrpForACDGrp(void *cb, unsigned group) { return go(run_ring, cb, 0, 0, 0, 0, group, 0, NULL, 0, 0); }

/* Every extension with ACD groups: number[9] and 64 bytes of flags, one byte a group holding its
 * operation mode. */
static void run_all_acd(job *j)
{
    rec *e;
    unsigned n = 0;
    int rc = begin(NULL, &e);
    unsigned char *buf = calloc(nrec + 1, 73);
    for (int i = 0; rc == OK && i < nrec; i++) {
        unsigned char *item = buf + 73 * n;
        int groups = 0;
        if (!matches(&recs[i], "ext", NULL)) continue;
        for (int k = 0; k < nrec; k++)
            if (matches(&recs[k], "acd", recs[i].f[1]) && num(&recs[k], 3) >= 1 && num(&recs[k], 3) <= 64) {
                item[9 + num(&recs[k], 3) - 1] = (unsigned char)num(&recs[k], 2);
                groups++;
            }
        if (groups) {
            put(item, recs[i].f[1], 9);
            n++;
        }
    }
    finish(0);
    ((list_cb)j->cb)(rc, buf, n);
    free(buf);
}

int OM_GetAllACDAgentExtForACDGrp(void *cb) { return go(run_all_acd, cb, 0, 0, 0, 0, 0, 0, NULL, 0, 0); }

/* Single values of one extension. */
static void run_name(job *j)
{
    rec *e = NULL;
    int rc = begin(j->s[0], &e);
    char name[FIELD] = "", full[FIELD] = "";
    if (rc == OK) {
        strcpy(name, str(e, E_NAME));
        strcpy(full, str(e, E_FULLNAME));
    }
    finish(0);
    ((name_cb)j->cb)(rc, j->s[0], name, full);
}

static void run_value(job *j)
{
    rec *e = NULL;
    int rc = begin(j->s[0], &e), value = rc == OK ? (int)num(e, j->u[0]) : 0;
    finish(0);
    ((value_cb)j->cb)(rc, j->s[0], value);
}

static void run_mytext(job *j)
{
    rec *e = NULL;
    int rc = begin(j->s[0], &e), no = 0;
    char text[FIELD] = "";
    if (rc == OK) {
        no = (int)num(e, E_MYTEXTNO);
        strcpy(text, str(e, E_MYTEXT));
    }
    finish(0);
    ((text_cb)j->cb)(rc, j->s[0], no, text);
}

int OM_GetExtensionName(void *cb, const char *ext) { return go(run_name, cb, ext, 0, 0, 0, 0, 0, NULL, 0, 0); }
int OM_GetPersonalGreetingMessage(void *cb, const char *ext) { return go(run_value, cb, ext, 0, 0, 0, E_GREETING, 0, NULL, 0, 0); }
int OM_GetDoNotDisturb(void *cb, const char *ext) { return go(run_value, cb, ext, 0, 0, 0, E_DND, 0, NULL, 0, 0); }
int OM_GetMyTextMessages(void *cb, const char *ext) { return go(run_mytext, cb, ext, 0, 0, 0, 0, 0, NULL, 0, 0); }

/* ---- sets ---- */

/* Sets one field of an extension: u[0] the field, s[1] the value, u[1] the largest value allowed
 * (a length for text), s[2] the full name or my text data that goes with it, s[3] the feature
 * code. */
static void run_set_field(job *j)
{
    rec *e = NULL;
    int rc = begin(j->s[0], &e), text = j->u[0] == E_NAME;
    unsigned value = (unsigned)strtoul(j->s[1], NULL, 10);
    if (rc == OK && (text ? strlen(j->s[1]) > j->u[1] : value > j->u[1])) rc = RANGE;
    if (rc == OK && j->u[0] == E_MYTEXTNO && strlen(j->s[2]) > 80) rc = RANGE;
    if (rc == OK) {
        setfield(e, j->u[0], j->s[1]);
        if (j->u[0] == E_NAME) setfield(e, E_FULLNAME, j->s[2]);
        if (j->u[0] == E_MYTEXTNO) setfield(e, E_MYTEXT, j->s[2]);
    }
    finish(rc == OK);
    ((set_cb)j->cb)(rc, atoi(j->s[3]));
}

static int set_field(void *cb, const char *ext, int field, unsigned value, const char *text, unsigned max, const char *extra, const char *func)
{
    char buf[16];
    return go(run_set_field, cb, ext, text ? text : itoa_(value, buf), extra, func, field, max, NULL, 0, 0);
}

int OM_SetExtensionName(void *cb, const char *ext, const char *name, const char *full) { return set_field(cb, ext, E_NAME, 0, name, 48, full, "62"); }
int OM_SetDisplayLanguage(void *cb, const char *ext, unsigned language) { return set_field(cb, ext, E_LANGUAGE, language, NULL, 15, NULL, "192"); }
int OM_SetPersonalGreetingMessage(void *cb, const char *ext, unsigned msg) { return set_field(cb, ext, E_GREETING, msg, NULL, 8, NULL, "122"); }
int OM_SetDoNotDisturb(void *cb, const char *ext, unsigned mode) { return set_field(cb, ext, E_DND, mode, NULL, 7, NULL, "162"); }
int OM_SetMyTextMessages(void *cb, const char *ext, unsigned no, const char *data) { return set_field(cb, ext, E_MYTEXTNO, no, NULL, 20, data, "172"); }

/* Replaces items of a list. Each kind checks and stores one item; it returns 0 when a value is
 * out of range. key is the extension or number the items belong to. */
typedef int (*store_fn)(const unsigned char *item, const char *key);

/* A function or DSS key, numbered 1 to max: it replaces the key of that number. */
static int store_button(const unsigned char *p, const char *type, const char *key, unsigned max)
{
    char b[16], f[8], x[32], nm[136];
    if (u32(p) < 1 || u32(p) > max) return 0;
    itoa_(u32(p), b);
    for (int i = 0; i < nrec; i++)
        if (matches(&recs[i], type, key) && !strcmp(recs[i].f[2], b)) recs[i--] = recs[--nrec];
    add(6, type, key, b, get(p + 4, 4, f), get(p + 8, 25, x), get(p + 33, 128, nm));
    return 1;
}

static int store_key(const unsigned char *p, const char *ext) { return store_button(p, "key", ext, 48); }
static int store_dss(const unsigned char *p, const char *console) { return store_button(p, "dss", console, 60); }

static int store_text(const unsigned char *p, const char *unused)
{
    char b[16], t[104];
    if (u32(p) < 1 || u32(p) > 20) return 0;
    removeall("text", itoa_(u32(p), b));
    add(3, "text", b, get(p + 4, 97, t));
    return 1;
}

static int store_acd(const unsigned char *p, const char *ext)
{
    char m[16], g[16];
    if (u32(p) > 8 || u32(p + 4) < 1 || u32(p + 4) > 64) return 0;
    add(4, "acd", ext, itoa_(u32(p), m), itoa_(u32(p + 4), g));
    return 1;
}

static int store_ring(const unsigned char *p, const char *group)
{
    char v[4][16];
    if (u32(p + 4) < 1 || u32(p + 4) > 64 || u32(p + 12) > 7) return 0;
    for (int k = 0; k < 4; k++) itoa_(u32(p + 4 * k), v[k]);
    add(6, "ring", group, v[0], v[1], v[2], v[3]);
    return 1;
}

static int store_night(const unsigned char *p, const char *unused)
{
    char m[16], g[16];
    if (u32(p) > 8 || u32(p + 4) < 1 || u32(p + 4) > 32) return 0;
    for (int i = 0; i < nrec; i++)
        if (matches(&recs[i], "night", NULL) && num(&recs[i], 2) == u32(p + 4)) recs[i--] = recs[--nrec];
    add(3, "night", itoa_(u32(p), m), itoa_(u32(p + 4), g));
    return 1;
}

static int store_fwd(const unsigned char *p, const char *ext)
{
    char c[16], nb[16];
    if (u32(p + 9) > 5) return 0;
    add(4, "fwd", ext, itoa_(u32(p + 9), c), get(p, 9, nb));
    return 1;
}

static int store_follow(const unsigned char *p, const char *ext)
{
    char nb[16];
    add(3, "follow", ext, get(p, 9, nb));
    return 1;
}

/* s[0] the extension (or "" for lists of the system), u[0] a number from 1 to maxkey that the
 * items belong to (maxkey 0: none), u[1] the feature code; replace tells whether the old items of
 * the key go first; at most maxcount items. */
static void run_store(job *j, const char *type, size_t stride, store_fn store, int replace, unsigned maxcount, unsigned maxkey)
{
    rec *e;
    char nb[16];
    const char *key = *j->s[0] ? j->s[0] : j->u[0] ? itoa_(j->u[0], nb) : NULL;
    int rc = begin(*j->s[0] ? j->s[0] : NULL, &e);
    int saved_n = nrec;
    static rec saved[MAX_RECS];
    if (rc == OK && (j->count > maxcount || (maxkey && (j->u[0] < 1 || j->u[0] > maxkey))))
        rc = RANGE;
    if (rc == OK) {
        memcpy(saved, recs, sizeof(rec) * nrec);
        if (replace) removeall(type, key);
        for (unsigned i = 0; i < j->count; i++)
            if (!store(j->items + stride * i, key)) rc = RANGE;
        if (rc != OK) {     /* nothing changes when one item is out of range */
            memcpy(recs, saved, sizeof(rec) * saved_n);
            nrec = saved_n;
        }
    }
    if (rc == OK && !strcmp(type, "follow")) setfield(e, E_FOLLOWME, j->s[1]);
    finish(rc == OK);
    ((set_cb)j->cb)(rc, (int)j->u[1]);
}

/* SetProgrammableKeys and SetDssKeys write 161 bytes a key, SetTextMessages 101 a message. */
static void run_set_keys(job *j) { run_store(j, "key", 161, store_key, 0, 48, 0); }
static void run_set_texts(job *j) { run_store(j, "text", 101, store_text, 0, 20, 0); }
static void run_set_dss(job *j) { run_store(j, "dss", 161, store_dss, 0, 60, 32); }
static void run_set_acd(job *j) { run_store(j, "acd", 8, store_acd, 1, 64, 0); }
static void run_set_ring(job *j) { run_store(j, "ring", 16, store_ring, 1, 64, 100); }
static void run_set_night(job *j) { run_store(j, "night", 8, store_night, 0, 32, 0); }
static void run_set_fwd(job *j) { run_store(j, "fwd", 13, store_fwd, 1, 5, 0); }
/* SetFollowMe writes each number in a slot of 9 bytes. */
static void run_set_follow(job *j) { run_store(j, "follow", 9, store_follow, 1, 511, 0); }

int OM_SetProgrammableFunctionKey(void *cb, const char *ext, const void *items, unsigned n) { return go(run_set_keys, cb, ext, 0, 0, 0, 0, 72, items, n, 161); }
int OM_SetTextMessagesSetup(void *cb, const void *items, unsigned n) { return go(run_set_texts, cb, 0, 0, 0, 0, 0, 82, items, n, 101); }
int OM_SetDSSKeyAssignment(void *cb, unsigned console, const void *items, unsigned n)
{
    return go(run_set_dss, cb, 0, 0, 0, 0, console, 92, items, n, 161);
}
int OM_SetACDAgentExtForACDGrp(void *cb, const char *ext, const void *items, unsigned n) { return go(run_set_acd, cb, ext, 0, 0, 0, 0, 102, items, n, 8); }
int OM_SetIncomingGrpForACDGrp(void *cb, unsigned group, const void *items, unsigned n) { return go(run_set_ring, cb, 0, 0, 0, 0, group, 112, items, n, 16); }
int OM_SetNightModeSwitching(void *cb, const void *items, unsigned n) { return go(run_set_night, cb, 0, 0, 0, 0, 0, 132, items, n, 8); }
int OM_SetCallForward(void *cb, const char *ext, const void *items, unsigned n) { return go(run_set_fwd, cb, ext, 0, 0, 0, 0, 142, items, n, 13); }
int OM_SetFollowMe(void *cb, const char *ext, unsigned onoff, const void *items, unsigned n)
{
    char b[16];
    return go(run_set_follow, cb, ext, itoa_(onoff ? 1 : 0, b), 0, 0, 0, 152, items, n, 9);
}

/* Stand-in for the document-management client's dmscli library: login state, the datasource kept as
   a folder tree ($PWSTANDIN_DIR/<datasource>/Documents: projects are folders, documents are files),
   the ids and GUIDs it assigns and keeps in <datasource>/.pwindex, check-out and copy-out into the
   user's working folder, monikers ("pw:\\<datasource>\Documents\<project path>\<document>"), user
   settings ($PWSTANDIN_DIR/settings.txt), applications (<datasource>/applications.txt: id, name,
   extensions) and document locations (<datasource>/srs.txt names the spatial reference systems). */
#define _GNU_SOURCE
#include "pwstandin.h"
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>
#include <dirent.h>
#include <locale.h>
#include <pwd.h>
#include <sys/stat.h>

#define MAXP 1024
#define MAXD 8192
#define MAXU 256
#define MAXS 64
typedef struct { char guid[37]; char name[256]; } pw_srs;
typedef struct { char doc[37]; char srs[37]; double x, y, z; } pw_loc;

static char root[PW_MAXPATH], ds[256];
static int logged_in = 0, current_app = 0;
static pw_project P[MAXP]; static int np;
static pw_document D[MAXD]; static int nd;
static char U[MAXU][128]; static int uid[MAXU]; static int nu;
static pw_srs S[MAXS]; static int ns;
static pw_loc L[MAXD]; static int nl;

/* ---------- small helpers ---------- */
static void to_native(const char *in, char *out) { size_t i; for (i = 0; in[i] && i < PW_MAXPATH - 1; i++) out[i] = in[i] == '\\' ? '/' : in[i]; out[i] = 0; }
static void to_win(const char *in, char *out) { size_t i; for (i = 0; in[i] && i < PW_MAXPATH - 1; i++) out[i] = in[i] == '/' ? '\\' : in[i]; out[i] = 0; }
static const char *me(void) { const char *u = getenv("USER"); struct passwd *pw; if (u && *u) return u; pw = getpwuid(getuid()); return pw ? pw->pw_name : "user"; }
static const char *node(void) { static char h[128]; gethostname(h, sizeof h - 1); return h; }
static int exists(const char *p) { struct stat st; return stat(p, &st) == 0; }
static void newguid(char *g)
{
    unsigned char b[16]; FILE *f = fopen("/dev/urandom", "rb"); int i;
    if (!f || fread(b, 1, 16, f) != 16) for (i = 0; i < 16; i++) b[i] = rand();
    if (f) fclose(f);
    b[6] = (b[6] & 15) | 0x40; b[8] = (b[8] & 63) | 0x80;
    sprintf(g, "%02x%02x%02x%02x-%02x%02x-%02x%02x-%02x%02x-%02x%02x%02x%02x%02x%02x",
            b[0], b[1], b[2], b[3], b[4], b[5], b[6], b[7], b[8], b[9], b[10], b[11], b[12], b[13], b[14], b[15]);
}
static void guid_to_struct(const char *g, PWGUID *o)
{
    unsigned v[11]; int i;
    memset(o, 0, sizeof *o);
    if (!g || sscanf(g, "%8x-%4x-%4x-%2x%2x-%2x%2x%2x%2x%2x%2x", &v[0], &v[1], &v[2], &v[3], &v[4], &v[5], &v[6], &v[7], &v[8], &v[9], &v[10]) != 11) return;
    o->d1 = v[0]; o->d2 = v[1]; o->d3 = v[2];
    for (i = 0; i < 8; i++) o->d4[i] = v[3 + i];
}
static void struct_to_guid(const PWGUID *o, char *g)
{
    sprintf(g, "%08x-%04x-%04x-%02x%02x-%02x%02x%02x%02x%02x%02x", o->d1, o->d2, o->d3,
            o->d4[0], o->d4[1], o->d4[2], o->d4[3], o->d4[4], o->d4[5], o->d4[6], o->d4[7]);
}
static int copyfile(const char *from, const char *to)
{
    FILE *a = fopen(from, "rb"), *b; char buf[65536]; size_t n;
    if (!a) return 0;
    unlink(to);
    b = fopen(to, "wb");
    if (!b) { fclose(a); return 0; }
    while ((n = fread(buf, 1, sizeof buf, a)) > 0) fwrite(buf, 1, n, b);
    fclose(a);
    return fclose(b) == 0;
}
static void mkdirs(const char *path)
{
    char t[PW_MAXPATH]; char *p;
    snprintf(t, sizeof t, "%s", path);
    for (p = t + 1; *p; p++) if (*p == '/') { *p = 0; mkdir(t, 0777); *p = '/'; }
    mkdir(t, 0777);
}
static int put(const char *s, wch *buf, int size)
{
    if (!buf || !utf8_to_u16_buf(s, buf, size)) { pw_set_error(PWE_FILE, "Buffer too small"); return 0; }
    return 1;
}
static char *setting_file(char *out) { sprintf(out, "%s/settings.txt", root); return out; }

/* ---------- the index ---------- */
static void dspath(char *out, const char *rel) { if (rel && *rel) sprintf(out, "%s/%s/Documents/%s", root, ds, rel); else sprintf(out, "%s/%s/Documents", root, ds); }
static pw_project *proj(int id) { int i; for (i = 0; i < np; i++) if (P[i].id == id) return &P[i]; return NULL; }
static pw_document *doc(int p, int d) { int i; for (i = 0; i < nd; i++) if (D[i].id == d && (p <= 0 || D[i].proj == p)) return &D[i]; return NULL; }
static void docfile(const pw_document *d, char *out) { char r[PW_MAXPATH]; snprintf(r, sizeof r, "%s/%s", proj(d->proj)->rel, d->name); dspath(out, r); }

static void save(void)
{
    char f[PW_MAXPATH], t[PW_MAXPATH]; FILE *o; int i;
    sprintf(f, "%s/%s/.pwindex", root, ds); sprintf(t, "%s.tmp", f);
    if (!(o = fopen(t, "w"))) return;
    for (i = 0; i < np; i++) fprintf(o, "P\t%d\t%s\t%s\n", P[i].id, P[i].guid, P[i].rel);
    for (i = 0; i < nd; i++) fprintf(o, "D\t%d\t%d\t%s\t%s\t%s\t%s\t%s\t%s\n", D[i].id, D[i].proj, D[i].guid, D[i].name, D[i].user, D[i].node, D[i].outpath, D[i].copypath);
    for (i = 0; i < nu; i++) fprintf(o, "U\t%d\t%s\n", uid[i], U[i]);
    for (i = 0; i < ns; i++) fprintf(o, "S\t%s\t%s\n", S[i].guid, S[i].name);
    for (i = 0; i < nl; i++) fprintf(o, "L\t%s\t%s\t%.17g\t%.17g\t%.17g\n", L[i].doc, L[i].srs, L[i].x, L[i].y, L[i].z);
    fclose(o);
    rename(t, f);
}

static int doc_named_exists(int p, const char *name)
{
    int i;
    for (i = 0; i < nd; i++) if (D[i].proj == p && strcmp(D[i].name, name) == 0) return 1;
    return 0;
}

static int scan(const char *rel)
{
    char path[PW_MAXPATH], sub[PW_MAXPATH]; DIR *dir; struct dirent *e; int changed = 0, i, pid = 0, maxid = 0;
    dspath(path, rel);
    if (*rel) {
        for (i = 0; i < np; i++) if (strcmp(P[i].rel, rel) == 0) pid = P[i].id;
        if (!pid && np < MAXP) {
            for (i = 0; i < np; i++) if (P[i].id > maxid) maxid = P[i].id;
            pid = maxid + 1; P[np].id = pid; newguid(P[np].guid); snprintf(P[np].rel, PW_MAXPATH, "%s", rel); np++; changed = 1;
        }
    }
    if (!(dir = opendir(path))) return changed;
    while ((e = readdir(dir))) {
        struct stat st;
        if (e->d_name[0] == '.') continue;
        snprintf(sub, sizeof sub, "%s/%s", path, e->d_name);
        if (stat(sub, &st) != 0) continue;
        if (S_ISDIR(st.st_mode)) {
            char r[PW_MAXPATH];
            if (*rel) snprintf(r, sizeof r, "%s/%s", rel, e->d_name); else snprintf(r, sizeof r, "%s", e->d_name);
            changed |= scan(r);
        } else if (pid && !doc_named_exists(pid, e->d_name) && nd < MAXD) {
            maxid = 0;
            for (i = 0; i < nd; i++) if (D[i].id > maxid) maxid = D[i].id;
            memset(&D[nd], 0, sizeof D[nd]);
            D[nd].id = maxid + 1; D[nd].proj = pid; newguid(D[nd].guid); snprintf(D[nd].name, 256, "%s", e->d_name); nd++; changed = 1;
        }
    }
    closedir(dir);
    return changed;
}

/* Reads the index, assigns ids to folders and files that have none, drops entries whose folder or file
   is gone, and writes the index back when anything changed. */
static int load(void)
{
    char f[PW_MAXPATH], line[4 * PW_MAXPATH]; FILE *in; int changed, i, j;
    if (!logged_in) { pw_set_error(PWE_NOT_LOGGED_IN, "Not logged in to a datasource"); return 0; }
    np = nd = nu = ns = nl = 0;
    sprintf(f, "%s/%s/.pwindex", root, ds);
    if ((in = fopen(f, "r"))) {
        while (fgets(line, sizeof line, in)) {
            char *fld[10] = {0}, *p = line; int k = 0;
            line[strcspn(line, "\r\n")] = 0;
            while (k < 10 && p) fld[k++] = strsep(&p, "\t");
            for (j = k; j < 10; j++) fld[j] = "";
            if (!strcmp(fld[0], "P") && np < MAXP) { P[np].id = atoi(fld[1]); snprintf(P[np].guid, 37, "%s", fld[2]); snprintf(P[np].rel, PW_MAXPATH, "%s", fld[3]); np++; }
            else if (!strcmp(fld[0], "D") && nd < MAXD) {
                pw_document *d = &D[nd++];
                d->id = atoi(fld[1]); d->proj = atoi(fld[2]); snprintf(d->guid, 37, "%s", fld[3]); snprintf(d->name, 256, "%s", fld[4]);
                snprintf(d->user, 128, "%s", fld[5]); snprintf(d->node, 128, "%s", fld[6]); snprintf(d->outpath, PW_MAXPATH, "%s", fld[7]); snprintf(d->copypath, PW_MAXPATH, "%s", fld[8]);
            }
            else if (!strcmp(fld[0], "U") && nu < MAXU) { uid[nu] = atoi(fld[1]); snprintf(U[nu], 128, "%s", fld[2]); nu++; }
            else if (!strcmp(fld[0], "S") && ns < MAXS) { snprintf(S[ns].guid, 37, "%s", fld[1]); snprintf(S[ns].name, 256, "%s", fld[2]); ns++; }
            else if (!strcmp(fld[0], "L") && nl < MAXD) { snprintf(L[nl].doc, 37, "%s", fld[1]); snprintf(L[nl].srs, 37, "%s", fld[2]); L[nl].x = atof(fld[3]); L[nl].y = atof(fld[4]); L[nl].z = atof(fld[5]); nl++; }
        }
        fclose(in);
    }
    changed = 0;
    for (i = 0; i < np; i++) { dspath(f, P[i].rel); if (!exists(f)) { P[i--] = P[--np]; changed = 1; } }
    for (i = 0; i < nd; i++) { if (!proj(D[i].proj)) { D[i--] = D[--nd]; changed = 1; continue; } docfile(&D[i], f); if (!exists(f)) { D[i--] = D[--nd]; changed = 1; } }
    changed |= scan("");
    for (i = 0; i < nu; i++) if (!strcmp(U[i], me())) break;
    if (i == nu && nu < MAXU) { int m = 0; for (j = 0; j < nu; j++) if (uid[j] > m) m = uid[j]; uid[nu] = m + 1; snprintf(U[nu], 128, "%s", me()); nu++; changed = 1; }
    sprintf(f, "%s/%s/srs.txt", root, ds);
    if ((in = fopen(f, "r"))) {
        while (fgets(line, sizeof line, in)) {
            line[strcspn(line, "\r\n")] = 0;
            if (!*line) continue;
            for (i = 0; i < ns; i++) if (!strcasecmp(S[i].name, line)) break;
            if (i == ns && ns < MAXS) { newguid(S[ns].guid); snprintf(S[ns].name, 256, "%s", line); ns++; changed = 1; }
        }
        fclose(in);
    }
    if (changed) save();
    return 1;
}

static pw_document *find(int p, int d)
{
    pw_document *r;
    if (!load()) return NULL;
    if (!(r = doc(p, d))) pw_set_error(PWE_NO_DOCUMENT, "Document %d in project %d not found", d, p);
    return r;
}
static int mine(const pw_document *d) { return d->user[0] && !strcmp(d->user, me()) && !strcmp(d->node, node()); }

/* ---------- shared with dmawin ---------- */
int pw_logged_in(void) { return logged_in; }

int pw_login(const char *datasource)
{
    char f[PW_MAXPATH];
    if (!*root) { pw_set_error(PWE_NO_STANDIN, "PWSTANDIN_DIR is not set"); return 0; }
    snprintf(ds, sizeof ds, "%s", datasource);
    dspath(f, "");
    if (!*datasource || !exists(f)) { pw_set_error(PWE_NO_DATASOURCE, "Datasource %s not found", datasource); ds[0] = 0; return 0; }
    logged_in = 1;
    return load();
}

const char *pw_answer(const char *key)
{
    static char value[PW_MAXPATH]; char f[PW_MAXPATH], line[PW_MAXPATH + 256]; FILE *in; size_t k = strlen(key);
    sprintf(f, "%s/answers.txt", root);
    if (!(in = fopen(f, "r"))) return NULL;
    while (fgets(line, sizeof line, in)) {
        line[strcspn(line, "\r\n")] = 0;
        if (!strncmp(line, key, k) && line[k] == '=') { snprintf(value, sizeof value, "%s", line + k + 1); fclose(in); return value; }
    }
    fclose(in);
    return NULL;
}

int pw_resolve(const char *path, int *p, int *d)
{
    char rel[PW_MAXPATH], *last; int i;
    if (!load()) return 0;
    to_native(path, rel);
    while (*rel == '/') memmove(rel, rel + 1, strlen(rel));
    for (i = 0; i < np; i++) if (!strcasecmp(P[i].rel, rel)) { *p = P[i].id; *d = 0; return 1; }
    if ((last = strrchr(rel, '/'))) {
        *last++ = 0;
        for (i = 0; i < np; i++) if (!strcasecmp(P[i].rel, rel)) {
            int j;
            for (j = 0; j < nd; j++) if (D[j].proj == P[i].id && !strcasecmp(D[j].name, last)) { *p = P[i].id; *d = D[j].id; return 1; }
        }
    }
    pw_set_error(PWE_NO_DOCUMENT, "%s not found in datasource %s", path, ds);
    return 0;
}

static void working(char *out)
{
    char f[PW_MAXPATH], line[PW_MAXPATH + 16]; FILE *in;
    sprintf(out, "%s/working", root);
    if ((in = fopen(setting_file(f), "r"))) {
        while (fgets(line, sizeof line, in)) { line[strcspn(line, "\r\n")] = 0; if (!strncmp(line, "171=", 4)) to_native(line + 4, out); }
        fclose(in);
    }
}

int pw_checkout(int p, int d, const char *workdir, char *outpath, int copyonly, int *readonly)
{
    pw_document *x = find(p, d); char dir[PW_MAXPATH], local[2 * PW_MAXPATH], src[PW_MAXPATH];
    if (!x) return 0;
    if (!copyonly && x->user[0]) {
        if (strcmp(x->user, me())) { pw_set_error(PWE_DIFF_USER, "Document %s is checked out by %s", x->name, x->user); return 0; }
        if (strcmp(x->node, node())) { pw_set_error(PWE_DIFF_NODE, "Document %s is checked out on %s", x->name, x->node); return 0; }
        to_win(x->outpath, outpath);
        return 1;
    }
    if (workdir && *workdir) to_native(workdir, dir); else working(dir);
    if (x->proj < 100000) sprintf(dir + strlen(dir), "/dms%d", x->proj); else sprintf(dir + strlen(dir), "/d%07d", x->proj);
    mkdirs(dir);
    snprintf(local, sizeof local, "%s/%s", dir, x->name);
    if (!(copyonly && mine(x) && !strcmp(local, x->outpath))) {
        docfile(x, src);
        if (!copyfile(src, local)) { pw_set_error(PWE_FILE, "Cannot copy %s to %s", src, local); return 0; }
    }
    if (copyonly) snprintf(x->copypath, PW_MAXPATH, "%s", local);
    else { snprintf(x->user, 128, "%s", me()); snprintf(x->node, 128, "%s", node()); snprintf(x->outpath, PW_MAXPATH, "%s", local); }
    if (readonly) *readonly = copyonly;
    save();
    to_win(local, outpath);
    return 1;
}

/* ---------- dmscli entry points ---------- */
BOOL aaApi_Initialize(unsigned int module)
{
    const char *r = getenv("PWSTANDIN_DIR");
    (void)module;
    setlocale(LC_NUMERIC, "C");
    if (!r || !*r) { pw_set_error(PWE_NO_STANDIN, "PWSTANDIN_DIR is not set"); return 0; }
    to_native(r, root);
    if (root[strlen(root) - 1] == '/') root[strlen(root) - 1] = 0;
    return 1;
}

void aaApi_Uninitialize(void) { logged_in = 0; ds[0] = 0; }

BOOL aaApi_GetActiveDatasourceName(wch *buf, int size)
{
    if (!logged_in) { pw_set_error(PWE_NOT_LOGGED_IN, "Not logged in to a datasource"); return 0; }
    return put(ds, buf, size);
}

BOOL aaApi_CreateDocument(int *docid, int projid, int storage, int filetype, int itemtype, int app, int dept, int wsp,
                          const wch *source, const wch *filename, const wch *name, const wch *desc, const wch *version,
                          BOOL leaveout, unsigned int flags, void **workfile, int bufsize, int *attrid)
{
    char *src = u16_to_utf8(source), *fn = u16_to_utf8(filename), s[PW_MAXPATH], target[2 * PW_MAXPATH], file[256];
    pw_project *pr; int i, ok = 0, m = 0;
    (void)storage; (void)filetype; (void)itemtype; (void)app; (void)dept; (void)wsp; (void)name; (void)desc; (void)version; (void)leaveout; (void)flags; (void)workfile; (void)bufsize; (void)attrid;
    if (!load()) goto done;
    if (!(pr = proj(projid))) { pw_set_error(PWE_NO_PROJECT, "Project %d not found", projid); goto done; }
    if (fn && *fn) snprintf(file, sizeof file, "%s", fn);
    else if (src && *src) { to_native(src, s); snprintf(file, sizeof file, "%s", strrchr(s, '/') ? strrchr(s, '/') + 1 : s); }
    else { pw_set_error(PWE_FILE, "No file name"); goto done; }
    if (doc_named_exists(projid, file)) { pw_set_error(PWE_EXISTS, "Document %s already exists", file); goto done; }
    dspath(s, pr->rel);
    snprintf(target, sizeof target, "%s/%s", s, file);
    if (src && *src) { to_native(src, s); if (!copyfile(s, target)) { pw_set_error(PWE_FILE, "Cannot copy %s", s); goto done; } }
    else { FILE *f = fopen(target, "wb"); if (!f) { pw_set_error(PWE_FILE, "Cannot create %s", target); goto done; } fclose(f); }
    for (i = 0; i < nd; i++) if (D[i].id > m) m = D[i].id;
    memset(&D[nd], 0, sizeof D[nd]);
    D[nd].id = m + 1; D[nd].proj = projid; newguid(D[nd].guid); snprintf(D[nd].name, 256, "%s", file); nd++;
    save();
    *docid = m + 1;
    ok = 1;
done:
    free(src); free(fn);
    return ok;
}

BOOL aaApi_FreeDocument(int p, int d, int userid)
{
    pw_document *x = find(p, d); int i;
    if (!x) return 0;
    if (!x->user[0]) { pw_set_error(PWE_NOT_OUT, "Document %s is not checked out", x->name); return 0; }
    for (i = 0; i < nu; i++) if (!strcmp(U[i], x->user)) break;
    if (i == nu || uid[i] != userid) { pw_set_error(PWE_DIFF_USER, "Document %s is checked out by %s", x->name, x->user); return 0; }
    x->user[0] = x->node[0] = x->outpath[0] = 0;
    save();
    return 1;
}

BOOL aaApi_RefreshDocumentCopy(int p, int d)
{
    pw_document *x = find(p, d); char src[PW_MAXPATH], out[PW_MAXPATH];
    if (!x) return 0;
    if (!x->copypath[0]) return pw_checkout(p, d, NULL, out, 1, NULL);
    docfile(x, src);
    if (!copyfile(src, x->copypath)) { pw_set_error(PWE_FILE, "Cannot copy %s", src); return 0; }
    return 1;
}

BOOL aaApi_RefreshDocumentServerCopy(int p, int d)
{
    pw_document *x = find(p, d); char dst[PW_MAXPATH];
    if (!x) return 0;
    if (!mine(x)) { pw_set_error(PWE_NOT_OUT, "Document %s is not checked out to you", x->name); return 0; }
    docfile(x, dst);
    if (!copyfile(x->outpath, dst)) { pw_set_error(PWE_FILE, "Cannot copy %s", x->outpath); return 0; }
    return 1;
}

BOOL aaApi_GetDocumentCheckedOutFileName(int p, int d, wch *buf, int size)
{
    pw_document *x = find(p, d); char w[PW_MAXPATH];
    if (!x) return 0;
    if (!mine(x)) { pw_set_error(PWE_NOT_OUT, "Document %s is not checked out to you", x->name); return 0; }
    to_win(x->outpath, w);
    return put(w, buf, size);
}

BOOL aaApi_GetDocumentFileName(int p, int d, wch *buf, int size)
{
    pw_document *x = find(p, d);
    return x && put(x->name, buf, size);
}

BOOL aaApi_GetProjectNamePath(int p, BOOL usedesc, wch sep, wch *buf, int size)
{
    pw_project *x; wch *w; int i, ok;
    (void)usedesc;
    if (!load()) return 0;
    if (!(x = proj(p))) { pw_set_error(PWE_NO_PROJECT, "Project %d not found", p); return 0; }
    w = utf8_to_u16(x->rel);
    for (i = 0; w[i]; i++) if (w[i] == '/') w[i] = sep;
    ok = i < size;
    if (ok) memcpy(buf, w, (i + 1) * sizeof(wch)); else pw_set_error(PWE_FILE, "Buffer too small");
    free(w);
    return ok;
}

BOOL aaApi_IsDocumentCheckedOut(int p, int d) { pw_document *x = find(p, d); return x && x->user[0]; }
BOOL aaApi_IsDocumentCheckedOutToMe(int p, int d, BOOL *out) { pw_document *x = find(p, d); if (!x) return 0; *out = mine(x); return 1; }
BOOL aaApi_IsDocumentExported(int p, int d) { pw_document *x = find(p, d); return x && x->copypath[0] && exists(x->copypath); }

int aaApi_GetCurrentUserId(void)
{
    int i;
    if (!load()) return 0;
    for (i = 0; i < nu; i++) if (!strcmp(U[i], me())) return uid[i];
    return 0;
}

static int setting(int param, char *value)
{
    char f[PW_MAXPATH], line[PW_MAXPATH + 16]; FILE *in; int found = 0, k;
    if ((in = fopen(setting_file(f), "r"))) {
        while (fgets(line, sizeof line, in)) {
            line[strcspn(line, "\r\n")] = 0;
            if (sscanf(line, "%d=", &k) == 1 && k == param) { snprintf(value, PW_MAXPATH, "%s", strchr(line, '=') + 1); found = 1; }
        }
        fclose(in);
    }
    return found;
}

int aaApi_GetUserNumericSetting(int param) { char v[PW_MAXPATH]; return setting(param, v) ? atoi(v) : 0; }

BOOL aaApi_GetUserStringSetting(int param, wch *buf, int size)
{
    char v[PW_MAXPATH];
    if (param == 171) working(v);
    else if (!setting(param, v)) { pw_set_error(PWE_FILE, "User setting %d is not set", param); return 0; }
    return put(v, buf, size);
}

BOOL aaApi_CheckInDocument(int p, int d)
{
    pw_document *x = find(p, d); char dst[PW_MAXPATH];
    if (!x) return 0;
    if (!x->user[0]) { pw_set_error(PWE_NOT_OUT, "Document %s is not checked out", x->name); return 0; }
    if (!mine(x)) { pw_set_error(strcmp(x->user, me()) ? PWE_DIFF_USER : PWE_DIFF_NODE, "Document %s is checked out by %s on %s", x->name, x->user, x->node); return 0; }
    docfile(x, dst);
    if (!copyfile(x->outpath, dst)) { pw_set_error(PWE_FILE, "Cannot copy %s", x->outpath); return 0; }
    if (!aaApi_GetUserNumericSetting(182)) unlink(x->outpath);   /* 182: leave a copy on check-in */
    x->user[0] = x->node[0] = x->outpath[0] = 0;
    save();
    return 1;
}

static BOOL out_doc(int p, int d, const wch *workdir, wch *buf, int size, int copyonly)
{
    char *w = u16_to_utf8(workdir), out[PW_MAXPATH]; int ok = pw_checkout(p, d, w, out, copyonly, NULL);
    free(w);
    return ok && put(out, buf, size);
}
BOOL aaApi_CheckOutDocument(int p, int d, const wch *workdir, wch *buf, int size) { return out_doc(p, d, workdir, buf, size, 0); }
BOOL aaApi_CopyOutDocument(int p, int d, const wch *workdir, wch *buf, int size) { return out_doc(p, d, workdir, buf, size, 1); }

/* ---------- GUIDs and monikers ---------- */
typedef struct { int proj, doc; PWGUID guid; } moniker;

BOOL aaApi_GetDocumentIdsByGUIDs(int count, const PWGUID *guids, AADOC_ITEM *ids)
{
    int i, j; char g[37];
    if (!load()) return 0;
    for (i = 0; i < count; i++) {
        struct_to_guid(&guids[i], g);
        for (j = 0; j < nd; j++) if (!strcasecmp(D[j].guid, g)) break;
        if (j == nd) { pw_set_error(PWE_GUID_NOTFND, "No document has GUID %s", g); return 0; }
        ids[i].lProjectID = D[j].proj; ids[i].lDocumentID = D[j].id;
    }
    return 1;
}

static moniker *make_moniker(int p, int d)
{
    moniker *m = calloc(1, sizeof *m); pw_document *x = d ? doc(p, d) : NULL;
    m->proj = p; m->doc = d;
    if (x) guid_to_struct(x->guid, &m->guid);
    return m;
}

BOOL aaApi_GetDocumentMonikers(int count, const AADOC_ITEM *ids, void **monikers)
{
    int i;
    for (i = 0; i < count; i++) {
        if (!find(ids[i].lProjectID, ids[i].lDocumentID)) return 0;
        monikers[i] = make_moniker(ids[i].lProjectID, ids[i].lDocumentID);
    }
    return 1;
}

BOOL aaApi_StringsToMonikers(int count, void **monikers, const wch **strings, unsigned int flags)
{
    int i, p, d; (void)flags;
    for (i = 0; i < count; i++) {
        char *s = u16_to_utf8(strings[i]), *rest; size_t k = strlen(ds);
        monikers[i] = NULL;
        if (!load()) { free(s); return 0; }
        if (!s || strncasecmp(s, "pw:\\\\", 5) || strncasecmp(s + 5, ds, k) || strncasecmp(s + 5 + k, "\\Documents\\", 11)) {
            pw_set_error(PWE_NO_DATASOURCE, "%s is not a URL of datasource %s", s ? s : "", ds); free(s); return 0;
        }
        rest = s + 5 + k + 11;
        if (!pw_resolve(rest, &p, &d)) { free(s); return 0; }
        monikers[i] = make_moniker(p, d);
        free(s);
    }
    return 1;
}

BOOL aaApi_MonikersToStrings(int count, void **monikers, void **strings, unsigned int flags)
{
    wch **list = calloc(count + 1, sizeof *list); int i; (void)flags;
    if (!load()) { free(list); return 0; }
    for (i = 0; i < count; i++) {
        moniker *m = monikers[i]; pw_project *pr = proj(m->proj); pw_document *x = m->doc ? doc(m->proj, m->doc) : NULL;
        char url[3 * PW_MAXPATH], rel[PW_MAXPATH];
        if (!pr || (m->doc && !x)) { pw_set_error(PWE_NO_DOCUMENT, "The moniker names nothing in datasource %s", ds); free(list); return 0; }
        to_win(pr->rel, rel);
        snprintf(url, sizeof url, "pw:\\\\%s\\Documents\\%s%s%s", ds, rel, x ? "\\" : "", x ? x->name : "");
        list[i] = utf8_to_u16(url);
    }
    *strings = list;
    return 1;
}

const PWGUID *aaApi_GetDocumentGuidFromMoniker(const moniker *m) { return m ? &m->guid : NULL; }

/* ---------- applications ---------- */
static int application(int id, const char *ext, char *name)
{
    char f[PW_MAXPATH], line[1024]; FILE *in; int found = 0;
    if (!logged_in) return 0;
    sprintf(f, "%s/%s/applications.txt", root, ds);
    if (ext && *ext == '.') ext++;
    if (!(in = fopen(f, "r"))) return 0;
    while (!found && fgets(line, sizeof line, in)) {
        char *p = line, *sid, *nm, *exts, *e;
        line[strcspn(line, "\r\n")] = 0;
        sid = strsep(&p, "\t"); nm = strsep(&p, "\t"); exts = p ? p : "";
        if (!nm) continue;
        if (id && atoi(sid) == id) found = id;
        while (!found && ext && (e = strsep(&exts, ";"))) if (*e && !strcasecmp(e, ext)) found = atoi(sid);
        if (found && name) snprintf(name, 256, "%s", nm);
    }
    fclose(in);
    return found;
}

int aaApi_SelectApplication(int id) { current_app = application(id, NULL, NULL); return current_app; }

const wch *aaApi_GetApplicationStringProperty(int prop, int index)
{
    static wch value[256]; char name[256];
    (void)index;
    if (prop != 2 || !application(current_app, NULL, name)) return NULL;   /* 2: the name */
    utf8_to_u16_buf(name, value, 256);
    return value;
}

int aaApi_GetFExtensionApplication(const wch *ext)
{
    char *e = u16_to_utf8(ext); int r = e ? application(0, e, NULL) : 0;
    free(e);
    return r;
}

/* ---------- document locations ---------- */
BOOL aaSpatial_FindSRS(PWGUID *guid, const wch *name)
{
    char *n = u16_to_utf8(name); int i;
    if (!load()) { free(n); return 0; }
    for (i = 0; i < ns; i++) if (n && !strcasecmp(S[i].name, n)) { guid_to_struct(S[i].guid, guid); free(n); return 1; }
    pw_set_error(PWE_NO_SRS, "Spatial reference system %s not found", n ? n : "");
    free(n);
    return 0;
}

static int parse_point(const wch *text, double *v)
{
    char *t = u16_to_utf8(text), *p; int n = 0, z;
    if (!t) return 0;
    z = !strncasecmp(t, "POINT Z", 7);
    if (strncasecmp(t, "POINT", 5) || !(p = strchr(t, '('))) { free(t); return 0; }
    p++;
    while (n < 3) { char *e; double x = strtod(p, &e); if (e == p) break; v[n++] = x; p = e; }
    free(t);
    return (z && n == 3) ? 3 : (!z && n == 2) ? 2 : 0;
}

BOOL aaSpatial_GetSizeFromTextGeom(const wch *text, int *size)
{
    double v[3]; int n = parse_point(text, v);
    if (!n) { pw_set_error(PWE_GEOMETRY, "Only POINT and POINT Z geometries are known"); return 0; }
    *size = 5 + 8 * n;
    return 1;
}

BOOL aaSpatial_ConvertTextToBinary(const wch *text, unsigned char *buf, int len)
{
    double v[3]; int n = parse_point(text, v); uint32_t type = n == 3 ? 1001 : 1;
    if (!n || len < 5 + 8 * n) { pw_set_error(PWE_GEOMETRY, "Geometry cannot be converted"); return 0; }
    buf[0] = 1;                                                   /* well-known binary, little endian */
    memcpy(buf + 1, &type, 4);
    memcpy(buf + 5, v, 8 * n);
    return 1;
}

BOOL aaSpatial_SetLocation(int type, const PWGUID *object, int access, const PWGUID *srs, const unsigned char *geom)
{
    char g[37], s[37]; int i, j; uint32_t t; double v[3] = {0, 0, 0};
    (void)access;
    if (!load()) return 0;
    struct_to_guid(object, g); struct_to_guid(srs, s);
    for (i = 0; i < nd; i++) if (!strcasecmp(D[i].guid, g)) break;
    if (type != 2 || i == nd) { pw_set_error(PWE_GUID_NOTFND, "No document has GUID %s", g); return 0; }
    for (j = 0; j < ns; j++) if (!strcasecmp(S[j].guid, s)) break;
    if (j == ns) { pw_set_error(PWE_NO_SRS, "Spatial reference system %s not found", s); return 0; }
    memcpy(&t, geom + 1, 4);
    if (geom[0] != 1 || (t != 1 && t != 1001)) { pw_set_error(PWE_GEOMETRY, "Only points are stored"); return 0; }
    memcpy(v, geom + 5, t == 1001 ? 24 : 16);
    for (i = 0; i < nl; i++) if (!strcasecmp(L[i].doc, g)) break;
    if (i == nl) { if (nl >= MAXD) return 0; nl++; }
    snprintf(L[i].doc, 37, "%s", g); snprintf(L[i].srs, 37, "%s", S[j].guid); L[i].x = v[0]; L[i].y = v[1]; L[i].z = v[2];
    save();
    return 1;
}

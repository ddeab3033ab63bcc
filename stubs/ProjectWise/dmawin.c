/* Stand-in for the document-management client's dmawin library: its dialogs show no window; each takes
   the user's pick from $PWSTANDIN_DIR/answers.txt, one "key=value" line per dialog:
     login=<datasource>            open=<project path>\<document>   open_readonly=1
     open_many=<path>;<path>       select_document=<path>           select_documents=<path>;<path>
     select_project=<project path>
   A missing answer or the value "cancel" cancels the dialog (IDCANCEL). */
#include "pwstandin.h"
#include <stdlib.h>
#include <string.h>

#define IDOK 1
#define IDCANCEL 2

static const char *pick(const char *key)
{
    const char *a = pw_answer(key);
    return (!a || !*a || !strcmp(a, "cancel")) ? NULL : a;
}

/* One pick: 1 for a document (or, with want_project, a project), -1 with the last error set. */
static int resolve(const char *path, int want_project, int *p, int *d)
{
    if (!pw_logged_in()) { pw_set_error(PWE_NOT_LOGGED_IN, "Not logged in to a datasource"); return -1; }
    if (!pw_resolve(path, p, d)) return -1;
    if (want_project ? *d != 0 : *d == 0) { pw_set_error(want_project ? PWE_NO_PROJECT : PWE_NO_DOCUMENT, "%s is not a %s", path, want_project ? "folder" : "document"); return -1; }
    return 1;
}

int aaApi_LoginDlgExt(void *parent, const wch *title, unsigned int flags, wch *datasource, int length,
                      const wch *user, const wch *password, const wch *schema)
{
    const char *a = pick("login");
    (void)parent; (void)title; (void)flags; (void)user; (void)password; (void)schema;
    if (!a) return IDCANCEL;
    if (!pw_login(a)) return -1;
    if (datasource && !utf8_to_u16_buf(a, datasource, length)) { pw_set_error(PWE_FILE, "Buffer too small"); return -1; }
    return IDOK;
}

int aaApi_OpenDocumentDlg(void *parent, const wch *title, unsigned int flags, const wch *filter, int app,
                          int *proj, int *doc, int *set, wch *file, int length, BOOL *readonly)
{
    const char *a = pick("open"), *ro = pw_answer("open_readonly"); char out[PW_MAXPATH];
    (void)parent; (void)title; (void)filter; (void)app;
    if (!a) return IDCANCEL;
    if (resolve(a, 0, proj, doc) < 0) return -1;
    *set = 0;
    *readonly = (flags & 1) || (ro && !strcmp(ro, "1"));
    if (!(flags & 4)) {                                    /* without GET_IDS_ONLY the dialog opens it */
        int r = *readonly;
        if (!pw_checkout(*proj, *doc, NULL, out, *readonly, &r)) return -1;
        if (file && !utf8_to_u16_buf(out, file, length)) return -1;
    }
    return IDOK;
}

typedef struct { int ProjectId; int DocumentId; wch FilePath[260]; BOOL ReadOnly; } OPENMULTIDOC;

int aaApi_DocumentExtendedSelectDlg(void *parent, const wch *title, int project, int *app, unsigned int flags,
                                    int *count, OPENMULTIDOC **docs, wch **filter, int *filterindex)
{
    const char *a = pick("open_many"); char list[PW_MAXPATH], *p = list, *item, out[PW_MAXPATH];
    OPENMULTIDOC *r; int n = 0;
    (void)parent; (void)title; (void)project; (void)app; (void)filter; (void)filterindex;
    if (!a) return IDCANCEL;
    strncpy(list, a, sizeof list - 1); list[sizeof list - 1] = 0;
    r = calloc(64, sizeof *r);
    while ((item = strsep(&p, ";")) && n < 64) {
        if (!*item) continue;
        if (resolve(item, 0, &r[n].ProjectId, &r[n].DocumentId) < 0) { free(r); return -1; }
        r[n].ReadOnly = flags & 1;
        if (!(flags & 4)) {
            int ro = r[n].ReadOnly;
            if (!pw_checkout(r[n].ProjectId, r[n].DocumentId, NULL, out, ro, &ro)) {
                int e = aaApi_GetLastErrorId();
                if (ro || (e != PWE_DIFF_USER && e != PWE_DIFF_NODE) || !pw_checkout(r[n].ProjectId, r[n].DocumentId, NULL, out, 1, &ro)) { free(r); return -1; }
            }
            r[n].ReadOnly = ro;
            utf8_to_u16_buf(out, r[n].FilePath, 260);
        }
        n++;
    }
    *count = n;
    *docs = r;
    return IDOK;
}

int aaApi_SelectDocumentDlg(void *parent, const wch *title, int app, int *proj, int *doc)
{
    const char *a = pick("select_document");
    (void)parent; (void)title; (void)app;
    if (!a) return IDCANCEL;
    return resolve(a, 0, proj, doc) < 0 ? -1 : IDOK;
}

int aaApi_SelectDocumentsDlg(void *parent, const wch *title, int project, int app, int *count, AADOC_ITEM **items)
{
    const char *a = pick("select_documents"); char list[PW_MAXPATH], *p = list, *item;
    AADOC_ITEM *r; int n = 0;
    (void)parent; (void)title; (void)project; (void)app;
    if (!a) return IDCANCEL;
    strncpy(list, a, sizeof list - 1); list[sizeof list - 1] = 0;
    r = calloc(64, sizeof *r);
    while ((item = strsep(&p, ";")) && n < 64) {
        if (!*item) continue;
        if (resolve(item, 0, &r[n].lProjectID, &r[n].lDocumentID) < 0) { free(r); return -1; }
        n++;
    }
    *count = n;
    *items = r;
    return IDOK;
}

int aaApi_SelectProjectDlg(void *parent, const wch *title, int *proj)
{
    const char *a = pick("select_project"); int d;
    (void)parent; (void)title;
    if (!a) return IDCANCEL;
    return resolve(a, 1, proj, &d) < 0 ? -1 : IDOK;
}

int aaApi_SelectProjectDlg2(void *parent, const wch *title, const wch *roottext, unsigned int flags, void *icon, int *proj)
{
    (void)roottext; (void)flags; (void)icon;
    return aaApi_SelectProjectDlg(parent, title, proj);
}

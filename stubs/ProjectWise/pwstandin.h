/* Stand-in for the document-management client's native libraries (dmsgen, dmscli, dmactrl, dmawin):
   shared declarations. The datasource is a folder tree under $PWSTANDIN_DIR/<datasource>/Documents. */
#ifndef PWSTANDIN_H
#define PWSTANDIN_H
#include <stdint.h>
#include <stddef.h>

typedef uint16_t wch;                 /* UTF-16 code unit, as the callers marshal CharSet.Unicode */
typedef int BOOL;
typedef struct { int lProjectID; int lDocumentID; } AADOC_ITEM;
typedef struct { uint32_t d1; uint16_t d2; uint16_t d3; uint8_t d4[8]; } PWGUID;

/* Error codes of the stand-in; 58016/58017 and 50000 are the ones the callers test. */
#define PWE_DIFF_USER     58016
#define PWE_DIFF_NODE     58017
#define PWE_GUID_NOTFND   50000
#define PWE_NO_STANDIN    58050
#define PWE_NOT_LOGGED_IN 58051
#define PWE_NO_DATASOURCE 58052
#define PWE_NO_PROJECT    58053
#define PWE_NO_DOCUMENT   58054
#define PWE_NOT_OUT       58055
#define PWE_EXISTS        58056
#define PWE_FILE          58057
#define PWE_NO_SRS        58058
#define PWE_GEOMETRY      58059

/* dmsgen */
int aaApi_GetLastErrorId(void);
void pw_set_error(int id, const char *fmt, ...);
void pw_clear_error(void);
char *u16_to_utf8(const wch *s);                       /* malloc'd, NULL for NULL */
wch *utf8_to_u16(const char *s);                       /* malloc'd */
int utf8_to_u16_buf(const char *s, wch *buf, int size); /* 1 when it fits */

/* dmscli: the datasource */
#define PW_MAXPATH 1024
typedef struct { int id; char guid[37]; char rel[PW_MAXPATH]; } pw_project;
typedef struct { int id; int proj; char guid[37]; char name[256]; char user[128]; char node[128];
                 char outpath[PW_MAXPATH]; char copypath[PW_MAXPATH]; } pw_document;
int pw_logged_in(void);
int pw_login(const char *datasource);
const char *pw_answer(const char *key);                /* value from answers.txt, NULL if none */
int pw_resolve(const char *path, int *proj, int *doc); /* "Project\Sub\doc.txt" -> ids; doc 0 for a project */
int pw_checkout(int proj, int doc, const char *workdir, char *outpath, int copyonly, int *readonly);
#endif

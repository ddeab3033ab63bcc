/* Stand-in for the document-management client's dmactrl library: the class name of the integrated program. */
#include "pwstandin.h"
#include <stdlib.h>

static char *app_class = NULL;

void aaApi_SetIntegratedAppClassName(const wch *name)
{
    free(app_class);
    app_class = u16_to_utf8(name);   /* NULL resets it */
}

/* Stand-in for the Windows shlwapi.dll call PathRelativePathTo (built as libshlwapi.so): it computes
   the relative path from one folder (or file) to another the way the Windows call does, with
   backslashes: ".\sub" for a path under the base, "..\x" steps otherwise. */
#include <ctype.h>
#include <string.h>

#define FILE_ATTRIBUTE_DIRECTORY 0x10
#define MAXPARTS 128

static int split(const char *path, char parts[][260], int max)
{
    int n = 0, len = 0;
    for (const char *p = path;; p++) {
        if (*p == '/' || *p == '\\' || *p == 0) {
            if ((len > 0 || n == 0) && n < max) { parts[n][len] = 0; n++; }
            len = 0;
            if (*p == 0) break;
        } else if (len < 259 && n < max) parts[n][len++] = *p;
    }
    return n;
}

static int same(const char *a, const char *b)
{
    for (; *a && *b; a++, b++) if (tolower((unsigned char)*a) != tolower((unsigned char)*b)) return 0;
    return *a == *b;
}

int PathRelativePathTo(char *out, const char *from, int attrFrom, const char *to, int attrTo)
{
    static char f[MAXPARTS][260], t[MAXPARTS][260];
    int nf = split(from, f, MAXPARTS), nt = split(to, t, MAXPARTS), common = 0;
    if (!(attrFrom & FILE_ATTRIBUTE_DIRECTORY) && nf > 0) nf--;
    while (common < nf && common < nt && same(f[common], t[common])) common++;
    out[0] = 0;
    if (common == 0) return 0;
    if (common == nf) strcat(out, ".");
    for (int i = common; i < nf; i++) strcat(out, i == common ? ".." : "\\..");
    for (int i = common; i < nt; i++) { strcat(out, "\\"); strcat(out, t[i]); }
    return 1;
}

int PathRelativePathToA(char *out, const char *from, int attrFrom, const char *to, int attrTo)
{
    return PathRelativePathTo(out, from, attrFrom, to, attrTo);
}

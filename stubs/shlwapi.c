/*
 * Stand-in for the Windows shell path library shlwapi.dll, which does not exist under Mono.
 * Built as libshlwapi.so; holds only the two functions that WinAPI declares (PathUtils.RelativePath
 * and PathUtils.CompactPath), computed for real on this machine's paths. VB's Declare without
 * Unicode is Ansi: Mono hands the strings over as UTF-8 char*.
 */
#include <string.h>
#include <strings.h>

#define FILE_ATTRIBUTE_DIRECTORY 0x10
#define MAX_PATH 260

static int is_sep(char c) { return c == '/' || c == '\\'; }

/* Splits a path into its parts; returns their count. */
static int split(char *path, char **parts, int max)
{
    int n = 0;
    char *p = path;
    while (*p) {
        while (is_sep(*p)) *p++ = '\0';
        if (!*p) break;
        if (n < max) parts[n++] = p;
        while (*p && !is_sep(*p)) p++;
    }
    return n;
}

int PathRelativePathTo(char *out, const char *from, int attrFrom, const char *to, int attrTo)
{
    char f[4096], t[4096], result[4096] = "";
    char *fp[512], *tp[512];
    int nf, nt, common = 0, i;
    (void)attrTo;

    if (!out || !from || !to || !*from || !*to) return 0;
    if (is_sep(from[0]) != is_sep(to[0])) return 0;
    if (strlen(from) >= sizeof f || strlen(to) >= sizeof t) return 0;
    strcpy(f, from);
    strcpy(t, to);
    nf = split(f, fp, 512);
    nt = split(t, tp, 512);
    if (!(attrFrom & FILE_ATTRIBUTE_DIRECTORY) && nf > 0) nf--;
    if (!is_sep(from[0]) && (nf == 0 || nt == 0 || strcasecmp(fp[0], tp[0]) != 0)) return 0;

    while (common < nf && common < nt && strcasecmp(fp[common], tp[common]) == 0) common++;

    if (common == nf) strcat(result, ".");
    for (i = common; i < nf; i++) strcat(result, i == common ? ".." : "/..");
    for (i = common; i < nt; i++) {
        if (strlen(result) + strlen(tp[i]) + 2 >= sizeof result) return 0;
        strcat(result, "/");
        strcat(result, tp[i]);
    }
    if (strlen(result) >= MAX_PATH) return 0;
    strcpy(out, result);
    return 1;
}

int PathCompactPathEx(char *out, const char *path, unsigned int cchMax, unsigned int flags)
{
    size_t len, keep, nameLen;
    const char *name;
    (void)flags;

    if (!out || !path || cchMax == 0) return 0;
    len = strlen(path);
    if (len < cchMax) {
        strcpy(out, path);
        return 1;
    }
    /* The file name with the separator before it stays; the start of the path fills the rest. */
    name = path + len;
    while (name > path && !is_sep(name[-1])) name--;
    if (name > path) name--;
    nameLen = strlen(name);
    if (nameLen + 3 < cchMax) {
        keep = cchMax - 1 - 3 - nameLen;
        memcpy(out, path, keep);
        strcpy(out + keep, "...");
        strcpy(out + keep + 3, name);
    } else if (cchMax > 3) {
        if (is_sep(*name)) name++;
        keep = cchMax - 1 - 3;
        memcpy(out, name, keep);
        strcpy(out + keep, "...");
    } else {
        memcpy(out, "...", cchMax - 1);
        out[cchMax - 1] = '\0';
    }
    return 1;
}

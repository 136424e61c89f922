/*
 * Stand-in for shell32.dll's FindExecutableA, the only shell32 call the program makes
 * (Utils.Initialize, to find the program that opens the help file). It answers from the plain text
 * file associations.txt beside this library, one "extension=program" a line (".chm=/usr/bin/xchm"
 * or "chm=/usr/bin/xchm"), empty as shipped.
 * Returns 2 with an empty result when the file is missing, 31 with an empty result when no program
 * is associated with its extension, else the program's path in result and 42 (above 32).
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <limits.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

#define SE_ERR_FNF 2
#define SE_ERR_NOASSOC 31
#define FOUND 42

long FindExecutableA(const char *file, const char *directory, char *result)
{
    char path[PATH_MAX], line[PATH_MAX], ext[PATH_MAX], *dot, *eq, *slash;
    Dl_info self;
    FILE *fp;
    long rc = SE_ERR_NOASSOC;

    *result = 0;
    snprintf(path, sizeof path, "%s%s", file[0] == '/' || file[0] == '\\' || !directory ? "" : directory, file);
    for (char *p = path; *p; p++)       /* backslashes are separators there */
        if (*p == '\\') *p = '/';
    if (access(path, F_OK) != 0) return SE_ERR_FNF;
    dot = strrchr(path, '.');
    if (!dot || strchr(dot, '/') || !dladdr((void *)FindExecutableA, &self)) return SE_ERR_NOASSOC;
    strcpy(ext, dot + 1);

    snprintf(path, sizeof path, "%s", self.dli_fname);
    slash = strrchr(path, '/') ? strrchr(path, '/') + 1 : path;
    snprintf(slash, sizeof path - (slash - path), "associations.txt");
    if (!(fp = fopen(path, "r"))) return SE_ERR_NOASSOC;
    while (rc != FOUND && fgets(line, sizeof line, fp)) {
        line[strcspn(line, "\r\n")] = 0;
        if (!(eq = strchr(line, '='))) continue;
        *eq = 0;
        if (!strcasecmp(line[0] == '.' ? line + 1 : line, ext)) {
            strcpy(result, eq + 1);
            rc = FOUND;
        }
    }
    fclose(fp);
    return rc;
}

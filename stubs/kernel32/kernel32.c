/*
 * Stand-in for the three kernel32.dll profile functions that Localization.IniFile calls:
 * GetPrivateProfileString, WritePrivateProfileString and GetPrivateProfileSectionNames. They read
 * and write the INI file itself ("[section]" lines and "key=value" lines below them; names match
 * whatever their letter case), as IniFile's comments rely on: a missing key gives the default; a
 * null key lists the section's key names, null-separated; a null value removes the key; a null key
 * and value remove the section; section names come back null-separated with the count leaving out
 * the last terminator; a result longer than the buffer is cut.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define MAX_LINES 4096
#define LINE 1024

static char lines[MAX_LINES][LINE];
static int nlines;

static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s)) s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1])) *--end = 0;
    return s;
}

static void load(const char *file)
{
    FILE *fp = fopen(file, "r");
    nlines = 0;
    if (!fp) return;
    while (nlines < MAX_LINES && fgets(lines[nlines], LINE, fp))
        lines[nlines][strcspn(lines[nlines], "\r\n")] = 0, nlines++;
    fclose(fp);
}

static int save(const char *file)
{
    FILE *fp = fopen(file, "w");
    if (!fp) return 0;
    for (int i = 0; i < nlines; i++) fprintf(fp, "%s\n", lines[i]);
    fclose(fp);
    return 1;
}

/* The section name of line i when it is a "[section]" line, copied into name, else NULL. */
static char *section_of(int i, char *name)
{
    char *s = trim(strcpy(name, lines[i])), *close;
    if (*s != '[' || !(close = strchr(s, ']'))) return NULL;
    *close = 0;
    return trim(s + 1);
}

/* The line of the section's header, or -1. */
static int find_section(const char *section)
{
    char name[LINE], *s;
    for (int i = 0; i < nlines; i++)
        if ((s = section_of(i, name)) && !strcasecmp(s, section)) return i;
    return -1;
}

/* The end of the section that starts at line start: the next header or the end of the file. */
static int section_end(int start)
{
    char name[LINE];
    int i = start + 1;
    while (i < nlines && !section_of(i, name)) i++;
    return i;
}

/* The key of line i when it is "key=value", copied into name; *value gets the value. */
static char *key_of(int i, char *name, char **value)
{
    char *eq;
    strcpy(name, lines[i]);
    if (*trim(name) == ';' || !(eq = strchr(name, '='))) return NULL;
    *eq = 0;
    *value = trim(eq + 1);
    return trim(name);
}

static int find_key(int start, const char *key)
{
    char name[LINE], *k, *v;
    for (int i = start + 1; i < section_end(start); i++)
        if ((k = key_of(i, name, &v)) && !strcasecmp(k, key)) return i;
    return -1;
}

static void remove_lines(int from, int to)
{
    memmove(lines[from], lines[to], (size_t)(nlines - to) * LINE);
    nlines -= to - from;
}

static void insert_line(int at, const char *text)
{
    if (nlines == MAX_LINES) return;
    memmove(lines[at + 1], lines[at], (size_t)(nlines - at) * LINE);
    snprintf(lines[at], LINE, "%s", text);
    nlines++;
}

/* Appends name and its terminator to a list of names in result; returns the new length, or -1
 * once the list, with its final terminator, no longer fits in size bytes. */
static int append_name(char *result, int len, int size, const char *name)
{
    int n = (int)strlen(name);
    if (len + n + 2 > size) {
        if (size >= 2) {
            memcpy(result + len, name, (size_t)(size - 2 - len > 0 ? size - 2 - len : 0));
            result[size - 2] = result[size - 1] = 0;
        }
        return -1;
    }
    memcpy(result + len, name, (size_t)n + 1);
    return len + n + 1;
}

/* A list of names ends with an extra terminator; the count leaves that one out. */
static int end_list(char *result, int len, int size)
{
    if (len < 0) return size - 2;
    result[len] = 0;
    return len;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def, char *result, int size, const char *file)
{
    char name[LINE], *k, *v;
    int start, i, len = 0;
    if (size <= 0) return 0;
    load(file);
    start = section ? find_section(section) : -1;
    if (!key) {
        for (i = start + 1; start >= 0 && len >= 0 && i < section_end(start); i++)
            if ((k = key_of(i, name, &v))) len = append_name(result, len, size, k);
        return end_list(result, len, size);
    }
    i = start >= 0 ? find_key(start, key) : -1;
    if (i >= 0) key_of(i, name, &v);
    else v = strcpy(name, def ? def : "");
    snprintf(result, (size_t)size, "%s", v);
    return (int)strlen(result);
}

int WritePrivateProfileString(const char *section, const char *key, const char *value, const char *file)
{
    char line[LINE];
    int start, i;
    if (!section) return 0;
    load(file);
    start = find_section(section);
    if (!key) {
        if (start >= 0) remove_lines(start, section_end(start));
        return save(file);
    }
    i = start >= 0 ? find_key(start, key) : -1;
    if (!value) {
        if (i >= 0) remove_lines(i, i + 1);
        return save(file);
    }
    snprintf(line, sizeof line, "%s=%s", key, value);
    if (i >= 0) snprintf(lines[i], LINE, "%s", line);
    else {
        if (start < 0) {
            snprintf(line, sizeof line, "[%s]", section);
            insert_line(nlines, line);
            start = nlines - 1;
            snprintf(line, sizeof line, "%s=%s", key, value);
        }
        insert_line(section_end(start), line);
    }
    return save(file);
}

int GetPrivateProfileSectionNames(char *result, int size, const char *file)
{
    char name[LINE], *s;
    int len = 0;
    if (size <= 0) return 0;
    load(file);
    for (int i = 0; i < nlines && len >= 0; i++)
        if ((s = section_of(i, name))) len = append_name(result, len, size, s);
    return end_list(result, len, size);
}

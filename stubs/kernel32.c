/* Stand-in for Windows' kernel32 INI calls GetPrivateProfileStringA and WritePrivateProfileStringA.
   Preloaded into mono (LD_PRELOAD); mono maps kernel32.dll to the process itself. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define MAXLINES 4096

static char *trim(char *s)
{
    char *end = s + strlen(s);
    while (isspace((unsigned char)*s)) s++;
    while (end > s && isspace((unsigned char)end[-1])) *--end = 0;
    return s;
}

static int read_lines(const char *file, char **lines)
{
    char buffer[4096];
    int n = 0;
    FILE *f = fopen(file, "r");
    if (!f) return 0;
    while (n < MAXLINES && fgets(buffer, sizeof buffer, f)) {
        buffer[strcspn(buffer, "\r\n")] = 0;
        lines[n++] = strdup(buffer);
    }
    fclose(f);
    return n;
}

static int is_key_line(const char *line, const char *key)
{
    char name[4096];
    const char *equals = strchr(line, '=');
    if (!equals || equals - line >= (int)sizeof name) return 0;
    memcpy(name, line, equals - line);
    name[equals - line] = 0;
    return strcasecmp(trim(name), key) == 0;
}

/* The index of key's line under [section], or of the line where it belongs (n when the section is
   missing); *found tells which, *section_found whether the section exists. */
static int locate(char **lines, int n, const char *section, const char *key, int *found, int *section_found)
{
    char header[4096];
    int i = 0;
    snprintf(header, sizeof header, "[%s]", section);
    while (i < n && strcasecmp(trim(lines[i]), header) != 0) i++;
    *section_found = i < n;
    *found = 0;
    if (i == n) return n;
    for (i++; i < n && trim(lines[i])[0] != '['; i++)
        if (is_key_line(lines[i], key)) { *found = 1; break; }
    return i;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def, char *buffer, int size, const char *file)
{
    char *lines[MAXLINES];
    int found, section_found, length, n = read_lines(file, lines);
    int i = locate(lines, n, section, key, &found, &section_found);
    const char *value = found ? trim(strchr(lines[i], '=') + 1) : (def ? def : "");

    length = strlen(value);
    if (length > size - 1) length = size - 1;
    memcpy(buffer, value, length);
    buffer[length] = 0;
    while (n > 0) free(lines[--n]);
    return length;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file)
{
    char *lines[MAXLINES];
    int found, section_found, j, n = read_lines(file, lines);
    int i = locate(lines, n, section, key, &found, &section_found);
    FILE *f = fopen(file, "w");

    for (j = 0; f && j < n; j++) {
        if (j == i) fprintf(f, "%s=%s\r\n", key, value);
        if (j != i || !found) fprintf(f, "%s\r\n", lines[j]);
    }
    if (f && i == n) {
        if (!section_found) fprintf(f, "[%s]\r\n", section);
        fprintf(f, "%s=%s\r\n", key, value);
    }
    while (n > 0) free(lines[--n]);
    return f && fclose(f) == 0;
}

/* Stand-in for Windows' kernel32.dll: the two profile functions that Form1 declares, on a plain
   INI text file ([section] and key=value lines). A backslash in the path is a folder separator. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* The file's text, NUL-terminated, or NULL when it can't be read. */
static char *read_all(const char *winpath, char *path)
{
    strcpy(path, winpath);
    for (char *p = path; *p; p++)
        if (*p == '\\') *p = '/';
    FILE *f = fopen(path, "rb");
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    long n = ftell(f);
    rewind(f);
    char *text = malloc(n + 1);
    text[fread(text, 1, n, f)] = 0;
    fclose(f);
    return text;
}

/* Whether line (up to its end) is "[section]". */
static int is_section(const char *line, size_t len, const char *section)
{
    size_t n = strlen(section);
    return len >= n + 2 && line[0] == '[' && line[n + 1] == ']' && !strncasecmp(line + 1, section, n);
}

/* The value's start when line is "key=value", else NULL. */
static const char *value_of(const char *line, size_t len, const char *key)
{
    size_t n = strlen(key);
    return len > n && line[n] == '=' && !strncasecmp(line, key, n) ? line + n + 1 : NULL;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *out, int size, const char *file)
{
    char path[strlen(file) + 1];
    char *text = read_all(file, path);
    const char *found = NULL;
    size_t found_len = 0;
    int inside = 0;
    for (char *line = text; line && *line && !found;) {
        size_t len = strcspn(line, "\r\n");
        if (line[0] == '[') inside = is_section(line, len, section);
        else if (inside && (found = value_of(line, len, key))) found_len = len - (found - line);
        line += len + strspn(line + len, "\r\n");
    }
    if (!found) {
        found = def ? def : "";
        found_len = strlen(found);
    }
    if (size <= 0) { free(text); return 0; }
    if (found_len > (size_t)size - 1) found_len = size - 1;
    memcpy(out, found, found_len);
    out[found_len] = 0;
    free(text);
    return (int)found_len;
}

/* Writes key=value into the section, adding the key, the section or the file where missing.
   A NULL value deletes the key, as on Windows. */
int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file)
{
    char path[strlen(file) + 1];
    char *text = read_all(file, path);
    FILE *f = fopen(path, "wb");
    if (!f) { free(text); return 0; }
    int inside = 0, seen = 0, done = 0;
    for (char *line = text; line && *line;) {
        size_t len = strcspn(line, "\r\n");
        if (line[0] == '[') {
            if (inside && !done && value) fprintf(f, "%s=%s\n", key, value), done = 1;
            inside = is_section(line, len, section);
            seen |= inside;
        }
        if (inside && value_of(line, len, key)) {
            if (value && !done) fprintf(f, "%s=%s\n", key, value);
            done = 1;
        } else {
            fprintf(f, "%.*s\n", (int)len, line);
        }
        line += len + strspn(line + len, "\r\n");
    }
    if (!done && value) {
        if (!seen) fprintf(f, "[%s]\n", section);
        fprintf(f, "%s=%s\n", key, value);
    }
    fclose(f);
    free(text);
    return 1;
}

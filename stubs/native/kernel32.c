/* Stand-in for the INI-file entry points of Windows' kernel32.dll (GetPrivateProfileStringA,
 * WritePrivateProfileStringA), which Mono loads as libkernel32.so for `Lib "kernel32"`.
 * Reads and writes real INI files: "[section]" lines and "key=value" lines, names matched without
 * regard to case. Backslashes in file names become slashes. */
#define _GNU_SOURCE
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unix_path(const char *name) {
    char *path = strdup(name), *c;
    for (c = path; *c; c++)
        if (*c == '\\') *c = '/';
    return path;
}

static char *trim(char *s) {
    char *end = s + strlen(s);
    while (isspace((unsigned char)*s)) s++;
    while (end > s && isspace((unsigned char)end[-1])) *--end = 0;
    return s;
}

/* The section name of a "[name]" line (written into line), or NULL. */
static char *section_of(char *line) {
    char *s = trim(line), *end = s + strlen(s);
    if (*s != '[' || end[-1] != ']') return NULL;
    end[-1] = 0;
    return trim(s + 1);
}

/* Whether line is "key=..." for key; *value then points behind the '='. */
static int is_key(const char *line, const char *key, char **value) {
    char copy[4096], *eq;
    snprintf(copy, sizeof copy, "%s", line);
    if (!(eq = strchr(copy, '='))) return 0;
    *eq = 0;
    if (strcasecmp(trim(copy), key) != 0) return 0;
    *value = strchr(line, '=') + 1;
    return 1;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def, char *buffer, int size, const char *file) {
    char *path = unix_path(file), line[4096], *value, *name;
    FILE *f = fopen(path, "r");
    int in_section = 0, found = 0;
    free(path);
    while (f && !found && fgets(line, sizeof line, f)) {
        char copy[4096];
        strcpy(copy, line);
        if ((name = section_of(copy))) in_section = strcasecmp(name, section) == 0;
        else if (in_section && is_key(line, key, &value)) found = 1;
    }
    if (f) fclose(f);
    snprintf(buffer, size, "%s", found ? trim(value) : (def ? def : ""));
    return (int)strlen(buffer);
}

/* Sets key to value in section; a NULL value deletes the key, a NULL key the whole section. */
int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file) {
    char *path = unix_path(file), line[4096], *old, *name, *text = NULL;
    size_t length = 0;
    FILE *in = fopen(path, "r"), *out = open_memstream(&text, &length);
    int in_section = 0, done = 0;
    while (in && fgets(line, sizeof line, in)) {
        char copy[4096];
        strcpy(copy, line);
        if ((name = section_of(copy))) {
            if (in_section && !done && key && value) { fprintf(out, "%s=%s\n", key, value); done = 1; }
            in_section = strcasecmp(name, section) == 0;
            if (in_section && !key) continue;
        } else if (in_section && (!key || is_key(line, key, &old))) {
            if (key && value && !done) fprintf(out, "%s=%s\n", key, value);
            done = 1;
            continue;
        }
        fputs(line, out);
        if (line[strlen(line) - 1] != '\n') fputc('\n', out);
    }
    if (in) fclose(in);
    if (!done && key && value) {
        if (!in_section) fprintf(out, "[%s]\n", section);
        fprintf(out, "%s=%s\n", key, value);
    }
    fclose(out);
    FILE *f = fopen(path, "w");
    free(path);
    if (f) { fputs(text, f); fclose(f); }
    free(text);
    return f != NULL;
}

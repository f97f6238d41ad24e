/* Stand-in for the two profile functions of KERNEL32.DLL that Form4 calls: Windows DLLs are not to be
   had off Windows. It really reads and writes the INI file, with sections and keys matched without
   regard to case as Windows does, and takes a backslash in a path as a separator. Mono loads it through
   EvriLin.dll.config, which maps KERNEL32.DLL to this library. */
#define _GNU_SOURCE
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static FILE *open_ini(const char *path, const char *mode)
{
    char *unix_path = strdup(path);
    for (char *p = unix_path; *p; p++)
        if (*p == '\\')
            *p = '/';
    FILE *f = fopen(unix_path, mode);
    free(unix_path);
    return f;
}

/* The file's lines without their line ends; 0 lines when it can't be read. */
static int read_lines(const char *path, char ***lines)
{
    FILE *f = open_ini(path, "r");
    char *line = NULL;
    size_t size = 0;
    int n = 0;
    if (!f)
        return 0;
    while (getline(&line, &size, f) != -1) {
        line[strcspn(line, "\r\n")] = '\0';
        *lines = realloc(*lines, (n + 1) * sizeof **lines);
        (*lines)[n++] = strdup(line);
    }
    free(line);
    fclose(f);
    return n;
}

static void free_lines(char **lines, int n)
{
    for (int i = 0; i < n; i++)
        free(lines[i]);
    free(lines);
}

static int same_name(const char *s, size_t len, const char *name)
{
    while (len > 0 && isspace((unsigned char)s[len - 1]))
        len--;
    return len == strlen(name) && strncasecmp(s, name, len) == 0;
}

/* The index of key's line in [section], or -1. *insert gets the index after the section's last line
   (where a new key goes), or -1 when the file has no such section. */
static int find_key(char **lines, int n, const char *section, const char *key, int *insert)
{
    int in_section = 0;
    *insert = -1;
    for (int i = 0; i < n; i++) {
        const char *s = lines[i] + strspn(lines[i], " \t");
        if (*s == '[') {
            in_section = same_name(s + 1, strcspn(s + 1, "]"), section);
            if (in_section)
                *insert = i + 1;
        } else if (in_section && *s) {
            if (strchr(s, '=') && same_name(s, strcspn(s, "="), key))
                return i;
            *insert = i + 1;
        }
    }
    return -1;
}

int GetPrivateProfileInt(const char *section, const char *key, int default_value, const char *path)
{
    char **lines = NULL;
    int insert;
    int n = read_lines(path, &lines);
    int i = find_key(lines, n, section, key, &insert);
    int value = i < 0 ? default_value : atoi(strchr(lines[i], '=') + 1);
    free_lines(lines, n);
    return value;
}

/* Sets key to value in [section], adding the key or the section where missing. Nonzero on success. */
int WritePrivateProfileString(const char *section, const char *key, const char *value, const char *path)
{
    char **lines = NULL;
    int insert;
    int n = read_lines(path, &lines);
    int found = find_key(lines, n, section, key, &insert);
    FILE *f = open_ini(path, "w");
    int written = f != NULL;
    if (f) {
        for (int i = 0; i <= n; i++) {
            if (i == insert && found < 0)
                fprintf(f, "%s=%s\n", key, value);
            if (i == found)
                fprintf(f, "%s=%s\n", key, value);
            else if (i < n)
                fprintf(f, "%s\n", lines[i]);
        }
        if (insert < 0)
            fprintf(f, "[%s]\n%s=%s\n", section, key, value);
        fclose(f);
    }
    free_lines(lines, n);
    return written;
}

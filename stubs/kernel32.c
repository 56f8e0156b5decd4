/* Stand-in for KERNEL32.DLL's GetPrivateProfileString and WritePrivateProfileString, which Form1
 * and Form2 call to keep their settings in an INI file. Loaded with LD_PRELOAD, where Mono finds
 * these entry points. Strings arrive as UTF-8, and a '\' in a path is taken as '/'. As on Windows,
 * a missing file, section or key gives the default, and a write creates the file, section and key
 * or replaces the value. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++)
        if (*c == '\\')
            *c = '/';
    return p;
}

/* The whole file with a final newline, or NULL when it can't be read. */
static char *read_all(const char *path)
{
    char *file = unix_path(path), *text = NULL;
    FILE *f = fopen(file, "rb");
    free(file);
    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    long n = ftell(f);
    rewind(f);
    text = malloc(n + 2);
    n = fread(text, 1, n, f);
    fclose(f);
    text[n] = '\n';
    text[n + 1] = '\0';
    return text;
}

static char *trim(char *s)
{
    char *end;
    while (*s == ' ' || *s == '\t')
        s++;
    end = s + strlen(s);
    while (end > s && strchr(" \t\r", end[-1]))
        *--end = '\0';
    return s;
}

/* Splits the next line off *rest, trimmed. */
static char *next_line(char **rest)
{
    char *line = *rest, *nl = strchr(line, '\n');
    *nl = '\0';
    *rest = nl + 1;
    return trim(line);
}

/* For a section header, its name; else NULL. */
static char *section_of(char *line)
{
    size_t n = strlen(line);
    if (n < 2 || line[0] != '[' || line[n - 1] != ']')
        return NULL;
    line[n - 1] = '\0';
    return trim(line + 1);
}

/* For a "key=value" line of the key, the value; else NULL. */
static char *value_of(char *line, const char *key)
{
    char *eq = strchr(line, '=');
    if (!eq)
        return NULL;
    *eq = '\0';
    if (strcasecmp(trim(line), key) != 0)
        return NULL;
    return trim(eq + 1);
}

int GetPrivateProfileString(const char *app, const char *key, const char *def,
                            char *buf, int size, const char *path)
{
    char *text = read_all(path), *rest = text, *line, *name, *value;
    const char *found = def ? def : "";
    int in_section = 0;
    size_t n;

    while (rest && *rest) {
        line = next_line(&rest);
        if ((name = section_of(line)))
            in_section = strcasecmp(name, app) == 0;
        else if (in_section && (value = value_of(line, key))) {
            found = value;
            break;
        }
    }
    n = strlen(found);
    if ((int)n > size - 1)
        n = size > 0 ? size - 1 : 0;
    if (size > 0) {
        memcpy(buf, found, n);
        buf[n] = '\0';
    }
    free(text);
    return (int)n;
}

int WritePrivateProfileString(const char *app, const char *key, const char *str, const char *path)
{
    char *text = read_all(path), *rest = text, *line, *copy, *name, *file;
    int in_section = 0, seen = 0, written = 0;
    FILE *f;

    file = unix_path(path);
    f = fopen(file, "wb");
    free(file);
    if (!f) {
        free(text);
        return 0;
    }
    while (rest && *rest) {
        line = next_line(&rest);
        copy = strdup(line);
        if ((name = section_of(copy))) {
            if (in_section && !written) {
                fprintf(f, "%s=%s\r\n", key, str);
                written = 1;
            }
            in_section = strcasecmp(name, app) == 0;
            seen |= in_section;
        } else if (in_section && !written && value_of(copy, key)) {
            fprintf(f, "%s=%s\r\n", key, str);
            written = 1;
            free(copy);
            continue;
        }
        free(copy);
        if (*line || *rest)
            fprintf(f, "%s\r\n", line);
    }
    if (!written) {
        if (!seen)
            fprintf(f, "[%s]\r\n", app);
        fprintf(f, "%s=%s\r\n", key, str);
    }
    fclose(f);
    free(text);
    return 1;
}

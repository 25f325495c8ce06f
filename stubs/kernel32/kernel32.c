/* Stand-in for kernel32.dll off Windows: the two .ini file functions that src/Functions.vb
   declares, GetPrivateProfileStringA and WritePrivateProfileStringA, doing their work on
   real files. Section and key names match regardless of case; a "\" in a file name is a
   path separator, as on Windows. Built by src/MelreDex.vbproj with cc into libkernel32.so. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

struct hit {
    const char *section_end; /* after the section's last non-blank line; NULL: no section */
    const char *value, *value_end;
};

static char *unix_name(const char *name)
{
    char *copy = strdup(name), *p;
    for (p = copy; *p; p++)
        if (*p == '\\')
            *p = '/';
    return copy;
}

/* The whole file, NUL-terminated, or NULL when it cannot be read. */
static char *read_file(const char *name)
{
    char *path = unix_name(name), *text = NULL;
    FILE *f = fopen(path, "rb");
    long size;
    free(path);
    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    size = ftell(f);
    fseek(f, 0, SEEK_SET);
    text = malloc(size + 1);
    text[fread(text, 1, size, f)] = 0;
    fclose(f);
    return text;
}

static void trim(const char **begin, const char **end)
{
    while (*begin < *end && isspace((unsigned char)**begin))
        (*begin)++;
    while (*end > *begin && isspace((unsigned char)(*end)[-1]))
        (*end)--;
}

static int same_name(const char *begin, const char *end, const char *name)
{
    size_t length = strlen(name);
    return (size_t)(end - begin) == length && strncasecmp(begin, name, length) == 0;
}

/* Looks for key in [section]; returns 1 with the trimmed value when it is there. */
static int find(const char *text, const char *section, const char *key, struct hit *hit)
{
    int inside = 0;
    const char *line = text;
    hit->section_end = NULL;
    while (*line) {
        const char *newline = strchr(line, '\n');
        const char *next = newline ? newline + 1 : line + strlen(line);
        const char *begin = line, *end = newline ? newline : next;
        trim(&begin, &end);
        if (begin < end && *begin == '[') {
            const char *name = begin + 1, *name_end = memchr(name, ']', end - name);
            if (inside)
                return 0;
            if (name_end) {
                trim(&name, &name_end);
                inside = same_name(name, name_end, section);
            }
            if (inside)
                hit->section_end = next;
        } else if (inside && begin < end) {
            const char *equals = memchr(begin, '=', end - begin), *key_end = equals;
            hit->section_end = next;
            if (equals) {
                trim(&begin, &key_end);
                if (same_name(begin, key_end, key)) {
                    hit->value = equals + 1;
                    hit->value_end = end;
                    trim(&hit->value, &hit->value_end);
                    return 1;
                }
            }
        }
        line = next;
    }
    return 0;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *fallback,
                             char *returned, int size, const char *file)
{
    char *text = section && key && file ? read_file(file) : NULL;
    struct hit hit;
    const char *value = fallback ? fallback : "";
    size_t length = strlen(value);
    if (text && find(text, section, key, &hit)) {
        value = hit.value;
        length = hit.value_end - hit.value;
    }
    if (size <= 0)
        length = 0;
    else {
        if (length > (size_t)size - 1)
            length = size - 1;
        memcpy(returned, value, length);
        returned[length] = 0;
    }
    free(text);
    return (int)length;
}

/* Writes text up to at, then a line break if the text there does not end in one. */
static void write_up_to(FILE *f, const char *text, const char *at)
{
    fwrite(text, 1, at - text, f);
    if (at > text && at[-1] != '\n')
        fputs("\r\n", f);
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char *text, *path;
    const char *all;
    struct hit hit;
    FILE *f;
    int written = 0;
    if (!section || !key || !value || !file)
        return 0;
    text = read_file(file);
    all = text ? text : "";
    path = unix_name(file);
    f = fopen(path, "wb");
    free(path);
    if (f) {
        if (find(all, section, key, &hit)) {
            fwrite(all, 1, hit.value - all, f);
            fputs(value, f);
            fputs(hit.value_end, f);
        } else if (hit.section_end) {
            write_up_to(f, all, hit.section_end);
            fprintf(f, "%s=%s\r\n", key, value);
            fputs(hit.section_end, f);
        } else {
            write_up_to(f, all, all + strlen(all));
            fprintf(f, "[%s]\r\n%s=%s\r\n", section, key, value);
        }
        written = fclose(f) == 0;
    }
    free(text);
    return written;
}

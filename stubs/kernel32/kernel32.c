/*
 * Stand-in for kernel32's private-profile (INI file) functions on Linux: GetPrivateProfileStringA
 * and WritePrivateProfileStringA, the two that the basIniFile modules declare. Mono loads it as
 * libkernel32.so from the calling assembly's folder. Section and key names compare without regard
 * to case, and a backslash in the file name is read as a path separator.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

/* Opens the file, read with a backslash as a path separator. */
static FILE *open_ini(const char *name, const char *mode)
{
    char *path = strdup(name), *p;
    FILE *f;
    for (p = path; *p; p++)
        if (*p == '\\') *p = '/';
    f = fopen(path, mode);
    free(path);
    return f;
}

/* The whole file as a string, or NULL when it can't be read. */
static char *read_file(const char *name)
{
    FILE *f = open_ini(name, "rb");
    char *text;
    long len;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    len = ftell(f);
    rewind(f);
    text = malloc(len + 1);
    len = (long)fread(text, 1, len, f);
    text[len] = 0;
    fclose(f);
    return text;
}

/* Trims blanks and the line end from both sides of [*start, *end). */
static void trim(const char **start, const char **end)
{
    while (*start < *end && isspace((unsigned char)**start)) (*start)++;
    while (*end > *start && isspace((unsigned char)(*end)[-1])) (*end)--;
}

static int same_name(const char *s, const char *e, const char *name)
{
    size_t n = strlen(name);
    return (size_t)(e - s) == n && strncasecmp(s, name, n) == 0;
}

/* A section header line gives 1 and its trimmed name in [*s, *e). */
static int is_section(const char *line, const char *end, const char **s, const char **e)
{
    const char *close;
    trim(&line, &end);
    if (line == end || *line != '[') return 0;
    close = memchr(line, ']', end - line);
    if (!close) return 0;
    *s = line + 1;
    *e = close;
    trim(s, e);
    return 1;
}

/* A key line gives 1, its trimmed key in [*ks, *ke) and its trimmed value in [*vs, *ve). */
static int is_key(const char *line, const char *end, const char **ks, const char **ke,
                  const char **vs, const char **ve)
{
    const char *eq = memchr(line, '=', end - line);
    if (!eq) return 0;
    *ks = line; *ke = eq; trim(ks, ke);
    *vs = eq + 1; *ve = end; trim(vs, ve);
    return 1;
}

unsigned int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                                      char *buffer, int size, const char *file)
{
    char *text = (section && key) ? read_file(file) : NULL;
    const char *value = def ? def : "", *value_end = value + strlen(value);
    const char *line = text, *end, *s, *e, *vs, *ve;
    int inside = 0;
    long n;

    while (line && *line) {
        end = strchr(line, '\n');
        if (!end) end = line + strlen(line);
        if (is_section(line, end, &s, &e))
            inside = same_name(s, e, section);
        else if (inside && is_key(line, end, &s, &e, &vs, &ve) && same_name(s, e, key)) {
            value = vs;
            value_end = ve;
            break;
        }
        line = *end ? end + 1 : end;
    }
    if (size <= 0) {
        free(text);
        return 0;
    }
    n = value_end - value;
    if (n > size - 1) n = size - 1;
    memcpy(buffer, value, n);
    buffer[n] = 0;
    free(text);
    return n;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char *text, *out = NULL;
    size_t out_len = 0;
    const char *line, *end, *s, *e, *vs, *ve;
    int inside = 0, found = 0, done = 0;
    FILE *f, *mem;

    if (!section || !file) return 0;
    text = read_file(file);
    mem = open_memstream(&out, &out_len);
    for (line = text; line && *line; line = *end ? end + 1 : end) {
        end = strchr(line, '\n');
        if (!end) end = line + strlen(line);
        if (is_section(line, end, &s, &e)) {
            if (inside && key && value && !done) {
                fprintf(mem, "%s=%s\n", key, value);
                done = 1;
            }
            inside = same_name(s, e, section);
            found |= inside;
            if (inside && !key) continue;      /* a null key deletes the section */
        } else if (inside && !key) {
            continue;
        } else if (inside && is_key(line, end, &s, &e, &vs, &ve) && same_name(s, e, key)) {
            if (value && !done) fprintf(mem, "%s=%s\n", key, value);
            done = 1;                          /* a null value deletes the key */
            continue;
        }
        fwrite(line, 1, end - line, mem);
        fputc('\n', mem);
    }
    if (key && value && !done) {
        if (!found) fprintf(mem, "[%s]\n", section);
        fprintf(mem, "%s=%s\n", key, value);
    }
    fclose(mem);
    free(text);
    f = open_ini(file, "wb");
    if (!f) {
        free(out);
        return 0;
    }
    fwrite(out, 1, out_len, f);
    fclose(f);
    free(out);
    return 1;
}

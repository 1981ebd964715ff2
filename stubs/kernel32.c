/* Stand-in for kernel32's profile-string functions GetPrivateProfileStringA and
   WritePrivateProfileStringA, which Form1 declares; kernel32 is a Windows DLL that is
   not to be had here. src/WindowsApplication1.vbproj builds it into libkernel32.so. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* Windows takes '\' as a path separator. */
static char *unix_path(const char *name)
{
    char *path = strdup(name), *p;
    for (p = path; *p; p++)
        if (*p == '\\')
            *p = '/';
    return path;
}

/* The whole file, NUL-ended, or NULL where it can't be read. */
static char *read_file(const char *name)
{
    char *path = unix_path(name), *text = NULL;
    FILE *f = fopen(path, "rb");
    long size;
    free(path);
    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    size = ftell(f);
    rewind(f);
    text = calloc(size + 1, 1);
    size = fread(text, 1, size, f);
    fclose(f);
    return text;
}

/* Drops the blanks around [*start, end) and gives the length left. */
static size_t trim(const char **start, const char *end)
{
    while (*start < end && isspace((unsigned char)**start))
        (*start)++;
    while (end > *start && isspace((unsigned char)end[-1]))
        end--;
    return end - *start;
}

static int same_name(const char *s, size_t n, const char *name)
{
    size_t m = trim(&name, name + strlen(name));
    return n == m && strncasecmp(s, name, n) == 0;
}

struct place {
    int section;                  /* the section was found */
    const char *line, *line_end;  /* the key's line, where it was found */
    const char *value;            /* the key's value, value_len long */
    size_t value_len;
    const char *section_end;      /* the end of the section's last non-blank line */
};

static void find(const char *text, const char *section, const char *key, struct place *p)
{
    const char *start, *end, *stop, *s, *eq, *k;
    size_t n;
    int in = 0;
    for (start = text; *start; start = *end ? end + 1 : end) {
        end = strchr(start, '\n');
        if (!end)
            end = start + strlen(start);
        stop = end > start && end[-1] == '\r' ? end - 1 : end;
        s = start;
        n = trim(&s, end);
        if (n && *s == '[') {
            const char *close = memchr(s, ']', n), *name = s + 1;
            in = close && !p->section && same_name(name, trim(&name, close), section);
            if (in) {
                p->section = 1;
                p->section_end = stop;
            }
            continue;
        }
        if (!in || !n)
            continue;
        p->section_end = stop;
        eq = memchr(s, '=', n);
        k = s;
        if (eq && !p->line && same_name(k, trim(&k, eq), key)) {
            p->line = start;
            p->line_end = stop;
            p->value = eq + 1;
            p->value_len = trim(&p->value, s + n);
        }
    }
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *deflt,
                             char *buffer, int size, const char *file)
{
    char *text;
    struct place p = {0};
    const char *value = deflt ? deflt : "";
    size_t n = strlen(value);
    if (size <= 0)
        return 0;
    text = read_file(file);
    if (text)
        find(text, section, key, &p);
    if (p.line) {
        value = p.value;
        n = p.value_len;
    }
    if (n > (size_t)size - 1)
        n = size - 1;
    memcpy(buffer, value, n);
    buffer[n] = '\0';
    free(text);
    return (int)n;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char *text = read_file(file), *path = unix_path(file);
    struct place p = {0};
    const char *head, *tail;
    FILE *f;
    int ok;
    if (!text)
        text = calloc(1, 1);
    find(text, section, key, &p);
    f = fopen(path, "wb");
    free(path);
    if (!f) {
        free(text);
        return 0;
    }
    head = p.line ? p.line : p.section ? p.section_end : text + strlen(text);
    tail = p.line ? p.line_end : head;
    fwrite(text, 1, head - text, f);
    if (p.line)
        fprintf(f, "%s=%s", key, value);
    else if (p.section)
        fprintf(f, "\r\n%s=%s", key, value);
    else
        fprintf(f, "%s[%s]\r\n%s=%s\r\n", head > text && head[-1] != '\n' ? "\r\n" : "",
                section, key, value);
    fputs(tail, f);
    ok = fclose(f) == 0;
    free(text);
    return ok;
}

/*
 * kernel32 stand-in: the two Windows INI calls that NowTunes declares with Lib "kernel32",
 * GetPrivateProfileStringA and WritePrivateProfileStringA, for Mono on Linux (Mono loads
 * libkernel32.so from the program's folder; strings arrive as UTF-8). Sections and keys match
 * without regard to case, as on Windows.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* The whole file as a string; an empty one when the file is absent. */
static char *load(const char *file)
{
    FILE *f = fopen(file, "rb");
    long len = 0;
    char *text;
    if (f) {
        fseek(f, 0, SEEK_END);
        len = ftell(f);
        fseek(f, 0, SEEK_SET);
    }
    text = calloc(len + 1, 1);
    if (f) {
        len = (long)fread(text, 1, len, f);
        text[len] = 0;
        fclose(f);
    }
    return text;
}

/* Copies the line starting at p into buf, without its surrounding blanks; returns the next line. */
static char *line(char *p, char *buf, size_t size)
{
    char *next = strchr(p, '\n');
    size_t n;
    next = next ? next + 1 : p + strlen(p);
    while (p < next && isspace((unsigned char)*p)) p++;
    n = next - p;
    while (n > 0 && isspace((unsigned char)p[n - 1])) n--;
    if (n >= size) n = size - 1;
    memcpy(buf, p, n);
    buf[n] = 0;
    return next;
}

/* Whether the trimmed line is the header of the section app. */
static int header(char *buf, const char *app)
{
    size_t n = strlen(buf);
    if (buf[0] != '[' || buf[n - 1] != ']') return 0;
    buf[n - 1] = 0;
    return strcasecmp(buf + 1, app) == 0 ? 1 : -1;
}

/* The value of key when buf is "key = value", else NULL. */
static char *value_of(char *buf, const char *key)
{
    char *eq = strchr(buf, '='), *end = eq;
    if (!eq) return NULL;
    while (end > buf && isspace((unsigned char)end[-1])) end--;
    *end = 0;
    if (strcasecmp(buf, key) != 0) return NULL;
    eq++;
    while (isspace((unsigned char)*eq)) eq++;
    return eq;
}

unsigned int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                                      char *out, unsigned int size, const char *file)
{
    char *text = load(file), *p = text, *found = NULL, buf[4096];
    const char *value = def ? def : "";
    int in = 0, h;
    size_t n;
    while (*p) {
        p = line(p, buf, sizeof buf);
        if ((h = header(buf, app)) != 0) in = h > 0;
        else if (in && (found = value_of(buf, key)) != NULL) {
            value = found;
            break;
        }
    }
    if (size == 0) {
        free(text);
        return 0;
    }
    /* cut to the buffer, at a character boundary */
    n = strlen(value);
    if (n > size - 1) {
        n = size - 1;
        while (n > 0 && ((unsigned char)value[n] & 0xC0) == 0x80) n--;
    }
    memmove(out, value, n);
    out[n] = 0;
    free(text);
    return (unsigned int)n;
}

long WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file)
{
    char *text, *p, *next, *insert = NULL, *rest = NULL, buf[4096];
    int in = 0, h;
    FILE *f;
    if (!app || !key) return 0;
    text = load(file);
    for (p = text; *p; p = next) {
        next = line(p, buf, sizeof buf);
        if ((h = header(buf, app)) != 0) {
            if (in) break;
            in = h > 0;
            if (in) insert = next;
        } else if (in && value_of(buf, key)) {
            insert = p;
            rest = next;
            break;
        } else if (in && buf[0]) {
            insert = next;
        }
    }
    f = fopen(file, "wb");
    if (!f) {
        free(text);
        return 0;
    }
    if (!insert) {
        fputs(text, f);
        if (*text && text[strlen(text) - 1] != '\n') fputs("\r\n", f);
        fprintf(f, "[%s]\r\n%s=%s\r\n", app, key, value ? value : "");
    } else {
        fwrite(text, 1, insert - text, f);
        if (insert > text && insert[-1] != '\n') fputs("\r\n", f);
        fprintf(f, "%s=%s\r\n", key, value ? value : "");
        fputs(rest ? rest : insert, f);
    }
    fclose(f);
    free(text);
    return 1;
}

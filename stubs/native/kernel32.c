/* Stand-in for the three Windows kernel32 functions the program declares (Form1.vb), built as
 * libkernel32.so for Mono. Paths may carry Windows backslashes; they are read as slashes. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

static void unix_path(char *out, const char *in, size_t size)
{
    size_t i;
    for (i = 0; in[i] && i + 1 < size; i++)
        out[i] = in[i] == '\\' ? '/' : in[i];
    out[i] = '\0';
}

/* There are no 8.3 names here: the short path is the path itself, with slashes, the form that
 * Mono hands on to another process unchanged. It is written when it fits the buffer; otherwise
 * the length needed is returned. */
int GetShortPathNameA(const char *longPath, char *shortPath, int bufferSize)
{
    int length = (int)strlen(longPath);
    if (length > bufferSize)
        return length + 1;
    unix_path(shortPath, longPath, length + 1);
    return length;
}

/* A 64-bit process is not a WOW64 one. */
int IsWow64Process(void *process, int *isWow64)
{
    (void)process;
    *isWow64 = 0;
    return 1;
}

static int is_section(const char *line, const char *name)
{
    size_t n = strlen(name);
    while (*line == ' ' || *line == '\t') line++;
    return *line == '[' && strncasecmp(line + 1, name, n) == 0 && line[1 + n] == ']';
}

static int is_key(const char *line, const char *name)
{
    size_t n = strlen(name);
    while (*line == ' ' || *line == '\t') line++;
    if (strncasecmp(line, name, n) != 0) return 0;
    line += n;
    while (*line == ' ' || *line == '\t') line++;
    return *line == '=';
}

/* Sets key=value in [section] of the file, creating the file, the section and the key as
 * needed. Returns nonzero on success. */
int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *fileName)
{
    char path[4096], *text = NULL, *line, *next;
    long size = 0;
    int in_section = 0, done = 0;
    FILE *in, *out;

    if (!section || !key || !value || !fileName) return 0;
    unix_path(path, fileName, sizeof path);
    if ((in = fopen(path, "rb")) != NULL) {
        fseek(in, 0, SEEK_END);
        size = ftell(in);
        rewind(in);
        text = malloc(size + 1);
        size = (long)fread(text, 1, size, in);
        fclose(in);
    } else {
        text = malloc(1);
    }
    text[size] = '\0';
    if ((out = fopen(path, "wb")) == NULL) { free(text); return 0; }
    for (line = text; *line; line = next) {
        next = strchr(line, '\n');
        next = next ? next + 1 : line + strlen(line);
        if (!done && line[strspn(line, " \t")] == '[') {
            if (in_section) { fprintf(out, "%s=%s\r\n", key, value); done = 1; }
            in_section = is_section(line, section);
        } else if (!done && in_section && is_key(line, key)) {
            fprintf(out, "%s=%s\r\n", key, value);
            done = 1;
            continue;
        }
        fwrite(line, 1, next - line, out);
        if (next[-1] != '\n' && *next == '\0' && next != line) fputs("\r\n", out);
    }
    if (!done) {
        if (!in_section) fprintf(out, "[%s]\r\n", section);
        fprintf(out, "%s=%s\r\n", key, value);
    }
    fclose(out);
    free(text);
    return 1;
}

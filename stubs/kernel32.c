/* Stand-in for the Windows kernel32.dll functions that these programs call, built into
   libkernel32.so for Linux: INI files read and written for real, and process handles over /proc. */
#define _GNU_SOURCE
#include <ctype.h>
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* 1 for a [section] line, 2 for a key=value line, 0 for anything else. */
static int parse(char *line, char **name, char **value)
{
    char *s = trim(line), *p;
    if (*s == '[' && (p = strchr(s, ']'))) {
        *p = 0;
        *name = trim(s + 1);
        return 1;
    }
    if (*s == ';' || !(p = strchr(s, '='))) return 0;
    *p = 0;
    *name = trim(s);
    *value = trim(p + 1);
    return 2;
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def, char *ret, int size, const char *file)
{
    FILE *in = fopen(file, "r");
    char *line = NULL, *name, *value;
    const char *src = def ? def : "";
    size_t cap = 0;
    int insec = 0, n = 0;
    while (in && getline(&line, &cap, in) > 0) {
        int kind = parse(line, &name, &value);
        if (kind == 1) insec = !strcasecmp(name, app);
        else if (kind == 2 && insec && !strcasecmp(name, key)) { src = value; break; }
    }
    if (size > 0) {
        n = strlen(src);
        if (n > size - 1) n = size - 1;
        memcpy(ret, src, n);
        ret[n] = 0;
    }
    free(line);
    if (in) fclose(in);
    return n;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *val, const char *file)
{
    FILE *in = fopen(file, "r"), *out;
    char *line = NULL, *text = NULL, *name, *value;
    size_t cap = 0, len = 0;
    int insec = 0, found = 0, done = 0, ok;
    out = open_memstream(&text, &len);
    while (in && getline(&line, &cap, in) > 0) {
        char *copy = strdup(line);
        int kind = parse(copy, &name, &value);
        if (kind == 1) {
            if (insec && !done) done = fprintf(out, "%s=%s\n", key, val);
            insec = !strcasecmp(name, app);
            found |= insec;
        }
        if (kind == 2 && insec && !done && !strcasecmp(name, key)) done = fprintf(out, "%s=%s\n", key, val);
        else fprintf(out, line[strlen(line) - 1] == '\n' ? "%s" : "%s\n", line);
        free(copy);
    }
    if (!done) {
        if (!found) fprintf(out, "[%s]\n", app);
        fprintf(out, "%s=%s\n", key, val);
    }
    fclose(out);
    free(line);
    if (in) fclose(in);
    ok = (out = fopen(file, "w")) && fwrite(text, 1, len, out) == len;
    ok = out && !fclose(out) && ok;
    free(text);
    return ok;
}

/* A handle is the descriptor of the process's /proc folder, plus one so that none is 0. */
void *OpenProcess(unsigned access, int inherit, int pid)
{
    char path[32];
    int fd;
    snprintf(path, sizeof path, "/proc/%d", pid);
    fd = open(path, O_RDONLY | O_DIRECTORY);
    return fd < 0 ? NULL : (void *)(intptr_t)(fd + 1);
}

int CloseHandle(void *handle)
{
    return close((int)(intptr_t)handle - 1) == 0;
}

/* Fails when the path and its null don't fit in *size characters; else *size is set to its length. */
int QueryFullProcessImageNameA(void *handle, unsigned flags, char *name, unsigned *size)
{
    ssize_t n = readlinkat((int)(intptr_t)handle - 1, "exe", name, *size);
    if (n < 0 || (size_t)n >= *size) return 0;
    name[n] = 0;
    *size = n;
    return 1;
}

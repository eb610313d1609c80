/* Stand-in for the Windows API that cSettings declares (kernel32 GetPrivateProfileString and
 * WritePrivateProfileString, shfolder SHGetFolderPathA), for running both programs under Mono.
 * Each program's .exe.config sends those Declares here with a dllmap. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define CSIDL_COMMON_APPDATA 35
#define MAX_PATH 260

/* The common app-data folder is the one ALLUSERSPROFILE names, as on Windows. */
int SHGetFolderPathA(int hwnd, int csidl, int token, int flags, char *path)
{
    const char *dir = getenv("ALLUSERSPROFILE");
    if ((csidl & 0xFF) != CSIDL_COMMON_APPDATA || dir == NULL || strlen(dir) >= MAX_PATH)
        return (int)0x80004005; /* E_FAIL */
    strcpy(path, dir);
    return 0;
}

static char *unix_path(const char *file)
{
    char *p = strdup(file), *c;
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    return p;
}

static char *read_file(const char *file)
{
    char *path = unix_path(file), *text;
    FILE *f = fopen(path, "rb");
    long n;
    free(path);
    if (f == NULL) return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    fseek(f, 0, SEEK_SET);
    text = calloc(n + 1, 1);
    n = fread(text, 1, n, f);
    fclose(f);
    return text;
}

/* Copies the text between a and b, without the spaces around it. */
static void trimmed(const char *a, const char *b, char *out, size_t size)
{
    size_t n;
    while (a < b && isspace((unsigned char)*a)) a++;
    while (b > a && isspace((unsigned char)b[-1])) b--;
    n = (size_t)(b - a) < size - 1 ? (size_t)(b - a) : size - 1;
    memcpy(out, a, n);
    out[n] = 0;
}

/* Finds the line of a key, or with key NULL the line of a section, as offsets into text.
 * sect_end is where the section's last line ends (-1 when the section is missing). */
static void find(const char *text, const char *app, const char *key, long *line, long *line_end, long *sect_end)
{
    const char *p = text, *eol;
    char name[256];
    int in_section = 0;
    *line = *line_end = *sect_end = -1;
    while (*p) {
        eol = strchr(p, '\n');
        if (eol == NULL) eol = p + strlen(p);
        trimmed(p, eol, name, sizeof name);
        if (name[0] == '[') {
            char *close = strchr(name, ']');
            if (close) *close = 0;
            trimmed(name + 1, name + strlen(name), name, sizeof name);
            in_section = strcasecmp(name, app) == 0;
            if (in_section && key == NULL) { *line = p - text; *line_end = eol - text; }
        } else if (in_section && key != NULL && strchr(p, '=') != NULL && strchr(p, '=') < eol) {
            trimmed(p, strchr(p, '='), name, sizeof name);
            if (strcasecmp(name, key) == 0) { *line = p - text; *line_end = eol - text; }
        }
        if (in_section) *sect_end = (*eol ? eol + 1 : eol) - text;
        p = *eol ? eol + 1 : eol;
    }
}

int GetPrivateProfileString(const char *app, const char *key, const char *def, char *buf, int size, const char *file)
{
    char *text = read_file(file), *value;
    long line, line_end, sect_end;
    size_t n;
    if (size <= 0) { free(text); return 0; }
    value = strdup(def ? def : "");
    if (text != NULL && app != NULL && key != NULL) {
        find(text, app, key, &line, &line_end, &sect_end);
        if (line >= 0) {
            const char *eq = strchr(text + line, '=') + 1;
            free(value);
            value = calloc(line_end - (eq - text) + 1, 1);
            trimmed(eq, text + line_end, value, line_end - (eq - text) + 1);
            n = strlen(value);
            if (n >= 2 && (value[0] == '"' || value[0] == '\'') && value[n - 1] == value[0]) {
                memmove(value, value + 1, n - 2);
                value[n - 2] = 0;
            }
        }
    }
    n = strlen(value);
    if (n > (size_t)size - 1) n = size - 1;
    memcpy(buf, value, n);
    buf[n] = 0;
    free(value);
    free(text);
    return (int)n;
}

/* Sets the key (deletes it when value is NULL, the section when key is NULL); creates the file
 * and the section when missing. Returns nonzero on success. */
int WritePrivateProfileString(const char *app, const char *key, const char *value, const char *file)
{
    char *text = read_file(file), *path;
    long line, line_end, sect_end, tail;
    FILE *f;
    if (app == NULL) { free(text); return 0; }
    if (text == NULL) text = strdup("");
    find(text, app, key, &line, &line_end, &sect_end);
    path = unix_path(file);
    f = fopen(path, "wb");
    free(path);
    if (f == NULL) { free(text); return 0; }
    if (line >= 0) {
        /* replace or delete the key's line (or the whole section) */
        tail = key == NULL ? sect_end : (text[line_end] ? line_end + 1 : line_end);
        fwrite(text, 1, line, f);
        if (key != NULL && value != NULL) fprintf(f, "%s=%s\r\n", key, value);
        fputs(text + tail, f);
    } else if (key != NULL && value != NULL) {
        if (sect_end < 0) {
            fputs(text, f);
            if (*text && text[strlen(text) - 1] != '\n') fputs("\r\n", f);
            fprintf(f, "[%s]\r\n%s=%s\r\n", app, key, value);
        } else {
            fwrite(text, 1, sect_end, f);
            if (sect_end > 0 && text[sect_end - 1] != '\n') fputs("\r\n", f);
            fprintf(f, "%s=%s\r\n", key, value);
            fputs(text + sect_end, f);
        }
    } else {
        fputs(text, f);
    }
    fclose(f);
    free(text);
    return 1;
}

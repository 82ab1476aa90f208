/* Stand-in for the calls of Windows' kernel32.dll (LoadLibraryA, FreeLibrary,
 * GetPrivateProfileStringA). LoadLibraryA loads a library from the application's directory, the
 * one that holds this stand-in, under the name Mono gives it there (X.dll is libX.so); as on
 * Windows, a library loaded twice keeps one handle and a count of loads, and FreeLibrary unloads
 * it after the last; the handle is pointer-sized, as HMODULE is. GetPrivateProfileStringA reads
 * a real INI file; a bare file name lies in the Windows directory, which $WINDIR names, as on
 * Windows. */
#define _GNU_SOURCE
#include <ctype.h>
#include <dlfcn.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

#define MAX_LIBS 64

static void *libs[MAX_LIBS];
static int loads[MAX_LIBS];

intptr_t LoadLibraryA(const char *name)
{
    Dl_info self;
    char path[4096], *slash;
    size_t n = strlen(name), len;
    void *lib;
    int i;
    if (!dladdr((void *)LoadLibraryA, &self) || !self.dli_fname)
        return 0;
    snprintf(path, sizeof path, "%s", self.dli_fname);
    slash = strrchr(path, '/');
    len = slash ? (size_t)(slash - path + 1) : 0;
    if (n > 4 && strcasecmp(name + n - 4, ".dll") == 0)
        n -= 4;
    snprintf(path + len, sizeof path - len, "lib%.*s.so", (int)n, name);
    if (access(path, R_OK) != 0 || !(lib = dlopen(path, RTLD_NOW)))
        return 0;
    for (i = 0; i < MAX_LIBS && libs[i] != lib; i++)
        ;
    if (i == MAX_LIBS)
        for (i = 0; i < MAX_LIBS && libs[i]; i++)
            ;
    if (i == MAX_LIBS) {
        dlclose(lib);
        return 0;
    }
    libs[i] = lib;
    loads[i]++;
    return i + 1;
}

int FreeLibrary(intptr_t module)
{
    if (module < 1 || module > MAX_LIBS || !libs[module - 1])
        return 0;
    dlclose(libs[module - 1]);
    if (--loads[module - 1] == 0)
        libs[module - 1] = NULL;
    return 1;
}

static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s))
        s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1]))
        *--end = 0;
    return s;
}

/* Copies the value of key in section [app] of the file, or the default, into buf (at most
 * size - 1 characters) and returns the number of characters copied. */
int GetPrivateProfileStringA(const char *app, const char *key, const char *def, char *buf, int size, const char *file)
{
    char path[4096], line[1024], *text, *eq, *value = NULL;
    const char *windir = getenv("WINDIR");
    FILE *f = NULL;
    int in_section = 0, n;
    if (strchr(file, '/'))
        f = fopen(file, "r");
    else if (windir) {
        snprintf(path, sizeof path, "%s/%s", windir, file);
        f = fopen(path, "r");
    }
    while (f && !value && fgets(line, sizeof line, f)) {
        text = trim(line);
        if (*text == '[') {
            char *close = strchr(text, ']');
            if (close)
                *close = 0;
            in_section = strcasecmp(trim(text + 1), app) == 0;
        } else if (in_section && (eq = strchr(text, '=')) != NULL) {
            *eq = 0;
            if (strcasecmp(trim(text), key) == 0)
                value = trim(eq + 1);
        }
    }
    if (!value)
        value = (char *)(def ? def : "");
    n = snprintf(buf, size, "%s", value);
    if (f)
        fclose(f);
    return n < size ? n : size - 1;
}

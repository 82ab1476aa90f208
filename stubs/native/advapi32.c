/* Stand-in for the registry calls of Windows' advapi32.dll (RegOpenKeyExA, RegQueryValueExA,
 * RegCloseKey). It reads the registry that Mono keeps in files: a key is a folder with a
 * lower-cased name holding values.xml. LocalMachine lies under $MONO_REGISTRY_PATH or
 * /etc/mono/registry, CurrentUser under $HOME/.mono/registry. Only DWORD values are read. Key
 * handles are pointer-sized, as HKEY is on Windows. */
#include <ctype.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define REG_DWORD 4
#define MAX_KEYS 64

static char *keys[MAX_KEYS];

static int root_dir(unsigned int hkey, char *buf, size_t n)
{
    const char *base;
    if (hkey == 0x80000002u) {
        base = getenv("MONO_REGISTRY_PATH");
        snprintf(buf, n, "%s/LocalMachine", base ? base : "/etc/mono/registry");
    } else if (hkey == 0x80000001u) {
        base = getenv("HOME");
        snprintf(buf, n, "%s/.mono/registry/CurrentUser", base ? base : "");
    } else if (hkey >= 1 && hkey <= MAX_KEYS && keys[hkey - 1]) {
        snprintf(buf, n, "%s", keys[hkey - 1]);
    } else {
        return 0;
    }
    return 1;
}

int RegOpenKeyExA(intptr_t hKey, const char *subKey, int options, int sam, intptr_t *result)
{
    char path[4096];
    struct stat st;
    size_t len;
    int i;
    (void)options; (void)sam;
    if (!root_dir((unsigned int)hKey, path, sizeof path))
        return ERROR_INVALID_HANDLE;
    len = strlen(path);
    if (subKey && *subKey && len + 1 + strlen(subKey) < sizeof path) {
        path[len++] = '/';
        for (; *subKey; subKey++)
            path[len++] = *subKey == '\\' ? '/' : (char)tolower((unsigned char)*subKey);
        path[len] = 0;
    }
    if (stat(path, &st) != 0 || !S_ISDIR(st.st_mode))
        return ERROR_FILE_NOT_FOUND;
    for (i = 0; i < MAX_KEYS; i++) {
        if (!keys[i]) {
            keys[i] = strdup(path);
            *result = i + 1;
            return ERROR_SUCCESS;
        }
    }
    return ERROR_FILE_NOT_FOUND;
}

int RegQueryValueExA(intptr_t hKey, const char *name, int reserved, int *type, int64_t *data, int *cbData)
{
    char path[4200], pattern[512], *text, *p;
    FILE *f;
    long size;
    int rc = ERROR_FILE_NOT_FOUND;
    (void)reserved;
    if (hKey < 1 || hKey > MAX_KEYS || !keys[hKey - 1])
        return ERROR_INVALID_HANDLE;
    snprintf(path, sizeof path, "%s/values.xml", keys[hKey - 1]);
    snprintf(pattern, sizeof pattern, "name=\"%s\"", name ? name : "");
    if (!(f = fopen(path, "rb")))
        return ERROR_FILE_NOT_FOUND;
    fseek(f, 0, SEEK_END);
    size = ftell(f);
    rewind(f);
    text = calloc(1, size + 1);
    if (text && fread(text, 1, size, f) == (size_t)size) {
        for (p = strstr(text, pattern); p; p = strstr(p + 1, pattern)) {
            char *end = strchr(p, '>');
            char *t = strstr(p, "type=\"int\"");
            if (end && t && t < end) {
                *type = REG_DWORD;
                *data = (int64_t)(uint32_t)strtol(end + 1, NULL, 10); /* the low four bytes, as Windows fills them */
                *cbData = 4;
                rc = ERROR_SUCCESS;
                break;
            }
        }
    }
    free(text);
    fclose(f);
    return rc;
}

int RegCloseKey(intptr_t hKey)
{
    if (hKey < 1 || hKey > MAX_KEYS || !keys[hKey - 1])
        return ERROR_INVALID_HANDLE;
    free(keys[hKey - 1]);
    keys[hKey - 1] = NULL;
    return ERROR_SUCCESS;
}

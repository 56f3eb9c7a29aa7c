/* Stands in for the Windows DLL entry points the code imports: kernel32 GetShortPathName,
 * advapi32 RegOpenKeyExA / RegQueryValueExA / RegCloseKey, shlwapi AssocQueryStringA and
 * user32 GetKeyState. Mono reaches them through <dllmap> entries in the config files of the
 * assemblies holding the imports. Strings are UTF-8 char*; parameter widths follow the imports. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>

#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define S_OK 0u
#define S_FALSE 1u
#define E_POINTER 0x80004003u
#define E_INVALIDARG 0x80070057u
#define HRESULT_NO_ASSOCIATION 0x80070483u /* HRESULT_FROM_WIN32(ERROR_NO_ASSOCIATION) */
#define ASSOCSTR_EXECUTABLE 2

/* HKEY_CLASSES_ROOT (0x80000000) .. HKEY_CURRENT_USER_LOCAL_SETTINGS (0x80000007). */
static int predefined(uint32_t hKey) { return hKey >= 0x80000000u && hKey <= 0x80000007u; }

/* This file system has no 8.3 names: an existing path comes back unchanged. Returns the length
 * copied (without the null), the size needed (with the null) when the buffer is too small, or 0
 * when the path does not exist. A '\' is also tried as '/', as Mono's IOMAP reads it. */
int GetShortPathName(const char *path, char *shortPath, int shortPathLength)
{
    struct stat st;
    size_t n;
    char *unix_path;
    int found;

    if (path == NULL) return 0;
    n = strlen(path);
    found = stat(path, &st) == 0;
    if (!found && (unix_path = strdup(path)) != NULL) {
        for (char *c = unix_path; *c; c++) if (*c == '\\') *c = '/';
        found = stat(unix_path, &st) == 0;
        free(unix_path);
    }
    if (!found) return 0;
    if (shortPath == NULL || shortPathLength < 0 || n + 1 > (size_t)shortPathLength) return (int)(n + 1);
    memcpy(shortPath, path, n + 1);
    return (int)n;
}

/* No program on this machine writes registry keys, so no key opens. */
int32_t RegOpenKeyExA(uint32_t hKey, const char *subKey, int32_t options, int32_t samDesired, uint32_t *phkResult)
{
    if (phkResult != NULL) *phkResult = 0;
    return predefined(hKey) ? ERROR_FILE_NOT_FOUND : ERROR_INVALID_HANDLE;
}

/* Only the predefined root keys are ever open, and they hold no values. */
int32_t RegQueryValueExA(uint32_t hKey, const char *valueName, int32_t reserved, int32_t *type, void *data, int32_t *cbData)
{
    return predefined(hKey) ? ERROR_FILE_NOT_FOUND : ERROR_INVALID_HANDLE;
}

int32_t RegCloseKey(uint32_t hKey)
{
    return predefined(hKey) ? ERROR_SUCCESS : ERROR_INVALID_HANDLE;
}

/* ASSOCSTR_EXECUTABLE: the program for an extension, read from the file named by
 * WINAPI_ASSOCIATIONS, one ".ext=/path/to/program" a line (extensions compared ignoring case).
 * pcchOut is 64-bit, as the import declares it, and counts characters with the null. */
uint32_t AssocQueryStringA(int32_t flags, int32_t str, const char *pszAssoc, const char *pszExtra, char *pszOut, int64_t *pcchOut)
{
    char line[4096], program[4096] = "";
    const char *name = getenv("WINAPI_ASSOCIATIONS");
    FILE *f;
    size_t n;

    if (str != ASSOCSTR_EXECUTABLE || pszAssoc == NULL || pcchOut == NULL) return E_INVALIDARG;
    if (name == NULL || (f = fopen(name, "r")) == NULL) return HRESULT_NO_ASSOCIATION;
    while (program[0] == '\0' && fgets(line, sizeof line, f) != NULL) {
        char *eq = strchr(line, '=');
        if (eq == NULL) continue;
        *eq = '\0';
        if (strcasecmp(line, pszAssoc) != 0) continue;
        eq[strcspn(eq + 1, "\r\n") + 1] = '\0';
        strncpy(program, eq + 1, sizeof program - 1);
    }
    fclose(f);
    if (program[0] == '\0') return HRESULT_NO_ASSOCIATION;
    n = strlen(program) + 1;
    if (pszOut == NULL) { *pcchOut = (int64_t)n; return S_FALSE; }
    if ((int64_t)n > *pcchOut) { *pcchOut = (int64_t)n; return E_POINTER; }
    memcpy(pszOut, program, n);
    *pcchOut = (int64_t)n;
    return S_OK;
}

/* No key is ever down or toggled. nVirtKey is 64-bit, as the import declares it. */
int32_t GetKeyState(int64_t nVirtKey)
{
    return 0;
}

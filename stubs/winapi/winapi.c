/* Stands in for the Windows DLL entry points the code imports: kernel32 GetShortPathName,
 * advapi32 RegOpenKeyExA / RegQueryValueExA / RegCloseKey, shlwapi AssocQueryStringA and
 * user32 GetKeyState. Mono reaches them through <dllmap> entries in the config files of the
 * assemblies holding the imports. Strings are UTF-8 char*; parameter widths follow the imports. */
#include <X11/Xlib.h>
#include <X11/keysym.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>

#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_MORE_DATA 234
#define REG_SZ 1
#define VK_SHIFT 0x10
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

/* The registry is a text file named by WINAPI_REGISTRY, in the form regedit exports:
 * "[HKEY_LOCAL_MACHINE\SOFTWARE\Vendor\Key]" section lines, then string values as
 * @="default value" or "name"="value" (\\ and \" escaped). Key and value names are compared
 * ignoring case. Only string (REG_SZ) values are read. An opened key is a handle into keys[]. */
static const struct { uint32_t hKey; const char *name; } roots[] = {
    {0x80000000u, "HKEY_CLASSES_ROOT"}, {0x80000001u, "HKEY_CURRENT_USER"},
    {0x80000002u, "HKEY_LOCAL_MACHINE"}, {0x80000003u, "HKEY_USERS"}, {0x80000005u, "HKEY_CURRENT_CONFIG"}};
#define MAX_KEYS 16
#define FIRST_HANDLE 0x100u
static char keys[MAX_KEYS][1024];

static int opened(uint32_t hKey) { return hKey >= FIRST_HANDLE && hKey < FIRST_HANDLE + MAX_KEYS && keys[hKey - FIRST_HANDLE][0]; }

/* Reads the quoted string that s starts at into out (unescaped); returns the character after it. */
static char *quoted(char *s, char *out, size_t size)
{
    size_t n = 0;
    if (*s++ != '"') return NULL;
    for (; *s && *s != '"'; s++) {
        if (*s == '\\' && (s[1] == '\\' || s[1] == '"')) s++;
        if (n + 1 < size) out[n++] = *s;
    }
    out[n] = '\0';
    return *s == '"' ? s + 1 : NULL;
}

/* Finds the string value name (NULL: only whether the key exists) of key in the registry file;
 * returns 1 when found, with the value in value. */
static int lookup(const char *key, const char *name, char *value, size_t size)
{
    char line[4096], text[4096];
    const char *file = getenv("WINAPI_REGISTRY");
    int inKey = 0, found = 0;
    FILE *f;

    if (file == NULL || (f = fopen(file, "r")) == NULL) return 0;
    while (!found && fgets(line, sizeof line, f) != NULL) {
        char *s = line + (strncmp(line, "\xEF\xBB\xBF", 3) == 0 ? 3 : 0), *end;
        s[strcspn(s, "\r\n")] = '\0';
        if (*s == '[') {
            if ((end = strrchr(s, ']')) != NULL) *end = '\0';
            inKey = strcasecmp(s + 1, key) == 0;
            found = inKey && name == NULL;
        } else if (inKey && name != NULL) {
            if (*s == '@') { text[0] = '\0'; end = s + 1; } else end = quoted(s, text, sizeof text);
            if (end == NULL || *end != '=' || strcasecmp(text, name) != 0) continue;
            found = quoted(end + 1, value, size) != NULL;
        }
    }
    fclose(f);
    return found;
}

/* Opens a key that the registry file holds, below one of the root keys. */
int32_t RegOpenKeyExA(uint32_t hKey, const char *subKey, int32_t options, int32_t samDesired, uint32_t *phkResult)
{
    char key[1024];
    const char *root = NULL;

    if (phkResult != NULL) *phkResult = 0;
    if (!predefined(hKey)) return ERROR_INVALID_HANDLE;
    for (size_t r = 0; r < sizeof roots / sizeof roots[0]; r++)
        if (roots[r].hKey == hKey) root = roots[r].name;
    if (root == NULL || phkResult == NULL) return ERROR_FILE_NOT_FOUND;
    snprintf(key, sizeof key, "%s\\%s", root, subKey ? subKey : "");
    if (!lookup(key, NULL, NULL, 0)) return ERROR_FILE_NOT_FOUND;
    for (uint32_t i = 0; i < MAX_KEYS; i++)
        if (!keys[i][0]) {
            strcpy(keys[i], key);
            *phkResult = FIRST_HANDLE + i;
            return ERROR_SUCCESS;
        }
    return ERROR_FILE_NOT_FOUND;
}

/* A string value of an opened key: its type and size in bytes with the null, and the text when
 * the buffer holds it. No buffer is a size query; a buffer too small gives ERROR_MORE_DATA. */
int32_t RegQueryValueExA(uint32_t hKey, const char *valueName, int32_t reserved, int32_t *type, void *data, int32_t *cbData)
{
    char value[4096];
    int32_t need;

    if (!opened(hKey)) return predefined(hKey) ? ERROR_FILE_NOT_FOUND : ERROR_INVALID_HANDLE;
    if (!lookup(keys[hKey - FIRST_HANDLE], valueName ? valueName : "", value, sizeof value)) return ERROR_FILE_NOT_FOUND;
    need = (int32_t)strlen(value) + 1;
    if (type != NULL) *type = REG_SZ;
    if (data == NULL || cbData == NULL) {
        if (cbData != NULL) *cbData = need;
        return ERROR_SUCCESS;
    }
    if (*cbData < need) { *cbData = need; return ERROR_MORE_DATA; }
    memcpy(data, value, need);
    *cbData = need;
    return ERROR_SUCCESS;
}

int32_t RegCloseKey(uint32_t hKey)
{
    if (opened(hKey)) { keys[hKey - FIRST_HANDLE][0] = '\0'; return ERROR_SUCCESS; }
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

/* Whether Shift (the one key the code asks for) is held on the X display the program runs on:
 * down is a SHORT with its high-order bit set, as Windows gives it; up, or no display, is 0.
 * nVirtKey is 32-bit, as the import declares it. */
int32_t GetKeyState(int32_t nVirtKey)
{
    static const KeySym shift[] = {XK_Shift_L, XK_Shift_R};
    char map[32];
    int down = 0;
    Display *display;

    if (nVirtKey != VK_SHIFT || (display = XOpenDisplay(NULL)) == NULL) return 0;
    XQueryKeymap(display, map);
    for (size_t i = 0; i < sizeof shift / sizeof shift[0]; i++) {
        KeyCode code = XKeysymToKeycode(display, shift[i]);
        if (code != 0 && (map[code / 8] >> (code % 8)) & 1) down = 1;
    }
    XCloseDisplay(display);
    return down ? (int16_t)0xFF80 : 0;
}

/* Stand-in for KERNEL32.DLL off Windows, with only the call that Form1.GetIni makes:
   GetPrivateProfileStringA. It returns the value of the key in the [section] of the INI file, or
   the default when the file, the section or the key is missing. Names match case-insensitively,
   and a '\' in the path is read as '/'. The build joins it to Twitter.exe by a Mono dllmap. */
#include <ctype.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>

static char *trim(char *s)
{
    char *end;

    while (isspace((unsigned char)*s))
        s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1]))
        *--end = '\0';
    return s;
}

unsigned int GetPrivateProfileStringA(const char *lpAppName, const char *lpKeyName,
                                      const char *lpDefault, char *lpReturnedString,
                                      unsigned int nSize, const char *lpFileName)
{
    char path[4096], line[4096], value[4096];
    const char *found = lpDefault ? lpDefault : "";
    int inSection = 0;
    size_t n;
    char *c;
    FILE *f;

    snprintf(path, sizeof path, "%s", lpFileName);
    for (c = path; *c; c++)
        if (*c == '\\')
            *c = '/';
    f = fopen(path, "r");
    if (f) {
        while (fgets(line, sizeof line, f)) {
            char *s = trim(line), *eq;

            if (*s == '[') {
                if ((c = strchr(s, ']')) != NULL)
                    *c = '\0';
                inSection = strcasecmp(trim(s + 1), lpAppName) == 0;
            } else if (inSection && (eq = strchr(s, '=')) != NULL) {
                *eq = '\0';
                if (strcasecmp(trim(s), lpKeyName) == 0) {
                    snprintf(value, sizeof value, "%s", trim(eq + 1));
                    found = value;
                    break;
                }
            }
        }
        fclose(f);
    }
    if (nSize == 0)
        return 0;
    n = strlen(found);
    if (n > nSize - 1)
        n = nSize - 1;
    memcpy(lpReturnedString, found, n);
    lpReturnedString[n] = '\0';
    return (unsigned int)n;
}

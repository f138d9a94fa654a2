/* Stand-in for Windows' kernel32.dll on Linux: only GetPrivateProfileStringA, the one
 * function the updater declares (Form1.GetINI). Built with gcc -shared -fPIC into
 * libkernel32.so and loaded with LD_PRELOAD; Mono then finds the symbol in the process. */
#include <ctype.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>

static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s)) s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1])) *--end = '\0';
    return s;
}

static unsigned int copy_out(const char *value, char *out, unsigned int size)
{
    size_t len = strlen(value);
    if (size == 0) return 0;
    if (len > size - 1) len = size - 1;
    memcpy(out, value, len);
    out[len] = '\0';
    return (unsigned int)len;
}

unsigned int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                                      char *out, unsigned int size, const char *fileName)
{
    char path[4096], line[4096], *p, *eq;
    int inSection = 0;
    FILE *f;

    snprintf(path, sizeof path, "%s", fileName);
    for (p = path; *p; p++)
        if (*p == '\\') *p = '/';
    if (def == NULL) def = "";
    f = fopen(path, "r");
    if (f == NULL) return copy_out(def, out, size);
    while (fgets(line, sizeof line, f)) {
        p = trim(line);
        if (*p == '[') {
            char *close = strchr(p, ']');
            if (close) *close = '\0';
            inSection = strcasecmp(trim(p + 1), section) == 0;
        } else if (inSection && (eq = strchr(p, '=')) != NULL) {
            *eq = '\0';
            if (strcasecmp(trim(p), key) == 0) {
                fclose(f);
                return copy_out(trim(eq + 1), out, size);
            }
        }
    }
    fclose(f);
    return copy_out(def, out, size);
}

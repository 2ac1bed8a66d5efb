/* Stands in for Windows' kernel32.dll: WritePrivateProfileStringW only. It writes
   key=value into [section] of an INI file (UTF-8, CRLF lines) and caches nothing.
   Built into libkernel32.so, which Mono finds as kernel32.dll. The code declares the
   strings ByVal, which Mono marshals as UTF-8 whatever the Declare's charset. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* Whether line starts with name, case aside, then blanks and the character end. */
static int named(const char *line, const char *name, char end)
{
    size_t length = strlen(name);
    if (strncasecmp(line, name, length)) return 0;
    line += length;
    return line[strspn(line, " \t")] == end;
}

int WritePrivateProfileStringW(const char *section, const char *key, const char *value, const char *lpFileName)
{
    if (!section && !key && !value) return 1; /* flush: nothing is cached */
    char *file = strdup(lpFileName), *text, *p, **lines;
    long length = 0;
    int n = 0, i, found = -1, hit = -1, last = -1, in = 0, ok = 0;
    for (p = file; *p; p++)
        if (*p == '\\') *p = '/';

    FILE *f = fopen(file, "rb");
    if (f) { fseek(f, 0, SEEK_END); length = ftell(f); rewind(f); }
    text = calloc(length + 1, 1);
    if (f) { fread(text, 1, length, f); fclose(f); }
    lines = malloc((length + 1) * sizeof *lines);
    for (p = text; *p; n++) {
        lines[n] = p;
        p += strcspn(p, "\n");
        if (p > lines[n] && p[-1] == '\r') p[-1] = 0;
        if (*p) *p++ = 0;
    }

    /* The first section of that name; in it, the first line of that key and its last entry. */
    for (i = 0; i < n; i++) {
        char *t = lines[i] + strspn(lines[i], " \t");
        if (*t == '[') {
            in = found < 0 && named(t + 1, section, ']');
            if (in) found = last = i;
        } else if (in && *t) {
            last = i;
            if (hit < 0 && named(t, key, '=')) hit = i;
        }
    }

    if ((f = fopen(file, "wb"))) {
        for (i = 0; i < n; i++) {
            if (i != hit) fprintf(f, "%s\r\n", lines[i]);
            if (i == (hit < 0 ? last : hit)) fprintf(f, "%s=%s\r\n", key, value);
        }
        if (found < 0) fprintf(f, "[%s]\r\n%s=%s\r\n", section, key, value);
        ok = fclose(f) == 0;
    }
    free(lines);
    free(text);
    free(file);
    return ok;
}

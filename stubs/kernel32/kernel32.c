/* Stand-in for the one Windows kernel32 call that the PhidgetsIO plug-in makes on this path:
 * WritePrivateProfileStringW, which writes key=value into a section of an INI file, adding the
 * file, the section or the key as needed. Mono hands the strings over as UTF-8; backslashes in
 * the file name are taken as path separators. Section and key names match in any letter case. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* the line's [name] matches the section */
static int is_section(const char *line, const char *section)
{
    size_t n = strlen(section);
    return line[0] == '[' && strncasecmp(line + 1, section, n) == 0 && line[n + 1] == ']';
}

/* the line is key=... for this key */
static int is_key(const char *line, const char *key)
{
    size_t n = strlen(key);
    return strncasecmp(line, key, n) == 0 && line[n] == '=';
}

int WritePrivateProfileStringW(const char *section, const char *key, const char *value,
    const char *file)
{
    char *path, *text = NULL, *p;
    size_t size = 0;
    FILE *f;
    int in_section = 0, done = 0;

    if (!section || !key || !value || !file)
        return 0;
    path = strdup(file);
    for (p = path; *p; p++)
        if (*p == '\\')
            *p = '/';

    f = fopen(path, "rb");
    if (f) {
        fseek(f, 0, SEEK_END);
        size = (size_t)ftell(f);
        rewind(f);
        text = calloc(size + 1, 1);
        size = fread(text, 1, size, f);
        fclose(f);
    }
    f = fopen(path, "wb");
    free(path);
    if (!f) {
        free(text);
        return 0;
    }
    for (p = text ? strtok(text, "\r\n") : NULL; p; p = strtok(NULL, "\r\n")) {
        if (p[0] == '[') {
            if (in_section && !done) {
                fprintf(f, "%s=%s\r\n", key, value);
                done = 1;
            }
            in_section = is_section(p, section);
        } else if (in_section && !done && is_key(p, key)) {
            fprintf(f, "%s=%s\r\n", key, value);
            done = 1;
            continue;
        }
        fprintf(f, "%s\r\n", p);
    }
    if (!done) {
        if (!in_section)
            fprintf(f, "[%s]\r\n", section);
        fprintf(f, "%s=%s\r\n", key, value);
    }
    fclose(f);
    free(text);
    return 1;
}

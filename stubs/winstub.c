/* Stand-in for the kernel32 and user32 calls that CyneDor declares, for Mono on Linux
 * (reached through the dllmap in src/App.config). The INI calls read and write real INI
 * files, matching sections and keys without regard to case as Windows does. The desktop
 * is not rebuilt: SystemParametersInfo only prints the wallpaper file it is handed. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* Section name of a "[name]" line, or NULL. */
static char *section_of(char *line)
{
    char *s = trim(line), *e;
    if (*s != '[' || !(e = strchr(s, ']'))) return NULL;
    *e = 0;
    return trim(s + 1);
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *out, int size, const char *file)
{
    char line[65536], *eq, *s;
    int in = 0;
    FILE *f = fopen(file, "r");
    const char *value = def ? def : "";
    if (f) {
        while (fgets(line, sizeof line, f)) {
            if ((s = section_of(line))) { in = !strcasecmp(s, section); continue; }
            if (!in || !(eq = strchr(line, '='))) continue;
            *eq = 0;
            if (!strcasecmp(trim(line), key)) { value = trim(eq + 1); break; }
        }
    }
    if (size > 0) { strncpy(out, value, size - 1); out[size - 1] = 0; }
    if (f) fclose(f);
    return (int)strlen(out);
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char line[65536], copy[65536], *s, *eq, *text = NULL;
    size_t len = 0;
    int in = 0, done = 0;
    FILE *f = fopen(file, "r");
    FILE *mem = open_memstream(&text, &len);
    if (f) {
        while (fgets(line, sizeof line, f)) {
            strcpy(copy, line);
            if ((s = section_of(copy))) {
                if (in && !done && value) fprintf(mem, "%s=%s\n", key, value), done = 1;
                in = !strcasecmp(s, section);
            } else if (in && (eq = strchr(copy, '='))) {
                *eq = 0;
                if (!strcasecmp(trim(copy), key)) {
                    if (value && !done) fprintf(mem, "%s=%s\n", key, value);
                    done = 1;
                    continue;
                }
            }
            fputs(line, mem);
            if (line[0] && line[strlen(line) - 1] != '\n') fputc('\n', mem);
        }
        fclose(f);
    }
    if (!done && value) {
        if (!in) fprintf(mem, "[%s]\n", section);
        fprintf(mem, "%s=%s\n", key, value);
    }
    fclose(mem);
    if (!(f = fopen(file, "w"))) { free(text); return 0; }
    fwrite(text, 1, len, f);
    fclose(f);
    free(text);
    return 1;
}

int SetProcessWorkingSetSize(void *process, int min, int max)
{
    return 1;
}

int SystemParametersInfo(int action, int param, const char *value, int winini)
{
    if (action == 20) {            /* SPI_SETDESKWALLPAPER */
        printf("SystemParametersInfo: wallpaper %s\n", value);
        fflush(stdout);
    }
    return 1;
}

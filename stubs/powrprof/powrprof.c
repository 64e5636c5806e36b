/* Stand-in for Windows' powrprof.dll (the power-scheme store), which Linux lacks. Mono loads it as
   libpowrprof.so for [DllImport("powrprof.dll")]; UPPMX.dll.config maps kernel32.dll's LocalFree
   here too. It answers from the schemes file that POWRPROF_SCHEMES names, whose lines are
     active <scheme guid>
     name <scheme guid> <friendly name>
     value <scheme guid> <subgroup guid> <setting guid> <AC value> <DC value>
   Calls return 0 on success, or ERROR_FILE_NOT_FOUND (2) when the file has no such entry. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2

typedef struct { uint32_t d1; uint16_t d2, d3; uint8_t d4[8]; } GUID;

static void format_guid(const GUID *g, char *out)
{
    if (g == NULL) {
        strcpy(out, "-");
        return;
    }
    sprintf(out, "%08x-%04x-%04x-%02x%02x-%02x%02x%02x%02x%02x%02x", g->d1, g->d2, g->d3,
            g->d4[0], g->d4[1], g->d4[2], g->d4[3], g->d4[4], g->d4[5], g->d4[6], g->d4[7]);
}

/* Finds the first line of the given kind whose leading guids match; copies the rest of it. */
static int find_line(const char *kind, const char *g1, const char *g2, const char *g3, char *rest, size_t size)
{
    const char *path = getenv("POWRPROF_SCHEMES");
    FILE *f = path != NULL ? fopen(path, "r") : NULL;
    char line[1024];
    int found = 0;
    while (!found && f != NULL && fgets(line, sizeof line, f) != NULL) {
        const char *want[4] = { kind, g1, g2, g3 };
        char *p = line;
        found = 1;
        for (int i = 0; i < 4 && want[i] != NULL && found; i++) {
            size_t n = strcspn(p, " \t\r\n");
            found = n == strlen(want[i]) && strncasecmp(p, want[i], n) == 0;
            p += n;
            p += strspn(p, " \t");
        }
        if (found) {
            p[strcspn(p, "\r\n")] = '\0';
            snprintf(rest, size, "%s", p);
        }
    }
    if (f != NULL)
        fclose(f);
    return found;
}

static int parse_guid(const char *text, GUID *g)
{
    unsigned int v[11];
    if (sscanf(text, "%8x-%4x-%4x-%2x%2x-%2x%2x%2x%2x%2x%2x", &v[0], &v[1], &v[2], &v[3], &v[4],
               &v[5], &v[6], &v[7], &v[8], &v[9], &v[10]) != 11)
        return 0;
    g->d1 = v[0];
    g->d2 = (uint16_t)v[1];
    g->d3 = (uint16_t)v[2];
    for (int i = 0; i < 8; i++)
        g->d4[i] = (uint8_t)v[3 + i];
    return 1;
}

uint32_t PowerGetActiveScheme(void *root, GUID **active)
{
    char rest[1024];
    GUID g;
    if (!find_line("active", NULL, NULL, NULL, rest, sizeof rest) || !parse_guid(rest, &g))
        return ERROR_FILE_NOT_FOUND;
    *active = malloc(sizeof(GUID));
    **active = g;
    return ERROR_SUCCESS;
}

void *LocalFree(void *mem)
{
    free(mem);
    return NULL;
}

/* The scheme's name as a null-terminated UTF-16 string; with no buffer, only its size in bytes. */
uint32_t PowerReadFriendlyName(void *root, const GUID *scheme, const GUID *subgroup, const GUID *setting,
                               uint8_t *buffer, uint32_t *size)
{
    char id[40], rest[1024];
    format_guid(scheme, id);
    if (!find_line("name", id, NULL, NULL, rest, sizeof rest))
        return ERROR_FILE_NOT_FOUND;
    size_t n = strlen(rest);
    if (buffer != NULL) {
        if (*size < (n + 1) * 2)
            return 234; /* ERROR_MORE_DATA */
        for (size_t i = 0; i <= n; i++) {
            buffer[2 * i] = (uint8_t)rest[i];
            buffer[2 * i + 1] = 0;
        }
    }
    *size = (uint32_t)((n + 1) * 2);
    return ERROR_SUCCESS;
}

static uint32_t read_value(const GUID *scheme, const GUID *subgroup, const GUID *setting, uint32_t *value, int dc)
{
    char s[40], g[40], k[40], rest[1024];
    unsigned int ac_value, dc_value;
    format_guid(scheme, s);
    format_guid(subgroup, g);
    format_guid(setting, k);
    if (!find_line("value", s, g, k, rest, sizeof rest) || sscanf(rest, "%u %u", &ac_value, &dc_value) != 2)
        return ERROR_FILE_NOT_FOUND;
    *value = dc ? dc_value : ac_value;
    return ERROR_SUCCESS;
}

uint32_t PowerReadACValueIndex(void *root, const GUID *scheme, const GUID *subgroup, const GUID *setting, uint32_t *value)
{
    return read_value(scheme, subgroup, setting, value, 0);
}

uint32_t PowerReadDCValueIndex(void *root, const GUID *scheme, const GUID *subgroup, const GUID *setting, uint32_t *value)
{
    return read_value(scheme, subgroup, setting, value, 1);
}

/* Stand-in for the Windows Sidebar (sidebar.exe), a host program that Linux lacks. It prints the
   gadgets that the user's Settings.ini (in LocalApplicationData's Microsoft/Windows Sidebar) lists
   when it starts, then runs until it is killed. It is a native program, so that Mono's
   Process.GetProcessesByName("sidebar") finds it; the build puts it in
   bin/ProgramFiles/Windows Sidebar/, so ProgramFiles can name bin/ProgramFiles. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

int main(void)
{
    char path[4096], line[4096];
    const char *data = getenv("XDG_DATA_HOME");
    if (data != NULL && *data != '\0')
        snprintf(path, sizeof path, "%s/Microsoft/Windows Sidebar/Settings.ini", data);
    else
        snprintf(path, sizeof path, "%s/.local/share/Microsoft/Windows Sidebar/Settings.ini", getenv("HOME"));
    printf("sidebar started\n");
    FILE *f = fopen(path, "r");
    while (f != NULL && fgets(line, sizeof line, f) != NULL) {
        char *eq = strchr(line, '=');
        if (eq == NULL || strncasecmp(line, "PrivateSetting_GadgetName", 25) != 0)
            continue;
        char *value = eq + 1;
        value[strcspn(value, "\r\n")] = '\0';
        size_t len = strlen(value);
        if (len >= 2 && value[0] == '"' && value[len - 1] == '"') {
            value[len - 1] = '\0';
            value++;
        }
        printf("gadget: %s\n", value);
    }
    if (f != NULL)
        fclose(f);
    fflush(stdout);
    for (;;)
        pause();
}

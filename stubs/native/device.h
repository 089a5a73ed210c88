/* The device folder of the Windows Mobile stand-ins: WindowsMobile under the user's application
   data ($XDG_CONFIG_HOME, or ~/.config), as Mono's ApplicationData folder. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

static void device_path(char *out, size_t size, const char *name)
{
    const char *config = getenv("XDG_CONFIG_HOME");
    char folder[4096];
    if (config && *config)
        snprintf(folder, sizeof folder, "%s", config);
    else
        snprintf(folder, sizeof folder, "%s/.config", getenv("HOME"));
    mkdir(folder, 0755);
    strncat(folder, "/WindowsMobile", sizeof folder - strlen(folder) - 1);
    mkdir(folder, 0755);
    snprintf(out, size, "%s/%s", folder, name);
}

/* Stand-in for coredll, the Windows CE system DLL, with the calls the programs make.
   CeRunAppAtTime records the run of an app string in ceruns.txt in the device folder, one line
   "yyyy-mm-dd hh:mm<TAB>app" an app string, or clears it for no time (NULL); a time with no year
   fails and changes nothing. The power and volume calls succeed, and WaitForSingleObject returns
   at once. */
#include "device.h"

typedef struct {
    short wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds;
} SYSTEMTIME;

static int volume = -1;

int CeRunAppAtTime(const char *app, const SYSTEMTIME *time)
{
    char path[4200], temp[4300], line[8192];
    if (time && !time->wYear)
        return 0;
    device_path(path, sizeof path, "ceruns.txt");
    snprintf(temp, sizeof temp, "%s.new", path);
    FILE *in = fopen(path, "r"), *out = fopen(temp, "w");
    if (!out)
        return 0;
    while (in && fgets(line, sizeof line, in)) {
        char *tab = strchr(line, '\t');
        if (!tab || strncmp(tab + 1, app, strlen(app)) != 0 || tab[1 + strlen(app)] != '\n')
            fputs(line, out);
    }
    if (in)
        fclose(in);
    if (time)
        fprintf(out, "%04d-%02d-%02d %02d:%02d\t%s\n", time->wYear, time->wMonth, time->wDay,
                time->wHour, time->wMinute, app);
    fclose(out);
    return rename(temp, path) == 0;
}

int SetSystemPowerState(const char *state, int flags, int options) { return 0; }
int PowerPolicyNotify(int message, int on) { return 1; }
int WaitForSingleObject(void *handle, int milliseconds) { return 0; }
int waveOutSetVolume(void *device, int value) { volume = value; return 0; }
int waveOutGetVolume(void *device, int *value) { *value = volume; return 0; }

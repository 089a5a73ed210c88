/* Stand-in for aygshell, the Windows Mobile shell DLL's sound calls. Nothing is played: each call
   notes in sounds.txt in the device folder what it would play or stop. SndOpen fails, as on the
   device, for a file that is not there; the wait handle is signalled at once. */
#include "device.h"

static void note(const char *what, const char *file)
{
    char path[4200];
    device_path(path, sizeof path, "sounds.txt");
    FILE *out = fopen(path, "a");
    if (out) {
        fprintf(out, "%s\t%s\n", what, file);
        fclose(out);
    }
}

unsigned SndOpen(const char *file, char **sound)
{
    char *name = strdup(file), *c;
    for (c = name; *c; c++)
        if (*c == '\\')
            *c = '/';
    FILE *f = fopen(name, "rb");
    if (!f) {
        free(name);
        return 0x80004005; /* E_FAIL */
    }
    fclose(f);
    *sound = name;
    return 0;
}

unsigned SndPlayAsync(char *sound, unsigned flags)
{
    if (!sound)
        return 0x80070006; /* E_HANDLE */
    note("play", sound);
    return 0;
}

unsigned SndPlaySync(const char *file, unsigned flags) { note("play", file); return 0; }
unsigned SndClose(char *sound) { return 0; }
unsigned SndStop(int scope, char *sound) { note("stop", ""); return 0; }
unsigned SndGetWaitHandle(char *sound, void **done) { *done = (void *)1; return 0; }

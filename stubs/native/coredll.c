/* Stand-in for Windows CE's coredll: only the functions GPS Tracker's and gpsx's jobs reach.
   It never changes this machine: what the device would do is printed on stderr. Nonzero means
   success, as on the device. Built by the build as libCoredll.so and libcoredll.so. */
#include <spawn.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

extern char **environ;

typedef struct {
    short wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds;
} SYSTEMTIME;

/* 0x0407 German for a German LANG, else 0x0409 English (US). */
int GetUserDefaultLangID(void)
{
    const char *lang = getenv("LANG");
    return (lang && strncmp(lang, "de", 2) == 0) ? 0x0407 : 0x0409;
}

int MessageBeep(int type)
{
    fprintf(stderr, "MessageBeep: %d\n", type);
    return 1;
}

int SetSystemTime(const SYSTEMTIME *st)
{
    fprintf(stderr, "SetSystemTime: %04d-%02d-%02d %02d:%02d:%02d.%03d UTC\n", st->wYear, st->wMonth,
            st->wDay, st->wHour, st->wMinute, st->wSecond, st->wMilliseconds);
    return 1;
}

/* The Declare passes ANSI strings. A program ending in .exe that exists starts under mono with
   the command line as its arguments; any other is the device's own and is only printed. */
int CreateProcessW(const char *app, const char *cmdline, int a3, int a4, int a5, int a6, int a7,
                   int a8, int a9, int a10)
{
    char path[4096], args[4096], *argv[64];
    int argc = 0;
    size_t len;
    pid_t pid;
    char *p;

    snprintf(path, sizeof path, "%s", app ? app : "");
    snprintf(args, sizeof args, "%s", cmdline ? cmdline : "");
    for (p = path; *p; p++)
        if (*p == '\\') *p = '/';
    len = strlen(path);
    if (len < 4 || strcasecmp(path + len - 4, ".exe") != 0 || access(path, R_OK) != 0) {
        fprintf(stderr, "CreateProcess: %s %s\n", app ? app : "", args);
        return 1;
    }
    argv[argc++] = "mono";
    argv[argc++] = path;
    for (p = strtok(args, " "); p && argc < 63; p = strtok(NULL, " "))
        argv[argc++] = p;
    argv[argc] = NULL;
    return posix_spawnp(&pid, "mono", NULL, NULL, argv, environ) == 0;
}

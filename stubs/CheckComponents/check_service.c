/* Stand-in for CheckComponents.dll, the native library whose export check_service the [009] check
 * calls. It checks that the Sceye service runs: it looks through /proc for a process whose program
 * name (the base name of argv[0]) is sc_sceye_service, ignoring case. The message goes into the
 * caller's buffer of 16-bit characters (as CharSet.Unicode marshals a StringBuilder on Mono), at
 * most size-1 characters and a closing 0. Returns 0 when the service runs, else -1. */
#include <ctype.h>
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static int find_service(void)
{
    DIR *proc = opendir("/proc");
    struct dirent *entry;
    int pid = 0;

    if (proc == NULL)
        return 0;
    while (pid == 0 && (entry = readdir(proc)) != NULL) {
        char path[300], arg0[4096], *base;
        size_t n;
        FILE *cmdline;

        if (!isdigit((unsigned char)entry->d_name[0]))
            continue;
        snprintf(path, sizeof path, "/proc/%s/cmdline", entry->d_name);
        cmdline = fopen(path, "r");
        if (cmdline == NULL)
            continue;
        /* the arguments are separated by 0, so arg0 ends with argv[0] */
        n = fread(arg0, 1, sizeof arg0 - 1, cmdline);
        fclose(cmdline);
        arg0[n] = 0;
        base = strrchr(arg0, '/');
        if (strcasecmp(base != NULL ? base + 1 : arg0, "sc_sceye_service") == 0)
            pid = atoi(entry->d_name);
    }
    closedir(proc);
    return pid;
}

int check_service(unsigned short *buffer, int size)
{
    char text[64];
    int pid = find_service();
    int i;

    if (pid != 0)
        snprintf(text, sizeof text, "sc_sceye_service running, pid %d", pid);
    else
        snprintf(text, sizeof text, "sc_sceye_service not running");
    if (size > 0) {
        for (i = 0; i < size - 1 && text[i] != 0; i++)
            buffer[i] = (unsigned char)text[i];
        buffer[i] = 0;
    }
    return pid != 0 ? 0 : -1;
}

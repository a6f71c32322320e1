/* Stand-in for kill_exe.exe: ends the processes named by its argument (e.g. "giljabiStart.exe"),
 * matched without regard to case against the program file, with or without ".exe" (a program run
 * through a link of mono named after it), or against the assembly a Mono process runs. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <dirent.h>
#include <signal.h>
#include <unistd.h>
#include <limits.h>

static const char *base(const char *p)
{
    const char *s = strrchr(p, '/'), *b = strrchr(p, '\\');
    if (b > s) s = b;
    return s ? s + 1 : p;
}

static int runs(pid_t pid, const char *name)
{
    char path[64], buf[8192];
    ssize_t n;
    FILE *f;
    snprintf(path, sizeof path, "/proc/%d/exe", (int)pid);
    if ((n = readlink(path, buf, sizeof buf - 1)) <= 0) return 0;
    buf[n] = 0;
    n = strlen(base(buf));
    if (strncasecmp(base(buf), name, n) == 0 && (!name[n] || strcasecmp(name + n, ".exe") == 0)) return 1;
    if (strncmp(base(buf), "mono", 4) != 0) return 0;
    snprintf(path, sizeof path, "/proc/%d/cmdline", (int)pid);
    if (!(f = fopen(path, "r"))) return 0;
    n = fread(buf, 1, sizeof buf - 1, f);
    fclose(f);
    if (n <= 0) return 0;
    buf[n] = 0;
    for (char *arg = buf; arg < buf + n; arg += strlen(arg) + 1)
        if (strcasecmp(base(arg), name) == 0) return 1;
    return 0;
}

int main(int argc, char **argv)
{
    char name[PATH_MAX];
    struct dirent *e;
    DIR *proc;
    int i, found = 0;
    if (argc < 2) return 1;
    for (i = 1; i < argc; i++) {
        snprintf(name, sizeof name, "%s", argv[i]);
        /* the argument may come quoted */
        if (name[0] == '"') memmove(name, name + 1, strlen(name));
        if (*name && name[strlen(name) - 1] == '"') name[strlen(name) - 1] = 0;
        if (!(proc = opendir("/proc"))) return 1;
        while ((e = readdir(proc))) {
            pid_t pid = (pid_t)atoi(e->d_name);
            if (pid > 0 && pid != getpid() && runs(pid, name) && kill(pid, SIGTERM) == 0) found++;
        }
        closedir(proc);
    }
    return found ? 0 : 1;
}

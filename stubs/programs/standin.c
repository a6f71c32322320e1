/* Stand-in for the suite's main programs that GiljabiStart starts (giljabi.exe, autoupdate.exe):
 * built under each name, it appends its own name and arguments to standins.log beside it. */
#include <stdio.h>
#include <string.h>
#include <libgen.h>
#include <limits.h>
#include <unistd.h>

int main(int argc, char **argv)
{
    char exe[PATH_MAX], log[PATH_MAX + 16], name[PATH_MAX];
    ssize_t n = readlink("/proc/self/exe", exe, sizeof exe - 1);
    FILE *f;
    int i;
    if (n < 0) return 1;
    exe[n] = 0;
    strcpy(name, exe);
    snprintf(log, sizeof log, "%s/standins.log", dirname(exe));
    if (!(f = fopen(log, "a"))) return 1;
    fputs(basename(name), f);
    for (i = 1; i < argc; i++) fprintf(f, " %s", argv[i]);
    fputc('\n', f);
    fclose(f);
    return 0;
}

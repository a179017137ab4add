/* Test data for 001 Module1.Register: a library whose DllRegisterServer leaves a mark,
   a file named after the library with ".mark" appended. Built with -DYAVAS (libregyavas.so),
   it first sleeps 15 seconds, past Register's 10-second wait. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdio.h>
#include <unistd.h>

int DllRegisterServer(void)
{
    Dl_info info;
    char path[4096];
    FILE *f;
#ifdef YAVAS
    sleep(15);
#endif
    if (!dladdr((void *)DllRegisterServer, &info)) return 1;
    snprintf(path, sizeof path, "%s.mark", info.dli_fname);
    if ((f = fopen(path, "w")) == NULL) return 1;
    fputs("DllRegisterServer\n", f);
    fclose(f);
    return 0;
}

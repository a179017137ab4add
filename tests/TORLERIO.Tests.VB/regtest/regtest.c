/* Test data for 001 Module1.Register: a library whose DllRegisterServer leaves a mark,
   a file named after the library with ".mark" appended. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdio.h>

int DllRegisterServer(void)
{
    Dl_info info;
    char path[4096];
    FILE *f;
    if (!dladdr((void *)DllRegisterServer, &info)) return 1;
    snprintf(path, sizeof path, "%s.mark", info.dli_fname);
    if ((f = fopen(path, "w")) == NULL) return 1;
    fputs("DllRegisterServer\n", f);
    fclose(f);
    return 0;
}

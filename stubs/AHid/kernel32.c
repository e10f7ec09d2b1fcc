/*
 * Stand-in for LoadLibraryA of Windows' kernel32, which the program and the Dome driver call to load
 * AHid.dll by its path before the first AHid call: it loads the file at that path, taking backslashes
 * as folder separators, and returns 0 when it can't.
 */
#include <dlfcn.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

intptr_t LoadLibraryA(const char *fileName)
{
    char *path = strdup(fileName);
    for (char *c = path; *c; c++)
        if (*c == '\\')
            *c = '/';
    void *library = dlopen(path, RTLD_NOW | RTLD_LOCAL);
    free(path);
    return (intptr_t)library;
}

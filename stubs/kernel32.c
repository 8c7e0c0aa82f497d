/*
 * Stand-in for the Windows loader (kernel32) on Linux, built as libkernel32.so: LoadLibraryA,
 * GetProcAddress and FreeLibrary, with the signatures that Nomina.vb declares, over dlopen,
 * dlsym and dlclose.
 */
#include <dlfcn.h>
#include <stdint.h>

void *LoadLibraryA(const char *fichero) { return dlopen(fichero, RTLD_NOW); }

void *GetProcAddress(void *modulo, const char *nombre) { return modulo ? dlsym(modulo, nombre) : 0; }

int64_t FreeLibrary(void *modulo) { return modulo && dlclose(modulo) == 0; }

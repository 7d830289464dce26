/* Stand-in for the Windows kernel library kernel32.dll: the calls that part 047 makes. LocalAlloc
   and LocalFree allocate fixed memory (zero-filled with LMEM_ZEROINIT) below 2 GB, as in the 32-bit
   process that the program is built for, whose code keeps such addresses in an Int32. SetLastError
   sets the error that Marshal.GetLastWin32Error reads (errno under Mono). LoadLibraryEx loads a
   shared library by name and answers 0 when it can't. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdint.h>
#include <string.h>
#include <sys/mman.h>

#define LMEM_ZEROINIT 0x40

void *LocalAlloc(int flags, int bytes)
{
    size_t *block = mmap(NULL, bytes + sizeof(size_t), PROT_READ | PROT_WRITE, MAP_PRIVATE | MAP_ANONYMOUS | MAP_32BIT, -1, 0);
    if (block == MAP_FAILED)
        return NULL;
    *block = bytes + sizeof(size_t);
    return block + 1;
}

void *LocalFree(void *mem)
{
    if (mem != NULL) {
        size_t *block = (size_t *)mem - 1;
        munmap(block, *block);
    }
    return NULL;
}

void SetLastError(int code)
{
    errno = code;
}

int LoadLibraryEx(const uint16_t *name, int file, int flags)
{
    char path[1024];
    int i;
    for (i = 0; name[i] != 0 && i < (int)sizeof(path) - 1; i++)
        path[i] = (char)name[i];
    path[i] = '\0';
    return dlopen(path, RTLD_NOW) != NULL;
}

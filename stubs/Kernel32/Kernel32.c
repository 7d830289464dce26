/* Stand-in for Windows' kernel32.dll: the calls that parts 011, 038, 047 and 058 make.
   GetPrivateProfileString reads a value of an INI file ("[section]" lines, then "key=value" lines;
   names compared without case, blanks around them dropped). The value, or the default when the file,
   section or key is missing, is copied into the buffer (cut to size - 1 characters); the result is
   the number of characters copied. LocalAlloc and LocalFree allocate fixed memory (zero-filled with
   LMEM_ZEROINIT) below 2 GB, as in the 32-bit process that part 047 is built for, whose code keeps
   such addresses in an Int32. SetLastError sets the error that Marshal.GetLastWin32Error reads
   (errno under Mono). LoadLibraryEx loads a shared library by name and answers 0 when it can't.
   For part 058's console mode AttachConsole and FreeConsole (a process here always writes to the
   console it was started from), and for part 038's insert-media dialog GetDriveTypeA. */
#define _GNU_SOURCE
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <dlfcn.h>
#include <errno.h>
#include <stdint.h>
#include <sys/mman.h>

#define DRIVE_NO_ROOT_DIR 1
#define DRIVE_FIXED 3
#define LMEM_ZEROINIT 0x40

static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s))
        s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1]))
        *--end = '\0';
    return s;
}

long GetPrivateProfileString(const char *section, const char *key, const char *def,
                             char *value, int size, const char *file)
{
    char line[1024];
    const char *found = def ? def : "";
    char copy[1024];
    int in_section = 0;
    FILE *f = fopen(file, "r");
    if (f)
    {
        while (fgets(line, sizeof line, f))
        {
            char *s = trim(line);
            if (*s == '[')
            {
                char *close = strchr(s, ']');
                if (close)
                    *close = '\0';
                in_section = strcasecmp(trim(s + 1), section) == 0;
            }
            else if (in_section && *s != ';')
            {
                char *equals = strchr(s, '=');
                if (equals)
                {
                    *equals = '\0';
                    if (strcasecmp(trim(s), key) == 0)
                    {
                        strncpy(copy, trim(equals + 1), sizeof copy - 1);
                        copy[sizeof copy - 1] = '\0';
                        found = copy;
                        break;
                    }
                }
            }
        }
        fclose(f);
    }
    if (size <= 0)
        return 0;
    strncpy(value, found, size - 1);
    value[size - 1] = '\0';
    return (long)strlen(value);
}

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

/* The parent's console is the process's own standard output already: nothing to attach. */
int AttachConsole(unsigned int dwProcessId)
{
	(void)dwProcessId;
	return 1;
}

int FreeConsole(void)
{
	return 1;
}

/* No drive is a CD drive here: a root given is a fixed drive, anything else has no root. */
unsigned int GetDriveTypeA(const char *lpRootPathName)
{
	return lpRootPathName != NULL && strlen(lpRootPathName) > 0 ? DRIVE_FIXED : DRIVE_NO_ROOT_DIR;
}

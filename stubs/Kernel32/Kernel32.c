/* Stand-in for the Windows system library kernel32.dll: the console calls that part 058's console
   mode makes (AttachConsole, FreeConsole) and the drive type that part 038's insert-media dialog
   asks (GetDriveTypeA). A process here always writes to the console it was started from. */
#include <string.h>

#define DRIVE_NO_ROOT_DIR 1
#define DRIVE_FIXED 3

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

/* Stand-in for the Windows security library secur32.dll: GetUserNameEx, which part 050 calls for
   the user of the process (Mono passes its strings as UTF-8 here). The SAM-compatible name (2) is
   "<host>\<user>", the host being the domain of a local account; the display name (3) is the full
   name of the user's account (the passwd comment up to its first comma), and an account without one
   fails as on Windows. Other formats fail. The size is in characters: on success the length, with a
   buffer too small the length that is needed (and 0 is returned). */
#include <pwd.h>
#include <stdio.h>
#include <string.h>
#include <unistd.h>

int GetUserNameEx(int format, char *buffer, unsigned int *size)
{
    char name[1024];
    struct passwd *pw = getpwuid(geteuid());
    size_t length;
    if (pw == NULL)
        return 0;
    if (format == 2) {
        char host[256];
        if (gethostname(host, sizeof host) != 0)
            return 0;
        host[sizeof host - 1] = '\0';
        snprintf(name, sizeof name, "%s\\%s", host, pw->pw_name);
    } else if (format == 3 && pw->pw_gecos != NULL && pw->pw_gecos[0] != '\0' && pw->pw_gecos[0] != ',') {
        snprintf(name, sizeof name, "%s", pw->pw_gecos);
        name[strcspn(name, ",")] = '\0';
    } else {
        return 0;
    }
    length = strlen(name);
    if (buffer == NULL || length + 1 > *size) {
        *size = (unsigned int)(length + 1);
        return 0;
    }
    memcpy(buffer, name, length + 1);
    *size = (unsigned int)length;
    return 1;
}

/* Stand-in for the Windows internet library wininet.dll: InternetGetConnectedState only, which tells
   whether the computer has a network connection. Connected when a network interface other than the
   loopback one is up; the description flags are INTERNET_CONNECTION_LAN (2). */
#include <ifaddrs.h>
#include <net/if.h>
#include <stddef.h>

int InternetGetConnectedState(int *description, int reserved)
{
    struct ifaddrs *list, *a;
    int connected = 0;
    (void)reserved;
    if (getifaddrs(&list) != 0)
        return 0;
    for (a = list; a != NULL; a = a->ifa_next)
        if ((a->ifa_flags & IFF_UP) && !(a->ifa_flags & IFF_LOOPBACK))
            connected = 1;
    freeifaddrs(list);
    if (description != NULL)
        *description = connected ? 2 : 0;
    return connected;
}

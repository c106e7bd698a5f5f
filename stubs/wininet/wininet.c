/* Stand-in for wininet.dll, a Windows library: InternetGetConnectedState, which BelmeLix's InternetAvailability
   declares. Connected when the kernel's route table (/proc/net/route) holds a route that is up on an interface other
   than loopback; the flags then say LAN (INTERNET_CONNECTION_LAN, 2). */
#include <stdio.h>
#include <string.h>

int InternetGetConnectedState(int *flags, int reserved) {
    char line[512], iface[64];
    unsigned destination, gateway, routeFlags;
    int connected = 0;
    FILE *routes = fopen("/proc/net/route", "r");
    if (routes) {
        while (fgets(line, sizeof line, routes))
            if (sscanf(line, "%63s %x %x %x", iface, &destination, &gateway, &routeFlags) == 4 && (routeFlags & 1) && strcmp(iface, "lo"))
                connected = 1;
        fclose(routes);
    }
    if (flags) *flags = connected ? 2 : 0;
    return connected;
}

/*
 * Plain stand-in for the two calls Valrefen.Utilities (ValrefenWeb.InternetIsConnected) makes into the
 * Windows Internet library wininet.dll, so that its web calls (help, posts, downloads) run on Linux and Mono.
 *
 * The machine counts as connected when a network interface other than loopback is up with an address
 * (getifaddrs). InternetGetConnectedState then answers TRUE and fills the flags, when asked for them, with
 * INTERNET_CONNECTION_LAN; InternetAttemptConnect answers ERROR_SUCCESS, else ERROR_INTERNET_CANNOT_CONNECT.
 *
 * Build with build.sh; the Mono dllmap file Valrefen.Utilities.dll.config points wininet.dll here.
 */
#include <ifaddrs.h>
#include <net/if.h>
#include <stddef.h>
#include <stdint.h>
#include <sys/socket.h>

#if defined(__i386__)
#define STDCALL __attribute__((stdcall))
#else
#define STDCALL
#endif

#define EXPORT __attribute__((visibility("default")))

enum { INTERNET_CONNECTION_LAN = 0x02, ERROR_SUCCESS = 0, ERROR_INTERNET_CANNOT_CONNECT = 12029 };

static int connected(void)
{
    struct ifaddrs *list, *each;
    int found = 0;
    if (getifaddrs(&list) != 0) return 0;
    for (each = list; each != NULL && !found; each = each->ifa_next)
        found = each->ifa_addr != NULL && (each->ifa_addr->sa_family == AF_INET || each->ifa_addr->sa_family == AF_INET6)
            && (each->ifa_flags & IFF_UP) && !(each->ifa_flags & IFF_LOOPBACK);
    freeifaddrs(list);
    return found;
}

EXPORT int32_t STDCALL InternetGetConnectedState(uint32_t *flags, uint32_t reserved)
{
    (void)reserved;
    int online = connected();
    if (flags != NULL) *flags = online ? INTERNET_CONNECTION_LAN : 0;
    return online;
}

EXPORT int32_t STDCALL InternetAttemptConnect(uint32_t reserved)
{
    (void)reserved;
    return connected() ? ERROR_SUCCESS : ERROR_INTERNET_CANNOT_CONNECT;
}

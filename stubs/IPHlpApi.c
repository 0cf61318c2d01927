/*
 * Stand-in for the Windows IP helper's GetIpAddrTable, the one IPHlpApi function that
 * NamingControlLibrary calls. It lists this machine's IPv4 addresses and masks (getifaddrs) in
 * the MIB_IPADDRTABLE layout: a 4-byte count, then one 24-byte row an address. Built as
 * libIPHlpApi.so beside the program, where Mono looks for it.
 */
#include <ifaddrs.h>
#include <net/if.h>
#include <netinet/in.h>
#include <string.h>
#include <sys/socket.h>

#define NO_ERROR 0
#define ERROR_INSUFFICIENT_BUFFER 122
#define ROW_SIZE 24

int GetIpAddrTable(unsigned char *table, unsigned int *size, int sort)
{
    struct ifaddrs *list, *item;
    unsigned int count = 0, needed, row = 0;
    (void)sort;

    if (getifaddrs(&list) != 0)
        return 1;
    for (item = list; item; item = item->ifa_next)
        if (item->ifa_addr && item->ifa_addr->sa_family == AF_INET)
            count++;

    needed = 4 + count * ROW_SIZE;
    if (table == NULL || *size < needed) {
        *size = needed;
        freeifaddrs(list);
        return ERROR_INSUFFICIENT_BUFFER;
    }

    memset(table, 0, needed);
    memcpy(table, &count, 4);
    for (item = list; item; item = item->ifa_next) {
        unsigned char *r;
        unsigned int index, one = 1, reassembly = 65535;
        unsigned short type = 1;
        if (!item->ifa_addr || item->ifa_addr->sa_family != AF_INET)
            continue;
        r = table + 4 + row++ * ROW_SIZE;
        index = if_nametoindex(item->ifa_name);
        /* Address and mask stay in network byte order, as the Windows table holds them. */
        memcpy(r, &((struct sockaddr_in *)item->ifa_addr)->sin_addr, 4);
        memcpy(r + 4, &index, 4);
        if (item->ifa_netmask)
            memcpy(r + 8, &((struct sockaddr_in *)item->ifa_netmask)->sin_addr, 4);
        memcpy(r + 12, &one, 4);
        memcpy(r + 16, &reassembly, 4);
        memcpy(r + 22, &type, 2);
    }
    freeifaddrs(list);
    *size = needed;
    return NO_ERROR;
}

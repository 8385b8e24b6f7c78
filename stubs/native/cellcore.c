/* Stand-in for the handheld's native CellCore.dll (connection manager): only the calls Route
   Management makes. This machine's network is always there, so every connection is established at
   once and reported as connected. Built by the build with gcc as libCellCore.so, which Mono's
   DllImport("CellCore.dll") finds beside the program. */
#include <stdint.h>
#include <string.h>

#define CONNMGR_STATUS_CONNECTED 0x10

int32_t ConnMgrMapURL(const char *url, uint8_t networkGuid[16], int32_t passZero)
{
    (void)url; (void)passZero;
    memset(networkGuid, 0, 16);
    return 0;
}

int32_t ConnMgrEstablishConnectionSync(const void *info, intptr_t *connection, uint32_t timeout,
                                       uint32_t *status)
{
    (void)info; (void)timeout;
    *connection = 1;
    *status = CONNMGR_STATUS_CONNECTED;
    return 0;
}

int32_t ConnMgrReleaseConnection(intptr_t connection, int32_t cache)
{
    (void)connection; (void)cache;
    return 0;
}

/* Stand-in for the handheld's native CellCore.dll (connection manager): only the calls Route
   Management makes. This machine's network is always there, so a connection is established at
   once and reported as connected. Built by the build with gcc as libCellCore.so, which Mono's
   DllImport("CellCore.dll") finds beside the program. */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

#define S_OK 0
#define E_INVALIDARG ((int32_t)0x80070057)
#define E_OUTOFMEMORY ((int32_t)0x8007000E)
#define CONNMGR_STATUS_CONNECTED 0x10

typedef struct { uint8_t bytes[16]; } GUID;

typedef struct {
    uint32_t cbSize, dwParams, dwFlags, dwPriority;
    int32_t bExclusive, bDisabled;
    GUID guidDestNet;
    void *hWnd;
    uint32_t uMsg;
    int32_t lParam;
    uint32_t ulMaxCost, ulMinRcvBw, ulMaxConnLatency;
} CONNMGR_CONNECTIONINFO;

typedef struct { GUID network; uint32_t status; } CONNECTION;

/* The destination network of a URL: a GUID made from the URL's host (FNV-1a). */
int32_t ConnMgrMapURL(const char *url, GUID *networkGuid, int32_t passZero)
{
    const char *host, *end;
    uint64_t h = 1469598103934665603ULL;
    int i;
    (void)passZero;
    if (url == NULL || networkGuid == NULL)
        return E_INVALIDARG;
    host = strstr(url, "://");
    host = host ? host + 3 : url;
    end = host + strcspn(host, "/:");
    for (i = 0; i < 16; i++) {
        const char *p;
        for (p = host; p < end; p++)
            h = (h ^ (uint8_t)*p) * 1099511628211ULL;
        h = (h ^ (uint8_t)i) * 1099511628211ULL;
        networkGuid->bytes[i] = (uint8_t)(h >> 56);
    }
    return S_OK;
}

int32_t ConnMgrEstablishConnectionSync(const CONNMGR_CONNECTIONINFO *info, void **connection,
                                       uint32_t timeout, uint32_t *status)
{
    CONNECTION *c;
    (void)timeout;
    if (info == NULL || connection == NULL || status == NULL)
        return E_INVALIDARG;
    c = malloc(sizeof *c);
    if (c == NULL)
        return E_OUTOFMEMORY;
    c->network = info->guidDestNet;
    c->status = CONNMGR_STATUS_CONNECTED;
    *connection = c;
    *status = c->status;
    return S_OK;
}

int32_t ConnMgrReleaseConnection(void *connection, int32_t cache)
{
    (void)cache;
    if (connection == NULL)
        return E_INVALIDARG;
    free(connection);
    return S_OK;
}

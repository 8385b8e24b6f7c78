/* Stand-in for the handheld's native CoreDll.dll (power manager): only PowerPolicyNotify, which
   Route Management calls to hold the device in unattended mode while it synchronizes. Built by the
   build with gcc as libCoreDll.so, which Mono's DllImport("CoreDll.dll") finds beside the program. */
#include <stdint.h>

#define PPN_UNATTENDEDMODE 3

static int unattended; /* how many callers hold unattended mode */

int32_t PowerPolicyNotify(int32_t dwMessage, int32_t onOrOff)
{
    if (dwMessage != PPN_UNATTENDEDMODE)
        return 0;
    if (onOrOff)
        unattended++;
    else if (unattended > 0)
        unattended--;
    return 1;
}

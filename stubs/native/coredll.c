/* Stand-in for the handheld's native CoreDll.dll (power manager): only PowerPolicyNotify, which
   Route Management calls to hold the device in unattended mode while it synchronizes; there is no
   power management here, so it only answers that it succeeded. Built by the build with gcc as
   libCoreDll.so, which Mono's DllImport("CoreDll.dll") finds beside the program. */
#include <stdint.h>

int32_t PowerPolicyNotify(int32_t dwMessage, int32_t onOrOff)
{
    (void)dwMessage; (void)onOrOff;
    return 1;
}

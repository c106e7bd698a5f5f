/*
 * Reports whether Windows considers the machine connected, by calling the wininet function through
 * P/Invoke.
 */
using System.Runtime.InteropServices;

namespace BelmeLix
{
    public abstract class InternetAvailability
    {
        [DllImport("wininet.dll")]
        private static extern bool InternetGetConnectedState(out int description, int reservedValue);

        public static bool IsInternetAvailable()
        {
            // The connection flags are discarded; only the call's Boolean result is returned.
            return InternetGetConnectedState(out _, 0);
        }
    }
}

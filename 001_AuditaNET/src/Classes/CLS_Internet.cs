/*
 * Reports whether Windows considers the machine connected, by calling the WinINet
 * InternetGetConnectedState function through P/Invoke.
 */
using System;
using System.Runtime.InteropServices;


namespace AuditaNET.Classes
{
    public class CLS_Internet
    {
        [DllImport("wininet.dll")]
        private static extern bool InternetGetConnectedState(ref int description, int reservedValue);

        public static bool isConnectedtoInternet()
        {
            // The connection flags written into desc are discarded; only the boolean result is
            // returned.
            int desc = 0;
            Boolean isNetAvailable = InternetGetConnectedState(ref desc, 0);
            return isNetAvailable ? true : false;
        }
    }
}

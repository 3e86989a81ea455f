using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace AgilityTransversal.Windows
{
    /// <summary>
    /// Checks Windows credentials through LogonUser.
    /// </summary>
    public static class Auth
    {
        private const int Logon32LogonInteractive = 2;
        private const int Logon32ProviderDefault = 0;
        private const int ErrorLogonFailure = 1326;

        [DllImport("advapi32.dll", SetLastError = true, CharSet = CharSet.Unicode)]
        private static extern bool LogonUser(string user, string domain, string password, int logonType, int logonProvider, out IntPtr token);

        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern bool CloseHandle(IntPtr handle);

        /// <summary>
        /// True when the user signs in; false for a wrong user or password; other refusals throw a Win32Exception.
        /// </summary>
        public static bool LoginUser(string user, string password, string domain)
        {
            if (!LogonUser(user, domain, password, Logon32LogonInteractive, Logon32ProviderDefault, out var token))
            {
                var error = Marshal.GetLastWin32Error();
                if (error == ErrorLogonFailure) return false;
                throw new Win32Exception(error);
            }

            CloseHandle(token);
            return true;
        }
    }
}

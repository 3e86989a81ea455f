using Microsoft.Win32;

namespace AgilityScheduleLogin.AutoLogin
{
    /// <summary>
    /// Writes the Windows autologon values (Winlogon) for the next start and the Run entry that starts
    /// Menu_Agility after it, and takes them back once the scheduled login is done.
    /// </summary>
    public static class RegistryEditor
    {
        private const string WinlogonKey = @"SOFTWARE\Microsoft\Windows NT\CurrentVersion\Winlogon";
        private const string RunKey = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Run";
        private const string MenuAgilityEntry = "Menu_Agility";

        public static void AddRegistryLogin(string username, string domain, string password)
        {
            using (var key = Registry.LocalMachine.CreateSubKey(WinlogonKey))
            {
                key.SetValue("AutoAdminLogon", "1");
                key.SetValue("DefaultUserName", username);
                key.SetValue("DefaultDomainName", domain);
                key.SetValue("DefaultPassword", password);
            }
        }

        public static void ClearRegistryLogin()
        {
            using (var key = Registry.LocalMachine.CreateSubKey(WinlogonKey))
            {
                key.SetValue("AutoAdminLogon", "0");
                key.DeleteValue("DefaultPassword", false);
            }
        }

        public static void AddMenuAgilityStartup(string exePath)
        {
            using (var key = Registry.LocalMachine.CreateSubKey(RunKey))
            {
                key.SetValue(MenuAgilityEntry, $"\"{exePath}\"");
            }
        }

        public static void RemoveMenuAgilityStartup()
        {
            using (var key = Registry.LocalMachine.CreateSubKey(RunKey))
            {
                key.DeleteValue(MenuAgilityEntry, false);
            }
        }
    }
}

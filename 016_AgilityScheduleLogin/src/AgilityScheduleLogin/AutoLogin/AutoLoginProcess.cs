/*
 * Prepares an unattended login for a named automation and then forces a restart. The string
 * overload decrypts each line of login.agt and picks the first line whose last ';' field equals
 * the automation name. The first three fields of that line are user, domain and password. It
 * writes an encrypted START_AUTO record to the last-action file and queues the automation in the
 * startup file. It then calls the credential overload, which stores the login, adds the
 * Menu_Agility startup shortcut if it is absent, and restarts the machine.
 */
using System;
using System.IO;
using System.Linq;
using AgilityLog;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;

namespace AgilityScheduleLogin.AutoLogin
{
    public static class AutoLoginProcess
    {
        private static readonly string CurrentLocation;
        private static readonly string LoginInfoLocation;

        static AutoLoginProcess()
        {
            CurrentLocation = AppDomain.CurrentDomain.BaseDirectory;
            LoginInfoLocation = CurrentLocation + "login.agt";
        }


        public static void ExecuteLogin(string automationName, string lastActionLocation)
        {
            var infoList = File.ReadAllLines(LoginInfoLocation).Select(line => LoginEncryption.Decrypt(line));

            // Example: the decrypted line "user;DOM;pw;Nightly" matches automationName "Nightly".
            // If no line matches, FirstOrDefault gives null and the next check throws.
            var loginInfo = infoList.FirstOrDefault(x => x.Split(';').Last() == automationName);

            if (string.IsNullOrEmpty(loginInfo)) throw new Exception("Automation hasn't AutoLogin Info");

            var credentials = loginInfo.Split(';');

            var username = credentials[0];
            var domain = credentials[1];
            var password = credentials[2];


            // The third field records whether the shortcut existed before this run. On the next
            // start, MainWindow removes the shortcut only when this is False, so a pre-existing
            // shortcut is kept.
            File.WriteAllText(lastActionLocation, InternalEncryption.Encrypt(
                $"START_AUTO;{automationName};{File.Exists(@"C:\ProgramData\Microsoft\Windows\Start Menu\Programs\Startup\Menu_Agility.lnk")}"));

            Schedule.MenuAgilityConnection.AddAutomationStartup(automationName);
            ExecuteLogin(username, domain, password);
        }

        public static void ExecuteLogin(string username, string domain, string password)
        {
            RegistryEditor.AddRegistryLogin(username, domain, password);

            if (!File.Exists(@"C:\ProgramData\Microsoft\Windows\Start Menu\Programs\Startup\Menu_Agility.lnk"))
            {
                Log.LogEvent(nameof(ExecuteLogin), "AddMenuAgilityStartup", "Adding shortcut to Startup");
                RegistryEditor.AddMenuAgilityStartup(CurrentLocation + "Menu_Agility.exe");
            }

            // The restart is forced and immediate, so anything written later in this process may
            // not happen.
            RestartComputer();
        }

        private static void RestartComputer()
        {
            var psi = new System.Diagnostics.ProcessStartInfo
            {
                WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden,
                CreateNoWindow = true,
                UseShellExecute = false,
                FileName = "cmd.exe",
                Arguments = "/C shutdown -f -r -t 0"
            };
            Log.LogEvent("Execute Login", "Restarting Computer", "Sending Cmd Command");

            System.Diagnostics.Process.Start(psi);
        }
    }
}

/*
 * Decides whether an automation may run and whether the product is installed. CheckLicensing
 * requires a process named AgilityServer, then asks over a named pipe, then over DDE, then from
 * today's cached machine settings, moving on only when the current source throws; a source that
 * answers decides the result. AgilityIsInstalled reads the install path from the registry and
 * compares it with the folder above the running executable's Scripts folder.
 */
using System;
using System.Diagnostics;
using System.Text;
using System.Threading.Tasks;
using System.Windows;
using AgilityFramework.PipeManager;
using AgilityFramework.Utility;
using AgilityLog;
using FuntionsPipeInterface;
using Microsoft.Win32;
using NDde.Client;
using PipeMethodCalls;
using PipeMethodCalls.NetJson;

namespace AgilityFramework {
    public static class GlobalValidations {
        public static bool CheckLicensing(Window windowOwner, string automationName = "") {
            // A blank name falls back to the current process name, which the pipe query and log
            // entries then use.
            if (string.IsNullOrWhiteSpace(automationName)) automationName = Process.GetCurrentProcess().ProcessName;

            try {
                var agilityProcess = Process.GetProcessesByName("AgilityServer");
                if (agilityProcess.Length > 0) {
                    try {
                        var licensing = false;
                        var existAutomationInFiles = false;
                        async Task Licensing() {
                            var pipeClient =
                                new PipeClient<IFunctionPipeServer>(new NetJsonPipeSerializer(),
                                    PipeServerName.ServerMenuAgility + ".MessageServer");
                            // Waits up to 10000 ms for the pipe server; failing to connect throws
                            // and sends control to the DDE attempt.
                            await pipeClient.ConnectAsync(10000);

                            licensing = await pipeClient.InvokeAsync(t =>
                                t.GetLicense());
                            existAutomationInFiles = await pipeClient.InvokeAsync(t => t.GetAutoExist(automationName));

                            pipeClient.Dispose();
                            await pipeClient.WaitForRemotePipeCloseAsync();

                            await Task.Delay(100);
                        }

                        // Running the async check on the thread pool and blocking on it avoids a
                        // deadlock when called from the WPF UI thread; GetResult rethrows the
                        // original exception for the catch below.
                        Task.Run(Licensing).ConfigureAwait(false).GetAwaiter().GetResult();

                        // Both answers must be true; if the pipe answers but either is false, the
                        // message box shows and false returns without trying DDE.
                        if (licensing && existAutomationInFiles) {
                            Log.LogEvent(automationName + "~Initialized", "MainMenu", automationName + " Initialized",
                                Log.LogSeverity.Information);

                            return true;
                        }

                        MessageBox.Show(windowOwner, "It was not possible to connect to Agility Server. " +
                                                     automationName,
                            "Agility", MessageBoxButton.OK, MessageBoxImage.Error);

                        return false;
                    }
                    catch (Exception e) {
                        Log.LogEvent("IPC", "Client", "Not Possible To connect to Agility Server " + e.Message,
                            Log.LogSeverity.Information);
                        Log.LogEvent("IPC", "Client", e, Log.LogSeverity.Error);
                    }

                    try {
                        using (var ndeClient = new DdeClient("Agility", "Feature")) {
                            ndeClient.Connect();
                            // Requests item Feature in format 13 with a 10000 ms timeout, decodes
                            // the bytes as UTF-16 and strips newlines before comparing.
                            var featureData = Encoding.Unicode.GetString(ndeClient.Request("Feature", 13, 10000))
                                .Replace("\n", string.Empty);

                            const string licensingFound = "LICENSING";
                            // Case-insensitive, so "licensing" also matches; any other reply
                            // returns false without reaching the cached check.
                            var licensingFind = featureData.ToLower().Equals(licensingFound.ToLower());
                            if (licensingFind) {
                                Log.LogEvent(automationName + "~Initialized", "MainMenu",
                                    automationName + " Initialized",
                                    Log.LogSeverity.Information);
                                return true;
                            }
                        }

                        return false;
                    }
                    catch (Exception e) {
                        Log.LogEvent("IPC", "Client", "Not Possible To connect to NDesc: " + e.Message,
                            Log.LogSeverity.Information);
                        Log.LogEvent("IPC", "Client", e, Log.LogSeverity.Error);
                    }

                    var installedAutomation = false;
                    // Reached only when DDE throws: the cached automation list counts only if it
                    // was saved today, so yesterday's save gives false.
                    if (ConstantsUtility.MenuDataManagement.AgilityConfiguration.MachineSettings.LastSavedDay.Date ==
                        DateTime.Now.Date)
                        installedAutomation =
                            ConstantsUtility.MenuDataManagement.AgilityConfiguration.MachineSettings
                                .GetAutomation(automationName, 0) != null;

                    return installedAutomation;
                }

                MessageBox.Show(windowOwner, "Agility server is not running." + automationName,
                    "Agility", MessageBoxButton.OK, MessageBoxImage.Error);
            }
            catch (Exception e) {
                // Errors outside the inner attempts, such as from the process lookup or the cached
                // settings, end here with a message box and false.
                MessageBox.Show(windowOwner, "It was not possible to connect to Agility Server. " + automationName,
                    "Agility", MessageBoxButton.OK, MessageBoxImage.Error);
                Log.LogEvent("Global.cs", "Globals.CheckLicensing", e, Log.LogSeverity.Error);
            }

            return false;
        }

        public static bool AgilityIsInstalled(out AgilityInstallationStatus installationStatus,
            out string installationPath) {
            installationPath = string.Empty;
            installationStatus = AgilityInstallationStatus.NotInstalled;

            try {
                var key = Registry.LocalMachine.OpenSubKey(@"Software\Agility");

                if (key == null) return false;

                installationPath = key.GetValue("InstallationPath").ToString();

                var processFilePath = Process.GetCurrentProcess().MainModule.FileName;
                // Keeps the path up to the backslash before the last Scripts folder: for
                // C:\App\Scripts\x.exe, LastIndexOf gives 6 and the length taken is 7, giving
                // C:\App\; with no Scripts folder the result is empty.
                processFilePath = processFilePath.Substring(0,
                    processFilePath.LastIndexOf(@"\Scripts\", StringComparison.CurrentCulture) + 1);

                // The registry path must end with a backslash to match; case is ignored.
                installationStatus = installationPath.Equals(processFilePath, StringComparison.CurrentCultureIgnoreCase)
                    ? AgilityInstallationStatus.InstalledRunning
                    : AgilityInstallationStatus.InstalledNotRunning;

                return true;
            }
            catch (Exception e) {
                Log.StaticError("Global.cs", "Globals.AgilityIsInstalled", e.Message);

                // Any exception after the key opens, including a missing InstallationPath value
                // making ToString throw, is logged and reported as installed and running, with
                // true.
                installationStatus = AgilityInstallationStatus.InstalledRunning;
                return true;
            }
        }

        public enum AgilityInstallationStatus {
            NotInstalled,
            InstalledNotRunning,
            InstalledRunning
        }
    }
}

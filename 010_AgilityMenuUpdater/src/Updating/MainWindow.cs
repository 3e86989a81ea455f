/*
 * Runs a one-shot updater as soon as the window is built: command-line arguments name a host, an
 * update path, a target folder or executable, an argument to pass on and a process name. RunUpdate
 * kills matching processes, downloads a zip over HTTPS through a proxy chosen by GetProxy,
 * extracts it under the target folder and starts the target executable. The work runs on a
 * thread-pool task, and every status line is routed through Log onto the UI thread. The arguments
 * field is filled by RunUpdate before ExtractUpdate reads it, so that order must hold.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;
using System.Threading.Tasks;
using System.Windows;
using Microsoft.Win32;
using AgilityMenuUpdater.Properties;
namespace Updating
{

    public sealed partial class MainWindow : Window
    {
        [Serializable]
        private sealed partial class PredicateCache
        {
            /// <summary>
            /// Filled on first use with a delegate bound to Instance.IsTargetProcess and reused on
            /// later runs.
            /// </summary>
            public static Func<Process, bool> CachedPredicate;

            public static readonly PredicateCache Instance = new PredicateCache();
        }

        /// <summary>
        /// Captured once at construction with a trailing backslash, so later string concatenations
        /// such as "src.zip" form valid paths.
        /// </summary>
        private string workingDirectory = System.Environment.CurrentDirectory + "\\";

        private string[] arguments;

        private string proxyAddress;

        public MainWindow()
        {
            this.InitializeComponent();
            // For a multicast validation delegate, the result of the last handler counts, so this
            // appended handler accepts a certificate only when there are no SSL policy errors.
            ServicePointManager.ServerCertificateValidationCallback = (RemoteCertificateValidationCallback)Delegate.Combine(ServicePointManager.ServerCertificateValidationCallback, new RemoteCertificateValidationCallback(delegate (object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors sslPolicyErrors)
            {
                return sslPolicyErrors == SslPolicyErrors.None;
            }));
            // Starting the update on a pool thread lets the constructor return and the window
            // render while work proceeds.
            Task.Run(() => this.StartAsync());
        }

        private void Log(string message)
        {
            // Log is called from background threads, so the append is queued to the UI dispatcher
            // without blocking the caller.
            this.Dispatcher.BeginInvoke(new Action(delegate ()
            {
                this.LogBox.AppendText(message + System.Environment.NewLine);
            }), System.Array.Empty<object>());
        }

        private Task RunInBackground()
        {
            return Task.Run(() => {
                this.RunUpdate();
            });
        }

        private void DownloadUpdate(string url)
        {
            ServicePointManager.Expect100Continue = true;
            ServicePointManager.DefaultConnectionLimit = 9999;
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 | SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
            WebClient webClient = new WebClient();
            // A null from GetProxy becomes an empty WebProxy with no address.
            webClient.Proxy = this.GetProxy() ?? new WebProxy();

            if (!System.IO.Directory.Exists("src"))
            {
                System.IO.Directory.CreateDirectory("src");
            }
            // The zip always lands in workingDirectory as src.zip, the path ExtractUpdate opens
            // and RunUpdate deletes.
            webClient.DownloadFile(new System.Uri(url), System.IO.Path.Combine(this.workingDirectory, "src.zip"));
        }

        private void ExtractUpdate()
        {
            ZipArchive zipArchive = ZipFile.OpenRead(this.workingDirectory + "src.zip");
            try
            {
                foreach (ZipArchiveEntry zipArchiveEntry in zipArchive.Entries)
                {
                    try
                    {
                        this.Log("Extracting " + System.IO.Path.Combine(this.arguments[3], zipArchiveEntry.FullName));
                        string entryPath = ResolveEntryPath(this.arguments[3], zipArchiveEntry.FullName);
                        System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(entryPath));
                        // Directory entries have an empty Name; their folder is created on the
                        // line above and nothing is extracted.
                        if (!string.IsNullOrEmpty(zipArchiveEntry.Name))
                        {
                            zipArchiveEntry.ExtractToFile(entryPath, true);
                        }
                    }
                    catch (System.Exception ex)
                    {
                        this.Log("Error Extracting src.zip: " + ex.Message);
                        // Rethrowing stops at the first failing entry and reaches RunUpdate's
                        // catch, so the zip is not deleted and nothing is started.
                        throw;
                    }
                }
            }
            finally
            {
                if (zipArchive != null)
                {
                    zipArchive.Dispose();
                }
            }
        }

        private static string ResolveEntryPath(string baseFolder, string entryName)
        {
            string basePath = System.IO.Path.GetFullPath(string.IsNullOrEmpty(baseFolder) ? "." : baseFolder);
            // The trailing separator keeps a sibling folder from passing the prefix test, e.g.
            // base "C:\app" must not accept "C:\app2\x".
            if (!basePath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
            {
                basePath += System.IO.Path.DirectorySeparatorChar;
            }
            string fullPath = System.IO.Path.GetFullPath(System.IO.Path.Combine(basePath, entryName));
            // GetFullPath collapses "..", so base "C:\app\" with entry "..\x.dll" resolves to
            // "C:\x.dll", fails this test and throws.
            if (!fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase))
            {
                throw new IOException("Entry is outside the target folder: " + entryName);
            }
            return fullPath;
        }

        private WebProxy GetProxy()
        {
            string modemLine = System.Configuration.ConfigurationManager.AppSettings["DefaultModemLine"];
            // A "dial" modem line returns null, so the download goes without a proxy address.
            if (!string.IsNullOrEmpty(modemLine) && modemLine.ToLower() == "dial")
            {
                return null;
            }
            // An explicit proxy in application settings wins over the registry and is stored in
            // proxyAddress.
            if (System.Configuration.ConfigurationManager.AppSettings["UpdateServerProxy"] != null && !string.IsNullOrEmpty(System.Configuration.ConfigurationManager.AppSettings["UpdateServerProxy"]))
            {
                proxyAddress = System.Configuration.ConfigurationManager.AppSettings["UpdateServerProxy"];
                return new WebProxy(this.proxyAddress)
                {
                    UseDefaultCredentials = true
                };
            }
            // The registry proxy is used only when machine-wide settings apply, i.e.
            // ProxySettingsPerUser reads "0" or is absent and defaults to 0.
            if (Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Internet Settings", "ProxySettingsPerUser", 0)?.ToString() != "0")
            {
                return null;
            }
            string proxyServer = Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Internet Settings", "UpdateServerProxy", string.Empty).ToString();
            if (string.IsNullOrEmpty(proxyServer))
            {
                return null;
            }
            this.proxyAddress = proxyServer;
            return new WebProxy(proxyServer)
            {
                UseDefaultCredentials = true
            };
        }

        private void RunUpdate()
        {
            this.Log("Preparing Environment...");
            try
            {
                this.arguments = Environment.GetCommandLineArgs();
                // Element 0 is the executable path, so at least six elements are needed to reach
                // arguments[5]; with fewer, every step is skipped and the window still closes.
                if (this.arguments.Length > 5)
                {
                    // arguments[3] is used both as the extraction base folder and as the program
                    // started at the end.
                    this.arguments[3] = this.arguments[3].Replace("ReplyAppMenuLevel.exe", "MC_MAINT_OBJECT.exe");
                    this.Log("Process ID: " + this.arguments[1]);
                    this.Log("Parameters: " + this.arguments[1] + " '" + this.arguments[2] + "' '" + this.arguments[3] + "' '" + this.arguments[4] + "' '" + this.arguments[5]);
                    this.Log("Killing Processes");
                    foreach (Process process in Process.GetProcessesByName(this.arguments[5]).Where(PredicateCache.CachedPredicate ?? (PredicateCache.CachedPredicate = new Func<Process, bool>(PredicateCache.Instance.IsTargetProcess))))
                    {
                        this.Log(string.Format("Killing {0} PID:{1}", process.ProcessName, process.Id));
                        process.Kill();
                    }
                    this.Log("Downloading Updates");
                    this.DownloadUpdate(string.Format("https://{0}/agility/public/app/updates/agilitymenu/{1}", this.arguments[1], this.arguments[2]));
                    this.Log("Extracting Updates");
                    this.ExtractUpdate();
                    this.Log("Cleaning Up");
                    System.IO.File.Delete(this.workingDirectory + "src.zip");
                    this.Log("Starting ");
                    Process.Start(this.arguments[3], string.Format("-update={0}", this.arguments[4]));
                }
                this.Log("Success!?");
                // Closing only happens on this path; after an exception the window stays open
                // showing the logged error.
                this.Dispatcher.BeginInvoke(new Action(delegate ()
                {
                    this.Close();
                }), System.Array.Empty<object>());
            }
            catch (System.Exception ex)
            {
                this.Log("Error! " + ex.Message);
                this.Log(ex.ToString());
            }
        }

        private async Task StartAsync()
        {
            // Awaiting here only forwards completion of the background task; RunUpdate catches its
            // own exceptions, so none reach this await.
            await this.RunInBackground();
        }
    }
}

/*
 * Updates an installed application from a server and then relaunches it. On window creation a
 * background task reads the command-line arguments, kills other processes with the given name,
 * downloads a zip package into a temporary folder, extracts each entry into the install folder,
 * deletes the temporary folder and starts the target executable. Log marshals each message onto
 * the UI thread, so the background work can append to the text box. The download picks a proxy
 * from the app settings or from the current user's Internet Settings in the registry. Any
 * exception is logged and leaves the window open, because Close is queued only after the whole try
 * body succeeds.
 */
using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using System.Threading.Tasks;
using System.Windows;
using Microsoft.Win32;

namespace AgilityMenuUpdater
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        /// <summary>
        /// {0} is the server base from arguments[1] and {1} a path segment from arguments[2]; for
        /// example "srv" and "abc" give "srv/upload/menu/abc/Menu_Agility.zip".
        /// </summary>
        private const string updateAddress = "{0}/upload/menu/{1}/Menu_Agility.zip";
        private string baseFolder = Environment.CurrentDirectory + "//tmp";
        string ProxyUrl;
        string[] arguments;

        public MainWindow()
        {
            InitializeComponent();
            // The handler is registered process-wide before any download, so every HTTPS request
            // accepts a server certificate only when there are no policy errors.
            ServicePointManager.ServerCertificateValidationCallback += IsCertificateValid;
            // The task is not awaited; Update catches and logs its own exceptions.
            Task.Run(async () => { await Update(); });
        }

        private static bool IsCertificateValid(object sender, System.Security.Cryptography.X509Certificates.X509Certificate certificate, System.Security.Cryptography.X509Certificates.X509Chain chain, System.Net.Security.SslPolicyErrors policyErrors) => policyErrors == System.Net.Security.SslPolicyErrors.None;

        private Task Update()
        {
            return Task.Run(() =>
            {
                Log("Proceso de Actualización Iniciado...");
                try
                {
                    arguments = Environment.GetCommandLineArgs();
                    // The guard requires six entries, index 0 being the executable: 1 is the
                    // server base, 2 the path segment, 3 the install folder, 4 the executable to
                    // relaunch and 5 the process name to kill. With fewer entries nothing is
                    // updated and the window just closes.
                    if (arguments.Length > 5)
                    {
                        // "&&&" encodes spaces in the install folder, so "C:\Program&&&Files"
                        // becomes "C:\Program Files".
                        arguments[3] = arguments[3].Replace("&&&", " ");
                        Log("=> Conectado a " + arguments[1]);
                        Log("Arguments: " + arguments[1] + " " + arguments[2] + " " + arguments[3] + " " + arguments[4] + " " + arguments[5]);
                        Log("Cerrando instancias de Menu_Agility...");
                        var processes = Process.GetProcessesByName(arguments[5]);
                        // The filter excludes this updater's own process in case its name matches
                        // arguments[5].
                        foreach (Process process in processes.Where(t => t.Id != Process.GetCurrentProcess().Id))
                        {
                            Log($"=> Cerrando {process.ProcessName} (PID: {process.Id})");
                            process.Kill();
                        }
                        Log("Descargando paquete de actualización...");
                        var fullAddress = string.Format(updateAddress, arguments[1], arguments[2]);
                        DownloadFile(fullAddress);
                        Log("Aplicando Actualización...");
                        this.ProcessUpdate();
                        Log("Terminando Actualización...");
                        // This runs only after extraction finishes, and it removes the temporary
                        // folder together with the downloaded zip.
                        Directory.Delete(baseFolder, true);
                        Log("Actualización Terminada, Lanzando AgilityMenu...");

                        Process.Start($"{arguments[3]}//{arguments[4]}");
                    }
                    Log("Cerrando...");
                    this.Dispatcher.BeginInvoke(new Action(() =>
                    {
                        this.Close();
                    }));
                }
                catch (Exception e)
                {
                    #region Log

                    Log("An exception occurred: " + e.Message);
                    Log(e.ToString());

                    #endregion
                }
            });
        }
        private void Log(string data)
        {
            // BeginInvoke queues the append on the UI thread, so messages appear in call order
            // without blocking the worker.
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                txtLog.Text += data + Environment.NewLine;
                this.txtLog.ScrollToEnd();
            }));
        }

        private void DownloadFile(string url)
        {
            ServicePointManager.Expect100Continue = true;
            ServicePointManager.DefaultConnectionLimit = 9999;
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 | SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
            using (var client = new WebClient())
            {
                // A null result falls back to a WebProxy with no address, so requests go out
                // directly.
                client.Proxy = GetProxyConfiguration() ?? new WebProxy();
                // The folder must exist before the download, because WebClient does not create the
                // target directory.
                if (!Directory.Exists("tmp"))
                {
                    Directory.CreateDirectory("tmp");
                }
                client.DownloadFile(new Uri(url), Path.Combine(this.baseFolder, "Menu_Agility.zip"));
            }
        }

        private void ProcessUpdate()
        {
            using (ZipArchive archive = ZipFile.OpenRead(this.baseFolder + "//Menu_Agility.zip"))
            {
                foreach (ZipArchiveEntry entry in archive.Entries)
                {
                    try
                    {
                        Log("=> Extrayendo " + Path.Combine(arguments[3], entry.FullName));
                        string path = GetExtractionPath(arguments[3], entry.FullName);
                        Directory.CreateDirectory(Path.GetDirectoryName(path));
                        // Entries with an empty Name are directory entries, so only their folder
                        // is created above.
                        if (!string.IsNullOrEmpty(entry.Name))
                            entry.ExtractToFile(path, true);
                    }
                    catch (Exception e)
                    {
                        Log("Error: " + e.Message);
                        // Rethrowing aborts the whole update, and the outer handler logs it. Files
                        // extracted before the failure stay in place.
                        throw;
                    }
                }
            }
        }

        /// <summary>
        /// Appending the separator stops a sibling folder from passing the prefix check: with root
        /// "C:\App\", an entry "..\AppX\f" resolves to "C:\AppX\f", which fails and throws.
        /// </summary>
        private static string GetExtractionPath(string targetFolder, string entryName)
        {
            string root = Path.GetFullPath(targetFolder);
            if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()))
                root += Path.DirectorySeparatorChar;
            string fullPath = Path.GetFullPath(Path.Combine(root, entryName));
            if (!fullPath.StartsWith(root, StringComparison.OrdinalIgnoreCase))
                throw new IOException("La entrada " + entryName + " está fuera de la carpeta de instalación.");
            return fullPath;
        }

        /// <summary>
        /// The checks run in order. UseProxy "false" (any case) disables the proxy; otherwise a
        /// non-empty ProxyServer setting wins; otherwise the registry value ProxyEnable must be "1"
        /// and ProxyServer must be non-empty. Any proxy that is used authenticates with the
        /// logged-on user's default credentials.
        /// </summary>
        private WebProxy GetProxyConfiguration()
        {
            string useProxyConfig = ConfigurationManager.AppSettings["UseProxy"];
            if (!string.IsNullOrEmpty(useProxyConfig) && useProxyConfig.ToLower() == "false")
                return null;
            if ((ConfigurationManager.AppSettings["ProxyServer"] != null) && (!string.IsNullOrEmpty(ConfigurationManager.AppSettings["ProxyServer"])))
            {
                ProxyUrl = ConfigurationManager.AppSettings["ProxyServer"];
                return new WebProxy(ProxyUrl) { UseDefaultCredentials = true };
            }
            string isProxyEnabled = Registry.GetValue("HKEY_CURRENT_USER\\Software\\Microsoft\\Windows\\CurrentVersion\\Internet Settings", "ProxyEnable", 0)?.ToString();
            if (isProxyEnabled != "1")
                return null;
            string proxyServer = Registry.GetValue(@"HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Internet Settings", "ProxyServer", "")?.ToString();
            if (string.IsNullOrEmpty(proxyServer))
                return null;
            ProxyUrl = proxyServer;
            return new WebProxy(proxyServer) { UseDefaultCredentials = true };
        }
    }
}

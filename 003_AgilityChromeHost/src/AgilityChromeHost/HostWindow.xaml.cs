/*
 * Runs a hidden window that relays requests between a local named pipe and a browser extension
 * over native messaging. At start-up it ends other copies of the program in the same session,
 * opens a timestamped log file and starts the pipe server. When the browser passes arguments, it
 * also creates the native messaging host, which registers a manifest and/or listens for messages.
 * Each pipe request is wrapped with context from the last unsolicited extension message and sent
 * to the extension; ShowMessage completes the shared ResponseSource when the reply arrives, and
 * the reply, or "Timeout" after 60 seconds, goes back over the pipe. Extension messages that
 * arrive while no request is pending become the new context and are forwarded to the pipe as they
 * are.
 */
using AgilityChromeMessaging;
using AgilityFramework.Utility;
using AgilityLog;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media.Animation;

namespace AgilityChromeHost
{
    /// <summary>
    /// Interaction logic for HostWindow.xaml
    /// </summary>
    public sealed partial class HostWindow : Window
    {
        #region Private Variables
        private ILog _log;
        private NativeMessaging.Host _nmh;
        private PipeServer _pipeHandler;
        private HostWindow _mainWindow;
        /// <summary>
        /// Last unsolicited extension message; it supplies CommandLineArgs, Browser and
        /// OriginalRequest to every later pipe request and stays null until the first such message
        /// arrives.
        /// </summary>
        private JObject nmhRequestMessage;
        /// <summary>
        /// Pending-reply slot shared by the pipe callback's background task and ShowMessage on the
        /// UI thread.
        /// </summary>
        public TaskCompletionSource<string> ResponseSource;
        /// <summary>
        /// Milliseconds to wait for an extension reply: 60000 ms is 60 seconds before the request
        /// is cancelled and "Timeout" is sent.
        /// </summary>
        private int _taskResposneTimeOut = 60000;
        #endregion

        #region Constructor

        public HostWindow()
        {
            InitializeComponent();
            this.Visibility = Visibility.Hidden;

            // Runs before the pipe server is created, so earlier copies in this session are gone
            // before this one opens the same pipe name.
            ShutDownExistingInstancesExceptMyself(); // Shut down any existing running instances of NMH

            _mainWindow = this;


            string[] commandLineArgs = Environment.GetCommandLineArgs();

            // The folder must exist before LogFile is pointed at a file inside it.
            string logFolderFullPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\BELRETEC\Logs\AgilityChromeMessaging\";
            if (!Directory.Exists(logFolderFullPath))
            {
                Directory.CreateDirectory(logFolderFullPath);
            }
            _log = new Log(Log.AgilityApplication.System);

            // The file name holds the day, abbreviated month, two-digit year and 24-hour time to
            // the second.
            _log.LogFile(logFolderFullPath +
                String.Format("log_{0:ddMMMyy_HHmmss}.log", DateTime.Now));
            _log.LogStart();

            HandleNMHCommandLineArgs();

            // Handle extension passed command line arguments if any
            if (commandLineArgs.Length > 1)
            {
                HandleExtensionCommandLineArgs(commandLineArgs);
            }
        }

        private void HandleNMHCommandLineArgs()
        {
            StartPipeServer();
        }
        private void StartPipeServer()
        {
            _pipeHandler = new PipeServer(ConstantsUtility.PipeServerName, _log);
            _pipeHandler.AddHandler(PipeServerCallback);
        }

        /// <summary>
        /// Called by the pipe server with each request string, then answers over the same pipe once
        /// the extension replies or the wait times out.
        /// </summary>
        private void PipeServerCallback(String strJsonRequest)
        {
            // Remove special characters prior to further processing
            strJsonRequest = Regex.Replace(strJsonRequest, @"[^0-9a-zA-Z:,{}\\/<>:._@\[\] -]+", string.Empty);

            // Add browser compatibility in all case
            JObject serverRequest = new JObject();

            // The null-conditional is needed because no extension message may have arrived yet.
            if (this.nmhRequestMessage?["CommandLineArgs"] != null)
            {
                serverRequest["CommandLineArgs"] = this.nmhRequestMessage["CommandLineArgs"];
            }

            if (this.nmhRequestMessage?["Browser"] != null)
            {
                serverRequest["Browser"] = this.nmhRequestMessage["Browser"];
            }

            serverRequest["OriginalRequest"] = this.nmhRequestMessage;

            serverRequest["MessageDirection"] = "NewRequestFromServer";

            serverRequest["Message"] = strJsonRequest;
            SecureLogger.LogTraceSafe(_log, nameof(HostWindow),
                nameof(PipeServerCallback), "Received Request from Server: " + strJsonRequest);

            // Create a new TaskCompletionSource with timeout

            ResponseSource = new TaskCompletionSource<String>();
            // A local copy lets the timer and the waiting task act on this request's source even
            // after a newer request replaces the field.
            var responseSource = ResponseSource;

            // TrySetCanceled is used because the reply may already have completed the source.
            Task timeoutTask = Task.Delay(_taskResposneTimeOut).ContinueWith(t =>
            {
                responseSource.TrySetCanceled();

            });

            // Without arguments _nmh is null, so nothing is sent and the request can only end with
            // "Timeout" after 60 seconds.
            _nmh?.SendMessage(serverRequest);

            Task.Run(async () =>
            {
                // Wait for either the response or timeout using Task.WhenAny
                await Task.WhenAny(responseSource.Task, timeoutTask);

                if (responseSource.Task.IsCompleted && !responseSource.Task.IsCanceled)
                {
                    SecureLogger.LogTraceSafe(_log, nameof(HostWindow),
                        nameof(PipeServerCallback), "Received Result from NMH: "
                        + responseSource.Task.Result);

                    _pipeHandler.Send(responseSource.Task.Result);
                }
                else if (responseSource.Task.IsCanceled)
                {
                    _log.LogTrace(nameof(HostWindow), nameof(PipeServerCallback),
                        "Timeout");

                    _pipeHandler.Send("Timeout");

                    // Task was cancelled due to timeout
                }

                // If the reply came first, the delay may still be running, so only a finished
                // delay is disposed.
                if (timeoutTask.IsCompleted)
                {
                    timeoutTask.Dispose();
                }
                responseSource.Task.Dispose();
                // Cleared, unless a newer request holds it, so ShowMessage treats any later message
                // as unsolicited.
                Interlocked.CompareExchange(ref ResponseSource, null, responseSource);
            });
        }

        private void HandleExtensionCommandLineArgs(string[] commandLineArgs)
        {
            _log.LogTrace(nameof(HostWindow), nameof(PipeServerCallback),
                "Received command line args: " + commandLineArgs[1]);

            // The host is created before the branches, so both the install path and listening use
            // it; an argument matching neither prefix leaves it unregistered and not listening.
            _nmh = new NativeMessageHost(_mainWindow);
            _nmh.SupportedBrowsers.Add(NativeMessaging.ChromiumBrowser.GoogleChrome);
            _nmh.SupportedBrowsers.Add(NativeMessaging.ChromiumBrowser.MicrosoftEdge);

            // A chrome-extension origin in either argument leads to registration if needed,
            // followed by listening.
            if ((commandLineArgs[0]?.StartsWith("chrome-extension")) == true
                || (commandLineArgs[1]?.StartsWith("chrome-extension")) == true)
            {

                HandleExtensionInstallation();

            }
            else if (commandLineArgs[1]?.StartsWith("ms-browser-extension") == true)
            {
                // Writes a manifest that allows these five origins, registers it and closes the
                // window without starting to listen.
                _nmh.GenerateManifest("Microsoft Edge", new String[] {
                        "chrome-extension://hefniagekghceaiobbeffnmnlcmekmpi/",
                    "chrome-extension://ghdoeheefpcldhhaagkekddiefdmddhe/",
                    "ms-browser-extension://LINK_PLACEHOLDER",
                    "chrome-extension://limfnfmecilkfkmcoccnjhceelglngli/",
                    "chrome-extension://cfmippndfepmdcoenpmibfpbeclmrlic/",}, false);
                _nmh.Register();

                _log.LogInfo(nameof(HostWindow), "Detected install/start-up of the extension!",
                    " Registered Application to receive messages.");
                _mainWindow.Close();

            }
        }

        private void HandleExtensionInstallation()
        {
            // Registers only when not already registered; after a fresh registration the window
            // closes, but Listen is still started below.
            if (!_nmh.IsRegistered())
            {
                _nmh.GenerateManifest("Microsoft Edge", new String[] {
                        "chrome-extension://hefniagekghceaiobbeffnmnlcmekmpi/",
                    "chrome-extension://ghdoeheefpcldhhaagkekddiefdmddhe/",
                    "ms-browser-extension://LINK_PLACEHOLDER"}, false);
                _nmh.Register();

                _log.LogInfo(nameof(HostWindow), "Detected install/start-up of the extension!",
                    " Registered Application to receive messages.");
                _mainWindow.Close();
            }

            // Listen runs on the thread pool so the constructor and UI thread are not blocked;
            // incoming messages reach ShowMessage through NativeMessageHost.
            Task.Run(() =>
            {
                _nmh.Listen();
            });

            _log.LogInfo(nameof(HostWindow), "Detected install/start-up of the extension!",
                " Allow registration step to complete and close prompt if it appears");
        }

        private void ShutDownExistingInstancesExceptMyself()
        {
            try
            {

                // Matches processes by the entry assembly name within the current session,
                // excluding this process.
                foreach (var process in Process.GetProcessesByName($"{Assembly.GetEntryAssembly().GetName().Name}")
                    .Where(p => p.SessionId == Process.GetCurrentProcess().SessionId
                        && p.Id != Process.GetCurrentProcess().Id))
                {
                    // A responsive process is asked to close and given up to one second; one that
                    // is not responding or refuses to close is killed.
                    if (process.Responding && process.CloseMainWindow())
                    {
                        process.WaitForExit(1000);
                    }
                    else
                    {
                        process.Kill();
                    }

                }
            }
            catch (Exception ex)
            {

            }
        }

        #endregion

        #region Event Handlers

        private void btnSend_Click(object sender, RoutedEventArgs e)
        {

        }


        private void Button_Click(object sender, RoutedEventArgs e)
        {

        }

        #endregion


        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
        }

        /// <summary>
        /// Called by NativeMessageHost for each extension message; Dispatcher.Invoke runs the body
        /// on the UI thread, which owns MessageTextBox, and blocks the caller until it finishes.
        /// </summary>
        public void ShowMessage(String jsonNMhMessage)
        {
            this.Dispatcher.Invoke(() =>
            {
                MessageTextBox.Text += jsonNMhMessage;

                SecureLogger.LogTraceSafe(_log, nameof(HostWindow),
                    nameof(ShowMessage), "Received message from chrome: "
                    + jsonNMhMessage);

                MessageTextBox.Text += "\n";

                // A pending request is completed here, which wakes the waiting task in
                // PipeServerCallback so that it forwards this text to the pipe.
                if (ResponseSource != null && !ResponseSource.Task.IsCompleted)
                {
                    ResponseSource.SetResult(jsonNMhMessage);
                }
                else
                {
                    // Any other message is unsolicited: a source that has already completed makes
                    // later messages also count as unsolicited until the next pipe request sets a
                    // fresh one.
                    ResponseSource = new TaskCompletionSource<String>();
                    ResponseSource.SetResult(jsonNMhMessage);

                    JObject jsonRequest = JObject.Parse(jsonNMhMessage);
                    // It becomes the context attached to subsequent pipe requests.
                    this.nmhRequestMessage = jsonRequest;
                    if (jsonRequest?["OriginalRequest"] != null)
                    {
                        jsonNMhMessage = jsonRequest?["OriginalRequest"]["Message"].Value<String>();
                    }

                    _pipeHandler.Send(ResponseSource.Task.Result);
                }
            });

        }
    }
}

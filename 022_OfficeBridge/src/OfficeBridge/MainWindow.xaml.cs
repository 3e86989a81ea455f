/*
 * Runs a window-hosted pipe server that receives command dictionaries, runs the matching step and
 * writes back a JSON reply. Startup first checks that the process was launched with an owner
 * argument starting with "agility". It then starts a background watch that exits the process when
 * that owner is gone, and opens a pipe whose name ends with this process id. Each request's
 * "action" value selects a step from the PipeCommand registry, and the step runs on the UI thread.
 * Its IsSuccess, DataResponse and Log fields become the IsSucceed, Response and Log keys of the
 * reply.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;

namespace OfficeBridge
{
    /// <summary>
    /// Lógica de interacción para MainWindow.xaml
    /// </summary>
    public sealed partial class MainWindow : Window
    {
        PipeCommand _acciones;
        AgilityFramework.PipeManager.PipeServer server;
        private string processName;

        #region Constructor
        public MainWindow()
        {
            CheckProcessOwner();
            Watch();
            InitializeComponent();
            // The PipeCommand constructor is what fills the static commands list that
            // AsyncCallbackAction searches.
            _acciones = AgilityFramework.SingletonHelper<PipeCommand>.Instance;
            server = new AgilityFramework.PipeManager.PipeServer(AgilityFramework.PipeManager.PipeServerName.ServerOpenOfficeWriter + Process.GetCurrentProcess().Id);
            server.PipeAction += AsyncCallbackAction;
            server.Listen();
        }
        #endregion

        #region Private Methods
        private void AsyncCallbackAction(Dictionary<string, string> actions)
        {
            AgilityFramework.PipeManager.PipeProcessStep pipe = null;
            try
            {
                pipe = PipeCommand.commands.Where(x => x.commandName == actions["action"]).FirstOrDefault()?.step;
                if (pipe != null)
                {
                    // Steps are shared between requests, so the previous reply is cleared.
                    pipe.IsSuccess = false;
                    pipe.Log = string.Empty;
                    pipe.DataResponse = string.Empty;
                    // Steps run on the UI thread, which clipboard access in PasteClipboardStep
                    // needs. Invoke blocks until the step finishes, so the reply built below
                    // reflects its result.
                    this.Dispatcher.Invoke(new Action(() => pipe.ExecuteProcess(actions)));
                }
                else
                    return;
            }
            catch (Exception ex)
            {
                pipe?.IsSuccess = false;
                pipe?.Log += ex.Message;
            }
            finally
            {

                // A reply is sent even when the action is unknown, the "action" key is missing or
                // the step throws. With no step, the reply has IsSucceed "False" and empty
                // Response and Log.
                Dictionary<string, string> toJson = new Dictionary<string, string>();


                toJson.Add("IsSucceed",    (pipe?.IsSuccess ?? false).ToString());
                toJson.Add("Response",     pipe?.DataResponse ?? string.Empty);
                toJson.Add("Log",          pipe?.Log ?? string.Empty);

                string json = Newtonsoft.Json.JsonConvert.SerializeObject(toJson);
                pipe?.JsonResponse = json;

                server.Response(json);
            }


        }


        private void CheckProcessOwner()
        {
            string[] args = Environment.GetCommandLineArgs();

            // Exits quietly unless the first argument starts with "agility". The stored lowercase
            // argument later names the owner process to watch.
            if (args.Length < 2 || !args[1].ToLower().StartsWith("agility"))
                Environment.Exit(0);

            this.processName = args[1].ToLower();
        }

        private async void Watch()
        {
            await Task.Run(WatchProcessOwner);
        }

        private Task WatchProcessOwner()
        {
            while (true)
            {
                // The owner name is the argument up to its last dot, so "agilityapp.exe" looks for
                // processes named "agilityapp". The check repeats every five seconds.
                if (ProcessHelper.IsProcessOwnerRunning(Process.GetProcessesByName(this.processName.Substring(0, this.processName.LastIndexOf('.')))) == false)
                {
                    Environment.Exit(0);
                }

                System.Threading.Thread.Sleep(TimeSpan.FromSeconds(5));
            }
        }
        #endregion

        public delegate void ResponseCallback(string response);
    }
}

/*
 * Hosts a window that exists to serve requests arriving over a named pipe, each one a dictionary
 * of strings that names a registered step and its inputs. The constructor checks the command line,
 * starts a background watcher, fills the step registry and starts listening. Each request is
 * matched to a step by name. The step then runs on the UI thread, and its outcome goes back as a
 * JSON reply. The watcher polls for the process named on the command line and, once it is gone,
 * disposes the terminal step and ends this process.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using Newtonsoft.Json;
using AgilityFramework;
using AgilityFramework.PipeManager;
using Properties = AgilityHelpers.Properties;

namespace HostApp
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public sealed partial class MainWindow : Window
    {
        private StepRegistration _methods;
        private PipeServer serverBot;
        private string cmd;
        private string serverHelpersid;

        /// <summary>
        /// Argument checking runs before InitializeComponent, so a bad command line ends the
        /// process before any window is built.
        /// </summary>
        public MainWindow()
        {
            GetArguments();
            StartProcessWatcher();
            InitializeComponent();
            // StepRegistration's public constructor adds every step to the static Registry, so the
            // handler's lookups depend on this instance existing.
            _methods = SingletonHelper<StepRegistration>.Instance;
            // Appending the process id to the shared static name gives each host instance its own
            // pipe, and the stored copy keeps that name.
            PipeServerName.ServerHelpers += Process.GetCurrentProcess().Id.ToString();
            serverHelpersid = PipeServerName.ServerHelpers;
            serverBot = new PipeServer(PipeServerName.ServerHelpers);
            serverBot.PipeAction += ServerBot_PipeAction;
            serverBot.Listen();
        }
        private void ServerBot_PipeAction(Dictionary<string, string> arguments)
        {
            PipeProcessStep pipe = null;
            try
            {
                // A request without the action key throws here, leaving pipe null, so the reply
                // reports failure.
                pipe = StepRegistration.Registry.FirstOrDefault(x => x.Name == arguments[Properties.Resources.action])?.Step;

                if (pipe == null)
                    return;

                // Steps are reused across requests, so leftover log and response text is cleared
                // first.
                pipe.Log = string.Empty;
                pipe.DataResponse = string.Empty;
                // Invoke is synchronous and rethrows the step's exception here, so the finally
                // block always sees the finished state.
                this.Dispatcher.Invoke(() =>
                {
                    pipe.ExecuteProcess(arguments);
                });
            }
            catch (Exception ex)
            {
                pipe?.IsSuccess = false;
                pipe?.Log += ex.Message;
            }
            finally
            {
                // Reply keys are the ones PipeClient.SendPipeProcess reads: IsSucceed, Response and Log.
                // A request that names no registered step gets a failed reply.
                var response = new Dictionary<string, string>
                {
                    { "IsSucceed", (pipe?.IsSuccess ?? false).ToString() },
                    { "Response", pipe?.DataResponse ?? string.Empty },
                    { nameof(pipe.Log), pipe?.Log ?? string.Empty },
                };
                // Stored on the step as well as sent, so the last reply stays readable from the
                // step.
                string json = JsonConvert.SerializeObject(response);
                pipe?.JsonResponse = json;
                serverBot.Response(json);
            }
        }

        private void GetArguments()
        {
            var arguments = Environment.GetCommandLineArgs();

            if (arguments.Length > 1)
            {
                // Any first argument whose lower-cased form lacks this prefix, or no argument at
                // all, ends the process silently.
                if (!arguments[1].ToLower().StartsWith(Properties.NomeExe.Assembly))
                {
                    Environment.Exit(0);
                }
            }
            else
                Environment.Exit(0);
            cmd = arguments[1].ToLower();
        }

#pragma warning restore CS8622
        /// <summary>
        /// Fire-and-forget: the polling loop runs on a pool thread and never returns control to the
        /// constructor.
        /// </summary>
        private async void StartProcessWatcher() => await Task.Run(WaitForProcess);

        private void WaitForProcess()
        {
            while (true)
            {
                // The name is the file name without extension, for example "c:\apps\host.exe"
                // gives "host".
                var hostProcesses = Process.GetProcessesByName(System.IO.Path.GetFileNameWithoutExtension(cmd));
                try
                {

                    if (!hostProcesses.Any())
                    {
                        TerminalStep as400Helpers = StepRegistration.Registry.FirstOrDefault(x => x.Step is TerminalStep)?.Step as TerminalStep;
                        // With no terminal step registered the watcher stops polling and the
                        // process keeps running.
                        if (as400Helpers == null)
                            return;
                        this.Dispatcher.Invoke(() =>
                        {
                            as400Helpers.Dispose();
                            TerminalStep.CurrentSession = string.Empty;
                        });
                        Environment.Exit(0);
                    }

                }
                catch (Exception ex)
                {
                    ((TerminalStep)StepRegistration.Registry.FirstOrDefault(x => x.Step is TerminalStep)?.Step).Log = ex.Message;
                }
                //Thread aguardará 5 sec. para uma nova verificação da aplicação.
                Thread.Sleep(5000);
            }
        }

        public delegate void ReplyHandler(string message);
    }
}

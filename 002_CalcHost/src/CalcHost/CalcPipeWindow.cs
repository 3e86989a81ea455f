using AgilityFramework;
using System;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using AgilityFramework.PipeManager;
using System.Collections.Generic;
using Newtonsoft.Json;

namespace CalcHost
{
    /// <summary>
    /// Interaction logic for CalcPipeWindow.xaml
    /// </summary>
    public sealed partial class CalcPipeWindow : Window
    {
        public delegate void RequestHandler(Dictionary<string, string> request);

        private StepRegistration stepRegistration;
        private PipeServer pipeServer;
        private string parentName;

        /// <summary>
        /// Initializes a new instance of the <see cref="CalcPipeWindow"/> class.
        /// </summary>
        public CalcPipeWindow()
        {
            // This runs before the window is built, so a start without the expected parent
            // argument exits with code 0 before any pipe is opened.
            CheckParentArgument();
            WatchParentProcess();
            this.InitializeComponent();
            stepRegistration = SingletonHelper<StepRegistration>.Instance;
            pipeServer = new PipeServer(PipeServerName.ServerOpenOfficeCalc + Process.GetCurrentProcess().Id);
            // The handler is subscribed before Listen, so no request can arrive without it.
            pipeServer.PipeAction += HandleRequest;
            pipeServer.Listen();
        }

        private void HandleRequest(Dictionary<string, string> request)
        {
            PipeProcessStep step = null;

            try
            {
                // The registration whose StepName equals the request's command value supplies the
                // step. The first match wins.
                step = StepRegistration.Registry.Where(x => x.StepName.Equals(request[StringHelper.StringDecrypt(@"069/47ox5o#7x164/35130(5$s8x13g1/6$")])).FirstOrDefault()?.Step;

                if (step != null)
                {
                    // Steps are shared between requests, so the previous reply is cleared.
                    step.IsSuccess = false;
                    step.Log = string.Empty;
                    step.DataResponse = string.Empty;
                    // Invoke runs the step on the UI thread and blocks until it returns, so the
                    // reply below reads its final state.
                    this.Dispatcher.Invoke(()
                   =>
                    step.ExecuteProcess(request)
                    );
                }
            }
            catch (Exception ex)
            {
                step?.IsSuccess = false;
                step?.Log += ex.Message.ToString();
            }
            finally
            {
                // Because this is in finally, a reply is built even when the step threw.
                var packResponse = new Dictionary<string, string>
                {
                    { StringHelper.StringDecrypt(@"069/47ox5o#7x1649/4884"), (step?.IsSuccess ?? false).ToString() },
                    { StringHelper.StringDecrypt(@"069/47ox5o#7x1649/48"), step?.DataResponse ?? string.Empty },
                    { StringHelper.StringDecrypt(@"069/47ox5o#7x1649/48841"), step?.Log ?? string.Empty },
                };

                string json = JsonConvert.SerializeObject(packResponse);
                step?.JsonResponse = json;
                pipeServer.Response(json);
            }
        }

        private void CheckParentArgument()
        {
            string[] args = Environment.GetCommandLineArgs();

            if (args.Length <= 1
                || args[1].ToLower().StartsWith(StringHelper.StringDecrypt(@"18873p$2=9!)y79&&7")) is false)
            {
                Environment.Exit(0);
            }

            parentName = args[1].ToLower();
        }

        /// <summary>
        /// This is fire-and-forget. The constructor goes on while the loop runs on a pool thread.
        /// </summary>
        private async void WatchParentProcess()
        {
            await Task.Run(WatchParentLoop);
        }

        private Task WatchParentLoop()
        {
            while (true)
            {
                // The extension is cut off, so "host.exe" becomes "host", which is the form
                // GetProcessesByName matches.
                var proc = Process.GetProcessesByName(parentName.Substring(0, parentName.LastIndexOf('.')));

                if (proc.Any() is false)
                {
                    Environment.Exit(0);
                }

                // Polling every five seconds means the helper can outlive its host by up to that
                // long.
                Thread.Sleep(TimeSpan.FromSeconds(5));
            }
        }
    }
}

/*
 * Starts the host when the window is created: it logs startup, makes the application folder the
 * current directory and loads the machine configuration. Only if that load succeeds does it build
 * and start a ServerEngine with the automations from that configuration. Closing the window stops
 * the engine.
 */
using System;
using System.Windows;
using System.IO;
using System.Windows.Markup;
using System.ComponentModel;
using AgilityFramework;
using AgilityFramework.Automation;
using AgilityFramework.Utility;
using AgilityLog;
using AgilityIntercommunication.Application;

namespace AgilityIntercommunication
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow
    {
        private readonly Log log = new Log(Log.AgilityApplication.AgilityIntercommunication, false, AppDomain.CurrentDomain.BaseDirectory);

        private AgilityConnection AgilityConnection { get; set; }

        private ServerEngine AppServerEngine { get; set; }

        public MainWindow()
        {
            InitializeComponent();
            log.LogStart();

            // Relative paths used later resolve against the application folder rather than the
            // launch directory.
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
            if ( InitializeConnection(out string proxyUrl) ) CreateEngine(proxyUrl);
        }

        private bool InitializeConnection(out string proxyUrl)
        {
            AgilityConnection = new AgilityConnection(AgilityConnection.GetProxyConfiguration(out proxyUrl), AgilityConnection.GetConnectionAddresses(), false);
            if ( AgilityConnection.GetMachineConfiguration() ) return true;
            // On failure the window closes and no engine is created, which leaves AppServerEngine
            // null.
            Close();
            return false;
        }

        private void CreateEngine(string proxyUrl)
        {
            AppServerEngine = new ServerEngine(log, new AutosManager(string.Empty, AgilityConnection.AgilityDataManagement.AgilityConfiguration.MachineSettings.GetAllAutomations(), AgilityConnection), proxyUrl, AgilityConnection);
            AppServerEngine.StartEngine();
        }

        private void OnClosing_StopServices(object sender, CancelEventArgs e)
        {
            // Null-conditional because the engine is absent when loading the configuration failed.
            AppServerEngine?.StopEngine();
            GC.SuppressFinalize(AgilityConnection);
            GC.Collect();
        }
    }
}

/*
 * Builds the shell's startup path: the constructor starts logging, points the working directory at
 * the application folder, creates a connection from proxy and address settings, and starts a menu
 * coordinator over the machine's automations only if machine configuration loads. Closing the
 * window stops that coordinator when one exists.
 */
using AgilityFramework;
using AgilityLog;
using System;
using System.Windows;
using System.ComponentModel;
using System.IO;

namespace Desktop.Shell
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public sealed partial class MainWindow : Window
    {
        private AgilityConnection _connection;
        private MenuAgilityCoordinator _coordinator;

        /// <summary>
        /// The field initializer runs before the constructor body, so the log exists when LogStart
        /// is called.
        /// </summary>
        private readonly Log
            _log = new Log(Log.AgilityApplication.AgilityAutomatizer, false, AppDomain.CurrentDomain.BaseDirectory, string.Empty);

        public MainWindow()
        {
            InitializeComponent();

            _log.LogStart();

            // Relative paths used afterwards resolve against the application folder, not the
            // launch directory.
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);

            // The proxy URL is only produced while the connection is built, so
            // InitializeConnection must run before StartCoordinator.
            string proxyUrl;
            if (InitializeConnection(out proxyUrl))
                StartCoordinator(proxyUrl);
        }
        
        private AgilityConnection GetConnection()
        {
            return _connection;
        }
        
        private void SetConnection(AgilityConnection value)
        {
            _connection = value;
        }
        
        private MenuAgilityCoordinator GetCoordinator()
        {
            return _coordinator;
        }
        
        private void SetCoordinator(MenuAgilityCoordinator value)
        {
            _coordinator = value;
        }
        
        /// <summary>
        /// Returns false and closes the window when machine configuration fails; proxyUrl is filled
        /// by GetProxyConfiguration before that check.
        /// </summary>
        private bool InitializeConnection(out string proxyUrl)
        {
            SetConnection(new AgilityConnection(AgilityConnection.GetProxyConfiguration(out proxyUrl),
                AgilityConnection.GetConnectionAddresses(), false));

            if (!GetConnection().GetMachineConfiguration())
            {
                Close();
                return false;
            }
            return true;
        }
        
        private void StartCoordinator(string proxyUrl)
        {
            // Reads the automation list from the connection's machine settings, so it depends on
            // InitializeConnection having succeeded.
            SetCoordinator(new MenuAgilityCoordinator(_log,
                new AgilityFramework.Automation.AutosManager(string.Empty,
                    GetConnection().AgilityDataManagement.AgilityConfiguration.MachineSettings.GetAllAutomations(), GetConnection()),
                proxyUrl, GetConnection()));

            GetCoordinator().Start();
        }

        private void Window_Closing(object sender, CancelEventArgs e)
        {
            // The null-conditional covers a window closed during startup, before any coordinator
            // was created.
            GetCoordinator()?.Stop();
            GC.SuppressFinalize(GetConnection());
            GC.Collect();
        }
    }
}

/*
 * On load, Start shows a splash window, connects to the server, checks the machine configuration,
 * loads the automations, registers this menu folder as an instance and starts the listeners. On
 * close, Finish stops them. The connection and the AutosManager built here are shared by every run
 * path: the button, the action-file listener and the optional HTTP server all end in Run. Listener
 * events are moved onto the UI thread before they touch windows or the list.
 */
using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Windows;
using AgilityFramework;
using AgilityFramework.Automation;
using AgilityFramework.EventArgs;
using AgilityFramework.Intecommunication;
using AgilityFramework.Utility;
using NotificationPopup = Agility.Desktop.NotificationPopup;
using Menu_Agility.CallRemote;
using Menu_Agility.Forms;

namespace Menu_Agility
{
    /// <summary>
    /// Menu window: loads the machine's automations and runs them when asked here, by a remote call or by the action file.
    /// </summary>
    public partial class MainWindow : Window
    {
        /// <summary>
        /// Base directory without trailing separators, used as the instance name and to build the
        /// action-file path.
        /// </summary>
        private readonly string menuFolder = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('\\', '/');
        private AgilityConnection connection;
        private AutosManager autosManager;
        private AgilityMenuHttpServer httpServer;
        private ClientEngine clientEngine;

        public MainWindow()
        {
            InitializeComponent();
            Loaded += (sender, e) => Start();
            Closed += (sender, e) => Finish();
        }

        private void Start()
        {
            var startWindow = new StartWindow();
            startWindow.Show();
            startWindow.UpdateProgressBar("Conectando con el servidor...", 10);
            connection = new AgilityConnection(AgilityConnection.GetProxyConfiguration(), AgilityConnection.GetConnectionAddresses());
            ConstantsUtility.AgilityConnection = connection;

            startWindow.UpdateProgressBar("Cargando automatizaciones...", 40);
            var machineSettings = MenuConstants.DataManagement.AgilityConfiguration.MachineSettings;
            // Stops only when all three conditions hold: the configuration fetch fails, the last
            // save was not today, and the master password dialog is not confirmed (false or null).
            // A successful fetch or a same-day save skips the dialog.
            if (!connection.GetMachineConfiguration() && machineSettings.LastSavedDay.Date != DateTime.Today &&
                new MasterPasswordWindow(machineSettings.Key).ShowDialog() != true)
            {
                startWindow.Close();
                Close();
                return;
            }

            LoadAutos();

            startWindow.UpdateProgressBar("Iniciando servicios...", 70);
            MenuConstants.DataManagement.AgilityConfiguration.MenuSettings.AddNewInstance(menuFolder);
            // The added instance is written to the configuration file before the components start.
            MenuConstants.DataManagement.SaveToConfigurationFile();
            autosManager.StartComponents();
            clientEngine = new ClientEngine(string.Format(ConstantsUtility.IntercommunicationActionPath, menuFolder));
            clientEngine.OnActionReceived += OnActionReceived;
            clientEngine.Listen();
            StartHttpServer();

            startWindow.UpdateProgressBar("Listo", 100);
            startWindow.Close();
        }

        private void LoadAutos()
        {
            // Each call builds a new manager and replaces the previous one, including on a refresh
            // request.
            autosManager = new AutosManager(AppDomain.CurrentDomain.BaseDirectory, connection);
            autosManager.InitializeFromMachine(connection.AgilityDataManagement.AgilityConfiguration.MachineSettings, connection);
            // Notifications are queued on the dispatcher, so the message window is created on the
            // UI thread.
            autosManager.OnNotify += (sender, message) => Dispatcher.BeginInvoke((Action)(() => new MessageWindow("Menu Agility", message).Show()));
            // Automations of type RunComponent are left out of the visible list.
            AutosList.ItemsSource = autosManager.Autos.Where(a => a.TypeAuto != AutosManager.TypeAuto.RunComponent).Select(a => a.Name).ToList();
        }

        /// <summary>
        /// Remote calls on loopback, when the application settings give the port and the certificate (.pfx) of the server.
        /// </summary>
        private void StartHttpServer()
        {
            var certificateFile = ConfigurationManager.AppSettings["RemoteCallCertificate"];
            // Without a numeric port or an existing certificate file, the server is not started
            // and no error is shown.
            if (!int.TryParse(ConfigurationManager.AppSettings["RemoteCallPort"], out var port) || !File.Exists(certificateFile)) return;

            httpServer = new AgilityMenuHttpServer(port, new X509Certificate2(certificateFile, ConfigurationManager.AppSettings["RemoteCallCertificatePassword"]), ref autosManager);
            httpServer.OnRun += Run;
            httpServer.StartASync();
        }

        private bool Run(string automation, string args)
        {
            // Returns the result of RunIfExists, which the button uses to decide whether to
            // confirm the run.
            return autosManager.RunIfExists(automation, connection, nameof(Run), args);
        }

        private void OnActionReceived(object sender, ActionEventArgs e)
        {
            Dispatcher.BeginInvoke((Action)(() =>
            {
                // RunAutomation and ExecuteAutomation take the same path; actions not listed here
                // are ignored.
                switch (e.Action)
                {
                    case AgilityActions.RunAutomation:
                    case AgilityActions.ExecuteAutomation:
                        Run(e.Name, e.Args);
                        break;
                    case AgilityActions.RefreshAutomationsList:
                        // The fetch result is not checked, and the list is rebuilt from whatever
                        // configuration the connection then holds.
                        connection.GetMachineConfiguration();
                        LoadAutos();
                        break;
                    case AgilityActions.SendNotification:
                        new NotificationPopup("Agility", e.Command, "Menu Agility").Show();
                        break;
                    case AgilityActions.ShowMenu:
                        Show();
                        Activate();
                        break;
                }
            }));
        }

        private void Run_Click(object sender, RoutedEventArgs e)
        {
            // Nothing happens when no automation is selected, and the confirmation appears only
            // when Run returns true.
            if (AutosList.SelectedItem is string automation && Run(automation, string.Empty))
                new MessageWindow("Menu Agility", "Ejecutando " + automation).Show();
        }

        private void Settings_Click(object sender, RoutedEventArgs e)
        {
            // All automation names are offered, including the RunComponent ones hidden from the
            // list.
            new SettingsWindow(connection, autosManager.Autos.Select(a => a.Name).ToList()) { Owner = this }.ShowDialog();
        }

        private void Finish()
        {
            // Null-conditional because Start can return early, and the HTTP server is optional.
            clientEngine?.Stop();
            httpServer?.StopASync();
        }
    }
}

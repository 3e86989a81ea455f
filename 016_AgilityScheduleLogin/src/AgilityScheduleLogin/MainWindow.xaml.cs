/*
 * Main window of the scheduler. On construction it finishes any action left from before a restart,
 * then starts the MQTT client. If lastAction.agt exists, it is read and deleted before processing,
 * so a failure while finishing is logged but not retried on the next start. For START_AUTO it
 * clears the stored login, waits for Menu_Agility to be running, and removes the startup shortcut
 * if it was added only for this run. It then writes Logon to SessionStatus.agt for later
 * broadcasts.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Windows;
using AgilityLog;
using AgilityMQTTService;
using AgilityService.Mqtt;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;
using AgilityScheduleLogin.AutoLogin;
using AgilityScheduleLogin.Schedule;

namespace AgilityScheduleLogin
{
    /// <summary>
    ///     Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        private readonly string currentDirectory = AppDomain.CurrentDomain.BaseDirectory;

        private readonly MqttClient mqttClient;
        private readonly Log log;

        public MainWindow()
        {
            // The working directory is set to the application folder both before and after
            // InitializeComponent, so relative paths resolve there once initialization is done.
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory ?? "");
            InitializeComponent();
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory ?? "");

            log = new Log(Log.AgilityApplication.AuxiliaryTools, false);

            var lastActionLocation = currentDirectory + "lastAction.agt";

            // The same last-action path goes to the client, so broadcast-triggered logins write
            // the file this constructor reads after the restart.
            mqttClient = new MqttClient(lastActionLocation);

            if (File.Exists(lastActionLocation))
            {
                var content = File.ReadAllText(lastActionLocation);
                log.LogTrace("Finishing Last Action", "Validating File",
                    "Last action file Exist, finishing this action");
                File.Delete(lastActionLocation);
                FinishLastAction(content);
            }
            else
            {
                log.LogStart();
            }

            // Connecting happens only after the leftover action is finished, so no broadcast is
            // handled while that work is still running.
            mqttClient.InitializeMqttService();
        }

        private void FinishLastAction(string content)
        {
            try
            {
                var decryptContent = InternalEncryption.Decrypt(content).Split(';');
                // Expected decrypted form is ACTION;automationName;shortcutExisted. For example,
                // START_AUTO;Nightly;False passes the checks and leads to the shortcut being
                // removed.
                if (decryptContent.Length < 3) throw new Exception("File has not required parameters");

                // The third argument makes parsing case-insensitive, so "start_auto" also maps to
                // START_AUTO.
                var isKnownAction = Enum.TryParse(decryptContent[0],true, out MqttActions action);
                if (!isKnownAction) throw new Exception("Cannot cast argument to a valid action");
                
                log.LogTrace(nameof(FinishLastAction), "Get last Action", $"Last action was: {action}");

                switch (action)
                {
                    case MqttActions.START_AUTO:
                        log.LogTrace(nameof(FinishLastAction),"START_AUTO" ,"Clear Registry Login");
                        RegistryEditor.ClearRegistryLogin();

                        WaitForMenuAgility();

                        log.LogTrace(nameof(FinishLastAction),"START_AUTO","Validating if Startup shortcut needs to delete");
                        // bool.Parse accepts the True/False text that AutoLoginProcess wrote. Any
                        // other value throws, and the catch below logs it.
                        if (!bool.Parse(decryptContent[2]))
                        {
                            log.LogTrace(nameof(FinishLastAction),"START_AUTO","Deleting shortcut");
                            RegistryEditor.RemoveMenuAgilityStartup();
                        }

                        // Written as the text "Logon", which MqttClient parses back into
                        // MachineStatus when the next broadcast arrives.
                        File.WriteAllText(currentDirectory + "SessionStatus.agt", nameof(Mqtt.MachineStatus.Logon));

                        break;
                    default:
                        return;
                }
            }
            catch (Exception ex)
            {
                log.LogError(nameof(FinishLastAction), "Unexpected Exception", ex.Message);
                log.LogError(nameof(FinishLastAction), "Source", ex.Source);
            }
        }

        private void WaitForMenuAgility()
        {
            log.LogTrace(nameof(WaitForMenuAgility), "Wait for Menu Agility", "Waiting for Menu Agility Process start");
            // Polls every 100 ms with no limit, so the constructor does not return until a
            // Menu_Agility process exists.
            while (Process.GetProcessesByName("Menu_Agility").Length == 0)
            {
                Thread.Sleep(100);
            }

            log.LogTrace(nameof(WaitForMenuAgility), "Wait for Menu Agility", "Menu Agility Started, Waiting for ready state");
            // Two fixed 5 s pauses add about 10 s after the process first appears, before the
            // session is marked as Logon.
            Thread.Sleep(5000);
            log.LogTrace(nameof(WaitForMenuAgility), "Wait for Menu Agility", "Menu Agility is Ready, waiting for pending process");
            Thread.Sleep(5000);
            log.LogTrace(nameof(WaitForMenuAgility), "Wait for Menu Agility", "Menu Agility is Ready to receive requests");
        }

        private void CloseServices(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // The null-conditional is needed because MqttService stays null when no connection has
            // succeeded.
            mqttClient.MqttService?.Disconnect();
        }
    }
}

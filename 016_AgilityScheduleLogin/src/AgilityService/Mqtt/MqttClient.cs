/*
 * Connects the scheduler to an MQTT broker and turns Broadcast messages into automation runs. It
 * subscribes to the shared AgilitySchedule topic and to its own client id, both at QoS 2, so a
 * machine gets both shared and addressed messages. If the first connection fails, a background
 * task retries every ten seconds until one succeeds. Each Broadcast reads the session state from
 * SessionStatus.agt. It passes the event name, as the automation name, to ScheduleValidation along
 * with the last-action path given at construction.
 */
using System;
using System.IO;
using System.Threading.Tasks;
using AgilityDataManagement;
using AgilityLog;
using AgilityMQTTService;

namespace AgilityService.Mqtt
{
    internal class MqttClient
    {
        private readonly string lastActionLocation;
        private string DomainName;
        private string MachineName;
        public Client MqttService;

        public MqttClient(string lastActionLocation)
        {
            this.lastActionLocation = lastActionLocation;
            // Machines in a workgroup use their machine name as the domain part. For example, PC01
            // in WORKGROUP gives the client id SCHEDULE.PC01.PC01.
            DomainName = Environment.UserDomainName
                .Equals("WORKGROUP", StringComparison.CurrentCultureIgnoreCase)
                ? Environment.MachineName
                : Environment.UserDomainName;
            MachineName =
                Environment
                    .MachineName;
        }

        public void InitializeMqttService()
        {
            // Built here only for logging; StartConnection builds the same value again for the
            // real connection.
            var clientId = $"SCHEDULE.{DomainName}.{MachineName}";
            Log.LogEvent(nameof(InitializeMqttService), "Client Id", clientId);
            try
            {
                StartConnection();
            }
            catch (Exception ex)
            {
                Log.StaticError(nameof(InitializeMqttService), "Initialize Service Connection",
                    $@"Cannot start Mqtt connection: {ex.Message}");

                Log.LogEvent(nameof(InitializeMqttService), "Cannot start connection",
                    "Enabling restart connection process");


                // Not awaited, so this method returns at once while the retry loop runs on the
                // thread pool.
                Task.Run(RestartConnection);

                return;
            }

            Log.LogEvent(nameof(InitializeMqttService), "Initialize Service Connection",
                "Initialized Successfully");
        }

        protected virtual void OnIncomingBroadcast(object sender, AgilityBroadcast agilityBroadcast)
        {
            try
            {
                switch (agilityBroadcast.Cmd)
                {
                    case MqttActions.Broadcast:
                        Log.LogEvent(nameof(OnIncomingBroadcast), "", agilityBroadcast.Cmd.ToString());
                        Log.LogEvent("Event", agilityBroadcast.Event);

                        Log.LogEvent("Args", agilityBroadcast.Args);

                        // StreamReader throws if the file is missing, and the catch below logs
                        // that. An empty first line counts as Logon. Any other text must name a
                        // MachineStatus member, since Enum.Parse without the ignore-case flag is
                        // case-sensitive.
                        using (var sr =
                            new StreamReader(AppDomain.CurrentDomain.BaseDirectory + "SessionStatus.agt"))
                        {
                            var contents = sr.ReadLine();
                            var machineStatus = string.IsNullOrWhiteSpace(contents)
                                ? AgilityScheduleLogin.Mqtt.MachineStatus.Logon
                                : (AgilityScheduleLogin.Mqtt.MachineStatus) Enum.Parse(typeof(AgilityScheduleLogin.Mqtt.MachineStatus), contents);

                            // The broadcast's Event field is used as the automation name, which
                            // selects the login.agt line or the queued startup record.
                            AgilityScheduleLogin.Schedule.ScheduleValidation.ExecuteAuto(agilityBroadcast.Event,
                                machineStatus, lastActionLocation);
                        }

                        break;
                    default:
                        // Commands other than Broadcast are ignored without logging.
                        return;
                }
            }
            catch (Exception exception)
            {
                Log.StaticError(nameof(Exception), "OnIncomingEvent",
                    "Unable to cast the incoming message to a valid struct");
                Log.StaticError(nameof(Exception), "OnIncomingEvent", exception.ToString());
            }
        }

        private void StartConnection()
        {
            try
            {
                var clientId = $"SCHEDULE.{DomainName}.{MachineName}";
                Log.LogEvent("InitializeMqttService", "Try to start Connection", clientId);
                // An empty or whitespace MqttServer setting falls back to the built-in default
                // host on the Client call below.
                var mqttServer = new DataManagement().AgilityConfiguration.MenuSettings.MqttServer;

                MqttService = new Client(clientId,
                    new[]
                        {
                            new AgilityBroadcastSubscription
                            {
                                QoSLevel = 2,
                                Topic = "AgilitySchedule"
                            }
                            ,
                            new AgilityBroadcastSubscription
                            {
                                QoSLevel = 2,
                                Topic = $"{clientId}"
                            }
                        },
                    false, string.IsNullOrWhiteSpace(mqttServer) ? "manager.broker-host.example" : mqttServer);
                // The handler is attached only after the client is built, so a failed construction
                // leaves no subscription on that attempt.
                MqttService.OnIncomingBroadcast += OnIncomingBroadcast;

                Log.LogEvent("InitializeMqttService", "Start Connection", "Connection Success");
            }
            catch (Exception ex)
            {
                Log.StaticError("Start MQTT", "Start Connection", ex.Message);
                // Rethrown so callers can react: InitializeMqttService switches to background
                // retries, and RestartConnection waits and tries again.
                throw;
            }
        }


        private void RestartConnection()
        {
            // Repeats until StartConnection returns without throwing; there is no attempt limit or
            // cancellation.
            while (true)
                try
                {
                    StartConnection();
                    return;
                }
                catch (Exception ex)
                {
                    Log.LogEvent(nameof(InitializeMqttService), "Initialize Service Connection",
                        $@"Cannot start Mqtt connection: {ex.Message}");

                    // Blocks only the thread-pool thread running this loop, giving 10 s between
                    // attempts.
                    Task.Delay(10000).Wait();
                }
        }
    }
}

/*
 * Runs the host side of intercommunication: a DDE server, a named pipe server that reads its
 * values through that same DDE object, and a function pipe that starts and stops with them.
 * StartEngine builds and configures the DdeManager before the PipeManager is created around it,
 * then wires the handlers. StopEngine removes that wiring and must come after StartEngine. Verify
 * requests rebuild the automation list, third-party actions are written as encrypted files for
 * each live instance, and each added shared variable rewrites an encrypted ini file.
 */
using System;
using System.Diagnostics;
using System.IO;
using AgilityFramework;
using AgilityFramework.Automation;
using AgilityFramework.EventArgs;
using AgilityFramework.PipeManager;
using AgilityFramework.Utility;
using AgilityIntercommunication.Services;
using Newtonsoft.Json;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;
using AgilityLog;
using AgilityPipeServer;
using FuntionsPipeInterface;

namespace AgilityIntercommunication.Application
{
    /// <summary>
    /// Service class responsible of manage the requests for:
    /// Dde and named pipes.
    /// </summary>
    public class ServerEngine
    {
        /// <summary>
        /// Set by StartEngine and cleared by StopEngine; StopEngine throws while it is false, so
        /// stopping before a start, or stopping twice, fails.
        /// </summary>
        private bool engineStarted;
        private DdeManager DdeServer { get; set; }
        private PipeManager PipeServer { get; set; }
        private Log Log { get; }
        private AutosManager autos;
        private readonly string proxyUrl;
        private readonly AgilityConnection connection;
        private readonly FunctionPipeServer functionPipeServer;
        private readonly ServerPipe2<IFunctionPipeServer> functionPipe;

        /// <summary>Password Salt.</summary>
        private readonly string passwordSalt = $"<PASSWORD_SALT>{ConstantsUtility.MachineName}";
        /// <summary>
        /// Built by appending data to the base directory location; VarListOnAddKey creates the
        /// folder if needed and writes shared.ini in it.
        /// </summary>
        private readonly string dataIniLocation = $"{ConstantsUtility.BaseDirectoryLocation}data";

        /// <summary>
        /// Class Constructor.
        /// </summary>
        public ServerEngine(Log log, AutosManager autos, string proxyUrl, AgilityConnection connection)
        {
            this.autos = autos;
            this.proxyUrl = proxyUrl;
            this.connection = connection;
            this.Log = log;
            functionPipeServer = new FunctionPipeServer(Log, connection, autos);
            functionPipe = new ServerPipe2<IFunctionPipeServer>(PipeServerName.ServerMenuAgility + ".MessageServer", Log, functionPipeServer);
        }

        /// <summary>
        /// This method starts all services.
        /// </summary>
        public void StartEngine()
        {
            // autos is passed by ref, but DdeManager copies it into its own field, so later
            // replacing autos here does not reach the DDE server; OnVerifyConnection assigns it
            // explicitly for that reason.
            var ddeManager = new DdeManager("AGT_DDE_Service", ref autos, connection);
            DdeServer = ddeManager;
            DdeServer.Register();
            DdeServer.AgtProxy = proxyUrl;
            DdeServer.AgtLicense = connection.AgilityDataManagement.AgilityConfiguration.MachineSettings.HasLicense;
            DdeServer.AgtMenuVersion = GetMenuVersion();
            // The pipe manager keeps this same DdeManager and reads its license, proxy, version
            // and automation list on each get request, so those values are set first; the pipe
            // server starts listening inside this call.
            PipeServer = PipeManager.GetPipeManager(Log, ref ddeManager);
            
            DdeServer.OnVerifyConnection += OnVerifyConnection;
            PipeServer.OnVerifyConnection += OnVerifyConnection;

            // True when MenuSettings is null or MultiInstance is false or unset, so only an
            // explicit true stops third-party actions from being forwarded.
            if ( connection.AgilityDataManagement.AgilityConfiguration.MenuSettings?.MultiInstance != true )
            {
                DdeServer.OnActionReceived += ThirdParty_OnActionReceived;
                PipeServer.OnActionReceived += ThirdParty_OnActionReceived;
            }

            DdeManager.VarList.OnAddKey += VarListOnAddKey;
            functionPipe.StartListenAsync();
            engineStarted = true;
            Log.LogTrace("Start Engine", "Starting Engine", "Engine started success");
        }

        /// <summary>
        /// Method to stop all current sessions.
        /// </summary>
        public void StopEngine()
        {
            if (!engineStarted) throw new Exception("You need to start the engine before stop it.");
            DdeServer.OnVerifyConnection -= OnVerifyConnection;
            PipeServer.OnVerifyConnection -= OnVerifyConnection;

            // Same test as in StartEngine, so the handlers removed match those added as long as
            // the setting has not changed.
            if ( connection.AgilityDataManagement.AgilityConfiguration.MenuSettings?.MultiInstance != true )
            {
                DdeServer.OnActionReceived -= ThirdParty_OnActionReceived;
                PipeServer.OnActionReceived -= ThirdParty_OnActionReceived;
            }
            
            DdeServer.Dispose();
            PipeServer.Dispose();
            functionPipe.StopListenAsync();
            engineStarted = false;
            Log.LogTrace("Start Engine", "Starting Engine", "Engine stopped");
        }

        private void OnVerifyConnection(object sender, EventArgs e)
        {
            Log.LogTrace("Engine", "Verify Connection", "Updating Automation List");
            connection.GetMachineConfiguration();
            autos = new AutosManager(string.Empty, connection.AgilityDataManagement.AgilityConfiguration.MachineSettings.GetAllAutomations(), connection);
            // Both holders receive the new instance; without these assignments they would keep the
            // list from before the verify.
            DdeServer.autosManager = autos;
            functionPipeServer.Autos = autos;
            Log.LogTrace("Engine", "Verify Connection", "Automation List Updated");
        }

        /// <summary>
        /// Event fired when an event is received from ThirdParty API calls
        /// For each active Intercommunication client (from memory), we will write
        /// to their Agility.action file and let it be executed
        /// </summary>
        private void ThirdParty_OnActionReceived(object sender, ActionEventArgs e)
        {
            Log.LogTrace("ThirdParty", "Connection Request", $"{e.Action} requested through {sender.GetType().Name}");
            try
            {
                // Serialized and encrypted once, so every instance gets the same text, which
                // ClientEngine decrypts with MenuAgilityEncryption and deserializes back into
                // ActionEventArgs.
                var text = MenuAgilityEncryption.Encrypt(JsonConvert.SerializeObject(e));
                // Refreshed so InstancesDictionary includes instances registered since the last
                // read.
                connection.AgilityDataManagement.Refresh();
                foreach ( var instance in connection.AgilityDataManagement.AgilityConfiguration.MenuSettings.InstancesDictionary )
                {
                    try
                    {
                        // Values are process ids; an exited process is skipped, and GetProcessById
                        // throws for an id with no running process, which the catch also turns
                        // into a skip.
                        if ( Process.GetProcessById(instance.Value).HasExited ) continue;
                    }
                    catch ( Exception )
                    {
                        continue;
                    }

                    Log.LogTrace("ThirdParty", "Instance Detected", $"Instance id {instance.Value}");
                    // The key fills IntercommunicationActionPath. A write failure leaves the loop
                    // for the outer catch, so later instances get nothing in that pass.
                    File.WriteAllText(string.Format(ConstantsUtility.IntercommunicationActionPath, instance.Key), text);
                }
            }
            catch ( Exception exception )
            {
                Log.LogMyEvent("ThirdParty", "OnActionReceived", exception, Log.LogSeverity.Error);
            }
        }

        /// <summary>
        /// Event fired when a new key is added on the Sahred Variables list (<see cref="DdeManager.VarList"/>)
        /// </summary>
        private void VarListOnAddKey(object sender, EventArgs e)
        {
            try
            {
                if ( !Directory.Exists(dataIniLocation) ) Directory.CreateDirectory(dataIniLocation);
                // The whole file is rebuilt from VarList on every added key; for example, VarList
                // {A: 1} gives the header line followed by A= and the AES-encrypted 1.
                var fileContent = "[SHARED]";
                foreach ( var data in DdeManager.VarList )
                    fileContent += $"{Environment.NewLine}{data.Key}={AesEncrypt(data.Value, passwordSalt)}";
                File.WriteAllText(dataIniLocation + "\\shared.ini", fileContent);
            }
            catch ( Exception exception )
            {
                Log.LogMyEvent("VarListOnAddKey", "WriteToFile", exception, Log.LogSeverity.Error);
            }
        }

        private string GetMenuVersion()
        {
            try
            {
                var menuExe = $@"{AppDomain.CurrentDomain.BaseDirectory}Menu_Agility.exe";
                if ( !File.Exists(menuExe) ) throw new Exception("Menu Agility does not exists");
                
                var fileNums = FileVersionInfo.GetVersionInfo(menuExe).FileVersion.Split('.');
                return $"{fileNums[0]}.{fileNums[1]}";
            }
            catch ( Exception e )
            {
                Log.LogMyEvent("GetMenuVersion", "Get Version From Exe", e, Log.LogSeverity.Error);
                return string.Empty;
            }
        }
    }
}

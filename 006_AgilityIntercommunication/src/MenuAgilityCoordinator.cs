/*
 * Coordinates the menu side of the intercommunication. Start creates one MenuDdeServer and a
 * PipeCommandHandler that reads through that same server, wires both to one reload handler, and
 * wires both to one action handler unless multi-instance is explicitly enabled; it then starts a
 * separate function pipe. Each action is serialized, encrypted once and written as a file for
 * every live registered instance. Every change to the static stored-value table rewrites an
 * encrypted file on disk. Stop must follow Start and undoes the same subscriptions before
 * disposing both servers.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using AgilityFramework;
using AgilityFramework.Automation;
using AgilityFramework.EventArgs;
using AgilityFramework.PipeManager;
using AgilityFramework.Utility;
using AgilityLog;
using AgilityPipeServer;
using AgilityTransversal.Cryptograpy;
using FuntionsPipeInterface;
using Newtonsoft.Json;

public sealed class MenuAgilityCoordinator
{
    private readonly ServerPipe2<IFunctionPipeServer> functionPipe;
    private bool isStarted;
    private AutosManager autos;
    private readonly string proxyUrl;
    private readonly AgilityConnection connection;
    private readonly string storageDirectory = string.Concat(ConstantsUtility.BaseDirectoryLocation, StringResolver.Decode(-896876460));
    /// <summary>
    /// AES key for stored values: a fixed resolved prefix joined with the machine name, so the key
    /// differs between machines with different MachineName values.
    /// </summary>
    private readonly string encryptionKey = string.Concat(StringResolver.Decode(-896876445), ConstantsUtility.MachineName);

    public MenuAgilityCoordinator(Log log, AutosManager autos, string proxyUrl, AgilityConnection connection)
    {
        this.autos = autos;
        this.proxyUrl = proxyUrl;
        this.connection = connection;
        Log = log;
        // The function pipe name appends a resolved suffix to the ServerMenuAgility name that
        // PipeCommandHandler uses unchanged; FunctionPipeServer receives the autos instance passed
        // to this constructor.
        functionPipe = new ServerPipe2<IFunctionPipeServer>(PipeServerName.ServerMenuAgility + StringResolver.Decode(-896876406), Log, new FunctionPipeServer(Log, this.connection, this.autos));
    }

    private MenuDdeServer DdeServer { get; set; }

    private PipeCommandHandler PipeHandler { get; set; }

    private Log Log { get; }

    public void Start()
    {
        // IsLicensed, ProxyUrl and Version are captured once here; OnReloadRequested does not
        // update them.
        var server = new MenuDdeServer(ConstantsUtility.MenuAgilityDdeServer, ref autos, connection);
        DdeServer = server;
        DdeServer.Register();
        DdeServer.ProxyUrl = proxyUrl;
        DdeServer.IsLicensed = connection.AgilityDataManagement.AgilityConfiguration.MachineSettings.HasLicense;
        DdeServer.Version = GetVersion();
        // The handler answers its get requests from this same server instance, so pipe and DDE
        // clients see the same license, version, proxy and stored values.
        PipeHandler = PipeCommandHandler.Create(Log, ref server);
        DdeServer.ReloadRequested += OnReloadRequested;
        PipeHandler.ReloadRequested += OnReloadRequested;
        // A null MenuSettings or a MultiInstance of null or false all subscribe; only an explicit
        // true leaves actions unhandled by this coordinator.
        if (connection.AgilityDataManagement.AgilityConfiguration.MenuSettings?.MultiInstance != true)
        {
            DdeServer.ActionReceived += OnActionReceived;
            PipeHandler.ActionRequested += OnActionReceived;
        }
        // StoredValues is static, so this handler fires for values set through either DDE or the
        // pipe; Stop removes it again.
        MenuDdeServer.StoredValues.AddChangedHandler(OnStoredValuesChanged);
        functionPipe.StartListenAsync();
        isStarted = true;
        Log.LogTrace(StringResolver.Decode(-896876414), StringResolver.Decode(-896876399), StringResolver.Decode(-896876357));
    }

    public void Stop()
    {
        // Stop without a prior Start throws instead of dereferencing the still-null DdeServer and
        // PipeHandler.
        if (!isStarted)
        {
            throw new Exception(StringResolver.Decode(-896876348));
        }
        DdeServer.ReloadRequested -= OnReloadRequested;
        PipeHandler.ReloadRequested -= OnReloadRequested;
        if (connection.AgilityDataManagement.AgilityConfiguration.MenuSettings?.MultiInstance != true)
        {
            DdeServer.ActionReceived -= OnActionReceived;
            PipeHandler.ActionRequested -= OnActionReceived;
        }
        MenuDdeServer.StoredValues.RemoveChangedHandler(OnStoredValuesChanged);
        DdeServer.Dispose();
        PipeHandler.Dispose();
        isStarted = false;
        functionPipe.StopListenAsync();
        Log.LogTrace(StringResolver.Decode(-896876414), StringResolver.Decode(-896876399), StringResolver.Decode(-896876277));
    }

    private void OnReloadRequested(object sender, EventArgs e)
    {
        Log.LogTrace(StringResolver.Decode(-896876260), StringResolver.Decode(-896876247), StringResolver.Decode(-896876239));
        // Machine configuration is reloaded first, so the new AutosManager is built from the
        // current list of all automations and stored in this coordinator's autos field.
        connection.GetMachineConfiguration();
        autos = new AutosManager(string.Empty, connection.AgilityDataManagement.AgilityConfiguration.MachineSettings.GetAllAutomations(), connection);
        Log.LogTrace(StringResolver.Decode(-896876260), StringResolver.Decode(-896876247), StringResolver.Decode(-896876208));
    }

    private void OnActionReceived(object sender, ActionEventArgs e)
    {
        Log.LogTrace(StringResolver.Decode(-896876174), StringResolver.Decode(-896876157), string.Format(StringResolver.Decode(-896876120), e.Action, sender.GetType().Name));
        try
        {
            // Serialized and encrypted once, before the loop, so every instance receives identical
            // content.
            string payload = ServiceEncryption.MenuAgilityEncryption.Encrypt(JsonConvert.SerializeObject(e), string.Empty);
            // Refresh runs before InstancesDictionary is read, so the instance list comes from
            // freshly loaded data; a null MenuSettings makes the access throw into the outer
            // catch.
            connection.AgilityDataManagement.Refresh();
            foreach (KeyValuePair<string, int> instance in connection.AgilityDataManagement.AgilityConfiguration.MenuSettings.InstancesDictionary)
            {
                try
                {
                    // Each entry maps a key used in the file path to a process id; an exited
                    // process, or an id for which GetProcessById throws because no such process
                    // exists, is skipped.
                    if (Process.GetProcessById(instance.Value).HasExited)
                    {
                        continue;
                    }
                }
                catch (Exception)
                {
                    continue;
                }
                Log.LogTrace(StringResolver.Decode(-896876174), StringResolver.Decode(-896876088), StringResolver.Decode(-896876080) + instance.Value.ToString());
                // One file per live instance, its path made by substituting the instance key into
                // IntercommunicationActionPath; an existing file is overwritten.
                File.WriteAllText(string.Format(ConstantsUtility.IntercommunicationActionPath, instance.Key), payload);
            }
        }
        catch (Exception ex)
        {
            // A failure in serialization, refresh or any write ends the loop and is only logged;
            // whoever raised the action sees no exception.
            Log.LogMyEvent(StringResolver.Decode(-896876174), StringResolver.Decode(-896876057), ex, Log.LogSeverity.Error);
        }
    }

    private void OnStoredValuesChanged(object sender, EventArgs e)
    {
        try
        {
            if (!Directory.Exists(storageDirectory))
            {
                Directory.CreateDirectory(storageDirectory);
            }
            // The file is rebuilt from scratch: a resolved header, then one line per stored value
            // made of the key in clear, a resolved separator and the AES-encrypted value.
            string content = StringResolver.Decode(-896876018);
            foreach (KeyValuePair<string, string> storedValue in MenuDdeServer.StoredValues)
            {
                content = content + Environment.NewLine + storedValue.Key + StringResolver.Decode(-896876007) + ServiceEncryption.AesEncrypt(storedValue.Value, encryptionKey);
            }
            // WriteAllText replaces the previous file, so after each successful run it mirrors the
            // whole current table rather than accumulating changes.
            File.WriteAllText(storageDirectory + StringResolver.Decode(-896876015), content);
        }
        catch (Exception ex)
        {
            Log.LogMyEvent(StringResolver.Decode(-896875993), StringResolver.Decode(-896875959), ex, Log.LogSeverity.Error);
        }
    }

    private string GetVersion()
    {
        try
        {
            string path = AppDomain.CurrentDomain.BaseDirectory + StringResolver.Decode(-896875937);
            if (!File.Exists(path))
            {
                throw new Exception(StringResolver.Decode(-896875930));
            }
            // A missing file, a null FileVersion, or one with fewer than two parts all end in the
            // catch, and the version becomes an empty string.
            string[] parts = FileVersionInfo.GetVersionInfo(path).FileVersion.Split(new char[] { '.' });
            return parts[0] + StringResolver.Decode(-896875899) + parts[1];
        }
        catch (Exception ex)
        {
            Log.LogMyEvent(StringResolver.Decode(-896875875), StringResolver.Decode(-896875866), ex, Log.LogSeverity.Error);
            return string.Empty;
        }
    }
}

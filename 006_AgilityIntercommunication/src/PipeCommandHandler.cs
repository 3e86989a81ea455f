/*
 * Serves the named pipe opened under PipeServerName.ServerMenuAgility, answering each request
 * dictionary through Server.Response. A type field selects get, set or action. Gets read state
 * held by the MenuDdeServer passed to Create, and sets replace a value in the shared stored-value
 * table. Actions raise the same kinds of notifications as the DDE topics or run one of two service
 * commands. A missing field or unknown type becomes a logged error and an error reply rather than
 * an exception for the pipe server.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.ServiceProcess;
using AgilityFramework.EventArgs;
using AgilityFramework.PipeManager;
using AgilityFramework.Utility;
using AgilityLog;
using AgilityTransversal.Cryptograpy;

public sealed class PipeCommandHandler : IDisposable
{
    public readonly PipeServer Server;
    private readonly MenuDdeServer ddeServer;
    public EventHandler<ActionEventArgs> ActionRequested;
    public Log Log;
    public EventHandler<EventArgs> ReloadRequested;

    /// <summary>
    /// Private so that instances come from Create; listening starts inside the constructor, after
    /// OnPipeAction is attached.
    /// </summary>
    private PipeCommandHandler(PipeServer server, Log log, ref MenuDdeServer ddeServer)
    {
        Server = server;
        Log = log;
        this.ddeServer = ddeServer;
        Server.PipeAction += OnPipeAction;
        Server.Listen();
    }

    public static PipeCommandHandler Create(Log log, ref MenuDdeServer ddeServer)
    {
        return new PipeCommandHandler(new PipeServer(PipeServerName.ServerMenuAgility), log, ref ddeServer);
    }

    public void Dispose()
    {
        Server.Dispose();
    }

    private void OnPipeAction(Dictionary<string, string> request)
    {
        string response = string.Empty;
        try
        {
            Log.LogTrace(StringResolver.Decode(-896875294), StringResolver.Decode(-896875250), StringResolver.Decode(-896875247));
            // Lower-cased, so request types match in any case; a missing type field throws
            // KeyNotFoundException into the catch.
            string requestType = request[StringResolver.Decode(-896875208)].ToLower();
            Log.LogTrace(StringResolver.Decode(-896875294), StringResolver.Decode(-896875211), requestType + StringResolver.Decode(-896875182));
            if (requestType == StringResolver.Decode(-896875163))
            {
                response = HandleGet(request);
            }
            else if (requestType == StringResolver.Decode(-896875149))
            {
                HandleSet(request);
                // Set and action requests reply with the same fixed acknowledgement; only gets
                // return data.
                response = StringResolver.Decode(-896875109);
            }
            else if (requestType == StringResolver.Decode(-896875127))
            {
                HandleAction(request);
                response = StringResolver.Decode(-896875109);
            }
            else
            {
                throw new NotSupportedException();
            }
        }
        catch (Exception ex)
        {
            Log.LogError(StringResolver.Decode(-896875294), StringResolver.Decode(-896875120), ex.Message);
            response = StringResolver.Decode(-896875073);
        }
        // Reached on both success and failure, so the client receives one reply unless a service
        // command has ended the process first.
        Server.Response(response);
    }

    private string HandleGet(Dictionary<string, string> request)
    {
        // Keys are upper-cased here, while MenuDdeServer.OnRequest compares them as sent; both use
        // the same resolved key strings.
        string key = request[StringResolver.Decode(-896875061)].ToUpper();
        if (key == StringResolver.Decode(-896875494) || key == StringResolver.Decode(-896875480))
        {
            return ddeServer.IsLicensed.ToString();
        }
        if (key == StringResolver.Decode(-896875065))
        {
            // Settings are refreshed before they are read; credentials are returned only when
            // UserSettings exists and reports success, joined by a resolved separator and
            // encrypted with InternalEncryption, otherwise as an empty string.
            ddeServer.Connection.AgilityDataManagement.Refresh();
            var user = ddeServer.Connection.AgilityDataManagement.AgilityConfiguration.UserSettings;
            if (user != null && user.success)
            {
                return ServiceEncryption.InternalEncryption.Encrypt(string.Concat(user.Username, StringResolver.Decode(-896875021), user.Password));
            }
            return string.Empty;
        }
        if (key == StringResolver.Decode(-896875458))
        {
            return ddeServer.IsMultiInstance.ToString();
        }
        if (key == StringResolver.Decode(-896875453))
        {
            return ddeServer.Version;
        }
        if (key == StringResolver.Decode(-896875414))
        {
            return ddeServer.ProxyUrl;
        }
        if (key == StringResolver.Decode(-896875398))
        {
            Log.LogInfo(StringResolver.Decode(-896875000), StringResolver.Decode(-896874978), StringResolver.Decode(-896874962));
            return ddeServer.Autos.ExistAuto(request[StringResolver.Decode(-896874916)]).ToString();
        }
        if (key == StringResolver.Decode(-896875028))
        {
            // A missing stored name returns a fixed resolved string instead of throwing.
            if (MenuDdeServer.StoredValues.ContainsKey(request[StringResolver.Decode(-896874899)]))
            {
                return MenuDdeServer.StoredValues[request[StringResolver.Decode(-896874899)]];
            }
            return StringResolver.Decode(-896874885);
        }
        throw new NotSupportedException();
    }

    private void HandleSet(Dictionary<string, string> request)
    {
        // Only one resolved key is accepted, compared exactly with no case change; anything else
        // throws NotSupportedException into OnPipeAction's catch.
        if (request[StringResolver.Decode(-896875061)] == StringResolver.Decode(-896874870))
        {
            if (MenuDdeServer.StoredValues.ContainsKey(request[StringResolver.Decode(-896874899)]))
            {
                // Remove then AddAndNotify, as in MenuDdeServer.StoreValue, so a replaced value
                // still raises Changed and reaches any subscribed handler.
                MenuDdeServer.StoredValues.Remove(request[StringResolver.Decode(-896874899)]);
            }
            MenuDdeServer.StoredValues.AddAndNotify(request[StringResolver.Decode(-896874899)], request[StringResolver.Decode(-896874855)]);
            return;
        }
        throw new NotSupportedException();
    }

    private void HandleAction(Dictionary<string, string> request)
    {
        // The action commands use the same resolved strings as the reserved DDE topics, so both
        // channels raise the same action kinds.
        string command = request[StringResolver.Decode(-896875061)];
        if (command == StringResolver.Decode(-896875769))
        {
            var actionArgs = new ActionEventArgs(AgilityActions.RunAutomation)
            {
                Name = request[StringResolver.Decode(-896874916)],
                Command = request[StringResolver.Decode(-896875061)]
            };
            // Arguments come from numbered fields starting at index 0 and stop at the first gap:
            // fields for 0, 1 and 3 yield only 0 and 1, each prefixed by a resolved separator.
            string arguments = string.Empty;
            for (int index = 0; request.ContainsKey(string.Format(StringResolver.Decode(-896874786), index)); index++)
            {
                arguments = arguments + StringResolver.Decode(-896874810) + request[string.Format(StringResolver.Decode(-896874786), index)];
            }
            actionArgs.Args = arguments;
            ActionRequested?.Invoke(this, actionArgs);
        }
        else if (command == StringResolver.Decode(-896875734))
        {
            ActionRequested?.Invoke(this, new ActionEventArgs(AgilityActions.ShowMenu));
        }
        else if (command == StringResolver.Decode(-896875725))
        {
            // The text to execute comes from its own request field, not from the command key.
            ActionRequested?.Invoke(this, new ActionEventArgs(AgilityActions.ExecuteCommand) { Command = request[StringResolver.Decode(-896874773)] });
        }
        else if (command == StringResolver.Decode(-896875682))
        {
            ReloadRequested?.Invoke(this, EventArgs.Empty);
        }
        else if (!HandleServiceCommand(command))
        {
            // A command that is neither a known action nor a service command throws into
            // OnPipeAction's catch.
            throw new NotSupportedException();
        }
    }

    /// <summary>
    /// Runs the two execute commands that hand the service over; false when the command is neither.
    /// </summary>
    public static bool HandleServiceCommand(string command)
    {
        // First command: if an executable exists in the base directory, it is started with the
        // argument SingleInstanceApp treats as its wait signal; the service is then stopped unless
        // it is already stopped or stopping.
        if (command == StringResolver.Decode(-896874859))
        {
            if (File.Exists(ConstantsUtility.BaseDirectoryLocation + StringResolver.Decode(-896874778)))
            {
                Process.Start(ConstantsUtility.BaseDirectoryLocation + StringResolver.Decode(-896874778), StringResolver.Decode(-896876530));
            }
            var service = new ServiceController(StringResolver.Decode(-896876519));
            if (service.Status != ServiceControllerStatus.Stopped && service.Status != ServiceControllerStatus.StopPending)
            {
                service.Stop();
            }
        }
        else if (command == StringResolver.Decode(-896874817))
        {
            // Second command: the service is started only if it is stopped or stopping, then the
            // current process ends, so OnPipeAction never sends a reply for this request.
            var service = new ServiceController(StringResolver.Decode(-896876519));
            if (service.Status == ServiceControllerStatus.Stopped || service.Status == ServiceControllerStatus.StopPending)
            {
                service.Start();
            }
            Environment.Exit(Environment.ExitCode);
        }
        else
        {
            return false;
        }
        return true;
    }
}

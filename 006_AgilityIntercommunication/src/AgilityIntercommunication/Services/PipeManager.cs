/*
 * Wraps a named pipe server and answers its messages, each a string dictionary whose Action
 * selects get, set or execute. Get reads status values and the automation list from the shared
 * DdeManager, and variables from the static VarList. Set writes VarList, and execute raises the
 * same action and verify events the DDE server raises. Instances come only from GetPipeManager,
 * which starts listening during construction, and each message gets one reply: the value, OK, or
 * ERROR.
 */
using System;
using System.Collections.Generic;
using AgilityFramework;
using AgilityFramework.EventArgs;
using AgilityFramework.PipeManager;
using AgilityIntercommunication.Utility;
using AgilityLog;

namespace AgilityIntercommunication.Services
{
    public class PipeManager : IDisposable
    {
        public readonly PipeServer PipeServer;
        /// <summary>
        /// Held so get requests read the license, proxy, version and automation list the owner sets
        /// on the DDE server, including an automation list replaced later.
        /// </summary>
        private readonly DdeManager dde;
        public EventHandler<ActionEventArgs> OnActionReceived;
        public Log Log;
        public EventHandler<EventArgs> OnVerifyConnection;

        private PipeManager(PipeServer pipeServer, Log log, ref DdeManager dde)
        {
            PipeServer = pipeServer;
            Log = log;
            this.dde = dde;
            // The handler is attached before Listen, so messages received once listening starts
            // already have a handler.
            PipeServer.PipeAction += ExecuteProcessHandler;
            PipeServer.Listen();
        }

        public static PipeManager GetPipeManager(Log logInstance, ref DdeManager dde)
        {
            return new PipeManager(new PipeServer(PipeServerName.ServerMenuAgility), logInstance, ref dde);
        }

        public void Dispose()
        {
            PipeServer.Dispose();
        }

        /// <summary>
        /// Handler to handle the three type of request
        /// </summary>
        /// <param name="args">Arguments to process</param>
        private void ExecuteProcessHandler(Dictionary<string, string> args)
        {
            string response = "";
            try
            {
                Log.LogTrace("ExecuteProcessHandler", "Incoming Message", "Message received");
                // Action is matched case-insensitively; a missing Action key throws and the reply
                // is ERROR.
                var action = args["Action"].ToLower();
                Log.LogTrace("ExecuteProcessHandler", "Identifying action", $"{action} action received");
                switch ( action )
                {
                    case "get":
                        response = GetRequest(args);
                        break;
                    case "set":
                        SetRequest(args);
                        response = "OK";
                        break;
                    case "execute":
                        ExecuteRequest(args);
                        response = "OK";
                        break;
                    default:
                        throw new NotSupportedException();
                }
            }
            catch (Exception e)
            {
                Log.LogError("ExecuteProcessHandler", "Unexpected Exception", e.Message);
                // Unknown actions or topics, missing keys and handler failures all reply ERROR.
                response = "ERROR";
            }

            // Sent after either the switch or the catch, so each message is answered once.
            PipeServer.Response(response);
        }

        /// <summary>
        /// Handler that responsible to get the request requested (by Topic)
        /// </summary>
        /// <param name="args">Arguments of the message we received</param>
        /// <returns>Response with the action value</returns>
        private string GetRequest(Dictionary<string, string> args)
        {
            // Get topics are upper-cased, unlike set and execute topics, which must match exactly.
            var topic = args["Topic"].ToUpper();
            switch ( topic )
            {
                case "AGT_LICENCE":
                case "AGT_LICENSE":
                    return dde.AgtLicense.ToString();
                case "AGT_GETCREDENTIALS":
                    // Refreshed so the credentials reflect the latest stored settings.
                    dde.connection.AgilityDataManagement.Refresh();
                    var credentials = dde.connection.AgilityDataManagement.AgilityConfiguration.UserSettings;
                    if ( credentials == null || !credentials.success ) return string.Empty;
                    // The reply is the username and password joined by <> and then encrypted; a
                    // null or unsuccessful settings object gives an empty reply instead.
                    return AgilityTransversal.Cryptograpy.ServiceEncryption.InternalEncryption.Encrypt($"{credentials.Username}<>{credentials.Password}");
                case "AGT_ISTRAINING":
                    return dde.AgtIsTraining.ToString();
                case "AGT_MENU_VERSION":
                    return dde.AgtMenuVersion;
                case "AGT_PROXY":
                    return dde.AgtProxy;
                case "AGT_AUTOEXIST":
                    Log.LogInfo("PipeManager", "AutoExist", "License check requested through PipeManager");
                    return dde.autosManager.ExistAuto(args["Automation"]).ToString();
                case "AGT_GETVALUE":
                    // A missing key gives -NODATA-, the same marker the DDE server returns.
                    if (!DdeManager.VarList.ContainsKey(args["Key"])) return "-NODATA-";
                    return DdeManager.VarList[args["Key"]];
                default:
                    throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Handler that responsible of setting (when the topic matches)
        /// </summary>
        /// <param name="args">Arguments of the message we received</param>
        private void SetRequest(Dictionary<string, string> args)
        {
            var topic = args["Topic"];
            switch ( topic )
            {
                case "AGT_SETVALUE":
                    // Remove and then Add mirrors DdeManager.SaveVar, so OnAddKey fires even when
                    // a key is overwritten.
                    if ( DdeManager.VarList.ContainsKey(args["Key"]) )
                        DdeManager.VarList.Remove(args["Key"]);
                    DdeManager.VarList.Add(args["Key"], args["Value"]);
                    break;
                default:
                    throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Handle the execute request by performing an action that matches the topic.
        /// </summary>
        /// <param name="args">Arguments of the message we received</param>
        private void ExecuteRequest(Dictionary<string, string> args)
        {
            var topic = args["Topic"];
            switch ( topic )
            {
                case "AGT_OPENAUTO":
                    var actionArgs = new ActionEventArgs(AgilityActions.ExecuteAutomation) { Name = args["Automation"], Command = args["Topic"] };
                    var strArgs = "";
                    var index = 0;
                    while ( args.ContainsKey($"Arg{index}") ) strArgs += $" {args[$"Arg{index++}"]}";
                    actionArgs.Args = strArgs;
                    OnActionReceived?.Invoke(this, actionArgs);
                    break;
                case "AGT_UPDATEALLAUTOS":
                    OnActionReceived?.Invoke(this, new ActionEventArgs(AgilityActions.RefreshAutomationsList));
                    break;
                case "AGT_SENDNOTIFICATION":
                    // The notification text comes from the Args key, not from numbered arguments.
                    OnActionReceived?.Invoke(this, new ActionEventArgs(AgilityActions.SendNotification) { Command = args["Args"] });
                    break;
                case "AGT_VERIFY":
                    OnVerifyConnection?.Invoke(this, EventArgs.Empty);
                    break;
                default:
                    // Topics not listed here are passed to PipeCommandHandler; a false result
                    // becomes an ERROR reply.
                    if ( !PipeCommandHandler.HandleServiceCommand(topic) ) throw new NotSupportedException();
                    break;
            }
        }
    }
}

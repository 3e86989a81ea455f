/*
 * Acts as a DDE server. Execute calls either store shared variables or raise action and verify
 * events, and request calls return status values or stored variables as null-terminated UTF-16
 * text. VarList is static, so all instances and the pipe manager share one store, and each save
 * goes through its Add, so OnAddKey fires. The Agt fields are set by the owner after construction
 * and are read both here and by the pipe manager.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Newtonsoft.Json.Linq;
using NDde.Server;
using AgilityFramework;
using AgilityFramework.Automation;
using AgilityFramework.EventArgs;
using AgilityIntercommunication.Utility;
using AgilityLog;

namespace AgilityIntercommunication.Services
{
    /// <summary>
    /// Class to Encapsulate an Agil DDE Server
    /// </summary>
    public class DdeManager : DdeServer
    {
        protected readonly Log Log;
        public AutosManager autosManager;
        public readonly AgilityConnection connection;
        public bool AgtLicense;
        public readonly bool AgtIsTraining;
        public string AgtMenuVersion = "";
        public string AgtProxy = "";
        public EventHandler<ActionEventArgs> OnActionReceived;
        public EventHandler<EventArgs> OnVerifyConnection;

        /// <summary>Dictionary for saving the requested variables by ddeServer</summary>
        public static readonly AgilityVarDictionary<string, string> VarList = new AgilityVarDictionary<string, string>();

        /// <summary>
        /// Creates an instance of an Agility DDE Server
        /// </summary>
        /// <param name="service">Service name.</param>
        /// <param name="autosManager"></param>
        /// <param name="connection"></param>
        public DdeManager(string service, ref AutosManager autosManager, AgilityConnection connection) : base(service)
        {
            Log = new Log(Log.AgilityApplication.AgilityDde);
            this.autosManager = autosManager;
            this.connection = connection;
        }

        /// <summary>
        /// Event fired when a client executes a call.
        /// </summary>
        protected override ExecuteResult OnExecute(DdeConversation conversation, string command)
        {
            // Any topic other than the four command topics is treated as a variable name, with the
            // command text as its value; for example, topic X with command 5 stores X=5.
            if ( conversation.Topic != "AGT_OPENAUTO" && conversation.Topic != "AGT_UPDATEALLAUTOS" && conversation.Topic != "AGT_SENDNOTIFICATION" && conversation.Topic != "AGT_VERIFY" )
            {
                SaveVar(conversation.Topic, command);
            }
            else
            {
                // An AGT_OPENAUTO command that fails the variable check falls past the other topic
                // tests into the final else, where it is parsed as an automation request.
                if ( conversation.Topic == "AGT_OPENAUTO" && ValidateAgtVar(command, out string varName, out string varValue) )
                {
                    SaveVar(varName, varValue);
                }
                else if ( conversation.Topic == "AGT_UPDATEALLAUTOS" )
                {
                    ExecuteAction(new ActionEventArgs(AgilityActions.RefreshAutomationsList));
                }
                else if ( conversation.Topic == "AGT_SENDNOTIFICATION" )
                {
                    ExecuteAction(new ActionEventArgs(AgilityActions.SendNotification) { Command = command });
                }
                else if ( conversation.Topic == "AGT_VERIFY" )
                {
                    OnVerifyConnection?.Invoke(this, EventArgs.Empty);
                }
                else
                {
                    try
                    {
                        Log.LogEvent("Received Command", "Parsing Command", command, Log.LogSeverity.Trace);

                        var token = JObject.Parse(command);
                        if ( token.HasValues )
                        {
                            // Command holds the topic, which reaches this branch only as
                            // AGT_OPENAUTO.
                            var args = new ActionEventArgs(AgilityActions.ExecuteAutomation)
                            {
                                Command = conversation.Topic,
                                Name = token["auto"].ToString()
                            };
                            // Only an args object is used: each value is wrapped in quotes, with
                            // inner quotes backslash-escaped, and appended after a space, so {x:
                            // a, y: b} gives a leading space, then "a", a space and "b".
                            if ( token["args"] is JObject arguments )
                                foreach ( var element in arguments )
                                    args.Args = $"{args.Args} \"{((string)element.Value).Replace("\"", "\\\"")}\"";

                            ExecuteAction(args);
                        }
                    }
                    catch ( Exception e )
                    {
                        Log.LogEvent("MainModule", "DDeManager", e.Message, Log.LogSeverity.Error);
                        // Invalid JSON or a missing auto property reports NotProcessed; every
                        // other path reports Processed.
                        return ExecuteResult.NotProcessed;
                    }
                }
            }

            return ExecuteResult.Processed;
        }

        /// <summary>
        /// Event fired when a client requests a value.
        /// </summary>
        protected override RequestResult OnRequest(DdeConversation conversation, string item, int format)
        {
            // The first word selects the value; AGT_AUTOEXIST expects the automation name as the
            // second word, and without one the index throws.
            var itemSplit = item.Split(' ');
            switch ( itemSplit[0] )
            {
                case "AGT_LICENCE":
                case "AGT_LICENSE":
                    // bool values render as True or False; every reply ends with a null character.
                    return new RequestResult(Encoding.Unicode.GetBytes(AgtLicense + "\0"));
                case "AGT_ISTRAINING":
                    return new RequestResult(Encoding.Unicode.GetBytes(AgtIsTraining + "\0"));
                case "AGT_MENU_VERSION":
                    return new RequestResult(Encoding.Unicode.GetBytes(AgtMenuVersion + "\0"));
                case "AGT_PROXY":
                    return new RequestResult(Encoding.Unicode.GetBytes(AgtProxy + "\0"));
                case "AGT_AUTOEXIST":
                    Log.LogInfo("DdeManager", "AutoExists", "License check requested through Dde");
                    return new RequestResult(Encoding.Unicode.GetBytes(autosManager.ExistAuto(itemSplit[1]) + "\0"));
                default:
                    // Other items are answered from VarList by the conversation topic, not by the
                    // item; an unknown topic returns -NODATA-.
                    if ( !VarList.Keys.Any(t => t == conversation.Topic) )
                        return new RequestResult(Encoding.Unicode.GetBytes("-NODATA-\0"));
                    break;
            }

            return new RequestResult(Encoding.Unicode.GetBytes(VarList[conversation.Topic] + "\0"));
        }

        /// <summary>
        /// Stores a variable on the <see cref="VarList"/> dictionary.
        /// </summary>
        /// <param name="key">Key of the variable</param>
        /// <param name="command">Value of the variable</param>
        public static void SaveVar(string key, string command)
        {
            // Removing first lets an existing key be replaced through Add, so OnAddKey fires on
            // every save, overwrites included.
            if ( VarList.ContainsKey(key) ) VarList.Remove(key);
            VarList.Add(key, command);
        }

        /// <summary>
        /// Parse an Dde command and validate if contains an AGT_VAR
        /// </summary>
        /// <param name="ddeCommand">Dde command</param>
        /// <param name="key">Variable name</param>
        /// <param name="value">Variable Value</param>
        /// <returns></returns>
        private bool ValidateAgtVar(string ddeCommand, out string key, out string value)
        {
            key = "";
            value = "";
            try
            {
                // These text checks skip JSON parsing for commands that cannot be variable
                // assignments; the auto value is checked again after parsing.
                if ( !ddeCommand.ToLower().Contains("agt_var_") ) return false;

                if ( !ddeCommand.ToLower().Contains("item0") ) return false;

                var parsed = JObject.Parse(ddeCommand);

                key = parsed.SelectToken("auto").ToString();
                if ( !key.ToLower().Contains("agt_var_") ) return false;

                // A missing args.item0 makes SelectToken return null, so ToString throws, and the
                // catch turns that into false with both outputs reset.
                value = parsed.SelectToken("args.item0").ToString();
                return true;
            }
            catch ( Exception )
            {
                key = "";
                value = "";
                return false;
            }
        }

        /// <summary>
        /// Raises <see cref="OnActionReceived"/> with the given action.
        /// Any error will be managed by the callee
        /// </summary>
        public void ExecuteAction(ActionEventArgs e)
        {
            OnActionReceived?.Invoke(this, e);
        }
    }
}

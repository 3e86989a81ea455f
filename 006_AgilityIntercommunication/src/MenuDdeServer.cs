/*
 * A DDE server acting as the menu's command and query endpoint. Execute commands on three of four
 * reserved topics raise show-menu, execute-command or reload notifications; the first reserved
 * topic stores a value when its text passes TryParseStoredValue, and otherwise its JSON becomes an
 * automation run. Any other topic stores the command text under the topic name. Requests answer
 * license, multi-instance, version, proxy and automation-existence queries, and otherwise return
 * the value stored under the conversation topic, all as UTF-16 bytes. StoredValues is static, so
 * every instance and PipeCommandHandler share one table.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using AgilityFramework;
using AgilityFramework.Automation;
using AgilityFramework.EventArgs;
using AgilityLog;
using NDde.Server;
using Newtonsoft.Json.Linq;

public sealed class MenuDdeServer : DdeServer
{
    protected readonly Log Log;
    public readonly AutosManager Autos;
    public readonly AgilityConnection Connection;
    public bool IsLicensed;
    public readonly bool IsMultiInstance;
    /// <summary>
    /// Plain delegate fields rather than events: subscribers attach with += and RaiseAction calls
    /// them synchronously inside OnExecute.
    /// </summary>
    public EventHandler<ActionEventArgs> ActionReceived;
    public EventHandler<EventArgs> ReloadRequested;
    public string Version = string.Empty;
    public string ProxyUrl = string.Empty;

    /// <summary>
    /// Shared by all instances; values are replaced through StoreValue or HandleSet so that the
    /// Changed notification fires.
    /// </summary>
    public static readonly ObservableDictionary<string, string> StoredValues = new ObservableDictionary<string, string>();

    public MenuDdeServer(string service, ref AutosManager autos, AgilityConnection connection) : base(service)
    {
        Log = new Log(Log.AgilityApplication.MenuAgility, false, null, string.Empty);
        Autos = autos;
        Connection = connection;
    }

    protected override ExecuteResult OnExecute(DdeConversation conversation, string command)
    {
        // Any topic outside the four reserved ones is treated as a value name, and the command
        // text is stored under it.
        if (conversation.Topic != StringResolver.Decode(-896875769) && conversation.Topic != StringResolver.Decode(-896875734) && conversation.Topic != StringResolver.Decode(-896875725) && conversation.Topic != StringResolver.Decode(-896875682))
        {
            StoreValue(conversation.Topic, command);
        }
        else
        {
            string name, value;
            // When the first reserved topic carries text that TryParseStoredValue rejects, no
            // later branch matches, and control reaches the final else, which treats the text as
            // an automation request.
            if (conversation.Topic == StringResolver.Decode(-896875769) && TryParseStoredValue(command, out name, out value))
            {
                StoreValue(name, value);
            }
            else if (conversation.Topic == StringResolver.Decode(-896875734))
            {
                RaiseAction(new ActionEventArgs(AgilityActions.ShowMenu));
            }
            else if (conversation.Topic == StringResolver.Decode(-896875725))
            {
                RaiseAction(new ActionEventArgs(AgilityActions.ExecuteCommand) { Command = command });
            }
            else if (conversation.Topic == StringResolver.Decode(-896875682))
            {
                ReloadRequested?.Invoke(this, EventArgs.Empty);
            }
            else
            {
                try
                {
                    Log.LogEvent(StringResolver.Decode(-896875665), StringResolver.Decode(-896875658), command, Log.LogSeverity.Information, string.Empty);
                    // A parse error, a missing name property, or a parameter value that cannot be
                    // cast to string lands in the catch and returns NotProcessed; an empty JSON
                    // object raises nothing but still returns Processed.
                    JObject json = JObject.Parse(command);
                    if (json.HasValues)
                    {
                        var actionArgs = new ActionEventArgs(AgilityActions.RunAutomation)
                        {
                            Command = conversation.Topic,
                            Name = json[StringResolver.Decode(-896875624)].ToString()
                        };
                        // The parameters property is optional; if it is absent or not an object,
                        // the action is raised with Args left unset.
                        var parameters = json[StringResolver.Decode(-896875625)] as JObject;
                        if (parameters != null)
                        {
                            foreach (KeyValuePair<string, JToken> parameter in parameters)
                            {
                                // Each value gets a resolved prefix, has every occurrence of a
                                // second marker replaced, and is then closed with that marker, so
                                // the closing marker cannot occur inside a value; parameter names
                                // are dropped and only their order counts.
                                actionArgs.Args = actionArgs.Args + StringResolver.Decode(-896875614) + ((string)parameter.Value).Replace(StringResolver.Decode(-896875589), StringResolver.Decode(-896875597)) + StringResolver.Decode(-896875589);
                            }
                        }
                        RaiseAction(actionArgs);
                    }
                }
                catch (Exception ex)
                {
                    Log.LogEvent(StringResolver.Decode(-896875576), StringResolver.Decode(-896875559), ex.Message, Log.LogSeverity.Error, string.Empty);
                    return ExecuteResult.NotProcessed;
                }
            }
        }
        return ExecuteResult.Processed;
    }

    /// <summary>
    /// Text is accepted only if its lower-cased form contains two resolved substrings, it parses as
    /// JSON, and the extracted name also contains the first substring; any exception resets both
    /// outputs to empty and returns false.
    /// </summary>
    private bool TryParseStoredValue(string text, out string name, out string value)
    {
        name = string.Empty;
        value = string.Empty;
        try
        {
            if (!text.ToLower().Contains(StringResolver.Decode(-896875538)))
            {
                return false;
            }
            if (!text.ToLower().Contains(StringResolver.Decode(-896875527)))
            {
                return false;
            }
            JObject json = JObject.Parse(text);
            // SelectToken returns null for a missing path, and the ToString call then throws into
            // the catch.
            name = json.SelectToken(StringResolver.Decode(-896875624)).ToString();
            if (!name.ToLower().Contains(StringResolver.Decode(-896875538)))
            {
                return false;
            }
            value = json.SelectToken(StringResolver.Decode(-896875531)).ToString();
            return true;
        }
        catch (Exception)
        {
            name = string.Empty;
            value = string.Empty;
            return false;
        }
    }

    protected override RequestResult OnRequest(DdeConversation conversation, string item, int format)
    {
        // Only the first space-separated word selects the query; the automation-existence query
        // also needs a second word, used as the automation name.
        string[] parts = item.Split(new char[] { ' ' });
        string key = parts[0];
        if (key == StringResolver.Decode(-896875494) || key == StringResolver.Decode(-896875480))
        {
            // Every answer except the not-found reply ends with the same resolved suffix and is
            // encoded with Encoding.Unicode, which is UTF-16 little-endian.
            return new RequestResult(Encoding.Unicode.GetBytes(IsLicensed.ToString() + StringResolver.Decode(-896875378)));
        }
        if (key == StringResolver.Decode(-896875458))
        {
            return new RequestResult(Encoding.Unicode.GetBytes(IsMultiInstance.ToString() + StringResolver.Decode(-896875378)));
        }
        if (key == StringResolver.Decode(-896875453))
        {
            return new RequestResult(Encoding.Unicode.GetBytes(Version + StringResolver.Decode(-896875378)));
        }
        if (key == StringResolver.Decode(-896875414))
        {
            return new RequestResult(Encoding.Unicode.GetBytes(ProxyUrl + StringResolver.Decode(-896875378)));
        }
        if (key == StringResolver.Decode(-896875398))
        {
            Log.LogInfo(StringResolver.Decode(-896875386), StringResolver.Decode(-896875369), StringResolver.Decode(-896875356));
            return new RequestResult(Encoding.Unicode.GetBytes(Autos.ExistAuto(parts[1]).ToString() + StringResolver.Decode(-896875378)));
        }
        // The fallback looks up the conversation topic, not the item, matching OnExecute, which
        // stores unreserved topics under the topic name.
        if (!StoredValues.Keys.Any(storedKey => storedKey == conversation.Topic))
        {
            return new RequestResult(Encoding.Unicode.GetBytes(StringResolver.Decode(-896875310)));
        }
        return new RequestResult(Encoding.Unicode.GetBytes(StoredValues[conversation.Topic] + StringResolver.Decode(-896875378)));
    }

    /// <summary>
    /// Removing first is needed because AddAndNotify calls Dictionary.Add, which throws on an
    /// existing key; Remove itself does not notify, so a replacement raises Changed exactly once.
    /// </summary>
    public static void StoreValue(string name, string value)
    {
        if (StoredValues.ContainsKey(name))
        {
            StoredValues.Remove(name);
        }
        StoredValues.AddAndNotify(name, value);
    }

    public void RaiseAction(ActionEventArgs actionArgs)
    {
        // With no subscribers, for example when multi-instance mode leaves ActionReceived unwired,
        // the action is dropped.
        ActionReceived?.Invoke(this, actionArgs);
    }
}

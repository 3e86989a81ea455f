using System.Collections.Generic;
using System;
using Newtonsoft.Json;
using As400TerminalIntegration;
using As400TerminalIntegration.Models;
using System.CodeDom.Compiler;
using Microsoft.CSharp;
using Properties = AgilityHelpers.Properties;

#pragma warning disable 

/// <summary>
/// Runs the terminal actions sent by the host. One terminal session is shared by all calls, tracked
/// in the static CurrentSession.
/// </summary>
public sealed class TerminalStep : AgilityFramework.PipeManager.PipeProcessStep, IDisposable
{
    /// <summary>
    /// Static so the process watcher can clear it on shutdown. Empty means no session was connected,
    /// and Dispose then skips the disconnect.
    /// </summary>
    public static string CurrentSession = string.Empty;

    public void Dispose()
    {
        // Exceptions are swallowed because this runs during shutdown, just before the process
        // exits.
        try
        {
            if (!string.IsNullOrEmpty(CurrentSession))
            {
                As400TerminalExecutor.DisconnectToSession(CurrentSession);
                As400TerminalExecutor.DisposeObjects();
            }
        }
        catch (Exception)
        {
        }
    }

    public override void ExecuteProcess(Dictionary<string, string> aguments)
    {
        // Set false first so any exception thrown below leaves the reply marked failed. It becomes
        // true only after the switch completes.
        IsSuccess = false;

        // Launch connects on its own after starting the engine. Other actions reconnect only when
        // they name a different session, and actions without a session key reuse the current one.
        if (aguments[Properties.Resources.HostAction] != Properties.Resources.launch && aguments.ContainsKey(Properties.Resources.session) && aguments[Properties.Resources.session] != CurrentSession)
        {
            As400TerminalExecutor.ConnectToSession(aguments[Properties.Resources.session]);
            // Recorded only after the connect returns, so a failed connect is tried again on the
            // next call.
            CurrentSession = aguments[Properties.Resources.session];
        }

        // The request names this step under action and the terminal action under HostAction.
        switch (aguments[Properties.Resources.HostAction])
        {
            case Properties.Resources.launch:
                {
                    DataResponse = As400TerminalExecutor.StartEngine(aguments[Properties.Resources.session_name]);
                    // bool.Parse and int.Parse throw on malformed values, and the caller reports
                    // that as a failed reply.
                    As400TerminalExecutor.DisposeOnExecuteAction = bool.Parse(aguments[Properties.Resources.dispose_on_execute_action]);
                    As400TerminalExecutor.MaxColumnNumber = int.Parse(aguments[Properties.Resources.MaxColumnNumber]);
                    As400TerminalExecutor.ConnectToSession(aguments[Properties.Resources.session]);
                    CurrentSession = aguments[Properties.Resources.session];
                    break;
                }
            case Properties.Resources.disconnect:
                {
                    As400TerminalExecutor.DisconnectToSession(aguments[Properties.Resources.session]);
                    As400TerminalExecutor.DisposeObjects();
                    CurrentSession = string.Empty;
                    break;
                }
            case Properties.Resources.GetCursorPosition:
                {
                    var cursor = As400TerminalExecutor.GetCursorPosition();
                    DataResponse = string.Format(Properties.Resources.Point, cursor.Item1, cursor.Item2);
                    break;
                }
            case Properties.Resources.GetScreen:
                {
                    DataResponse = As400TerminalExecutor.GetScreen(JsonConvert.DeserializeObject<IEnumerable<As400ScreenRecognition>>(aguments[Properties.Resources.screen_recognition]));
                    break;
                }
            case Properties.Resources.GetScreenTextRange:
                {
                    DataResponse = As400TerminalExecutor.GetScreenTextRange(int.Parse(aguments[Properties.Resources.x1]), int.Parse(aguments[Properties.Resources.y1]), int.Parse(aguments[Properties.Resources.x2]));
                    break;
                }
            case Properties.Resources.GetText:
                {
                    // DataResponse starts empty because the caller resets it before each call.
                    // Each area line is appended with a newline.
                    foreach (var text in As400TerminalExecutor.GetAreaText(int.Parse(aguments[Properties.Resources.x1]), int.Parse(aguments[Properties.Resources.y1]), int.Parse(aguments[Properties.Resources.x2]), int.Parse(aguments[Properties.Resources.y2])))
                    {
                        DataResponse += text + Environment.NewLine;
                    }
                    // Removes every trailing CR and LF, including blank last lines. For example,
                    // lines "A", "B", "" become "A\r\nB".
                    DataResponse = DataResponse.TrimEnd(new char[] { '\r', '\n' });
                    break;
                }
            case Properties.Resources.SearchText:
                {
                    var cursor = As400TerminalExecutor.SearchText(aguments[Properties.Resources.text]);
                    DataResponse = string.Format(Properties.Resources.Point, cursor.Item1, cursor.Item2);
                    break;
                }
            case Properties.Resources.FindText:
                {
                    var result = As400TerminalExecutor.FindWordInRange(int.Parse(aguments[Properties.Resources.x1]), int.Parse(aguments[Properties.Resources.y1]), int.Parse(aguments[Properties.Resources.x2]), int.Parse(aguments[Properties.Resources.y2]), aguments[Properties.Resources.text]);
                    DataResponse = result.ToString();
                    // A not-found result is turned into an exception so the reply carries
                    // IsSuccess false and the message in Log.
                    if (DataResponse == Properties.Resources.NotFound)
                    {
                        throw new Exception(Properties.Resources.RANotfound);
                    }
                    break;
                }
            case Properties.Resources.SendKeys:
                {
                    As400TerminalExecutor.SendKeys(aguments[Properties.Resources.keys], int.Parse(aguments[Properties.Resources.x1]), int.Parse(aguments[Properties.Resources.y1]));
                    break;
                }
            case Properties.Resources.SetCursorPosition:
                {
                    As400TerminalExecutor.SetCursorPosition(int.Parse(aguments[Properties.Resources.x1]), int.Parse(aguments[Properties.Resources.y1]));
                    break;
                }
            case Properties.Resources.WaitScreen:
                {
                    DataResponse = As400TerminalExecutor.WaitScreen(JsonConvert.DeserializeObject<As400ScreenRecognition>(aguments[Properties.Resources.screen_recognition]), int.Parse(aguments[Properties.Resources.PollingIntervalInSeconds]) * 1000, int.Parse(aguments[Properties.Resources.TimeoutInSeconds]) / int.Parse(aguments[Properties.Resources.PollingIntervalInSeconds])).ToString();
                    break;
                }

            default:
                // An unknown action fails the call instead of returning an empty success.
                throw new NotSupportedException();
        }
        IsSuccess = true;
    }
}

/*
 * Runs terminal-session actions on behalf of pipe requests through the static
 * As400TerminalExecutor. The session in use is kept in a static field. Most actions first switch
 * to the session named in the request when it differs, while launch starts the engine and connects
 * itself. The HostAction value picks the operation, whose result goes into DataResponse. IsSuccess
 * turns true only if the switch finishes without throwing. Dispose disconnects the current session
 * when one is set and is called by the process watcher at shutdown.
 */
using System.Collections.Generic;
using System;
using Newtonsoft.Json;
using As400TerminalIntegration;
using As400TerminalIntegration.Models;
using System.CodeDom.Compiler;
using Microsoft.CSharp;
using Properties = AgilityHelpers.Properties;

#pragma warning disable 

public sealed class TerminalStep : AgilityFramework.PipeManager.PipeProcessStep, IDisposable
{
    /// <summary>
    /// Static so the process watcher can clear it on shutdown. Empty means no session was connected,
    /// and Dispose then skips the disconnect.
    /// </summary>
    public static string CurrentSession = string.Empty;

    /// <summary>
    /// Exceptions are swallowed so that shutdown always reaches the process exit.
    /// </summary>
    public void Dispose()
    {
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

    public override void ExecuteProcess(Dictionary<string, string> arguments)
    {
        // Cleared first so that any exception below leaves the step marked failed.
        IsSuccess = false;

        // Launch is excluded because it starts the engine before connecting, whereas the other
        // actions reuse a running engine and only reconnect when the named session differs from
        // the stored one.
        if (arguments[Properties.Resources.HostAction] != Properties.Resources.launch && arguments.ContainsKey(Properties.Resources.session) && arguments[Properties.Resources.session] != CurrentSession)
        {
            As400TerminalExecutor.ConnectToSession(arguments[Properties.Resources.session]);
            CurrentSession = arguments[Properties.Resources.session];
        }

        // The request names this step under action and the terminal action under HostAction.
        switch (arguments[Properties.Resources.HostAction])
        {
            case Properties.Resources.launch:
                {
                    // The engine starts before its settings are applied and before the first
                    // connection.
                    DataResponse = As400TerminalExecutor.StartEngine(arguments[Properties.Resources.session_name]);
                    As400TerminalExecutor.DisposeOnExecuteAction = bool.Parse(arguments[Properties.Resources.dispose_on_execute_action]);
                    As400TerminalExecutor.MaxColumnNumber = int.Parse(arguments[Properties.Resources.MaxColumnNumber]);
                    As400TerminalExecutor.ConnectToSession(arguments[Properties.Resources.session]);
                    CurrentSession = arguments[Properties.Resources.session];
                    break;
                }
            case Properties.Resources.disconnect:
                {
                    // Disconnects the session named in the request and then clears the stored one.
                    As400TerminalExecutor.DisconnectToSession(arguments[Properties.Resources.session]);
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
                    DataResponse = As400TerminalExecutor.GetScreen(JsonConvert.DeserializeObject<IEnumerable<As400ScreenRecognition>>(arguments[Properties.Resources.screen_recognition]));
                    break;
                }
            case Properties.Resources.GetScreenTextRange:
                {
                    DataResponse = As400TerminalExecutor.GetScreenTextRange(int.Parse(arguments[Properties.Resources.x1]), int.Parse(arguments[Properties.Resources.y1]), int.Parse(arguments[Properties.Resources.x2]));
                    break;
                }
            case Properties.Resources.GetText:
                {
                    // DataResponse starts empty here because the pipe handler clears it, so the
                    // lines join cleanly, for example "AB" and "CD" give "AB\r\nCD" once the
                    // trailing newline is trimmed.
                    foreach (var text in As400TerminalExecutor.GetAreaText(int.Parse(arguments[Properties.Resources.x1]), int.Parse(arguments[Properties.Resources.y1]), int.Parse(arguments[Properties.Resources.x2]), int.Parse(arguments[Properties.Resources.y2])))
                    {
                        DataResponse += text + Environment.NewLine;
                    }
                    DataResponse = DataResponse.TrimEnd(new char[] { '\r', '\n' });
                    break;
                }
            case Properties.Resources.SearchText:
                {
                    var cursor = As400TerminalExecutor.SearchText(arguments[Properties.Resources.text]);
                    DataResponse = string.Format(Properties.Resources.Point, cursor.Item1, cursor.Item2);
                    break;
                }
            case Properties.Resources.FindText:
                {
                    DataResponse = As400TerminalExecutor.FindWordInRange(int.Parse(arguments[Properties.Resources.x1]), int.Parse(arguments[Properties.Resources.y1]), int.Parse(arguments[Properties.Resources.x2]), int.Parse(arguments[Properties.Resources.y2]), arguments[Properties.Resources.text]).ToString();
                    // A not-found result becomes an exception, so its message lands in Log and the
                    // reply reports failure.
                    if (DataResponse == Properties.Resources.NotFound)
                    {
                        throw new Exception(Properties.Resources.RANotfound);
                    }
                    break;
                }
            case Properties.Resources.SendKeys:
                {
                    As400TerminalExecutor.SendKeys(arguments[Properties.Resources.keys], int.Parse(arguments[Properties.Resources.x1]), int.Parse(arguments[Properties.Resources.y1]));
                    break;
                }
            case Properties.Resources.SetCursorPosition:
                {
                    As400TerminalExecutor.SetCursorPosition(int.Parse(arguments[Properties.Resources.x1]), int.Parse(arguments[Properties.Resources.y1]));
                    break;
                }
            case Properties.Resources.WaitScreen:
                {
                    // The interval in seconds becomes milliseconds, and the count is timeout
                    // divided by interval in whole numbers, for example 30 and 4 give 4000 ms and
                    // 7, while an interval of zero throws.
                    DataResponse = As400TerminalExecutor.WaitScreen(JsonConvert.DeserializeObject<As400ScreenRecognition>(arguments[Properties.Resources.screen_recognition]), int.Parse(arguments[Properties.Resources.PollingIntervalInSeconds]) * 1000, int.Parse(arguments[Properties.Resources.TimeoutInSeconds]) / int.Parse(arguments[Properties.Resources.PollingIntervalInSeconds])).ToString();
                    break;
                }

            default:
                // Unknown actions throw, so IsSuccess stays false.
                throw new NotSupportedException();
        }
        IsSuccess = true;
    }
}

/*
 * Relays JSON messages between a browser extension and a window, using the browser's native
 * messaging framing over standard input and output. MessageRelay.Start must run first, because it
 * reads the first request that later replies echo. Each SendMessage then wraps the caller's text
 * in a reply envelope built from the last request, writes it, and blocks until the extension sends
 * its next request. That request becomes the one the following reply echoes. Every message read or
 * written is also passed to HostWindow.ShowMessage. NativeMessageHost is a second route, built on
 * the NativeMessaging library's Host, that forwards the messages it receives to the same window.
 */
using System;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Runtime.Serialization;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Threading;
using System.Windows;
using AgilityChromeHost;
using AgilityLog;
using Newtonsoft.Json.Linq;
using NativeMessaging;

#region Messaging Exceptions

/// <summary>
/// Base type of the read failures raised by MessageChannel; MessageRelay.SendMessage catches the
/// end-of-stream subtype apart from the rest.
/// </summary>
[Serializable]
public class PipeException : Exception
{
	//
	// For guidelines regarding the creation of new exception types, see
	//    http://msdn.microsoft.com/library/default.asp?url=/library/en-us/cpgenref/html/cpconerrorraisinghandlingguidelines.asp
	// and
	//    http://msdn.microsoft.com/library/default.asp?url=/library/en-us/dncscol/html/csharp07192001.asp
	//

	public PipeException() : base("Native Messaging Error.")
	{
	}
	public PipeException(string message) : base(message)
	{
	}
	public PipeException(string message, Exception inner) : base(message, inner)
	{
	}
	protected PipeException(
		SerializationInfo info,
		StreamingContext context) : base(info, context)
	{
	}
}

/// <summary>
/// Thrown when the input ends before any byte of a length header has arrived, which marks a closed
/// connection rather than a broken message.
/// </summary>
[Serializable]
public sealed class PipeEndOfStreamException : PipeException
{
	//
	// For guidelines regarding the creation of new exception types, see
	//    http://msdn.microsoft.com/library/default.asp?url=/library/en-us/cpgenref/html/cpconerrorraisinghandlingguidelines.asp
	// and
	//    http://msdn.microsoft.com/library/default.asp?url=/library/en-us/dncscol/html/csharp07192001.asp
	//

	public PipeEndOfStreamException() : base("Native Messaging EOF Error.")
	{
	}
	public PipeEndOfStreamException(string message) : base(message)
	{
	}
	public PipeEndOfStreamException(string message, Exception inner) : base(message, inner)
	{
	}
	protected PipeEndOfStreamException(
		SerializationInfo info,
		StreamingContext context) : base(info, context)
	{
	}
}

/// <summary>
/// Thrown when a zero-byte read happens partway through a header or a body, or when a header gives
/// a length of zero or less.
/// </summary>
[Serializable]
public sealed class PipeMalformedMessageException : PipeException
{
	//
	// For guidelines regarding the creation of new exception types, see
	//    http://msdn.microsoft.com/library/default.asp?url=/library/en-us/cpgenref/html/cpconerrorraisinghandlingguidelines.asp
	// and
	//    http://msdn.microsoft.com/library/default.asp?url=/library/en-us/dncscol/html/csharp07192001.asp
	//

	public PipeMalformedMessageException() : base("Native Messaging Invalid Message Error.")
	{
	}
	public PipeMalformedMessageException(string message) : base(message)
	{
	}
	public PipeMalformedMessageException(string message, Exception inner) : base(message, inner)
	{
	}
	protected PipeMalformedMessageException(
		SerializationInfo info,
		StreamingContext context) : base(info, context)
	{
	}
}

#endregion


#region Modern Native Messaging Host

/// <summary>
/// Receives messages through the NativeMessaging library's Host and hands each one to the window as
/// JSON text.
/// </summary>
sealed class NativeMessageHost : Host
{
	readonly HostWindow _host;
	public NativeMessageHost(HostWindow host)
		: base(false)
	{
		_host = host;
		//
		// Turn Off Logging. To Enable Logging remove the line below
		//
		NativeMessaging.Log.Active = false;
	}

	public override string Hostname 
		=> "com.example.timereport.chromenativemessaging";

	protected override void ProcessReceivedMessage(Newtonsoft.Json.Linq.JObject message)
	{
		// A payload equal to the placeholder text is ignored, so it never reaches the window. The
		// window completes its pending response with the message, or forwards it to the pipe.
		if (message["payload"]?.ToString() != "transfer not identified") 
			_host.ShowMessage(message.ToString());
	}

}

#endregion

#region ChromeExtensionHost

/// <summary>
/// This program uses the native messaging protocol of Chrome to communicate with the app
/// </summary>
public sealed class MessageRelay
{
	readonly AgilityLog.Log _log;
	ManualResetEvent _waitHandle;
	readonly MessageChannel _chromeMessaging;
	/// <summary>
	/// Last request parsed from the extension. It is null until Start or WaitForMessageReceived
	/// parses one, and SendMessage copies its command fields into each reply.
	/// </summary>
	JObject _request;

	private readonly HostWindow _host;

	public MessageRelay(AgilityLog.Log log, HostWindow host)
	{
		_chromeMessaging = new MessageChannel();
		_waitHandle = new ManualResetEvent(false);
		_log = log;
		_host = host;
	}

	#region public functions

	/// <summary>
	/// Reads exactly one message and keeps it as the request the first reply echoes. Any failure is
	/// only logged, so _request keeps its prior value, which is null on a first call; a later
	/// SendMessage then fails on it and returns its error JSON.
	/// </summary>
	public void Start()
	{
		_log.LogInfo("A2ePluginChromeMessaging.ChromeExtensionHost.Start", "Start()",
			"*** A2ePluginChromeMessaging Start" + "  *** ");
		_waitHandle.Reset();
		try
		{
			var unFilteredReadText = _chromeMessaging.ReadMessage();
			_log.LogTrace("A2ePluginChromeMessaging.ChromeExtensionHost.Start", "Start()",
				"        Start: Message Read:\n" + unFilteredReadText);

			_request = JObject.Parse(unFilteredReadText);
			_host.ShowMessage(unFilteredReadText);
		}
		catch (Exception ex)
		{
			_log.LogError("A2ePluginChromeMessaging.ChromeExtensionHost.Start", "Start()",
				"*** An Error occurred reading message from WebExtension: " + ex.Message);
		}
	}

	/// <summary>
	/// For request {"commandId":7,"commandName":"save"} and message "ok", the line sent is
	/// {"commandId":7,"commandName":"save","_request":{...},"reply":"transfer not
	/// identified","payload":"ok"}. The method then returns the raw text of the extension's next
	/// real message.
	/// </summary>
	public string SendMessage(string message)
	{
		// Returned unchanged when any step fails; an end of stream is logged only as a trace.
		string response = "{\"IsError\": \"true\", \"Result\": \"Error message from A2ePluginChromeMessaging.ChromeExtensionHost.WriteRead (1)\"}";
		try
		{
			JObject reply = new JObject();
			if (_request["commandId"] != null)
				reply["commandId"] = _request["commandId"];
			if (_request["commandName"] != null)
				reply["commandName"] = _request["commandName"];
			reply["_request"] = _request;
			// WaitForMessageReceived skips any incoming text that contains this marker, so an echo
			// of this envelope is never taken as the answer.
			reply["reply"] = "transfer not identified";
			reply["payload"] = message;

			message = reply.ToString(Newtonsoft.Json.Formatting.None);
			_log.LogTrace("A2ePluginChromeMessaging.ChromeExtensionHost.WriteRead", "WriteRead()",
				"        WriteRead: Message ready to Send to WebExtension: " + message);

			_chromeMessaging.WriteMessage(message);
			_host.ShowMessage(message);

			response = WaitForMessageReceived();

		}
		catch (PipeEndOfStreamException)
		{
			_log.LogTrace("A2ePluginChromeMessaging.ChromeExtensionHost.WriteRead", "WriteRead()",
				"*** Client disconnected EOFException");
		}
		catch (Exception ex)
		{
			_log.LogError("A2ePluginChromeMessaging.ChromeExtensionHost.WriteRead", "WriteRead()",
				"*** An Error occurred sending message to WebExtension: " + ex.Message);
		}
		return response;
	}

	/// <summary>
	/// Keeps reading until a message arrives whose raw JSON contains the marker nowhere. It stores
	/// that message as _request, so the next reply echoes its command fields. Read failures
	/// propagate to SendMessage's handlers.
	/// </summary>
	string WaitForMessageReceived()
	{
		// Read input from chrome.
		string unFilteredReadText = _chromeMessaging.ReadMessage();
		while (unFilteredReadText.Contains("transfer not identified"))
		{
			unFilteredReadText = _chromeMessaging.ReadMessage();
		}
		_log.LogDebug("A2ePluginChromeMessaging.ChromeExtensionHost.WaitForMessageReceived", "WaitForMessageReceived()", "+++ Message Read: +++\n" + unFilteredReadText);
		_request = JObject.Parse(unFilteredReadText);
		_host.ShowMessage(unFilteredReadText);

		return unFilteredReadText;
	}

	/// <summary>
	/// Only signals _waitHandle and logs; the channel and its streams stay open.
	/// </summary>
	public void Stop()
	{
		// Set the main thread to signal and continue execution.
		_waitHandle.Set();
		_log.LogInfo("A2ePluginChromeMessaging.ChromeExtensionHost.Start", "Close()",
			"*** A2ePluginChromeMessaging Close" + " ***");
	}

	#endregion
}

#endregion

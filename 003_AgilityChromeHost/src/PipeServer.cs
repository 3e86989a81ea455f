/*
 * Listens on a single-instance named pipe, reads one message per connection as UTF-8 and hands it
 * to the registered handlers. The connection stays open after the handlers run, so Send can answer
 * on it. Send, or a failed connect or read, then closes the pipe and raises a fresh listener.
 */
using System;
using System.IO;
using System.IO.Pipes;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Text;
using System.Threading;
using AgilityLog;

internal sealed class PipeServer
{
	private PipeMessageHandler _readcallback;

	private NamedPipeServerStream _pipestream;
	private readonly string _pipename;
	private readonly PipeSecurity _pipesecurity;
	readonly ILog _log;

	#region Constructor

	public PipeServer(string pipename, ILog log)
	{
		try
		{
			_log = log;
			_pipesecurity = new PipeSecurity();
			// Authenticated users may read and write, Users may only read, Administrators read and
			// write, and service accounts and the current token's owner get full control.
			_pipesecurity.SetAccessRule(new PipeAccessRule(new SecurityIdentifier(WellKnownSidType.AuthenticatedUserSid, null), PipeAccessRights.ReadWrite, AccessControlType.Allow));
			_pipesecurity.SetAccessRule(new PipeAccessRule(new SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, null), PipeAccessRights.Read, AccessControlType.Allow));
			_pipesecurity.SetAccessRule(new PipeAccessRule(new SecurityIdentifier(WellKnownSidType.BuiltinAdministratorsSid, null), PipeAccessRights.ReadWrite, AccessControlType.Allow));
			_pipesecurity.SetAccessRule(new PipeAccessRule(new SecurityIdentifier(WellKnownSidType.ServiceSid, null), PipeAccessRights.FullControl, AccessControlType.Allow));
			_pipesecurity.SetAccessRule(new PipeAccessRule(WindowsIdentity.GetCurrent().Owner, PipeAccessRights.FullControl, AccessControlType.Allow));

			_pipename = pipename;
			InitPipeServer();
		}
		catch (Exception ex)
		{
			// A failure in the ACL or in raising the pipe is only logged, leaving the server with
			// no listening pipe.
			_log.LogError("ControlService.ChromeNativeMessaging", "*** ChromeNativeMessaging: ", ex.Message);
		}
	}
	#endregion


	#region Read Callback  

	/// <summary>
	/// Compare-and-swap loop: combine onto a snapshot, install only if the field still holds that
	/// snapshot, otherwise retry with the value another thread put there.
	/// </summary>
	public void AddHandler(PipeMessageHandler callback)
	{
		PipeMessageHandler current = _readcallback;
		PipeMessageHandler newvalue;
		do
		{
			newvalue = current;

			current = Interlocked.CompareExchange(ref _readcallback, (PipeMessageHandler)Delegate.Combine(newvalue, callback), newvalue);

		} while ((object)current != (object)newvalue);
	}

	public void RemoveHandler(PipeMessageHandler callback)
	{
		PipeMessageHandler current = _readcallback;
		PipeMessageHandler newvalue;
		do
		{
			newvalue = current;

			current = Interlocked.CompareExchange(ref _readcallback, (PipeMessageHandler)Delegate.Remove(newvalue, callback), newvalue);

		} while ((object)current != (object)newvalue);
	}
	#endregion

	#region Client-Server Native Messaging SubMethods

	///<summary>
	/// Closes the current pipe stream and raises a new one for the next connection.
	/// </summary>
	private void InitPipeServer()
	{
		try
		{
			_pipestream?.Close();
			_pipestream?.Dispose();
		}
		catch (Exception ex)
		{
			_log.LogError("ControlService.ChromeNativeMessaging", "*** ChromeNativeMessaging who dispose/self release close/Dispose pipeStream?.Close(); ", ex.Message);
		}
		finally
		{
			// Runs in finally so a listener is raised even when closing failed. Closing first
			// matters: with a limit of one instance, a second server of the same name can't be
			// created while the old one is open.
			_pipestream = new NamedPipeServerStream(_pipename, PipeDirection.InOut, 1,
							PipeTransmissionMode.Byte, PipeOptions.Asynchronous, 1024, 1024, _pipesecurity);
			_pipestream.BeginWaitForConnection(OnClientConnected, _pipestream);
		}
	}

	private void OnClientConnected(IAsyncResult result)
	{
		var message = string.Empty;
		try
		{
			_pipestream = (NamedPipeServerStream)result.AsyncState;
			_pipestream.EndWaitForConnection(result); // Wait for pipe connection

			var buffer = new byte[1024];
			using (MemoryStream ms = new MemoryStream())
			{
				int numBytesRead;
				do
				{
					// Stops at the first read shorter than the buffer. A 2500-byte message reads
					// 1024, 1024, then 452 and stops. A message of exactly 1024 bytes reads again
					// and waits for more data or for the client to close.
					numBytesRead = _pipestream.Read(buffer, 0, buffer.Length);
					ms.Write(buffer, 0, numBytesRead);
				}
				while (numBytesRead != 0 && numBytesRead >= (buffer.Length));
				
				message = Encoding.UTF8.GetString(ms.ToArray(), 0, (int)ms.Length);
			}

			_readcallback?.Invoke(message);
			GC.Collect();
		}
		catch (Exception ex)
		{
			_log.LogError("ControlService.ChromeNativeMessaging", "*** ChromeNativeMessaging ,readThread: ", ex.Message);
			// Replacing the pipe lets the next client connect after a failed connect or read.
			InitPipeServer();
		}
	}

	/// <summary>
	/// Writes raw UTF-8 with no length prefix. When the client is still connected afterwards, the
	/// connection is closed and a new listening pipe is raised; so it is when the write fails, as
	/// when the client has gone. With no client connected, nothing is written or re-armed.
	/// </summary>
	public void Send(string message)
	{
		try
		{
			var content = Encoding.UTF8.GetBytes(message);

			if (_pipestream.IsConnected==false) return;

				_pipestream.Write(content, 0, content.Length);
		}
		catch (Exception ex)
		{
			_log.LogMyEvent("AgilityChromeMessaging.ChromeNativeMessaging", "PipeStream.Write", ex,
				Log.LogSeverity.internalexception);
			// The pipe raised here has no client yet, so the finally clause doesn't replace it a
			// second time.
			InitPipeServer();
		}
		finally { if (_pipestream.IsConnected) InitPipeServer(); }
	}

	#endregion
}

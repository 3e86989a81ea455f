/*
 * Serves one client at a time on a named pipe that only administrators, services and the current
 * token's owner may open. Listen creates the server stream and waits asynchronously; OnConnected
 * reads one JSON dictionary and raises PipeAction with it. The reply is sent through Response,
 * which writes it and then closes the pipe, and that close is what lets the client's read reach
 * end of stream. Closing is followed by a new Listen, so the server keeps accepting clients one
 * after another. Failed reads skip the event and go straight to close and relisten; Dispose stops
 * the cycle.
 */
using System;
using System.Collections.Generic;
using System.IO.Pipes;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Text;
using AgilityLog;
using Newtonsoft.Json;

namespace AgilityFramework.PipeManager
{
    /// <summary>
    /// Class that wraps pipe communications
    /// </summary>
    public class PipeServer : IDisposable
    {
        /// <summary>
        /// Triggered when the client sent a message
        /// </summary>
        public event DelegateAction PipeAction;

        #region Properties
        private Dictionary<string, string> _args;
        /// <summary>
        /// The request is read in a single Read of this size, so it must fit in 4096 bytes;
        /// PipeClient also uses it as its copy chunk size.
        /// </summary>
        public const int BufferLength = 4096;
        private readonly string _pipeName;
        /// <summary>
        /// Null when building the rules failed, and then the stream is created with no explicit
        /// security.
        /// </summary>
        private PipeSecurity _pipeSecurity;
        private NamedPipeServerStream _stream;
        private bool _disposed;
        #endregion

        public PipeServer(string pipeName)
        {
            this._pipeName = pipeName;
            try
            {
                this._args = new Dictionary<string, string>();

                this._pipeSecurity = new PipeSecurity();
                // SetAccessRule replaces any rule for the same identity: administrators get
                // read/write, while the service SID and the current token's owner get full
                // control.
                this._pipeSecurity.SetAccessRule(new PipeAccessRule(
                    identity: new SecurityIdentifier(WellKnownSidType.BuiltinAdministratorsSid, null),
                    rights: PipeAccessRights.ReadWrite,
                    type: AccessControlType.Allow));
                this._pipeSecurity.SetAccessRule(new PipeAccessRule(
                    identity: new SecurityIdentifier(WellKnownSidType.ServiceSid, null),
                    rights: PipeAccessRights.FullControl,
                    type: AccessControlType.Allow));
                this._pipeSecurity.SetAccessRule(new PipeAccessRule(
                    identity: WindowsIdentity.GetCurrent().Owner,
                    rights: PipeAccessRights.FullControl,
                    type: AccessControlType.Allow));
            }
            catch (Exception e)
            {
                this._pipeSecurity = null;
                Log.StaticError("Agility-> Method-> Pipe-> PipeServer", "Error", e.Message, string.Empty);
            }
        }

        public void Listen()
        {
            // maxNumberOfServerInstances is 1, so a second client cannot connect until
            // CloseAndListen has closed this instance and created a new one.
            this._stream = new NamedPipeServerStream(this._pipeName, PipeDirection.InOut, 1, PipeTransmissionMode.Byte, 
                PipeOptions.Asynchronous, BufferLength, BufferLength, this._pipeSecurity);
            this._stream.BeginWaitForConnection(this.OnConnected, this._stream);
        }

        private void OnConnected(IAsyncResult iar)
        {
            try
            {
                this._stream = (NamedPipeServerStream)iar.AsyncState;
                this._stream.EndWaitForConnection(iar);
                this._args.Clear();
                byte[] buffer = new byte[BufferLength];
                // A single Read returns whatever has arrived up to BufferLength bytes; the decoded
                // length uses its count, not the buffer size.
                int length = this._stream.Read(buffer, 0, BufferLength);
                this._args = JsonConvert.DeserializeObject<Dictionary<string, string>>(Encoding.UTF8.GetString(buffer, 0, length));
                // The handler runs on the callback thread, and on success nothing here closes the
                // stream: it stays connected until Response is called.
                this.PipeAction?.Invoke(this._args);
            }
            catch (Exception e)
            {
                Log.LogEvent(
                    SourceMethod: "Agility-> Method-> Pipe-> OnConnected",
                    Title: "Error",
                    Message: e.Message,
                    Log.LogSeverity.Information);
                // On failure the client gets no reply; the pipe just closes, so its read ends with
                // an empty result.
                this.CloseAndListen();
            }
        }

        /// <summary>
        /// The write is synchronous, and the finally closes and relistens even when writing fails.
        /// </summary>
        public void Response(string message)
        {
            try
            {
                byte[] buffer = Encoding.UTF8.GetBytes(message);
                this._stream.Write(buffer, 0, buffer.Length);
            }
            catch (Exception e)
            {
                Log.LogEvent(
                    SourceMethod: "Agility-> Method-> Pipe-> ServerResponse",
                    Title: "Error",
                    Message: e.Message,
                    Log.LogSeverity.Information);
            }
            finally
            {
                this.CloseAndListen();
            }
        }

        /// <summary>
        /// Listen sits in finally so the server listens again even if closing the stream throws.
        /// </summary>
        private void CloseAndListen()
        {
            try
            {
                this._stream.Close();
                this._stream.Dispose();
            }
            finally
            {
                // A disposed server does not listen again when its pending wait ends.
                if (!this._disposed) this.Listen();
            }
        }

        public void Dispose()
        {
            // Set first so a wait that completes because the stream is closed below ends in
            // CloseAndListen without listening again.
            this._disposed = true;
            if (this._pipeSecurity != null)
            {
                GC.SuppressFinalize(this._pipeSecurity);
                this._pipeSecurity = null;
            }

            if (this._stream != null)
            {
                this._stream.Close();
                this._stream.Dispose();
                GC.SuppressFinalize(this._stream);
                this._stream = null;
            }
            GC.SuppressFinalize(this);
        }
    }
}

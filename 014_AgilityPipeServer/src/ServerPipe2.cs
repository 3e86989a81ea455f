/*
 * Runs a named pipe server in a background loop that accepts one client at a time and dispatches
 * its calls, serialized as JSON by PipeMethodCalls, to a single shared handler. After each
 * disconnect or error it builds a fresh pipe and waits again. StopListenAsync cancels the shared
 * token and disposes the current server, which ends the loop.
 */
using System;
using System.IO.Pipes;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Threading;
using System.Threading.Tasks;
using AgilityLog;
using PipeMethodCalls;
using PipeMethodCalls.NetJson;

namespace AgilityPipeServer
{
    public class ServerPipe2<T> where T : class
    {
        private String NamePipe;
        private PipeServer<T> PipeServer;
        private readonly Log Log;
        /// <summary>
        /// Created once per instance, so after StopListenAsync a new StartListenAsync exits at
        /// once; PipeServerInit builds a new object instead.
        /// </summary>
        private CancellationToken cancellationToken;
        private CancellationTokenSource cancellationTokenSource;
        private T HandlerFunc;
        public ServerPipe2(String namePipe, Log log, T handlerFunc)
        {
            NamePipe = namePipe;
            Log = log;
            cancellationTokenSource = new CancellationTokenSource();
            cancellationToken = cancellationTokenSource.Token;
            this.HandlerFunc = handlerFunc;
        }

        /// <summary>
        /// Returns a completed task without awaiting the loop, which may still be unwinding.
        /// </summary>
        public Task StopListenAsync()
        {
            cancellationTokenSource.Cancel();
            PipeServer?.Dispose();
            Log.LogInfo("StopListenAsync", "Pipeline Stoped", "");
            return Task.CompletedTask;
        }

        public Task StartListenAsync()
        {
            return Task.Run(async () =>
            {
                // The token is checked only here, between connections.
                while (!cancellationToken.IsCancellationRequested)
                {
                    try
                    {
                        // Pipe ACLs exist on Windows only; elsewhere the pipe is built without one.
                        var pipeSecurity = Environment.OSVersion.Platform == PlatformID.Win32NT ? new PipeSecurity() : null;
                        // SetAccessRule replaces earlier rules for the same identity, so each of
                        // the five identities ends with exactly the rights set below.
                        if (pipeSecurity != null)
                        {
                        pipeSecurity.SetAccessRule(
                            new PipeAccessRule(
                                new SecurityIdentifier(WellKnownSidType.AuthenticatedUserSid, null),
                                PipeAccessRights.ReadWrite, AccessControlType.Allow));
                
                        pipeSecurity.SetAccessRule(
                            new PipeAccessRule(
                                new SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, null),
                                PipeAccessRights.Read, AccessControlType.Allow));
                
                        pipeSecurity.SetAccessRule(
                            new PipeAccessRule(
                                new SecurityIdentifier(WellKnownSidType.BuiltinAdministratorsSid, null),
                                PipeAccessRights.ReadWrite, AccessControlType.Allow));
                        
                        pipeSecurity.SetAccessRule(new PipeAccessRule(new SecurityIdentifier(WellKnownSidType.ServiceSid, null), PipeAccessRights.FullControl, AccessControlType.Allow));
                        pipeSecurity.SetAccessRule(new PipeAccessRule(WindowsIdentity.GetCurrent().Owner, PipeAccessRights.FullControl, AccessControlType.Allow));
                        }
                        
                        // Create a pipe for the server to listen on
                        var pipeStream = new NamedPipeServerStream(NamePipe, PipeDirection.InOut, 1,
                            PipeTransmissionMode.Byte, 
                            PipeOptions.Asynchronous, 4096, 4096, 
                            pipeSecurity);
                            
                        // Create the pipe server
                        PipeServer = new PipeServer<T>(new NetJsonPipeSerializer(),
                            pipeStream, () => HandlerFunc);

                        // Wait for a client to connect
                        await PipeServer.WaitForConnectionAsync();
                        // WaitForConnectionAsync is called without the token, so cancelling alone
                        // does not end that wait; disposing the server in StopListenAsync does.
                        Log.LogInfo("StartListenAsync", "Pipeline connected.", "");

                        // Returns when the client closes or the token is cancelled; disposing
                        // before the next pass frees the name, since only one server instance is
                        // allowed.
                        await PipeServer.WaitForRemotePipeCloseAsync(cancellationToken);
                        PipeServer.Dispose();
                        Log.LogInfo("StartListenAsync", "Pipeline disconnected.", "");
                    }
                    catch (Exception e)
                    {
                        // Errors, including those caused by stopping, are logged and the loop
                        // retries immediately unless cancelled.
                        Log.LogError("StartListenAsync", "Something bad happened", e.ToString());
                        PipeServer?.Dispose();
                    }
                }
            });
        }
    }

}

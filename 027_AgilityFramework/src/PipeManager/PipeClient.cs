/*
 * Sends a string-to-string dictionary as JSON over a local named pipe to a helper process and
 * reads back a JSON dictionary. SendPipeProcess calls the static Send, which first makes
 * PipeProcess start or find the server process, then forms the pipe name by appending that process
 * id, fills the shared singleton instance's Args and writes them. It then reads the reply until
 * the server closes the pipe. SendPipeProcess checks the reply's "IsSucceed" entry and returns its
 * "Response" entry. The instance Send must run before GetResponseServer, which reads from and then
 * disposes the stream that Send opened.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Pipes;
using System.Text;
using AgilityLog;
using Newtonsoft.Json;

namespace AgilityFramework.PipeManager
{
    /// <summary>
    /// Class that wraps pipe communications client side
    /// </summary>
    public class PipeClient
    {
        /// <summary>
        /// Open the named pipe then send the arguments to the <paramref name="serverProcessName"/> server
        /// </summary>
        /// <param name="serverProcessName">name of the server receiving the message</param>
        /// <param name="pipeName">name of the pipe server</param>
        /// <param name="args">arguments to send</param>
        public static string SendPipeProcess(string serverProcessName, string pipeName, params Tuple<string, string>[] args)
        {

            // The 5000 is in milliseconds and reaches NamedPipeClientStream.Connect as the
            // connection timeout.
            Dictionary<string, string> response = Send(serverProcessName, pipeName, 5000, args);

            if (response == null)
            {
                throw new Exception("La respuesta del Pipe es nula");
            }

            if (!response.ContainsKey("IsSucceed"))
            {
                throw new Exception("El Pipe para enviar el mensaje no ha enviado la validación de IsSucceed");
            }

            // ToLower makes the check case-insensitive, so "True" passes, while "false", "1" or an
            // empty value throw with the reply's "Log" text when there is one.
            if (response["IsSucceed"].ToLower() != "true")
            {
                throw new Exception(!response.ContainsKey("Log") ? "El Pipe no ha logrado ejecutar la función." : response["Log"]);
            }

            // A successful reply without a "Response" key makes the indexer throw
            // KeyNotFoundException.
            return response["Response"];
        }

        public static Dictionary<string, string> Send(string serverProcessName, string pipeName, int timeOut,
            params Tuple<string, string>[] args)
        {
            // Start returns at once when the recorded process id is still running and responding;
            // otherwise it launches the executable with this app domain's friendly name as its
            // argument and records the new id.
            PipeProcess.Start(serverProcessName, AppDomain.CurrentDomain.FriendlyName);
            // The id is read after Start so it names the live host; for example pipe name
            // "Agility.Helpers" with id 4312 connects to "Agility.Helpers4312".
            int procesoId = PipeProcess.Processes[serverProcessName];
            PipeClient client = SingletonHelper<PipeClient>.Instance;
            // The singleton keeps the previous call's arguments, so they are cleared first; Add
            // throws ArgumentException on a key that appears twice in args.
            client.Args.Clear();

            foreach (Tuple<string, string> item in args)
            {
                client.Args.Add(item.Item1, item.Item2);
            }

            // This returns false only when Connect times out; any other exception reaches the
            // caller unchanged.
            if(!client.Send(pipeName + procesoId, timeOut))
            {
                throw new Exception("El pipe no puede abrir la comunicación. " + serverProcessName);
            }

            // GetResponseServer returns an empty string after a read error, and deserializing it
            // gives null, which SendPipeProcess reports as a null response.
            return JsonConvert.DeserializeObject<Dictionary<string, string>>(client.GetResponseServer());
        }

        #region Properties

        private NamedPipeClientStream _stream;
        public Dictionary<string, string> Args;

        #endregion

        public PipeClient()
        {
            this.Args = new Dictionary<string, string>();
        }

        /// <summary>
        /// Connects on the local machine ("."), encodes Args as UTF-8 JSON and only starts the
        /// write, so true means the write began, not that it finished.
        /// </summary>
        public bool Send(string pipeName, int timeOut = 1000)
        {
            try
            {
                this._stream = new NamedPipeClientStream(".", pipeName, PipeDirection.InOut, PipeOptions.Asynchronous);
                this._stream.Connect(timeOut);

                byte[] buffer = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(this.Args));

                // The stream travels as the async state so OnWrite can finish the write on that
                // exact stream.
                this._stream.BeginWrite(buffer, 0, buffer.Length, this.OnWrite, this._stream);
                return true;
            }
            catch (TimeoutException timeoutException)
            {
                Log.LogEvent(
                    SourceMethod: "Agility-> Method-> SendPipeProcess",
                    Title: "Error",
                    Message: timeoutException.Message,
                    Log.LogSeverity.Information);
                return false;   
            }
        }

        /// <summary>
        /// Runs on the callback thread, so an error is logged instead of thrown, since no caller is
        /// there to catch it.
        /// </summary>
        private void OnWrite(IAsyncResult iar)
        {
            try
            {
                this._stream = (NamedPipeClientStream)iar.AsyncState;
                this._stream.EndWrite(iar);
            }
            catch (Exception e)
            {
                Log.LogEvent(
                    SourceMethod: "Agility-> Method-> SendPipeProcess",
                    Title: "Error",
                    Message: e.Message,
                    Log.LogSeverity.Information);
            }
        }

        public string GetResponseServer()
        {
            var response = string.Empty;

            try
            {
                // Clearing here leaves the singleton with no arguments once the reply has been
                // taken.
                this.Args.Clear();
                // The server writes its whole reply and then closes the pipe: read until the end of the stream.
                var buffer = new MemoryStream();
                // Chunks match the server's BufferLength.
                this._stream.CopyTo(buffer, PipeServer.BufferLength);
                this._stream.Flush();
                this._stream.Close();
                this._stream.Dispose();
                this._stream = null;

                // Decoding happens only after the whole reply is buffered, so a multi-byte UTF-8
                // character split between two chunks still decodes correctly.
                response = Encoding.UTF8.GetString(buffer.ToArray());
            }
            catch (Exception e)
            {
                Log.LogEvent(
                    SourceMethod: "Agility-> Method-> SendPipeProcess",
                    Title: "Error",
                    Message: e.Message,
                    Log.LogSeverity.Information);
            }

            // Stays empty when reading failed.
            return response;
        }
    }
}

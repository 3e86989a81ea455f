// Stand-in for the NDde library (Windows DDE): a client conversation with a DdeServer registered in the
// same process under the service name.
using System;
using NDde.Server;

namespace NDde.Client
{
    public class DdeClient : IDisposable
    {
        private DdeConversation _conversation;
        private DdeServer _server;

        private readonly string _service;
        private readonly string _topic;

        public DdeClient(string service, string topic)
        {
            _service = service;
            _topic = topic;
        }

        public void Connect()
        {
            lock (DdeServer.Registered)
            {
                if (!DdeServer.Registered.TryGetValue(_service, out _server))
                    throw new InvalidOperationException("The client failed to connect to the service " + _service + ".");
            }

            _conversation = new DdeConversation(_topic);
        }

        public void Execute(string command, int timeout)
        {
            if (_conversation == null)
                throw new InvalidOperationException("The client is not connected.");

            if (_server.Execute(_conversation, command) != ExecuteResult.Processed)
                throw new InvalidOperationException("The server did not process the command.");
        }

        public byte[] Request(string item, int format, int timeout)
        {
            if (_conversation == null)
                throw new InvalidOperationException("The client is not connected.");

            var result = _server.Request(_conversation, item, format);
            if (result == null)
                throw new InvalidOperationException("The server did not process the request for " + item + ".");

            return result.Data;
        }

        public void Dispose()
        {
            _conversation = null;
            _server = null;
        }
    }
}

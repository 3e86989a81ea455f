// Stand-in for the NDde library (Windows DDE): servers register by service name in this process only,
// so a DdeClient of the same process reaches them; no Windows DDE is used.
using System;
using System.Collections.Generic;

namespace NDde.Server
{
    public enum ExecuteResult
    {
        Processed,
        NotProcessed
    }

    public class RequestResult
    {
        public RequestResult(byte[] data)
        {
            Data = data;
        }

        public byte[] Data { get; }
    }

    public class DdeConversation
    {
        internal DdeConversation(string topic)
        {
            Topic = topic;
        }

        public string Topic { get; }
    }

    public abstract class DdeServer : IDisposable
    {
        internal static readonly Dictionary<string, DdeServer> Registered = new Dictionary<string, DdeServer>(StringComparer.OrdinalIgnoreCase);

        protected DdeServer(string service)
        {
            Service = service;
        }

        internal string Service { get; }

        public void Register()
        {
            lock (Registered)
            {
                if (Registered.ContainsKey(Service))
                    throw new InvalidOperationException("The service " + Service + " is already registered.");
                Registered[Service] = this;
            }
        }

        protected virtual ExecuteResult OnExecute(DdeConversation conversation, string command)
        {
            return ExecuteResult.NotProcessed;
        }

        protected virtual RequestResult OnRequest(DdeConversation conversation, string item, int format)
        {
            return null;
        }

        internal ExecuteResult Execute(DdeConversation conversation, string command)
        {
            return OnExecute(conversation, command);
        }

        internal RequestResult Request(DdeConversation conversation, string item, int format)
        {
            return OnRequest(conversation, item, format);
        }

        public void Dispose()
        {
            lock (Registered)
            {
                if (Registered.TryGetValue(Service, out var server) && server == this)
                    Registered.Remove(Service);
            }
        }
    }
}

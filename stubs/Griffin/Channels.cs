// Stands in for the channel types of Griffin.Framework's Griffin.Net (not served here): a TCP connection,
// wrapped in a server-side TLS stream when the listener has a SecureTcpChannelFactory.
using System.IO;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Authentication;
using System.Security.Cryptography.X509Certificates;
using Griffin.Net.Protocols.Http;

namespace Griffin.Net.Channels
{
    public interface ITcpChannel
    {
        void Send(object message);
        void Close();
    }

    public class ServerSideSslStreamBuilder
    {
        private readonly X509Certificate _certificate;
        private readonly SslProtocols _protocols;

        public ServerSideSslStreamBuilder(X509Certificate certificate, SslProtocols protocols)
        {
            _certificate = certificate;
            _protocols = protocols;
        }

        internal Stream Build(Stream stream)
        {
            var sslStream = new SslStream(stream, false);
            sslStream.AuthenticateAsServer(_certificate, false, _protocols, false);
            return sslStream;
        }
    }

    public class SecureTcpChannelFactory
    {
        private readonly ServerSideSslStreamBuilder _builder;

        public SecureTcpChannelFactory(ServerSideSslStreamBuilder builder)
        {
            _builder = builder;
        }

        internal Stream Open(Stream stream) => _builder.Build(stream);
    }

    internal class TcpChannel : ITcpChannel
    {
        private readonly TcpClient _client;

        internal TcpChannel(TcpClient client, Stream stream)
        {
            _client = client;
            Stream = stream;
        }

        internal Stream Stream { get; }

        public void Send(object message)
        {
            ((HttpResponse)message).WriteTo(Stream);
        }

        public void Close()
        {
            Stream.Dispose();
            _client.Close();
        }
    }
}

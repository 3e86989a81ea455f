// Stands in for the HTTP server of Griffin.Framework's Griffin.Net (not served here): an HTTP/1.1 listener on a
// TcpListener that reads each request (headers and Content-Length body), hands it to MessageReceived and writes
// the responses the handler sends.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Griffin.Net.Channels;
using Griffin.Net.Protocols.Serializers;

namespace Griffin.Net.Protocols.Http
{
    public delegate void MessageHandler(ITcpChannel channel, object message);

    public class HttpParameter
    {
        public HttpParameter(string name, string value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; }
        public string Value { get; }
    }

    public class HttpRequest
    {
        public string HttpMethod { get; internal set; }
        public Uri Uri { get; internal set; }
        public Dictionary<string, string> Headers { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public List<HttpParameter> Form { get; } = new List<HttpParameter>();

        public HttpResponse CreateResponse() => new HttpResponse();
    }

    public class HttpResponse
    {
        private readonly List<KeyValuePair<string, string>> _headers = new List<KeyValuePair<string, string>>();

        public int StatusCode { get; set; } = 200;
        public string ContentType { get; set; }
        public Encoding ContentCharset { get; set; }
        public Stream Body { get; set; }

        public void AddHeader(string name, string value) => _headers.Add(new KeyValuePair<string, string>(name, value));

        internal void WriteTo(Stream stream)
        {
            var body = new MemoryStream();
            Body?.CopyTo(body);
            var head = new StringBuilder($"HTTP/1.1 {StatusCode} {(HttpStatusCode)StatusCode}\r\n");
            if (ContentType != null)
                head.Append("Content-Type: " + ContentType + (ContentCharset != null ? "; charset=" + ContentCharset.WebName : "") + "\r\n");
            foreach (var header in _headers) head.Append(header.Key + ": " + header.Value + "\r\n");
            head.Append("Content-Length: " + body.Length + "\r\n\r\n");
            var headBytes = Encoding.ASCII.GetBytes(head.ToString());
            stream.Write(headBytes, 0, headBytes.Length);
            body.WriteTo(stream);
            stream.Flush();
        }
    }

    public class HttpListener
    {
        private TcpListener _listener;

        public MessageHandler MessageReceived { get; set; }
        public CompositeIMessageSerializer BodyDecoder { get; set; }
        public SecureTcpChannelFactory ChannelFactory { get; set; }

        public void Start(IPAddress address, int port)
        {
            _listener = new TcpListener(address, port);
            _listener.Start();
            new Thread(Accept) { IsBackground = true }.Start();
        }

        public void Stop()
        {
            _listener?.Stop();
        }

        private void Accept()
        {
            try
            {
                while (true)
                {
                    var client = _listener.AcceptTcpClient();
                    new Thread(() => Serve(client)) { IsBackground = true }.Start();
                }
            }
            catch (SocketException)
            {
                // the listener was stopped
            }
            catch (ObjectDisposedException)
            {
            }
        }

        private void Serve(TcpClient client)
        {
            try
            {
                Stream stream = client.GetStream();
                if (ChannelFactory != null) stream = ChannelFactory.Open(stream);
                var channel = new TcpChannel(client, stream);
                HttpRequest request;
                while ((request = Read(stream)) != null)
                    MessageReceived?.Invoke(channel, request);
            }
            catch (Exception)
            {
                // the connection was closed or the handshake failed
            }
            finally
            {
                client.Close();
            }
        }

        private HttpRequest Read(Stream stream)
        {
            var requestLine = ReadLine(stream);
            if (string.IsNullOrEmpty(requestLine)) return null;
            var parts = requestLine.Split(' ');
            var request = new HttpRequest { HttpMethod = parts[0] };
            string line;
            while (!string.IsNullOrEmpty(line = ReadLine(stream)))
            {
                var colon = line.IndexOf(':');
                if (colon > 0) request.Headers[line.Substring(0, colon).Trim()] = line.Substring(colon + 1).Trim();
            }

            request.Headers.TryGetValue("Host", out var host);
            request.Uri = new Uri((ChannelFactory != null ? "https://" : "http://") + (host ?? "localhost") + parts[1]);
            request.Headers.TryGetValue("Content-Length", out var length);
            var body = new byte[string.IsNullOrEmpty(length) ? 0 : int.Parse(length)];
            for (int read = 0, count; read < body.Length; read += count)
                if ((count = stream.Read(body, read, body.Length - read)) == 0) return null;
            BodyDecoder?.Decode(request, body);
            return request;
        }

        private static string ReadLine(Stream stream)
        {
            var line = new StringBuilder();
            int b;
            while ((b = stream.ReadByte()) != -1 && b != '\n')
                if (b != '\r') line.Append((char)b);
            return b == -1 && line.Length == 0 ? null : line.ToString();
        }
    }
}

// Plain stand-in for the control-room sign-in service: an HTTP listener on 127.0.0.1 that answers each request
// with what the test hands it, and keeps each request as "METHOD url|Authorization|body".
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;

internal sealed class ControlRoomStandIn : IDisposable
{
    private readonly HttpListener _listener = new HttpListener();
    private readonly Func<HttpListenerRequest, string, string> _answer;

    public readonly List<string> Requests = new List<string>();

    public string Address { get; }

    public ControlRoomStandIn(Func<HttpListenerRequest, string, string> answer)
    {
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        Address = $"http://127.0.0.1:{((IPEndPoint)probe.LocalEndpoint).Port}/";
        probe.Stop();

        _answer = answer;
        _listener.Prefixes.Add(Address);
        _listener.Start();
        Task.Run(Serve);
    }

    private async Task Serve()
    {
        while (_listener.IsListening)
        {
            HttpListenerContext context;
            try { context = await _listener.GetContextAsync(); }
            catch (Exception) { return; }

            string body;
            using (var reader = new StreamReader(context.Request.InputStream))
                body = reader.ReadToEnd();
            lock (Requests)
                Requests.Add($"{context.Request.HttpMethod} {context.Request.RawUrl}|{context.Request.Headers["Authorization"]}|{body}");

            try
            {
                var bytes = Encoding.UTF8.GetBytes(_answer(context.Request, body) ?? string.Empty);
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            }
            catch (Exception)
            {
                context.Response.StatusCode = 500;
            }
            context.Response.Close();
        }
    }

    public void Dispose() => _listener.Close();
}

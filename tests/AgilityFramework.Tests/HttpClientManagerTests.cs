using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using AgilityFramework.ConnectionManager;
using Xunit;

namespace AgilityFramework.Tests
{
    public class HttpClientManagerTests
    {
        /// <summary>
        /// Answers one request on 127.0.0.1 with its method, Authorization header, content type and body.
        /// </summary>
        private static string Serve(Func<string, string> call, int status = 200)
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            var port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            var url = "http://127.0.0.1:" + port + "/";
            var listener = new HttpListener();
            listener.Prefixes.Add(url);
            listener.Start();
            var serving = Task.Run(() =>
            {
                var context = listener.GetContext();
                var body = new StreamReader(context.Request.InputStream).ReadToEnd();
                var answer = Encoding.UTF8.GetBytes(context.Request.HttpMethod + "|" + context.Request.Headers["Authorization"] + "|" +
                                                    context.Request.ContentType + "|" + body);
                context.Response.StatusCode = status;
                context.Response.OutputStream.Write(answer, 0, answer.Length);
                context.Response.Close();
            });
            try
            {
                return call(url + "api/item");
            }
            finally
            {
                serving.Wait(5000);
                listener.Close();
            }
        }

        [Fact]
        public void Request_SendsMethodHeadersAndBody_AndReturnsTheAnswer()
        {
            var answer = Serve(url => HttpClientManager.Request(url, "{\"id\":1}", "POST", "application/json", 5000,
                new Dictionary<string, string> { { "Authorization", "Bearer abc" } }));

            Assert.Equal("POST|Bearer abc|application/json; charset=utf-8|{\"id\":1}", answer);
        }

        /// <summary>
        /// A proxy that this machine's addresses go through too (a WebProxy passes them by).
        /// </summary>
        private class LocalProxy : WebProxy, IWebProxy
        {
            public LocalProxy(string address) : base(address) { }

            Uri IWebProxy.GetProxy(Uri destination) => Address;

            bool IWebProxy.IsBypassed(Uri host) => false;
        }

        [Fact]
        public void Request_WithAProxy_GoesThroughTheProxy()
        {
            // Nothing listens on port 1: only the proxy can answer.
            var answer = Serve(proxy => HttpClientManager.Request("http://127.0.0.1:1/api/item", string.Empty, "GET", "text/plain", 5000,
                null, new LocalProxy(proxy)));

            Assert.Equal("GET|||", answer);
        }

        [Fact]
        public void Request_FailingStatus_ThrowsHttpRequestException()
        {
            Assert.Throws<HttpRequestException>(() =>
                Serve(url => HttpClientManager.Request(url, string.Empty, "GET", "text/plain", 5000), 500));
        }

        [Fact]
        public void MultiPartRequest_PostsTheParts()
        {
            var content = new MultipartFormDataContent { { new StringContent("report-data"), "file", "report.txt" } };

            var answer = Serve(url => HttpClientManager.MultiPartRequest(url, content, 5000, null));

            Assert.StartsWith("POST||multipart/form-data", answer);
            Assert.Contains("report-data", answer);
            Assert.Contains("filename=report.txt", answer);
        }
    }
}

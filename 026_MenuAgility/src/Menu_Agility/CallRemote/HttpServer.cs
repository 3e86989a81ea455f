/*
 * Serves HTTPS requests on the loopback address through a Griffin HttpListener secured with TLS
 * 1.2 and the given certificate. Subclasses supply the GET and POST handlers and call Listen to
 * start and Stop to end. Each incoming request except /favicon.ico is wrapped in an HttpProcessor
 * together with the channel and this server, and processed on its own thread.
 */
using System;
using System.Security.Authentication;
using System.Security.Cryptography.X509Certificates;
using System.Threading;
using Griffin.Net.Channels;
using Griffin.Net.Protocols.Http;
using Griffin.Net.Protocols.Serializers;

namespace Menu_Agility.CallRemote
{
    #region CLASS HttpServer

    public abstract class HttpServer
    {
        protected int Port;
        /// <summary>
        /// Built once in the constructor; Listen starts it and Stop shuts it down.
        /// </summary>
        private readonly HttpListener listener;
        private bool isActive = true;

        #region METHODS

        protected HttpServer(int port, X509Certificate2 certificate)
        {
            Port = port;
            listener = new HttpListener
            {
                MessageReceived = OnMessage,
                // The body can be decoded by default and since the Data container is IFormDecodable (IMessageEntity) it
                // will automatically take care of Content-type: x-www-form-urlencoded and make it possible for us to access
                // it through HttpRequest.RequestData.FormData and HttpRequest.RequestData.QueryParameters['key']
                BodyDecoder = new CompositeIMessageSerializer(),
            
                ChannelFactory = new SecureTcpChannelFactory(new ServerSideSslStreamBuilder(certificate, SslProtocols.Tls12)),
            };
        }

        internal abstract void HandleGetRequest(HttpProcessor httpProcessor);
        internal abstract void HandlePostRequest(
            HttpProcessor httpProcessor,
            HttpRequest inputData);

        protected void Stop()
        {
            isActive = false;
            listener.Stop();
        }

        private void OnMessage(
            ITcpChannel channel,
            object message)
        {
            var request = (HttpRequest)message;
            var response = request.CreateResponse();

            // Favicon requests get an immediate 404 on the same channel, so no processor thread is
            // created for them.
            if (request.Uri.AbsolutePath == "/favicon.ico")
            {
                response.StatusCode = 404;
                channel.Send(response);
                return;
            }

            var httpProcessor = new HttpProcessor(channel, this, request);

            // A new thread per request lets OnMessage return without waiting for the handler to
            // finish.
            new Thread(httpProcessor.Process).Start();
            Thread.Sleep(1);
        }

        protected void Listen()
        {
            // Binding to Loopback accepts connections from the local machine only.
            listener.Start(System.Net.IPAddress.Loopback, Port);
        }
        #endregion
    }
    #endregion
}

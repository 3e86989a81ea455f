/*
 * Wraps one received HTTP request and its channel, and passes it to the owning server's GET or
 * POST handler, which answers by calling back into SendResponse. Process is the entry point after
 * construction. SendResponse closes the channel once the reply is sent, so each processor can
 * answer its request only once.
 */
using Griffin.Net.Protocols.Http;
using System.Text;
using Griffin.Net.Channels;

namespace Menu_Agility.CallRemote
{
    /// <summary>
    /// Process call from PLC
    /// </summary>
    internal class HttpProcessor
    {
        private readonly HttpServer _httpServer;
        private readonly ITcpChannel _socket;
        private readonly HttpRequest _request;
        private readonly string _contentType = "application/json";

        internal HttpProcessor(ITcpChannel socket, HttpServer server, HttpRequest request)
        {
            _socket = socket;
            _httpServer = server;
            _request = request;
            // HttpUrl is fixed from the request URI here and never changes afterwards.
            HttpUrl = request.Uri.ToString();
        }

        internal string HttpUrl { get; private set; }

        /// <summary>
        /// Process one call and generate a response
        /// </summary>
        internal void Process()
        {
            // Any method other than GET or POST matches no case, so this code sends no response
            // and leaves the channel open.
            switch (_request.HttpMethod)
            {
                case "GET":
                    HandleGetRequest();
                    break;
                case "POST":
                    HandlePostRequest();
                    break;
            }
        }

        internal void HandleGetRequest()
        {
            _httpServer.HandleGetRequest(this);
        }

        internal void HandlePostRequest()
        {
            _httpServer.HandlePostRequest(this, _request);
        }

        /// <summary>
        /// Every reply gets status 200, including error payloads; success or failure travels only
        /// in the JSON body. The "Connection: close" header matches the Close call that follows the
        /// Send.
        /// </summary>
        internal void SendResponse(string message) 
        {
            var response = _request.CreateResponse();
            response.StatusCode = 200;
            response.ContentType = _contentType;
            response.ContentCharset = Encoding.UTF8;
            response.AddHeader("Connection", "close");
            response.Body = new System.IO.MemoryStream(Encoding.UTF8.GetBytes(message));
            _socket.Send(response);
            _socket.Close();
        }
    }
}

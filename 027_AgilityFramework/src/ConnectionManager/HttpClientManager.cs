/*
 * Sends HTTP requests synchronously and returns the response body as a string. Requests without a
 * proxy share one lazily created HttpClient. A request with a proxy gets a new client that is
 * disposed when the call ends, which is why each finally block compares the client with Client()
 * before disposing it. Both public methods block on SendAsync with a millisecond timeout token,
 * turn cancellation into TimeoutException and rewrap HttpRequestException with the URL.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Threading;

namespace AgilityFramework.ConnectionManager {
    public class HttpClientManager {
        public HttpClientManager() { }

        #region establish connection

        /// <summary>
        /// Created on first use and never disposed here; Lazy's default mode is thread-safe, so
        /// concurrent first callers still get one client.
        /// </summary>
        private static readonly Lazy<HttpClient> LazyHttpClient = new Lazy<HttpClient>(() => new HttpClient());

        private static HttpClient Client() {
            return LazyHttpClient.Value;
        }

        /// <summary>
        /// Builds a fresh client whose handler sends default credentials and pre-authenticates,
        /// then applies the process-wide settings in Prepare; the caller owns and must dispose the
        /// returned client.
        /// </summary>
        private static HttpClient ClientReconnect() {
            var handler = new HttpClientHandler {
                UseDefaultCredentials = true,
                PreAuthenticate = true,
                MaxConnectionsPerServer = 20
            };
            var client = new HttpClient(handler);

            Prepare();

            return client;
        }

        /// <summary>
        /// ServicePointManager values are global to the process and affect every later connection,
        /// not just clients made here.
        /// </summary>
        private static void Prepare() {
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
            ServicePointManager.DefaultConnectionLimit = 9999;
            ServicePointManager.Expect100Continue = true;
        }

        #endregion

        #region request

        public static string MultiPartRequest(string url, MultipartFormDataContent dataContent, int timeout,
            Dictionary<string, string> headers, WebProxy proxy = null) {
            HttpRequestMessage request = null;
            CancellationTokenSource timeoutCancellationTokenSource = null;
            HttpClient client = null;

            try {
                client = PrepareProxy(proxy);

                request = new HttpRequestMessage(HttpMethod.Post, url) {
                    Content = dataContent
                };

                PrepareHeaders(request, headers);

                // The timeout is in milliseconds; -1 means no limit, and other negative values
                // throw ArgumentOutOfRangeException, which neither catch below converts.
                timeoutCancellationTokenSource = new CancellationTokenSource(TimeSpan.FromMilliseconds(timeout));

                var response = client
                    .SendAsync(request, timeoutCancellationTokenSource.Token)
                    .GetAwaiter()
                    .GetResult();
                response.EnsureSuccessStatusCode();

                return response.Content.ReadAsStringAsync().GetAwaiter().GetResult();
            }
            catch (OperationCanceledException) {
                // HttpClient's own Timeout, 100 seconds by default on the shared client, also
                // surfaces as a cancellation, so it too becomes TimeoutException and caps larger
                // timeout arguments.
                throw new TimeoutException($"Request canceled. URL: {url}, timeout, {timeout}.");
            }
            catch (HttpRequestException ex) {
                throw new HttpRequestException("Request failed. Receive error, URL: " + url, ex);
            }
            finally {
                request?.Dispose();
                timeoutCancellationTokenSource?.Dispose();
                // The caller's multipart content is disposed even when sending fails, so it cannot
                // be reused for a retry.
                dataContent?.Dispose();
                if (client != Client()) client?.Dispose();
            }
        }

        public static string Request(string url, string postData, string method, string contentType, int timeout,
            Dictionary<string, string> headers = null, WebProxy proxy = null, FileStream fileStream = null) {
            HttpRequestMessage request = null;
            CancellationTokenSource timeoutCancellationTokenSource = null;
            HttpClient client = null;

            try {
                request = PrepareHttpRequestMessage(url, method, contentType, postData, fileStream);

                PrepareHeaders(request, headers);

                client = PrepareProxy(proxy);

                timeoutCancellationTokenSource = new CancellationTokenSource(TimeSpan.FromMilliseconds(timeout));
                var response = client
                    .SendAsync(request, timeoutCancellationTokenSource.Token)
                    .GetAwaiter()
                    .GetResult();
                response.EnsureSuccessStatusCode();

                return response.Content.ReadAsStringAsync().GetAwaiter().GetResult();
            }
            catch (OperationCanceledException) {
                throw new TimeoutException($"Request canceled. URL: {url}, timeout, {timeout}.");
            }
            catch (HttpRequestException ex) {
                throw new HttpRequestException("HTTP " + method + " Request failed. Receive error, URL: " + url, ex);
            }
            finally {
                // Disposing the request also disposes its content, and with it any FileStream
                // passed in, so the caller's stream is closed after the call.
                request?.Dispose();
                timeoutCancellationTokenSource?.Dispose();
                if (client != Client()) client?.Dispose();
            }
        }

        private static HttpRequestMessage PrepareHttpRequestMessage(string url, string method, string contentType,
            string data, FileStream fileStream) {
            var request = new HttpRequestMessage(new HttpMethod(method), url);

            // The comparison is with "GET" exactly: any other method string, including lowercase
            // "get", HEAD or DELETE, gets a body built from data or the stream.
            var hasBody = method != HttpMethod.Get.ToString();
            if (hasBody) request.Content = PrepareRequestBody(data, contentType, fileStream);

            return request;
        }

        private static HttpContent PrepareRequestBody(string data, string contentType, FileStream inputStream) {
            HttpContent content;
            if (inputStream == null) {
                // data must not be null, as StringContent rejects null; contentType must be a bare
                // media type such as application/json, because parameters like charset make the
                // header constructor throw FormatException.
                content = new StringContent(data, Encoding.UTF8, contentType);
            }
            else {
                var streamContent = new StreamContent(inputStream, 1024);
                streamContent.Headers.ContentType = new MediaTypeHeaderValue(contentType);

                content = streamContent;
            }

            return content;
        }

        /// <summary>
        /// Headers go onto the request itself, so content headers such as Content-Type are refused
        /// by TryAddWithoutValidation and dropped without error; a null dictionary adds nothing.
        /// </summary>
        private static void PrepareHeaders(HttpRequestMessage request, Dictionary<string, string> headers) {
            if (headers == null) return;

            foreach (var header in headers)
                request.Headers.TryAddWithoutValidation(header.Key, header.Value);
        }

        private static HttpClient PrepareProxy(WebProxy proxy) {
            if (proxy == null) return Client();

            {
                // A request through a proxy has a handler of its own: the shared client's handler is not changed.
                var handler = new HttpClientHandler();

                handler.UseProxy = true;
                handler.Proxy = proxy;
                return new HttpClient(handler);
            }
        }

        /// <summary>
        /// Reads the whole body through a StreamReader, decoding as UTF-8 unless a byte order mark
        /// says otherwise; disposing the reader also closes the content stream.
        /// </summary>
        private static string ReadResponse(HttpResponseMessage response) {
            StreamReader sr = null;

            try {
                sr = new StreamReader(response.Content.ReadAsStreamAsync().GetAwaiter().GetResult());

                return sr.ReadToEnd();
            }
            catch (Exception) {
                throw;
            }
            finally {
                sr?.Dispose();
            }
        }

        #endregion
    }
}

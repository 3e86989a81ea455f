/*
 * Supplies one shared HttpClient, built on first access and reused by all callers.
 */
using System;
using System.Net.Http;

 namespace AgilityHttpClientFactory
{
    public static class HttpClientProvider
    {
        /// <summary>
        /// Lazy's default thread-safe mode means concurrent first reads create only one client.
        /// </summary>
        private static readonly Lazy<HttpClient> _lazyHttpClient = new Lazy<HttpClient>(() => new HttpClient(new HttpClientHandler()) { Timeout = TimeSpan.FromSeconds(100) });

        public static HttpClient Instance => _lazyHttpClient.Value;
    }
}

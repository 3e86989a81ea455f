using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Net;
using AgilityDataManagement;
using AgilityDataManagement.Models.Machine;
using AgilityFramework.ConnectionManager;
using AgilityFramework.Utility;
using AgilityLog;
using Newtonsoft.Json;

namespace AgilityFramework {
    /// <summary>
    /// Connection to the Agility server (one of several addresses) and the machine configuration it hands out.
    /// </summary>
    public class AgilityConnection {
        private readonly WebProxy _proxy;
        private readonly string[] _addresses;

        public AgilityConnection(WebProxy proxy, string[] addresses) : this(proxy, addresses, false) { }

        /// <param name="proxy">Proxy of every request, or null.</param>
        /// <param name="addresses">Server addresses, each ending in '/'.</param>
        /// <param name="offline">True to start without looking for a server.</param>
        public AgilityConnection(WebProxy proxy, string[] addresses, bool offline) {
            _proxy = proxy;
            _addresses = addresses ?? new string[0];
            Offline = true;

            if (!offline) SetServerAddress();
        }

        public DataManagement AgilityDataManagement => ConstantsUtility.DataManagement;

        public string ConnectionAddress { get; private set; } = string.Empty;

        public bool Offline { get; private set; }

        public IEnumerable<string> GetAdress => _addresses;

        /// <summary>
        /// Server addresses of the application settings, key "ConnectionAddresses", separated by ';'.
        /// </summary>
        public static string[] GetConnectionAddresses() {
            return (ConfigurationManager.AppSettings["ConnectionAddresses"] ?? string.Empty)
                .Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
        }

        public static WebProxy GetProxyConfiguration() {
            return GetProxyConfiguration(out _);
        }

        /// <summary>
        /// Proxy of the menu settings, or null when none is set or it is switched off.
        /// </summary>
        public static WebProxy GetProxyConfiguration(out string proxyUrl) {
            proxyUrl = string.Empty;
            var menuSettings = ConstantsUtility.DataManagement.AgilityConfiguration.MenuSettings;

            if (!menuSettings.UseProxy || string.IsNullOrWhiteSpace(menuSettings.ProxyServer)) return null;

            proxyUrl = menuSettings.ProxyServer;
            return new WebProxy(proxyUrl) { UseDefaultCredentials = true };
        }

        public WebProxy GetProxy() {
            return _proxy;
        }

        /// <summary>
        /// Takes the first address that answers; with none, the connection is offline.
        /// </summary>
        public void SetServerAddress() {
            foreach (var address in _addresses) {
                ConnectionAddress = address;
                Offline = false;

                if (VerifyInternetAccess(false)) return;
            }

            ConnectionAddress = _addresses.FirstOrDefault() ?? string.Empty;
            Offline = true;
        }

        /// <summary>
        /// Tells whether the server answers; when asked, looks for another address if it does not.
        /// </summary>
        public bool VerifyInternetAccess(bool searchOtherAddress) {
            try {
                HttpClientManager.Request(ConnectionAddress, string.Empty, Constants.HttpGetConstant, string.Empty, 5000,
                    null, _proxy);
                Offline = false;
            }
            catch (Exception e) {
                Log.LogEvent(nameof(VerifyInternetAccess), ConnectionAddress, e.Message, Log.LogSeverity.Warning);
                Offline = true;

                if (searchOtherAddress) SetServerAddress();
            }

            return !Offline;
        }

        public string GetContent(string url, string data, string method, string contentType,
            Dictionary<string, string> headers) {
            return GetContent(url, data, method, contentType, headers, 60000);
        }

        /// <summary>
        /// Sends the request and returns the answer; "" when it fails. Without method it is a GET whose data is
        /// the query appended to the url.
        /// </summary>
        public string GetContent(string url, string data, string method, string contentType,
            Dictionary<string, string> headers, int timeout) {
            try {
                if (string.IsNullOrWhiteSpace(method)) method = Constants.HttpGetConstant;
                if (method == Constants.HttpGetConstant) url += data;

                return HttpClientManager.Request(url, data ?? string.Empty, method,
                    string.IsNullOrWhiteSpace(contentType) ? "application/json" : contentType, timeout, headers, _proxy);
            }
            catch (Exception e) {
                Log.LogEvent(nameof(GetContent), url, e.Message, Log.LogSeverity.Error);
                return string.Empty;
            }
        }

        /// <summary>
        /// Posts the JSON body to the url of the server at <paramref name="address"/>.
        /// </summary>
        public string GetUrlContent(string address, string url, string body) {
            if (string.IsNullOrWhiteSpace(address)) return string.Empty;

            return GetContent(url, body, "POST", "application/json", null);
        }

        /// <summary>
        /// Asks the server for the settings of this machine and saves them in the configuration.
        /// </summary>
        public bool GetMachineConfiguration() {
            if (Offline) return false;

            var url = ConnectionAddress + Constants.ApiRestUri + "/" +
                      string.Format(Constants.MachineConfigurationUri, Uri.EscapeDataString(ConstantsUtility.MachineName));
            var response = GetContent(url, string.Empty, Constants.HttpGetConstant, string.Empty, null);

            try {
                var machine = JsonConvert.DeserializeObject<Machine>(response);
                if (machine == null) return false;

                machine.LastSavedDay = DateTime.Now;
                AgilityDataManagement.AgilityConfiguration.MachineSettings = machine;

                return true;
            }
            catch (Exception e) {
                Log.LogEvent(nameof(GetMachineConfiguration), url, e.Message, Log.LogSeverity.Error);
                return false;
            }
        }
    }
}

// Stand-in for the NativeMessaging library (browser native-messaging hosts), which the package feed does not serve.
// Written from 003_AgilityChromeHost's calls only: messages are UTF-8 JSON with a 4-byte native-order length on
// stdin/stdout; the host manifest is written beside the executable and registered per browser under the
// current user's NativeMessagingHosts registry key.
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Text;
using Microsoft.Win32;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace NativeMessaging
{
    /// <summary>
    /// Browsers the manifest is registered for.
    /// </summary>
    public enum ChromiumBrowser
    {
        GoogleChrome,
        MicrosoftEdge
    }

    /// <summary>
    /// Library trace; written to standard error, since standard output carries the messages.
    /// </summary>
    public static class Log
    {
        public static bool Active = true;

        internal static void Write(string text)
        {
            if (Active)
                Console.Error.WriteLine(text);
        }
    }

    /// <summary>
    /// Base of a native-messaging host: reads the browser's messages from standard input and writes replies to
    /// standard output.
    /// </summary>
    public abstract class Host
    {
        private readonly Stream input = Console.OpenStandardInput();
        private readonly Stream output = Console.OpenStandardOutput();
        private readonly object writeLock = new object();

        public List<ChromiumBrowser> SupportedBrowsers { get; } = new List<ChromiumBrowser>();

        protected Host() : this(true)
        {
        }

        /// <param name="sendConfirmationReceived">Kept as given: no caller shows what it changes.</param>
        protected Host(bool sendConfirmationReceived)
        {
        }

        /// <summary>
        /// Name of the host in the manifest and in the registry.
        /// </summary>
        public abstract string Hostname { get; }

        protected abstract void ProcessReceivedMessage(JObject message);

        private string ManifestPath => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Hostname + ".json");

        /// <summary>
        /// Writes the host manifest beside the executable.
        /// </summary>
        public void GenerateManifest(string description, string[] allowedOrigins, bool overwrite)
        {
            if (File.Exists(ManifestPath) && !overwrite)
                return;
            var manifest = new JObject
            {
                ["name"] = Hostname,
                ["description"] = description,
                ["path"] = (Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly()).Location,
                ["type"] = "stdio",
                ["allowed_origins"] = new JArray(allowedOrigins)
            };
            File.WriteAllText(ManifestPath, manifest.ToString(Formatting.Indented));
            Log.Write("Manifest written: " + ManifestPath);
        }

        /// <summary>
        /// Points each supported browser at the manifest.
        /// </summary>
        public void Register()
        {
            foreach (var browser in SupportedBrowsers)
            {
                using (var key = Registry.CurrentUser.CreateSubKey(RegistryKeyName(browser)))
                    key.SetValue(string.Empty, ManifestPath);
                Log.Write("Registered for " + browser);
            }
        }

        /// <summary>
        /// True when every supported browser points at this host's manifest and the manifest exists.
        /// </summary>
        public bool IsRegistered()
        {
            foreach (var browser in SupportedBrowsers)
            {
                using (var key = Registry.CurrentUser.OpenSubKey(RegistryKeyName(browser)))
                {
                    if (key?.GetValue(string.Empty) as string != ManifestPath)
                        return false;
                }
            }
            return File.Exists(ManifestPath);
        }

        private string RegistryKeyName(ChromiumBrowser browser)
        {
            var vendor = browser == ChromiumBrowser.GoogleChrome ? @"Google\Chrome" : @"Microsoft\Edge";
            return @"Software\" + vendor + @"\NativeMessagingHosts\" + Hostname;
        }

        /// <summary>
        /// Reads messages until the browser closes standard input; each one goes to ProcessReceivedMessage.
        /// </summary>
        public void Listen()
        {
            string message;
            while ((message = Read()) != null)
            {
                try
                {
                    ProcessReceivedMessage(JObject.Parse(message));
                }
                catch (Exception ex)
                {
                    Log.Write("Message not processed: " + ex.Message);
                }
            }
            Log.Write("Standard input closed");
        }

        /// <summary>
        /// Writes one message to the browser.
        /// </summary>
        public void SendMessage(JObject data)
        {
            var bytes = Encoding.UTF8.GetBytes(data.ToString(Formatting.None));
            lock (writeLock)
            {
                output.Write(BitConverter.GetBytes(bytes.Length), 0, 4);
                output.Write(bytes, 0, bytes.Length);
                output.Flush();
            }
        }

        private string Read()
        {
            var header = ReadExactly(4);
            if (header == null)
                return null;
            var body = ReadExactly(BitConverter.ToInt32(header, 0));
            return body == null ? null : Encoding.UTF8.GetString(body);
        }

        private byte[] ReadExactly(int count)
        {
            var buffer = new byte[count];
            var offset = 0;
            while (offset < count)
            {
                var read = input.Read(buffer, offset, count - offset);
                if (read == 0)
                    return null;
                offset += read;
            }
            return buffer;
        }
    }
}

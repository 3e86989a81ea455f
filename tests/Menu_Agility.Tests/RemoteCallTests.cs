using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading;
using AgilityFramework.Automation;
using Menu_Agility.CallRemote;
using System.Runtime.Serialization.Json;
using System.Xml;
using System.Xml.Linq;
using Xunit;

namespace Menu_Agility.Tests
{
    public class RemoteCallTests
    {
        // A self-signed certificate for 127.0.0.1, made with the openssl command.
        private static X509Certificate2 MakeCertificate()
        {
            var folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            OpenSsl(folder, "req -x509 -newkey rsa:2048 -nodes -keyout key.pem -out cert.pem -days 1 -subj /CN=127.0.0.1");
            OpenSsl(folder, "pkcs12 -export -out cert.pfx -inkey key.pem -in cert.pem -passout pass:test -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1");
            return new X509Certificate2(Path.Combine(folder, "cert.pfx"), "test");
        }

        private static void OpenSsl(string folder, string arguments)
        {
            var process = Process.Start(new ProcessStartInfo("openssl", arguments) { WorkingDirectory = folder, UseShellExecute = false, RedirectStandardError = true });
            process.StandardError.ReadToEnd();
            process.WaitForExit();
        }

        // A strict JSON reader: property names must be quoted. No reply lets a browser page of another origin read it.
        private static XElement Call(int port, string method, string body)
        {
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
            ServicePointManager.ServerCertificateValidationCallback = (sender, certificate, chain, errors) => true;
            var request = (HttpWebRequest)WebRequest.Create($"https://127.0.0.1:{port}/run");
            request.Method = method;
            request.Timeout = 10000;
            if (body != null)
            {
                var bytes = Encoding.UTF8.GetBytes(body);
                request.ContentType = "application/x-www-form-urlencoded";
                using (var stream = request.GetRequestStream()) stream.Write(bytes, 0, bytes.Length);
            }

            using (var response = request.GetResponse())
            using (var reader = new StreamReader(response.GetResponseStream()))
            {
                Assert.Null(response.Headers["Access-Control-Allow-Origin"]);
                return XElement.Load(JsonReaderWriterFactory.CreateJsonReader(Encoding.UTF8.GetBytes(reader.ReadToEnd()), XmlDictionaryReaderQuotas.Max));
            }
        }

        [Fact]
        public void Post_RunsTheAutomationWithItsArguments_GetIsRefused()
        {
            var free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            var port = ((IPEndPoint)free.LocalEndpoint).Port;
            free.Stop();

            AutosManager autosManager = null;
            var server = new AgilityMenuHttpServer(port, MakeCertificate(), ref autosManager);
            string ran = null;
            server.OnRun += (auto, args) =>
            {
                ran = auto + "|" + args;
                return auto == "Invoices";
            };
            server.StartASync();
            Thread.Sleep(500);
            try
            {
                var ok = Call(port, "POST", "{\"auto\":\"Invoices\",\"args\":{\"month\":\"3\",\"client\":\"Ana B\",\"size\":\"5\\\" screen\"}}");
                Assert.Equal("ok", (string)ok.Element("result"));
                Assert.Equal("Invoices| \"3\" \"Ana B\" \"5\\\" screen\"", ran);

                Assert.Equal("error", (string)Call(port, "POST", "{\"auto\":\"Other\",\"args\":{}}").Element("result"));

                var refused = Call(port, "GET", null);
                Assert.Equal("error", (string)refused.Element("result"));
                Assert.Equal("use post instead", (string)refused.Element("description"));
            }
            finally
            {
                server.StopASync();
            }
        }
    }
}

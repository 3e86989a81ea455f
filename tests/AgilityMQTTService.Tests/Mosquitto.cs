using System;
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace AgilityMQTTService.Tests
{
	// Debian's mosquitto for one test. The client's ports are fixed (1883, 8883), so each broker listens on a loopback
	// address of its own (127.x.y.z, this machine) to keep parallel test runs apart.
	public sealed class Mosquitto : IDisposable
	{
		private static readonly Random random = new Random();
		public readonly string Address;
		private readonly string folder = Path.Combine(Path.GetTempPath(), "mosquitto-" + Guid.NewGuid().ToString("N"));
		private readonly Process process;

		public Mosquitto(bool tls, params string[] accounts)
		{
			lock (random) Address = "127." + random.Next(1, 255) + "." + random.Next(1, 255) + "." + random.Next(2, 255);
			Directory.CreateDirectory(folder);
			string passwords = Path.Combine(folder, "passwords");
			File.WriteAllText(passwords, "");
			foreach (string account in accounts)
				Run("mosquitto_passwd", "-b " + passwords + " " + account + " " + Password(account));
			var config = new StringBuilder("user root\nper_listener_settings false\nallow_anonymous false\nlog_type all\n");
			config.Append("password_file " + passwords + "\nlog_dest file " + Path.Combine(folder, "log") + "\nlistener 1883 " + Address + "\n");
			if (tls)
			{
				// The broker's own certificate, signed by the test CA whose certificate the client embeds (Security/ca.crt).
				string key = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestCa.key");
				string authority = Path.Combine(folder, "ca.crt");
				using (var resource = typeof(Client).Assembly.GetManifestResourceStream("AgilityMQTTService.Security.ca.crt"))
				using (var file = File.Create(authority))
					resource.CopyTo(file);
				Run("openssl", "req -new -newkey rsa:2048 -nodes -keyout " + folder + "/server.key -subj /CN=" + Address + " -addext subjectAltName=IP:" + Address
					+ " -CA " + authority + " -CAkey " + key + " -x509 -days 2 -out " + folder + "/server.crt");
				config.Append("listener 8883 " + Address + "\ncafile " + authority + "\ncertfile " + folder + "/server.crt\nkeyfile " + folder + "/server.key\nrequire_certificate true\n");
			}
			File.WriteAllText(Path.Combine(folder, "mosquitto.conf"), config.ToString());
			process = Process.Start(new ProcessStartInfo("mosquitto", "-c " + Path.Combine(folder, "mosquitto.conf")) { UseShellExecute = false });
			for (int attempt = 0; attempt < 50 && !Log.Contains(" running"); attempt++) Thread.Sleep(100);
		}

		// The accounts' passwords are the placeholders written in Client.
		public static string Password(string account)
		{
			return account == "AgilityBroadcastOwner" ? "<MQTT_OWNER_PASSWORD>" : "<MQTT_PASSWORD>";
		}

		public string Log
		{
			get
			{
				string log = Path.Combine(folder, "log");
				using (var reader = new StreamReader(new FileStream(log, FileMode.OpenOrCreate, FileAccess.Read, FileShare.ReadWrite)))
					return reader.ReadToEnd();
			}
		}

		public bool WaitForLog(string text)
		{
			for (int attempt = 0; attempt < 50; attempt++)
			{
				if (Log.Contains(text)) return true;
				Thread.Sleep(100);
			}
			return false;
		}

		// Publishes one QoS 0 message over MQTT 3.1.1 with the owner account.
		public void Publish(string topic, string message)
		{
			using (var client = new TcpClient(Address, 1883))
			{
				NetworkStream stream = client.GetStream();
				Write(stream, 0x10, Text("MQTT"), new byte[] { 4, 0xC2, 0, 60 }, Text("test-publisher"), Text("AgilityBroadcastOwner"), Text(Password("AgilityBroadcastOwner")));
				var connack = new byte[4];
				stream.Read(connack, 0, 4);
				Write(stream, 0x30, Text(topic), Encoding.UTF8.GetBytes(message));
				Write(stream, 0xE0);
			}
		}

		private static byte[] Text(string value)
		{
			byte[] bytes = Encoding.UTF8.GetBytes(value);
			var result = new byte[bytes.Length + 2];
			result[0] = (byte)(bytes.Length >> 8);
			result[1] = (byte)bytes.Length;
			bytes.CopyTo(result, 2);
			return result;
		}

		private static void Write(Stream stream, byte header, params byte[][] parts)
		{
			var body = new MemoryStream();
			foreach (byte[] part in parts) body.Write(part, 0, part.Length);
			stream.WriteByte(header);
			stream.WriteByte((byte)body.Length);
			body.WriteTo(stream);
		}

		private static void Run(string file, string arguments)
		{
			var info = new ProcessStartInfo(file, arguments) { UseShellExecute = false, RedirectStandardError = true };
			using (var run = Process.Start(info))
			{
				run.StandardError.ReadToEnd();
				run.WaitForExit();
			}
		}

		public void Dispose()
		{
			if (!process.HasExited) process.Kill();
			process.WaitForExit();
			Directory.Delete(folder, true);
		}
	}
}

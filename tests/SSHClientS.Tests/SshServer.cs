using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SSHClientS.Tests
{
	// Debian's sshd on 127.0.0.1 on a free port, with a local test account; needs root.
	public sealed class SshServer : IDisposable
	{
		public const string User = "agilitysshtest";
		public const string Password = "Agility-test-1";
		public int Port;
		public string Unavailable;
		private Process sshd;
		private readonly string folder = Path.Combine(Path.GetTempPath(), "sshd-" + Guid.NewGuid().ToString("N"));

		public SshServer()
		{
			try { Start(); }
			catch (Exception ex) { Unavailable = ex.Message; }
		}

		private static void Run(string file, string arguments, string input = null)
		{
			var info = new ProcessStartInfo(file, arguments) { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardError = true };
			using (var process = Process.Start(info))
			{
				if (input != null) process.StandardInput.Write(input);
				process.StandardInput.Close();
				string error = process.StandardError.ReadToEnd();
				process.WaitForExit();
				if (process.ExitCode != 0) throw new InvalidOperationException(file + ": " + error);
			}
		}

		private void Start()
		{
			if (!File.Exists("/usr/sbin/sshd")) throw new InvalidOperationException("openssh-server is not installed");
			if (Environment.UserName != "root") throw new InvalidOperationException("sshd and the test account need root");
			Directory.CreateDirectory(folder);
			Directory.CreateDirectory("/run/sshd");
			if (!File.ReadAllText("/etc/passwd").Contains(User + ":")) Run("/usr/sbin/useradd", "-m -s /bin/sh " + User);
			Run("/usr/sbin/chpasswd", "", User + ":" + Password + "\n");
			string key = Path.Combine(folder, "host_key");
			Run("/usr/bin/ssh-keygen", "-q -t ed25519 -N \"\" -f " + key);
			var listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			Port = ((IPEndPoint)listener.LocalEndpoint).Port;
			listener.Stop();
			string config = Path.Combine(folder, "sshd_config");
			File.WriteAllText(config, "Port " + Port + "\nListenAddress 127.0.0.1\nHostKey " + key + "\nPidFile " + Path.Combine(folder, "pid")
				+ "\nPasswordAuthentication yes\nKbdInteractiveAuthentication no\nUsePAM no\nStrictModes no\nAllowUsers " + User + "\n");
			sshd = Process.Start(new ProcessStartInfo("/usr/sbin/sshd", "-D -e -f " + config) { UseShellExecute = false });
			for (int attempt = 0; attempt < 50; attempt++)
			{
				try { using (new TcpClient("127.0.0.1", Port)) return; }
				catch (SocketException) { Thread.Sleep(200); }
			}
			throw new InvalidOperationException("sshd did not start");
		}

		public void Dispose()
		{
			if (sshd != null && !sshd.HasExited) sshd.Kill();
			try { Directory.Delete(folder, true); } catch (IOException) { }
		}
	}
}

/*
 * Wraps an SSH.NET client in a password-authenticated interactive shell session. Connect builds
 * the connection settings and, once the link is up, opens a shell stream with a reader and an
 * auto-flushing writer over it. Command must follow a successful Connect, since it uses the
 * client, writer, reader and stream that Connect sets. It writes the text, waits, then collects
 * whatever lines the shell produced. Disconnect and Dispose release the client.
 */
namespace SSHClientS
{
	public class SSHClient : System.IDisposable
	{
		private Renci.SshNet.ConnectionInfo connectionInfo;

		private Renci.SshNet.SshClient client;

		private Renci.SshNet.ShellStream shellStream;

		private bool disposed;

		private System.IO.StreamReader reader;

		private System.IO.StreamWriter writer;

		public bool Connect(string user, string host, string password, string port = "22")
		{
			// The non-short-circuit | evaluates all three checks, and any null or blank value
			// throws before a connection is attempted.
			if (string.IsNullOrWhiteSpace(user) | string.IsNullOrWhiteSpace(host) | string.IsNullOrWhiteSpace(password))
			{
				throw new System.ArgumentException(ErrorMessages.cd());
			}
			int portNumber;
			// Text that is not an integer, such as "abc", falls back to 22.
			if (!int.TryParse(port, out portNumber))
			{
				portNumber = 22;
			}
			connectionInfo = new Renci.SshNet.ConnectionInfo(host, portNumber, user, new Renci.SshNet.AuthenticationMethod[1]
			{
				new Renci.SshNet.PasswordAuthenticationMethod(user, password)
			})
			{
				Timeout = System.TimeSpan.FromSeconds(60.0)
			};
			client = new Renci.SshNet.SshClient(connectionInfo)
			{
				KeepAliveInterval = System.TimeSpan.FromSeconds(120.0)
			};
			try
			{
				client.Connect();
				// The stream and its reader and writer are created only on a live connection;
				// otherwise Connect returns false.
				if (client.IsConnected)
				{
					System.Collections.Generic.Dictionary<Renci.SshNet.Common.TerminalModes, uint> modes = new System.Collections.Generic.Dictionary<Renci.SshNet.Common.TerminalModes, uint>
					{
						{
							Renci.SshNet.Common.TerminalModes.ONLCR,
							72u
						}
					};
					// Requests an 80 by 24 character terminal of 800 by 600 pixels with a
					// 1024-byte buffer.
					shellStream = client.CreateShellStream(StringTable.bt(-1570578846), 80u, 24u, 800u, 600u, 1024, modes);
					reader = new System.IO.StreamReader(shellStream);
					// AutoFlush pushes each write to the shell at once, so no separate Flush is
					// needed.
					writer = new System.IO.StreamWriter(shellStream)
					{
						AutoFlush = true,
						NewLine = StringTable.bt(-1570578818)
					};
				}
			}
			catch (System.Exception ex)
			{
				// Only a failure whose message matches one of these texts disposes the client and
				// becomes an ArgumentException; any other error propagates unchanged.
				if (ex.Message == StringTable.bt(-1570578810) || ex.Message.Contains(StringTable.bt(-1570578787)))
				{
					client.Dispose();
					throw new System.ArgumentException(ErrorMessages.cb());
				}
				throw;
			}
			return client.IsConnected;
		}

		public void Disconnect()
		{
			try
			{
				client.Disconnect();
				client.Dispose();
			}
			catch (System.Exception ex)
			{
				// On a matching failure the client is still disposed and the error is swallowed.
				if (ex.Message.Contains(StringTable.bt(-1570578763)))
				{
					client.Dispose();
					return;
				}
				throw;
			}
		}

		public string Command(string run)
		{
			try
			{
				// Throwing here passes through the catch below, which checks its message like any
				// other error.
				if (!client.IsConnected)
				{
					client.Dispose();
					throw new System.Exception(ErrorMessages.cc());
				}
				// A null or empty command skips sending and only reads pending output.
				if (!string.IsNullOrEmpty(run))
				{
					SendCommand(run, writer, shellStream);
				}
				return ReadOutput(reader).ToString();
			}
			catch (System.Exception ex)
			{
				if (ex.Message.Contains(StringTable.bt(-1570578717)))
				{
					client.Dispose();
					throw new System.Exception(ErrorMessages.cs());
				}
				throw;
			}
		}

		protected virtual void Dispose(bool disposing)
		{
			// The flag turns every call after the first into a no-op.
			if (!disposed)
			{
				if (disposing)
				{
					if (writer != null)
					{
						writer.Dispose();
					}
					if (reader != null)
					{
						reader.Dispose();
					}
					if (shellStream != null)
					{
						shellStream.Dispose();
					}
					if (client != null)
					{
						client.Dispose();
					}
				}
				disposed = true;
			}
		}

		public void Dispose()
		{
			Dispose(disposing: true);
			System.GC.SuppressFinalize(this);
		}

		private static void SendCommand(string command, System.IO.StreamWriter commandWriter, Renci.SshNet.ShellStream stream)
		{
			// Both branches end with the same terminator, because the writer's NewLine is built
			// from the same id as the text appended below.
			if (command.Contains(StringTable.bt(-1570578676)))
			{
				command = command.Replace(StringTable.bt(-1570578676), string.Empty);
				commandWriter.WriteLine(command);
			}
			else
			{
				commandWriter.Write(command + StringTable.bt(-1570578818));
			}
			// After a fixed one-second pause, this polls up to 30 times at 500 ms, waiting at most
			// about 16 seconds in total for any data.
			System.Threading.Thread.Sleep(1000);
			for (int attempt = 0; stream.Length == 0L && attempt < 30; attempt++)
			{
				System.Threading.Thread.Sleep(500);
			}
		}

		private System.Text.StringBuilder ReadOutput(System.IO.StreamReader outputReader)
		{
			System.Text.StringBuilder output = new System.Text.StringBuilder();
			int attempt;
			// This waits up to 30 × 500 ms = 15 s for data, then a further 2 s. It then reads
			// lines until ReadLine returns null.
			for (attempt = 0; !shellStream.DataAvailable && attempt < 30; attempt++)
			{
				System.Threading.Thread.Sleep(500);
			}
			System.Threading.Thread.Sleep(2000);
			string line;
			while ((line = outputReader.ReadLine()) != null)
			{
				output.AppendLine(line);
				System.Threading.Thread.Sleep(10);
			}
			return output;
		}
	}
}

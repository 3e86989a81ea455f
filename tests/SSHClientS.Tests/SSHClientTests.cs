using System;
using Xunit;

namespace SSHClientS.Tests
{
	public class SSHClientTests : IClassFixture<SshServer>
	{
		private readonly SshServer server;

		public SSHClientTests(SshServer server)
		{
			this.server = server;
		}

		[SkippableFact]
		public void Connect_then_Command_runs_it_in_the_shell_and_returns_what_it_printed()
		{
			Skip.If(server.Unavailable != null, server.Unavailable);
			using (var client = new SSHClient())
			{
				Assert.True(client.Connect(SshServer.User, "127.0.0.1", SshServer.Password, server.Port.ToString()));
				// The writer's line terminator is a hidden string (a number here), so the command carries its own newline.
				string output = client.Command("echo agility$((6*7))\n");
				Assert.Contains("agility42", output);
			}
		}

		[SkippableFact]
		public void Disconnect_closes_the_session()
		{
			Skip.If(server.Unavailable != null, server.Unavailable);
			var client = new SSHClient();
			client.Connect(SshServer.User, "127.0.0.1", SshServer.Password, server.Port.ToString());
			client.Disconnect();
			Assert.ThrowsAny<Exception>(() => client.Command("echo again\n"));
		}

		[SkippableFact]
		public void Wrong_password_is_refused_by_the_server()
		{
			Skip.If(server.Unavailable != null, server.Unavailable);
			var client = new SSHClient();
			Assert.Throws<Renci.SshNet.Common.SshAuthenticationException>(() => client.Connect(SshServer.User, "127.0.0.1", "wrong", server.Port.ToString()));
		}

		[Fact]
		public void Missing_user_gives_the_part_own_error()
		{
			var error = Assert.Throws<ArgumentException>(() => new SSHClient().Connect("", "127.0.0.1", "secret"));
			Assert.Equal("cd", error.Message);
		}
	}
}

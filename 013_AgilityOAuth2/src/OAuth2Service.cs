/*
 * Signs a user in through a browser-based sign-on flow and revalidates an existing token.
 * LoginAsync opens the sign-in page with source, token and object id in the query string. It then
 * polls the same connection until the server reports success, the attempts run out or the shared
 * cancellation source fires. ReLoginAsync instead makes a single request with the token as a
 * bearer header. Each failure path returns a User with success false rather than throwing.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using System.Threading.Tasks;
using AgilityDataManagement.Models.User;
using AgilityFramework;
using AgilityLog;
using Newtonsoft.Json;

namespace AgilityOAuth2
{
	public class OAuth2Service
	{
		private readonly AgilityConnection _connection;

		private CancellationTokenSource _cts;

		public OAuth2Service(AgilityConnection agilityConnection, CancellationTokenSource cts)
		{
			_connection = agilityConnection;
			_cts = cts;
		}

		public async Task<User> LoginAsync(string source, string token, string objectId)
		{
			User user;
			try
			{
				string query = "source=" + source + "&token=" + token + "&objectId=" + objectId;
				OpenBrowser(_connection.ConnectionAddress + "?" + query);
				// A browser launch failure is only logged in OpenBrowser, so polling still runs.
				// Cancelling during the polling delay throws, and the catch below turns that into
				// a failed User.
				user = await Polling(source, token, _cts.Token);
			}
			catch (Exception ex)
			{
				user = new User
				{
					success = false,
					error = "Unexpected error on SSO Login: " + ex.Message
				};
			}
			return user;
		}

		public Task<User> ReLoginAsync(string source, string token)
		{
			if (string.IsNullOrEmpty(token))
			{
				User user = new User();
				user.success = false;
				user.error = "OAuth2: missing token.";
				return Task.FromResult(user);
			}
			Task<User> result;
			try
			{
				string query = "?token=" + token + "";
				Dictionary<string, string> headers = new Dictionary<string, string>();
				headers.Add("Authorization", "Bearer " + token);
				string content = _connection.GetContent(_connection.ConnectionAddress + "token/revalidate", query, null, null, headers);
				User user = JsonConvert.DeserializeObject<User>(content);
				if (user.success)
				{
					result = Task.FromResult(user);
				}
				else
				{
					User failure = new User();
					failure.success = false;
					// The raw response body becomes the error text, so the caller sees the
					// server's own reply.
					failure.error = content;
					result = Task.FromResult(failure);
				}
			}
			catch (Exception ex)
			{
				User failure = new User();
				failure.success = false;
				failure.error = ex.Message;
				result = Task.FromResult(failure);
			}
			return result;
		}

		private void OpenBrowser(string url)
		{
			try
			{
				ProcessStartInfo start = new ProcessStartInfo(url)
				{
					UseShellExecute = true
				};
				// UseShellExecute makes the OS open the URL with its default handler instead of
				// running it as an executable.
				Process.Start(start);
			}
			catch (Exception ex)
			{
				Log.LogEvent("SSO Login", "Unable to open browser to authenticate the user" + _connection.ConnectionAddress, ex.Message, Log.LogSeverity.Error);
			}
		}

		private async Task<User> Polling(string source, string token, CancellationToken cancellationToken)
		{
			string machineName = Environment.MachineName;
			// Makes up to 20 attempts with a 10-second wait after each unsuccessful one, about 200
			// seconds before giving up.
			for (int attempt = 0; attempt < 20; attempt++)
			{
				if (cancellationToken.IsCancellationRequested)
				{
					return new User
					{
						success = false,
						error = ""
					};
				}
				// Request or parse errors are swallowed so the next attempt simply retries.
				try
				{
					string query = "" + token + "" + source + "" + machineName;
					User user = JsonConvert.DeserializeObject<User>(_connection.GetContent(_connection.ConnectionAddress + "", query, null, null, null));
					if (user.success)
					{
						return user;
					}
				}
				catch (Exception)
				{
				}
				await Task.Delay(10000, cancellationToken);
			}
			return new User
			{
				success = false,
				error = ""
			};
		}
	}
}

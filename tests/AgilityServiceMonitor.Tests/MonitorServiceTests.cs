using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.ServiceProcess;
using System.Threading;
using Xunit;

namespace AgilityServiceMonitor.Tests
{
	public class MonitorServiceTests
	{
		// The two program files beside the service; their names are hidden numbers.
		private static readonly string[] Programs = { "-647609903", "-647609922" };

		// Runs the service under mono-service in a folder of its own, beside two scripts that log their pid and sleep.
		private sealed class RunningService : IDisposable
		{
			public readonly string Folder = Path.Combine(Path.GetTempPath(), "monitor-" + Guid.NewGuid().ToString("N"));

			public RunningService()
			{
				Directory.CreateDirectory(Folder);
				File.Copy(typeof(MonitorService).Assembly.Location, Path.Combine(Folder, "AgilityServiceMonitor.exe"));
				foreach (string program in Programs) WriteProgram(Path.Combine(Folder, program));
				var info = new ProcessStartInfo("mono-service", "-l:" + Path.Combine(Folder, "lock") + " -d:" + Folder + " AgilityServiceMonitor.exe") { UseShellExecute = false, WorkingDirectory = Folder };
				info.EnvironmentVariables["MONO_EVENTLOG_TYPE"] = "local:" + Path.Combine(Folder, "eventlog");
				Process.Start(info).WaitForExit();
				Assert.True(WaitFor(() => Programs.All(program => Pids(program).Length == 1), 15), "both programs started");
			}

			public int[] Pids(string program)
			{
				return MonitorServiceTests.Pids(Folder, program);
			}

			public void Signal(string signal)
			{
				Shell("kill -" + signal + " $(cat '" + Path.Combine(Folder, "lock") + "')");
			}

			public void Dispose()
			{
				if (File.Exists(Path.Combine(Folder, "lock"))) Signal("KILL");
				foreach (int pid in Programs.SelectMany(Pids).Where(IsAlive)) Shell("kill " + pid);
				Directory.Delete(Folder, true);
			}
		}

		// A program that logs its pid beside itself and sleeps.
		private static void WriteProgram(string path)
		{
			File.WriteAllText(path, "#!/bin/sh\necho $$ >> \"$0.pids\"\nexec sleep 300\n");
			Shell("chmod +x '" + path + "'");
		}

		private static int[] Pids(string folder, string program)
		{
			string path = Path.Combine(folder, program + ".pids");
			return File.Exists(path) ? File.ReadAllLines(path).Where(line => line.Length > 0).Select(int.Parse).ToArray() : new int[0];
		}

		private static void Shell(string command)
		{
			Process.Start(new ProcessStartInfo("/bin/sh", "-c \"" + command.Replace("\"", "\\\"") + "\"") { UseShellExecute = false }).WaitForExit();
		}

		private static bool IsAlive(int pid)
		{
			return Directory.Exists("/proc/" + pid) && !File.ReadAllText("/proc/" + pid + "/stat").Contains(") Z ");
		}

		private static bool WaitFor(Func<bool> condition, int seconds)
		{
			for (int tenth = 0; tenth < seconds * 10; tenth++)
			{
				if (condition()) return true;
				Thread.Sleep(100);
			}
			return condition();
		}

		[Fact]
		public void MonoService_starts_both_programs_from_its_folder_and_stop_kills_them()
		{
			using (var service = new RunningService())
			{
				int[] pids = Programs.Select(program => service.Pids(program)[0]).ToArray();
				Assert.All(pids, pid => Assert.True(IsAlive(pid)));
				service.Signal("TERM");
				Assert.True(WaitFor(() => !pids.Any(IsAlive), 10), "stop kills both programs");
			}
		}

		[Fact]
		public void Timer_restarts_an_exited_program_and_pause_kills_while_continue_starts_again()
		{
			using (var service = new RunningService())
			{
				Shell("kill " + service.Pids(Programs[0])[0]);
				Assert.True(WaitFor(() => service.Pids(Programs[0]).Length == 2, 30), "the 20 s timer restarts the exited program");
				Assert.Single(service.Pids(Programs[1]));
				Assert.True(WaitFor(() => Directory.GetFiles(Path.Combine(service.Folder, "eventlog"), "*.log", SearchOption.AllDirectories)
					.Any(entry => File.ReadAllText(entry).Contains("InstanceID: 101")), 5), "the restart is written to the event log");
				int[] running = Programs.Select(program => service.Pids(program).Last()).ToArray();
				service.Signal("USR1");
				Assert.True(WaitFor(() => !running.Any(IsAlive), 10), "pause kills both programs");
				service.Signal("USR2");
				Assert.True(WaitFor(() => service.Pids(Programs[1]).Length == 2, 10), "continue starts them again");
				Assert.Equal(3, service.Pids(Programs[0]).Length);
			}
		}

		[Fact]
		public void Timer_restarts_a_program_whose_restart_failed_once_and_stop_still_kills_both()
		{
			const BindingFlags flags = BindingFlags.NonPublic | BindingFlags.Instance;
			string folder = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/') + "/";
			Func<string, int[]> pids = program => Pids(folder, program);
			var service = new MonitorService();
			MethodInfo tick = typeof(MonitorService).GetMethod("Timer_Elapsed", flags);
			try
			{
				foreach (string program in Programs) WriteProgram(folder + program);
				typeof(MonitorService).GetMethod("OnStart", flags).Invoke(service, new object[] { null });
				Assert.True(WaitFor(() => Programs.All(program => pids(program).Length == 1), 10), "both programs started");
				// The first program exits, and a tick cannot start it again.
				Action exitAndFailRestart = () =>
				{
					Shell("chmod -x '" + folder + Programs[0] + "'; kill " + pids(Programs[0]).Last());
					Assert.True(WaitFor(() => !Directory.Exists("/proc/" + pids(Programs[0]).Last()), 10));
					tick.Invoke(service, new object[] { null, null });
					Shell("chmod +x '" + folder + Programs[0] + "'");
				};
				exitAndFailRestart();
				tick.Invoke(service, new object[] { null, null });
				Assert.True(WaitFor(() => pids(Programs[0]).Length == 2, 10), "the next tick starts it again");
				exitAndFailRestart();
				typeof(MonitorService).GetMethod("OnStop", flags).Invoke(service, null);
				Assert.True(WaitFor(() => !IsAlive(pids(Programs[1]).Single()), 10), "stop kills the other program");
			}
			finally
			{
				foreach (int pid in Programs.SelectMany(pids).Where(IsAlive)) Shell("kill " + pid);
				foreach (string program in Programs)
				{
					File.Delete(folder + program);
					File.Delete(folder + program + ".pids");
				}
			}
		}

		[Fact]
		public void Session_change_writes_its_state_into_the_state_file_beside_the_service()
		{
			var service = new MonitorService();
			var onSessionChange = typeof(MonitorService).GetMethod("OnSessionChange", BindingFlags.NonPublic | BindingFlags.Instance);
			string stateFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "-647610214");
			foreach (var change in new[] { Tuple.Create(SessionChangeReason.SessionLock, "-647610162"), Tuple.Create(SessionChangeReason.SessionLogoff, "-647610157") })
			{
				var description = Activator.CreateInstance(typeof(SessionChangeDescription), BindingFlags.NonPublic | BindingFlags.Instance, null, new object[] { change.Item1, 1 }, null);
				onSessionChange.Invoke(service, new[] { description });
				Assert.Equal(new[] { change.Item2 }, File.ReadAllLines(stateFile));
			}
			File.Delete(stateFile);
		}
	}
}

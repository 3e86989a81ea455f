using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using AgilityScheduleLogin.AutoLogin;
using AgilityScheduleLogin.Mqtt;
using AgilityScheduleLogin.Schedule;
using Microsoft.Win32;
using Xunit;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;

namespace AgilityScheduleLogin.Tests
{
	[Collection("Program folder")]
	public sealed class ScheduleValidationTests : IDisposable
	{
		private static readonly string Folder = AppDomain.CurrentDomain.BaseDirectory;
		private static readonly string StartupFile = Folder + ".startup";
		private static readonly string LoginFile = Folder + "login.agt";
		private static readonly string LastAction = Folder + "lastAction.agt";
		private readonly string menuFolder = Path.Combine(Path.GetTempPath(), "menu-" + Guid.NewGuid().ToString("N"));

		public ScheduleValidationTests()
		{
			// login.agt as the menu's settings window writes it: one encrypted line per automation.
			File.WriteAllText(LoginFile, LoginEncryption.Encrypt("other;LAB;pass0;Nightly backup") + Environment.NewLine
				+ LoginEncryption.Encrypt("tester;LAB;secret;Nightly") + Environment.NewLine);
		}

		// A process named like the menu (Menu_Agility) that ScheduleValidation looks for.
		private Process StartMenuAgility()
		{
			Directory.CreateDirectory(menuFolder);
			string program = Path.Combine(menuFolder, "Menu_Agility");
			File.Copy("/bin/sleep", program);
			return Process.Start(new ProcessStartInfo(program, "60") { UseShellExecute = false });
		}

		private static string[] StartupEntries()
		{
			return File.Exists(StartupFile) ? File.ReadAllLines(StartupFile).Select(line => InternalEncryption.Decrypt(line)).ToArray() : new string[0];
		}

		[Fact]
		public void Logged_off_session_kills_the_menu_and_prepares_auto_login_before_the_restart()
		{
			using (Process menu = StartMenuAgility())
			{
				ScheduleValidation.ExecuteAuto("Nightly", MachineStatus.Logoff, LastAction);
				Assert.True(menu.WaitForExit(5000));
			}
			Assert.Equal("START_AUTO;Nightly;False", InternalEncryption.Decrypt(File.ReadAllText(LastAction)));
			Assert.Equal(new[] { "START_AUTO;Nightly" }, StartupEntries());
			using (var winlogon = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows NT\CurrentVersion\Winlogon"))
			{
				Assert.Equal("1", winlogon.GetValue("AutoAdminLogon"));
				Assert.Equal("tester", winlogon.GetValue("DefaultUserName"));
				Assert.Equal("LAB", winlogon.GetValue("DefaultDomainName"));
				Assert.Equal("secret", winlogon.GetValue("DefaultPassword"));
			}
			using (var run = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Run"))
				Assert.Equal("\"" + Folder + "Menu_Agility.exe\"", run.GetValue("Menu_Agility"));
		}

		[Fact]
		public void Logged_on_session_appends_the_automation_for_the_running_menu_only()
		{
			ScheduleValidation.ExecuteAuto("Nightly", MachineStatus.Logon, LastAction);
			Assert.Empty(StartupEntries());
			using (Process menu = StartMenuAgility())
			{
				ScheduleValidation.ExecuteAuto("Nightly", MachineStatus.Unlock, LastAction);
				ScheduleValidation.ExecuteAuto("Weekly", MachineStatus.Logon, LastAction);
				Assert.False(menu.HasExited);
				menu.Kill();
			}
			Assert.Equal(new[] { "START_AUTO;Nightly", "START_AUTO;Weekly" }, StartupEntries());
			Assert.False(File.Exists(LastAction));
		}

		public void Dispose()
		{
			RegistryEditor.ClearRegistryLogin();
			RegistryEditor.RemoveMenuAgilityStartup();
			foreach (string file in new[] { StartupFile, LoginFile, LastAction })
				File.Delete(file);
			if (Directory.Exists(menuFolder)) Directory.Delete(menuFolder, true);
		}
	}
}

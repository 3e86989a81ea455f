using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using AgilityDataManagement;
using AgilityDataManagement.Models.MenuAgility;
using AgilityMQTTService;
using AgilityMQTTService.Tests;
using AgilityScheduleLogin.Schedule;
using Xunit;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;

namespace AgilityScheduleLogin.Tests
{
	[Collection("Program folder")]
	public sealed class MqttClientTests : IDisposable
	{
		private static readonly string Folder = AppDomain.CurrentDomain.BaseDirectory;
		private readonly string menuFolder = Path.Combine(Path.GetTempPath(), "menu-" + Guid.NewGuid().ToString("N"));

		private static string[] StartupEntries()
		{
			return File.Exists(Folder + ".startup") ? File.ReadAllLines(Folder + ".startup").Select(line => InternalEncryption.Decrypt(line)).ToArray() : new string[0];
		}

		[Fact]
		public void Broadcasts_on_both_topics_reach_the_running_menu_through_the_broker_of_the_menu_settings()
		{
			using (var broker = new Mosquitto(false, "AgilityBroadcast", "AgilityBroadcastOwner"))
			{
				// The broker is the one the menu's settings name (AgilityConfiguration.CFG beside the program).
				new DataManagement().AgilityConfiguration.MenuSettings = new MenuSettings { MqttServer = broker.Address };
				File.WriteAllText(Folder + "SessionStatus.agt", "Logon");
				Directory.CreateDirectory(menuFolder);
				File.Copy("/bin/sleep", Path.Combine(menuFolder, "Menu_Agility"));
				using (Process menu = Process.Start(new ProcessStartInfo(Path.Combine(menuFolder, "Menu_Agility"), "60") { UseShellExecute = false }))
				{
					Type type = typeof(ScheduleValidation).Assembly.GetType("AgilityService.Mqtt.MqttClient");
					object mqttClient = Activator.CreateInstance(type, Folder + "lastAction.agt");
					type.GetMethod("InitializeMqttService").Invoke(mqttClient, null);
					var service = (Client)type.GetField("MqttService").GetValue(mqttClient);
					Assert.NotNull(service);
					string domain = Environment.UserDomainName.Equals("WORKGROUP", StringComparison.CurrentCultureIgnoreCase) ? Environment.MachineName : Environment.UserDomainName;
					string machineTopic = "SCHEDULE." + domain + "." + Environment.MachineName;
					broker.Publish("AgilitySchedule", "{\"Cmd\":\"START_AUTO\",\"Event\":\"Ignored\"}");
					broker.Publish("AgilitySchedule", "{\"Cmd\":\"Broadcast\",\"Event\":\"Nightly\"}");
					broker.Publish(machineTopic, "{\"Cmd\":\"Broadcast\",\"Event\":\"Weekly\"}");
					for (int attempt = 0; attempt < 50 && StartupEntries().Length < 2; attempt++) Thread.Sleep(100);
					Assert.Equal(new[] { "START_AUTO;Nightly", "START_AUTO;Weekly" }, StartupEntries());
					menu.Kill();
					service.Disconnect();
					Assert.True(broker.WaitForLog("Client " + machineTopic + " disconnected."));
				}
			}
		}

		[Fact]
		public void A_broker_unreachable_at_the_start_is_connected_by_the_restart_loop()
		{
			new DataManagement().AgilityConfiguration.MenuSettings = new MenuSettings { MqttServer = "127.0.0.2" };
			Type type = typeof(ScheduleValidation).Assembly.GetType("AgilityService.Mqtt.MqttClient");
			object mqttClient = Activator.CreateInstance(type, Folder + "lastAction.agt");
			type.GetMethod("InitializeMqttService").Invoke(mqttClient, null);
			using (var broker = new Mosquitto(false, "AgilityBroadcast", "AgilityBroadcastOwner"))
			{
				new DataManagement().AgilityConfiguration.MenuSettings = new MenuSettings { MqttServer = broker.Address };
				for (int attempt = 0; attempt < 150 && type.GetField("MqttService").GetValue(mqttClient) == null; attempt++) Thread.Sleep(100);
				var service = (Client)type.GetField("MqttService").GetValue(mqttClient);
				Assert.NotNull(service);
				service.Disconnect();
			}
		}

		public void Dispose()
		{
			foreach (string file in new[] { ".startup", "SessionStatus.agt", "AgilityConfiguration.CFG" })
				File.Delete(Folder + file);
			if (Directory.Exists(menuFolder)) Directory.Delete(menuFolder, true);
		}
	}
}

using System.Collections.Generic;
using System.Threading;
using uPLibrary.Networking.M2Mqtt.Exceptions;
using Xunit;

namespace AgilityMQTTService.Tests
{
	public class ClientTests
	{
		private static AgilityBroadcastSubscription[] Channels(params string[] topics)
		{
			var channels = new List<AgilityBroadcastSubscription>();
			foreach (string topic in topics) channels.Add(new AgilityBroadcastSubscription { Topic = topic, QoSLevel = (byte)(channels.Count + 1) });
			return channels.ToArray();
		}

		private static List<AgilityBroadcast> Listen(Client client)
		{
			var received = new List<AgilityBroadcast>();
			client.OnIncomingBroadcast += (sender, broadcast) => { lock (received) received.Add(broadcast); };
			return received;
		}

		private static bool WaitForCount(List<AgilityBroadcast> received, int count)
		{
			for (int attempt = 0; attempt < 50; attempt++)
			{
				lock (received) if (received.Count >= count) return true;
				Thread.Sleep(100);
			}
			return false;
		}

		[Fact]
		public void Connects_with_3_1_and_the_broadcast_account_subscribes_each_channel_and_raises_parsed_broadcasts()
		{
			using (var broker = new Mosquitto(false, "AgilityBroadcast", "AgilityBroadcastOwner"))
			{
				var client = new Client("SCHEDULE.test.one", Channels("AgilitySchedule", "SCHEDULE.test.one"), false, broker.Address);
				var received = Listen(client);
				Assert.Contains("as SCHEDULE.test.one (p1, c1, k60, u'AgilityBroadcast')", broker.Log);
				Assert.Contains("AgilitySchedule (QoS 1)", broker.Log);
				Assert.Contains("SCHEDULE.test.one (QoS 2)", broker.Log);
				broker.Publish("Other", "{\"Cmd\":0,\"Event\":\"ignored\"}");
				broker.Publish("AgilitySchedule", "not json");
				broker.Publish("AgilitySchedule", "{\"Cmd\":5,\"Event\":\"Nightly\",\"Args\":\"a\"}");
				broker.Publish("SCHEDULE.test.one", "{\"Cmd\":\"START_AUTO\",\"Event\":\"Single\"}");
				Assert.True(WaitForCount(received, 2));
				Thread.Sleep(300);
				Assert.Equal(2, received.Count);
				Assert.Equal(MqttActions.Broadcast, received[0].Cmd);
				Assert.Equal("Nightly", received[0].Event);
				Assert.Equal("a", received[0].Args);
				Assert.Equal(MqttActions.START_AUTO, received[1].Cmd);
				Assert.Equal("Single", received[1].Event);
				client.Disconnect();
				Assert.True(broker.WaitForLog("Client SCHEDULE.test.one disconnected."));
			}
		}

		[Fact]
		public void Refused_3_1_connection_falls_back_to_3_1_1_with_the_owner_account_and_a_second_failure_is_thrown()
		{
			using (var broker = new Mosquitto(false, "AgilityBroadcastOwner"))
			{
				var client = new Client("SCHEDULE.test.two", Channels("AgilitySchedule"), false, broker.Address);
				Assert.Contains("as SCHEDULE.test.two (p2, c1, k60, u'AgilityBroadcastOwner')", broker.Log);
				client.Disconnect();
			}
			using (var broker = new Mosquitto(false))
				Assert.Throws<MqttCommunicationException>(() => new Client("SCHEDULE.test.three", Channels("AgilitySchedule"), false, broker.Address));
		}

		[Fact]
		public void Tls_connects_with_the_embedded_ca_and_client_certificate()
		{
			using (var broker = new Mosquitto(true, "AgilityBroadcast", "AgilityBroadcastOwner"))
			{
				var client = new Client("SCHEDULE.test.tls", Channels("AgilitySchedule"), true, broker.Address);
				var received = Listen(client);
				Assert.Contains("on port 8883", broker.Log);
				broker.Publish("AgilitySchedule", "{\"Cmd\":5,\"Event\":\"Secure\"}");
				Assert.True(WaitForCount(received, 1));
				Assert.Equal("Secure", received[0].Event);
				client.Disconnect();
			}
		}
	}
}

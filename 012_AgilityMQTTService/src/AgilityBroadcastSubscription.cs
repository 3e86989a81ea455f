/*
 * Data holder pairing an MQTT topic with the QoS level used to subscribe to it.
 */
namespace AgilityMQTTService
{
    public class AgilityBroadcastSubscription
    {
        public string Topic { get; set; }
        public byte QoSLevel { get; set; }
    }
}

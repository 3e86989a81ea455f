/*
 * Value type pairing an MqttActions command with event and argument strings.
 */
using System;

namespace AgilityMQTTService
{
    public struct AgilityBroadcast
    {
        public MqttActions Cmd { get; set; }
        public String Event { get; set; }
        public String Args { get; set; }
    }
}

/*
 * Enumeration of six actions with explicit values numbered zero through five.
 */
namespace AgilityMQTTService
{
    public enum MqttActions
    {
        START_AUTO = 0,
        STOP_AUTO = 1,
        SEND_SCREEN = 2,
        SCHEDULE_AUTO = 3,
        SEND_LOG = 4,
        Broadcast = 5
    }
}

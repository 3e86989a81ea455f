/*
 * Names the three kinds of broadcast: Notification, Event and Message.
 */
namespace AgilityMQTTService
{
    public enum AgilityBroadcastType
    {
        Notification, Event, Message
    }
}

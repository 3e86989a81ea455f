/*
 * Names five socket actions, such as starting, stopping and scheduling automations.
 */
using AgilityDataManagement.Models.Automation;

namespace AgilityDataManagement.Models.Socket
{
    public enum SocketActions
    {
        START_AUTO,
        STOP_AUTO,
        SEND_SCREEN,
        SCHEDULE_AUTO,
        SEND_LOG,
    }
}

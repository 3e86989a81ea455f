/*
 * Value type for one socket broadcast: a SocketActions command, an event name and its arguments as
 * text. A default instance has Cmd at the enum's zero value and null strings.
 */
namespace AgilityDataManagement.Models.Socket
{
    public struct SocketBroadcast
    {
        private SocketActions _cmd;
        private string _event;
        private string _args;

        public SocketActions Cmd
        {
            get => _cmd;
            set => _cmd = value;
        }

        public string Event
        {
            get => _event;
            set => _event = value;
        }

        public string Args
        {
            get => _args;
            set => _args = value;
        }
    }
}

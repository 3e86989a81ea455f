/*
 * Holds menu and connection settings, including a dictionary that maps each instance location to
 * the id of the process that registered it.
 */
using System.Collections.Generic;
using System.Diagnostics;

namespace AgilityDataManagement.Models.MenuAgility
{
    public class MenuSettings
    {
        private string _socketServer = string.Empty;

        private Dictionary<string, int> _instancesDictionary = new Dictionary<string, int>();

        public string ProxyServer { get; set; }

        public bool AutomaticUpdate { get; set; }

        public bool UseProxy { get; set; }

        public string Instances { get; set; }

        public string PathScreenRecorder { get; set; }

        public string SocketServer
        {
            // The getter writes the fallback back into the field. A blank or whitespace value
            // therefore becomes localhost:8080 and stays that way until it is set again.
            get => _socketServer = string.IsNullOrWhiteSpace(_socketServer) ? "localhost:8080" : _socketServer;
            set => _socketServer = value;
        }

        public string ScheduleUpdate { get; set; }

        public bool MultiInstance { get; set; }

        public bool UseSocket { get; set; }

        public string MqttServer { get; set; }

        public bool UseMosquitto { get; set; }

        public bool UseMonitor { get; set; }

        public bool UseTitleValidator { get; set; }

        public Dictionary<string, int> InstancesDictionary
        {
            // A null dictionary, such as one assigned through the setter, is replaced with an
            // empty one on the next read.
            get => _instancesDictionary = _instancesDictionary ?? new Dictionary<string, int>();
            set => _instancesDictionary = value;
        }

        /// <summary>
        /// Registering a location again overwrites its entry with the current process id instead of
        /// throwing on the duplicate key.
        /// </summary>
        public void AddNewInstance(string location)
        {
            if (InstancesDictionary.ContainsKey(location))
            {
                InstancesDictionary.Remove(location);
            }

            // Writing through the field is valid here because the InstancesDictionary read above
            // has already replaced a null field.
            _instancesDictionary.Add(location, Process.GetCurrentProcess().Id);
        }
    }
}

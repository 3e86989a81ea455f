/*
 * Event data for a log entry: method, event name, message and severity, each freely settable after
 * the parameterless constructor. The event name is stored in eventName but exposed as the Event
 * property, and Severity holds default(Log.LogSeverity) until assigned.
 */
using System.Diagnostics;
using AgilityLog;

namespace AgilityFramework.EventArgs {
    public class LogEventArgs : System.EventArgs {
        #region global var

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private string method;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private string eventName;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private string message;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private Log.LogSeverity severity;

        public LogEventArgs() { }

        #endregion

        #region global properties

        public string Method {
            get { return method; }
            set => method = value;
        }

        public string Event {
            get { return eventName; }
            set => eventName = value;
        }

        public string Message {
            get { return message; }
            set => message = value;
        }

        public Log.LogSeverity Severity {
            get { return severity; }
            set => severity = value;
        }

        #endregion
    }
}

/*
 * Event data for an action: the action is fixed when the object is built and cannot change, while
 * Command, Name and Args are settable strings that stay null until assigned.
 */
using System.Diagnostics;

namespace AgilityFramework.EventArgs {
    public class ActionEventArgs : System.EventArgs {
        #region global var

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private readonly int processId;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private readonly AgilityActions action;
        /// <summary>
        /// These fields stay mutable after construction, so every handler given the same instance
        /// sees changes another handler makes.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private string command;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private string name;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private string args;

        public ActionEventArgs(AgilityActions action) {
            this.action = action;
        }

        #endregion

        #region global properties

        public int ProcessId {
            get { return processId; }
        }

        public AgilityActions Action {
            get { return action; }
        }

        public string Command {
            get { return command; }
            set { command = value; }
        }

        public string Name {
            get { return name; }
            set { name = value; }
        }

        public string Args {
            get { return args; }
            set { args = value; }
        }

        #endregion
    }
}

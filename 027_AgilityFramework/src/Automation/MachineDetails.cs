/*
 * Carries three text values, Ram, Os and OsArchitecture, as plain get/set properties. Each is a
 * string kept exactly as given, with no parsing or checking, and each is null until set.
 */
using System.Diagnostics;

namespace AgilityFramework.Automation {
    public class MachineDetails {
        #region global var

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private string ram;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private string os;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private string osArchitecture;

        public MachineDetails() { }

        #endregion

        #region global properties

        public string Ram {
            get { return ram; }
            set { ram = value; }
        }

        public string Os {
            get { return os; }
            set { os = value; }
        }

        public string OsArchitecture {
            get { return osArchitecture; }
            set { osArchitecture = value; }
        }

        #endregion
    }
}

/*
 * A plain record of Id, Name and Value strings. Value is marked XmlIgnore, so XmlSerializer writes
 * and reads only Id and Name, and a deserialized instance has a null Value until code sets it.
 */
using System.Diagnostics;
using System.Xml.Serialization;
using AgilityLog;

namespace AgilityFramework {
    public class DebugVariable {
        #region global var

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private string id;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private string name;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private string value;

        public DebugVariable() { }

        #endregion

        #region global properties

        public string Id {
            get { return id; }
            set { id = value; }
        }

        public string Name {
            get { return name; }
            set { name = value; }
        }

        [XmlIgnore] public string Value {
            get { return this.value; }
            set { this.value = value; }
        }

        #endregion
    }
}

/*
 * Holds two pairs of integer levels, Warning and Danger, one pair under Ram and one under Cpu, as
 * plain settable properties with no logic. The constructor creates neither nested object, so Ram
 * and Cpu stay null until a caller assigns them.
 */
using System.Diagnostics;

namespace AgilityFramework.Automation {
    public class CompanySettings {
        #region global var

        /// <summary>
        /// DebuggerBrowsable Never hides the backing fields, so a debugger shows only the public
        /// properties.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private RamClass ram;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]private CpuClass cpu;

        public CompanySettings() { }

        #endregion

        #region global properties

        public RamClass Ram {
            get { return ram; }
            set { ram = value; }
        }

        public CpuClass Cpu {
            get { return cpu; }
            set { cpu = value; }
        }

        /// <summary>
        /// Nothing checks that Warning is below Danger or that either lies in a range; both start
        /// at 0.
        /// </summary>
        public class CpuClass {
            [DebuggerBrowsable(DebuggerBrowsableState.Never)]private int warning;
            [DebuggerBrowsable(DebuggerBrowsableState.Never)]private int danger;

            public CpuClass() { }

            public int Warning {
                get { return warning; }
                set { warning = value; }
            }

            public int Danger {
                get { return danger; }
                set { danger = value; }
            }
        }

        public class RamClass {
            [DebuggerBrowsable(DebuggerBrowsableState.Never)]private int warning;
            [DebuggerBrowsable(DebuggerBrowsableState.Never)]private int danger;

            public RamClass() { }

            public int Warning {
                get { return warning; }
                set { warning = value; }
            }

            public int Danger {
                get { return danger; }
                set { danger = value; }
            }
        }

        #endregion
    }
}

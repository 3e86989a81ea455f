// Stand-in for the office suite's CLI-UNO base types (uno.Any, uno.util.Bootstrap): a plain stand-in
// with only the members 002_CalcHost and 022_OfficeBridge call, connecting to the in-memory office
// of uno.office instead of a running office process.
using System;

namespace uno
{
    public struct Any
    {
        public Any(bool value) : this(typeof(bool), value) { }
        public Any(string value) : this(typeof(string), value) { }
        public Any(int value) : this(typeof(int), value) { }
        public Any(double value) : this(typeof(double), value) { }

        public Any(Type type, object value)
        {
            Type = type;
            Value = value;
        }

        public Type Type { get; }
        public object Value { get; }
    }
}

namespace uno.util
{
    public static class Bootstrap
    {
        /// <summary>
        /// Connects to the office of this process, starting a new one when none runs or the last
        /// one was terminated.
        /// </summary>
        public static unoidl.com.sun.star.uno.XComponentContext bootstrap()
        {
            return uno.office.Office.Connect();
        }
    }
}

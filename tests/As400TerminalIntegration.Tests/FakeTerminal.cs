using System;
using System.Linq;
using System.Reflection;
using System.Text;
using As400TerminalIntegration;

namespace As400TerminalIntegration.Tests
{
    /// <summary>
    /// Test double for the emulator library's Action export, which is a Windows DLL not to be had
    /// here. It is put in place of the delegate that LoadApi would bind, and answers from a made-up
    /// 24x80 screen.
    /// </summary>
    public static class FakeTerminal
    {
        public static string Screen;
        public static int Cursor;
        public static string Keys;
        public static string Session;
        public static int ReturnCode;

        /// <summary>Rows are padded to 80 columns; missing rows are blank.</summary>
        public static string MakeScreen(params string[] rows)
        {
            return string.Concat(Enumerable.Range(0, 24).Select(i => (i < rows.Length ? rows[i] : string.Empty).PadRight(80)));
        }

        public static void Attach(object engine)
        {
            const BindingFlags flags = BindingFlags.NonPublic | BindingFlags.Instance;
            Type type = engine.GetType();
            Type actionType = type.GetNestedType("ActionDelegate", BindingFlags.NonPublic);
            type.GetField("_action", flags).SetValue(engine, Delegate.CreateDelegate(actionType, typeof(FakeTerminal).GetMethod(nameof(Action))));
            type.GetField("_hHllApiDll", flags).SetValue(engine, new IntPtr(1));
        }

        /// <summary>Puts the fake under the executor's engine, as if StartEngine had loaded it.</summary>
        public static void AttachExecutor()
        {
            const BindingFlags flags = BindingFlags.NonPublic | BindingFlags.Static;
            Attach(typeof(As400TerminalExecutor).GetField("engine", flags).GetValue(null));
            typeof(As400TerminalExecutor).GetField("engineStarted", flags).SetValue(null, true);
            ReturnCode = 0;
        }

        public static int Action(ref int function, StringBuilder data, ref int length, ref int position)
        {
            switch (function)
            {
                case 1: Session = data.ToString(); break;
                case 5: data.Append(Screen); break;
                case 6: length = Screen.IndexOf(data.ToString()) + 1; break;
                case 7: length = Cursor; break;
                case 8: data.Append(Screen.Substring(position - 1, length)); break;
                case 3: Keys = data.ToString(); break;
                case 40: Cursor = position; break;
            }
            return ReturnCode;
        }
    }
}

/*
 * Holds an automation name for interop, marshaled as an ANSI string pointer at offset zero.
 */
using System.Runtime.InteropServices;

namespace AgilityTransversal
{
    [StructLayout(LayoutKind.Explicit)]
    public struct ExecutionDetails
    {
        [MarshalAs(UnmanagedType.LPStr)]
        [FieldOffset(0)]
        public string AutomationName;
    }
}

Imports System.Runtime.InteropServices

''' <summary>
''' Fields marshal in declaration order, so reordering or inserting any field breaks the native
''' layout.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Friend NotInheritable Class NativeRecord2
    Public Code As Integer
    Public Title As String
    Public Source As String
    Public Target As String
    Public Owner As String
    Public Label As String
    Public Size As Integer
    Public Handle As IntPtr
    Public Mode As Integer
    Public Pointer As IntPtr
    Public Count As Integer
    Public Buffer As IntPtr
End Class

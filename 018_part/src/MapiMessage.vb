Imports System.Runtime.InteropServices

''' <summary>
''' Fields marshal in declaration order, so reordering or inserting any field breaks the native
''' layout.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Friend NotInheritable Class MapiMessage
    Public Reserved As Integer
    Public Subject As String
    Public NoteText As String
    Public MessageType As String
    Public DateReceived As String
    Public ConversationID As String
    Public Flags As Integer
    Public Originator As IntPtr
    Public RecipCount As Integer
    Public Recips As IntPtr
    Public FileCount As Integer
    Public Files As IntPtr
End Class

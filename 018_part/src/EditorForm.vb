''' <summary>
''' The editor's drawing state that the pen settings set. Issue 5 builds the editor itself.
''' </summary>
Public NotInheritable Class EditorForm
    Inherits Form

    Public write As Boolean
    Public arrow As Boolean
    Public eraser As Boolean
    Public stream As Boolean = True
    Public arpos As Integer
    Public arlength As Single = 2
    Public txt As String = String.Empty

End Class

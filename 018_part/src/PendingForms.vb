' Forms the part uses and no file holds, written only with the members the files use so that the
' part builds. Issue 5 gives them their work.

Public NotInheritable Class MainForm
    Inherits Form

    Public ClipImage As Bitmap
    Public OriginalClipImage As Bitmap
    Public ClipSourceIndex As Integer

    Public Sub CancelSnip()
    End Sub

End Class

Public NotInheritable Class frmMain
    Inherits Form

    Public PropPictureBox1 As New PictureBox

    Public Sub EndImageModChange(ByVal width As Integer, ByVal height As Integer, ByVal dpiX As Single, ByVal dpiY As Single)
    End Sub

End Class

Public NotInheritable Class SelectionForm
    Inherits Form

    Public bIsSnippingActive As Boolean
    Public Timer2 As New Timer
    Public Timer3 As New Timer
    Public mysize As Size = SystemInformation.VirtualScreen.Size
    Public FrameLocation As Point = SystemInformation.VirtualScreen.Location

End Class

Public NotInheritable Class OverlayWindow
    Inherits Form

    Public omous0 As Boolean
    Public scr As Rectangle

    Public Sub NewBildchenPack(ByVal picture As Bitmap, ByVal first As Boolean, ByVal second As Boolean)
    End Sub

End Class

Public NotInheritable Class forme_codecolor
    Inherits Form

    Public avoirs_ret As Boolean
    Public avoirs_ecr As Rectangle

    Public Sub Pic_maj(ByVal picture As Bitmap, ByVal first As Boolean, ByVal second As Boolean)
    End Sub

End Class

Public NotInheritable Class res_frame
    Inherits Form
End Class

Public NotInheritable Class RectangleListenerForm
    Inherits Form
End Class

Public NotInheritable Class SettingsWindow
    Inherits Form
End Class

Public NotInheritable Class AboutWindow
    Inherits Form
End Class

Public NotInheritable Class aoc
    Inherits Form

    Public Sub amo()
    End Sub

End Class

Public NotInheritable Class aoh
    Inherits Form

    Public ajm As Boolean
    Public ajn As Boolean

    Public Sub ajs()
    End Sub

End Class

Public NotInheritable Class aop
    Inherits Form
End Class

Public NotInheritable Class aoj
    Inherits Form
End Class

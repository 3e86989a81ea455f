''' <summary>
''' The window a capture lands in: both overlays and the quick look hand it the captured image,
''' which it shows on the screen it was taken from; the editor takes the same image.
''' </summary>
Public NotInheritable Class OverlayWindow
    Inherits Form

    Public omous0 As Boolean
    Public scr As Rectangle
    Friend CapturePictureBox As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.AutoSize}

    Public Sub New()
        Controls.Add(CapturePictureBox)
        StartPosition = FormStartPosition.Manual
    End Sub

    Public Sub NewBildchenPack(ByVal picture As Bitmap, ByVal first As Boolean, ByVal second As Boolean)
        CapturePictureBox.Image = picture
        ClientSize = picture.Size
        Location = scr.Location
        My.Forms.EditorForm.PropPictureBox1.Image = picture
        Show()
    End Sub

End Class

''' <summary>
''' The frame left over from an earlier selection; each overlay closes it when it loads.
''' </summary>
Public NotInheritable Class res_frame
    Inherits Form
End Class

''' <summary>
''' Shows the program's title, version and copyright.
''' </summary>
Public NotInheritable Class AboutWindow
    Inherits Form

    Public Sub New()
        Text = My.Application.Info.Title
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter,
                     .Text = My.Application.Info.Title & " " & My.Application.Info.Version.ToString() & vbNewLine & My.Application.Info.Copyright})
    End Sub

End Class

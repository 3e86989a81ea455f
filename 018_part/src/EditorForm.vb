''' <summary>
''' The image editor: shows the captured image, holds the drawing state that the pen settings set
''' and the clip image that the clip chooser sets, and takes back images the resize dialog changed.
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
    Public ClipImage As New Bitmap(2, 2)
    Public OriginalClipImage As New Bitmap(2, 2)
    Public ClipSourceIndex As Integer
    Public PropPictureBox1 As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.AutoSize}

    Public Sub New()
        Controls.Add(PropPictureBox1)
    End Sub

    ''' <summary>
    ''' Redraws the image at the new size and resolution and shows it in place of the old one.
    ''' </summary>
    Public Sub EndImageModChange(ByVal width As Integer, ByVal height As Integer, ByVal dpiX As Single, ByVal dpiY As Single)
        Dim changed As New Bitmap(width, height)
        Using g As Graphics = Graphics.FromImage(changed)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(PropPictureBox1.Image, New Rectangle(0, 0, width, height))
        End Using
        changed.SetResolution(dpiX, dpiY)
        PropPictureBox1.Image = changed
    End Sub

    ''' <summary>
    ''' Drops the image being edited and hides the editor.
    ''' </summary>
    Public Sub CancelSnip()
        PropPictureBox1.Image = Nothing
        Hide()
    End Sub

End Class

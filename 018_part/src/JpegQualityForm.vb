' Lets the user choose a JPEG quality on a trackbar, starting from the stored setting and echoing
' the value in a label while scrolling. OK saves it to settings, passes it to the projects form if
' that form is visible, and closes. Cancel closes without saving.
Partial Public NotInheritable Class JpegQualityForm

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub QualityTrack_Scroll(ByVal sender As Object, ByVal e As EventArgs) Handles QualityTrack.Scroll
        Me.ValueLabel.Text = CStr(Me.QualityTrack.Value)
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
        My.Settings.JPEGquality = Me.QualityTrack.Value
        My.Settings.Save()
        If My.Forms.ThisProjects.Visible Then
            My.Forms.ThisProjects.SetJpegQuality(Me.QualityTrack.Value)
        End If
        Close()
    End Sub

    Private Sub JpegQualityForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The label is set here as well, because the Scroll handler only updates it when the user
        ' moves the trackbar.
        Me.QualityTrack.Value = My.Settings.JPEGquality
        Me.ValueLabel.Text = CStr(Me.QualityTrack.Value)
    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelButton.Click
        Close()
    End Sub

End Class

Public NotInheritable Class WindowSizeDialog
    Private m_Initialized As Boolean = False


    Private Sub SizeOption_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles WidthUpDown.ValueChanged, HeightUpDown.ValueChanged
        PreviewPanel.Width = CInt(WidthUpDown.Value)
        PreviewPanel.Height = CInt(HeightUpDown.Value)

        If m_Initialized Then
            My.Forms.MainWindow.SideSize = CInt(HeightUpDown.Value)
            My.Forms.MainWindow.TopBottomSize = CInt(WidthUpDown.Value)
        End If
        Height = CInt(116 + HeightUpDown.Value)
    End Sub

    Private Sub WindowSizeDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        WidthUpDown.Value = My.Forms.MainWindow.TopBottomSize
        HeightUpDown.Value = My.Forms.MainWindow.SideSize

        m_Initialized = True
    End Sub

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseButton.Click
        Close()
    End Sub
End Class

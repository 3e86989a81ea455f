''' <summary>
''' Options dialog that writes settings straight onto the default MainWindow instance and closes
''' with OK, either directly or after a capture run through MainWindow's CaptureDialog.
''' </summary>
Public NotInheritable Class OptionsDialog

    Private Sub AjsToUiaButton_Click(sender As Object, e As EventArgs) Handles AjsToUiaButton.Click

    End Sub

    Private Sub CaptureButton_Click(sender As Object, e As EventArgs) Handles CaptureButton.Click

        ' Both modes are set before the capture dialog opens.
        My.Forms.MainWindow.CaptureMode = 1
        My.Forms.MainWindow.AnimationMode = 1
        Dim result = My.Forms.MainWindow.CaptureDialog.ShowDialog()

        ' If the capture dialog is cancelled, this dialog stays open with no result set.
        If result <> DialogResult.OK Then Exit Sub

        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub PasteUiaButton_Click(sender As Object, e As EventArgs) Handles PasteUiaButton.Click

    End Sub

    Private Sub CheckSnippetCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles CheckSnippetCheckBox.CheckedChanged
        ' This is written on every toggle, so it holds even if the dialog closes without OK.
        My.Forms.MainWindow.CheckSnippetBeforeProceed = Me.CheckSnippetCheckBox.Checked
    End Sub
End Class

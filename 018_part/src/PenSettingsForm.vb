Public Class PenSettingsForm

    Dim loaded As Boolean = False

    Private Sub PenSettingsForm_Load(sender As Object, e As EventArgs) Handles Me.Load

        ContextHelp.HelpNamespace = UpdateManager.ActiveFilePath

        ThicknessInput.Value = My.Settings.penthi
        TransparencyInput.Value = My.Settings.transp
        PenColorDialog.Color = My.Settings.pencol
        ColorSwatch.BackColor = PenColorDialog.Color
        ArrowLengthInput.Value = My.Forms.EditorForm.arlength * 2

        loaded = True

        If My.Forms.EditorForm.write Then
            TextRadio.Checked = True
        ElseIf My.Forms.EditorForm.arrow Then
            ArrowRadio.Checked = True
        ElseIf My.Forms.EditorForm.eraser Then
            EraserRadio.Checked = True
        Else
            FreePenRadio.Checked = True
        End If

        Select Case My.Forms.EditorForm.arpos
            Case 0
                CapFlatRadio.Checked = True
            Case 1
                CapRoundRadio.Checked = True
            Case 2
                CapNoneRadio.Checked = True
        End Select

        NoteTextBox.Font = My.Settings.txtfont
        NoteTextBox.ForeColor = My.Settings.txtcol
        NoteTextBox.Text = IIf(My.Forms.EditorForm.txt = String.Empty, "Yazı Metni", My.Forms.EditorForm.txt)

        TextFontDialog.Font = NoteTextBox.Font
        TextFontDialog.Color = NoteTextBox.ForeColor

    End Sub

    Private Sub ColorSwatch_Click(sender As Object, e As MouseEventArgs) Handles ColorSwatch.Click
        PenColorDialog.ShowDialog()
        ColorSwatch.BackColor = PenColorDialog.Color
        My.Settings.pencol = PenColorDialog.Color
    End Sub

    Private Sub PenThickNum(sender As Object, e As EventArgs) Handles ThicknessInput.ValueChanged
        If Not loaded Then Exit Sub
        My.Settings.penthi = ThicknessInput.Value
    End Sub

    Private Sub PenTransNum(sender As Object, e As EventArgs) Handles TransparencyInput.ValueChanged
        If Not loaded Then Exit Sub
        My.Settings.transp = TransparencyInput.Value
    End Sub

    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        If NoteTextBox.Focused Then
            NoteTextBox.Text += Environment.NewLine
            Height += NoteTextBox.Font.Height
            NoteTextBox.SelectionStart = NoteTextBox.TextLength
            NoteTextBox.ScrollToCaret()
        Else
            Close()
        End If
    End Sub

    Private Sub RadioCheckChanged(sender As Object, e As EventArgs) Handles FreePenRadio.CheckedChanged, TextRadio.CheckedChanged, ArrowRadio.CheckedChanged

        My.Forms.EditorForm.write = TextRadio.Checked

        My.Forms.EditorForm.arrow = ArrowRadio.Checked
        My.Forms.EditorForm.eraser = EraserRadio.Checked
        My.Forms.EditorForm.stream = FreePenRadio.Checked
        CapOptionsPanel.Visible = ArrowRadio.Checked

    End Sub

    Private Sub FontButton_Click(sender As Object, e As EventArgs) Handles FontButton.Click
        TextFontDialog.ShowDialog()
        NoteTextBox.Font = TextFontDialog.Font
        NoteTextBox.ForeColor = TextFontDialog.Color
        My.Settings.txtcol = TextFontDialog.Color
        My.Settings.txtfont = TextFontDialog.Font
    End Sub

    Private Sub RadioArrowCheckChanged(sender As RadioButton, e As EventArgs) Handles CapFlatRadio.CheckedChanged, CapRoundRadio.CheckedChanged, CapNoneRadio.CheckedChanged
        My.Forms.EditorForm.arpos = CInt(sender.Tag)
        ArrowLengthPanel.Visible = sender.Tag <> 2

    End Sub

    Private Sub ArrowLengthNum(sender As Object, e As EventArgs) Handles ArrowLengthInput.ValueChanged
        If Not loaded Then Exit Sub
        My.Forms.EditorForm.arlength = ArrowLengthInput.Value / 2
    End Sub

    Private Sub NoteTextBox_Click(ByVal sender As TextBox, ByVal e As EventArgs) Handles NoteTextBox.Click
        OkButton.Focus()
        sender.Focus()

        If sender.Text = "Yazı Metni" Then
            sender.Text = String.Empty
        End If
    End Sub

    Private Sub TextBoxEnter_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles NoteTextBox.KeyUp
        TextRadio.Checked = True
        My.Forms.EditorForm.txt = NoteTextBox.Text
    End Sub

    Dim allowDblClk As Boolean = True

    Private Sub TextBoxMouseLeave(ByVal sender As TextBox, ByVal e As EventArgs) Handles NoteTextBox.MouseLeave
        allowDblClk = True
    End Sub

    Private Sub TextBoxMouseUp(ByVal sender As TextBox, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NoteTextBox.MouseUp
        If allowDblClk And sender.SelectionLength = 0 Then
            sender.SelectAll()
        End If
        allowDblClk = False
    End Sub

End Class

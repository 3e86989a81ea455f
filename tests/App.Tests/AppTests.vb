Imports System.IO
Imports System.IO.Compression
Imports Microsoft.VisualBasic.ApplicationServices

Public Class AppTests

    Private Shared Sub Relaunch(ParamArray args As String())
        Dim e As New StartupNextInstanceEventArgs(New ObjectModel.ReadOnlyCollection(Of String)(args), False)
        GetType(WindowsFormsApplicationBase).GetMethod("OnStartupNextInstance", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(MyModule.Application, {e})
    End Sub

    <Fact>
    Public Sub StartShowsTrayAndRelaunchTogglesItAndClosesForms()
        UiThread.Run(Sub()
                         Global.My.Forms.MainWindow.Show()
                         Assert.True(Global.My.Forms.CTray.TrayIcon.Visible)
                         Dim user = Global.My.Forms.ThisUser
                         user.Show()
                         Relaunch("/q")
                         Assert.False(Global.My.Forms.CTray.TrayIcon.Visible)
                         Assert.True(user.IsDisposed)
                         Relaunch("-f")
                         Assert.True(Global.My.Forms.CTray.TrayIcon.Visible)
                         Relaunch("t")
                         Assert.False(Global.My.Forms.CTray.TrayIcon.Visible)
                         Relaunch("")
                         Assert.True(Global.My.Forms.CTray.TrayIcon.Visible)
                         ' The first of f, A, I or t ends the scan; a q before it is overruled.
                         Relaunch("/q", "/A", "/q")
                         Assert.True(Global.My.Forms.CTray.TrayIcon.Visible)
                     End Sub)
    End Sub

    <Fact>
    Public Sub JpegQualitySavesAndReachesOpenProjects()
        UiThread.Run(Sub()
                         Global.My.Forms.ThisProjects.JpegQuality = 0
                         Dim dialog = Global.My.Forms.JpegQualityForm
                         dialog.Show()
                         dialog.QualityTrack.Value = 17
                         dialog.OkButton.PerformClick()
                         Assert.Equal(17, Global.My.Settings.JPEGquality)
                         Assert.Equal(0, Global.My.Forms.ThisProjects.JpegQuality)
                         Global.My.Forms.ThisProjects.Show()
                         dialog = Global.My.Forms.JpegQualityForm
                         dialog.Show()
                         Assert.Equal(17, dialog.QualityTrack.Value)
                         dialog.QualityTrack.Value = 42
                         dialog.OkButton.PerformClick()
                         Assert.Equal(42, Global.My.Settings.JPEGquality)
                         Assert.Equal(42, Global.My.Forms.ThisProjects.JpegQuality)
                         Assert.True(dialog.IsDisposed)
                     End Sub)
    End Sub

    <Fact>
    Public Sub WindowSizeDialogWritesHotCornerSize()
        UiThread.Run(Sub()
                         Global.My.Forms.MainWindow.TopBottomSize = 20
                         Dim dialog = Global.My.Forms.WindowSizeDialog
                         dialog.Show()
                         Assert.Equal(20D, dialog.WidthUpDown.Value)
                         dialog.WidthUpDown.Value = 30
                         dialog.HeightUpDown.Value = 40
                         Assert.Equal(30, Global.My.Forms.MainWindow.TopBottomSize)
                         Assert.Equal(40, Global.My.Forms.MainWindow.SideSize)
                         dialog.Close()
                     End Sub)
    End Sub

    Private Shared Function Answering(ByVal result As DialogResult) As Form
        Dim capture As New Form
        AddHandler capture.Shown, Sub() capture.DialogResult = result
        Return capture
    End Function

    <Fact>
    Public Sub CaptureOptionsSetModesAndCloseWhenCaptureDialogSaysOk()
        UiThread.Run(Sub()
                         Global.My.Forms.MainWindow.CaptureDialog = Answering(DialogResult.Cancel)
                         Dim dialog = Global.My.Forms.OptionsDialog
                         dialog.Show()
                         dialog.CaptureButton.PerformClick()
                         Assert.False(dialog.IsDisposed)
                         Global.My.Forms.MainWindow.CaptureDialog = Answering(DialogResult.OK)
                         dialog.CheckSnippetCheckBox.Checked = False
                         Assert.False(Global.My.Forms.MainWindow.CheckSnippetBeforeProceed)
                         dialog.CheckSnippetCheckBox.Checked = True
                         Assert.True(Global.My.Forms.MainWindow.CheckSnippetBeforeProceed)
                         dialog.CaptureButton.PerformClick()
                         Assert.Equal(1, Global.My.Forms.MainWindow.CaptureMode)
                         Assert.Equal(1, Global.My.Forms.MainWindow.AnimationMode)
                         Assert.Equal(DialogResult.OK, dialog.DialogResult)
                         Assert.True(dialog.IsDisposed)
                     End Sub)
    End Sub

    <Fact>
    Public Sub PenSettingsLoadFromSettingsAndSetEditor()
        UiThread.Run(Sub()
                         Global.My.Settings.pencol = Color.Blue
                         Global.My.Settings.txtfont = New Font(FontFamily.GenericSansSerif, 14)
                         Dim pen = Global.My.Forms.PenSettingsForm
                         pen.Show()
                         Assert.Equal(Color.Blue.ToArgb(), pen.ColorSwatch.BackColor.ToArgb())
                         Assert.Equal(14.0F, pen.NoteTextBox.Font.Size)
                         pen.ThicknessInput.Value = 9
                         pen.TransparencyInput.Value = 30
                         pen.ArrowRadio.Checked = True
                         pen.CapRoundRadio.Checked = True
                         pen.ArrowLengthInput.Value = 8
                         Assert.Equal(9, Global.My.Settings.penthi)
                         Assert.Equal(30, Global.My.Settings.transp)
                         Dim editor = Global.My.Forms.EditorForm
                         Assert.True(editor.arrow)
                         Assert.False(editor.write)
                         Assert.Equal(1, editor.arpos)
                         Assert.Equal(4.0F, editor.arlength)
                         pen.Close()
                     End Sub)
    End Sub

    <Fact>
    Public Sub CrashTextIsLengthThenGzip()
        Dim text = "System.Exception: crash äöü"
        Dim data = Convert.FromBase64String(MyModule.Application.CompressToBase64(text))
        Assert.Equal(System.Text.Encoding.UTF8.GetByteCount(text), BitConverter.ToInt32(data, 0))
        Using gz As New GZipStream(New MemoryStream(data, 4, data.Length - 4), CompressionMode.Decompress), reader As New StreamReader(gz)
            Assert.Equal(text, reader.ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub SettingsAtTheirDefaultsReadBackAsDefaultsAfterSave()
        ' A domain of its own has a user.config of its own, which no other test saves to.
        Dim name = "SettingsDefaults" & Guid.NewGuid().ToString("N")
        Dim domain = AppDomain.CreateDomain(name, Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            domain.DoCallBack(AddressOf SaveAndReloadDefaults)
            Assert.Equal({"https://www.valdedex.de", "https://www.valdedex.de"}, domain.GetData("updateserver"))
            Assert.Equal({Color.Red.ToArgb(), Color.Red.ToArgb()}, domain.GetData("pencol"))
        Finally
            AppDomain.Unload(domain)
            For Each company In Directory.GetDirectories(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData))
                For Each folder In Directory.GetDirectories(company, name & "*")
                    Directory.Delete(folder, True)
                Next
            Next
        End Try
    End Sub

    Private Shared Sub SaveAndReloadDefaults()
        Dim settings As New Global.My.MySettings()
        Dim server = settings.updateserver, pen = settings.pencol.ToArgb()
        settings.Save()
        settings.Reload()
        AppDomain.CurrentDomain.SetData("updateserver", {server, settings.updateserver})
        AppDomain.CurrentDomain.SetData("pencol", {pen, settings.pencol.ToArgb()})
    End Sub

End Class

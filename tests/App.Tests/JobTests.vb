Imports System.IO
Imports System.Net

''' <summary>
''' One test per job of the capture overlays, the editor's dialogs, the settings and the updates.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Answers the message boxes that open while body runs, in turn, with the given results.
    ''' </summary>
    Private Shared Sub Answering(ByVal body As Action, ParamArray results As DialogResult())
        Dim pending As New Queue(Of DialogResult)(results)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                       If box.GetType().Name = "MessageBoxForm" AndAlso pending.Count > 0 Then box.DialogResult = pending.Dequeue()
                                   Next
                               End Sub
        timer.Start()
        Try
            body()
        Finally
            timer.Dispose()
        End Try
        Assert.Empty(pending)
    End Sub

    <Fact>
    Public Sub RectangleCaptureHandsImageToOverlayWindowAndEditor()
        UiThread.Run(Sub()
                         Global.My.Settings.waittime = 0
                         Dim overlay As New ScreenCaptureOverlay
                         overlay.CaptureRegion(5, 6, 40, 30, False)
                         Dim shown = Global.My.Forms.OverlayWindow
                         Assert.True(shown.Visible)
                         Assert.Equal(New Size(40, 30), shown.CapturePictureBox.Image.Size)
                         Assert.Same(shown.CapturePictureBox.Image, Global.My.Forms.EditorForm.PropPictureBox1.Image)
                         Assert.Equal(Screen.PrimaryScreen.Bounds, shown.scr)
                         Assert.True(overlay.IsDisposed)
                     End Sub)
    End Sub

    <Fact>
    Public Sub FreehandCaptureFillsOutsideOfOutlineWithBackground()
        UiThread.Run(Sub()
                         Global.My.Settings.waittime = 0
                         Global.My.Settings.fhbackground = Color.Lime
                         Dim overlay As New SnipOverlayForm
                         overlay._mousePoints.AddRange({New Point(50, 10), New Point(90, 50), New Point(50, 90), New Point(10, 50), New Point(50, 10)})
                         overlay.CaptureRegion(10, 10, 81, 81)
                         Dim picture = CType(Global.My.Forms.OverlayWindow.CapturePictureBox.Image, Bitmap)
                         Assert.Equal(New Size(81, 81), picture.Size)
                         Assert.Equal(Color.Lime.ToArgb(), picture.GetPixel(1, 1).ToArgb())
                         Assert.True(Global.My.Forms.OverlayWindow.Visible)
                     End Sub)
    End Sub

    <Fact>
    Public Sub QuickLookLooksAgainOnlyWhenAskedTo()
        ' Without Win32 the foreground window cannot be read: the error path asks whether to look again.
        UiThread.Run(Sub()
                         Dim tick = GetType(WaitForm).GetMethod("PollTimer_Tick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                         Dim look As New WaitForm
                         Answering(Sub() tick.Invoke(look, {look, EventArgs.Empty}), DialogResult.OK, DialogResult.Yes)
                         Assert.True(look.PollTimer.Enabled)
                         Answering(Sub() tick.Invoke(look, {look, EventArgs.Empty}), DialogResult.OK, DialogResult.No)
                         Assert.False(look.PollTimer.Enabled)
                         look.Dispose()
                     End Sub)
    End Sub

    <Fact>
    Public Sub ImageResizeKeepsAspectAndResolutionAndGivesImageBack()
        UiThread.Run(Sub()
                         Dim picture As New Bitmap(200, 100)
                         picture.SetResolution(96, 96)
                         Global.My.Forms.EditorForm.PropPictureBox1.Image = picture
                         Dim dialog = Global.My.Forms.ImageResizeForm
                         dialog.Show()
                         dialog.PixelRadio.Checked = True
                         dialog.PixelWidthBox.Value = 1
                         Assert.Equal(1D, dialog.PixelHeightBox.Value)
                         dialog.PixelWidthBox.Value = 100
                         Assert.Equal(50D, dialog.PixelHeightBox.Value)
                         Assert.Equal(50D, dialog.PercentWidthBox.Value)
                         dialog.DpiXBox.Value = 300
                         Assert.Equal(300D, dialog.DpiYBox.Value)
                         dialog.OkButton.PerformClick()
                         Dim image = Global.My.Forms.EditorForm.PropPictureBox1.Image
                         Assert.Equal(New Size(100, 50), image.Size)
                         Assert.Equal(300.0F, image.HorizontalResolution)
                         Assert.True(dialog.IsDisposed)
                     End Sub)
    End Sub

    <Fact>
    Public Sub ClipImageChooserSetsBuiltInImageAndLocksAspect()
        UiThread.Run(Sub()
                         Dim editor = Global.My.Forms.EditorForm
                         editor.ClipSourceIndex = 1
                         Dim dialog = Global.My.Forms.ImageResizeForm2
                         dialog.Show()
                         Assert.Equal("Reset", dialog.ResetButton.Text)
                         Dim original = editor.OriginalClipImage.Size
                         dialog.WidthUpDown.Value = original.Width * 2
                         Assert.Equal(CDec(original.Height * 2), dialog.HeightUpDown.Value)
                         Assert.Equal(New Size(original.Width * 2, original.Height * 2), editor.ClipImage.Size)
                         dialog.ResetButton.PerformClick()
                         Assert.Equal(original, editor.ClipImage.Size)
                         dialog.SourceComboBox.SelectedIndex = 4
                         Assert.Equal(4, editor.ClipSourceIndex)
                         ' Custom without a picked file keeps the clip: a tall, narrow one keeps its width at the minimum.
                         editor.ClipImage = New Bitmap(10, 400)
                         editor.OriginalClipImage = New Bitmap(10, 400)
                         dialog.SourceComboBox.SelectedIndex = 0
                         dialog.HeightUpDown.Value = 20
                         Assert.Equal(New Size(1, 20), editor.ClipImage.Size)
                         dialog.CloseButton.PerformClick()
                         Assert.True(dialog.IsDisposed)
                     End Sub)
    End Sub

    <Fact>
    Public Sub SettingsWindowListsSettingsExportsAndLoadsXml()
        UiThread.Run(Sub()
                         ConfigFormLoader.LabelPairs.Clear()
                         ConfigFormLoader.LabelPairs.Add("waittime", {"Wait", "Delay before capture"})
                         ConfigFormLoader.LabelPairs.Add("showrect", {"Rectangle", "Show the rectangle"})
                         ConfigFormLoader.RangeRules("waittime") = New Object() {0, 1000}
                         Global.My.Settings.waittime = 300
                         Dim window = Global.My.Forms.SettingsForm2
                         window.Show()
                         window.MainTabs.SelectedTab = window.DisplayPage
                         Dim wait = CType(window.DisplayPage.Controls("Control_waittime"), NumericUpDown)
                         Assert.Equal(300D, wait.Value)
                         CType(window.DisplayPage.Controls("bDefault_waittime"), Button).PerformClick()
                         Assert.Equal(200D, wait.Value)
                         Dim file = Path.GetTempFileName()
                         Answering(Sub() window.SaveConfigFile(file), DialogResult.OK)
                         Assert.Contains("name=""waittime"" value=""200""", IO.File.ReadAllText(file, Text.Encoding.Unicode))
                         window.LoadConfigFile(file)
                         Assert.Equal("Wait = 200", window.RowsPanel.Controls("Summary_waittime").Text)
                         window.LoadButton.PerformClick()
                         Assert.Equal(Color.White, window.PathTextBox.BackColor)
                         window.Close()
                         IO.File.Delete(file)
                         ConfigFormLoader.LabelPairs.Clear()
                         ConfigFormLoader.RangeRules.Clear()
                     End Sub)
    End Sub

    <Fact>
    Public Sub OptionsDialogLoadsSavesAndExpands()
        UiThread.Run(Sub()
                         Global.My.Settings.waittime = 150
                         Global.My.Settings.fileformat = 2
                         Global.My.Forms.MainWindow.Show()
                         Global.My.Forms.MainWindow.Location = New Point(100, 120)
                         Dim dialog = Global.My.Forms.OptionsForm
                         dialog.Show()
                         Assert.Equal(531, dialog.Width)
                         Assert.Equal(150D, dialog.WaitTimeUpDown.Value)
                         Assert.Equal(1, dialog.FileFormatComboBox.SelectedIndex)
                         dialog.WaitTimeUpDown.Value = 321
                         dialog.FileFormatComboBox.SelectedIndex = 3
                         Assert.True(dialog.CancelButton.Enabled)
                         dialog.ExpandButton.PerformClick()
                         Dim start = Environment.TickCount
                         Do While dialog.AnimationTimer.Enabled And Environment.TickCount - start < 20000
                             Application.DoEvents()
                         Loop
                         Assert.True(dialog.Width > 1000)
                         ' Closing with unsaved changes asks; Yes saves.
                         Answering(Sub() dialog.Close(), DialogResult.Yes)
                         Assert.Equal(321, Global.My.Settings.waittime)
                         Assert.Equal(4, Global.My.Settings.fileformat)
                         Assert.True(dialog.IsDisposed)
                         ' The main window moved aside while the dialog was open and is back where it was.
                         Assert.Equal(New Point(100, 120), Global.My.Forms.MainWindow.Location)
                     End Sub)
    End Sub

    <Fact>
    Public Sub OptionsResetLinkAsksAndRestoresDefaultsAndAboutLinkShowsAbout()
        UiThread.Run(Sub()
                         Dim dialog = Global.My.Forms.OptionsForm
                         dialog.Show()
                         Dim click = Sub(caption As String)
                                         Dim link = dialog.Controls.OfType(Of LinkLabel)().Single(Function(l) l.Text = caption)
                                         GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0), MouseButtons.Left)})
                                     End Sub
                         Try
                             dialog.WaitTimeUpDown.Value = 321
                             dialog.ApplyButton.PerformClick()
                             ' No keeps the saved value; Yes brings back the defaults, in the settings and in the dialog.
                             Answering(Sub() click("Zurücksetzen"), DialogResult.No)
                             Assert.Equal(321, Global.My.Settings.waittime)
                             Answering(Sub() click("Zurücksetzen"), DialogResult.Yes)
                             Assert.Equal(200, Global.My.Settings.waittime)
                             Assert.Equal(200D, dialog.WaitTimeUpDown.Value)
                             Assert.False(Global.My.Settings.firststart)
                             click("Über")
                             Assert.True(Global.My.Forms.AboutWindow.Visible)
                         Finally
                             Global.My.Settings.updateserver = UiThread.NoUpdateServer
                             Global.My.Forms.AboutWindow.Close()
                             dialog.Close()
                         End Try
                     End Sub)
    End Sub

    ''' <summary>
    ''' Serves the data file and the given update manifest on 127.0.0.1 and points the updateserver setting at it.
    ''' </summary>
    Private Shared Function UpdateServer(ByVal manifest As String) As HttpListener
        Dim port = New Random().Next(20000, 40000)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Threading.Tasks.Task.Run(Sub()
                                     Do While listener.IsListening
                                         Dim context = listener.GetContext()
                                         Dim body = Text.Encoding.UTF8.GetBytes(If(context.Request.Url.AbsolutePath = "/updates/update.agl", "data file", manifest))
                                         context.Response.OutputStream.Write(body, 0, body.Length)
                                         context.Response.Close()
                                     Loop
                                 End Sub)
        Global.My.Settings.updateserver = "http://127.0.0.1:" & port
        Return listener
    End Function

    <Fact>
    Public Sub UpdatesDownloadDataFileAndReportNewerVersion()
        Dim listener = UpdateServer("1.0.0.0#old*99.1.0.0#new tool+faster~")
        Try
            Assert.True(UpdateManager.EnsureDataFile(True))
            Assert.Equal("data file", File.ReadAllText(UpdateManager.ActiveFilePath))
            Assert.Equal(12, UpdateManager.CompareVersions("1.2.3", "1.3.0"))
            Assert.Equal(-1, UpdateManager.CompareVersions("1.x", "1.3"))
            Dim message = UpdateManager.CheckForUpdate()
            Assert.Contains("99.1.0.0", message)
            Assert.Contains("new tool" & vbNewLine & "faster", message)
        Finally
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub FirstStartFetchesDataFileIntoFreshDataFolder()
        Dim listener = UpdateServer("")
        Try
            UiThread.Run(Sub()
                             Dim data = UpdateManager.UserDataFolder & "\updates\update.agl"
                             File.Delete(data)
                             Global.My.Settings.firststart = True
                             Global.My.Forms.MainWindow.Dispose()
                             Global.My.Forms.MainWindow.Show()
                             Assert.Equal(data, UpdateManager.ActiveFilePath)
                             Assert.Equal("data file", File.ReadAllText(data))
                         End Sub)
        Finally
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub TrayUpdatesItemReportsNewerVersionAndNothingForSame()
        UiThread.Run(Sub()
                         Dim item = Global.My.Forms.CTray.TrayMenu.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = "Updates")
                         Dim listener = UpdateServer("99.1.0.0#new~")
                         Answering(Sub() item.PerformClick(), DialogResult.OK)
                         listener.Stop()
                         ' The same version, also with three parts only: no box opens, so the OK is left unused.
                         For Each same In {MyModule.Application.Info.Version.ToString(), MyModule.Application.Info.Version.ToString(3)}
                             listener = UpdateServer(same & "#same~")
                             Assert.Throws(Of Sdk.EmptyException)(Sub() Answering(Sub() item.PerformClick(), DialogResult.OK))
                             listener.Stop()
                         Next
                     End Sub)
    End Sub

End Class

''' <summary>
''' Lets the user pick a source image for the editor's clip and resize it. The source can be a file
''' chosen by the user, one of five built-in bitmaps, or a saved PNG from one of two data folders.
''' The chosen image goes into EditorForm.ClipImage, with an unchanged copy in OriginalClipImage, so
''' every resize redraws from the original instead of from earlier results. The width and height
''' spinners drive ApplySize, and the syncEnabled flag stops their handlers from reacting while code
''' sets their values. Custom images can be saved under a typed name and deleted, and after each
''' change the list is rebuilt from both folders.
''' </summary>
Public Class ImageResizeForm2

    ''' <summary>
    ''' Load, save and delete paths are all built from this folder, and ToggleFolderPath switches it
    ''' between GetDataFolder(False) and GetDataFolder(True).
    ''' </summary>
    Dim dataFolder As String = UpdateManager.GetDataFolder(False)
    ''' <summary>
    ''' Cleared while code writes to the spinners, so their change handlers neither sync the other
    ''' spinner nor resize.
    ''' </summary>
    Dim syncEnabled As Boolean = True
    ''' <summary>
    ''' Width divided by height of OriginalClipImage; for example, 200x100 gives 2.0.
    ''' </summary>
    Dim aspectRatio As Double
    ''' <summary>
    ''' Set only after the first ReloadSourceList, so the selection change it triggers cannot run
    ''' ApplySize before the form has loaded.
    ''' </summary>
    Dim isLoaded As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Any current value other than the primary folder becomes the primary folder, so calling this
    ''' twice restores dataFolder only if it held one of the two.
    ''' </summary>
    Public Sub ToggleFolderPath()
        Dim primaryFolder As String = UpdateManager.GetDataFolder(False)
        Dim secondaryFolder As String = UpdateManager.GetDataFolder(True)
        If dataFolder = primaryFolder Then
            dataFolder = secondaryFolder
        Else
            dataFolder = primaryFolder
        End If
    End Sub
    Private Sub OpenButton_Click(sender As Object, e As EventArgs) Handles OpenButton.Click
        If ImageFileDialog.ShowDialog() = DialogResult.OK Then
            Try
                LoadImage(ImageFileDialog.FileName)
                ' A 2x2 placeholder gives a ratio of 1.0, and the Save button stays disabled until
                ' the clip is wider than 2 pixels.
                aspectRatio = (My.Forms.EditorForm.OriginalClipImage.Width) / My.Forms.EditorForm.OriginalClipImage.Height
                SaveButton.Enabled = (My.Forms.EditorForm.ClipImage.Width > 2)
            Catch
                MsgBox("Image could not be imported", vbCritical, "Error!")
            End Try
            ' Runs even when the import failed, showing whatever clip was already set.
            RefreshSizeControls()
        End If
    End Sub
    ''' <summary>
    ''' Each Maximum is set before its Value because NumericUpDown rejects values above Maximum; for
    ''' example, a 1500-wide image raises the limit to 1500, while a 300-wide one keeps it at 1000.
    ''' </summary>
    Public Sub RefreshSizeControls()
        syncEnabled = False
        SourcePictureBox.Image = My.Forms.EditorForm.ClipImage
        PreviewPictureBox.Image = My.Forms.EditorForm.ClipImage
        WidthUpDown.Maximum = If(My.Forms.EditorForm.ClipImage.Width <= 1000, 1000, My.Forms.EditorForm.ClipImage.Width)
        HeightUpDown.Maximum = If(My.Forms.EditorForm.ClipImage.Height <= 1000, 1000, My.Forms.EditorForm.ClipImage.Height)
        WidthUpDown.Value = My.Forms.EditorForm.ClipImage.Width
        HeightUpDown.Value = My.Forms.EditorForm.ClipImage.Height
        syncEnabled = True
    End Sub
    ''' <summary>
    ''' Both bitmaps are copies, so resizing ClipImage leaves the original intact, and disposing the
    ''' loaded image releases the file lock that Image.FromFile holds, which lets DeleteButton
    ''' remove the file later.
    ''' </summary>
    Public Sub LoadImage(path As String)
        Dim loaded As Bitmap = Image.FromFile(path)
        My.Forms.EditorForm.ClipImage = New Bitmap(loaded)
        My.Forms.EditorForm.OriginalClipImage = New Bitmap(loaded)
        loaded.Dispose()
    End Sub
    ''' <summary>
    ''' Index 0 (Custom) shows Open and Save, and every other index shows Delete, which is enabled
    ''' only in Case Else for saved files.
    ''' </summary>
    Private Sub SourceComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SourceComboBox.SelectedIndexChanged
        If SourceComboBox.SelectedIndex = 0 Then
            SourceComboBox.Width = 125
            OpenButton.Visible = True
            SaveButton.Visible = True
            SaveButton.Enabled = (My.Forms.EditorForm.ClipImage.Width > 2)
            DeleteButton.Visible = False
        Else
            SourceComboBox.Width = 218
            OpenButton.Visible = False
            SaveButton.Visible = False
            DeleteButton.Visible = True
            DeleteButton.Enabled = False
        End If
        Select Case SourceComboBox.SelectedIndex
            Case 0
                Try
                    ' Reloads the file last picked in the dialog; if none was picked, the error is
                    ' ignored and the current clip stays.
                    LoadImage(ImageFileDialog.FileName)
                Catch
                End Try
            Case 1
                My.Forms.EditorForm.ClipImage = ImageResources.GetBitmapResource34
                My.Forms.EditorForm.OriginalClipImage = ImageResources.GetBitmapResource34
            Case 2
                My.Forms.EditorForm.ClipImage = ImageResources.GetBitmapResource35
                My.Forms.EditorForm.OriginalClipImage = ImageResources.GetBitmapResource35
            Case 3
                My.Forms.EditorForm.ClipImage = ImageResources.GetBitmapResource16
                My.Forms.EditorForm.OriginalClipImage = ImageResources.GetBitmapResource16
            Case 4
                My.Forms.EditorForm.ClipImage = ImageResources.GetBitmapResource05
                My.Forms.EditorForm.OriginalClipImage = ImageResources.GetBitmapResource05
            Case 5
                My.Forms.EditorForm.ClipImage = ImageResources.GetBitmapResource06
                My.Forms.EditorForm.OriginalClipImage = ImageResources.GetBitmapResource06
            ' Indexes beyond 5 are saved PNG names; if the current folder lacks the file, the
            ' other folder is tried, and dataFolder stays switched afterwards even if that load
            ' also fails.
            Case Else
                DeleteButton.Enabled = True
                Try
                    LoadImage(dataFolder & "\" & SourceComboBox.SelectedItem.ToString & ".png")
                Catch
                    Try
                        ToggleFolderPath()
                        LoadImage(dataFolder & "\" & SourceComboBox.SelectedItem.ToString & ".png")
                    Catch
                    End Try
                End Try
        End Select
        ' Stored so that ReloadSourceList can reselect the same entry later.
        My.Forms.EditorForm.ClipSourceIndex = SourceComboBox.SelectedIndex
        aspectRatio = (My.Forms.EditorForm.OriginalClipImage.Width) / My.Forms.EditorForm.OriginalClipImage.Height
        RefreshSizeControls()
    End Sub
    Private Sub ImageResizeForm2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Setting SelectedIndex inside ReloadSourceList runs the selection handler and loads the
        ' image while isLoaded is still False.
        ReloadSourceList()
        isLoaded = True
    End Sub
    Public Sub ReloadSourceList()
        SourceComboBox.Items.Clear()
        ' These six fixed entries come first so that indexes 0 to 5 match the Select Case in the
        ' selection handler.
        SourceComboBox.Items.AddRange({"Custom", "Black", "White", "Red", "Blue", "Green"})
        For Each filePath In IO.Directory.GetFiles(dataFolder, "*.png")
            ' Keeps only the bare file name; for example, "C:\data\sky.png" becomes "sky".
            SourceComboBox.Items.Add(filePath.Substring(filePath.LastIndexOf("\") + 1, filePath.LastIndexOf(".png", StringComparison.OrdinalIgnoreCase) - filePath.LastIndexOf("\") - 1))
        Next
        ToggleFolderPath()
        For Each otherPath In IO.Directory.GetFiles(dataFolder, "*.png")
            SourceComboBox.Items.Add(otherPath.Substring(otherPath.LastIndexOf("\") + 1, otherPath.LastIndexOf(".png", StringComparison.OrdinalIgnoreCase) - otherPath.LastIndexOf("\") - 1))
        Next
        ' The second toggle returns dataFolder to the folder it held before the scan.
        ToggleFolderPath()

        SourceComboBox.SelectedIndex = My.Forms.EditorForm.ClipSourceIndex
    End Sub
    Private Sub ResetButton_Click(sender As Object, e As EventArgs) Handles ResetButton.Click
        ' Redraws the original at its own size, without the high-quality settings that ApplySize
        ' uses.
        My.Forms.EditorForm.ClipImage = New Bitmap(My.Forms.EditorForm.OriginalClipImage.Width, My.Forms.EditorForm.OriginalClipImage.Height)
        Dim g As Graphics = Graphics.FromImage(My.Forms.EditorForm.ClipImage)
        g.DrawImage(My.Forms.EditorForm.OriginalClipImage, New Rectangle(0, 0, My.Forms.EditorForm.ClipImage.Width, My.Forms.EditorForm.ClipImage.Height))
        RefreshSizeControls()
    End Sub
    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        Close()
    End Sub
    Public Sub ApplySize()
        If Not isLoaded Then Exit Sub
        ' Always scales from OriginalClipImage, so repeated resizes do not compound quality loss.
        My.Forms.EditorForm.ClipImage = New Bitmap(Convert.ToInt32(WidthUpDown.Value), Convert.ToInt32(HeightUpDown.Value))
        Dim g As Graphics = Graphics.FromImage(My.Forms.EditorForm.ClipImage)
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        g.DrawImage(My.Forms.EditorForm.OriginalClipImage, New Rectangle(0, 0, My.Forms.EditorForm.ClipImage.Width, My.Forms.EditorForm.ClipImage.Height))
        RefreshSizeControls()
    End Sub
    ''' <summary>
    ''' MouseUp, KeyUp and ValueChanged all fire this handler, so one edit can resize more than
    ''' once.
    ''' </summary>
    Private Sub WidthUpDown_Changed(sender As Object, e As EventArgs) Handles WidthUpDown.MouseUp, WidthUpDown.KeyUp, WidthUpDown.ValueChanged
        If KeepAspectCheckBox.Checked And syncEnabled Then
            syncEnabled = False
            ' With a ratio of 2.0, a width of 300 gives a height of 150; a result below 1 is
            ' raised to 1.
            Dim newHeight As Double = WidthUpDown.Value / aspectRatio
            If newHeight < 1 Then newHeight = 1
            If newHeight > HeightUpDown.Maximum Then
                ' syncEnabled is restored before the height is clamped, so the height handler runs
                ' its own sync and ApplySize while this one exits.
                syncEnabled = True
                HeightUpDown.Value = HeightUpDown.Maximum
                Exit Sub
            Else
                HeightUpDown.Value = newHeight
            End If
            syncEnabled = True
        End If
        ' Exits when a value set by RefreshSizeControls or by the other spinner's handler fired
        ' this.
        If Not syncEnabled Then Exit Sub
        ApplySize()
    End Sub
    Private Sub HeightUpDown_Changed(sender As Object, e As EventArgs) Handles HeightUpDown.MouseUp, HeightUpDown.KeyUp, HeightUpDown.ValueChanged
        If KeepAspectCheckBox.Checked And syncEnabled Then
            syncEnabled = False
            ' The mirror of the width handler: a height of 100 with a ratio of 2.0 gives a width
            ' of 200.
            Dim newWidth As Double = HeightUpDown.Value * aspectRatio
            If newWidth < 1 Then newWidth = 1
            If newWidth > WidthUpDown.Maximum Then
                syncEnabled = True
                WidthUpDown.Value = WidthUpDown.Maximum
                Exit Sub
            Else
                WidthUpDown.Value = newWidth
            End If
            syncEnabled = True
        End If
        If Not syncEnabled Then Exit Sub
        ApplySize()
    End Sub
    ''' <summary>
    ''' The hint appears only if this button is still hovered when HintTimer ticks.
    ''' </summary>
    Private Sub ShowButtonHint(button As Button, e As EventArgs) Handles SaveButton.MouseEnter, DeleteButton.MouseEnter
        Me.hoveredButton = button
        HintTimer.Enabled = True
    End Sub
    Private Sub HideButtonHint(button As Button, e As EventArgs) Handles SaveButton.MouseLeave, DeleteButton.MouseLeave
        Me.hoveredButton = Nothing
        button.Text = String.Empty
        ' Returns the button to its compact layout: 27 wide, at left 203.
        button.Width = 27
        button.Left = 203
    End Sub
    Dim hoveredButton As Button
    Private Sub HintTimer_Tick(sender As Object, e As EventArgs) Handles HintTimer.Tick
        ' One-shot: the timer disables itself on its first tick.
        HintTimer.Enabled = False
        If IsNothing(hoveredButton) Then Exit Sub
        hoveredButton.Text = IIf(hoveredButton.Name = "SaveButton", "Choose custom", "Remove custom")
        hoveredButton.Width = 218
        hoveredButton.Left = 12
    End Sub
    Private Sub DeleteButton_Click(sender As Object, e As EventArgs) Handles DeleteButton.Click
        Try
            If IO.File.Exists(dataFolder & "\" & SourceComboBox.SelectedItem.ToString & ".png") Then
                ' Both clip bitmaps are disposed before the file is deleted, and any error in this
                ' handler is swallowed.
                My.Forms.EditorForm.ClipImage.Dispose()
                My.Forms.EditorForm.OriginalClipImage.Dispose()
                IO.File.Delete(dataFolder & "\" & SourceComboBox.SelectedItem.ToString & ".png")
            End If
            My.Forms.EditorForm.ClipImage = New Bitmap(2, 2)
            My.Forms.EditorForm.OriginalClipImage = New Bitmap(2, 2)
            ' Selecting Custom runs the selection handler, which may reload the last dialog file
            ' over the 2x2 placeholder.
            SourceComboBox.SelectedIndex = 0
            ReloadSourceList()
            RefreshSizeControls()
        Catch : End Try
    End Sub
    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        Try
            Dim imageName As String = InputBox("Name your new custom image" & vbNewLine & "Width: " & My.Forms.EditorForm.ClipImage.Width & vbTab & "Height: " & My.Forms.EditorForm.ClipImage.Height & vbTab & vbNewLine & "Leave empty for default name", "Naming", String.Empty)
            ' An empty reply, which InputBox also returns on Cancel, saves nothing and just
            ' rebuilds the list.
            If imageName.Length < 1 Then
                ReloadSourceList()
                Exit Sub
            Else
                ' Asks again while the name collides, but a new reply shorter than two characters
                ' ends the method without saving.
                While IO.File.Exists(dataFolder & "\" & imageName & ".png")
                    imageName = InputBox("There is already a file with the same name, choose another name.", "Naming", String.Empty)
                    If imageName.Length < 2 Then
                        Exit Sub
                    End If
                End While
            End If
            My.Forms.EditorForm.ClipImage.Save(dataFolder & "\" & imageName & ".png", Imaging.ImageFormat.Png)
            ' Rebuilding the list makes the new file selectable right away.
            ReloadSourceList()
        Catch ex As Exception
            MsgBox("Something went wrong" & vbNewLine & ex.Message, vbCritical, "Error!")
        End Try
    End Sub
End Class

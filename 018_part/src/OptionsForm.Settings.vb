Imports System.IO

Partial Public Class OptionsForm
    Inherits Form

#Region "Init"
    Public Sub LoadSettings()
        _isLoaded = False
        Dim settings = My.Settings
        ' Allgemein 
        WaitTimeUpDown.Value = settings.waittime
        CopyClipboardCheckBox.Checked = settings.copyclipboard
        FreehandSmoothCheckBox.Checked = settings.fhglatt
        FreehandPreviewCheckBox.Checked = settings.fhvorschau
        FileFormatComboBox.SelectedIndex = settings.fileformat - 1
        SmoothingUpDown.Value = settings.malglatt
        AutoSaveCheckBox.Checked = settings.autosave
        Try
            Dim path = settings.autofile
            Dim folder = path.Substring(0, path.LastIndexOf("\") + 1)
            Dim code = path.Substring(path.LastIndexOf("-") + 1)
            Dim codes = New String() {"jmm", "jjj", "ttm", "mmt", "jjm", "mmj"}
            AutoSaveFolderTextBox.Text = folder
            AutoSaveDateComboBox.SelectedIndex = Array.IndexOf(codes, code) + 1
            Dim fileName = path.Replace(folder, String.Empty).Replace(code, String.Empty)
            Dim pos = fileName.IndexOf(":")
            If pos = -1 Then pos = 0
            FilePrefixTextBox.Text = fileName.Substring(0, pos)
            FileSuffixTextBox.Text = fileName.Substring(pos + 3)
        Catch
        End Try
        NoTaskCheckBox.Checked = settings.notask
        ShowDateCheckBox.Checked = settings.showdt
        DateColorPanel1.BackColor = settings.datecol1
        DateColorPanel2.BackColor = settings.datecol2
        DateTransparencyUpDown.Value = settings.datetransp
        Dim rb As RadioButton = DatePosition4Radio
        Select Case settings.datepos
            Case 0
                rb = DatePosition0Radio
            Case 1
                rb = DatePosition1Radio
            Case 2
                rb = DatePosition2Radio
            Case 3
                rb = DatePosition3Radio
        End Select
        rb.Checked = True
        DateFormatComboBox.SelectedIndex = settings.dateformat
        ShowErrorCheckBox.Checked = settings.showerror
        VersionErrorCheckBox.Checked = settings.versionerror
        NoMessageVersionTextBox.Text = settings.nomsgver
        RubberQualityComboBox.SelectedIndex = settings.standardrubberq - 1
        MessageTextBox.Text = settings.varmsg
        UpdateOnlineState(settings.online)
        ' Erweitert 
        ViewModeComboBox.SelectedIndex = settings.viewmode
        PrintButtonComboBox.SelectedIndex = settings.printbutton
        SprintButtonComboBox.SelectedIndex = settings.sprintbutton
        OneScreenCheckBox.Checked = settings.onescreen
        OneScreenCheckBox.Enabled = Screen.AllScreens.Length > 1
        ZoomSmallCheckBox.Checked = settings.zoomsmall
        PreviewModeComboBox.SelectedIndex = settings.prevmode
        Dim standardDir = settings.standarddir
        StandardDirCheckBox.Checked = standardDir <> "%D"
        StandardDirTextBox.Text = CStr(IIf(standardDir = "%D", "Bilder", standardDir))
        MagnifierCheckBox.Checked = settings.showmglass
        FreehandBorderCheckBox.Checked = settings.fhshowrand
        FreehandBorderUpDown.Value = settings.fhrand
        MagnifierCtrlCheckBox.Checked = settings.strgglass
        ShowSizeComboBox.SelectedIndex = settings.showsize
        FreehandBackgroundPanel.BackColor = settings.fhbackground
        _isLoaded = True
    End Sub

#End Region

    Private Sub OnOkButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        SaveSettings()
        Me.Close()
    End Sub

#Region "Einstellungen speichern"

    Public Sub UpdateOnlineState(ByVal online As Boolean)

        MarkChanged()

        If online Then
            OnlineFileButton.Image = ImageResources.GetBitmapResource20()
            OnlineFileButton.Text = "Online-Datei"
            _isOnline = True
            MainToolTip.SetToolTip(OnlineFileButton, "Klicken um die Sicherungskopie zu überschreiben.")
        Else
            OnlineFileButton.Image = ImageResources.GetBitmapResource19()
            OnlineFileButton.Text = "Lokale Datei"
            _isOnline = False
            MainToolTip.SetToolTip(OnlineFileButton, "Klicken um eine Sicherungskopie zu erstellen und die Online-Datei zu überschreiben.")
        End If

    End Sub

    Public Sub SaveSettings()
        ' Allgmein 
        With My.Settings

            .copyclipboard = CopyClipboardCheckBox.Checked

            .waittime = CInt(WaitTimeUpDown.Value)

            .fhvorschau = FreehandPreviewCheckBox.Checked
            .fhglatt = FreehandSmoothCheckBox.Checked
            .fileformat = FileFormatComboBox.SelectedIndex + 1

            .malglatt = CInt(SmoothingUpDown.Value)

            .autosave = AutoSaveCheckBox.Checked
            .autofile = AutoSaveFolderTextBox.Text + FilePrefixTextBox.Text + ":" + FileSuffixTextBox.Text + AutoSaveDateComboBox.SelectedItem.ToString

            .notask = NoTaskCheckBox.Checked

            .showdt = ShowDateCheckBox.Checked

            .versionerror = VersionErrorCheckBox.Checked
            .showerror = ShowErrorCheckBox.Checked

            Dim version = NoMessageVersionTextBox.Text.Replace(","c, "."c)
            If version.Length = 7 Then
                .nomsgver = version
            End If

            .standardrubberq = RubberQualityComboBox.SelectedIndex + 1
            .varmsg = MessageTextBox.Text

            .online = _isOnline

            .datecol1 = DateColorPanel1.BackColor
            .datecol2 = DateColorPanel2.BackColor
            .datetransp = CInt(DateTransparencyUpDown.Value)

            .datepos = If(DatePosition0Radio.Checked, 0, If(DatePosition1Radio.Checked, 1, If(DatePosition2Radio.Checked, 2, If(DatePosition3Radio.Checked, 3, 4))))
            .dateformat = DateFormatComboBox.SelectedIndex

            ' Erweiterte Einstellungen 
            .viewmode = ViewModeComboBox.SelectedIndex
            .printbutton = PrintButtonComboBox.SelectedIndex
            .sprintbutton = SprintButtonComboBox.SelectedIndex
            PrintScreenHook.SetEnabled(PrintButtonComboBox.SelectedIndex > 0 Or SprintButtonComboBox.SelectedIndex > 0)

            .zoomsmall = ZoomSmallCheckBox.Checked
            .onescreen = OneScreenCheckBox.Checked

            .prevmode = PreviewModeComboBox.SelectedIndex

            .standarddir = CStr(IIf(StandardDirCheckBox.Checked, StandardDirTextBox.Text, "%D"))

            .showmglass = MagnifierCheckBox.Checked

            .fhshowrand = FreehandBorderCheckBox.Checked
            .fhrand = CInt(FreehandBorderUpDown.Value)

            .strgglass = MagnifierCtrlCheckBox.Checked
            .showsize = ShowSizeComboBox.SelectedIndex
            .fhbackground = FreehandBackgroundPanel.BackColor

            .Save()
            _isSaved = True
            CancelButton.Enabled = False
        End With
    End Sub

    Public Sub ReloadSettings()
        LoadSettings()
        CancelButton.Enabled = False
        _isSaved = True
    End Sub

#End Region

#Region "Fehlermessages - und abfragen"

    Private Sub MarkChanged()
        If Not _isLoaded Then Exit Sub
        _isSaved = False
        CancelButton.Enabled = True
    End Sub

    Private Overloads Sub OnFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

        If Not _isSaved Then
            Select Case MsgBox("Achtung Änderungen wurden nicht gespeichert, jetzt speichern?", vbOKCancel Or vbAbortRetryIgnore Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Warnung")
                Case MsgBoxResult.Yes
                    Call SaveSettings()
                Case MsgBoxResult.No
                Case Else
                    e.Cancel = True
            End Select
        End If

        ' Immer Ausführen, falls Optionen geschlossen werden 
        If Not e.Cancel And My.Forms.MainWindow.Visible Then
            My.Forms.MainWindow.Location = _lastLocation
            My.Forms.MainWindow.Text = "Einstellungen" & IIf(_isOnline, String.Empty, ": Wichtig! Nicht-Online-Datei!!!")
        End If

    End Sub

    Private Sub OnCancelButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    Private Sub OnHelpLinkClicked(ByVal sender As Object, ByVal e As EventArgs)
        Help.ShowHelp(Me, MainHelpProvider.HelpNamespace)
    End Sub

    Private Sub OnFileRenameLinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        If Not _isOnline Then
            If MsgBox("Soll die Online-Datei überschrieben werden? Es wird eine Sicherungskopie erstellt!", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "   ""Online-Datei"" nicht verändern?") <> MsgBoxResult.Yes Then Exit Sub
        End If

        ' Button 
        FileLinkLabel.Text = "Dateiverknüpfung wird ge&ändert..."
        FileLinkLabel.Refresh()
        My.Forms.MainWindow.TopMost = False

        Dim backupPath = UpdateManager.ActiveFilePath & ".oldsav"

        Try

            Dim oldLength = New FileInfo(UpdateManager.ActiveFilePath).Length
            File.Move(UpdateManager.ActiveFilePath, backupPath) ' Sicherungskopie erstellen 

            If UpdateManager.EnsureDataFile(True) Then
                Dim newLength = New FileInfo(UpdateManager.ActiveFilePath).Length
                File.Delete(backupPath)
                MsgBox("Die Datei-Verknüpfung liegt nun unter" + If(oldLength = newLength, "und weisst auf die selbe Originaldatei, kein unterschied wurde erkannt.", "aber der Inhalt der Datei ist im Unterschied zur Sicherung anders!"), MsgBoxStyle.Information)
            Else
                File.Move(backupPath, UpdateManager.ActiveFilePath) ' Ein Fehler ist aufgetreten! 
                MsgBox("Beim Erstellen einer neuen Datei-Verknüpfung ist ein Fehler aufgetreten!" + vbNewLine +
                       "Die Datei wurde auf den ursprünglichen Pfad wiederhergestellt.",
                       MsgBoxStyle.Critical)
            End If

            MsgBox("Die Verknüpfungsdatei wurde erstellt:" + vbNewLine + UpdateManager.ActiveFilePath, MsgBoxStyle.Information)

        Catch
            MsgBox("   . Die alte Datei wurde nicht verschoben bzw. der Ziel-Pfad konnte nicht erstellt werden." _
                   + vbNewLine + "Der Dateisystem scheint beschädigt oder schreibgeschützt zu sein. Ein versehentliches Löschen ist unwahrscheinlich." _
                   + vbNewLine + "- Wenn deine Maschine schnell herunter gefahren ist, wurde keine neue Datei erstellt " _
                   + vbNewLine + "  und die alte Datei wird nur verfälschte Daten enthalten!", MsgBoxStyle.Critical)
            If File.Exists(UpdateManager.ActiveFilePath) Then
                MsgBox("   . Die Verknüpfungsdatei bleibt im richtigen Pfad (siehe ""Datei-Verknüpfungen"") bestehen:" + vbNewLine + UpdateManager.ActiveFilePath, MsgBoxStyle.Information)
            Else
                MsgBox("Die Verknüpfungsdatei fehlt im richtigen Pfad (siehe ""Datei-Verknüpfungen"") vermutlich komplett!", MsgBoxStyle.Exclamation)
            End If
        End Try

        ' Datei zur Dokumentation  
        MainHelpProvider.HelpNamespace = UpdateManager.ActiveFilePath
        ' Button 
        FileLinkLabel.Text = "  &ändern..."
        My.Forms.MainWindow.TopMost = True
    End Sub

    Private Sub OnAutosaveChanged(ByVal sender As Object, ByVal e As EventArgs)
        AutoSaveGroup.Enabled = AutoSaveCheckBox.Checked Or NoTaskCheckBox.Checked
        MarkChanged()
    End Sub

    Private Sub OnBrowseFolderClick(ByVal sender As Object, ByVal e As EventArgs)

        If FolderDialog.ShowDialog = DialogResult.OK Then
            AutoSaveFolderTextBox.Text = FolderDialog.SelectedPath + CStr(IIf(FolderDialog.SelectedPath.EndsWith("\"), String.Empty, "\"))
            If StandardDirTextBox.Enabled And StandardDirTextBox.Text = "Bilder" Then StandardDirTextBox.Text = AutoSaveFolderTextBox.Text
        End If

    End Sub

    Private Sub OnTextBoxLeave(ByVal sender As TextBox, ByVal e As EventArgs)
        sender.Text = sender.Text.Replace("-", String.Empty).Replace(":", "-").Replace("*", "-")
        MarkChanged()
    End Sub

    Private Sub OnAnimationTick(ByVal sender As Object, ByVal e As EventArgs)
        Select Case _animationElapsed
            Case 0 ' Start 
                _isExpanding = Me.Width < _collapsedWidth + 30
                _lastTickCount = Environment.TickCount
                _animationStep = 1
            Case Is >= 45
                _animationStep = 4
            Case Is >= 30
                _animationStep = 3
            Case Is >= 20
                _animationStep = 2
            Case Else
                _animationStep = 1
        End Select

        If _isExpanding Then
            If _expandedWidth - Me.Width + _animationStep <= 50 Then ' Verlangsamen 
                _animationStep -= 4 - CInt((_expandedWidth - Me.Width + _animationStep) / 15)
                If _animationStep = 0 Then _animationStep = 1
            End If
            If Me.Width + _animationStep >= _expandedWidth Then ' Fertig 
                AnimationTimer.Enabled = False
                Me.Width = _expandedWidth
                _animationElapsed = -1
                ExpandButton.Text = "Optionen anzeigen"
            Else
                Me.Width += _animationStep
            End If
        Else
            If Me.Width - _animationStep - _collapsedWidth <= 50 Then ' Verlangsamen 
                _animationStep -= 4 - CInt((Me.Width - _animationStep - _collapsedWidth) / 15)
                If _animationStep = 0 Then _animationStep = 1
            End If
            If Me.Width - _animationStep <= _collapsedWidth Then ' Fertig 
                AnimationTimer.Enabled = False
                Me.Width = _collapsedWidth
                _animationElapsed = -1
                ExpandButton.Text = "Alle Optionen anzeigen"
            Else
                Me.Width -= _animationStep
            End If
        End If

        Dim ticks = CInt((Environment.TickCount - _lastTickCount) / 5)
        If ticks <= 0 Then ticks = 1

        If _animationElapsed = -1 Then
            _animationElapsed = 0
        Else
            _animationElapsed += ticks
        End If

        _lastTickCount = Environment.TickCount

    End Sub

    Private Sub OnExpandButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        AnimationTimer.Enabled = True
    End Sub

    Private Sub OnOnlineToggleClick(ByVal sender As Object, ByVal e As EventArgs)
        If _isOnline Then
            If MsgBox("Lokale Datei wählen und eine Sicherungskopie der Online-Datei erstellen?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Wirklich lokale Datei verwenden?") <> MsgBoxResult.Yes Then Exit Sub
        End If
        UpdateOnlineState(Not _isOnline)
    End Sub

    Private Sub OnShowDateChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
        If ShowDateCheckBox.Checked Then
            DateGroup.Enabled = True
            If Me.Width = _collapsedWidth And _isLoaded Then ExpandButton.PerformClick()
        Else
            DateGroup.Enabled = False
        End If
    End Sub

    Private Sub OnColorLinkClicked(ByVal sender As LinkLabel, ByVal e As LinkLabelLinkClickedEventArgs)

        Dim colorPanel = CType(IIf(sender.Name = DateColorLink1.Name, DateColorPanel1, DateColorPanel2), Panel)

        ColorPicker.Color = colorPanel.BackColor
        If ColorPicker.ShowDialog <> DialogResult.OK Then Exit Sub

        If ColorPicker.Color = colorPanel.BackColor Then Exit Sub

        Call MarkChanged()

        colorPanel.BackColor = ColorPicker.Color

    End Sub

    Private Sub OnStandardDirToggled(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
        StandardDirTextBox.Enabled = StandardDirCheckBox.Checked

        With StandardDirTextBox
            If StandardDirCheckBox.Checked Then
                .Tag = .Text
                .Text = "Bilder"
            Else
                .Text = CStr(If(.Tag <> String.Empty, .Tag, "Bilder"))
            End If
        End With

    End Sub

    Private Sub OnStandardDirBrowseClick(ByVal sender As Object, ByVal e As EventArgs)
        If FolderDialog.ShowDialog = DialogResult.OK Then
            StandardDirTextBox.Text = FolderDialog.SelectedPath + CStr(IIf(FolderDialog.SelectedPath.EndsWith("\"), String.Empty, "\"))
        End If
    End Sub

    Private Sub OnCloseRequested(ByVal sender As Object, ByVal e As EventArgs)
        If Not _isSaved Then
            Select Case MsgBox("Einstellungen wurden noch nicht gespeichert, jetzt speichern?", vbOKCancel Or vbAbortRetryIgnore Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Nicht gespeichert")
                Case MsgBoxResult.Yes
                    Call SaveSettings()
                Case MsgBoxResult.No
                    Call ReloadSettings()
                Case Else
                    Exit Sub
            End Select
        End If
        My.Forms.MainWindow.Show()
        Me.Enabled = False
    End Sub

    Private Sub OnApplyButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Call SaveSettings()
    End Sub

    Private Sub OnResetLinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        If MsgBox("Diese AutoSicherung laden?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Wiederherstellung bestätigen") <> MsgBoxResult.Yes Then Exit Sub
        With My.Settings
            .Reset()
            If e.Button <> MouseButtons.Middle Then
                .firststartmessage = False
                .firststart = False
            End If
            .Save()
        End With
        Call ReloadSettings()
    End Sub

    Private Sub OnShowAboutClick(ByVal sender As Object, ByVal e As EventArgs)
        My.Forms.AboutWindow.Show()
    End Sub

    Private Sub OnBackgroundColorClick(ByVal sender As Object, ByVal e As EventArgs)
        ColorPicker.Color = FreehandBackgroundPanel.BackColor
        If ColorPicker.ShowDialog <> DialogResult.OK Then Exit Sub
        FreehandBackgroundPanel.BackColor = ColorPicker.Color
        MarkChanged()
    End Sub

    Private Sub OnPlaceholderClick(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub OnWaitTimeChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnClipboardChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnFileFormatChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnAutoSaveOptionChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnRubberChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnViewModeChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnPrintButtonChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnMalglattTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        OnTextBoxLeave(CType(sender, TextBox), e)
    End Sub

    Private Sub OnFileNameTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        OnTextBoxLeave(CType(sender, TextBox), e)
    End Sub

    Private Sub OnDateFormatChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnDateTransparencyChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnDatePositionChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnShowErrorChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnVersionErrorChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnDateColorLinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        OnColorLinkClicked(CType(sender, LinkLabel), e)
    End Sub

    Private Sub OnBackgroundColorLinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        OnColorLinkClicked(CType(sender, LinkLabel), e)
    End Sub

    Private Sub OnZoomChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnScreenChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnShowSizeChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnMagnifierChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnFreehandBorderShownChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnBackgroundChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnStandardDirChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnFreehandSmoothChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnPreviewModeChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnFreehandPreviewChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnMagnifierCtrlChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnMessageChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnNoMessageVersionChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnAutoSaveFolderChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnPrefixChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnSuffixChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnFreehandBorderWidthChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnSmoothingChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnAlignmentChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnSpacingChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnThemeChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

    Private Sub OnLanguageChanged(ByVal sender As Object, ByVal e As EventArgs)
        MarkChanged()
    End Sub

#End Region

End Class

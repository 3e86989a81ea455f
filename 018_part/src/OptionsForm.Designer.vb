<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class OptionsForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Private _delayInput As System.Windows.Forms.NumericUpDown
    Private _delayLabel As System.Windows.Forms.Label
    Private _autoStartCheck As System.Windows.Forms.CheckBox
    Private _helpProvider As System.Windows.Forms.HelpProvider
    Private _resetLink As System.Windows.Forms.LinkLabel
    Private _aboutLink As System.Windows.Forms.LinkLabel
    Private _generalGroup As GroupBox
    Private _enableLogCheck As System.Windows.Forms.CheckBox
    Private _hintTips As ToolTip
    Private _showHiddenCheck As CheckBox
    Private _languageGroup As System.Windows.Forms.GroupBox
    Private _languageCombo As System.Windows.Forms.ComboBox
    Private _languageLabel As System.Windows.Forms.Label
    Private _themeGroup As System.Windows.Forms.GroupBox
    Private _opacityInput As System.Windows.Forms.NumericUpDown
    Private _opacityLabel As System.Windows.Forms.Label
    Private _colorPanel As System.Windows.Forms.Panel
    Private _fontCombo As System.Windows.Forms.ComboBox
    Private _folderText As System.Windows.Forms.TextBox
    Private _folderLabel As System.Windows.Forms.Label
    Private _sizeLabel As System.Windows.Forms.Label
    Private _prefixText As System.Windows.Forms.TextBox
    Private _minimizeCheck As System.Windows.Forms.CheckBox
    Private _userText As System.Windows.Forms.TextBox
    Private _userLabel As System.Windows.Forms.Label
    Private _folderDialog As FolderBrowserDialog
    Private _updateCheck As CheckBox
    Private _notifyCheck As CheckBox
    Private _browseButton As Button
    Private _buttonPanel As Panel
    Private _proxyGroup As System.Windows.Forms.GroupBox
    Private _proxyEnabledCheck As System.Windows.Forms.CheckBox
    Private _portMaskBox As System.Windows.Forms.MaskedTextBox
    Private _secureCheck As System.Windows.Forms.CheckBox
    Private _portLabel As System.Windows.Forms.Label
    Private _refreshTimer As System.Windows.Forms.Timer
    Private _hostLabel As System.Windows.Forms.Label
    Private _hostCombo As ComboBox
    Private _testButton As Button
    Private _logGroup As GroupBox
    Private _logPanel As Panel
    Private _docsLink As LinkLabel
    Private _supportLink As LinkLabel
    Private _colorPicker As ColorDialog
    Private _colorLabel As Label
    Private _scaleLabel As Label
    Private _scaleInput As NumericUpDown
    Private _modeTwoRadio As RadioButton
    Private _modeThreeRadio As RadioButton
    Private _modeCombo As ComboBox
    Private _intervalCombo As ComboBox
    Private _intervalLabel As Label
    Private _nameText As TextBox
    Private _titleLabel2 As Label
    Private _dayLabel As Label
    Private _dayCombo As ComboBox
    Private _commentText As TextBox
    Private _okButton2 As Button
    Private _forumLink As LinkLabel
    Private _releaseLink As LinkLabel
    Private _applyButton2 As Button
    Private _importCombo As ComboBox
    Private _importCheck As CheckBox
    Private _queueLabel As Label
    Private _advancedGroup2 As GroupBox
    Private _backoffLabel As Label
    Private _backoffCheck As CheckBox
    Private _backoffCombo As System.Windows.Forms.ComboBox
    Private _footerPanel As Panel
    Private _copyrightLabel As Label
    Private _encodingCombo As ComboBox

    Private _isSaved As Boolean = True
    Private _isLoaded As Boolean = False
    Private _isOnline As Boolean
    Private _lastLocation As System.Drawing.Point
    Private _collapsedWidth As Int32
    Private _expandedWidth As Int32
    Private _isExpanding As Boolean = True
    Private _animationElapsed As Int32
    Private _animationStep As Int32
    Private _maxItems As Int32
    Private _lastTickCount As Int32

    Friend WithEvents WaitTimeUpDown As NumericUpDown
    Friend WithEvents SmoothingUpDown As NumericUpDown
    Friend WithEvents DateTransparencyUpDown As NumericUpDown
    Friend WithEvents CopyClipboardCheckBox As CheckBox
    Friend WithEvents FreehandSmoothCheckBox As CheckBox
    Friend WithEvents FreehandPreviewCheckBox As CheckBox
    Friend WithEvents AutoSaveCheckBox As CheckBox
    Friend WithEvents NoTaskCheckBox As CheckBox
    Friend WithEvents ShowDateCheckBox As CheckBox
    Friend WithEvents ShowErrorCheckBox As CheckBox
    Friend WithEvents VersionErrorCheckBox As CheckBox
    Friend WithEvents OneScreenCheckBox As CheckBox
    Friend WithEvents FileFormatComboBox As ComboBox
    Friend WithEvents AutoSaveDateComboBox As ComboBox
    Friend WithEvents RubberQualityComboBox As ComboBox
    Friend WithEvents ShowSizeComboBox As ComboBox
    Friend WithEvents AutoSaveFolderTextBox As TextBox
    Friend WithEvents FilePrefixTextBox As TextBox
    Friend WithEvents FileSuffixTextBox As TextBox
    Friend WithEvents NoMessageVersionTextBox As TextBox
    Friend WithEvents DateColorPanel1 As Panel
    Friend WithEvents DateColorPanel2 As Panel
    Friend WithEvents AutoSaveGroup As GroupBox
    Friend WithEvents DateGroup As GroupBox
    Friend WithEvents OnlineFileButton As Button
    Friend WithEvents ExpandButton As Button
    Friend WithEvents FileLinkLabel As LinkLabel
    Friend WithEvents DateColorLink1 As LinkLabel
    Friend WithEvents MainToolTip As ToolTip
    Friend WithEvents MainHelpProvider As HelpProvider
    Friend WithEvents OptionsHelpProvider As HelpProvider
    Friend FolderDialog As FolderBrowserDialog
    Friend ColorPicker As ColorDialog
    Friend WithEvents AnimationTimer As Timer

    ' Builds the dialog: items, a plain row layout and the handlers of OptionsForm.Settings.vb.
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.HeaderLabel = New Label()
        Me.ContentPanel = New Panel()
        Me.DatePosition3Radio = New RadioButton()
        Me.DatePosition2Radio = New RadioButton()
        Me.DatePosition1Radio = New RadioButton()
        Me.DatePosition0Radio = New RadioButton()
        Me.DatePosition4Radio = New RadioButton()
        Me.DateFormatComboBox = New ComboBox()
        Me.OptionsGroup = New GroupBox()
        Me.PrimaryLabel = New Label()
        Me.ViewModeComboBox = New ComboBox()
        Me.SecondaryLabel = New Label()
        Me.MessageTextBox = New TextBox()
        Me.EnableCheckBox = New CheckBox()
        Me.ZoomSmallCheckBox = New CheckBox()
        Me.TitleLabel = New Label()
        Me.DescriptionLabel = New Label()
        Me.PreviewModeComboBox = New ComboBox()
        Me.StandardDirTextBox = New TextBox()
        Me.StandardDirCheckBox = New CheckBox()
        Me.OkButton = New Button()
        Me.CancelButton = New Button()
        Me.HelpLinkLabel = New LinkLabel()
        Me.DateColorLink2 = New LinkLabel()
        Me._resetLink = New LinkLabel()
        Me._aboutLink = New LinkLabel()
        Me.ApplyButton = New Button()
        Me.ExportLabel = New Label()
        Me.HintLabel = New Label()
        Me.PrintButtonComboBox = New ComboBox()
        Me.FreehandBorderCheckBox = New CheckBox()
        Me.ValueLabel = New Label()
        Me.FreehandBorderUpDown = New NumericUpDown()
        Me.AdvancedGroup = New GroupBox()
        Me.NoteLabel = New Label()
        Me.MagnifierCtrlCheckBox = New CheckBox()
        Me.WarningLabel = New Label()
        Me.MagnifierCheckBox = New CheckBox()
        Me.ThemeComboBox = New ComboBox()
        Me.FreehandBackgroundPanel = New Panel()
        Me.FirstCaptionLabel = New Label()
        Me.SecondCaptionLabel = New Label()
        Me.ThirdCaptionLabel = New Label()
        Me.SprintButtonComboBox = New ComboBox()
        Me.WaitTimeUpDown = New NumericUpDown()
        Me.SmoothingUpDown = New NumericUpDown()
        Me.DateTransparencyUpDown = New NumericUpDown()
        Me.CopyClipboardCheckBox = New CheckBox()
        Me.FreehandSmoothCheckBox = New CheckBox()
        Me.FreehandPreviewCheckBox = New CheckBox()
        Me.AutoSaveCheckBox = New CheckBox()
        Me.NoTaskCheckBox = New CheckBox()
        Me.ShowDateCheckBox = New CheckBox()
        Me.ShowErrorCheckBox = New CheckBox()
        Me.VersionErrorCheckBox = New CheckBox()
        Me.OneScreenCheckBox = New CheckBox()
        Me.FileFormatComboBox = New ComboBox()
        Me.AutoSaveDateComboBox = New ComboBox()
        Me.RubberQualityComboBox = New ComboBox()
        Me.ShowSizeComboBox = New ComboBox()
        Me.AutoSaveFolderTextBox = New TextBox()
        Me.FilePrefixTextBox = New TextBox()
        Me.FileSuffixTextBox = New TextBox()
        Me.NoMessageVersionTextBox = New TextBox()
        Me.DateColorPanel1 = New Panel()
        Me.DateColorPanel2 = New Panel()
        Me.AutoSaveGroup = New GroupBox()
        Me.DateGroup = New GroupBox()
        Me.OnlineFileButton = New Button()
        Me.ExpandButton = New Button()
        Me.FileLinkLabel = New LinkLabel()
        Me.DateColorLink1 = New LinkLabel()
        Me.MainToolTip = New ToolTip(Me._components)
        Me.MainHelpProvider = New HelpProvider()
        Me.OptionsHelpProvider = New HelpProvider()
        Me.FolderDialog = New FolderBrowserDialog()
        Me.ColorPicker = New ColorDialog()
        Me.AnimationTimer = New Timer(Me._components)
        Me.SuspendLayout()
        '
        ' Items: file formats and rubber quality are stored as index + 1, the Print Screen
        ' actions as index (0 = off), the date codes of the autosave name at 1 to 6.
        '
        Me.FileFormatComboBox.Items.AddRange(New Object() {"PNG", "JPG", "GIF", "BMP", "TIFF"})
        Me.RubberQualityComboBox.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7"})
        Me.AutoSaveDateComboBox.Items.AddRange(New Object() {"", "-jmm", "-jjj", "-ttm", "-mmt", "-jjm", "-mmj"})
        Me.DateFormatComboBox.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6"})
        Me.ViewModeComboBox.Items.AddRange(New Object() {"1", "2", "3"})
        Me.PreviewModeComboBox.Items.AddRange(New Object() {"1", "2", "3"})
        Me.ShowSizeComboBox.Items.AddRange(New Object() {"0", "1", "2"})
        Me.PrintButtonComboBox.Items.AddRange(New Object() {"0", "1", "2", "3", "4"})
        Me.SprintButtonComboBox.Items.AddRange(Me.PrintButtonComboBox.Items.Cast(Of Object).ToArray())
        For Each box As ComboBox In {Me.FileFormatComboBox, Me.RubberQualityComboBox, Me.AutoSaveDateComboBox, Me.DateFormatComboBox, Me.ViewModeComboBox, Me.PreviewModeComboBox, Me.ShowSizeComboBox, Me.PrintButtonComboBox, Me.SprintButtonComboBox}
            box.DropDownStyle = ComboBoxStyle.DropDownList
        Next
        Me.WaitTimeUpDown.Maximum = 1000
        Me.SmoothingUpDown.Maximum = 250
        Me.FreehandBorderUpDown.Maximum = 100
        Me.DateColorPanel1.BorderStyle = BorderStyle.FixedSingle
        Me.DateColorPanel2.BorderStyle = BorderStyle.FixedSingle
        Me.FreehandBackgroundPanel.BorderStyle = BorderStyle.FixedSingle
        Me.AutoSaveFolderTextBox.ReadOnly = True
        Me.StandardDirTextBox.ReadOnly = True
        Me.AnimationTimer.Interval = 10
        '
        ' Layout: one row per control; the general options left of the collapsed width 531, the
        ' extended ones right of it, shown by the expand animation.
        '
        Dim rows As Object(,) = {
            {Me.WaitTimeUpDown, "Wartezeit (ms)"}, {Me.CopyClipboardCheckBox, "In Zwischenablage kopieren"},
            {Me.FreehandSmoothCheckBox, "Freihand glätten"}, {Me.FreehandPreviewCheckBox, "Freihand-Vorschau"},
            {Me.FileFormatComboBox, "Dateiformat"}, {Me.SmoothingUpDown, "Malglättung"},
            {Me.AutoSaveCheckBox, "Automatisch speichern"}, {Me.NoTaskCheckBox, "Ohne Taskleiste"},
            {Me.AutoSaveFolderTextBox, "Ordner"}, {Me.FilePrefixTextBox, "Dateiname vor"}, {Me.FileSuffixTextBox, "Dateiname nach"},
            {Me.AutoSaveDateComboBox, "Datum im Namen"}, {Me.ShowDateCheckBox, "Datum anzeigen"},
            {Me.DateColorPanel1, Me.DateColorLink1}, {Me.DateColorPanel2, Me.DateColorLink2},
            {Me.DateTransparencyUpDown, "Transparenz"}, {Me.DateFormatComboBox, "Datumsformat"},
            {Me.ShowErrorCheckBox, "Fehler anzeigen"}, {Me.VersionErrorCheckBox, "Versionsfehler anzeigen"},
            {Me.NoMessageVersionTextBox, "Keine Meldung für Version"}, {Me.RubberQualityComboBox, "Radierer-Qualität"},
            {Me.MessageTextBox, "Meldung"}, {Me.OnlineFileButton, Me.FileLinkLabel},
            {Me.ViewModeComboBox, "Ansicht"}, {Me.PrintButtonComboBox, "Druck-Taste"}, {Me.SprintButtonComboBox, "Umschalt + Druck-Taste"},
            {Me.OneScreenCheckBox, "Nur ein Bildschirm"}, {Me.ZoomSmallCheckBox, "Klein zoomen"}, {Me.PreviewModeComboBox, "Vorschau"},
            {Me.StandardDirCheckBox, "Eigener Standardordner"}, {Me.StandardDirTextBox, "Standardordner"},
            {Me.MagnifierCheckBox, "Lupe anzeigen"}, {Me.MagnifierCtrlCheckBox, "Lupe mit Strg"}, {Me.ShowSizeComboBox, "Größe anzeigen"},
            {Me.FreehandBorderCheckBox, "Freihand-Rand anzeigen"}, {Me.FreehandBorderUpDown, "Freihand-Rand"}, {Me.FreehandBackgroundPanel, "Freihand-Hintergrund"},
            {Me.DatePosition0Radio, "Datum oben links"}, {Me.DatePosition1Radio, "Datum oben rechts"}, {Me.DatePosition2Radio, "Datum unten links"},
            {Me.DatePosition3Radio, "Datum unten rechts"}, {Me.DatePosition4Radio, "Datum Mitte"}}
        For row As Integer = 0 To rows.GetUpperBound(0)
            Dim x As Integer = If(row < 23, 10, 540)
            Dim y As Integer = 10 + (row Mod 23) * 26
            Dim caption As Control = TryCast(rows(row, 1), Control)
            If caption Is Nothing Then caption = New Label With {.Text = CStr(rows(row, 1))}
            caption.SetBounds(x, y + 3, 220, 20)
            Dim value As Control = CType(rows(row, 0), Control)
            If TypeOf value Is CheckBox OrElse TypeOf value Is RadioButton Then
                value.Text = caption.Text
                value.SetBounds(x, y, 440, 22)
            Else
                value.SetBounds(x + 230, y, 250, 22)
                Me.Controls.Add(caption)
            End If
            Me.Controls.Add(value)
        Next
        Me.FileLinkLabel.Text = "  &ändern..."
        Me.DateColorLink1.Text = "Datumsfarbe"
        Me.DateColorLink2.Text = "Datumshintergrund"
        Me.OkButton.Text = "OK"
        Me.CancelButton.Text = "Abbrechen"
        Me.ApplyButton.Text = "Übernehmen"
        Me.ExpandButton.Text = "Alle Optionen anzeigen"
        Me.HelpLinkLabel.Text = "Hilfe"
        Me._resetLink.Text = "Zurücksetzen"
        Me._aboutLink.Text = "Über"
        Me.OkButton.SetBounds(10, 615, 90, 25)
        Me.CancelButton.SetBounds(110, 615, 90, 25)
        Me.ApplyButton.SetBounds(210, 615, 90, 25)
        Me.ExpandButton.SetBounds(310, 615, 200, 25)
        Me.HelpLinkLabel.SetBounds(10, 648, 200, 20)
        Me._resetLink.SetBounds(220, 648, 140, 20)
        Me._aboutLink.SetBounds(370, 648, 140, 20)
        Me.Controls.AddRange(New Control() {Me.OkButton, Me.CancelButton, Me.ApplyButton, Me.ExpandButton, Me.HelpLinkLabel, Me._resetLink, Me._aboutLink})
        '
        ' Handlers
        '
        AddHandler Me.OkButton.Click, AddressOf OnOkButtonClick
        AddHandler Me.CancelButton.Click, AddressOf OnCancelButtonClick
        AddHandler Me.ApplyButton.Click, AddressOf OnApplyButtonClick
        AddHandler Me.HelpLinkLabel.LinkClicked, AddressOf OnHelpLinkClicked
        AddHandler Me._resetLink.LinkClicked, AddressOf OnResetLinkClicked
        AddHandler Me._aboutLink.LinkClicked, AddressOf OnShowAboutClick
        AddHandler Me.FileLinkLabel.LinkClicked, AddressOf OnFileRenameLinkClicked
        AddHandler Me.AutoSaveCheckBox.CheckedChanged, AddressOf OnAutosaveChanged
        AddHandler Me.NoTaskCheckBox.CheckedChanged, AddressOf OnAutosaveChanged
        AddHandler Me.AutoSaveFolderTextBox.Click, AddressOf OnBrowseFolderClick
        AddHandler Me.FilePrefixTextBox.Leave, AddressOf OnTextBoxLeave
        AddHandler Me.FileSuffixTextBox.Leave, AddressOf OnTextBoxLeave
        AddHandler Me.AnimationTimer.Tick, AddressOf OnAnimationTick
        AddHandler Me.ExpandButton.Click, AddressOf OnExpandButtonClick
        AddHandler Me.OnlineFileButton.Click, AddressOf OnOnlineToggleClick
        AddHandler Me.ShowDateCheckBox.CheckedChanged, AddressOf OnShowDateChanged
        AddHandler Me.DateColorLink1.LinkClicked, AddressOf OnDateColorLinkClicked
        AddHandler Me.DateColorLink2.LinkClicked, AddressOf OnBackgroundColorLinkClicked
        AddHandler Me.StandardDirCheckBox.CheckedChanged, AddressOf OnStandardDirToggled
        AddHandler Me.StandardDirTextBox.Click, AddressOf OnStandardDirBrowseClick
        AddHandler Me.FreehandBackgroundPanel.Click, AddressOf OnBackgroundColorClick
        AddHandler Me.WaitTimeUpDown.ValueChanged, AddressOf OnWaitTimeChanged
        AddHandler Me.CopyClipboardCheckBox.CheckedChanged, AddressOf OnClipboardChanged
        AddHandler Me.FileFormatComboBox.SelectedIndexChanged, AddressOf OnFileFormatChanged
        AddHandler Me.AutoSaveDateComboBox.SelectedIndexChanged, AddressOf OnAutoSaveOptionChanged
        AddHandler Me.RubberQualityComboBox.SelectedIndexChanged, AddressOf OnRubberChanged
        AddHandler Me.ViewModeComboBox.SelectedIndexChanged, AddressOf OnViewModeChanged
        AddHandler Me.PrintButtonComboBox.SelectedIndexChanged, AddressOf OnPrintButtonChanged
        AddHandler Me.SprintButtonComboBox.SelectedIndexChanged, AddressOf OnPrintButtonChanged
        AddHandler Me.SmoothingUpDown.ValueChanged, AddressOf OnSmoothingChanged
        AddHandler Me.DateFormatComboBox.SelectedIndexChanged, AddressOf OnDateFormatChanged
        AddHandler Me.DateTransparencyUpDown.ValueChanged, AddressOf OnDateTransparencyChanged
        For Each radio As RadioButton In {Me.DatePosition3Radio, Me.DatePosition2Radio, Me.DatePosition1Radio, Me.DatePosition0Radio, Me.DatePosition4Radio}
            AddHandler radio.CheckedChanged, AddressOf OnDatePositionChanged
        Next
        AddHandler Me.ShowErrorCheckBox.CheckedChanged, AddressOf OnShowErrorChanged
        AddHandler Me.VersionErrorCheckBox.CheckedChanged, AddressOf OnVersionErrorChanged
        AddHandler Me.ZoomSmallCheckBox.CheckedChanged, AddressOf OnZoomChanged
        AddHandler Me.OneScreenCheckBox.CheckedChanged, AddressOf OnScreenChanged
        AddHandler Me.ShowSizeComboBox.SelectedIndexChanged, AddressOf OnShowSizeChanged
        AddHandler Me.MagnifierCheckBox.CheckedChanged, AddressOf OnMagnifierChanged
        AddHandler Me.FreehandBorderCheckBox.CheckedChanged, AddressOf OnFreehandBorderShownChanged
        AddHandler Me.FreehandBackgroundPanel.BackColorChanged, AddressOf OnBackgroundChanged
        AddHandler Me.StandardDirTextBox.TextChanged, AddressOf OnStandardDirChanged
        AddHandler Me.PreviewModeComboBox.SelectedIndexChanged, AddressOf OnPreviewModeChanged
        AddHandler Me.FreehandSmoothCheckBox.CheckedChanged, AddressOf OnFreehandSmoothChanged
        AddHandler Me.FreehandPreviewCheckBox.CheckedChanged, AddressOf OnFreehandPreviewChanged
        AddHandler Me.FreehandBorderUpDown.ValueChanged, AddressOf OnFreehandBorderWidthChanged
        AddHandler Me.MagnifierCtrlCheckBox.CheckedChanged, AddressOf OnMagnifierCtrlChanged
        AddHandler Me.MessageTextBox.TextChanged, AddressOf OnMessageChanged
        AddHandler Me.NoMessageVersionTextBox.TextChanged, AddressOf OnNoMessageVersionChanged
        AddHandler Me.AutoSaveFolderTextBox.TextChanged, AddressOf OnAutoSaveFolderChanged
        AddHandler Me.FilePrefixTextBox.TextChanged, AddressOf OnPrefixChanged
        AddHandler Me.FileSuffixTextBox.TextChanged, AddressOf OnSuffixChanged
        '
        'OptionsForm
        '
        Me.ClientSize = New System.Drawing.Size(1040, 680)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Text = "Optionen"
        Me.ResumeLayout(False)
    End Sub


#Region "Constructor/Deconstructor"

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region

End Class

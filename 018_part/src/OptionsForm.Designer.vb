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

    Private _isReady As Boolean = True
    Private _isBusy As Boolean = False
    Private _isClosing As Boolean
    Private _lastLocation As System.Drawing.Point
    Private _collapsedWidth As Int32
    Private _expandedWidth As Int32
    Private _autoSave As Boolean = True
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

    ' Creates the controls; layout and handlers are still to come.
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.HeaderLabel = New Label()
        Me.ContentPanel = New Panel()
        Me.FirstOptionRadio = New RadioButton()
        Me.SecondOptionRadio = New RadioButton()
        Me.ThirdOptionRadio = New RadioButton()
        Me.FourthOptionRadio = New RadioButton()
        Me.FifthOptionRadio = New RadioButton()
        Me.PrimaryComboBox = New ComboBox()
        Me.OptionsGroup = New GroupBox()
        Me.PrimaryLabel = New Label()
        Me.SecondaryComboBox = New ComboBox()
        Me.SecondaryLabel = New Label()
        Me.TitleTextBox = New TextBox()
        Me.EnableCheckBox = New CheckBox()
        Me.VisibleCheckBox = New CheckBox()
        Me.TitleLabel = New Label()
        Me.DescriptionLabel = New Label()
        Me.TertiaryComboBox = New ComboBox()
        Me.PathTextBox = New TextBox()
        Me.AutoStartCheckBox = New CheckBox()
        Me.OkButton = New Button()
        Me.CancelButton = New Button()
        Me.HelpLinkLabel = New LinkLabel()
        Me.SupportLinkLabel = New LinkLabel()
        Me.ApplyButton = New Button()
        Me.ExportLabel = New Label()
        Me.HintLabel = New Label()
        Me.LanguageComboBox = New ComboBox()
        Me.ShowTipsCheckBox = New CheckBox()
        Me.ValueLabel = New Label()
        Me.LimitUpDown = New NumericUpDown()
        Me.AdvancedGroup = New GroupBox()
        Me.NoteLabel = New Label()
        Me.ReadOnlyCheckBox = New CheckBox()
        Me.WarningLabel = New Label()
        Me.ConfirmCheckBox = New CheckBox()
        Me.ThemeComboBox = New ComboBox()
        Me.PreviewPanel = New Panel()
        Me.FirstCaptionLabel = New Label()
        Me.SecondCaptionLabel = New Label()
        Me.ThirdCaptionLabel = New Label()
        Me.SizeComboBox = New ComboBox()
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

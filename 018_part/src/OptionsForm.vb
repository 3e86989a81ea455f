' Partial Windows Forms dialog whose load handler records two widths and shrinks the form to the
' narrower one, moves a visible main window to the top-left corner while keeping its previous
' location, points the help provider at a file path, and then loads settings into the controls
' declared here.
Partial Public NotInheritable Class OptionsForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents HeaderLabel As Label
    Friend WithEvents ContentPanel As Panel
    Friend WithEvents DatePosition3Radio As RadioButton
    Friend WithEvents DatePosition2Radio As RadioButton
    Friend WithEvents DatePosition1Radio As RadioButton
    Friend WithEvents DatePosition0Radio As RadioButton
    Friend WithEvents DatePosition4Radio As RadioButton
    Friend WithEvents DateFormatComboBox As ComboBox
    Friend WithEvents OptionsGroup As GroupBox
    Friend WithEvents PrimaryLabel As Label
    Friend WithEvents ViewModeComboBox As ComboBox
    Friend WithEvents SecondaryLabel As Label
    Friend WithEvents MessageTextBox As TextBox
    Friend WithEvents EnableCheckBox As CheckBox
    Friend WithEvents ZoomSmallCheckBox As CheckBox
    Friend WithEvents TitleLabel As Label
    Friend WithEvents DescriptionLabel As Label
    Friend WithEvents PreviewModeComboBox As ComboBox
    Friend WithEvents StandardDirTextBox As TextBox
    Friend WithEvents StandardDirCheckBox As CheckBox
    Friend WithEvents OkButton As Button
    ''' <summary>
    ''' Shadows hides the inherited Form.CancelButton property, so inside this class CancelButton
    ''' names this button, not the form's cancel-button setting.
    ''' </summary>
    Friend Shadows WithEvents CancelButton As Button
    Friend WithEvents HelpLinkLabel As LinkLabel
    Friend WithEvents DateColorLink2 As LinkLabel
    Friend WithEvents ApplyButton As Button
    Friend WithEvents ExportLabel As Label
    Friend WithEvents HintLabel As Label
    Friend WithEvents PrintButtonComboBox As ComboBox
    Friend WithEvents FreehandBorderCheckBox As CheckBox
    Friend WithEvents ValueLabel As Label
    Friend WithEvents FreehandBorderUpDown As NumericUpDown
    Friend WithEvents AdvancedGroup As GroupBox
    Friend WithEvents NoteLabel As Label
    Friend WithEvents MagnifierCtrlCheckBox As CheckBox
    Friend WithEvents WarningLabel As Label
    Friend WithEvents MagnifierCheckBox As CheckBox
    Friend WithEvents ThemeComboBox As ComboBox
    Friend WithEvents FreehandBackgroundPanel As Panel
    Friend WithEvents FirstCaptionLabel As Label
    Friend WithEvents SecondCaptionLabel As Label
    Friend WithEvents ThirdCaptionLabel As Label
    Friend WithEvents SprintButtonComboBox As ComboBox

    Private Sub OnFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        _collapsedWidth = 531
        ' This must run before the resize below, because it captures the designed width; for a
        ' designed width of 800, _expandedWidth becomes 800 and the form then drops to 531.
        _expandedWidth = Me.Width

        Me.Width = _collapsedWidth
        ' The main window is moved only while it is visible, and its previous location is kept in
        ' _lastLocation first.
        If My.Forms.MainWindow.Visible Then
            _lastLocation = My.Forms.MainWindow.Location
            My.Forms.MainWindow.Location = New Point(10, 10)
        End If
        OptionsHelpProvider.HelpNamespace = UpdateManager.ActiveFilePath
        ' Settings are loaded last, after the width and help path are set.
        LoadSettings()
    End Sub

End Class

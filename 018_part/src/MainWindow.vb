''' <summary>
''' The main window: holds the capture state the screens read and write, and on load sets the
''' settings schema, the Print Screen hook and the tray going, and prepares the data file on a first start.
''' </summary>
Public NotInheritable Class MainWindow
    Inherits Form

    Public CaptureMode As Integer
    Public AnimationMode As Integer
    Public CheckSnippetBeforeProceed As Boolean
    Public TopBottomSize As Integer = 15
    Public SideSize As Integer = 15
    Public affdown As Boolean
    Public bIsSnippingActive As Boolean
    Public mtmr As New Timer
    Public mtmr2 As New Timer
    Public TimerActivity As New Timer
    Public TimerCapture As New Timer
    ' The whole virtual screen, which the rectangle overlay covers.
    Public forme_interne As Size = SystemInformation.VirtualScreen.Size
    Public zone_entiere As Point = SystemInformation.VirtualScreen.Location
    ' The rectangle overlay is the capture dialog OptionsDialog opens.
    Public CaptureDialog As Form = My.Forms.ScreenCaptureOverlay

    Private Sub MainWindow_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ConfigFormLoader.InitializeSchema()
        UpdateManager.EnsureDataFile(False)
        PrintScreenHook.SetEnabled(My.Settings.printbutton > 0 Or My.Settings.sprintbutton > 0)
        My.Forms.CTray.Show()
    End Sub

End Class

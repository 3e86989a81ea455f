''' <summary>
''' The tray icon. Show and Hide show and hide the icon, never a window; its menu opens the
''' screens of the part, checks for updates and exits.
''' </summary>
Public NotInheritable Class CTray
    Inherits Form

    Friend WithEvents TrayIcon As New NotifyIcon
    Friend WithEvents TrayMenu As New ContextMenuStrip

    Public Sub New()
        TrayIcon.Icon = ImageResources.GetIconResource01()
        TrayIcon.Text = My.Application.Info.Title
        TrayIcon.ContextMenuStrip = TrayMenu
        TrayMenu.Items.Add("Options", Nothing, Sub() My.Forms.OptionsForm.Show())
        TrayMenu.Items.Add("Settings", Nothing, Sub() My.Forms.SettingsForm2.Show())
        TrayMenu.Items.Add("Capture options", Nothing, Sub() My.Forms.OptionsDialog.Show())
        TrayMenu.Items.Add("Rectangle capture", Nothing, Sub() My.Forms.ScreenCaptureOverlay.Show())
        TrayMenu.Items.Add("Freehand capture", Nothing, Sub() My.Forms.SnipOverlayForm.Show())
        TrayMenu.Items.Add("Quick look", Nothing, Sub() My.Forms.WaitForm.Show())
        TrayMenu.Items.Add("Pen", Nothing, Sub() My.Forms.PenSettingsForm.Show())
        TrayMenu.Items.Add("Image size", Nothing, Sub() My.Forms.ImageResizeForm.Show())
        TrayMenu.Items.Add("Clip image", Nothing, Sub() My.Forms.ImageResizeForm2.Show())
        TrayMenu.Items.Add("JPEG quality", Nothing, Sub() My.Forms.JpegQualityForm.Show())
        TrayMenu.Items.Add("Hot corner", Nothing, Sub() My.Forms.WindowSizeDialog.Show())
        TrayMenu.Items.Add("Updates", Nothing, Sub()
                                                   Dim message = UpdateManager.CheckForUpdate()
                                                   If message IsNot Nothing Then MsgBox(message)
                                               End Sub)
        TrayMenu.Items.Add("Exit", Nothing, Sub() Application.Exit())
    End Sub

    Public Shadows Sub Show()
        TrayIcon.Visible = True
    End Sub

    Public Shadows Sub Hide()
        TrayIcon.Visible = False
    End Sub

End Class

' The windows a relaunch closes. Only ThisProjects has members the part uses.

Public NotInheritable Class ThisUser
    Inherits Form
End Class

Public NotInheritable Class ThisDoc
    Inherits Form
End Class

Public NotInheritable Class ThisActivityLog
    Inherits Form
End Class

Public NotInheritable Class ThisActivityLogTree
    Inherits Form
End Class

Public NotInheritable Class ThisVersionInfo
    Inherits Form
End Class

Public NotInheritable Class ThisLoginDialog
    Inherits Form
End Class

Public NotInheritable Class ThisWebView
    Inherits Form
End Class

Public NotInheritable Class ThisNotes
    Inherits Form
End Class

Public NotInheritable Class ThisProjects
    Inherits Form

    Public JpegQuality As Integer = My.Settings.JPEGquality

    Public Sub SetJpegQuality(ByVal quality As Integer)
        JpegQuality = quality
    End Sub

End Class

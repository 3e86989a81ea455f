''' <summary>
''' The view LoadSettingsXml lays its value controls on: the rows panel of the settings window.
''' </summary>
Friend Module CurrentView

    Public ReadOnly Property UserCtl As Control
        Get
            Return My.Forms.SettingsForm2.RowsPanel
        End Get
    End Property

End Module

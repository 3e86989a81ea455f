Namespace My

    <HideModuleName()>
    <DebuggerNonUserCode()>
    Friend Module MySettingsProperty

        <ComponentModel.Design.HelpKeyword("My.Settings")>
        Friend ReadOnly Property Settings As My.MySettings
            Get
                ' Returns the shared default settings instance, so every caller reads and writes the
                ' same values.
                Return My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace

Namespace My

    Partial Friend NotInheritable Class MySettings

        ' Mono writes a setting that still holds its default as an empty value, which reads back empty
        ' instead of as its default: such settings are written with their default text.
        Private Sub MySettings_SettingsSaving(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each value As System.Configuration.SettingsPropertyValue In PropertyValues
                ' Mono knows whether a value is the default only after it has been read.
                Dim current = value.PropertyValue
                If value.UsingDefaultValue Then value.SerializedValue = value.Property.DefaultValue
            Next
        End Sub

    End Class

End Namespace

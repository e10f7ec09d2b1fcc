Namespace My

    Partial Friend NotInheritable Class MySettings

        'Mono saves a setting that still holds its default as an empty value, which then comes back
        'empty at the next start; setting each value again before the save has it saved as it is.
        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each value As Global.System.Configuration.SettingsPropertyValue In Me.PropertyValues
                value.PropertyValue = value.PropertyValue
            Next
        End Sub

    End Class
End Namespace

Namespace My

    Partial Friend NotInheritable Class MySettings

        'Mono saves a setting that still holds its default as an empty value, which then comes back
        'empty at the next start; setting each value again before the save has it saved as it is.
        'Mono's data binding follows a property only through its <name>Changed event, so lblScope,
        'bound to scopechoice, hears of a new choice through one.
        Public Event scopechoiceChanged As EventHandler

        Private Sub MySettings_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles Me.PropertyChanged
            If e.PropertyName = "scopechoice" Then
                RaiseEvent scopechoiceChanged(Me, EventArgs.Empty)
            End If
        End Sub

        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each value As Global.System.Configuration.SettingsPropertyValue In Me.PropertyValues
                value.PropertyValue = value.PropertyValue
            Next
        End Sub

    End Class
End Namespace

Namespace My

    Partial Public NotInheritable Class MySettings

        ''' <summary>
        ''' Mono's settings provider writes a setting that still holds its default as an empty
        ''' value, which then reads back as "" instead of the default. Each value is set to itself
        ''' before the save, so it is written as it reads.
        ''' </summary>
        Private Sub MySettings_SettingsSaving(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.SettingsSaving
            For Each value As System.Configuration.SettingsPropertyValue In PropertyValues
                value.PropertyValue = value.PropertyValue
            Next
        End Sub

    End Class

End Namespace

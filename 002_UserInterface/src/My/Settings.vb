Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Mono's settings provider writes a setting that was never assigned (still at its default, or
        ''' never read) as an empty value, which later reads back as "" (and breaks numbers and
        ''' colours). Assigning every value to itself before saving has each written as it is.
        ''' </summary>
        Private Sub MySettings_SettingsSaving(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each v As System.Configuration.SettingsPropertyValue In Me.PropertyValues
                v.PropertyValue = v.PropertyValue
            Next
        End Sub

    End Class

End Namespace

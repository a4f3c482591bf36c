Namespace My

    Partial Friend NotInheritable Class MySettings

        ' Under Mono, Save writes an empty value for a user setting that still holds its default;
        ' assigning each user setting to itself before saving keeps its value.
        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            Me.Mode = Me.Mode
            Me.IPAddress = Me.IPAddress
        End Sub

    End Class
End Namespace

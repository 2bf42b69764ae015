' Mono 6.8 writes a user-scoped setting that still holds its default as an empty value when the
' settings are saved, so the next run reads "". Marking every user setting dirty before the save
' makes Mono write the real value.
Namespace My
    Partial Friend NotInheritable Class MySettings
        Private Sub MonoFix_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.SettingsSaving
            For Each p As Global.System.Configuration.SettingsProperty In Me.Properties
                If p.Attributes.ContainsKey(GetType(Global.System.Configuration.UserScopedSettingAttribute)) Then
                    Me(p.Name) = Me(p.Name)
                End If
            Next
        End Sub
    End Class
End Namespace

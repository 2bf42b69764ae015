Imports Microsoft.VisualBasic.ApplicationServices

Namespace My
    ' Process start, before the login window: the Crystal runtime resolver and the program's own
    ' configuration file, restored from its embedded copy when it was deleted.
    Partial Friend Class MyApplication
        Private Sub MyApplication_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
            CrystalRuntimeResolver.Install()
            RuntimeConfigRecovery.RestoreIfMissing(Global.System.Windows.Forms.Application.ExecutablePath)
        End Sub
    End Class
End Namespace

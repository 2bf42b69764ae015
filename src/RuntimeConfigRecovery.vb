' Recreates the application's .config file next to the executable from an embedded resource when
' that file is absent. RestoreIfMissing returns False if the file exists and True after restoring
' it. It throws if the resource cannot be found.
Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32


Friend NotInheritable Class RuntimeConfigRecovery
    Public Sub New()
    End Sub

    Friend Shared Function RestoreIfMissing(executablePath As String) As Boolean
        Dim targetConfigPath = executablePath & ".config"
        If File.Exists(targetConfigPath) Then
            Return False
        End If

        Using embeddedConfig = Assembly.GetExecutingAssembly().GetManifestResourceStream("TorreVel.DefaultRuntimeConfig")
            If embeddedConfig Is Nothing Then
                Throw New InvalidOperationException("تعذر العثور على نسخة إعدادات التشغيل الأساسية.")
            End If

            ' The resource is written to a uniquely named temporary file first and then moved into
            ' place, so the target never appears half-written.
            Dim stagingPath = targetConfigPath & "." & Guid.NewGuid().ToString("N") & ".tmp"
            Try
                Using stagingStream As New FileStream(stagingPath, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                    embeddedConfig.CopyTo(stagingStream)
                End Using

                Try
                    File.Move(stagingPath, targetConfigPath)
                Catch ex As IOException When File.Exists(targetConfigPath)
                    ' A concurrent startup restored the config after the existence check.
                End Try
            Finally
                ' Removes the temporary file whenever the move did not consume it, including when
                ' another startup created the config first.
                If File.Exists(stagingPath) Then
                    File.Delete(stagingPath)
                End If
            End Try
        End Using

        Return True
    End Function
End Class

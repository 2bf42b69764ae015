Imports System.IO
Imports System.Net
Imports System.Data.SqlClient
Imports Newtonsoft.Json

''' <summary>
''' Self-update of the program from the update server. The server publishes a JSON manifest
''' (BuildUtc, SchemaVersion, InstallerUrl) at the address in AppSettings.ini [AppUpdate]
''' ManifestUrl; an InstallerUrl relative to the manifest is resolved against it.
''' </summary>
Public Module AppUpdateHelper

    Public Enum AppUpdateState
        UpToDate
        LocalIsNewer
        ServerFirst
        UpdateAvailable
    End Enum

    Public Class AppUpdateManifest
        Public Property BuildUtc As Date
        Public Property SchemaVersion As Integer
        Public Property InstallerUrl As String = ""
    End Class

    Public Class AppUpdateCheck
        Public Property State As AppUpdateState
        Public Property Manifest As AppUpdateManifest
        Public Property DatabaseVersion As Integer
        Public Property IsServerMachine As Boolean
    End Class

    ''' <summary>The build time of this copy: the UTC write time of its executable, to the second.</summary>
    Public Function GetBuildUtc(executablePath As String) As Date
        Dim written As Date = File.GetLastWriteTimeUtc(executablePath)
        Return New Date(written.Ticks - written.Ticks Mod TimeSpan.TicksPerSecond, DateTimeKind.Utc)
    End Function

    ''' <summary>
    ''' Reads the manifest and compares it with this copy and the database. A newer build whose
    ''' schema is ahead of the database waits for the server machine (ServerFirst) unless this is
    ''' the server machine, which migrates the database when the new build first opens.
    ''' </summary>
    Public Function CheckForUpdate(connectionString As String) As AppUpdateCheck
        Dim manifestUrl As String = AppRuntimeSettings.GetSettingValue("AppUpdate", "ManifestUrl", "").Trim()
        If manifestUrl = "" Then Throw New InvalidOperationException("عنوان سيرفر التحديث غير مضبوط ([AppUpdate] ManifestUrl في AppSettings.ini).")

        Dim manifestUri As New Uri(manifestUrl)
        Dim manifest As AppUpdateManifest
        Using client As New WebClient With {.Encoding = Text.Encoding.UTF8}
            manifest = JsonConvert.DeserializeObject(Of AppUpdateManifest)(client.DownloadString(manifestUri))
        End Using
        If manifest Is Nothing OrElse String.IsNullOrWhiteSpace(manifest.InstallerUrl) Then Throw New InvalidDataException("ملف التحديث على السيرفر ناقص.")
        manifest.BuildUtc = DateTime.SpecifyKind(manifest.BuildUtc.ToUniversalTime(), DateTimeKind.Utc)
        manifest.InstallerUrl = New Uri(manifestUri, manifest.InstallerUrl).AbsoluteUri

        Dim result As New AppUpdateCheck With {
            .Manifest = manifest,
            .DatabaseVersion = DatabaseUpgradeHelper.GetDatabaseSchemaVersion(connectionString),
            .IsServerMachine = IsLocalDataSource(connectionString)
        }
        Dim localBuild As Date = GetBuildUtc(Application.ExecutablePath)
        If manifest.BuildUtc = localBuild Then
            result.State = AppUpdateState.UpToDate
        ElseIf manifest.BuildUtc < localBuild Then
            result.State = AppUpdateState.LocalIsNewer
        ElseIf manifest.SchemaVersion > result.DatabaseVersion AndAlso Not result.IsServerMachine Then
            result.State = AppUpdateState.ServerFirst
        Else
            result.State = AppUpdateState.UpdateAvailable
        End If
        Return result
    End Function

    ''' <summary>Downloads the installer into the temp folder and returns its path.</summary>
    Public Function DownloadUpdate(manifest As AppUpdateManifest) As String
        Dim installerUri As New Uri(manifest.InstallerUrl)
        Dim folder As String = Path.Combine(Path.GetTempPath(), "TorreVelUpdate")
        Directory.CreateDirectory(folder)
        Dim installerPath As String = Path.Combine(folder, Path.GetFileName(installerUri.LocalPath))
        Using client As New WebClient()
            client.DownloadFile(installerUri, installerPath)
        End Using
        Return installerPath
    End Function

    Public Sub StartInstaller(installerPath As String)
        Process.Start(New ProcessStartInfo(installerPath) With {.UseShellExecute = True})
    End Sub

    ''' <summary>True when the database server named by the connection runs on this machine.</summary>
    Private Function IsLocalDataSource(connectionString As String) As Boolean
        Dim server As String = New SqlConnectionStringBuilder(connectionString).DataSource.Trim()
        If server.StartsWith("tcp:", StringComparison.OrdinalIgnoreCase) Then server = server.Substring(4)
        server = server.Split("\"c, ","c)(0).Trim().ToLowerInvariant()
        Return server = "" OrElse server = "." OrElse server = "(local)" OrElse server = "localhost" OrElse
               server = "127.0.0.1" OrElse server = "::1" OrElse server = Environment.MachineName.ToLowerInvariant()
    End Function

End Module

' Stores cloud sync settings per database and provides the checks used around a sync service bound
' to one database. Settings are kept as JSON, encrypted with Windows DPAPI for the current user,
' in a file named by a SHA-256 hash of the server and database names, so each database on a
' machine gets its own file. ReadConnection takes the connection string from an INI file, and
' DatabaseKey derived from that string names both the settings file and the Windows service.
' RequireLocalSqlServer refuses LocalDB and any machine that is not the physical SQL host.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json

Namespace OfflineWebLink
Public Class ErpCloudSettings
    Public Property BaseUrl As String = "https://erp.pharmacy-cloud.example"
    Public Property Token As String = ""
    Public Property Enabled As Boolean
    Public Property IntervalMinutes As Integer = 5
    ''' <summary>
    ''' Evaluated when an instance is created, so new settings default to three months before that
    ''' day; loading a file overwrites it when the JSON contains the value.
    ''' </summary>
    Public Property HistoryFrom As Date = Date.Today.AddMonths(-3)
    Public Property SourceIdentity As String = ""
    Public Property PharmacyName As String = ""
    Public Property BranchName As String = ""

    ''' <summary>
    ''' Both parts are lowercased, so the same server and database written in different case map to
    ''' the same file and service name.
    ''' </summary>
    Public Shared Function DatabaseKey(connectionString As String) As String
        Dim builder As New SqlConnectionStringBuilder(connectionString)
        Return Hash(builder.DataSource.ToLowerInvariant() & "|" & builder.InitialCatalog.ToLowerInvariant())
    End Function

    ''' <summary>
    ''' Lowercase hex of the SHA-256 of the UTF-8 text, always 64 characters long.
    ''' </summary>
    Public Shared Function Hash(value As String) As String
        Using sha As SHA256 = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(value))).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

    Public Shared Function SettingsPath(connectionString As String) As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Fenvizo", "ErpCloud", DatabaseKey(connectionString) & ".dat")
    End Function

    ''' <summary>
    ''' A missing file yields default settings. A file written by another Windows user, or a damaged
    ''' file, makes Unprotect throw, because the data is bound to the CurrentUser scope with no
    ''' extra entropy.
    ''' </summary>
    Public Shared Function Load(connectionString As String) As ErpCloudSettings
        Dim settingsFile = SettingsPath(connectionString)
        If Not File.Exists(settingsFile) Then Return New ErpCloudSettings()

        Dim encrypted = File.ReadAllBytes(settingsFile)
        Dim raw = ProtectedData.Unprotect(encrypted, Nothing, DataProtectionScope.CurrentUser)
        Return JsonConvert.DeserializeObject(Of ErpCloudSettings)(Encoding.UTF8.GetString(raw))
    End Function

    ''' <summary>
    ''' Intervals outside 2 to 1440 minutes are rejected before anything is written.
    ''' </summary>
    Public Sub Save(connectionString As String)
        If IntervalMinutes < 2 OrElse IntervalMinutes > 1440 Then
            Throw New InvalidOperationException("فترة المزامنة من دقيقتين إلى يوم.")
        End If

        Dim settingsFile = SettingsPath(connectionString)
        Directory.CreateDirectory(Path.GetDirectoryName(settingsFile))
        Dim raw = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(Me))
        Dim encrypted = ProtectedData.Protect(raw, Nothing, DataProtectionScope.CurrentUser)
        ' The full encrypted content goes to a side file that is flushed to disk first, so the
        ' settings file ends up as either the old or the new version, never half-written.
        Dim tempPath = settingsFile & ".new"

        Using stream As New FileStream(tempPath, FileMode.Create, FileAccess.Write, FileShare.None)
            stream.Write(encrypted, 0, encrypted.Length)
            stream.Flush(True)
        End Using

        If File.Exists(settingsFile) Then
            ' File.Replace swaps the side file in over an existing file; File.Move is used the
            ' first time because Replace needs the destination to exist.
            File.Replace(tempPath, settingsFile, Nothing)
        Else
            File.Move(tempPath, settingsFile)
        End If
    End Sub
End Class

Public Module ErpCloudServiceSupport
    ''' <summary>
    ''' Blank names never match; the comparison with this machine's name is case-insensitive.
    ''' </summary>
    Public Function IsThisSqlHost(sqlMachine As String) As Boolean
        Return Not String.IsNullOrWhiteSpace(sqlMachine) AndAlso String.Equals(sqlMachine.Trim(), Environment.MachineName, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Sub RequireLocalSqlServer(connectionString As String)
        Dim builder As New SqlConnectionStringBuilder(connectionString)
        If builder.DataSource.IndexOf("(localdb)", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Throw New InvalidOperationException("خدمة المزامنة تحتاج SQL Server أو SQL Express على جهاز السيرفر، ولا تدعم LocalDB.")
        End If

        ' Short 8-second connect and query timeouts make an unreachable server fail quickly.
        builder.ConnectTimeout = 8
        Using cn As New SqlConnection(builder.ConnectionString)
            cn.Open()
            ' The physical NetBIOS name identifies the machine that actually runs the instance, so
            ' a connection made through an alias or IP address still yields a name comparable with
            ' Environment.MachineName.
            Using cmd As New SqlCommand("SELECT CONVERT(nvarchar(128), SERVERPROPERTY('ComputerNamePhysicalNetBIOS'))", cn)
                cmd.CommandTimeout = 8
                Dim sqlMachine = Convert.ToString(cmd.ExecuteScalar())
                If Not IsThisSqlHost(sqlMachine) Then
                    Throw New InvalidOperationException("هذا جهاز فرعي؛ تثبيت وتشغيل خدمة المزامنة مسموح فقط على الجهاز الذي يستضيف SQL الخاص بقاعدة الفرع.")
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Takes the first 16 hex characters of DatabaseKey, so each database gets its own service
    ''' name.
    ''' </summary>
    Public Function ServiceName(connectionString As String) As String
        Return "FenvizoErpSync_" & ErpCloudSettings.DatabaseKey(connectionString).Substring(0, 16)
    End Function

    Public Function IsInstalled(connectionString As String) As Boolean
        ' Checks for the service's registry key under HKLM; if the key is present, the service
        ' counts as installed whatever its running state.
        Using key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & ServiceName(connectionString))
            Return key IsNot Nothing
        End Using
    End Function

    ''' <summary>
    ''' Minimal INI reader: it skips blank lines and lines starting with ; or #, tracks the current
    ''' [section], and takes the value after the first = of ConnectionString inside [Database]. If
    ''' the key appears more than once, the last one wins, and any = signs inside the value are
    ''' kept.
    ''' </summary>
    Public Function ReadConnection(iniPath As String) As String
        Dim section As String = ""
        Dim connection As String = Nothing

        For Each line As String In File.ReadAllLines(iniPath)
            Dim trimmed = line.Trim()
            If trimmed.StartsWith(";") OrElse trimmed.StartsWith("#") OrElse trimmed = "" Then Continue For

            If trimmed.StartsWith("[") AndAlso trimmed.EndsWith("]") Then
                section = trimmed.Substring(1, trimmed.Length - 2).Trim()
                Continue For
            End If

            Dim eq = trimmed.IndexOf("="c)
            If section.Equals("Database", StringComparison.OrdinalIgnoreCase) AndAlso eq > 0 AndAlso trimmed.Substring(0, eq).Trim().Equals("ConnectionString", StringComparison.OrdinalIgnoreCase) Then
                connection = trimmed.Substring(eq + 1).Trim()
            End If
        Next

        If String.IsNullOrWhiteSpace(connection) Then
            Throw New InvalidOperationException("لم يوجد Database / ConnectionString في AppSettings.ini.")
        End If

        ' Strips a doubled leading key, so "Data Source=Data Source=PC1;..." becomes "Data
        ' Source=PC1;...".
        For Each prefix In {"Data Source=", "Server="}
            If connection.StartsWith(prefix & prefix, StringComparison.OrdinalIgnoreCase) Then
                connection = connection.Substring(prefix.Length)
            End If
        Next

        ' The result is rebuilt by SqlConnectionStringBuilder and must name both a server and a
        ' database.
        Dim builder As New SqlConnectionStringBuilder(SqlAppLogin.WithAppLogin(connection))
        If builder.DataSource = "" OrElse builder.InitialCatalog = "" Then
            Throw New InvalidOperationException("حدد السيرفر وقاعدة البيانات في AppSettings.ini.")
        End If
        Return builder.ConnectionString
    End Function
End Module
End Namespace

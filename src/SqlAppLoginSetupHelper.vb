Imports System.Data.SqlClient

''' <summary>
''' Creates the shared SQL login on the server and moves the saved connection onto it.
''' </summary>
Public Module SqlAppLoginSetupHelper

    ' باسورد sa اللي بيتحط لما includeSa = True، بيتقري من [Database] SaPassword في AppSettings.ini.
    ' لو فاضي، sa بيفضل زي ما هو.
    Public ReadOnly Property SaDefaultPassword As String
        Get
            Return AppRuntimeSettings.GetSettingValue("Database", "SaPassword", "")
        End Get
    End Property

    ' بيحوّل connection string إلى تسجيل دخول SQL الموحّد (login/password) بدل دخول الويندوز.
    Public Function ToAppLoginConnection(ByVal connectionString As String) As String
        ' Only the credentials change. Server, database and other keys are kept from the
        ' normalised string.
        Dim builder As New SqlConnectionStringBuilder(AppRuntimeSettings.NormalizeConnectionStringSetting(connectionString))
        builder.IntegratedSecurity = False
        builder.UserID = "dorlezo"
        builder.Password = "<app-login-password>"
        Return builder.ConnectionString
    End Function

    ' بيعمل تسجيل دخول SQL موحّد "dorlezo" (sysadmin) على السيرفر وبيفعّله،
    ' ولو includeSa = True بيفعّل دخول SQL لو السيرفر على دخول ويندوز بس، وبيظبط sa كمان لو SaPassword متحدد.
    Public Function EnsureAppSqlLogins(ByVal workingConnection As String, ByVal includeSa As Boolean,
                                       ByRef message As String) As Boolean
        message = ""
        Dim result As Boolean

        ' Logins are server-level, so this connects to master. The timeout is raised to at least
        ' 10 seconds.
        Dim builder As New SqlConnectionStringBuilder(AppRuntimeSettings.NormalizeConnectionStringSetting(Sales_and_Inventory_System.OfflineWebLink.SqlAppLogin.WithAppLogin(workingConnection))) With {.InitialCatalog = "master"}
        If builder.ConnectTimeout < 10 Then builder.ConnectTimeout = 10

        Dim sqlAuthEnabled As Boolean
        Dim instanceName As String = ""
        Dim serverIsThisPc As Boolean
        Using conn As New SqlConnection(builder.ConnectionString)
            conn.Open()

            ' ===== تشخيص =====
            Using diagCmd As New SqlCommand("SELECT IS_SRVROLEMEMBER('sysadmin'), CONVERT(int, SERVERPROPERTY('IsIntegratedSecurityOnly')), @@SERVICENAME, CONVERT(nvarchar(128), SERVERPROPERTY('ComputerNamePhysicalNetBIOS'))", conn)
                Using r = diagCmd.ExecuteReader()
                    r.Read()
                    ' Without sysadmin no login can be created. The caller gets whether this
                    ' master connection itself opens, and the message is set either way.
                    If r.IsDBNull(0) OrElse r.GetInt32(0) <> 1 Then
                        message = "المستخدم الحالي في SQL مش مدير (sysadmin)، فمقدرتش أعمل مستخدم البرنامج."
                        Return CanLogIn(builder.ConnectionString)
                    End If
                    ' A Windows-only server reports 1. NULL is treated as SQL login being
                    ' available.
                    sqlAuthEnabled = r.IsDBNull(1) OrElse r.GetInt32(1) <> 1
                    instanceName = If(r.IsDBNull(2), "", r.GetString(2))
                    ' True only when the server's physical name equals this machine, meaning SQL
                    ' runs locally and its service can be restarted from here.
                    serverIsThisPc = Not r.IsDBNull(3) AndAlso String.Equals(r.GetString(3), Environment.MachineName, StringComparison.OrdinalIgnoreCase)
                End Using
            End Using
            ' ============================================

            ' Read once, so the check below and the parameter see the same value.
            Dim saPassword As String = SaDefaultPassword
            Dim sql As String = "
IF NOT EXISTS (SELECT 1 FROM sys.server_principals WHERE name = @Login)
    EXEC (N'CREATE LOGIN [' + @Login + N'] WITH PASSWORD = N''' + @Pwd + N''', CHECK_POLICY = OFF, CHECK_EXPIRATION = OFF, DEFAULT_DATABASE = [master]');
ELSE
BEGIN
    EXEC (N'ALTER LOGIN [' + @Login + N'] WITH CHECK_POLICY = OFF, CHECK_EXPIRATION = OFF');
    EXEC (N'ALTER LOGIN [' + @Login + N'] WITH PASSWORD = N''' + @Pwd + N'''');
    EXEC (N'ALTER LOGIN [' + @Login + N'] ENABLE');
END;
IF IS_SRVROLEMEMBER('sysadmin', @Login) <> 1
    EXEC (N'ALTER SERVER ROLE [sysadmin] ADD MEMBER [' + @Login + N']');"

            If includeSa AndAlso saPassword <> "" Then
                sql += "
ALTER LOGIN [sa] WITH CHECK_POLICY = OFF, CHECK_EXPIRATION = OFF;
EXEC (N'ALTER LOGIN [sa] WITH PASSWORD = N''' + @SaPwd + N'''');
ALTER LOGIN [sa] ENABLE;"
            End If
            ' LoginMode 2 is mixed mode. The registry write takes effect only after the SQL
            ' service restarts.
            If includeSa AndAlso Not sqlAuthEnabled Then
                sql += "
EXEC master.dbo.xp_instance_regwrite N'HKEY_LOCAL_MACHINE', N'Software\Microsoft\MSSQLServer\MSSQLServer', N'LoginMode', REG_DWORD, 2;"
            End If
            ' CREATE/ALTER LOGIN cannot take variables, so the parameters are concatenated into
            ' EXEC strings. That is why the passwords have their quotes doubled.
            Using updateCmd As New SqlCommand(sql, conn)
                updateCmd.Parameters.AddWithValue("@Login", "dorlezo")
                ' Escape ' الفردي عشان الباسورد جوه الـ dynamic SQL ما يكسّرش الأمر.
                updateCmd.Parameters.AddWithValue("@Pwd", "<app-login-password>".Replace("'", "''"))
                ' Same quote doubling as the app password, for the sa statement.
                updateCmd.Parameters.AddWithValue("@SaPwd", saPassword.Replace("'", "''"))
                updateCmd.ExecuteNonQuery()
            End Using
        End Using

        Dim newAppConn As String = ToAppLoginConnection(builder.ConnectionString)

        ' With SQL login already on, no restart is needed; just test the new login.
        If sqlAuthEnabled Then
            result = CanLogIn(newAppConn)
        ElseIf Not includeSa Then
            message = "سيرفر SQL شغال بدخول ويندوز بس، فالبرنامج هيفضل على دخول ويندوز."
            result = False
        Else
            If Not serverIsThisPc Then
                message = "اتفعّل دخول SQL، لكن لازم تعمل ريستارت لخدمة SQL على جهاز السيرفر عشان يشتغل. لحد كده البرنامج على دخول ويندوز."
                result = False
            Else
                ' ===== ريستارت خدمة SQL عشان تفعيل LoginMode يشتغل فعلياً =====
                Dim serviceName As String = If(String.Equals(instanceName, "MSSQLSERVER", StringComparison.OrdinalIgnoreCase) OrElse instanceName = "", "MSSQLSERVER", "MSSQL$" & instanceName)
                ' The default instance's service is MSSQLSERVER, and a named instance's service is
                ' MSSQL$name.
                Try
                    ' Pooled connections would still point at the stopped service.
                    SqlConnection.ClearAllPools()
                    ' net stop /y also stops dependent services such as the agent; those that were
                    ' running are started again after the engine.
                    Dim restartLines As New List(Of String) From {"@echo off"}
                    restartLines.AddRange(SqlNetworkSetupHelper.ServiceRestartCommands(serviceName))
                    SqlNetworkSetupHelper.RunElevated(restartLines)
                Catch ex As Exception
                    message = "اتفعّل دخول SQL، لكن ريستارت الخدمة متعملش (" & ex.Message & "). اعمل ريستارت للجهاز أو لخدمة SQL. لحد كده البرنامج على دخول ويندوز."
                    Return False
                End Try

                ' ===== انتظر يقوم SQL من الريستارت ونحاول ندخل بمستخدم البرنامج =====
                For i As Integer = 1 To 30
                    ' Up to 30 tries 2 seconds apart, each with a 5 second connect timeout, gives
                    ' the service about one to three minutes to come back.
                    If CanLogIn(newAppConn) Then Return True
                    System.Threading.Thread.Sleep(2000)
                Next
                message = "اتفعّل دخول SQL واتعمل ريستارت، لكن مستخدم البرنامج لسه مش بيدخل. جرّب ريستارت للجهاز."
                result = False
            End If
        End If
        Return result
    End Function

    ' لو البرنامج لسه بيستخدم دخول الويندوز، بيحوّله لتسجيل "dorlezo" ويحفظه في الإعدادات،
    ' ولو ده ما نفعش بيفضل على دخول ويندوز.
    Public Sub MigrateConnectionToAppLogin()
        If ChangeWarehouseHelper.IsSwitchedLocation Then Return ' متطبّق على مخزن آخر مؤقت
        Dim activeConnection As String = AppRuntimeSettings.GetConnectionStringSetting()
        If String.IsNullOrWhiteSpace(activeConnection) Then Return
        ' Already on the app login, so there is nothing to migrate.
        If Sales_and_Inventory_System.OfflineWebLink.SqlAppLogin.UsesAppLogin(activeConnection) Then Return
        Try
            Dim newAppConn As String = ToAppLoginConnection(activeConnection)
            If Not CanLogIn(newAppConn) Then
                ' المستخدم لسه مش موجود: نعمله من غير ما نلمس sa.
                Dim msg As String = ""
                ' sa is not touched here. If creation fails, the setting stays on Windows login.
                If Not EnsureAppSqlLogins(activeConnection, False, msg) Then Return
            End If
            ' The setting is saved only after the new login actually opens. Any exception leaves
            ' it unchanged.
            If CanLogIn(newAppConn) Then AppRuntimeSettings.SaveActiveDatabaseConnection(newAppConn)
        Catch
            ' ما بنوقفش تشغيل البرنامج — يفضل على دخول ويندوز.
        End Try
    End Sub

    Private Function CanLogIn(ByVal connectionString As String) As Boolean
        Try
            ' Pooling is off so every check opens a real connection and a pooled one cannot report
            ' success.
            Dim builder As New SqlConnectionStringBuilder(connectionString) With {.ConnectTimeout = 5, .Pooling = False}
            Using conn As New SqlConnection(builder.ConnectionString)
                conn.Open()
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function

End Module

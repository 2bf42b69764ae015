' Discovers SQL Server instances from the 64-bit registry view, reports their TCP settings and
' service state, and turns chosen network options into a batch script that runs once with
' administrator rights. GetInstalledInstances fills SqlInstanceInfo objects. FindPortConflict
' checks those objects against a wanted port, and BuildCommands combines them with
' SqlNetworkOptions into cmd lines. RunElevated writes the lines to a temp .cmd file, runs it
' elevated and returns its captured output. The registry reads and the generated reg add lines
' both target the 64-bit view, so what is read and what is written are the same keys.
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.ServiceProcess
Imports Microsoft.Win32

Public Module SqlNetworkSetupHelper

    Private Const SqlRoot As String = "SOFTWARE\Microsoft\Microsoft SQL Server"

    ''' <summary>
    ''' البرنامج لو شغال 32-bit بيقرا/بيكتب في الريجيستري، والقيم
    ''' بتاعة TCP مبتظهرش — لازم نفتح الـ 64-bit hive صراحة.
    ''' </summary>
    Private Function OpenHklm64() As RegistryKey
        ' Registry64 is requested only on a 64-bit OS; a 32-bit OS has a single view, which
        ' Default opens.
        Dim view = If(Environment.Is64BitOperatingSystem, RegistryView.Registry64,
                                                          RegistryView.Default)
        Return RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view)
    End Function

    ''' <summary>
    ''' Holds one instance's registry data and service state. The strings default to empty so
    ''' FindPortConflict can split them without null checks.
    ''' </summary>
    Public Class SqlInstanceInfo
        Public Property InstanceName As String = ""
        Public Property InstanceId As String = ""
        Public Property TcpEnabled As Boolean
        ''' <summary>
        ''' Copied as text from IPAll. It may hold a comma-separated list, which FindPortConflict
        ''' splits.
        ''' </summary>
        Public Property TcpPort As String = ""
        Public Property DynamicPorts As String = ""
        Public Property ServiceStatus As String = ""

        Public ReadOnly Property ServiceName As String
            Get
                ' The default instance runs as service MSSQLSERVER, while a named instance such as
                ' SQLEXPRESS runs as MSSQL$SQLEXPRESS. The check ignores case, but the result
                ' keeps the stored name.
                Return If(String.Equals(InstanceName, "MSSQLSERVER", StringComparison.OrdinalIgnoreCase),
                          "MSSQLSERVER", "MSSQL$" & InstanceName)
            End Get
        End Property

        Public ReadOnly Property TcpKey As String
            Get
                ' The path carries the HKLM prefix that reg.exe expects in BuildCommands. It must
                ' stay in step with the path GetInstalledInstances opens.
                Return "HKLM\SOFTWARE\Microsoft\Microsoft SQL Server\" & InstanceId &
                       "\MSSQLServer\SuperSocketNetLib\Tcp"
            End Get
        End Property
    End Class

    Public Class SqlNetworkOptions
        ''' <summary>
        ''' Port is the static TCP port that BuildCommands writes to IPAll and opens in the
        ''' firewall.
        ''' </summary>
        Public Property Port As Integer = 1435
        Public Property OpenFirewall As Boolean = True
        Public Property EnableBrowser As Boolean = True
        Public Property RestartService As Boolean = True
    End Class

    ''' <summary>بيرجع الإنستانسز المسجلة في الريجيستري (دايناميك).</summary>
    Public Function GetInstalledInstances() As List(Of SqlInstanceInfo)
        Dim result As New List(Of SqlInstanceInfo)

        Using hklm As RegistryKey = OpenHklm64()
            ' Each value under this key maps an instance name (the value name) to its instance id
            ' (the value data), which names the instance's own subtree. A missing key means there
            ' are no instances and gives an empty list.
            Using names As RegistryKey = hklm.OpenSubKey(SqlRoot & "\Instance Names\SQL")
                If names Is Nothing Then Return result

                For Each valueName As String In names.GetValueNames()
                    Dim info As New SqlInstanceInfo With {
                        .InstanceName = valueName,
                        .InstanceId = Convert.ToString(names.GetValue(valueName))
                    }

                    Using tcp As RegistryKey = hklm.OpenSubKey(SqlRoot & "\" & info.InstanceId &
                                                               "\MSSQLServer\SuperSocketNetLib\Tcp")
                        If tcp IsNot Nothing Then
                            ' A missing Enabled value becomes 0, so TcpEnabled stays False; only
                            ' exactly 1 counts as enabled.
                            info.TcpEnabled = Convert.ToInt32(If(tcp.GetValue("Enabled"), 0)) = 1
                            Using ipAll As RegistryKey = tcp.OpenSubKey("IPAll")
                                If ipAll IsNot Nothing Then
                                    ' Missing values become empty strings, and trimming keeps
                                    ' later comparisons with the port text exact.
                                    info.TcpPort = Convert.ToString(If(ipAll.GetValue("TcpPort"), "")).Trim()
                                    info.DynamicPorts = Convert.ToString(If(ipAll.GetValue("TcpDynamicPorts"), "")).Trim()
                                End If
                            End Using
                        End If
                    End Using

                    ' The service is queried for every instance, including those without a Tcp
                    ' key.
                    info.ServiceStatus = GetServiceStatusText(info.ServiceName)
                    result.Add(info)
                Next
            End Using
        End Using

        Return result
    End Function

    Public Function GetServiceStatusText(serviceName As String) As String
        Try
            Using sc As New ServiceController(serviceName)
                ' Reading Status for a service that doesn't exist throws, and the Catch turns that
                ' into the not-found text. States other than running and stopped come back as the
                ' enum name, e.g. StartPending.
                Select Case sc.Status
                    Case ServiceControllerStatus.Running : Return "شغالة"
                    Case ServiceControllerStatus.Stopped : Return "واقفة"
                    Case Else : Return sc.Status.ToString()
                End Select
            End Using
        Catch
            Return "مش موجودة"
        End Try
    End Function

    ''' <summary>
    ''' بيشوف هل البورت اللي المستخدم عايزه متسجل TcpPort/ديناميك لإنستانس تاني.
    ''' </summary>
    Public Function FindPortConflict(instances As IEnumerable(Of SqlInstanceInfo),
                                     target As SqlInstanceInfo,
                                     port As Integer) As SqlInstanceInfo
        Dim portText = port.ToString()

        Return instances.FirstOrDefault(
            Function(inst)
                ' The target itself, matched by instance id ignoring case, never counts as a
                ' conflict.
                If String.Equals(inst.InstanceId, target.InstanceId, StringComparison.OrdinalIgnoreCase) Then Return False

                ' For port 1435, an entry of "1433, 1435" matches on its trimmed second item,
                ' while an empty string splits into one empty item that never matches. The first
                ' other instance found is returned, or Nothing.
                Return inst.TcpPort.Split(","c).Any(Function(x) x.Trim() = portText) OrElse
                       inst.DynamicPorts.Split(","c).Any(Function(x) x.Trim() = portText)
            End Function)
    End Function

    ''' <summary>بيبني سكريبت أوامر شبكة لإنستانس معين (مش بينفذ).</summary>
    Public Function BuildCommands(instance As SqlInstanceInfo, options As SqlNetworkOptions) As List(Of String)
        Dim port = options.Port.ToString()
        ' /reg:64 makes reg.exe write the 64-bit view, the same keys OpenHklm64 reads.
        ' TcpDynamicPorts is set to an empty string so the instance is left with only the static
        ' port written just before.
        Dim lines As New List(Of String) From {
            "@echo off",
            "chcp 65001 >nul",
            "echo === TCP/IP + port " & port & " : " & instance.InstanceName & " (" & instance.InstanceId & ") ===",
            "reg add """ & instance.TcpKey & """ /v Enabled /t REG_DWORD /d 1 /f /reg:64",
            "reg add """ & instance.TcpKey & "\IPAll"" /v TcpPort /t REG_SZ /d " & port & " /f /reg:64",
            "reg add """ & instance.TcpKey & "\IPAll"" /v TcpDynamicPorts /t REG_SZ /d """" /f /reg:64"
        }

        If options.OpenFirewall Then
            lines.Add("echo === Firewall ===")
            ' Deleting the rule by name first keeps reruns from adding duplicate rules. Its output
            ' is discarded because the delete fails when no such rule exists yet.
            lines.Add("netsh advfirewall firewall delete rule name=""TorreVel SQL " & port & """ >nul 2>&1")
            lines.Add("netsh advfirewall firewall add rule name=""TorreVel SQL " & port & """ dir=in action=allow protocol=TCP localport=" & port)

            ' The UDP 1434 rule for the Browser is added only when both OpenFirewall and
            ' EnableBrowser are set.
            If options.EnableBrowser Then
                lines.Add("netsh advfirewall firewall delete rule name=""TorreVel SQL Browser"" >nul 2>&1")
                lines.Add("netsh advfirewall firewall add rule name=""TorreVel SQL Browser"" dir=in action=allow protocol=UDP localport=1434")
            End If
        End If

        If options.EnableBrowser Then
            lines.Add("echo === SQL Browser ===")
            ' sc needs the space after start= to parse the value.
            lines.Add("sc config SQLBrowser start= auto")
            lines.Add("net start SQLBrowser")
        End If

        If options.RestartService Then
            lines.Add("echo === Restart " & instance.ServiceName & " ===")
            ' Dependents are looked up while the script is being built, so the list reflects
            ' services that were running before the script stops anything.
            lines.AddRange(ServiceRestartCommands(instance.ServiceName))
        End If

        lines.Add("echo === DONE ===")
        Return lines
    End Function

    ''' <summary>
    ''' The commands that restart a service: /y also stops its dependent services without
    ''' prompting, and those that were running are started again after it.
    ''' </summary>
    Public Function ServiceRestartCommands(serviceName As String) As List(Of String)
        ' The restart order is: stop the service along with its dependents, start the service,
        ' then start each dependent that was running when the list was built.
        Dim lines As New List(Of String) From {"net stop """ & serviceName & """ /y", "net start """ & serviceName & """"}
        For Each dep In GetRunningDependents(serviceName)
            lines.Add("net start """ & dep & """")
        Next
        Return lines
    End Function

    ''' <summary>
    ''' Any failure, such as a missing service, is swallowed and gives an empty list, so the stop
    ''' and start pair is still produced.
    ''' </summary>
    Private Function GetRunningDependents(serviceName As String) As List(Of String)
        Dim result As New List(Of String)
        Try
            Using sc As New ServiceController(serviceName)
                For Each dep As ServiceController In sc.DependentServices
                    If dep.Status = ServiceControllerStatus.Running Then result.Add(dep.ServiceName)
                    ' Each controller returned by DependentServices is disposed here because the
                    ' loop owns it.
                    dep.Dispose()
                Next
            End Using
        Catch

        End Try
        Return result
    End Function

    ''' <summary>بيكتب السكريبت في ملف ويشغله بصلاحية الأدمن (UAC).</summary>
    Public Function RunElevated(lines As List(Of String)) As String
        ' CreateDirectory does nothing if the folder already exists.
        Dim dir = Path.Combine(Path.GetTempPath(), "TorreVelSqlSetup")
        Directory.CreateDirectory(dir)

        ' The same stamp pairs each script with its log.
        Dim stamp = DateTime.Now.ToString("yyyyMMddHHmmss")
        Dim scriptPath = Path.Combine(dir, "sql-network-" & stamp & ".cmd")
        Dim logPath = Path.Combine(dir, "sql-network-" & stamp & ".log")

        ' UTF8Encoding(False) writes no byte order mark, which cmd would otherwise read as part of
        ' the first line.
        File.WriteAllText(scriptPath, String.Join(vbCrLf, lines) & vbCrLf, New System.Text.UTF8Encoding(False))

        ' cmd /c strips the extra outer quotes, leaving the quoted script path with stdout and
        ' stderr redirected into the log. The runas verb works only with UseShellExecute, which
        ' brings up the elevation prompt.
        Dim psi As New ProcessStartInfo("cmd.exe", "/c """"" & scriptPath & """ > """ & logPath & """ 2>&1""") With {
            .Verb = "runas",
            .UseShellExecute = True,
            .WindowStyle = ProcessWindowStyle.Hidden
        }

        Try
            Using p = Process.Start(psi)
                ' Waits at most 120000 ms (two minutes) before the log is read.
                p.WaitForExit(120000)
            End Using
        Catch ex As Win32Exception When ex.NativeErrorCode = 1223
            ' Declining the elevation prompt surfaces as this Win32 error and is reported as a
            ' cancellation; other start errors propagate unchanged.
            Throw New OperationCanceledException("اترفضت صلاحية المدير، فما اتعملش أي تعديل.")
        End Try

        ' The log file is kept and only the script is removed; a failed delete is ignored.
        Dim log = If(File.Exists(logPath), File.ReadAllText(logPath), "(مفيش ناتج)")

        Try
            File.Delete(scriptPath)
        Catch

        End Try

        Return log
    End Function

    ''' <summary>بيرجع كل عناوين الـ IPv4 المحلية اللي الجهاز متوصل بيها الآن.</summary>
    Public Function GetLocalIPv4Addresses() As List(Of String)
        Dim result As New List(Of String)

        Try
            For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                ' Only interfaces that are up and not loopback are considered.
                If nic.OperationalStatus <> OperationalStatus.Up Then Continue For
                If nic.NetworkInterfaceType = NetworkInterfaceType.Loopback Then Continue For

                For Each info As UnicastIPAddressInformation In nic.GetIPProperties().UnicastAddresses
                    If info.Address.AddressFamily <> Sockets.AddressFamily.InterNetwork Then Continue For
                    If IPAddress.IsLoopback(info.Address) Then Continue For

                    Dim ip = info.Address.ToString()
                    ' 169.254.x.x link-local addresses are skipped, as are addresses already taken
                    ' from another interface.
                    If ip.StartsWith("169.254.") Then Continue For
                    If result.Contains(ip) Then Continue For

                    result.Add(ip)
                Next
            Next
        Catch

        End Try

        ' OrderBy is stable, so private LAN addresses come first and each group keeps its
        ' discovery order. An enumeration failure returns whatever was collected so far.
        Return result.OrderBy(Function(ip) If(IsPrivateLan(ip), 0, 1)).ToList()
    End Function

    Private Function IsPrivateLan(ip As String) As Boolean
        If ip.StartsWith("192.168.") OrElse ip.StartsWith("10.") Then Return True

        Dim parts = ip.Split("."c)
        Dim second As Integer
        Return parts.Length = 4 AndAlso parts(0) = "172" AndAlso Integer.TryParse(parts(1), second) AndAlso
               second >= 16 AndAlso second <= 31
    End Function

End Module

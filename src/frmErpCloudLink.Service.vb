Imports System.ServiceProcess

' The Windows service of the cloud link: the sync host beside the program (FenvizoErpSync.exe),
' registered per database under ErpCloudServiceSupport.ServiceName and given the path of
' AppSettings.ini, whose connection it reads with ErpCloudServiceSupport.ReadConnection.
Partial Class frmErpCloudLink

    ''' <summary>
    ''' Creates the Windows service on first use and reconfigures it afterwards with sc.exe. Both
    ''' paths need a saved branch link: its SourceIdentity is checked, and its BranchName goes into
    ''' the display name.
    ''' </summary>
    Private Async Sub InstallServiceClick(sender As Object, e As EventArgs)
        SetBusy(True)
        Try
            If saved Is Nothing OrElse saved.SourceIdentity = "" Then Throw New InvalidOperationException("احفظ ربط الفرع أولًا.")
            Dim name As String = OfflineWebLink.ErpCloudServiceSupport.ServiceName(dbConnection)
            Dim iniPath As String = IO.Path.Combine(Application.StartupPath, "AppSettings.ini")
            ' Both paths are quoted, so a start-up folder with spaces stays one path each. The
            ' service gets the ini path as its only argument.
            Dim binPath As String = """" & IO.Path.Combine(Application.StartupPath, "FenvizoErpSync.exe") & """ """ & iniPath & """"
            ' Read once before the background work, so the sc.exe verb (config or create) and the
            ' final message always agree.
            Dim installed As Boolean = OfflineWebLink.ErpCloudServiceSupport.IsInstalled(dbConnection)
            Await Task.Run(Sub()
                               ' The ini's connection must point to a local SQL Server. If it does
                               ' not, this throws before sc.exe runs, and the Await rethrows the
                               ' exception into the Catch.
                               OfflineWebLink.ErpCloudServiceSupport.RequireLocalSqlServer(OfflineWebLink.ErpCloudServiceSupport.ReadConnection(iniPath))
                               RunServiceControl(If(installed, "config", "create"), name, "binPath=", binPath, "start=", "auto", "DisplayName=", "Fenvizo ERP Sync " & saved.BranchName)
                           End Sub)
            Await RefreshStatus()
            statusText.AppendText(vbCrLf & If(installed, "تم تحديث خدمة ويندوز.", "تم تثبيت خدمة ويندوز؛ شغّلها من زر تشغيل الخدمة."))
        Catch ex As Exception
            ShowFailure(ex)
        Finally
            SetBusy(False)
        End Try
    End Sub

    ''' <summary>
    ''' Starts or stops the service by name and waits up to 30 seconds for the target state. A start
    ''' or stop the controller refuses, or a wait that times out, throws and is shown through
    ''' ShowFailure.
    ''' </summary>
    Private Async Function ManageService(start As Boolean) As Task
        SetBusy(True)
        Try
            Dim name As String = OfflineWebLink.ErpCloudServiceSupport.ServiceName(dbConnection)
            Await Task.Run(Sub()
                               Using service As New ServiceController(name)
                                   If start Then
                                       service.Start()
                                       service.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(30))
                                   Else
                                       service.Stop()
                                       service.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30))
                                   End If
                               End Using
                           End Sub)
            Await RefreshStatus()
            statusText.AppendText(vbCrLf & If(start, "الخدمة شغالة.", "الخدمة واقفة."))
        Catch ex As Exception
            ShowFailure(ex)
        Finally
            SetBusy(False)
        End Try
    End Function

    ''' <summary>Runs sc.exe with the given verb and arguments; a non-zero exit throws with its output.</summary>
    Private Shared Sub RunServiceControl(verb As String, serviceName As String, ParamArray arguments As String())
        ' Each value is wrapped in quotes, with inner quotes written as \", while keys ending in =
        ' stay bare, since sc.exe takes the value as a separate token after key=. For example,
        ' verb create, name Svc and arguments start=, auto give: create Svc start= "auto".
        Dim info As New ProcessStartInfo("sc.exe", verb & " " & serviceName & " " & String.Join(" ", arguments.Select(Function(a) If(a.EndsWith("="), a, """" & a.Replace("""", "\""") & """")))) With {
            .UseShellExecute = False,
            .CreateNoWindow = True,
            .RedirectStandardOutput = True
        }
        Using process As Process = Process.Start(info)
            ' Output is read to the end before WaitForExit, so a full output pipe cannot block the
            ' child process while this method waits.
            Dim output As String = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            If process.ExitCode <> 0 Then Throw New InvalidOperationException("تعذر " & If(verb = "create", "تثبيت", "تحديث") & " خدمة ويندوز: " & output.Trim())
        End Using
    End Sub

End Class

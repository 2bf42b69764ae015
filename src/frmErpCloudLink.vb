' A dialog that links this program's branch database to a web platform and then runs, checks and
' shows the state of the upload of its data. When the form is shown, the saved settings are loaded
' from the database and placed in the fields. Saving is only allowed after a connection test has
' recorded a signature of the current address and key, and after the branch-only box is checked.
' After saving, the binding is stored and the scheduler is started. Sync, source preview and
' status refresh run their slow work on background tasks, wrapped in SetBusy(True)/SetBusy(False),
' which locks the controls and turns a user close into a hide. When a Windows service is installed
' for the connection, the in-app schedule is forced off with a 10-minute interval, because the
' service does the scheduling.
Imports System.Data.SqlClient
Imports System.Threading
Imports Newtonsoft.Json.Linq

Public Class frmErpCloudLink

    Inherits Form

    Private ReadOnly dbConnection As String
    ''' <summary>
    ''' The last settings loaded or saved; Nothing until LinkFormShown loads them. SyncClick
    ''' requires it to carry a SourceIdentity, and SetBusy reads it to decide whether the start date
    ''' stays editable.
    ''' </summary>
    Private saved As OfflineWebLink.ErpCloudSettings
    ''' <summary>
    ''' JSON returned by the last successful connection test. SaveClick takes source_identity,
    ''' pharmacy_name and branch_name from it rather than from the fields.
    ''' </summary>
    Private verified As JObject
    ''' <summary>
    ''' Hash of the address and key at test time, or empty when there is no valid test. SaveClick
    ''' compares it with the current fields, so editing either one after testing forces a new test.
    ''' </summary>
    Private verifiedSignature As String = ""
    ''' <summary>
    ''' Times a manual sync. The clock tick handler reads it while the sync runs, and SyncClick's
    ''' Finally reads it once more at the end.
    ''' </summary>
    Private ReadOnly elapsed As New Stopwatch()
    ''' <summary>
    ''' True while any button operation runs. The FormClosing handler uses it to hide the window
    ''' instead of closing it.
    ''' </summary>
    Private busy As Boolean
    Private serviceInstallButton As Button
    ''' <summary>
    ''' Set only after the local SQL Server check in LinkFormShown passes. SetBusy(False) uses it so
    ''' that unlocking the form does not re-enable the install button on a machine that failed the
    ''' check.
    ''' </summary>
    Private serviceHostAllowed As Boolean
    ''' <summary>
    ''' Set once the binding table already holds a start date, so the start-date picker stays
    ''' disabled from then on.
    ''' </summary>
    Private historyLocked As Boolean

    Public Sub New(connectionString As String)
        dbConnection = connectionString
        Text = "الربط بالويب — كودنا ERP"
        Size = New Size(850, 760)
        MinimumSize = New Size(720, 650)
        StartPosition = FormStartPosition.CenterParent
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10.0F)

        ' Row 0 holds the heading, rows 1–4 hold the labelled fields and rows 5–12 each hold one
        ' full-width control.
        Dim panel As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .Padding = New Padding(24),
            .ColumnCount = 2,
            .RowCount = 13,
            .AutoScroll = True
        }
        ' Column 0 is a fixed 170-pixel label column; column 1 takes all the remaining width.
        panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 170))
        panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        Dim heading As New Label() With {
            .Text = "متابعة صيدليتك على erp.codnaai.com — TLS2",
            .AutoSize = True,
            .Font = New Font("Tahoma", 15.0F, FontStyle.Bold),
            .Padding = New Padding(0, 0, 0, 16)
        }
        panel.Controls.Add(heading, 0, 0)
        panel.SetColumnSpan(heading, 2)

        AddField(panel, 1, "عنوان المنصة", address)
        AddField(panel, 2, "مفتاح ربط الفرع", token)
        AddField(panel, 3, "رفع المعاملات بدءًا من", history)
        AddField(panel, 4, "الفترة بالدقائق", interval)
        panel.Controls.Add(enabledSync, 1, 5)
        panel.Controls.Add(branchOnly, 0, 6)
        panel.SetColumnSpan(branchOnly, 2)
        panel.Controls.Add(target, 0, 7)
        panel.SetColumnSpan(target, 2)
        panel.Controls.Add(actions, 0, 8)
        panel.SetColumnSpan(actions, 2)
        panel.Controls.Add(syncLabel, 0, 9)
        panel.SetColumnSpan(syncLabel, 2)
        panel.Controls.Add(syncBar, 0, 10)
        panel.SetColumnSpan(syncBar, 2)
        panel.Controls.Add(elapsedLabel, 0, 11)
        panel.SetColumnSpan(elapsedLabel, 2)
        panel.Controls.Add(statusText, 0, 12)
        panel.SetColumnSpan(statusText, 2)
        ' The default styles are cleared, rows 0–11 are set to AutoSize and row 12 to 100 percent,
        ' so only statusText grows when the window is resized.
        panel.RowStyles.Clear()
        For i = 0 To 11
            panel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Next
        panel.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        Controls.Add(panel)

        AddButton("اختبار الاتصال", AddressOf TestClick)
        AddButton("فحص بيانات المصدر", AddressOf PreviewClick)
        AddButton("حفظ الربط", AddressOf SaveClick)
        AddButton("مزامنة الآن", AddressOf SyncClick)
        AddButton("إيقاف التلقائي", AddressOf StopClick)
        AddButton("تحديث الحالة", AddressOf RefreshClick)
        AddButton("تثبيت / تحديث خدمة ويندوز (10 دقائق)", AddressOf InstallServiceClick)
        ' The install button is fetched as the last child of actions, which works only because
        ' AddButton appends and this line runs right after that call. The button stays disabled
        ' until LinkFormShown confirms local SQL.
        serviceInstallButton = CType(actions.Controls(actions.Controls.Count - 1), Button)
        serviceInstallButton.Enabled = False
        AddButton("تشغيل الخدمة",
                  Async Sub(sender, e)
                      Await ManageService(True)
                  End Sub)
        AddButton("إيقاف الخدمة",
                  Async Sub(sender, e)
                      Await ManageService(False)
                  End Sub)
        ' The tick shows the stopwatch with the colons escaped for the TimeSpan custom format. For
        ' example, 75 seconds is shown as 00:01:15.
        AddHandler syncClock.Tick, Sub()
                                      elapsedLabel.Text = "الوقت المستغرق: " & elapsed.Elapsed.ToString("hh\:mm\:ss")
                                  End Sub
        AddHandler FormClosed, Sub()
                                   syncClock.Dispose()
                               End Sub
        AddHandler Shown, AddressOf LinkFormShown
        ' While busy, a user close is cancelled and the form is only hidden. This lets the
        ' background work finish against a form that is not disposed. Closes for other reasons are
        ' let through.
        AddHandler FormClosing, Sub(sender, e)
                                    If busy AndAlso e.CloseReason = CloseReason.UserClosing Then
                                        e.Cancel = True
                                        Hide()
                                    End If
                                End Sub
    End Sub

    ''' <summary>
    ''' Puts the caption label in column 0 and the given control, docked to fill, in column 1 of the
    ''' same row.
    ''' </summary>
    Private Sub AddField(panel As TableLayoutPanel, row As Integer, label As String, field As Control)
        panel.Controls.Add(New Label() With {.Text = label, .AutoSize = True, .Margin = New Padding(3, 10, 3, 10)}, 0, row)
        field.Dock = DockStyle.Fill
        field.Margin = New Padding(3, 6, 3, 10)
        panel.Controls.Add(field, 1, row)
    End Sub

    ''' <summary>
    ''' Buttons are appended to actions in call order, which the lookup of the install button
    ''' depends on.
    ''' </summary>
    Private Sub AddButton(caption As String, handler As EventHandler)
        Dim button As New Button() With {.Text = caption, .AutoSize = True, .Height = 40, .Margin = New Padding(4)}
        AddHandler button.Click, handler
        actions.Controls.Add(button)
    End Sub

    Private Function Draft() As OfflineWebLink.ErpCloudSettings
        Return New OfflineWebLink.ErpCloudSettings() With {
            .BaseUrl = address.Text.Trim().TrimEnd("/"c),
            .Token = token.Text.Trim(),
            .HistoryFrom = history.Value.Date,
            .IntervalMinutes = Convert.ToInt32(interval.Value),
            .Enabled = enabledSync.Checked
        }
    End Function

    ''' <summary>
    ''' Only BaseUrl and Token are hashed, so changing the start date, interval or enabled box after
    ''' a test does not make the test stale.
    ''' </summary>
    Private Function Signature(settings As OfflineWebLink.ErpCloudSettings) As String
        Return OfflineWebLink.ErpCloudSettings.Hash(settings.BaseUrl & "|" & settings.Token)
    End Function

    ''' <summary>
    ''' Single place that locks and unlocks the form. The start date becomes editable again only
    ''' when it was not locked by the binding table, settings were loaded, and no SourceIdentity is
    ''' saved yet, so once a branch is bound its start date cannot change.
    ''' </summary>
    Private Sub SetBusy(value As Boolean)
        If IsDisposed Then Return
        busy = value
        actions.Enabled = Not value
        If serviceInstallButton IsNot Nothing Then serviceInstallButton.Enabled = Not value AndAlso serviceHostAllowed
        address.Enabled = Not value
        token.Enabled = Not value
        history.Enabled = Not value AndAlso Not historyLocked AndAlso saved IsNot Nothing AndAlso saved.SourceIdentity = ""
        ' Scheduling belongs to the Windows service once installed; the in-app
        ' toggle would conflict with it.
        Dim serviceInstalled = OfflineWebLink.ErpCloudServiceSupport.IsInstalled(dbConnection)
        enabledSync.Enabled = Not value AndAlso Not serviceInstalled
        interval.Enabled = Not value AndAlso Not serviceInstalled
        branchOnly.Enabled = Not value
        UseWaitCursor = value
    End Sub

    ''' <summary>
    ''' Reloads the stored settings instead of reading the fields, so unsaved edits are not written;
    ''' only Enabled is changed. An installed Windows service is not affected.
    ''' </summary>
    Private Sub StopClick(sender As Object, e As EventArgs)
        Try
            Dim settings = OfflineWebLink.ErpCloudSettings.Load(dbConnection)
            settings.Enabled = False
            settings.Save(dbConnection)
            saved = settings
            enabledSync.Checked = False
            statusText.Text = "تم إيقاف الدورات التلقائية الجديدة. أي دورة بدأت بالفعل تكمل الدفعة الحالية. قائمة الانتظار محفوظة."
            If OfflineWebLink.ErpCloudServiceSupport.IsInstalled(dbConnection) Then statusText.AppendText(vbCrLf & "خدمة ويندوز مستقلة؛ لإيقافها استخدم زر إيقاف الخدمة.")
        Catch ex As Exception
            ShowFailure(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The IsDisposed guard matters because async callers may reach this after the form was closed.
    ''' </summary>
    Private Sub ShowFailure(ex As Exception)
        If IsDisposed Then Return
        statusText.Text = OfflineWebLink.ErpCloudTransport.DescribeFailure(ex)
    End Sub

    ''' <summary>
    ''' Loads the settings into the fields and applies the service override. The binding table's
    ''' start date, when present, then overrides the saved one. After that the status is refreshed
    ''' and local SQL is checked. A failure in the outer block disables every action button.
    ''' </summary>
    Private Async Sub LinkFormShown(sender As Object, e As EventArgs)
        Try
            saved = OfflineWebLink.ErpCloudSettings.Load(dbConnection)
            address.Text = saved.BaseUrl
            token.Text = saved.Token
            history.Value = saved.HistoryFrom
            interval.Value = saved.IntervalMinutes
            enabledSync.Checked = saved.Enabled
            ' When the Windows service owns scheduling, freeze the schedule to
            ' the service defaults.
            If OfflineWebLink.ErpCloudServiceSupport.IsInstalled(dbConnection) Then
                enabledSync.Checked = False
                interval.Value = 10
                enabledSync.Enabled = False
                interval.Enabled = False
            End If
            ' Before a branch is bound, the start date may be edited.
            history.Enabled = saved.SourceIdentity = ""
            Using linkDb As New SqlClient.SqlConnection(dbConnection)
                Await linkDb.OpenAsync()
                ' The OBJECT_ID guard makes the batch return no result when the table is missing,
                ' so ExecuteScalarAsync gives Nothing instead of raising an error.
                Using returning As New SqlClient.SqlCommand(
                    "IF OBJECT_ID(N'dbo.ErpCloudBinding',N'U') IS NOT NULL " &
                    "SELECT HistoryFrom FROM dbo.ErpCloudBinding WHERE Id=1", linkDb)
                    Dim servedHistory = Await returning.ExecuteScalarAsync()
                    ' Nothing means there is no table or no row with Id=1, and DBNull means the
                    ' column is null. In both cases the picker keeps the saved date.
                    If servedHistory IsNot Nothing AndAlso servedHistory IsNot DBNull.Value Then
                        saved.HistoryFrom = CDate(servedHistory).Date
                        history.Value = saved.HistoryFrom
                        history.Enabled = False
                        historyLocked = True
                    End If
                End Using
            End Using
            ' Pre-checks the branch-only confirmation when a binding already exists.
            branchOnly.Checked = saved.SourceIdentity <> ""
            target.Text = saved.PharmacyName & " / " & saved.BranchName
            Await RefreshStatus()
            Try
                ' Reads the connection from AppSettings.ini in the startup folder and requires it
                ' to point at a local SQL Server. The inner Catch keeps a failure here from
                ' reaching the outer handler, so the other actions stay usable.
                Await Task.Run(Sub() OfflineWebLink.ErpCloudServiceSupport.RequireLocalSqlServer(
                    OfflineWebLink.ErpCloudServiceSupport.ReadConnection(
                        IO.Path.Combine(Application.StartupPath, "AppSettings.ini"))))
                serviceHostAllowed = True
                If Not IsDisposed Then serviceInstallButton.Enabled = True
            Catch
                If Not IsDisposed Then statusText.AppendText(vbCrLf & "تثبيت الخدمة غير متاح: جهاز فرعي أو تعذر التحقق من SQL المحلي. افتح شاشة الربط على جهاز السيرفر.")
            End Try
        Catch ex As Exception
            statusText.Text = "تعذر قراءة إعدادات الربط لهذا المستخدم. " & ex.GetType().Name
            actions.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Queries the platform status with the draft settings. On success it records the response and
    ''' its signature; on any failure it clears both, so SaveClick refuses to save.
    ''' </summary>
    Private Async Sub TestClick(sender As Object, e As EventArgs)
        SetBusy(True)
        Try
            Dim draft = Me.Draft()
            Using transport As New OfflineWebLink.ErpCloudTransport(draft, False)
                Me.verified = Await transport.StatusAsync(CancellationToken.None)
                Me.verifiedSignature = Me.Signature(draft)
                target.Text = "الصيدلية: " & Me.verified.Value(Of String)("pharmacy_name") &
                    " | الفرع: " & Me.verified.Value(Of String)("branch_name")
                statusText.Text = "الاتصال ناجح. راجع الصيدلية والفرع ثم اضغط حفظ الربط. لم تُرسل بيانات نشاط."
            End Using
        Catch ex As Exception
            Me.verified = Nothing
            Me.verifiedSignature = ""
            Me.ShowFailure(ex)
        Finally
            SetBusy(False)
        End Try
    End Sub

    Private Async Sub SaveClick(sender As Object, e As EventArgs)
        SetBusy(True)
        Try
            Dim settings = Draft()
            ' Both gates throw, and the error is shown through ShowFailure; nothing is stored
            ' until a matching test has passed and the branch is confirmed.
            If verified Is Nothing OrElse verifiedSignature <> Signature(settings) Then
                Throw New InvalidOperationException("اختبر الاتصال بالمفتاح الحالي أولًا.")
            End If
            If Not branchOnly.Checked Then Throw New InvalidOperationException("أكد أن قاعدة البيانات تخص الفرع المعروض فقط قبل الربط.")
            settings.SourceIdentity = verified.Value(Of String)("source_identity")
            settings.PharmacyName = verified.Value(Of String)("pharmacy_name")
            settings.BranchName = verified.Value(Of String)("branch_name")
            ' With the service installed, the stored schedule is disabled and fixed at 10 minutes
            ' to match the service.
            If OfflineWebLink.ErpCloudServiceSupport.IsInstalled(dbConnection) Then
                ' The service owns scheduling.
                settings.Enabled = False
                settings.IntervalMinutes = 10
            End If
            ' Binding makes a web request; never freeze the UI mid-save.
            Await Task.Run(Sub()
                               Using store As New OfflineWebLink.ErpCloudStore(dbConnection)
                                   store.Bind(settings)
                                   settings.Save(dbConnection)
                               End Using
                           End Sub)
            saved = settings
            ' The scheduler is started only after the settings have been stored.
            OfflineWebLink.ErpCloudScheduler.Start(dbConnection)
            statusText.Text = "تم حفظ الربط. " &
                If(settings.Enabled, "المزامنة التلقائية مفعلة.", "التلقائي متوقف؛ يمكنك المزامنة الآن يدويًا.")
            If OfflineWebLink.ErpCloudServiceSupport.IsInstalled(dbConnection) Then
                statusText.AppendText(vbCrLf & "اضغط تثبيت / تحديث خدمة ويندوز لتطبيق بيانات الربط المحفوظة على الخدمة.")
            End If
        Catch ex As Exception
            ShowFailure(ex)
        Finally
            SetBusy(False)
        End Try
    End Sub

    ''' <summary>
    ''' Needs a saved binding with a SourceIdentity. The sync runs on a worker thread and cannot be
    ''' cancelled from here.
    ''' </summary>
    Private Async Sub SyncClick(sender As Object, e As EventArgs)
        SetBusy(True)
        Try
            If saved Is Nothing OrElse saved.SourceIdentity = "" Then Throw New InvalidOperationException("احفظ ربط الفرع أولًا.")
            statusText.Text = "جارٍ تجهيز التغييرات وإرسالها في الخلفية… يمكنك إغلاق هذه النافذة ومتابعة البيع والشراء. أبقِ البرنامج مفتوحًا حتى تنتهي المزامنة."
            elapsed.Restart()
            syncClock.Start()
            ' The heavy send pass runs off the UI thread so the screen stays
            ' responsive and this window can be closed.
            Dim progress As New Progress(Of Tuple(Of String, Integer))(
                Sub(p)
                    If IsDisposed Then Return
                    syncLabel.Text = p.Item1 & If(p.Item2 < 0, "", " — " & p.Item2 & "% من المرحلة الحالية")
                    syncBar.Style = If(p.Item2 < 0, ProgressBarStyle.Marquee, ProgressBarStyle.Continuous)
                    If p.Item2 >= 0 Then syncBar.Value = Math.Max(0, Math.Min(100, p.Item2))
                End Sub)
            Dim reporter As IProgress(Of Tuple(Of String, Integer)) = progress
            ' Task.Run unwraps the task that RunAsync returns, so outcome is its final message.
            Dim outcome = Await Task.Run(Function() OfflineWebLink.ErpCloudWorker.RunAsync(dbConnection, saved, CancellationToken.None, False,
                                                                                            Sub(message, percent) reporter.Report(Tuple.Create(message, percent))))
            ' If the form was disposed during the sync, the rest is skipped, but Finally still
            ' runs. Its steps are guarded by IsDisposed here and inside SetBusy.
            If IsDisposed Then Return
            Await RefreshStatus()
            statusText.AppendText(vbCrLf & outcome)
        Catch ex As Exception
            syncLabel.Text = "لم تكتمل المزامنة؛ راجع التفاصيل أدناه"
            ShowFailure(ex)
        Finally
            ' Stops the clock and stopwatch whether the sync succeeded or failed, so the label
            ' shows the final time.
            syncClock.Stop()
            elapsed.Stop()
            If Not IsDisposed Then
                syncBar.Style = ProgressBarStyle.Continuous
                elapsedLabel.Text = "الوقت المستغرق: " & elapsed.Elapsed.ToString("hh\:mm\:ss")
            End If
            SetBusy(False)
        End Try
    End Sub

    ''' <summary>
    ''' Counts the snapshot rows from the chosen date by Entity without sending anything. For
    ''' example, three rows of entity A and one of B give "A: 3" and "B: 1". The date is read on the
    ''' UI thread before Task.Run because controls must not be touched from the worker.
    ''' </summary>
    Private Async Sub PreviewClick(sender As Object, e As EventArgs)
        SetBusy(True)
        Try
            statusText.Text = "جارٍ فحص توافق الجداول وعدد السجلات؛ لن يتم إرسال بيانات…"
            Dim from = history.Value.Date
            Me.statusText.Text = Await Task.Run(Function()
                                               Dim builder As New Text.StringBuilder("بيانات المصدر المتاحة:" & vbCrLf)
                                               Using source As New SqlClient.SqlConnection(dbConnection)
                                                   source.Open()
                                                   Dim snapshot = OfflineWebLink.ErpCloudSnapshot.Read(source, from, False, False, Nothing, False, False, 0)
                                                   builder.Append(String.Join(vbCrLf,
                                                                              snapshot.GroupBy(Function(r) r.Entity).Select(Function(g) g.Key & ": " & g.Count())))
                                                   builder.Append(vbCrLf & "المخزون والعملاء والموردون: الرصيد الحالي. المعاملات: من التاريخ المختار. الشيفتات المغلقة فقط.")
                                               End Using
                                               Return builder.ToString()
                                           End Function)
        Catch ex As Exception
            Me.ShowFailure(ex)
        Finally
            SetBusy(False)
        End Try
    End Sub

    Private Async Sub RefreshClick(sender As Object, e As EventArgs)
        SetBusy(True)
        Try
            Await RefreshStatus()
        Catch ex As Exception
            ShowFailure(ex)
        Finally
            SetBusy(False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds statusText from the store status, then the service note and the service's
    ''' status.txt, then the scheduler's last message. SqlException is turned into text by
    ''' StatusFailure; other errors are shown by type name. It does not call SetBusy; that is left
    ''' to its callers.
    ''' </summary>
    Private Async Function RefreshStatus() As Task
        Dim installed As String
        Try
            ' Reading details performs a web request; keep it off the UI thread.
            installed = Await Task.Run(Function() OfflineWebLink.ErpCloudStore.ReadStatus(dbConnection))
        Catch ex As SqlException
            installed = OfflineWebLink.ErpCloudStore.StatusFailure(ex)
        Catch ex As Exception
            installed = "تعذر قراءة حالة SQL: " & ex.GetType().Name
        End Try
        If IsDisposed Then Return
        statusText.Text = installed
        If OfflineWebLink.ErpCloudServiceSupport.IsInstalled(dbConnection) Then
            statusText.AppendText(vbCrLf & "خدمة ويندوز مثبتة لهذا الاتصال — دورة كل 10 دقائق. التلقائي داخل البرنامج متوقف عند وجود الخدمة.")
            Try
                ' The status file is kept under the common application data folder, in a subfolder
                ' named after the service for this connection. Errors reading it are ignored, so
                ' the rest of the status still shows.
                Dim serviceStatus = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Fenvizo", "ErpServices",
                    OfflineWebLink.ErpCloudServiceSupport.ServiceName(dbConnection), "status.txt")
                If System.IO.File.Exists(serviceStatus) Then statusText.AppendText(vbCrLf & System.IO.File.ReadAllText(serviceStatus))
            Catch
            End Try
        End If
        ' An empty LastMessage adds nothing.
        If OfflineWebLink.ErpCloudScheduler.LastMessage <> "" Then
            statusText.AppendText(vbCrLf & OfflineWebLink.ErpCloudScheduler.LastMessage)
        End If
    End Function
End Class

''' <summary>
''' Prepares a client database once per process for a given connection string and reports progress
''' through an optional callback. PrepareStartup checks the license and upgrades the database. It
''' then either trusts a build stamp and sets the per-screen schema-ready flags, or calls
''' RunFullSchemaPreparation. That routine ensures the finance, shift, seed-data, user-tracking,
''' screen and stock schemas, and writes the stamp only when every step succeeded, so a partial run
''' repeats on the next launch. The connection string is stored in module state only after a
''' successful preparation.
''' </summary>
Public Module StartupPreparation
    ''' <summary>
    ''' Holds the connection string of the last successful preparation and is Nothing until then;
    ''' the ordinal comparison means any textual difference, even casing, triggers a fresh
    ''' preparation.
    ''' </summary>
    Private _preparedFor As String = Nothing

    Public Function IsStartupPreparedFor(connectionString As String) As Boolean
        Return _preparedFor IsNot Nothing AndAlso String.Equals(_preparedFor, connectionString, StringComparison.Ordinal)
    End Function

    ' 1) License check.
    ' 2) Database upgrade, then a build stamp check; the schema steps run only
    '    when the stamp is not current.
    ' 3) A stamp hit marks the runtime schema as ready without re-running the warm-up.
    Public Function PrepareStartup(owner As Form,
                                   connectionString As String,
                                   progress As Action(Of String, Integer)) As Boolean
        ' A repeated call with the same connection string returns at once without reporting any
        ' progress.
        If IsStartupPreparedFor(connectionString) Then Return True

        ' Wraps the optional callback so the later steps can report progress without null checks.
        Dim report = Sub(text As String, percent As Integer)
                         If progress IsNot Nothing Then progress(text, percent)
                     End Sub

        Using OpenPerfTrace.StepTimer("Startup", "=== preparation total")
            report("التحقق من الترخيص…", 5)
            ' A license or upgrade failure returns False before _preparedFor is set, so a later
            ' call starts again from the beginning.
            If Not LicenseService.EnsureLoginLicenseSilent(owner) Then Return False

            report("تحديث قاعدة البيانات…", 15)
            Using OpenPerfTrace.StepTimer("Startup", "database upgrade")
                If Not DatabaseUpgradeHelper.EnsureClientDatabaseUpToDate(connectionString) Then Return False
            End Using

            Dim stampCurrent As Boolean
            Using OpenPerfTrace.StepTimer("Startup", "build stamp check")
                stampCurrent = StartupSchemaStamp.IsStartupStampCurrent(connectionString)
            End Using

            If stampCurrent Then
                report("تجهيز البيانات الأساسية…", 60)
                ' The schema already matches this build — reuse the per-process
                ' "runtime schema ready" flags instead of re-running the warm-up.
                frmPOS.MarkRuntimeSchemaReadyFromStamp()
                frmPurchaseEntry.MarkRuntimeSchemaReadyFromStamp()
                SchemaReadyCache.MarkSchemaReady("Customer", connectionString)
                UserTrackingHelper.MarkUserTrackingEnsured(connectionString)
                EmployeeHelper.MarkEmployeeSchemaReady(connectionString)
            Else
                ' Only a failure in the finance, shift, seed-data or user-tracking steps makes
                ' this False; failures in the later warm-ups only skip the stamp.
                If Not RunFullSchemaPreparation(owner, connectionString, report) Then Return False
            End If

            report("جاهز", 100)
        End Using

        ' This line is reached only after every step passed, so a failed preparation is never
        ' cached.
        _preparedFor = connectionString
        Return True
    End Function

    ' Warms the company-settings form shortly after the login form is shown,
    ' so its first open in the main app is faster.
    Public Sub PrewarmSettingsSoon(loginForm As Form)
        ' The tick fires once because the handler stops and disposes the timer before doing
        ' anything else.
        Dim timer As New Timer With {.Interval = 500}
        AddHandler timer.Tick, Sub()
                                   timer.Stop()
                                   timer.Dispose()
                                   ' The warm-up is skipped if the login form was closed or hidden
                                   ' during the half-second delay, and any exception it raises is
                                   ' swallowed.
                                   If loginForm Is Nothing OrElse loginForm.IsDisposed OrElse Not loginForm.Visible Then Return
                                   Try
                                       frmCompany.PrewarmForFirstOpen()
                                   Catch
                                   End Try
                               End Sub
        timer.Start()
    End Sub

    Private Function RunFullSchemaPreparation(owner As Form,
                                              connectionString As String,
                                              report As Action(Of String, Integer)) As Boolean
        report("تجهيز الحسابات المالية والشيفتات…", 35)
        Using OpenPerfTrace.StepTimer("Startup", "finance / shift schema")
            If Not FinanceAccountHelper.EnsureFinanceAccountSchema(connectionString) Then Return False
            If Not FinanceMovementHelper.EnsureFinanceMovementSchema(connectionString) Then Return False
            If Not PosShiftHelper.EnsurePosShiftSchema(connectionString) Then Return False
        End Using

        report("تجهيز البيانات الأساسية…", 45)
        Dim schemaOk As Boolean
        Try
            Using OpenPerfTrace.StepTimer("Startup", "seed data")
                InitialDatabaseSetupHelper.SeedRequiredData(connectionString)
            End Using
            Using OpenPerfTrace.StepTimer("Startup", "user tracking")
                UserTrackingHelper.EnsureUserTrackingColumns(connectionString, False)
                UserTrackingHelper.NumberSeededAdminEmployeeCode(connectionString)
            End Using
        Catch ex As Exception
            MessageBox.Show(owner, "تعذر التحقق من البيانات الأساسية." & vbCrLf & ex.Message,
                            "تهيئة قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
        schemaOk = True

        ' Warm up the runtime schema of the big screens now instead of on first use.
        report("تجهيز شاشة البيع…", 55)
        Try
            frmPOS.WarmUpRuntimeSchema()
        Catch
        End Try
        ' Exceptions from the warm-up are ignored, and success is judged by the RuntimeSchemaReady
        ' flag instead.
        If Not frmPOS.RuntimeSchemaReady Then schemaOk = False

        report("تجهيز شاشة المشتريات…", 70)
        Try
            frmPurchaseEntry.WarmUpRuntimeSchema()
        Catch
        End Try
        If Not frmPurchaseEntry.RuntimeSchemaReady Then schemaOk = False

        ' Stock movement / inventory / employees.
        report("تجهيز المخزون والموظفين…", 80)
        Try
            Using OpenPerfTrace.StepTimer("Startup", "warm-up: stock / inventory / employees")
                ' Each Ensure call runs even if an earlier one returned False, but an exception
                ' skips the rest of the block.
                If Not StockMovementHelper.EnsureStockAdjustmentSchema(connectionString) Then schemaOk = False
                If Not PeriodicInventoryHelper.EnsurePeriodicInventorySchema(connectionString) Then schemaOk = False
                If Not EmployeeHelper.EnsureEmployeeSchema(connectionString) Then schemaOk = False
            End Using
        Catch
            schemaOk = False
        End Try

        ' Stamp the startup schema so the next launches can skip the work above.
        ' Only stamp a fully-successful preparation.
        If schemaOk Then
            StartupSchemaStamp.MarkStartupStamp(connectionString)
        End If

        ' This returns True even when schemaOk is False, so startup continues; with no stamp
        ' written, the full preparation runs again on the next launch.
        Return True
    End Function
End Module

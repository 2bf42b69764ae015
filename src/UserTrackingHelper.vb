' Adds and fills "performed by" employee columns on a fixed list of SQL Server tables.
' EnsureUserTrackingColumns adds ByEmployeeID to each listed table, with a default that reads the
' employee id from the connection's APP_NAME(). It also adds the extra Trk id columns and creates
' one AFTER INSERT, UPDATE trigger per table that resolves an employee from text columns. It then
' starts a background backfill that maps older text values to EmployeeID in batches and stores a
' version row so the pass completes once per database. Two process-wide sets keyed by
' server|database stop the schema work and the backfill from repeating within one process.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading.Tasks

''' <summary>
''' تتبّع "آخر تنفيذ بواسطة" لكل جدول إدخال/تحديث في المشروع:
'''  - عمود واحد موحّد لكل جداول التتبّع: ByEmployeeID (int, يشير إلى
'''    dbo.Employee.EmployeeID وهو نفسه مرتبط بـ Registration).
'''  - قيمته الافتراضية تُقرأ مباشرة من بيئة SQL:
'''      APP_NAME() = 'TorreVel|E:<id>'
'''    (تُضبط على اتصال البرنامج عند فتحه).
'''  - جداول تحتوي علماً نصياً عن الموظف (اسم/رقم قيد/...) تحصل كذلك على
'''    أعمدة Trk...EmployeeID مع Triggers تحدّد الموظف من العلم النصي.
''' </summary>
Public Module UserTrackingHelper

    ' العمود فقط — لا تسمية تقادم، لتتوافق مع ما أضيف فعلاً في قاعدة البيانات.
    Public Const ByEmployeeColumn As String = "ByEmployeeID"

    ''' <summary>جداول التتبّع في المشروع. يمكن تطويرها مستقبلاً.</summary>
    Public ReadOnly TrackedTables() As String = {
        "AccountingClientStartDraft",
        "AccountingCutover",
        "AccountingCutoverAudit",
        "AccountingJournal",
        "AccountingPartyAccount",
        "AccountingPartyRoleAlias",
        "AccountingProvisionalOpening",
        "AccountingPurchaseTax",
        "AccountingReturnCorrection",
        "AccountingReturnCorrectionReversal",
        "AccountingReturnPosting",
        "AccountingReturnReversal",
        "AccountingSalesCorrection",
        "AccountingSalesCorrectionReversal",
        "AccountingSalesMapAudit",
        "AccountingSalesPosting",
        "AccountingSalesReversal",
        "AccountingTransferWorker",
        "AccountingTransferWorkerAudit",
        "CashDifferenceSettlement",
        "CashMovementReview",
        "CashReviewPolicy",
        "CashReviewPolicyAudit",
        "CashTransit",
        "FinanceMovement",
        "EmployeePayrollSettlement",
        "Payment",
        "Payment_2",
        "Payment_3",
        "Voucher",
        "PosShift",
        "InvoiceInfo",
        "InvoiceLifecycleAudit",
        "SalesItemAuditLog",
        "SalesReturn",
        "SalesReturnAudit",
        "SaleWithoutStock",
        "Stock",
        "PurchaseReturn",
        "PurchaseInvoiceAdjustmentLog",
        "StockMovement",
        "StockAdjustment",
        "WarehouseTransfer",
        "PeriodicInventoryHeader",
        "ProductPriceChangeLog",
        "AppPriceChangeLog",
        "ShortageNotebook",
        "ShortageNotebookDismissed",
        "FenvizoPlatformReceipt",
        "CustomerRequest",
        "CustomerRequestDeposit",
        "CustomerRequestLog",
        "CustomerRequestNotification",
        "WhatsAppOrder",
        "WhatsAppOptOut",
        "WhatsAppPurchaseOrderHistory",
        "WhatsAppSendLog",
        "IncomingCallLog",
        "LocalSmsOutbox",
        "Logs",
        "MasterChangeLog",
        "EmployeeAttendance",
        "ZkPunchCorrection",
        "ProductBarcode",
        "CurrencyRateLog",
        "CurrencyCashMovement",
        "PosShiftCurrency"
        }

    ''' <summary>
    ''' Server|database keys whose schema step has finished in this process; filled by
    ''' MarkUserTrackingEnsured or by a successful EnsureUserTrackingColumns, and read to skip
    ''' repeated work.
    ''' </summary>
    Private ReadOnly _ensured As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Server|database keys for which a background backfill task has already been launched in this
    ''' process; a key stays here after the task ends unless a forced ensure removes it.
    ''' </summary>
    Private ReadOnly _backfillStarted As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Prefix carried by the derived employee id column names listed in TriggerActors and
    ''' InlineActorColumns.
    ''' </summary>
    Public Const TrackColumnPrefix As String = "Trk"

    ''' <summary>أعمدة الموظف المشتقّة من أعلام نصية، تُملأ عبر Triggers.</summary>
    Private ReadOnly TriggerActors() As ActorColumn = {
        New ActorColumn With {.Table = "CashTransit", .IdColumn = "TrkResolvedByEmployeeID", .TextColumns = {"ResolvedBy"}},
        New ActorColumn With {.Table = "CashMovementReview", .IdColumn = "TrkReviewerEmployeeID", .TextColumns = {"ReviewerName"}},
        New ActorColumn With {.Table = "PosShift", .IdColumn = "TrkClosedByEmployeeID", .TextColumns = {"ClosedByUserID", "ClosedByUserName"}},
        New ActorColumn With {.Table = "PosShift", .IdColumn = "TrkRecipientEmployeeID", .TextColumns = {"RecipientUserName"}, .FromSession = False},
        New ActorColumn With {.Table = "EmployeeAttendance", .IdColumn = "TrkCheckOutByEmployeeID", .TextColumns = {"CheckOutByUserID"}},
        New ActorColumn With {.Table = "ShortageNotebook", .IdColumn = "TrkUpdatedByEmployeeID", .TextColumns = {"UpdatedBy"}},
        New ActorColumn With {.Table = "ShortageNotebook", .IdColumn = "TrkClosedByEmployeeID", .TextColumns = {"ClosedBy"}},
        New ActorColumn With {.Table = "WhatsAppOrder", .IdColumn = "TrkHandledByEmployeeID", .TextColumns = {"HandledBy"}},
        New ActorColumn With {.Table = "AccountingCutover", .IdColumn = "TrkUpdatedByEmployeeID", .TextColumns = {"UpdatedBy"}},
        New ActorColumn With {.Table = "CashReviewPolicy", .IdColumn = "TrkChangedByEmployeeID", .TextColumns = {"ChangedBy"}},
        New ActorColumn With {.Table = "AccountingTransferWorker", .IdColumn = "TrkChangedByEmployeeID", .TextColumns = {"ChangedBy"}},
        New ActorColumn With {.Table = "AccountingProvisionalOpening", .IdColumn = "TrkReviewedByEmployeeID", .TextColumns = {"ReviewedBy"}}
        }

    ''' <summary>أعمدة موظف إضافية (جدول.عمود) يكتبها البرنامج مباشرة.</summary>
    Public ReadOnly InlineActorColumns() As String = {
        "InvoiceInfo.TrkLastEditedByEmployeeID",
        "CustomerRequest.TrkCancelledByEmployeeID",
        "CustomerRequest.TrkDeliveredByEmployeeID",
        "CustomerRequest.TrkNotifiedByEmployeeID",
        "CustomerRequestDeposit.TrkClosedByEmployeeID",
        "SaleWithoutStock.TrkSettledByEmployeeID"
        }

    ''' <summary>
    ''' Tag matching the suffix of the trigger names created in EnsureActorTriggers and excluded
    ''' from disabling in BackfillColumn.
    ''' </summary>
    Private Const TriggerVersion As String = "UserTrack_v1"

    ''' <summary>مصادر تعبئة ByEmployeeID للسجلات القديمة: جدول|نوع:تعبير,...</summary>
    Private ReadOnly CreatorSources() As String = {
        "AccountingClientStartDraft|TEXT:t.CreatedBy",
        "AccountingCutover|TEXT:t.UpdatedBy",
        "AccountingCutoverAudit|TEXT:t.ChangedBy",
        "AccountingJournal|TEXT:CASE WHEN CHARINDEX(N'(',t.LoggedInUser)>0 AND CHARINDEX(N')',t.LoggedInUser)>CHARINDEX(N'(',t.LoggedInUser) THEN SUBSTRING(t.LoggedInUser,CHARINDEX(N'(',t.LoggedInUser)+1,CHARINDEX(N')',t.LoggedInUser)-CHARINDEX(N'(',t.LoggedInUser)-1) END,TEXT:t.CreatedBy",
        "AccountingPartyRoleAlias|TEXT:t.ConvertedBy",
        "AccountingProvisionalOpening|TEXT:t.CreatedBy",
        "AccountingPurchaseTax|TEXT:t.ReviewedBy",
        "AccountingReturnCorrection|TEXT:t.ReviewedBy",
        "AccountingReturnCorrectionReversal|TEXT:t.ReviewedBy",
        "AccountingReturnPosting|TEXT:t.ReviewedBy",
        "AccountingReturnReversal|TEXT:t.ReviewedBy",
        "AccountingSalesCorrection|TEXT:t.ReviewedBy",
        "AccountingSalesCorrectionReversal|TEXT:t.ReviewedBy",
        "AccountingSalesMapAudit|TEXT:t.ChangedBy",
        "AccountingSalesPosting|TEXT:t.ReviewedBy",
        "AccountingSalesReversal|TEXT:t.ReviewedBy",
        "AccountingTransferWorker|TEXT:t.ChangedBy",
        "AccountingTransferWorkerAudit|TEXT:t.ChangedBy",
        "AppPriceChangeLog|TEXT:t.UserID,TEXT:t.EmployeeName",
        "CashDifferenceSettlement|TEXT:t.CreatedBy",
        "CashMovementReview|TEXT:t.ReviewerName",
        "CashReviewPolicy|TEXT:t.ChangedBy",
        "CashReviewPolicyAudit|TEXT:t.ChangedBy",
        "CashTransit|TEXT:t.CreatedBy",
        "FinanceMovement|TEXT:t.CreatedByUserID,TEXT:t.CreatedByUserName",
        "EmployeePayrollSettlement|TEXT:t.CreatedByUserID",
        "Payment|ID:t.EmployeeID,TEXT:t.EmployeeSerial",
        "Payment_2|ID:t.EmployeeID,TEXT:t.EmployeeSerial",
        "Payment_3|ID:t.EmployeeID,TEXT:t.EmployeeSerial",
        "Voucher|ID:t.EmployeeID,TEXT:t.EmployeeSerial",
        "PosShift|TEXT:t.OpenedByUserID,TEXT:t.OpenedByUserName",
        "InvoiceInfo|ID:t.EmployeeID,TEXT:t.EmployeeSerial",
        "InvoiceLifecycleAudit|TEXT:t.UserID",
        "SalesItemAuditLog|TEXT:t.UserID,TEXT:t.EmployeeName",
        "SalesReturn|ID:t.EmployeeID,TEXT:t.EmployeeSerial",
        "SalesReturnAudit|TEXT:t.UserID",
        "SaleWithoutStock|ID:t.EmployeeID,TEXT:t.UserID",
        "Stock|ID:t.EmployeeID,TEXT:t.EmployeeSerial",
        "PurchaseReturn|ID:t.EmployeeID,TEXT:t.EmployeeSerial",
        "PurchaseInvoiceAdjustmentLog|ID:t.ChangedByEmployeeID,TEXT:t.ChangedByUserID,TEXT:t.ChangedByEmployeeName",
        "StockMovement|ID:t.EmployeeID,TEXT:t.UserID",
        "StockAdjustment|TEXT:t.UserID",
        "WarehouseTransfer|TEXT:t.CreatedBy",
        "PeriodicInventoryHeader|TEXT:t.UserID",
        "ProductPriceChangeLog|ID:t.EmployeeID,TEXT:t.UserID,TEXT:t.EmployeeName",
        "ShortageNotebook|TEXT:t.CreatedBy",
        "ShortageNotebookDismissed|TEXT:t.DismissedBy",
        "FenvizoPlatformReceipt|TEXT:t.UserName",
        "CustomerRequest|TEXT:t.CreatedBy",
        "CustomerRequestDeposit|TEXT:t.CreatedBy",
        "CustomerRequestLog|TEXT:t.UserName",
        "CustomerRequestNotification|TEXT:t.SentBy",
        "WhatsAppOptOut|TEXT:t.ByUser",
        "WhatsAppPurchaseOrderHistory|TEXT:t.UserName",
        "WhatsAppSendLog|TEXT:t.UserName",
        "IncomingCallLog|TEXT:t.HandledByUser,TEXT:t.HandledByName",
        "LocalSmsOutbox|TEXT:t.RequestedBy",
        "Logs|TEXT:t.UserID",
        "MasterChangeLog|TEXT:t.ChangedBy",
        "EmployeeAttendance|TEXT:t.CheckInByUserID",
        "ZkPunchCorrection|TEXT:t.ChangedBy"
        }

    ''' <summary>مصادر تعبئة أعمدة InlineActorColumns: جدول|عمود|تعبير.</summary>
    Private ReadOnly InlineActorSources() As String = {
        "InvoiceInfo|TrkLastEditedByEmployeeID|t.LastEditedByUser",
        "CustomerRequest|TrkCancelledByEmployeeID|t.CancelledBy",
        "CustomerRequest|TrkDeliveredByEmployeeID|t.DeliveredBy",
        "CustomerRequest|TrkNotifiedByEmployeeID|t.NotifiedBy",
        "CustomerRequestDeposit|TrkClosedByEmployeeID|t.ClosedBy",
        "SaleWithoutStock|TrkSettledByEmployeeID|t.SettledBy"
        }

    ''' <summary>
    ''' Value written to UserTrackingState once every column has been backfilled;
    ''' BackfillUserTracking skips the whole pass when the stored value is 1 or more.
    ''' </summary>
    Private Const BackfillVersion As Integer = 1
    ''' <summary>
    ''' Rows updated per transaction; a batch that touches fewer rows than this ends the loop for
    ''' that column.
    ''' </summary>
    Private Const BackfillBatch As Integer = 50000

    ''' <summary>تعريف الجداول ذات العلم المركّب التي تحتاج مصادر فعلية للتهيئة.</summary>
    Private NotInheritable Class ActorColumn
        ''' <summary>
        ''' Table name without schema; dbo is assumed everywhere it is used.
        ''' </summary>
        Public Table As String
        ''' <summary>
        ''' Int column that receives the resolved EmployeeID; it is added by EnsureActorTriggers if
        ''' missing.
        ''' </summary>
        Public IdColumn As String
        ''' <summary>
        ''' Text columns holding the employee marker; the trigger uses the first non-blank one and
        ''' looks only at the first two.
        ''' </summary>
        Public TextColumns() As String
        ''' <summary>
        ''' When True, the trigger prefers the session's employee id from APP_NAME() and falls back
        ''' to the text lookup; when False, only the text lookup is used.
        ''' </summary>
        Public FromSession As Boolean = True
    End Class

    ''' <summary>تعبير SQL يستخرج EmployeeID من APP_NAME() للاتصال الحالي.</summary>
    Public ReadOnly Property ByEmployeeDefaultSql As String
        Get
            ' The prefix 'TorreVel|E:' is 10 characters, so the digits are read from position 11,
            ' up to 10 of them. For example, 'TorreVel|E:42' gives 42. Any connection whose
            ' APP_NAME() lacks the prefix gets NULL.
            Return "CASE WHEN APP_NAME() LIKE N'TorreVel|E:[0-9]%' THEN CONVERT(int,SUBSTRING(APP_NAME()," & ("TorreVel|E:".Length + 1).ToString() & ",10)) END"
        End Get
    End Property

    ''' <summary>
    ''' يسجّل أن أعمدة التتبّع قد جُهّزت لقاعدة البيانات هذه في الجلسة الحالية،
    ''' فيتخطّى EnsureUserTrackingColumns العمل عند استدعائه لاحقاً.
    ''' </summary>
    Public Sub MarkUserTrackingEnsured(connectionString As String)
        ' Blank input records nothing, so a later ensure call still runs.
        If String.IsNullOrWhiteSpace(connectionString) Then Exit Sub
        Dim k As String
        Try
            ' The key uses only server and database, so connection strings that differ in
            ' credentials or options share one entry; an unparsable string is used as its own key.
            Dim b As New SqlConnectionStringBuilder(connectionString)
            k = b.DataSource & "|" & b.InitialCatalog
        Catch
            k = connectionString
        End Try
        SyncLock _ensured
            ' Once the key is here, EnsureUserTrackingColumns without force exits early, so it
            ' also does not start the backfill for this key.
            _ensured.Add(k)
        End SyncLock
    End Sub

    ''' <summary>
    ''' يضمن وجود ByEmployeeID (int, NULL) في كل جدول تتبّع، وأعمدة Trk وTriggers
    ''' الموظف، ثم يبدأ تعبئة السجلات القديمة في الخلفية. idempotent.
    ''' </summary>
    Public Sub EnsureUserTrackingColumns(connectionString As String,
                                         Optional force As Boolean = False)
        ' A blank connection string does nothing: no schema work and no backfill.
        If String.IsNullOrWhiteSpace(connectionString) Then Exit Sub

        Dim key As String
        Try
            Dim bHost As New SqlConnectionStringBuilder(connectionString)
            ' Same key format as MarkUserTrackingEnsured, so both methods share entries in
            ' _ensured and _backfillStarted.
            key = bHost.DataSource & "|" & bHost.InitialCatalog
        Catch
            key = connectionString
        End Try
        ' فحص سريع: جُهّزت قاعدة هذه الجلسة من قبل → لا عمل يُذكر.
        SyncLock _ensured
            ' The lock only guards the check; two threads can both pass it, which is harmless
            ' because every statement in the batch is guarded by existence checks.
            If (Not force) AndAlso _ensured.Contains(key) Then Exit Sub
        End SyncLock

        ' Builds one batch of guarded statements so each can run again without error: a table is
        ' altered only if it exists and lacks the column.
        Dim sb = New StringBuilder()
        For Each tbl In TrackedTables
            sb.Append("IF OBJECT_ID(N'dbo.").Append(tbl).Append("',N'U') IS NOT NULL ")
            sb.Append("AND COL_LENGTH(N'dbo.").Append(tbl).Append("',N'").Append(ByEmployeeColumn).Append("') IS NULL ")
            ' The named default constraint makes inserts from connections whose APP_NAME() carries
            ' the employee prefix fill ByEmployeeID automatically; other connections get NULL.
            sb.Append("ALTER TABLE dbo.[").Append(tbl).Append("] ADD ").Append(ByEmployeeColumn).Append(" int NULL CONSTRAINT [DF_").Append(tbl).Append("_").Append(ByEmployeeColumn).Append("] DEFAULT (").Append(ByEmployeeDefaultSql).Append(");").AppendLine()
        Next
        For Each entry In InlineActorColumns
            ' Each entry is "Table.Column"; the Split assumes exactly one dot.
            Dim parts = entry.Split("."c)
            sb.Append("IF OBJECT_ID(N'dbo.").Append(parts(0)).Append("',N'U') IS NOT NULL ")
            sb.Append("AND COL_LENGTH(N'dbo.").Append(parts(0)).Append("',N'").Append(parts(1)).Append("') IS NULL ")
            ' These columns get no default; they stay NULL until the program writes them or the
            ' backfill fills them.
            sb.Append("ALTER TABLE dbo.[").Append(parts(0)).Append("] ADD [").Append(parts(1)).Append("] int NULL;").AppendLine()
        Next

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand(sb.ToString(), cn)
                    ' Adding columns to many tables can take a while on large databases, so the
                    ' timeout is raised above the default 30 seconds.
                    cmd.CommandTimeout = 120
                    cmd.ExecuteNonQuery()
                End Using
                ' Triggers are created on the same open connection after the columns exist,
                ' because trigger creation checks and adds its own id columns first.
                EnsureActorTriggers(cn)
            End Using
            SyncLock _ensured
                ' The key is recorded only after both steps succeed; any exception skips this, so
                ' the next call tries again.
                _ensured.Add(key)
            End SyncLock
        Catch
            ' فشل جزئي/كلي — لا نعلّق الإقلاع؛ سنعيد المحاولة في الجلسة التالية.
        End Try

        ' A forced run also clears the backfill marker so that a new background pass can start for
        ' this database.
        If force Then
            SyncLock _backfillStarted
                _backfillStarted.Remove(key)
            End SyncLock
        End If

        ' Runs even when the schema step failed: columns that are still missing make
        ' BackfillColumn return False, so the version is not recorded and a later session repeats
        ' the pass.
        StartBackfillInBackground(connectionString, key)
    End Sub

    Private Sub StartBackfillInBackground(connectionString As String, key As String)
        SyncLock _backfillStarted
            ' HashSet.Add returns False for a key already present, so at most one backfill task
            ' per database is started per process.
            If Not _backfillStarted.Add(key) Then Exit Sub
        End SyncLock
        ' Fire and forget: the caller does not wait, and every exception is caught inside so the
        ' task never faults unobserved.
        Task.Run(Sub()
                     Try
                         Using OpenPerfTrace.StepTimer("Background", "user tracking backfill")
                             ' Uses its own connection, because BackfillUserTracking creates a
                             ' #temp table tied to that session and runs long batches that must
                             ' not share the caller's connection.
                             Using bcn As New SqlConnection(connectionString)
                                 bcn.Open()
                                 BackfillUserTracking(bcn)
                             End Using
                         End Using
                     Catch ex As Exception
                         ' Only the message is passed on; _backfillStarted keeps the key, so this
                         ' process does not retry without a forced ensure.
                         OpenPerfTrace.LogLine("Background", "user tracking backfill failed: " & ex.Message)
                     End Try
                 End Sub)
    End Sub

    ''' <summary>
    ''' المنفّذ الحالي لأي كتابة — APP_NAME() أو Employee.ProgramUserID.
    ''' </summary>
    Public Function TrackActorSql(textExpression As String) As String
        ' The session id from APP_NAME() wins; the text lookup is used only when the connection
        ' carries no employee prefix. For example, a connection tagged with employee 42 writes 42
        ' whatever name the text holds.
        Return "COALESCE(" & ByEmployeeDefaultSql & "," & EmployeeLookupSql(textExpression) & ")"
    End Function

    ''' <summary>
    ''' Returns a scalar subquery; textExpression is inserted as raw SQL and evaluated several
    ''' times, so it must be a side-effect-free SQL expression.
    ''' </summary>
    Public Function EmployeeLookupSql(textExpression As String) As String
        ' Trimmed and null-coerced so that NULL and blank inputs both become an empty string,
        ' which the WHERE clause below rejects.
        Dim t = "LTRIM(RTRIM(ISNULL(" & textExpression & ",N'')))"
        ' Matches a non-deleted employee by ProgramUserID, Registration.UserID or FullName with
        ' equal weight; on several matches the lowest EmployeeID wins. A miss gives NULL.
        Return "(SELECT TOP (1) e.EmployeeID FROM dbo.Employee e" &
            " LEFT JOIN dbo.Registration r ON r.ID=e.RegistrationID" &
            " WHERE ISNULL(e.IsDeleted,0)=0 AND " & t & "<>N''" &
            " AND (LTRIM(RTRIM(ISNULL(e.ProgramUserID,N'')))=" & t &
            " OR LTRIM(RTRIM(ISNULL(r.UserID,N'')))=" & t &
            " OR LTRIM(RTRIM(ISNULL(e.FullName,N'')))=" & t & ")" &
            " ORDER BY e.EmployeeID)"
    End Function

    Private Sub EnsureActorTriggers(cn As SqlConnection)
        Dim hasEmployeeMap As Boolean
        ' The trigger bodies embed EmployeeLookupSql, which needs both tables, so no trigger is
        ' created when either is absent.
        Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.Employee',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.Registration',N'U') IS NOT NULL THEN 1 ELSE 0 END", cn)
            hasEmployeeMap = CInt(cmd.ExecuteScalar()) = 1
        End Using
        If Not hasEmployeeMap Then Exit Sub

        ' Grouping by table yields one trigger per table that holds the assignments for all of its
        ' actors, for example both PosShift id columns.
        For Each sourceGroup In TriggerActors.GroupBy(Function(a) a.Table)
            Dim table = sourceGroup.Key
            ' -1 means the table is absent and 1 means the trigger already exists; both skip. An
            ' existing trigger is never altered, so body changes here reach only databases that do
            ' not have it yet.
            Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo." & table & "',N'U') IS NULL THEN -1 WHEN OBJECT_ID(N'dbo.TR_" & table & "_UserTrack_v1',N'TR') IS NOT NULL THEN 1 ELSE 0 END", cn)
                Dim state = CInt(cmd.ExecuteScalar())
                If state <> 0 Then Continue For
            End Using

            Dim pk As New List(Of String)
            ' Primary key columns in key order; they are needed to join the inserted and deleted
            ' rows back to the table rows.
            Using cmd As New SqlCommand("SELECT c.name FROM sys.indexes i JOIN sys.index_columns ic ON ic.object_id=i.object_id AND ic.index_id=i.index_id JOIN sys.columns c ON c.object_id=ic.object_id AND c.column_id=ic.column_id WHERE i.object_id=OBJECT_ID(N'dbo." & table & "') AND i.is_primary_key=1 ORDER BY ic.key_ordinal", cn)
                Using dr = cmd.ExecuteReader()
                    While dr.Read() : pk.Add(dr.GetString(0)) : End While
                End Using
            End Using
            ' A table without a primary key cannot be joined reliably, so it gets no trigger.
            If pk.Count = 0 Then Continue For

            Dim assignments As New StringBuilder()
            For Each actor In sourceGroup
                Dim textColumns As New List(Of String)
                For Each textColumn In actor.TextColumns
                    ' Keeps only text columns that exist in this database; an actor with none is
                    ' skipped entirely.
                    Using cmd As New SqlCommand("SELECT COL_LENGTH(N'dbo." & table & "',N'" & textColumn & "')", cn)
                        If Not IsDBNull(cmd.ExecuteScalar()) Then textColumns.Add(textColumn)
                    End Using
                Next
                If textColumns.Count = 0 Then Continue For
                ' Adds the id column only when at least one source text column exists.
                Using cmd As New SqlCommand("IF COL_LENGTH(N'dbo." & table & "',N'" & actor.IdColumn & "') IS NULL ALTER TABLE dbo.[" & table & "] ADD [" & actor.IdColumn & "] int NULL;", cn)
                    cmd.ExecuteNonQuery()
                End Using

                Dim tupleJoin = String.Join(" AND ", pk.Select(Function(k) $"t.[{k}]=i.[{k}]"))
                Dim newTupleJoin = String.Join(" AND ", pk.Select(Function(k) $"d.[{k}]=i.[{k}]"))
                ' Treats NULL and empty as equal after converting to nvarchar(200), so changing
                ' NULL to '' counts as no change.
                Dim changed = String.Join(" OR ", textColumns.Select(Function(c) $"ISNULL(CONVERT(nvarchar(200),i.[{c}]),N'')<>ISNULL(CONVERT(nvarchar(200),d.[{c}]),N'')"))
                ' With two columns the first is used unless it is blank after trimming. For
                ' example, ClosedByUserID = '' and ClosedByUserName = 'Ali' resolve by 'Ali'.
                Dim textExpression = If(textColumns.Count = 1, $"i.[{textColumns(0)}]", $"COALESCE(NULLIF(LTRIM(RTRIM(i.[{textColumns(0)}])),N''),i.[{textColumns(1)}])")
                ' When every source column is blank, the CASE below has no ELSE, so the id column
                ' is set back to NULL.
                Dim hasText = String.Join(" OR ", textColumns.Select(Function(c) $"NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(200),i.[{c}]))),N'') IS NOT NULL"))
                ' The lookup expression is built against the inserted row, and @emp comes from the
                ' trigger's own DECLARE.
                Dim actorExpression = If(actor.FromSession, $"COALESCE(@emp,{EmployeeLookupSql(textExpression)})", EmployeeLookupSql(textExpression))
                ' UPDATE(col) is true only when the statement's column list includes a source
                ' column, so writes that touch other columns leave the id untouched.
                assignments.Append(" IF " & String.Join(" OR ", textColumns.Select(Function(c) $"UPDATE([{c}])")) & vbCrLf)
                assignments.Append($"  UPDATE t SET t.[{actor.IdColumn}]=CASE WHEN {hasText} THEN {actorExpression} END" & vbCrLf)
                assignments.Append($"  FROM dbo.[{table}] t JOIN inserted i ON {tupleJoin} LEFT JOIN deleted d ON {newTupleJoin}" & vbCrLf)
                ' A missing deleted row means an insert, so the id is always set on insert; on
                ' update only rows whose source text actually changed are rewritten.
                assignments.Append($"  WHERE d.[{pk(0)}] IS NULL OR {changed};" & vbCrLf)
            Next
            If assignments.Length = 0 Then Continue For

            ' The nest-level check stops the trigger's own UPDATE of the table from running its
            ' body again. @emp is read once per statement from APP_NAME().
            Dim sql = "CREATE TRIGGER dbo.[TR_" & table & "_UserTrack_v1] ON dbo.[" & table & "] AFTER INSERT, UPDATE AS" & vbCrLf &
                "BEGIN" & vbCrLf &
                " SET NOCOUNT ON;" & vbCrLf &
                " IF TRIGGER_NESTLEVEL(@@PROCID) > 1 RETURN;" & vbCrLf &
                " DECLARE @emp int = " & ByEmployeeDefaultSql & ";" & vbCrLf &
                assignments.ToString() &
                "END"
            Using cmd As New SqlCommand(sql, cn)
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Runs on the background connection; all steps share its session because the #EmployeeNames
    ''' table built here is used by every TEXT batch.
    ''' </summary>
    Private Sub BackfillUserTracking(cn As SqlConnection)
        ' ترقية أولى فقط: المصدر التاريخي كان اسمياً لا رقمياً في أغلب البرنامج.
        ' بعدها تقوم الـ Triggers ودالة APP_NAME بتوثيق الحدث مباشرةً.
        Dim hasEmployeeMap As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.Employee',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.Registration',N'U') IS NOT NULL THEN 1 ELSE 0 END", cn)
            hasEmployeeMap = CInt(cmd.ExecuteScalar()) = 1
        End Using
        ' Without both tables the name map cannot be built, so nothing is filled and no version is
        ' stored.
        If Not hasEmployeeMap Then Exit Sub

        ' Creates the single-row state table (the CHECK forces ID = 1) on first run and reads the
        ' stored version; a missing row reads as 0.
        Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.UserTrackingState',N'U') IS NULL CREATE TABLE dbo.UserTrackingState(ID int PRIMARY KEY CHECK(ID=1),BackfillVersion int NOT NULL,BackfilledAt datetime NULL);" & vbLf &
                                     "SELECT ISNULL((SELECT BackfillVersion FROM dbo.UserTrackingState WHERE ID=1),0);", cn)
            If CInt(cmd.ExecuteScalar()) >= 1 Then Exit Sub
        End Using

        ' Builds a name-to-employee map where each trimmed name appears once. Ties are broken by
        ' non-deleted first, then ProgramUserID over Registration.UserID over FullName, then the
        ' lowest id. For example, 'sara' as the ProgramUserID of deleted employee 5 and the
        ' FullName of active employee 9 maps to 9.
        Using cmd As New SqlCommand("IF OBJECT_ID('tempdb..#EmployeeNames') IS NOT NULL DROP TABLE #EmployeeNames;" & vbLf &
                                     "CREATE TABLE #EmployeeNames(Name nvarchar(200) COLLATE DATABASE_DEFAULT NOT NULL PRIMARY KEY, EmployeeID int NOT NULL);" & vbLf &
                                     "WITH n AS (" & vbLf &
                                     " SELECT LTRIM(RTRIM(e.ProgramUserID)) AS Name, e.EmployeeID, ISNULL(e.IsDeleted,0) AS Deleted, 0 AS Rank FROM dbo.Employee e" & vbLf &
                                     " UNION ALL SELECT LTRIM(RTRIM(r.UserID)), e.EmployeeID, ISNULL(e.IsDeleted,0), 1 FROM dbo.Employee e JOIN dbo.Registration r ON r.ID=e.RegistrationID" & vbLf &
                                     " UNION ALL SELECT LTRIM(RTRIM(e.FullName)), e.EmployeeID, ISNULL(e.IsDeleted,0), 2 FROM dbo.Employee e)" & vbLf &
                                     "INSERT #EmployeeNames(Name,EmployeeID)" & vbLf &
                                     "SELECT Name, EmployeeID FROM (SELECT Name, EmployeeID, ROW_NUMBER() OVER(PARTITION BY Name ORDER BY Deleted, Rank, EmployeeID) AS Pick FROM n WHERE ISNULL(Name,N'')<>N'') x WHERE Pick=1;", cn)
            cmd.ExecuteNonQuery()
        End Using

        ' Set to False by any failed column; the version is then not stored, so the whole pass
        ' reruns in a later session. Rows already filled are skipped by the IS NULL filters.
        Dim previousQueueOK As Boolean = True
        For Each source In CreatorSources
            Dim split = source.Split("|"c)
            Dim table = split(0)
            Dim priorities As New List(Of KeyValuePair(Of String, String))
            ' Splits only at commas followed by TEXT: or ID:, so commas inside expressions such as
            ' the CHARINDEX calls stay intact. Because the pattern has a capture group,
            ' Regex.Split also returns the captured word: "ID:t.EmployeeID,TEXT:t.EmployeeSerial"
            ' gives "ID:t.EmployeeID", "TEXT", "TEXT:t.EmployeeSerial".
            For Each entry In Regex.Split(source.Substring(table.Length + 1), ",(?=(TEXT|ID):)")
                ' Drops the captured group words that Regex.Split inserts between pieces.
                If entry = "TEXT" OrElse entry = "ID" Then Continue For
                Dim colon = entry.IndexOf(":"c)
                priorities.Add(New KeyValuePair(Of String, String)(entry.Substring(0, colon), entry.Substring(colon + 1)))
            Next
            ' Sources run in listed order, and each fills only rows still NULL, so an earlier
            ' source takes priority over later ones.
            For Each priority In priorities
                If Not BackfillColumn(cn, table, ByEmployeeColumn, priority.Key, priority.Value) Then previousQueueOK = False
            Next
        Next
        ' Each text column of an actor is tried in turn, so the first column that resolves fills
        ' the id and later columns only cover the remaining NULL rows.
        For Each actor In TriggerActors
            For Each textColumn In actor.TextColumns
                If Not BackfillColumn(cn, actor.Table, actor.IdColumn, "TEXT", "t.[" & textColumn & "]") Then previousQueueOK = False
            Next
        Next
        For Each source In InlineActorSources
            Dim split = source.Split("|"c)
            If Not BackfillColumn(cn, split(0), split(1), "TEXT", split(2)) Then previousQueueOK = False
        Next

        If previousQueueOK Then
            ' Upsert of the single state row: it updates if the row exists, otherwise inserts it.
            Using cmd As New SqlCommand("UPDATE dbo.UserTrackingState SET BackfillVersion=@v,BackfilledAt=GETDATE() WHERE ID=1; IF @@ROWCOUNT=0 INSERT dbo.UserTrackingState(ID,BackfillVersion,BackfilledAt) VALUES(1,@v,GETDATE());", cn)
                cmd.Parameters.AddWithValue("@v", BackfillVersion)
                cmd.ExecuteNonQuery()
            End Using
        End If
    End Sub

    Private Function BackfillColumn(cn As SqlConnection, table As String, target As String, kind As String, expression As String) As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo." & table &
                                     "',N'U') IS NULL THEN 0 ELSE 1 END", cn)
            ' A missing table counts as success so it does not block marking the
            ' backfill done.
            If CInt(cmd.ExecuteScalar()) = 0 Then Return True
        End Using
        ' Every column referenced as t.X or t.[X] must exist; if any is missing, this source is
        ' skipped but still counts as success, so an absent optional column never blocks the
        ' version.
        For Each ref As Match In Regex.Matches(expression, "t\.\[?(\w+)\]?")
            Using cmd As New SqlCommand("SELECT COL_LENGTH(N'dbo." & table & "',N'" & ref.Groups(1).Value & "')", cn)
                If IsDBNull(cmd.ExecuteScalar()) Then Return True
            End Using
        Next
        ' A missing target column means the schema step has not completed yet, so the state stays
        ' unmarked and the pass reruns next session.
        Using cmd As New SqlCommand("SELECT COL_LENGTH(N'dbo." & table & "',N'" & target & "')", cn)
            If IsDBNull(cmd.ExecuteScalar()) Then Return False
        End Using

        Dim triggers As New List(Of String)
        ' Collects the enabled triggers to switch off during the batches. The module's own
        ' tracking triggers are excluded and stay on, which is harmless because the update never
        ' sets their text columns, so their UPDATE() checks are false.
        Using cmd As New SqlCommand("SELECT name FROM sys.triggers WHERE parent_id=OBJECT_ID(N'dbo." & table & "') AND is_disabled=0 AND name NOT LIKE N'TR[_]%[_]UserTrack[_]v%'", cn)
            Using dr = cmd.ExecuteReader()
                While dr.Read() : triggers.Add(dr.GetString(0)) : End While
            End Using
        End Using

        Dim updateSql As String
        ' An ID source copies the value directly, but only when it names an existing employee; a
        ' TEXT source maps through #EmployeeNames after trimming.
        If kind = "ID" Then
            updateSql = "UPDATE TOP (" & BackfillBatch & ") t SET [" & target & "]=" & expression &
                " FROM dbo.[" & table & "] t WHERE t.[" & target & "] IS NULL AND " & expression &
                " IS NOT NULL AND EXISTS (SELECT 1 FROM dbo.Employee e WHERE e.EmployeeID=" & expression & ")"
        Else
            updateSql = "UPDATE TOP (" & BackfillBatch & ") t SET [" & target &
                "]=m.EmployeeID FROM dbo.[" & table &
                "] t JOIN #EmployeeNames m ON m.Name=LTRIM(RTRIM(CONVERT(nvarchar(200)," & expression &
                "))) WHERE t.[" & target & "] IS NULL"
        End If

        ' Disabling and re-enabling run in the same command and transaction as the update, so the
        ' other triggers on the table do not fire for backfilled rows.
        Dim disableSql = String.Concat(triggers.Select(Function(n) "DISABLE TRIGGER [" & n & "] ON dbo.[" & table & "]; "))
        Dim enableSql = String.Concat(triggers.Select(Function(n) "ENABLE TRIGGER [" & n & "] ON dbo.[" & table & "]; "))
        Try
            ' Repeats batches until one touches fewer rows than BackfillBatch. For example,
            ' 120,000 matching rows take 50,000, 50,000, then 20,000 and stop. Rows that can never
            ' match are excluded by the join or EXISTS, so the loop ends.
            Do
                Using tx = cn.BeginTransaction()
                    Using cmd As New SqlCommand(disableSql & updateSql & "; DECLARE @affected int=@@ROWCOUNT; " & enableSql & "SELECT @affected;", cn, tx)
                        ' Each batch may update up to 50,000 rows, so the timeout is set to ten
                        ' minutes.
                        cmd.CommandTimeout = 600
                        Dim affected As Integer = CInt(cmd.ExecuteScalar())
                        ' Each batch commits separately, so a later failure keeps the batches
                        ' already done.
                        tx.Commit()
                        If affected < BackfillBatch Then Exit Do
                    End Using
                End Using
            Loop
            Return True
        Catch ex As Exception
            ' The failure is recorded and False is returned, so the caller skips storing the
            ' version while the remaining columns still run.
            OpenPerfTrace.LogLine("Background", "user tracking backfill: " & table & "." & target & " (" & kind & ") failed: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' يحدّد EmployeeID للمستخدم المعطى اعتماداً على Employee.ProgramUserID
    ''' ثم Registration.UserID. يعيد 0 إن لم يُعثر عليه.
    ''' </summary>
    Public Function ResolveEmployeeIdForUser(connectionString As String, userId As String) As Integer
        ' Returns 0 for a blank connection string or user, a missing Employee table, no match, or
        ' any error; callers must treat 0 as not found.
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(userId) Then Return 0
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand(
                    "IF OBJECT_ID(N'dbo.Employee',N'U') IS NULL SELECT 0 ELSE" & vbLf &
                    "SELECT ISNULL((SELECT TOP (1) e.EmployeeID FROM dbo.Employee e" & vbLf &
                    " LEFT JOIN dbo.Registration r ON r.ID = e.RegistrationID" & vbLf &
                    " WHERE ISNULL(e.IsDeleted,0) = 0 AND (LTRIM(RTRIM(ISNULL(e.ProgramUserID,N''))) = @u OR LTRIM(RTRIM(ISNULL(r.UserID,N''))) = @u)" & vbLf &
                    " ORDER BY CASE WHEN LTRIM(RTRIM(ISNULL(e.ProgramUserID,N''))) = @u THEN 0 ELSE 1 END, e.EmployeeID), 0)", cn)
                    ' The trimmed user is passed as a parameter and compared with trimmed column
                    ' values, so surrounding spaces on either side do not prevent a match.
                    cmd.Parameters.AddWithValue("@u", userId.Trim())
                    Return Convert.ToInt32(cmd.ExecuteScalar())
                End Using
            End Using
        Catch
            Return 0
        End Try
        Return 0
    End Function

    ''' <summary>عند ترقية/تهيئة قاعدة بيانات، يرقّم كود الموظف الاحتياطي (ADMIN) بـ EmployeeID.</summary>
    Public Sub NumberSeededAdminEmployeeCode(connectionString As String)
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' Replaces the code 'ADMIN' with the employee's own id as text, unless another
                ' employee already has that code. For example, employee 1 with code ADMIN becomes
                ' '1' only if no other employee holds code '1'. Running it again changes nothing.
                Using cmd As New SqlCommand(
                    "IF OBJECT_ID(N'dbo.Employee',N'U') IS NOT NULL" & vbLf &
                    "UPDATE e SET EmployeeCode = CONVERT(nvarchar(30), e.EmployeeID)" & vbLf &
                    "FROM dbo.Employee e" & vbLf &
                    "WHERE LTRIM(RTRIM(ISNULL(e.EmployeeCode,N''))) = N'ADMIN'" & vbLf &
                    "  AND NOT EXISTS (SELECT 1 FROM dbo.Employee o WHERE o.EmployeeID <> e.EmployeeID AND LTRIM(RTRIM(ISNULL(o.EmployeeCode,N''))) = CONVERT(nvarchar(30), e.EmployeeID));", cn)
                    ' Errors are swallowed by the empty Catch below, so a failure leaves codes
                    ' unchanged without notice.
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

End Module

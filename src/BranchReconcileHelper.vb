' Compares a branch database with its copy on the main (HQ) server and provides recovery tools for
' the branch sync queues. GetBranchHqContext resolves the HQ connection from the branch's sync
' profile; CompareDailySales and CompareBalances need that context, query both servers and merge
' the results by day or by product. The outbox and purge routines work only on the branch's own
' SyncOutbox, SyncInbox and related tables, passing the status values 0 for pending, 2 for
' completed and 3 for failed. The small classes declared first carry the results back to the
' caller.
Imports System.Data.SqlClient

Public Class BranchReconcileDayRow
    Public Property Day As Date
    Public Property BranchCount As Integer
    Public Property BranchTotal As Decimal
    Public Property HqCount As Integer
    Public Property HqTotal As Decimal

    Public ReadOnly Property IsMatched As Boolean
        Get
            ' A day matches only when the invoice counts are equal and the totals differ by less
            ' than 0.01; 12 invoices at 1500.004 against 12 at 1500.00 match, while 12 against 11
            ' never do.
            Return BranchCount = HqCount AndAlso Math.Abs(BranchTotal - HqTotal) < 0.01D
        End Get
    End Property
End Class

Public Class BranchOutboxStatus
    Public Property PendingCount As Integer
    Public Property FailedCount As Integer
    ''' <summary>
    ''' Stays Nothing when no completed outbox row without an error exists.
    ''' </summary>
    Public Property LastSuccessAt As Date?
    Public Property LastError As String = ""
End Class

Public Class BranchBalanceCheckResult
    Public Property ProductsChecked As Integer
    Public Property MismatchCount As Integer
    Public Property MissingAtHqCount As Integer
End Class

''' <summary>
''' أدوات تشخيص ومطابقة قاعدة بيانات الفرع مع قاعدة بيانات المستودع الرئيسي.
''' الهدف: عند أي مشكلة في قيود المخزون بين الفرع والرئيسي يظهر الفرق بأرقام واضحة
''' (عدد الفواتير / أصناف الحركة) على مستوى كل يوم، فنعرف آخر يوم توقفت فيه المطابقة.
''' </summary>
Public Module BranchReconcileHelper

    Public Class BranchHqContext
        Public Property BranchWarehouseID As Integer
        Public Property BranchWarehouseName As String = ""
        Public Property HqServerAddress As String = ""
        Public Property HqConnectionString As String = ""
    End Class

#Region "Sales reconcile by day"

    ''' <summary>
    ''' Returns Nothing when the database is not an external branch, has no sync profile or a
    ''' warehouse ID of 0 or less, or has no master target with a non-blank server address; the
    ''' comparison methods dereference the context, so callers must check for Nothing first.
    ''' </summary>
    Public Function GetBranchHqContext(connectionString As String) As BranchHqContext
        If Not BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString) Then Return Nothing

        Dim profile = BranchSyncHelper.GetSyncClientProfile(connectionString)
        Dim hqTarget As ExternalWarehouseSyncTarget = Nothing
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            hqTarget = BranchProductBalanceHelper.ResolveMasterReplicationTarget(cn, Nothing)
        End Using

        If profile Is Nothing OrElse profile.BranchWarehouseID <= 0 OrElse hqTarget Is Nothing OrElse
           hqTarget.ServerAddress.Trim() = "" Then
            Return Nothing
        End If

        Return New BranchHqContext With {
            .BranchWarehouseID = profile.BranchWarehouseID,
            .BranchWarehouseName = profile.BranchWarehouseName,
            .HqServerAddress = hqTarget.ServerAddress.Trim(),
            .HqConnectionString = BranchSyncDispatcherHelper.BuildTargetConnectionString(connectionString, hqTarget.ServerAddress.Trim())
        }
    End Function

    ''' <summary>
    ''' يقارن عدد وإجمالي الفواتير (حالة مفوترة) المسجلة على الفرع مع تلك المسجلة في
    ''' نسخة الفرع الموجودة على المستودع (RepSalesHeader) لكل يوم. أي يوم يختلف = أرقام
    ''' لا تتطابق ⇒ منه تنزل "بداية المشكلة".
    ''' </summary>
    Public Function CompareDailySales(connectionString As String, context As BranchHqContext,
                                      fromDate As Date, toDate As Date) As List(Of BranchReconcileDayRow)

        ' The SortedDictionary keeps the returned list in date order; a day that appears on only
        ' one server still gets a row, with zeros on the other side, so it shows as unmatched.
        Dim byDay As New SortedDictionary(Of Date, BranchReconcileDayRow)

        Using branchCn As New SqlConnection(connectionString)
            branchCn.Open()
            Using cmd As New SqlCommand("
SELECT CAST(InvoiceDate AS DATE) AS D, COUNT(*) AS C, CAST(ISNULL(SUM(GrandTotal), 0) AS DECIMAL(18,4)) AS T
FROM dbo.InvoiceInfo
WHERE InvoiceStatus = 1 AND InvoiceDate >= @From AND InvoiceDate < @To
GROUP BY CAST(InvoiceDate AS DATE)", branchCn)
                cmd.Parameters.AddWithValue("@From", fromDate.Date)
                ' The exclusive upper bound of the next midnight includes all of toDate; from day
                ' 1 to day 3 this selects InvoiceDate from day 1 00:00 up to, but not including,
                ' day 4 00:00.
                cmd.Parameters.AddWithValue("@To", toDate.Date.AddDays(1))
                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        ' Branch figures create the day rows first; the HQ pass below fills the
                        ' same objects through GetDay.
                        Dim row = GetDay(byDay, Convert.ToDateTime(rdr("D")).Date)
                        row.BranchCount = Convert.ToInt32(rdr("C"))
                        row.BranchTotal = Convert.ToDecimal(rdr("T"))
                    End While
                End Using
            End Using
        End Using

        Using hqCn As New SqlConnection(context.HqConnectionString)
            hqCn.Open()
            ' RepSalesHeader موجود في نسخة الفرع على المستودع.
            Using cmd As New SqlCommand("
IF OBJECT_ID(N'dbo.RepSalesHeader', N'U') IS NOT NULL
SELECT CAST(InvoiceDate AS DATE) AS D, COUNT(*) AS C, CAST(ISNULL(SUM(GrandTotal), 0) AS DECIMAL(18,4)) AS T
FROM dbo.RepSalesHeader
WHERE SourceWarehouseID = @Branch AND InvoiceStatus = 1 AND InvoiceDate >= @From AND InvoiceDate < @To
GROUP BY CAST(InvoiceDate AS DATE)", hqCn)
                ' Only rows copied from this branch's warehouse are counted, so data from other
                ' branches on the same HQ server is excluded.
                cmd.Parameters.AddWithValue("@Branch", context.BranchWarehouseID)
                cmd.Parameters.AddWithValue("@From", fromDate.Date)
                cmd.Parameters.AddWithValue("@To", toDate.Date.AddDays(1))
                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        Dim row = GetDay(byDay, Convert.ToDateTime(rdr("D")).Date)
                        row.HqCount = Convert.ToInt32(rdr("C"))
                        row.HqTotal = Convert.ToDecimal(rdr("T"))
                    End While
                End Using
            End Using
        End Using

        Return byDay.Values.ToList()
    End Function

    ''' <summary>
    ''' Get-or-create lookup, so both query passes write into one shared row per calendar day.
    ''' </summary>
    Private Function GetDay(days As SortedDictionary(Of Date, BranchReconcileDayRow), day As Date) As BranchReconcileDayRow
        Dim row As BranchReconcileDayRow = Nothing
        If Not days.TryGetValue(day, row) Then
            row = New BranchReconcileDayRow With {.Day = day}
            days(day) = row
        End If
        Return row
    End Function

#End Region

#Region "Stock balance comparison"

    ''' <summary>
    ''' يقارن رصيد كل صنف بين الفرع (StockMovement) والرئيسي (BranchProductBalance)
    ''' ويعدد الفروق. أي فرق هنا يعني وجود حركة مخزون في الفرع لم تصل للرئيسي
    ''' ⇒ يحتاج "إعادة بناء الرصيد".
    ''' </summary>
    Public Function CompareBalances(connectionString As String, context As BranchHqContext) As BranchBalanceCheckResult
        ' A branch balance is the sum of SignedQty over every movement of the product; rows with a
        ' NULL ProductID are skipped.
        Dim branchQty As New Dictionary(Of Integer, Decimal)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(
                "SELECT ProductID, CAST(SUM(ISNULL(SignedQty, 0)) AS DECIMAL(18,4)) AS Qty FROM dbo.StockMovement GROUP BY ProductID", cn)
                ' The longer timeout allows for aggregating the whole StockMovement table without
                ' any filter.
                cmd.CommandTimeout = 120
                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        If Not TypeOf rdr("ProductID") Is DBNull Then
                            branchQty(Convert.ToInt32(rdr("ProductID"))) = Convert.ToDecimal(rdr("Qty"))
                        End If
                    End While
                End Using
            End Using
        End Using

        Dim hqQty As New Dictionary(Of Integer, Decimal)
        Using cn As New SqlConnection(context.HqConnectionString)
            cn.Open()
            ' Only this branch's rows with LocalWarehouseID 0 and an empty Barcode are read; if
            ' the table is missing, hqQty stays empty and every branch product counts as missing
            ' at HQ.
            Using cmd As New SqlCommand("
IF OBJECT_ID(N'dbo.BranchProductBalance', N'U') IS NOT NULL
SELECT ProductID, Qty FROM dbo.BranchProductBalance
WHERE BranchWarehouseID = @Branch AND LocalWarehouseID = 0 AND Barcode = N''", cn)
                cmd.Parameters.AddWithValue("@Branch", context.BranchWarehouseID)
                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        hqQty(Convert.ToInt32(rdr("ProductID"))) = Convert.ToDecimal(rdr("Qty"))
                    End While
                End Using
            End Using
        End Using

        ' ProductsChecked counts branch products only; a product that exists only in the HQ
        ' balance is never counted or compared.
        Dim result As New BranchBalanceCheckResult With {.ProductsChecked = branchQty.Count}
        For Each kvp In branchQty
            Dim hq As Decimal
            If Not hqQty.TryGetValue(kvp.Key, hq) Then
                result.MissingAtHqCount += 1
            ElseIf Math.Abs(hq - kvp.Value) > 0.0001D Then
                result.MismatchCount += 1
            End If
        Next
        Return result
    End Function

#End Region

#Region "Outbox / recovery utilities"

    Public Function GetOutboxStatus(connectionString As String) As BranchOutboxStatus
        Dim status As New BranchOutboxStatus

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' One round trip returns a single row of four scalar subqueries; COUNT always yields a
            ' number, while MAX and TOP 1 yield NULL when no rows qualify.
            Using cmd As New SqlCommand("
SELECT
    (SELECT COUNT(*) FROM dbo.SyncOutbox WHERE Status = @Pending) AS PendingCount,
    (SELECT COUNT(*) FROM dbo.SyncOutbox WHERE Status = @Failed) AS FailedCount,
    (SELECT MAX(LastAttemptAt) FROM dbo.SyncOutbox WHERE Status = @Completed AND LastError IS NULL) AS LastSuccessAt,
    (SELECT TOP 1 LastError FROM dbo.SyncOutbox WHERE Status = @Failed ORDER BY UpdatedAt DESC) AS LastError", cn)
                ' These values must match the Status codes that the sync queue writes to
                ' SyncOutbox; RetryFailedOutbox and PurgeOldSyncRows use the same numbers.
                cmd.Parameters.AddWithValue("@Pending", 0)
                cmd.Parameters.AddWithValue("@Failed", 3)
                cmd.Parameters.AddWithValue("@Completed", 2)
                Using rdr = cmd.ExecuteReader()
                    If rdr.Read() Then
                        status.PendingCount = Convert.ToInt32(rdr("PendingCount"))
                        status.FailedCount = Convert.ToInt32(rdr("FailedCount"))
                        If Not TypeOf rdr("LastSuccessAt") Is DBNull Then
                            status.LastSuccessAt = Convert.ToDateTime(rdr("LastSuccessAt"))
                        End If
                        ' LastError comes from the most recently updated failed row, or is empty
                        ' when there is none.
                        status.LastError = If(TypeOf rdr("LastError") Is DBNull, "", rdr("LastError").ToString())
                    End If
                End Using
            End Using
        End Using

        Return status
    End Function

    ''' <summary>
    ''' إعادة طابور إرسال المبيعات عن كل فاتورة (حالة 1 أو 2) داخل نطاق زمني،
    ''' وإرجاع عدد الفواتير التي أُضيفت للطابور.
    ''' </summary>
    Public Function ResendSalesForPeriod(connectionString As String, fromDate As Date, toDate As Date,
                                         Optional progress As Action(Of Integer, Integer) = Nothing) As Integer
        ' All IDs are read and the connection is closed before queueing starts, so the reader is
        ' not held open during the per-invoice calls.
        Dim invoiceIds As New List(Of Integer)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT Inv_ID FROM dbo.InvoiceInfo WHERE InvoiceStatus IN (1, 2) AND InvoiceDate >= @From AND InvoiceDate < @To ORDER BY Inv_ID", cn)
                cmd.Parameters.AddWithValue("@From", fromDate.Date)
                cmd.Parameters.AddWithValue("@To", toDate.Date.AddDays(1))
                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        invoiceIds.Add(Convert.ToInt32(rdr(0)))
                    End While
                End Using
            End Using
        End Using

        Dim queued As Integer = 0
        For i As Integer = 0 To invoiceIds.Count - 1
            ' The result counts only invoices for which QueueSalesRepSync returned a positive
            ' value, so it can be lower than the number of invoices found.
            If BranchOperationalSyncHelper.QueueSalesRepSync(connectionString, invoiceIds(i), Nothing) > 0 Then queued += 1
            ' Progress is reported on the first invoice, on every 50th and on the last; 120
            ' invoices produce callbacks at 1, 51, 101 and 120.
            If progress IsNot Nothing AndAlso (i Mod 50 = 0 OrElse i = invoiceIds.Count - 1) Then
                progress(i + 1, invoiceIds.Count)
            End If
        Next
        Return queued
    End Function

    ''' <summary>
    ''' إعادة ضبط العلامة المائية للأرصدة في الفرع حتى تعاد مزامنة الأرصدة من أول حركة.
    ''' لا ترسل بيانات — الإرسال نفسه يتم عبر جدولة/دفع طابور المزامنة.
    ''' </summary>
    Public Sub ResetBranchBalanceWatermark(connectionString As String)
        ' If the balance schema cannot be ensured, the method returns without touching the
        ' watermark.
        If Not BranchProductBalanceHelper.EnsureBranchProductBalanceSchema(connectionString, True) Then Return

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Only the single row with ID 1 is reset; if that row does not exist, the UPDATE
            ' changes nothing and no error is raised.
            Using cmd As New SqlCommand("UPDATE dbo.BranchBalanceWatermark SET LastMovementID = 0, UpdatedAt = GETDATE() WHERE ID = 1", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' إزالة صفوف المزامنة القديمة المنجزة لتقليل حجم الجداول.
    ''' يحفظ السجلات الحديثة فقط ليبقى الطابور سهل الفحص كطبقة انتظار مؤقتة.
    ''' </summary>
    Public Sub PurgeOldSyncRows(connectionString As String, Optional keepDays As Integer = 30)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
DECLARE @Cutoff DATETIME = DATEADD(DAY, -@KeepDays, GETDATE());
DECLARE @PayloadCutoff DATETIME = DATEADD(DAY, -2, GETDATE());
UPDATE TOP (20000) dbo.SyncOutbox SET Payload = NULL WHERE Status = @Completed AND Payload IS NOT NULL AND ISNULL(UpdatedAt, CreatedAt) < @PayloadCutoff;
UPDATE TOP (20000) dbo.SyncInbox SET Payload = NULL WHERE Status = @Completed AND Payload IS NOT NULL AND ISNULL(ProcessedAt, CreatedAt) < @PayloadCutoff;
DELETE TOP (20000) FROM dbo.SyncDispatchLog WHERE CreatedAt < @Cutoff;
DELETE TOP (20000) FROM dbo.SyncOutbox WHERE Status = @Completed AND ISNULL(UpdatedAt, CreatedAt) < @Cutoff;
DELETE TOP (20000) FROM dbo.SyncInbox WHERE Status = @Completed AND ISNULL(ProcessedAt, CreatedAt) < @Cutoff;", cn)
                cmd.CommandTimeout = 120
                cmd.Parameters.AddWithValue("@KeepDays", Math.Max(1, keepDays))
                cmd.Parameters.AddWithValue("@Completed", 2)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' إعادة محاولة جميع العناصر الفاشلة في الـ Outbox.
    ''' </summary>
    Public Function RetryFailedOutbox(connectionString As String) As Integer
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(
                "UPDATE dbo.SyncOutbox SET Status = @Pending, NextAttemptAt = NULL, UpdatedAt = GETDATE() WHERE Status = @Failed", cn)
                cmd.Parameters.AddWithValue("@Pending", 0)
                cmd.Parameters.AddWithValue("@Failed", 3)
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

#End Region

End Module

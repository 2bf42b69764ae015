' Turns sync entity codes and status numbers into Arabic display labels, and reads and resets the
' SyncOutbox and SyncInbox queues for a history screen. Every query shares one status scheme: 0
' waiting, 1 in progress, 2 done and 3 failed, which GetSyncStatusName labels. LoadSyncHistory and
' LoadSyncSummary call EnsureBranchSyncSchema before querying. GetSyncDispatchAttempts and
' RetryFailedInbox do not, so they need those tables to exist already.
Imports System.Data.SqlClient

Public Module SyncHistoryHelper

    ''' <summary>
    ''' The code is trimmed before matching, but an unknown code comes back exactly as passed,
    ''' untrimmed. A null input comes back as Nothing.
    ''' </summary>
    Public Function GetSyncEntityTypeName(ByVal entityType As String) As String
        Select Case (If(entityType, "")).Trim()
            Case "SalesRep" : Return "فاتورة بيع"
            Case "PurchaseRep" : Return "فاتورة شراء"
            Case "PosShiftRep" : Return "إغلاق شيفت"
            Case "BranchDocRep" : Return "مستند (مرتجع شراء / مصروف / سداد / تحصيل)"
            Case "BranchProductBalance" : Return "رصيد صنف"
            Case "BranchFinanceBalance" : Return "رصيد خزنة"
            Case "BranchCashTransfer" : Return "تحويل نقدية"
            Case "BranchStockTransfer" : Return "تحويل أصناف"
            Case "BranchStockRequest" : Return "طلب أصناف"
            Case "ProductMaster" : Return "كارت صنف"
            Case "CustomerMaster" : Return "كارت عميل"
            Case "SupplierMaster" : Return "كارت مورد"
            Case "EmployeeMaster" : Return "موظف"
            Case "SecurityRole" : Return "دور وصلاحيات"
            Case "FinanceAccountMaster" : Return "خزنة / حساب مالي"
            Case "CategoryMaster" : Return "مجموعة أصناف"
            Case "SubCategoryMaster" : Return "مجموعة فرعية"
            Case "UnitMaster" : Return "وحدة"
            Case "WarehouseMaster" : Return "مخزن"
            Case Else : Return entityType
        End Select
    End Function

    ''' <summary>
    ''' Codes 0 and 2 get different wording for outgoing and incoming rows. Any other value comes
    ''' back as its number, so 7 gives "7".
    ''' </summary>
    Public Function GetSyncStatusName(ByVal status As Integer, ByVal outgoing As Boolean) As String
        Select Case status
            Case 0 : Return If(outgoing, "مستني الإرسال", "مستني التطبيق")
            Case 1 : Return "جاري"
            Case 2 : Return If(outgoing, "اتبعت", "اتطبق")
            Case 3 : Return "فشل"
            Case Else : Return status.ToString()
        End Select
    End Function

    ''' <summary>
    ''' An empty direction returns both queues, while "OUT" or "IN" returns only one. A negative
    ''' status or an empty entityType turns that filter off. Only the 3000 newest rows are returned.
    ''' Incoming rows report 0 attempts.
    ''' </summary>
    Public Function LoadSyncHistory(ByVal connectionString As String, ByVal direction As String, ByVal status As Integer, ByVal entityType As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal search As String) As DataTable
        BranchSyncHelper.EnsureBranchSyncSchema(connectionString)
        Dim dt As New DataTable()
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlCommand("
SELECT TOP (3000) * FROM (
    SELECT N'OUT' AS Direction, o.OutboxID AS ID, o.CreatedAt, o.EntityType, o.EntityKey, o.OperationType,
           ISNULL(o.TargetWarehouseName, N'') AS OtherPlace, o.Status, o.RetryCount AS Attempts,
           o.LastAttemptAt AS DoneAt, o.LastError, DATALENGTH(o.Payload) AS Size
    FROM dbo.SyncOutbox o
    WHERE @Dir IN (N'', N'OUT')
    UNION ALL
    SELECT N'IN', i.InboxID, i.CreatedAt, i.EntityType, i.EntityKey, i.OperationType,
           ISNULL(i.SourceWarehouseName, N''), i.Status, 0,
           i.ProcessedAt, i.LastError, DATALENGTH(i.Payload)
    FROM dbo.SyncInbox i
    WHERE @Dir IN (N'', N'IN')
) h
WHERE h.CreatedAt >= @From AND h.CreatedAt < DATEADD(DAY, 1, @To)
  AND (@Status < 0 OR h.Status = @Status)
  AND (@Type = N'' OR h.EntityType = @Type)
  AND (@Search = N'' OR h.EntityKey LIKE @Like OR h.OtherPlace LIKE @Like OR h.LastError LIKE @Like)
ORDER BY h.CreatedAt DESC, h.ID DESC", conn)
                cmd.CommandTimeout = 60
                cmd.Parameters.AddWithValue("@Dir", If(direction, ""))
                cmd.Parameters.AddWithValue("@Status", status)
                cmd.Parameters.AddWithValue("@Type", If(entityType, ""))
                ' Both dates lose their time of day, and the query stops before the day after @To.
                ' So toDate 5 March 14:30 takes in every row created before 6 March 00:00.
                cmd.Parameters.Add("@From", SqlDbType.DateTime).Value = fromDate.Date
                cmd.Parameters.Add("@To", SqlDbType.DateTime).Value = toDate.Date
                ' A search that is null or only spaces becomes empty, and an empty @Search turns
                ' off the text filter.
                Dim s As String = (If(search, "")).Trim()
                cmd.Parameters.AddWithValue("@Search", s)
                ' LIKE wildcards are wrapped in brackets so they match literally, so "50%" finds
                ' only the text "50%". "[" is escaped first, otherwise the brackets added for %
                ' and _ would be escaped again.
                cmd.Parameters.AddWithValue("@Like", "%" & s.Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]") & "%")
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' "Waiting" counts statuses 0 and 1, and "failed" counts status 3. LastSent and LastReceived
    ''' are the latest completion times of done rows, or DBNull when no row is done.
    ''' </summary>
    Public Function LoadSyncSummary(ByVal connectionString As String) As DataRow
        BranchSyncHelper.EnsureBranchSyncSchema(connectionString)
        Dim dt As New DataTable()
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlCommand("
SELECT
 (SELECT COUNT(*) FROM dbo.SyncOutbox WHERE Status IN (0,1)) AS OutWaiting,
 (SELECT COUNT(*) FROM dbo.SyncOutbox WHERE Status = 3) AS OutFailed,
 (SELECT COUNT(*) FROM dbo.SyncInbox WHERE Status IN (0,1)) AS InWaiting,
 (SELECT COUNT(*) FROM dbo.SyncInbox WHERE Status = 3) AS InFailed,
 (SELECT MAX(LastAttemptAt) FROM dbo.SyncOutbox WHERE Status = 2) AS LastSent,
 (SELECT MAX(ProcessedAt) FROM dbo.SyncInbox WHERE Status = 2) AS LastReceived", conn)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        ' A SELECT made only of scalar subqueries always yields exactly one row, so Rows(0) exists
        ' even when both queues are empty.
        Return dt.Rows(0)
    End Function

    Public Function GetSyncDispatchAttempts(ByVal connectionString As String, ByVal outboxId As Integer) As DataTable
        Dim dt As New DataTable()
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' Rows come newest first by DispatchID, and a null target or error becomes an empty
            ' string.
            Using cmd As New SqlCommand("SELECT CreatedAt, AttemptNo, IsSuccess, ISNULL(TargetWarehouseName, N'') AS Target, ISNULL(ErrorMessage, N'') AS ErrorMessage FROM dbo.SyncDispatchLog WHERE OutboxID = @ID ORDER BY DispatchID DESC", conn)
                cmd.Parameters.AddWithValue("@ID", outboxId)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Every failed inbox row goes back to pending with its error cleared, so the next processing
    ''' pass picks it up again. The return value is the number of rows changed, and outbox rows are
    ''' left untouched.
    ''' </summary>
    Public Function RetryFailedInbox(ByVal connectionString As String) As Integer
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlCommand("UPDATE dbo.SyncInbox SET Status = @Pending, LastError = NULL WHERE Status = @Failed", conn)
                cmd.Parameters.AddWithValue("@Pending", 0)
                cmd.Parameters.AddWithValue("@Failed", 3)
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

End Module

' Records and checks the lifecycle of sales invoices in SQL Server. A schema upgrade adds
' editor-stamp columns and an audit table, and the helpers below write to them. Successful actions
' call WriteInvoiceLifecycleAudit inside the caller's transaction, pairing a before snapshot taken
' earlier with ReadInvoiceSnapshot against an after snapshot built from the same XML fragment.
' Failures are logged on a separate connection by RecordInvoiceFailure.
' DeleteCompletedSalesInvoice shows the required order: check revision, lock, snapshot, reverse,
' mark deleted, audit, commit.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Public Module InvoiceTracking

    ''' <summary>
    ''' Caches "DataSource|Database" keys where TrkLastEditedByEmployeeID is known to exist. Only
    ''' positive results are stored, so a database without the column is probed again on every audit
    ''' write until the column appears.
    ''' </summary>
    Private ReadOnly _editorColumnKnown As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Each step is guarded by COL_LENGTH or OBJECT_ID, so the batch can run repeatedly without
    ''' error. SQL errors propagate as exceptions; otherwise the function returns True.
    ''' </summary>
    Public Function UpgradeInvoiceTracking31(connectionString As String) As Boolean
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
IF COL_LENGTH('dbo.InvoiceInfo','LastEditedByUser') IS NULL ALTER TABLE dbo.InvoiceInfo ADD LastEditedByUser nvarchar(100) NULL;
IF COL_LENGTH('dbo.InvoiceInfo','LastEditedOnPC') IS NULL ALTER TABLE dbo.InvoiceInfo ADD LastEditedOnPC nvarchar(128) NULL;
IF COL_LENGTH('dbo.InvoiceInfo','LastEditedAt') IS NULL ALTER TABLE dbo.InvoiceInfo ADD LastEditedAt datetime NULL;
IF COL_LENGTH('dbo.InvoiceInfo','TrkLastEditedByEmployeeID') IS NULL ALTER TABLE dbo.InvoiceInfo ADD TrkLastEditedByEmployeeID int NULL;
IF OBJECT_ID('dbo.InvoiceLifecycleAudit','U') IS NULL
BEGIN
 CREATE TABLE dbo.InvoiceLifecycleAudit(
 AuditID bigint IDENTITY PRIMARY KEY,InvoiceID int NOT NULL,InvoiceNo nvarchar(100) NULL,
 ActionName nvarchar(100) NOT NULL,Succeeded bit NOT NULL,UserID nvarchar(100) NULL,
 PCName nvarchar(128) NOT NULL,ActionDate datetime NOT NULL DEFAULT GETDATE(),
 Revision bigint NULL,ExpectedRevision bigint NULL,WorkflowState int NULL,
 BeforeSnapshot xml NULL,AfterSnapshot xml NULL,ErrorMessage nvarchar(2000) NULL);
 CREATE INDEX IX_InvoiceLifecycleAudit_Invoice ON dbo.InvoiceLifecycleAudit(InvoiceID,AuditID);
 END", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return True
    End Function

    Public Function InvoiceStatusQuery() As String
        Return "
;WITH wanted AS (
 SELECT d.ProductID,ISNULL(h.StoreID,0) WarehouseID,d.ExpiryDate,SUM(d.Qty) Qty
 FROM dbo.InvoiceInfo h WITH(HOLDLOCK)
 JOIN dbo.Invoice_Product d ON d.InvoiceID=h.Inv_ID JOIN dbo.Product p ON p.PID=d.ProductID
 WHERE h.Inv_ID=@ID AND h.WorkflowState IN(1,3) AND ISNULL(p.IsServiceProduct,0)=0
 GROUP BY d.ProductID,h.StoreID,d.ExpiryDate),
posted AS (
 SELECT m.ProductID,ISNULL(m.WarehouseID,0) WarehouseID,m.ExpiryDate,SUM(-m.SignedQty) Qty
 FROM dbo.StockMovement m WHERE m.ReferenceID=@ID AND m.MovementType=1
 AND NOT EXISTS(SELECT 1 FROM dbo.StockMovement r WHERE r.ReversesMovementID=m.MovementID)
 GROUP BY m.ProductID,m.WarehouseID,m.ExpiryDate)
SELECT WorkflowState,EditRevision,LastEditedByUser,LastEditedOnPC,LastEditedAt,
 CAST(CASE WHEN EXISTS(SELECT * FROM wanted EXCEPT SELECT * FROM posted)
 OR EXISTS(SELECT * FROM posted EXCEPT SELECT * FROM wanted) THEN 0 ELSE 1 END AS bit) StockMatches
FROM dbo.InvoiceInfo WITH(HOLDLOCK) WHERE Inv_ID=@ID;"
    End Function

    Public Function InvoiceSnapshotXmlSql(idParam As String) As String
        Return "(SELECT (SELECT * FROM dbo.InvoiceInfo WHERE Inv_ID=" & idParam &
               " FOR XML PATH('Header'),TYPE),
 (SELECT * FROM dbo.Invoice_Product WHERE InvoiceID=" & idParam & " FOR XML PATH('Line'),ROOT('Lines'),TYPE),
 (SELECT * FROM dbo.Invoice_Payment WHERE InvoiceID=" & idParam & " FOR XML PATH('Payment'),ROOT('Payments'),TYPE),
 (SELECT * FROM dbo.StockMovement WHERE ReferenceID=" & idParam & " AND MovementType IN(1,5) FOR XML PATH('Movement'),ROOT('Movements'),TYPE)
FOR XML PATH('Invoice'),TYPE)"
    End Function

    Public Function ReadInvoiceSnapshot(cn As SqlConnection, tr As SqlTransaction, invoiceId As Integer) As String
        ' Converting to nvarchar(max) returns the XML as text, so it can later be sent back as the
        ' @Before xml parameter.
        Using cmd As New SqlCommand("SELECT CONVERT(nvarchar(max)," & InvoiceSnapshotXmlSql("@ID") & ");", cn, tr)
            cmd.Parameters.AddWithValue("@ID", invoiceId)
            Return Convert.ToString(cmd.ExecuteScalar())
        End Using
    End Function

    Public Sub WriteInvoiceLifecycleAudit(cn As SqlConnection, tr As SqlTransaction, invoiceId As Integer, actionName As String, actor As String, beforeSnapshot As String)
        ' The editor stamp, audit row and after snapshot must commit or roll back together with
        ' the invoice change itself.
        If tr Is Nothing Then Throw New InvalidOperationException("سجل الحفظ يجب أن يكون داخل نفس معاملة الفاتورة.")
        Dim connKey = cn.DataSource & "|" & cn.Database, hasEditor As Boolean
        SyncLock _editorColumnKnown : hasEditor = _editorColumnKnown.Contains(connKey) : End SyncLock
        ' The column probe runs on the same connection and transaction because a command on a
        ' connection with an open transaction must enlist in it.
        If Not hasEditor Then
            Using t As New SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.InvoiceInfo','TrkLastEditedByEmployeeID') IS NULL THEN 0 ELSE 1 END", cn, tr)
                hasEditor = CInt(t.ExecuteScalar()) = 1
            End Using
            If hasEditor Then
                SyncLock _editorColumnKnown : _editorColumnKnown.Add(connKey) : End SyncLock
            End If
        End If
        ' The UPDATE comes first in the batch, so @After already contains the new editor stamp. If
        ' no row has this Inv_ID, the UPDATE changes nothing and the INSERT...SELECT adds no audit
        ' row.
        Using cmd As New SqlCommand("UPDATE dbo.InvoiceInfo SET LastEditedByUser=@User,LastEditedOnPC=HOST_NAME(),LastEditedAt=GETDATE()" &
               If(hasEditor, ",TrkLastEditedByEmployeeID=" & UserTrackingHelper.TrackActorSql("@User"), "") &
               " WHERE Inv_ID=@ID;
DECLARE @After xml = " & InvoiceSnapshotXmlSql("@ID") & ";
INSERT dbo.InvoiceLifecycleAudit(InvoiceID,InvoiceNo,ActionName,Succeeded,UserID,PCName,Revision,WorkflowState,BeforeSnapshot,AfterSnapshot)
SELECT Inv_ID,InvoiceNo,@Action,1,@User,HOST_NAME(),EditRevision,WorkflowState,@Before,@After FROM dbo.InvoiceInfo WHERE Inv_ID=@ID;", cn, tr)
            cmd.Parameters.AddWithValue("@ID", invoiceId)
            cmd.Parameters.AddWithValue("@Action", actionName)
            ' A blank or whitespace-only before snapshot is stored as NULL rather than as an empty
            ' xml value.
            cmd.Parameters.AddWithValue("@User", If(actor, "")) : cmd.Parameters.Add("@Before", SqlDbType.Xml).Value = If(String.IsNullOrWhiteSpace(beforeSnapshot), DirectCast(DBNull.Value, Object), beforeSnapshot)
            cmd.ExecuteNonQuery()
        End Using
        SuspendedSaleDeletionLog.RecordSuspendedSaleDeletions(cn, tr, invoiceId, beforeSnapshot, actor)
    End Sub

    ''' <summary>
    ''' Opens its own connection with no transaction, so the failure row commits independently of
    ''' the caller's transaction, which is usually being rolled back. Any exception is swallowed and
    ''' reported as False.
    ''' </summary>
    Public Function RecordInvoiceFailure(connectionString As String, invoiceId As Integer, actor As String, actionName As String, expected As Long?, errorText As String) As Boolean
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' The one-row derived table LEFT JOINed to InvoiceInfo guarantees an insert even
                ' when the invoice does not exist. In that case InvoiceNo, Revision and
                ' WorkflowState are NULL.
                Using cmd As New SqlCommand("
INSERT dbo.InvoiceLifecycleAudit(InvoiceID,InvoiceNo,ActionName,Succeeded,UserID,PCName,Revision,ExpectedRevision,WorkflowState,ErrorMessage)
SELECT @ID,h.InvoiceNo,@Action,0,@User,HOST_NAME(),h.EditRevision,@Expected,h.WorkflowState,@Error
FROM (SELECT 1 AS n) x LEFT JOIN dbo.InvoiceInfo h ON h.Inv_ID=@ID;", cn)
                    ' The 5-second timeout limits waiting on locks held elsewhere. Error text is
                    ' cut to the 2000-character column size, and a null actor or error becomes an
                    ' empty string.
                    cmd.CommandTimeout = 5 : cmd.Parameters.AddWithValue("@ID", invoiceId) : cmd.Parameters.AddWithValue("@Action", actionName) : cmd.Parameters.AddWithValue("@User", If(actor, "")) : cmd.Parameters.AddWithValue("@Expected", If(expected.HasValue, DirectCast(expected.Value, Object), DirectCast(DBNull.Value, Object))) : cmd.Parameters.AddWithValue("@Error", If(errorText, "").Substring(0, Math.Min(2000, If(errorText, "").Length))) : cmd.ExecuteNonQuery()
                End Using
            End Using : Return True
        Catch : Return False : End Try
    End Function

    ''' <summary>
    ''' Values 0 to 3 match the WorkflowState numbers used in the queries above. Any other value,
    ''' such as -1, gets the default label.
    ''' </summary>
    Public Function InvoiceWorkflowLabel(state As Integer) As String
        Select Case state
            Case 0 : Return "غير مكتملة — بدون حجز مخزون"
            Case 1 : Return "مكتملة — البيع مرحّل"
            Case 2 : Return "محذوفة"
            Case 3 : Return "معلقة — المخزون محجوز"
            Case Else : Return "جديدة — لم تُحفظ بعد"
        End Select
    End Function

    Public Sub SaveInvoiceLedger(cn As SqlConnection, tr As SqlTransaction,
                                 invoiceDate As Date, partyName As String, invoiceNo As String,
                                 total As Decimal, paid As Decimal, partyCode As String, manualReference As String)
        ' Deleting both labelled rows for this LedgerNo before inserting makes a re-save replace
        ' the entry instead of duplicating it. Only one row is inserted, carrying the total as
        ' Debit and the amount paid as Credit; for example, 500 and 200.
        Using cmd As New SqlCommand("
DELETE dbo.LedgerBook WHERE LedgerNo=@No AND Label IN(N'فاتورة مبيعات',N'دفعة فورية');
INSERT dbo.LedgerBook([Date],[Name],LedgerNo,Label,Debit,Credit,PartyID,Manual_Inv)
VALUES(@Date,@Name,@No,N'فاتورة مبيعات',@Total,@Paid,@Party,@Manual);", cn, tr)
            cmd.Parameters.AddWithValue("@Date", invoiceDate)
            cmd.Parameters.AddWithValue("@Name", partyName)
            cmd.Parameters.AddWithValue("@No", invoiceNo)
            cmd.Parameters.AddWithValue("@Total", total)
            cmd.Parameters.AddWithValue("@Paid", paid)
            cmd.Parameters.AddWithValue("@Party", partyCode)
            cmd.Parameters.AddWithValue("@Manual", manualReference)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub DeleteCompletedSalesInvoice(cn As SqlConnection, invoiceId As Integer, actor As String, expected As Long?)
        ' Disposing the transaction without reaching Commit rolls back every step below if any of
        ' them throws.
        Using tr = cn.BeginTransaction()
            InvoiceLifecycle.RequireInvoiceRevision(cn, tr, invoiceId, expected)
            Dim invoiceNo As String
            ' UPDLOCK with HOLDLOCK keeps the row locked until commit, so its status cannot change
            ' between this check and the final UPDATE. Only InvoiceStatus 1 qualifies.
            Using chk As New SqlCommand("SELECT InvoiceNo FROM dbo.InvoiceInfo WITH(UPDLOCK,HOLDLOCK) WHERE Inv_ID=@ID AND InvoiceStatus=1", cn, tr)
                chk.Parameters.AddWithValue("@ID", invoiceId)
                Dim v = chk.ExecuteScalar() : If v Is Nothing Then Throw New InvalidOperationException("حالة الفاتورة تغيرت؛ أعد فتحها قبل الحذف.")
                invoiceNo = Convert.ToString(v)
            End Using
            Using chk As New SqlCommand("SELECT COUNT(*) FROM dbo.SalesReturn WITH(UPDLOCK,HOLDLOCK) WHERE SalesID=@ID", cn, tr)
                chk.Parameters.AddWithValue("@ID", invoiceId)
                If Convert.ToInt32(chk.ExecuteScalar()) > 0 Then Throw New InvalidOperationException("لا يمكن حذف فاتورة مرتبطة بمرتجع مبيعات.")
            End Using
            ' The snapshot is read before any reversal, so the audit row keeps the pre-deletion
            ' state.
            Dim beforeSnapshot = ReadInvoiceSnapshot(cn, tr, invoiceId)
            InvoiceLifecycle.ReverseInvoiceSales(cn, tr, invoiceId, "إعادة رصيد بسبب حذف فاتورة مكتملة", actor)
            ' Balances come from Invoice_Payment rows grouped by account. The header's TotalPaid
            ' is used only when no payment row has an account, which keeps the UNION ALL from
            ' counting both. For example, two payments of 100 and 50 to account 7 reduce its
            ' balance by 150.
            Using cmd As New SqlCommand("
;WITH paid AS (
 SELECT FinanceAccountID,SUM(TotalPaid) Amount FROM dbo.Invoice_Payment
 WHERE InvoiceID=@ID AND ISNULL(FinanceAccountID,0)>0 GROUP BY FinanceAccountID
 UNION ALL SELECT FinanceAccountID,ISNULL(TotalPaid,0) FROM dbo.InvoiceInfo
 WHERE Inv_ID=@ID AND ISNULL(FinanceAccountID,0)>0
 AND NOT EXISTS(SELECT 1 FROM dbo.Invoice_Payment WHERE InvoiceID=@ID AND ISNULL(FinanceAccountID,0)>0))
UPDATE a SET CurrentBalance=ISNULL(a.CurrentBalance,0)-p.Amount
FROM dbo.FinanceAccount a JOIN paid p ON p.FinanceAccountID=a.AccountID;
DELETE dbo.LedgerBook WHERE LedgerNo=@No AND Label IN(N'فاتورة مبيعات',N'دفعة فورية');
UPDATE dbo.InvoiceInfo SET InvoiceStatus=2,WorkflowState=2,StockPosted=0,IsDeliverySuspended=0 WHERE Inv_ID=@ID;", cn, tr)
                cmd.Parameters.AddWithValue("@ID", invoiceId) : cmd.Parameters.AddWithValue("@No", invoiceNo) : cmd.ExecuteNonQuery()
            End Using
            WriteInvoiceLifecycleAudit(cn, tr, invoiceId, "حذف مكتملة وإعادة المخزون والحساب", actor, beforeSnapshot)
            tr.Commit()
        End Using
    End Sub

End Module

''' <summary>
''' Joins many parameterized commands into one batch executed on a shared connection and
''' transaction. Parameters are renamed with a per-command suffix so names never collide.
''' </summary>
Public NotInheritable Class SqlWriteBatch
    ''' <summary>
    ''' Stays below SQL Server's limit of 2100 parameters per request.
    ''' </summary>
    Private Const MaxParameters As Integer = 1800
    Private ReadOnly _cn As SqlConnection
    Private ReadOnly _tr As SqlTransaction
    Private ReadOnly _sql As New Text.StringBuilder()
    Private ReadOnly _parameters As New List(Of SqlParameter)
    Private _commandIndex As Integer

    Public Sub New(cn As SqlConnection, tr As SqlTransaction)
        _cn = cn : _tr = tr
    End Sub

    Public Sub Add(command As SqlCommand)
        ' Flushes before adding whenever the new parameters would push the total over the limit. A
        ' single command larger than the limit is still added whole.
        If _parameters.Count + command.Parameters.Count > MaxParameters Then Execute()
        _commandIndex += 1 : Dim suffix = "_b" & _commandIndex.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each item In command.Parameters : names.Add(DirectCast(item, SqlParameter).ParameterName.TrimStart("@"c)) : Next
        ' Only names that belong to this command's parameters are renamed, so local variables and
        ' @@ functions are left alone. The lookbehind skips the second @ of @@ROWCOUNT. On the
        ' third Add, @ID becomes @ID_b3.
        Dim text = Regex.Replace(command.CommandText, "(?<![@\w])@(\w+)", Function(m) If(names.Contains(m.Groups(1).Value), "@" & m.Groups(1).Value & suffix, m.Value))
        ' A SqlParameter can belong to only one collection, so each one is removed from the source
        ' command before it is renamed and moved here.
        For Each original In command.Parameters.Cast(Of SqlParameter)().ToList()
            command.Parameters.Remove(original) : original.ParameterName = "@" & original.ParameterName.TrimStart("@"c) & suffix : _parameters.Add(original)
        Next
        ' Each statement is normalized to end with exactly one semicolon, so concatenated
        ' statements stay separated.
        _sql.Append(text.TrimEnd().TrimEnd(";"c)).AppendLine(";")
    End Sub

    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return _sql.Length = 0
        End Get
    End Property

    Public Sub Execute()
        If _sql.Length = 0 Then Return
        Using cmd As New SqlCommand(_sql.ToString(), _cn, _tr)
            Try
                ' Clearing in Finally detaches the parameters from this command, so they can be
                ' reused if Execute is called again after a failure.
                cmd.Parameters.AddRange(_parameters.ToArray()) : cmd.ExecuteNonQuery()
            Finally
                cmd.Parameters.Clear()
            End Try
        End Using
        ' Reached only after success. If execution throws, the SQL and parameters stay queued, and
        ' _commandIndex is never reset, so suffixes stay unique across flushes.
        _sql.Clear() : _parameters.Clear()
    End Sub
End Class

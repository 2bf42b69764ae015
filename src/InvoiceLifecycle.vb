''' <summary>
''' Upgrades the invoice tables for lifecycle tracking and keeps stock movements consistent with
''' invoice lines, using EditRevision as an optimistic-concurrency token. The trigger installed by
''' the upgrades derives WorkflowState from InvoiceStatus, stamps host names and increments
''' EditRevision on each insert or update. Callers lock the invoice row with ReadInvoiceRevision and
''' compare the revision against the value they loaded. Sales are undone by inserting mirror
''' movements of type 5 that point at the original through ReversesMovementID, so an "active" sale
''' is a type-1 movement that no reversal references. SynchronizeInvoiceSales and
''' DeletePendingInvoice both build on ReverseInvoiceSales, inside the caller's transaction or one
''' they open.
''' </summary>
Public Module InvoiceLifecycle
    ''' <summary>
    ''' Each column is added only when COL_LENGTH reports it missing, so rerunning the upgrade is
    ''' harmless. Every step shares one transaction. The function returns True on success, and
    ''' failures surface as exceptions.
    ''' </summary>
    Public Function UpgradeInvoiceLifecycle30(connectionString As String) As Boolean
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            Using tr = cn.BeginTransaction()
                Using cmd As New SqlClient.SqlCommand("
IF COL_LENGTH('dbo.InvoiceInfo','InvoiceStatus') IS NULL
 ALTER TABLE dbo.InvoiceInfo ADD InvoiceStatus int NULL;
IF COL_LENGTH('dbo.InvoiceInfo','StockPosted') IS NULL
 ALTER TABLE dbo.InvoiceInfo ADD StockPosted bit NOT NULL CONSTRAINT DF_Invoice_StockPosted30 DEFAULT(0);
IF COL_LENGTH('dbo.InvoiceInfo','IsDeliverySuspended') IS NULL
 ALTER TABLE dbo.InvoiceInfo ADD IsDeliverySuspended bit NOT NULL CONSTRAINT DF_Invoice_Delivery30 DEFAULT(0);
IF COL_LENGTH('dbo.InvoiceInfo','WorkflowState') IS NULL
 ALTER TABLE dbo.InvoiceInfo ADD WorkflowState int NOT NULL CONSTRAINT DF_Invoice_Workflow DEFAULT(0);
IF COL_LENGTH('dbo.InvoiceInfo','EditRevision') IS NULL
 ALTER TABLE dbo.InvoiceInfo ADD EditRevision bigint NOT NULL CONSTRAINT DF_Invoice_Revision DEFAULT(0);
IF COL_LENGTH('dbo.InvoiceInfo','CreatedOnPC') IS NULL
 ALTER TABLE dbo.InvoiceInfo ADD CreatedOnPC nvarchar(128) NULL;
IF COL_LENGTH('dbo.InvoiceInfo','FinalizedOnPC') IS NULL
 ALTER TABLE dbo.InvoiceInfo ADD FinalizedOnPC nvarchar(128) NULL;
IF COL_LENGTH('dbo.StockMovement','ReversesMovementID') IS NULL
 ALTER TABLE dbo.StockMovement ADD ReversesMovementID int NULL;
IF COL_LENGTH('dbo.StockMovement','AuditPC') IS NULL
 ALTER TABLE dbo.StockMovement ADD AuditPC nvarchar(128) NULL;", cn, tr)
                    cmd.ExecuteNonQuery()
                End Using

                ' This runs as a separate batch because SQL Server compiles a whole batch first,
                ' and an UPDATE that names columns added earlier in the same batch would fail to
                ' compile. The filtered unique index allows at most one reversal per original
                ' movement while leaving ordinary rows (NULL) unconstrained. In the backfill a
                ' NULL status counts as 1, so NULL becomes 1 and 2 stays 2. Status 0 becomes 3 if
                ' the invoice is suspended, posted or has a type-1 movement, and 0 otherwise.
                Using cmd As New SqlClient.SqlCommand("
IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID('dbo.StockMovement') AND name='UX_StockMovement_Reversal')
 CREATE UNIQUE INDEX UX_StockMovement_Reversal ON dbo.StockMovement(ReversesMovementID) WHERE ReversesMovementID IS NOT NULL;
UPDATE i SET WorkflowState=CASE WHEN ISNULL(InvoiceStatus,1)=2 THEN 2
 WHEN ISNULL(InvoiceStatus,1)=1 THEN 1
 WHEN ISNULL(IsDeliverySuspended,0)=1 OR ISNULL(StockPosted,0)=1
 OR EXISTS(SELECT 1 FROM dbo.StockMovement m WHERE m.ReferenceID=i.Inv_ID AND m.MovementType=1) THEN 3 ELSE 0 END
FROM dbo.InvoiceInfo i;", cn, tr)
                    cmd.ExecuteNonQuery()
                End Using

                ' CREATE TRIGGER must be the first statement of its batch and cannot sit inside an
                ' IF, so any existing trigger is dropped first and then recreated.
                Using cmd As New SqlClient.SqlCommand("IF OBJECT_ID('dbo.tr_InvoiceLifecycle30','TR') IS NOT NULL DROP TRIGGER dbo.tr_InvoiceLifecycle30", cn, tr)
                    cmd.ExecuteNonQuery()
                End Using

                ' The nest-level guard stops the trigger's own UPDATE of InvoiceInfo from running
                ' it again. Once WorkflowState is 3 it stays 3 until the status becomes 1 or 2.
                ' CreatedOnPC is taken from the deleted row on updates, so client writes to it are
                ' undone. FinalizedOnPC is stamped only when the status turns 1. EditRevision
                ' always becomes the old value plus 1, whatever the statement wrote; for example,
                ' revision 7 becomes 8, and an insert gets 1.
                Using cmd As New SqlClient.SqlCommand("
CREATE TRIGGER dbo.tr_InvoiceLifecycle30 ON dbo.InvoiceInfo AFTER INSERT, UPDATE AS
BEGIN
 SET NOCOUNT ON;
 IF TRIGGER_NESTLEVEL(OBJECT_ID('dbo.tr_InvoiceLifecycle30'))>1 RETURN;
 UPDATE h SET
 WorkflowState=CASE WHEN ISNULL(i.InvoiceStatus,1)=2 THEN 2 WHEN ISNULL(i.InvoiceStatus,1)=1 THEN 1
 WHEN i.WorkflowState=3 OR ISNULL(i.IsDeliverySuspended,0)=1 OR ISNULL(i.StockPosted,0)=1 THEN 3 ELSE 0 END,
 CreatedOnPC=CASE WHEN d.Inv_ID IS NULL THEN HOST_NAME() ELSE d.CreatedOnPC END,
 FinalizedOnPC=CASE WHEN ISNULL(i.InvoiceStatus,1)=1 AND (d.Inv_ID IS NULL OR ISNULL(d.InvoiceStatus,1)<>1)
 THEN HOST_NAME() ELSE d.FinalizedOnPC END,
 EditRevision=ISNULL(d.EditRevision,0)+1
 FROM dbo.InvoiceInfo h JOIN inserted i ON i.Inv_ID=h.Inv_ID LEFT JOIN deleted d ON d.Inv_ID=i.Inv_ID;
END", cn, tr)
                    cmd.ExecuteNonQuery()
                End Using

                ' If any step throws before this line, disposing the uncommitted transaction rolls
                ' back the added columns as well.
                tr.Commit()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Replaces the trigger body so that updates touching only the two WhatsApp columns change
    ''' nothing, which keeps EditRevision and the concurrency checks unaffected. It runs without a
    ''' transaction, and ALTER TRIGGER fails if UpgradeInvoiceLifecycle30 has not created the
    ''' trigger.
    ''' </summary>
    Public Function UpgradeInvoiceConflict34(connectionString As String) As Boolean
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            ' COLUMNS_UPDATED packs eight columns per byte. For example, column_id 10 is tested in
            ' byte (9/8)+1=2 with mask 2^(9%8)=2. The early return applies only to updates,
            ' because inserts have an empty deleted table.
            Using cmd As New SqlClient.SqlCommand("
ALTER TRIGGER dbo.tr_InvoiceLifecycle30 ON dbo.InvoiceInfo AFTER INSERT, UPDATE AS
BEGIN
 SET NOCOUNT ON;
 IF TRIGGER_NESTLEVEL(OBJECT_ID('dbo.tr_InvoiceLifecycle30'))>1 RETURN;
 DECLARE @changed varbinary(max)=COLUMNS_UPDATED();
 IF EXISTS(SELECT 1 FROM deleted) AND NOT EXISTS(
   SELECT 1 FROM sys.columns c WHERE c.object_id=OBJECT_ID('dbo.InvoiceInfo')
   AND c.name NOT IN(N'WhatsAppSendCount',N'WhatsAppLastSentAt')
   AND (CONVERT(int,SUBSTRING(@changed,((c.column_id-1)/8)+1,1))
        & CONVERT(int,POWER(2,(c.column_id-1)%8)))<>0)
   RETURN;
 UPDATE h SET
 WorkflowState=CASE WHEN ISNULL(i.InvoiceStatus,1)=2 THEN 2 WHEN ISNULL(i.InvoiceStatus,1)=1 THEN 1
 WHEN i.WorkflowState=3 OR ISNULL(i.IsDeliverySuspended,0)=1 OR ISNULL(i.StockPosted,0)=1 THEN 3 ELSE 0 END,
 CreatedOnPC=CASE WHEN d.Inv_ID IS NULL THEN HOST_NAME() ELSE d.CreatedOnPC END,
 FinalizedOnPC=CASE WHEN ISNULL(i.InvoiceStatus,1)=1 AND (d.Inv_ID IS NULL OR ISNULL(d.InvoiceStatus,1)<>1)
 THEN HOST_NAME() ELSE d.FinalizedOnPC END,
 EditRevision=ISNULL(d.EditRevision,0)+1
 FROM dbo.InvoiceInfo h JOIN inserted i ON i.Inv_ID=h.Inv_ID LEFT JOIN deleted d ON d.Inv_ID=i.Inv_ID;
END", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' UPDLOCK with HOLDLOCK keeps the row locked until the transaction ends, which serializes
    ''' concurrent writers of the same invoice. Returns -1 when the row is missing or EditRevision
    ''' is NULL.
    ''' </summary>
    Public Function ReadInvoiceRevision(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction, invoiceId As Integer) As Long
        Using cmd As New SqlClient.SqlCommand("SELECT EditRevision FROM dbo.InvoiceInfo WITH(UPDLOCK,HOLDLOCK) WHERE Inv_ID=@ID", cn, tr)
            cmd.Parameters.AddWithValue("@ID", invoiceId)
            Dim value = cmd.ExecuteScalar()
            Return If(value Is Nothing OrElse value Is DBNull.Value, -1L, Convert.ToInt64(value))
        End Using
    End Function

    Public Sub RequireInvoiceRevision(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction, invoiceId As Integer, expected As Long?)
        CheckInvoiceRevision(ReadInvoiceRevision(cn, tr, invoiceId), expected)
    End Sub

    ''' <summary>
    ''' With an expected value the revision must match exactly: expected 5 with actual 6 throws.
    ''' Without one, only existence is checked, so actual -1 throws. The dedicated exception type
    ''' lets callers tell conflicts apart from other InvalidOperationExceptions.
    ''' </summary>
    Public Sub CheckInvoiceRevision(actual As Long, expected As Long?)
        If (expected.HasValue AndAlso actual <> expected.Value) OrElse (Not expected.HasValue AndAlso actual < 0) Then Throw New InvoiceRevisionConflictException("لم يتم تنفيذ العملية لأن الفاتورة تغيرت أو لم تعد موجودة. راجع أحدث نسخة قبل الحفظ لحماية الحسابات والمخزون.")
    End Sub

    ''' <summary>
    ''' When no transaction is supplied, the method opens one, calls itself with it, and commits
    ''' only if the call did not throw.
    ''' </summary>
    Public Sub ReverseInvoiceSales(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction, invoiceId As Integer, reason As String, Optional actor As String = "")
        If tr Is Nothing Then
            Using own = cn.BeginTransaction()
                ReverseInvoiceSales(cn, own, invoiceId, reason, actor)
                own.Commit()
            End Using
            Return
        End If
        ' The returned value is ignored. The call exists to lock the invoice row before the
        ' movements are read.
        ReadInvoiceRevision(cn, tr, invoiceId)
        Dim changedProducts As New List(Of Integer)
        ' One mirror row is inserted per active sale: SignedQty -3 becomes Qty 3 and SignedQty 3,
        ' with ReversesMovementID set to the original. The NOT EXISTS test, the row locks and the
        ' unique index make a repeated call insert nothing. OUTPUT returns one ProductID per
        ' inserted row, which is why a reader is used.
        Using cmd As New SqlClient.SqlCommand("
INSERT dbo.StockMovement(WarehouseID,WarehouseName,ProductID,Barcode,Qty,SignedQty,ExpiryDate,BatchNo,
 MovementType,AdjustmentReason,MovementDate,ReferenceNo,ReferenceID,UserID,EmployeeID,ReversesMovementID,AuditPC)
OUTPUT inserted.ProductID
SELECT m.WarehouseID,m.WarehouseName,m.ProductID,m.Barcode,ABS(m.SignedQty),-m.SignedQty,m.ExpiryDate,m.BatchNo,
 5,@Reason + N' | الحركة الأصلية: ' + CONVERT(nvarchar(20),m.MovementID),GETDATE(),m.ReferenceNo,m.ReferenceID,@Actor,NULL,m.MovementID,HOST_NAME()
FROM dbo.StockMovement m WITH(UPDLOCK,HOLDLOCK)
WHERE m.ReferenceID=@ID AND m.MovementType=1
AND NOT EXISTS(SELECT 1 FROM dbo.StockMovement r WHERE r.ReversesMovementID=m.MovementID);", cn, tr)
            cmd.Parameters.AddWithValue("@ID", invoiceId)
            cmd.Parameters.AddWithValue("@Reason", reason)
            cmd.Parameters.AddWithValue("@Actor", actor)
            Using r = cmd.ExecuteReader()
                While r.Read() : changedProducts.Add(Convert.ToInt32(r(0))) : End While
            End Using
        End Using

        ' A product may appear in several reversed rows, so Distinct rebuilds each product's
        ' temporary stock only once.
        For Each pid In changedProducts.Distinct()
            StockMovementHelper.RebuildTempStockForProduct(cn.ConnectionString, pid, cn, tr)
        Next

        SaleWithoutStockHelper.UndoInvoiceSaleWithoutStock(cn, tr, invoiceId, "إلغاء تسوية بيع بدون رصيد: " & reason, actor)
    End Sub

    Public Sub SynchronizeInvoiceSales(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction, invoiceId As Integer, Optional forcePost As Boolean = False, Optional actor As String = "")
        Dim header As New DataTable(), activeSaleMovements As Integer, inv As DataRow, warehouseId As Integer?, store As String, hasExpire As Boolean, wanted As DataTable, stockDiffers As Boolean, now As DateTime
        Using cmd As New SqlClient.SqlCommand("SELECT EditRevision FROM dbo.InvoiceInfo WITH(UPDLOCK,HOLDLOCK) WHERE Inv_ID=@ID;
SELECT COUNT(*) FROM dbo.StockMovement m WHERE ReferenceID=@ID AND MovementType=1 AND NOT EXISTS(SELECT 1 FROM dbo.StockMovement r WHERE r.ReversesMovementID=m.MovementID);
SELECT * FROM dbo.InvoiceInfo WHERE Inv_ID=@ID;", cn, tr)
            cmd.Parameters.AddWithValue("@ID", invoiceId)
            Using r = cmd.ExecuteReader()
                ' The first result set is skipped, so activeSaleMovements receives the count of unreversed
                ' sale movements, not EditRevision. The first SELECT is there only to take
                ' UPDLOCK/HOLDLOCK on the invoice row.
                r.NextResult() : r.Read() : activeSaleMovements = Convert.ToInt32(r.GetValue(0)) : r.NextResult() : header.Load(r)
            End Using
        End Using
        ' Proceeds only with exactly one header row.
        If header.Rows.Count <> 1 Then Throw New InvalidOperationException("الفاتورة غير موجودة.")
        inv = header.Rows(0)
        If inv("InvoiceStatus") IsNot DBNull.Value AndAlso Convert.ToInt32(inv("InvoiceStatus")) = 2 Then Throw New InvalidOperationException("الفاتورة محذوفة.")
        ' An invoice that was never posted and has no active sale movements is left alone unless
        ' forcePost is set.
        If Not forcePost AndAlso Not Convert.ToBoolean(inv("StockPosted")) AndAlso activeSaleMovements = 0 Then Return
        warehouseId = If(inv("StoreID") IsNot DBNull.Value, Convert.ToInt32(inv("StoreID")), CType(Nothing, Integer?))
        store = Convert.ToString(inv("StoreName"))
        ' A missing or non-positive StoreID falls back to a lookup by store name, and an
        ' unresolved warehouse aborts the method.
        If warehouseId Is Nothing OrElse warehouseId <= 0 Then warehouseId = WarehouseHelper.GetWarehouseIdByName(store, cn, tr)
        If warehouseId Is Nothing OrElse warehouseId <= 0 Then Throw New InvalidOperationException("حدد مخزن الفاتورة قبل حفظ حركة المخزون.")
        ' Any line whose product is missing, or whose quantity is NULL or ≤ 0, aborts the method
        ' before stock is touched.
        Using cmd As New SqlClient.SqlCommand("SELECT COUNT(*) FROM dbo.Invoice_Product d LEFT JOIN dbo.Product p ON p.PID=d.ProductID WHERE d.InvoiceID=@ID AND (p.PID IS NULL OR ISNULL(d.Qty,0)<=0)", cn, tr)
            cmd.Parameters.AddWithValue("@ID", invoiceId)
            If Convert.ToInt32(cmd.ExecuteScalar()) > 0 Then Throw New InvalidOperationException("تفاصيل الفاتورة تحتوي على صنف غير موجود أو كمية غير صحيحة.")
        End Using

        ' COL_LENGTH returns NULL when product_has_expire does not exist. In that case a product
        ' counts as expiring when its ExpiryDate text is non-blank.
        Dim hasExpireValue As Object
        Using cmd As New SqlClient.SqlCommand("SELECT COL_LENGTH('dbo.Product','product_has_expire')", cn, tr)
            hasExpireValue = cmd.ExecuteScalar() : hasExpire = hasExpireValue IsNot Nothing AndAlso hasExpireValue IsNot DBNull.Value
        End Using
        ' The same expression is pasted into both the SELECT and the GROUP BY so that the grouping
        ' matches the selected value.
        Dim expirySql As String = If(hasExpire, "CASE WHEN ISNULL(p.product_has_expire,0)=0 THEN NULL ELSE d.ExpiryDate END", "CASE WHEN NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(50),p.ExpiryDate),''))),'') IS NULL THEN NULL ELSE d.ExpiryDate END")
        wanted = New DataTable
        ' Produces one row per product and expiry, with quantities summed, service products
        ' excluded and one barcode kept per group.
        Using cmd As New SqlClient.SqlCommand("
SELECT d.ProductID,MAX(d.Barcode) Barcode," & expirySql & " ExpiryDate,SUM(d.Qty) Qty
FROM dbo.Invoice_Product d JOIN dbo.Product p ON p.PID=d.ProductID
WHERE d.InvoiceID=@ID AND ISNULL(p.IsServiceProduct,0)=0
GROUP BY d.ProductID," & expirySql & ";", cn, tr)
            cmd.Parameters.AddWithValue("@ID", invoiceId)
            Using r = cmd.ExecuteReader() : wanted.Load(r) : End Using
        End Using
        Using cmd As New SqlClient.SqlCommand("
;WITH wanted AS (
 SELECT d.ProductID," & expirySql & " ExpiryDate,SUM(d.Qty) Qty FROM dbo.Invoice_Product d JOIN dbo.Product p ON p.PID=d.ProductID
 WHERE d.InvoiceID=@ID AND ISNULL(p.IsServiceProduct,0)=0 GROUP BY d.ProductID," & expirySql & "),
 posted AS (SELECT m.ProductID,m.ExpiryDate,SUM(-m.SignedQty) Qty FROM dbo.StockMovement m
 WHERE m.ReferenceID=@ID AND m.MovementType=1 AND ISNULL(m.WarehouseID,0)=ISNULL(@Warehouse,0)
 AND NOT EXISTS(SELECT 1 FROM dbo.StockMovement r WHERE r.ReversesMovementID=m.MovementID)
 GROUP BY m.ProductID,m.ExpiryDate)
SELECT CASE WHEN EXISTS(SELECT * FROM wanted EXCEPT SELECT * FROM posted)
 OR EXISTS(SELECT * FROM posted EXCEPT SELECT * FROM wanted)
 OR EXISTS(SELECT 1 FROM dbo.StockMovement m WHERE m.ReferenceID=@ID AND m.MovementType=1
 AND ISNULL(m.WarehouseID,0)<>ISNULL(@Warehouse,0)
 AND NOT EXISTS(SELECT 1 FROM dbo.StockMovement r WHERE r.ReversesMovementID=m.MovementID)) THEN 1 ELSE 0 END;", cn, tr)
            cmd.Parameters.AddWithValue("@ID", invoiceId)
            cmd.Parameters.AddWithValue("@Warehouse", If(warehouseId Is Nothing, DBNull.Value, CType(warehouseId, Object)))
            stockDiffers = Convert.ToInt32(cmd.ExecuteScalar()) = 1
        End Using
        ' Movement dates come from the database clock, not the client's clock.
        Using cmd As New SqlClient.SqlCommand("SELECT GETDATE()", cn, tr)
            now = Convert.ToDateTime(cmd.ExecuteScalar())
        End Using
        ' When anything differs, every active sale is reversed and the wanted rows are reposted in
        ' full rather than adjusted.
        If stockDiffers Then
            ReverseInvoiceSales(cn, tr, invoiceId, "إعادة رصيد بسبب تعديل فاتورة معلقة", actor)
            Dim canSellWithoutStock = EmployeeHelper.UserCanSellWithoutStock(cn, tr, actor)
            For Each item As DataRow In wanted.Rows
                Dim qty = Convert.ToDecimal(item("Qty"))
                If qty <= 0 Then Throw New InvalidOperationException("كمية الصنف يجب أن تكون أكبر من صفر.")
                StockMovementHelper.ApplyStockChange(cn.ConnectionString, StockMovementHelper.UnifiedStockChangeType.Sale, Convert.ToInt32(item("ProductID")), qty, now, store, Convert.ToString(item("Barcode")), item("ExpiryDate"), "", "", Convert.ToString(inv("InvoiceNo")), invoiceId, warehouseId, actor, Nothing, cn, tr, True, False, canSellWithoutStock, False)
            Next
        End If
        ' The invoice number is copied onto active movements even when nothing was reposted, so a
        ' renumbered invoice stays linked.
        Using cmd As New SqlClient.SqlCommand("UPDATE m SET ReferenceNo=@No FROM dbo.StockMovement m WHERE ReferenceID=@ID AND MovementType=1 AND NOT EXISTS(SELECT 1 FROM dbo.StockMovement r WHERE r.ReversesMovementID=m.MovementID)", cn, tr)
            cmd.Parameters.AddWithValue("@ID", invoiceId) : cmd.Parameters.AddWithValue("@No", Convert.ToString(inv("InvoiceNo")))
            cmd.ExecuteNonQuery()
        End Using
        ' A repost records the sale-without-stock entries afresh, because ReverseInvoiceSales has
        ' undone the old ones. Otherwise only their InvoiceNo is refreshed, and only if the table
        ' exists.
        If stockDiffers Then
            SaleWithoutStockHelper.RecordInvoiceSaleWithoutStock(cn, tr, invoiceId, actor)
        Else
            Using cmd As New SqlClient.SqlCommand("IF OBJECT_ID('dbo.SaleWithoutStock','U') IS NOT NULL UPDATE dbo.SaleWithoutStock SET InvoiceNo=@No WHERE InvoiceID=@ID AND ISNULL(InvoiceNo,N'')<>@No", cn, tr)
                cmd.Parameters.AddWithValue("@ID", invoiceId) : cmd.Parameters.AddWithValue("@No", Convert.ToString(inv("InvoiceNo"))) : cmd.ExecuteNonQuery()
            End Using
        End If
        ' The WHERE clause makes this a no-op once the invoice is posted. When it does change a
        ' row, the trigger bumps EditRevision again and moves a status-0 invoice to WorkflowState
        ' 3.
        Using cmd As New SqlClient.SqlCommand("UPDATE dbo.InvoiceInfo SET StockPosted=1 WHERE Inv_ID=@ID AND ISNULL(StockPosted,0)=0", cn, tr)
            cmd.Parameters.AddWithValue("@ID", invoiceId) : cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The method runs its own transaction. The revision is checked before the snapshot, so the
    ''' audit records the state that was validated.
    ''' </summary>
    Public Sub DeletePendingInvoice(cn As SqlClient.SqlConnection, invoiceId As Integer, actor As String, Optional expected As Long? = Nothing)
        Using tr = cn.BeginTransaction()
            RequireInvoiceRevision(cn, tr, invoiceId, expected)
            Dim before = InvoiceTracking.ReadInvoiceSnapshot(cn, tr, invoiceId)
            Using cmd As New SqlClient.SqlCommand("SELECT InvoiceStatus FROM dbo.InvoiceInfo WITH(UPDLOCK,HOLDLOCK) WHERE Inv_ID=@ID", cn, tr)
                cmd.Parameters.AddWithValue("@ID", invoiceId)
                Dim status = cmd.ExecuteScalar()
                If status Is Nothing Then Throw New InvalidOperationException("الفاتورة غير موجودة.")
                ' A NULL status is treated as 1, matching the trigger, so it is rejected below as
                ' finalized.
                If status Is DBNull.Value Then status = 1
                ' An invoice that is already deleted returns without committing. Nothing has
                ' changed, so the disposed transaction simply rolls back.
                If Convert.ToInt32(status) = 2 Then Return
                ' Only status 0 (pending) can be deleted here.
                If Convert.ToInt32(status) <> 0 Then Throw New InvalidOperationException("الفاتورة انتهت؛ لا يمكن حذفها كمعلقة.")
            End Using
            ReverseInvoiceSales(cn, tr, invoiceId, "إعادة رصيد بسبب حذف فاتورة معلقة", actor)
            ' The trigger bumps EditRevision and keeps WorkflowState at 2 because InvoiceStatus is
            ' 2.
            Using cmd As New SqlClient.SqlCommand("UPDATE dbo.InvoiceInfo SET InvoiceStatus=2,WorkflowState=2,StockPosted=0,IsDeliverySuspended=0 WHERE Inv_ID=@ID", cn, tr)
                cmd.Parameters.AddWithValue("@ID", invoiceId) : cmd.ExecuteNonQuery()
            End Using
            ' The audit receives the snapshot taken before the reversal, and the commit covers the
            ' reversal, the status change and the audit together.
            InvoiceTracking.WriteInvoiceLifecycleAudit(cn, tr, invoiceId, "حذف فاتورة مفتوحة وإعادة حجزها", actor, before) : tr.Commit()
        End Using
    End Sub
End Module

''' <summary>
''' Thrown by CheckInvoiceRevision. It derives from InvalidOperationException, so existing handlers
''' still catch it.
''' </summary>
Public Class InvoiceRevisionConflictException
    Inherits InvalidOperationException
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

' Guards sales returns against a sales invoice inside a caller-supplied SQL Server transaction.
' Row locks and an application lock serialize concurrent editors, and each return line's quantity
' and amount are checked against what was sold minus what was already returned. Finance, ledger
' and stock effects are applied and reversed together. DeleteSalesReturnSafely shows the required
' order: lock the invoice, lock the return header, reverse stock, restore the refund, snapshot to
' audit, delete ledger and return rows, recompute the invoice's return status, then commit. A
' second module adds employee-to-customer link columns and triggers that freeze the link once the
' customer shows activity.
Option Strict On
Option Explicit On
Public Module SalesReturnSafety
    ''' <summary>
    ''' Idempotent: the table and index are created only when absent. The table must exist before
    ''' AllocateReturnId runs, because that method reads it. Failures surface as exceptions;
    ''' otherwise the result is True.
    ''' </summary>
    Public Function UpgradeSalesReturnSafety32(connectionString As String) As Boolean
        Using cn As New SqlClient.SqlConnection(connectionString) : cn.Open()
            Using cm As New SqlClient.SqlCommand("
IF OBJECT_ID('dbo.SalesReturnAudit','U') IS NULL
BEGIN
 CREATE TABLE dbo.SalesReturnAudit(AuditID bigint IDENTITY PRIMARY KEY,ReturnID int NOT NULL,
 SalesID int NOT NULL,ActionName nvarchar(100) NOT NULL,UserID nvarchar(100) NULL,
 PCName nvarchar(128) NOT NULL,ActionDate datetime NOT NULL DEFAULT GETDATE(),Snapshot xml NULL);
 CREATE INDEX IX_SalesReturnAudit_Return ON dbo.SalesReturnAudit(ReturnID,AuditID);
END", cn) : cm.ExecuteNonQuery() : End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' UPDLOCK with HOLDLOCK keeps the invoice row locked until tr ends, so a second session
    ''' calling this for the same invoice waits. When expected is given, EditRevision must still
    ''' match. For example, a caller that loaded revision 7 fails if another machine has since saved
    ''' revision 8.
    ''' </summary>
    Public Sub LockReturnSource(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction, invoiceId As Integer, Optional expected As Long? = Nothing)
        Using cm As New SqlClient.SqlCommand("SELECT InvoiceStatus,EditRevision FROM dbo.InvoiceInfo WITH(UPDLOCK,HOLDLOCK) WHERE Inv_ID=@ID", cn, tr)
            cm.Parameters.AddWithValue("@ID", invoiceId)
            Using rd = cm.ExecuteReader()
                ' A missing invoice and an InvoiceStatus other than 1 raise the same exception.
                If Not rd.Read() OrElse Convert.ToInt32(rd(0)) <> 1 Then
                    Throw New InvalidOperationException("المرتجع متاح للفاتورة المكتملة فقط. أعد تحميل الفاتورة.")
                End If
                If expected.HasValue AndAlso Convert.ToInt64(rd(1)) <> expected.Value Then
                    Throw New InvalidOperationException("الفاتورة أو مرتجعاتها تغيرت من جهاز آخر. أعد اختيار الفاتورة قبل الحفظ.")
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The transaction-owned app lock is held until tr commits or rolls back, so two sessions
    ''' cannot compute the same next number; tr must therefore be an open transaction. A negative
    ''' result, such as the 10-second timeout, raises error 50001. The number is one above the
    ''' highest ID in live returns and audit rows together. For example, live returns 1 to 5 plus
    ''' deleted return 6 in the audit give 7; both tables empty give 1.
    ''' </summary>
    Public Function AllocateReturnId(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction) As Integer
        Using cm As New SqlClient.SqlCommand("
DECLARE @lock int;
EXEC @lock=sys.sp_getapplock @Resource=N'SalesReturn.Number',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=10000;
IF @lock<0 THROW 50001,N'تعذر حجز رقم المرتجع. حاول مرة أخرى.',1;
SELECT ISNULL(MAX(ID),0)+1 FROM (SELECT SR_ID ID FROM dbo.SalesReturn WITH(UPDLOCK,HOLDLOCK)
 UNION ALL SELECT ReturnID FROM dbo.SalesReturnAudit) n;", cn, tr)
            Return Convert.ToInt32(cm.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Share of the invoice's gross line total left after the invoice-level discount, clamped to 0
    ''' to 1. For example, gross 200 with discount 30 gives 0.85. A discount above gross gives 0,
    ''' and a negative discount gives 1. A gross of zero or less returns 0 instead of dividing.
    ''' </summary>
    Public Function ReturnNetFactor(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction, invoiceId As Integer) As Decimal
        Using cm As New SqlClient.SqlCommand("SELECT ISNULL((SELECT SUM(TotalAmount) FROM dbo.Invoice_Product WHERE InvoiceID=@ID),0),ISNULL(InvoiceDiscountAmount,0) FROM dbo.InvoiceInfo WHERE Inv_ID=@ID", cn, tr)
            cm.Parameters.AddWithValue("@ID", invoiceId)
            Using rd = cm.ExecuteReader()
                If Not rd.Read() Then Throw New InvalidOperationException("فاتورة البيع غير موجودة.")
                Dim gross = Convert.ToDecimal(rd(0)), disc = Convert.ToDecimal(rd(1))
                If gross <= 0D Then Return 0D
                Return Math.Max(0D, Math.Min(1D, (gross - disc) / gross))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' All four sums match on invoice, product and expiry, with a NULL expiry matching only NULL.
    ''' Base quantities fall back to the plain quantity columns when NULL.
    ''' </summary>
    Public Sub ValidateReturnLine(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction, invoiceId As Integer, productId As Integer, expiry As Object, qty As Decimal, amount As Decimal)
        If qty <= 0D OrElse amount < 0D Then Throw New InvalidOperationException("كمية أو قيمة المرتجع غير صحيحة.")
        Dim net = ReturnNetFactor(cn, tr, invoiceId)
        Using cm As New SqlClient.SqlCommand("
SELECT
 (SELECT ISNULL(SUM(ISNULL(BaseQty,Qty)),0) FROM dbo.Invoice_Product WHERE InvoiceID=@ID AND ProductID=@P AND (ExpiryDate=@E OR (ExpiryDate IS NULL AND @E IS NULL))),
 (SELECT ISNULL(SUM(TotalAmount),0) FROM dbo.Invoice_Product WHERE InvoiceID=@ID AND ProductID=@P AND (ExpiryDate=@E OR (ExpiryDate IS NULL AND @E IS NULL))),
 (SELECT ISNULL(SUM(ISNULL(d.BaseReturnQty,d.ReturnQty)),0) FROM dbo.SalesReturn h JOIN dbo.SalesReturn_Join d ON d.SalesReturnID=h.SR_ID WHERE h.SalesID=@ID AND d.ProductID=@P AND (d.ExpiryDate=@E OR (d.ExpiryDate IS NULL AND @E IS NULL))),
 (SELECT ISNULL(SUM(d.TotalAmount),0) FROM dbo.SalesReturn h JOIN dbo.SalesReturn_Join d ON d.SalesReturnID=h.SR_ID WHERE h.SalesID=@ID AND d.ProductID=@P AND (d.ExpiryDate=@E OR (d.ExpiryDate IS NULL AND @E IS NULL)));", cn, tr)
            ' Nothing and DBNull both become a typed NULL, so the IS NULL branches select undated
            ' lines.
            cm.Parameters.AddWithValue("@ID", invoiceId) : cm.Parameters.AddWithValue("@P", productId) : cm.Parameters.Add("@E", SqlDbType.DateTime).Value = If(expiry Is Nothing OrElse Convert.IsDBNull(expiry), DBNull.Value, expiry)
            ' The SELECT has no FROM, so it always yields exactly one row.
            Using rd = cm.ExecuteReader() : rd.Read()
                ' The remaining variable holds the total sold base quantity, and grossAmount is
                ' the sold line total scaled by the net factor. For example, 100 at factor 0.85
                ' gives 85.00.
                Dim remaining = Convert.ToDecimal(rd(0)), grossAmount = Math.Round(Convert.ToDecimal(rd(1)) * net, 2, MidpointRounding.AwayFromZero)
                ' Quantities already returned count against the sold total. For example, sold 10,
                ' returned 4, requesting 7 gives 11 > 10.0001, so the call throws.
                If qty + Convert.ToDecimal(rd(2)) > remaining + 0.0001D Then Throw New InvalidOperationException("الكمية المرتجعة تتجاوز المتبقي للصنف وصلاحيته. أعد تحميل الفاتورة.")
                ' Amounts likewise get a 0.01 tolerance. For example, 60 already returned plus
                ' 25.50 gives 85.50 > 85.01 and throws.
                If amount + Convert.ToDecimal(rd(3)) > grossAmount + 0.01D Then Throw New InvalidOperationException("قيمة المرتجع تتجاوز صافي قيمة الصنف المباع. أعد تحميل الفاتورة.")
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A positive delta credits the account, and a negative delta pays out from it. A payout counts
    ''' as coming from the drawer only when a shift id is supplied.
    ''' </summary>
    Public Sub ChangeReturnFinance(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction, accountId As Integer, delta As Decimal, Optional drawerShiftId As Integer? = Nothing)
        If accountId <= 0 Then Throw New InvalidOperationException("حساب صرف المرتجع غير صحيح.")
        Dim fromDrawer = drawerShiftId.HasValue AndAlso delta < 0D
        If fromDrawer Then
            ' Whatever PosShiftHelper returns here must not be negative, or the payout is refused
            ' before the account is touched.
            Dim drawerBalance = PosShiftHelper.ReadDrawerCashForReturn(cn, tr, drawerShiftId.Value, accountId)
            If drawerBalance < 0D Then Throw New InvalidOperationException("نقدية الشيفت لا تكفي لصرف المرتجع من الدرج.")
        End If
        ' The WHERE clause decides acceptance: credits always apply, and drawer payouts apply only
        ' to AccountType 1 accounts with no balance test. Other payouts apply only if the balance
        ' stays at or above zero. For example, balance 50 with delta -80 and no shift updates
        ' nothing.
        Using cm As New SqlClient.SqlCommand("UPDATE dbo.FinanceAccount WITH(UPDLOCK) SET CurrentBalance=ISNULL(CurrentBalance,0)+@Delta WHERE AccountID=@ID AND (@Delta>=0 OR (@Drawer=1 AND AccountType=1) OR (@Drawer=0 AND ISNULL(CurrentBalance,0)+@Delta>=0))", cn, tr)
            cm.Parameters.AddWithValue("@Drawer", fromDrawer)
            cm.Parameters.AddWithValue("@ID", accountId) : cm.Parameters.AddWithValue("@Delta", delta)
            ' Zero affected rows covers both a missing account and an insufficient balance.
            If cm.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("الحساب غير موجود أو رصيده لم يعد يكفي لصرف المرتجع.")
        End Using
    End Sub

    ''' <summary>
    ''' Writes a credit to the customer under a fixed label and, for cash settlement, a matching
    ''' debit row naming the account. Both rows carry returnNo as LedgerNo, which is how
    ''' DeleteSalesReturnSafely finds and removes them.
    ''' </summary>
    Public Sub WriteReturnLedger(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction, returnNo As String, customerCode As String, customerName As String, amount As Decimal, cashSettlement As Boolean, accountName As String)
        Using cm As New SqlClient.SqlCommand("
INSERT dbo.LedgerBook(Date,Name,LedgerNo,Label,Debit,Credit,PartyID,Manual_Inv)
VALUES(GETDATE(),@Customer,@No,N'مردودات مبيعات',0,@Amount,@Code,N'');
IF @Cash=1 INSERT dbo.LedgerBook(Date,Name,LedgerNo,Label,Debit,Credit,PartyID,Manual_Inv)
VALUES(GETDATE(),@Account,@No,N'مردودات مبيعات من '+@Customer,@Amount,0,@Code,N'');", cn, tr)
            cm.Parameters.AddWithValue("@No", returnNo) : cm.Parameters.AddWithValue("@Customer", customerName) : cm.Parameters.AddWithValue("@Code", customerCode)
            cm.Parameters.AddWithValue("@Amount", amount) : cm.Parameters.AddWithValue("@Cash", cashSettlement) : cm.Parameters.AddWithValue("@Account", accountName)
            cm.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Captures the header, lines, this return's type-2 stock movements plus any movements
    ''' reversing them, and ledger rows sharing its SRNo as one XML snapshot. It must run before
    ''' those rows are deleted, or the snapshot comes out empty.
    ''' </summary>
    Public Sub AuditSalesReturn(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction, returnId As Integer, invoiceId As Integer, actor As String, actionName As String)
        Using cm As New SqlClient.SqlCommand("
INSERT dbo.SalesReturnAudit(ReturnID,SalesID,ActionName,UserID,PCName,Snapshot)
SELECT @ID,@Invoice,@Action,@Actor,HOST_NAME(),
 (SELECT (SELECT * FROM dbo.SalesReturn WHERE SR_ID=@ID FOR XML PATH('Header'),TYPE),
 (SELECT * FROM dbo.SalesReturn_Join WHERE SalesReturnID=@ID FOR XML PATH('Line'),ROOT('Lines'),TYPE),
 (SELECT * FROM dbo.StockMovement WHERE ReferenceID=@ID AND (MovementType=2 OR ReversesMovementID IN(SELECT MovementID FROM dbo.StockMovement WHERE ReferenceID=@ID AND MovementType=2)) FOR XML PATH('Movement'),ROOT('Movements'),TYPE),
 (SELECT * FROM dbo.LedgerBook WHERE LedgerNo=(SELECT SRNo FROM dbo.SalesReturn WHERE SR_ID=@ID) FOR XML PATH('Entry'),ROOT('Ledger'),TYPE)
 FOR XML PATH('SalesReturn'),TYPE);", cn, tr)
            cm.Parameters.AddWithValue("@ID", returnId) : cm.Parameters.AddWithValue("@Invoice", invoiceId) : cm.Parameters.AddWithValue("@Actor", actor) : cm.Parameters.AddWithValue("@Action", actionName) : cm.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' cn must already be open. If any step throws, the Using block disposes tr without a commit,
    ''' so every step rolls back together.
    ''' </summary>
    Public Sub DeleteSalesReturnSafely(cn As SqlClient.SqlConnection, returnId As Integer, invoiceId As Integer, actor As String)
        Using tr = cn.BeginTransaction()
            LockReturnSource(cn, tr, invoiceId)
            Dim returnNo As String, refund As Decimal, financeId As Integer
            ' Filtering on both ids makes a return that belongs to another invoice look missing.
            Using cm As New SqlClient.SqlCommand("SELECT SRNo,GrandTotal,ISNULL(FinanceAccountID,0) FROM dbo.SalesReturn WITH(UPDLOCK,HOLDLOCK) WHERE SR_ID=@ID AND SalesID=@Invoice", cn, tr)
                cm.Parameters.AddWithValue("@ID", returnId) : cm.Parameters.AddWithValue("@Invoice", invoiceId)
                Using rd = cm.ExecuteReader()
                    If Not rd.Read() Then Throw New InvalidOperationException("المرتجع غير موجود أو تم حذفه من جهاز آخر.")
                    ' LedgerNo is trimmed because the ledger delete compares against
                    ' RTRIM(LedgerNo).
                    returnNo = Convert.ToString(rd(0)).Trim() : refund = Convert.ToDecimal(rd(1)) : financeId = Convert.ToInt32(rd(2))
                End Using
            End Using
            ReverseSalesReturnStock(cn, tr, returnId, actor)
            ' AndAlso runs the currency helper first. The finance account gets the refund back, as
            ' a positive delta that skips the balance test, only when the helper returns False and
            ' the return had an account.
            If Not CurrencyReturnHelper.ReverseCurrencyRefund(cn, tr, returnId) AndAlso financeId > 0 Then ChangeReturnFinance(cn, tr, financeId, refund)
            ' Auditing precedes the deletes so the snapshot still sees the rows.
            AuditSalesReturn(cn, tr, returnId, invoiceId, actor, "إلغاء مرتجع وإعادة التسوية")
            ' Both labels written by WriteReturnLedger are matched, and lines are deleted before
            ' their header.
            Using cm As New SqlClient.SqlCommand("
DELETE dbo.LedgerBook WHERE RTRIM(LedgerNo)=@No AND (Label=N'مردودات مبيعات' OR Label LIKE N'مردودات مبيعات من %');
DELETE dbo.SalesReturn_Join WHERE SalesReturnID=@ID;
DELETE dbo.SalesReturn WHERE SR_ID=@ID;", cn, tr) : cm.Parameters.AddWithValue("@No", returnNo) : cm.Parameters.AddWithValue("@ID", returnId) : cm.ExecuteNonQuery() : End Using
            ' Recomputed after the delete, so an invoice with no returns left drops back to status
            ' 0.
            RefreshSafeReturnStatus(cn, tr, invoiceId)
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Status 0 means the invoice has no returns. Status 1 means some product and expiry group
    ''' still has sold quantity above the returned quantity plus 0.0001. Status 2 means everything
    ''' was returned. For example, 10 sold and 6 returned gives 1, while 10 returned gives 2.
    ''' </summary>
    Public Sub RefreshSafeReturnStatus(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction, invoiceId As Integer)
        Using cm As New SqlClient.SqlCommand("
UPDATE dbo.InvoiceInfo SET SalesReturnStatus=CASE WHEN NOT EXISTS(SELECT 1 FROM dbo.SalesReturn WHERE SalesID=@ID) THEN 0
WHEN EXISTS(SELECT 1 FROM (SELECT ProductID,ExpiryDate,SUM(ISNULL(BaseQty,Qty)) Qty FROM dbo.Invoice_Product WHERE InvoiceID=@ID GROUP BY ProductID,ExpiryDate) s
WHERE s.Qty>(SELECT ISNULL(SUM(ISNULL(d.BaseReturnQty,d.ReturnQty)),0) FROM dbo.SalesReturn h JOIN dbo.SalesReturn_Join d ON d.SalesReturnID=h.SR_ID WHERE h.SalesID=@ID AND d.ProductID=s.ProductID AND (d.ExpiryDate=s.ExpiryDate OR (d.ExpiryDate IS NULL AND s.ExpiryDate IS NULL)))+0.0001) THEN 1 ELSE 2 END WHERE Inv_ID=@ID;", cn, tr)
            cm.Parameters.AddWithValue("@ID", invoiceId) : cm.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Refuses reversal when stock added by this return has since been consumed. Each
    ''' not-yet-reversed type-2 group is compared to the current on-hand sum for the same product,
    ''' warehouse (NULL treated as 0) and expiry. For example, a return that added 5 where only 3
    ''' remain throws.
    ''' </summary>
    Public Sub ReverseSalesReturnStock(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction, returnId As Integer, actor As String)
        Using cm As New SqlClient.SqlCommand("
SELECT COUNT(*) FROM (
 SELECT m.ProductID,m.WarehouseID,m.ExpiryDate,SUM(m.SignedQty) Qty
 FROM dbo.StockMovement m WITH(UPDLOCK,HOLDLOCK) WHERE m.ReferenceID=@ID AND m.MovementType=2
 AND NOT EXISTS(SELECT 1 FROM dbo.StockMovement r WHERE r.ReversesMovementID=m.MovementID)
 GROUP BY m.ProductID,m.WarehouseID,m.ExpiryDate) q
WHERE q.Qty > (SELECT ISNULL(SUM(s.SignedQty),0) FROM dbo.StockMovement s WITH(UPDLOCK,HOLDLOCK)
 WHERE s.ProductID=q.ProductID AND ISNULL(s.WarehouseID,0)=ISNULL(q.WarehouseID,0)
 AND (s.ExpiryDate=q.ExpiryDate OR (s.ExpiryDate IS NULL AND q.ExpiryDate IS NULL)))+0.0001;", cn, tr)
            cm.Parameters.AddWithValue("@ID", returnId) : If Convert.ToInt32(cm.ExecuteScalar()) > 0 Then Throw New InvalidOperationException("لا يمكن حذف المرتجع: رصيده تم استخدامه ولم تعد الكمية متاحة في نفس المخزن والصلاحية.")
        End Using
        ' Each reversal is a type-5 row with the negated quantity that points back through
        ' ReversesMovementID. The NOT EXISTS filter therefore skips movements already reversed if
        ' this runs again.
        Using cm As New SqlClient.SqlCommand("
INSERT dbo.StockMovement(WarehouseID,WarehouseName,ProductID,Barcode,Qty,SignedQty,ExpiryDate,BatchNo,MovementType,AdjustmentReason,MovementDate,ReferenceNo,ReferenceID,UserID,EmployeeID,ReversesMovementID,AuditPC)
SELECT m.WarehouseID,m.WarehouseName,m.ProductID,m.Barcode,ABS(m.SignedQty),-m.SignedQty,m.ExpiryDate,m.BatchNo,
5,N'إلغاء مرتجع بيع | الحركة الأصلية: '+CONVERT(nvarchar(20),m.MovementID),GETDATE(),m.ReferenceNo,m.ReferenceID,@Actor,NULL,m.MovementID,HOST_NAME()
FROM dbo.StockMovement m WITH(UPDLOCK,HOLDLOCK) WHERE m.ReferenceID=@ID AND m.MovementType=2
AND NOT EXISTS(SELECT 1 FROM dbo.StockMovement r WHERE r.ReversesMovementID=m.MovementID);", cn, tr)
            cm.Parameters.AddWithValue("@ID", returnId) : cm.Parameters.AddWithValue("@Actor", actor) : cm.ExecuteNonQuery()
        End Using
    End Sub
End Module

''' <summary>
''' Stores an optional customer link per employee and freezes it with triggers, so the rule is
''' enforced in the database regardless of which client writes.
''' </summary>
Public Module EmployeeCustomerLinkGuard
    ''' <summary>قاعدة واحدة غير قابلة للتجاوز: الربط يظل مقفولاً أبداً بعد ظهور أي عملية مالية أو مخزنية فعلية في حساب العميل الموظف.</summary>
    Public Function UpgradeEmployeeCustomerLink33(connectionString As String) As Boolean
        ' All statements run in order inside one transaction, so the upgrade applies fully or not
        ' at all. Triggers are dropped and recreated, so rerunning replaces them.
        Using cn As New SqlClient.SqlConnection(connectionString) : cn.Open()
            Using tr = cn.BeginTransaction()
                ' Each CREATE TRIGGER must begin its own batch, hence separate commands. The
                ' Employee trigger rejects deleting a locked employee, changing its link or
                ' clearing its lock, and stamps CustomerLinkedAt whenever the link changes. Ledger
                ' rows lock by trimmed PartyID against the customer code, while invoices lock by
                ' integer customer id when status is 1 or stock is posted. The backfill locks only
                ' unstamped links with prior activity, and it must precede the stamping update
                ' that would otherwise hide them.
                For Each sql As String In {
"IF COL_LENGTH('dbo.Employee','LinkedCustomerID') IS NULL ALTER TABLE dbo.Employee ADD LinkedCustomerID INT NULL;",
"IF COL_LENGTH('dbo.Employee','CustomerLinkLocked') IS NULL ALTER TABLE dbo.Employee ADD CustomerLinkLocked bit NOT NULL CONSTRAINT DF_Employee_CustomerLinkLocked DEFAULT(0);
IF COL_LENGTH('dbo.Employee','CustomerLinkedAt') IS NULL ALTER TABLE dbo.Employee ADD CustomerLinkedAt datetime NULL;",
"IF OBJECT_ID('dbo.tr_EmployeeCustomerLinkGuard','TR') IS NOT NULL DROP TRIGGER dbo.tr_EmployeeCustomerLinkGuard;",
"CREATE TRIGGER dbo.tr_EmployeeCustomerLinkGuard ON dbo.Employee AFTER INSERT,UPDATE,DELETE AS
BEGIN
 SET NOCOUNT ON;
 IF EXISTS(SELECT 1 FROM deleted d LEFT JOIN inserted i ON i.EmployeeID=d.EmployeeID
 WHERE d.CustomerLinkLocked=1 AND (i.EmployeeID IS NULL OR ISNULL(i.LinkedCustomerID,0)<>ISNULL(d.LinkedCustomerID,0) OR i.CustomerLinkLocked=0))
 THROW 50001,N'لا يمكن تغيير الموظف أو فك الربط بعد تسجيل حركة على حساب العميل المرتبط.',1;
 IF NOT UPDATE(LinkedCustomerID) RETURN;
 UPDATE e SET CustomerLinkedAt=CASE WHEN i.LinkedCustomerID IS NULL THEN NULL ELSE GETDATE() END
 FROM dbo.Employee e JOIN inserted i ON i.EmployeeID=e.EmployeeID LEFT JOIN deleted d ON d.EmployeeID=i.EmployeeID
 WHERE ISNULL(i.LinkedCustomerID,0)<>ISNULL(d.LinkedCustomerID,0);
END",
"IF OBJECT_ID('dbo.tr_CustomerLedgerLocksEmployee','TR') IS NOT NULL DROP TRIGGER dbo.tr_CustomerLedgerLocksEmployee;",
"CREATE TRIGGER dbo.tr_CustomerLedgerLocksEmployee ON dbo.LedgerBook AFTER INSERT,UPDATE AS
BEGIN
 SET NOCOUNT ON;
 UPDATE e SET CustomerLinkLocked=1 FROM dbo.Employee e
 JOIN dbo.Customer c ON c.ID=e.LinkedCustomerID
 WHERE e.CustomerLinkLocked=0 AND EXISTS(SELECT 1 FROM inserted i WHERE LTRIM(RTRIM(i.PartyID))=LTRIM(RTRIM(c.CustomerID)));
END",
"IF OBJECT_ID('dbo.tr_CustomerInvoiceLocksEmployee','TR') IS NOT NULL DROP TRIGGER dbo.tr_CustomerInvoiceLocksEmployee;",
"CREATE TRIGGER dbo.tr_CustomerInvoiceLocksEmployee ON dbo.InvoiceInfo AFTER INSERT,UPDATE AS
BEGIN
 SET NOCOUNT ON;
 UPDATE e SET CustomerLinkLocked=1 FROM dbo.Employee e
 WHERE e.CustomerLinkLocked=0 AND EXISTS(SELECT 1 FROM inserted i WHERE i.CustomerID=e.LinkedCustomerID AND (i.InvoiceStatus=1 OR i.StockPosted=1));
END",
"UPDATE e SET CustomerLinkLocked=1 FROM dbo.Employee e JOIN dbo.Customer c ON c.ID=e.LinkedCustomerID
WHERE e.CustomerLinkLocked=0 AND e.CustomerLinkedAt IS NULL AND
 (EXISTS(SELECT 1 FROM dbo.LedgerBook l WHERE LTRIM(RTRIM(l.PartyID))=LTRIM(RTRIM(c.CustomerID)))
 OR EXISTS(SELECT 1 FROM dbo.InvoiceInfo i WHERE i.CustomerID=c.ID AND (i.InvoiceStatus=1 OR i.StockPosted=1)));
UPDATE dbo.Employee SET CustomerLinkedAt=GETDATE() WHERE LinkedCustomerID IS NOT NULL AND CustomerLinkedAt IS NULL;"}
                    ' One command per batch, all sharing tr.
                    Using cm As New SqlClient.SqlCommand(sql, cn, tr) : cm.ExecuteNonQuery() : End Using
                Next
                tr.Commit()
            End Using
        End Using
        ' Any failure throws before this point, and disposing the uncommitted tr rolls every
        ' statement back.
        Return True
    End Function

    ''' <summary>
    ''' Inside tr, UPDLOCK with HOLDLOCK keeps the matching Employee range locked until tr ends, so
    ''' the answer cannot change before the caller acts on it. Without tr, the lock ends with the
    ''' statement.
    ''' </summary>
    Public Function IsEmployeeCustomerLinkLocked(cn As SqlClient.SqlConnection, customerId As Integer, Optional tr As SqlClient.SqlTransaction = Nothing) As Boolean
        Using cm As New SqlClient.SqlCommand("SELECT COUNT(*) FROM dbo.Employee WITH(UPDLOCK,HOLDLOCK) WHERE LinkedCustomerID=@ID AND CustomerLinkLocked=1", cn, tr)
            cm.Parameters.AddWithValue("@ID", customerId)
            Return Convert.ToInt32(cm.ExecuteScalar()) > 0
        End Using
    End Function
End Module

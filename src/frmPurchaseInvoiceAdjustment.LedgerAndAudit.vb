' Reads, rewrites and records edits to a purchase invoice, all inside a connection and transaction
' that the caller supplies. GetInvoiceInfoForTransaction loads the stored header, and
' UpdatePurchaseLedgerEntries rewrites the supplier ledger row for that invoice from the new
' totals. SaveAdjustmentAudit then writes one log header plus one detail row per grid line,
' comparing the old header and each row's original state with the edited values. The user-lookup
' and table-check helpers can also open their own short-lived connection when none is passed.
' EnsurePurchaseInvoiceAdjustmentSchema adds the line columns and the two audit tables if they are
' missing, and it must run before the audit inserts can succeed.
Imports System.Data.SqlClient

Partial Public Class frmPurchaseInvoiceAdjustment
    Inherits Form

#Region "Helpers specific to purchase adjustment"
    ''' <summary>
    ''' جلب بيانات رأس الفاتورة المطلوبة دون ذكر عمود Stock.CreatedByUserID
    ''' لأن هذا العمود ليس موجوداً في جداول القاعدة الأساسية.
    ''' </summary>
    Private Function GetInvoiceInfoForTransaction(cn As SqlConnection, tr As SqlTransaction, purchaseId As Integer) As PurchaseAdjustmentInvoiceInfo
        ' Optional Stock columns are probed first so that the SELECT never names a column that
        ' this database lacks.
        Dim hasSuspended As Boolean = DatabaseHasColumn("Stock", "IsSuspended", cn, tr)
        Dim hasReturnStatus As Boolean = DatabaseHasColumn("Stock", "PurchaseReturnStatus", cn, tr)
        Dim suspendedExpr As String = If(hasSuspended, "ISNULL(s.IsSuspended,0)", "0")
        ' A missing PurchaseReturnStatus column is read as the literal 0, so ReturnStatus stays 0
        ' on databases without it.
        Dim returnExpr As String = If(hasReturnStatus, "ISNULL(s.PurchaseReturnStatus,0)", "0")
        ' لا نستخدم CreatedByUserID هنا لأنه غير مضاف إلى قاعدة البيانات في الكود الحالي
        Dim sql As String = "SELECT TOP 1 s.ST_ID, RTRIM(ISNULL(s.InvoiceNo,N'')) AS InvoiceNo, s.[Date], " &
                            "RTRIM(ISNULL(s.PurchaseType,N'')) AS PurchaseType, ISNULL(s.SupplierID,0) AS SupplierDbId, " &
                            "RTRIM(ISNULL(su.SupplierID,N'')) AS SupplierCode, RTRIM(ISNULL(su.[Name],N'')) AS SupplierName, " &
                            "ISNULL(s.PreviousDue,0) AS PreviousDue, ISNULL(s.FreightCharges,0) AS FreightCharges, " &
                            "ISNULL(s.OtherCharges,0) AS OtherCharges, ISNULL(s.RoundOff,0) AS RoundOff, ISNULL(s.SubTotal,0) AS SubTotal, " &
                            "ISNULL(s.Discount,0) AS DiscountAmount, ISNULL(s.DiscountPer,0) AS DiscountPer, ISNULL(s.VATAmt,0) AS VATAmount, " &
                            "ISNULL(s.VATPer,0) AS VATPer, ISNULL(s.Total,0) AS TotalAmount, ISNULL(s.GrandTotal,0) AS GrandTotal, " &
                            "ISNULL(s.TotalPayment,0) AS TotalPayment, ISNULL(s.PaymentDue,0) AS PaymentDue, " & returnExpr & " AS ReturnStatus " &
                            "FROM dbo.Stock s LEFT OUTER JOIN dbo.Supplier su ON su.ID=s.SupplierID " &
                            "WHERE s.ST_ID=@PurchaseId AND ISNULL(s.IsDeleted,0)=0"

        ' The command is bound to tr because ADO.NET rejects a command on a connection with a
        ' pending transaction unless that transaction is set on it.
        Using cmd As New SqlCommand(sql, cn, tr)
            cmd.Parameters.AddWithValue("@PurchaseId", purchaseId)
            Using rdr = cmd.ExecuteReader()
                If Not rdr.Read() Then
                    ' Nothing means no invoice with this ST_ID exists, or it is soft-deleted
                    ' through IsDeleted, and callers must handle that result.
                    Return Nothing
                End If

                Dim info As New PurchaseAdjustmentInvoiceInfo
                info.PurchaseId = purchaseId
                info.InvoiceNo = rdr("InvoiceNo").ToString().Trim()
                ' Date is read with no null guard, so a stored NULL date makes Convert.ToDateTime
                ' throw instead of returning Nothing.
                info.PurchaseDate = Convert.ToDateTime(rdr("Date"))
                info.PurchaseType = rdr("PurchaseType").ToString().Trim()
                ' Val on the text form yields 0 for anything non-numeric, so the SQL ISNULL and
                ' this conversion together always give an integer.
                info.SupplierDbId = CInt(Val(rdr("SupplierDbId").ToString()))
                info.SupplierCode = rdr("SupplierCode").ToString().Trim()
                info.SupplierName = rdr("SupplierName").ToString().Trim()
                info.PreviousDue = Convert.ToDecimal(rdr("PreviousDue"))
                info.FreightCharges = Convert.ToDecimal(rdr("FreightCharges"))
                info.OtherCharges = Convert.ToDecimal(rdr("OtherCharges"))
                info.RoundOff = Convert.ToDecimal(rdr("RoundOff"))
                info.SubTotal = Convert.ToDecimal(rdr("SubTotal"))
                info.DiscountAmount = Convert.ToDecimal(rdr("DiscountAmount"))
                info.DiscountPer = Convert.ToDecimal(rdr("DiscountPer"))
                info.VATAmount = Convert.ToDecimal(rdr("VATAmount"))
                info.VATPer = Convert.ToDecimal(rdr("VATPer"))
                info.Total = Convert.ToDecimal(rdr("TotalAmount"))
                info.GrandTotal = Convert.ToDecimal(rdr("GrandTotal"))
                info.TotalPayment = Convert.ToDecimal(rdr("TotalPayment"))
                info.PaymentDue = Convert.ToDecimal(rdr("PaymentDue"))
                ' ReturnStatus is either the stored status or 0 when the column is absent, as
                ' chosen above.
                info.ReturnStatus = CInt(Val(rdr("ReturnStatus").ToString()))
                Return info
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Rewrites this invoice's supplier ledger row, or inserts one if none exists, and then removes
    ''' any general LedgerBook rows filed under the same invoice number and label.
    ''' </summary>
    Private Sub UpdatePurchaseLedgerEntries(cn As SqlConnection, tr As SqlTransaction, info As PurchaseAdjustmentInvoiceInfo, totals As PurchaseAdjustmentTotals)
        ' The due part is the new grand total minus the previous due, floored at zero and rounded
        ' to 2 places. For example, 1000 - 150 gives 850, while 1000 - 1200 gives 0 rather than
        ' -200.
        Dim dueDebit As Decimal = Math.Round(Math.Max(totals.GrandTotal - info.PreviousDue, 0D), 2)
        ' Negative payments are clamped to 0. Note that below, this payment figure goes into Debit
        ' and the due figure goes into Credit.
        Dim paymentCredit As Decimal = Math.Round(Math.Max(info.TotalPayment, 0D), 2)

        Using upd As New SqlCommand("
UPDATE dbo.SupplierLedgerBook
SET [Date]=@Date,
    [Name]=@Name,
    Debit=@Debit,
    Credit=@Credit,
    PartyID=@PartyID
WHERE LedgerNo=@LedgerNo AND Label=N'فاتورة مشتريات'", cn, tr)
            upd.Parameters.AddWithValue("@Date", info.PurchaseDate)
            upd.Parameters.AddWithValue("@Name", If(info.SupplierName, ""))
            upd.Parameters.AddWithValue("@Debit", paymentCredit)
            upd.Parameters.AddWithValue("@Credit", dueDebit)
            upd.Parameters.AddWithValue("@PartyID", If(info.SupplierCode, ""))
            upd.Parameters.AddWithValue("@LedgerNo", info.InvoiceNo)
            ' Rows are matched by invoice number plus the fixed purchase-invoice label. Every
            ' matching row gets the same values, so duplicate rows stay duplicated.
            Dim rows As Integer = upd.ExecuteNonQuery()
            ' Zero affected rows means no ledger row was found, so the same values are inserted
            ' instead. Together the two statements act as an upsert.
            If rows <= 0 Then
                Using ins As New SqlCommand("
INSERT INTO dbo.SupplierLedgerBook([Date], [Name], LedgerNo, Label, Debit, Credit, PartyID)
VALUES(@Date, @Name, @LedgerNo, N'فاتورة مشتريات', @Debit, @Credit, @PartyID)", cn, tr)
                    ins.Parameters.AddWithValue("@Date", info.PurchaseDate)
                    ins.Parameters.AddWithValue("@Name", If(info.SupplierName, ""))
                    ins.Parameters.AddWithValue("@LedgerNo", info.InvoiceNo)
                    ins.Parameters.AddWithValue("@Debit", paymentCredit)
                    ins.Parameters.AddWithValue("@Credit", dueDebit)
                    ins.Parameters.AddWithValue("@PartyID", If(info.SupplierCode, ""))
                    ins.ExecuteNonQuery()
                End Using
            End If
        End Using

        ' Runs whether the ledger row was updated or inserted, so afterwards the purchase label
        ' for this invoice is found only in SupplierLedgerBook.
        Using del As New SqlCommand("
DELETE FROM dbo.LedgerBook
WHERE LedgerNo=@LedgerNo AND Label=N'فاتورة مشتريات'", cn, tr)
            del.Parameters.AddWithValue("@LedgerNo", info.InvoiceNo)
            del.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the new AdjustmentID. All inserts share tr, so the header and detail rows commit or
    ''' roll back together with the caller's transaction.
    ''' </summary>
    Private Function SaveAdjustmentAudit(cn As SqlConnection, tr As SqlTransaction, oldInfo As PurchaseAdjustmentInvoiceInfo, newTotals As PurchaseAdjustmentTotals) As Integer
        ' The user ID is trimmed once here, and the same trimmed value is used for the name
        ' lookup, the employee lookup and the stored ChangedByUserID.
        Dim userId As String = If(CurrentUserId, "").Trim()
        Dim employeeName As String = GetUserDisplayName(userId, cn, tr)
        ' Holds either an ID value or DBNull.Value, so the parameter below can store SQL NULL when
        ' no employee is found.
        Dim employeeId As Object = GetUserEmployeeIdValue(userId, cn, tr)
        Dim notes As String = txtAdjustmentNotes.Text.Trim()
        Dim adjustmentId As Integer

        ' The INSERT and SCOPE_IDENTITY run in one batch, so the identity returned is the one
        ' generated by this insert in this scope.
        Using logCmd As New SqlCommand("
INSERT INTO dbo.PurchaseInvoiceAdjustmentLog
(PurchaseID, InvoiceNo, SupplierID, SupplierCode, SupplierName, OldSubTotal, NewSubTotal, OldDiscountAmount, NewDiscountAmount, OldVATAmount, NewVATAmount, OldGrandTotal, NewGrandTotal, OldPaymentDue, NewPaymentDue, ChangedByUserID, ChangedByEmployeeName, ChangedByEmployeeID, Notes, CreatedAt)
VALUES
(@PurchaseID, @InvoiceNo, @SupplierID, @SupplierCode, @SupplierName, @OldSubTotal, @NewSubTotal, @OldDiscountAmount, @NewDiscountAmount, @OldVATAmount, @NewVATAmount, @OldGrandTotal, @NewGrandTotal, @OldPaymentDue, @NewPaymentDue, @ChangedByUserID, @ChangedByEmployeeName, @ChangedByEmployeeID, @Notes, GETDATE());
SELECT CAST(SCOPE_IDENTITY() AS INT);", cn, tr)
            ' Old figures come from the header loaded before the edit (oldInfo), and new figures
            ' come from the recalculated totals. This pairing lets each log row show before and
            ' after values.
            logCmd.Parameters.AddWithValue("@PurchaseID", oldInfo.PurchaseId)
            logCmd.Parameters.AddWithValue("@InvoiceNo", oldInfo.InvoiceNo)
            logCmd.Parameters.AddWithValue("@SupplierID", oldInfo.SupplierDbId)
            logCmd.Parameters.AddWithValue("@SupplierCode", If(oldInfo.SupplierCode, ""))
            logCmd.Parameters.AddWithValue("@SupplierName", If(oldInfo.SupplierName, ""))
            logCmd.Parameters.AddWithValue("@OldSubTotal", oldInfo.SubTotal)
            logCmd.Parameters.AddWithValue("@NewSubTotal", newTotals.SubTotal)
            logCmd.Parameters.AddWithValue("@OldDiscountAmount", oldInfo.DiscountAmount)
            logCmd.Parameters.AddWithValue("@NewDiscountAmount", newTotals.DiscountAmount)
            logCmd.Parameters.AddWithValue("@OldVATAmount", oldInfo.VATAmount)
            logCmd.Parameters.AddWithValue("@NewVATAmount", newTotals.VATAmount)
            logCmd.Parameters.AddWithValue("@OldGrandTotal", oldInfo.GrandTotal)
            logCmd.Parameters.AddWithValue("@NewGrandTotal", newTotals.GrandTotal)
            logCmd.Parameters.AddWithValue("@OldPaymentDue", oldInfo.PaymentDue)
            logCmd.Parameters.AddWithValue("@NewPaymentDue", newTotals.PaymentDue)
            logCmd.Parameters.AddWithValue("@ChangedByUserID", userId)
            logCmd.Parameters.AddWithValue("@ChangedByEmployeeName", employeeName)
            logCmd.Parameters.AddWithValue("@ChangedByEmployeeID", employeeId)
            logCmd.Parameters.AddWithValue("@Notes", notes)
            ' ExecuteScalar returns the cast identity, and Val turns its text into the integer
            ' used to key every detail row below.
            adjustmentId = CInt(Val(logCmd.ExecuteScalar().ToString()))
        End Using

        ' Each real grid row is visited in display order. The blank new-row placeholder is
        ' skipped, as is any row whose Tag does not hold the original row state.
        For Each row As DataGridViewRow In dgvItems.Rows
            If row.IsNewRow Then Continue For
            ' The Tag state holds the values captured when the row was loaded. These supply the
            ' Old* columns and the fixed qty, price and product identity.
            Dim state As PurchaseAdjustmentRowState = TryCast(row.Tag, PurchaseAdjustmentRowState)
            If state Is Nothing Then Continue For

            ' New values are read from the edited grid cells at save time, so they reflect
            ' whatever the user left in those columns.
            Dim newDiscountPer As Decimal = GetDecimalCellValue(row, "colItemDiscountPer")
            Dim newDiscountAmount As Decimal = GetDecimalCellValue(row, "colItemDiscountAmount")
            Dim newVatPer As Decimal = GetDecimalCellValue(row, "colItemVATPer")
            Dim newVatAmount As Decimal = GetDecimalCellValue(row, "colItemVATAmount")
            Dim newLineTotal As Decimal = GetDecimalCellValue(row, "colItemLineTotal")

            Using detailCmd As New SqlCommand("
INSERT INTO dbo.PurchaseInvoiceAdjustmentDetail
(AdjustmentID, StockProductID, ProductID, ProductCode, ProductName, Barcode, ExpiryDate, Qty, Price, OldDiscountPer, NewDiscountPer, OldDiscountAmount, NewDiscountAmount, OldVATPer, NewVATPer, OldVATAmount, NewVATAmount, OldTotalAmount, NewTotalAmount)
VALUES
(@AdjustmentID, @StockProductID, @ProductID, @ProductCode, @ProductName, @Barcode, @ExpiryDate, @Qty, @Price, @OldDiscountPer, @NewDiscountPer, @OldDiscountAmount, @NewDiscountAmount, @OldVATPer, @NewVATPer, @OldVATAmount, @NewVATAmount, @OldTotalAmount, @NewTotalAmount)", cn, tr)
                detailCmd.Parameters.AddWithValue("@AdjustmentID", adjustmentId)
                detailCmd.Parameters.AddWithValue("@StockProductID", state.StockProductId)
                detailCmd.Parameters.AddWithValue("@ProductID", state.ProductId)
                detailCmd.Parameters.AddWithValue("@ProductCode", state.ProductCode)
                detailCmd.Parameters.AddWithValue("@ProductName", state.ProductName)
                detailCmd.Parameters.AddWithValue("@Barcode", state.Barcode)
                ' Both Nothing and DBNull.Value become DBNull.Value, so a row with no expiry
                ' stores NULL in the DATE column instead of failing.
                detailCmd.Parameters.AddWithValue("@ExpiryDate", If(state.ExpiryValue Is Nothing OrElse state.ExpiryValue Is DBNull.Value, DBNull.Value, state.ExpiryValue))
                detailCmd.Parameters.AddWithValue("@Qty", state.Qty)
                detailCmd.Parameters.AddWithValue("@Price", state.Price)
                detailCmd.Parameters.AddWithValue("@OldDiscountPer", state.OriginalDiscountPer)
                detailCmd.Parameters.AddWithValue("@NewDiscountPer", newDiscountPer)
                detailCmd.Parameters.AddWithValue("@OldDiscountAmount", state.OriginalDiscountAmount)
                detailCmd.Parameters.AddWithValue("@NewDiscountAmount", newDiscountAmount)
                detailCmd.Parameters.AddWithValue("@OldVATPer", state.OriginalVATPer)
                detailCmd.Parameters.AddWithValue("@NewVATPer", newVatPer)
                detailCmd.Parameters.AddWithValue("@OldVATAmount", state.OriginalVATAmount)
                detailCmd.Parameters.AddWithValue("@NewVATAmount", newVatAmount)
                detailCmd.Parameters.AddWithValue("@OldTotalAmount", state.OriginalLineTotal)
                detailCmd.Parameters.AddWithValue("@NewTotalAmount", newLineTotal)
                detailCmd.ExecuteNonQuery()
            End Using
        Next

        Return adjustmentId
    End Function

    ''' <summary>
    ''' Returns the Registration name for the user. It falls back to the trimmed user ID when no
    ''' name is found or any error occurs, and returns an empty string for an empty ID.
    ''' </summary>
    Private Function GetUserDisplayName(userId As String, Optional cn As SqlConnection = Nothing, Optional tr As SqlTransaction = Nothing) As String
        Dim targetUserId As String = If(userId, "").Trim()
        If targetUserId = "" Then Return ""

        Dim disposeConnection As Boolean = False
        Try
            ' When no connection is passed, a private one is opened on cs and closed in Finally. A
            ' caller-supplied connection is never closed here.
            If cn Is Nothing Then
                cn = New SqlConnection(cs)
                cn.Open()
                disposeConnection = True
            End If

            Using cmd As New SqlCommand("
SELECT TOP 1 LTRIM(RTRIM(ISNULL(Name,N'')))
FROM dbo.Registration
WHERE LTRIM(RTRIM(ISNULL(UserID,N'')))=@UserID", cn)
                ' The caller's transaction must be attached when one is active on the shared
                ' connection, or the command would fail and be swallowed by the Catch.
                If tr IsNot Nothing Then cmd.Transaction = tr
                cmd.Parameters.AddWithValue("@UserID", targetUserId)
                Dim result = cmd.ExecuteScalar()
                If result IsNot Nothing AndAlso Not DBNull.Value.Equals(result) Then
                    Return result.ToString().Trim()
                End If
            End Using
        Catch
        Finally
            If disposeConnection AndAlso cn IsNot Nothing Then
                cn.Close()
            End If
        End Try

        Return targetUserId
    End Function

    ''' <summary>
    ''' Tries Employee.EmployeeID first, then Registration.ID, and returns DBNull.Value when neither
    ''' lookup gives a value or any error occurs.
    ''' </summary>
    Private Function GetUserEmployeeIdValue(userId As String, Optional cn As SqlConnection = Nothing, Optional tr As SqlTransaction = Nothing) As Object
        Dim targetUserId As String = If(userId, "").Trim()
        If targetUserId = "" Then Return DBNull.Value

        Dim disposeConnection As Boolean = False
        Try
            If cn Is Nothing Then
                cn = New SqlConnection(cs)
                cn.Open()
                disposeConnection = True
            End If

            ' The Employee lookup runs only when the table and both columns exist, so databases
            ' without that table go straight to the Registration lookup.
            If TableExists("Employee", cn, tr) AndAlso DatabaseHasColumn("Employee", "ProgramUserID", cn, tr) AndAlso DatabaseHasColumn("Employee", "EmployeeID", cn, tr) Then
                Using cmd As New SqlCommand("
SELECT TOP 1 EmployeeID
FROM dbo.Employee
WHERE LTRIM(RTRIM(ISNULL(ProgramUserID,N'')))=@UserID
  AND ISNULL(IsDeleted,0)=0", cn)
                    If tr IsNot Nothing Then cmd.Transaction = tr
                    cmd.Parameters.AddWithValue("@UserID", targetUserId)
                    Dim result = cmd.ExecuteScalar()
                    If result IsNot Nothing AndAlso Not DBNull.Value.Equals(result) Then
                        Return result
                    End If
                End Using
            End If

            ' COL_LENGTH guards the Registration lookup, so the query returns NULL instead of
            ' raising an error when the ID column does not exist.
            Using cmd As New SqlCommand("
IF COL_LENGTH('dbo.Registration', 'ID') IS NOT NULL
    SELECT TOP 1 ID FROM dbo.Registration WHERE LTRIM(RTRIM(ISNULL(UserID,N'')))=@UserID
ELSE
    SELECT NULL", cn)
                If tr IsNot Nothing Then cmd.Transaction = tr
                cmd.Parameters.AddWithValue("@UserID", targetUserId)
                Dim result = cmd.ExecuteScalar()
                If result IsNot Nothing AndAlso Not DBNull.Value.Equals(result) Then
                    Return result
                End If
            End Using
        Catch
        Finally
            If disposeConnection AndAlso cn IsNot Nothing Then
                cn.Close()
            End If
        End Try

        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Checks for a user table (type 'U') in the dbo schema by prefixing the given name. Any error
    ''' makes it return False.
    ''' </summary>
    Private Function TableExists(tableName As String, Optional cn As SqlConnection = Nothing, Optional tr As SqlTransaction = Nothing) As Boolean
        Dim disposeConnection As Boolean = False
        Try
            If cn Is Nothing Then
                cn = New SqlConnection(cs)
                cn.Open()
                disposeConnection = True
            End If

            Using cmd As New SqlCommand("
SELECT CASE WHEN OBJECT_ID(@FullTableName, 'U') IS NULL THEN 0 ELSE 1 END", cn)
                If tr IsNot Nothing Then cmd.Transaction = tr
                cmd.Parameters.AddWithValue("@FullTableName", "dbo." & tableName)
                ' The CASE expression always yields 0 or 1, so only an existing table gives True.
                Return CInt(Val(cmd.ExecuteScalar().ToString())) = 1
            End Using
        Catch
            ' Finally still runs after this Return, so a connection opened here is closed on both
            ' the success and error paths.
            Return False
        Finally
            If disposeConnection AndAlso cn IsNot Nothing Then
                cn.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Standalone entry point that opens its own connection and transaction. All schema changes
    ''' then apply together or not at all.
    ''' </summary>
    Private Sub EnsurePurchaseInvoiceAdjustmentSchema()
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tr As SqlTransaction = cn.BeginTransaction()
                Try
                    EnsurePurchaseInvoiceAdjustmentSchema(cn, tr)
                    tr.Commit()
                Catch
                    ' A failed rollback is ignored so that the original schema error is the one
                    ' rethrown to the caller.
                    Try
                        tr.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Idempotent schema setup. Each change is guarded by COL_LENGTH or OBJECT_ID, so repeated runs
    ''' skip anything that already exists.
    ''' </summary>
    Private Sub EnsurePurchaseInvoiceAdjustmentSchema(cn As SqlConnection, tr As SqlTransaction)
        ' Each new line column is NOT NULL with a named default of 0, which fills existing
        ' Stock_Product rows with 0 when the column is added. Percentages keep 4 decimal places
        ' and amounts keep 2.
        Using cmd As New SqlCommand("
IF COL_LENGTH('dbo.Stock_Product', 'DiscountPer') IS NULL
    ALTER TABLE dbo.Stock_Product ADD DiscountPer DECIMAL(18,4) NOT NULL CONSTRAINT DF_Stock_Product_DiscountPer DEFAULT(0);
IF COL_LENGTH('dbo.Stock_Product', 'DiscountAmount') IS NULL
    ALTER TABLE dbo.Stock_Product ADD DiscountAmount DECIMAL(18,2) NOT NULL CONSTRAINT DF_Stock_Product_DiscountAmount DEFAULT(0);
IF COL_LENGTH('dbo.Stock_Product', 'VATPer') IS NULL
    ALTER TABLE dbo.Stock_Product ADD VATPer DECIMAL(18,4) NOT NULL CONSTRAINT DF_Stock_Product_VATPer DEFAULT(0);
IF COL_LENGTH('dbo.Stock_Product', 'VATAmount') IS NULL
    ALTER TABLE dbo.Stock_Product ADD VATAmount DECIMAL(18,2) NOT NULL CONSTRAINT DF_Stock_Product_VATAmount DEFAULT(0);

IF OBJECT_ID('dbo.PurchaseInvoiceAdjustmentLog', 'U') IS NULL
BEGIN
    CREATE TABLE dbo.PurchaseInvoiceAdjustmentLog
    (
        AdjustmentID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        PurchaseID INT NOT NULL,
        InvoiceNo NVARCHAR(50) NULL,
        SupplierID INT NULL,
        SupplierCode NVARCHAR(50) NULL,
        SupplierName NVARCHAR(200) NULL,
        OldSubTotal DECIMAL(18,2) NOT NULL DEFAULT(0),
        NewSubTotal DECIMAL(18,2) NOT NULL DEFAULT(0),
        OldDiscountAmount DECIMAL(18,2) NOT NULL DEFAULT(0),
        NewDiscountAmount DECIMAL(18,2) NOT NULL DEFAULT(0),
        OldVATAmount DECIMAL(18,2) NOT NULL DEFAULT(0),
        NewVATAmount DECIMAL(18,2) NOT NULL DEFAULT(0),
        OldGrandTotal DECIMAL(18,2) NOT NULL DEFAULT(0),
        NewGrandTotal DECIMAL(18,2) NOT NULL DEFAULT(0),
        OldPaymentDue DECIMAL(18,2) NOT NULL DEFAULT(0),
        NewPaymentDue DECIMAL(18,2) NOT NULL DEFAULT(0),
        ChangedByUserID NVARCHAR(50) NULL,
        ChangedByEmployeeName NVARCHAR(200) NULL,
        ChangedByEmployeeID INT NULL,
        Notes NVARCHAR(500) NULL,
        CreatedAt DATETIME NOT NULL DEFAULT(GETDATE())
    );
END;

IF OBJECT_ID('dbo.PurchaseInvoiceAdjustmentDetail', 'U') IS NULL
BEGIN
    CREATE TABLE dbo.PurchaseInvoiceAdjustmentDetail
    (
        DetailID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        AdjustmentID INT NOT NULL,
        StockProductID INT NULL,
        ProductID INT NULL,
        ProductCode NVARCHAR(50) NULL,
        ProductName NVARCHAR(200) NULL,
        Barcode NVARCHAR(100) NULL,
        ExpiryDate DATE NULL,
        Qty DECIMAL(18,4) NOT NULL DEFAULT(0),
        Price DECIMAL(18,4) NOT NULL DEFAULT(0),
        OldDiscountPer DECIMAL(18,4) NOT NULL DEFAULT(0),
        NewDiscountPer DECIMAL(18,4) NOT NULL DEFAULT(0),
        OldDiscountAmount DECIMAL(18,2) NOT NULL DEFAULT(0),
        NewDiscountAmount DECIMAL(18,2) NOT NULL DEFAULT(0),
        OldVATPer DECIMAL(18,4) NOT NULL DEFAULT(0),
        NewVATPer DECIMAL(18,4) NOT NULL DEFAULT(0),
        OldVATAmount DECIMAL(18,2) NOT NULL DEFAULT(0),
        NewVATAmount DECIMAL(18,2) NOT NULL DEFAULT(0),
        OldTotalAmount DECIMAL(18,2) NOT NULL DEFAULT(0),
        NewTotalAmount DECIMAL(18,2) NOT NULL DEFAULT(0)
    );
END;", cn, tr)
            ' All ALTER and CREATE statements run as a single batch within tr.
            cmd.ExecuteNonQuery()
        End Using

        ' Cached column-existence answers are dropped after the columns may have been added, so
        ' later checks see the current schema.
        _columnExistsCache.Clear()
    End Sub
#End Region

End Class

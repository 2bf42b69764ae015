' Records sales that pushed a product's stock below zero as rows in SaleWithoutStock, and later
' settles those rows against real stock. The schema script checks for each table, column and index
' before adding it, so it can be run again without error. After an invoice is saved,
' RecordInvoiceSaleWithoutStock clears the invoice's untouched rows and records each shortfall at
' an estimated base-unit cost. SettleSaleWithoutStock then consumes open rows oldest first from a
' list of batches, writing paired type 9 stock movements when a batch lies in another month and
' moving any cost difference onto the invoice lines. Purchases reach it through
' SettleSaleWithoutStockForPurchase and manual settlement through SettleSelectedSaleWithoutStock,
' while ApplySalesReturnToSaleWithoutStock and UndoInvoiceSaleWithoutStock unwind rows. Expiry
' dates are compared by calendar month throughout, so each quantity belongs to a month bucket per
' product and warehouse.
Imports System.Data.SqlClient

''' <summary>
''' The module keeps no mutable state. Methods that take a connection and transaction run every
''' command on them, so the UPDLOCK/HOLDLOCK row locks taken here last until the caller commits or
''' rolls back. Only the connection-string overloads open their own connection.
''' </summary>
Public Module SaleWithoutStockHelper

    ''' <summary>
    ''' سكربت التشغيل: بيع الأصناف بدون رصيد — يضيف العمود CostFinalPrice
    ''' إلى الصنف والجدول SaleWithoutStock الذي يحفظ عجز الفاتورة للتسوية.
    ''' </summary>
    Public ReadOnly SaleWithoutStockSchemaSql As String =
"IF COL_LENGTH('dbo.Product','CostFinalPrice') IS NULL ALTER TABLE dbo.Product ADD CostFinalPrice DECIMAL(18,4) NULL;" &
" IF OBJECT_ID('dbo.SaleWithoutStock','U') IS NULL BEGIN" &
" CREATE TABLE dbo.SaleWithoutStock (" &
"  ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," &
"  InvoiceID INT NOT NULL," &
"  InvoiceNo NVARCHAR(100) NULL," &
"  StockMovementID INT NULL," &
"  ProductID INT NOT NULL," &
"  WarehouseID INT NULL," &
"  Barcode NVARCHAR(100) NULL," &
"  ExpiryDate DATETIME NULL," &
"  SaleDate DATETIME NOT NULL," &
"  SoldBaseQty DECIMAL(18,4) NOT NULL," &
"  RemainingBaseQty DECIMAL(18,4) NOT NULL," &
"  EstimatedUnitCost DECIMAL(18,6) NULL," &
"  ActualUnitCost DECIMAL(18,6) NULL," &
"  Status INT NOT NULL CONSTRAINT DF_SaleWithoutStock_Status DEFAULT(0)," &
"  UserID NVARCHAR(50) NULL," &
"  EmployeeID INT NULL," &
"  CreatedAt DATETIME NOT NULL CONSTRAINT DF_SaleWithoutStock_CreatedAt DEFAULT(GETDATE())," &
"  SettledAt DATETIME NULL," &
"  SettledBy NVARCHAR(50) NULL," &
"  SettlementSource NVARCHAR(50) NULL" &
"  );" &
"  CREATE INDEX IX_SaleWithoutStock_Product ON dbo.SaleWithoutStock(ProductID, WarehouseID, Status);" &
"  CREATE INDEX IX_SaleWithoutStock_Invoice ON dbo.SaleWithoutStock(InvoiceID);" &
"  CREATE INDEX IX_SaleWithoutStock_Movement ON dbo.SaleWithoutStock(StockMovementID);" &
" END;" &
" IF COL_LENGTH('dbo.SaleWithoutStock','EstimateBasis') IS NULL" &
" ALTER TABLE dbo.SaleWithoutStock ADD EstimateBasis INT NULL;" &
" IF COL_LENGTH('dbo.SaleWithoutStock','ReturnedBaseQty') IS NULL" &
" ALTER TABLE dbo.SaleWithoutStock ADD ReturnedBaseQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_SaleWithoutStock_Returned DEFAULT(0);" &
" IF COL_LENGTH('dbo.SaleWithoutStock','TrkSettledByEmployeeID') IS NULL" &
" ALTER TABLE dbo.SaleWithoutStock ADD TrkSettledByEmployeeID INT NULL;"

    ''' <summary>
    ''' The status codes stored in SaleWithoutStock.Status. The SQL text in this module writes these
    ''' values as literals (0 through 4), and treats 0 and 1 together with RemainingBaseQty above
    ''' zero as still open, so changing a value here also means changing every query string.
    ''' </summary>
    Public Const SaleWithoutStockPending As Integer = 0
    Public Const SaleWithoutStockPartiallySettled As Integer = 1
    Public Const SaleWithoutStockSettled As Integer = 2
    ''' <summary>
    ''' Cancelled is written only by UndoInvoiceSaleWithoutStock, which also sets RemainingBaseQty
    ''' to zero. RecordInvoiceSaleWithoutStock later looks for cancelled rows that still carry
    ''' SettledAt to decide whether new rows are settled at once.
    ''' </summary>
    Public Const SaleWithoutStockCancelled As Integer = 3

    Public Const SaleWithoutStockMovementLabel As String = "بيع بدون رصيد"

    ''' <summary>
    ''' حالة الصف لما الكمية كلها تترجع قبل ما تتسوى.
    ''' </summary>
    Public Const SaleWithoutStockReturnedBeforeSettlement As Integer = 4

    ''' <summary>
    ''' فلتر المقارنة لرصيد الباتش الواحد: يعتمد على الشهر والسنة لا اليوم كاملاً.
    ''' </summary>
    Private Const BucketFilterSql As String =
        "((@Expiry IS NULL AND {0}.ExpiryDate IS NULL) OR " &
        "({0}.ExpiryDate >= DATEADD(month, DATEDIFF(month, 0, @Expiry), 0) AND " &
        " {0}.ExpiryDate < DATEADD(month, DATEDIFF(month, 0, @Expiry) + 1, 0)))"

    ''' <summary>أساس التقدير: من سعر الفاتورة ←0 أو من سعر الكارت
    ''' (آخر سعر تكلفة نهائي أو السعر فيه خصم ووات للوحدة الأصغر) ←1</summary>
    Public Const EstimateBasisInvoiceLine As Integer = 0
    Public Const EstimateBasisCardFinalCost As Integer = 1

    ''' <summary>مصدر تسوية الصنف: "PURCHASE" = فاتورة شراء، "MANUAL" = تسوية يدوية من الشاشة</summary>
    Public Const SettlementSourcePurchase As String = "PURCHASE"
    Public Const SettlementSourceManual As String = "MANUAL"

#Region "خيار التسوية التلقائية اللي بيتحكم فيه"

    ''' <summary>يضمن وجود عمود التسوية التلقائية في جدول الشركة (قاعدة قديمة)</summary>
    Private Sub EnsureAutoSettleColumn(cn As SqlConnection)
        ' The ALTER runs only when the Company table exists and lacks the column. The column is
        ' added with default 1, so existing companies start with auto-settle on, the same result
        ' the getter falls back to.
        Using c As New SqlCommand("IF OBJECT_ID('dbo.Company','U') IS NOT NULL AND " &
                                  "COL_LENGTH('dbo.Company','AutoSettleSaleWithoutStock') IS NULL " &
                                  "ALTER TABLE dbo.Company ADD AutoSettleSaleWithoutStock BIT NOT NULL CONSTRAINT DF_Company_AutoSettleSaleWithoutStock DEFAULT(1);", cn)
            c.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Adds the column if it is missing before the SELECT, so the read cannot fail on a missing
    ''' column. It returns the flag from the first Company row.
    ''' </summary>
    Public Function GetAutoSettleSaleWithoutStock(connectionString As String) As Boolean
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                EnsureAutoSettleColumn(cn)
                Using c As New SqlCommand("IF OBJECT_ID('dbo.Company','U') IS NOT NULL " &
                                          "SELECT TOP 1 CONVERT(int, AutoSettleSaleWithoutStock) FROM dbo.Company", cn)
                    Dim r = c.ExecuteScalar()
                    ' When the Company table is missing, the IF produces no result set, and an
                    ' empty table produces no row. ExecuteScalar then returns Nothing, and that
                    ' case, like a NULL value, is read as True.
                    If r Is Nothing OrElse r Is DBNull.Value Then Return True
                    Return CInt(r) <> 0
                End Using
            End Using
        Catch
            ' Any failure, including a failed connection or a failed ALTER, is also read as True,
            ' so callers always get a value.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' The UPDATE has no WHERE clause, so the flag is written to every Company row. If the table
    ''' does not exist, the call does nothing. Unlike the getter, exceptions reach the caller.
    ''' </summary>
    Public Sub SetAutoSettleSaleWithoutStock(connectionString As String, value As Boolean)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            EnsureAutoSettleColumn(cn)
            Using c As New SqlCommand("IF OBJECT_ID('dbo.Company','U') IS NOT NULL " &
                                      "UPDATE dbo.Company SET AutoSettleSaleWithoutStock=@Value", cn)
                c.Parameters.AddWithValue("@Value", If(value, 1, 0))
                c.ExecuteNonQuery()
            End Using
        End Using
    End Sub

#End Region

#Region "التسوية"

    ''' <summary>
    ''' Turns Nothing, and any string that is empty or all whitespace, into DBNull so the column is
    ''' stored as NULL. Every other value, including DBNull itself and dates boxed as Object, is
    ''' passed through unchanged. For example, "  " becomes DBNull and "A1" stays "A1".
    ''' </summary>
    Private Function DbOrNull(value As Object) As Object
        If value Is Nothing Then Return DBNull.Value
        If TypeOf value Is String AndAlso CStr(value).Trim = "" Then Return DBNull.Value
        Return value
    End Function

    ''' <summary>الرصيد المعلق (لم تتم تسويته) للصنف في مخزن معين</summary>
    Public Function GetPendingSaleWithoutStockQty(cn As SqlConnection, tr As SqlTransaction, productId As Integer, warehouseId As Integer?) As Decimal
        ' Returns zero without querying for a non-positive product id.
        If productId <= 0 Then Return 0
        ' If the table does not exist, the query returns a typed zero, and ISNULL covers an empty
        ' SUM, so CDec never sees DBNull. A warehouse of Nothing or zero or less adds no filter
        ' and sums open rows across all warehouses.
        Using c As New SqlCommand(
            "IF OBJECT_ID('dbo.SaleWithoutStock','U') IS NULL SELECT CONVERT(decimal(18,4),0) ELSE " &
            "SELECT ISNULL(SUM(RemainingBaseQty),0) FROM dbo.SaleWithoutStock WHERE ProductID=@ProductID AND Status IN (0,1) AND RemainingBaseQty>0" &
            If(warehouseId.HasValue AndAlso warehouseId.Value > 0, " AND WarehouseID=@WarehouseID", ""), cn, tr)
            c.Parameters.AddWithValue("@ProductID", productId)
            If warehouseId.HasValue AndAlso warehouseId.Value > 0 Then c.Parameters.AddWithValue("@WarehouseID", warehouseId.Value)
            Return CDec(c.ExecuteScalar())
        End Using
    End Function

    ''' <summary>كم صنف له بيع معلق (لم يُسوَّ)</summary>
    Public Function CountProductsWithPendingSaleWithoutStock(connectionString As String, productIds As IEnumerable(Of Integer), warehouseId As Integer?) As Integer
        ' Non-positive and duplicate ids are dropped. Returning early on an empty list avoids
        ' building "IN ()", which is not valid SQL. The ids are integers, so joining them into the
        ' IN list cannot change the statement's shape.
        Dim ids = productIds.Where(Function(id) id > 0).Distinct().ToList()
        If ids.Count = 0 Then Return 0
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using c As New SqlCommand(
                    "IF OBJECT_ID('dbo.SaleWithoutStock','U') IS NULL SELECT 0 ELSE " &
                    "SELECT COUNT(DISTINCT ProductID) FROM dbo.SaleWithoutStock WHERE Status IN (0,1) AND RemainingBaseQty>0 AND ProductID IN (" & String.Join(",", ids) & ")" &
                    If(warehouseId.HasValue AndAlso warehouseId.Value > 0, " AND WarehouseID=@WarehouseID", ""), cn)
                    If warehouseId.HasValue AndAlso warehouseId.Value > 0 Then c.Parameters.AddWithValue("@WarehouseID", warehouseId.Value)
                    ' Counts distinct products rather than rows. For example, ids 5, 5 and 7 with
                    ' two open rows for product 7 and none for product 5 give 1.
                    Return CInt(c.ExecuteScalar())
                End Using
            End Using
        Catch
            ' Any database error is reported as zero products with pending quantity.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' يلغي البيع بدون رصيد لفاتورة: يعكس حركات التسوية، ويمسح الصفوف اللي
    ''' لسه متسواتش، ويعلم الباقي كملغي.
    ''' </summary>
    Public Sub UndoInvoiceSaleWithoutStock(cn As SqlConnection, tr As SqlTransaction, invoiceId As Integer, reason As String, actor As String)
        ' A non-positive invoice id does nothing.
        If invoiceId <= 0 Then Return
        ' The statements run in this order because the reversal finds settlement movements through
        ' this invoice's SaleWithoutStock rows, so those rows must still exist when it runs. Each
        ' reversal is a type 9 movement with the same quantity, the opposite SignedQty, the same
        ' ReferenceNo and ReferenceID, and ReversesMovementID pointing at the original. The
        ' filters skip rows that are themselves reversals and originals already reversed, so
        ' calling this twice does not reverse anything twice. Rows with no history (pending, fully
        ' remaining, nothing returned) are deleted. All other rows become Cancelled with nothing
        ' remaining, keeping their SettledAt.
        Using c As New SqlCommand(
            "IF OBJECT_ID('dbo.SaleWithoutStock','U') IS NOT NULL " &
            "BEGIN " &
            "    INSERT dbo.StockMovement(WarehouseID, WarehouseName, ProductID, Barcode, Qty, SignedQty, ExpiryDate, BatchNo, MovementType, " &
            "                             AdjustmentReason, MovementDate, ReferenceNo, ReferenceID, UserID, ReversesMovementID, AuditPC) " &
            "    SELECT m.WarehouseID, m.WarehouseName, m.ProductID, m.Barcode, ABS(m.SignedQty), -m.SignedQty, m.ExpiryDate, m.BatchNo, 9, " &
            "           @Reason + N' | الحركة الأصلية: ' + CONVERT(nvarchar(20), m.MovementID), GETDATE(), m.ReferenceNo, m.ReferenceID, " &
            "           NULLIF(@Actor, N''), m.MovementID, HOST_NAME() " &
            "    FROM dbo.StockMovement m WITH (UPDLOCK, HOLDLOCK) " &
            "    WHERE m.MovementType = 9 AND m.ReversesMovementID IS NULL " &
            "      AND m.ReferenceID IN (SELECT w.ID FROM dbo.SaleWithoutStock w WHERE w.InvoiceID = @ID) " &
            "      AND NOT EXISTS (SELECT 1 FROM dbo.StockMovement r WHERE r.ReversesMovementID = m.MovementID); " &
            "    DELETE FROM dbo.SaleWithoutStock " &
            "    WHERE InvoiceID = @ID AND Status = 0 AND RemainingBaseQty = SoldBaseQty AND ReturnedBaseQty = 0; " &
            "    UPDATE dbo.SaleWithoutStock SET Status = 3, RemainingBaseQty = 0 " &
            "    WHERE InvoiceID = @ID AND Status <> 3; " &
            "END", cn, tr)
            c.Parameters.AddWithValue("@ID", invoiceId)
            ' A blank reason is replaced with a default text. A blank actor becomes an empty
            ' string, which NULLIF in the SQL stores as a NULL UserID.
            c.Parameters.AddWithValue("@Reason", If(String.IsNullOrWhiteSpace(reason), "إلغاء تسوية بيع بدون رصيد", reason))
            c.Parameters.AddWithValue("@Actor", If(actor, "").Trim())
            c.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>هل للصنف في الفاتورة سطر بيع بدون رصيد من غير تاريخ انتهاء (غير ملغي)</summary>
    Public Function IsSaleWithoutStockLineWithoutExpiry(cn As SqlConnection, tr As SqlTransaction, invoiceId As Integer, productId As Integer) As Boolean
        ' Returns False for non-positive ids. Otherwise it returns True when any non-cancelled row
        ' for this invoice and product has a NULL expiry, whatever its status or remaining
        ' quantity.
        If invoiceId <= 0 OrElse productId <= 0 Then Return False
        Using c As New SqlCommand(
            "IF OBJECT_ID('dbo.SaleWithoutStock','U') IS NULL SELECT 0 ELSE " &
            "SELECT COUNT(1) FROM dbo.SaleWithoutStock WHERE InvoiceID=@ID AND ProductID=@ProductID AND ExpiryDate IS NULL AND Status <> 3", cn, tr)
            c.Parameters.AddWithValue("@ID", invoiceId)
            c.Parameters.AddWithValue("@ProductID", productId)
            Return CInt(c.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>
    ''' يقرأ لسطر الفاتورة في نفس باتش الشهر: الكمية المباعة، والمرتجعة،
    ''' والمعلق اللي لسه متسواش.
    ''' </summary>
    Private Function ReadReturnBucketState(cn As SqlConnection, tr As SqlTransaction, invoiceId As Integer, productId As Integer, warehouseId As Integer?, expiryDate As Object,
                                           ByRef sold As Decimal, ByRef returned As Decimal, ByRef unsettled As Decimal) As Boolean
        ' Runs three scalar subqueries, each limited to the month of @Expiry through
        ' BucketFilterSql with the given table alias. A NULL expiry matches only NULL expiries;
        ' any other date matches from the first of its month up to, but not including, the first
        ' of the next month. A NULL @WarehouseID matches every warehouse. Sold is the negated
        ' SignedQty of unreversed type 1 movements on the invoice. Returned sums type 2 movements
        ' whose ReferenceID is one of the invoice's SalesReturn ids. Unsettled sums
        ' RemainingBaseQty of open rows.
        Using c As New SqlCommand(
            "IF OBJECT_ID('dbo.SaleWithoutStock','U') IS NULL SELECT CONVERT(decimal(18,4),0), CONVERT(decimal(18,4),0), CONVERT(decimal(18,4),0) ELSE " &
            "SELECT " &
            " (SELECT ISNULL(SUM(-m.SignedQty),0) FROM dbo.StockMovement m WHERE m.ReferenceID=@ID AND m.MovementType=1 AND m.ProductID=@ProductID  " &
            "   AND (@WarehouseID IS NULL OR ISNULL(m.WarehouseID,0)=@WarehouseID) AND " & String.Format(BucketFilterSql, "m") & "  " &
            "   AND NOT EXISTS (SELECT 1 FROM dbo.StockMovement r WHERE r.ReversesMovementID=m.MovementID)), " &
            " (SELECT ISNULL(SUM(m.SignedQty),0) FROM dbo.StockMovement m WHERE m.MovementType=2 AND m.ProductID=@ProductID  " &
            "   AND m.ReferenceID IN (SELECT SR_ID FROM dbo.SalesReturn WHERE SalesID=@ID)  " &
            "   AND (@WarehouseID IS NULL OR ISNULL(m.WarehouseID,0)=@WarehouseID) AND " & String.Format(BucketFilterSql, "m") & "), " &
            " (SELECT ISNULL(SUM(w.RemainingBaseQty),0) FROM dbo.SaleWithoutStock w WHERE w.InvoiceID=@ID AND w.ProductID=@ProductID AND w.Status IN (0,1)  " &
            "   AND (@WarehouseID IS NULL OR ISNULL(w.WarehouseID,0)=@WarehouseID) AND " & String.Format(BucketFilterSql, "w") & ")", cn, tr)
            c.Parameters.AddWithValue("@ID", invoiceId)
            c.Parameters.AddWithValue("@ProductID", productId)
            c.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue AndAlso warehouseId.Value > 0, CType(warehouseId.Value, Object), DBNull.Value))
            c.Parameters.Add("@Expiry", SqlDbType.DateTime).Value = DbOrNull(expiryDate)
            Using rd As SqlDataReader = c.ExecuteReader()
                ' Both branches select three scalars, so there is always exactly one row and the
                ' result of Read is not checked.
                rd.Read()
                sold = CDec(rd(0))
                returned = CDec(rd(1))
                unsettled = CDec(rd(2))
            End Using
        End Using
        ' The result is always True; the values are passed back through the ByRef parameters.
        Return True
    End Function

    ''' <summary>كم وحدة من المرتجع تقع على بيع بدون رصيد لم تتم تسويته
    ''' بعد — عشان واجهة المرتجع تحذر المستخدم.</summary>
    Public Function GetUnsettledReturnExcess(connectionString As String, invoiceId As Integer, productId As Integer,
                                             warehouseId As Integer?, expiryDate As Object, baseQty As Decimal) As Decimal
        ' Non-positive ids or quantity return zero without opening a connection.
        If invoiceId <= 0 OrElse productId <= 0 OrElse baseQty <= 0 Then Return 0
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Dim sold As Decimal, returned As Decimal, unsettled As Decimal
                ReadReturnBucketState(cn, Nothing, invoiceId, productId, warehouseId, expiryDate, sold, returned, unsettled)
                ' remainingPendingAfter is how much of the sale stays unreturned after this
                ' return, and only unsettled quantity beyond that counts as excess. For example,
                ' sold 10, returned 2, return 5 and unsettled 4 give max(0, 10-2-5) = 3, then
                ' min(5, max(0, 4-3)) = 1 unit to warn about.
                Dim remainingPendingAfter = Math.Max(0D, sold - returned - baseQty)
                Return Math.Min(baseQty, Math.Max(0D, unsettled - remainingPendingAfter))
            End Using
        Catch
            ' Errors yield zero, so the return screen shows no warning rather than failing.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' يطبق مرتجع العميل على صفوف «بيع بدون رصيد»: الجزء المعلق يتخصم من
    ''' RemainingBaseQty ويتسجل مرتجعًا، والباقي يرجع على الباتش اللي اتسوّى
    ''' منه البيع.
    ''' </summary>
    Public Sub ApplySalesReturnToSaleWithoutStock(cn As SqlConnection, tr As SqlTransaction, invoiceId As Integer, productId As Integer,
                                                  warehouseId As Integer?, expiryDate As Object, baseQty As Decimal,
                                                  returnId As Integer, allowUnsettledReturn As Boolean, actor As String)
        ' Non-positive ids or quantity return without touching the database.
        If invoiceId <= 0 OrElse productId <= 0 OrElse baseQty <= 0 Then Return
        Dim sold As Decimal, returned As Decimal, unsettled As Decimal
        ReadReturnBucketState(cn, tr, invoiceId, productId, warehouseId, expiryDate, sold, returned, unsettled)

        ' consumeQty is the part of the return taken from still-open rows: unsettled quantity
        ' beyond what sold minus returned leaves, capped at the returned quantity. For example,
        ' sold 10, returned 8, unsettled 4 and a return of 5 give max(0, 10-8) = 2, then min(5,
        ' 4-2) = 2 consumed, leaving 3 for the settled-batch step below.
        Dim consumeQty As Decimal = Math.Min(baseQty, Math.Max(0D, unsettled - Math.Max(0D, sold - returned)))

        If consumeQty > 0 Then
            ' The check happens before anything is written, so throwing here leaves the caller's
            ' transaction unchanged by this method.
            If Not allowUnsettledReturn Then
                Throw New InvalidOperationException(
                    "لا يمكن إرجاع " & consumeQty.ToString("0.##") & " من الصنف لأنها مباعة بدون رصيد ولم تتم تسويتها." & vbCrLf &
                    "أدخل فاتورة الشراء أو سوِّ الصنف من شاشة التسوية أولًا.")
            End If

            Dim pending As New DataTable()
            ' Locks the open rows in the same month bucket and reads them newest first (ID DESC),
            ' so a return eats into the most recently recorded shortfall first.
            Using c As New SqlCommand(
                "SELECT ID, RemainingBaseQty FROM dbo.SaleWithoutStock WITH (UPDLOCK, HOLDLOCK) " &
                "WHERE InvoiceID=@ID AND ProductID=@ProductID AND Status IN (0,1) AND RemainingBaseQty>0 " &
                "  AND (@WarehouseID IS NULL OR ISNULL(WarehouseID,0)=@WarehouseID) " &
                "  AND " & String.Format(BucketFilterSql, "dbo.SaleWithoutStock") &
                " ORDER BY ID DESC", cn, tr)
                c.Parameters.AddWithValue("@ID", invoiceId)
                c.Parameters.AddWithValue("@ProductID", productId)
                c.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue AndAlso warehouseId.Value > 0, CType(warehouseId.Value, Object), DBNull.Value))
                c.Parameters.Add("@Expiry", SqlDbType.DateTime).Value = DbOrNull(expiryDate)
                Using reader As SqlDataReader = c.ExecuteReader()
                    pending.Load(reader)
                End Using
            End Using

            Dim remaining = consumeQty
            ' Spreads consumeQty over the locked rows, each row taking at most its own
            ' RemainingBaseQty, and stops once the whole quantity has been placed.
            For Each r As DataRow In pending.Rows
                If remaining <= 0 Then Exit For
                Dim take = Math.Min(remaining, CDec(r("RemainingBaseQty")))
                If take <= 0 Then Continue For
                ' In T-SQL every SET expression reads the row's values from before the update, so
                ' each CASE tests the old RemainingBaseQty minus @Qty. If quantity remains, the
                ' status is kept. If it reaches zero while part of the sale was not returned, the
                ' row becomes Settled (2); otherwise it becomes ReturnedBeforeSettlement (4). For
                ' example, sold 5, remaining 3, take 3 gives Status 2, while sold 3, remaining 3,
                ' take 3 gives 4. The settlement fields are filled only when still NULL, with
                ' source RETURN.
                Using c2 As New SqlCommand(
                    "UPDATE dbo.SaleWithoutStock " &
                    "SET RemainingBaseQty = RemainingBaseQty - @Qty, " &
                    "    ReturnedBaseQty = ReturnedBaseQty + @Qty, " &
                    "    Status = CASE WHEN RemainingBaseQty - @Qty > 0 THEN Status " &
                    "                  WHEN SoldBaseQty - (ReturnedBaseQty + @Qty) > 0 THEN 2 " &
                    "                  ELSE 4 END, " &
                    "    SettledAt = CASE WHEN RemainingBaseQty - @Qty > 0 THEN SettledAt ELSE ISNULL(SettledAt, GETDATE()) END, " &
                    "    SettledBy = CASE WHEN RemainingBaseQty - @Qty > 0 THEN SettledBy ELSE ISNULL(SettledBy, NULLIF(@Actor, N'')) END, " &
                    "    SettlementSource = CASE WHEN RemainingBaseQty - @Qty > 0 THEN SettlementSource ELSE ISNULL(SettlementSource, N'RETURN') END " &
                    "WHERE ID = @RowID", cn, tr)
                    ' The quantity is rounded to four decimals to match the DECIMAL(18,4) columns
                    ' it is added to and subtracted from.
                    c2.Parameters.AddWithValue("@Qty", Math.Round(take, 4))
                    c2.Parameters.AddWithValue("@RowID", CInt(r("ID")))
                    c2.Parameters.AddWithValue("@Actor", If(actor, "").Trim())
                    c2.ExecuteNonQuery()
                End Using
                remaining -= take
            Next
        End If

        ' newlySold is the part of the return that falls on quantity already settled; if nothing
        ' is left, no stock needs moving back.
        Dim newlySold As Decimal = baseQty - consumeQty
        If newlySold <= 0 Then Return
        Dim batchesTable As New DataTable()
        ' For each batch expiry, works out how much settlement moved out of that batch for this
        ' invoice and product: SWS- movements with negative SignedQty on rows in the return's
        ' month bucket, grouped by expiry, minus positive SWSR- movements already written back.
        ' The 4-character prefix 'SWS-' does not match 'SWSR-', so the two sets never overlap. The
        ' '19000101' in ISNULL only makes NULL expiries join NULL expiries. Ascending ORDER BY
        ' puts NULL expiries first in SQL Server.
        Using c As New SqlCommand(
            "SELECT b.ExpiryDate, b.Barcode, b.Moved - ISNULL(r.Back, 0) AS Available " &
            "FROM (SELECT m.ExpiryDate, MAX(m.Barcode) AS Barcode, SUM(-m.SignedQty) AS Moved " &
            "  FROM dbo.StockMovement m  " &
            "  WHERE m.MovementType=9 AND m.SignedQty<0 AND m.ReversesMovementID IS NULL AND LEFT(ISNULL(m.ReferenceNo,N''),4)=N'SWS-'   " &
            "    AND m.ReferenceID IN (SELECT w.ID FROM dbo.SaleWithoutStock w WHERE w.InvoiceID=@ID AND w.ProductID=@ProductID AND " & String.Format(BucketFilterSql, "w") & ")   " &
            "    AND NOT EXISTS (SELECT 1 FROM dbo.StockMovement x WHERE x.ReversesMovementID=m.MovementID) " &
            "  GROUP BY m.ExpiryDate) b " &
            "LEFT JOIN (SELECT m.ExpiryDate, SUM(m.SignedQty) AS Back  " &
            "  FROM dbo.StockMovement m  " &
            "  WHERE m.MovementType=9 AND m.SignedQty>0 AND LEFT(ISNULL(m.ReferenceNo,N''),5)=N'SWSR-' AND m.ProductID=@ProductID   " &
            "   AND m.ReferenceID IN (SELECT w.ID FROM dbo.SaleWithoutStock w WHERE w.InvoiceID=@ID AND w.ProductID=@ProductID) " &
            " GROUP BY m.ExpiryDate) r ON ISNULL(r.ExpiryDate,'19000101')=ISNULL(b.ExpiryDate,'19000101') " &
            "WHERE b.Moved - ISNULL(r.Back, 0) > 0 " &
            "ORDER BY b.ExpiryDate", cn, tr)
            c.Parameters.AddWithValue("@ID", invoiceId)
            c.Parameters.AddWithValue("@ProductID", productId)
            c.Parameters.Add("@Expiry", SqlDbType.DateTime).Value = DbOrNull(expiryDate)
            Using reader As SqlDataReader = c.ExecuteReader()
                batchesTable.Load(reader)
            End Using
        End Using
        ' No batch with quantity left means nothing was taken from other batches, so there is
        ' nothing to move back.
        If batchesTable.Rows.Count = 0 Then Return

        Dim targetRowId As Object
        ' The write-back movements are tied to the latest row of this invoice and product that has
        ' SettledAt, so the SWSR- subquery finds them on later returns. If there is no such row,
        ' nothing is written.
        Using c As New SqlCommand(
            "SELECT TOP 1 ID FROM dbo.SaleWithoutStock " &
            "WHERE InvoiceID=@ID AND ProductID=@ProductID AND SettledAt IS NOT NULL " &
            "ORDER BY ID DESC", cn, tr)
            c.Parameters.AddWithValue("@ID", invoiceId)
            c.Parameters.AddWithValue("@ProductID", productId)
            targetRowId = c.ExecuteScalar()
        End Using
        If targetRowId Is Nothing OrElse targetRowId Is DBNull.Value Then Return

        Dim remainingNet As Decimal = newlySold
        ' Batches in the same month as the returned goods are skipped, because that stock is
        ' already in the return's bucket. Each other batch gets at most its Available quantity.
        For Each b As DataRow In batchesTable.Rows
            If remainingNet <= 0 Then Exit For
            If SameExpiryBucket(b("ExpiryDate"), expiryDate) Then Continue For
            Dim take = Math.Round(Math.Min(remainingNet, CDec(b("Available"))), 4)
            If take <= 0 Then Continue For
            ' Writes a pair of type 9 movements: -take on the return's expiry, with no barcode,
            ' and +take on the batch's expiry, with its barcode. This moves the returned units
            ' back to the month bucket that settlement drew from. RefNo is SWSR- plus the return
            ' id; these positive rows are what the query above subtracts next time, so repeated
            ' returns cannot send back more than settlement took.
            Using c As New SqlCommand(
                "INSERT dbo.StockMovement(WarehouseID, ProductID, Barcode, Qty, SignedQty, ExpiryDate, MovementType, AdjustmentReason," &
                "                         MovementDate, ReferenceNo, ReferenceID, UserID, AuditPC)" &
                "VALUES (@WarehouseID, @ProductID, NULL, @Qty, -@Qty, @ReturnExpiry, 9, @Reason, GETDATE(), @RefNo, @RowID, @UserID, HOST_NAME())," &
                "       (@WarehouseID, @ProductID, @Barcode, @Qty, @Qty, @BatchExpiry, 9, @Reason, GETDATE(), @RefNo, @RowID, @UserID, HOST_NAME());", cn, tr)
                c.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue AndAlso warehouseId.Value > 0, CType(warehouseId.Value, Object), DBNull.Value))
                c.Parameters.AddWithValue("@ProductID", productId)
                c.Parameters.AddWithValue("@Qty", take)
                c.Parameters.Add("@ReturnExpiry", SqlDbType.DateTime).Value = DbOrNull(expiryDate)
                c.Parameters.Add("@BatchExpiry", SqlDbType.DateTime).Value = DbOrNull(b("ExpiryDate"))
                c.Parameters.AddWithValue("@Barcode", DbOrNull(b("Barcode")))
                c.Parameters.AddWithValue("@Reason", "إرجاع على الباتش الذي تمت منه تسوية البيع بدون رصيد")
                c.Parameters.AddWithValue("@RefNo", "SWSR-" & returnId.ToString())
                c.Parameters.AddWithValue("@RowID", CInt(targetRowId))
                c.Parameters.AddWithValue("@UserID", If(Not String.IsNullOrWhiteSpace(actor), CType(actor.Trim(), Object), DBNull.Value))
                c.ExecuteNonQuery()
            End Using
            remainingNet -= take
        Next
    End Sub

    ''' <summary>
    ''' Two values are in the same bucket when both are NULL or DBNull, or when both are dates with
    ''' the same year and month; exactly one missing gives False. For example, the 3rd and the 28th
    ''' of the same month match, while the last day of one month and the first of the next do not.
    ''' </summary>
    Private Function SameExpiryBucket(a As Object, b As Object) As Boolean
        Dim aNull = a Is Nothing OrElse a Is DBNull.Value
        Dim bNull = b Is Nothing OrElse b Is DBNull.Value
        If aNull OrElse bNull Then Return aNull AndAlso bNull
        Dim d1 = CDate(a), d2 = CDate(b)
        Return d1.Year = d2.Year AndAlso d1.Month = d2.Month
    End Function

    ''' <summary>
    ''' يسوّي البيع بدون رصيد لصنف. onlyRowIds لو متحدد بيسوّي الصفوف
    ''' اللي IDs بتاعتها فقط (تسوية يدوية). غير كده بيسوّي كل المعلق للصنف.
    ''' فرق التكلفة عن التقدير بيتحمل على سطور الفاتورة.
    ''' </summary>
    Public Function SettleSaleWithoutStock(cn As SqlConnection, tr As SqlTransaction,
                                           productId As Integer, warehouseId As Integer?,
                                           batches As List(Of SaleWithoutStockBatch),
                                           actor As String, source As String,
                                           Optional onlyRowIds As IEnumerable(Of Integer) = Nothing) As Decimal
        ' Returns the total base quantity settled in this call; zero when there is no product or
        ' no batches.
        If productId <= 0 OrElse batches Is Nothing OrElse batches.Count = 0 Then Return 0

        Dim pending As New DataTable()
        ' Locks and reads the open rows oldest first (SaleDate, then ID), so earlier shortfalls
        ' are settled first. Warehouse matching uses ISNULL to zero: a warehouse of Nothing
        ' matches only rows whose warehouse is NULL or 0, unlike the return queries where NULL
        ' matches all warehouses.
        Using c As New SqlCommand(
            "SELECT ID, InvoiceID, InvoiceNo, ExpiryDate, Barcode, SoldBaseQty, RemainingBaseQty, EstimatedUnitCost, ISNULL(EstimateBasis, 0) AS EstimateBasis, ISNULL(ActualUnitCost, 0) AS ActualUnitCost " &
            "FROM dbo.SaleWithoutStock WITH (UPDLOCK, HOLDLOCK) " &
            "WHERE ProductID=@ProductID AND ISNULL(WarehouseID,0)=ISNULL(@WarehouseID,0) AND Status IN (0,1) AND RemainingBaseQty>0 " &
            "ORDER BY SaleDate, ID", cn, tr)
            c.Parameters.AddWithValue("@ProductID", productId)
            c.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue, CType(warehouseId.Value, Object), DBNull.Value))
            Using reader As SqlDataReader = c.ExecuteReader()
                pending.Load(reader)
            End Using
        End Using
        If pending.Rows.Count = 0 Then Return 0

        ' Nothing means every open row is eligible; otherwise only the listed row ids are settled.
        Dim onlyIds As HashSet(Of Integer) = If(onlyRowIds Is Nothing, Nothing, New HashSet(Of Integer)(onlyRowIds))

        Dim cardFinalCost As Decimal = 0D
        Dim lastCost As Decimal = 0D
        ' Converts two product-card prices to a per-base-unit cost by dividing by a factor taken
        ' from DefaultPurchaseUnit. Small or unknown gives 1; Medium and Large give SmallUnitQty
        ' over that unit's quantity, for example 24/6 = 4, so 40 becomes 10. FinalCost uses
        ' CostFinalPrice when it is non-zero, otherwise SellingPrice less Discount and VAT
        ' percent: 100 with 10 and 14 gives 76. A zero divisor gives NULL through NULLIF.
        Using c As New SqlCommand(
            "SELECT v.FinalCost / NULLIF(v.Factor, 0), v.Cost / NULLIF(v.Factor, 0) " &
            "FROM (SELECT COALESCE(NULLIF(p.CostFinalPrice, 0), " &
            "                      p.SellingPrice * (1 - (ISNULL(p.Discount, 0) + ISNULL(p.VAT, 0)) / 100.0)) AS FinalCost, " &
            "             p.CostPrice AS Cost, " &
            "             CASE p.DefaultPurchaseUnit WHEN 'Small' THEN 1.0 " &
            "                                        WHEN 'Medium' THEN p.SmallUnitQty / NULLIF(p.MediumUnitQty, 0) " &
            "                                        WHEN 'Large' THEN p.SmallUnitQty / NULLIF(p.LargeUnitQty, 0) " &
            "                                        ELSE 1.0 END AS Factor " &
            "      FROM dbo.Product p WHERE p.PID = @ProductID) v", cn, tr)
            c.Parameters.AddWithValue("@ProductID", productId)
            Using r As SqlDataReader = c.ExecuteReader()
                If r.Read() Then
                    ' A NULL cost, or no product row, leaves the value at zero, which later
                    ' disables the invoice cost adjustment for rows that use it.
                    If Not r.IsDBNull(0) Then cardFinalCost = CDec(r(0))
                    If Not r.IsDBNull(1) Then lastCost = CDec(r(1))
                End If
            End Using
        End Using

        Dim actorText As String = If(actor, "").Trim()
        Dim totalSettled As Decimal = 0D
        ' Collects cost differences per invoice so each invoice's lines are repriced once after
        ' all rows are processed.
        Dim deltaByInvoice As New Dictionary(Of Integer, Decimal)()

        For Each r As DataRow In pending.Rows
            Dim rowId = CInt(r("ID"))
            If onlyIds IsNot Nothing AndAlso Not onlyIds.Contains(rowId) Then Continue For

            Dim remaining As Decimal = CDec(r("RemainingBaseQty"))
            Dim rowSold As Decimal = CDec(r("SoldBaseQty"))
            Dim settledNow As Decimal = 0D

            ' Walks the batches in list order. The same SaleWithoutStockBatch objects have their
            ' quantities reduced as they are used, so later rows and later callers sharing the
            ' list see only what is left.
            For Each batch As SaleWithoutStockBatch In batches
                If remaining <= 0 Then Exit For
                If batch.AvailableQty <= 0 Then Continue For
                ' A batch in the row's own month needs no stock movement, so only AvailableQty
                ' limits it. A batch in another month is also capped by BucketBalance. For
                ' example, remaining 5, AvailableQty 3 and BucketBalance 2 give a take of 2.
                Dim sameBucket = SameExpiryBucket(r("ExpiryDate"), batch.ExpiryDate)
                Dim take = Math.Min(remaining, batch.AvailableQty)
                If Not sameBucket Then take = Math.Min(take, batch.BucketBalance)
                take = Math.Round(take, 4)
                If take <= 0 Then Continue For

                ' Moves stock between months with two type 9 movements: +take on the sold expiry,
                ' which fills the negative bucket, and -take on the batch expiry. Both carry RefNo
                ' SWS- plus the row id, the prefix the return logic searches for.
                If Not sameBucket Then
                    Dim reason As String = "تسوية بيع بدون رصيد - فاتورة " & Convert.ToString(r("InvoiceNo"))
                    Using c As New SqlCommand(
                        "INSERT dbo.StockMovement(WarehouseID, ProductID, Barcode, Qty, SignedQty, ExpiryDate, MovementType, AdjustmentReason," &
                        "                         MovementDate, ReferenceNo, ReferenceID, UserID, AuditPC)" &
                        "VALUES (@WarehouseID, @ProductID, @SoldBarcode, @Qty, @Qty, @SoldExpiry, 9, @Reason, GETDATE(), @RefNo, @RefID, @UserID, HOST_NAME())," &
                        "       (@WarehouseID, @ProductID, @BatchBarcode, @Qty, -@Qty, @BatchExpiry, 9, @Reason, GETDATE(), @RefNo, @RefID, @UserID, HOST_NAME());", cn, tr)
                        c.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue, CType(warehouseId.Value, Object), DBNull.Value))
                        c.Parameters.AddWithValue("@ProductID", productId)
                        c.Parameters.AddWithValue("@SoldBarcode", DbOrNull(r("Barcode")))
                        c.Parameters.AddWithValue("@SoldExpiry", DbOrNull(r("ExpiryDate")))
                        c.Parameters.AddWithValue("@BatchBarcode", DbOrNull(batch.Barcode))
                        c.Parameters.AddWithValue("@BatchExpiry", DbOrNull(batch.ExpiryDate))
                        c.Parameters.AddWithValue("@Qty", take)
                        c.Parameters.AddWithValue("@Reason", reason)
                        c.Parameters.AddWithValue("@RefNo", "SWS-" & rowId.ToString())
                        c.Parameters.AddWithValue("@RefID", rowId)
                        c.Parameters.AddWithValue("@UserID", If(actorText <> "", CType(actorText, Object), DBNull.Value))
                        c.ExecuteNonQuery()
                    End Using
                    ' BucketBalance drops only for moves across months, since same-month
                    ' settlement takes nothing out of another bucket.
                    batch.BucketBalance -= take
                End If
                batch.AvailableQty -= take
                remaining -= take
                settledNow += take
            Next

            ' Rows that no batch could cover keep their status and are left unchanged.
            If settledNow <= 0 Then Continue For

            totalSettled += settledNow
            Dim estimateBasis As Integer = CInt(r("EstimateBasis"))
            ' Rows estimated from the card (basis 1) are settled at the card final cost; rows
            ' estimated from the invoice line are settled at the card CostPrice per base unit.
            Dim estimatedBaseUnitCost As Decimal = If(estimateBasis = EstimateBasisCardFinalCost, cardFinalCost, lastCost)
            Dim estimatedUnitCost As Decimal = If(r("EstimatedUnitCost") Is DBNull.Value, 0D, CDec(r("EstimatedUnitCost")))
            ' Uses the stored RemainingBaseQty, not the local variable, so settledPreviously is
            ' what was settled or returned before this call.
            Dim settledPreviously As Decimal = rowSold - CDec(r("RemainingBaseQty"))
            Dim previousActual As Decimal = CDec(r("ActualUnitCost"))
            Dim actualForRow As Decimal = estimatedBaseUnitCost
            ' The new settlement is averaged with the earlier one. For example, 4 units at 10
            ' already settled plus 6 now at 12 give (40 + 72) / 10 = 11.2.
            If settledPreviously > 0 AndAlso settledPreviously + settledNow > 0 Then
                actualForRow = ((previousActual * settledPreviously) + (estimatedBaseUnitCost * settledNow)) / (settledPreviously + settledNow)
            End If

            ' The row becomes Settled when nothing remains and PartiallySettled otherwise, and
            ' SettledAt is overwritten on each settlement. The employee column uses SQL text from
            ' UserTrackingHelper.TrackActorSql applied to @UserID.
            Using c As New SqlCommand(
                "UPDATE dbo.SaleWithoutStock " &
                "SET RemainingBaseQty = @Remaining, " &
                "    Status = CASE WHEN @Remaining <= 0 THEN 2 ELSE 1 END, " &
                "    ActualUnitCost = @Actual, " &
                "    SettledAt = GETDATE(), SettledBy = @UserID, TrkSettledByEmployeeID = " & UserTrackingHelper.TrackActorSql("@UserID") & ", SettlementSource = @Source " &
                "WHERE ID = @ID;", cn, tr)
                c.Parameters.AddWithValue("@Remaining", Math.Round(Math.Max(remaining, 0D), 4))
                ' A cost that is not positive is stored as NULL rather than zero.
                c.Parameters.AddWithValue("@Actual", If(actualForRow > 0, CType(Math.Round(actualForRow, 6), Object), DBNull.Value))
                c.Parameters.AddWithValue("@UserID", If(actorText <> "", CType(actorText, Object), DBNull.Value))
                c.Parameters.AddWithValue("@Source", source)
                c.Parameters.AddWithValue("@ID", rowId)
                c.ExecuteNonQuery()
            End Using

            ' The difference is added only when both the estimate and the settlement cost are
            ' known and they differ. For example, settling 6 units at 12 against an estimate of 11
            ' adds +6 to that invoice.
            If estimatedUnitCost > 0 AndAlso estimatedBaseUnitCost > 0 AndAlso estimatedBaseUnitCost <> estimatedUnitCost Then
                Dim invoiceId As Integer = CInt(r("InvoiceID"))
                Dim delta As Decimal = settledNow * (estimatedBaseUnitCost - estimatedUnitCost)
                If deltaByInvoice.ContainsKey(invoiceId) Then
                    deltaByInvoice(invoiceId) += delta
                Else
                    deltaByInvoice.Add(invoiceId, delta)
                End If
            End If
        Next

        ' Reprices every line for this product on the invoice so the total base cost changes by
        ' the delta, keeping each line's UnitQty scaling. For example, one line with Qty 10,
        ' UnitQty 1 and CostPrice 10 gives a total of 100, and a delta of +6 sets CostPrice to
        ' 10.6. Nothing changes when the invoice has no quantity or the new total would not be
        ' positive.
        For Each invoiceDelta In deltaByInvoice
            If invoiceDelta.Value = 0D Then Continue For
            Using c As New SqlCommand(
                "DECLARE @TotalCost decimal(38,10), @TotalQty decimal(38,10); " &
                "SELECT @TotalCost = SUM(CostPrice * Qty / NULLIF(UnitQty, 0)), @TotalQty = SUM(Qty) " &
                "FROM dbo.Invoice_Product WHERE InvoiceID = @InvoiceID AND ProductID = @ProductID; " &
                "IF ISNULL(@TotalQty, 0) > 0 AND @TotalCost + @Delta > 0 " &
                "    UPDATE dbo.Invoice_Product " &
                "    SET CostPrice = ROUND((@TotalCost + @Delta) / @TotalQty * ISNULL(NULLIF(UnitQty, 0), 1), 4) " &
                "    WHERE InvoiceID = @InvoiceID AND ProductID = @ProductID;", cn, tr)
                c.Parameters.AddWithValue("@InvoiceID", invoiceDelta.Key)
                c.Parameters.AddWithValue("@ProductID", productId)
                c.Parameters.AddWithValue("@Delta", invoiceDelta.Value)
                c.ExecuteNonQuery()
            End Using
        Next

        ' The return value is in base units and counts rows that were newly settled or partly
        ' settled.
        Return totalSettled
    End Function

    ''' <summary>
    ''' يسوّي البيع بدون رصيد للأصناف اللي دخلت في فاتورة شراء، من باتشات
    ''' الشراء نفسها.
    ''' </summary>
    Public Function SettleSaleWithoutStockForPurchase(cn As SqlConnection, tr As SqlTransaction,
                                                      purchaseId As Integer, actor As String) As Decimal
        ' A non-positive purchase id returns zero.
        If purchaseId <= 0 Then Return 0
        Dim purchased As New DataTable()
        ' Reads the purchase's type 3 movements, netted per product, warehouse and exact expiry,
        ' keeping only products and warehouses that still have open rows and a positive net
        ' quantity. Dated expiries come first in date order, with NULL expiries last, which is the
        ' order batches are consumed in.
        Using c As New SqlCommand(
            "IF OBJECT_ID('dbo.SaleWithoutStock','U') IS NOT NULL " &
            "SELECT m.ProductID, m.WarehouseID, m.ExpiryDate, MAX(m.Barcode) AS Barcode, SUM(m.SignedQty) AS Qty " &
            "FROM dbo.StockMovement m " &
            "WHERE m.ReferenceID = @ID AND m.MovementType = 3 " &
            "  AND EXISTS (SELECT 1 FROM dbo.SaleWithoutStock w " &
            "              WHERE w.ProductID = m.ProductID AND ISNULL(w.WarehouseID, 0) = ISNULL(m.WarehouseID, 0) " &
            "                AND w.Status IN (0, 1) AND w.RemainingBaseQty > 0) " &
            "GROUP BY m.ProductID, m.WarehouseID, m.ExpiryDate " &
            "HAVING SUM(m.SignedQty) > 0 " &
            "ORDER BY m.ProductID, CASE WHEN m.ExpiryDate IS NULL THEN 1 ELSE 0 END, m.ExpiryDate;", cn, tr)
            c.Parameters.AddWithValue("@ID", purchaseId)
            Using reader As SqlDataReader = c.ExecuteReader()
                purchased.Load(reader)
            End Using
        End Using
        If purchased.Rows.Count = 0 Then Return 0

        Dim totalSettled As Decimal = 0D
        ' Groups by product and warehouse, counting a NULL warehouse as 0, so each settlement call
        ' gets all of that pair's expiry batches together. Warehouse 0 is passed on as Nothing,
        ' which the settlement query again matches to NULL or 0.
        For Each g In purchased.Rows.Cast(Of DataRow)().GroupBy(
            Function(r) New With {Key .ProductID = CInt(r("ProductID")), Key .WarehouseID = If(r("WarehouseID") Is DBNull.Value, 0, CInt(r("WarehouseID")))})
            Dim warehouseId As Integer? = If(g.Key.WarehouseID > 0, CType(g.Key.WarehouseID, Integer?), Nothing)
            Dim batches As New List(Of SaleWithoutStockBatch)()
            For Each prow In g
                ' AvailableQty is limited to what this purchase added, while BucketBalance is the
                ' whole month bucket's current net stock within the transaction, which caps moves
                ' across months.
                batches.Add(New SaleWithoutStockBatch() With {
                    .ExpiryDate = prow("ExpiryDate"),
                    .Barcode = Convert.ToString(prow("Barcode")),
                    .AvailableQty = CDec(prow("Qty")),
                    .BucketBalance = GetBucketBalance(cn, tr, g.Key.ProductID, warehouseId, prow("ExpiryDate"))
                })
            Next
            ' Settles all open rows of the pair (no id filter) and tags them with the PURCHASE
            ' source.
            totalSettled += SettleSaleWithoutStock(cn, tr, g.Key.ProductID, warehouseId, batches, actor, SettlementSourcePurchase, Nothing)
        Next
        Return totalSettled
    End Function

    ''' <summary>
    ''' الباتشات اللي ليها رصيد موجب للصنف، مجمّعة بالشهر — للتسوية من غير
    ''' شراء جديد.
    ''' </summary>
    Public Function GetSettlementBatchesFromStock(cn As SqlConnection, tr As SqlTransaction, productId As Integer, warehouseId As Integer?) As List(Of SaleWithoutStockBatch)
        ' Returns an empty list when the product has no month with stock, which makes
        ' SettleSaleWithoutStock return zero.
        Dim batches As New List(Of SaleWithoutStockBatch)()
        ' Nets all movements per expiry month with locks held, keeping months above 0.0001. The
        ' NULL-expiry group is sorted last. MIN(ExpiryDate) is the representative date, which is
        ' enough because buckets are compared by month. AvailableQty and BucketBalance both start
        ' at the month's net quantity.
        Using c As New SqlCommand(
            "SELECT DATEADD(month, DATEDIFF(month, 0, ExpiryDate), 0) AS ExpiryMonth, " &
            "       MIN(ExpiryDate) AS ExpiryDate, MAX(Barcode) AS Barcode, SUM(SignedQty) AS Qty " &
            "FROM dbo.StockMovement WITH (UPDLOCK, HOLDLOCK) " &
            "WHERE ProductID = @ProductID AND ISNULL(WarehouseID, 0) = ISNULL(@WarehouseID, 0) " &
            "GROUP BY DATEADD(month, DATEDIFF(month, 0, ExpiryDate), 0) " &
            "HAVING SUM(SignedQty) > 0.0001 " &
            "ORDER BY CASE WHEN DATEADD(month, DATEDIFF(month, 0, ExpiryDate), 0) IS NULL THEN 1 ELSE 0 END, " &
            "         ExpiryMonth;", cn, tr)
            c.Parameters.AddWithValue("@ProductID", productId)
            c.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue, CType(warehouseId.Value, Object), DBNull.Value))
            Using reader As SqlDataReader = c.ExecuteReader()
                While reader.Read()
                    Dim qty As Decimal = CDec(reader("Qty"))
                    batches.Add(New SaleWithoutStockBatch() With {
                        .ExpiryDate = reader("ExpiryDate"),
                        .Barcode = Convert.ToString(reader("Barcode")),
                        .AvailableQty = qty,
                        .BucketBalance = qty
                    })
                End While
            End Using
        End Using
        Return batches
    End Function

    ''' <summary>
    ''' يسوّي صفوف محددة بالـ IDs (تسوية يدوية من الشاشة) من الرصيد الموجود.
    ''' </summary>
    Public Function SettleSelectedSaleWithoutStock(connectionString As String, rowIds As IEnumerable(Of Integer), actor As String) As Decimal
        ' Non-positive and duplicate ids are removed; an empty list returns zero without opening a
        ' connection.
        Dim ids = rowIds.Where(Function(id) id > 0).Distinct().ToList()
        If ids.Count = 0 Then Return 0
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' All settlement for the selection runs in one transaction: any exception rolls
            ' everything back and is rethrown, and otherwise the work is committed before the
            ' total is returned.
            Using tr = cn.BeginTransaction()
                Try
                    Dim dt As New DataTable()
                    ' Finds each distinct product and warehouse among the selected rows that are
                    ' still open; ids are integers joined into the IN list.
                    Using c As New SqlCommand(
                        "SELECT DISTINCT ProductID, WarehouseID FROM dbo.SaleWithoutStock " &
                        "WHERE ID IN (" & String.Join(",", ids) & ") AND Status IN (0,1) AND RemainingBaseQty>0", cn, tr)
                        Using reader As SqlDataReader = c.ExecuteReader()
                            dt.Load(reader)
                        End Using
                    End Using

                    Dim totalSettled As Decimal = 0D
                    For Each row As DataRow In dt.Rows
                        Dim productId = CInt(row("ProductID"))
                        Dim warehouseId As Integer? = If(row("WarehouseID") IsNot DBNull.Value, CType(CInt(row("WarehouseID")), Integer?), Nothing)
                        Dim batches = GetSettlementBatchesFromStock(cn, tr, productId, warehouseId)
                        ' Passing the full id list as onlyRowIds limits settlement to the selected
                        ' rows, even though the batches come from the product's whole stock.
                        totalSettled += SettleSaleWithoutStock(cn, tr, productId, warehouseId, batches, actor, SettlementSourceManual, ids)
                    Next

                    tr.Commit()
                    Return totalSettled
                Catch
                    tr.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the net SignedQty of the month bucket, reading under update locks. It uses the same
    ''' month test as BucketFilterSql, written inline. A warehouse of Nothing matches only NULL or 0
    ''' warehouses, and a NULL expiry matches only NULL expiries.
    ''' </summary>
    Public Function GetBucketBalance(cn As SqlConnection, tr As SqlTransaction, productId As Integer, warehouseId As Integer?, expiryDate As Object) As Decimal
        Using c As New SqlCommand(
            "SELECT ISNULL(SUM(SignedQty), 0) FROM dbo.StockMovement WITH (UPDLOCK, HOLDLOCK) " &
            "WHERE ProductID = @ProductID AND ISNULL(WarehouseID, 0) = ISNULL(@WarehouseID, 0) " &
            "  AND ((@Expiry IS NULL AND ExpiryDate IS NULL) " &
            "    OR (ExpiryDate >= DATEADD(month, DATEDIFF(month, 0, @Expiry), 0) AND ExpiryDate < DATEADD(month, DATEDIFF(month, 0, @Expiry) + 1, 0)))", cn, tr)
            c.Parameters.AddWithValue("@ProductID", productId)
            c.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue, CType(warehouseId.Value, Object), DBNull.Value))
            c.Parameters.Add("@Expiry", SqlDbType.DateTime).Value = DbOrNull(expiryDate)
            Return CDec(c.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' يمسح صفوف الفاتورة اللي لسه متسواتش خالص — قبل ما يتحسب العجز من جديد.
    ''' </summary>
    Public Sub ClearUnsettledSaleWithoutStock(cn As SqlConnection, tr As SqlTransaction, invoiceId As Integer)
        ' Deletes only pending rows whose remaining quantity equals the sold quantity, so rows
        ' with any settlement stay. A non-positive invoice id or a missing table does nothing.
        If invoiceId <= 0 Then Return
        Using c As New SqlCommand("IF OBJECT_ID('dbo.SaleWithoutStock','U') IS NOT NULL " &
                                  "DELETE FROM dbo.SaleWithoutStock WHERE InvoiceID=@ID AND Status=0 AND RemainingBaseQty=SoldBaseQty;", cn, tr)
            c.Parameters.AddWithValue("@ID", invoiceId)
            c.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' بعد حفظ الفاتورة: يسجل عجز كل صنف اتباع بدون رصيد في SaleWithoutStock
    ''' بتكلفة تقديرية. الصفوف اللي اتسوّت قبل كده بتفضل زي ما هي.
    ''' </summary>
    Public Sub RecordInvoiceSaleWithoutStock(cn As SqlConnection, tr As SqlTransaction, invoiceId As Integer, actor As String)
        ' Clearing comes first so the Pending sum below does not count this invoice's old
        ' untouched rows, which would otherwise lower the new shortfall and leave duplicate rows.
        If invoiceId <= 0 Then Return
        ' شيل الصفوف المعلقة اللي لسه متسواتش قبل ما نحسب العجز من جديد
        ClearUnsettledSaleWithoutStock(cn, tr, invoiceId)

        ' عجز كل صنف في الفاتورة لكل باتش شهري: الرصيد السالب بعد خصم المعلق
        Dim items As New DataTable()
        ' mv nets this invoice's unreversed type 1 movements for non-service products per
        ' warehouse and exact expiry. bucket adds the month bucket's total balance and the open
        ' RemainingBaseQty of all invoices in that bucket. ShortQty is the smaller of the invoice
        ' quantity and -Balance - Pending. For example, sold 5, balance -7 and pending 3 give
        ' min(5, 4) = 4. Only shortfalls above 0.0001 are kept. WasPurchased checks type 3 or 6
        ' movements for the product in any warehouse.
        Using c As New SqlCommand(
            ";WITH mv AS ( " &
            "    SELECT m.ProductID, m.WarehouseID, m.ExpiryDate, " &
            "           MAX(m.Barcode) AS Barcode, MAX(m.MovementID) AS MovementID, SUM(-m.SignedQty) AS Qty " &
            "    FROM dbo.StockMovement m " &
            "    JOIN dbo.Product p ON p.PID = m.ProductID AND ISNULL(p.IsServiceProduct, 0) = 0 " &
            "    WHERE m.ReferenceID = @ID AND m.MovementType = 1 " &
            "      AND NOT EXISTS (SELECT 1 FROM dbo.StockMovement r WHERE r.ReversesMovementID = m.MovementID) " &
            "    GROUP BY m.ProductID, m.WarehouseID, m.ExpiryDate " &
            "), bucket AS ( " &
            "    SELECT mv.*, " &
            "        (SELECT ISNULL(SUM(s.SignedQty), 0) FROM dbo.StockMovement s " &
            "          WHERE s.ProductID = mv.ProductID AND ISNULL(s.WarehouseID, 0) = ISNULL(mv.WarehouseID, 0) " &
            "            AND ((mv.ExpiryDate IS NULL AND s.ExpiryDate IS NULL) " &
            "              OR (s.ExpiryDate >= DATEADD(month, DATEDIFF(month, 0, mv.ExpiryDate), 0) " &
            "                  AND s.ExpiryDate < DATEADD(month, DATEDIFF(month, 0, mv.ExpiryDate) + 1, 0)))) AS Balance, " &
            "        (SELECT ISNULL(SUM(w.RemainingBaseQty), 0) FROM dbo.SaleWithoutStock w " &
            "          WHERE w.ProductID = mv.ProductID AND ISNULL(w.WarehouseID, 0) = ISNULL(mv.WarehouseID, 0) AND w.Status IN (0, 1) " &
            "            AND ((mv.ExpiryDate IS NULL AND w.ExpiryDate IS NULL) " &
            "              OR (w.ExpiryDate >= DATEADD(month, DATEDIFF(month, 0, mv.ExpiryDate), 0) " &
            "                  AND w.ExpiryDate < DATEADD(month, DATEDIFF(month, 0, mv.ExpiryDate) + 1, 0)))) AS Pending " &
            "    FROM mv " &
            ") " &
            "SELECT b.ProductID, b.WarehouseID, b.ExpiryDate, b.Barcode, b.MovementID, " &
            "       CASE WHEN b.Qty < -b.Balance - b.Pending THEN b.Qty ELSE -b.Balance - b.Pending END AS ShortQty, " &
            "       CASE WHEN EXISTS (SELECT 1 FROM dbo.StockMovement x WHERE x.ProductID = b.ProductID AND x.MovementType IN (3, 6)) " &
            "            THEN 1 ELSE 0 END AS WasPurchased, " &
            "       (SELECT COALESCE(NULLIF(p.CostFinalPrice, 0), " &
            "                        p.SellingPrice * (1 - (ISNULL(p.Discount, 0) + ISNULL(p.VAT, 0)) / 100.0)) " &
            "               / NULLIF(CASE p.DefaultPurchaseUnit WHEN 'Small' THEN 1.0 " &
            "                                                   WHEN 'Medium' THEN p.SmallUnitQty / NULLIF(p.MediumUnitQty, 0) " &
            "                                                   WHEN 'Large' THEN p.SmallUnitQty / NULLIF(p.LargeUnitQty, 0) " &
            "                                                   ELSE 1.0 END, 0) " &
            "          FROM dbo.Product p WHERE p.PID = b.ProductID) AS CardBaseCost, " &
            "       (SELECT SUM(d.CostPrice * d.Qty / NULLIF(d.UnitQty, 0)) / NULLIF(SUM(d.Qty), 0) " &
            "          FROM dbo.Invoice_Product d WHERE d.InvoiceID = @ID AND d.ProductID = b.ProductID) AS LineBaseCost, " &
            "       RTRIM(ISNULL((SELECT p.ProductName FROM dbo.Product p WHERE p.PID = b.ProductID), N'')) AS ProductName " &
            "FROM bucket b " &
            "WHERE -b.Balance - b.Pending > 0.0001;", cn, tr)
            c.Parameters.AddWithValue("@ID", invoiceId)
            Using reader As SqlDataReader = c.ExecuteReader()
                items.Load(reader)
            End Using
        End Using
        ' When no bucket is below zero beyond its pending quantity, nothing is recorded and
        ' nothing is settled.
        If items.Rows.Count = 0 Then Return

        ' رقم وتاريخ الفاتورة
        Dim invoiceNo As String = ""
        ' If the invoice header is missing or has no date, the current time is used as the
        ' SaleDate.
        Dim invoiceDate As DateTime = Date.Now
        Using c As New SqlCommand("SELECT InvoiceNo, InvoiceDate FROM dbo.InvoiceInfo WHERE Inv_ID=@ID", cn, tr)
            c.Parameters.AddWithValue("@ID", invoiceId)
            Using r As SqlDataReader = c.ExecuteReader()
                If r.Read() Then
                    invoiceNo = Convert.ToString(r("InvoiceNo")).Trim()
                    If Not r("InvoiceDate") Is DBNull.Value Then invoiceDate = CDate(r("InvoiceDate"))
                End If
            End Using
        End Using

        ' EmployeeID stays NULL unless the actor matches a non-deleted employee's trimmed
        ' ProgramUserID. Program users are preferred, then the highest EmployeeID.
        Dim salesEmployeeId As Object = DBNull.Value
        Dim actorText As String = If(actor, "").Trim()
        If actorText <> "" Then
            Using c As New SqlCommand("SELECT TOP 1 EmployeeID FROM dbo.Employee " &
                                      "WHERE LTRIM(RTRIM(ISNULL(ProgramUserID,N''))) = @User AND ISNULL(IsDeleted,0) = 0 " &
                                      "ORDER BY ISNULL(IsProgramUser,0) DESC, EmployeeID DESC", cn, tr)
                c.Parameters.AddWithValue("@User", actorText)
                Dim v = c.ExecuteScalar()
                If Not (v Is Nothing OrElse v Is DBNull.Value) Then salesEmployeeId = v
            End Using
        End If

        ' تسجيل صف عجز لكل صنف/باتش
        Dim settleByProduct As New Dictionary(Of Integer, List(Of Integer))()
        ' Each shortfall row becomes one SaleWithoutStock row; the new ids are grouped by product
        ' for the settlement step at the end.
        For Each r As DataRow In items.Rows
            Dim productId As Integer = CInt(r("ProductID"))
            Dim wasPurchased As Boolean = (CInt(r("WasPurchased")) = 1)
            Dim baseCost As Decimal = 0D
            ' Purchased products use the invoice lines' average base cost, which can be NULL and
            ' then leaves baseCost at zero.
            If wasPurchased Then
                ' الصنف كان اتشترى — التكلفة من سعر الشراء المدخل في سطر الفاتورة
                If Not (r("LineBaseCost") Is DBNull.Value) Then baseCost = CDec(r("LineBaseCost"))
            Else
                ' صنف ما اتشترَاش من قبل: لازم يكون له سعر شراء في كارت الصنف
                If Not (r("CardBaseCost") Is DBNull.Value) Then baseCost = CDec(r("CardBaseCost"))
                ' A product never purchased must have a positive card cost. The exception is
                ' thrown inside the caller's transaction, after any rows this loop has already
                ' inserted.
                If baseCost <= 0D Then
                    Throw New InvalidOperationException(
                        "لا يمكن البيع بدون رصيد لصنف لم يُشترَ من قبل وليس له سعر شراء في كارت الصنف." & vbCrLf &
                        "الصنف: " & Convert.ToString(r("ProductName")) & vbCrLf &
                        "حدد سعر الشراء في كارت الصنف ثم أعد الحفظ.")
                End If
                ' For never-purchased products, every line for the product on this invoice is
                ' repriced to the card base cost times its UnitQty, with a UnitQty of 0 treated as
                ' 1.
                Using c As New SqlCommand("UPDATE dbo.Invoice_Product " &
                                          "SET CostPrice=ROUND(@BaseCost * ISNULL(NULLIF(UnitQty,0),1), 4) " &
                                          "WHERE InvoiceID=@ID AND ProductID=@ProductID", cn, tr)
                    c.Parameters.AddWithValue("@BaseCost", Math.Round(baseCost, 6))
                    c.Parameters.AddWithValue("@ID", invoiceId)
                    c.Parameters.AddWithValue("@ProductID", productId)
                    c.ExecuteNonQuery()
                End Using
            End If
            ' The row opens as Pending with SoldBaseQty equal to RemainingBaseQty, both the
            ' rounded shortfall. A zero estimate is stored as NULL, which later makes
            ' SettleSaleWithoutStock skip the invoice cost adjustment for it.
            Using c As New SqlCommand(
                "INSERT dbo.SaleWithoutStock " &
                "(InvoiceID, InvoiceNo, StockMovementID, ProductID, WarehouseID, Barcode, ExpiryDate, SaleDate, " &
                " SoldBaseQty, RemainingBaseQty, EstimatedUnitCost, EstimateBasis, Status, UserID, EmployeeID) " &
                "OUTPUT inserted.ID " &
                "VALUES " &
                "(@InvoiceID, @InvoiceNo, @MovementID, @ProductID, @WarehouseID, @Barcode, @ExpiryDate, @SaleDate, " &
                " @Qty, @Qty, @Cost, @Basis, 0, @UserID, @EmployeeID);", cn, tr)
                ' The basis tells SettleSaleWithoutStock which card cost to use when it settles
                ' the row.
                c.Parameters.AddWithValue("@Basis", If(wasPurchased, EstimateBasisInvoiceLine, EstimateBasisCardFinalCost))
                c.Parameters.AddWithValue("@InvoiceID", invoiceId)
                c.Parameters.AddWithValue("@InvoiceNo", If(invoiceNo <> "", CType(invoiceNo, Object), DBNull.Value))
                c.Parameters.AddWithValue("@MovementID", r("MovementID"))
                c.Parameters.AddWithValue("@ProductID", productId)
                c.Parameters.AddWithValue("@WarehouseID", r("WarehouseID"))
                c.Parameters.AddWithValue("@Barcode", r("Barcode"))
                c.Parameters.AddWithValue("@ExpiryDate", r("ExpiryDate"))
                c.Parameters.AddWithValue("@SaleDate", invoiceDate)
                c.Parameters.AddWithValue("@Qty", Math.Round(CDec(r("ShortQty")), 4))
                c.Parameters.AddWithValue("@Cost", If(baseCost > 0, CType(Math.Round(baseCost, 6), Object), DBNull.Value))
                c.Parameters.AddWithValue("@UserID", If(actorText <> "", CType(actorText, Object), DBNull.Value))
                c.Parameters.AddWithValue("@EmployeeID", salesEmployeeId)
                ' OUTPUT inserted.ID returns the new identity value as the scalar.
                Dim newRowId As Integer = CInt(c.ExecuteScalar())
                If Not settleByProduct.ContainsKey(productId) Then settleByProduct.Add(productId, New List(Of Integer)())
                settleByProduct(productId).Add(newRowId)
            End Using
        Next

        ' تسوية الصفوف الجديدة للأصناف اللي ليها صف ملغي سبق تسويته في نفس الفاتورة
        For Each entry In settleByProduct
            ' New rows are settled at once only when this invoice already has a cancelled row for
            ' the product that had been settled. Otherwise they stay pending for a purchase or
            ' manual settlement.
            Using c As New SqlCommand(
                "SELECT COUNT(1) FROM dbo.SaleWithoutStock " &
                "WHERE InvoiceID=@ID AND ProductID=@ProductID AND Status=3 AND SettledAt IS NOT NULL", cn, tr)
                c.Parameters.AddWithValue("@ID", invoiceId)
                c.Parameters.AddWithValue("@ProductID", entry.Key)
                If CInt(c.ExecuteScalar()) <= 0 Then Continue For
            End Using

            ' The warehouse comes from the first shortfall row of the product, and those rows' ids
            ' are passed as the only rows to settle from current stock.
            Dim itemRows = items.Select("ProductID=" & entry.Key.ToString())
            Dim warehouseId As Integer? = Nothing
            If itemRows.Length > 0 AndAlso itemRows(0)("WarehouseID") IsNot DBNull.Value Then
                warehouseId = CInt(itemRows(0)("WarehouseID"))
            End If
            Dim manualBatches = GetSettlementBatchesFromStock(cn, tr, entry.Key, warehouseId)
            SettleSaleWithoutStock(cn, tr, entry.Key, warehouseId, manualBatches, actor, SettlementSourceManual, entry.Value)
        Next
    End Sub

    ''' <summary>
    ''' One source of stock for settlement. AvailableQty is how much it can still give, and
    ''' BucketBalance is how much its expiry month can lose through moves across months.
    ''' SettleSaleWithoutStock reduces both in place, and ExpiryDate defaults to DBNull, which marks
    ''' a batch without expiry.
    ''' </summary>
    Public Class SaleWithoutStockBatch
        Public Property ExpiryDate As Object = DBNull.Value
        Public Property Barcode As String = ""
        Public Property AvailableQty As Decimal
        Public Property BucketBalance As Decimal
    End Class

#End Region

End Module

' Loads a saved periodic inventory audit (its header and detail rows) into the grid, and provides
' the transactional steps that write an audit back: inserting detail records, updating product
' category and selling price, and posting stock movements. LoadAudit raises _isLoadingForm for its
' whole run and marks the form clean at the end. The writing methods take the caller's connection
' and transaction, so their commands can be committed or rolled back as one unit.
' ApplyAuditRowsToStock first collects the rows that need a change. It then writes every removal
' before any addition, and finally rebuilds temp stock once per product.
Imports System.Data.SqlClient
Imports WeifenLuo.WinFormsUI.Docking

Partial Public Class frmPeriodicInventory
    Inherits DockContent

    ''' <summary>
    ''' Replaces the grid with the audit stored under auditId, using the header row for the form
    ''' fields and the detail rows for the grid lines, then sets read-only mode from the loaded
    ''' status.
    ''' </summary>
    Public Sub LoadAudit(ByVal auditId As Integer)
        ' A non-positive id returns before anything is cleared, so the form keeps whatever it
        ' already shows.
        If auditId <= 0 Then
            Return
        End If

        ' The flag is reset in the Finally block, so it is cleared even after an early Return or
        ' an exception.
        _isLoadingForm = True
        Try
            ' If the schema cannot be ensured, the method returns before the grid is cleared, and
            ' the current content stays visible.
            If Not PeriodicInventoryHelper.EnsurePeriodicInventorySchema(cs) Then
                Return
            End If

            ' The grid and highlight cache are cleared first, so no rows from a previously loaded
            ' audit survive into this one.
            dgwAudit.Rows.Clear()
            ClearRecentAuditHighlightCache()
            LoadCategoryValues()
            PrepareCategoryColumn()

            ' One connection serves both queries; the header reader is disposed before the detail
            ' command runs, since a plain SqlConnection allows only one open reader at a time.
            Using connection As New SqlConnection(cs)
                connection.Open()

                Using command As New SqlCommand("SELECT AuditID, WarehouseID, WarehouseName, AuditDate, StatusID, Notes FROM dbo.PeriodicInventoryHeader WHERE AuditID=@AuditID", connection)
                    command.Parameters.AddWithValue("@AuditID", auditId)

                    Using reader As SqlDataReader = command.ExecuteReader()
                        ' When no header exists the grid is already empty. Only the warning is
                        ' shown: read-only mode, the status field and _isDirty are left as they
                        ' were.
                        If Not reader.Read() Then
                            MessageBox.Show("تعذر العثور على إذن الجرد المطلوب.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return
                        End If

                        txtAuditId.Text = reader("AuditID").ToString()
                        ' A NULL audit date leaves the date picker at its previous value instead
                        ' of resetting it.
                        If Not reader.IsDBNull(reader.GetOrdinal("AuditDate")) Then
                            dtpAuditDate.Value = Convert.ToDateTime(reader("AuditDate"))
                        End If
                        txtNotes.Text = If(reader.IsDBNull(reader.GetOrdinal("Notes")), "", reader("Notes").ToString())
                        ' Val turns a non-numeric status into 0. A NULL status counts as incomplete.
                        _loadedStatus = If(reader.IsDBNull(reader.GetOrdinal("StatusID")), PeriodicAuditStatus.Incomplete, CType(CInt(Val(reader("StatusID"))), PeriodicAuditStatus))
                        txtAuditStatus.Text = GetStatusText(_loadedStatus)
                        ' A NULL WarehouseID is passed as Nothing, leaving the helper only the
                        ' stored warehouse name to select by.
                        WarehouseHelper.SelectWarehouseInCombo(cmbWarehouse, If(reader.IsDBNull(reader.GetOrdinal("WarehouseID")), CType(Nothing, Integer?), CInt(Val(reader("WarehouseID")))), If(reader.IsDBNull(reader.GetOrdinal("WarehouseName")), "", reader("WarehouseName").ToString()))
                        ' The last-warehouse values are read back from the combo after selection,
                        ' so they reflect what the combo actually selected.
                        _lastWarehouseId = GetSelectedWarehouseIdValue()
                        _lastWarehouseName = GetSelectedWarehouseNameValue()
                    End Using
                End Using

                ' HasExpiryTracking prefers product_has_expire. When that is NULL, it is 1 only if
                ' the product's ExpiryDate converts to non-blank text. The LEFT JOIN keeps detail
                ' rows whose product no longer exists; such rows get 0. DetailID order restores
                ' rows in insertion order.
                Dim detailSql As String =
                    "SELECT d.DetailID, d.ProductID, d.ProductCode, d.Barcode, d.ProductName, d.CategoryBefore, d.CategoryAfter, " &
                    "d.UnitLevel, d.UnitName, d.QtyBefore, d.QtyAfter, d.QtyBeforeBase, d.QtyAfterBase, d.DifferenceQty, d.CurrentExpiry, d.NewExpiry, d.SellingPrice, " &
                    "ISNULL(p.product_has_expire, CASE WHEN NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(50), p.ExpiryDate), ''))), '') IS NULL THEN 0 ELSE 1 END) AS HasExpiryTracking " &
                    "FROM dbo.PeriodicInventoryDetails d " &
                    "LEFT OUTER JOIN dbo.Product p ON p.PID = d.ProductID " &
                    "WHERE d.AuditID=@AuditID ORDER BY d.DetailID"

                Using detailCommand As New SqlCommand(detailSql, connection)
                    detailCommand.Parameters.AddWithValue("@AuditID", auditId)

                    Using reader As SqlDataReader = detailCommand.ExecuteReader()
                        While reader.Read()
                            ' The stored category is registered before the row is added, so a
                            ' category missing from the loaded list can still be shown in the
                            ' cell.
                            EnsureCategoryValueAvailable(If(reader.IsDBNull(reader.GetOrdinal("CategoryAfter")), "", reader("CategoryAfter").ToString()))
                            Dim rowIndex As Integer = dgwAudit.Rows.Add()
                            Dim row As DataGridViewRow = dgwAudit.Rows(rowIndex)

                            row.Cells("colProductID").Value = CInt(Val(reader("ProductID")))
                            row.Cells("colProductCode").Value = If(reader.IsDBNull(reader.GetOrdinal("ProductCode")), "", reader("ProductCode").ToString())
                            row.Cells("colBarcode").Value = If(reader.IsDBNull(reader.GetOrdinal("Barcode")), "", reader("Barcode").ToString())
                            row.Cells("colProductName").Value = If(reader.IsDBNull(reader.GetOrdinal("ProductName")), "", reader("ProductName").ToString())
                            row.Cells("colCategory").Value = If(reader.IsDBNull(reader.GetOrdinal("CategoryAfter")), "", reader("CategoryAfter").ToString())
                            ' The flag is raised only while the stored unit level and quantities
                            ' are written into the cells, and lowered before
                            ' RefreshAuditRowUnitCell runs.
                            _isChangingAuditUnit = True
                            row.Cells("colUnitLevel").Value = CInt(Val(reader("UnitLevel")))
                            ' Quantities come from the stored values as they are, base and entered
                            ' units alike, instead of being recomputed from current product units.
                            row.Cells("colCurrentQtyBase").Value = FormatAuditQtyValue(CDec(Val(reader("QtyBeforeBase"))))
                            row.Cells("colNewQtyBase").Value = FormatAuditQtyValue(CDec(Val(reader("QtyAfterBase"))))
                            row.Cells("colCurrentQty").Value = FormatAuditQtyValue(CDec(Val(reader("QtyBefore"))))
                            row.Cells("colNewQty").Value = FormatAuditQtyValue(CDec(Val(reader("QtyAfter"))))
                            row.Cells("colDifference").Value = FormatAuditQtyValue(CDec(Val(reader("DifferenceQty"))))
                            ' Expiry dates are shown as month/year text, which is the same format
                            ' CaptureRowState and the stock step compare against.
                            row.Cells("colCurrentExpiry").Value = If(reader.IsDBNull(reader.GetOrdinal("CurrentExpiry")), "", Convert.ToDateTime(reader("CurrentExpiry")).ToString("MM/yyyy"))
                            row.Cells("colNewExpiry").Value = If(reader.IsDBNull(reader.GetOrdinal("NewExpiry")), "", Convert.ToDateTime(reader("NewExpiry")).ToString("MM/yyyy"))
                            row.Cells("colSellingPrice").Value = CDec(Val(reader("SellingPrice"))).ToString("0.####")
                            ' Only the entered-unit selling price is restored; the base price cell
                            ' is left empty.
                            row.Cells("colSellingPriceBase").Value = Nothing
                            row.Cells("colOriginalCategory").Value = If(reader.IsDBNull(reader.GetOrdinal("CategoryBefore")), "", reader("CategoryBefore").ToString())
                            _isChangingAuditUnit = False
                            RefreshAuditRowUnitCell(row)
                            ' The row's baseline is taken from the stored current expiry and the
                            ' tracking flag. The flag goes through ToString and Val, so any
                            ' positive value counts as tracked and NULL counts as untracked.
                            CaptureRowState(row,
                                If(reader.IsDBNull(reader.GetOrdinal("CurrentExpiry")), "", Convert.ToDateTime(reader("CurrentExpiry")).ToString("MM/yyyy")),
                                Not reader.IsDBNull(reader.GetOrdinal("HasExpiryTracking")) AndAlso Convert.ToInt32(Val(reader("HasExpiryTracking").ToString())) > 0)
                            ApplyRecentAuditHighlight(row)
                        End While
                    End Using
                End Using
            End Using

            ' An editable audit with no detail rows gets one blank row to type into; a final-saved
            ' audit stays empty.
            If _loadedStatus <> PeriodicAuditStatus.FinalSaved AndAlso dgwAudit.Rows.Count = 0 Then
                AddEmptyAuditRow()
            End If

            ' Only FinalSaved locks the form; Suspended, Incomplete and any other value stay
            ' editable.
            SetReadOnlyMode(_loadedStatus = PeriodicAuditStatus.FinalSaved)
            UpdateItemsCount()
            ' The header baseline is captured and _isDirty cleared last, so filling the fields
            ' during load is not treated as a user edit.
            CaptureHeaderState()
            _isDirty = False
        Finally
            _isLoadingForm = False
        End Try
    End Sub

    ''' <summary>
    ''' Any value other than the two named cases, including FinalSaved and any unmapped number,
    ''' shows the final-saved text.
    ''' </summary>
    Private Function GetStatusText(ByVal status As PeriodicAuditStatus) As String
        Select Case status
            Case PeriodicAuditStatus.Suspended
                Return "معلق"
            Case PeriodicAuditStatus.Incomplete
                Return "غير مكتمل"
            Case Else
                Return "محفوظ نهائي"
        End Select
    End Function

    ''' <summary>
    ''' Inserts one PeriodicInventoryDetails row for a grid row inside the caller's transaction,
    ''' reloading the product's unit info to resolve the unit level, unit name and counted base
    ''' quantity.
    ''' </summary>
    Private Sub SaveAuditDetailRow(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal auditId As Integer, ByVal row As DataGridViewRow)
        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        Dim unitInfo As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
        Dim unitLevel As Integer = GetAuditRowUnitLevel(row, unitInfo)
        Dim unitName As String = GetAuditRowUnitName(row, unitInfo)
        Dim qtyBefore As Decimal = GetCellDecimal(row, "colCurrentQty")
        Dim qtyAfter As Decimal = GetCellDecimal(row, "colNewQty")
        Dim qtyBeforeBase As Decimal = GetCellDecimal(row, "colCurrentQtyBase")
        ' The after-base quantity is recomputed from unit info and the row's unit level, while the
        ' before-base quantity is taken from the cell as it is.
        Dim qtyAfterBase As Decimal = GetAuditRowNewQtyBase(row, unitInfo, unitLevel)
        ' The difference is taken in entered units and rounded to 4 places with the default
        ' to-even rounding; for example 7.25 counted against 4.1 stored gives 3.15.
        Dim differenceQty As Decimal = Math.Round(qtyAfter - qtyBefore, 4)

        Dim sql As String =
            "INSERT INTO dbo.PeriodicInventoryDetails " &
            "(AuditID, ProductID, ProductCode, Barcode, ProductName, CategoryBefore, CategoryAfter, UnitLevel, UnitName, QtyBefore, QtyAfter, QtyBeforeBase, QtyAfterBase, DifferenceQty, CurrentExpiry, NewExpiry, SellingPrice) " &
            "VALUES (@AuditID, @ProductID, @ProductCode, @Barcode, @ProductName, @CategoryBefore, @CategoryAfter, @UnitLevel, @UnitName, @QtyBefore, @QtyAfter, @QtyBeforeBase, @QtyAfterBase, @DifferenceQty, @CurrentExpiry, @NewExpiry, @SellingPrice)"

        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.AddWithValue("@AuditID", auditId)
            command.Parameters.AddWithValue("@ProductID", productId)
            ' Blank text cells are stored as NULL rather than as empty strings; the same applies
            ' to the other text columns below.
            command.Parameters.AddWithValue("@ProductCode", If(GetCellText(row, "colProductCode") = "", DBNull.Value, CType(GetCellText(row, "colProductCode"), Object)))
            command.Parameters.AddWithValue("@Barcode", If(GetCellText(row, "colBarcode") = "", DBNull.Value, CType(GetCellText(row, "colBarcode"), Object)))
            command.Parameters.AddWithValue("@ProductName", If(GetCellText(row, "colProductName") = "", DBNull.Value, CType(GetCellText(row, "colProductName"), Object)))
            command.Parameters.AddWithValue("@CategoryBefore", If(GetCellText(row, "colOriginalCategory") = "", DBNull.Value, CType(GetCellText(row, "colOriginalCategory"), Object)))
            command.Parameters.AddWithValue("@CategoryAfter", If(GetCellText(row, "colCategory") = "", DBNull.Value, CType(GetCellText(row, "colCategory"), Object)))
            command.Parameters.AddWithValue("@UnitLevel", unitLevel)
            command.Parameters.AddWithValue("@UnitName", If(unitName = "", DBNull.Value, CType(unitName, Object)))
            command.Parameters.AddWithValue("@QtyBefore", qtyBefore)
            command.Parameters.AddWithValue("@QtyAfter", qtyAfter)
            command.Parameters.AddWithValue("@QtyBeforeBase", qtyBeforeBase)
            command.Parameters.AddWithValue("@QtyAfterBase", qtyAfterBase)
            command.Parameters.AddWithValue("@DifferenceQty", differenceQty)
            ' The current expiry is taken from the row's expiry key, while the new expiry is
            ' parsed from the displayed cell.
            command.Parameters.AddWithValue("@CurrentExpiry", ParseExpiryKeyValue(GetCurrentExpiryKey(row)))
            command.Parameters.AddWithValue("@NewExpiry", ParseExpiryValue(row.Cells("colNewExpiry").Value))
            command.Parameters.AddWithValue("@SellingPrice", GetCellDecimal(row, "colSellingPrice"))
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Writes the row's category to the product only when it differs from the category captured at
    ''' load; a blank category is written as NULL.
    ''' </summary>
    Private Sub UpdateProductCategory(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal row As DataGridViewRow)
        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        If productId <= 0 Then
            Return
        End If

        Dim categoryAfter As String = GetCellText(row, "colCategory")
        Dim originalCategory As String = GetCellText(row, "colOriginalCategory")
        ' The comparison ignores case, so changing only the letter case of a category, for example
        ' "Abc" to "ABC", writes nothing.
        If String.Equals(categoryAfter, originalCategory, StringComparison.OrdinalIgnoreCase) Then
            Return
        End If

        Using command As New SqlCommand("UPDATE dbo.Product SET Category=@Category WHERE PID=@PID", connection, transaction)
            command.Parameters.AddWithValue("@Category", If(categoryAfter = "", DBNull.Value, CType(categoryAfter, Object)))
            command.Parameters.AddWithValue("@PID", productId)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Sets the product's base selling price from the audit row and, when a price snapshot exists,
    ''' logs the change with the selected warehouse and reference number.
    ''' </summary>
    Private Sub UpdateProductSellingPrice(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal row As DataGridViewRow, ByVal referenceNo As String)
        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        If productId <= 0 Then
            Return
        End If

        Dim unitInfo As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
        Dim unitLevel As Integer = GetAuditRowUnitLevel(row, unitInfo)
        ' The price is converted to the base unit through the row's unit level before it is stored
        ' on the product.
        Dim newSellingPrice As Decimal = ResolveAuditRowBaseSellingPrice(row, unitInfo, unitLevel)
        ' The snapshot is read before the UPDATE, so the log receives the old price; reading it
        ' afterwards would log the new price as both old and new.
        Dim snapshot As ProductPriceSnapshotInfo = ProductPriceChangeHelper.GetProductPriceSnapshot(cs, productId, connection, transaction)

        ' The price is written even when it equals the snapshot price; no comparison is made
        ' first.
        Using command As New SqlCommand("UPDATE dbo.Product SET SellingPrice=@SellingPrice WHERE PID=@PID", connection, transaction)
            command.Parameters.AddWithValue("@SellingPrice", newSellingPrice)
            command.Parameters.AddWithValue("@PID", productId)
            command.ExecuteNonQuery()
        End Using

        ' Without a snapshot the price is still updated, only the log entry is skipped. Cost is
        ' passed as both the old and the new value, because this step never changes cost.
        If snapshot IsNot Nothing Then
            ProductPriceChangeHelper.LogProductPriceChange(cs,
                productId,
                "جرد دوري",
                _currentUserName,
                snapshot.SellingPrice,
                newSellingPrice,
                snapshot.CostPrice,
                snapshot.CostPrice,
                "",
                Nothing,
                GetSelectedWarehouseNameValue(),
                GetSelectedWarehouseIdValue(),
                referenceNo,
                connection,
                transaction,
                Nothing,
                "")
        End If
    End Sub

    ''' <summary>
    ''' Resolves the user recorded on stock movements: the current form user first, then the saved
    ''' settings user, and finally the operating-system account name.
    ''' </summary>
    Private Function GetPeriodicInventoryUserId() As String
        Dim userId As String = If(_currentUserName, "").Trim()
        If userId <> "" Then
            Return userId
        End If

        userId = If(My.Settings.user, "").Trim()
        If userId <> "" Then
            Return userId
        End If

        Return System.Environment.UserName
    End Function

    ''' <summary>
    ''' Inserts one stock movement with no expiry or batch, recording the absolute quantity in Qty
    ''' and a signed copy whose sign comes from the change type.
    ''' </summary>
    Private Sub ApplyLegacyNoExpiryStockAdjustment(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal changeType As StockMovementHelper.UnifiedStockChangeType, ByVal productId As Integer, ByVal qtyBase As Decimal, ByVal movementDate As DateTime, ByVal warehouseName As String, ByVal adjustmentReason As String, ByVal referenceNo As String, ByVal referenceId As Integer?, ByVal warehouseId As Integer?)
        ' A missing connection or a non-positive product id writes nothing.
        If connection Is Nothing OrElse productId <= 0 Then
            Return
        End If

        ' The magnitude is rounded to 4 places away from zero, so -2.00005 becomes 2.0001, and a
        ' value that rounds to zero writes nothing.
        Dim absoluteQty As Decimal = Math.Round(Math.Abs(qtyBase), 4, MidpointRounding.AwayFromZero)
        If absoluteQty <= 0D Then
            Return
        End If

        Dim signedQty As Decimal = absoluteQty
        ' Only the three decrease types negate the quantity; every other change type posts a
        ' positive signed quantity.
        Select Case changeType
            Case StockMovementHelper.UnifiedStockChangeType.PurchaseReturnDecrease,
                 StockMovementHelper.UnifiedStockChangeType.SalesDecrease,
                 StockMovementHelper.UnifiedStockChangeType.StockSettlementDecrease
                signedQty = -absoluteQty
        End Select

        Dim userId As String = GetPeriodicInventoryUserId()
        ' The employee id is resolved through the helper with its own connection string, outside
        ' the caller's transaction.
        Dim employeeId As Object = PosShiftHelper.GetUserEmployeeId(cs, userId)

        Using command As New SqlCommand(
            "INSERT INTO dbo.StockMovement" & vbCrLf &
            "(WarehouseID, WarehouseName, ProductID, Barcode, Qty, SignedQty, ExpiryDate, BatchNo, MovementType, AdjustmentReason, MovementDate, ReferenceNo, ReferenceID, UserID, EmployeeID)" & vbCrLf &
            "VALUES" & vbCrLf &
            "(@WarehouseID, @WarehouseName, @ProductID, @Barcode, @Qty, @SignedQty, @ExpiryDate, @BatchNo, @MovementType, @AdjustmentReason, @MovementDate, @ReferenceNo, @ReferenceID, @UserID, @EmployeeID)",
            connection, transaction)
            command.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue, CType(warehouseId.Value, Object), DBNull.Value))
            command.Parameters.AddWithValue("@WarehouseName", If(String.IsNullOrWhiteSpace(warehouseName), DBNull.Value, CType(warehouseName.Trim(), Object)))
            command.Parameters.AddWithValue("@ProductID", productId)
            ' Barcode is stored as an empty string, not NULL, unlike the blank reference and user
            ' values below.
            command.Parameters.AddWithValue("@Barcode", "")
            command.Parameters.AddWithValue("@Qty", absoluteQty)
            command.Parameters.AddWithValue("@SignedQty", signedQty)
            command.Parameters.AddWithValue("@ExpiryDate", DBNull.Value)
            command.Parameters.AddWithValue("@BatchNo", DBNull.Value)
            command.Parameters.AddWithValue("@MovementType", 5)
            command.Parameters.AddWithValue("@AdjustmentReason", adjustmentReason)
            command.Parameters.AddWithValue("@MovementDate", movementDate)
            command.Parameters.AddWithValue("@ReferenceNo", If(String.IsNullOrWhiteSpace(referenceNo), DBNull.Value, CType(referenceNo.Trim(), Object)))
            command.Parameters.AddWithValue("@ReferenceID", If(referenceId.HasValue, CType(referenceId.Value, Object), DBNull.Value))
            command.Parameters.AddWithValue("@UserID", If(String.IsNullOrWhiteSpace(userId), DBNull.Value, CType(userId.Trim(), Object)))
            command.Parameters.AddWithValue("@EmployeeID", employeeId)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Brings live stock in line with the audit for the given warehouse. Each changed product's
    ''' existing expiry-month buckets are cancelled with negative movements, then one movement posts
    ''' the counted quantity at the requested expiry.
    ''' </summary>
    Private Sub ApplyAuditRowsToStock(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal warehouseId As Integer, ByVal referenceNo As String, ByVal auditId As Integer, ByVal rows As List(Of DataGridViewRow))
        Dim warehouseName As String = GetSelectedWarehouseNameValue()
        Dim userId As String = GetPeriodicInventoryUserId()
        Dim employeeId As Object = PosShiftHelper.GetUserEmployeeId(cs, userId)

        ' Each entry holds the product id, the target base quantity, the new expiry (DBNull when
        ' untracked) and the live buckets read before any movement is written.
        Dim touchedMonths As New List(Of Tuple(Of Integer, Decimal, Object, List(Of KeyValuePair(Of Object, Decimal))))()

        For Each row As DataGridViewRow In rows
            Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
            If productId <= 0 Then
                Continue For
            End If

            Dim unitInfo As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
            Dim unitName As String = GetAuditRowUnitName(row, unitInfo)
            ' The target is rounded to 4 places away from zero, the same scale the bucket totals
            ' are compared at below.
            Dim targetQtyBase As Decimal = Math.Round(GetAuditRowNewQtyBase(row, unitInfo, 0), 4, MidpointRounding.AwayFromZero)
            Dim oldExpiryKey As String = GetCurrentExpiryKey(row)
            ' Products without expiry tracking always target the no-expiry bucket, whatever the
            ' expiry cell contains.
            Dim newExpiryValue As Object = If(RowRequiresExpiryTracking(row), ParseExpiryValue(row.Cells("colNewExpiry").Value), CType(DBNull.Value, Object))
            Dim currentExpiryText As String = NormalizeExpiryText(row.Cells("colCurrentExpiry").Value)
            Dim requestedExpiryText As String = If(newExpiryValue Is DBNull.Value, "", Convert.ToDateTime(newExpiryValue).ToString("MM/yyyy"))
            ' Expiry is compared as month/year text, so a change of day within the same month does
            ' not count as a change.
            Dim expiryChanged As Boolean = Not String.Equals(currentExpiryText, requestedExpiryText, StringComparison.OrdinalIgnoreCase)
            Dim liveBuckets As List(Of KeyValuePair(Of Object, Decimal)) = GetLiveMonthBuckets(connection, transaction, productId, warehouseId, oldExpiryKey)
            Dim oldTotal As Decimal = 0D
            For Each bucket As KeyValuePair(Of Object, Decimal) In liveBuckets
                oldTotal += bucket.Value
            Next

            ' A row is skipped only when nothing would move: for example, one bucket of 10 with a
            ' target of 10. Buckets of 6 and 4 with a target of 10 are still processed, so they
            ' are merged into one.
            If Not expiryChanged AndAlso oldTotal = targetQtyBase AndAlso liveBuckets.Count <= 1 Then
                Continue For
            End If

            ' Bucket lists are all read in the first pass, before any movement is inserted, so
            ' each row's totals reflect stock as it was before this run.
            touchedMonths.Add(Tuple.Create(productId, targetQtyBase, newExpiryValue, liveBuckets))
        Next

        ' The set keeps a product's bucket from being cancelled twice when the same product
        ' appears on more than one audit row.
        Dim appliedKeys As New HashSet(Of String)()

        For Each item As Tuple(Of Integer, Decimal, Object, List(Of KeyValuePair(Of Object, Decimal))) In touchedMonths
            For Each bucket As KeyValuePair(Of Object, Decimal) In item.Item4
                ' The key is the product id plus the bucket date as yyyyMMdd; a no-expiry bucket
                ' of product 42 gives "42|".
                Dim bucketKey As String = item.Item1.ToString() & "|" & If(bucket.Key Is DBNull.Value, "", Convert.ToDateTime(bucket.Key).ToString("yyyyMMdd"))
                ' Empty buckets need no cancelling, and a key already added has been cancelled by
                ' an earlier row.
                If bucket.Value = 0D OrElse Not appliedKeys.Add(bucketKey) Then
                    Continue For
                End If

                ' Posting the negated bucket quantity takes that expiry month to zero for this
                ' product and warehouse.
                InsertAuditMovement(connection, transaction, warehouseId, warehouseName, item.Item1, -bucket.Value, bucket.Key, referenceNo, auditId, userId, employeeId)
            Next
        Next

        ' Additions run only after every removal, so a new quantity posted into a month is never
        ' cancelled afterwards by another row's removal pass.
        For Each item As Tuple(Of Integer, Decimal, Object, List(Of KeyValuePair(Of Object, Decimal))) In touchedMonths
            ' A target of zero needs no addition; its buckets were already cancelled, which leaves
            ' the product at zero.
            If item.Item2 = 0D Then
                Continue For
            End If

            InsertAuditMovement(connection, transaction, warehouseId, warehouseName, item.Item1, item.Item2, item.Item3, referenceNo, auditId, userId, employeeId)
        Next

        ' Temp stock is rebuilt once per distinct product, after all its movements exist, and
        ' inside the same transaction.
        For Each productId As Integer In touchedMonths.Select(Function(p) p.Item1).Distinct()
            StockMovementHelper.RebuildTempStockForProduct(cs, productId, connection, transaction)
        Next
    End Sub

End Class

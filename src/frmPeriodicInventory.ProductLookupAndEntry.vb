' Looks up one product for the periodic-inventory grid and writes the result into rows of
' dgwAudit. Product details and warehouse-filtered balances are read from dbo.Product and
' dbo.StockMovement. A lookup either returns one record with the overall balance and earliest open
' expiry, or a list with one record per expiry month. AddLookupRowsToGrid sends each record to an
' empty preferred row or a fresh entry row, skipping or prompting on duplicates matched by product
' id and expiry key. PopulateAuditRow then fills the cells and refreshes unit, row state,
' difference and highlight, in that order. Focus helpers move the current cell and set
' _scannerQtySelectionActive for scanner-driven entry.
Imports System.Data.Common
Imports System.Data.Sql
Imports System.Data.SqlClient

Partial Public Class frmPeriodicInventory
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Returns Nothing both when no product matches and when an error was already shown, so callers
    ''' cannot tell the two cases apart.
    ''' </summary>
    Private Function LoadProductLookupData(
        ByVal productId As Integer,
        ByVal productCode As String,
        ByVal barcode As String
    ) As ProductAuditLookupData
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                ' An empty warehouse selection becomes a NULL parameter, and the "@WarehouseID IS
                ' NULL OR" filters then sum movements across all warehouses.
                Dim selectedWarehouseId = GetSelectedWarehouseIdValue()
                Dim lookupProductId = ResolveLookupProductId(cn, productId, productCode, barcode)
                ' A non-positive id from ResolveLookupProductId means no match; the Using block
                ' still closes the connection on this early return.
                If lookupProductId <= 0 Then Return Nothing

                ' Category falls back from the subcategory's parent CategoryName, to
                ' Product.Category, to SubCategory.Category, skipping blanks. When
                ' product_has_expire is NULL, HasExpiryTracking is 1 only if Product.ExpiryDate
                ' holds non-blank text. stockExpiry keeps the earliest expiry whose net movement
                ' is non-zero: an older expiry netting 0 and a later one netting 5 gives the later
                ' one.
                Dim Sql As String =
                    "SELECT TOP 1" & vbCrLf &
                    "    p.PID," & vbCrLf &
                    "    RTRIM(p.ProductCode) AS ProductCode," & vbCrLf &
                    "    " & AppRuntimeSettings.ProductDisplayNameSql("p") & " AS ProductName," & vbCrLf &
                    "    RTRIM(ISNULL(p.Barcode, '')) AS Barcode," & vbCrLf &
                    "    LTRIM(RTRIM(CASE" & vbCrLf &
                    "        WHEN LTRIM(RTRIM(ISNULL(c.CategoryName, ''))) <> '' THEN c.CategoryName" & vbCrLf &
                    "        WHEN LTRIM(RTRIM(ISNULL(p.Category, ''))) <> '' THEN p.Category" & vbCrLf &
                    "        ELSE ISNULL(sc.Category, '')" & vbCrLf &
                    "    END)) AS ProductCategory," & vbCrLf &
                    "    ISNULL(p.SellingPrice, 0) AS SellingPrice," & vbCrLf &
                    "    ISNULL(p.product_has_expire, CASE" & vbCrLf &
                    "        WHEN NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(50), p.ExpiryDate), ''))), '') IS NULL THEN 0 ELSE 1" & vbCrLf &
                    "    END) AS HasExpiryTracking," & vbCrLf &
                    "    CAST(ISNULL(stock.CurrentQty, 0) AS DECIMAL(18,4)) AS CurrentQtyBase," & vbCrLf &
                    "    stockExpiry.ExpiryDate" & vbCrLf &
                    "FROM dbo.Product p" & vbCrLf &
                    "LEFT OUTER JOIN dbo.SubCategory sc ON sc.ID = p.SubCategoryID" & vbCrLf &
                    "LEFT OUTER JOIN dbo.Category c ON c.CategoryID = sc.CategoryID" & vbCrLf &
                    "LEFT OUTER JOIN" & vbCrLf &
                    "(" & vbCrLf &
                    "    SELECT ProductID, SUM(SignedQty) AS CurrentQty" & vbCrLf &
                    "    FROM dbo.StockMovement" & vbCrLf &
                    "    WHERE (@WarehouseID IS NULL OR WarehouseID=@WarehouseID)" & vbCrLf &
                    "    GROUP BY ProductID" & vbCrLf &
                    ") stock ON stock.ProductID = p.PID" & vbCrLf &
                    "LEFT OUTER JOIN" & vbCrLf &
                    "(" & vbCrLf &
                    "    SELECT ProductID, MIN(ExpiryDate) AS ExpiryDate" & vbCrLf &
                    "    FROM" & vbCrLf &
                    "    (" & vbCrLf &
                    "        SELECT ProductID, ExpiryDate, SUM(SignedQty) AS Qty" & vbCrLf &
                    "        FROM dbo.StockMovement" & vbCrLf &
                    "        WHERE ExpiryDate IS NOT NULL" & vbCrLf &
                    "          AND (@WarehouseID IS NULL OR WarehouseID=@WarehouseID)" & vbCrLf &
                    "        GROUP BY ProductID, ExpiryDate" & vbCrLf &
                    "        HAVING SUM(SignedQty) <> 0" & vbCrLf &
                    "    ) AS x" & vbCrLf &
                    "    GROUP BY ProductID" & vbCrLf &
                    ") stockExpiry ON stockExpiry.ProductID = p.PID" & vbCrLf &
                    "WHERE p.PID=@ProductID" & vbCrLf &
                    "ORDER BY p.PID"

                Using cmd As New SqlCommand(Sql, cn)
                    ' AddWithValue needs DBNull rather than Nothing to send SQL NULL, which turns
                    ' off the warehouse filter.
                    cmd.Parameters.AddWithValue("@WarehouseID", If(selectedWarehouseId.HasValue, CType(selectedWarehouseId.Value, Object), DBNull.Value))
                    cmd.Parameters.AddWithValue("@ProductID", lookupProductId)

                    Using dr = cmd.ExecuteReader()
                        If dr.Read() Then
                            ' Val makes the numeric reads tolerant of text values.
                            ' HasExpiryTracking is true only for a non-null value above zero.
                            Dim data As New ProductAuditLookupData With {
                                .ProductId = CInt(Val(dr("PID"))),
                                .ProductCode = dr("ProductCode").ToString.Trim,
                                .ProductName = dr("ProductName").ToString.Trim,
                                .Barcode = dr("Barcode").ToString.Trim,
                                .CategoryName = dr("ProductCategory").ToString.Trim,
                                .SellingPrice = CDec(Val(dr("SellingPrice"))),
                                .HasExpiryTracking = Not dr.IsDBNull(dr.GetOrdinal("HasExpiryTracking")) AndAlso Convert.ToInt32(Val(dr("HasExpiryTracking").ToString())) > 0,
                                .CurrentQtyBase = CDec(Val(dr("CurrentQtyBase")))
                            }

                            If Not dr.IsDBNull(dr.GetOrdinal("ExpiryDate")) Then
                                data.ExpiryDate = Convert.ToDateTime(dr("ExpiryDate"))
                            End If

                            ' The unit level falls back to 1 when the default level is not
                            ' positive. The unit name falls back to level 1's name when the chosen
                            ' level has none. The display quantity is converted from the base-unit
                            ' sum.
                            Dim unitInfo = ProductUnitHelper.LoadProductUnitInfo(data.ProductId)
                            data.UnitLevel = ProductUnitHelper.GetDefaultDisplayUnitLevel(unitInfo, ProductUnitHelper.StockDisplayContext.PeriodicInventory)
                            If data.UnitLevel <= 0 Then data.UnitLevel = 1
                            data.UnitName = ProductUnitHelper.GetUnitNameByLevel(unitInfo, data.UnitLevel)
                            If data.UnitName = "" Then data.UnitName = ProductUnitHelper.GetUnitNameByLevel(unitInfo, 1)
                            data.CurrentQtyDisplay = ProductUnitHelper.ConvertBaseQtyForDisplay(unitInfo, data.CurrentQtyBase, ProductUnitHelper.StockDisplayContext.PeriodicInventory)
                            Return data
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' After the message the method falls through to Return Nothing.
            MessageBox.Show(ex.Message, PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Never returns Nothing. The list is empty when nothing matches or an error was shown;
    ''' otherwise it holds at least one record.
    ''' </summary>
    Private Function LoadProductLookupDataList(
        ByVal productId As Integer,
        ByVal productCode As String,
        ByVal barcode As String
    ) As List(Of ProductAuditLookupData)
        Dim dataList As New List(Of ProductAuditLookupData)()

        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                Dim selectedWarehouseId = GetSelectedWarehouseIdValue()
                Dim lookupProductId = ResolveLookupProductId(cn, productId, productCode, barcode)
                If lookupProductId <= 0 Then Return dataList

                ' Same product columns as LoadProductLookupData but without stock. Balances come
                ' from a separate per-month query so one product can give several records.
                Dim ProductSql As String =
                    "SELECT TOP 1" & vbCrLf &
                    "    p.PID," & vbCrLf &
                    "    RTRIM(p.ProductCode) AS ProductCode," & vbCrLf &
                    "    " & AppRuntimeSettings.ProductDisplayNameSql("p") & " AS ProductName," & vbCrLf &
                    "    RTRIM(ISNULL(p.Barcode, '')) AS Barcode," & vbCrLf &
                    "    LTRIM(RTRIM(CASE" & vbCrLf &
                    "        WHEN LTRIM(RTRIM(ISNULL(c.CategoryName, ''))) <> '' THEN c.CategoryName" & vbCrLf &
                    "        WHEN LTRIM(RTRIM(ISNULL(p.Category, ''))) <> '' THEN p.Category" & vbCrLf &
                    "        ELSE ISNULL(sc.Category, '')" & vbCrLf &
                    "    END)) AS ProductCategory," & vbCrLf &
                    "    ISNULL(p.SellingPrice, 0) AS SellingPrice," & vbCrLf &
                    "    ISNULL(p.product_has_expire, CASE" & vbCrLf &
                    "        WHEN NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(50), p.ExpiryDate), ''))), '') IS NULL THEN 0 ELSE 1" & vbCrLf &
                    "    END) AS HasExpiryTracking" & vbCrLf &
                    "FROM dbo.Product p" & vbCrLf &
                    "LEFT OUTER JOIN dbo.SubCategory sc ON sc.ID = p.SubCategoryID" & vbCrLf &
                    "LEFT OUTER JOIN dbo.Category c ON c.CategoryID = sc.CategoryID" & vbCrLf &
                    "WHERE p.PID=@ProductID" & vbCrLf &
                    "ORDER BY p.PID"

                Dim baseData As ProductAuditLookupData = Nothing
                Using cmdProduct As New SqlCommand(ProductSql, cn)
                    cmdProduct.Parameters.AddWithValue("@ProductID", lookupProductId)

                    Using dr = cmdProduct.ExecuteReader()
                        If dr.Read() Then
                            baseData = New ProductAuditLookupData With {
                                .ProductId = CInt(Val(dr("PID"))),
                                .ProductCode = dr("ProductCode").ToString.Trim,
                                .ProductName = dr("ProductName").ToString.Trim,
                                .Barcode = dr("Barcode").ToString.Trim,
                                .CategoryName = dr("ProductCategory").ToString.Trim,
                                .SellingPrice = CDec(Val(dr("SellingPrice"))),
                                .HasExpiryTracking = Not dr.IsDBNull(dr.GetOrdinal("HasExpiryTracking")) AndAlso Convert.ToInt32(Val(dr("HasExpiryTracking").ToString())) > 0
                            }
                        End If
                    End Using
                End Using

                ' A resolved id with no Product row yields an empty list, not a zero-quantity
                ' placeholder.
                If baseData Is Nothing Then Return dataList

                ' Unit data is resolved once here and copied into every expiry record below. Only
                ' CurrentQtyBase and CurrentQtyDisplay differ between records.
                Dim unitInfo = ProductUnitHelper.LoadProductUnitInfo(baseData.ProductId)
                baseData.UnitLevel = ProductUnitHelper.GetDefaultDisplayUnitLevel(unitInfo, ProductUnitHelper.StockDisplayContext.PeriodicInventory)
                If baseData.UnitLevel <= 0 Then baseData.UnitLevel = 1
                baseData.UnitName = ProductUnitHelper.GetUnitNameByLevel(unitInfo, baseData.UnitLevel)
                If baseData.UnitName = "" Then baseData.UnitName = ProductUnitHelper.GetUnitNameByLevel(unitInfo, 1)

                ' Each expiry date is cut to the first of its month, so movements of +10 and -4 on
                ' two days of one month become a single row with 6. Movements without expiry form
                ' their own group, sorted after all dated groups. With @OnlyWithBalance = 1,
                ' groups netting zero are dropped.
                Const StockSql =
                    "SELECT ExpiryDate, CAST(SUM(QtyBase) AS DECIMAL(18,4)) AS QtyBase" & vbCrLf &
                    "FROM (" & vbCrLf &
                    "    -- One row per expiry MONTH (the count works by month; days inside a month are merged on save)." & vbCrLf &
                    "    SELECT CASE WHEN ExpiryDate IS NULL THEN NULL ELSE DATEFROMPARTS(YEAR(ExpiryDate), MONTH(ExpiryDate), 1) END AS ExpiryDate, SignedQty AS QtyBase" & vbCrLf &
                    "    FROM dbo.StockMovement" & vbCrLf &
                    "    WHERE ProductID=@ProductID" & vbCrLf &
                    "      AND (@WarehouseID IS NULL OR WarehouseID=@WarehouseID)" & vbCrLf &
                    ") m" & vbCrLf &
                    "GROUP BY ExpiryDate" & vbCrLf &
                    "HAVING (@OnlyWithBalance = 0 OR SUM(QtyBase) <> 0)" & vbCrLf &
                    "ORDER BY CASE WHEN ExpiryDate IS NULL THEN 1 ELSE 0 END, ExpiryDate"

                Using cmdStock As New SqlCommand(StockSql, cn)
                    ' A missing checkbox counts as checked, so by default only months with a
                    ' non-zero balance are listed.
                    cmdStock.Parameters.AddWithValue("@OnlyWithBalance", If(chkOnlyExpiryWithBalance Is Nothing OrElse chkOnlyExpiryWithBalance.Checked, 1, 0))
                    cmdStock.Parameters.AddWithValue("@ProductID", baseData.ProductId)
                    cmdStock.Parameters.AddWithValue("@WarehouseID", If(selectedWarehouseId.HasValue, CType(selectedWarehouseId.Value, Object), DBNull.Value))

                    Using dr = cmdStock.ExecuteReader()
                        While dr.Read()
                            Dim data As New ProductAuditLookupData With {
                                .ProductId = baseData.ProductId,
                                .ProductCode = baseData.ProductCode,
                                .ProductName = baseData.ProductName,
                                .Barcode = baseData.Barcode,
                                .CategoryName = baseData.CategoryName,
                                .SellingPrice = baseData.SellingPrice,
                                .HasExpiryTracking = baseData.HasExpiryTracking,
                                .UnitLevel = baseData.UnitLevel,
                                .UnitName = baseData.UnitName,
                                .CurrentQtyBase = CDec(Val(dr("QtyBase")))
                            }

                            data.CurrentQtyDisplay = ProductUnitHelper.ConvertBaseQtyForDisplay(unitInfo, data.CurrentQtyBase, ProductUnitHelper.StockDisplayContext.PeriodicInventory)

                            If Not dr.IsDBNull(dr.GetOrdinal("ExpiryDate")) Then
                                data.ExpiryDate = Convert.ToDateTime(dr("ExpiryDate"))
                                ' The MM/yyyy key matches the monthly grouping and the text
                                ' PopulateAuditRow writes to the expiry cells. AddLookupRowsToGrid
                                ' uses it with the product id to detect duplicate rows; records
                                ' without expiry leave it unset.
                                data.CurrentExpiryKey = data.ExpiryDate.Value.ToString("MM/yyyy")
                            End If

                            dataList.Add(data)
                        End While
                    End Using
                End Using

                ' No movements, or only zero balances under the filter, still yield one
                ' zero-quantity record with an empty key, so the product can be counted.
                If dataList.Count = 0 Then
                    dataList.Add(New ProductAuditLookupData With {
                        .ProductId = baseData.ProductId,
                        .ProductCode = baseData.ProductCode,
                        .ProductName = baseData.ProductName,
                        .Barcode = baseData.Barcode,
                        .CategoryName = baseData.CategoryName,
                        .SellingPrice = baseData.SellingPrice,
                        .HasExpiryTracking = baseData.HasExpiryTracking,
                        .UnitLevel = baseData.UnitLevel,
                        .UnitName = baseData.UnitName,
                        .CurrentQtyBase = 0D,
                        .CurrentQtyDisplay = 0D,
                        .CurrentExpiryKey = ""
                    })
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dataList
    End Function

    ''' <summary>
    ''' Both new-quantity cells start equal to the current ones, so a freshly filled row has no
    ''' difference until the user edits it.
    ''' </summary>
    Private Sub PopulateAuditRow(ByVal row As DataGridViewRow, ByVal data As ProductAuditLookupData)
        If row Is Nothing OrElse data Is Nothing Then Exit Sub

        ' A combo-box cell only accepts values that are in its column's Items, so the category is
        ' added before the cell is assigned.
        EnsureCategoryValueAvailable(data.CategoryName)
        row.Cells("colProductID").Value = data.ProductId
        row.Cells("colProductCode").Value = data.ProductCode
        row.Cells("colBarcode").Value = data.Barcode
        row.Cells("colProductName").Value = data.ProductName
        row.Cells("colCategory").Value = data.CategoryName

        ' The flag stays raised across all the quantity, expiry, price and unit writes, and is
        ' cleared before RefreshAuditRowUnitCell runs.
        _isChangingAuditUnit = True
        row.Cells("colCurrentQtyBase").Value = FormatAuditQtyValue(data.CurrentQtyBase)
        row.Cells("colNewQtyBase").Value = FormatAuditQtyValue(data.CurrentQtyBase)
        row.Cells("colCurrentQty").Value = FormatAuditQtyValue(data.CurrentQtyDisplay)
        row.Cells("colNewQty").Value = FormatAuditQtyValue(data.CurrentQtyDisplay)

        ' Same MM/yyyy format as CurrentExpiryKey; blank when the record has no expiry.
        Dim expiryValue As String = If(data.ExpiryDate.HasValue, data.ExpiryDate.Value.ToString("MM/yyyy"), "")
        row.Cells("colCurrentExpiry").Value = expiryValue
        row.Cells("colNewExpiry").Value = expiryValue

        ' "0.####" keeps up to four decimals and drops trailing zeros, e.g. 12.50 shows as "12.5".
        ' The same price fills both the displayed and the base cell.
        row.Cells("colSellingPrice").Value = data.SellingPrice.ToString("0.####")
        row.Cells("colSellingPriceBase").Value = data.SellingPrice.ToString("0.####")
        row.Cells("colUnitLevel").Value = data.UnitLevel
        row.Cells("colOriginalCategory").Value = data.CategoryName
        _isChangingAuditUnit = False

        RefreshAuditRowUnitCell(row)
        ' Only rows with zero or negative current stock get SyncAuditRowNewQtyBase after the unit
        ' refresh.
        If data.CurrentQtyBase <= 0D Then
            SyncAuditRowNewQtyBase(row)
        End If

        ' Row state is captured only after every cell is written, so the expiry lock, the
        ' difference and the highlight read the final values.
        CaptureRowState(row, data.CurrentExpiryKey, data.HasExpiryTracking)
        ApplyAuditRowExpiryLock(row)
        UpdateDifferenceForRow(row)
        ApplyRecentAuditHighlight(row)
        MarkAuditDirty()
    End Sub

    ''' <summary>
    ''' preferredRow is reused only when empty and only for the first record added; later records
    ''' get rows from GetEntryTargetRow. A duplicate is skipped without a prompt, and its existing
    ''' row becomes the focus target. With a prompt, FocusExisting and IgnoreNew skip the record and
    ''' any other answer adds it as a new row.
    ''' </summary>
    Private Sub AddLookupRowsToGrid(
        ByVal dataList As List(Of ProductAuditLookupData),
        ByVal preferredRow As DataGridViewRow,
        Optional ByVal promptForDuplicates As Boolean = False,
        Optional ByVal focusNewQtyInEdit As Boolean = True
    )
        If dataList Is Nothing OrElse dataList.Count = 0 Then Exit Sub

        Dim targetRow As DataGridViewRow = Nothing
        If preferredRow IsNot Nothing AndAlso IsAuditRowEmpty(preferredRow) Then
            targetRow = preferredRow
        End If

        Dim firstAffectedRow As DataGridViewRow = Nothing
        For Each data As ProductAuditLookupData In dataList
            Dim existingRow As DataGridViewRow = FindExistingRow(data.ProductId, data.CurrentExpiryKey, targetRow)
            If existingRow IsNot Nothing Then
                If promptForDuplicates Then
                    Select Case ResolveDuplicateAuditRowAction(existingRow, data)
                        Case DuplicateAuditRowAction.FocusExisting
                            If firstAffectedRow Is Nothing Then firstAffectedRow = existingRow
                            Continue For
                        Case DuplicateAuditRowAction.IgnoreNew
                            Continue For
                    End Select
                Else
                    If firstAffectedRow Is Nothing Then firstAffectedRow = existingRow
                    Continue For
                End If
            End If

            ' The two-argument If returns targetRow unless it is Nothing, and only then calls
            ' GetEntryTargetRow.
            Dim row As DataGridViewRow = If(targetRow, GetEntryTargetRow())
            PopulateAuditRow(row, data)
            If firstAffectedRow Is Nothing Then firstAffectedRow = row
            ' Clearing targetRow ensures the preferred row receives at most one record.
            targetRow = Nothing
        Next

        UpdateItemsCount()
        ' Focus goes to the first row that was added or matched, in list order.
        If firstAffectedRow IsNot Nothing Then
            FocusRowNewQty(firstAffectedRow, focusNewQtyInEdit)
        End If
    End Sub

    Private Sub EnsureCategoryValueAvailable(ByVal categoryValue As String)
        ' Nothing is stored as an empty string so a blank category is still a valid combo value.
        If categoryValue Is Nothing Then categoryValue = ""

        Dim categoryColumn As DataGridViewComboBoxColumn = TryCast(dgwAudit.Columns("colCategory"), DataGridViewComboBoxColumn)
        If categoryColumn Is Nothing Then Exit Sub

        If Not categoryColumn.Items.Contains(categoryValue) Then
            categoryColumn.Items.Add(categoryValue)
        End If
    End Sub

    ''' <summary>
    ''' EndEdit commits any pending edit before the current cell moves. The scanner flag is set only
    ''' when the cell is selected without entering edit mode.
    ''' </summary>
    Private Sub FocusRowNewQty(ByVal row As DataGridViewRow, Optional ByVal beginEdit As Boolean = True)
        If row Is Nothing OrElse row.IsNewRow Then Exit Sub

        Try
            dgwAudit.EndEdit()
            dgwAudit.ClearSelection()
            dgwAudit.CurrentCell = row.Cells("colNewQty")
            row.Cells("colNewQty").Selected = True
            dgwAudit.Focus()
            _scannerQtySelectionActive = Not beginEdit
            If beginEdit Then
                dgwAudit.BeginEdit(True)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Clears the scanner quantity flag and opens the product-code cell for typing. Focus errors
    ''' are swallowed.
    ''' </summary>
    Private Sub FocusCodeCell(ByVal row As DataGridViewRow)
        If row Is Nothing Then Exit Sub

        Try
            _scannerQtySelectionActive = False
            dgwAudit.ClearSelection()
            dgwAudit.CurrentCell = row.Cells("colProductCode")
            row.Cells("colProductCode").Selected = True
            dgwAudit.Focus()
            dgwAudit.BeginEdit(True)
        Catch
        End Try
    End Sub

    Private Sub FocusBarcodeCell(ByVal row As DataGridViewRow)
        If row Is Nothing Then Exit Sub

        Try
            _scannerQtySelectionActive = False
            dgwAudit.ClearSelection()
            dgwAudit.CurrentCell = row.Cells("colBarcode")
            row.Cells("colBarcode").Selected = True
            dgwAudit.Focus()
            dgwAudit.BeginEdit(True)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' True only when the grid has focus and its current cell lies in the colBarcode column,
    ''' compared by exact, case-sensitive name.
    ''' </summary>
    Private Function IsBarcodeCellActive() As Boolean
        Return dgwAudit IsNot Nothing AndAlso
               dgwAudit.ContainsFocus AndAlso
               dgwAudit.CurrentCell IsNot Nothing AndAlso
               String.Equals(dgwAudit.CurrentCell.OwningColumn.Name, "colBarcode", StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Picks the first visible, writable column to the right of currentColumnIndex. Combo-box cells
    ''' are selected but not opened for editing. Nothing happens from the last editable column, and
    ''' the loop stops after the first candidate even if focusing it failed.
    ''' </summary>
    Private Sub MoveToNextEditableCell(ByVal row As DataGridViewRow, ByVal currentColumnIndex As Integer)
        If row Is Nothing OrElse row.IsNewRow Then Exit Sub

        For nextColumnIndex As Integer = currentColumnIndex + 1 To dgwAudit.Columns.Count - 1
            Dim targetColumn As DataGridViewColumn = dgwAudit.Columns(nextColumnIndex)
            If targetColumn Is Nothing OrElse Not targetColumn.Visible OrElse targetColumn.ReadOnly Then Continue For

            Try
                dgwAudit.ClearSelection()
                dgwAudit.CurrentCell = row.Cells(nextColumnIndex)
                row.Cells(nextColumnIndex).Selected = True
                dgwAudit.Focus()
                If Not TypeOf row.Cells(nextColumnIndex) Is DataGridViewComboBoxCell Then
                    dgwAudit.BeginEdit(True)
                End If
            Catch
            End Try

            Exit For
        Next
    End Sub

    ''' <summary>
    ''' Counts rows with a positive product id, so several expiry rows of one product each count as
    ''' an item.
    ''' </summary>
    Private Sub UpdateItemsCount()
        Dim totalItems As Integer = 0

        For Each row As DataGridViewRow In dgwAudit.Rows
            If row.IsNewRow Then Continue For
            If CInt(Val(row.Cells("colProductID").Value)) > 0 Then totalItems += 1
        Next

        lblItemsCount.Text = "عدد الأصناف: " & totalItems.ToString()
    End Sub

    Private Sub btnAddProduct_Click(sender As Object, e As EventArgs) Handles btnAddProduct.Click
        OpenProductLookup()
    End Sub

    ''' <summary>
    ''' The warehouse context and reset are applied before the modal ShowDialog. Tag carries this
    ''' form to the lookup dialog.
    ''' </summary>
    Private Sub OpenProductLookup()
        frmProductAuditLookup.SetWarehouseFilterContext(GetSelectedWarehouseIdValue(), GetSelectedWarehouseNameValue())
        frmProductAuditLookup.ResetLookup(False)
        frmProductAuditLookup.Tag = Me
        frmProductAuditLookup.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Only Enter is handled. SuppressKeyPress keeps the key from reaching the text box, and
    ''' scanner capture is reset before the term is read.
    ''' </summary>
    Private Sub txtScan_KeyDown(sender As Object, e As KeyEventArgs) Handles txtScan.KeyDown
        If e.KeyCode <> Keys.Enter Then Exit Sub

        e.SuppressKeyPress = True
        ResetScannerCapture()

        Dim term As String = txtScan.Text.Trim()
        If term = "" Then Exit Sub

        ' The box is cleared either way, but focus returns to it only after a successful lookup,
        ' ready for the next scan.
        If Not ProcessScannedPeriodicInventoryTerm(term, True, False) Then
            MessageBox.Show("لم يتم العثور على الصنف المطلوب.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtScan.Clear()
        Else
            txtScan.Clear()
            txtScan.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The same term is tried as both product code and barcode with id 0. False also results when
    ''' the lookup failed with an error, because the list is then empty.
    ''' </summary>
    Private Function ResolveProductFromSearchTerm(
        ByVal term As String,
        Optional ByVal focusNewQtyInEdit As Boolean = True,
        Optional ByVal promptForDuplicates As Boolean = True
    ) As Boolean
        Dim dataList = LoadProductLookupDataList(0, term, term)
        If dataList Is Nothing OrElse dataList.Count = 0 Then
            Return False
        End If

        AddLookupRowsToGrid(dataList, Nothing, promptForDuplicates, focusNewQtyInEdit)
        Return True
    End Function

    ''' <summary>
    ''' The grid always keeps at least one row: removing the last one adds an empty row.
    ''' </summary>
    Private Sub DeleteCurrentAuditRow()
        If dgwAudit.CurrentRow Is Nothing OrElse dgwAudit.CurrentRow.IsNewRow Then Exit Sub

        dgwAudit.Rows.Remove(dgwAudit.CurrentRow)
        If dgwAudit.Rows.Count = 0 Then AddEmptyAuditRow()
        UpdateItemsCount()
        MarkAuditDirty()
    End Sub

    Private Sub FocusRowNewExpiry(ByVal row As DataGridViewRow, Optional ByVal beginEdit As Boolean = True)
        If row Is Nothing OrElse row.IsNewRow Then Exit Sub

        Try
            dgwAudit.EndEdit()
            dgwAudit.ClearSelection()
            dgwAudit.CurrentCell = row.Cells("colNewExpiry")
            row.Cells("colNewExpiry").Selected = True
            dgwAudit.Focus()
            If beginEdit Then dgwAudit.BeginEdit(True)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing in read-only mode or on rows without a product. The copy goes directly below
    ''' the source row and keeps product, category, price and unit level.
    ''' </summary>
    Private Sub DuplicateCurrentAuditRow()
        If _isReadOnlyMode OrElse dgwAudit Is Nothing OrElse dgwAudit.CurrentRow Is Nothing Then Exit Sub

        Dim sourceRow As DataGridViewRow = dgwAudit.CurrentRow
        If sourceRow.IsNewRow OrElse CInt(Val(sourceRow.Cells("colProductID").Value)) <= 0 Then Exit Sub

        Dim newIndex As Integer = sourceRow.Index + 1
        ' Commits the pending edit so the values copied below are the ones last typed.
        dgwAudit.EndEdit()

        dgwAudit.Rows.Insert(newIndex, 1)
        Dim newRow As DataGridViewRow = dgwAudit.Rows(newIndex)
        newRow.Cells("colProductID").Value = sourceRow.Cells("colProductID").Value
        newRow.Cells("colProductCode").Value = sourceRow.Cells("colProductCode").Value
        newRow.Cells("colBarcode").Value = sourceRow.Cells("colBarcode").Value
        newRow.Cells("colProductName").Value = sourceRow.Cells("colProductName").Value
        newRow.Cells("colCategory").Value = sourceRow.Cells("colCategory").Value
        newRow.Cells("colOriginalCategory").Value = sourceRow.Cells("colOriginalCategory").Value
        newRow.Cells("colSellingPrice").Value = sourceRow.Cells("colSellingPrice").Value
        newRow.Cells("colSellingPriceBase").Value = sourceRow.Cells("colSellingPriceBase").Value
        newRow.Cells("colUnitLevel").Value = sourceRow.Cells("colUnitLevel").Value

        ' The duplicated row starts from zero quantity and no expiry date;
        ' the user enters the expiry for it explicitly.
        newRow.Cells("colCurrentQty").Value = "0"
        newRow.Cells("colNewQty").Value = "0"
        newRow.Cells("colDifference").Value = "0"
        newRow.Cells("colCurrentExpiry").Value = ""
        newRow.Cells("colNewExpiry").Value = ""
        newRow.Cells("colCurrentQtyBase").Value = "0"
        newRow.Cells("colNewQtyBase").Value = "0"
        RefreshAuditRowUnitCell(newRow)
        If GetAuditRowUnitLevel(newRow, Nothing) > 0 Then newRow.Cells("colUnitName").Value = GetAuditRowUnitLevel(newRow, Nothing)

        ' The copy takes its expiry tracking flag from the source row's captured state, false if
        ' none. Its state is captured with an empty expiry key.
        Dim sourceState = GetAuditRowState(sourceRow, False)
        CaptureRowState(newRow, "", If(sourceState IsNot Nothing, sourceState.HasExpiryTracking, False))
        UpdateDifferenceForRow(newRow)
        ApplyRecentAuditHighlight(newRow)
        UpdateItemsCount()
        MarkAuditDirty()

        ' Opens the new row's expiry cell, since the copy starts with no expiry.
        FocusRowNewExpiry(newRow, True)
    End Sub

    Private Sub btnDeleteRow_Click(sender As Object, e As EventArgs) Handles btnDeleteRow.Click
        DeleteCurrentAuditRow()
    End Sub

End Class

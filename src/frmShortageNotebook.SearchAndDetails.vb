' Loads the shortage notebook grid and its details panel. SearchData reads the filter controls and
' runs one SQL query that works out each active product's balance, recent sales and latest open
' notebook entry. It then filters the rows again in memory (the category filter is applied only
' there), adds a reason label, binds the table and hands off to highlighting, the count label and
' row selection. Selecting a row fills the details panel through FillDetailsFromRow. The
' detailsLoading flag is shared with UpdatePendingQtyDisplay so the pending quantity is worked out
' once, after the panel is filled.
Imports ClosedXML.Excel
Imports System.Data.SqlClient

Partial Public Class frmShortageNotebook
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Passing ids lets a caller reselect the same row after a refresh; 0 means no preference.
    ''' _searched is set before the Try, so a search that fails or is cancelled still counts as run.
    ''' </summary>
    Private Sub SearchData(Optional productIdToSelect As Integer = 0, Optional entryIdToSelect As Integer = 0)
        _searched = True

        Try
            Dim numericUDMin As Decimal? = Nothing
            Dim numericUDMax As Decimal? = Nothing

            ' If the balance range is not accepted, the search stops here and the grid keeps its
            ' earlier rows.
            If Not TryGetBalanceRange(numericUDMin, numericUDMax) Then
                Exit Sub
            End If

            Dim selectedWarehouseId As Integer? = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
            Dim selectedWarehouseName As String = WarehouseHelper.GetSelectedWarehouseName(cmbWarehouse)
            ' SalesDays is at least 1 because the query divides by it. A control value of 0
            ' becomes 1, so the average equals the whole amount sold in that one day.
            Dim salesDays As Integer = Math.Max(1, Convert.ToInt32(nudSalesDays.Value))
            Dim searchText As String = (If(txtSearch.Text, "")).Trim()
            Dim selectedStockStateValue As Integer = StockStateAll
            Dim selectedCategoryNames As HashSet(Of String) = GetSelectedCategoryNames()

            ' The numeric SelectedValue is used when the combo is data-bound; otherwise the list
            ' position is taken as the state code. Val turns non-numeric text into 0.
            If cmbStockState.SelectedValue IsNot Nothing Then
                selectedStockStateValue = CInt(Val(cmbStockState.SelectedValue.ToString()))
            ElseIf cmbStockState.SelectedIndex >= 0 Then
                selectedStockStateValue = cmbStockState.SelectedIndex
            End If

            Dim dt As New DataTable()
            Dim query As String

            Using con As New SqlConnection(cs)
                con.Open()

                ' StockAgg sums signed movements over all dates to get a base-unit balance;
                ' SalesAgg sums sale quantities from today minus SalesDays onward. LatestNotebook
                ' ranks open entries per product: rows for the selected warehouse (or any row when
                ' none is selected) come before warehouse-less rows, and the newest EntryID wins
                ' within each group. Quantities are divided by SmallUnitQty, and 0 or NULL is
                ' treated as 1. For example, QtyBase 36 with SmallUnitQty 12 gives CurrentQty 3,
                ' and 24 base units sold over 7 days gives 2 / 7 = 0.2857 per day. The outer WHERE
                ' uses the same checks as the loop below, apart from category.
                query = "WITH StockAgg AS
(
    SELECT sm.ProductID,
           CAST(ISNULL(SUM(sm.SignedQty), 0) AS DECIMAL(18,4)) AS QtyBase
    FROM dbo.StockMovement sm
    WHERE (@WarehouseID IS NULL OR sm.WarehouseID = @WarehouseID)
    GROUP BY sm.ProductID
),
SalesAgg AS
(
    SELECT sm.ProductID,
           CAST(ISNULL(SUM(sm.Qty), 0) AS DECIMAL(18,4)) AS SoldQtyBase
    FROM dbo.StockMovement sm
    WHERE sm.MovementType = @SaleMovementType
      AND sm.MovementDate >= DATEADD(DAY, -@SalesDays, CONVERT(date, GETDATE()))
      AND (@WarehouseID IS NULL OR sm.WarehouseID = @WarehouseID)
    GROUP BY sm.ProductID
),
ActiveProducts AS
(
    -- Items that really moved (sale, purchase, return, count...) within the screen's day filter; an opening
    -- balance alone (migration / start) does not make an item part of the notebook.
    SELECT DISTINCT sm.ProductID
    FROM dbo.StockMovement sm
    WHERE (@WarehouseID IS NULL OR sm.WarehouseID = @WarehouseID)
      AND sm.MovementType <> 6
      AND sm.MovementDate >= DATEADD(DAY, -@SalesDays, CONVERT(date, GETDATE()))

    UNION

    SELECT DISTINCT sn.ProductID
    FROM dbo.ShortageNotebook sn
    WHERE sn.IsClosed = 0
      AND (@WarehouseID IS NULL OR sn.WarehouseID = @WarehouseID OR sn.WarehouseID IS NULL)
),
LatestNotebook AS
(
    SELECT sn.EntryID,
           sn.ProductID,
           sn.WarehouseID,
           RTRIM(ISNULL(sn.WarehouseName, '')) AS WarehouseName,
           sn.ReasonNoStock,
           sn.ReasonReorder,
           sn.ReasonManual,
           sn.OrderedFromSupplier,
           sn.RequestedQty,
           sn.ReceivedQty,
           RTRIM(ISNULL(sn.SupplierName, '')) AS SupplierName,
           RTRIM(ISNULL(sn.Notes, '')) AS Notes,
           RTRIM(ISNULL(sn.SourceForm, '')) AS SourceForm,
           RTRIM(ISNULL(sn.SourceDocumentNo, '')) AS SourceDocumentNo,
           sn.CreatedAt,
           RTRIM(ISNULL(sn.CreatedBy, '')) AS CreatedBy,
           ROW_NUMBER() OVER
           (
               PARTITION BY sn.ProductID
               ORDER BY
                   CASE
                       WHEN @WarehouseID IS NOT NULL AND sn.WarehouseID = @WarehouseID THEN 0
                       WHEN @WarehouseID IS NULL THEN 0
                       ELSE 1
                   END,
                   sn.EntryID DESC
           ) AS RowNum
    FROM dbo.ShortageNotebook sn
    WHERE sn.IsClosed = 0
      AND (@WarehouseID IS NULL OR sn.WarehouseID = @WarehouseID OR sn.WarehouseID IS NULL)
),
Result AS
(
SELECT
    p.PID AS ProductID,
    RTRIM(ISNULL(p.ProductCode, '')) AS ProductCode,
    RTRIM(ISNULL(p.ProductName, '')) AS ProductName,
    RTRIM(ISNULL(p.Barcode, '')) AS Barcode,
    LTRIM(RTRIM(CASE
        WHEN LTRIM(RTRIM(ISNULL(c.CategoryName, ''))) <> '' THEN c.CategoryName
        WHEN LTRIM(RTRIM(ISNULL(p.Category, ''))) <> '' THEN p.Category
        ELSE ISNULL(sc.Category, '')
    END)) AS ProductCategory,
    CAST(ISNULL(StockAgg.QtyBase, 0) AS DECIMAL(18,4)) / ISNULL(NULLIF(p.SmallUnitQty, 0), 1) AS CurrentQty,
    CAST(ISNULL(p.ReorderPoint, 0) AS DECIMAL(18,4)) AS ReorderPoint,
    CAST(ISNULL(SalesAgg.SoldQtyBase, 0) AS DECIMAL(18,4)) / ISNULL(NULLIF(p.SmallUnitQty, 0), 1) AS SalesPeriodQty,
    CAST(
        (CAST(ISNULL(SalesAgg.SoldQtyBase, 0) AS DECIMAL(18,4)) / ISNULL(NULLIF(p.SmallUnitQty, 0), 1)) / @SalesDays
        AS DECIMAL(18,4)
    ) AS AvgDailyConsumption,
    CASE
        WHEN @WarehouseID IS NULL THEN
            CASE
                WHEN RTRIM(ISNULL(LatestNotebook.WarehouseName, '')) <> '' THEN RTRIM(ISNULL(LatestNotebook.WarehouseName, ''))
                ELSE @AllWarehousesText
            END
        ELSE @SelectedWarehouseName
    END AS WarehouseName,
    ISNULL(LatestNotebook.EntryID, 0) AS EntryID,
    CAST(ISNULL(LatestNotebook.OrderedFromSupplier, 0) AS BIT) AS OrderedFromSupplier,
    CAST(ISNULL(LatestNotebook.RequestedQty, 0) AS DECIMAL(18,4)) AS RequestedQty,
    CAST(ISNULL(LatestNotebook.ReceivedQty, 0) AS DECIMAL(18,4)) AS ReceivedQty,
    CAST(
        CASE
            WHEN ISNULL(LatestNotebook.RequestedQty, 0) - ISNULL(LatestNotebook.ReceivedQty, 0) > 0
                THEN ISNULL(LatestNotebook.RequestedQty, 0) - ISNULL(LatestNotebook.ReceivedQty, 0)
            ELSE 0
        END AS DECIMAL(18,4)
    ) AS PendingQty,
    RTRIM(ISNULL(LatestNotebook.SupplierName, '')) AS SupplierName,
    RTRIM(ISNULL(LatestNotebook.SourceForm, '')) AS SourceForm,
    LatestNotebook.CreatedAt,
    ISNULL(LatestNotebook.WarehouseID, 0) AS WarehouseID,
    RTRIM(ISNULL(LatestNotebook.Notes, '')) AS Notes,
    RTRIM(ISNULL(LatestNotebook.SourceDocumentNo, '')) AS SourceDocumentNo,
    RTRIM(ISNULL(LatestNotebook.CreatedBy, '')) AS CreatedBy,
    CAST(CASE WHEN (CAST(ISNULL(StockAgg.QtyBase, 0) AS DECIMAL(18,4)) / ISNULL(NULLIF(p.SmallUnitQty, 0), 1)) <= 0 THEN 1 ELSE 0 END AS BIT) AS IsNoStock,
    CAST(CASE WHEN ISNULL(p.ReorderPoint, 0) > 0 AND (CAST(ISNULL(StockAgg.QtyBase, 0) AS DECIMAL(18,4)) / ISNULL(NULLIF(p.SmallUnitQty, 0), 1)) <= CAST(ISNULL(p.ReorderPoint, 0) AS DECIMAL(18,4)) THEN 1 ELSE 0 END AS BIT) AS IsReachedReorder,
    CAST(CASE WHEN ISNULL(LatestNotebook.EntryID, 0) > 0 THEN 1 ELSE 0 END AS BIT) AS HasNotebookEntry,
    CAST(ISNULL(LatestNotebook.ReasonManual, 0) AS BIT) AS IsManualEntry
FROM dbo.Product p
INNER JOIN ActiveProducts ap
    ON ap.ProductID = p.PID
LEFT OUTER JOIN dbo.SubCategory sc
    ON sc.ID = p.SubCategoryID
LEFT OUTER JOIN dbo.Category c
    ON c.CategoryID = sc.CategoryID
LEFT OUTER JOIN StockAgg ON StockAgg.ProductID = p.PID
LEFT OUTER JOIN SalesAgg ON SalesAgg.ProductID = p.PID
LEFT OUTER JOIN LatestNotebook
    ON LatestNotebook.ProductID = p.PID
   AND LatestNotebook.RowNum = 1
WHERE " & ProductDealingHelper.ProductUsableSql("p") & " AND
    (
        @Search = ''
        OR RTRIM(ISNULL(p.ProductCode, '')) LIKE @SearchLike
        OR RTRIM(ISNULL(p.ProductName, '')) LIKE @SearchLike
        OR RTRIM(ISNULL(p.Barcode, '')) LIKE @SearchLike
    )" & ShortageNotebookHelper.GetShortageDismissedFilterSql() & "
)
-- Same filters as the loop below, applied here first so the dropped rows never cross the VPN (2026-12-03).
SELECT *
FROM Result
WHERE ((@IncNoStock = 1 AND IsNoStock = 1) OR (@IncReorder = 1 AND IsReachedReorder = 1) OR (@IncManual = 1 AND IsManualEntry = 1))
  AND (CurrentQty IS NULL OR (
        (@StockState <> " & StockStateWithBalance & " OR CurrentQty > 0)
    AND (@StockState <> " & StockStateWithoutBalance & " OR CurrentQty <= 0)
    AND (@BalanceFrom IS NULL OR CurrentQty >= @BalanceFrom)
    AND (@BalanceTo IS NULL OR CurrentQty <= @BalanceTo)))
  AND (@OrderedFilter <> " & OrderedFilterNotOrdered & " OR OrderedFromSupplier = 0)
  AND (@OrderedFilter <> " & OrderedFilterOrdered & " OR OrderedFromSupplier = 1)
ORDER BY ProductName, ProductCode
OPTION (RECOMPILE)"

                Using cmd As New SqlCommand(query, con)
                    ' A typed Int parameter holding DBNull selects all warehouses, because every
                    ' CTE tests @WarehouseID IS NULL.
                    cmd.Parameters.Add("@WarehouseID", SqlDbType.Int).Value = If(selectedWarehouseId.HasValue, CType(selectedWarehouseId.Value, Object), DBNull.Value)
                    ' The value passed to @SaleMovementType is the only movement type that
                    ' SalesAgg counts as sales.
                    cmd.Parameters.AddWithValue("@SaleMovementType", 1)
                    cmd.Parameters.AddWithValue("@SalesDays", salesDays)
                    ' When no warehouse is selected, this text becomes WarehouseName for rows
                    ' whose notebook entry has no warehouse name.
                    cmd.Parameters.AddWithValue("@AllWarehousesText", CategoryFilterAllText)
                    cmd.Parameters.AddWithValue("@SelectedWarehouseName", (If(selectedWarehouseName, "")).Trim())
                    cmd.Parameters.AddWithValue("@Search", searchText)
                    ' An empty @Search skips the LIKE checks entirely, so the pattern only matters
                    ' when text was entered.
                    cmd.Parameters.AddWithValue("@SearchLike", ProductSearchHelper.BuildProductSearchPattern(searchText, True))
                    cmd.Parameters.AddWithValue("@IncNoStock", If(chkIncludeNoStock.Checked, 1, 0))
                    cmd.Parameters.AddWithValue("@IncReorder", If(chkIncludeReorder.Checked, 1, 0))
                    cmd.Parameters.AddWithValue("@IncManual", If(chkIncludeManual.Checked, 1, 0))
                    cmd.Parameters.AddWithValue("@StockState", selectedStockStateValue)
                    ' The bounds are typed DECIMAL(18,4) to match CurrentQty. DBNull turns off
                    ' that side of the range in SQL.
                    cmd.Parameters.Add("@BalanceFrom", SqlDbType.Decimal).Value = If(numericUDMin.HasValue, CType(numericUDMin.Value, Object), DBNull.Value)
                    cmd.Parameters("@BalanceFrom").Precision = 18
                    cmd.Parameters("@BalanceFrom").Scale = 4

                    cmd.Parameters.Add("@BalanceTo", SqlDbType.Decimal).Value = If(numericUDMax.HasValue, CType(numericUDMax.Value, Object), DBNull.Value)
                    cmd.Parameters("@BalanceTo").Precision = 18
                    cmd.Parameters("@BalanceTo").Scale = 4
                    ' This code is compared with OrderedFilterNotOrdered and OrderedFilterOrdered;
                    ' any other value keeps both ordered and unordered rows.
                    cmd.Parameters.AddWithValue("@OrderedFilter", GetOrderedFilter())
                    cmd.CommandTimeout = 120

                    ' The timer covers both running the query and reading the rows into the table.
                    Using OpenPerfTrace.StepTimer("ShortageNotebook", "search query + read")
                        Using da As New SqlDataAdapter(cmd)
                            da.Fill(dt)
                        End Using
                    End Using
                End Using
            End Using

            ' SourceReason is not a query column. It is filled in the loop below and read by the
            ' grid as the reason text.
            If Not dt.Columns.Contains("SourceReason") Then
                dt.Columns.Add("SourceReason", GetType(String))
            End If

            ' The loop walks backwards because RemoveAt shifts the rows after the removed one; a
            ' forward loop would skip the row after each removal.
            For i As Integer = dt.Rows.Count - 1 To 0 Step -1
                Dim row As DataRow = dt.Rows(i)
                Dim currentQty As Decimal = Val(row("CurrentQty"))
                Dim reorderPoint As Decimal = Val(row("ReorderPoint"))
                Dim isNoStock As Boolean = Convert.ToBoolean(row("IsNoStock"))
                Dim isReachedReorder As Boolean = Convert.ToBoolean(row("IsReachedReorder"))
                Dim isManualEntry As Boolean = Convert.ToBoolean(row("IsManualEntry"))
                Dim productCategory As String = (If(row("ProductCategory"), "")).ToString().Trim()

                ' The category filter works only here. An empty selection keeps every category,
                ' and a match must be exact against the trimmed category text.
                If selectedCategoryNames.Count > 0 AndAlso Not selectedCategoryNames.Contains(productCategory) Then
                    dt.Rows.RemoveAt(i)
                    Continue For
                End If

                ' A row is kept only if at least one checked reason applies to it. A row with none
                ' of the three flags set is always dropped.
                Dim matchesTypeFilter As Boolean = False

                If chkIncludeNoStock.Checked AndAlso isNoStock Then matchesTypeFilter = True
                If chkIncludeReorder.Checked AndAlso isReachedReorder Then matchesTypeFilter = True
                If chkIncludeManual.Checked AndAlso isManualEntry Then matchesTypeFilter = True

                If Not matchesTypeFilter Then
                    dt.Rows.RemoveAt(i)
                    Continue For
                End If

                ' Any state other than the two listed keeps all balances.
                Select Case selectedStockStateValue
                    Case StockStateWithBalance
                        If currentQty <= 0 Then
                            dt.Rows.RemoveAt(i)
                            Continue For
                        End If
                    Case StockStateWithoutBalance
                        If currentQty > 0 Then
                            dt.Rows.RemoveAt(i)
                            Continue For
                        End If
                End Select

                ' Both bounds are inclusive. With a minimum of 5, a balance of exactly 5 stays and
                ' 4.99 is removed.
                If numericUDMin.HasValue AndAlso currentQty < numericUDMin.Value Then
                    dt.Rows.RemoveAt(i)
                    Continue For
                End If

                If numericUDMax.HasValue AndAlso currentQty > numericUDMax.Value Then
                    dt.Rows.RemoveAt(i)
                    Continue For
                End If

                ' OrderedFromSupplier is a BIT from the query, where a missing entry is cast to 0,
                ' so a product with no notebook entry counts as not ordered.
                Dim isOrdered As Boolean = Convert.ToBoolean(row("OrderedFromSupplier"))

                Select Case GetOrderedFilter()
                    Case OrderedFilterNotOrdered
                        If isOrdered Then
                            dt.Rows.RemoveAt(i)
                            Continue For
                        End If
                    Case OrderedFilterOrdered
                        If Not isOrdered Then
                            dt.Rows.RemoveAt(i)
                            Continue For
                        End If
                End Select

                ' The value parsed with Val is written back into the row, and SourceReason gets
                ' one label for each active reason.
                row("ReorderPoint") = reorderPoint
                row("SourceReason") = BuildSourceReason(isNoStock, isReachedReorder, isManualEntry)
            Next

            ' shortageTable is assigned only after the loop ends, so a failure before this point
            ' leaves the old table and grid in place.
            shortageTable = dt
            dgwShortage.DataSource = shortageTable

            ' Highlighting and selection read the grid rows, so they must run after the DataSource
            ' is set.
            ApplyRowHighlighting()
            UpdateCountLabel(shortageTable.Rows.Count)
            SelectPreferredRow(productIdToSelect, entryIdToSelect)
        Catch ex As Exception
            ' Any exception, including a query timeout, is only shown as a message; the grid keeps
            ' whatever it showed before.
            MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region "Helpers"

    ''' <summary>
    ''' Labels are added in a fixed order (no stock, reorder point, manual) and joined with " - ". A
    ''' row with no stock that has also reached its reorder point gets two labels; a row with no
    ''' reasons gets an empty string.
    ''' </summary>
    Private Function BuildSourceReason(isNoStock As Boolean,
                                       isReachedReorder As Boolean,
                                       isManualEntry As Boolean) As String
        Dim reasons As New List(Of String)

        If isNoStock Then reasons.Add("بدون رصيد")
        If isReachedReorder Then reasons.Add("وصل حد الطلب")
        If isManualEntry Then reasons.Add("مضاف للكشكول")

        Return String.Join(" - ", reasons)
    End Function

    ''' <summary>
    ''' Each row is first reset to white on black, so colours from an earlier pass never remain. Two
    ''' or more reasons give orange when combined colouring is on. Otherwise no stock beats reorder,
    ''' and reorder beats manual. For example, a row with no stock and reorder reached, with
    ''' combined colouring off and no-stock colouring on, becomes light coral. The third reason is
    ''' read from the colHasNotebookEntry cell.
    ''' </summary>
    Private Sub ApplyRowHighlighting()
        For Each row As DataGridViewRow In dgwShortage.Rows
            If row.IsNewRow Then Continue For

            row.DefaultCellStyle.BackColor = Color.White
            row.DefaultCellStyle.ForeColor = Color.Black

            Dim isNoStock As Boolean = ConvertCellToBoolean(row.Cells("colIsNoStock").Value)
            Dim isReorder As Boolean = ConvertCellToBoolean(row.Cells("colIsReachedReorder").Value)
            Dim isManual As Boolean = ConvertCellToBoolean(row.Cells("colHasNotebookEntry").Value)

            Dim reasonCount As Integer = 0
            If isNoStock Then reasonCount += 1
            If isReorder Then reasonCount += 1
            If isManual Then reasonCount += 1

            If reasonCount >= 2 AndAlso chkColorCombined.Checked Then
                row.DefaultCellStyle.BackColor = Color.Orange
                row.DefaultCellStyle.ForeColor = Color.Black
            ElseIf isNoStock AndAlso chkColorNoStock.Checked Then
                row.DefaultCellStyle.BackColor = Color.LightCoral
                row.DefaultCellStyle.ForeColor = Color.White
            ElseIf isReorder AndAlso chkColorReorder.Checked Then
                row.DefaultCellStyle.BackColor = Color.Khaki
                row.DefaultCellStyle.ForeColor = Color.Black
            ElseIf isManual AndAlso chkColorManual.Checked Then
                row.DefaultCellStyle.BackColor = Color.LightSkyBlue
                row.DefaultCellStyle.ForeColor = Color.Black
            End If
        Next
    End Sub

    ''' <summary>
    ''' Nothing and DBNull give False and real Booleans pass through. Anything else is read as a
    ''' number, so "1" gives True while "0" or "abc" give False.
    ''' </summary>
    Private Function ConvertCellToBoolean(value As Object) As Boolean
        If value Is Nothing OrElse value Is DBNull.Value Then Return False
        If TypeOf value Is Boolean Then Return CBool(value)
        Return Val(value.ToString()) <> 0
    End Function

    Private Sub UpdateCountLabel(rowCount As Integer)
        lblCount.Text = "عدد الأصناف: " & rowCount.ToString()
    End Sub

    ''' <summary>
    ''' The order of choice is: the matching entry id, then the matching product id, then the first
    ''' row. An empty grid clears the details panel.
    ''' </summary>
    Private Sub SelectPreferredRow(productIdToSelect As Integer, entryIdToSelect As Integer)
        If dgwShortage.Rows.Count = 0 Then
            ClearDetails()
            Exit Sub
        End If

        Dim targetRow As DataGridViewRow = Nothing

        If entryIdToSelect > 0 Then
            For Each r As DataGridViewRow In dgwShortage.Rows
                If r.IsNewRow Then Continue For
                If CInt(Val(r.Cells("colEntryID").Value)) = entryIdToSelect Then
                    targetRow = r
                    Exit For
                End If
            Next
        End If

        If targetRow Is Nothing AndAlso productIdToSelect > 0 Then
            For Each r As DataGridViewRow In dgwShortage.Rows
                If r.IsNewRow Then Continue For
                If CInt(Val(r.Cells("colProductID").Value)) = productIdToSelect Then
                    targetRow = r
                    Exit For
                End If
            Next
        End If

        If targetRow Is Nothing AndAlso dgwShortage.Rows.Count > 0 Then
            targetRow = dgwShortage.Rows(0)
        End If

        ' Clearing first leaves only the chosen row selected, whatever was selected before the
        ' rebind.
        dgwShortage.ClearSelection()

        If targetRow IsNot Nothing Then
            targetRow.Selected = True
            ' Moving the current cell keeps CurrentRow in line with the selection, which
            ' FillDetailsFromCurrentSelection checks first.
            SetCurrentCellToFirstVisibleColumn(targetRow)
            FillDetailsFromRow(targetRow)
        Else
            ClearDetails()
        End If
    End Sub

    ''' <summary>
    ''' The column with the lowest DisplayIndex is chosen, not the lowest Index, so columns the user
    ''' reorders are handled. Hidden columns are skipped because a hidden cell cannot be made
    ''' current.
    ''' </summary>
    Private Sub SetCurrentCellToFirstVisibleColumn(row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow Then
            Exit Sub
        End If

        Dim firstVisibleColumn As DataGridViewColumn = Nothing

        For Each col As DataGridViewColumn In dgwShortage.Columns
            If Not col.Visible Then Continue For

            If firstVisibleColumn Is Nothing OrElse col.DisplayIndex < firstVisibleColumn.DisplayIndex Then
                firstVisibleColumn = col
            End If
        Next

        ' The index check avoids an out-of-range cell when the row has fewer cells than the grid
        ' has columns.
        If firstVisibleColumn IsNot Nothing AndAlso firstVisibleColumn.Index < row.Cells.Count Then
            dgwShortage.CurrentCell = row.Cells(firstVisibleColumn.Index)
        End If
    End Sub

    ''' <summary>
    ''' CurrentRow is preferred; the first selected row is only a fallback, used when there is no
    ''' current row or the current row is the blank new row.
    ''' </summary>
    Private Sub FillDetailsFromCurrentSelection()
        Dim targetRow As DataGridViewRow = Nothing

        If dgwShortage.CurrentRow IsNot Nothing AndAlso Not dgwShortage.CurrentRow.IsNewRow Then
            targetRow = dgwShortage.CurrentRow
        ElseIf dgwShortage.SelectedRows.Count > 0 Then
            targetRow = dgwShortage.SelectedRows(0)
        End If

        If targetRow Is Nothing Then
            ClearDetails()
            Exit Sub
        End If

        FillDetailsFromRow(targetRow)
    End Sub

    ''' <summary>
    ''' detailsLoading makes UpdatePendingQtyDisplay exit early while the text boxes change, and the
    ''' Finally block resets the flag even if a cell lookup throws. The pending quantity is then
    ''' worked out once, from the requested and received text rather than from the grid's
    ''' PendingQty.
    ''' </summary>
    Private Sub FillDetailsFromRow(row As DataGridViewRow)
        detailsLoading = True

        Try
            txtProductCode.Text = GetCellText(row, "colProductCode")
            txtProductName.Text = GetCellText(row, "colProductName")
            txtCurrentQty.Text = FormatDecimalValue(row.Cells("colCurrentQty").Value)
            txtReorderPoint.Text = FormatDecimalValue(row.Cells("colReorderPoint").Value)
            txtAvgConsumption.Text = FormatDecimalValue(row.Cells("colAvgDailyConsumption").Value)

            txtSourceReason.Text = GetCellText(row, "colReason")
            txtSupplierName.Text = GetCellText(row, "colSupplierName")
            chkOrdered.Checked = ConvertCellToBoolean(row.Cells("colOrderedFromSupplier").Value)
            txtRequestedQty.Text = FormatDecimalValue(row.Cells("colRequestedQty").Value)
            txtReceivedQty.Text = FormatDecimalValue(row.Cells("colReceivedQty").Value)
            txtCreatedAt.Text = FormatDateValue(row.Cells("colCreatedAt").Value)
            txtCreatedBy.Text = GetCellText(row, "colCreatedBy")
            txtSourceForm.Text = GetCellText(row, "colSourceForm")
            txtSourceDocumentNo.Text = GetCellText(row, "colSourceDocumentNo")
            txtNotes.Text = GetCellText(row, "colNotes")

            ' Saving needs only a product, but closing needs an existing entry. The query returns
            ' EntryID 0 for products without an open notebook entry.
            btnSaveEntry.Enabled = CInt(Val(row.Cells("colProductID").Value)) > 0
            btnCloseEntry.Enabled = CInt(Val(row.Cells("colEntryID").Value)) > 0
        Finally
            detailsLoading = False
        End Try

        UpdatePendingQtyDisplay()
    End Sub

    ''' <summary>
    ''' The quantity boxes are reset to "0" rather than left empty. The pending box is set directly
    ''' because UpdatePendingQtyDisplay is not called here.
    ''' </summary>
    Private Sub ClearDetails()
        detailsLoading = True

        Try
            txtProductCode.Text = ""
            txtProductName.Text = ""
            txtCurrentQty.Text = ""
            txtReorderPoint.Text = ""
            txtAvgConsumption.Text = ""
            txtSourceReason.Text = ""
            txtSupplierName.Text = ""
            chkOrdered.Checked = False
            txtRequestedQty.Text = "0"
            txtReceivedQty.Text = "0"
            txtPendingQty.Text = "0"
            txtCreatedAt.Text = ""
            txtCreatedBy.Text = ""
            txtSourceForm.Text = ""
            txtSourceDocumentNo.Text = ""
            txtNotes.Text = ""

            btnSaveEntry.Enabled = False
            btnCloseEntry.Enabled = False
        Finally
            detailsLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' A missing column name gives an empty string instead of throwing, so callers can ask for
    ''' optional columns. Values are trimmed because many text columns come back padded.
    ''' </summary>
    Private Function GetCellText(row As DataGridViewRow, columnName As String) As String
        If row Is Nothing OrElse Not HasGridColumn(columnName) Then
            Return ""
        End If

        Dim cellValue As Object = row.Cells(columnName).Value

        If cellValue Is Nothing OrElse cellValue Is DBNull.Value Then
            Return ""
        End If

        Return cellValue.ToString().Trim()
    End Function

    ''' <summary>
    ''' The lookup is a case-insensitive linear scan over the grid columns, run once per GetCellText
    ''' call.
    ''' </summary>
    Private Function HasGridColumn(columnName As String) As Boolean
        For Each col As DataGridViewColumn In dgwShortage.Columns
            If String.Equals(col.Name, columnName, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Val reads the leading numeric part of the text, so "3.14159" gives "3.14", and text that is
    ''' not a number gives "0.00". Nulls also show as "0.00" rather than blank.
    ''' </summary>
    Private Function FormatDecimalValue(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return "0.00"
        End If

        Return CDec(Val(value.ToString())).ToString("0.00")
    End Function

    ''' <summary>
    ''' Values that parse as dates use day/month/year with a 24-hour time; anything else is shown
    ''' unchanged.
    ''' </summary>
    Private Function FormatDateValue(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return ""
        End If

        Dim dt As DateTime
        If DateTime.TryParse(value.ToString(), dt) Then
            Return dt.ToString("dd/MM/yyyy HH:mm")
        End If

        Return value.ToString()
    End Function

    ''' <summary>
    ''' Quantities that are empty or cannot be parsed count as 0. The result never goes below zero:
    ''' requested 10 with received 4 shows 6.00, while requested 10 with received 12 shows 0.00.
    ''' </summary>
    Private Sub UpdatePendingQtyDisplay()
        If detailsLoading Then
            Exit Sub
        End If

        Dim requestedQty As Decimal = 0D
        Dim receivedQty As Decimal = 0D
        Dim requestedValue As Decimal? = Nothing
        Dim receivedValue As Decimal? = Nothing

        If TryParseOptionalDecimal(txtRequestedQty.Text, requestedValue) AndAlso requestedValue.HasValue Then
            requestedQty = requestedValue.Value
        End If

        If TryParseOptionalDecimal(txtReceivedQty.Text, receivedValue) AndAlso receivedValue.HasValue Then
            receivedQty = receivedValue.Value
        End If

        txtPendingQty.Text = Math.Max(0D, requestedQty - receivedQty).ToString("0.00")
    End Sub

#End Region

End Class

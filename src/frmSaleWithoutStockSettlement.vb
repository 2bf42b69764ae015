' Lists sales recorded without stock from the SaleWithoutStock table, filtered by warehouse,
' period, product code and settlement state, and lets the user settle the selected lines through
' SaleWithoutStockHelper. Reset sets the filters and then calls LoadItems, which rebuilds the grid
' and the summary labels. LoadItems stores in each row's Tag whether that line can be settled now.
' GetSelectedRowIds, the select-all box and the editable checkbox cell all rely on that flag.
' After SettleSelected calls the helper, it reloads the grid so rows show the new remaining
' quantities.
Imports System.Data.SqlClient

Public Class frmSaleWithoutStockSettlement
    Private ReadOnly ReadyColor As Color = Color.RoyalBlue
    Private ReadOnly WaitingColor As Color = Color.Firebrick
    Private ReadOnly SettledColor As Color = Color.DarkGreen
    Private ReadOnly ReturnedColor As Color = Color.DarkOrange
    ''' <summary>
    ''' Set while Reset and its helpers change filter controls, so the CheckedChanged handlers do
    ''' not reload the grid for each change; Reset then loads it once.
    ''' </summary>
    Private _loading As Boolean = False
    Public Property CurrentUserId As String = ""


    Public Sub Reset()
        _loading = True
        Try
            ' The warehouse combo is filled only when the warehouse schema check succeeds;
            ' otherwise it keeps its previous contents.
            If WarehouseHelper.EnsureWarehouseSchema(cs) Then
                WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbWarehouse, cs, "")
            End If
            chkPeriod.Checked = False
            ' The default period runs from the first day of the current month to today, but it is
            ' applied only when chkPeriod is checked.
            dtpDateFrom.Value = New Date(DateTime.Today.Year, DateTime.Today.Month, 1)
            dtpDateTo.Value = DateTime.Today
            txtProductCode.Text = ""
            chkOnlyWithBalance.Checked = False
            chkShowSettled.Checked = False
            chkSelectAll.Checked = False
        Finally
            _loading = False
        End Try
        UpdatePeriodState()
        LoadItems()
    End Sub

    Private Sub frmSaleWithoutStockSettlement_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Reset runs here only if the warehouse combo has no data source yet, so a Reset that
        ' already ran before the form was shown is not repeated.
        If cmbWarehouse.DataSource Is Nothing Then Reset()
    End Sub

    Private Sub UpdatePeriodState()
        dtpDateFrom.Enabled = chkPeriod.Checked
        dtpDateTo.Enabled = chkPeriod.Checked
    End Sub

    Private Sub LoadItems()
        ' The summary counters start at zero and are written to the labels after the Try block, so
        ' a failed query still leaves consistent labels for the rows added so far.
        dgvItems.Rows.Clear()
        Dim ready = 0, waiting = 0
        Dim remainingTotal As Decimal = 0
        Try
            ' The subquery for AvailableQty sums SignedQty per expiry month for the same product
            ' and warehouse, treating a null warehouse as 0, and adds only the positive months.
            ' For example, monthly totals of +5, -2 and +3 give 8, because the negative month does
            ' not reduce the others. Unless ShowSettled is 1, only status 0 or 1 lines with a
            ' positive remaining quantity are returned. The DateTo test uses "less than DateTo
            ' plus one day", so sales at any time on the last day are included. An empty code
            ' disables the product filter; otherwise it must match the trimmed product code or
            ' barcode exactly.
            If Not StockMovementHelper.EnsureStockMovementSchema(cs) Then Exit Sub
            Using cn As New SqlConnection(cs)
                cn.Open()
                Using cmd As New SqlCommand("
SELECT w.ID, ISNULL(w.InvoiceNo, N'') AS InvoiceNo, w.SaleDate, w.ProductID,
       RTRIM(p.ProductCode) AS ProductCode, RTRIM(p.ProductName) AS ProductName,
       w.WarehouseID, RTRIM(ISNULL(wh.WarehouseName, N'')) AS WarehouseName, w.ExpiryDate,
       w.SoldBaseQty, w.RemainingBaseQty, w.EstimatedUnitCost, ISNULL(p.SellingPrice, 0) AS SellingPrice, w.Status,
       COALESCE(NULLIF(LTRIM(RTRIM(e.FullName)), N''), w.UserID, N'') AS SoldBy,
       (SELECT ISNULL(SUM(CASE WHEN b.Qty > 0 THEN b.Qty ELSE 0 END), 0)
          FROM (SELECT SUM(s.SignedQty) AS Qty FROM dbo.StockMovement s
                 WHERE s.ProductID = w.ProductID AND ISNULL(s.WarehouseID, 0) = ISNULL(w.WarehouseID, 0)
                 GROUP BY DATEADD(month, DATEDIFF(month, 0, s.ExpiryDate), 0)) b) AS AvailableQty
FROM dbo.SaleWithoutStock w
JOIN dbo.Product p ON p.PID = w.ProductID
LEFT JOIN dbo.Warehouses wh ON wh.WarehouseID = w.WarehouseID
LEFT JOIN dbo.Employee e ON e.EmployeeID = w.EmployeeID
WHERE w.Status <> 3
  AND " & ProductDealingHelper.ProductUsableSql("p") & "
  AND (@ShowSettled = 1 OR (w.Status IN (0, 1) AND w.RemainingBaseQty > 0))
  AND (@WarehouseID IS NULL OR w.WarehouseID = @WarehouseID)
  AND (@DateFrom IS NULL OR w.SaleDate >= @DateFrom)
  AND (@DateTo IS NULL OR w.SaleDate < DATEADD(day, 1, @DateTo))
  AND (@Code = N'' OR RTRIM(p.ProductCode) = @Code OR RTRIM(ISNULL(p.Barcode, N'')) = @Code)
ORDER BY w.SaleDate, w.ID;", cn)
                    Dim warehouseId = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
                    cmd.Parameters.AddWithValue("@ShowSettled", If(chkShowSettled.Checked, 1, 0))
                    cmd.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue, CType(warehouseId.Value, Object), DBNull.Value))
                    ' The dates are passed as DBNull when the period box is unchecked, which turns
                    ' off both date conditions in the SQL.
                    cmd.Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = If(chkPeriod.Checked, CType(dtpDateFrom.Value.Date, Object), DBNull.Value)
                    cmd.Parameters.Add("@DateTo", SqlDbType.DateTime).Value = If(chkPeriod.Checked, CType(dtpDateTo.Value.Date, Object), DBNull.Value)
                    cmd.Parameters.AddWithValue("@Code", txtProductCode.Text.Trim())
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            Dim remaining As Decimal = Convert.ToDecimal(r("RemainingBaseQty"))
                            Dim available As Decimal = Convert.ToDecimal(r("AvailableQty"))
                            Dim status As Integer = Convert.ToInt32(r("Status"))
                            ' A line is in progress only while quantity remains and its status is
                            ' 0 or 1. It can be settled only if stock is also available. For
                            ' example, remaining 3 with available 0 is in progress but waiting.
                            Dim inProgress As Boolean = remaining > 0 AndAlso (status = 0 OrElse status = 1)
                            Dim canSettle As Boolean = inProgress AndAlso available > 0
                            ' This filter runs after the query, so rows hidden here are also left
                            ' out of the row count and the totals.
                            If chkOnlyWithBalance.Checked AndAlso Not canSettle Then Continue While

                            ' The last three values are hidden key columns. A null WarehouseID
                            ' becomes 0. colID is what GetSelectedRowIds reads.
                            Dim i = dgvItems.Rows.Add(False, r("InvoiceNo").ToString(),
                                                      Convert.ToDateTime(r("SaleDate")).ToString("dd/MM/yyyy"),
                                                      r("ProductCode").ToString(),
                                                      r("ProductName").ToString(),
                                                      r("WarehouseName").ToString(),
                                                      If(r("ExpiryDate") Is DBNull.Value, "", Convert.ToDateTime(r("ExpiryDate")).ToString("MM/yyyy")),
                                                      Convert.ToDecimal(r("SoldBaseQty")).ToString("0.##"),
                                                      remaining.ToString("0.##"),
                                                      available.ToString("0.##"),
                                                      If(r("EstimatedUnitCost") Is DBNull.Value, "", Convert.ToDecimal(r("EstimatedUnitCost")).ToString("0.00")),
                                                      Convert.ToDecimal(r("SellingPrice")).ToString("0.00"),
                                                      r("SoldBy").ToString(),
                                                      GetStatusText(status, canSettle),
                                                      Convert.ToInt32(r("ID")),
                                                      Convert.ToInt32(r("ProductID")),
                                                      If(r("WarehouseID") Is DBNull.Value, 0, Convert.ToInt32(r("WarehouseID"))))
                            Dim row = dgvItems.Rows(i)
                            ' The Tag holds canSettle. Selection and select-all check it instead
                            ' of the status text.
                            row.Tag = canSettle
                            ' Colour precedence is: status 4 first, then any line not in progress,
                            ' then ready versus waiting. A returned line is therefore never shown
                            ' as settled.
                            row.DefaultCellStyle.ForeColor = If(status = 4, ReturnedColor, If(Not inProgress, SettledColor, If(canSettle, ReadyColor, WaitingColor)))
                            ' The checkbox is locked on lines that cannot be settled, so only
                            ' ready rows can be ticked.
                            row.Cells(colSelect.Index).ReadOnly = Not canSettle
                            ' Only lines in progress count toward the remaining total and the
                            ' ready and waiting counts. Settled or returned rows shown through
                            ' ShowSettled are excluded.
                            If inProgress Then
                                remainingTotal += remaining
                                If canSettle Then ready += 1 Else waiting += 1
                            End If
                        End While
                    End Using
                End Using
            End Using
            lblStatus.Text = "تم تحميل " & dgvItems.Rows.Count.ToString() & " سطر — حدّد الأسطر الزرقاء ثم اضغط تسوية المحدد."
        Catch ex As Exception
            lblStatus.Text = "تعذر تحميل الأصناف."
            MessageBox.Show(ex.Message, "تسوية أصناف مباعة بدون رصيد", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        lblCountValue.Text = dgvItems.Rows.Count.ToString()
        lblReadyValue.Text = ready.ToString()
        lblWaitingValue.Text = waiting.ToString()
        lblRemainingValue.Text = remainingTotal.ToString("0.##")
    End Sub

    ''' <summary>
    ''' Status 2 and 4 have fixed texts. Status 1 and any other status get a partial or plain text,
    ''' which adds the "has balance" wording only when canSettle is true.
    ''' </summary>
    Private Function GetStatusText(status As Integer, canSettle As Boolean) As String
        Select Case status
            Case 2
                Return "مسوّى"
            Case 4
                Return "مرتجع قبل التسوية"
            Case 1
                Return If(canSettle, "مسوّى جزئيًا - له رصيد", "مسوّى جزئيًا")
            Case Else
                Return If(canSettle, "له رصيد", "بانتظار رصيد")
        End Select
    End Function

    Private Function GetSelectedRowIds() As List(Of Integer)
        Dim ids As New List(Of Integer)
        For Each row As DataGridViewRow In dgvItems.Rows
            ' A row is returned only if it is ticked and its Tag is still True, so a tick cannot
            ' select a line that cannot be settled. Empty cells and tags are treated as False.
            If Convert.ToBoolean(If(row.Cells(colSelect.Index).Value, False)) AndAlso CBool(If(row.Tag, False)) Then
                ids.Add(CInt(row.Cells(colID.Index).Value))
            End If
        Next
        Return ids
    End Function

    Private Sub SettleSelected()
        ' Ends any pending edit, so a checkbox the user just clicked is counted before the IDs are
        ' collected.
        dgvItems.EndEdit()
        Dim ids = GetSelectedRowIds()
        If ids.Count = 0 Then
            MessageBox.Show("حدد سطرًا واحدًا على الأقل من الأسطر الزرقاء (التي لها رصيد).", "تسوية أصناف مباعة بدون رصيد", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim message = "سيتم تسوية " & ids.Count.ToString() & " سطر من الرصيد الموجود في المخزن (الأقرب صلاحية أولًا) وتعديل تكلفة الفواتير بالتكلفة الفعلية." & vbCrLf &
                      "هل تريد المتابعة؟"
        If MessageBox.Show(message, "تسوية أصناف مباعة بدون رصيد", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

        Try
            Me.Cursor = Cursors.WaitCursor
            ' The selected IDs and CurrentUserId go to the helper in one call. It returns the
            ' total settled quantity in base units, which is shown in the success message.
            Dim settledQty = SaleWithoutStockHelper.SettleSelectedSaleWithoutStock(cs, ids,
                                                                                  CurrentUserId)
            Me.Cursor = Cursors.Default
            MessageBox.Show("تمت التسوية. الكمية المسوّاة بالصغرى: " & settledQty.ToString("0.##"), "تسوية أصناف مباعة بدون رصيد", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show("تعذرت التسوية ولم يتم حفظ أي تغيير." & vbCrLf & ex.Message, "تسوية أصناف مباعة بدون رصيد", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Whether settlement succeeded or failed, the select-all box is cleared and the grid is
        ' reloaded from the database. Stale Tags and ticks are never reused.
        chkSelectAll.Checked = False
        LoadItems()
    End Sub

    Public Sub SetSelectedLookupProduct(productCode As String, productName As String, barcode As String)
        ' Uses the product code if it is present and falls back to the barcode. If both are empty,
        ' the current filter and grid are left unchanged.
        Dim code As String = If(productCode, "").Trim()
        If code = "" Then code = If(barcode, "").Trim()
        If code = "" Then Exit Sub
        txtProductCode.Text = code
        LoadItems()
    End Sub

    Private Sub btnProductPicker_Click(sender As Object, e As EventArgs) Handles btnProductPicker.Click
        ' The lookup receives the current warehouse filter. This form is stored in the lookup's
        ' Tag before the lookup is shown modally.
        frmProductAuditLookup.SetWarehouseFilterContext(
            WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse),
            WarehouseHelper.GetSelectedWarehouseName(cmbWarehouse))
        frmProductAuditLookup.ResetLookup(False)
        frmProductAuditLookup.Tag = Me
        frmProductAuditLookup.ShowDialog(Me)
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        LoadItems()
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        Reset()
    End Sub

    Private Sub btnSettle_Click(sender As Object, e As EventArgs) Handles btnSettle.Click
        SettleSelected()
    End Sub

    Private Sub btnExportExcel_Click(sender As Object, e As EventArgs) Handles btnExportExcel.Click
        ExportExcel(dgvItems)
    End Sub

    Private Sub chkPeriod_CheckedChanged(sender As Object, e As EventArgs) Handles chkPeriod.CheckedChanged
        UpdatePeriodState()
    End Sub

    Private Sub Filters_Changed(sender As Object, e As EventArgs) Handles chkOnlyWithBalance.CheckedChanged, chkShowSettled.CheckedChanged, cmbWarehouse.SelectionChangeCommitted
        ' Skips reloads during Reset and before the window handle exists, since these events can
        ' fire while the form is still being set up.
        If _loading OrElse Not Me.IsHandleCreated Then Exit Sub
        LoadItems()
    End Sub

    Private Sub chkSelectAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkSelectAll.CheckedChanged
        If _loading Then Exit Sub
        For Each row As DataGridViewRow In dgvItems.Rows
            ' Only rows whose Tag marks them as ready are ticked or cleared, which matches the
            ' read-only state set in LoadItems.
            If CBool(If(row.Tag, False)) Then row.Cells(colSelect.Index).Value = chkSelectAll.Checked
        Next
    End Sub

    Private Sub txtProductCode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProductCode.KeyDown
        If e.KeyCode <> Keys.Enter Then Exit Sub
        ' Suppressing the key press stops the Enter key from also being handled as a normal
        ' keystroke by the text box.
        e.SuppressKeyPress = True
        LoadItems()
    End Sub

    Private Sub dgvItems_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvItems.CurrentCellDirtyStateChanged
        ' Commits a checkbox click right away. Without this, the cell value would stay unchanged
        ' until focus left the cell, and the new tick would not be read.
        If dgvItems.IsCurrentCellDirty AndAlso dgvItems.CurrentCell IsNot Nothing AndAlso dgvItems.CurrentCell.ColumnIndex = colSelect.Index Then
            dgvItems.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub
End Class

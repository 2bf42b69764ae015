''' <summary>
''' Builds a right-to-left sales report that shows one row per signed salesman key for a date range
''' and an optional warehouse. Each row has sales, returns, net, cost, profit, margin, commission
''' and share of total net. The constructor lays out the filters, grid and totals bars and wires the
''' events. LoadReport checks the filters, gets a commission expression from CommissionSql that fits
''' the database schema, runs one aggregate query and passes the DataTable to FillGrid, which
''' computes the derived columns and totals. LoadReport also stores the filters it used in fields,
''' and ShowInvoices reads those fields, so a drill-down always matches the last loaded report
''' rather than the filter controls as they are now. A positive key points to a Salesman row, a
''' negative key to the Employee whose ID is its absolute value, and zero collects invoices with no
''' salesman.
''' </summary>
Public Class frmSalesmanSalesReport
    Inherits System.Windows.Forms.Form

    Private Const NoSalesmanText As String = "بدون مندوب"

    ''' <summary>
    ''' Stays empty until the first successful load, and the checkbox handlers test it so that
    ''' toggling a box before any search runs no query.
    ''' </summary>
    Private _lastPeriodCaption As String = ""
    ''' <summary>
    ''' These four fields are set together only after a successful load; ShowInvoices reads them in
    ''' place of the live controls.
    ''' </summary>
    Private _lastFrom As DateTime
    Private _lastTo As DateTime
    Private _lastPending As Boolean
    Private _lastWarehouseId As Integer?

    ''' <summary>
    ''' Chooses the display name by the sign of k.SmKey: zero gets a fixed label, negative keys take
    ''' the joined employee's name, and positive keys take the salesman's name. A fallback label
    ''' covers a missing employee or salesman row. The expression depends on the aliases k, emp and
    ''' sm in LoadReport's final SELECT.
    ''' </summary>
    Private Const DelegateNameSql As String = "CASE WHEN k.SmKey = 0 THEN N'بدون مندوب' " &
                                              "WHEN k.SmKey < 0 THEN RTRIM(ISNULL(emp.FullName, N'موظف توصيل')) " &
                                              "ELSE RTRIM(ISNULL(sm.[Name], N'مندوب محذوف')) END"
    ''' <summary>
    ''' Uses the same three-way split on the key sign as the name expression, giving an empty code
    ''' when there is none.
    ''' </summary>
    Private Const DelegateCodeSql As String = "CASE WHEN k.SmKey = 0 THEN N'' " &
                                              "WHEN k.SmKey < 0 THEN RTRIM(ISNULL(emp.EmployeeCode, N'')) " &
                                              "ELSE RTRIM(ISNULL(sm.Salesman_ID, N'')) END"

    Public Sub New()
        Me.Text = "مبيعات المناديب"
        Me.Size = New Size(1250, 700)
        Me.MinimumSize = New Size(900, 500)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Font = New Font("Tahoma", 9.5F)
        Me.KeyPreview = True
        Me.BackColor = Color.White

        Dim title As New Label() With {
            .Text = "مبيعات المناديب",
            .Dock = DockStyle.Top,
            .Height = 44,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Font = New Font("Tahoma", 15, FontStyle.Bold),
            .BackColor = Color.FromArgb(40, 70, 70),
            .ForeColor = Color.White
        }

        Dim filters As New FlowLayoutPanel() With {
            .Dock = DockStyle.Top,
            .AutoSize = True,
            .AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink,
            .Padding = New Padding(8, 6, 8, 4),
            .WrapContents = True,
            .BackColor = Color.FromArgb(245, 247, 250)
        }

        ' Each AddField call adds a caption label followed by its editor, so in the flow panel
        ' each caption sits just before its control.
        AddField(filters, "المخزن", cmbWarehouse)
        AddField(filters, "من", dtpFrom)
        AddField(filters, "إلى", dtpTo)

        For Each chk In New CheckBox() {chkPending, chkHideEmpty}
            chk.Margin = New Padding(10, 8, 6, 4)
            filters.Controls.Add(chk)
        Next
        btnSearch.Margin = New Padding(16, 2, 4, 2)
        filters.Controls.Add(btnSearch)

        Dim hint As New Label() With {
            .Dock = DockStyle.Top,
            .Height = 24,
            .TextAlign = ContentAlignment.MiddleCenter,
            .ForeColor = Color.DimGray,
            .Text = "فواتير التوصيل المنزلي محسوبة على مندوب التوصيل. دبل كليك على المندوب يعرض فواتيره."
        }

        Dim totalsBar As New FlowLayoutPanel() With {
            .Dock = DockStyle.Bottom,
            .Height = 42,
            .Padding = New Padding(8, 6, 8, 0),
            .BackColor = Color.FromArgb(245, 247, 250)
        }

        AddField(totalsBar, "عدد الفواتير", txtCount)
        AddField(totalsBar, "صافي البيع", txtTotalNet)
        AddField(totalsBar, "الربح", txtTotalProfit)
        AddField(totalsBar, "العمولة", txtTotalCommission)

        Dim buttonsBar As New FlowLayoutPanel() With {
            .Dock = DockStyle.Bottom,
            .Height = 46,
            .Padding = New Padding(8, 6, 8, 0)
        }
        buttonsBar.Controls.AddRange(New Control() {btnExcel, btnClose})

        ' WinForms docks controls in reverse order of addition. So title ends up at the very top,
        ' then filters, then hint, and buttonsBar sits below totalsBar at the bottom.
        Me.Controls.Add(grid)
        Me.Controls.Add(totalsBar)
        Me.Controls.Add(buttonsBar)
        Me.Controls.Add(hint)
        Me.Controls.Add(filters)
        Me.Controls.Add(title)

        ' Columns must exist before FillGrid writes cells by column name.
        BuildColumns()

        ' The default range starts at midnight on the first of the current month and ends at the
        ' current time, not at the end of today.
        dtpFrom.Value = New DateTime(Today.Year, Today.Month, 1)
        dtpTo.Value = DateTime.Now
        ' Pressing Enter anywhere on the form that is not handled by a control runs the search.
        Me.AcceptButton = btnSearch

        AddHandler btnSearch.Click, Sub() LoadReport()
        AddHandler btnClose.Click, Sub() Me.Close()
        ' Exporting is skipped when the grid has no rows.
        AddHandler btnExcel.Click, Sub()
                                       If grid.Rows.Count > 0 Then ModFunc.ExportExcel(grid)
                                   End Sub
        ' Changing either checkbox reloads the report only after a first load has set the period
        ' caption.
        AddHandler chkHideEmpty.CheckedChanged, Sub()
                                                    If _lastPeriodCaption <> "" Then LoadReport()
                                                End Sub
        AddHandler chkPending.CheckedChanged, Sub()
                                                  If _lastPeriodCaption <> "" Then LoadReport()
                                              End Sub
        ' A double-click on the header row gives RowIndex -1 and is ignored.
        AddHandler grid.CellDoubleClick, Sub(s, e)
                                             If e.RowIndex >= 0 Then ShowInvoices(grid.Rows(e.RowIndex))
                                         End Sub
        ' Enter in the grid opens the drill-down for the current row. Setting Handled stops the
        ' grid from also moving to the next row.
        AddHandler grid.KeyDown, Sub(s, e)
                                     If e.KeyCode = Keys.Enter AndAlso grid.CurrentRow IsNot Nothing Then
                                         ShowInvoices(grid.CurrentRow)
                                         e.Handled = True
                                     End If
                                 End Sub
        AddHandler Me.Load, AddressOf Form_Load
    End Sub

    Private Shared Sub AddField(panel As FlowLayoutPanel, caption As String, editor As Control)
        Dim lbl As New Label() With {
            .Text = caption,
            .AutoSize = True,
            .Margin = New Padding(10, 8, 2, 4),
            .Font = New Font("Tahoma", 9.5F, FontStyle.Bold)
        }
        editor.Margin = New Padding(2, 4, 6, 4)
        panel.Controls.Add(lbl)
        panel.Controls.Add(editor)
    End Sub

    ''' <summary>
    ''' If loading the warehouse list fails, the form shows an error message but still opens.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs)
        Try
            WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbWarehouse, cs, "")
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BuildColumns()
        grid.EnableHeadersVisualStyles = False
        grid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(70, 130, 180)
        grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9.5F, FontStyle.Bold)
        grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        grid.ColumnHeadersHeight = 36
        grid.RowTemplate.Height = 28

        ' An empty format marks a text column; every other column is numeric.
        AddColumn("colCode", "الكود", 80, "")
        AddColumn("colName", "المندوب", 220, "")
        AddColumn("colInvoices", "عدد الفواتير", 85, "0")
        AddColumn("colSales", "إجمالي البيع", 115, "N2")
        AddColumn("colReturns", "المرتجع", 100, "N2")
        AddColumn("colNet", "صافي البيع", 115, "N2")
        AddColumn("colCost", "التكلفة", 110, "N2")
        AddColumn("colProfit", "الربح", 105, "N2")
        AddColumn("colMargin", "ربحية %", 75, "0.00")
        AddColumn("colCommission", "العمولة", 95, "N2")
        AddColumn("colShare", "% من الصافي", 85, "0.0")

        ' The name column takes the remaining width but never shrinks below 160 pixels.
        grid.Columns("colName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        grid.Columns("colName").MinimumWidth = 160
    End Sub

    ''' <summary>
    ''' Formatted columns get ValueType Decimal, so automatic header sorting compares numbers rather
    ''' than text. This is why FillGrid stores even the invoice count as Decimal.
    ''' </summary>
    Private Sub AddColumn(name As String, header As String, width As Integer, format As String)
        Dim col As New DataGridViewTextBoxColumn() With {
            .Name = name,
            .HeaderText = header,
            .Width = width,
            .SortMode = DataGridViewColumnSortMode.Automatic
        }
        If format <> "" Then
            col.DefaultCellStyle.Format = format
            col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            col.ValueType = GetType(Decimal)
        End If
        grid.Columns.Add(col)
    End Sub

    ''' <summary>
    ''' Checks the live schema for Salesman.FixedCommission and returns a SQL CASE expression for
    ''' commission, based on the aliases k, s, r and sm in LoadReport's query. It opens its own
    ''' connection, so it can throw before the main query runs.
    ''' </summary>
    Private Function CommissionSql() As String
        Dim hasFixed As Boolean
        Using cn As New Data.SqlClient.SqlConnection(cs)
            ' COL_LENGTH gives NULL when the column does not exist, so the scalar is 1 only if
            ' FixedCommission exists.
            Using cmd As New Data.SqlClient.SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.Salesman','FixedCommission') IS NULL THEN 0 ELSE 1 END", cn)
                cn.Open()
                hasFixed = CInt(cmd.ExecuteScalar()) = 1
            End Using
        End Using

        ' Percent commission is charged on net sales. Example: sales 10,000, returns 1,000 and
        ' CommissionPer 2.5 give 9,000 × 2.5 / 100.0 = 225. The 100.0 keeps the division decimal.
        Dim percentExpr = "(ISNULL(s.Amount,0) - ISNULL(r.Amount,0)) * ISNULL(sm.CommissionPer,0) / 100.0"
        ' Without the fixed column, only positive keys (real salesmen) earn commission; employees
        ' and the no-salesman row get 0.
        If Not hasFixed Then
            Return "CASE WHEN k.SmKey > 0 THEN " & percentExpr & " ELSE 0 END"
        End If

        ' A non-null FixedCommission replaces the percentage and is paid per invoice whatever the
        ' amount. Example: 40 invoices × 5 = 200. Keys of zero or below always get 0.
        Return "CASE " &
               "WHEN k.SmKey <= 0 THEN 0 " &
               "WHEN sm.FixedCommission IS NOT NULL THEN ISNULL(s.Invoices,0) * sm.FixedCommission " &
               "ELSE " & percentExpr & " END"
    End Function

    Private Sub LoadReport()
        ' Both pickers include the time of day, so the comparison covers the time as well as the
        ' date.
        If dtpTo.Value < dtpFrom.Value Then
            MessageBox.Show("تاريخ «إلى» قبل تاريخ «من».", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' A null warehouse means all warehouses. When one is chosen and the lock check returns
        ' False, loading stops with nothing changed.
        Dim warehouseId As Integer? = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
        If warehouseId.HasValue AndAlso Not WarehouseLockHelper.EnsureWarehouseUnlocked(Me, warehouseId, Nothing) Then
            Return
        End If

        ' Commission SQL is built first so that a schema-check failure shows its message and stops
        ' before the main query is sent.
        Dim commissionExpr As String
        Try
            commissionExpr = CommissionSql()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        ' The sales CTE groups invoice lines by salesman, with a null salesman counted as 0. It
        ' counts distinct invoices because the line join repeats each header. Cost divides
        ' quantity by UnitQty when that is positive: CostPrice 60, Qty 6 and UnitQty 12 give 30.
        ' Status 1 or null is always included and status 3 only when pending is checked. Returns
        ' are grouped by the salesman of the original invoice, and a return whose invoice has no
        ' match falls under key 0. The hidden-warehouse filter is appended to both CTEs.
        Dim q As String =
            ";WITH sales AS (" & vbLf &
            " SELECT ISNULL(h.SalesmanID,0) AS SmKey," & vbLf &
            "  COUNT(DISTINCT h.Inv_ID) AS Invoices," & vbLf &
            "  SUM(ISNULL(d.TotalAmount,0)) AS Amount," & vbLf &
            "  SUM(ISNULL(d.CostPrice,0) * ISNULL(d.Qty,0) / CASE WHEN ISNULL(d.UnitQty,0) > 0 THEN d.UnitQty ELSE 1 END) AS Cost" & vbLf &
            " FROM dbo.InvoiceInfo h" & vbLf &
            " JOIN dbo.Invoice_Product d ON d.InvoiceID = h.Inv_ID" & vbLf &
            " WHERE h.InvoiceDate >= @d1 AND h.InvoiceDate <= @d2" & vbLf &
            "   AND (ISNULL(h.InvoiceStatus,1) = 1 OR (@pending = 1 AND h.InvoiceStatus = 3))" & vbLf &
            "   AND (@wh IS NULL OR ISNULL(h.StoreID,0) = @wh) " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "h.StoreID", Nothing) & vbLf &
            " GROUP BY ISNULL(h.SalesmanID,0))," & vbLf &
            "rets AS (" & vbLf &
            " SELECT ISNULL(h.SalesmanID,0) AS SmKey," & vbLf &
            "  SUM(ISNULL(r.TotalAmount,0)) AS Amount," & vbLf &
            "  SUM(ISNULL(r.CostPrice,0) * ISNULL(r.ReturnQty,0)) AS Cost" & vbLf &
            " FROM dbo.SalesReturn_Join r" & vbLf &
            " JOIN dbo.SalesReturn sr ON sr.SR_ID = r.SalesReturnID" & vbLf &
            " LEFT JOIN dbo.InvoiceInfo h ON h.Inv_ID = sr.SalesID" & vbLf &
            " WHERE sr.[Date] >= @d1 AND sr.[Date] <= @d2" & vbLf &
            "   AND (@wh IS NULL OR ISNULL(sr.StoreID,0) = @wh) " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "sr.StoreID", Nothing) & vbLf &
            " GROUP BY ISNULL(h.SalesmanID,0))," & vbLf &
            "keys AS (SELECT SmKey FROM sales UNION SELECT SmKey FROM rets)" & vbLf &
            "SELECT k.SmKey, " & DelegateCodeSql & " AS Code, " & DelegateNameSql & " AS DelegateName," & vbLf &
            " ISNULL(s.Invoices,0) AS Invoices, ISNULL(s.Amount,0) AS SalesAmount, ISNULL(s.Cost,0) AS SalesCost," & vbLf &
            " ISNULL(r.Amount,0) AS ReturnAmount, ISNULL(r.Cost,0) AS ReturnCost," & vbLf &
            " CAST(" & commissionExpr & " AS decimal(18,2)) AS Commission" & vbLf &
            "FROM keys k" & vbLf &
            "LEFT JOIN sales s ON s.SmKey = k.SmKey" & vbLf &
            "LEFT JOIN rets r ON r.SmKey = k.SmKey" & vbLf &
            "LEFT JOIN dbo.Salesman sm ON k.SmKey > 0 AND sm.SM_ID = k.SmKey" & vbLf &
            "LEFT JOIN dbo.Employee emp ON k.SmKey < 0 AND emp.EmployeeID = -k.SmKey" & vbLf &
            "WHERE (@hideEmpty = 0 OR k.SmKey <> 0)" & vbLf &
            "ORDER BY ISNULL(s.Amount,0) - ISNULL(r.Amount,0) DESC"

        ' The result has one row per key from the union of sales and return keys. A salesman with
        ' returns but no sales still appears, hideEmpty drops key 0, and rows come ordered by net
        ' amount, highest first.
        Dim dt As New DataTable()
        ' The wait cursor is reset on the error path and after FillGrid.
        Me.Cursor = Cursors.WaitCursor
        Try
            Using cn As New Data.SqlClient.SqlConnection(cs)
                Using cmd As New Data.SqlClient.SqlCommand(q, cn)
                    ' The timeout allows 180 seconds for large date ranges.
                    cmd.CommandTimeout = 180
                    cmd.Parameters.Add("@d1", SqlDbType.DateTime).Value = dtpFrom.Value
                    cmd.Parameters.Add("@d2", SqlDbType.DateTime).Value = dtpTo.Value
                    cmd.Parameters.Add("@pending", SqlDbType.Int).Value = If(chkPending.Checked, 1, 0)
                    cmd.Parameters.Add("@hideEmpty", SqlDbType.Int).Value = If(chkHideEmpty.Checked, 1, 0)
                    ' With no warehouse chosen, DBNull makes the "@wh IS NULL" branch true, so
                    ' every store matches.
                    cmd.Parameters.Add("@wh", SqlDbType.Int).Value = If(warehouseId.HasValue, CType(warehouseId.Value, Object), DBNull.Value)
                    Using da As New Data.SqlClient.SqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        ' The caption and filter snapshot are stored only after the query succeeds, so a failed
        ' load leaves the previous drill-down context in place.
        _lastPeriodCaption = "من " & dtpFrom.Value.ToString("dd/MM/yyyy HH:mm") & " إلى " & dtpTo.Value.ToString("dd/MM/yyyy HH:mm") &
                             If(warehouseId.HasValue, " — " & WarehouseHelper.GetSelectedWarehouseName(cmbWarehouse), "")
        _lastFrom = dtpFrom.Value
        _lastTo = dtpTo.Value
        _lastPending = chkPending.Checked
        _lastWarehouseId = warehouseId

        FillGrid(dt)
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Fills the grid from the query result in two passes. The first pass sums grand net, which
    ''' each row's share needs. The second pass writes the cells and adds up profit, commission and
    ''' invoices for the totals bar.
    ''' </summary>
    Private Sub FillGrid(table As DataTable)
        Dim grandNet As Decimal = 0D
        Dim totalProfit As Decimal = 0D
        Dim totalCommission As Decimal = 0D
        Dim totalInvoices As Integer = 0
        For Each dr As DataRow In table.Rows
            grandNet += CDec(dr("SalesAmount")) - CDec(dr("ReturnAmount"))
        Next

        grid.SuspendLayout()
        ' Old rows are cleared on each load, so the grid always reflects one result set.
        grid.Rows.Clear()

        For Each dr As DataRow In table.Rows
            Dim amount As Decimal = CDec(dr("SalesAmount"))
            Dim returnAmount As Decimal = CDec(dr("ReturnAmount"))
            Dim net As Decimal = amount - returnAmount
            ' Cost is net of returned cost, and profit is net minus that. Example: sales 1,000,
            ' returns 200, sales cost 700 and return cost 150 give net 800, cost 550 and profit
            ' 250.
            Dim cost As Decimal = CDec(dr("SalesCost")) - CDec(dr("ReturnCost"))
            Dim profit As Decimal = net - cost
            Dim invoices As Integer = CInt(dr("Invoices"))
            Dim commission As Decimal = CDec(dr("Commission"))

            Dim idx As Integer = grid.Rows.Add()
            Dim row = grid.Rows(idx)
            ' The Tag keeps the signed key, which ShowInvoices reads back to query this row's
            ' documents.
            row.Tag = CInt(dr("SmKey"))
            row.Cells("colCode").Value = Convert.ToString(dr("Code"))
            row.Cells("colName").Value = Convert.ToString(dr("DelegateName"))
            row.Cells("colInvoices").Value = CDec(invoices)
            row.Cells("colSales").Value = amount
            row.Cells("colReturns").Value = returnAmount
            row.Cells("colNet").Value = net
            row.Cells("colCost").Value = cost
            row.Cells("colProfit").Value = profit
            ' Margin is profit over net. With the numbers above, 250 / 800 × 100 = 31.25. A zero
            ' net shows 0 to avoid dividing by zero.
            row.Cells("colMargin").Value = If(net <> 0D, Math.Round(profit / net * 100D, 2), 0D)
            row.Cells("colCommission").Value = commission
            ' Share is this row's net over the grand net. For example, 800 of 4,000 gives 20.0. A
            ' row with negative net gets a negative share.
            row.Cells("colShare").Value = If(grandNet <> 0D, Math.Round(net / grandNet * 100D, 1), 0D)

            ' The no-salesman row is shown in grey; a negative profit is shown in red.
            If CInt(dr("SmKey")) = 0 Then row.DefaultCellStyle.ForeColor = Color.DimGray
            If profit < 0D Then row.Cells("colProfit").Style.ForeColor = Color.Firebrick

            totalProfit += profit
            totalCommission += commission
            totalInvoices += invoices
        Next

        grid.ResumeLayout()

        ' Totals include every loaded row, including the key-0 row unless Hide empty excluded it
        ' in SQL.
        txtCount.Text = totalInvoices.ToString()
        txtTotalNet.Text = grandNet.ToString("N2")
        txtTotalProfit.Text = totalProfit.ToString("N2")
        txtTotalCommission.Text = totalCommission.ToString("N2")
    End Sub

    ''' <summary>
    ''' Opens a modal list of the sales invoices and returns behind one report row. It uses the same
    ''' filters as the last load, so the item values add up to that row's figures.
    ''' </summary>
    Private Sub ShowInvoices(row As DataGridViewRow)
        ' Rows without a Tag have no key and open nothing.
        If row Is Nothing OrElse row.Tag Is Nothing Then Return

        Dim smKey As Integer = CInt(row.Tag)
        Dim smName As String = Convert.ToString(row.Cells("colName").Value)
        ' Uses the warehouse from the last load, not the combo's current selection.
        Dim warehouseId As Integer? = _lastWarehouseId

        Dim dt As New DataTable()
        Try
            Using cn As New Data.SqlClient.SqlConnection(cs)
                ' The first branch lists invoices with the same status, date and warehouse rules
                ' as the report's sales CTE. The second branch lists returns matched through the
                ' original invoice's salesman, with their amounts negated. Item value sums the
                ' lines and matches the report, while the header total is shown alongside it.
                ' EXISTS drops documents with no lines, just as the report's inner joins do. ORDER
                ' BY 3 sorts by the date column.
                Dim q As String =
                    "SELECT N'بيع' AS [النوع], RTRIM(ISNULL(h.InvoiceNo,'')) AS [رقم الفاتورة], h.InvoiceDate AS [التاريخ]," & vbLf &
                    " RTRIM(ISNULL(c.Name,N'')) AS [العميل]," & vbLf &
                    " CAST(ISNULL((SELECT SUM(ISNULL(d.TotalAmount,0)) FROM dbo.Invoice_Product d WHERE d.InvoiceID = h.Inv_ID),0) AS decimal(18,2)) AS [قيمة الأصناف]," & vbLf &
                    " CAST(ISNULL(h.GrandTotal,0) AS decimal(18,2)) AS [إجمالي الفاتورة]," & vbLf &
                    " CASE WHEN h.InvoiceStatus = 3 THEN N'معلقة' ELSE N'' END AS [ملاحظة]" & vbLf &
                    "FROM dbo.InvoiceInfo h" & vbLf &
                    "LEFT JOIN dbo.Customer c ON c.ID = h.CustomerID" & vbLf &
                    "WHERE ISNULL(h.SalesmanID,0) = @sm AND h.InvoiceDate >= @d1 AND h.InvoiceDate <= @d2" & vbLf &
                    "  AND (ISNULL(h.InvoiceStatus,1) = 1 OR (@pending = 1 AND h.InvoiceStatus = 3))" & vbLf &
                    "  AND (@wh IS NULL OR ISNULL(h.StoreID,0) = @wh) " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "h.StoreID", Nothing) & vbLf &
                    "  AND EXISTS(SELECT 1 FROM dbo.Invoice_Product d WHERE d.InvoiceID = h.Inv_ID)" & vbLf &
                    "UNION ALL" & vbLf &
                    "SELECT N'مرتجع', RTRIM(CAST(ISNULL(sr.SRNo,'') AS nvarchar(50))), sr.[Date], RTRIM(ISNULL(c.Name,N''))," & vbLf &
                    " CAST(-ISNULL((SELECT SUM(ISNULL(r.TotalAmount,0)) FROM dbo.SalesReturn_Join r WHERE r.SalesReturnID = sr.SR_ID),0) AS decimal(18,2))," & vbLf &
                    " CAST(-ISNULL(sr.GrandTotal,0) AS decimal(18,2))," & vbLf &
                    " N'فاتورة ' + RTRIM(ISNULL(h.InvoiceNo,''))" & vbLf &
                    "FROM dbo.SalesReturn sr" & vbLf &
                    "LEFT JOIN dbo.InvoiceInfo h ON h.Inv_ID = sr.SalesID" & vbLf &
                    "LEFT JOIN dbo.Customer c ON c.ID = h.CustomerID" & vbLf &
                    "WHERE ISNULL(h.SalesmanID,0) = @sm AND sr.[Date] >= @d1 AND sr.[Date] <= @d2" & vbLf &
                    "  AND (@wh IS NULL OR ISNULL(sr.StoreID,0) = @wh) " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "sr.StoreID", Nothing) & vbLf &
                    "  AND EXISTS(SELECT 1 FROM dbo.SalesReturn_Join r WHERE r.SalesReturnID = sr.SR_ID)" & vbLf &
                    "ORDER BY 3"
                Using cmd As New Data.SqlClient.SqlCommand(q, cn)
                    cmd.CommandTimeout = 120
                    ' Key 0 matches invoices whose salesman is null, because the query compares
                    ' against ISNULL(h.SalesmanID,0).
                    cmd.Parameters.Add("@sm", SqlDbType.Int).Value = smKey
                    ' The dates are the stored snapshot from the last load, not the current picker
                    ' values.
                    cmd.Parameters.Add("@d1", SqlDbType.DateTime).Value = _lastFrom
                    cmd.Parameters.Add("@d2", SqlDbType.DateTime).Value = _lastTo
                    cmd.Parameters.Add("@pending", SqlDbType.Int).Value = If(_lastPending, 1, 0)
                    cmd.Parameters.Add("@wh", SqlDbType.Int).Value = If(warehouseId.HasValue, CType(warehouseId.Value, Object), DBNull.Value)
                    Using da As New Data.SqlClient.SqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        ' Using disposes the dialog after ShowDialog returns.
        Using dlg As New Form() With {
            .Text = "فواتير المندوب: " & smName,
            .Size = New Size(1000, 540),
            .StartPosition = FormStartPosition.CenterParent,
            .RightToLeft = System.Windows.Forms.RightToLeft.Yes,
            .RightToLeftLayout = True,
            .Font = Me.Font,
            .KeyPreview = True
        }
            ' Columns are generated from the DataTable, so their headers are the column aliases in
            ' the query.
            Dim innerGrid As New DataGridView() With {
                .Dock = DockStyle.Fill,
                .ReadOnly = True,
                .AllowUserToAddRows = False,
                .RowHeadersVisible = False,
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
                .BackgroundColor = Color.White,
                .DataSource = dt
            }

            Dim subTitle As New Label() With {
                .Dock = DockStyle.Top,
                .Height = 30,
                .TextAlign = ContentAlignment.MiddleCenter,
                .Text = smName & " — " & _lastPeriodCaption & " — «قيمة الأصناف» هي اللي محسوبة في التقرير"
            }

            Dim exportBtn As New Button() With {
                .Text = "تصدير Excel",
                .Dock = DockStyle.Bottom,
                .Height = 34
            }
            AddHandler exportBtn.Click, Sub()
                                            If innerGrid.Rows.Count > 0 Then ModFunc.ExportExcel(innerGrid)
                                        End Sub
            ' Because of reverse docking order, subTitle is docked at the top first, then
            ' exportBtn at the bottom, and innerGrid fills what is left.
            dlg.Controls.Add(innerGrid)
            dlg.Controls.Add(exportBtn)
            dlg.Controls.Add(subTitle)

            ' Formats the date column found by its alias and colours return rows red. It finds
            ' returns by matching column 0 against the literal type text used in the query's
            ' second branch.
            AddHandler innerGrid.DataBindingComplete,
                       Sub()
                           If innerGrid.Columns.Contains("التاريخ") Then innerGrid.Columns("التاريخ").DefaultCellStyle.Format = "dd/MM/yyyy HH:mm"
                           For Each r As DataGridViewRow In innerGrid.Rows
                               If Convert.ToString(r.Cells(0).Value) = "مرتجع" Then r.DefaultCellStyle.ForeColor = Color.Firebrick
                           Next
                       End Sub
            ' KeyPreview lets Escape close the dialog even while the grid has focus.
            AddHandler dlg.KeyDown, Sub(s, ev)
                                        If ev.KeyCode = Keys.Escape Then dlg.Close()
                                    End Sub
            ' Shown modally with this form as owner, so the report stays blocked until the dialog
            ' closes.
            dlg.ShowDialog(Me)
        End Using
    End Sub

End Class

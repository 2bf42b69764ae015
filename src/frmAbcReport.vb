' Builds a Windows Forms ABC analysis report. LoadReport checks the filters and runs one SQL query
' for net sales, returns and stock per product, optionally split per warehouse. Classify then
' ranks each warehouse group into A, B and C by cumulative share of the chosen value. FillGrid
' shows the ranked rows with the class filter and any drill-down applied, UpdateSummary totals the
' tiers, and UpdateCharts hands one warehouse group at a time to the nested AbcChartsView. Clicks
' in the charts come back through its Drill event to OnChartDrill, which sets the drill fields
' that PassesDrill and AfterFillGrid read and then refills the grid.
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D

Public Class frmAbcReport

    ' ── Ranking basis ────────────────────────────────────────────────────
    Private Const BasisSales As String = "حسب المبيعات"
    ''' <summary>
    ''' The three basis constants are the cmbBasis items and also the values that Classify and the
    ''' basis handler compare with the selected item, so the text here and the combo text must stay
    ''' identical.
    ''' </summary>
    Private Const BasisProfit As String = "حسب الربح"
    Private Const BasisCost As String = "حسب تكلفة اللي اتباع (المخزون)"
    ''' <summary>
    ''' AllClasses is the first cmbClass item and also the marker that FillGrid and OnChartDrill use
    ''' to mean no class filter.
    ''' </summary>
    Private Const AllClasses As String = "كل الفئات"

    ' ── State ────────────────────────────────────────────────────────────
    Private _rows As New List(Of AbcRow)
    ''' <summary>
    ''' Set after the first successful load. ClearDrill and ClassFilterChanged refill the grid only
    ''' when it is True, so changing filters before any search does nothing.
    ''' </summary>
    Private _loaded As Boolean

    ''' <summary>
    ''' Tier colours shared by the grid's class cells, the summary labels and, through ClassColor,
    ''' every chart.
    ''' </summary>
    Private Shared ReadOnly ColorA As Color = Color.FromArgb(13, 148, 136)
    Private Shared ReadOnly ColorB As Color = Color.FromArgb(101, 163, 13)
    Private Shared ReadOnly ColorC As Color = Color.FromArgb(234, 88, 12)

    ' Per-base-unit cost of a product, used by the stock-cost columns.
    Private Const BaseCostSql As String = "ISNULL(COALESCE(NULLIF(p.CostFinalPrice,0),p.CostPrice) / NULLIF(CASE RTRIM(ISNULL(p.DefaultPurchaseUnit,'Large')) WHEN 'Small' THEN 1.0 WHEN 'Medium' THEN ISNULL(p.SmallUnitQty,1)/NULLIF(ISNULL(p.MediumUnitQty,1),0) ELSE ISNULL(p.SmallUnitQty,1)/NULLIF(ISNULL(p.LargeUnitQty,1),0) END,0),0)"

    ''' <summary>
    ''' Holds (warehouse key, warehouse name) pairs in the same order as the cmbChartWarehouse
    ''' items, so the combo's SelectedIndex indexes straight into this list.
    ''' </summary>
    Private _chartGroups As New List(Of Tuple(Of Integer, String))
    ''' <summary>
    ''' True while UpdateCharts refills cmbChartWarehouse, so the SelectedIndexChanged handler does
    ''' not redraw the charts for each intermediate selection.
    ''' </summary>
    Private _fillingChartCombo As Boolean
    ''' <summary>
    ''' Caption of the ranking value used in chart titles, cards and tooltips. Classify rewrites it
    ''' on every load.
    ''' </summary>
    Private _basisCaption As String = "صافي البيع"
    ''' <summary>
    ''' The A limit of the last load, passed to the charts to mark where the cumulative curve
    ''' crosses it. Because it is copied only in Classify, editing numA changes nothing in the
    ''' charts until the next search.
    ''' </summary>
    Private _limitA As Decimal = 80

    ' ── Interactivity state ──────────────────────────────────────────────
    Private _drillCaption As String = ""
    ''' <summary>
    ''' Holds "", "zeroA" or "unsold". PassesDrill adds the matching row test for the two non-empty
    ''' values.
    ''' </summary>
    Private _drillSpecial As String = ""
    ''' <summary>
    ''' When set, PassesDrill hides rows that belong to other warehouse keys. OnChartDrill sets it
    ''' only when the charts offer more than one warehouse group.
    ''' </summary>
    Private _drillWarehouse As Integer?
    ''' <summary>
    ''' Switches FillGrid from warehouse-then-rank order to descending stock cost.
    ''' </summary>
    Private _sortByStock As Boolean
    ''' <summary>
    ''' Product to select after the next FillGrid. AfterFillGrid resets it to 0 after trying once,
    ''' whether or not a row matched.
    ''' </summary>
    Private _selectProduct As Integer
    ''' <summary>
    ''' Guards ClassFilterChanged while OnChartDrill sets cmbClass itself, so the drill state it has
    ''' just built is not cleared.
    ''' </summary>
    Private _drilling As Boolean
    ''' <summary>
    ''' Length of the report range in days, at least 1. It is the divisor for the daily sales rate
    ''' in the coverage column.
    ''' </summary>
    Private _rangeDays As Decimal = 1

    ''' <summary>
    ''' Builds the whole layout in code and wires the handlers. No data is read until Load fills the
    ''' warehouse combo and the user runs a search.
    ''' </summary>
    Public Sub New()
        Text = "تحليل ABC"
        Size = New Size(1350, 860)
        MinimumSize = New Size(950, 520)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 9.5)
        KeyPreview = True
        BackColor = Color.White

        Dim lblTitle As New Label With {
            .Text = "تحليل ABC — اعرف الأصناف اللي شايلة الصيدلية",
            .Dock = DockStyle.Top, .Height = 44, .TextAlign = ContentAlignment.MiddleCenter,
            .Font = New Font("Tahoma", 15, FontStyle.Bold), .BackColor = Color.FromArgb(40, 70, 70), .ForeColor = Color.White
        }

        cmbBasis.Items.AddRange({BasisSales, BasisProfit, BasisCost})
        ' Index 0 makes BasisSales the starting basis. This runs before the SelectedIndexChanged
        ' handler is attached further down, so chkUnsold is not changed here.
        cmbBasis.SelectedIndex = 0
        cmbClass.Items.AddRange({AllClasses, "A", "B", "C"})
        cmbClass.SelectedIndex = 0

        Dim filterBar As New FlowLayoutPanel With {
            .Dock = DockStyle.Top, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
            .Padding = New Padding(8, 6, 8, 4), .WrapContents = True, .BackColor = Color.FromArgb(245, 247, 250)
        }
        ' Each AddField call puts a bold caption label before its editor, so the bar reads as
        ' caption/editor pairs that wrap onto new lines in a narrow window.
        AddField(filterBar, "المخزن", cmbWarehouse)
        AddField(filterBar, "من", dtpFrom)
        AddField(filterBar, "إلى", dtpTo)
        AddField(filterBar, "الترتيب", cmbBasis)
        AddField(filterBar, "حد A %", numA)
        AddField(filterBar, "حد B %", numB)
        ' The three option check boxes sit between the limits and the class filter, with a wider
        ' leading margin than the editors get.
        For Each chk As CheckBox In {chkSplit, chkUnsold, chkPending}
            chk.Margin = New Padding(10, 8, 6, 4)
            filterBar.Controls.Add(chk)
        Next
        AddField(filterBar, "عرض", cmbClass)
        btnSearch.Margin = New Padding(16, 2, 4, 2)
        filterBar.Controls.Add(btnSearch)

        Dim lblHint As New Label With {
            .Dock = DockStyle.Top, .Height = 24, .TextAlign = ContentAlignment.MiddleCenter, .ForeColor = Color.DimGray,
            .Text = "A = أول 80% من الإجمالي (لازم متخلصش أبدا) — B = الـ 15% اللي بعدها — C = الباقي وأي صنف اتباع بخسارة أو متباعش (راجعه)."
        }

        Dim summaryBar As New FlowLayoutPanel With {
            .Dock = DockStyle.Bottom, .Height = 40, .Padding = New Padding(8, 2, 8, 0),
            .BackColor = Color.FromArgb(245, 247, 250)
        }
        ' The summary labels use the tier colours so each line matches the coloured class cells in
        ' the grid.
        lblA.ForeColor = ColorA
        lblB.ForeColor = ColorB
        lblC.ForeColor = ColorC
        summaryBar.Controls.AddRange({lblA, lblB, lblC, lblStock})

        Dim buttonBar As New FlowLayoutPanel With {
            .Dock = DockStyle.Bottom, .Height = 46, .Padding = New Padding(8, 6, 8, 0)
        }
        buttonBar.Controls.AddRange({btnExcel, btnClose})

        ' BuildTabs fills tabs with the grid page and the chart page before tabs is placed on the
        ' form.
        BuildTabs()

        ' Docked controls are laid out from the last added to the first. lblTitle therefore takes
        ' the top edge, with filterBar and lblHint beneath it, and buttonBar takes the bottom edge
        ' under summaryBar. tabs, added first, is laid out last in the space that is left.
        Controls.Add(tabs)
        Controls.Add(summaryBar)
        Controls.Add(buttonBar)
        Controls.Add(lblHint)
        Controls.Add(filterBar)
        Controls.Add(lblTitle)

        ' Columns are created after the grid sits in its tab page. Each column gets its format and
        ' value type from AddColumn.
        BuildColumns()

        ' The default range is the last 90 days. dtpFrom starts at midnight while dtpTo keeps the
        ' current time, so invoices dated today fall inside the range.
        dtpFrom.Value = Today.AddDays(-90)
        dtpTo.Value = DateTime.Now

        AcceptButton = btnSearch
        ' Pressing Enter clicks btnSearch through AcceptButton, and both paths run LoadReport.
        AddHandler btnSearch.Click, Sub() LoadReport()
        AddHandler btnClose.Click, Sub() Close()
        ' Export is skipped when the grid has no rows. It exports only the rows FillGrid placed in
        ' the grid, so the class filter and any drill-down apply to the export.
        AddHandler btnExcel.Click, Sub()
                                       If grid.Rows.Count > 0 Then ExportExcel(grid)
                                   End Sub
        AddHandler cmbClass.SelectedIndexChanged, AddressOf ClassFilterChanged
        ' The tier summary bar is shown only while the grid tab is selected.
        AddHandler tabs.SelectedIndexChanged, Sub() summaryBar.Visible = (tabs.SelectedIndex = 0)
        ' Choosing the stock-cost basis checks chkUnsold, and any other basis clears it. This
        ' overrides a manual choice every time the basis changes.
        AddHandler cmbBasis.SelectedIndexChanged, Sub() chkUnsold.Checked = (Convert.ToString(cmbBasis.SelectedItem) = BasisCost)
        ' Splitting by warehouse is offered only when no single warehouse is chosen. LoadReport
        ' also ignores chkSplit in that case.
        AddHandler cmbWarehouse.SelectedIndexChanged, Sub() chkSplit.Enabled = Not WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse).HasValue
        ' KeyPreview lets the form see Escape before the focused control does, so Escape closes
        ' the form from any field.
        AddHandler KeyDown, Sub(s, e) If e.KeyCode = Keys.Escape Then Close()
        AddHandler Load, AddressOf Form_Load
    End Sub

    ''' <summary>
    ''' Adds a bold caption label and then the editor to a flow panel. The top margins line the
    ''' label text up with the editor.
    ''' </summary>
    Private Shared Sub AddField(ByVal panel As FlowLayoutPanel, ByVal caption As String, ByVal editor As Control)
        Dim lbl As New Label With {.Text = caption, .AutoSize = True, .Margin = New Padding(10, 8, 2, 4), .Font = New Font("Tahoma", 9.5, FontStyle.Bold)}
        editor.Margin = New Padding(2, 4, 6, 4)
        panel.Controls.Add(lbl)
        panel.Controls.Add(editor)
    End Sub

    ''' <summary>
    ''' Fills the warehouse combo when the form loads. A failure is shown in a message box and the
    ''' form stays open with whatever the combo holds.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs)
        Try
            WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbWarehouse, cs, "")
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The custom header colours take effect only because EnableHeadersVisualStyles is turned off
    ''' first. Otherwise the system theme draws the headers.
    ''' </summary>
    Private Sub BuildColumns()
        grid.EnableHeadersVisualStyles = False
        grid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(70, 130, 180)
        grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9.5, FontStyle.Bold)
        grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        grid.ColumnHeadersHeight = 36
        grid.RowTemplate.Height = 28

        ' Columns with an empty format stay plain text. Every other column becomes a Decimal
        ' column, so FillGrid must store Decimal values there for numeric sorting to work.
        AddColumn("colClass", "الفئة", 50, "")
        AddColumn("colRank", "م", 55, "0")
        AddColumn("colWarehouse", "المخزن", 120, "")
        AddColumn("colCode", "الكود", 85, "")
        AddColumn("colName", "الصنف", 240, "")
        AddColumn("colUnit", "الوحدة", 65, "")
        AddColumn("colQty", "كمية البيع", 80, "0.##")
        AddColumn("colNet", "صافي البيع", 105, "N2")
        AddColumn("colCost", "تكلفة اللي اتباع", 105, "N2")
        AddColumn("colProfit", "الربح", 100, "N2")
        AddColumn("colMargin", "ربحية %", 70, "0.00")
        AddColumn("colShare", "النصيب %", 75, "0.00")
        AddColumn("colCumulative", "التراكمي %", 80, "0.00")
        AddColumn("colStock", "رصيد المخزون", 90, "0.##")
        AddColumn("colStockCost", "تكلفة المخزون", 105, "N2")
        AddColumn("colDays", "أيام التغطية", 85, "0")

        grid.Columns("colClass").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        grid.Columns("colClass").DefaultCellStyle.Font = New Font("Tahoma", 10.5, FontStyle.Bold)
        ' The name column takes any spare width, with a minimum so it stays readable in a narrow
        ' window.
        grid.Columns("colName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        grid.Columns("colName").MinimumWidth = 160
    End Sub

    ''' <summary>
    ''' A non-empty format centres the column and marks it as Decimal, so automatic sorting compares
    ''' numbers rather than text. This is why FillGrid stores Rank with CDec.
    ''' </summary>
    Private Sub AddColumn(ByVal name As String, ByVal header As String, ByVal width As Integer, ByVal format As String)
        Dim column As New DataGridViewTextBoxColumn With {
            .Name = name, .HeaderText = header, .Width = width,
            .SortMode = DataGridViewColumnSortMode.Automatic
        }
        If format <> "" Then
            column.DefaultCellStyle.Format = format
            column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            column.ValueType = GetType(Decimal)
        End If
        grid.Columns.Add(column)
    End Sub

    ''' <summary>
    ''' Checks the filters, reads the rows, classifies them and then refreshes the grid, summary and
    ''' charts. A failure before classification leaves the previous report and drill state as they
    ''' were.
    ''' </summary>
    Private Sub LoadReport()
        ' Full date-times are compared here, so the two pickers can be on the same day as long as
        ' dtpTo is not earlier than dtpFrom.
        If dtpTo.Value < dtpFrom.Value Then
            MessageBox.Show("تاريخ «إلى» قبل تاريخ «من».", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Equal limits are rejected too, because B must lie strictly above A for the B band to
        ' exist.
        If numB.Value <= numA.Value Then
            MessageBox.Show("حد B لازم يكون أكبر من حد A.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            numB.Focus()
            Return
        End If

        ' An empty value means all warehouses.
        Dim warehouseId As Integer? = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
        ' A chosen warehouse has to pass the lock check. When EnsureWarehouseUnlocked returns
        ' False, the report is not run.
        If warehouseId.HasValue AndAlso Not WarehouseLockHelper.EnsureWarehouseUnlocked(Me, warehouseId, Nothing) Then Return
        ' Splitting only makes sense when all warehouses are shown. With one warehouse chosen,
        ' every row already belongs to it.
        Dim split As Boolean = Not warehouseId.HasValue AndAlso chkSplit.Checked

        ' The sales and rets CTEs total quantity, amount and cost per product for the date range,
        ' keyed by store when @split is 1 and by 0 otherwise. stock sums signed movements with no
        ' date filter, so it gives the current balance. keys unions products that had sales or
        ' returns, plus products with positive stock when @unsold is 1. Each key is joined to its
        ' own sales, returns and stock, and returns are subtracted to give the net columns. OPTION
        ' (RECOMPILE) builds a plan for the actual parameter values of each run.
        Dim sql As String =
";WITH sales AS (
 SELECT d.ProductID, CASE WHEN @split = 1 THEN ISNULL(h.StoreID,0) ELSE 0 END AS Wh,
  SUM(ISNULL(d.Qty,0)) AS BaseQty,
  SUM(ISNULL(d.TotalAmount,0)) AS Amount,
  SUM(ISNULL(d.CostPrice,0) * ISNULL(d.Qty,0) / CASE WHEN ISNULL(d.UnitQty,0) > 0 THEN d.UnitQty ELSE 1 END) AS Cost
 FROM dbo.Invoice_Product d
 JOIN dbo.InvoiceInfo h ON h.Inv_ID = d.InvoiceID
 WHERE h.InvoiceDate >= @d1 AND h.InvoiceDate <= @d2
   AND (ISNULL(h.InvoiceStatus,1) = 1 OR (@pending = 1 AND h.InvoiceStatus = 3))
   AND (@wh IS NULL OR ISNULL(h.StoreID,0) = @wh) " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "h.StoreID", Nothing) & "
 GROUP BY d.ProductID, CASE WHEN @split = 1 THEN ISNULL(h.StoreID,0) ELSE 0 END),
rets AS (
 SELECT r.ProductID, CASE WHEN @split = 1 THEN ISNULL(sr.StoreID,0) ELSE 0 END AS Wh,
  SUM(ISNULL(r.BaseReturnQty, ISNULL(r.ReturnQty,0) * CASE WHEN ISNULL(r.UnitQty,0) > 0 THEN r.UnitQty ELSE 1 END)) AS BaseQty,
  SUM(ISNULL(r.TotalAmount,0)) AS Amount,
  SUM(ISNULL(r.CostPrice,0) * ISNULL(r.ReturnQty,0)) AS Cost
 FROM dbo.SalesReturn_Join r
 JOIN dbo.SalesReturn sr ON sr.SR_ID = r.SalesReturnID
 WHERE sr.[Date] >= @d1 AND sr.[Date] <= @d2
   AND (@wh IS NULL OR ISNULL(sr.StoreID,0) = @wh) " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "sr.StoreID", Nothing) & "
 GROUP BY r.ProductID, CASE WHEN @split = 1 THEN ISNULL(sr.StoreID,0) ELSE 0 END),
stock AS (
 SELECT m.ProductID, CASE WHEN @split = 1 THEN ISNULL(m.WarehouseID,0) ELSE 0 END AS Wh, SUM(ISNULL(m.SignedQty,0)) AS Qty
 FROM dbo.StockMovement m
 WHERE (@wh IS NULL OR m.WarehouseID = @wh) " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "m.WarehouseID", Nothing) & "
 GROUP BY m.ProductID, CASE WHEN @split = 1 THEN ISNULL(m.WarehouseID,0) ELSE 0 END),
keys AS (
 SELECT ProductID, Wh FROM sales UNION SELECT ProductID, Wh FROM rets
 UNION SELECT ProductID, Wh FROM stock WHERE @unsold = 1 AND Qty > 0)
SELECT p.PID, k.Wh, RTRIM(ISNULL(w.WarehouseName,N'')) AS WarehouseName,
 RTRIM(ISNULL(p.ProductCode,'')) AS ProductCode, RTRIM(ISNULL(p.ProductName,'')) AS ProductName,
 ISNULL(p.LargeUnitName,N'') AS LargeUnitName,
 ISNULL(p.LargeUnitQty,1) AS LargeUnitQty, ISNULL(p.MediumUnitQty,1) AS MediumUnitQty, ISNULL(p.SmallUnitQty,1) AS SmallUnitQty,
 ISNULL(s.BaseQty,0) - ISNULL(r.BaseQty,0) AS NetBase,
 ISNULL(s.Amount,0) - ISNULL(r.Amount,0) AS NetAmount,
 ISNULL(s.Cost,0) - ISNULL(r.Cost,0) AS NetCost,
 ISNULL(st.Qty,0) AS StockBase,
 CAST(" & BaseCostSql & " AS decimal(18,6)) AS BaseCost
FROM keys k
JOIN dbo.Product p ON p.PID = k.ProductID
LEFT JOIN sales s ON s.ProductID = k.ProductID AND s.Wh = k.Wh
LEFT JOIN rets r ON r.ProductID = k.ProductID AND r.Wh = k.Wh
LEFT JOIN stock st ON st.ProductID = k.ProductID AND st.Wh = k.Wh
LEFT JOIN dbo.Warehouses w ON @split = 1 AND w.WarehouseID = k.Wh
OPTION (RECOMPILE)"

        ' Rows go into a new list and replace _rows only after the whole read succeeds, so a
        ' failed query leaves the previous report in place.
        Dim fetched As New List(Of AbcRow)
        Cursor = Cursors.WaitCursor
        Try
            Using conn As New SqlConnection(cs), cmd As New SqlCommand(sql, conn)
                ' The timeout is raised to 240 seconds for the full aggregation, which has no
                ' paging.
                cmd.CommandTimeout = 240
                cmd.Parameters.Add("@d1", SqlDbType.DateTime).Value = dtpFrom.Value
                cmd.Parameters.Add("@d2", SqlDbType.DateTime).Value = dtpTo.Value
                ' By default, invoices with status 1 or no status are counted. @pending also
                ' brings in invoices with status 3.
                cmd.Parameters.Add("@pending", SqlDbType.Int).Value = If(chkPending.Checked, 1, 0)
                cmd.Parameters.Add("@split", SqlDbType.Int).Value = If(split, 1, 0)
                cmd.Parameters.Add("@unsold", SqlDbType.Int).Value = If(chkUnsold.Checked, 1, 0)
                ' DBNull makes every "@wh IS NULL" branch true, so no warehouse filter applies.
                cmd.Parameters.Add("@wh", SqlDbType.Int).Value = If(warehouseId.HasValue, CType(warehouseId.Value, Object), DBNull.Value)
                conn.Open()
                Using rd As SqlDataReader = cmd.ExecuteReader()
                    While rd.Read()
                        ' Unit sizes come from the product row. The query has already turned null
                        ' sizes into 1.
                        Dim unit As New ProductUnitHelper.ProductUnitInfo With {
                            .LargeUnitQty = CDec(rd("LargeUnitQty")),
                            .MediumUnitQty = CDec(rd("MediumUnitQty")),
                            .SmallUnitQty = CDec(rd("SmallUnitQty"))
                        }
                        ' The factor turns base quantities into the display unit named by
                        ' LargeUnitName. If ProductUnitHelper throws or returns zero or less, 1 is
                        ' used instead, so FillGrid's divisions by Factor never divide by zero.
                        Dim factor As Decimal = 1
                        Try
                            factor = ProductUnitHelper.GetFactorToSmall(unit, 1)
                        Catch
                        End Try
                        If factor <= 0 Then factor = 1
                        Dim stockBase As Decimal = CDec(rd("StockBase"))
                        ' StockCost is stock times BaseCost, the per-base-unit cost from
                        ' BaseCostSql, rounded to 2 places and counted only for positive stock.
                        ' Example: cost 50, default purchase unit Large, SmallUnitQty 10,
                        ' LargeUnitQty 1 gives BaseCost 50 / (10 / 1) = 5, so 24 base units cost
                        ' 120.00. WarehouseName is kept only when splitting, which keeps the
                        ' warehouse column hidden otherwise.
                        fetched.Add(New AbcRow With {
                            .ProductId = CInt(rd("PID")),
                            .WarehouseKey = CInt(rd("Wh")),
                            .WarehouseName = If(split, Convert.ToString(rd("WarehouseName")), ""),
                            .Code = Convert.ToString(rd("ProductCode")),
                            .Name = Convert.ToString(rd("ProductName")),
                            .UnitName = Convert.ToString(rd("LargeUnitName")),
                            .Factor = factor,
                            .NetBase = CDec(rd("NetBase")),
                            .NetAmount = CDec(rd("NetAmount")),
                            .NetCost = CDec(rd("NetCost")),
                            .StockBase = stockBase,
                            .StockCost = If(stockBase > 0, Math.Round(stockBase * CDec(rd("BaseCost")), 2), 0D)
                        })
                    End While
                End Using
            End Using
        Catch ex As Exception
            ' The cursor is reset here because the Return skips the reset at the end of the
            ' method.
            Cursor = Cursors.Default
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        ' Classify fills Value, Rank and class on the new rows before they replace _rows, so the
        ' grid and charts never see unclassified rows.
        Classify(fetched)
        _rows = fetched
        _loaded = True
        ' A 90-day span gives 90. A span shorter than one day gives 1, so the daily rate is never
        ' divided by less than one day.
        _rangeDays = CDec(Math.Max(1, (dtpTo.Value - dtpFrom.Value).TotalDays))
        ' Drill state referred to the old rows, so it is cleared without a refill. FillGrid runs
        ' on the next line anyway.
        ClearDrill(False)
        FillGrid()
        UpdateCharts()
        Cursor = Cursors.Default
    End Sub

    ' Ranking basis → value; then rank and split each warehouse group into A/B/C.
    Private Sub Classify(ByVal rows As List(Of AbcRow))
        ' The basis and limits are read at classification time, so changing them affects the grid
        ' only after the next search.
        Dim basis As String = Convert.ToString(cmbBasis.SelectedItem)
        Dim limitA As Decimal = numA.Value
        Dim limitB As Decimal = numB.Value
        _limitA = limitA
        ' The caption follows the chosen basis and is what the charts print next to values and
        ' percentages.
        _basisCaption = If(basis = BasisProfit, "الربح", If(basis = BasisCost, "تكلفة اللي اتباع", "صافي البيع"))
        ' Under the profit basis, Value is net amount minus net cost. Under the cost basis it is
        ' net cost, and otherwise it is net amount. Value can be zero or negative, for example
        ' when returns exceed sales, an item sells at a loss, or a row exists only because of
        ' stock.
        For Each row As AbcRow In rows
            If basis = BasisProfit Then
                row.Value = row.NetAmount - row.NetCost
            ElseIf basis = BasisCost Then
                row.Value = row.NetCost
            Else
                row.Value = row.NetAmount
            End If
        Next

        ' Each warehouse key is ranked on its own. Without a split every row has key 0 and forms
        ' one group. Ties in value are ordered by name, so the ranking stays the same between
        ' runs.
        For Each group In rows.GroupBy(Function(x) x.WarehouseKey)
            Dim ordered As List(Of AbcRow) = group.OrderByDescending(Function(x) x.Value).ThenBy(Function(x) x.Name).ToList()
            ' Only positive values make up the total, so negative rows cannot push shares or the
            ' cumulative above 100.
            Dim positiveSum As Decimal = ordered.Where(Function(x) x.Value > 0).Sum(Function(x) x.Value)
            Dim running As Decimal = 0
            Dim rank As Integer = 0
            For Each row In ordered
                rank += 1
                row.Rank = rank
                ' The class depends on the cumulative percent before this row is added. Example
                ' with values 50, 30, 15, 5 and limits 80/95: the before-percents are 0, 50, 80
                ' and 95, so the classes are A, A, B, C. The first item that reaches the limit
                ' still gets A.
                Dim before As Decimal = If(positiveSum > 0, running / positiveSum * 100, 100)
                If row.Value > 0 Then running += row.Value
                ' A negative value gives a negative share. Such rows do not add to running, so the
                ' cumulative percent stays flat for them.
                row.Share = If(positiveSum > 0, row.Value / positiveSum * 100, 0)
                ' The cumulative is capped at 100 to absorb decimal rounding on the last positive
                ' row.
                row.Cumulative = If(positiveSum > 0, Math.Min(100, running / positiveSum * 100), 0)
                ' Rows worth zero or less go to C whatever their position.
                If row.Value <= 0 Then
                    row.AbcClass = "C"
                ElseIf before < limitA Then
                    row.AbcClass = "A"
                ElseIf before < limitB Then
                    row.AbcClass = "B"
                Else
                    row.AbcClass = "C"
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from _rows with the class filter, any drill-down and the chosen order,
    ''' then updates the summary and drill label.
    ''' </summary>
    Private Sub FillGrid()
        Dim classFilter As String = Convert.ToString(cmbClass.SelectedItem)
        Dim rangeDays As Decimal = _rangeDays

        ' Warehouse names are filled only when the report is split, so the column appears only
        ' then.
        Dim anyWarehouseNames As Boolean = _rows.Any(Function(x) x.WarehouseName <> "")
        grid.Columns("colWarehouse").Visible = anyWarehouseNames

        ' The class filter and the drill conditions must both pass. The query is deferred and runs
        ' inside the OrderBy below.
        Dim filtered = _rows.Where(Function(x) (classFilter = AllClasses OrElse x.AbcClass = classFilter) AndAlso PassesDrill(x))
        Dim ordered As List(Of AbcRow)
        If Not _sortByStock Then
            ' The normal order keeps each warehouse group together in rank order. With no split
            ' all names are empty, so this is plain rank order.
            ordered = filtered.OrderBy(Function(x) x.WarehouseName).ThenBy(Function(x) x.Rank).ToList()
        Else
            ' The stock drills sort by stock cost, highest first, with rank breaking ties.
            ordered = filtered.OrderByDescending(Function(x) x.StockCost).ThenBy(Function(x) x.Rank).ToList()
        End If

        ' Layout is suspended while rows are added, so the grid lays out once after the loop.
        grid.SuspendLayout()
        grid.Rows.Clear()
        For Each row In ordered
            Dim idx As Integer = grid.Rows.Add()
            Dim r As DataGridViewRow = grid.Rows(idx)
            Dim profit As Decimal = row.NetAmount - row.NetCost
            ' The Tag keeps the AbcRow so AfterFillGrid can find a product's grid row after the
            ' user sorts by a column.
            r.Tag = row
            r.Cells("colClass").Value = row.AbcClass
            r.Cells("colRank").Value = CDec(row.Rank)
            r.Cells("colWarehouse").Value = row.WarehouseName
            r.Cells("colCode").Value = row.Code
            r.Cells("colName").Value = row.Name
            r.Cells("colUnit").Value = row.UnitName
            ' Quantity is shown in the display unit. Example: 120 base units with factor 10 shows
            ' 12.
            r.Cells("colQty").Value = Math.Round(row.NetBase / row.Factor, 2)
            r.Cells("colNet").Value = row.NetAmount
            r.Cells("colCost").Value = row.NetCost
            r.Cells("colProfit").Value = profit
            ' Margin is profit as a percent of net sales, 0 when net sales are zero. Example: net
            ' 200 and cost 150 give 25.00.
            r.Cells("colMargin").Value = If(row.NetAmount <> 0, Math.Round(profit / row.NetAmount * 100, 2), 0D)
            r.Cells("colShare").Value = Math.Round(row.Share, 2)
            r.Cells("colCumulative").Value = Math.Round(row.Cumulative, 2)
            r.Cells("colStock").Value = Math.Round(row.StockBase / row.Factor, 2)
            r.Cells("colStockCost").Value = row.StockCost
            ' Coverage is stock divided by the daily sales rate. Example: stock 30, 90 sold over
            ' 90 days gives 1 per day, so 30 days. Rows with stock but no net sales leave the cell
            ' empty, and rows with no stock show 0.
            If row.NetBase > 0 AndAlso row.StockBase > 0 Then
                r.Cells("colDays").Value = Math.Round(row.StockBase / (row.NetBase / rangeDays), 0)
            ElseIf row.StockBase <= 0 Then
                r.Cells("colDays").Value = 0D
            End If
            Dim tierColor As Color = If(row.AbcClass = "A", ColorA, If(row.AbcClass = "B", ColorB, ColorC))
            r.Cells("colClass").Style.BackColor = tierColor
            r.Cells("colClass").Style.ForeColor = Color.White
            If profit < 0 Then r.Cells("colProfit").Style.ForeColor = Color.Firebrick
            ' A-class rows with no stock get a red stock cell. This is the same condition as the
            ' zeroA drill and chart pill.
            If row.AbcClass = "A" AndAlso row.StockBase <= 0 Then
                r.Cells("colStock").Style.BackColor = Color.FromArgb(254, 226, 226)
                r.Cells("colStock").Style.ForeColor = Color.Firebrick
            End If
            ' Rows with stock but no net sales are greyed. This is the same condition as the
            ' unsold drill and chart pill.
            If row.NetBase <= 0 AndAlso row.StockBase > 0 Then
                r.DefaultCellStyle.ForeColor = Color.DimGray
            End If
        Next
        grid.ResumeLayout()
        UpdateSummary()
        AfterFillGrid(ordered.Count)
    End Sub

    ''' <summary>
    ''' Totals come from all of _rows, not from the filtered grid, so the class filter and drills do
    ''' not change these labels. When the report is split, each tier sums rows from every warehouse,
    ''' although each row's class came from its own warehouse group.
    ''' </summary>
    Private Sub UpdateSummary()
        Dim positiveSum As Decimal = _rows.Where(Function(x) x.Value > 0).Sum(Function(x) x.Value)
        For Each tier In {Tuple.Create("A", lblA), Tuple.Create("B", lblB), Tuple.Create("C", lblC)}
            Dim items = _rows.Where(Function(x) x.AbcClass = tier.Item1).ToList()
            Dim tierValue As Decimal = items.Where(Function(x) x.Value > 0).Sum(Function(x) x.Value)
            ' Each tier's positive value as a share of all positive value. Example: a tier worth
            ' 800 out of 1000 shows 80.0%.
            Dim pct As Decimal = If(positiveSum > 0, tierValue / positiveSum * 100, 0)
            tier.Item2.Text = "الفئة " & tier.Item1 & ": " & items.Count.ToString("N0") & " صنف — " & tierValue.ToString("N2") & " (" & pct.ToString("0.0") & "%)"
        Next
        ' Stock cost held in C items shows how much inventory sits in the low tier.
        Dim classC = _rows.Where(Function(x) x.AbcClass = "C")
        Dim stockInC As Decimal = classC.Sum(Function(x) x.StockCost)
        lblStock.Text = "تكلفة المخزون: " & _rows.Sum(Function(x) x.StockCost).ToString("N2") & " — منها في C: " & stockInC.ToString("N2")
    End Sub

#Region "Charts"

    ''' <summary>
    ''' Puts the grid and drill label on the first page and the chart host with its warehouse picker
    ''' on the second. It also wires drill, resize and replay handlers.
    ''' </summary>
    Private Sub BuildTabs()
        Dim gridTab As New TabPage("  الجدول  ")
        gridTab.Controls.Add(grid)
        gridTab.Controls.Add(lblDrill)
        ' Clicking the drill label clears every drill setting and refills the grid.
        AddHandler lblDrill.Click, Sub() ClearDrill(True)
        AddHandler charts.Drill, AddressOf OnChartDrill

        Dim chartTab As New TabPage("  الرسوم البيانية  ") With {.BackColor = Color.FromArgb(244, 247, 251)}
        chartsHost.Controls.Add(charts)
        AddField(chartStrip, "المخزن", cmbChartWarehouse)
        chartTab.Controls.Add(chartsHost)
        chartTab.Controls.Add(chartStrip)

        tabs.TabPages.Add(gridTab)
        tabs.TabPages.Add(chartTab)

        ' charts is kept at least 980×540 and otherwise follows chartsHost's client area.
        AddHandler chartsHost.Resize, Sub() charts.Size = New Size(Math.Max(chartsHost.ClientSize.Width, 980),
                                                                     Math.Max(chartsHost.ClientSize.Height, 540))
        ' Entering the chart page restarts the animation, so the charts animate each time they are
        ' shown.
        AddHandler tabs.SelectedIndexChanged, Sub() If tabs.SelectedIndex = 1 Then charts.Replay()
        AddHandler cmbChartWarehouse.SelectedIndexChanged, Sub() ShowChartGroup()
    End Sub

    ''' <summary>
    ''' Builds the list of warehouse groups for the chart picker, largest positive value first, then
    ''' shows the first group.
    ''' </summary>
    Private Sub UpdateCharts()
        _chartGroups = _rows.GroupBy(Function(x) x.WarehouseKey) _
            .Select(Function(g) Tuple.Create(g.Key, g.First().WarehouseName, g.Where(Function(x) x.Value > 0).Sum(Function(x) x.Value))) _
            .OrderByDescending(Function(t) t.Item3) _
            .Select(Function(t) Tuple.Create(t.Item1, t.Item2)) _
            .ToList()
        _fillingChartCombo = True
        cmbChartWarehouse.Items.Clear()
        For Each g In _chartGroups
            ' A group with no name is listed by its numeric key, which is the case for key 0 when
            ' the report is not split.
            cmbChartWarehouse.Items.Add(If(g.Item2 = "", "مخزن " & g.Item1.ToString(), g.Item2))
        Next
        ' Selecting index 0 raises SelectedIndexChanged. The flag makes that handler return early,
        ' and ShowChartGroup runs once below.
        If cmbChartWarehouse.Items.Count > 0 Then cmbChartWarehouse.SelectedIndex = 0
        _fillingChartCombo = False
        ' The picker is shown only when there is more than one group to choose from.
        chartStrip.Visible = _chartGroups.Count > 1
        ShowChartGroup()
    End Sub

    ' The charts show one warehouse group at a time.
    Private Sub ShowChartGroup()
        ' Skips redraws while UpdateCharts is still refilling the combo.
        If _fillingChartCombo Then Return
        ' With no valid selection the key falls back to 0, which is the key every row has when the
        ' report is not split.
        Dim key As Integer = 0
        Dim caption As String = ""
        If cmbChartWarehouse.SelectedIndex >= 0 AndAlso cmbChartWarehouse.SelectedIndex < _chartGroups.Count Then
            key = _chartGroups(cmbChartWarehouse.SelectedIndex).Item1
            caption = _chartGroups(cmbChartWarehouse.SelectedIndex).Item2
        End If
        ' The charts get only the selected group's rows, ordered by rank, so their shares and
        ' cumulative percents come from a single ranking.
        charts.SetData(_rows.Where(Function(x) x.WarehouseKey = key).OrderBy(Function(x) x.Rank).ToList(),
                       _basisCaption, _limitA, caption)
    End Sub

    ' Current warehouse group as (id, name) when the charts have more than one,
    ' so a drill-down keeps to the warehouse shown in the charts.
    Private Function CurrentChartGroup() As Tuple(Of Integer, String)
        ' Returns Nothing when there is only one group, so drills then do not restrict the grid by
        ' warehouse.
        If _chartGroups.Count <= 1 OrElse cmbChartWarehouse.SelectedIndex < 0 OrElse cmbChartWarehouse.SelectedIndex >= _chartGroups.Count Then Return Nothing
        Return _chartGroups(cmbChartWarehouse.SelectedIndex)
    End Function

#End Region

#Region "Interactivity — drill & highlight"

    ''' <summary>
    ''' Turns a chart click into a grid view. "class" and "stockClass" filter by tier, the latter
    ''' sorted by stock cost. "zeroA" and "unsold" set a special row test. "product" only selects a
    ''' row.
    ''' </summary>
    Private Sub OnChartDrill(ByVal kind As String, ByVal value As String)
        ' Clearing first means drills replace each other instead of stacking.
        ClearDrill(False)
        Dim classFilter As String = AllClasses
        Dim grp As Tuple(Of Integer, String) = CurrentChartGroup()
        Select Case kind
            Case "class"
                classFilter = value
                _drillCaption = "أصناف الفئة " & value
            Case "stockClass"
                classFilter = value
                _sortByStock = True
                _drillCaption = "أصناف الفئة " & value & " — مرتبة حسب تكلفة المخزون (الأعلى الأول)"
            Case "zeroA"
                classFilter = "A"
                _drillSpecial = "zeroA"
                _drillCaption = "أصناف الفئة A رصيدها صفر — اطلبها فورًا"
            Case "unsold"
                _drillSpecial = "unsold"
                _sortByStock = True
                _drillCaption = "أصناف في المخزون متباعتش في الفترة"
            ' A product click sets no caption, so the class filter returns to all classes, no
            ' warehouse limit is set, and AfterFillGrid selects the product row.
            Case "product"
                _selectProduct = CInt(value)
        End Select
        ' Only captioned drills are limited to the warehouse shown in the charts, and the caption
        ' names that warehouse.
        If _drillCaption <> "" AndAlso grp IsNot Nothing Then
            _drillWarehouse = grp.Item1
            _drillCaption &= " — " & grp.Item2
        End If
        ' Setting cmbClass raises ClassFilterChanged. The flag stops it from clearing the drill
        ' and running its own fill.
        _drilling = True
        cmbClass.SelectedItem = classFilter
        _drilling = False
        FillGrid()
        ' Switching to the grid page also shows the summary bar through the tabs handler.
        tabs.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Resets every drill setting. The refill happens only when asked and only once a report has
    ''' been loaded.
    ''' </summary>
    Private Sub ClearDrill(ByVal refill As Boolean)
        _drillCaption = ""
        _drillSpecial = ""
        _drillWarehouse = Nothing
        _sortByStock = False
        _selectProduct = 0
        If refill AndAlso _loaded Then FillGrid()
    End Sub

    ''' <summary>
    ''' A class change made by the user drops any drill, because the drill caption and conditions
    ''' would no longer describe the rows.
    ''' </summary>
    Private Sub ClassFilterChanged(ByVal sender As Object, ByVal e As EventArgs)
        If _drilling Then Return
        ClearDrill(False)
        If _loaded Then FillGrid()
    End Sub

    ''' <summary>
    ''' Applies the warehouse limit first, then the special test. Rows pass when no drill is active.
    ''' </summary>
    Private Function PassesDrill(ByVal x As AbcRow) As Boolean
        If _drillWarehouse.HasValue AndAlso x.WarehouseKey <> _drillWarehouse.Value Then Return False
        Select Case _drillSpecial
            Case "zeroA"
                Return x.AbcClass = "A" AndAlso x.StockBase <= 0
            Case "unsold"
                Return x.NetBase <= 0 AndAlso x.StockBase > 0
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Shows or hides the drill label with the number of rows shown. If a product is pending,
    ''' selects its first grid row in the charts' warehouse group.
    ''' </summary>
    Private Sub AfterFillGrid(ByVal shownCount As Integer)
        lblDrill.Visible = _drillCaption <> ""
        lblDrill.Text = "🔎  " & _drillCaption & " — " & shownCount.ToString("N0") & " صنف        (اضغط هنا لإلغاء الفلتر ✕)"
        If _selectProduct <= 0 Then Return
        ' With several chart groups, the product must also match the warehouse shown in the
        ' charts, because one product can appear once per warehouse.
        Dim grp As Tuple(Of Integer, String) = CurrentChartGroup()
        For Each r As DataGridViewRow In grid.Rows
            Dim row As AbcRow = TryCast(r.Tag, AbcRow)
            If row IsNot Nothing AndAlso row.ProductId = _selectProduct AndAlso (grp Is Nothing OrElse row.WarehouseKey = grp.Item1) Then
                grid.ClearSelection()
                r.Selected = True
                grid.CurrentCell = r.Cells("colName")
                ' The row is scrolled into view with up to three rows above it. Example: row 10
                ' becomes the first visible row at index 7.
                grid.FirstDisplayedScrollingRowIndex = Math.Max(0, r.Index - 3)
                Exit For
            End If
        Next
        _selectProduct = 0
    End Sub

    ''' <summary>
    ''' Any class other than A or B, including Nothing, gets the C colour.
    ''' </summary>
    Private Shared Function ClassColor(ByVal abcClass As String) As Color
        Select Case abcClass
            Case "A" : Return ColorA
            Case "B" : Return ColorB
            Case Else : Return ColorC
        End Select
    End Function

#End Region

    ''' <summary>
    ''' One row per product and warehouse key. The first block comes from the query, and the second
    ''' is filled by Classify.
    ''' </summary>
    Private Class AbcRow
        Public ProductId As Integer
        ''' <summary>
        ''' Store id when splitting, otherwise 0 for every row.
        ''' </summary>
        Public WarehouseKey As Integer
        Public WarehouseName As String
        Public Code As String
        Public Name As String
        Public UnitName As String
        ''' <summary>
        ''' Divisor from base quantities to the display unit. It stays at least 1 because of
        ''' LoadReport.
        ''' </summary>
        Public Factor As Decimal = 1
        ''' <summary>
        ''' Net quantity sold in base units: sales minus returns. It can be zero or negative.
        ''' </summary>
        Public NetBase As Decimal
        Public NetAmount As Decimal
        Public NetCost As Decimal
        ''' <summary>
        ''' Current stock balance in base units. The query sums all movements without a date filter.
        ''' </summary>
        Public StockBase As Decimal
        ''' <summary>
        ''' Zero when stock is zero or negative.
        ''' </summary>
        Public StockCost As Decimal
        ' Filled by Classify:
        Public Value As Decimal
        ''' <summary>
        ''' Percent of the group's positive total. It is negative for negative values.
        ''' </summary>
        Public Share As Decimal
        ''' <summary>
        ''' Running percent of the group's positive total up to and including this row, capped at
        ''' 100.
        ''' </summary>
        Public Cumulative As Decimal
        ''' <summary>
        ''' Position within the warehouse group by descending value, starting at 1.
        ''' </summary>
        Public Rank As Integer
        ''' <summary>
        ''' Holds "A", "B" or "C".
        ''' </summary>
        Public AbcClass As String
    End Class

#Region "AbcChartsView — GDI+ drawn charts"

    ''' <summary>
    ''' Owner-drawn dashboard for one warehouse group: tier cards, a Pareto chart, two donuts, top
    ''' items and stock by tier, all animated by one progress value. Every paint records clickable
    ''' areas, and a left click raises Drill with the kind and value under the mouse.
    ''' </summary>
    Private Class AbcChartsView
        Inherits Control

        ''' <summary>
        ''' Right-aligned, right-to-left, vertically centred text that ends with an ellipsis when it
        ''' does not fit. Used for Arabic labels on a control whose own layout is left-to-right.
        ''' </summary>
        Private Const RtlRight As TextFormatFlags = TextFormatFlags.Right Or TextFormatFlags.RightToLeft _
            Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPadding
        Private Const Center As TextFormatFlags = TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter _
            Or TextFormatFlags.NoPadding

        ''' <summary>
        ''' Shared fonts created once for the class and never disposed.
        ''' </summary>
        Private Shared ReadOnly FTitle As New Font("Segoe UI", 11.5F, FontStyle.Bold)
        Private Shared ReadOnly FBig As New Font("Segoe UI", 18, FontStyle.Bold)
        Private Shared ReadOnly FMid As New Font("Segoe UI", 13, FontStyle.Bold)
        Private Shared ReadOnly FText As New Font("Segoe UI", 9.5F, FontStyle.Regular)
        Private Shared ReadOnly FBold As New Font("Segoe UI", 9.5F, FontStyle.Bold)
        Private Shared ReadOnly FSmall As New Font("Segoe UI", 8.5F, FontStyle.Regular)
        Private Shared ReadOnly FLetter As New Font("Segoe UI", 36, FontStyle.Bold)
        Private Shared ReadOnly FBand As New Font("Segoe UI", 14, FontStyle.Bold)

        Private Shared ReadOnly Ink As Color = Color.FromArgb(15, 23, 42)
        Private Shared ReadOnly Muted As Color = Color.FromArgb(100, 116, 139)
        Private Shared ReadOnly CurveColor As Color = Color.FromArgb(15, 76, 92)
        Private Shared ReadOnly Highlight As Color = Color.FromArgb(249, 115, 22)
        Private Shared ReadOnly Classes As String() = {"A", "B", "C"}

        ''' <summary>
        ''' All rows of the group, including those worth zero or less. Used for counts and stock
        ''' totals.
        ''' </summary>
        Private _items As New List(Of AbcRow)
        ''' <summary>
        ''' The group's positive rows in rank order. Bars, the top items list and hover lookups
        ''' index into this list.
        ''' </summary>
        Private _positive As New List(Of AbcRow)
        ''' <summary>
        ''' Pareto bars from the last paint. Each bar covers a range of _positive indexes.
        ''' </summary>
        Private _bars As New List(Of BarInfo)
        Private _caption As String = ""
        Private _warehouse As String = ""
        Private _limitA As Decimal = 80
        ''' <summary>
        ''' Animation progress from 0 to 1. Numbers, bars, arcs and the curve are all scaled by it.
        ''' </summary>
        Private _progress As Single = 1
        ''' <summary>
        ''' Measures elapsed time since the animation started, so the animation speed does not
        ''' depend on timer accuracy.
        ''' </summary>
        Private ReadOnly _clock As New Stopwatch
        ''' <summary>
        ''' Drives repaints every 16 ms while the animation runs.
        ''' </summary>
        Private ReadOnly _timer As New Timer With {.Interval = 16}

        ''' <summary>
        ''' Plot rectangle of the last Pareto paint, used to map mouse x to a bar index.
        ''' </summary>
        Private _paretoPlot As Rectangle
        ''' <summary>
        ''' Index into _bars under the mouse, or -1 when there is none.
        ''' </summary>
        Private _hoverBar As Integer = -1
        ''' <summary>
        ''' Mouse position where the tooltip is drawn.
        ''' </summary>
        Private _mouse As Point
        ''' <summary>
        ''' Rectangles recorded during paint, each with its drill kind and value. Later entries win
        ''' when they overlap.
        ''' </summary>
        Private ReadOnly _hits As New List(Of Tuple(Of RectangleF, String, String))
        ''' <summary>
        ''' Donut slices as (centre, outer radius, inner radius, start angle, sweep, class), tested
        ''' by angle and distance.
        ''' </summary>
        Private ReadOnly _slices As New List(Of Tuple(Of PointF, Single, Single, Single, Single, String))

        ' Raised with (kind, value) when a bar, donut slice, card, row or warning
        ' pill is clicked; the form filters its grid accordingly.
        Public Event Drill(ByVal kind As String, ByVal value As String)

        ''' <summary>
        ''' Records a clickable rectangle for this paint. The value defaults to an empty string for
        ''' kinds that need none.
        ''' </summary>
        Private Sub AddHit(ByVal r As RectangleF, ByVal kind As String, Optional ByVal value As String = "")
            _hits.Add(Tuple.Create(r, kind, value))
        End Sub

        ''' <summary>
        ''' Resolves a point in priority order: the hovered Pareto bar, then donut slices, then
        ''' recorded rectangles newest first. A single-item bar gives a product drill, and a wider
        ''' bar gives a class drill for the bar's class.
        ''' </summary>
        Private Function HitAt(ByVal p As Point) As Tuple(Of String, String)
            If _hoverBar >= 0 AndAlso _hoverBar < _bars.Count Then
                Dim b As BarInfo = _bars(_hoverBar)
                If b.FirstIndex = b.LastIndex Then
                    Return Tuple.Create("product", _positive(b.FirstIndex).ProductId.ToString())
                End If
                Return Tuple.Create("class", b.AbcClass)
            End If
            For Each sl In _slices
                Dim dx As Double = p.X - sl.Item1.X
                Dim dy As Double = p.Y - sl.Item1.Y
                Dim dist As Double = Math.Sqrt(dx * dx + dy * dy)
                If dist > sl.Item2 OrElse dist < sl.Item3 Then Continue For
                ' Atan2 gives -180 to 180 degrees, clockwise because y points down. Shifting
                ' values below -90 by 360 gives the range -90 to 270, which matches slices that
                ' start at -90. Example: straight up is -90, and up-left at -135 becomes 225.
                Dim deg As Double = Math.Atan2(dy, dx) * 180.0 / Math.PI
                If deg < -90 Then deg += 360
                If deg >= sl.Item4 AndAlso deg < sl.Item4 + sl.Item5 Then
                    Return Tuple.Create("class", sl.Item6)
                End If
            Next
            ' Rectangles are tested newest first, so a rectangle painted later wins where two
            ' overlap.
            For i As Integer = _hits.Count - 1 To 0 Step -1
                If _hits(i).Item1.Contains(p) Then Return Tuple.Create(_hits(i).Item2, _hits(i).Item3)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Only the left button drills. Clicks on empty space raise nothing.
        ''' </summary>
        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Button <> MouseButtons.Left Then Return
            Dim hit As Tuple(Of String, String) = HitAt(e.Location)
            If hit IsNot Nothing Then RaiseEvent Drill(hit.Item1, hit.Item2)
        End Sub

        ''' <summary>
        ''' Double buffering with full user painting avoids flicker during the 16 ms animation
        ''' repaints, and ResizeRedraw repaints the whole control on resize.
        ''' </summary>
        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw Or
                     ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            ' The control lays itself out with explicit coordinates, so it is kept left-to-right,
            ' and right-to-left text is handled by the text flags.
            RightToLeft = Windows.Forms.RightToLeft.No
            AddHandler _timer.Tick, AddressOf Animate
        End Sub

        ''' <summary>
        ''' The timer is disposed with the control so its ticks stop.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then _timer.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Replaces the data and clears hover and bar state before replaying, so no index from the
        ''' old data is used against the new lists.
        ''' </summary>
        Public Sub SetData(ByVal items As List(Of AbcRow), ByVal caption As String, ByVal limitA As Decimal, ByVal warehouse As String)
            _items = items
            _positive = items.Where(Function(x) x.Value > 0).OrderBy(Function(x) x.Rank).ToList()
            _caption = caption
            _limitA = limitA
            _warehouse = warehouse
            _hoverBar = -1
            _bars.Clear()
            Replay()
        End Sub

        ''' <summary>
        ''' Starts the grow-in animation. When the control is hidden or empty it jumps straight to
        ''' the final state instead.
        ''' </summary>
        Public Sub Replay()
            If Not Visible OrElse _items.Count = 0 Then
                _progress = 1
                Invalidate()
                Return
            End If
            _progress = 0
            _clock.Restart()
            _timer.Start()
            Invalidate()
        End Sub

        ''' <summary>
        ''' Maps elapsed time over 1100 ms to progress with a cubic ease-out, 1 − (1 − t)³. Example:
        ''' halfway, t = 0.5 gives progress 0.875. The timer stops once t reaches 1.
        ''' </summary>
        Private Sub Animate(ByVal sender As Object, ByVal e As EventArgs)
            Dim t As Double = Math.Min(1.0, _clock.ElapsedMilliseconds / 1100.0)
            _progress = CSng(1.0 - Math.Pow(1.0 - t, 3))
            If t >= 1.0 Then
                _progress = 1
                _timer.Stop()
            End If
            Invalidate()
        End Sub

        ''' <summary>
        ''' Hiding the control stops the timer and shows the finished state, so no ticks run while
        ''' hidden.
        ''' </summary>
        Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
            MyBase.OnVisibleChanged(e)
            If Not Visible Then
                _timer.Stop()
                _progress = 1
            End If
        End Sub

        ''' <summary>
        ''' Builds a rounded rectangle. The corner diameter is clamped between 1 and the smaller
        ''' side, so thin shapes stay valid.
        ''' </summary>
        Private Shared Function RoundRect(ByVal r As RectangleF, ByVal radius As Single) As GraphicsPath
            Dim path As New GraphicsPath
            Dim d As Single = Math.Max(1, Math.Min(radius * 2, Math.Min(r.Width, r.Height)))
            path.AddArc(r.X, r.Y, d, d, 180, 90)
            path.AddArc(r.Right - d, r.Y, d, d, 270, 90)
            path.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90)
            path.AddArc(r.X, r.Bottom - d, d, d, 90, 90)
            path.CloseFigure()
            Return path
        End Function

        ''' <summary>
        ''' Four translucent copies offset 1 to 4 px downward build up a soft shadow under a card.
        ''' </summary>
        Private Shared Sub DrawShadow(ByVal g As Graphics, ByVal r As Rectangle)
            For i As Integer = 1 To 4
                Using path As GraphicsPath = RoundRect(New RectangleF(r.X, r.Y + i, r.Width, r.Height), 14)
                    Using brush As New SolidBrush(Color.FromArgb(9, 15, 23, 42))
                        g.FillPath(brush, path)
                    End Using
                End Using
            Next
        End Sub

        ''' <summary>
        ''' Plain white card over its shadow.
        ''' </summary>
        Private Shared Sub DrawCard(ByVal g As Graphics, ByVal r As Rectangle)
            DrawShadow(g, r)
            Using path As GraphicsPath = RoundRect(r, 14)
                g.FillPath(Brushes.White, path)
            End Using
        End Sub

        ''' <summary>
        ''' Gradient card with a faint white ellipse clipped to the rounded shape. The original clip
        ''' region is restored afterwards so later drawing is not clipped.
        ''' </summary>
        Private Shared Sub DrawGradientCard(ByVal g As Graphics, ByVal r As Rectangle, ByVal c1 As Color, ByVal c2 As Color)
            DrawShadow(g, r)
            Using path As GraphicsPath = RoundRect(r, 14)
                Using brush As New LinearGradientBrush(r, c1, c2, 20)
                    g.FillPath(brush, path)
                End Using
            End Using
            Using old As Region = g.Clip
                Using clip As GraphicsPath = RoundRect(r, 14)
                    g.SetClip(clip)
                    Using sheen As New SolidBrush(Color.FromArgb(28, 255, 255, 255))
                        g.FillEllipse(sheen, r.X - r.Height \ 2, r.Y - r.Height \ 3, r.Height * 2, r.Height * 2)
                    End Using
                End Using
                g.Clip = old
            End Using
        End Sub

        ''' <summary>
        ''' Blends two colours per channel by amount, clamped to 0–255. Alpha is dropped, so the
        ''' result is opaque. Example: ColorA (13,148,136) mixed 0.35 toward white gives
        ''' (98,185,178).
        ''' </summary>
        Private Shared Function Mix(ByVal a As Color, ByVal b As Color, ByVal amount As Double) As Color
            Dim channel = Function(x As Integer, y As Integer) Math.Max(0, Math.Min(255, CInt(x + (y - x) * amount)))
            Return Color.FromArgb(channel(a.R, b.R), channel(a.G, b.G), channel(a.B, b.B))
        End Function

        ''' <summary>
        ''' Wraps TextRenderer so every caller gets NoPadding added to its flags.
        ''' </summary>
        Private Shared Sub DrawText(ByVal g As Graphics, ByVal text As String, ByVal font As Font,
                               ByVal color As Color, ByVal r As Rectangle, ByVal flags As TextFormatFlags)
            TextRenderer.DrawText(g, text, font, r, color, flags Or TextFormatFlags.NoPadding)
        End Sub

        ''' <summary>
        ''' Titles sit 16 px in from the card edges in a 26 px strip at the top.
        ''' </summary>
        Private Sub DrawTitle(ByVal g As Graphics, ByVal r As Rectangle, ByVal text As String)
            DrawText(g, text, FTitle, Ink, New Rectangle(r.X + 16, r.Y + 10, r.Width - 32, 26), RtlRight)
        End Sub

        ''' <summary>
        ''' Paints the background, then either a prompt when there is no data or the five panels and
        ''' the tooltip. Clickable areas are rebuilt on every paint.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.PixelOffsetMode = PixelOffsetMode.HighQuality
            ' Very small sizes are skipped so the layout arithmetic never produces negative
            ' rectangles.
            If ClientSize.Width < 50 OrElse ClientSize.Height < 50 Then Return

            Using back As New LinearGradientBrush(ClientRectangle,
                                                  Color.FromArgb(244, 247, 251), Color.FromArgb(230, 237, 247), 90)
                g.FillRectangle(back, ClientRectangle)
            End Using

            ' With no rows, only a prompt to run a search is drawn, so no clickable areas are
            ' recorded.
            If _items.Count = 0 Then
                DrawText(g, "اختار الفترة والترتيب واضغط «بحث» علشان تظهر الرسوم.", FMid, Muted, ClientRectangle,
                    TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.RightToLeft _
                    Or TextFormatFlags.NoPadding)
                Return
            End If

            ' Layout: a 100 px card strip, then a row taking 55% of the rest (donuts on the left
            ' third, Pareto to the right), then stock on the left 42% and top items beside it,
            ' with 12 px gaps.
            Dim w As Integer = ClientSize.Width - 24
            Dim kpiArea As New Rectangle(12, 12, w, 100)
            ' Hit lists are cleared before drawing so they only describe this paint.
            _hits.Clear()
            _slices.Clear()

            Dim topY As Integer = kpiArea.Bottom + 12
            Dim availH As Integer = ClientSize.Height - topY - 12
            Dim row1H As Integer = CInt((availH - 12) * 0.55)
            Dim donutW As Integer = CInt(w * 0.33)
            Dim donutsArea As New Rectangle(12, topY, donutW, row1H)
            Dim paretoArea As New Rectangle(donutsArea.Right + 12, topY, w - donutW - 12, row1H)

            Dim r2Top As Integer = topY + row1H + 12
            Dim r2H As Integer = ClientSize.Height - r2Top - 12
            Dim stockW As Integer = CInt(w * 0.42)
            Dim stockArea As New Rectangle(12, r2Top, stockW, r2H)
            Dim topItemsArea As New Rectangle(stockArea.Right + 12, r2Top, w - stockW - 12, r2H)

            ' The panels add hits in this order, and the tooltip is drawn last so it sits above
            ' everything.
            DrawKpis(g, kpiArea)
            DrawPareto(g, paretoArea)
            DrawDonuts(g, donutsArea)
            DrawTopItems(g, topItemsArea)
            DrawStock(g, stockArea)
            DrawTooltip(g)
        End Sub

#Region "KPI tier cards"

        ''' <summary>
        ''' Draws three tier cards and one stock card from the right edge leftwards. Each card is a
        ''' drill target: a tier card drills by class, and the stock card drills into C sorted by
        ''' stock cost.
        ''' </summary>
        Private Sub DrawKpis(ByVal g As Graphics, ByVal area As Rectangle)
            Dim cardW As Integer = (area.Width - 36) \ 4
            Dim total As Decimal = _positive.Sum(Function(x) x.Value)
            Dim allItems As Integer = Math.Max(1, _items.Count)
            Dim meanings As String() = {"لازم متخلصش أبدا", "متابعة عادية", "راجعها"}
            For i As Integer = 0 To 3
                ' Card i is placed i widths plus i gaps in from the right. Example: with width
                ' 1000, each card is 241 px and card 0 spans 759–1000.
                Dim r As New Rectangle(area.Right - (i + 1) * cardW - i * 12, area.Y, cardW, area.Height)
                AddHit(r, If(i < 3, "class", "stockClass"), If(i < 3, Classes(i), "C"))
                If i < 3 Then
                    Dim cls As String = Classes(i)
                    Dim c1 As Color = ClassColor(cls)
                    Dim members = _items.Where(Function(x) x.AbcClass = cls).ToList()
                    Dim sum As Decimal = members.Where(Function(x) x.Value > 0).Sum(Function(x) x.Value)
                    ' The value share uses positive values only. The item share uses all rows of
                    ' the group, with the divisor kept at least 1.
                    Dim pct As Double = If(total > 0, CDbl(sum / total) * 100, 0)
                    Dim sharePct As Double = members.Count / CDbl(allItems) * 100
                    DrawGradientCard(g, r, c1, Mix(c1, Color.White, 0.35))
                    DrawText(g, cls, FLetter, Color.FromArgb(70, 255, 255, 255),
                        New Rectangle(r.X + 10, r.Y, 80, r.Height), TextFormatFlags.VerticalCenter)
                    DrawText(g, "الفئة " & cls & " — " & meanings(i), FBold, Color.White,
                        New Rectangle(r.X + 14, r.Y + 8, r.Width - 28, 20), RtlRight)
                    ' The item count counts up with progress. CInt rounds, so the number reaches
                    ' the exact count at progress 1.
                    DrawText(g, CInt(members.Count * _progress).ToString("N0") & " صنف", FBig, Color.White,
                        New Rectangle(r.X + 14, r.Y + 27, r.Width - 28, 32), RtlRight)
                    DrawText(g, (pct * _progress).ToString("0.0") & "% من " & _caption & "  •  " _
                        & sharePct.ToString("0.0") & "% من الأصناف", FSmall,
                        Color.FromArgb(235, 255, 255, 255),
                        New Rectangle(r.X + 14, r.Y + 59, r.Width - 28, 18), RtlRight)
                    Dim bar As New Rectangle(r.X + 16, r.Bottom - 16, r.Width - 32, 7)
                    Using track As GraphicsPath = RoundRect(bar, 4)
                        Using b As New SolidBrush(Color.FromArgb(70, 255, 255, 255))
                            g.FillPath(b, track)
                        End Using
                    End Using
                    ' The white fill grows from the right end of the track, matching right-to-left
                    ' reading, and is skipped while narrower than 2 px.
                    Dim fillW As Integer = CInt(bar.Width * Math.Min(1.0, pct / 100.0) * _progress)
                    If fillW > 2 Then
                        Using fill As GraphicsPath = RoundRect(New Rectangle(bar.Right - fillW, bar.Y, fillW, bar.Height), 4)
                            g.FillPath(Brushes.White, fill)
                        End Using
                    End If
                Else
                    ' Share of all stock cost that is held in C items, drawn the same way as the
                    ' tier cards.
                    Dim stockTotal As Decimal = _items.Sum(Function(x) x.StockCost)
                    Dim stockC As Decimal = _items.Where(Function(x) x.AbcClass = "C").Sum(Function(x) x.StockCost)
                    Dim stockPct As Double = If(stockTotal > 0, CDbl(stockC / stockTotal) * 100, 0)
                    DrawGradientCard(g, r, Color.FromArgb(109, 40, 217), Color.FromArgb(192, 132, 252))
                    DrawText(g, "₤", FLetter, Color.FromArgb(60, 255, 255, 255),
                        New Rectangle(r.X + 10, r.Y, 80, r.Height), TextFormatFlags.VerticalCenter)
                    DrawText(g, "فلوس محبوسة في الفئة C", FBold, Color.White,
                        New Rectangle(r.X + 14, r.Y + 8, r.Width - 28, 20), RtlRight)
                    DrawText(g, (stockC * CDec(_progress)).ToString("N0"), FBig, Color.White,
                        New Rectangle(r.X + 14, r.Y + 27, r.Width - 28, 32), RtlRight)
                    DrawText(g, (stockPct * _progress).ToString("0.0") & "% من تكلفة المخزون (" & stockTotal.ToString("N0") & ")", FSmall,
                        Color.FromArgb(235, 255, 255, 255),
                        New Rectangle(r.X + 14, r.Y + 59, r.Width - 28, 18), RtlRight)
                    Dim bar As New Rectangle(r.X + 16, r.Bottom - 16, r.Width - 32, 7)
                    Using track As GraphicsPath = RoundRect(bar, 4)
                        Using b As New SolidBrush(Color.FromArgb(70, 255, 255, 255))
                            g.FillPath(b, track)
                        End Using
                    End Using
                    Dim fillW As Integer = CInt(bar.Width * Math.Min(1.0, stockPct / 100.0) * _progress)
                    If fillW > 2 Then
                        Using fill As GraphicsPath = RoundRect(New Rectangle(bar.Right - fillW, bar.Y, fillW, bar.Height), 4)
                            g.FillPath(Brushes.White, fill)
                        End Using
                    End If
                End If
            Next
        End Sub

#End Region

#Region "Pareto curve"

        ''' <summary>
        ''' One Pareto bar covering consecutive positive items from FirstIndex to LastIndex.
        ''' </summary>
        Private Class BarInfo
            Public FirstIndex As Integer
            Public LastIndex As Integer
            Public Value As Decimal
            Public Cumulative As Decimal
            Public AbcClass As String
        End Class

        ''' <summary>
        ''' Groups positive items so there are at most about one bar per 4 px. Example: 1000 items
        ''' at width 600 gives 150 slots and groups of ceil(1000/150) = 7, so 143 bars.
        ''' </summary>
        Private Sub BuildBars(ByVal plotWidth As Integer)
            _bars.Clear()
            If _positive.Count = 0 Then Return
            Dim slots As Integer = Math.Max(10, plotWidth \ 4)
            Dim group As Integer = CInt(Math.Ceiling(_positive.Count / CDbl(slots)))
            Dim i As Integer = 0
            While i < _positive.Count
                Dim last As Integer = Math.Min(_positive.Count - 1, i + group - 1)
                Dim sum As Decimal = 0
                For j As Integer = i To last
                    sum += _positive(j).Value
                Next
                ' A bar's cumulative is that of its last item, and its class is that of its first
                ' item, so a bar that spans a class boundary takes the earlier class.
                _bars.Add(New BarInfo With {.FirstIndex = i, .LastIndex = last, .Value = sum,
                                            .Cumulative = _positive(last).Cumulative, .AbcClass = _positive(i).AbcClass})
                i = last + 1
            End While
        End Sub

        ''' <summary>
        ''' Draws banded bars by tier, the cumulative curve, and a marker where the curve first
        ''' reaches the A limit. Bars are rebuilt from the plot width on every paint.
        ''' </summary>
        Private Sub DrawPareto(ByVal g As Graphics, ByVal r As Rectangle)
            DrawCard(g, r)
            Dim cap As String = _caption & If(_warehouse <> "", " — " & _warehouse, "")
            DrawTitle(g, r, "منحنى باريتو — " & cap)

            ' The plot leaves room for percent labels on the right and class pills below. Its
            ' rectangle is saved for hover mapping.
            Dim plot As New Rectangle(r.X + 24, r.Y + 48, r.Width - 80, r.Height - 48 - 46)
            _paretoPlot = plot
            If _positive.Count = 0 OrElse plot.Width < 50 OrElse plot.Height < 40 Then
                DrawText(g, "مفيش أصناف بقيمة موجبة في الفترة.", FText, Muted, plot,
                    TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.RightToLeft _
                    Or TextFormatFlags.NoPadding)
                Return
            End If

            ' Bars depend on the current plot width, so hover indexes refer to the layout of the
            ' last paint.
            BuildBars(plot.Width)
            Dim barW As Single = CSng(plot.Width) / _bars.Count

            Using gridPen As New Pen(Color.FromArgb(226, 232, 240), 1) With {.DashStyle = DashStyle.Dash}
                ' Dashed guides at 0, 25, 50, 75 and 100 percent, with labels just right of the
                ' plot.
                For pct As Integer = 0 To 100 Step 25
                    Dim y As Single = plot.Bottom - plot.Height * pct / 100.0F
                    g.DrawLine(gridPen, plot.X, y, plot.Right, y)
                    DrawText(g, pct.ToString() & "%", FSmall, Muted,
                        New Rectangle(plot.Right + 6, CInt(y) - 9, 44, 18), TextFormatFlags.VerticalCenter)
                Next
            End Using

            ' A/B/C bands, each labelled with its class letter.
            For Each cls In Classes
                ' Each class band spans from its first bar to its last bar, with a pale fill and a
                ' pill beneath that carries the letter.
                Dim first As Integer = _bars.FindIndex(Function(b) b.AbcClass = cls)
                If first < 0 Then Continue For
                Dim last As Integer = _bars.FindLastIndex(Function(b) b.AbcClass = cls)
                Dim l As Single = plot.X + first * barW
                Dim rt As Single = plot.X + (last + 1) * barW
                Dim c As Color = ClassColor(cls)
                Using band As New SolidBrush(Color.FromArgb(18, c))
                    g.FillRectangle(band, l, plot.Y, rt - l, plot.Height)
                End Using
                Dim pill As New RectangleF(l + 1, plot.Bottom + 6, Math.Max(2, rt - l - 2), 30)
                Using path As GraphicsPath = RoundRect(pill, 6)
                    Using b As New SolidBrush(Mix(c, Color.White, 0.75))
                        g.FillPath(b, path)
                    End Using
                End Using
                ' The letter is drawn only when the pill is at least 18 px wide.
                If pill.Width >= 18 Then
                    DrawText(g, cls, FBand, Mix(c, Color.Black, 0.2), Rectangle.Round(pill),
                        TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPadding)
                End If
            Next

            ' The tallest bar is the scale. Bars hold only positive values, so the divisor is
            ' above zero.
            Dim maxVal As Decimal = _bars.Max(Function(b) b.Value)
            ' Bars at least 6 px wide get a 20% gap. Narrower bars touch so they do not vanish.
            Dim gap As Single = If(barW >= 6, barW * 0.2F, 0)
            For i As Integer = 0 To _bars.Count - 1
                Dim b As BarInfo = _bars(i)
                ' The tallest bar reaches 92% of the plot at full progress. Bars stay at least 1
                ' px high so small ones remain visible.
                Dim h As Single = CSng(b.Value / maxVal) * plot.Height * 0.92F * _progress
                If h < 1 Then h = 1
                Dim bar As New RectangleF(plot.X + i * barW + gap / 2, plot.Bottom - h,
                                          Math.Max(1, barW - gap), h)
                Dim c As Color = ClassColor(b.AbcClass)
                If i = _hoverBar Then c = Mix(c, Color.Black, 0.25)
                Using brush As New LinearGradientBrush(
                        New RectangleF(bar.X, plot.Y, bar.Width + 1.0F, plot.Height + 1), Mix(c, Color.White, 0.25), c, 90)
                    If bar.Width >= 5 Then
                        Using path As GraphicsPath = RoundRect(bar, Math.Min(4, bar.Width / 2))
                            g.FillPath(brush, path)
                        End Using
                    Else
                        g.FillRectangle(brush, bar)
                    End If
                End Using
            Next

            ' The curve starts at the bottom-left corner, and point i+1 sits at the right edge of
            ' bar i at that bar's cumulative height.
            Dim curve As New List(Of PointF)
            curve.Add(New PointF(plot.X, plot.Bottom))
            For i As Integer = 0 To _bars.Count - 1
                curve.Add(New PointF(plot.X + (i + 1) * barW, plot.Bottom - CSng(_bars(i).Cumulative) / 100.0F * plot.Height))
            Next
            ' The curve draws in from the left as progress grows. At least 2 points are kept
            ' because DrawLines needs two.
            Dim shown As Integer = Math.Max(2, CInt(curve.Count * _progress))
            Using line As New Pen(CurveColor, 3) With {.LineJoin = LineJoin.Round, .StartCap = LineCap.Round, .EndCap = LineCap.Round}
                g.DrawLines(line, curve.Take(shown).ToArray())
            End Using

            ' Where the cumulative curve crosses the A limit.
            Dim cross As Integer = _bars.FindIndex(Function(b) b.Cumulative >= _limitA)
            ' The marker fades in over the last 15% of progress. Example: progress 0.925 gives
            ' alpha 128.
            If cross >= 0 AndAlso _progress > 0.85F Then
                Dim alpha As Integer = CInt(Math.Min(255, (_progress - 0.85F) / 0.15F * 255))
                ' The index is cross + 1 because the curve list begins with the corner point.
                Dim pt As PointF = curve(cross + 1)
                Using dash As New Pen(Color.FromArgb(alpha, CurveColor), 1.6F) With {.DashStyle = DashStyle.Dash}
                    g.DrawLine(dash, pt.X, pt.Y, pt.X, plot.Bottom)
                End Using
                Using dot As New SolidBrush(Color.FromArgb(alpha, CurveColor))
                    g.FillEllipse(dot, pt.X - 6, pt.Y - 6, 12, 12)
                End Using
                g.FillEllipse(Brushes.White, pt.X - 3, pt.Y - 3, 6, 6)
                Dim tagRect As New RectangleF(pt.X - 30, pt.Y - 42, 60, 28)
                ' The label may rise at most 30 px above the plot, so it stays on the card under
                ' the title.
                If tagRect.Y < plot.Y - 30 Then tagRect.Y = plot.Y - 30
                Using path As GraphicsPath = RoundRect(tagRect, 7)
                    Using b As New SolidBrush(Color.FromArgb(alpha, Highlight))
                        g.FillPath(b, path)
                        Dim tri() As PointF = {New PointF(pt.X - 6, tagRect.Bottom), New PointF(pt.X + 6, tagRect.Bottom),
                                               New PointF(pt.X, tagRect.Bottom + 7)}
                        g.FillPolygon(b, tri)
                    End Using
                End Using
                DrawText(g, _limitA.ToString("0") & "%", FBold, Color.FromArgb(alpha, Color.White), Rectangle.Round(tagRect),
                    TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPadding)
            End If
        End Sub

        ''' <summary>
        ''' Maps the mouse x to a bar index inside the plot, sets the hand cursor over any drill
        ''' target, and repaints when the hover or tooltip position changes.
        ''' </summary>
        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim newHover As Integer = -1
            If _bars.Count > 0 AndAlso _paretoPlot.Contains(e.Location) Then
                ' Example: plot x 100, width 600 and 150 bars give 4 px per bar, so x = 210 maps
                ' to bar 27. The Min guards the right edge.
                newHover = Math.Min(_bars.Count - 1, CInt(Math.Floor((e.X - _paretoPlot.X) / (CDbl(_paretoPlot.Width) / _bars.Count))))
            End If
            ' The hover is swapped in only while HitAt runs so the cursor reflects the bar under
            ' the mouse. It is restored so the comparison below still sees the old value.
            Dim prevHover As Integer = _hoverBar
            _hoverBar = newHover
            Cursor = If(HitAt(e.Location) IsNot Nothing, Cursors.Hand, Cursors.Default)
            _hoverBar = prevHover
            ' Moving within the same bar also repaints, so the tooltip follows the mouse.
            If newHover <> _hoverBar OrElse (newHover >= 0 AndAlso e.Location <> _mouse) Then
                _hoverBar = newHover
                _mouse = e.Location
                Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Leaving the control drops the hover and tooltip.
        ''' </summary>
        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            MyBase.OnMouseLeave(e)
            If _hoverBar >= 0 Then
                _hoverBar = -1
                Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Tooltip for the hovered bar. It shows the item name for a single item or a rank range
        ''' otherwise, plus the bar's value, cumulative percent and class.
        ''' </summary>
        Private Sub DrawTooltip(ByVal g As Graphics)
            If _hoverBar < 0 OrElse _hoverBar >= _bars.Count Then Return
            Dim b As BarInfo = _bars(_hoverBar)
            Dim first As AbcRow = _positive(b.FirstIndex)
            Dim last As AbcRow = _positive(b.LastIndex)
            Dim head As String = If(b.FirstIndex = b.LastIndex, "#" & first.Rank.ToString() & "  " & first.Name,
                                    "الأصناف من #" & first.Rank.ToString() & " إلى #" & last.Rank.ToString())
            Dim lines() As String = {head, _caption & ": " & b.Value.ToString("N2"),
                                     "التراكمي: " & b.Cumulative.ToString("0.00") & "%",
                                     "الفئة: " & b.AbcClass}
            ' The width fits the longest line, clamped between 200 and 380 px.
            Dim tipWidth As Integer = Math.Min(380, Math.Max(200,
                lines.Max(Function(l) TextRenderer.MeasureText(l, FBold).Width) + 28))
            Dim tip As New Rectangle(_mouse.X + 14, _mouse.Y - 96, tipWidth, 92)
            ' The tip flips to the left of the mouse near the right edge and drops below the mouse
            ' near the top.
            If tip.Right > ClientSize.Width - 8 Then tip.X = _mouse.X - tipWidth - 14
            If tip.Y < 8 Then tip.Y = _mouse.Y + 18
            Using path As GraphicsPath = RoundRect(tip, 9)
                Using b2 As New SolidBrush(Color.FromArgb(235, 15, 23, 42))
                    g.FillPath(b2, path)
                End Using
            End Using
            Using accent As GraphicsPath = RoundRect(New Rectangle(tip.Right - 6, tip.Y + 10, 4, tip.Height - 20), 2)
                Using ab As New SolidBrush(ClassColor(b.AbcClass))
                    g.FillPath(ab, accent)
                End Using
            End Using
            For i As Integer = 0 To lines.Length - 1
                DrawText(g, lines(i), If(i = 0, FBold, FText), If(i = 0, Color.White, Color.FromArgb(203, 213, 225)),
                    New Rectangle(tip.X + 10, tip.Y + 6 + i * 20, tip.Width - 24, 20), RtlRight)
            Next
        End Sub

#End Region

#Region "Donuts"

        ''' <summary>
        ''' Two donuts compare the share of items per class with the share of positive value per
        ''' class. A legend row below links each class to a class drill.
        ''' </summary>
        Private Sub DrawDonuts(ByVal g As Graphics, ByVal r As Rectangle)
            DrawCard(g, r)
            DrawTitle(g, r, "قليل من الأصناف = أغلب " & _caption)

            ' Counts include every row of the group, whatever its value.
            Dim countVals As Decimal() = Classes.Select(Function(c)
                                                            Return CDec(_items.Where(Function(x) x.AbcClass = c).Count())
                                                        End Function).ToArray()
            ' Values include only positive rows, matching the Pareto total.
            Dim moneyVals As Decimal() = Classes.Select(Function(c)
                                                            Return _items.Where(Function(x) x.AbcClass = c AndAlso x.Value > 0).Sum(Function(x) x.Value)
                                                        End Function).ToArray()

            Dim halfW As Integer = (r.Width - 24) \ 2
            ' Each donut fits half the card width and the height left after the title and legend,
            ' and is at least 60 px.
            Dim donutSize As Integer = Math.Max(60, Math.Min(halfW - 24, r.Height - 44 - 60))
            Dim y As Integer = r.Y + 44 + Math.Max(0, (r.Height - 44 - 60 - donutSize) \ 2)
            ' leftBox is centred in the right half of the card and rightBox in the left half, so
            ' the item-count donut appears on the right.
            Dim leftBox As New Rectangle(r.Right - 12 - halfW + (halfW - donutSize) \ 2, y, donutSize, donutSize)
            Dim rightBox As New Rectangle(r.X + 12 + (halfW - donutSize) \ 2, y, donutSize, donutSize)

            DrawDonut(g, leftBox, countVals, _items.Count.ToString("N0"), "صنف", "نسبة عدد الأصناف")
            DrawDonut(g, rightBox, moneyVals, moneyVals.Sum().ToString("N0"), _caption, "نسبة " & _caption)

            Dim ly As Integer = r.Bottom - 26
            Dim thirdW As Integer = (r.Width - 24) \ 3
            For i As Integer = 0 To 2
                Dim x As Integer = r.Right - 12 - (i + 1) * thirdW
                Using sw As New SolidBrush(ClassColor(Classes(i)))
                    g.FillEllipse(sw, x + thirdW - 30, ly + 4, 12, 12)
                End Using
                DrawText(g, "الفئة " & Classes(i), FBold, Ink,
                    New Rectangle(x, ly, thirdW - 36, 20), RtlRight)
                ' The legend area for each class is also a class drill target.
                AddHit(New RectangleF(x, ly - 2, thirdW, 24), "class", Classes(i))
            Next
        End Sub

        ''' <summary>
        ''' Draws a ring track, then one arc per class clockwise from the top, growing with
        ''' progress. Percent labels appear on wide slices once the animation ends.
        ''' </summary>
        Private Sub DrawDonut(ByVal g As Graphics, ByVal box As Rectangle, ByVal values As Decimal(),
                              ByVal bigText As String, ByVal smallText As String, ByVal caption As String)
            Dim thick As Single = box.Width * 0.2F
            Dim arcRect As New RectangleF(box.X + thick / 2, box.Y + thick / 2, box.Width - thick, box.Height - thick)
            Using track As New Pen(Color.FromArgb(241, 245, 249), thick)
                g.DrawEllipse(track, arcRect)
            End Using
            Dim total As Decimal = values.Sum()
            If total > 0 Then
                ' Angles start at −90 (straight up). remaining limits the total drawn sweep to 360
                ' × progress, so arcs fill in order.
                Dim start As Single = -90
                Dim remaining As Single = 360 * _progress
                For i As Integer = 0 To values.Length - 1
                    Dim sweep As Single = CSng(values(i) / total) * 360
                    Dim drawn As Single = Math.Min(sweep, remaining)
                    ' Slices are recorded with their full sweep even mid-animation, so a click
                    ' hits the final shape. Slivers of 0.3° or less are neither recorded nor
                    ' drawn.
                    If sweep > 0.3F Then
                        _slices.Add(Tuple.Create(New PointF(arcRect.X + arcRect.Width / 2, arcRect.Y + arcRect.Height / 2),
                                                 arcRect.Width / 2 + thick / 2, arcRect.Width / 2 - thick / 2,
                                                 start, sweep, Classes(i)))
                    End If
                    If drawn > 0.3F Then
                        Using arc As New Pen(ClassColor(Classes(i)), thick)
                            g.DrawArc(arc, arcRect, start, drawn)
                        End Using
                    End If
                    ' Labels appear only when the animation is done and the slice spans at least
                    ' 22°, placed at the middle of the ring.
                    If _progress >= 0.999F AndAlso sweep >= 22 Then
                        Dim rad As Double = (start + sweep / 2) * Math.PI / 180
                        Dim rr As Single = arcRect.Width / 2
                        Dim cx As Single = arcRect.X + arcRect.Width / 2 + CSng(Math.Cos(rad)) * rr
                        Dim cy As Single = arcRect.Y + arcRect.Height / 2 + CSng(Math.Sin(rad)) * rr
                        DrawText(g, (values(i) / total * 100).ToString("0") & "%", FBold, Color.White,
                            New Rectangle(CInt(cx) - 24, CInt(cy) - 10, 48, 20),
                            TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                    End If
                    start += sweep
                    remaining -= drawn
                Next
            End If
            ' The centre text fits inside the hole, one ring thickness in from each side.
            Dim centerRect As New Rectangle(box.X + CInt(thick), box.Y + box.Height \ 2 - 24, box.Width - CInt(thick * 2), 28)
            DrawText(g, bigText, FMid, Ink, centerRect, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            DrawText(g, smallText, FSmall, Muted, New Rectangle(centerRect.X, centerRect.Bottom, centerRect.Width, 18),
                TextFormatFlags.HorizontalCenter Or TextFormatFlags.RightToLeft Or TextFormatFlags.VerticalCenter)
            DrawText(g, caption, FBold, Muted, New Rectangle(box.X - 20, box.Bottom + 6, box.Width + 40, 20),
                TextFormatFlags.HorizontalCenter Or TextFormatFlags.RightToLeft Or TextFormatFlags.VerticalCenter)
        End Sub

#End Region

#Region "Top items"

        ''' <summary>
        ''' Lists the largest positive items of the group as right-anchored bars with their names.
        ''' Each row is a product drill target.
        ''' </summary>
        Private Sub DrawTopItems(ByVal g As Graphics, ByVal r As Rectangle)
            DrawCard(g, r)
            ' The row count follows the card height at about 19 px per row, between 3 and 10.
            ' Example: height 246 gives 200 \ 19 = 10.
            Dim n As Integer = Math.Max(3, Math.Min(10, (r.Height - 46) \ 19))
            DrawTitle(g, r, "أعلى " & n.ToString() & " أصناف — " & _caption)

            Dim area As New Rectangle(r.X + 16, r.Y + 40, r.Width - 32, r.Height - 46)
            Dim leaders As List(Of AbcRow) = _positive.Take(n).ToList()
            If leaders.Count = 0 Then Return
            Dim rowH As Single = CSng(area.Height) / n
            Dim nameW As Integer = Math.Min(280, CInt(area.Width * 0.4))
            Dim barRight As Integer = area.Right - nameW - 10
            Dim barMax As Integer = barRight - area.X - 90
            ' The first leader is the largest because _positive is in rank order, which sorts by
            ' descending value.
            Dim maxVal As Decimal = leaders(0).Value

            For i As Integer = 0 To leaders.Count - 1
                Dim item As AbcRow = leaders(i)
                Dim y As Single = area.Y + i * rowH
                AddHit(New RectangleF(area.X, y, area.Width, rowH), "product", item.ProductId.ToString())
                DrawText(g, (i + 1).ToString() & ".  " & item.Name, FText, Ink,
                    New Rectangle(area.Right - nameW, CInt(y), nameW, CInt(rowH)), RtlRight)
                ' Rows reveal one after another. Example: row 0 is full at progress 0.625 and row
                ' 9 at (1 + 0.54) / 1.6 ≈ 0.96.
                Dim reveal As Single = Math.Max(0, Math.Min(1, _progress * 1.6F - i * 0.06F))
                Dim w As Single = CSng(item.Value / maxVal) * barMax * reveal
                Dim bh As Single = Math.Min(18, rowH * 0.62F)
                ' Bars grow leftwards from a fixed right edge next to the names, and are at least
                ' 1 px wide.
                Dim seg As New RectangleF(barRight - w, y + (rowH - bh) / 2, Math.Max(w, 1), bh)
                Dim c As Color = ClassColor(item.AbcClass)
                Using brush As New LinearGradientBrush(
                        New RectangleF(seg.X - 1.0F, seg.Y, seg.Width + 2.0F, seg.Height), c, Mix(c, Color.White, 0.3), 180)
                    Using path As GraphicsPath = RoundRect(seg, bh / 2)
                        g.FillPath(brush, path)
                    End Using
                End Using
                DrawText(g, item.Value.ToString("N0"), FBold, Mix(c, Color.Black, 0.25),
                    New Rectangle(CInt(seg.X) - 88, CInt(y), 84, CInt(rowH)),
                    TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
            Next
        End Sub

#End Region

#Region "Stock by tier"

        ''' <summary>
        ''' Shows stock cost per tier as bars, followed by two warning pills. The tier rows and any
        ''' pill that shows a nonzero count are drill targets.
        ''' </summary>
        Private Sub DrawStock(ByVal g As Graphics, ByVal r As Rectangle)
            DrawCard(g, r)
            DrawTitle(g, r, "فلوسك فين؟ تكلفة المخزون حسب الفئة")

            Dim tierValues As Decimal() = Classes.Select(Function(c)
                                                             Return _items.Where(Function(x) x.AbcClass = c).Sum(Function(x) x.StockCost)
                                                         End Function).ToArray()
            Dim grand As Decimal = tierValues.Sum()

            Dim area As New Rectangle(r.X + 16, r.Y + 40, r.Width - 32, r.Height - 40 - 66)
            ' Rows share the area in thirds, clamped between 22 and 40 px.
            Dim rowH As Single = Math.Max(22, Math.Min(40, area.Height / 3.0F))
            For i As Integer = 0 To 2
                Dim c As Color = ClassColor(Classes(i))
                Dim y As Single = area.Y + i * rowH
                ' Each tier row drills into that class sorted by stock cost.
                AddHit(New RectangleF(area.X, y, area.Width, rowH), "stockClass", Classes(i))
                Dim badge As Single = Math.Min(26, rowH - 2)
                Dim circle As New RectangleF(area.Right - 30, y + (rowH - badge) / 2, badge, badge)
                Using brush As New SolidBrush(c)
                    g.FillEllipse(brush, circle)
                End Using
                DrawText(g, Classes(i), FBold, Color.White, Rectangle.Round(circle), Center)
                ' Share of the group's stock cost. It is 0 when there is no stock cost at all.
                Dim pct As Double = If(grand > 0, CDbl(tierValues(i) / grand), 0)
                Dim track As New RectangleF(area.X + 150, y + rowH / 2 - 7, area.Width - 150 - 44, 14)
                Using path As GraphicsPath = RoundRect(track, 7)
                    Using brush As New SolidBrush(Color.FromArgb(241, 245, 249))
                        g.FillPath(brush, path)
                    End Using
                End Using
                Dim w As Single = CSng(track.Width * pct * _progress)
                If w > 2 Then
                    Using fill As GraphicsPath = RoundRect(New RectangleF(track.Right - w, track.Y, w, track.Height), 7)
                        Using brush As New LinearGradientBrush(
                            New RectangleF(track.Right - w - 1.0F, track.Y, w + 2.0F, track.Height), c, Mix(c, Color.White, 0.35), 180)
                            g.FillPath(brush, fill)
                        End Using
                    End Using
                End If
                DrawText(g, tierValues(i).ToString("N0") & "  (" & (pct * 100).ToString("0") & "%)", FBold, Ink,
                    New Rectangle(area.X, CInt(y), 146, CInt(rowH)), TextFormatFlags.VerticalCenter)
            Next

            ' Two warnings: an A-item with nothing on the shelf is urgent; an item
            ' that sat idle all period needs a look.
            Dim zeroA As Integer = _items.Where(Function(x) x.AbcClass = "A" AndAlso x.StockBase <= 0).Count()
            ' The same conditions as PassesDrill's zeroA and unsold tests, so a pill's count
            ' matches the rows its drill shows.
            Dim unsold As Integer = _items.Where(Function(x) x.NetBase <= 0 AndAlso x.StockBase > 0).Count()
            Dim pillTop As New Rectangle(r.X + 16, r.Bottom - 64, r.Width - 32, 26)
            Dim pillBot As New Rectangle(r.X + 16, r.Bottom - 34, r.Width - 32, 26)
            ' The top pill always shows, as a warning or as an all-clear, but it is clickable only
            ' when the count is above zero. The bottom pill appears only when there are idle
            ' items.
            DrawPill(g, pillTop, If(zeroA > 0, Color.FromArgb(225, 29, 72), Color.FromArgb(22, 163, 74)),
                     If(zeroA > 0, "⚠  " & zeroA.ToString("N0") & " صنف من الفئة A رصيدهم صفر — اطلبهم فورًا",
                        "✓  كل أصناف الفئة A موجودة في المخزون"))
            If zeroA > 0 Then AddHit(pillTop, "zeroA")
            If unsold > 0 Then
                DrawPill(g, pillBot, Color.FromArgb(234, 88, 12),
                         "⏳  " & unsold.ToString("N0") & " صنف في المخزون متباعش في الفترة")
                AddHit(pillBot, "unsold")
            End If
        End Sub

        ''' <summary>
        ''' Pale pill tinted from the accent colour, with a thin accent stripe at the right edge and
        ''' darkened accent text.
        ''' </summary>
        Private Shared Sub DrawPill(ByVal g As Graphics, ByVal r As Rectangle, ByVal accent As Color, ByVal text As String)
            Using path As GraphicsPath = RoundRect(r, 14)
                Using brush As New SolidBrush(Mix(accent, Color.White, 0.88))
                    g.FillPath(brush, path)
                End Using
            End Using
            Using dot As GraphicsPath = RoundRect(New Rectangle(r.Right - 6, r.Y + 5, 4, r.Height - 10), 2)
                Using brush As New SolidBrush(accent)
                    g.FillPath(brush, dot)
                End Using
            End Using
            DrawText(g, text, FBold, Mix(accent, Color.Black, 0.3), New Rectangle(r.X + 10, r.Y, r.Width - 26, r.Height), RtlRight)
        End Sub

#End Region

    End Class

#End Region

End Class

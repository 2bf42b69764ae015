' Loads purchase lines and purchase-return lines for a date range into memory, and shows them in
' one of three grid layouts: per item, line by line, or per company. The rows come from
' head-office stock tables, from replicated branch tables, or from both. LoadReport runs a single
' UNION ALL query filtered by place, supplier and item text, stores the result in _lines and calls
' ShowRows. ShowRows rebuilds the grid's columns and rows for whichever radio button is checked.
' Changing the unit or the layout only re-renders _lines, converting quantities per product
' through ToUnit; the database is queried again only by the search button.
Imports System.Data.SqlClient

''' <summary>
''' تقرير حركة مشتريات أصناف في الفترة - الأصناف المشتراة (عدا المرفوضة) والمرتجعات،
''' بثلاثة أشكال: مختصر (صنف ثم الشركة) / تفصيلي (حركة بحركة) / إجمالي لكل شركة.
''' </summary>
Partial Public Class frmItemPurchaseMovementReport
    Inherits Form

    ''' <summary>
    ''' Filled on Load by LoadReportPlaces and passed to GetBranchScopeFromWarehouseCombo to work
    ''' out the scope; it stays empty if loading the places fails.
    ''' </summary>
    Private _branchIds As New HashSet(Of Integer)()
    ''' <summary>
    ''' Holds the last successful query result and is replaced only after all rows have been read,
    ''' so after an error the grid keeps working from the previous result.
    ''' </summary>
    Private _lines As New List(Of MovementLine)()

    ' بند واحد في حركة الفترة (مشتريات أو مرتجعات).
    Private Class MovementLine
        ''' <summary>
        ''' True for rows from the return subqueries; every total subtracts these from the purchase
        ''' rows.
        ''' </summary>
        Public IsReturn As Boolean
        Public DocDate As Date
        Public DocNo As String = ""
        Public Place As String = ""
        Public Supplier As String = ""
        ''' <summary>
        ''' Set to 0 when the query returns a NULL product id, so all such lines group together
        ''' under key 0 in the summary.
        ''' </summary>
        Public ProductId As Integer
        Public Code As String = ""
        Public Name As String = ""
        Public Company As String = ""
        ''' <summary>
        ''' Quantity as stored in the source table; ToUnit converts it to the unit chosen in cmbUnit
        ''' only when it is displayed.
        ''' </summary>
        Public BaseQty As Decimal
        Public Cost As Decimal
    End Class

    ''' <summary>
    ''' Builds the whole layout in code: the title on top, the filter bar below it, the grid, and
    ''' the footer buttons at the bottom.
    ''' </summary>
    Public Sub New()
        Text = "حركة مشتريات أصناف في الفترة"
        Size = New Size(1300, 740)
        MinimumSize = New Size(950, 520)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 9.5F)
        BackColor = Color.White

        Dim bar As New FlowLayoutPanel() With {
            .Dock = DockStyle.Top, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
            .Padding = New Padding(8, 6, 8, 4), .WrapContents = True,
            .BackColor = Color.FromArgb(245, 247, 250)}
        PurchaseReportCommon.AddReportField(bar, "الفترة من", dtpFrom)
        PurchaseReportCommon.AddReportField(bar, "إلى", dtpTo)
        PurchaseReportCommon.AddReportField(bar, "المخزن / المكان", cmbPlace)
        ' Ends the first row of the bar after the place box, so supplier, item, unit, layout
        ' options and search wrap onto the next row.
        bar.SetFlowBreak(cmbPlace, True)
        PurchaseReportCommon.AddReportField(bar, "المورد", cmbSupplier)
        PurchaseReportCommon.AddReportField(bar, "الصنف (كود أو إسم)", txtItem)
        PurchaseReportCommon.AddReportField(bar, "الوحدة", cmbUnit)
        For Each r In New RadioButton() {rbSummary, rbDetailed, rbCompanies}
            r.Margin = New Padding(10, 8, 4, 4)
            bar.Controls.Add(r)
        Next
        btnSearch.Margin = New Padding(24, 2, 4, 2)
        bar.Controls.Add(btnSearch)

        Dim footer As New FlowLayoutPanel() With {
            .Dock = DockStyle.Bottom, .Height = 46, .Padding = New Padding(8, 6, 8, 0)}
        footer.Controls.AddRange(New Control() {btnPrint, btnExcel, btnClose})

        ' WinForms docks controls in reverse order of addition, so the title, added last, sits
        ' above the filter bar, and both are placed before the footer and the grid.
        Controls.Add(grid)
        Controls.Add(footer)
        Controls.Add(bar)
        Controls.Add(PurchaseReportCommon.NewReportTitle("تقرير حركة مشتريات أصناف في الفترة"))

        dtpFrom.Value = Today
        ' The default range is today from 00:00 to 23:59, matching the inclusive <= @To
        ' comparisons in the queries.
        dtpTo.Value = Today.AddDays(1).AddMinutes(-1)
        ' The order matters: indexes 0, 1 and 2 become unit levels 1, 2 and 3 in ToUnit.
        cmbUnit.Items.AddRange(New Object() {"كبرى", "متوسطة", "صغرى"})
        cmbUnit.SelectedIndex = 0

        AcceptButton = btnSearch
        AddHandler btnSearch.Click, Sub() LoadReport()
        AddHandler btnClose.Click, Sub() Close()
        AddHandler btnExcel.Click, Sub()
                                       ' Export runs only when the grid has rows, including a
                                       ' totals row.
                                       If grid.Rows.Count > 0 Then ExportExcel(grid)
                                   End Sub
        AddHandler btnPrint.Click, Sub() PurchaseReportCommon.PrintReportGrid(
            Me, grid, "حركة مشتريات أصناف في الفترة", BuildSubTitle())
        ' A unit change only re-renders the cached _lines with the new conversion; no query runs.
        AddHandler cmbUnit.SelectedIndexChanged, Sub() ShowRows()
        For Each r In New RadioButton() {rbSummary, rbDetailed, rbCompanies}
            AddHandler r.CheckedChanged, Sub(s, e)
                                             ' CheckedChanged fires both for the button being
                                             ' cleared and for the one being set; the Checked test
                                             ' makes ShowRows run once per switch.
                                             If CType(s, RadioButton).Checked Then ShowRows()
                                         End Sub
        Next
        ' The place and supplier lists are filled here rather than in the constructor; any failure
        ' is shown in a message box and the form still opens.
        AddHandler Load, Sub()
                             Try
                                 _branchIds = PurchaseReportCommon.LoadReportPlaces(cmbPlace, cs)
                                 LoadSuppliers()
                             Catch ex As Exception
                                 MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                             End Try
                         End Sub
    End Sub

#Region "Loading"

    ' المورد: قائمة بالأسماء وقيمتها المخفية كود المورد (SupplierID).
    Private Sub LoadSuppliers()
        ' The first row has an empty code and the label for all suppliers; SelectedSupplierCode
        ' then returns "", which LoadReport treats as no supplier filter.
        Dim dt As New DataTable()
        dt.Columns.Add("Code", GetType(String))
        dt.Columns.Add("Name", GetType(String))
        dt.Rows.Add("", "الكل")
        ' Runs before the query, which filters on the IsDeleted column of dbo.Supplier.
        SupplierStatusHelper.EnsureSupplierStatusSchema(cs)
        Using con As New SqlConnection(cs), cmd As New SqlCommand(
            "SELECT RTRIM(ISNULL(SupplierID,N'')), RTRIM(ISNULL(Name,N'')) FROM dbo.Supplier WHERE ISNULL(IsDeleted,0)=0 ORDER BY Name", con)
            con.Open()
            Using dr = cmd.ExecuteReader()
                While dr.Read()
                    dt.Rows.Add(dr.GetString(0), dr.GetString(1))
                End While
            End Using
        End Using
        cmbSupplier.DisplayMember = "Name"
        cmbSupplier.ValueMember = "Code"
        cmbSupplier.DataSource = dt
    End Sub

    ''' <summary>
    ''' Returns the trimmed code bound to the selected row, or "" when nothing is selected; "" means
    ''' all suppliers.
    ''' </summary>
    Private Function SelectedSupplierCode() As String
        Return If(cmbSupplier.SelectedValue Is Nothing, "",
                  Convert.ToString(cmbSupplier.SelectedValue).Trim())
    End Function

    ''' <summary>
    ''' Subtitle for the printed report; the supplier and item parts appear only when those filters
    ''' are active.
    ''' </summary>
    Private Function BuildSubTitle() As String
        Dim parts As New List(Of String) From {
            "من " & dtpFrom.Value.ToString("yyyy/MM/dd HH:mm") & "  إلى " & dtpTo.Value.ToString("yyyy/MM/dd HH:mm"),
            "المكان: " & cmbPlace.Text, "الوحدة: " & cmbUnit.Text}
        If SelectedSupplierCode() <> "" Then parts.Add("المورد: " & cmbSupplier.Text)
        If txtItem.Text.Trim() <> "" Then parts.Add("الصنف: " & txtItem.Text.Trim())
        Return String.Join("   |   ", parts)
    End Function

    ' تحميل كامل بند المشتريات والمرتجعات (عدا المرفوضة) في الفترة مرة واحدة ثم عرضه بثلاثة
    ' أشكال، مع تطبيق المكان/المورد/الصنف بفلتر SQL.
    Private Sub LoadReport()
        If dtpTo.Value < dtpFrom.Value Then
            MessageBox.Show("تاريخ إلى يجب أن يكون بعد تاريخ من.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The scope decides whether the head-office selects, the branch selects, or both are
        ' added; hqWh is set only when a specific head-office store is chosen.
        Dim scope = BranchScopeHelper.GetBranchScopeFromWarehouseCombo(cmbPlace, _branchIds)
        Dim hqWh = PurchaseReportCommon.GetReportHqWarehouseId(cmbPlace, scope)
        Dim supplierCode = SelectedSupplierCode()
        Dim itemInput = txtItem.Text.Trim()
        ' A local list, so _lines is not replaced until every row has been read.
        Dim lines As New List(Of MovementLine)

        Cursor = Cursors.WaitCursor
        Try
            Using con As New SqlConnection(cs)
                con.Open()
                Dim producerJoin As String = ""
                ' Returns the SQL expression for the company column and sets producerJoin, by
                ' reference, to the join that expression needs; both are spliced into the outer
                ' query.
                Dim companySql = PurchaseReportCommon.ProducerCompanySql(con, producerJoin)
                Using cmd As New SqlCommand() With {.Connection = con, .CommandTimeout = 120}
                    cmd.Parameters.AddWithValue("@From", dtpFrom.Value)
                    cmd.Parameters.AddWithValue("@To", dtpTo.Value)

                    ' Each entry is a SELECT with the same eight columns in the same order; only
                    ' the first needs aliases, because UNION ALL takes column names from it.
                    Dim subSql As New List(Of String)
                    If scope.IncludesHq Then
                        Dim hqSt As String = ""
                        Dim hqPr As String = ""
                        ' A return's own StoreID is used when present, otherwise that of the
                        ' purchase it refers to.
                        If hqWh.HasValue Then
                            hqSt = " AND ISNULL(s.StoreID,0) = @StoreID"
                            hqPr = " AND ISNULL(pr.StoreID, ISNULL(s.StoreID,0)) = @StoreID"
                            cmd.Parameters.AddWithValue("@StoreID", hqWh.Value)
                        End If
                        ' Shared by both head-office selects; a return's supplier comes from its
                        ' linked purchase, so when a supplier is chosen, returns with no matching
                        ' purchase or supplier are left out.
                        Dim hqSp = If(supplierCode <> "", " AND RTRIM(ISNULL(sup.SupplierID,N'')) = @Supplier", "")
                        ' Excludes deleted purchases and any whose save state is not 0; when
                        ' PurchaseSaveState is NULL, a suspended purchase (IsSuspended = 1) counts
                        ' as state 1 and is excluded too.
                        subSql.Add("
SELECT CAST(0 AS BIT) AS IsReturn, s.[Date] AS DocDate, RTRIM(ISNULL(s.InvoiceNo, N'')) AS DocNo, RTRIM(ISNULL(s.StoreName, N'')) AS Place,
       RTRIM(ISNULL(sup.Name, N'')) AS Supplier, sp.ProductID, CAST(ISNULL(sp.Qty,0) AS DECIMAL(18,4)) AS BaseQty, CAST(ISNULL(sp.TotalAmount,0) AS DECIMAL(18,4)) AS Cost
FROM dbo.Stock_Product sp
INNER JOIN dbo.Stock s ON s.ST_ID = sp.StockID
LEFT JOIN dbo.Supplier sup ON sup.ID = s.SupplierID
WHERE s.[Date] >= @From AND s.[Date] <= @To AND ISNULL(s.IsDeleted,0) = 0
  AND ISNULL(s.PurchaseSaveState, CASE WHEN ISNULL(s.IsSuspended,0) = 1 THEN 1 ELSE 0 END) = 0" & hqSt & hqSp)
                        ' The return quantity prefers BaseReturnQty and falls back to ReturnQty,
                        ' then 0.
                        subSql.Add("
SELECT CAST(1 AS BIT), pr.[Date], RTRIM(ISNULL(pr.PRNo, N'')), RTRIM(ISNULL(s.StoreName, N'')),
       RTRIM(ISNULL(sup.Name, N'')), j.ProductID, CAST(ISNULL(j.BaseReturnQty, ISNULL(j.ReturnQty,0)) AS DECIMAL(18,4)), CAST(ISNULL(j.TotalAmount,0) AS DECIMAL(18,4))
FROM dbo.PurchaseReturn_Join j
INNER JOIN dbo.PurchaseReturn pr ON pr.PR_ID = j.PurchaseReturnID
LEFT JOIN dbo.Stock s ON s.ST_ID = pr.PurchaseID
LEFT JOIN dbo.Supplier sup ON sup.ID = s.SupplierID
WHERE pr.[Date] >= @From AND pr.[Date] <= @To" & hqPr & hqSp)
                    End If
                    ' Branch rows come from the replicated purchase tables; BranchScopeCondition
                    ' appends the branch filter to the text and works with cmd, which it is given.
                    If scope.IncludesBranches Then
                        subSql.Add("
SELECT CAST(0 AS BIT) AS IsReturn, h.PurchaseDate AS DocDate, ISNULL(h.InvoiceNo, N'') AS DocNo, N'فرع: ' + ISNULL(h.SourceWarehouseName, N'') AS Place,
       ISNULL(h.SupplierName, N'') AS Supplier, d.ProductID, CAST(d.Qty AS DECIMAL(18,4)) AS BaseQty, CAST(d.LineTotal AS DECIMAL(18,4)) AS Cost
FROM dbo.RepPurchaseDetail d
INNER JOIN dbo.RepPurchaseHeader h ON h.RepPurchaseID = d.RepPurchaseID
WHERE h.IsDeleted = 0 AND h.PurchaseDate >= @From AND h.PurchaseDate <= @To" &
BranchScopeHelper.BranchScopeCondition(scope, "h.SourceWarehouseID", cmd) &
If(supplierCode <> "", " AND h.SupplierCode = @Supplier", ""))
                        subSql.Add("
SELECT CAST(1 AS BIT), d.DocDate, ISNULL(d.DocNo, N''), N'فرع: ' + ISNULL(d.SourceWarehouseName, N''),
       ISNULL(d.PartyName, N''), l.ProductID, CAST(l.Qty AS DECIMAL(18,4)), CAST(l.LineTotal AS DECIMAL(18,4))
FROM dbo.RepBranchDocLine l
INNER JOIN dbo.RepBranchDocHeader d ON d.RepDocID = l.RepDocID
WHERE d.DocType = @ReturnDocType AND d.IsDeleted = 0 AND d.DocDate >= @From AND d.DocDate <= @To" &
BranchScopeHelper.BranchScopeCondition(scope, "d.SourceWarehouseID", cmd) &
If(supplierCode <> "", " AND d.PartyCode = @Supplier", ""))
                        ' Added only together with the branch return select that uses it.
                        cmd.Parameters.AddWithValue("@ReturnDocType", "PurchaseReturn")
                    End If
                    ' Leaving here keeps the previous _lines and grid; the Finally block still
                    ' restores the cursor.
                    If subSql.Count = 0 Then Return
                    ' Added once and shared by every subquery that references @Supplier.
                    If supplierCode <> "" Then cmd.Parameters.AddWithValue("@Supplier", supplierCode)

                    Dim itemSql As String = ""
                    ' The item filter is applied on the outer query after the join with Product,
                    ' matching code or name against the pattern. When it is active, rows with no
                    ' Product match have NULL code and name and are dropped.
                    If itemInput <> "" Then
                        itemSql = " WHERE (RTRIM(ISNULL(p.ProductCode,N'')) LIKE @Item OR RTRIM(ISNULL(p.ProductName,N'')) LIKE @Item)"
                        cmd.Parameters.AddWithValue("@Item", ProductSearchHelper.BuildProductSearchPattern(itemInput, True))
                    End If

                    ' Ordering by DocDate gives the detailed layout its chronological order; the
                    ' summary and company layouts re-sort on their own.
                    cmd.CommandText = "SELECT x.IsReturn, x.DocDate, x.DocNo, x.Place, x.Supplier, x.ProductID, x.BaseQty, x.Cost, " &
                        "RTRIM(ISNULL(p.ProductCode,N'')) AS Code, RTRIM(ISNULL(p.ProductName,N'')) AS Name, " &
                        companySql & " AS Company FROM (" & String.Join(" UNION ALL ", subSql) &
                        ") x LEFT JOIN dbo.Product p ON p.PID = x.ProductID " & producerJoin & itemSql & " ORDER BY x.DocDate"

                    Using dr = cmd.ExecuteReader()
                        While dr.Read()
                            ' Convert.ToString returns an empty string for DBNull, so the Trim
                            ' calls work on missing text columns.
                            lines.Add(New MovementLine With {
                                .IsReturn = Convert.ToBoolean(dr("IsReturn")),
                                .DocDate = Convert.ToDateTime(dr("DocDate")),
                                .DocNo = Convert.ToString(dr("DocNo")).Trim(),
                                .Place = Convert.ToString(dr("Place")).Trim(),
                                .Supplier = Convert.ToString(dr("Supplier")).Trim(),
                                .ProductId = If(dr("ProductID") Is DBNull.Value, 0, Convert.ToInt32(dr("ProductID"))),
                                .Code = Convert.ToString(dr("Code")).Trim(),
                                .Name = Convert.ToString(dr("Name")).Trim(),
                                .Company = Convert.ToString(dr("Company")).Trim(),
                                .BaseQty = Convert.ToDecimal(dr("BaseQty")),
                                .Cost = Convert.ToDecimal(dr("Cost"))
                            })
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Returns before _lines is assigned, so the grid still reflects the previous
            ' successful load.
            Return
        Finally
            Cursor = Cursors.Default
        End Try

        _lines = lines
        ShowRows()
    End Sub

    ' الكمية الأساسية -> الوحدة المختارة.
    Private Function ToUnit(productId As Integer, baseQty As Decimal, ByRef unitName As String) As Decimal
        ' The level is SelectedIndex + 1, so the three unit entries map to levels 1 to 3. The unit
        ' name is returned through unitName, and the quantity is divided by the factor to the
        ' small unit, at least 1, then rounded to 3 places. Example: base 120 with factor 12 gives
        ' 10; a factor of 0 leaves 120.
        Dim level As Integer = cmbUnit.SelectedIndex + 1
        Dim prodUnits = ProductUnitHelper.LoadProductUnitInfo(productId)
        unitName = ProductUnitHelper.GetUnitNameByLevel(prodUnits, level)
        Return Math.Round(baseQty / Math.Max(1D, ProductUnitHelper.GetFactorToSmall(prodUnits, level)), 3)
    End Function

#End Region

#Region "Display"

    ''' <summary>
    ''' The columns are rebuilt on every call because each layout has its own set; the summary is
    ''' the fallback when neither other option is checked.
    ''' </summary>
    Private Sub ShowRows()
        grid.SuspendLayout()
        grid.Rows.Clear()
        grid.Columns.Clear()
        If rbDetailed.Checked Then
            ShowDetailed()
        ElseIf rbCompanies.Checked Then
            ShowCompanies()
        Else
            ShowSummary()
        End If
        grid.ResumeLayout()
    End Sub

    ' مختصر: سطر لكل صنف (مجموع بند الشراء / بند المرتجع / الصافي لكل صنف).
    Private Sub ShowSummary()
        PurchaseReportCommon.AddReportColumn(grid, "colCode", "الكود", 80, "")
        PurchaseReportCommon.AddReportColumn(grid, "colName", "إسم الصنف", 250, "")
        PurchaseReportCommon.AddReportColumn(grid, "colCompany", "الشركة", 130, "")
        PurchaseReportCommon.AddReportColumn(grid, "colUnit", "الوحدة", 65, "")
        PurchaseReportCommon.AddReportColumn(grid, "colBuyQty", "كمية الشراء", 90, "0.###")
        PurchaseReportCommon.AddReportColumn(grid, "colBuyCost", "تكلفة الشراء", 110, "N2")
        PurchaseReportCommon.AddReportColumn(grid, "colRetQty", "كمية المرتجع", 90, "0.###")
        PurchaseReportCommon.AddReportColumn(grid, "colRetCost", "تكلفة المرتجع", 110, "N2")
        PurchaseReportCommon.AddReportColumn(grid, "colNetQty", "صافي الكمية", 90, "0.###")
        PurchaseReportCommon.AddReportColumn(grid, "colNetCost", "صافي التكلفة", 110, "N2")
        grid.Columns("colName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        Dim gBuyQty As Decimal, gBuyCost As Decimal, gRetQty As Decimal, gRetCost As Decimal
        ' One row per product id, sorted by the name on each group's first line.
        Dim groups = _lines.GroupBy(Function(l) l.ProductId).OrderBy(Function(gp) gp.First().Name).ToList()
        For Each g In groups
            Dim f As MovementLine = g.First()
            Dim u As String = ""
            ' Purchases and returns are converted separately, so the net quantity is the
            ' difference of the rounded values. Example: purchases of 24 and 12 base units and a
            ' return of 6, with factor 12, give 3, 0.5 and a net of 2.5. The second call writes
            ' the same unit name into u.
            Dim buyQty = ToUnit(g.Key, g.Where(Function(l) Not l.IsReturn).Sum(Function(l) l.BaseQty), u)
            Dim retQty = ToUnit(g.Key, g.Where(Function(l) l.IsReturn).Sum(Function(l) l.BaseQty), u)
            Dim buyCost = g.Where(Function(l) Not l.IsReturn).Sum(Function(l) l.Cost)
            Dim retCost = g.Where(Function(l) l.IsReturn).Sum(Function(l) l.Cost)
            grid.Rows.Add(f.Code, f.Name, f.Company, u, buyQty, buyCost, retQty, retCost, buyQty - retQty, buyCost - retCost)
            ' Only costs are totalled, because quantities of different products can be in
            ' different units.
            gBuyCost += buyCost : gRetCost += retCost
        Next
        If groups.Count > 0 Then
            ' Nothing leaves the quantity cells blank in the totals row; the item count is the
            ' number of product groups.
            Dim ri = grid.Rows.Add("", "الإجمالي (" & groups.Count.ToString() & " صنف)", "", "", Nothing,
                                   gBuyCost, Nothing, gRetCost, Nothing, gBuyCost - gRetCost)
            PurchaseReportCommon.MarkTotalsRow(grid.Rows(ri))
        End If
    End Sub

    ' تفصيلي: حركة بحركة (المرتجعات ملوّنة عن الشراء) مع إجمالي صافي التكلفة.
    Private Sub ShowDetailed()
        PurchaseReportCommon.AddReportColumn(grid, "colDate", "التاريخ", 125, "")
        PurchaseReportCommon.AddReportColumn(grid, "colKind", "الحركة", 70, "")
        PurchaseReportCommon.AddReportColumn(grid, "colDoc", "رقم المستند", 90, "")
        PurchaseReportCommon.AddReportColumn(grid, "colPlace", "المكان", 110, "")
        PurchaseReportCommon.AddReportColumn(grid, "colSupplier", "المورد", 150, "")
        PurchaseReportCommon.AddReportColumn(grid, "colCode", "الكود", 80, "")
        PurchaseReportCommon.AddReportColumn(grid, "colName", "إسم الصنف", 230, "")
        PurchaseReportCommon.AddReportColumn(grid, "colUnit", "الوحدة", 65, "")
        PurchaseReportCommon.AddReportColumn(grid, "colQty", "الكمية", 80, "0.###")
        PurchaseReportCommon.AddReportColumn(grid, "colCost", "التكلفة", 110, "N2")
        grid.Columns("colName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        ' One row per line, in query order; each quantity is converted with that line's own
        ' product units.
        For Each line In _lines
            Dim u As String = ""
            Dim qty = ToUnit(line.ProductId, line.BaseQty, u)
            Dim ri = grid.Rows.Add(line.DocDate.ToString("yyyy/MM/dd HH:mm"),
                                   If(line.IsReturn, "مرتجع", "شراء"),
                                   line.DocNo, line.Place, line.Supplier, line.Code, line.Name, u, qty, line.Cost)
            ' Return rows are shown in dark red so they stand out from purchases.
            If line.IsReturn Then grid.Rows(ri).DefaultCellStyle.ForeColor = Color.DarkRed
        Next
        If _lines.Count > 0 Then
            ' Only costs are totalled across lines; the three rows show purchases, returns and
            ' their difference.
            Dim gBuy = _lines.Where(Function(l) Not l.IsReturn).Sum(Function(l) l.Cost)
            Dim gRet = _lines.Where(Function(l) l.IsReturn).Sum(Function(l) l.Cost)
            For Each t In New Tuple(Of String, Decimal)() {
                Tuple.Create("إجمالي الشراء", gBuy), Tuple.Create("إجمالي المرتجع", gRet),
                Tuple.Create("الصافي", gBuy - gRet)}
                ' The label goes in the item-name column and the amount in the cost column; the
                ' other cells stay blank.
                Dim ri = grid.Rows.Add("", "", "", "", "", "", t.Item1, "", Nothing, t.Item2)
                PurchaseReportCommon.MarkTotalsRow(grid.Rows(ri))
            Next
        End If
    End Sub

    ' إجمالي الشركات: فصل على الشركة مع الأصناف والمشتريات والمرتجعات والصافي والنسبة.
    Private Sub ShowCompanies()
        PurchaseReportCommon.AddReportColumn(grid, "colCompany", "الشركة", 250, "")
        PurchaseReportCommon.AddReportColumn(grid, "colItems", "عدد الأصناف", 90, "N0")
        PurchaseReportCommon.AddReportColumn(grid, "colBuyCost", "تكلفة الشراء", 120, "N2")
        PurchaseReportCommon.AddReportColumn(grid, "colRetCost", "تكلفة المرتجع", 120, "N2")
        PurchaseReportCommon.AddReportColumn(grid, "colNetCost", "صافي التكلفة", 120, "N2")
        PurchaseReportCommon.AddReportColumn(grid, "colShare", "النسبة %", 80, "N2")
        grid.Columns("colCompany").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        ' The net is purchases minus returns over all lines; it is the base for every company's
        ' share.
        Dim grandNet = _lines.Sum(Function(l) If(l.IsReturn, -l.Cost, l.Cost))
        ' Lines with an empty company are grouped under a placeholder label. Each group counts its
        ' distinct product ids and sums purchase and return costs, and the groups are sorted by
        ' net cost, largest first.
        Dim rows = _lines.GroupBy(Function(l) If(l.Company = "", "(بدون شركة)", l.Company)) _
            .Select(Function(gp) New With {
                .Name = gp.Key,
                .Items = gp.Select(Function(x) x.ProductId).Distinct().Count(),
                .Buy = gp.Where(Function(x) Not x.IsReturn).Sum(Function(x) x.Cost),
                .Ret = gp.Where(Function(x) x.IsReturn).Sum(Function(x) x.Cost)}) _
            .OrderByDescending(Function(c) c.Buy - c.Ret).ToList()
        For Each c In rows
            ' Share is net × 100 / grandNet, rounded to 2 places; example: net 250 of a grandNet
            ' of 1000 gives 25.00. A zero grandNet gives 0 rather than a division by zero.
            grid.Rows.Add(c.Name, c.Items, c.Buy, c.Ret, c.Buy - c.Ret,
                If(grandNet <> 0, Math.Round((c.Buy - c.Ret) * 100D / grandNet, 2), 0D))
        Next
        If rows.Count > 0 Then
            ' The item count here is the number of distinct product ids across all lines, not the
            ' sum of the companies' counts. The share shows 100 whenever grandNet is not zero.
            Dim ri = grid.Rows.Add("الإجمالي (" & rows.Count.ToString() & " شركة)", _lines.Select(Function(l) l.ProductId).Distinct().Count(),
                                   rows.Sum(Function(c) c.Buy), rows.Sum(Function(c) c.Ret), grandNet,
                                   If(grandNet <> 0, 100D, 0D))
            PurchaseReportCommon.MarkTotalsRow(grid.Rows(ri))
        End If
    End Sub

#End Region

End Class

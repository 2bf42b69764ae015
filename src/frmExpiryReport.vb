' Builds a report of stock balances per warehouse, product and expiry month, up to a chosen number
' of months ahead and optionally including months already past. LoadReport runs one SQL Server
' query and stores the results in _rows. ShowRows then converts quantities and values to the
' chosen unit, orders them through SortedRows, fills the grid and refreshes the totals, so unit
' and sort changes reuse _rows without querying again. Printing turns the same sorted rows into
' typed lines, splits them into pages when printing begins, and DrawPage renders one page per
' call; _pages and _printPage carry the state between those calls. _thisMonth is set on each load
' and drives the query, the remaining-time text and the row colours.
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

''' <summary>
''' تقرير أصناف منتهية الصلاحية: يعرض رصيد كل مخزن لكل شهر صلاحية انتهى (صلاحية قبل
''' الشهر الحالي) أو لم ينته بعد (شهر الصلاحية أكبر من أو يساوي الشهر الحالي).
''' الرصيد = مجموع حركات المخزون (SignedQty بالوحدة الصغرى) لكل مخزن وصنف وشهر صلاحية،
''' للصلاحيات قبل بداية الشهر التالي لآخر شهر مختار.
''' </summary>
Public Class frmExpiryReport
    Inherits System.Windows.Forms.Form

    Private ReadOnly cmbWarehouse As New System.Windows.Forms.ComboBox With {.Width = 190, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly nudMonths As New System.Windows.Forms.NumericUpDown With {.Width = 60, .Minimum = 0, .Maximum = 120, .Value = 3, .TextAlign = HorizontalAlignment.Center}
    Private ReadOnly chkExpired As New System.Windows.Forms.CheckBox With {.Text = "يشمل المنتهي فعلاً", .AutoSize = True, .Checked = True}
    Private ReadOnly txtSearch As New System.Windows.Forms.TextBox With {.Width = 190}
    ''' <summary>
    ''' Items are filled in the constructor; the selected index + 1 is the unit level passed to
    ''' ProductUnitHelper by ShowRows.
    ''' </summary>
    Private ReadOnly cmbUnit As New System.Windows.Forms.ComboBox With {.Width = 100, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly cmbCompany As New System.Windows.Forms.ComboBox With {.Width = 190}
    Private ReadOnly cmbCategory As New System.Windows.Forms.ComboBox With {.Width = 150}
    Private ReadOnly cmbProductType As New System.Windows.Forms.ComboBox With {.Width = 130}
    Private ReadOnly rbCode As New System.Windows.Forms.RadioButton With {.Text = "كود الصنف", .AutoSize = True}
    Private ReadOnly rbName As New System.Windows.Forms.RadioButton With {.Text = "إسم الصنف", .AutoSize = True}
    Private ReadOnly rbCompany As New System.Windows.Forms.RadioButton With {.Text = "الشركة المنتجة", .AutoSize = True}
    Private ReadOnly rbExpiry As New System.Windows.Forms.RadioButton With {.Text = "تاريخ الصلاحية", .AutoSize = True, .Checked = True}
    Private ReadOnly rbQty As New System.Windows.Forms.RadioButton With {.Text = "الكمية", .AutoSize = True}
    Private ReadOnly chkAscending As New System.Windows.Forms.CheckBox With {.Text = "تصاعدي", .AutoSize = True, .Checked = True}
    Private ReadOnly btnSearch As New System.Windows.Forms.Button With {.Text = "بحث", .Width = 110, .Height = 32, .BackColor = Color.Gold, .FlatStyle = FlatStyle.Flat}
    ''' <summary>
    ''' Read-only grid. Each row's Tag holds its ExpiryRow, so the context menu and F2 work on the
    ''' underlying data rather than on cell text.
    ''' </summary>
    Private ReadOnly grid As New System.Windows.Forms.DataGridView With {
        .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
        .AllowUserToResizeRows = False, .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
        .MultiSelect = True, .BackgroundColor = Color.White, .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText}
    Private ReadOnly txtCount As New System.Windows.Forms.TextBox With {.Width = 80, .ReadOnly = True, .TextAlign = HorizontalAlignment.Center}
    Private ReadOnly txtQty As New System.Windows.Forms.TextBox With {.Width = 90, .ReadOnly = True, .TextAlign = HorizontalAlignment.Center}
    Private ReadOnly txtSales As New System.Windows.Forms.TextBox With {.Width = 120, .ReadOnly = True, .TextAlign = HorizontalAlignment.Center}
    Private ReadOnly txtCost As New System.Windows.Forms.TextBox With {.Width = 120, .ReadOnly = True, .TextAlign = HorizontalAlignment.Center}
    Private ReadOnly txtProfit As New System.Windows.Forms.TextBox With {.Width = 90, .ReadOnly = True, .TextAlign = HorizontalAlignment.Center}
    Private ReadOnly btnPrint As New System.Windows.Forms.Button With {.Text = "طباعة", .Width = 100, .Height = 32}
    Private ReadOnly btnExcel As New System.Windows.Forms.Button With {.Text = "تصدير Excel", .Width = 110, .Height = 32}
    Private ReadOnly btnClose As New System.Windows.Forms.Button With {.Text = "إغلاق", .Width = 100, .Height = 32}

    ''' <summary>
    ''' One result row for a warehouse, product and expiry month. The query fills the fields down to
    ''' CardSellingPrice, while Qty, CostValue, SalesValue and UnitName are recalculated by ShowRows
    ''' every time the unit changes.
    ''' </summary>
    Private Class ExpiryRow
        Public WarehouseId As Integer
        Public WarehouseName As String
        Public ProductId As Integer
        Public Code As String
        Public Name As String
        Public Company As String
        Public Supplier As String
        Public PurchaseDate As Date?
        Public ExpiryMonth As Date             ' أول يوم من شهر الصلاحية
        Public QtyBase As Decimal              ' الرصيد بالوحدة الصغرى
        Public Units As ProductUnitHelper.ProductUnitInfo
        Public CardCostPrice As Decimal
        Public CardSellingPrice As Decimal
        Public Qty As Decimal                  ' بالوحدة المختارة
        Public CostValue As Decimal
        Public SalesValue As Decimal
        Public UnitName As String
    End Class

    ''' <summary>
    ''' Last successful query result. It is replaced only when a load succeeds, so after a failed
    ''' query the previous rows stay on screen.
    ''' </summary>
    Private _rows As New List(Of ExpiryRow)
    ''' <summary>
    ''' First day of the current month. It is reset in LoadReport so that the query parameters,
    ''' LeftText and the row colours all compare against the same month.
    ''' </summary>
    Private _thisMonth As Date = New Date(Today.Year, Today.Month, 1)
    ''' <summary>
    ''' Filter description printed under the report title. It is rebuilt by each successful load.
    ''' </summary>
    Private _searchCaption As String = ""

    Public Sub New()
        Me.Text = "أصناف منتهية الصلاحية"
        Me.Size = New Size(1350, 760)
        Me.MinimumSize = New Size(1000, 560)
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Font = New Font("Tahoma", 9.5F)
        Me.BackColor = Color.White

        Dim lblTitle As New System.Windows.Forms.Label With {
            .Text = "تقرير أصناف منتهية الصلاحية", .Dock = DockStyle.Top, .Height = 44,
            .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font("Tahoma", 15.0F, FontStyle.Bold),
            .BackColor = Color.FromArgb(40, 70, 70), .ForeColor = Color.White}

        Dim panelTop As New System.Windows.Forms.FlowLayoutPanel With {
            .Dock = DockStyle.Top, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
            .Padding = New Padding(8, 6, 8, 4), .WrapContents = True, .BackColor = Color.FromArgb(245, 247, 250)}
        AddField(panelTop, "المخزن", cmbWarehouse)
        AddField(panelTop, "عدد شهور الصلاحية", nudMonths)
        chkExpired.Margin = New Padding(10, 8, 6, 4)
        panelTop.Controls.Add(chkExpired)
        AddField(panelTop, "الكود أو الإسم", txtSearch)
        AddField(panelTop, "الوحدة", cmbUnit)
        panelTop.SetFlowBreak(cmbUnit, True)
        AddField(panelTop, "الشركة المنتجة", cmbCompany)
        AddField(panelTop, "الفئة", cmbCategory)
        AddField(panelTop, "نوع الصنف", cmbProductType)
        panelTop.SetFlowBreak(cmbProductType, True)
        Dim lblOrder As New System.Windows.Forms.Label With {.Text = "ترتيب حسب", .AutoSize = True, .Margin = New Padding(10, 8, 6, 4), .Font = New Font("Tahoma", 9.5F, FontStyle.Bold)}
        panelTop.Controls.Add(lblOrder)
        For Each rb As System.Windows.Forms.Control In New Control() {rbCode, rbName, rbCompany, rbExpiry, rbQty, chkAscending}
            rb.Margin = New Padding(6, 8, 6, 4)
            panelTop.Controls.Add(rb)
        Next
        btnSearch.Margin = New Padding(24, 2, 4, 2)
        panelTop.Controls.Add(btnSearch)

        Dim panelTotals As New System.Windows.Forms.FlowLayoutPanel With {
            .Dock = DockStyle.Bottom, .Height = 42, .Padding = New Padding(8, 6, 8, 0), .BackColor = Color.FromArgb(245, 247, 250)}
        AddField(panelTotals, "عدد الأصناف", txtCount)
        AddField(panelTotals, "إجمالي الكمية", txtQty)
        AddField(panelTotals, "إجمالي البيع", txtSales)
        AddField(panelTotals, "التكلفة", txtCost)
        AddField(panelTotals, "الربحية %", txtProfit)

        Dim panelBottom As New System.Windows.Forms.FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 46, .Padding = New Padding(8, 6, 8, 0)}
        panelBottom.Controls.AddRange(New Control() {btnPrint, btnExcel, btnClose})

        ' WinForms docks the controls added last first. Adding the Fill grid first means it takes
        ' whatever space remains after the title and filters at the top and the buttons and totals
        ' at the bottom; panelBottom, added after panelTotals, ends up at the very bottom.
        Me.Controls.Add(grid)
        Me.Controls.Add(panelTotals)
        Me.Controls.Add(panelBottom)
        Me.Controls.Add(panelTop)
        Me.Controls.Add(lblTitle)

        BuildColumns()
        BuildRowMenu()
        ' The default unit is set before the SelectedIndexChanged handler is attached below, so
        ' construction does not trigger an empty ShowRows.
        cmbUnit.Items.AddRange(New Object() {"كبرى", "متوسطة", "صغرى"})
        cmbUnit.SelectedIndex = 0
        Me.AcceptButton = btnSearch

        AddHandler btnSearch.Click, Sub() LoadReport()
        AddHandler btnClose.Click, Sub() Me.Close()
        AddHandler btnExcel.Click, Sub() If grid.Rows.Count > 0 Then ModFunc.ExportExcel(grid)
        AddHandler btnPrint.Click, Sub() PrintReport()
        ' Unit and sort changes only redisplay _rows; a new database query happens only through
        ' the search button or Enter, which is the AcceptButton.
        AddHandler cmbUnit.SelectedIndexChanged, Sub() ShowRows()
        For Each chk As System.Windows.Forms.CheckBox In {chkAscending}
            AddHandler chk.CheckedChanged, Sub() ShowRows()
        Next
        For Each rb As System.Windows.Forms.RadioButton In {rbCode, rbName, rbCompany, rbExpiry, rbQty}
            ' CheckedChanged fires for both the radio button being cleared and the one being set,
            ' so the Checked test makes ShowRows run once per switch.
            AddHandler rb.CheckedChanged, Sub(s, e) If CType(s, RadioButton).Checked Then ShowRows()
        Next
        AddHandler grid.KeyDown, Sub(s, e)
                                     If e.KeyCode = Keys.F2 Then
                                         Dim it = CurrentItem()
                                         ' F2 opens the product card for the current grid row;
                                         ' e.Handled stops the grid from handling F2 itself.
                                         If it IsNot Nothing Then ProductDealingHelper.OpenProductCardForEdit(Me, it.ProductId)
                                         e.Handled = True
                                     End If
                                 End Sub
        ' A failure while loading warehouses only shows a message; the company, category and
        ' product type filters are still set up.
        AddHandler Me.Load, Sub()
                                Try
                                    WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbWarehouse, ModCS.cs, "")
                                Catch ex As Exception
                                    MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End Try
                                ReportProductFilters.SetupCompanyCombo(cmbCompany, ModCS.cs)
                                ReportProductFilters.SetupCategoryCombo(cmbCategory, ModCS.cs)
                                ReportProductFilters.SetupProductTypeCombo(cmbProductType)
                            End Sub
    End Sub

    ''' <summary>
    ''' Adds a bold caption label followed by its editor to a flow panel, so each caption stays next
    ''' to its control when the panel wraps.
    ''' </summary>
    Private Shared Sub AddField(panel As System.Windows.Forms.FlowLayoutPanel, caption As String, editor As System.Windows.Forms.Control)
        Dim lbl As New System.Windows.Forms.Label With {.Text = caption, .AutoSize = True, .Margin = New Padding(10, 8, 2, 4), .Font = New Font("Tahoma", 9.5F, FontStyle.Bold)}
        editor.Margin = New Padding(2, 4, 6, 4)
        panel.Controls.Add(lbl)
        panel.Controls.Add(editor)
    End Sub

    ''' <summary>
    ''' Creates the twelve grid columns in the order ShowRows passes values to Rows.Add; changing
    ''' one list means changing the other. The name column fills the leftover width.
    ''' </summary>
    Private Sub BuildColumns()
        grid.EnableHeadersVisualStyles = False
        grid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(70, 130, 180)
        grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9.5F, FontStyle.Bold)
        grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        grid.ColumnHeadersHeight = 34
        grid.RowTemplate.Height = 26
        AddColumn("colWarehouse", "المخزن", 120, "")
        AddColumn("colCode", "الكود", 80, "")
        AddColumn("colName", "إسم الصنف", 250, "")
        AddColumn("colCompany", "الشركة", 120, "")
        AddColumn("colUnit", "الوحدة", 65, "")
        AddColumn("colSupplier", "المورد", 130, "")
        AddColumn("colExpiry", "ت.الصلاحية", 85, "")
        AddColumn("colLeft", "المتبقي", 85, "")
        AddColumn("colQty", "الكمية", 70, "0.##")
        AddColumn("colSales", "إجمالي البيع", 100, "N2")
        AddColumn("colCost", "التكلفة", 100, "N2")
        AddColumn("colPurchase", "ت.الشراء", 125, "")
        grid.Columns("colName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        grid.Columns("colName").MinimumWidth = 180
        For Each c As String In {"colExpiry", "colLeft", "colPurchase", "colUnit"}
            grid.Columns(c).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Next
    End Sub

    ''' <summary>
    ''' A non-empty format marks a numeric column, which also gets centred. Sorting by header is
    ''' disabled because ordering comes only from SortedRows.
    ''' </summary>
    Private Sub AddColumn(columnName As String, header As String, columnWidth As Integer, format As String)
        Dim col As New DataGridViewTextBoxColumn With {.Name = columnName, .HeaderText = header, .Width = columnWidth, .SortMode = DataGridViewColumnSortMode.NotSortable}
        If format <> "" Then
            col.DefaultCellStyle.Format = format
            col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If
        grid.Columns.Add(col)
    End Sub

    ''' <summary>
    ''' Returns Nothing when there is no current row or its Tag is not an ExpiryRow.
    ''' </summary>
    Private Function CurrentItem() As ExpiryRow
        If grid.CurrentRow Is Nothing Then Return Nothing
        Return TryCast(grid.CurrentRow.Tag, ExpiryRow)
    End Function

#Region " منيو الكليك اليمين "

    ''' <summary>
    ''' Context menu for grid rows: edit the product card, or copy the selected rows without headers
    ''' (ClipboardCopyMode is set on the grid).
    ''' </summary>
    Private Sub BuildRowMenu()
        Dim ctx As New ContextMenuStrip With {.RightToLeft = RightToLeft.Yes}
        Dim miEdit As New ToolStripMenuItem("تعديل كارت الصنف") With {.ShortcutKeyDisplayString = "F2"}
        Dim miCopy As New ToolStripMenuItem("نسخ") With {.ShortcutKeyDisplayString = "Ctrl+C"}
        ' Shared by the Opening and Click lambdas: Opening records the product of the current row,
        ' and the edit item then opens that product.
        Dim pid As Integer = 0
        AddHandler miEdit.Click, Sub() ProductDealingHelper.OpenProductCardForEdit(Me, pid)
        AddHandler miCopy.Click, Sub()
                                     Dim content = grid.GetClipboardContent()
                                     If content IsNot Nothing Then Clipboard.SetDataObject(content)
                                 End Sub
        ctx.Items.AddRange(New ToolStripItem() {miEdit, miCopy})
        ' Cancelling when there is no current item keeps the menu from opening over an empty grid.
        AddHandler ctx.Opening, Sub(s, e)
                                     Dim it = CurrentItem()
                                     e.Cancel = (it Is Nothing)
                                     pid = If(it Is Nothing, 0, it.ProductId)
                                 End Sub
        grid.ContextMenuStrip = ctx
        ' A right-click makes the clicked row current so that Opening reads the right item. An
        ' already-selected row keeps the existing multi-selection, so Copy still copies every
        ' selected row; an unselected row replaces the selection.
        AddHandler grid.CellMouseDown, Sub(s, e)
                                           If e.Button <> MouseButtons.Right OrElse e.RowIndex < 0 Then Exit Sub
                                           Dim r As DataGridViewRow = grid.Rows(e.RowIndex)
                                           If Not r.Selected Then grid.ClearSelection()
                                           grid.CurrentCell = r.Cells(If(e.ColumnIndex >= 0, e.ColumnIndex, 0))
                                           r.Selected = True
                                       End Sub
    End Sub

#End Region

#Region " تحميل وبحث "

    ''' <summary>
    ''' Reads the filters, runs the balance query, and on success replaces _rows, rebuilds the
    ''' caption and calls ShowRows. On any error the message is shown and the previous rows are
    ''' kept.
    ''' </summary>
    Private Sub LoadReport()
        Dim whId As Integer? = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
        ' Only a specific warehouse is checked against the lock helper; with no warehouse selected
        ' (all) the query relies on the hidden-warehouse filter added to the SQL.
        If whId.HasValue AndAlso Not WarehouseLockHelper.EnsureWarehouseUnlocked(Me, whId, Nothing) Then Exit Sub
        _thisMonth = New Date(Today.Year, Today.Month, 1)
        Dim months As Integer = CInt(nudMonths.Value)
        Dim term As String = txtSearch.Text.Trim()
        Dim company As String = ReportProductFilters.SelectedCompany(cmbCompany)
        ' SelectedCompany returns Nothing for typed text that is not in the list, and an empty
        ' string for all companies; only Nothing stops the load.
        If company Is Nothing Then
            Windows.Forms.MessageBox.Show("الشركة المكتوبة مش موجودة في القائمة. اختار شركة من القائمة أو «الكل».", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbCompany.Focus()
            Exit Sub
        End If
        ' Index 0 is treated as no category filter, and any later item filters by its text.
        Dim category As String = If(cmbCategory.SelectedIndex > 0, Convert.ToString(cmbCategory.SelectedItem), "")
        Dim typeFilter As String = ReportProductFilters.ProductTypeFilterSql(Convert.ToString(cmbProductType.SelectedItem))
        ' The category name comes from the Category table and falls back to SubCategory.Category,
        ' trimmed, matching the joins added to the query.
        If category <> "" Then typeFilter &= " AND LTRIM(RTRIM(ISNULL(cat.CategoryName, ISNULL(sc.Category, N'')))) = @category "

        ' These defaults keep the query valid when the producer company schema is missing; the
        ' company then comes back as an empty string.
        Dim companyJoin As String = ""
        Dim companyCol As String = "N''"
        Dim rows As New List(Of ExpiryRow)
        Me.Cursor = Cursors.WaitCursor
        Try
            Using cn As New SqlConnection(ModCS.cs)
                cn.Open()
                ' شركة الإنتاج اللي على الأب = p.ProducerCompanyID (جدول Companies_Vendor)
                Using chk As New SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.Companies_Vendor','ID') IS NOT NULL AND COL_LENGTH('dbo.Companies_Vendor','Name') IS NOT NULL AND COL_LENGTH('dbo.Product','ProducerCompanyID') IS NOT NULL THEN 1 ELSE 0 END", cn)
                    ' The Companies_Vendor join is added only when the table and both referenced
                    ' columns, plus Product.ProducerCompanyID, exist in the connected database.
                    If CInt(chk.ExecuteScalar()) = 1 Then
                        companyJoin = " LEFT JOIN dbo.Companies_Vendor cv ON cv.ID = p.ProducerCompanyID "
                        companyCol = "RTRIM(ISNULL(cv.Name,N''))"
                    End If
                End Using
                ' The company condition is appended only after companyCol is known, so it compares
                ' against the joined producer name when that join exists.
                If company <> "" Then typeFilter &= " AND LTRIM(" & companyCol & ") = @company "
                ' The CTE bal sums SignedQty per warehouse, product and expiry month, where
                ' DATEADD/DATEDIFF truncates a date to the first of its month. HAVING drops nets
                ' at or below 0.0001, so fully consumed or negative batches never appear. The
                ' outer query adds product card data, keeps the warehouse master name and falls
                ' back to the name stored on the movement, and uses OUTER APPLY to take the latest
                ' non-deleted, non-suspended purchase line with the same expiry month for supplier
                ' and purchase date, which are NULL when none exists.
                Dim sql As String = ";WITH bal AS (
 SELECT m.WarehouseID, MAX(RTRIM(ISNULL(m.WarehouseName,N''))) AS MoveWarehouseName, m.ProductID,
  DATEADD(month, DATEDIFF(month, 0, m.ExpiryDate), 0) AS ExpiryMonth, SUM(m.SignedQty) AS Qty
 FROM dbo.StockMovement m
 WHERE m.ExpiryDate IS NOT NULL AND m.ExpiryDate < @limit AND (@wh IS NULL OR m.WarehouseID = @wh) " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "m.WarehouseID", Nothing) & "
 GROUP BY m.WarehouseID, m.ProductID, DATEADD(month, DATEDIFF(month, 0, m.ExpiryDate), 0)
 HAVING SUM(m.SignedQty) > 0.0001)
SELECT ISNULL(b.WarehouseID,0) AS WarehouseID, COALESCE(NULLIF(RTRIM(w.WarehouseName),N''), b.MoveWarehouseName, N'') AS WarehouseName,
 p.PID, RTRIM(ISNULL(p.ProductCode,'')) AS ProductCode, RTRIM(ISNULL(p.ProductName,'')) AS ProductName, " & companyCol & " AS Company,
 ISNULL(p.CostPrice,0) AS CostPrice, ISNULL(p.SellingPrice,0) AS SellingPrice,
 ISNULL(p.LargeUnitName,N'') AS LargeUnitName, ISNULL(p.MediumUnitName,N'') AS MediumUnitName, ISNULL(p.SmallUnitName,N'') AS SmallUnitName,
 ISNULL(p.LargeUnitQty,1) AS LargeUnitQty, ISNULL(p.MediumUnitQty,1) AS MediumUnitQty, ISNULL(p.SmallUnitQty,1) AS SmallUnitQty,
 b.ExpiryMonth, b.Qty, ISNULL(lp.SupplierName,N'') AS SupplierName, lp.PurchaseDate
FROM bal b
JOIN dbo.Product p ON p.PID = b.ProductID
LEFT JOIN dbo.Warehouses w ON w.WarehouseID = b.WarehouseID
" & companyJoin & " LEFT JOIN dbo.SubCategory sc ON sc.ID = p.SubCategoryID LEFT JOIN dbo.Category cat ON cat.CategoryID = sc.CategoryID 
OUTER APPLY (SELECT TOP 1 RTRIM(ISNULL(s.Name, N'')) AS SupplierName, st.[Date] AS PurchaseDate
  FROM dbo.Stock_Product sp JOIN dbo.Stock st ON st.ST_ID = sp.StockID LEFT JOIN dbo.Supplier s ON s.ID = st.SupplierID
  WHERE sp.ProductID = b.ProductID AND ISNULL(st.IsDeleted, 0) = 0 AND ISNULL(st.IsSuspended, 0) = 0
    AND sp.ExpiryDate IS NOT NULL AND DATEADD(month, DATEDIFF(month, 0, sp.ExpiryDate), 0) = b.ExpiryMonth
  ORDER BY st.[Date] DESC) lp
WHERE (@includeExpired = 1 OR b.ExpiryMonth >= @thisMonth) AND " & ProductDealingHelper.ProductVisibleSql("p") & "
  AND (@term = N'' OR RTRIM(p.ProductName) LIKE @termLike OR RTRIM(ISNULL(p.product_name_ar,N'')) LIKE @termLike OR RTRIM(ISNULL(p.ProductCode,'')) LIKE @termLike OR RTRIM(ISNULL(p.Barcode,'')) LIKE @termLike OR " & ProductBarcodeHelper.ProductBarcodeLikeSql("p", "@termLike") & ")" & typeFilter
                Using cmd As New SqlCommand(sql, cn)
                    ' @company and @category are always added; when their conditions were not
                    ' appended, SQL Server simply leaves them unused.
                    cmd.Parameters.Add("@company", SqlDbType.NVarChar, 200).Value = company
                    cmd.Parameters.Add("@category", SqlDbType.NVarChar, 200).Value = category
                    cmd.CommandTimeout = 180
                    ' Exclusive upper bound on the expiry date. For example, if today is 15 March
                    ' and months is 3, _thisMonth is 1 March and @limit is 1 July, which includes
                    ' March through June. With months = 0, @limit is 1 April, so only March and
                    ' earlier months qualify.
                    cmd.Parameters.Add("@limit", SqlDbType.DateTime).Value = _thisMonth.AddMonths(months + 1)
                    cmd.Parameters.Add("@thisMonth", SqlDbType.DateTime).Value = _thisMonth
                    ' NULL makes (@wh IS NULL OR ...) true for every warehouse; otherwise it
                    ' limits movements to the selected warehouse.
                    cmd.Parameters.Add("@wh", SqlDbType.Int).Value = If(whId.HasValue, CType(whId.Value, Object), DBNull.Value)
                    ' When set to 0, months before @thisMonth are filtered out after the balances
                    ' are computed, so expired balances are still calculated but not returned.
                    cmd.Parameters.Add("@includeExpired", SqlDbType.Int).Value = If(chkExpired.Checked, 1, 0)
                    cmd.Parameters.Add("@term", SqlDbType.NVarChar, 200).Value = term
                    ' The LIKE pattern comes from the shared search helper; when @term is empty,
                    ' the whole text condition is skipped.
                    cmd.Parameters.Add("@termLike", SqlDbType.NVarChar, 410).Value = ProductSearchHelper.BuildProductSearchPattern(term, True)
                    ' Reads the columns by their aliases. PurchaseDate is the only nullable one,
                    ' because the ISNULL and COALESCE wrappers in the SQL cover the rest.
                    Using rd As SqlDataReader = cmd.ExecuteReader()
                        While rd.Read()
                            rows.Add(New ExpiryRow With {
                                     .WarehouseId = CInt(rd("WarehouseID")), .WarehouseName = Convert.ToString(rd("WarehouseName")),
                                     .ProductId = CInt(rd("PID")), .Code = Convert.ToString(rd("ProductCode")),
                                     .Name = Convert.ToString(rd("ProductName")), .Company = Convert.ToString(rd("Company")),
                                     .Supplier = Convert.ToString(rd("SupplierName")),
                                     .PurchaseDate = If(Not IsDBNull(rd("PurchaseDate")), CType(CDate(rd("PurchaseDate")), Date?), Nothing),
                                     .ExpiryMonth = CDate(rd("ExpiryMonth")), .QtyBase = CDec(rd("Qty")),
                                     .CardCostPrice = CDec(rd("CostPrice")), .CardSellingPrice = CDec(rd("SellingPrice")),
                                     .Units = New ProductUnitHelper.ProductUnitInfo With {
                                         .LargeUnitName = Convert.ToString(rd("LargeUnitName")), .MediumUnitName = Convert.ToString(rd("MediumUnitName")),
                                         .SmallUnitName = Convert.ToString(rd("SmallUnitName")), .LargeUnitQty = CDec(rd("LargeUnitQty")),
                                         .MediumUnitQty = CDec(rd("MediumUnitQty")), .SmallUnitQty = CDec(rd("SmallUnitQty"))}})
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' The cursor is restored before the message box, and Exit Sub leaves _rows and the
            ' caption unchanged.
            Me.Cursor = Cursors.Default
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        Me.Cursor = Cursors.Default
        _rows = rows
        ' The caption lists the month horizon, whether expired months are included, and any
        ' company, category or product type filter; the product type is added only when an item
        ' after index 0 is chosen.
        _searchCaption = If(months = 0, "خلال الشهر الحالي", "خلال " & months.ToString() & " شهر") &
                         If(chkExpired.Checked, " (يشمل المنتهي)", "") &
                         If(company <> "", " ، الشركة: " & company, "") &
                         If(category <> "", " ، الفئة: " & category, "") &
                         If(cmbProductType.SelectedIndex > 0, " ، نوع الصنف: " & Convert.ToString(cmbProductType.SelectedItem), "")
        ' Fills the grid with the new rows, converted to the unit currently selected.
        ShowRows()
    End Sub

    ''' <summary>
    ''' Maps the combo index to a unit level from 1 to 3; no selection (-1) is treated as level 1.
    ''' </summary>
    Private Function SelectedUnitLevel() As Integer
        Return Math.Max(0, cmbUnit.SelectedIndex) + 1
    End Function

    ''' <summary>
    ''' Remaining-time text measured from _thisMonth. For example, an expiry month of June against a
    ''' current month of March gives (0 × 12) + (6 − 3) = 3 months; December of last year against
    ''' January gives a past month and the expired text.
    ''' </summary>
    Private Function LeftText(expiryMonth As Date) As String
        If expiryMonth < _thisMonth Then Return "منتهي"
        If expiryMonth = _thisMonth Then Return "هذا الشهر"
        Dim diff As Integer = (expiryMonth.Year - _thisMonth.Year) * 12 + (expiryMonth.Month - _thisMonth.Month)
        Return diff.ToString() & " شهر"
    End Function

    ''' <summary>
    ''' Always groups by warehouse name first, so each warehouse forms one contiguous block, which
    ''' BuildPrintLines depends on. Then it sorts by the selected key, ascending or descending, and
    ''' finally by product name ascending.
    ''' </summary>
    Private Function SortedRows() As List(Of ExpiryRow)
        Dim asc As Boolean = chkAscending.Checked
        Dim groupFirst As Func(Of ExpiryRow, Object)
        If rbCode.Checked Then
            groupFirst = Function(r) r.Code
        ElseIf rbName.Checked Then
            groupFirst = Function(r) r.Name
        ElseIf rbCompany.Checked Then
            groupFirst = Function(r) r.Company
        ElseIf rbQty.Checked Then
            ' Sorts by Qty in the current unit, which is valid because ShowRows updates Qty before
            ' it calls SortedRows.
            groupFirst = Function(r) r.Qty
        Else
            groupFirst = Function(r) r.ExpiryMonth
        End If
        Dim q = _rows.OrderBy(Function(r) r.WarehouseName)
        q = If(asc, q.ThenBy(groupFirst), q.ThenByDescending(groupFirst))
        Return q.ThenBy(Function(r) r.Name).ToList()
    End Function

    ''' <summary>
    ''' Recomputes the unit-dependent fields of every row, repaints the grid in sorted order with
    ''' colour bands, and refreshes the totals. Both loading and any unit or sort change call it.
    ''' </summary>
    Private Sub ShowRows()
        Dim level As Integer = SelectedUnitLevel()
        For Each r As ExpiryRow In _rows
            ' Factor from the selected level to the smallest unit. A non-positive factor is
            ' replaced by 1 so that the divisions below can never divide by zero.
            Dim f As Decimal = ProductUnitHelper.GetFactorToSmall(r.Units, level)
            If f <= 0 Then f = 1
            ' Cost and sales values always divide by the level-1 factor, because the card prices
            ' are applied per level-1 unit whatever unit is displayed. Example: QtyBase 30,
            ' level-1 factor 12 and CardCostPrice 60 give 30 / 12 × 60 = 150.
            Dim f1 As Decimal = ProductUnitHelper.GetFactorToSmall(r.Units, 1)
            If f1 <= 0 Then f1 = 1
            ' Example: QtyBase 30 with a selected-level factor of 12 shows Qty 2.5.
            r.Qty = Math.Round(r.QtyBase / f, 4)
            r.CostValue = Math.Round((r.QtyBase / f1) * r.CardCostPrice, 2)
            r.SalesValue = Math.Round((r.QtyBase / f1) * r.CardSellingPrice, 2)
            r.UnitName = ProductUnitHelper.GetUnitNameByLevel(r.Units, level)
        Next

        ' SuspendLayout and ResumeLayout group the clear and re-add into one layout pass.
        grid.SuspendLayout()
        grid.Rows.Clear()
        For Each r As ExpiryRow In SortedRows()
            Dim idx As Integer = grid.Rows.Add(r.WarehouseName, r.Code, r.Name, r.Company, r.UnitName, r.Supplier,
                                               r.ExpiryMonth.ToString("yyyy/MM"), LeftText(r.ExpiryMonth),
                                               r.Qty, r.SalesValue, r.CostValue,
                                               If(r.PurchaseDate.HasValue, r.PurchaseDate.Value.ToString("yyyy/MM/dd hh:mm tt"), ""))
            Dim gridRow As DataGridViewRow = grid.Rows(idx)
            ' The Tag is what CurrentItem reads back for F2 and the context menu.
            gridRow.Tag = r
            ' Colour bands: red for months before the current one, orange for the current month,
            ' pale yellow for the next three months (up to _thisMonth + 3); later months keep the
            ' default colour.
            If r.ExpiryMonth < _thisMonth Then
                gridRow.DefaultCellStyle.BackColor = Color.FromArgb(255, 205, 205)
                gridRow.DefaultCellStyle.ForeColor = Color.Firebrick
            ElseIf r.ExpiryMonth = _thisMonth Then
                gridRow.DefaultCellStyle.BackColor = Color.FromArgb(255, 224, 178)
            ElseIf r.ExpiryMonth <= _thisMonth.AddMonths(3) Then
                gridRow.DefaultCellStyle.BackColor = Color.FromArgb(255, 248, 210)
            End If
        Next
        grid.ResumeLayout()

        UpdateTotals()
    End Sub

    Private Sub UpdateTotals()
        ' Counts distinct products, so one product held in two warehouses or with two expiry
        ' months counts once.
        txtCount.Text = _rows.Select(Function(r) r.ProductId).Distinct().Count().ToString("N0")
        ' Sums Qty as converted to the unit selected for each row.
        txtQty.Text = _rows.Sum(Function(r) r.Qty).ToString("0.##")
        Dim sales As Decimal = _rows.Sum(Function(r) r.SalesValue)
        Dim cost As Decimal = _rows.Sum(Function(r) r.CostValue)
        txtSales.Text = sales.ToString("N2")
        txtCost.Text = cost.ToString("N2")
        txtProfit.Text = ProfitText(sales, cost)
    End Sub

    ''' <summary>
    ''' Profit as a percentage of sales, formatted to two decimals. Example: sales 200 and cost 150
    ''' give (200 − 150) / 200 × 100 = 25.00 %. Zero sales gives 0.00 % and avoids a division by
    ''' zero.
    ''' </summary>
    Private Shared Function ProfitText(sales As Decimal, cost As Decimal) As String
        Return (If(sales <> 0, ((sales - cost) / sales * 100D).ToString("0.00"), "0.00")) & " %"
    End Function

#End Region

#Region " طباعة "

    ''' <summary>
    ''' Kinds of printed line. LineHeight gives each kind its fixed height, and DrawPage picks its
    ''' drawing style from the kind.
    ''' </summary>
    Private Enum LineKind
        GroupTitle
        ColumnHeader
        Row
        Subtotal
        GrandTotal
        Gap
    End Enum

    ''' <summary>
    ''' One printed line: Text holds a group title, and Cells holds either the nine table cells or
    ''' the ten label/value summary cells.
    ''' </summary>
    Private Class PrintLine
        Public Kind As LineKind
        Public Text As String
        Public Cells As String()
        Public Sub New(kindValue As LineKind, Optional textValue As String = "", Optional cellsValue As String() = Nothing)
            Me.Kind = kindValue
            Me.Text = textValue
            Me.Cells = cellsValue
        End Sub
    End Class

    ''' <summary>
    ''' These three arrays are indexed in parallel by column and must keep the same length as the
    ''' cells built in BuildPrintLines. Widths are relative and are scaled to the page width in
    ''' DrawPage, and PrintIsText false marks the numeric quantity and cost columns.
    ''' </summary>
    Private Shared ReadOnly PrintHeaders As String() = {"الكود", "إسم الصنف", "الشركة", "الوحدة", "المورد", "ت.الصلاحية", "الكمية", "التكلفة", "ت.الشراء"}
    Private Shared ReadOnly PrintWidths As Single() = {52.0F, 160.0F, 85.0F, 42.0F, 85.0F, 66.0F, 46.0F, 62.0F, 90.0F}
    Private Shared ReadOnly PrintIsText As Boolean() = {True, True, True, True, True, True, False, False, True}
    ''' <summary>
    ''' Space kept at the top of every page for the header. DrawPage uses about 70 units of it, then
    ''' jumps to area.Top + 78 before drawing lines.
    ''' </summary>
    Private Const PageHeaderHeight As Single = 78.0F
    ''' <summary>
    ''' Filled during BeginPrint and read by DrawPage; _printPage is the index of the next page to
    ''' draw.
    ''' </summary>
    Private _pages As List(Of List(Of PrintLine))
    Private _printPage As Integer
    Private _printCompanyName As String = ""

    ''' <summary>
    ''' Heights in page units. Paginate and DrawPage both use these values, so changing one changes
    ''' both the layout and the page breaks.
    ''' </summary>
    Private Shared Function LineHeight(kind As LineKind) As Single
        Select Case kind
            Case LineKind.GroupTitle : Return 30.0F
            Case LineKind.ColumnHeader : Return 20.0F
            Case LineKind.Row : Return 17.0F
            Case LineKind.Subtotal : Return 24.0F
            Case LineKind.GrandTotal : Return 26.0F
            Case Else : Return 10.0F
        End Select
    End Function

    ''' <summary>
    ''' Ten cells in label/value pairs; DrawPage draws the even indexes as labels and the odd
    ''' indexes as boxed values.
    ''' </summary>
    Private Function SummaryCells(count As Integer, qty As Decimal, sales As Decimal, cost As Decimal) As String()
        Return {"عدد الأصناف", count.ToString("N0"), "الكمية", qty.ToString("0.##"),
                "إجمالي البيع", sales.ToString("N2"), "التكلفة", cost.ToString("N2"),
                "الربحية", ProfitText(sales, cost)}
    End Function

    ''' <summary>
    ''' Flattens the sorted rows into a title, a column header, item rows, a subtotal and a gap per
    ''' warehouse, and ends with one grand total over all of _rows. It uses the Qty and values last
    ''' computed by ShowRows, so the printout follows the unit currently selected.
    ''' </summary>
    Private Function BuildPrintLines() As List(Of PrintLine)
        Dim lines As New List(Of PrintLine)()
        Dim sorted As List(Of ExpiryRow) = SortedRows()
        ' GroupBy keeps the order in which keys first appear, and SortedRows already groups by
        ' warehouse name, so each warehouse yields exactly one group.
        For Each whGroup In sorted.GroupBy(Function(r) r.WarehouseName)
            Dim items As List(Of ExpiryRow) = whGroup.ToList()
            lines.Add(New PrintLine(LineKind.GroupTitle, If(whGroup.Key = "", "بدون مخزن", whGroup.Key)))
            lines.Add(New PrintLine(LineKind.ColumnHeader, cellsValue:=PrintHeaders))
            For Each r In items
                lines.Add(New PrintLine(LineKind.Row, cellsValue:={r.Code, r.Name, r.Company, r.UnitName, r.Supplier,
                                                                   r.ExpiryMonth.ToString("yyyy/M"), r.Qty.ToString("0.##"),
                                                                   r.CostValue.ToString("N2"),
                                                                   If(r.PurchaseDate.HasValue, r.PurchaseDate.Value.ToString("dd/MM/yyyy  hh:mmtt"), "")}))
            Next
            lines.Add(New PrintLine(LineKind.Subtotal, cellsValue:=SummaryCells(items.Select(Function(r) r.ProductId).Distinct().Count(),
                                                                                 items.Sum(Function(r) r.Qty), items.Sum(Function(r) r.SalesValue),
                                                                                 items.Sum(Function(r) r.CostValue))))
            lines.Add(New PrintLine(LineKind.Gap))
        Next
        ' The grand total uses the same distinct-product count as the screen totals, so it can be
        ' lower than the sum of the subtotals when a product appears in several warehouses.
        lines.Add(New PrintLine(LineKind.GrandTotal, "", SummaryCells(_rows.Select(Function(r) r.ProductId).Distinct().Count(),
                                                                       _rows.Sum(Function(r) r.Qty), _rows.Sum(Function(r) r.SalesValue),
                                                                       _rows.Sum(Function(r) r.CostValue))))
        Return lines
    End Function

    ''' <summary>
    ''' Splits the lines into pages that each fit within usableHeight. The pages list itself has no
    ''' header space; DrawPage adds that.
    ''' </summary>
    Private Function Paginate(lines As List(Of PrintLine), usableHeight As Single) As List(Of List(Of PrintLine))
        Dim pages As New List(Of List(Of PrintLine))()
        Dim current As New List(Of PrintLine)()
        Dim used As Single = 0.0F
        Dim currentGroupTitle As String = ""
        For i As Integer = 0 To lines.Count - 1
            Dim ln = lines(i)
            If ln.Kind = LineKind.GroupTitle Then currentGroupTitle = ln.Text
            Dim h As Single = LineHeight(ln.Kind)
            ' A group title reserves room for itself, its column header and two rows (30 + 20 + 17
            ' × 2 = 84), so a warehouse title is never left alone at the bottom of a page. Only
            ' the real height (30) is added to used.
            If ln.Kind = LineKind.GroupTitle Then h += LineHeight(LineKind.ColumnHeader) + LineHeight(LineKind.Row) * 2.0F
            ' مش هنبدأ الصفحة بفراغ
            If ln.Kind = LineKind.Gap AndAlso used = 0 Then
                Continue For
            End If
            ' A page is closed only if it already has content, so a single line taller than the
            ' page still gets placed instead of looping.
            If used + h > usableHeight AndAlso current.Count > 0 Then
                pages.Add(current)
                current = New List(Of PrintLine)()
                used = 0.0F
                ' A gap that would start a new page is dropped.
                If ln.Kind = LineKind.Gap Then Continue For
                ' الصفحة الجديدة لازم تبدأ بعنوان المخزن واسم كولم الجدول
                If ln.Kind = LineKind.Row OrElse ln.Kind = LineKind.Subtotal Then
                    ' Only a break caused by a row or subtotal repeats the title with a
                    ' continuation marker and the header. A break at a group title needs nothing
                    ' extra, since its own header follows. A grand total that overflows starts a
                    ' page on its own.
                    current.Add(New PrintLine(LineKind.GroupTitle, currentGroupTitle & " (تابع)"))
                    current.Add(New PrintLine(LineKind.ColumnHeader, cellsValue:=PrintHeaders))
                    used += LineHeight(LineKind.GroupTitle) + LineHeight(LineKind.ColumnHeader)
                End If
            End If
            ' Example with usableHeight 1011: if used is 1000 and a row (17) arrives, 1017 > 1011,
            ' so the row goes on a new page after the 50 units of title and header, leaving used
            ' at 67.
            current.Add(ln)
            used += LineHeight(ln.Kind)
        Next
        If current.Count > 0 Then pages.Add(current)
        Return pages
    End Function

    ''' <summary>
    ''' Does nothing when there are no rows. Otherwise it loads the company name for the header,
    ''' sets up an A4 portrait document on the saved report printer if it is installed, and shows a
    ''' print preview. Pagination happens inside BeginPrint.
    ''' </summary>
    Private Sub PrintReport()
        If _rows.Count = 0 Then Exit Sub
        Try
            Using cn As New SqlConnection(ModCS.cs)
                ' The first company row by ID supplies the header name; any failure leaves it
                ' empty instead of stopping the print.
                Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL(CompanyName,N'')) FROM dbo.Company ORDER BY ID", cn)
                    cn.Open()
                    _printCompanyName = Convert.ToString(cmd.ExecuteScalar())
                End Using
            End Using
        Catch
            _printCompanyName = ""
        End Try
        Try
            Using doc As New PrintDocument()
                doc.DocumentName = "أصناف منتهية الصلاحية"
                Dim printerName As String = ""
                ' A failure reading the saved printer name is ignored, leaving the system default
                ' printer.
                Try : printerName = CompanySettingsHelper.GetPersistedReportPrinterName() : Catch : End Try
                ' The saved name is used only if it matches an installed printer; otherwise
                ' PrinterSettings keeps the default printer.
                If printerName <> "" AndAlso Printing.PrinterSettings.InstalledPrinters.Cast(Of String)().Contains(printerName) Then doc.PrinterSettings.PrinterName = printerName
                ' Keep layout on standard A4 portrait across devices.
                Dim a4 As Printing.PaperSize = Nothing
                ' Uses the printer's own A4 entry when it lists one. Otherwise it falls back to a
                ' custom 827 × 1169 size, in hundredths of an inch.
                Try : a4 = doc.PrinterSettings.PaperSizes.Cast(Of Printing.PaperSize)().FirstOrDefault(Function(p) p.Kind = Printing.PaperKind.A4) : Catch : End Try
                doc.DefaultPageSettings.PaperSize = If(a4, New Printing.PaperSize("A4", 827, 1169))
                doc.DefaultPageSettings.Landscape = False
                doc.DefaultPageSettings.Margins = New Printing.Margins(30, 30, 30, 30)
                ' BeginPrint runs for the preview render and again for any print started from it.
                ' Rebuilding the pages and resetting _printPage to 0 makes each run start at page
                ' 1.
                AddHandler doc.BeginPrint, Sub(s, args)
                                                ' Example for A4 portrait: 1169 − 30 − 30 − 78 − 20
                                                ' = 1011 units available for lines on each page.
                                                Dim usableHeight As Single = doc.DefaultPageSettings.Bounds.Height - doc.DefaultPageSettings.Margins.Top - doc.DefaultPageSettings.Margins.Bottom - PageHeaderHeight - 20.0F
                                                _pages = Paginate(BuildPrintLines(), usableHeight)
                                                _printPage = 0
                                            End Sub
                ' PrintPage is raised once per page until DrawPage sets HasMorePages to False.
                AddHandler doc.PrintPage, AddressOf DrawPage

                Using preview As New PrintPreviewDialog()
                    preview.Document = doc
                    preview.UseAntiAlias = True
                    preview.WindowState = FormWindowState.Maximized
                    preview.Text = "معاينة الطباعة — " & doc.PrinterSettings.PrinterName
                    preview.ShowDialog(Me)
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show("تعذرت الطباعة: " & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' True when any character falls in the Unicode Arabic block, U+0600 to U+06FF (1536 to 1791);
    ''' DrawPage uses this to choose right- or left-aligned text.
    ''' </summary>
    Private Shared Function HasArabic(value As String) As Boolean
        Return Not String.IsNullOrEmpty(value) AndAlso value.Any(Function(ch) ch >= ChrW(1536) AndAlso ch <= ChrW(1791))
    End Function

    ''' <summary>
    ''' Draws the header, then the lines of the page at _printPage, advancing y by each line's fixed
    ''' height, then the page footer. It advances _printPage and reports whether more pages remain.
    ''' </summary>
    Private Sub DrawPage(sender As Object, e As PrintPageEventArgs)
        Dim g = e.Graphics
        Dim area = e.MarginBounds
        Dim p As List(Of PrintLine) = _pages(_printPage)
        ' Incrementing before drawing makes _printPage the 1-based number of this page, which the
        ' footer then shows directly.
        _printPage += 1
        ' Scales the relative widths (total 648) to the printable width; columns are laid out from
        ' the right edge leftward to match right-to-left reading.
        Dim colScale As Single = area.Width / PrintWidths.Sum()
        Using fontCompany As New Font("Tahoma", 14.0F, FontStyle.Bold),
    fontMeta As New Font("Tahoma", 10.0F, FontStyle.Bold),
    fontTitle As New Font("Tahoma", 12.0F, FontStyle.Bold),
    fontSmall As New Font("Tahoma", 7.0F),
    fontCell As New Font("Tahoma", 7.5F),
    fontBold As New Font("Tahoma", 8.0F, FontStyle.Bold),
    rh As New StringFormat() With {.FormatFlags = StringFormatFlags.DirectionRightToLeft Or StringFormatFlags.NoWrap, .Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter},
    lh As New StringFormat() With {.FormatFlags = StringFormatFlags.DirectionRightToLeft Or StringFormatFlags.NoWrap, .Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter},
    lc As New StringFormat() With {.FormatFlags = StringFormatFlags.NoWrap, .Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter},
    cc As New StringFormat() With {.FormatFlags = StringFormatFlags.NoWrap, .Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter},
    rc As New StringFormat() With {.FormatFlags = StringFormatFlags.NoWrap, .Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center},
    cellPen As New Pen(Color.Black, 0.6F),
    shadowPen As New Pen(Color.Black, 1.4F),
    headerBrush As New SolidBrush(Color.FromArgb(225, 225, 225))

            Dim y As Single = area.Top
            ' Header: company right and date left on line 1, centered title on line 2.
            g.DrawString(_printCompanyName, fontMeta, Brushes.Black, New RectangleF(area.Left, y, area.Width, 18.0F), lh)
            g.DrawString(DateTime.Now.ToString("yyyy/MM/dd HH:mm"), fontSmall, Brushes.Black, New RectangleF(area.Left, y, 150.0F, 18.0F), lc)
            y += 20
            g.DrawString("أصناف منتهية الصلاحية", fontCompany, Brushes.Black, New RectangleF(area.Left, y, area.Width, 26.0F), rh)
            y += 28.0F
            Using dashedPen As New Pen(Color.Black, 1.0F) With {.DashStyle = Drawing2D.DashStyle.Dash}
                g.DrawLine(dashedPen, area.Left + area.Width * 0.3F, y, area.Right - area.Width * 0.3F, y)
                g.DrawLine(dashedPen, area.Left + area.Width * 0.3F, y + 3, area.Right - area.Width * 0.3F, y + 3)
            End Using
            y += 6
            g.DrawString(_searchCaption, fontSmall, Brushes.Black, New RectangleF(area.Left, y, area.Width, 16.0F), rh)
            ' Starts the lines at the fixed header offset, whatever the header actually used.
            y = area.Top + PageHeaderHeight

            ' Compact tree style: warehouse pill / table header / item rows / subtotal / grand total

            For Each ln In p
                Dim h As Single = LineHeight(ln.Kind)
                Select Case ln.Kind
                    Case LineKind.GroupTitle
                        ' The title box is at least 200 units wide, or the text width plus 40. A
                        ' black rectangle offset 3 units left and down, drawn before the white
                        ' box, gives it a drop shadow.
                        Dim pillW As Single = Math.Max(200.0F, g.MeasureString(ln.Text, fontTitle).Width + 40.0F)
                        Dim pill As New RectangleF(area.Left + (area.Width - pillW) / 2.0F, y + 3, pillW, h - 8.0F)
                        g.FillRectangle(Brushes.Black, pill.X - 3.0F, pill.Y + 3, pill.Width, pill.Height)
                        g.FillRectangle(Brushes.White, pill)
                        g.DrawRectangle(shadowPen, pill.X, pill.Y, pill.Width, pill.Height)
                        g.DrawString(ln.Text, fontTitle, Brushes.Black, pill, rh)

                    Case LineKind.ColumnHeader, LineKind.Row
                        ' Cell 0 is the rightmost column, so xx moves left by each scaled width.
                        Dim xx As Single = area.Right
                        For ci = 0 To PrintWidths.Length - 1
                            Dim cw As Single = PrintWidths(ci) * colScale
                            Dim rect As New RectangleF(xx - cw, y, cw, h)
                            If ln.Kind = LineKind.ColumnHeader Then g.FillRectangle(headerBrush, rect)
                            g.DrawRectangle(cellPen, rect.X, rect.Y, rect.Width, rect.Height)
                            Dim tr As New RectangleF(rect.X + 2.0F, rect.Y, rect.Width - 4.0F, rect.Height)
                            ' A missing cell prints as empty text.
                            Dim cText As String = If(ln.Cells(ci), "")
                            If ln.Kind = LineKind.ColumnHeader Then
                                g.DrawString(cText, fontBold, Brushes.Black, tr, rh)
                            ElseIf Not PrintIsText(ci) Then
                                g.DrawString(cText, fontCell, Brushes.Black, tr, rc) ' أرقام (كمية/تكلفة) يمين
                            ElseIf ci = 5 OrElse ci = 8 Then
                                g.DrawString(cText, fontCell, Brushes.Black, tr, cc) ' ت.الصلاحية / ت.الشراء وسط
                            ElseIf HasArabic(cText) Then
                                g.DrawString(cText, fontCell, Brushes.Black, tr, lh) ' نص عربي يمين
                            Else
                                g.DrawString(cText, fontCell, Brushes.Black, tr, lc) ' نص لاتيني يسار
                            End If
                            xx -= cw
                        Next

                    Case LineKind.Subtotal, LineKind.GrandTotal
                        ' The width is split evenly among the summary cells; with the ten cells
                        ' from SummaryCells, each takes a tenth of the page.
                        Dim cellW As Single = CSng(area.Width / ln.Cells.Length)
                        Dim by As Single = y + 3
                        Dim dh As Single = h - 6
                        If ln.Kind = LineKind.GrandTotal Then
                            Using grandLinePen As New Pen(Color.Black, 1.0F) With {.DashStyle = Drawing2D.DashStyle.Dash}
                                g.DrawLine(grandLinePen, area.Left + area.Width * 0.25F, y, area.Right - area.Width * 0.25F, y)
                            End Using
                        End If
                        For s = 0 To ln.Cells.Length - 1
                            Dim btn As New RectangleF(area.Right - CSng(s + 1) * cellW, by, cellW, dh)
                            ' Even indexes are labels, shaded and outlined only in the grand
                            ' total; odd indexes are values drawn inside an inset box with the
                            ' thicker pen.
                            If s Mod 2 = 0 Then
                                If ln.Kind = LineKind.GrandTotal Then
                                    g.FillRectangle(headerBrush, btn)
                                    g.DrawRectangle(cellPen, btn.X, btn.Y, btn.Width, btn.Height)
                                End If
                                g.DrawString(ln.Cells(s), fontBold, Brushes.Black, btn, rh)
                            Else
                                g.DrawRectangle(shadowPen, btn.X + 2.0F, btn.Y, btn.Width - 4.0F, btn.Height)
                                g.DrawString(ln.Cells(s), fontBold, Brushes.Black, btn, cc)
                            End If
                        Next
                End Select
                y += h
            Next

            ' For example, the footer reads page 2 of 5 on the second call, because _printPage was
            ' already incremented.
            g.DrawString("صفحة " & _printPage.ToString() & " من " & _pages.Count.ToString(), fontSmall, Brushes.Black, New RectangleF(area.Left, area.Bottom - 14, area.Width, 14.0F), rh)
            ' Stops once the last page in _pages has been drawn.
            e.HasMorePages = _printPage < _pages.Count
        End Using
    End Sub

#End Region

End Class

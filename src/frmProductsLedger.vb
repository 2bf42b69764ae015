' Builds a sales-by-product report form that can also list slow-moving (stagnant) stock, and
' pushes selected products into a shortage notebook. The filter controls feed two SQL builders:
' LoadSummaryData ranks sold products, and LoadStagnantData lists stocked products whose sales
' fall at or under a threshold. Both fill the grid and tag each row with a UnitDisplayValues
' holding raw quantities and unit info. ApplyDisplayUnit reads those tags to rescale the quantity
' columns to the chosen unit, then UpdateSummary totals the grid. A right-click menu reads the
' same row tags to find product IDs for the shortage notebook and for editing the product card.
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class frmProductsLedger

    ''' <summary>
    ''' Attached to each grid row's Tag. It keeps the quantities exactly as the query returned them,
    ''' so the display unit can be changed again and again without compounding earlier rounding. It
    ''' also supplies the product ID used by the context menu.
    ''' </summary>
    Private Class UnitDisplayValues
        Public ProductID As Integer
        Public SalesQty As Decimal
        Public StockQty As Decimal
        Public Units As ProductUnitHelper.ProductUnitInfo
    End Class

    ''' <summary>
    ''' Codes for the stagnant metric. GetSelectedStagnantMetric returns one of them, and
    ''' LoadStagnantData uses it to pick the column that is compared with the threshold and sorted
    ''' on.
    ''' </summary>
    Private Const StagnantMetricSalesQty As Integer = 0
    Private Const StagnantMetricSalesCount As Integer = 1
    ''' <summary>
    ''' Placed first in both filter combos. GetSelectedProductTypeFilter and
    ''' GetSelectedCategoryNameFilter turn it into an empty string, which the SQL treats as "no
    ''' filter".
    ''' </summary>
    Private Const AllCategoriesText As String = "الكل"
    ''' <summary>
    ''' These five texts are both the combo items and the literals inlined into
    ''' BuildProductTypeFilterSql, so a filter only matches when the combo text equals one of them
    ''' exactly.
    ''' </summary>
    Private Const ProductTypeNormal As String = "عادي"
    Private Const ProductTypeService As String = "صنف خدمة"
    Private Const ProductTypeDrug As String = "صنف جدول"
    Private Const ProductTypeCold As String = "صنف ثلاجة"
    Private Const ProductTypeShort As String = "صنف نواقص"

    ' Context menu on the grid (sales ledger rows)
    Private shortageMenu As ContextMenuStrip
    ''' <summary>
    ''' Row under the last right mouse-down, or -1 when the menu was not opened from a grid row.
    ''' Opening resets it to -1 after reading it.
    ''' </summary>
    Private _menuRowIndex As Integer = -1
    ''' <summary>
    ''' Product captured when the menu opens, so the edit item acts on that product even if the
    ''' selection moves while the menu is showing.
    ''' </summary>
    Private _menuProductId As Integer = 0

    Private Sub ApplyDisplayUnit()
        ' The combo index is zero-based, but the unit index passed to the helper starts at 1. A
        ' missing selection (-1) is clamped so it falls back to unit 1.
        Dim targetIndex As Integer = Math.Max(0, cmbDisplayUnit.SelectedIndex) + 1

        For Each row As DataGridViewRow In dgw.Rows
            Dim values = TryCast(row.Tag, UnitDisplayValues)
            If values Is Nothing Then Continue For

            Dim factor = ProductUnitHelper.GetFactorToSmall(values.Units, targetIndex)
            ' A zero or negative factor would divide by zero or flip signs, so it is treated as 1
            ' and the raw quantity is shown unchanged.
            If factor <= 0 Then factor = 1

            ' Worked example: 30 small units sold with a factor of 12 shows 2.5. Rounding to 4
            ' places matches the "0.####" column format.
            row.Cells("Column4").Value = Math.Round(values.SalesQty / factor, 4)   ' كمية البيع
            row.Cells("Column8").Value = Math.Round(values.StockQty / factor, 4)   ' الرصيد الحالي
        Next

        ' Totals are recomputed after every rescale because the quantity total sums the displayed,
        ' converted values.
        UpdateSummary()
    End Sub

    Private Sub cmbDisplayUnit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDisplayUnit.SelectedIndexChanged
        ' Skips selection changes raised before the window exists, such as designer-set
        ' properties, when the grid has no tagged rows yet.
        If Not Me.IsHandleCreated Then Exit Sub
        ApplyDisplayUnit()
    End Sub

    Private Sub frmProductsLedger_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.WindowState = FormWindowState.Maximized
        ' The filter combos are filled before the grid and menu are set up. ClearCurrentView runs
        ' last, so the form opens with an empty grid and no automatic query.
        ApplyArabicCaptions()
        LoadWarehouseFilter()
        LoadCategoryFilter()
        LoadCompanyFilter()

        ' A picker still holding a very early default value is moved to 1 January of the current
        ' year, the same start ResetFilters uses.
        If dtpDateFrom.Value.Year < 2000 Then
            dtpDateFrom.Value = New Date(Today.Year, 1, 1)
        End If

        dtpDateTo.Value = DateTime.Now
        ToggleStagnantFilter()
        ConfigureGridColumns()
        SetupAddToShortageMenu()
        ClearCurrentView()
    End Sub

#Region "Add to shortage notebook (right click)"

    Private Sub SetupAddToShortageMenu()
        ' Makes setup run only once, so a second call cannot add duplicate menu items or handlers.
        If shortageMenu IsNot Nothing Then Exit Sub
        ' Multi-row, full-row selection lets several products be sent to the shortage notebook in
        ' one action.
        dgw.MultiSelect = True
        dgw.SelectionMode = DataGridViewSelectionMode.FullRowSelect

        shortageMenu = New ContextMenuStrip With {.RightToLeft = RightToLeft.Yes}
        Dim miAdd As New ToolStripMenuItem("إضافة لكشكول النواقص")
        AddHandler miAdd.Click, Sub() AddSelectedToShortageNotebook()
        shortageMenu.Items.Add(miAdd)

        Dim miEdit As New ToolStripMenuItem("تعديل كارت الصنف")
        AddHandler miEdit.Click, Sub() EditCurrentLedgerProductCard()
        shortageMenu.Items.Add(miEdit)

        ' Runs each time the menu is about to show. It cancels the menu when no tagged row is
        ' selected, shows the count in the add item when more than one product is selected, and
        ' captures the single product for editing.
        AddHandler shortageMenu.Opening,
            Sub(sender As Object, e As CancelEventArgs)
                Dim selectedCount = GetSelectedLedgerProductIds().Count
                e.Cancel = (selectedCount = 0)
                miAdd.Text = If(selectedCount > 1,
                                "إضافة " & selectedCount.ToString() & " صنف لكشكول النواقص",
                                "إضافة لكشكول النواقص")
                _menuProductId = GetCurrentLedgerProductId()
                ' Cleared after use so a later keyboard-opened menu falls back to the grid's
                ' current row instead of a stale mouse row.
                _menuRowIndex = -1
                miEdit.Enabled = (_menuProductId > 0)
            End Sub

        dgw.ContextMenuStrip = shortageMenu

        ' The right mouse-down comes before the menu opens. A right-click on an unselected row
        ' replaces the selection with that row, while a right-click inside an existing
        ' multi-selection keeps it, so the whole group can be added at once.
        AddHandler dgw.CellMouseDown,
          Sub(sender As Object, e As DataGridViewCellMouseEventArgs)
              If e.Button <> MouseButtons.Right OrElse e.RowIndex < 0 Then Exit Sub
              _menuRowIndex = e.RowIndex
              If Not dgw.Rows(e.RowIndex).Selected Then
                  dgw.ClearSelection()
                  dgw.Rows(e.RowIndex).Selected = True
                  If e.ColumnIndex >= 0 Then dgw.CurrentCell = dgw.Rows(e.RowIndex).Cells(e.ColumnIndex)
              End If
          End Sub
    End Sub

    ''' <summary>
    ''' Collects distinct positive product IDs from the selected rows' tags. Rows without a
    ''' UnitDisplayValues tag are skipped, and an empty list makes the menu cancel itself.
    ''' </summary>
    Private Function GetSelectedLedgerProductIds() As List(Of Integer)
        Dim ids As New List(Of Integer)
        For Each r As DataGridViewRow In dgw.SelectedRows
            Dim udv = TryCast(r.Tag, UnitDisplayValues)
            If udv IsNot Nothing AndAlso udv.ProductID > 0 AndAlso Not ids.Contains(udv.ProductID) Then
                ids.Add(udv.ProductID)
            End If
        Next
        Return ids
    End Function

    ''' <summary>
    ''' Prefers the row recorded by the right mouse-down when that index is still in range,
    ''' otherwise the grid's current row. It returns 0 for the new-row placeholder or an untagged
    ''' row, and 0 disables the edit item.
    ''' </summary>
    Private Function GetCurrentLedgerProductId() As Integer
        Dim row As DataGridViewRow = If(_menuRowIndex >= 0 AndAlso _menuRowIndex < dgw.Rows.Count,
                                        dgw.Rows(_menuRowIndex),
                                        dgw.CurrentRow)
        If row Is Nothing OrElse row.IsNewRow Then Return 0

        Dim udv = TryCast(row.Tag, UnitDisplayValues)
        If udv Is Nothing Then Return 0
        Return udv.ProductID
    End Function

    Private Sub EditCurrentLedgerProductCard()
        If _menuProductId <= 0 Then Exit Sub
        ProductDealingHelper.OpenProductCardForEdit(Me, _menuProductId)
    End Sub

    ''' <summary>
    ''' Adds each selected product separately. A non-positive returned ID or a thrown exception
    ''' counts that product as failed and moves on, so one bad product does not stop the rest, and
    ''' one summary message reports both counts.
    ''' </summary>
    Private Sub AddSelectedToShortageNotebook()
        Dim ids = GetSelectedLedgerProductIds()
        If ids.Count = 0 Then Exit Sub

        Dim warehouseId = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
        ' The warehouse name is sent only when a specific warehouse is selected; otherwise it is
        ' empty.
        Dim warehouseName As String = If(warehouseId.HasValue, WarehouseHelper.GetSelectedWarehouseName(cmbWarehouse), "")
        Dim addedBy As String = ShortageNotebookHelper.GetShortageNotebookCurrentUserName()
        Dim added As Integer = 0
        Dim failed As Integer = 0

        Me.Cursor = Cursors.WaitCursor
        Try
            For Each productId In ids
                Try
                    Dim shortageId = ShortageNotebookHelper.AddProductToShortageNotebook(
                        ModCS.cs, productId, warehouseId, warehouseName, addedBy,
                        "استعلام أصناف البيع", "", "")
                    If shortageId > 0 Then added += 1 Else failed += 1
                Catch
                    failed += 1
                End Try
            Next
        Finally
            ' Restored in Finally so the wait cursor cannot stay on after an unexpected error in
            ' the loop.
            Me.Cursor = Cursors.Default
        End Try

        MessageBox.Show("تمت إضافة " & added.ToString() & " صنف لكشكول النواقص." &
                        If(failed > 0, vbCrLf & failed.ToString() & " صنف ما اتضافوش.", ""),
                        "كشكول النواقص", MessageBoxButtons.OK,
                        If(failed > 0, MessageBoxIcon.Warning, MessageBoxIcon.Information))
    End Sub

#End Region

    Private Sub ApplyArabicCaptions()
        Me.Text = "استعلام عن أصناف البيع"
        lblTitle.Text = "استعلام عن أصناف البيع"
        lblWarehouse.Text = "المخزن"
        lblSearch.Text = "بحث"
        lblCompany.Text = "الفئة"
        lblCategoryFilter.Text = "نوع الصنف"
        chkPendingInvoices.Text = "فواتير معلقة"
        chkPrintCatalogCost.Text = "طباعة تكلفة الكتالوج"
        Label4.Text = "من"
        Label2.Text = "إلى"
        lblTopCount.Text = "عدد الأصناف"
        rbMostSales.Text = "الأكثر مبيعاً"
        rbLeastSales.Text = "الأقل مبيعاً"
        rbMostProfit.Text = "الأكثر ربحية"
        rbLeastProfit.Text = "الأقل ربحية"
        rbStagnant.Text = "الراكدة"
        grpStagnantMetric.Text = "الراكدة حسب"
        rbStagnantBySalesQty.Text = "كمية البيع"
        rbStagnantBySalesCount.Text = "مرات البيع"
        CheckBox1.Text = "له رصيد حالي"
        btnSalesLedger.Text = "بحث"
        btnExportExcel.Text = "تصدير Excel"
        btnReset.Text = "إعادة تعيين"
        btnCloseView.Text = "إغلاق  C"

        Label1.Text = "الكمية المباعة"
        Label5.Text = "المبلغ الإجمالي"
        lblRecordCount.Text = "عدد الأصناف = 0"
    End Sub

    ''' <summary>
    ''' Fills the category combo with the "all" entry followed by distinct, trimmed, non-blank
    ''' category names in alphabetical order. Errors are shown in a message box and leave the combo
    ''' with whatever was added before the failure.
    ''' </summary>
    Private Sub LoadCompanyFilter()
        Try
            cmbCompany.BeginUpdate()
            cmbCompany.Items.Clear()
            cmbCompany.Items.Add(AllCategoriesText)

            Using con As New SqlConnection(cs)
                con.Open()
                Dim sql As String = _
            "SELECT DISTINCT LTRIM(RTRIM(CategoryName)) AS CategoryName " & _
                "FROM Category " & _
                "WHERE LTRIM(RTRIM(ISNULL(CategoryName,''))) <> '' " & _
                "ORDER BY LTRIM(RTRIM(CategoryName))"

                Using cmdFill As New SqlCommand(sql, con)
                    Using rdrFill As SqlDataReader = cmdFill.ExecuteReader()
                        While rdrFill.Read()
                            Dim categoryName As String = rdrFill("CategoryName").ToString().Trim()
                            ' The SQL already excludes blanks. This check also drops names that
                            ' become empty after the .NET trim.
                            If categoryName <> "" Then cmbCompany.Items.Add(categoryName)
                        End While
                    End Using
                End Using
            End Using

            cmbCompany.EndUpdate()

            If cmbCompany.Items.Contains(AllCategoriesText) Then
                cmbCompany.SelectedItem = AllCategoriesText
            ElseIf cmbCompany.Items.Count > 0 Then
                cmbCompany.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Thin wrappers around WarehouseHelper. The ID and name are always read together when building
    ''' queries, because a sale can match the warehouse by either.
    ''' </summary>
    Private Function GetSelectedWarehouseFilterId() As Integer?
        Return WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
    End Function

    Private Function GetSelectedWarehouseFilterName() As String
        Return WarehouseHelper.GetWarehouseFilterValue(cmbWarehouse)
    End Function

    Private Function GetSelectedWarehouseIdValue() As Integer?
        Return GetSelectedWarehouseFilterId()
    End Function

    Private Function GetSelectedWarehouseNameValue() As String
        Return GetSelectedWarehouseFilterName()
    End Function

    Private Function GetSelectedProductTypeFilter() As String
        ' Reads the combo's Text rather than SelectedItem, so typed text is honoured. Typed text
        ' that matches none of the type constants makes every branch of the type filter false, and
        ' no rows are returned.
        Dim selected As String = If(cmbCategoryFilter.Text, "").Trim()

        If String.Equals(selected, AllCategoriesText, StringComparison.OrdinalIgnoreCase) Then
            Return ""
        End If

        Return selected
    End Function

    Private Function GetSelectedCategoryNameFilter() As String
        Dim selected As String = If(cmbCompany.Text, "").Trim()
        If String.Equals(selected, AllCategoriesText, StringComparison.OrdinalIgnoreCase) Then Return ""
        Return selected
    End Function

    Private Sub LoadWarehouseFilter()
        Try
            WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbWarehouse, cs, "")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub LoadCategoryFilter()
        Try
            cmbCategoryFilter.BeginUpdate()
            cmbCategoryFilter.Items.Clear()
            cmbCategoryFilter.Items.Add(AllCategoriesText)
            cmbCategoryFilter.Items.Add(ProductTypeNormal)
            cmbCategoryFilter.Items.Add(ProductTypeService)
            cmbCategoryFilter.Items.Add(ProductTypeDrug)
            cmbCategoryFilter.Items.Add(ProductTypeCold)
            cmbCategoryFilter.Items.Add(ProductTypeShort)
            cmbCategoryFilter.EndUpdate()

            If cmbCategoryFilter.Items.Contains(AllCategoriesText) Then
                cmbCategoryFilter.SelectedItem = AllCategoriesText
            ElseIf cmbCategoryFilter.Items.Count > 0 Then
                cmbCategoryFilter.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Function BuildProductTypeFilterSql(productAlias As String) As String
        Dim alias_ As String = productAlias.Trim()
        If alias_ = "" Then alias_ = "Product"

        Return "AND (@productType = '' OR " & _
            "(@productType = N'" & ProductTypeService & "' AND ISNULL(" & alias_ & ".IsServiceProduct, 0) = 1) OR " & _
            "(@productType = N'" & ProductTypeDrug & "' AND ISNULL(" & alias_ & ".IsDrugProduct, 0) = 1) OR " & _
            "(@productType = N'" & ProductTypeCold & "' AND ISNULL(" & alias_ & ".IsColdProduct, 0) = 1) OR " & _
            "(@productType = N'" & ProductTypeShort & "' AND ISNULL(" & alias_ & ".IsShortProduct, 0) = 1) OR " & _
            "(@productType = N'" & ProductTypeNormal & "' AND ISNULL(" & alias_ & ".IsServiceProduct, 0) = 0 AND ISNULL(" & alias_ & ".IsDrugProduct, 0) = 0 AND ISNULL(" & alias_ & ".IsColdProduct, 0) = 0 AND ISNULL(" & alias_ & ".IsShortProduct, 0) = 0)) "
    End Function

    ''' <summary>
    ''' Uses the category name from the joined Category row, falling back to the SubCategory's own
    ''' Category text, then trims it. This matches the trimmed names LoadCompanyFilter puts in the
    ''' combo.
    ''' </summary>
    Private Function GetResolvedCategorySqlExpression(categoryAlias As String, subCategoryAlias As String) As String
        Return "LTRIM(RTRIM(ISNULL(" & categoryAlias & ".CategoryName, ISNULL(" & subCategoryAlias & ".Category, ''))))"
    End Function

    ''' <summary>
    ''' Shows the threshold panel and metric group only in stagnant mode. The caption is refreshed
    ''' as well, because the metric may have changed while the panel was hidden.
    ''' </summary>
    Private Sub ToggleStagnantFilter()
        pnlStagnantFilter.Visible = rbStagnant.Checked
        grpStagnantMetric.Visible = rbStagnant.Checked
        UpdateStagnantFilterCaption()
    End Sub

    Private Function GetSelectedStagnantMetric() As Integer
        If rbStagnantBySalesCount.Checked Then Return StagnantMetricSalesCount
        Return StagnantMetricSalesQty
    End Function

    Private Function IsStagnantBySalesCount() As Boolean
        Return GetSelectedStagnantMetric() = StagnantMetricSalesCount
    End Function

    Private Function IsStagnantCurrentStockOnly() As Boolean
        ' In the query this checkbox is used only by the stagnant view, where it limits results to
        ' products with positive current stock.
        Return CheckBox1 IsNot Nothing AndAlso CheckBox1.Checked
    End Function

    Private Sub UpdateStagnantFilterCaption()
        If IsStagnantBySalesCount() Then
            lblStagnantValue.Text = "مرات البيع <="
        Else
            lblStagnantValue.Text = "كمية البيع <="
        End If
    End Sub

    ''' <summary>
    ''' Puts every filter back to its default: top 10, threshold 0, most-sales ranking,
    ''' sales-quantity metric, and dates from 1 January to now.
    ''' </summary>
    Private Sub ResetFilters()
        cmbDisplayUnit.SelectedIndex = 0
        txtSearch.Text = ""
        TextBox1.Text = ""
        TextBox2.Text = ""
        lblRecordCount.Text = "عدد الأصناف = 0"
        nudTopCount.Value = 10
        nudMaxSalesCount.Value = 0
        rbMostSales.Checked = True
        rbStagnantBySalesQty.Checked = True
        CheckBox1.Checked = False
        dtpDateFrom.Value = New Date(Today.Year, 1, 1)
        dtpDateTo.Value = DateTime.Now

        If cmbWarehouse.Items.Count > 0 Then
            ' Value 0 is tried first; if no item carries that value the index ends up -1, so the
            ' first item is selected instead.
            cmbWarehouse.SelectedValue = 0
            If cmbWarehouse.SelectedIndex < 0 Then cmbWarehouse.SelectedIndex = 0
        End If

        If cmbCategoryFilter.Items.Contains(AllCategoriesText) Then
            cmbCategoryFilter.SelectedItem = AllCategoriesText
        ElseIf cmbCategoryFilter.Items.Count > 0 Then
            cmbCategoryFilter.SelectedIndex = 0
        End If

        If cmbCompany.Items.Contains(AllCategoriesText) Then
            cmbCompany.SelectedItem = AllCategoriesText
        ElseIf cmbCompany.Items.Count > 0 Then
            cmbCompany.SelectedIndex = 0
        End If

        UpdateStagnantFilterCaption()
        ' Runs last, so the grid ends up empty even if the radio or display-unit changes above
        ' triggered a reload or rescale.
        ClearCurrentView()
    End Sub

    Private Sub ClearCurrentView()
        dgw.Rows.Clear()
        TextBox1.Text = ""
        TextBox2.Text = ""
        lblRecordCount.Text = "عدد الأصناف = 0"
    End Sub

    ''' <summary>
    ''' Public entry point that loads the current mode without any date range, so all payment dates
    ''' count.
    ''' </summary>
    Public Sub Getdata()
        LoadCurrentView(False)
    End Sub

    ''' <summary>
    ''' The stagnant view needs the threshold and metric; the summary view ranks by the sort radio
    ''' buttons.
    ''' </summary>
    Private Sub LoadCurrentView(applyDateFilter As Boolean)
        Dim searchTerm As String = txtSearch.Text.Trim()

        If rbStagnant.Checked Then
            LoadStagnantData(searchTerm, applyDateFilter, Convert.ToInt32(nudMaxSalesCount.Value), GetSelectedStagnantMetric())
        Else
            LoadSummaryData(searchTerm, applyDateFilter)
        End If
    End Sub

    ''' <summary>
    ''' Used only by the summary view. Ties are broken by product name, and the final branch gives
    ''' most-sales order when no ranking radio is checked.
    ''' </summary>
    Private Function BuildSortClause() As String
        If rbMostSales.Checked Then
            Return " ORDER BY SUM(Invoice_Product.Qty) DESC, Product.ProductName "
        ElseIf rbLeastSales.Checked Then
            Return " ORDER BY SUM(Invoice_Product.Qty) ASC, Product.ProductName "
        ElseIf rbMostProfit.Checked Then
            Return " ORDER BY SUM(Invoice_Product.TotalAmount) DESC, Product.ProductName "
        ElseIf rbLeastProfit.Checked Then
            Return " ORDER BY SUM(Invoice_Product.TotalAmount) ASC, Product.ProductName "
        Else
            Return " ORDER BY SUM(Invoice_Product.Qty) DESC, Product.ProductName "
        End If
    End Function

    ''' <summary>
    ''' Ranks products by their sales lines. It returns the top N products with quantity, distinct
    ''' invoice count, current stock, stock value, sales amount and last payment date, then tags
    ''' each row and applies the display unit.
    ''' </summary>
    Private Sub LoadSummaryData(searchTerm As String, applyDateFilter As Boolean)
        Try
            ConfigureGridColumns()
            Dim productTypeFilter As String = GetSelectedProductTypeFilter()
            Dim categoryNameFilter As String = GetSelectedCategoryNameFilter()
            Dim selectedWarehouseId As Integer? = GetSelectedWarehouseFilterId()
            Dim selectedWarehouseName As String = GetSelectedWarehouseFilterName()

            ' A locked warehouse that the user does not unlock empties the grid instead of showing
            ' its figures.
            If selectedWarehouseId.HasValue AndAlso Not WarehouseLockHelper.EnsureWarehouseUnlocked(Me, selectedWarehouseId, Nothing) Then
                dgw.Rows.Clear()
                Exit Sub
            End If

            ' The StockBalance CTE nets signed stock movements per product, for the chosen
            ' warehouse or for every warehouse when @WarehouseID is NULL. The helper's
            ' hidden-warehouse SQL is added to the same WHERE.
            Dim sql As String = _
        "WITH StockBalance AS ( " & _
            "  SELECT ProductID, CAST(SUM(ISNULL(SignedQty,0)) AS DECIMAL(18,4)) AS CurrentQty " & _
                "   FROM dbo.StockMovement " & _
                "   WHERE (@WarehouseID IS NULL OR WarehouseID=@WarehouseID) " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "WarehouseID", Nothing) & " " & _
                "  GROUP BY ProductID) " & _
                "SELECT TOP (@topCount) " & _
                "Product.PID AS ProductID, " & _
                "RTRIM(ISNULL(Product.ProductCode,'')) AS ProductCode, " & _
                "Product.ProductName, " & _
            "SUM(Invoice_Product.Qty) AS SalesQty, " & _
            "COUNT(DISTINCT Invoice_Product.InvoiceID) AS SalesCount, " & _
            "ISNULL(stock.CurrentQty, 0) AS StockQty, " & _
            "CAST(ISNULL(stock.CurrentQty, 0) * ISNULL(Product.CostPrice, 0) AS DECIMAL(18,4)) AS TotalCost, " & _
            "SUM(Invoice_Product.TotalAmount) AS SalesAmount, " & _
            "MAX(Invoice_Payment.PaymentDate) AS LastSaleDate " & _
            "FROM Invoice_Product " & _
            "INNER JOIN Invoice_Payment ON Invoice_Product.InvoiceID = Invoice_Payment.InvoiceID " & _
            "INNER JOIN Product ON Invoice_Product.ProductID = Product.PID " & _
            "LEFT JOIN SubCategory sc ON Product.SubCategoryID = sc.ID " & _
            "LEFT JOIN Category c ON sc.CategoryID = c.CategoryID " & _
                "LEFT JOIN InvoiceInfo ON InvoiceInfo.Inv_ID = Invoice_Product.InvoiceID " & _
                "LEFT JOIN StockBalance stock ON stock.ProductID = Product.PID " & _
                "WHERE 1=1 "

            If applyDateFilter Then
                sql &= "AND Invoice_Payment.PaymentDate >= @d1 AND Invoice_Payment.PaymentDate < @d2 "
            End If

            ' A sale belongs to the chosen warehouse if the invoice's store ID or its trimmed
            ' store name matches. Lines with no InvoiceInfo row count toward the warehouse only
            ' when none is selected.
            sql &= "AND (@WarehouseID IS NULL OR ISNULL(InvoiceInfo.StoreID,0)=@WarehouseID OR RTRIM(ISNULL(InvoiceInfo.StoreName,''))=@WarehouseName) "
            ' Completed sales count, and pending ones while «فواتير معلقة» is ticked.
            sql &= "AND (ISNULL(InvoiceInfo.InvoiceStatus,1)=1 OR (@pending=1 AND InvoiceInfo.InvoiceStatus=3)) "
            sql &= BuildProductTypeFilterSql("Product")
            sql &= "AND (@categoryName = '' OR " & GetResolvedCategorySqlExpression("c", "sc") & " = @categoryName) "

            If searchTerm <> "" Then
                sql &= "AND (Product.ProductName LIKE @term OR Product.Barcode LIKE @term OR RTRIM(ISNULL(Product.ProductCode,'')) LIKE @term OR Invoice_Product.Barcode LIKE @term) "
            End If

            ' Stock quantity and cost price are grouped on because TotalCost uses them without an
            ' aggregate. TotalCost is therefore the value of current stock (for example 40 × 2.5 =
            ' 100.00), not the cost of what was sold.
            sql &= "GROUP BY Product.PID, Product.ProductCode, Product.ProductName, ISNULL(stock.CurrentQty, 0), Product.CostPrice "
            sql &= BuildSortClause()

            con = New SqlConnection(cs)
            con.Open()
            cmd = New SqlCommand(sql, con)
            cmd.Parameters.Add("@topCount", SqlDbType.Int).Value = Convert.ToInt32(nudTopCount.Value)
            cmd.Parameters.Add("@WarehouseID", SqlDbType.Int).Value = If(selectedWarehouseId.HasValue, CType(selectedWarehouseId.Value, Object), DBNull.Value)
            cmd.Parameters.Add("@WarehouseName", SqlDbType.NVarChar).Value = selectedWarehouseName
            cmd.Parameters.Add("@pending", SqlDbType.Int).Value = If(chkPendingInvoices.Checked, 1, 0)


            cmd.Parameters.Add("@productType", SqlDbType.NVarChar).Value = productTypeFilter
            cmd.Parameters.Add("@categoryName", SqlDbType.NVarChar).Value = categoryNameFilter

            If applyDateFilter Then
                ' The lower bound uses the picker's full value, time of day included, unlike the
                ' upper bound, which is cut to the date.
                cmd.Parameters.Add("@d1", SqlDbType.DateTime).Value = dtpDateFrom.Value
                ' The upper bound is exclusive and falls at midnight after the picked day.
                ' Picking 10 Mar 15:30 counts payments before 11 Mar 00:00.
                cmd.Parameters.Add("@d2", SqlDbType.DateTime).Value = dtpDateTo.Value.Date.AddDays(1)
            End If

            If searchTerm <> "" Then
                ' The same pattern is matched against the product name, product barcode, product
                ' code and the sales line's own barcode.
                cmd.Parameters.Add("@term", SqlDbType.NVarChar).Value = ProductSearchHelper.BuildProductSearchPattern(searchTerm, True)
            End If

            rdr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            dgw.Rows.Clear()

            Do While rdr.Read()
                ' The first cell is a running row number. The quantity cells hold raw values here
                ' until ApplyDisplayUnit rescales them.
                dgw.Rows.Add(
                    dgw.Rows.Count + 1,
                    rdr("ProductCode"),
                    rdr("ProductName"),
                    rdr("SalesQty"),
                    rdr("SalesCount"),
                    rdr("StockQty"),
                    rdr("TotalCost"),
                    rdr("SalesAmount"),
                    rdr("LastSaleDate")
                )
                ' Unit info is loaded through the helper once per row, so the time to fill the
                ' grid grows with the top count.
                dgw.Rows(dgw.Rows.Count - 1).Tag = New UnitDisplayValues() With {
                    .SalesQty = If(IsDBNull(rdr("SalesQty")), 0D, CDec(rdr("SalesQty"))),
                    .StockQty = CDec(rdr("StockQty")),
                    .ProductID = CInt(rdr("ProductID")),
                    .Units = ProductUnitHelper.LoadProductUnitInfo(CInt(rdr("ProductID")))
                }
            Loop

            con.Close()
            ApplyDisplayUnit()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Starts from products rather than sales, so products with no qualifying sales still appear,
    ''' with zeros. The date, warehouse and status filters act inside the sales subquery: they
    ''' decide which sales are counted, not which products are listed.
    ''' </summary>
    Private Sub LoadStagnantData(searchTerm As String, applyDateFilter As Boolean, maxSalesValue As Integer, stagnantMetric As Integer)
        Try
            ConfigureGridColumns()
            Dim productTypeFilter As String = GetSelectedProductTypeFilter()
            Dim categoryNameFilter As String = GetSelectedCategoryNameFilter()
            Dim selectedWarehouseId As Integer? = GetSelectedWarehouseFilterId()
            Dim selectedWarehouseName As String = GetSelectedWarehouseFilterName()
            Dim currentStockOnly As Boolean = IsStagnantCurrentStockOnly()

            If selectedWarehouseId.HasValue AndAlso Not WarehouseLockHelper.EnsureWarehouseUnlocked(Me, selectedWarehouseId, Nothing) Then
                dgw.Rows.Clear()
                Exit Sub
            End If

            Dim sql As String = _
            "WITH StockBalance AS ( " & _
                    "  SELECT ProductID, CAST(SUM(ISNULL(SignedQty,0)) AS DECIMAL(18,4)) AS CurrentQty " & _
                    "   FROM dbo.StockMovement " & _
                    "   WHERE (@WarehouseID IS NULL OR WarehouseID=@WarehouseID) " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "WarehouseID", Nothing) & " " & _
                    "  GROUP BY ProductID) " & _
                    "SELECT TOP (@topCount) " & _
                   "p.PID AS ProductID, " & _
                   "RTRIM(ISNULL(p.ProductCode,'')) AS ProductCode, " & _
                   "p.ProductName, " & _
                   "ISNULL(salesAgg.SalesQty, 0) AS SalesQty, " & _
                   "ISNULL(salesAgg.SalesCount, 0) AS SalesCount, " & _
                   "ISNULL(stock.CurrentQty, 0) AS StockQty, " & _
                   "CAST(ISNULL(stock.CurrentQty, 0) * ISNULL(p.CostPrice, 0) AS DECIMAL(18,4)) AS TotalCost, " & _
                   "ISNULL(salesAgg.SalesAmount, 0) AS SalesAmount, " & _
            "salesAgg.LastSaleDate " & _
            "FROM Product p " & _
            "LEFT JOIN SubCategory sc ON p.SubCategoryID = sc.ID " & _
            "LEFT JOIN Category c ON sc.CategoryID = c.CategoryID " & _
                "INNER JOIN StockBalance stock ON stock.ProductID = p.PID " & _
                "LEFT JOIN ( " & _
            "  SELECT ip.ProductID, " & _
            "          SUM(ip.Qty) AS SalesQty, " & _
            "          COUNT(DISTINCT ip.InvoiceID) AS SalesCount, " & _
                "          SUM(ip.TotalAmount) AS SalesAmount, " & _
                "          MAX(pay.PaymentDate) AS LastSaleDate " & _
                "   FROM Invoice_Product ip " & _
                "   INNER JOIN Invoice_Payment pay ON ip.InvoiceID = pay.InvoiceID " & _
                "   LEFT JOIN InvoiceInfo ii ON ii.Inv_ID = ip.InvoiceID " & _
                "   WHERE 1=1 "

            If applyDateFilter Then
                sql &= "AND pay.PaymentDate >= @d1 AND pay.PaymentDate < @d2 "
            End If

            sql &= "AND (@WarehouseID IS NULL OR ISNULL(ii.StoreID,0)=@WarehouseID OR RTRIM(ISNULL(ii.StoreName,''))=@WarehouseName) "
            sql &= "AND (ISNULL(ii.InvoiceStatus,1)=1 OR (@pending=1 AND ii.InvoiceStatus=3)) "
            sql &= "  GROUP BY ip.ProductID " & _
                ") salesAgg ON salesAgg.ProductID = p.PID " & _
                "WHERE " & If(stagnantMetric = StagnantMetricSalesCount, "ISNULL(salesAgg.SalesCount, 0) <= @maxSalesValue ", "ISNULL(salesAgg.SalesQty, 0) <= @maxSalesValue ")

            sql &= BuildProductTypeFilterSql("p")
            sql &= "AND (@categoryName = '' OR " & GetResolvedCategorySqlExpression("c", "sc") & " = @categoryName) "
            ' Applied only when CheckBox1 is ticked; it then drops products with zero or negative
            ' stock.
            sql &= "AND (@currentStockOnly = 0 OR ISNULL(stock.CurrentQty, 0) > 0) "

            If searchTerm <> "" Then
                ' The line barcode is not searched here, because sales lines exist only inside the
                ' aggregated subquery.
                sql &= "AND (p.ProductName LIKE @term OR p.Barcode LIKE @term OR RTRIM(ISNULL(p.ProductCode,'')) LIKE @term) "
            End If

            ' The slowest movers come first, ordered by the chosen metric, then by name.
            sql &= "ORDER BY " & If(stagnantMetric = StagnantMetricSalesCount, "ISNULL(salesAgg.SalesCount, 0) ASC, ", "ISNULL(salesAgg.SalesQty, 0) ASC, ") & "p.ProductName "

            con = New SqlConnection(cs)
            con.Open()
            cmd = New SqlCommand(sql, con)
            cmd.Parameters.Add("@topCount", SqlDbType.Int).Value = Convert.ToInt32(nudTopCount.Value)
            ' The threshold is passed as an integer even when it is compared with a decimal
            ' quantity.
            cmd.Parameters.Add("@maxSalesValue", SqlDbType.Int).Value = maxSalesValue
            cmd.Parameters.Add("@WarehouseID", SqlDbType.Int).Value = If(selectedWarehouseId.HasValue, CType(selectedWarehouseId.Value, Object), DBNull.Value)
            cmd.Parameters.Add("@WarehouseName", SqlDbType.NVarChar).Value = selectedWarehouseName
            cmd.Parameters.Add("@pending", SqlDbType.Int).Value = If(chkPendingInvoices.Checked, 1, 0)
            cmd.Parameters.Add("@productType", SqlDbType.NVarChar).Value = productTypeFilter
            cmd.Parameters.Add("@categoryName", SqlDbType.NVarChar).Value = categoryNameFilter
            cmd.Parameters.Add("@currentStockOnly", SqlDbType.Int).Value = If(currentStockOnly, 1, 0)

            If applyDateFilter Then
                cmd.Parameters.Add("@d1", SqlDbType.DateTime).Value = dtpDateFrom.Value
                ' Same exclusive bound as the summary view: midnight after the picked day.
                cmd.Parameters.Add("@d2", SqlDbType.DateTime).Value = dtpDateTo.Value.Date.AddDays(1)
            End If

            If searchTerm <> "" Then
                cmd.Parameters.Add("@term", SqlDbType.NVarChar).Value = ProductSearchHelper.BuildProductSearchPattern(searchTerm, True)
            End If

            rdr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            dgw.Rows.Clear()

            Do While rdr.Read()
                dgw.Rows.Add(
                    dgw.Rows.Count + 1,
                    rdr("ProductCode"),
                    rdr("ProductName"),
                    rdr("SalesQty"),
                    rdr("SalesCount"),
                    rdr("StockQty"),
                    rdr("TotalCost"),
                    rdr("SalesAmount"),
                    rdr("LastSaleDate")
                )
                dgw.Rows(dgw.Rows.Count - 1).Tag = New UnitDisplayValues() With {
                    .SalesQty = If(IsDBNull(rdr("SalesQty")), 0D, CDec(rdr("SalesQty"))),
                    .StockQty = CDec(rdr("StockQty")),
                    .ProductID = CInt(rdr("ProductID")),
                    .Units = ProductUnitHelper.LoadProductUnitInfo(CInt(rdr("ProductID")))
                }
            Loop

            con.Close()
            ApplyDisplayUnit()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Called before every load and on form load. "0.####" shows up to four decimals, matching the
    ''' rounding in ApplyDisplayUnit; money columns use N2; the last-sale column uses the general
    ''' date-and-time format.
    ''' </summary>
    Private Sub ConfigureGridColumns()
        Column2.HeaderText = "كود الصنف"
        Column2.Visible = True

        Column6.HeaderText = "اسم الصنف"
        Column6.Width = 350

        Column4.HeaderText = "كمية البيع"
        Column5.HeaderText = "عدد مرات البيع"
        Column8.HeaderText = "الرصيد الحالي"
        Column7.Width = 120
        Column7.HeaderText = "إجمالي التكلفة"
        Column3.Width = 120
        Column3.HeaderText = "إجمالي البيع"
        Column1.HeaderText = "آخر بيع"

        Column4.DefaultCellStyle.Format = "0.####"
        Column8.DefaultCellStyle.Format = "0.####"
        Column7.DefaultCellStyle.Format = "N2"
        Column3.DefaultCellStyle.Format = "N2"
        Column1.DefaultCellStyle.Format = "g"
    End Sub

    ''' <summary>
    ''' Sums the displayed quantity column and the sales amount column. IsNumeric skips DBNull and
    ''' empty cells, so rows without a value add nothing.
    ''' </summary>
    Private Sub UpdateSummary()
        Dim totalQty As Decimal = 0D
        Dim totalAmount As Double = 0R

        For Each row As DataGridViewRow In dgw.Rows
            If row.IsNewRow Then Continue For

            If IsNumeric(row.Cells("Column4").Value) Then
                ' The quantities are the converted display values, so a change of display unit
                ' changes this total. For example, rows showing 2.5 and 1 give 3.5.
                totalQty += CDec(row.Cells("Column4").Value)
            End If

            If IsNumeric(row.Cells("Column3").Value) Then
                totalAmount += CDbl(row.Cells("Column3").Value)
            End If
        Next

        TextBox1.Text = totalQty.ToString("0.####")
        TextBox2.Text = totalAmount.ToString("0.00")
        lblRecordCount.Text = "عدد الأصناف = " & dgw.Rows.Count.ToString()
    End Sub

    Private Sub btnSalesLedger_Click(sender As Object, e As EventArgs) Handles btnSalesLedger.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ' The wait cursor is turned back off in Timer1_Tick, not at the end of this handler.
            Timer1.Enabled = True
            ' Passes True, so the search button always applies the date range, unlike Getdata.
            LoadCurrentView(True)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnExportExcel_Click(sender As Object, e As EventArgs) Handles btnExportExcel.Click
        ExportExcel(dgw)
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        ResetFilters()
    End Sub

    Private Sub btnCloseView_Click(sender As Object, e As EventArgs) Handles btnCloseView.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Turns itself off after one tick, so it only restores the cursor once per search.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Me.Cursor = Cursors.Default
        Timer1.Enabled = False
    End Sub

    Private Sub txtSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown
        ' Enter goes through the search button, so searching by keyboard follows exactly the same
        ' path as clicking.
        If e.KeyCode = Keys.Enter Then
            btnSalesLedger.PerformClick()
        End If
    End Sub

    Private Sub cmbCategoryFilter_KeyDown(sender As Object, e As KeyEventArgs) Handles cmbCategoryFilter.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnSalesLedger.PerformClick()
        End If
    End Sub

    Private Sub cmbCompany_KeyDown(sender As Object, e As KeyEventArgs) Handles cmbCompany.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnSalesLedger.PerformClick()
        End If
    End Sub

    Private Sub cmbWarehouse_KeyDown(sender As Object, e As KeyEventArgs) Handles cmbWarehouse.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnSalesLedger.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Each mode switch raises this twice, once for the radio being unchecked and once for the one
    ''' being checked. The panel toggle runs both times, but a reload runs only for the newly
    ''' checked radio.
    ''' </summary>
    Private Sub rbMode_CheckedChanged(sender As Object, e As EventArgs) Handles rbMostSales.CheckedChanged, rbLeastSales.CheckedChanged, rbMostProfit.CheckedChanged, rbLeastProfit.CheckedChanged, rbStagnant.CheckedChanged
        If Not Me.IsHandleCreated Then Exit Sub

        ToggleStagnantFilter()

        Dim rb = TryCast(sender, RadioButton)
        If rb Is Nothing OrElse Not rb.Checked Then Exit Sub

        ' Stagnant mode does not load on selection; it loads when the user presses search or
        ' changes CheckBox1.
        If rbStagnant.Checked Then Exit Sub

        LoadCurrentView(True)
    End Sub

    ''' <summary>
    ''' Changing the metric only updates the caption; the grid keeps its old results until the next
    ''' search.
    ''' </summary>
    Private Sub rbStagnantMetric_CheckedChanged(sender As Object, e As EventArgs) Handles rbStagnantBySalesCount.CheckedChanged, rbStagnantBySalesQty.CheckedChanged
        If Not Me.IsHandleCreated Then Exit Sub

        Dim rb = TryCast(sender, RadioButton)
        If rb Is Nothing OrElse Not rb.Checked Then Exit Sub

        UpdateStagnantFilterCaption()
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If Not Me.IsHandleCreated Then Exit Sub

        ' The current-stock flag only affects the stagnant query, so other modes are not reloaded.
        If Not rbStagnant.Checked Then Exit Sub

        LoadCurrentView(True)
    End Sub


    Private Sub nudMaxSalesCount_ValueChanged(sender As Object, e As EventArgs) Handles nudMaxSalesCount.ValueChanged
    End Sub

    Private Sub btnPicker_Click(sender As Object, e As EventArgs) Handles btnPicker.Click
        OpenProductLookup()
    End Sub

    ''' <summary>
    ''' Hands the current warehouse filter to the lookup and clears its previous state before
    ''' opening it as a modal dialog. The Tag carries this form to the lookup.
    ''' </summary>
    Private Sub OpenProductLookup()
        frmProductAuditLookup.SetWarehouseFilterContext(GetSelectedWarehouseIdValue(), GetSelectedWarehouseNameValue())
        frmProductAuditLookup.ResetLookup(False)
        frmProductAuditLookup.Tag = Me
        frmProductAuditLookup.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Uses the first non-blank value of product code, name or barcode as the search text, then
    ''' runs the search with the date filter. If all three are blank, nothing changes.
    ''' </summary>
    Public Sub SetSelectedLookupProduct(productCode As String, productName As String, barcode As String)
        Dim selectedValue As String = If(productCode, "").Trim()

        If selectedValue = "" Then selectedValue = If(productName, "").Trim()
        If selectedValue = "" Then selectedValue = If(barcode, "").Trim()
        If selectedValue = "" Then Exit Sub

        txtSearch.Text = selectedValue
        ' Puts the caret at the end so the user can keep typing after the lookup fills the box.
        txtSearch.SelectionStart = txtSearch.TextLength
        txtSearch.Focus()
        btnSalesLedger.PerformClick()
    End Sub

End Class

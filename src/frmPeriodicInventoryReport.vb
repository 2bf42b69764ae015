' Builds a periodic stock-count report that lists every product with its latest active audit line
' in a chosen date range, and can filter by warehouse, category, free-text search and whether the
' product was audited. On load, the warehouse and periodic-inventory schema checks run first, then
' the filter combos are filled and Reset puts the filters back to their defaults. LoadReport runs
' GetReportData, binds the resulting DataTable to the grid, formats its columns and recalculates
' the summary labels. Grid events then colour the difference cells and status rows and reformat
' the date and expiry cells as they are displayed.
Imports System.Data.SqlClient

Public Class frmPeriodicInventoryReport

    ''' <summary>
    ''' Pinned as the first category entry by LoadCategoryFilter and mapped back to an empty filter
    ''' by GetSelectedCategoryFilterValue, so both places must use this same text.
    ''' </summary>
    Private Const AllCategoriesText As String = "الكل"
    Private Const ReportDateTimeFormat As String = "dd/MM/yyyy hh:mm tt"

    ''' <summary>
    ''' Mirrors the three radio buttons; GetReportData turns the audited and not-audited modes into
    ''' a test on whether the OUTER APPLY found an audit row.
    ''' </summary>
    Private Enum PeriodicInventoryReportFilterMode
        AllProducts = 0
        AuditedOnly = 1
        NotAuditedOnly = 2
    End Enum

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmPeriodicInventoryReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' If either schema check fails, the handler returns before the combos are filled, so the
        ' form stays open with empty filters.
        Try
            If Not WarehouseHelper.EnsureWarehouseSchema(cs) Then
                Return
            End If

            If Not PeriodicInventoryHelper.EnsurePeriodicInventorySchema(cs) Then
                Return
            End If

            WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbWarehouse, cs, "")
            LoadCategoryFilter()
            Reset()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "تقرير الجرد الدوري", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub Reset()
        ' The default range runs from the first of the current month at midnight to today at
        ' 23:59; GetNormalizedDateToValue later adds 59 seconds so audits during the last minute
        ' are included.
        dtpDateFrom.Value = New Date(Today.Year, Today.Month, 1, 0, 0, 0)
        dtpDateTo.Value = Today.AddDays(1).AddMinutes(-1)
        txtSearch.Text = ""
        rbAll.Checked = True

        ' SelectedValue only applies once the warehouse combo has been data-bound; otherwise just
        ' the text is cleared.
        If cmbWarehouse.DataSource IsNot Nothing Then
            cmbWarehouse.SelectedValue = 0
        Else
            cmbWarehouse.Text = ""
        End If

        If cmbCategoryFilter.Items.Contains(AllCategoriesText) Then
            cmbCategoryFilter.SelectedItem = AllCategoriesText
        ElseIf cmbCategoryFilter.Items.Count > 0 Then
            cmbCategoryFilter.SelectedIndex = 0
        End If

        ' Unbinding before Rows.Clear is required, because rows cannot be cleared while a data
        ' source is attached; RefreshSummary(Nothing) then resets every total to zero.
        dgw.DataSource = Nothing
        dgw.Rows.Clear()
        RefreshSummary(Nothing)
    End Sub

    ''' <summary>
    ''' Fills the category combo with trimmed, non-blank names from the Category table, in the order
    ''' SQL Server sorts them.
    ''' </summary>
    Private Sub LoadCategoryFilter()
        Dim categories As New List(Of String)()

        Try
            Using con As New SqlClient.SqlConnection(cs)
                con.Open()

                Dim query As String =
                "SELECT LTRIM(RTRIM(CategoryName)) AS CategoryName
FROM dbo.Category
WHERE LTRIM(RTRIM(ISNULL(CategoryName, ''))) <> ''
ORDER BY LTRIM(RTRIM(CategoryName))"

                Using cmd As New SqlClient.SqlCommand(query, con)
                    Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        Do While dr.Read()
                            Dim categoryName As String = dr("CategoryName").ToString().Trim()
                            If categoryName <> "" Then
                                categories.Add(categoryName)
                            End If
                        Loop
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "تقرير الجرد الدوري", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        cmbCategoryFilter.BeginUpdate()
        cmbCategoryFilter.Items.Clear()
        cmbCategoryFilter.Items.Add(AllCategoriesText)

        For Each categoryName In categories
            cmbCategoryFilter.Items.Add(categoryName)
        Next

        cmbCategoryFilter.EndUpdate()
    End Sub

    Private Function GetSelectedFilterMode() As PeriodicInventoryReportFilterMode
        If rbAudited.Checked Then
            Return PeriodicInventoryReportFilterMode.AuditedOnly
        ElseIf rbNotAudited.Checked Then
            Return PeriodicInventoryReportFilterMode.NotAuditedOnly
        Else
            Return PeriodicInventoryReportFilterMode.AllProducts
        End If
    End Function

    Private Function GetSelectedCategoryFilterValue() As String
        ' Reads Text rather than SelectedItem, so a category typed into the combo also works; the
        ' all-categories entry, in any casing, means no category filter and returns an empty
        ' string.
        Dim selectedText As String = If(cmbCategoryFilter.Text, "").Trim()
        If String.Equals(selectedText, AllCategoriesText, StringComparison.OrdinalIgnoreCase) Then
            Return ""
        End If

        Return selectedText
    End Function

    ''' <summary>
    ''' Resolves a product's category in priority order: the Category table name reached through its
    ''' subcategory, then the product's own Category field, then the subcategory's Category field,
    ''' else an empty string. The category filter compares against this same expression, so it
    ''' matches exactly what the category column shows.
    ''' </summary>
    Private Function GetResolvedCategorySqlExpression() As String
        Return "LTRIM(RTRIM(CASE WHEN LTRIM(RTRIM(ISNULL(c.CategoryName, ''))) <> '' THEN c.CategoryName " &
               "WHEN LTRIM(RTRIM(ISNULL(p.Category, ''))) <> '' THEN p.Category " &
               "ELSE ISNULL(sc.Category, '') END))"
    End Function

    ''' <summary>
    ''' Prefers the final cost price and falls back to the plain cost price only when the final
    ''' price is null or not positive; for example, a final price of 0 and a cost price of 12.5
    ''' gives 12.5.
    ''' </summary>
    Private Function GetUnitCostSqlExpression() As String
        Return "CAST(CASE WHEN ISNULL(p.CostFinalPrice, 0) > 0 THEN ISNULL(p.CostFinalPrice, 0) ELSE ISNULL(p.CostPrice, 0) END AS DECIMAL(18,4))"
    End Function

    ''' <summary>
    ''' Converts the purchase-unit cost into cost per smallest unit by dividing by how many small
    ''' units one purchase unit holds: 'Small' divides by 1, 'Medium' by SmallUnitQty/MediumUnitQty,
    ''' and 'Large', a null unit or any other value by SmallUnitQty/LargeUnitQty. For example, a
    ''' cost of 48 with SmallUnitQty 24 and LargeUnitQty 1 gives 2 per base unit. A zero or null
    ''' divisor falls back to 1.
    ''' </summary>
    Private Function GetBaseUnitCostSqlExpression() As String
        Return "CAST(" & GetUnitCostSqlExpression() & " / ISNULL(NULLIF(CASE RTRIM(ISNULL(p.DefaultPurchaseUnit, 'Large')) " &
               "WHEN 'Small' THEN 1.0 " &
               "WHEN 'Medium' THEN ISNULL(p.SmallUnitQty, 1) / NULLIF(ISNULL(p.MediumUnitQty, 1), 0) " &
               "ELSE ISNULL(p.SmallUnitQty, 1) / NULLIF(ISNULL(p.LargeUnitQty, 1), 0) END, 0), 1) AS DECIMAL(18,6))"
    End Function

    ''' <summary>
    ''' Drops the seconds so the lower bound starts at the beginning of the chosen minute.
    ''' </summary>
    Private Function GetNormalizedDateFromValue() As Date
        Dim value As Date = dtpDateFrom.Value
        Return New Date(value.Year, value.Month, value.Day, value.Hour, value.Minute, 0)
    End Function

    ''' <summary>
    ''' Forces the seconds to 59 so the upper bound covers the whole chosen minute; a picker showing
    ''' 23:59 becomes 23:59:59.
    ''' </summary>
    Private Function GetNormalizedDateToValue() As Date
        Dim value As Date = dtpDateTo.Value
        Return New Date(value.Year, value.Month, value.Day, value.Hour, value.Minute, 59)
    End Function

    ''' <summary>
    ''' Builds one row per product. The OUTER APPLY picks that product's most recent audit line, so
    ''' products with no matching audit still appear, with null audit fields and the not-audited
    ''' status. Audit values are the base quantities multiplied by the base unit cost.
    ''' </summary>
    Private Function GetReportData() As DataTable
        Dim dt As New DataTable()

        Using con As New SqlClient.SqlConnection(cs)
            con.Open()

            Dim resolvedCategorySql As String = GetResolvedCategorySqlExpression()
            Dim unitCostSql As String = GetUnitCostSqlExpression()
            Dim baseUnitCostSql As String = GetBaseUnitCostSqlExpression()
            Dim warehouseId As Integer? = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
            Dim selectedCategory As String = GetSelectedCategoryFilterValue()
            Dim selectedMode As PeriodicInventoryReportFilterMode = GetSelectedFilterMode()
            Dim searchText As String = txtSearch.Text.Trim()

            ' Inside the APPLY, only headers with a StatusID of 0 or null count. Ties on AuditDate
            ' are broken by the highest AuditID and then the highest DetailID, so exactly one line
            ' is chosen per product. The WHERE 1=1 lets each optional filter below be appended
            ' with AND.
            Dim query As String =
            "SELECT " &
            " RTRIM(ISNULL(p.ProductCode, '')) AS [كود الصنف], " &
            " RTRIM(ISNULL(p.ProductName, '')) AS [اسم الصنف], " &
            " " & resolvedCategorySql & " AS [الفئة], " &
            " RTRIM(ISNULL(p.Barcode, '')) AS [الباركود], " &
            " CASE WHEN auditInfo.AuditID IS NULL THEN N'لم يتم جرده' ELSE N'تم جرده' END AS [الحالة], " &
            " RTRIM(ISNULL(auditInfo.WarehouseName, '')) AS [المخزن], " &
            " auditInfo.AuditID AS [مستند], " &
            " auditInfo.AuditDate AS [تاريخ الجرد], " &
            " RTRIM(ISNULL(auditInfo.UserID, '')) AS [المستخدم], " &
            " RTRIM(ISNULL(auditInfo.UnitName, '')) AS [الوحدة], " &
            " CAST(ISNULL(auditInfo.QtyBefore, 0) AS DECIMAL(18,4)) AS [الكمية قبل], " &
            " CAST(ISNULL(auditInfo.QtyAfter, 0) AS DECIMAL(18,4)) AS [الكمية بعد], " &
            " CAST(ISNULL(auditInfo.DifferenceQty, 0) AS DECIMAL(18,4)) AS [الفرق], " &
            " " & unitCostSql & " AS [التكلفة], " &
            " CAST(ISNULL(auditInfo.QtyBeforeBase, 0) * (" & baseUnitCostSql & ") AS DECIMAL(18,4)) AS [قيمة قبل الجرد], " &
            " CAST(ISNULL(auditInfo.QtyAfterBase, 0) * (" & baseUnitCostSql & ") AS DECIMAL(18,4)) AS [قيمة بعد الجرد], " &
            " CAST((ISNULL(auditInfo.QtyAfterBase, 0) - ISNULL(auditInfo.QtyBeforeBase, 0)) * (" & baseUnitCostSql & ") AS DECIMAL(18,4)) AS [فرق القيمة], " &
            " auditInfo.CurrentExpiry AS [الصلاحية قبل], " &
            " auditInfo.NewExpiry AS [الصلاحية بعد], " &
            " CAST(ISNULL(auditInfo.SellingPrice, ISNULL(p.SellingPrice, 0)) AS DECIMAL(18,4)) AS [سعر البيع] " &
            "FROM dbo.Product p " &
            "LEFT OUTER JOIN dbo.SubCategory sc ON sc.ID = p.SubCategoryID " &
            "LEFT OUTER JOIN dbo.Category c ON c.CategoryID = sc.CategoryID " &
            "OUTER APPLY ( " &
            "    SELECT TOP 1 " &
            "        h.AuditID, h.AuditDate, RTRIM(ISNULL(h.WarehouseName, '')) AS WarehouseName, " & AccountingJournalHelper.DisplayEmployeeSql(ModCS.cs, "PeriodicInventoryHeader", "h", "ByEmployeeID", "RTRIM(ISNULL(h.UserID, ''))") & " AS UserID, " &
            "        RTRIM(ISNULL(d.UnitName, '')) AS UnitName, d.QtyBefore, d.QtyAfter, d.QtyBeforeBase, d.QtyAfterBase, d.DifferenceQty, d.CurrentExpiry, d.NewExpiry, d.SellingPrice " &
            "    FROM dbo.PeriodicInventoryDetails d " &
            "    INNER JOIN dbo.PeriodicInventoryHeader h ON h.AuditID = d.AuditID " &
            "    WHERE d.ProductID = p.PID " &
            "      AND ISNULL(h.StatusID, 0) = 0 " &
            "      AND h.AuditDate >= @DateFrom " &
            "      AND h.AuditDate <= @DateTo " &
            "      AND (@WarehouseID IS NULL OR h.WarehouseID = @WarehouseID) " &
            "    ORDER BY h.AuditDate DESC, h.AuditID DESC, d.DetailID DESC " &
            ") auditInfo " &
            "WHERE 1=1"

            ' The same parameter is matched against product code, name and barcode, and also
            ' against the audit's user and warehouse text, which are empty for unaudited products.
            If searchText <> "" Then
                query &= " AND (RTRIM(ISNULL(p.ProductCode, '')) LIKE @SearchText OR RTRIM(ISNULL(p.ProductName, '')) LIKE @SearchText OR " &
                         "RTRIM(ISNULL(p.Barcode, '')) LIKE @SearchText OR RTRIM(ISNULL(auditInfo.UserID, '')) LIKE @SearchText OR " &
                         "RTRIM(ISNULL(auditInfo.WarehouseName, '')) LIKE @SearchText)"
            End If

            If selectedCategory <> "" Then
                query &= " AND " & resolvedCategorySql & " = @CategoryName"
            End If

            ' AllProducts adds no condition, so audited and unaudited products are both returned.
            Select Case selectedMode
                Case PeriodicInventoryReportFilterMode.AuditedOnly
                    query &= " AND auditInfo.AuditID IS NOT NULL"
                Case PeriodicInventoryReportFilterMode.NotAuditedOnly
                    query &= " AND auditInfo.AuditID IS NULL"
            End Select

            ' Sorts audited products first, then by name and code.
            query &= " ORDER BY CASE WHEN auditInfo.AuditID IS NULL THEN 1 ELSE 0 END, RTRIM(ISNULL(p.ProductName, '')), RTRIM(ISNULL(p.ProductCode, ''))"

            Using cmd As New SqlClient.SqlCommand(query, con)
                cmd.Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = GetNormalizedDateFromValue()
                cmd.Parameters.Add("@DateTo", SqlDbType.DateTime).Value = GetNormalizedDateToValue()
                ' A null warehouse ID makes the APPLY's (@WarehouseID IS NULL OR ...) test pass
                ' for every warehouse.
                cmd.Parameters.Add("@WarehouseID", SqlDbType.Int).Value = If(warehouseId.HasValue, CType(warehouseId.Value, Object), DBNull.Value)

                If searchText <> "" Then
                    ' The LIKE pattern comes from ProductSearchHelper rather than from raw
                    ' wildcards added here, and it is sent as a parameter.
                    cmd.Parameters.AddWithValue("@SearchText", ProductSearchHelper.BuildProductSearchPattern(searchText, True))
                End If

                If selectedCategory <> "" Then
                    cmd.Parameters.AddWithValue("@CategoryName", selectedCategory)
                End If

                Using da As New SqlClient.SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using

        Return dt
    End Function

    Private Sub ApplyGridFormatting()
        If dgw.Columns.Count = 0 Then
            Return
        End If

        dgw.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells

        ' Quantity, cost and value columns are right-aligned and shown to three decimals, even
        ' though SQL returns four.
        For Each columnName In {"الكمية قبل", "الكمية بعد", "الفرق", "التكلفة", "قيمة قبل الجرد", "قيمة بعد الجرد", "فرق القيمة", "سعر البيع"}
            If dgw.Columns.Contains(columnName) Then
                dgw.Columns(columnName).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                dgw.Columns(columnName).DefaultCellStyle.Format = "N3"
            End If
        Next

        If dgw.Columns.Contains("تاريخ الجرد") Then
            dgw.Columns("تاريخ الجرد").Width = 175
        End If

        ' This format string is mostly superseded, because dgw_CellFormatting sets
        ' FormattingApplied for this column whenever the value is a parsable date.
        For Each column As DataGridViewColumn In dgw.Columns
            If String.Equals(column.HeaderText, "تاريخ الجرد", StringComparison.Ordinal) Then
                column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                column.DefaultCellStyle.Format = ReportDateTimeFormat
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns 0 for a missing row, a missing column or a DB null, so the summary can total rows
    ''' without checking each field.
    ''' </summary>
    Private Function GetDataRowDecimal(ByVal row As DataRow, ByVal columnName As String) As Decimal
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then
            Return 0D
        End If

        Return Convert.ToDecimal(row(columnName))
    End Function

    ''' <summary>
    ''' Derives every label from the bound DataTable rather than from the grid. Passing Nothing
    ''' shows zero counts and totals.
    ''' </summary>
    Private Sub RefreshSummary(ByVal data As DataTable)
        Dim productCount As Integer = 0
        Dim auditedCount As Integer = 0
        Dim totalCostBefore As Decimal = 0D
        Dim totalCostAfter As Decimal = 0D
        Dim increaseCost As Decimal = 0D
        Dim decreaseCost As Decimal = 0D

        If data IsNot Nothing Then
            productCount = data.Rows.Count

            For Each row As DataRow In data.Rows
                ' A row counts as audited when its audit-ID column is non-null and positive, which
                ' matches the rows the SQL labels as audited.
                If Not row.IsNull("مستند") AndAlso Val(row("مستند")) > 0 Then
                    auditedCount += 1
                End If

                totalCostBefore += GetDataRowDecimal(row, "قيمة قبل الجرد")
                totalCostAfter += GetDataRowDecimal(row, "قيمة بعد الجرد")

                ' Increases and decreases are totalled separately as positive amounts. For
                ' example, row differences of +30 and -10 give an increase of 30 and a decrease of
                ' 10, while the net below uses after minus before, giving 20.
                Dim costDifference As Decimal = GetDataRowDecimal(row, "فرق القيمة")
                If costDifference > 0D Then
                    increaseCost += costDifference
                ElseIf costDifference < 0D Then
                    decreaseCost += Math.Abs(costDifference)
                End If
            Next
        End If

        ' Clamped at zero so the not-audited label can never go negative.
        Dim notAuditedCount As Integer = Math.Max(0, productCount - auditedCount)
        Dim netCostDifference As Decimal = totalCostAfter - totalCostBefore

        lblProductsCount.Text = $"عدد الأصناف: {productCount:N0}"
        lblAuditedCount.Text = $"تم جردها: {auditedCount:N0}"
        lblNotAuditedCount.Text = $"لم يتم جردها: {notAuditedCount:N0}"

        lblTotalCostBefore.Text = $"إجمالي التكلفة قبل الجرد = {totalCostBefore:N3}"
        lblTotalCostAfter.Text = $"إجمالي التكلفة بعد الجرد = {totalCostAfter:N3}"
        lblIncreaseCost.Text = $"فرق الزيادة = {increaseCost:N3}"
        lblDecreaseCost.Text = $"فرق النقصان = {decreaseCost:N3}"
        lblNetCostDifference.Text = $"صافي الفرق = {netCostDifference:N3}"

        ' Blue marks a gain, Firebrick a loss and DarkSlateGray zero, the same scheme
        ' dgw_CellFormatting uses for the difference cells.
        lblIncreaseCost.ForeColor = If(increaseCost > 0D, Color.Blue, Color.DarkSlateGray)
        lblDecreaseCost.ForeColor = If(decreaseCost > 0D, Color.Firebrick, Color.DarkSlateGray)
        If netCostDifference > 0D Then
            lblNetCostDifference.ForeColor = Color.Blue
        ElseIf netCostDifference < 0D Then
            lblNetCostDifference.ForeColor = Color.Firebrick
        Else
            lblNetCostDifference.ForeColor = Color.DarkSlateGray
        End If
    End Sub

    Private Sub LoadReport()
        Try
            ' The Finally block restores the cursor whether the query succeeds or throws; a
            ' failure leaves the previous grid contents and summary in place.
            Cursor = Cursors.WaitCursor

            Dim data As DataTable = GetReportData()
            dgw.DataSource = data

            ApplyGridFormatting()
            RefreshSummary(data)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "تقرير الجرد الدوري", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Uses the 12-hour "hh" format plus an explicit Arabic period word instead of the culture's
    ''' AM/PM marker; for example, 14:05:09 becomes 02:05:09 with the evening word.
    ''' </summary>
    Private Function FormatDateTimeWithArabicPeriod(ByVal value As DateTime) As String
        Dim periodText As String = If(value.Hour < 12, "صباحا", "مساء")
        Return value.ToString("dd/MM/yyyy hh:mm:ss") & " " & periodText
    End Function

    ''' <summary>
    ''' Shows expiry as month/year only. Non-date values are parsed if possible, and otherwise shown
    ''' unchanged, so a text value is never lost.
    ''' </summary>
    Private Function FormatExpiryValue(ByVal value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return ""
        End If

        If TypeOf value Is DateTime Then
            Return CType(value, DateTime).ToString("MM/yyyy")
        End If

        Dim parsedDate As DateTime
        If DateTime.TryParse(value.ToString(), parsedDate) Then
            Return parsedDate.ToString("MM/yyyy")
        End If

        Return value.ToString()
    End Function

    Private Sub btnGetData_Click(sender As Object, e As EventArgs) Handles btnGetData.Click
        LoadReport()
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        Reset()
    End Sub

    Private Sub btnExportExcel_Click(sender As Object, e As EventArgs) Handles btnExportExcel.Click
        ' Blocks the export when nothing is loaded, for example right after Reset has cleared the
        ' grid.
        If dgw.Rows.Count = 0 Then
            MessageBox.Show("لا توجد بيانات لتصديرها.", "تقرير الجرد الدوري", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ExportExcel(dgw)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enter in the search box runs the same load as the Get Data button.
    ''' </summary>
    Private Sub txtSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown
        If e.KeyCode = Keys.Enter Then
            LoadReport()
        End If
    End Sub

    Private Sub dgw_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgw.CellFormatting
        ' Header cells and empty or null values keep their default formatting.
        If e.RowIndex < 0 OrElse e.Value Is Nothing OrElse e.Value Is DBNull.Value Then
            Return
        End If

        Dim columnName As String = dgw.Columns(e.ColumnIndex).Name
        ' The colour follows the sign of the value, and the value text itself is left for the
        ' column's N3 format to render.
        If columnName = "الفرق" OrElse columnName = "فرق القيمة" Then
            Dim diffVal As Decimal
            If Decimal.TryParse(e.Value.ToString(), diffVal) Then
                If diffVal > 0 Then
                    e.CellStyle.ForeColor = Color.Blue
                ElseIf diffVal < 0 Then
                    e.CellStyle.ForeColor = Color.Firebrick
                Else
                    e.CellStyle.ForeColor = Color.Black
                End If
            End If
        End If

        ' Setting FormattingApplied stops the grid from applying the column's format string again
        ' to the text built here.
        If dgw.Columns.Contains("تاريخ الجرد") AndAlso e.ColumnIndex = dgw.Columns("تاريخ الجرد").Index Then
            Dim auditDate As DateTime
            If TypeOf e.Value Is DateTime Then
                auditDate = CType(e.Value, DateTime)
                e.Value = FormatDateTimeWithArabicPeriod(auditDate)
                e.FormattingApplied = True
            ElseIf DateTime.TryParse(e.Value.ToString(), auditDate) Then
                e.Value = FormatDateTimeWithArabicPeriod(auditDate)
                e.FormattingApplied = True
            End If

            Return
        End If

        ' Both expiry columns share the same month/year formatting.
        If dgw.Columns.Contains("الصلاحية قبل") AndAlso e.ColumnIndex = dgw.Columns("الصلاحية قبل").Index Then
            e.Value = FormatExpiryValue(e.Value)
            e.FormattingApplied = True

            Return
        End If

        If dgw.Columns.Contains("الصلاحية بعد") AndAlso e.ColumnIndex = dgw.Columns("الصلاحية بعد").Index Then
            e.Value = FormatExpiryValue(e.Value)
            e.FormattingApplied = True

            Return
        End If
    End Sub

    ''' <summary>
    ''' Row colours are chosen by comparing each row's status text with the exact literals written
    ''' by the SQL CASE, so changing either text without the other leaves rows uncoloured.
    ''' </summary>
    Private Sub dgw_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgw.DataBindingComplete
        For Each row As DataGridViewRow In dgw.Rows
            If row Is Nothing OrElse row.IsNewRow Then
                Continue For
            End If

            Dim statusText As String = Convert.ToString(row.Cells("الحالة").Value).Trim()
            If statusText = "تم جرده" Then
                row.DefaultCellStyle.BackColor = Color.FromArgb(226, 239, 218)
                row.DefaultCellStyle.SelectionBackColor = Color.FromArgb(112, 173, 71)
                row.DefaultCellStyle.SelectionForeColor = Color.White
            ElseIf statusText = "لم يتم جرده" Then
                row.DefaultCellStyle.BackColor = Color.FromArgb(252, 228, 214)
                row.DefaultCellStyle.SelectionBackColor = Color.FromArgb(192, 80, 77)
                row.DefaultCellStyle.SelectionForeColor = Color.White
            End If
        Next
    End Sub

End Class

' Runs the sales-based reorder search, fills the reorder grid, and turns the rows the user ticks
' into order data. SearchData reads the filter controls and runs one parameterized query that
' works out stock on hand, sales over a recent window and the quantity needed to cover a chosen
' number of days. It then converts each quantity and price to the product's level-1 unit before
' adding a grid row. After that the grid is the shared state: the selection helpers read the
' select, ID, quantity and price cells back out of it, so the text FormatNumberCell writes is what
' order building later parses.
Imports System.Data.SqlClient

Partial Public Class frmSalesBasedReorder
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Rebuilds the whole grid from the database using the current filter values. Any exception,
    ''' whether from the connection, the query or a conversion, is shown in a message box, and the
    ''' grid is left as it was at that point.
    ''' </summary>
    Private Sub SearchData()
        Try
            Dim salesDays As Integer = Convert.ToInt32(nudSalesDays.Value)
            Dim coverageDays As Integer = Convert.ToInt32(nudCoverageDays.Value)
            ' A Nothing result means no single warehouse is chosen. It is sent as DBNull, so the
            ' StockBalance CTE sums movements across every warehouse.
            Dim warehouseId As Integer? = GetSelectedWarehouseId()
            Dim selectedCategory As String = (If(cmbCategoryFilter.Text, "")).Trim()
            ' The "all categories" entry becomes an empty string, which the query's @Category = ''
            ' test treats as no category filter.
            If String.Equals(selectedCategory, AllCategoriesText, StringComparison.OrdinalIgnoreCase) Then selectedCategory = ""

            ' StockBalance nets the signed movement quantities per product. SalesPeriod totals
            ' sold quantity per product in base units: BaseQty when present, else Qty times
            ' UnitQty when UnitQty is positive, else plain Qty. LastSupplier keeps one supplier
            ' per product, taken from its newest stock receipt, with ST_ID breaking ties on the
            ' same date. RequiredQty is rate × coverage − current stock, floored at zero. For
            ' example, 70 sold over 7 days gives a rate of 10; with 14 coverage days that is 140,
            ' and 140 − 95 on hand leaves 45. CoverDays for the same product is 95 / 10 = 9.5.
            Dim sql As String =
"WITH StockBalance AS (
    SELECT sm.ProductID,
           CAST(SUM(ISNULL(sm.SignedQty,0)) AS DECIMAL(18,4)) AS CurrentQty
    FROM dbo.StockMovement sm
    WHERE (@WarehouseID IS NULL OR sm.WarehouseID=@WarehouseID)
    GROUP BY sm.ProductID
),
SalesPeriod AS (
    SELECT ip.ProductID,
           CAST(SUM(CASE
                        WHEN ip.BaseQty IS NOT NULL THEN ISNULL(ip.BaseQty,0)
                        WHEN ISNULL(ip.UnitQty,0) > 0 THEN ISNULL(ip.Qty,0) * ISNULL(ip.UnitQty,1)
                        ELSE ISNULL(ip.Qty,0)
                    END) AS DECIMAL(18,4)) AS SalesQty
    FROM dbo.Invoice_Product ip
    INNER JOIN dbo.InvoiceInfo ii ON ii.Inv_ID = ip.InvoiceID
    WHERE ii.InvoiceDate >= DATEADD(DAY, 1 - @SalesDays, CAST(GETDATE() AS DATE))
      AND ii.InvoiceDate < DATEADD(DAY, 1, CAST(GETDATE() AS DATE))
    GROUP BY ip.ProductID
),
LastSupplier AS (
    SELECT src.ProductID, src.SupplierName
    FROM (
        SELECT sp.ProductID,
               RTRIM(ISNULL(s.Name,'')) AS SupplierName,
               ROW_NUMBER() OVER (
                   PARTITION BY sp.ProductID
                   ORDER BY st.Date DESC, st.ST_ID DESC
               ) AS rn
        FROM dbo.Stock_Product sp
        INNER JOIN dbo.Stock st ON st.ST_ID = sp.StockID
        LEFT JOIN dbo.Supplier s ON s.ID = st.SupplierID
    ) src
    WHERE src.rn = 1
)
SELECT
    p.PID,
    RTRIM(ISNULL(p.ProductCode,'')) AS ProductCode,
    RTRIM(ISNULL(p.Barcode,'')) AS InternationalBarcode,
    RTRIM(ISNULL(p.ProductName,'')) AS ProductName,
    CAST(ISNULL(p.SellingPrice,0) AS DECIMAL(18,2)) AS SellingPrice,
    CAST(ISNULL(p.CostPrice,0) AS DECIMAL(18,2)) AS PurchasePrice,
    CAST(ISNULL(p.SellingPrice,0) - ISNULL(p.CostPrice,0) AS DECIMAL(18,2)) AS Profit,
    CAST(ISNULL(sp.SalesQty,0) AS DECIMAL(18,4)) AS SalesQty,
    CAST(CASE WHEN @SalesDays > 0 THEN ISNULL(sp.SalesQty,0) / @SalesDays ELSE 0 END AS DECIMAL(18,4)) AS AvgSalesRate,
    CAST(CASE WHEN ISNULL(sb.CurrentQty,0) > 0 THEN ISNULL(sb.CurrentQty,0) ELSE 0 END AS DECIMAL(18,4)) AS IssueQty,
    CAST(CASE
            WHEN ((CASE WHEN @SalesDays > 0 THEN ISNULL(sp.SalesQty,0) / @SalesDays ELSE 0 END) * @CoverageDays) - ISNULL(sb.CurrentQty,0) > 0
            THEN CASE
                    WHEN @RoundRequiredQty = 1 THEN CEILING((((CASE WHEN @SalesDays > 0 THEN ISNULL(sp.SalesQty,0) / @SalesDays ELSE 0 END) * @CoverageDays) - ISNULL(sb.CurrentQty,0)))
                    ELSE (((CASE WHEN @SalesDays > 0 THEN ISNULL(sp.SalesQty,0) / @SalesDays ELSE 0 END) * @CoverageDays) - ISNULL(sb.CurrentQty,0))
                 END
            ELSE 0
         END AS DECIMAL(18,4)) AS RequiredQty,
    CAST(ISNULL(sb.CurrentQty,0) AS DECIMAL(18,4)) AS CurrentQty,
    CAST(ISNULL(p.ReorderPoint,0) AS DECIMAL(18,4)) AS ReorderPoint,
    CAST(CASE
            WHEN @SalesDays > 0 AND ISNULL(sp.SalesQty,0) > 0
            THEN ISNULL(sb.CurrentQty,0) / NULLIF((ISNULL(sp.SalesQty,0) / @SalesDays), 0)
            ELSE 0
         END AS DECIMAL(18,2)) AS CoverDays,
    RTRIM(ISNULL(p.LargeUnitName, N'وحدة')) AS UnitName,
    RTRIM(ISNULL(p.LargeUnitName, N'وحدة')) AS LargeUnitName,
    RTRIM(ISNULL(p.MediumUnitName, N'وحدة')) AS MediumUnitName,
    RTRIM(ISNULL(p.SmallUnitName, N'وحدة')) AS SmallUnitName,
    CAST(ISNULL(p.LargeUnitQty,1) AS DECIMAL(18,4)) AS LargeUnitQty,
    CAST(ISNULL(p.MediumUnitQty,1) AS DECIMAL(18,4)) AS MediumUnitQty,
    CAST(ISNULL(p.SmallUnitQty,1) AS DECIMAL(18,4)) AS SmallUnitQty,
    RTRIM(ISNULL(p.DefaultSalesUnit, 'Large')) AS DefaultSalesUnit,
    RTRIM(ISNULL(p.DefaultPurchaseUnit, 'Large')) AS DefaultPurchaseUnit,
    RTRIM(ISNULL(c.CategoryName,'')) AS CompanyName,
    RTRIM(ISNULL(ls.SupplierName,'')) AS SupplierName
FROM dbo.Product p
LEFT JOIN dbo.SubCategory sc ON p.SubCategoryID = sc.ID
LEFT JOIN dbo.Category c ON sc.CategoryID = c.CategoryID
LEFT JOIN StockBalance sb ON sb.ProductID = p.PID
LEFT JOIN SalesPeriod sp ON sp.ProductID = p.PID
LEFT JOIN LastSupplier ls ON ls.ProductID = p.PID
WHERE (@Search = '' OR RTRIM(ISNULL(p.ProductCode,'')) LIKE @SearchLike OR RTRIM(ISNULL(p.Barcode,'')) LIKE @SearchLike OR RTRIM(ISNULL(p.ProductName,'')) LIKE @SearchLike)
  AND " & ProductDealingHelper.ProductUsableSql("p") & "
  AND (@Supplier = '' OR RTRIM(ISNULL(ls.SupplierName,'')) LIKE @SupplierLike)
  AND (@Category = '' OR RTRIM(ISNULL(c.CategoryName,'')) = @Category)
  -- «لا تكفي» only: drop the enough items here instead of sending all ~23k over the VPN (2026-12-03).
  AND (@OnlyShortage = 0 OR ((CASE WHEN @SalesDays > 0 THEN ISNULL(sp.SalesQty,0) / @SalesDays ELSE 0 END) * @CoverageDays) - ISNULL(sb.CurrentQty,0) > 0)
ORDER BY
    CASE
        WHEN ((CASE WHEN @SalesDays > 0 THEN ISNULL(sp.SalesQty,0) / @SalesDays ELSE 0 END) * @CoverageDays) - ISNULL(sb.CurrentQty,0) > 0 THEN 0
        ELSE 1
    END,
    ProductName
OPTION (RECOMPILE)"

            Dim searchDt As New DataTable()

            Using cn As New SqlConnection(cs)
                cn.Open()
                Using cmd As New SqlCommand(sql, cn)
                    ' This parameter is typed explicitly because AddWithValue cannot infer a SQL
                    ' type from DBNull.
                    cmd.Parameters.Add("@WarehouseID", SqlDbType.Int).Value = If(warehouseId.HasValue, CType(warehouseId.Value, Object), DBNull.Value)
                    ' The sales window is the last @SalesDays calendar days including today. With
                    ' 7 and today D, it runs from D−6 up to but not including D+1. A value of 0
                    ' makes every rate expression return 0 instead of dividing by zero.
                    cmd.Parameters.AddWithValue("@SalesDays", salesDays)
                    cmd.Parameters.AddWithValue("@CoverageDays", coverageDays)
                    ' When this is 1, a fractional shortage is rounded up with CEILING. For
                    ' example, 50 sold over 7 days with 10 coverage days gives 71.43 − 60 = 11.43,
                    ' which becomes 12.
                    cmd.Parameters.AddWithValue("@RoundRequiredQty", If(chkRoundRequiredQty.Checked, 1, 0))
                    cmd.Parameters.AddWithValue("@Search", txtSearch.Text.Trim())
                    cmd.Parameters.AddWithValue("@SearchLike", ProductSearchHelper.BuildProductSearchPattern(txtSearch.Text.Trim(), True))
                    cmd.Parameters.AddWithValue("@Supplier", txtSupplier.Text.Trim())
                    cmd.Parameters.AddWithValue("@SupplierLike", "%" & txtSupplier.Text.Trim() & "%")
                    cmd.Parameters.AddWithValue("@Category", selectedCategory)
                    ' The server-side shortage filter is on only when "only shortage" is ticked
                    ' alone. If both boxes are ticked, all rows come back and the loop below keeps
                    ' them all.
                    cmd.Parameters.AddWithValue("@OnlyShortage", If(chkOnlyShortage.Checked AndAlso Not chkOnlyEnough.Checked, 1, 0))
                    ' The timeout is raised to 120 seconds because the query aggregates all stock
                    ' movements and invoice lines on every run.
                    cmd.CommandTimeout = 120
                    Using OpenPerfTrace.StepTimer("SalesBasedReorder", "search query + read")
                        Using da As New SqlDataAdapter(cmd)
                            da.Fill(searchDt)
                        End Using
                    End Using
                End Using
            End Using

            ' The grid is cleared only after the query succeeds, so a failed search leaves the
            ' earlier results on screen.
            dgvReorder.Rows.Clear()

            For Each rw As DataRow In searchDt.Rows
                Dim unitInfo As ProductUnitHelper.ProductUnitInfo = BuildUnitInfoFromRow(rw)
                Dim largeUnitName As String = GetLargeUnitName(unitInfo)
                ' Stored prices are converted from each product's default sales or purchase unit
                ' to the level-1 unit shown in the unit column. Profit is then recomputed from the
                ' converted prices, not taken from the query's Profit column.
                Dim sellingPrice As Decimal = ProductUnitHelper.ConvertPriceFromDefaultUnit(unitInfo, GetRowDecimal(rw, "SellingPrice"), unitInfo.DefaultSalesUnit, largeUnitName)
                Dim purchasePrice As Decimal = ProductUnitHelper.ConvertPriceFromDefaultUnit(unitInfo, GetRowDecimal(rw, "PurchasePrice"), unitInfo.DefaultPurchaseUnit, largeUnitName)
                Dim profit As Decimal = Math.Round(sellingPrice - purchasePrice, 4)
                ' The query returns quantities in base units. Each one is converted with the same
                ' level-1 conversion, so every quantity matches the unit name shown in the row.
                Dim salesQty As Decimal = ConvertQtyToLargeUnit(unitInfo, GetRowDecimal(rw, "SalesQty"))
                Dim avgRate As Decimal = ConvertQtyToLargeUnit(unitInfo, GetRowDecimal(rw, "AvgSalesRate"))
                Dim issueQty As Decimal = ConvertQtyToLargeUnit(unitInfo, GetRowDecimal(rw, "IssueQty"))
                Dim requiredQty As Decimal = ConvertQtyToLargeUnit(unitInfo, GetRowDecimal(rw, "RequiredQty"))
                Dim currentQty As Decimal = ConvertQtyToLargeUnit(unitInfo, GetRowDecimal(rw, "CurrentQty"))
                Dim reorderPoint As Decimal = ConvertQtyToLargeUnit(unitInfo, GetRowDecimal(rw, "ReorderPoint"))

                ' The shortage and enough filters are applied here on the converted RequiredQty.
                ' "Only enough" exists only on this side. When both boxes or neither box are
                ' ticked, every row is kept.
                Dim includeRow As Boolean = True
                If chkOnlyShortage.Checked AndAlso Not chkOnlyEnough.Checked Then
                    includeRow = requiredQty > 0D
                ElseIf chkOnlyEnough.Checked AndAlso Not chkOnlyShortage.Checked Then
                    includeRow = requiredQty <= 0D
                End If
                If Not includeRow Then Continue For

                ' The order of these values must match the grid's column order. The first value
                ' fills the select checkbox, and the last one fills the hidden product ID column
                ' that the selection helpers read back.
                dgvReorder.Rows.Add(
                    False,
                    rw("ProductCode").ToString(),
                    rw("InternationalBarcode").ToString(),
                    rw("ProductName").ToString(),
                    FormatNumberCell(sellingPrice),
                    FormatNumberCell(purchasePrice),
                    FormatNumberCell(profit),
                    FormatNumberCell(salesQty),
                    FormatNumberCell(avgRate),
                    FormatNumberCell(issueQty),
                    FormatNumberCell(requiredQty),
                    FormatNumberCell(currentQty),
                    FormatNumberCell(reorderPoint),
                    FormatNumberCell(rw("CoverDays")),
                    largeUnitName,
                    rw("CompanyName").ToString(),
                    rw("SupplierName").ToString(),
                    rw("PID").ToString()
                )
            Next

            ' The count is taken after client-side filtering, so it reflects the rows shown, not
            ' the rows the query returned.
            lblCount.Text = "عدد الأصناف: " & dgvReorder.Rows.Count.ToString("N0")
            ' This is called only after the grid has been refilled, so it works on the new rows.
            ReapplyAumetResults()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Val reads the leading number with '.' as the decimal separator and returns 0 for text that
    ''' does not start with a number. Math.Round on Decimal rounds half to even, so 12.345 is shown
    ''' as 12.34.
    ''' </summary>
    Private Function FormatNumberCell(value As Object) As String
        Return Math.Round(CDec(Val(value.ToString())), 2).ToString("0.00")
    End Function

    ''' <summary>
    ''' Returns 0 when the row, its table or the column is missing. A DBNull value becomes "" and
    ''' Val turns that into 0.
    ''' </summary>
    Private Function GetRowDecimal(row As DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return 0D
        Return CDec(Val(row(columnName).ToString()))
    End Function

    ''' <summary>
    ''' Fills each gap with a safe default so the unit conversions never see an empty name or a
    ''' non-positive factor. Missing medium and small names copy the large name, factors of 0 or
    ''' less become 1, and missing default units become "Large".
    ''' </summary>
    Private Function BuildUnitInfoFromRow(row As DataRow) As ProductUnitHelper.ProductUnitInfo
        Dim info As New ProductUnitHelper.ProductUnitInfo() With {
            .LargeUnitName = row("LargeUnitName").ToString().Trim(),
            .MediumUnitName = row("MediumUnitName").ToString().Trim(),
            .SmallUnitName = row("SmallUnitName").ToString().Trim(),
            .LargeUnitQty = GetRowDecimal(row, "LargeUnitQty"),
            .MediumUnitQty = GetRowDecimal(row, "MediumUnitQty"),
            .SmallUnitQty = GetRowDecimal(row, "SmallUnitQty"),
            .DefaultSalesUnit = row("DefaultSalesUnit").ToString().Trim(),
            .DefaultPurchaseUnit = row("DefaultPurchaseUnit").ToString().Trim()
        }
        If String.IsNullOrWhiteSpace(info.LargeUnitName) Then info.LargeUnitName = "وحدة"
        If String.IsNullOrWhiteSpace(info.MediumUnitName) Then info.MediumUnitName = info.LargeUnitName
        If String.IsNullOrWhiteSpace(info.SmallUnitName) Then info.SmallUnitName = info.LargeUnitName
        If info.LargeUnitQty <= 0D Then info.LargeUnitQty = 1D
        If info.MediumUnitQty <= 0D Then info.MediumUnitQty = 1D
        If info.SmallUnitQty <= 0D Then info.SmallUnitQty = 1D
        If String.IsNullOrWhiteSpace(info.DefaultSalesUnit) Then info.DefaultSalesUnit = "Large"
        If String.IsNullOrWhiteSpace(info.DefaultPurchaseUnit) Then info.DefaultPurchaseUnit = "Large"
        Return info
    End Function

    Private Function GetLargeUnitName(info As ProductUnitHelper.ProductUnitInfo) As String
        ' Level 1 is the same level that ConvertQtyToLargeUnit uses, so the unit column and the
        ' quantities stay consistent.
        Dim unitName As String = ProductUnitHelper.GetUnitNameByLevel(info, 1).Trim()
        If unitName = "" Then unitName = "وحدة"
        Return unitName
    End Function

    Private Function ConvertQtyToLargeUnit(info As ProductUnitHelper.ProductUnitInfo, baseQty As Decimal) As Decimal
        Return ProductUnitHelper.ConvertSmallQtyToUnitByLevel(info, baseQty, 1)
    End Function

    ''' <summary>
    ''' A warehouse entry equal to the "all" text is stored as an empty name.
    ''' </summary>
    Private Function GetSelectedWarehouseNameForSave() As String
        Dim warehouseName As String = WarehouseHelper.GetSelectedWarehouseName(cmbWarehouse)
        If String.Equals(warehouseName, AllCategoriesText, StringComparison.OrdinalIgnoreCase) Then
            Return ""
        End If
        Return warehouseName
    End Function

    ''' <summary>
    ''' Collects the IDs of ticked rows in grid order. Rows whose checkbox value does not parse as
    ''' True, and rows with an ID of 0 or less, are skipped.
    ''' </summary>
    Private Function GetSelectedProductIds() As List(Of Integer)
        Dim selectedIds As New List(Of Integer)()

        For Each row As DataGridViewRow In dgvReorder.Rows
            If row.IsNewRow Then Continue For

            Dim isSelected As Boolean = False
            If row.Cells("colSelect").Value IsNot Nothing Then
                Boolean.TryParse(row.Cells("colSelect").Value.ToString(), isSelected)
            End If
            If Not isSelected Then Continue For

            Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value.ToString()))
            If productId > 0 Then selectedIds.Add(productId)
        Next

        Return selectedIds
    End Function

    ''' <summary>
    ''' Rounding up is the default. It gives false only when round-down is checked and round-up is
    ''' not, so with neither option checked the quantity is rounded up.
    ''' </summary>
    Private Function ShouldRoundOnlineOrderQtyUp() As Boolean
        Return rdoOnlineOrderRoundUp.Checked OrElse Not rdoOnlineOrderRoundDown.Checked
    End Function

    ''' <summary>
    ''' Every selected product is ordered in whole units with a minimum of one. For example, 2.3
    ''' becomes 3 when rounding up or 2 when rounding down, and 0.4 rounded down gives 0, which is
    ''' raised to 1. A quantity of zero or less also becomes 1.
    ''' </summary>
    Private Function NormalizeOnlineOrderRequiredQty(requiredQty As Decimal) As Decimal
        If requiredQty <= 0D Then Return 1D

        Dim normalizedQty As Decimal
        If ShouldRoundOnlineOrderQtyUp() Then
            normalizedQty = Math.Ceiling(requiredQty)
        Else
            normalizedQty = Math.Floor(requiredQty)
        End If

        If normalizedQty <= 0D Then normalizedQty = 1D
        Return normalizedQty
    End Function

    Private Function CaptureOrderItems() As List(Of PurchaseOrderItemSnapshot)
        dgvReorder.EndEdit()
        Dim list As New List(Of PurchaseOrderItemSnapshot)
        Dim companies As DataTable = PurchaseOrderHistory.LoadOrderProducerCompanies()
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand("SELECT ProducerCompanyID FROM dbo.Product WHERE PID=@id", cn)
                cmd.Parameters.Add("@id", SqlDbType.Int)
                For Each row As DataGridViewRow In dgvReorder.Rows
                    Dim isSelected As Boolean
                    If row.IsNewRow OrElse Not Boolean.TryParse(Convert.ToString(row.Cells("colSelect").Value), isSelected) OrElse Not isSelected Then Continue For
                    cmd.Parameters("@id").Value = CInt(row.Cells("colProductID").Value)
                    ' A missing product or a NULL ProducerCompanyID gives an empty string here,
                    ' which matches no company, so the manufacturer name stays empty.
                    Dim mfg As String = Convert.ToString(cmd.ExecuteScalar())
                    Dim mfgName As String = ""
                    ' The lookup compares IDs as strings and stops at the first company row that
                    ' matches.
                    For Each com As DataRow In companies.Rows
                        If Convert.ToString(com("LookupID")) = mfg Then mfgName = Convert.ToString(com("LookupName")) : Exit For
                    Next
                    list.Add(New PurchaseOrderItemSnapshot With {
                        .code = Convert.ToString(row.Cells("colProductCode").Value),
                        .name = Convert.ToString(row.Cells("colProductName").Value),
                        .quantity = Decimal.Parse(Convert.ToString(row.Cells("colRequiredQty").Value)),
                        .unit = Convert.ToString(row.Cells("colUnitName").Value),
                        .selling_price = Decimal.Parse(Convert.ToString(row.Cells("colSellingPrice").Value)),
                        .product_type = Convert.ToString(row.Cells("colCompanyName").Value),
                        .barcode = Convert.ToString(row.Cells("colInternationalBarcode").Value),
                        .manufacturer = mfgName
                    })
                Next
            End Using
        End Using
        Return list
    End Function
    ''' <summary>
    ''' Builds the order list for the ticked products. Quantities are normalized to whole units and
    ''' estimated costs are read from the grid. Product names, codes, barcodes and prices are then
    ''' reloaded from dbo.Product in a single query.
    ''' </summary>
    Private Function LoadSelectedOnlineOrderProducts() As List(Of AumetBulkOrderProductInfo)
        dgvReorder.EndEdit()
        Dim selectedProductIds As List(Of Integer) = GetSelectedProductIds()
        Dim products As New List(Of AumetBulkOrderProductInfo)()

        ' Snapshots are built before the empty-selection check, so they are produced even when the
        ' method then returns an empty list.
        Dim orderItemsFromGrid = CaptureOrderItems()
        Dim requiredQtyByProductId As New Dictionary(Of Integer, Decimal)()
        Dim estimatedCostByProductId As New Dictionary(Of Integer, Decimal)()

        If selectedProductIds.Count = 0 Then Return products

        ' If the same product ID appears more than once, the last ticked row wins in both
        ' dictionaries.
        For Each row As DataGridViewRow In dgvReorder.Rows
            If row.IsNewRow Then Continue For

            Dim isSelected As Boolean = False
            If row.Cells("colSelect").Value IsNot Nothing Then
                Boolean.TryParse(row.Cells("colSelect").Value.ToString(), isSelected)
            End If
            If Not isSelected Then Continue For

            Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value.ToString()))
            If productId <= 0 Then Continue For

            Dim requiredQty As Decimal = CDec(Val(row.Cells("colRequiredQty").Value.ToString()))
            requiredQty = NormalizeOnlineOrderRequiredQty(requiredQty)
            requiredQtyByProductId(productId) = requiredQty
            estimatedCostByProductId(productId) = Decimal.Parse(Convert.ToString(row.Cells("colPurchasePrice").Value))
        Next

        ' One named parameter is created per ID (@id0, @id1, …), so the IN list is fully
        ' parameterized and its size matches the selection.
        Dim paramNames As New List(Of String)()
        For i As Integer = 0 To selectedProductIds.Count - 1
            paramNames.Add("@id" & i.ToString())
        Next

        Dim sql As String = "SELECT PID, RTRIM(ISNULL(ProductCode,'')) AS ProductCode, " &
            "RTRIM(ISNULL(ProductName,'')) AS ProductNameEn, " &
            "RTRIM(ISNULL(product_name_ar,'')) AS ProductNameAr, " &
            "RTRIM(ISNULL(Barcode,'')) AS Barcode, " &
            "ISNULL(SellingPrice,0) AS SellingPrice " &
            "FROM dbo.Product WHERE PID IN (" & String.Join(",", paramNames.ToArray()) & ")"

        Dim byProduct As New Dictionary(Of Integer, AumetBulkOrderProductInfo)()

        Using cn As New SqlClient.SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlClient.SqlCommand(sql, cn)
                For i As Integer = 0 To selectedProductIds.Count - 1
                    cmd.Parameters.AddWithValue(paramNames(i), selectedProductIds(i))
                Next

                Using rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    While rd.Read()
                        Dim product As New AumetBulkOrderProductInfo() With {
                            .ProductId = CInt(Val(rd("PID").ToString())),
                            .ProductCode = rd("ProductCode").ToString().Trim(),
                            .ProductNameEn = rd("ProductNameEn").ToString().Trim(),
                            .ProductNameAr = rd("ProductNameAr").ToString().Trim(),
                            .Barcode = rd("Barcode").ToString().Trim(),
                            .RequiredQty = 1D,
                            .Price = CDec(Val(rd("SellingPrice").ToString()))
                        }

                        ' When only one language name exists, it is copied to the other, so both
                        ' fields are filled whenever either one is.
                        If product.ProductNameAr = "" Then product.ProductNameAr = product.ProductNameEn
                        If product.ProductNameEn = "" Then product.ProductNameEn = product.ProductNameAr

                        ' Products read from the database but not in the dictionaries keep a
                        ' quantity of 1 and no cost or snapshot. The snapshot is matched by
                        ' product code, and the first one with that code is used.
                        If requiredQtyByProductId.ContainsKey(product.ProductId) Then
                            product.RequiredQty = requiredQtyByProductId(product.ProductId)
                            product.EstimatedUnitCost = estimatedCostByProductId(product.ProductId)
                            product.OrderItem = orderItemsFromGrid.Find(Function(item) item.code = product.ProductCode)
                        End If

                        byProduct(product.ProductId) = product
                    End While
                End Using
            End Using
        End Using

        ' Results are rebuilt in grid selection order, because the IN query returns rows in no
        ' guaranteed order. IDs that no longer exist in dbo.Product are dropped.
        For Each productId In selectedProductIds
            If byProduct.ContainsKey(productId) Then
                products.Add(byProduct(productId))
            End If
        Next

        Return products
    End Function

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        ' An empty warehouse list means the list failed to load, so the search is refused instead
        ' of running with no warehouse context.
        If cmbWarehouse.Items.Count = 0 Then
            MessageBox.Show("تعذر تحميل قائمة المخازن.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbWarehouse.Focus()
            Exit Sub
        End If
        ' A search needs an explicit choice, either one warehouse or the "all" entry, so a blank
        ' selection is rejected.
        If cmbWarehouse.SelectedIndex < 0 Then
            MessageBox.Show("اختر المخزن أو اتركه على الكل قبل البحث.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
            cmbWarehouse.Focus()
            Exit Sub
        End If

        SearchData()
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        Reset()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only an informational message is shown here; no data is read or changed.
    ''' </summary>
    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        MessageBox.Show("الطباعة لهذه الشاشة ستكون الخطوة التالية عند الحاجة.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Only an informational message is shown here; reorder points are not changed.
    ''' </summary>
    Private Sub btnUpdateReorder_Click(sender As Object, e As EventArgs) Handles btnUpdateReorder.Click
        MessageBox.Show("تحديث حد الطلب من هذه الشاشة جاهز كزر، ويمكن ربطه بالاعتماد الذي تريده لاحقاً.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

End Class

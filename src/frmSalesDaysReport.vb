' Builds a sales report from the InvoiceInfo table, grouped by invoice date and warehouse, or by
' date, hour and warehouse when the hourly option is checked. The SQL is assembled at run time
' from INFORMATION_SCHEMA checks, so each optional column or table falls back to a constant zero
' or an empty name when it is absent. LoadReport runs the query and stores the raw rows in
' _baseData. It then builds _displayData, a copy with an appended totals row, and binds that copy
' to the grid. Summary labels are computed from _baseData so the totals row is never counted
' twice. The export reuses _displayData and the label texts, so it reflects the last successful
' load.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Text

Public Class frmSalesDaysReport
    ''' <summary>
    ''' These captions serve as the SQL aliases, the DataTable column names, the grid column keys
    ''' and the names NormalizeResultColumns assigns by position, so one edit here renames a column
    ''' everywhere.
    ''' </summary>
    Private Const ColDate As String = "التاريخ"
    Private Const ColHour As String = "الساعة"
    Private Const ColWarehouse As String = "المخزن"
    Private Const ColEmployee As String = "الموظف"
    Private Const ColInvoiceCount As String = "عدد الفواتير"
    Private Const ColItemsCount As String = "عدد الأصناف"
    Private Const ColGrossTotal As String = "قيمة الفواتير"
    Private Const ColAfterDiscount As String = "بعد الخصم"
    Private Const ColPaidTotal As String = "نقدية البيع"
    Private Const ColDiscountTotal As String = "الخصم"
    ''' <summary>
    ''' ApplyTotalRowStyle finds the totals row by matching this text in the employee column; data
    ''' rows never carry it because their employee cell is the all-employees label.
    ''' </summary>
    Private Const TotalRowLabel As String = "الإجمالي"
    ''' <summary>
    ''' Written into every data row's employee column by the query, and reused in the export as the
    ''' warehouse caption when no warehouse filter is set.
    ''' </summary>
    Private Const AllEmployeesLabel As String = "الكل"
    ''' <summary>
    ''' Shown for groups whose trimmed warehouse name is empty, including every row when InvoiceInfo
    ''' has neither StoreName nor StoreID.
    ''' </summary>
    Private Const UnknownWarehouseLabel As String = "غير محدد"

    ''' <summary>
    ''' _baseData holds only the grouped query rows; _displayData is a copy of it plus one totals
    ''' row, and it is what the grid and the export use.
    ''' </summary>
    Private _baseData As DataTable = Nothing
    Private _displayData As DataTable = Nothing
    Private _presetDateFrom As Date? = Nothing
    Private _presetDateTo As Date? = Nothing
    ''' <summary>
    ''' Set while UpdateHourModeUi runs so that a nested call made during the UI changes returns at
    ''' once instead of recursing.
    ''' </summary>
    Private _changingHourMode As Boolean = False

    ''' <summary>
    ''' Must be called before the form loads; the stored dates are applied in the Load handler after
    ''' ResetFilters, which would otherwise overwrite them.
    ''' </summary>
    Public Sub SetDateRange(dateFrom As Date, dateTo As Date)
        _presetDateFrom = dateFrom
        _presetDateTo = dateTo
    End Sub

    Private Sub frmSalesDaysReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' When the warehouse schema check fails the handler stops here, leaving the filters
            ' and the hour-mode UI at their designer state.
            If Not WarehouseHelper.EnsureWarehouseSchema(cs) Then Return

            WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbWarehouse, cs, "")
            ' ResetFilters clears the warehouse choice, so it has to run after the combo is
            ' filled, and before the preset dates so they survive.
            ResetFilters()

            If _presetDateFrom.HasValue Then
                dtpDateFrom.Value = _presetDateFrom.Value
            End If
            If _presetDateTo.HasValue Then
                dtpDateTo.Value = _presetDateTo.Value
            End If

            UpdateHourModeUi()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "مبيعات أيام", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the defaults: the first of the current month through today, a full-day time window,
    ''' daily mode, no warehouse, and an empty grid and summary.
    ''' </summary>
    Public Sub ResetFilters()
        dtpDateFrom.Value = New Date(Today.Year, Today.Month, 1)
        dtpDateTo.Value = Today
        dtpTimeFrom.Value = Date.Today
        ' 23:59 becomes 1439 minutes in GetMinutesOfDay, the last whole minute of the day, so with
        ' the 0 start the hourly window covers the full day.
        dtpTimeTo.Value = Date.Today.AddHours(23).AddMinutes(59)
        chkByHour.Checked = False

        ' Selects the item whose value is 0 when the combo is data-bound; an unbound combo can
        ' only be cleared through its text.
        If cmbWarehouse.DataSource IsNot Nothing Then
            cmbWarehouse.SelectedValue = 0
        Else
            cmbWarehouse.Text = ""
        End If

        ' Both cached tables are dropped, so the export reports no data until LoadReport runs
        ' again.
        _baseData = Nothing
        _displayData = Nothing
        dgw.DataSource = Nothing
        dgw.Rows.Clear()

        UpdateHourModeUi()
        RefreshSummary(Nothing)
    End Sub

    Private Function IsHourlyModeEnabled() As Boolean
        Return chkByHour IsNot Nothing AndAlso chkByHour.Checked
    End Function

    Private Function GetTimeFromValue() As TimeSpan
        Return dtpTimeFrom.Value.TimeOfDay
    End Function

    Private Function GetTimeToValue() As TimeSpan
        Return dtpTimeTo.Value.TimeOfDay
    End Function

    ''' <summary>
    ''' Seconds are discarded: 13:45:30 gives 825.5 total minutes, which truncates to 825, the same
    ''' minute-of-day the SQL computes from DATEPART.
    ''' </summary>
    Private Function GetMinutesOfDay(timeValue As TimeSpan) As Integer
        Return CInt(Math.Truncate(timeValue.TotalMinutes))
    End Function

    ''' <summary>
    ''' Shows the time pickers only in hourly mode and switches the form and header captions to
    ''' match the current mode.
    ''' </summary>
    Private Sub UpdateHourModeUi()
        If _changingHourMode Then Return

        _changingHourMode = True
        Try
            Dim useHourMode As Boolean = IsHourlyModeEnabled()
            Me.lblTimeFrom.Visible = useHourMode
            Me.lblTimeTo.Visible = useHourMode
            Me.dtpTimeFrom.Visible = useHourMode
            Me.dtpTimeTo.Visible = useHourMode
            Me.Text = If(useHourMode, "مبيعات ساعات", "مبيعات أيام")
            Me.Label1.Text = If(useHourMode, "تقرير مبيعات ساعات", "تقرير مبيعات أيام")
        Finally
            _changingHourMode = False
        End Try
    End Sub


    ''' <summary>
    ''' Matches on the table name only, in any schema, and opens its own connection for each call.
    ''' </summary>
    Private Function TableExists(tableName As String) As Boolean
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                Using cmd As New SqlCommand("SELECT COUNT(1) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME=@TableName", cn)
                    cmd.Parameters.AddWithValue("@TableName", tableName)
                    Return Val(cmd.ExecuteScalar()) > 0
                End Using
            End Using
        Catch
            ' Any failure, including a connection error, is reported as a missing table, so the
            ' report then drops that part of its SQL.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each optional column is probed with a separate connection; on any exception the column is
    ''' treated as absent and its expression falls back to 0 or an empty name.
    ''' </summary>
    Private Function TableHasColumn(tableName As String, columnName As String) As Boolean
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                Using cmd As New SqlCommand("SELECT COUNT(1) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@TableName AND COLUMN_NAME=@ColumnName", cn)
                    cmd.Parameters.AddWithValue("@TableName", tableName)
                    cmd.Parameters.AddWithValue("@ColumnName", columnName)
                    Return Val(cmd.ExecuteScalar()) > 0
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    Private Function GetDateFromValue() As Date
        Return dtpDateFrom.Value.Date
    End Function

    Private Function GetDateToValue() As Date
        Return dtpDateTo.Value.Date
    End Function

    ''' <summary>
    ''' Runs before any query; it shows a warning and focuses the offending picker, and returns
    ''' False so LoadReport stops.
    ''' </summary>
    Private Function ValidateFilters() As Boolean
        If GetDateFromValue() > GetDateToValue() Then
            MessageBox.Show("تاريخ من يجب ألا يكون أكبر من تاريخ إلى.", "مبيعات أيام", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            dtpDateFrom.Focus()
            Return False
        End If

        ' Equal start and end minutes are rejected because they would reach the wrap-around branch
        ' of the time filter, whose OR condition matches every minute of the day.
        If IsHourlyModeEnabled() AndAlso GetMinutesOfDay(GetTimeFromValue()) = GetMinutesOfDay(GetTimeToValue()) Then
            MessageBox.Show("يرجى تحديد مدى ساعات صحيح أو إلغاء خيار حسب الساعة.", "مبيعات أيام", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            dtpTimeFrom.Focus()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds the grouped query with correlated subqueries for the item count, the warehouse name
    ''' and the line discounts. Each probe decides whether a column is read or replaced by a
    ''' constant, then the date, status, warehouse and time filters are appended before GROUP BY.
    ''' </summary>
    Private Function GetReportData() As DataTable
        Dim dt As New DataTable()
        Dim hasInvoiceStatus As Boolean = TableHasColumn("InvoiceInfo", "InvoiceStatus")
        Dim hasStoreIdColumn As Boolean = TableHasColumn("InvoiceInfo", "StoreID")
        Dim hasStoreNameColumn As Boolean = TableHasColumn("InvoiceInfo", "StoreName")
        Dim hasItemsCountColumn As Boolean = TableHasColumn("InvoiceInfo", "ItemsCount")
        Dim hasGrandTotalColumn As Boolean = TableHasColumn("InvoiceInfo", "GrandTotal")
        Dim hasTotalPaidColumn As Boolean = TableHasColumn("InvoiceInfo", "TotalPaid")
        Dim hasInvoiceDiscountColumn As Boolean = TableHasColumn("InvoiceInfo", "InvoiceDiscountAmount")
        Dim hasExtraChargesColumn As Boolean = TableHasColumn("InvoiceInfo", "ExtraCharges")
        Dim hasDeliveryChargesColumn As Boolean = TableHasColumn("InvoiceInfo", "DeliveryCharges")
        Dim hasInvoiceProductTable As Boolean = TableExists("Invoice_Product")
        Dim hasInvoiceProductDiscount As Boolean = hasInvoiceProductTable AndAlso TableHasColumn("Invoice_Product", "Discount")

        ' Prefers the stored ItemsCount; otherwise it counts Invoice_Product rows per invoice, and
        ' with neither available every invoice counts as zero items.
        Dim itemsCountExpr As String =
            If(hasItemsCountColumn,
               "ISNULL(ii.ItemsCount, 0)",
               If(hasInvoiceProductTable,
                  "ISNULL((SELECT COUNT(1) FROM dbo.Invoice_Product ip WHERE ip.InvoiceID = ii.Inv_ID), 0)",
                  "0"))

        ' StoreName takes precedence over a lookup by StoreID; with neither column the name stays
        ' empty and the display expression turns it into the unknown-warehouse label.
        Dim warehouseNameExpr As String = "N''"
        If hasStoreNameColumn Then
            warehouseNameExpr = "RTRIM(ISNULL(ii.StoreName, N''))"
        ElseIf hasStoreIdColumn Then
            warehouseNameExpr = "ISNULL((SELECT TOP 1 RTRIM(ISNULL(w.WarehouseName, N'')) FROM dbo.Warehouses w WHERE w.WarehouseID = ii.StoreID), N'')"
        End If
        ' The same expression is selected, grouped and ordered on, so names that differ only by
        ' surrounding spaces fall into one group.
        Dim warehouseDisplayExpr As String =
            "CASE WHEN LTRIM(RTRIM(" & warehouseNameExpr & ")) = N'' THEN N'" & UnknownWarehouseLabel & "' ELSE LTRIM(RTRIM(" & warehouseNameExpr & ")) END"

        Dim grandTotalExpr As String = If(hasGrandTotalColumn, "ISNULL(ii.GrandTotal, 0)", "0")
        Dim totalPaidExpr As String = If(hasTotalPaidColumn, "ISNULL(ii.TotalPaid, 0)", "0")
        Dim invoiceDiscountExpr As String = If(hasInvoiceDiscountColumn, "ISNULL(ii.InvoiceDiscountAmount, 0)", "0")
        Dim lineDiscountExpr As String =
            If(hasInvoiceProductDiscount,
               "ISNULL((SELECT SUM(ISNULL(ip.Discount, 0)) FROM dbo.Invoice_Product ip WHERE ip.InvoiceID = ii.Inv_ID), 0)",
               "0")
        ' Invoice-level and line-level discounts are added together; a missing source contributes
        ' a literal 0.
        Dim totalDiscountExpr As String = "(" & invoiceDiscountExpr & " + " & lineDiscountExpr & ")"
        Dim extraChargesExpr As String = If(hasExtraChargesColumn, "ISNULL(ii.ExtraCharges, 0)", "0")
        Dim deliveryChargesExpr As String = If(hasDeliveryChargesColumn, "ISNULL(ii.DeliveryCharges, 0)", "0")
        ' Net amount per invoice: grand total minus discounts plus extra and delivery charges,
        ' e.g. 100 - (5 + 3) + 2 + 10 = 104.
        Dim finalTotalExpr As String = "(" & grandTotalExpr & " - " & totalDiscountExpr & " + " & extraChargesExpr & " + " & deliveryChargesExpr & ")"
        Dim selectedWarehouseId As Integer? = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
        Dim selectedWarehouseName As String = WarehouseHelper.GetWarehouseFilterValue(cmbWarehouse)
        Dim useHourMode As Boolean = IsHourlyModeEnabled()
        ' Minute of day as an integer, e.g. 14:37 gives 14 * 60 + 37 = 877, comparable with the
        ' values from GetMinutesOfDay.
        Dim minutesOfDayExpr As String = "(DATEPART(HOUR, ii.InvoiceDate) * 60 + DATEPART(MINUTE, ii.InvoiceDate))"
        ' Zero-pads the hour into a bucket label, e.g. hour 9 gives "09:00 - 09:59".
        Dim hourLabelExpr As String = "RIGHT('0' + CAST(DATEPART(HOUR, ii.InvoiceDate) AS NVARCHAR(2)), 2) + ':00 - ' + RIGHT('0' + CAST(DATEPART(HOUR, ii.InvoiceDate) AS NVARCHAR(2)), 2) + ':59'"
        Dim timeFromMinutes As Integer = GetMinutesOfDay(GetTimeFromValue())
        Dim timeToMinutes As Integer = GetMinutesOfDay(GetTimeToValue())

        Using cn As New SqlConnection(cs)
            cn.Open()

            Dim sqlText As String
            If useHourMode Then
                sqlText =
                    "SELECT " &
                    "CAST(ii.InvoiceDate AS DATE) AS [" & ColDate & "], " &
                    hourLabelExpr & " AS [" & ColHour & "], " &
                    warehouseDisplayExpr & " AS [" & ColWarehouse & "], " &
                    "N'الكل' AS [" & ColEmployee & "], " &
                    "COUNT(ii.Inv_ID) AS [" & ColInvoiceCount & "], " &
                    "CAST(SUM(" & itemsCountExpr & ") AS DECIMAL(18,2)) AS [" & ColItemsCount & "], " &
                    "CAST(SUM(" & grandTotalExpr & ") AS DECIMAL(18,2)) AS [" & ColGrossTotal & "], " &
                    "CAST(SUM(" & finalTotalExpr & ") AS DECIMAL(18,2)) AS [" & ColAfterDiscount & "], " &
                    "CAST(SUM(" & totalPaidExpr & ") AS DECIMAL(18,2)) AS [" & ColPaidTotal & "], " &
                    "CAST(SUM(" & totalDiscountExpr & ") AS DECIMAL(18,2)) AS [" & ColDiscountTotal & "] " &
                    "FROM dbo.InvoiceInfo ii " &
                    "WHERE ii.InvoiceDate >= @DateFrom AND ii.InvoiceDate < @DateToExclusive "
            Else
                sqlText =
                    "SELECT " &
                    "CAST(ii.InvoiceDate AS DATE) AS [" & ColDate & "], " &
                    warehouseDisplayExpr & " AS [" & ColWarehouse & "], " &
                    "N'الكل' AS [" & ColEmployee & "], " &
                    "COUNT(ii.Inv_ID) AS [" & ColInvoiceCount & "], " &
                    "CAST(SUM(" & itemsCountExpr & ") AS DECIMAL(18,2)) AS [" & ColItemsCount & "], " &
                    "CAST(SUM(" & grandTotalExpr & ") AS DECIMAL(18,2)) AS [" & ColGrossTotal & "], " &
                    "CAST(SUM(" & finalTotalExpr & ") AS DECIMAL(18,2)) AS [" & ColAfterDiscount & "], " &
                    "CAST(SUM(" & totalPaidExpr & ") AS DECIMAL(18,2)) AS [" & ColPaidTotal & "], " &
                    "CAST(SUM(" & totalDiscountExpr & ") AS DECIMAL(18,2)) AS [" & ColDiscountTotal & "] " &
                    "FROM dbo.InvoiceInfo ii " &
                    "WHERE ii.InvoiceDate >= @DateFrom AND ii.InvoiceDate < @DateToExclusive "
            End If

            ' A NULL status is treated as 1, so invoices without a status are included along with
            ' those whose status is 1.
            If hasInvoiceStatus Then
                sqlText &= "AND ISNULL(ii.InvoiceStatus, 1) = 1 "
            End If

            ' Filtering by ID is preferred when both an ID and a StoreID column exist; the name
            ' filter is used only as a fallback. The parameter block below must repeat this exact
            ' choice so that every placeholder gets a value.
            If selectedWarehouseId.HasValue AndAlso hasStoreIdColumn Then
                sqlText &= "AND ISNULL(ii.StoreID, 0) = @StoreID "
            ElseIf selectedWarehouseName <> "" AndAlso hasStoreNameColumn Then
                sqlText &= "AND RTRIM(ISNULL(ii.StoreName, N'')) = @StoreName "
            End If

            ' The time window applies to every date in the range, not only to the first and last
            ' day.
            If useHourMode Then
                ' A normal window such as 08:00 to 17:00 (480 to 1020) uses an inclusive BETWEEN
                ' on minute of day.
                If timeFromMinutes < timeToMinutes Then
                    sqlText &= "AND " & minutesOfDayExpr & " BETWEEN @TimeFromMinutes AND @TimeToMinutes "
                Else
                    ' A wrap-around window such as 22:00 to 02:00 (1320 to 120) keeps minutes from
                    ' 1320 onward or up to 120, spanning midnight on each date.
                    sqlText &= "AND (" & minutesOfDayExpr & " >= @TimeFromMinutes OR " & minutesOfDayExpr & " <= @TimeToMinutes) "
                End If
                ' The numeric hour is grouped alongside its label so ORDER BY can sort by hour,
                ' which SQL Server allows only for expressions in the GROUP BY list.
                sqlText &= "GROUP BY CAST(ii.InvoiceDate AS DATE), DATEPART(HOUR, ii.InvoiceDate), " & hourLabelExpr & ", " & warehouseDisplayExpr &
                           " ORDER BY CAST(ii.InvoiceDate AS DATE), DATEPART(HOUR, ii.InvoiceDate), " & warehouseDisplayExpr
            Else
                sqlText &= "GROUP BY CAST(ii.InvoiceDate AS DATE), " & warehouseDisplayExpr &
                           " ORDER BY CAST(ii.InvoiceDate AS DATE), " & warehouseDisplayExpr
            End If

            Using cmd As New SqlCommand(sqlText, cn)
                ' Only the date parts are sent, so the range starts at midnight of the start date.
                cmd.Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = GetDateFromValue()
                ' The end bound is exclusive at midnight after the chosen end date, e.g. the 1st
                ' to the 5th becomes >= day 1 00:00 and < day 6 00:00, which keeps 23:59:59 on the
                ' 5th.
                cmd.Parameters.Add("@DateToExclusive", SqlDbType.DateTime).Value = GetDateToValue().AddDays(1)

                If selectedWarehouseId.HasValue AndAlso hasStoreIdColumn Then
                    cmd.Parameters.Add("@StoreID", SqlDbType.Int).Value = selectedWarehouseId.Value
                ElseIf selectedWarehouseName <> "" AndAlso hasStoreNameColumn Then
                    cmd.Parameters.Add("@StoreName", SqlDbType.NVarChar, 100).Value = selectedWarehouseName
                End If

                If useHourMode Then
                    cmd.Parameters.Add("@TimeFromMinutes", SqlDbType.Int).Value = timeFromMinutes
                    cmd.Parameters.Add("@TimeToMinutes", SqlDbType.Int).Value = timeToMinutes
                End If

                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using

        NormalizeResultColumns(dt, useHourMode)
        Return dt
    End Function

    ''' <summary>
    ''' This is the query LoadReport calls. It produces the same shape and filters as the subquery
    ''' variant above, but it reads the warehouse name through a LEFT JOIN and the per-invoice item
    ''' count and line discount through a single OUTER APPLY. Because no aggregate in the SELECT
    ''' list contains a subquery, every SUM works over plain column expressions.
    ''' </summary>
    Private Function GetReportDataSafe() As DataTable
        Dim dt As New DataTable()
        Dim hasInvoiceStatus As Boolean = TableHasColumn("InvoiceInfo", "InvoiceStatus")
        Dim hasStoreIdColumn As Boolean = TableHasColumn("InvoiceInfo", "StoreID")
        Dim hasStoreNameColumn As Boolean = TableHasColumn("InvoiceInfo", "StoreName")
        Dim hasItemsCountColumn As Boolean = TableHasColumn("InvoiceInfo", "ItemsCount")
        Dim hasGrandTotalColumn As Boolean = TableHasColumn("InvoiceInfo", "GrandTotal")
        Dim hasTotalPaidColumn As Boolean = TableHasColumn("InvoiceInfo", "TotalPaid")
        Dim hasInvoiceDiscountColumn As Boolean = TableHasColumn("InvoiceInfo", "InvoiceDiscountAmount")
        Dim hasExtraChargesColumn As Boolean = TableHasColumn("InvoiceInfo", "ExtraCharges")
        Dim hasDeliveryChargesColumn As Boolean = TableHasColumn("InvoiceInfo", "DeliveryCharges")
        Dim hasInvoiceProductTable As Boolean = TableExists("Invoice_Product")
        Dim hasInvoiceProductDiscount As Boolean = hasInvoiceProductTable AndAlso TableHasColumn("Invoice_Product", "Discount")

        Dim joinBlock As String = ""
        Dim warehouseNameExpr As String = "N''"
        If hasStoreNameColumn Then
            warehouseNameExpr = "RTRIM(ISNULL(ii.StoreName, N''))"
        ElseIf hasStoreIdColumn Then
            ' The join is added only in the StoreID-only case; a StoreID with no matching
            ' warehouse keeps the invoice, with an empty name that becomes the unknown label.
            joinBlock = "LEFT JOIN dbo.Warehouses wStore ON wStore.WarehouseID = ii.StoreID "
            warehouseNameExpr = "RTRIM(ISNULL(wStore.WarehouseName, N''))"
        End If

        Dim warehouseDisplayExpr As String =
            "CASE WHEN LTRIM(RTRIM(" & warehouseNameExpr & ")) = N'' THEN N'" & UnknownWarehouseLabel & "' ELSE LTRIM(RTRIM(" & warehouseNameExpr & ")) END"

        ' The Invoice_Product aggregate is needed when the item count must be derived or when a
        ' line discount column exists; otherwise no APPLY is emitted and no expression refers to
        ' invAgg.
        Dim useInvoiceProductAggregate As Boolean = hasInvoiceProductTable AndAlso (Not hasItemsCountColumn OrElse hasInvoiceProductDiscount)
        Dim invoiceProductAggregateJoin As String = ""
        If useInvoiceProductAggregate Then
            ' An aggregate without GROUP BY always returns exactly one row, so OUTER APPLY adds
            ' one row per invoice and COUNT(ii.Inv_ID) stays equal to the number of invoices.
            invoiceProductAggregateJoin =
                "OUTER APPLY (" &
                "SELECT COUNT(1) AS ItemsCount, SUM(ISNULL(ip.Discount, 0)) AS LineDiscount " &
                "FROM dbo.Invoice_Product ip " &
                "WHERE ip.InvoiceID = ii.Inv_ID" &
                ") invAgg "
        End If

        Dim itemsCountExpr As String =
            If(hasItemsCountColumn,
               "ISNULL(ii.ItemsCount, 0)",
               If(useInvoiceProductAggregate,
                  "ISNULL(invAgg.ItemsCount, 0)",
                  "0"))

        Dim grandTotalExpr As String = If(hasGrandTotalColumn, "ISNULL(ii.GrandTotal, 0)", "0")
        Dim totalPaidExpr As String = If(hasTotalPaidColumn, "ISNULL(ii.TotalPaid, 0)", "0")
        Dim invoiceDiscountExpr As String = If(hasInvoiceDiscountColumn, "ISNULL(ii.InvoiceDiscountAmount, 0)", "0")
        ' The line-discount sum is read from invAgg only when the Discount column exists;
        ' otherwise 0 is used.
        Dim lineDiscountExpr As String =
            If(hasInvoiceProductDiscount,
               "ISNULL(invAgg.LineDiscount, 0)",
               "0")
        Dim totalDiscountExpr As String = "(" & invoiceDiscountExpr & " + " & lineDiscountExpr & ")"
        Dim extraChargesExpr As String = If(hasExtraChargesColumn, "ISNULL(ii.ExtraCharges, 0)", "0")
        Dim deliveryChargesExpr As String = If(hasDeliveryChargesColumn, "ISNULL(ii.DeliveryCharges, 0)", "0")
        Dim finalTotalExpr As String = "(" & grandTotalExpr & " - " & totalDiscountExpr & " + " & extraChargesExpr & " + " & deliveryChargesExpr & ")"
        Dim selectedWarehouseId As Integer? = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
        Dim selectedWarehouseName As String = WarehouseHelper.GetWarehouseFilterValue(cmbWarehouse)
        Dim useHourMode As Boolean = IsHourlyModeEnabled()
        Dim minutesOfDayExpr As String = "(DATEPART(HOUR, ii.InvoiceDate) * 60 + DATEPART(MINUTE, ii.InvoiceDate))"
        Dim hourLabelExpr As String = "RIGHT('0' + CAST(DATEPART(HOUR, ii.InvoiceDate) AS NVARCHAR(2)), 2) + ':00 - ' + RIGHT('0' + CAST(DATEPART(HOUR, ii.InvoiceDate) AS NVARCHAR(2)), 2) + ':59'"
        Dim timeFromMinutes As Integer = GetMinutesOfDay(GetTimeFromValue())
        Dim timeToMinutes As Integer = GetMinutesOfDay(GetTimeToValue())

        Using cn As New SqlConnection(cs)
            cn.Open()

            Dim sqlText As String
            If useHourMode Then
                ' The column aliases written in this SQL do not decide the final names, because
                ' NormalizeResultColumns renames the result columns by position to the Col
                ' constants.
                sqlText =
                    "SELECT " &
                    "CAST(ii.InvoiceDate AS DATE) AS [ط§ظ„طھط§ط±ظٹط®], " &
                    hourLabelExpr & " AS [ط§ظ„ط³ط§ط¹ط©], " &
                    warehouseDisplayExpr & " AS [ط§ظ„ظ…ط®ط²ظ†], " &
                    "N'ط§ظ„ظƒظ„' AS [ط§ظ„ظ…ظˆط¸ظپ], " &
                    "COUNT(ii.Inv_ID) AS [ط¹ط¯ط¯ ط§ظ„ظپظˆط§طھظٹط±], " &
                    "CAST(SUM(" & itemsCountExpr & ") AS DECIMAL(18,2)) AS [ط¹ط¯ط¯ ط§ظ„ط£طµظ†ط§ظپ], " &
                    "CAST(SUM(" & grandTotalExpr & ") AS DECIMAL(18,2)) AS [ظ‚ظٹظ…ط© ط§ظ„ظپظˆط§طھظٹط±], " &
                    "CAST(SUM(" & finalTotalExpr & ") AS DECIMAL(18,2)) AS [ط¨ط¹ط¯ ط§ظ„ط®طµظ…], " &
                    "CAST(SUM(" & totalPaidExpr & ") AS DECIMAL(18,2)) AS [ظ†ظ‚ط¯ظٹط© ط§ظ„ط¨ظٹط¹], " &
                    "CAST(SUM(" & totalDiscountExpr & ") AS DECIMAL(18,2)) AS [ط§ظ„ط®طµظ…] " &
                    "FROM dbo.InvoiceInfo ii " &
                    joinBlock &
                    invoiceProductAggregateJoin &
                    "WHERE ii.InvoiceDate >= @DateFrom AND ii.InvoiceDate < @DateToExclusive "
            Else
                sqlText =
                    "SELECT " &
                    "CAST(ii.InvoiceDate AS DATE) AS [ط§ظ„طھط§ط±ظٹط®], " &
                    warehouseDisplayExpr & " AS [ط§ظ„ظ…ط®ط²ظ†], " &
                    "N'ط§ظ„ظƒظ„' AS [ط§ظ„ظ…ظˆط¸ظپ], " &
                    "COUNT(ii.Inv_ID) AS [ط¹ط¯ط¯ ط§ظ„ظپظˆط§طھظٹط±], " &
                    "CAST(SUM(" & itemsCountExpr & ") AS DECIMAL(18,2)) AS [ط¹ط¯ط¯ ط§ظ„ط£طµظ†ط§ظپ], " &
                    "CAST(SUM(" & grandTotalExpr & ") AS DECIMAL(18,2)) AS [ظ‚ظٹظ…ط© ط§ظ„ظپظˆط§طھظٹط±], " &
                    "CAST(SUM(" & finalTotalExpr & ") AS DECIMAL(18,2)) AS [ط¨ط¹ط¯ ط§ظ„ط®طµظ…], " &
                    "CAST(SUM(" & totalPaidExpr & ") AS DECIMAL(18,2)) AS [ظ†ظ‚ط¯ظٹط© ط§ظ„ط¨ظٹط¹], " &
                    "CAST(SUM(" & totalDiscountExpr & ") AS DECIMAL(18,2)) AS [ط§ظ„ط®طµظ…] " &
                    "FROM dbo.InvoiceInfo ii " &
                    joinBlock &
                    invoiceProductAggregateJoin &
                    "WHERE ii.InvoiceDate >= @DateFrom AND ii.InvoiceDate < @DateToExclusive "
            End If

            If hasInvoiceStatus Then
                sqlText &= "AND ISNULL(ii.InvoiceStatus, 1) = 1 "
            End If

            If selectedWarehouseId.HasValue AndAlso hasStoreIdColumn Then
                sqlText &= "AND ISNULL(ii.StoreID, 0) = @StoreID "
            ElseIf selectedWarehouseName <> "" AndAlso hasStoreNameColumn Then
                sqlText &= "AND RTRIM(ISNULL(ii.StoreName, N'')) = @StoreName "
            End If

            If useHourMode Then
                If timeFromMinutes < timeToMinutes Then
                    sqlText &= "AND " & minutesOfDayExpr & " BETWEEN @TimeFromMinutes AND @TimeToMinutes "
                Else
                    sqlText &= "AND (" & minutesOfDayExpr & " >= @TimeFromMinutes OR " & minutesOfDayExpr & " <= @TimeToMinutes) "
                End If
                sqlText &= "GROUP BY CAST(ii.InvoiceDate AS DATE), DATEPART(HOUR, ii.InvoiceDate), " & hourLabelExpr & ", " & warehouseDisplayExpr &
                           " ORDER BY CAST(ii.InvoiceDate AS DATE), DATEPART(HOUR, ii.InvoiceDate), " & warehouseDisplayExpr
            Else
                sqlText &= "GROUP BY CAST(ii.InvoiceDate AS DATE), " & warehouseDisplayExpr &
                           " ORDER BY CAST(ii.InvoiceDate AS DATE), " & warehouseDisplayExpr
            End If

            Using cmd As New SqlCommand(sqlText, cn)
                cmd.Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = GetDateFromValue()
                cmd.Parameters.Add("@DateToExclusive", SqlDbType.DateTime).Value = GetDateToValue().AddDays(1)

                If selectedWarehouseId.HasValue AndAlso hasStoreIdColumn Then
                    cmd.Parameters.Add("@StoreID", SqlDbType.Int).Value = selectedWarehouseId.Value
                ElseIf selectedWarehouseName <> "" AndAlso hasStoreNameColumn Then
                    cmd.Parameters.Add("@StoreName", SqlDbType.NVarChar, 100).Value = selectedWarehouseName
                End If

                If useHourMode Then
                    cmd.Parameters.Add("@TimeFromMinutes", SqlDbType.Int).Value = timeFromMinutes
                    cmd.Parameters.Add("@TimeToMinutes", SqlDbType.Int).Value = timeToMinutes
                End If

                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using

        ' Renames the result columns to the expected captions and fixes the employee text, so the
        ' later steps can rely on the Col constants whatever aliases the query produced.
        NormalizeResultColumns(dt, useHourMode)
        Return dt
    End Function

    ''' <summary>
    ''' Returns 0 for a missing row, table, column or NULL value, so totals and summaries tolerate
    ''' absent columns and the DBNull cells of a new totals row.
    ''' </summary>
    Private Function GetDataRowDecimal(row As DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then
            Return 0
        End If

        Return Convert.ToDecimal(row(columnName))
    End Function

    ''' <summary>
    ''' Assigns the expected names by position: date, then hour in hourly mode, then warehouse,
    ''' employee and the six numeric columns, which matches the SELECT order of both queries.
    ''' </summary>
    Private Sub NormalizeResultColumns(table As DataTable, hourlyMode As Boolean)
        If table Is Nothing OrElse table.Columns.Count = 0 Then Return

        Dim expectedColumns As New List(Of String) From {ColDate}
        If hourlyMode Then expectedColumns.Add(ColHour)
        expectedColumns.Add(ColWarehouse)
        expectedColumns.Add(ColEmployee)
        expectedColumns.Add(ColInvoiceCount)
        expectedColumns.Add(ColItemsCount)
        expectedColumns.Add(ColGrossTotal)
        expectedColumns.Add(ColAfterDiscount)
        expectedColumns.Add(ColPaidTotal)
        expectedColumns.Add(ColDiscountTotal)

        ' Only the overlapping positions are renamed, e.g. a 9-column result in hourly mode (10
        ' expected) leaves the last expected name unassigned.
        Dim maxIndex As Integer = Math.Min(table.Columns.Count, expectedColumns.Count) - 1
        For i As Integer = 0 To maxIndex
            Dim desired As String = expectedColumns(i)
            If table.Columns(i).ColumnName = desired Then Continue For
            ' Names in a DataTable must be unique, so a later column that already holds the wanted
            ' name is moved aside with an "_old" suffix before the rename.
            If table.Columns.Contains(desired) Then
                table.Columns(desired).ColumnName = desired & "_old"
            End If
            table.Columns(i).ColumnName = desired
        Next

        ' Blank employee values become the all-employees label, others are passed through the text
        ' repair; NULL cells are left as they are.
        If table.Columns.Contains(ColEmployee) Then
            For Each row As DataRow In table.Rows
                If row Is Nothing OrElse row.IsNull(ColEmployee) Then Continue For
                Dim empValue As String = row(ColEmployee).ToString()
                If String.IsNullOrWhiteSpace(empValue) Then
                    row(ColEmployee) = AllEmployeesLabel
                Else
                    row(ColEmployee) = NormalizeLegacyArabicDisplayText(empValue)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the input trimmed, or an empty string for Nothing or blank input. A repair is
    ''' attempted only when one of the three marker characters is present; otherwise the text is
    ''' returned unchanged.
    ''' </summary>
    Private Function NormalizeLegacyArabicDisplayText(value As String) As String
        Dim normalized As String = If(value, "").Trim()
        If normalized = "" Then Return ""
        If Not normalized.Contains("ط") AndAlso Not normalized.Contains("ظ") AndAlso Not normalized.Contains("§") Then
            Return normalized
        End If

        Try
            ' The repair encodes the text with code page 1256 and decodes those bytes as UTF-8.
            ' Any exception, such as the code page being unavailable, is swallowed and the trimmed
            ' input is returned.
            Dim win1256 As Encoding = Encoding.GetEncoding(1256)
            Dim repaired As String = Encoding.UTF8.GetString(win1256.GetBytes(normalized)).Trim()
            ' The repaired form is accepted only if it is non-empty and contains Arabic letters;
            ' otherwise the original trimmed text is kept.
            If repaired <> "" AndAlso ContainsArabicLetters(repaired) Then
                Return repaired
            End If
        Catch
        End Try

        Return normalized
    End Function

    ''' <summary>
    ''' Scans until the first character in the Unicode Arabic, Arabic Supplement or Arabic
    ''' Extended-A blocks; an empty or Nothing string gives False.
    ''' </summary>
    Private Function ContainsArabicLetters(value As String) As Boolean
        If String.IsNullOrEmpty(value) Then Return False

        For Each ch As Char In value
            If (ch >= ChrW(&H600) AndAlso ch <= ChrW(&H6FF)) OrElse
               (ch >= ChrW(&H750) AndAlso ch <= ChrW(&H77F)) OrElse
               (ch >= ChrW(&H8A0) AndAlso ch <= ChrW(&H8FF)) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing for Nothing. Otherwise it returns a copy of the source with a totals row
    ''' appended, so _baseData itself never contains the totals row.
    ''' </summary>
    Private Function CreateDisplayData(source As DataTable) As DataTable
        If source Is Nothing Then Return Nothing

        Dim result As DataTable = source.Copy()
        ' An empty result gets no totals row, so the grid stays empty and the export's row-count
        ' check rejects it.
        If source.Rows.Count = 0 Then Return result

        Dim totalRow As DataRow = result.NewRow()
        ' The date is left NULL and the text columns blank so the totals row is not counted as a
        ' date or a warehouse.
        totalRow(ColDate) = DBNull.Value
        If result.Columns.Contains(ColHour) Then totalRow(ColHour) = ""
        totalRow(ColWarehouse) = ""
        totalRow(ColEmployee) = TotalRowLabel

        ' The sums run over the source rows and read the running value back from totalRow; on the
        ' first pass its cells are DBNull, which GetDataRowDecimal turns into 0.
        For Each row As DataRow In source.Rows
            totalRow(ColInvoiceCount) = GetDataRowDecimal(totalRow, ColInvoiceCount) + GetDataRowDecimal(row, ColInvoiceCount)
            totalRow(ColItemsCount) = GetDataRowDecimal(totalRow, ColItemsCount) + GetDataRowDecimal(row, ColItemsCount)
            totalRow(ColGrossTotal) = GetDataRowDecimal(totalRow, ColGrossTotal) + GetDataRowDecimal(row, ColGrossTotal)
            totalRow(ColAfterDiscount) = GetDataRowDecimal(totalRow, ColAfterDiscount) + GetDataRowDecimal(row, ColAfterDiscount)
            totalRow(ColPaidTotal) = GetDataRowDecimal(totalRow, ColPaidTotal) + GetDataRowDecimal(row, ColPaidTotal)
            totalRow(ColDiscountTotal) = GetDataRowDecimal(totalRow, ColDiscountTotal) + GetDataRowDecimal(row, ColDiscountTotal)
        Next

        result.Rows.Add(totalRow)
        Return result
    End Function

    ''' <summary>
    ''' Must run after the DataSource is set, because the grid columns exist only once binding has
    ''' generated them.
    ''' </summary>
    Private Sub ApplyGridFormatting()
        If dgw.Columns.Count = 0 Then Return

        dgw.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        ' Count columns get the N2 format too, since both queries return items as DECIMAL(18,2),
        ' and so does the decimal totals row.
        Dim decimalColumns() As String = {ColInvoiceCount, ColItemsCount, ColGrossTotal, ColAfterDiscount, ColPaidTotal, ColDiscountTotal}
        For Each colName In decimalColumns
            If dgw.Columns.Contains(colName) Then
                dgw.Columns(colName).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                dgw.Columns(colName).DefaultCellStyle.Format = "N2"
            End If
        Next

        If dgw.Columns.Contains(ColDate) Then
            dgw.Columns(ColDate).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgw.Columns(ColDate).DefaultCellStyle.Format = "dd/MM/yyyy"
            dgw.Columns(ColDate).FillWeight = 110
        End If

        If dgw.Columns.Contains(ColHour) Then
            dgw.Columns(ColHour).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgw.Columns(ColHour).FillWeight = 120
        End If

        If dgw.Columns.Contains(ColWarehouse) Then
            dgw.Columns(ColWarehouse).FillWeight = 160
        End If
    End Sub

    ''' <summary>
    ''' Styles only the last grid row, and only when its employee cell equals the totals label, so a
    ''' data row is never styled when some other row is last.
    ''' </summary>
    Private Sub ApplyTotalRowStyle()
        If dgw.Rows.Count = 0 OrElse Not dgw.Columns.Contains(ColEmployee) Then Return

        Dim row As DataGridViewRow = dgw.Rows(dgw.Rows.Count - 1)
        If row Is Nothing Then Return

        ' A NULL cell value becomes an empty string, so the comparison cannot throw.
        Dim label As String = If(row.Cells(ColEmployee).Value, "").ToString().Trim()
        If label <> TotalRowLabel Then Return

        row.DefaultCellStyle.BackColor = Color.FromArgb(230, 240, 250)
        row.DefaultCellStyle.ForeColor = Color.DarkSlateGray
        row.DefaultCellStyle.Font = New Font(dgw.Font, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Counts distinct dates, or distinct date and hour pairs in hourly mode, across the grouped
    ''' rows. Passing Nothing resets every label to zero.
    ''' </summary>
    Private Sub RefreshSummary(data As DataTable)
        Dim daysCount As Integer = 0
        Dim invoiceCount As Decimal = 0
        Dim itemsCount As Decimal = 0
        Dim grossTotal As Decimal = 0
        Dim afterDiscount As Decimal = 0
        Dim paidTotal As Decimal = 0
        Dim discountTotal As Decimal = 0

        If data IsNot Nothing Then
            If data.Columns.Contains(ColDate) Then
                Dim keyColumns As New List(Of String) From {ColDate}
                If data.Columns.Contains(ColHour) Then keyColumns.Add(ColHour)
                ' Distinct keys are counted, e.g. one date with rows for two warehouses counts as
                ' 1 day; in hourly mode 10:00 on two different dates counts as 2.
                daysCount = data.DefaultView.ToTable(True, keyColumns.ToArray()).Rows.Count
            Else
                daysCount = data.Rows.Count
            End If
            For Each row As DataRow In data.Rows
                invoiceCount += GetDataRowDecimal(row, ColInvoiceCount)
                itemsCount += GetDataRowDecimal(row, ColItemsCount)
                grossTotal += GetDataRowDecimal(row, ColGrossTotal)
                afterDiscount += GetDataRowDecimal(row, ColAfterDiscount)
                paidTotal += GetDataRowDecimal(row, ColPaidTotal)
                discountTotal += GetDataRowDecimal(row, ColDiscountTotal)
            Next
        End If

        lblDaysCount.Text = If(IsHourlyModeEnabled(), "عدد الساعات: ", "عدد الأيام: ") & daysCount.ToString("N0")
        lblInvoiceCount.Text = "عدد الفواتير: " & invoiceCount.ToString("N0")
        lblItemsCount.Text = "عدد الأصناف: " & itemsCount.ToString("N0")
        lblGrossTotal.Text = "قيمة الفواتير = " & grossTotal.ToString("N2")
        lblAfterDiscount.Text = "بعد الخصم = " & afterDiscount.ToString("N2")
        lblPaidTotal.Text = "نقدية البيع = " & paidTotal.ToString("N2")
        lblDiscountTotal.Text = "الخصم = " & discountTotal.ToString("N2")
    End Sub

    ''' <summary>
    ''' Order matters here: validate, query, build the display copy, bind, format, then fill the
    ''' summary from _baseData so the totals row is not added twice.
    ''' </summary>
    Private Sub LoadReport()
        If Not ValidateFilters() Then Return

        Try
            Me.Cursor = Cursors.WaitCursor

            ' An exception from the query leaves the previous grid and caches in place; the
            ' message is shown and the cursor is reset in Finally.
            _baseData = GetReportDataSafe()
            _displayData = CreateDisplayData(_baseData)
            ' Binding triggers DataBindingComplete, which styles the totals row; the explicit call
            ' after formatting repeats it once the column styles are set.
            dgw.DataSource = _displayData

            ApplyGridFormatting()
            ApplyTotalRowStyle()
            RefreshSummary(_baseData)

            ' The empty-result message comes after the summary refresh, so the labels already read
            ' zero when it appears.
            If _baseData.Rows.Count = 0 Then
                MessageBox.Show("عفوا.. لا توجد سجلات في الفترة المحددة.", "مبيعات أيام", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "مبيعات أيام", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnGetData_Click(sender As Object, e As EventArgs) Handles btnGetData.Click
        LoadReport()
    End Sub

    ''' <summary>
    ''' The two modes produce different column sets and summary wording, so any loaded data is
    ''' discarded rather than shown under the wrong headers.
    ''' </summary>
    Private Sub chkByHour_CheckedChanged(sender As Object, e As EventArgs) Handles chkByHour.CheckedChanged
        UpdateHourModeUi()
        _baseData = Nothing
        _displayData = Nothing
        dgw.DataSource = Nothing
        dgw.Rows.Clear()
        RefreshSummary(Nothing)
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        ResetFilters()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Exports _displayData, totals row included, and uses the current filter values and summary
    ''' label texts as the header lines.
    ''' </summary>
    Private Sub btnExportExcel_Click(sender As Object, e As EventArgs) Handles btnExportExcel.Click
        If _displayData Is Nothing OrElse _displayData.Rows.Count = 0 Then
            MessageBox.Show("لا توجد بيانات لتصديرها.", "مبيعات أيام", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim title As String = If(IsHourlyModeEnabled(), "تقرير مبيعات ساعات", "تقرير مبيعات أيام")
        Dim fileBaseName As String = If(IsHourlyModeEnabled(), "SalesHoursReport", "SalesDaysReport")

        ' The warehouse caption falls back to the all-employees label when the warehouse filter
        ' value is empty.
        Dim metaLines As New List(Of String) From {
            "الفترة: من " & GetDateFromValue().ToString("dd/MM/yyyy") & " إلى " & GetDateToValue().ToString("dd/MM/yyyy"),
            "المخزن: " & If(WarehouseHelper.GetWarehouseFilterValue(cmbWarehouse) <> "", WarehouseHelper.GetWarehouseFilterValue(cmbWarehouse), AllEmployeesLabel)
        }
        If IsHourlyModeEnabled() Then
            metaLines.Add("الوقت: من " & dtpTimeFrom.Value.ToString("HH:mm") & " إلى " & dtpTimeTo.Value.ToString("HH:mm"))
        End If
        ' The label texts are reused as written, so the export shows the figures from the last
        ' summary refresh.
        metaLines.Add(lblDaysCount.Text)
        metaLines.Add(lblInvoiceCount.Text)
        metaLines.Add(lblItemsCount.Text)
        metaLines.Add(lblGrossTotal.Text)
        metaLines.Add(lblAfterDiscount.Text)
        metaLines.Add(lblPaidTotal.Text)
        metaLines.Add(lblDiscountTotal.Text)

        ExportDataTableToExcel(Me, title, fileBaseName, _displayData, metaLines.ToArray())
    End Sub

    ''' <summary>
    ''' Re-applies the totals-row style whenever binding completes, because row styling needs the
    ''' grid rows that binding has just created.
    ''' </summary>
    Private Sub dgw_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgw.DataBindingComplete
        ApplyTotalRowStyle()
    End Sub

End Class

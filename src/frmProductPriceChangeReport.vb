' Displays a filterable report of logged product price changes. On load it checks the log schema,
' then prepares the grid and fills the employee list. Each data request reads the dtpDateFrom,
' dtpDateTo, cmbEmployee, cmbChangeSource and txtSearch filters into one parameterised query. The
' checked radio button chooses between dbo.ProductPriceChangeLog and dbo.AppPriceChangeLog. The
' resulting table is bound to dgw and summarised in lblItemsCount.
Imports System.Data.SqlClient


Public Class frmProductPriceChangeReport

    ''' <summary>
    ''' The two price-type radio buttons share one container, so checking either one unchecks the
    ''' other, and rbAppPrice's CheckedChanged fires on every switch in both directions.
    ''' </summary>
    Private ReadOnly rbAppPrice As New RadioButton With {.Text = "سعر بيع بديل", .AutoSize = True}
    Private ReadOnly rbNormalPrice As New RadioButton With {.Text = "سعر بيع", .Checked = True, .AutoSize = True}

    Private Sub frmProductPriceChangeReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim errorMessage = ""
        ' If the schema check fails, Load returns before the grid, employee list and filters are
        ' set up. A message is shown only when the helper supplied one.
        If Not ProductPriceChangeHelper.EnsureProductPriceChangeLogSchema(cs, errorMessage) Then
            If errorMessage <> "" Then
                MessageBox.Show(errorMessage, "الأصناف التي تغيّر سعرها", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return
        End If

        ConfigureGrid()
        LoadEmployeeFilter()
        ResetFilters()
    End Sub


    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' The radio buttons are docked at the bottom of pnlHeader, and the header grows by 30 to
        ' make room for them. With RightToLeft flow, rbNormalPrice, added first, sits at the right
        ' edge.
        Dim flow As New FlowLayoutPanel With {
        .Dock = DockStyle.Bottom,
        .Height = 30,
        .FlowDirection = FlowDirection.RightToLeft
    }
        flow.Controls.AddRange({rbNormalPrice, rbAppPrice})

        pnlHeader.Height += 30
        pnlHeader.Controls.Add(flow)
        flow.BringToFront()

        ' One handler is enough, because rbAppPrice changes state whichever button the user picks,
        ' so the report reloads once per switch.
        AddHandler rbAppPrice.CheckedChanged, Sub() OnPriceTypeChanged()

        ' Adds this change-source value to the combo only when it is missing, so it can be chosen
        ' as a filter.
        If Not cmbChangeSource.Items.Contains("فاتورة بيع") Then
            cmbChangeSource.Items.Add("فاتورة بيع")
        End If
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub ConfigureGrid()
        dgw.AutoGenerateColumns = False
        dgw.EnableHeadersVisualStyles = False
        dgw.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
        dgw.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        dgw.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9.5!, FontStyle.Bold)
        dgw.DefaultCellStyle.Font = New Font("Tahoma", 9.0!, FontStyle.Bold)
        dgw.DefaultCellStyle.SelectionBackColor = Color.FromArgb(64, 116, 160)
        dgw.DefaultCellStyle.SelectionForeColor = Color.White
        dgw.RowHeadersVisible = False
        dgw.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(245, 248, 250)

        ' Formats the four price columns to four decimals, matching the DECIMAL(18,4) casts in the
        ' query. Columns that are not present are skipped.
        For Each columnName In {"colSellingPriceBefore", "colSellingPriceAfter", "colCostPriceBefore", "colCostPriceAfter"}
            If dgw.Columns.Contains(columnName) Then
                dgw.Columns(columnName).DefaultCellStyle.Format = "0.0000"
                dgw.Columns(columnName).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If
        Next

        If dgw.Columns.Contains("colChangedAt") Then
            dgw.Columns("colChangedAt").DefaultCellStyle.Format = "dd/MM/yyyy HH:mm:ss"
        End If
    End Sub

    Public Sub ResetFilters()
        Dim currentDay = Today
        ' The default range covers the whole of today, from 00:00:00 to 23:59:59.
        dtpDateFrom.Value = New Date(currentDay.Year, currentDay.Month, currentDay.Day, 0, 0, 0)
        dtpDateTo.Value = New Date(currentDay.Year, currentDay.Month, currentDay.Day, 23, 59, 59)
        txtSearch.Text = ""

        If cmbChangeSource.Items.Count > 0 Then
            cmbChangeSource.SelectedIndex = 0
        End If

        If cmbEmployee.Items.Count > 0 Then
            cmbEmployee.SelectedIndex = 0
        End If

        ' Clears the bound data and the count, so no rows show until the user asks for them.
        dgw.DataSource = Nothing
        lblItemsCount.Text = "عدد الأصناف: 0"
    End Sub

    Private Sub LoadEmployeeFilter()
        Dim dt As New DataTable()
        dt.Columns.Add("DisplayText", GetType(String))

        ' The "all" row always comes first, so selecting index 0 in ResetFilters means no employee
        ' filter.
        Dim row = dt.NewRow()
        row("DisplayText") = "الكل"
        dt.Rows.Add(row)

        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                ' Builds the employee name the same way GetReportData's employeeDisplayExpression
                ' does: EmployeeName when it is non-empty, otherwise UserID, trimmed. Names come
                ' from both log tables, so a selected name can match rows in either of them. Blank
                ' results are dropped.
                Using cmd As New SqlCommand("SELECT DISTINCT
        LTRIM(RTRIM(CASE
            WHEN ISNULL(EmployeeName, N'') <> N'' THEN EmployeeName
            ELSE ISNULL(UserID, N'')
        END)) AS EmployeeDisplay
 FROM (SELECT EmployeeName,UserID FROM dbo.ProductPriceChangeLog UNION ALL SELECT EmployeeName,UserID FROM dbo.AppPriceChangeLog) PriceEmployees
 WHERE LTRIM(RTRIM(CASE
            WHEN ISNULL(EmployeeName, N'') <> N'' THEN EmployeeName
            ELSE ISNULL(UserID, N'')
       END)) <> N''
 ORDER BY EmployeeDisplay", cn)
                    Using rd = cmd.ExecuteReader()
                        While rd.Read()
                            Dim employeeRow = dt.NewRow()
                            employeeRow("DisplayText") = rd("EmployeeDisplay").ToString().Trim()
                            dt.Rows.Add(employeeRow)
                        End While
                    End Using
                End Using
            End Using
        Catch
        End Try

        cmbEmployee.DisplayMember = "DisplayText"
        cmbEmployee.ValueMember = "DisplayText"
        cmbEmployee.DataSource = dt
    End Sub

    ''' <summary>
    ''' If() turns a Nothing Text into an empty string before trimming.
    ''' </summary>
    Private Function GetSelectedEmployeeFilterText() As String
        Return If(cmbEmployee.Text, "").Trim()
    End Function

    Private Function GetSelectedChangeSourceText() As String
        Return If(cmbChangeSource.Text, "").Trim()
    End Function

    Private Function GetReportData() As DataTable
        Dim dt As New DataTable()
        Dim selectedEmployeeName = GetSelectedEmployeeFilterText()
        Dim selectedChangeSource = GetSelectedChangeSourceText()
        Dim searchText = If(txtSearch.Text, "").Trim()

        ' Choosing "all" becomes an empty string, and the @EmployeeName = N'' and @ChangeSource =
        ' N'' tests then switch those filters off.
        If selectedEmployeeName = "الكل" Then selectedEmployeeName = ""
        If selectedChangeSource = "الكل" Then selectedChangeSource = ""

        Dim employeeDisplayExpression = "LTRIM(RTRIM(CASE WHEN ISNULL(LogTable.EmployeeName, N'') <> N'' THEN LogTable.EmployeeName ELSE ISNULL(LogTable.UserID, N'') END))"

        Using cn As New SqlConnection(cs)
            cn.Open()
            Dim sql As String = _
"SELECT
    LogTable.ID,
    LogTable.ProductID,
    LTRIM(RTRIM(ISNULL(LogTable.ProductCode, N''))) AS ProductCode,
    LTRIM(RTRIM(ISNULL(LogTable.ProductName, N''))) AS ProductName,
    CAST(ISNULL(LogTable.SellingPriceBefore, 0) AS DECIMAL(18,4)) AS SellingPriceBefore,
    CAST(ISNULL(LogTable.SellingPriceAfter, 0) AS DECIMAL(18,4)) AS SellingPriceAfter,
    CAST(ISNULL(LogTable.CostPriceBefore, 0) AS DECIMAL(18,4)) AS CostPriceBefore,
    CAST(ISNULL(LogTable.CostPriceAfter, 0) AS DECIMAL(18,4)) AS CostPriceAfter,
    LogTable.ChangeDate AS ChangedAt,
    LTRIM(RTRIM(ISNULL(LogTable.WarehouseName, N''))) AS WarehouseName,
    " & employeeDisplayExpression & " AS EmployeeName,
    LTRIM(RTRIM(ISNULL(LogTable.ChangeSource, N''))) AS ChangeSource,
    LTRIM(RTRIM(ISNULL(LogTable.Reason, N''))) AS Reason
FROM dbo.ProductPriceChangeLog LogTable
WHERE LogTable.ChangeDate >= @DateFrom
  AND LogTable.ChangeDate <= @DateTo
  AND (@EmployeeName = N'' OR " & employeeDisplayExpression & " = @EmployeeName)
  AND (@ChangeSource = N'' OR LTRIM(RTRIM(ISNULL(LogTable.ChangeSource, N''))) = @ChangeSource)
  AND (@SearchText = N''
       OR LTRIM(RTRIM(ISNULL(LogTable.ProductCode, N''))) LIKE @LikeSearch
       OR LTRIM(RTRIM(ISNULL(LogTable.ProductName, N''))) LIKE @LikeSearch
       OR " & employeeDisplayExpression & " LIKE @LikeSearch
       OR LTRIM(RTRIM(ISNULL(LogTable.WarehouseName, N''))) LIKE @LikeSearch
       OR LTRIM(RTRIM(ISNULL(LogTable.Reason, N''))) LIKE @LikeSearch)
ORDER BY LogTable.ChangeDate DESC, LogTable.ID DESC"
            ' Switches the source table by replacing its name in the SQL text. Everything else
            ' uses the LogTable alias, so the rest of the query needs no change. This relies on
            ' the exact text "dbo.ProductPriceChangeLog LogTable" appearing in the query.
            If rbAppPrice.Checked Then
                sql = sql.Replace("dbo.ProductPriceChangeLog LogTable", "dbo.AppPriceChangeLog LogTable")
            End If

            Using cmd As New SqlCommand(sql, cn)
                cmd.Parameters.AddWithValue("@DateFrom", dtpDateFrom.Value)
                cmd.Parameters.AddWithValue("@DateTo", dtpDateTo.Value)
                cmd.Parameters.AddWithValue("@EmployeeName", selectedEmployeeName)
                cmd.Parameters.AddWithValue("@ChangeSource", selectedChangeSource)
                ' An empty @SearchText short-circuits the whole LIKE group. Otherwise the same
                ' @LikeSearch pattern is tested against code, name, employee, warehouse and
                ' reason.
                cmd.Parameters.AddWithValue("@SearchText", searchText)
                cmd.Parameters.AddWithValue("@LikeSearch", ProductSearchHelper.BuildProductSearchPattern(searchText, True))

                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using

        Return dt
    End Function

    Private Sub UpdateItemsCount(table As DataTable)
        If table Is Nothing OrElse table.Rows.Count = 0 Then
            lblItemsCount.Text = "عدد الأصناف: 0"
            Return
        End If

        ' Counts distinct positive ProductID values, while the row count gives the number of
        ' changes. For example, 5 log rows covering products 7, 7, 9, 12 and 12 show "3 | 5". Val
        ' turns a non-numeric ID into 0, and such IDs are excluded from the product count.
        Dim distinctProductsCount = table.AsEnumerable().
            Select(Function(row) CInt(Val(row("ProductID")))).
            Where(Function(productId) productId > 0).
            Distinct().
            Count()

        lblItemsCount.Text = "عدد الأصناف: " & distinctProductsCount.ToString() & " | عدد الحركات: " & table.Rows.Count.ToString()
    End Sub

    Private Sub LoadReport()
        Try
            ' Any failure in querying or binding is reported in a message box. When that happens,
            ' the grid and count keep their previous contents.
            Dim dataTable = GetReportData()
            dgw.DataSource = dataTable
            UpdateItemsCount(dataTable)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "الأصناف التي تغيّر سعرها", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnGetData_Click(sender As Object, e As EventArgs) Handles btnGetData.Click
        LoadReport()
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        ' ResetFilters runs first and clears the grid. LoadEmployeeFilter then rebinds the
        ' employee list, which selects its first row, "all".
        ResetFilters()
        LoadEmployeeFilter()
    End Sub

    Private Sub btnExportExcel_Click(sender As Object, e As EventArgs) Handles btnExportExcel.Click
        ExportExcel(dgw)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub OnPriceTypeChanged()
        ' Reloads immediately with the current filters when the price type changes.
        LoadReport()
    End Sub
End Class

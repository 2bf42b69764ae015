' Builds a sales-return report from head-office return tables and, depending on the chosen branch
' scope, from replicated branch documents. Both sources are merged into two tables: one with a row
' per return and one with a row per returned line. Filters are read from the form's controls each
' time the report runs and applied the same way to every query, always as parameters. The two
' tables are bound to the two grids, which are then labelled and formatted, and a summary is
' computed from the same tables. The branch-scope combo is created on the first Load.
' Double-clicking a head-office return passes its values to frmSalesReturn and hides this form.
Imports System.Data.SqlClient
Imports System.Text

Public Class frmSalesReturnRecord
    Private Const ReportCaption As String = "تقرير مرتجع البيع"
    ''' <summary>
    ''' GetSelectedReturnMode compares the combo text against these mode constants, ordinally and
    ''' ignoring case. A mode filter is applied only when the combo items spell exactly these
    ''' strings. Any other text, including the first item, adds no clause.
    ''' </summary>
    Private Const AllReturnModesText As String = "الكل"
    Private Const InvoiceReturnModeText As String = "مرتجع على فاتورة"
    Private Const GeneralReturnModeText As String = "مرتجع عام"
    ''' <summary>
    ''' The hh and tt parts give a 12-hour clock with an AM/PM designator. Every date column in both
    ''' grids shows dates this way.
    ''' </summary>
    Private Const ReportDateTimeFormat As String = "dd/MM/yyyy hh:mm tt"

    ''' <summary>
    ''' This stays Nothing until the form loads. LoadReport reads the branch scope from it on every
    ''' run.
    ''' </summary>
    Private _branchScopeCombo As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Maps FinanceAccountType codes 0 to 3 to four refund-source labels. A NULL code becomes -1
    ''' and falls to ELSE. There, a trimmed PaymentMode in the three-spelling set gives the
    ''' customer-account label, and anything else gives the point-of-sale label. For example, type
    ''' NULL with PaymentMode ' اجل ' yields the customer-account label. The labels must match the
    ''' sources array in BuildRefundSourceBreakdown character for character, or their amounts are
    ''' left out of the breakdown.
    ''' </summary>
    Private Const RefundSourceSql As String =
        "CASE ISNULL(sr.FinanceAccountType,-1) " &
        "WHEN 1 THEN N'نقطة بيع' " &
        "WHEN 0 THEN N'خزينة' " &
        "WHEN 2 THEN N'بنك' " &
        "WHEN 3 THEN N'محفظة' " &
        "ELSE CASE WHEN LTRIM(RTRIM(ISNULL(sr.PaymentMode,N''))) IN (N'أجل', N'اجل', N'تعاقد') THEN N'حساب العميل' ELSE N'نقطة بيع' END END"

    ''' <summary>
    ''' The grid styles are applied right after InitializeComponent, while any designer columns
    ''' already exist. ConfigureGridBaseStyles decides AutoGenerateColumns from those columns.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ConfigureReturnModeFilter()
        ConfigureGrids()
    End Sub

    Private Sub frmSalesReturnRecord_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The guard stops a second combo being added to Panel2 if Load runs again. The combo is
        ' positioned at (60, 14) inside that panel.
        If _branchScopeCombo Is Nothing Then _branchScopeCombo = BranchScopeHelper.CreateBranchScopeComboAt(Panel2, New Point(60, 14), cs, Color.White, Nothing)
        Reset()
    End Sub

    ''' <summary>
    ''' Puts every filter back to its default, unbinds both grids and clears the summary labels.
    ''' Nothing is queried until LoadReport runs.
    ''' </summary>
    Public Sub Reset()
        ' The mode items are rebuilt here, so any item added to the combo elsewhere is dropped and
        ' the selection returns to the first item.
        ConfigureReturnModeFilter()

        ' The default range runs from midnight on the first of the current month to the current
        ' moment. For example, at 15:20 on the 17th the range is the 1st 00:00 to the 17th 15:20,
        ' which the query later widens to 15:20:59.
        dtpDateFrom.Value = New DateTime(Today.Year, Today.Month, 1, 0, 0, 0)
        dtpDateTo.Value = DateTime.Now
        txtCustomerName.Text = ""
        txtInvoiceNo.Text = ""
        txtProductCode.Text = ""
        If cmbReturnMode.Items.Count > 0 Then cmbReturnMode.SelectedIndex = 0

        dgw.DataSource = Nothing
        dgwItems.DataSource = Nothing

        ' Passing Nothing for both tables makes the labels show zero counts, a 0.00 total and an
        ' empty breakdown.
        RefreshSummary(Nothing, Nothing)
    End Sub

    Private Sub ConfigureReturnModeFilter()
        cmbReturnMode.Items.Clear()
        cmbReturnMode.Items.Add(AllReturnModesText)
        cmbReturnMode.Items.Add(InvoiceReturnModeText)
        cmbReturnMode.Items.Add(GeneralReturnModeText)
        If cmbReturnMode.Items.Count > 0 Then cmbReturnMode.SelectedIndex = 0
    End Sub

    Private Sub ConfigureGrids()
        ConfigureGridBaseStyles(dgw)
        ConfigureGridBaseStyles(dgwItems)
    End Sub

    Private Sub ConfigureGridBaseStyles(grid As DataGridView)
        If grid Is Nothing Then Exit Sub

        ' Columns are generated from the data only when the designer defined none. The
        ' ConfigureAutoGenerated*Columns methods later check this flag, so a grid with designer
        ' columns keeps its designer headers and widths. The flag is decided once, at
        ' construction.
        grid.AutoGenerateColumns = (grid.Columns.Count = 0)
        grid.EnableHeadersVisualStyles = False
        grid.BackgroundColor = Color.White
        grid.GridColor = Color.Gainsboro
        grid.BorderStyle = BorderStyle.FixedSingle
        grid.ColumnHeadersHeight = 36
        grid.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
        grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        grid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9, FontStyle.Bold)
        grid.DefaultCellStyle.Font = New Font("Tahoma", 9, FontStyle.Regular)
        grid.DefaultCellStyle.SelectionBackColor = Color.SteelBlue
        grid.DefaultCellStyle.SelectionForeColor = Color.White
        grid.RowsDefaultCellStyle.BackColor = Color.White
        grid.AlternatingRowsDefaultCellStyle.BackColor = Color.FloralWhite
        grid.RowTemplate.Height = 28
        grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        grid.MultiSelect = False
        grid.ReadOnly = True
    End Sub

    ''' <summary>
    ''' Seconds and milliseconds are dropped from the start. For example, 08:05:40 becomes 08:05:00,
    ''' so the whole starting minute is included.
    ''' </summary>
    Private Function GetNormalizedDateFromValue() As Date
        With dtpDateFrom.Value
            Return New DateTime(.Year, .Month, .Day, .Hour, .Minute, 0)
        End With
    End Function

    ''' <summary>
    ''' The end is pushed to second 59 of its minute so returns saved during that final minute are
    ''' included. For example, 14:30:12 becomes 14:30:59.
    ''' </summary>
    Private Function GetNormalizedDateToValue() As Date
        With dtpDateTo.Value
            Return New DateTime(.Year, .Month, .Day, .Hour, .Minute, 59)
        End With
    End Function

    Private Function GetSelectedReturnMode() As String
        ' If(…, "") turns a Nothing text into an empty string before trimming, so the comparisons
        ' with the mode constants never see Nothing.
        Return If(cmbReturnMode.Text, "").Trim()
    End Function

    ''' <summary>
    ''' Returns one row per head-office return. LEFT JOINs keep returns that have no matching
    ''' invoice (SalesID NULL or 0), and those rows show empty invoice and customer fields. The
    ''' column aliases match the header query in FillBranchSalesReturns, so branch rows can later be
    ''' filled into the same table.
    ''' </summary>
    Private Function GetInvoicesReportData() As DataTable
        Dim result As New DataTable()

        Using cn As New SqlConnection(cs)
            cn.Open()

            Dim sb As New StringBuilder()
            sb.AppendLine("SELECT")
            sb.AppendLine("    sr.SR_ID AS SalesReturnId,")
            sb.AppendLine("    RTRIM(ISNULL(sr.SRNo, N'')) AS ReturnNo,")
            sb.AppendLine("    sr.Date AS ReturnDate,")
            sb.AppendLine("    ISNULL(sr.SalesID, 0) AS SalesId,")
            sb.AppendLine("    RTRIM(ISNULL(ii.InvoiceNo, N'')) AS InvoiceNo,")
            sb.AppendLine("    ii.InvoiceDate AS InvoiceDate,")
            sb.AppendLine("    RTRIM(ISNULL(c.CustomerID, N'')) AS CustomerCode,")
            sb.AppendLine("    RTRIM(ISNULL(c.Name, N'')) AS CustomerName,")
            sb.AppendLine("    RTRIM(ISNULL(ii.StoreName, N'')) AS StoreName,")
            ' The employee display expression comes from AccountingJournalHelper, built with the
            ' open connection. The expression passed in as the fallback is EmployeeSerial
            ' converted to text.
            sb.AppendLine("    " & AccountingJournalHelper.DisplayEmployeeSql(cn, Nothing, "SalesReturn", "sr", "ByEmployeeID", "RTRIM(ISNULL(CONVERT(NVARCHAR(100), sr.EmployeeSerial), N''))") & " AS EmployeeName,")
            ' A positive SalesID marks a return against an invoice, and NULL or zero marks a
            ' general return. The return-mode filter below uses the same test, so the shown type
            ' and the filter always agree.
            sb.AppendLine("    CASE WHEN ISNULL(sr.SalesID, 0) > 0 THEN N'مرتجع على فاتورة' ELSE N'مرتجع عام' END AS ReturnType,")
            sb.AppendLine("    " & RefundSourceSql & " AS RefundSource,")
            sb.AppendLine("    RTRIM(ISNULL(sr.FinanceAccountName, N'')) AS FinanceAccountName,")
            sb.AppendLine("    RTRIM(ISNULL(sr.PaymentMode, N'')) AS PaymentMode,")
            sb.AppendLine("    RTRIM(ISNULL(sr.DeviceName, N'')) AS DeviceName,")
            sb.AppendLine("    ISNULL(sr.ShiftID, 0) AS ShiftID,")
            sb.AppendLine("    ISNULL(itemInfo.ItemsCount, 0) AS ItemsCount,")
            sb.AppendLine("    CAST(ISNULL(sr.GrandTotal, 0) AS DECIMAL(18,2)) AS GrandTotal")
            sb.AppendLine("FROM dbo.SalesReturn sr")
            sb.AppendLine("LEFT OUTER JOIN dbo.InvoiceInfo ii ON ii.Inv_ID = sr.SalesID")
            sb.AppendLine("LEFT OUTER JOIN dbo.Customer c ON c.ID = ii.CustomerID")
            ' The OUTER APPLY counts the return's line rows and yields 0 for a return with no
            ' lines, so the return is not dropped.
            sb.AppendLine("OUTER APPLY (SELECT COUNT(1) AS ItemsCount FROM dbo.SalesReturn_Join srj WHERE srj.SalesReturnID = sr.SR_ID) itemInfo")
            sb.AppendLine("WHERE sr.Date >= @DateFrom AND sr.Date <= @DateTo")

            ' The filters are read from the controls while the query runs, so the report reflects
            ' whatever is on screen when Get Data or Enter is pressed.
            Dim customerFilter As String = txtCustomerName.Text.Trim()
            Dim invoiceFilter As String = txtInvoiceNo.Text.Trim()
            Dim productFilter As String = txtProductCode.Text.Trim()
            Dim returnMode As String = GetSelectedReturnMode()

            ' Matches a substring of either the customer name or the customer code. For example,
            ' typing 12 sends %12%, which matches code C120 as well as any name containing 12.
            If customerFilter <> "" Then
                sb.AppendLine("AND (RTRIM(ISNULL(c.Name, N'')) LIKE @CustomerFilter OR RTRIM(ISNULL(c.CustomerID, N'')) LIKE @CustomerFilter)")
            End If

            ' One box searches both the sale invoice number and the return's own number.
            If invoiceFilter <> "" Then
                sb.AppendLine("AND (RTRIM(ISNULL(ii.InvoiceNo, N'')) LIKE @InvoiceFilter OR RTRIM(ISNULL(sr.SRNo, N'')) LIKE @InvoiceFilter)")
            End If

            ' EXISTS keeps one row per return. A return is kept whole if any of its lines has a
            ' matching product code or barcode. The pattern comes from ProductSearchHelper rather
            ' than being wrapped in % here.
            If productFilter <> "" Then
                sb.AppendLine("AND EXISTS (")
                sb.AppendLine("    SELECT 1")
                sb.AppendLine("    FROM dbo.SalesReturn_Join srj")
                sb.AppendLine("    LEFT OUTER JOIN dbo.Product p ON p.PID = srj.ProductID")
                sb.AppendLine("    WHERE srj.SalesReturnID = sr.SR_ID")
                sb.AppendLine("      AND (RTRIM(ISNULL(p.ProductCode, N'')) LIKE @ProductFilter OR RTRIM(ISNULL(srj.Barcode, N'')) LIKE @ProductFilter)")
                sb.AppendLine(")")
            End If

            If String.Equals(returnMode, InvoiceReturnModeText, StringComparison.OrdinalIgnoreCase) Then
                sb.AppendLine("AND ISNULL(sr.SalesID, 0) > 0")
            ElseIf String.Equals(returnMode, GeneralReturnModeText, StringComparison.OrdinalIgnoreCase) Then
                sb.AppendLine("AND ISNULL(sr.SalesID, 0) <= 0")
            End If

            ' Newest returns come first. Returns with the same timestamp are ordered by descending
            ' ID, which keeps the order stable.
            sb.AppendLine("ORDER BY sr.Date DESC, sr.SR_ID DESC")

            ' Each optional clause above refers to a parameter added below under the same
            ' condition. The two If chains must stay in step, because a clause without its
            ' parameter fails when the command runs.
            Using cmd As New SqlCommand(sb.ToString(), cn)
                cmd.Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = GetNormalizedDateFromValue()
                cmd.Parameters.Add("@DateTo", SqlDbType.DateTime).Value = GetNormalizedDateToValue()

                If customerFilter <> "" Then cmd.Parameters.AddWithValue("@CustomerFilter", "%" & customerFilter & "%")
                If invoiceFilter <> "" Then cmd.Parameters.AddWithValue("@InvoiceFilter", "%" & invoiceFilter & "%")
                If productFilter <> "" Then cmd.Parameters.AddWithValue("@ProductFilter", ProductSearchHelper.BuildProductSearchPattern(productFilter, True))

                Using adapter As New SqlDataAdapter(cmd)
                    adapter.Fill(result)
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Returns one row per returned line. The INNER JOIN drops lines whose header is missing. Here
    ''' the product filter applies to each line, so only matching lines are listed. The summary
    ''' total is summed from these rows, while the return count comes from whole returns.
    ''' </summary>
    Private Function GetItemsReportData() As DataTable
        Dim result As New DataTable()

        Using cn As New SqlConnection(cs)
            cn.Open()

            Dim sb As New StringBuilder()
            sb.AppendLine("SELECT")
            sb.AppendLine("    srj.SalesReturnID AS SalesReturnId,")
            sb.AppendLine("    RTRIM(ISNULL(sr.SRNo, N'')) AS ReturnNo,")
            sb.AppendLine("    sr.Date AS ReturnDate,")
            sb.AppendLine("    RTRIM(ISNULL(ii.InvoiceNo, N'')) AS InvoiceNo,")
            sb.AppendLine("    RTRIM(ISNULL(c.Name, N'')) AS CustomerName,")
            sb.AppendLine("    RTRIM(ISNULL(ii.StoreName, N'')) AS StoreName,")
            sb.AppendLine("    RTRIM(ISNULL(p.ProductCode, N'')) AS ProductCode,")
            sb.AppendLine("    RTRIM(ISNULL(p.ProductName, N'')) AS ProductName,")
            sb.AppendLine("    RTRIM(ISNULL(srj.Barcode, N'')) AS Barcode,")
            sb.AppendLine("    RTRIM(ISNULL(srj.UnitName, N'')) AS UnitName,")
            ' SoldQty is the line's Qty and ReturnQty its ReturnQty. Both keep four decimals, and
            ' the grid then shows them with three.
            sb.AppendLine("    CAST(ISNULL(srj.Qty, 0) AS DECIMAL(18,4)) AS SoldQty,")
            sb.AppendLine("    CAST(ISNULL(srj.ReturnQty, 0) AS DECIMAL(18,4)) AS ReturnQty,")
            sb.AppendLine("    CAST(ISNULL(srj.Price, 0) AS DECIMAL(18,2)) AS Price,")
            sb.AppendLine("    CAST(ISNULL(srj.TotalAmount, 0) AS DECIMAL(18,2)) AS TotalAmount,")
            sb.AppendLine("    " & AccountingJournalHelper.DisplayEmployeeSql(cn, Nothing, "SalesReturn", "sr", "ByEmployeeID", "RTRIM(ISNULL(CONVERT(NVARCHAR(100), sr.EmployeeSerial), N''))") & " AS EmployeeName,")
            sb.AppendLine("    CASE WHEN ISNULL(sr.SalesID, 0) > 0 THEN N'مرتجع على فاتورة' ELSE N'مرتجع عام' END AS ReturnType,")
            sb.AppendLine("    " & RefundSourceSql & " AS RefundSource,")
            sb.AppendLine("    RTRIM(ISNULL(sr.FinanceAccountName, N'')) AS FinanceAccountName")
            sb.AppendLine("FROM dbo.SalesReturn_Join srj")
            sb.AppendLine("INNER JOIN dbo.SalesReturn sr ON sr.SR_ID = srj.SalesReturnID")
            sb.AppendLine("LEFT OUTER JOIN dbo.Product p ON p.PID = srj.ProductID")
            sb.AppendLine("LEFT OUTER JOIN dbo.InvoiceInfo ii ON ii.Inv_ID = sr.SalesID")
            sb.AppendLine("LEFT OUTER JOIN dbo.Customer c ON c.ID = ii.CustomerID")
            sb.AppendLine("WHERE sr.Date >= @DateFrom AND sr.Date <= @DateTo")

            Dim customerFilter As String = txtCustomerName.Text.Trim()
            Dim invoiceFilter As String = txtInvoiceNo.Text.Trim()
            Dim productFilter As String = txtProductCode.Text.Trim()
            Dim returnMode As String = GetSelectedReturnMode()

            If customerFilter <> "" Then
                sb.AppendLine("AND (RTRIM(ISNULL(c.Name, N'')) LIKE @CustomerFilter OR RTRIM(ISNULL(c.CustomerID, N'')) LIKE @CustomerFilter)")
            End If

            If invoiceFilter <> "" Then
                sb.AppendLine("AND (RTRIM(ISNULL(ii.InvoiceNo, N'')) LIKE @InvoiceFilter OR RTRIM(ISNULL(sr.SRNo, N'')) LIKE @InvoiceFilter)")
            End If

            If productFilter <> "" Then
                sb.AppendLine("AND (RTRIM(ISNULL(p.ProductCode, N'')) LIKE @ProductFilter OR RTRIM(ISNULL(srj.Barcode, N'')) LIKE @ProductFilter)")
            End If

            If String.Equals(returnMode, InvoiceReturnModeText, StringComparison.OrdinalIgnoreCase) Then
                sb.AppendLine("AND ISNULL(sr.SalesID, 0) > 0")
            ElseIf String.Equals(returnMode, GeneralReturnModeText, StringComparison.OrdinalIgnoreCase) Then
                sb.AppendLine("AND ISNULL(sr.SalesID, 0) <= 0")
            End If

            ' Product name is the third sort key, which orders lines alphabetically within the
            ' same return.
            sb.AppendLine("ORDER BY sr.Date DESC, sr.SR_ID DESC, RTRIM(ISNULL(p.ProductName, N''))")

            Using cmd As New SqlCommand(sb.ToString(), cn)
                cmd.Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = GetNormalizedDateFromValue()
                cmd.Parameters.Add("@DateTo", SqlDbType.DateTime).Value = GetNormalizedDateToValue()

                If customerFilter <> "" Then cmd.Parameters.AddWithValue("@CustomerFilter", "%" & customerFilter & "%")
                If invoiceFilter <> "" Then cmd.Parameters.AddWithValue("@InvoiceFilter", "%" & invoiceFilter & "%")
                If productFilter <> "" Then cmd.Parameters.AddWithValue("@ProductFilter", ProductSearchHelper.BuildProductSearchPattern(productFilter, True))

                Using adapter As New SqlDataAdapter(cmd)
                    adapter.Fill(result)
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Appends rows from replicated branch documents whose DocType is SalesReturn and that are not
    ''' deleted. The rows are shaped by alias to match the head-office header query or line query,
    ''' chosen by itemsMode. DataAdapter.Fill matches existing columns by name and adds new ones
    ''' such as IsBranchRow. Head-office rows already in the table therefore hold DBNull in
    ''' IsBranchRow. For branch rows, Notes stands in for the invoice number and also decides the
    ''' return type. SoldQty is 0, and Barcode and EmployeeName are empty.
    ''' </summary>
    Private Sub FillBranchSalesReturns(table As DataTable, scope As BranchScopeHelper.BranchScope, itemsMode As Boolean)
        Dim customerFilter As String = txtCustomerName.Text.Trim()
        Dim invoiceFilter As String = txtInvoiceNo.Text.Trim()
        Dim productFilter As String = txtProductCode.Text.Trim()
        Dim returnMode As String = GetSelectedReturnMode()

        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand()
                cmd.Connection = cn
                Dim sb As New StringBuilder()

                If itemsMode Then
                    sb.AppendLine("SELECT d.RepDocID AS SalesReturnId, ISNULL(d.DocNo, N'') AS ReturnNo, d.DocDate AS ReturnDate,")
                    sb.AppendLine("    ISNULL(d.Notes, N'') AS InvoiceNo, ISNULL(d.PartyName, N'') AS CustomerName,")
                    ' The store column is the branch label prefix joined to the source warehouse
                    ' name.
                    sb.AppendLine("    N'فرع: ' + ISNULL(d.SourceWarehouseName, N'') AS StoreName,")
                    sb.AppendLine("    ISNULL(l.ProductCode, N'') AS ProductCode, ISNULL(l.ProductName, N'') AS ProductName, N'' AS Barcode,")
                    sb.AppendLine("    ISNULL(l.Description, N'') AS UnitName, CAST(0 AS DECIMAL(18,4)) AS SoldQty,")
                    sb.AppendLine("    CAST(l.Qty AS DECIMAL(18,4)) AS ReturnQty, CAST(l.Price AS DECIMAL(18,2)) AS Price, CAST(l.LineTotal AS DECIMAL(18,2)) AS TotalAmount,")
                    sb.AppendLine("    N'' AS EmployeeName,")
                    sb.AppendLine("    CASE WHEN ISNULL(d.Notes, N'') <> N'' THEN N'مرتجع على فاتورة' ELSE N'مرتجع عام' END AS ReturnType,")
                    sb.AppendLine("    ISNULL(d.PaymentMode, N'') AS RefundSource, ISNULL(d.AccountName, N'') AS FinanceAccountName,")
                    sb.AppendLine("    CAST(1 AS BIT) AS IsBranchRow")
                    sb.AppendLine("FROM dbo.RepBranchDocLine l INNER JOIN dbo.RepBranchDocHeader d ON d.RepDocID = l.RepDocID")
                Else
                    sb.AppendLine("SELECT d.RepDocID AS SalesReturnId, ISNULL(d.DocNo, N'') AS ReturnNo, d.DocDate AS ReturnDate,")
                    sb.AppendLine("    CAST(0 AS INT) AS SalesId, ISNULL(d.Notes, N'') AS InvoiceNo, CAST(NULL AS DATETIME) AS InvoiceDate,")
                    sb.AppendLine("    ISNULL(d.PartyCode, N'') AS CustomerCode, ISNULL(d.PartyName, N'') AS CustomerName,")
                    sb.AppendLine("    N'فرع: ' + ISNULL(d.SourceWarehouseName, N'') AS StoreName, N'' AS EmployeeName,")
                    sb.AppendLine("    CASE WHEN ISNULL(d.Notes, N'') <> N'' THEN N'مرتجع على فاتورة' ELSE N'مرتجع عام' END AS ReturnType,")
                    sb.AppendLine("    ISNULL(d.PaymentMode, N'') AS RefundSource, ISNULL(d.AccountName, N'') AS FinanceAccountName,")
                    sb.AppendLine("    N'' AS PaymentMode, N'' AS DeviceName, CAST(0 AS INT) AS ShiftID,")
                    sb.AppendLine("    (SELECT COUNT(1) FROM dbo.RepBranchDocLine x WHERE x.RepDocID = d.RepDocID) AS ItemsCount,")
                    sb.AppendLine("    CAST(d.Amount AS DECIMAL(18,2)) AS GrandTotal, CAST(1 AS BIT) AS IsBranchRow")
                    sb.AppendLine("FROM dbo.RepBranchDocHeader d")
                End If

                ' The branch condition on SourceWarehouseID is built by BranchScopeHelper, which
                ' is also handed this command. The command therefore exists before the query text
                ' does.
                sb.AppendLine("WHERE d.DocType = @DocType AND d.IsDeleted = 0 AND d.DocDate >= @DateFrom AND d.DocDate <= @DateTo" & BranchScopeHelper.BranchScopeCondition(scope, "d.SourceWarehouseID", cmd))
                cmd.Parameters.AddWithValue("@DocType", "SalesReturn")
                cmd.Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = GetNormalizedDateFromValue()
                cmd.Parameters.Add("@DateTo", SqlDbType.DateTime).Value = GetNormalizedDateToValue()

                ' In this query each optional clause and its parameter are added in the same
                ' block. The parameter names match the head-office queries.
                If customerFilter <> "" Then
                    sb.AppendLine("AND (d.PartyName LIKE @CustomerFilter OR d.PartyCode LIKE @CustomerFilter)")
                    cmd.Parameters.AddWithValue("@CustomerFilter", "%" & customerFilter & "%")
                End If
                If invoiceFilter <> "" Then
                    sb.AppendLine("AND (d.Notes LIKE @InvoiceFilter OR d.DocNo LIKE @InvoiceFilter)")
                    cmd.Parameters.AddWithValue("@InvoiceFilter", "%" & invoiceFilter & "%")
                End If
                If productFilter <> "" Then
                    ' Branch lines have no barcode, so product search here matches code or name.
                    ' Line mode filters each line directly, and header mode keeps a document if
                    ' any of its lines matches.
                    If itemsMode Then
                        sb.AppendLine("AND (l.ProductCode LIKE @ProductFilter OR l.ProductName LIKE @ProductFilter)")
                    Else
                        sb.AppendLine("AND EXISTS (SELECT 1 FROM dbo.RepBranchDocLine p WHERE p.RepDocID = d.RepDocID AND (p.ProductCode LIKE @ProductFilter OR p.ProductName LIKE @ProductFilter))")
                    End If
                    cmd.Parameters.AddWithValue("@ProductFilter", ProductSearchHelper.BuildProductSearchPattern(productFilter, True))
                End If
                ' For branch documents, a non-empty Notes counts as a return against an invoice.
                ' That is the same rule the ReturnType column uses.
                If String.Equals(returnMode, InvoiceReturnModeText, StringComparison.OrdinalIgnoreCase) Then
                    sb.AppendLine("AND ISNULL(d.Notes, N'') <> N''")
                ElseIf String.Equals(returnMode, GeneralReturnModeText, StringComparison.OrdinalIgnoreCase) Then
                    sb.AppendLine("AND ISNULL(d.Notes, N'') = N''")
                End If

                ' The text is assigned only once every clause has been appended, after the
                ' parameters already added above.
                cmd.CommandText = sb.ToString()
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(table)
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The branch scope picks the sources. Head-office queries run only when the scope includes HQ,
    ''' and otherwise empty tables are used. Branch rows are appended when the scope includes
    ''' branches. Any exception shows a message box. If it happens before binding, the grids keep
    ''' their previous content. The cursor is restored in every case.
    ''' </summary>
    Private Sub LoadReport()
        Try
            Cursor = Cursors.WaitCursor
            Dim scope = BranchScopeHelper.GetBranchScope(_branchScopeCombo)
            Dim invoicesData As DataTable = If(scope.IncludesHq, GetInvoicesReportData(), New DataTable())
            Dim itemsData As DataTable = If(scope.IncludesHq, GetItemsReportData(), New DataTable())
            If scope.IncludesBranches Then
                FillBranchSalesReturns(invoicesData, scope, False)
                FillBranchSalesReturns(itemsData, scope, True)
                ' The head-office queries already arrive ordered. Appended branch rows would
                ' follow them, so the view is re-sorted by ReturnDate only when branches were
                ' merged. A bound DataTable shows through its DefaultView, so the grid picks up
                ' this order.
                invoicesData.DefaultView.Sort = "ReturnDate DESC"
                itemsData.DefaultView.Sort = "ReturnDate DESC"
            End If

            dgw.DataSource = invoicesData
            dgwItems.DataSource = itemsData

            BranchScopeHelper.HideBranchMarkerColumn(dgw)
            BranchScopeHelper.HideBranchMarkerColumn(dgwItems)
            FormatInvoicesGrid()
            FormatItemsGrid()
            ' The summary reads the tables rather than the grids. It therefore counts every
            ' returned row, whatever the sort or the hidden columns.
            RefreshSummary(invoicesData, itemsData)
        Catch ex As Exception
            MessageBox.Show(ex.Message, ReportCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Each format call tries the designer name (colX) first and then the data column name (X). The
    ''' same code therefore works with either kind of column.
    ''' </summary>
    Private Sub FormatInvoicesGrid()
        If dgw.Columns.Count = 0 Then Exit Sub

        ConfigureAutoGeneratedInvoicesColumns()
        ApplyDateTimeColumnFormat(dgw, "colReturnDate", "ReturnDate")
        ApplyDateTimeColumnFormat(dgw, "colInvoiceDate", "InvoiceDate")
        ApplyNumericColumnFormat(dgw, "colItemsCount", "ItemsCount", "N0", DataGridViewContentAlignment.MiddleCenter)
        ApplyNumericColumnFormat(dgw, "colGrandTotal", "GrandTotal", "N2", DataGridViewContentAlignment.MiddleRight)
    End Sub

    Private Sub FormatItemsGrid()
        If dgwItems.Columns.Count = 0 Then Exit Sub

        ConfigureAutoGeneratedItemsColumns()
        ApplyDateTimeColumnFormat(dgwItems, "colItemReturnDate", "ReturnDate")
        ApplyNumericColumnFormat(dgwItems, "colItemSoldQty", "SoldQty", "N3", DataGridViewContentAlignment.MiddleRight)
        ApplyNumericColumnFormat(dgwItems, "colItemReturnQty", "ReturnQty", "N3", DataGridViewContentAlignment.MiddleRight)
        ApplyNumericColumnFormat(dgwItems, "colItemPrice", "Price", "N2", DataGridViewContentAlignment.MiddleRight)
        ApplyNumericColumnFormat(dgwItems, "colItemTotalAmount", "TotalAmount", "N2", DataGridViewContentAlignment.MiddleRight)
    End Sub

    ''' <summary>
    ''' Runs only for generated columns. SalesReturnId and SalesId are hidden but kept, because the
    ''' double-click handler reads them from the row.
    ''' </summary>
    Private Sub ConfigureAutoGeneratedInvoicesColumns()
        If Not dgw.AutoGenerateColumns Then Exit Sub

        ConfigureColumn(dgw, "SalesReturnId", "رقم المرتجع", 110, False, 0)
        ConfigureColumn(dgw, "ReturnNo", "رقم المرتجع", 120, True, 0)
        ConfigureColumn(dgw, "ReturnDate", "تاريخ المرتجع", 150, True, 1)
        ConfigureColumn(dgw, "SalesId", "رقم البيع", 90, False, 2)
        ConfigureColumn(dgw, "InvoiceNo", "رقم الفاتورة", 120, True, 2)
        ConfigureColumn(dgw, "InvoiceDate", "تاريخ الفاتورة", 150, True, 3)
        ConfigureColumn(dgw, "CustomerCode", "كود العميل", 110, True, 4)
        ConfigureColumn(dgw, "CustomerName", "اسم العميل", 180, True, 5)
        ConfigureColumn(dgw, "StoreName", "الفرع", 130, True, 6)
        ConfigureColumn(dgw, "EmployeeName", "المستخدم", 110, True, 7)
        ConfigureColumn(dgw, "ReturnType", "نوع المرتجع", 130, True, 8)
        ConfigureColumn(dgw, "RefundSource", "صُرف من", 105, True, 9)
        ConfigureColumn(dgw, "FinanceAccountName", "الحساب", 170, True, 10)
        ConfigureColumn(dgw, "PaymentMode", "طريقة دفع الفاتورة", 120, True, 11)
        ConfigureColumn(dgw, "ItemsCount", "عدد الأصناف", 95, True, 12)
        ConfigureColumn(dgw, "GrandTotal", "إجمالي المرتجع", 120, True, 13)
        ConfigureColumn(dgw, "DeviceName", "الجهاز (PC)", 120, True, 14)
        ConfigureColumn(dgw, "ShiftID", "الشيفت", 70, True, 15)
    End Sub

    Private Sub ConfigureAutoGeneratedItemsColumns()
        If Not dgwItems.AutoGenerateColumns Then Exit Sub

        ConfigureColumn(dgwItems, "SalesReturnId", "رقم المرتجع", 110, False, 0)
        ConfigureColumn(dgwItems, "ReturnNo", "رقم المرتجع", 120, True, 0)
        ConfigureColumn(dgwItems, "ReturnDate", "تاريخ المرتجع", 150, True, 1)
        ConfigureColumn(dgwItems, "InvoiceNo", "رقم الفاتورة", 120, True, 2)
        ConfigureColumn(dgwItems, "CustomerName", "العميل", 180, True, 3)
        ConfigureColumn(dgwItems, "StoreName", "الفرع", 120, True, 4)
        ConfigureColumn(dgwItems, "ProductCode", "كود الصنف", 110, True, 5)
        ConfigureColumn(dgwItems, "ProductName", "اسم الصنف", 220, True, 6)
        ConfigureColumn(dgwItems, "Barcode", "الباركود", 130, True, 7)
        ConfigureColumn(dgwItems, "UnitName", "الوحدة", 95, True, 8)
        ConfigureColumn(dgwItems, "SoldQty", "الكمية", 90, True, 9)
        ConfigureColumn(dgwItems, "ReturnQty", "الكمية المرتجعة", 110, True, 10)
        ConfigureColumn(dgwItems, "Price", "السعر", 90, True, 11)
        ConfigureColumn(dgwItems, "TotalAmount", "الإجمالي", 110, True, 12)
        ConfigureColumn(dgwItems, "EmployeeName", "المستخدم", 110, True, 13)
        ConfigureColumn(dgwItems, "ReturnType", "نوع المرتجع", 130, True, 14)
        ConfigureColumn(dgwItems, "RefundSource", "صُرف من", 105, True, 15)
        ConfigureColumn(dgwItems, "FinanceAccountName", "الحساب", 170, True, 16)
    End Sub

    ''' <summary>
    ''' A column missing from the grid is silently ignored. DisplayIndex is set only for visible
    ''' columns and is clamped to the last index. For example, index 15 in a 10-column grid becomes
    ''' 9.
    ''' </summary>
    Private Sub ConfigureColumn(grid As DataGridView, columnName As String, headerText As String, width As Integer, visible As Boolean, displayIndex As Integer)
        If grid Is Nothing OrElse Not grid.Columns.Contains(columnName) Then Exit Sub

        With grid.Columns(columnName)
            .HeaderText = headerText
            .Width = width
            .Visible = visible
            If visible Then .DisplayIndex = Math.Min(displayIndex, grid.Columns.Count - 1)
        End With
    End Sub

    Private Sub ApplyDateTimeColumnFormat(grid As DataGridView, ParamArray columnNames() As String)
        Dim column As DataGridViewColumn = FindFirstColumn(grid, columnNames)
        If column Is Nothing Then Exit Sub

        column.DefaultCellStyle.Format = ReportDateTimeFormat
        column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
    End Sub

    Private Sub ApplyNumericColumnFormat(grid As DataGridView, designerColumnName As String, dataColumnName As String, formatText As String, alignment As DataGridViewContentAlignment)
        Dim column As DataGridViewColumn = FindFirstColumn(grid, designerColumnName, dataColumnName)
        If column Is Nothing Then Exit Sub

        column.DefaultCellStyle.Alignment = alignment
        column.DefaultCellStyle.Format = formatText
    End Sub

    ''' <summary>
    ''' Names are tried in the order given, and the first existing column wins. When none exists the
    ''' result is Nothing, and callers treat that as nothing to do.
    ''' </summary>
    Private Function FindFirstColumn(grid As DataGridView, ParamArray columnNames() As String) As DataGridViewColumn
        If grid Is Nothing Then Return Nothing

        For Each columnName In columnNames
            If grid.Columns.Contains(columnName) Then Return grid.Columns(columnName)
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' NULL cells are skipped. Each value is converted to text and read with Val, so text Val
    ''' cannot read counts as 0. A missing table or column gives 0.
    ''' </summary>
    Private Function GetTableDecimalSum(table As DataTable, columnName As String) As Decimal
        If table Is Nothing OrElse Not table.Columns.Contains(columnName) Then Return 0D

        Dim totalValue As Decimal = 0D

        For Each row As DataRow In table.Rows
            If row.IsNull(columnName) Then Continue For
            totalValue += CDec(Val(row(columnName).ToString()))
        Next

        Return totalValue
    End Function

    ''' <summary>
    ''' The return count comes from the header table. The line count and the amount total both come
    ''' from the line table, using TotalAmount rather than the headers' GrandTotal.
    ''' </summary>
    Private Sub RefreshSummary(invoicesData As DataTable, itemsData As DataTable)
        Dim returnsCount As Integer = 0
        Dim itemsCount As Integer = 0
        Dim totalAmount As Decimal = 0D
        If invoicesData IsNot Nothing Then returnsCount = invoicesData.Rows.Count
        If itemsData IsNot Nothing Then itemsCount = itemsData.Rows.Count
        totalAmount = GetTableDecimalSum(itemsData, "TotalAmount")

        lblReturnsCount.Text = "عدد المرتجعات: " & returnsCount.ToString("N0")
        lblItemsCount.Text = "عدد الأصناف: " & itemsCount.ToString("N0")
        lblTotalAmount.Text = "إجمالي المرتجع: " & totalAmount.ToString("N2")
        lblSourceBreakdown.Text = BuildRefundSourceBreakdown(invoicesData)
    End Sub

    ''' <summary>
    ''' Sums GrandTotal for each trimmed RefundSource. The result lists the fixed source labels in
    ''' array order and omits labels whose total is zero or that are not in the array. For example,
    ''' rows for point of sale with 100 and 50.5 and one bank row with 20 give two parts, 150.50 and
    ''' 20.00, joined by the separator. The result is an empty string when nothing remains.
    ''' </summary>
    Private Function BuildRefundSourceBreakdown(invoicesData As DataTable) As String
        If invoicesData Is Nothing OrElse Not invoicesData.Columns.Contains("RefundSource") Then Return ""

        Dim sources As String() = {"نقطة بيع", "خزينة", "بنك", "محفظة", "حساب العميل"}
        Dim totals As New Dictionary(Of String, Decimal)()

        For Each row As DataRow In invoicesData.Rows
            Dim src As String = Convert.ToString(row("RefundSource")).Trim()
            If Not totals.ContainsKey(src) Then totals(src) = 0D
            totals(src) += CDec(Val(row("GrandTotal").ToString()))
        Next

        Dim parts As New List(Of String)()
        For Each s As String In sources
            If totals.ContainsKey(s) AndAlso totals(s) <> 0D Then
                parts.Add(s & ": " & totals(s).ToString("N2"))
            End If
        Next

        If parts.Count = 0 Then Return ""
        Return "صُرف من —  " & String.Join("   |   ", parts)
    End Function

    Private Sub btnGetData_Click(sender As Object, e As EventArgs) Handles btnGetData.Click
        LoadReport()
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        Reset()
    End Sub

    Private Sub btnExportExcel_Click(sender As Object, e As EventArgs) Handles btnExportExcel.Click
        ' The active tab decides which grid is exported. Any tab other than tabItems exports the
        ' returns grid.
        If tabMain.SelectedTab Is tabItems Then
            ExportExcel(dgwItems)
        Else
            ExportExcel(dgw)
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub FilterControl_KeyDown(sender As Object, e As KeyEventArgs) Handles txtCustomerName.KeyDown, txtInvoiceNo.KeyDown, txtProductCode.KeyDown
        If e.KeyCode <> Keys.Enter Then Exit Sub

        ' Suppressing the key press stops the Enter from reaching the text box, and the report
        ' runs straight away.
        e.SuppressKeyPress = True
        e.Handled = True
        LoadReport()
    End Sub

    ''' <summary>
    ''' Opens the selected return only when a row is selected, the row is not a branch row, and
    ''' lblSet reads SR. The target form is reset before the values are handed over, and then this
    ''' form hides.
    ''' </summary>
    Private Sub dgw_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles dgw.MouseDoubleClick
        Try
            If dgw.SelectedRows.Count = 0 Then Exit Sub
            If BranchScopeHelper.BlockBranchRowAction(dgw) Then Exit Sub
            If lblSet.Text <> "SR" Then Exit Sub

            Dim row As DataGridViewRow = dgw.SelectedRows(0)
            ' The grid's columns are the designer's (colX) or, when it generates them, the data's (X).
            Dim cell = Function(name As String) row.Cells(FindFirstColumn(dgw, "col" & name, name).Index)
            frmSalesReturn.Reset()
            frmSalesReturn.OpenExistingReturnForView(
                CInt(Val(cell("SalesReturnId").Value)),
                If(cell("ReturnNo").Value, "").ToString(),
                If(cell("ReturnDate").Value, "").ToString(),
                CInt(Val(cell("SalesId").Value)),
                If(cell("InvoiceNo").Value, "").ToString(),
                If(cell("InvoiceDate").Value, "").ToString(),
                If(cell("CustomerCode").Value, "").ToString(),
                If(cell("CustomerName").Value, "").ToString(),
                If(cell("GrandTotal").Value, "0").ToString()
            )
            Hide()
        Catch ex As Exception
            MessageBox.Show(ex.Message, ReportCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub dgw_RowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs) Handles dgw.RowPostPaint
        PaintGridRowNumber(dgw, e)
    End Sub

    Private Sub dgwItems_RowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs) Handles dgwItems.RowPostPaint
        PaintGridRowNumber(dgwItems, e)
    End Sub

    ''' <summary>
    ''' Draws the 1-based row number in the row header, 15 pixels from the left and centred
    ''' vertically. The header is widened to the text width plus 20 pixels when needed and is never
    ''' narrowed. For example, reaching row 1000 widens it once to fit four digits.
    ''' </summary>
    Private Sub PaintGridRowNumber(grid As DataGridView, e As DataGridViewRowPostPaintEventArgs)
        Dim rowNumber As String = (e.RowIndex + 1).ToString()
        Dim size = e.Graphics.MeasureString(rowNumber, Font)
        If grid.RowHeadersWidth < Convert.ToInt32(size.Width + 20) Then
            grid.RowHeadersWidth = Convert.ToInt32(size.Width + 20)
        End If
        e.Graphics.DrawString(rowNumber, Font, SystemBrushes.ControlText, e.RowBounds.Location.X + 15, e.RowBounds.Location.Y + ((e.RowBounds.Height - size.Height) / 2))
    End Sub

    Private Sub Panel3_Paint(sender As Object, e As PaintEventArgs) Handles Panel3.Paint

    End Sub
End Class

' Builds a per-employee statement for a chosen date range from SQL Server tables, with one tab per
' view: finance movements with a running balance, sales and returns the employee handled,
' attendance with a salary estimate, invoices of the customer account linked to the employee, and
' saved zk punches. Search runs each loader in turn against the selected employee and the
' dtpFrom/dtpTo range. Each loader opens its own connection and fills one grid and its summary
' labels. On the zk tab, Search only reloads saved punches. Shared fields tie the tabs together:
' purchaseReportCustomerId gates item loading, loadingPurchases mutes selection events during
' rebinding, and zkBusy locks controls and blocks closing during a device download.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports ClosedXML.Excel

Public Class frmEmployeeAccountReport
    ''' <summary>
    ''' Handed to SaveZkManualChange with each manual punch change, so whoever opens the form has to
    ''' set it.
    ''' </summary>
    Public Property CurrentUserId As String
    ''' <summary>
    ''' Punches whose PunchTime lies in [zkReportFrom, zkReportTo). This table is bound to dgvZk and
    ''' is what gets exported. It is Nothing until a load succeeds and again after a failed one.
    ''' </summary>
    Private zkDisplayedPunches As DataTable
    ''' <summary>
    ''' Per-device-code totals from CalculateZkHours. UpdateZkSummary reads column 0 (matched
    ''' against DeviceCode), 1 (name), 2 (hours) and 4 (review count).
    ''' </summary>
    Private zkHoursSummary As DataTable
    ''' <summary>
    ''' Inclusive start and exclusive end (the day after dtpTo) of the last successful zk load.
    ''' Export uses these rather than the live pickers, so the workbook matches the grid even if the
    ''' pickers changed since.
    ''' </summary>
    Private zkReportFrom As Date
    Private zkReportTo As Date

    Private _employeeTable As DataTable
    Private _loading As Boolean
    ''' <summary>
    ''' True while the purchase grids are being rebound. PurchaseInvoiceSelectionChanged then
    ''' ignores the selection events that the binding itself raises.
    ''' </summary>
    Private loadingPurchases As Boolean
    ''' <summary>
    ''' Customer.ID linked to the selected employee, set by LoadEmployeePurchases. A value of 0
    ''' means no linked customer, and LoadSelectedPurchaseItems then does nothing.
    ''' </summary>
    Private purchaseReportCustomerId As Integer

    ''' <summary>
    ''' Fixes a caption label at y=16 with a size of 110x25. AutoSize is turned off so the size is
    ''' not recalculated from the text.
    ''' </summary>
    Private Sub SetupSummaryLabel(target As Label, caption As String, x As Integer)
        target.AutoSize = False
        target.Location = New Point(x, 16)
        target.Size = New Size(110, 25)
        target.Text = caption
        target.TextAlign = ContentAlignment.MiddleCenter
        target.Font = New Font("Tahoma", 9, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Same layout as SetupSummaryLabel with a 100-pixel width and white background. It starts at
    ''' "0.00", the same text ClearReport resets value labels to.
    ''' </summary>
    Private Sub SetupValueLabel(target As Label, x As Integer)
        target.AutoSize = False
        target.Location = New Point(x, 16)
        target.Size = New Size(100, 25)
        target.Text = "0.00"
        target.TextAlign = ContentAlignment.MiddleCenter
        target.BackColor = Color.White
        target.Font = New Font("Tahoma", 9, FontStyle.Bold)
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The schema checks run before any query so the tables that the loaders read exist.
    ''' ClearReport comes last so every label starts at its zero text.
    ''' </summary>
    Private Sub frmEmployeeAccountReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        EmployeeHelper.EnsureEmployeeSchema(cs)
        FinanceMovementHelper.EnsureFinanceMovementSchema(cs)
        EnsureAttendanceSchema()

        ' The range defaults to the first day of the current month through today. For example, on
        ' day 17 of a month it covers days 1 to 17.
        dtpFrom.Value = New Date(Today.Year, Today.Month, 1)
        dtpTo.Value = Today
        LoadEmployees()
        ConfigureGrids()
        ClearReport()
    End Sub

    ''' <summary>
    ''' Loads only employees whose IsDeleted is 0 or NULL. A NULL FullName becomes an empty string
    ''' so the combo always has display text.
    ''' </summary>
    Private Sub LoadEmployees()
        _employeeTable = New DataTable()
        Using Con As New SqlConnection(cs)
            Con.Open()
            Using Cmd As New SqlCommand("SELECT EmployeeID, ISNULL(FullName,N'') AS FullName FROM dbo.Employee WHERE ISNULL(IsDeleted,0)=0", Con)
                Using Adp As New SqlDataAdapter(Cmd)
                    Adp.Fill(_employeeTable)
                End Using
            End Using
        End Using

        cmbEmployee.DataSource = _employeeTable
        cmbEmployee.DisplayMember = "FullName"
        cmbEmployee.ValueMember = "EmployeeID"
        ' With no row selected, SelectedEmployeeId returns 0 until the user picks an employee.
        cmbEmployee.SelectedIndex = -1
    End Sub

    Private Sub ConfigureGrids()
        ' Applies the same read-only, full-row style to all six grids. Only dgvZk keeps its column
        ' widths instead of filling the grid width.
        For Each grid As DataGridView In {dgvAccount, dgvSales, dgvAttendance, dgvPurchaseInvoices, dgvPurchaseItems, dgvZk}
            grid.AllowUserToAddRows = False
            grid.AllowUserToDeleteRows = False
            grid.ReadOnly = True
            grid.RowHeadersVisible = False
            grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            grid.AutoSizeColumnsMode = If(grid Is dgvZk, DataGridViewAutoSizeColumnsMode.None, DataGridViewAutoSizeColumnsMode.Fill)
            grid.BackgroundColor = Color.White
            grid.EnableHeadersVisualStyles = False
            grid.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
            grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
            grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9, FontStyle.Bold)
            grid.DefaultCellStyle.Font = New Font("Tahoma", 9, FontStyle.Regular)
            grid.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(246, 248, 250)
        Next
    End Sub

    ''' <summary>
    ''' Val parses leading numeric text, so a non-numeric value gives 0. A missing selection also
    ''' gives 0. Every caller treats 0 or less as "no employee chosen".
    ''' </summary>
    Private Function SelectedEmployeeId() As Integer
        If cmbEmployee.SelectedValue Is Nothing Then Return 0
        Return CInt(Val(cmbEmployee.SelectedValue.ToString))
    End Function

    ''' <summary>
    ''' Compares dates only, so the time part of the pickers never matters. Equal dates pass and
    ''' give a one-day report.
    ''' </summary>
    Private Function ValidFilters() As Boolean
        If dtpFrom.Value.Date > dtpTo.Value.Date Then
            MessageBox.Show("تاريخ البداية يجب أن يكون قبل تاريخ النهاية.", "كشف حساب الموظف", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        If SelectedEmployeeId() <= 0 Then
            MessageBox.Show("اختر الموظف أولًا.", "كشف حساب الموظف", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            cmbEmployee.Focus()
            Return False
        End If

        Return True
    End Function

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        ' On the zk tab, Search skips ValidFilters because ShowSavedZkRecords does its own checks
        ' and also allows all-employees mode.
        If tabMain.SelectedTab Is tabZk Then
            ShowSavedZkRecords()
            Exit Sub
        End If
        If Not ValidFilters() Then Exit Sub

        Cursor = Cursors.WaitCursor
        ' The loaders run one after another. An exception in one skips the rest, leaving earlier
        ' tabs refreshed and later tabs with their previous content.
        Try
            LoadFinancialAccount()
            LoadSalesAndReturns()
            LoadAttendanceAndSalary()
            LoadLinkedCustomerBalance()
            LoadEmployeePurchases()
            ' Stays on the purchases tab if the user is there. From any other tab it switches to
            ' the account tab.
            If Not tabMain.SelectedTab Is tabPurchases Then tabMain.SelectedTab = tabAccount
        Catch ex As Exception
            MessageBox.Show(ex.Message, "كشف حساب الموظف", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        dtpFrom.Value = New Date(Today.Year, Today.Month, 1)
        dtpTo.Value = Today
        cmbEmployee.SelectedIndex = -1
        ClearReport()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        ' Any tab other than account or sales falls back to dgvAttendance. The purchases tab then
        ' overrides this with the items grid when it has focus, and the invoices grid otherwise.
        Dim activeGrid = If(tabMain.SelectedTab Is tabAccount, dgvAccount, If(tabMain.SelectedTab Is tabSales, dgvSales, dgvAttendance))
        If tabMain.SelectedTab Is tabPurchases Then activeGrid = If(dgvPurchaseItems.ContainsFocus, dgvPurchaseItems, dgvPurchaseInvoices)
        ' The zk tab always uses its own exporter, whatever activeGrid holds.
        If tabMain.SelectedTab Is tabZk Then
            ExportZkReport()
        ElseIf activeGrid.Rows.Count = 0 Then
            MessageBox.Show("لا توجد بيانات للتصدير.", "كشف حساب الموظف", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ExportExcel(activeGrid)
        End If
    End Sub

    Private Sub ClearReport()
        ' Clearing both zk tables before UpdateZkSummary makes that call reset the zk labels to
        ' their default text.
        zkDisplayedPunches = Nothing
        zkHoursSummary = Nothing
        UpdateZkSummary()
        dgvZk.DataSource = Nothing

        ClearEmployeePurchases()

        dgvAccount.DataSource = Nothing
        dgvSales.DataSource = Nothing
        dgvAttendance.DataSource = Nothing

        lblAccountCount.Text = "0"
        lblAccountDebit.Text = "0.00"
        lblAccountCredit.Text = "0.00"
        lblAccountBalance.Text = "0.00"
        lblAccountBalanceCaption.Text = "الرصيد"
        lblSalesTotal.Text = "0.00"
        lblReturnsTotal.Text = "0.00"
        lblSalesCount.Text = "0"
        lblReturnsCount.Text = "0"
        lblAttendanceDays.Text = "0"
        lblWorkedHours.Text = "00:00:00"
        lblBasicSalary.Text = "0.00"
        lblCalculatedSalary.Text = "0.00"
        lblLinkedCustomerBalance.Text = "لا يوجد عميل مرتبط"
    End Sub

    ''' <summary>
    ''' Sets loadingPurchases around the unbinding so clearing the invoice grid does not trigger an
    ''' item load.
    ''' </summary>
    Private Sub ClearEmployeePurchases()
        loadingPurchases = True
        dgvPurchaseInvoices.DataSource = Nothing
        dgvPurchaseItems.DataSource = Nothing
        purchaseReportCustomerId = 0
        For Each valueLabel In New Label() {lblPurchaseCount, lblPurchaseDiscount, lblPurchaseNet,
                                            lblPurchaseReturns, lblPurchaseDebt}
            valueLabel.Text = "0.00"
        Next
        ' The loop writes "0.00" to all five labels, and this line then restores the integer form
        ' for the invoice count.
        lblPurchaseCount.Text = "0"
        lblPurchaseHint.Text = "اختر الموظف والفترة ثم اضغط بحث. اختر فاتورة لعرض أصنافها."
        loadingPurchases = False
    End Sub

    ''' <summary>
    ''' Clears the tab, then looks up the linked customer; if there is none, it shows a hint and
    ''' leaves everything at zero. It then reads the customer's invoices in range with InvoiceStatus
    ''' 1 or NULL, totals the returns, reads the current debt, sums discount and net, binds the
    ''' invoices, and loads items for the current row.
    ''' </summary>
    Private Sub LoadEmployeePurchases()
        ClearEmployeePurchases()
        Dim invoices As New DataTable()
        Dim customerId = ""
        Dim customerName = ""

        Using Con As New SqlConnection(cs)
            Con.Open()
            ' c.ID is the key that InvoiceInfo.CustomerID refers to. c.CustomerID is the code
            ' compared with LedgerBook.PartyID in the debt query.
            Using Cmd As New SqlCommand("SELECT c.ID,c.CustomerID,c.[Name] FROM dbo.Employee e INNER JOIN dbo.Customer c ON c.ID=e.LinkedCustomerID WHERE e.EmployeeID=@Employee", Con)
                Cmd.Parameters.AddWithValue("@Employee", SelectedEmployeeId())
                Using Dr = Cmd.ExecuteReader()
                    If Not Dr.Read() Then
                        lblPurchaseHint.Text = "لا يوجد حساب عميل مرتبط بالموظف المختار."
                        ' Leaving from inside the Using blocks still disposes the reader, command
                        ' and connection. purchaseReportCustomerId stays 0.
                        Exit Sub
                    End If
                    purchaseReportCustomerId = CInt(Dr(0))
                    customerId = Convert.ToString(Dr(1)).Trim()
                    customerName = Convert.ToString(Dr(2)).Trim()
                End Using
            End Using

            ' Discount is the header discount plus the sum of line discounts. With OUTER APPLY, an
            ' invoice with no lines still appears: its SUM is NULL and ISNULL turns it into 0. For
            ' example, a header discount of 5 with line discounts of 2 and 3 gives 10.
            Using Cmd As New SqlCommand("SELECT ii.Inv_ID AS InvoiceID,ii.InvoiceDate,ii.InvoiceNo,ISNULL(ii.InvoiceDiscountAmount,0)+ISNULL(d.ItemDiscount,0) AS Discount,ISNULL(ii.GrandTotal,0) AS Net,ISNULL(ii.TotalPaid,0) AS Paid FROM dbo.InvoiceInfo ii OUTER APPLY (SELECT SUM(ISNULL(ip.Discount,0)) AS ItemDiscount FROM dbo.Invoice_Product ip WHERE ip.InvoiceID=ii.Inv_ID) d WHERE ii.CustomerID=@Customer AND ISNULL(ii.InvoiceStatus,1)=1 AND ii.InvoiceDate>=@FromDate AND ii.InvoiceDate<@ToDate ORDER BY ii.InvoiceDate,ii.Inv_ID", Con)
                AddPurchaseReportParameters(Cmd)
                Using Adp As New SqlDataAdapter(Cmd)
                    Adp.Fill(invoices)
                End Using
            End Using

            ' Matches returns to the customer through their original invoice but filters by the
            ' return's own date. A return inside the range is counted even when its invoice falls
            ' outside it.
            Using Cmd As New SqlCommand("SELECT ISNULL(SUM(ISNULL(sr.GrandTotal,0)),0) FROM dbo.SalesReturn sr INNER JOIN dbo.InvoiceInfo ii ON ii.Inv_ID=sr.SalesID WHERE ii.CustomerID=@Customer AND sr.[Date]>=@FromDate AND sr.[Date]<@ToDate", Con)
                AddPurchaseReportParameters(Cmd)
                lblPurchaseReturns.Text = Convert.ToDecimal(Cmd.ExecuteScalar()).ToString("N2")
            End Using

            ' Debit minus Credit over every ledger row for the trimmed code, with no date filter,
            ' so it is the current position rather than the period's. Rows whose trimmed Label
            ' equals the fixed label are left out.
            Using Cmd As New SqlCommand("SELECT ISNULL(SUM(ISNULL(Debit,0)-ISNULL(Credit,0)),0) FROM dbo.LedgerBook WHERE LTRIM(RTRIM(ISNULL(PartyID,N'')))=@Code AND LTRIM(RTRIM(ISNULL(Label,N'')))<>N'فاتورة مشتريات'", Con)
                Cmd.Parameters.AddWithValue("@Code", customerId)
                ' Negative results are floored at zero. For example, debit 300 and credit 500 give
                ' -200, which displays as 0.00.
                lblPurchaseDebt.Text = Math.Max(0D, Convert.ToDecimal(Cmd.ExecuteScalar())).ToString("N2")
            End Using
        End Using

        Dim discount = 0D, net = 0D
        ' The ISNULL wrappers in the invoice query guarantee that Discount and Net are never
        ' DBNull here.
        For Each row As DataRow In invoices.Rows
            discount += Convert.ToDecimal(row("Discount"))
            net += Convert.ToDecimal(row("Net"))
        Next
        lblPurchaseCount.Text = invoices.Rows.Count.ToString("N0")
        lblPurchaseDiscount.Text = discount.ToString("N2")
        lblPurchaseNet.Text = net.ToString("N2")
        lblPurchaseHint.Text = "العميل: " & customerId & " - " & customerName & " | الفواتير والمرتجعات خلال الفترة، والمديونية الحالية تشمل السداد من المرتب."

        ' Binding raises SelectionChanged. The flag stops that event from loading items, so items
        ' load exactly once through the explicit call below.
        loadingPurchases = True
        Try
            dgvPurchaseInvoices.DataSource = invoices
        Finally
            loadingPurchases = False
        End Try
        LoadSelectedPurchaseItems()
    End Sub

    ''' <summary>
    ''' Builds a half-open range from midnight of dtpFrom up to midnight of the day after dtpTo.
    ''' With days 1 to 10, an invoice at 23:59 on day 10 is included but one at 00:00 on day 11 is
    ''' not. purchaseReportCustomerId must already be set.
    ''' </summary>
    Private Sub AddPurchaseReportParameters(command As SqlCommand)
        command.Parameters.AddWithValue("@Customer", purchaseReportCustomerId)
        command.Parameters.Add("@FromDate", SqlDbType.DateTime).Value = dtpFrom.Value.Date
        command.Parameters.Add("@ToDate", SqlDbType.DateTime).Value = dtpTo.Value.Date.AddDays(1)
    End Sub

    ''' <summary>
    ''' Errors here show a warning and empty the items grid instead of escaping the event handler.
    ''' </summary>
    Private Sub PurchaseInvoiceSelectionChanged(sender As Object, e As EventArgs) Handles dgvPurchaseInvoices.SelectionChanged
        If loadingPurchases Then Exit Sub
        Try
            LoadSelectedPurchaseItems()
        Catch ex As Exception
            dgvPurchaseItems.DataSource = Nothing
            MessageBox.Show(ex.Message, "أصناف فاتورة الموظف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' The query also filters by the current customer, so only lines of an invoice that belongs to
    ''' that customer load. The LEFT JOIN keeps lines whose product row is missing, with a NULL code
    ''' and name.
    ''' </summary>
    Private Sub LoadSelectedPurchaseItems()
        dgvPurchaseItems.DataSource = Nothing
        If dgvPurchaseInvoices.CurrentRow Is Nothing OrElse purchaseReportCustomerId <= 0 Then Exit Sub
        Dim row = TryCast(dgvPurchaseInvoices.CurrentRow.DataBoundItem, DataRowView)
        If row Is Nothing Then Exit Sub
        Dim items As New DataTable()
        Using Con As New SqlConnection(cs)
            Con.Open()
            Using Cmd As New SqlCommand("SELECT p.ProductCode,p.ProductName,ISNULL(ip.UnitName,N'') AS UnitName,ip.Qty,ip.SellingPrice AS Price,ISNULL(ip.Discount,0) AS Discount,ip.TotalAmount AS Total FROM dbo.Invoice_Product ip INNER JOIN dbo.InvoiceInfo ii ON ii.Inv_ID=ip.InvoiceID LEFT JOIN dbo.Product p ON p.PID=ip.ProductID WHERE ip.InvoiceID=@Invoice AND ii.CustomerID=@Customer", Con)
                Cmd.Parameters.AddWithValue("@Invoice", CInt(row("InvoiceID")))
                Cmd.Parameters.AddWithValue("@Customer", purchaseReportCustomerId)
                Using Adp As New SqlDataAdapter(Cmd)
                    Adp.Fill(items)
                End Using
            End Using
        End Using
        dgvPurchaseItems.DataSource = items
    End Sub

    Private Sub btnZkSettings_Click(sender As Object, e As EventArgs) Handles btnZkSettings.Click
        Using f As New frmZkDeviceSettings()
            f.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' The Async Sub returns to the message loop at Await. zkBusy stops a second click, and export,
    ''' add, edit or closing, from running mid-download. The range and settings checks run before
    ''' the lock, and Finally re-enables everything in either case.
    ''' </summary>
    Private Async Sub btnZkDownload_Click(sender As Object, e As EventArgs) Handles btnZkDownload.Click
        If zkBusy Then Exit Sub

        Try
            If dtpFrom.Value.Date > dtpTo.Value.Date Then Throw New ArgumentException("فترة السحب غير صحيحة.")
            ' The connection text and dates are copied into locals so the lambda passed to
            ' RunZkInSta reads no form controls.
            Dim connectionString = cs
            Dim settings = ZkAttendanceHelper.LoadZkSettings(connectionString)
            ZkAttendanceHelper.ValidateZkSettings(settings)
            Dim fromDate = dtpFrom.Value.Date, toDate = dtpTo.Value.Date.AddDays(1)
            zkBusy = True
            ' Disabling the pickers and the other actions keeps the range and the zk data
            ' unchanged until the download finishes.
            btnZkDownload.Enabled = False : btnZkSettings.Enabled = False : btnZkLoad.Enabled = False : btnZkAdd.Enabled = False : btnZkEdit.Enabled = False : btnZkExport.Enabled = False
            btnSearch.Enabled = False : btnReset.Enabled = False : dtpFrom.Enabled = False : dtpTo.Enabled = False
            lblZkStatus.Text = "جارٍ سحب سجلات جميع أكواد الجهاز خلال الفترة وحفظ الجديد منها..."

            Dim result = Await ZkAttendanceHelper.RunZkInSta(Function()
                                                                 Dim downloaded = ZkAttendanceHelper.ReadZkDevice(settings, fromDate, toDate, False)
                                                                 ZkAttendanceHelper.SaveZkPunches(connectionString, downloaded)
                                                                 Return downloaded
                                                             End Function)
            ' Reloads from the database so the grid reflects what was saved, filtered by the
            ' current employee or all-employees choice. The status then adds the counts from the
            ' returned object.
            ShowSavedZkRecords()
            lblZkStatus.Text = "تم السحب: " & result.Records.Count.ToString & " | جديد: " & result.Added.ToString & " | محفوظ سابقًا: " & result.Duplicates.ToString & " | المعروض: " & dgvZk.Rows.Count.ToString
        Catch ex As Exception
            lblZkStatus.Text = ex.Message
        Finally
            zkBusy = False
            btnZkDownload.Enabled = True : btnZkSettings.Enabled = True : btnZkLoad.Enabled = True : btnZkAdd.Enabled = True : btnZkEdit.Enabled = True : btnZkExport.Enabled = True
            btnSearch.Enabled = True : btnReset.Enabled = True : dtpFrom.Enabled = True : dtpTo.Enabled = True
        End Try
    End Sub

    Private Sub btnZkLoad_Click(sender As Object, e As EventArgs) Handles btnZkLoad.Click
        ShowSavedZkRecords()
    End Sub

    ''' <summary>
    ''' Loads one extra day on each side of the range. The widened set goes to CalculateZkHours with
    ''' the range bounds, so punches just outside the range are available to it, while the grid gets
    ''' only the in-range rows. For days 1 to 10, the load covers day 0 up to day 12 exclusive, and
    ''' the display covers day 1 up to day 11 exclusive.
    ''' </summary>
    Private Sub ShowSavedZkRecords()
        Try
            If dtpFrom.Value.Date > dtpTo.Value.Date Then Throw New ArgumentException("الفترة غير صحيحة.")
            If Not chkZkAllEmployees.Checked AndAlso SelectedEmployeeId() <= 0 Then Throw New ArgumentException("اختر الموظف أو فعّل عرض جميع الموظفين.")
            zkReportFrom = dtpFrom.Value.Date : zkReportTo = dtpTo.Value.Date.AddDays(1)
            ' Passing 0 as the employee argument is used for all-employees mode.
            Dim punches = ZkAttendanceReviewHelper.LoadReviewedZkPunches(cs, zkReportFrom.AddDays(-1), zkReportTo.AddDays(1), If(chkZkAllEmployees.Checked, 0, SelectedEmployeeId()))
            ' Clone copies only the schema. ImportRow then adds just the rows inside
            ' [zkReportFrom, zkReportTo).
            zkDisplayedPunches = punches.Clone()
            For Each row As DataRow In punches.Rows
                If CDate(row("PunchTime")) >= zkReportFrom AndAlso CDate(row("PunchTime")) < zkReportTo Then zkDisplayedPunches.ImportRow(row)
            Next
            zkHoursSummary = ZkAttendanceReviewHelper.CalculateZkHours(punches, zkReportFrom, zkReportTo)
            dgvZk.DataSource = zkDisplayedPunches
            UpdateZkSummary()
            lblZkStatus.Text = "عدد السجلات: " & zkDisplayedPunches.Rows.Count.ToString() & " | الساعات للأزواج المكتملة فقط (حتى 24 ساعة للوردية)، ولا تُرحل للمرتب تلقائيًا."
        Catch ex As Exception
            ' Any failure clears both zk tables and the grid, so export refuses to write data from
            ' an earlier load.
            zkDisplayedPunches = Nothing : zkHoursSummary = Nothing : dgvZk.DataSource = Nothing : UpdateZkSummary()
            lblZkStatus.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Also runs on every grid selection change. It first resets the labels, then shows the summary
    ''' row whose code equals the selected punch's DeviceCode. With no selection, it fills the
    ''' labels only when the summary has exactly one row, so a multi-employee view keeps the
    ''' defaults.
    ''' </summary>
    Private Sub UpdateZkSummary() Handles dgvZk.SelectionChanged
        If lblZkEmployee Is Nothing Then Exit Sub
        lblZkEmployee.Text = "الموظف: —" : lblZkHours.Text = "ساعات الفترة: 00:00:00" : lblZkIssues.Text = "حركات تحتاج مراجعة: 0"
        If zkHoursSummary Is Nothing Then Exit Sub
        Dim selectedRow = TryCast(dgvZk.CurrentRow?.DataBoundItem, DataRowView)
        For Each summaryRow As DataRow In zkHoursSummary.Rows
            If (selectedRow IsNot Nothing AndAlso CStr(summaryRow(0)) = CStr(selectedRow("DeviceCode"))) OrElse (selectedRow Is Nothing AndAlso zkHoursSummary.Rows.Count = 1) Then
                lblZkEmployee.Text = "الموظف: " & CStr(summaryRow(1)) : lblZkHours.Text = "ساعات الفترة: " & CStr(summaryRow(2)) : lblZkIssues.Text = "حركات تحتاج مراجعة: " & CStr(summaryRow(4)) : Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Requires a completed load, since it needs both zk tables. The file name uses the stored
    ''' start date rather than the picker.
    ''' </summary>
    Private Sub ExportZkReport() Handles btnZkExport.Click
        If zkBusy Then Exit Sub
        If zkDisplayedPunches Is Nothing OrElse zkHoursSummary Is Nothing Then MessageBox.Show("اعرض السجلات أولًا.") : Exit Sub
        Using d As New SaveFileDialog With {.Filter = "Excel Workbook|*.xlsx", .FileName = "حضور وانصراف " & zkReportFrom.ToString("yyyy-MM-dd") & ".xlsx"}
            If d.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Try
                ZkAttendanceReviewHelper.ExportZkWorkbook(d.FileName, zkDisplayedPunches, zkHoursSummary, zkReportFrom, zkReportTo)
                MessageBox.Show("تم تصدير السجلات وملخص ساعات الموظفين.")
            Catch ex As Exception
                MessageBox.Show(ex.Message, "تصدير البصمة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Private Sub btnZkAdd_Click(sender As Object, e As EventArgs) Handles btnZkAdd.Click
        If zkBusy Then Exit Sub
        ' A new punch is saved against SelectedEmployeeId(), so an employee must be picked first.
        If SelectedEmployeeId() <= 0 Then MessageBox.Show("اختر الموظف بالأعلى لإضافة بصمة منسية.") : Exit Sub
        EditZkPunch(Nothing)
    End Sub

    Private Sub btnZkEdit_Click(sender As Object, e As EventArgs) Handles btnZkEdit.Click
        If zkBusy Then Exit Sub
        Dim selected = TryCast(dgvZk.CurrentRow?.DataBoundItem, DataRowView)
        If selected Is Nothing Then MessageBox.Show("اختر البصمة المطلوب تعديلها.") : Exit Sub
        EditZkPunch(selected)
    End Sub

    ''' <summary>
    ''' A new punch starts from the combo's employee name, the current time and state 0, and is
    ''' saved with PunchID 0 and Revision 0. An edit passes the row's PunchID and Revision.
    ''' SelectedEmployeeId() is passed in both cases.
    ''' </summary>
    Private Sub EditZkPunch(selected As DataRowView)
        Using f As New frmZkPunchEdit()
            f.SetPunch(If(selected Is Nothing, cmbEmployee.Text, CStr(selected("EmployeeName"))), If(selected Is Nothing, Date.Now, CDate(selected("PunchTime"))), If(selected Is Nothing, 0, CInt(selected("PunchState"))))
            If f.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Try
                ZkAttendanceReviewHelper.SaveZkManualChange(cs, If(selected Is Nothing, 0, CLng(selected("PunchID"))), If(selected Is Nothing, 0, CInt(selected("Revision"))), SelectedEmployeeId(), f.PunchTime, f.PunchState, f.ChangeReason, CurrentUserId)
                ' Reloading recalculates the hours. If the filters are invalid, the reload reports
                ' that in lblZkStatus instead of throwing, so the success message still shows.
                ShowSavedZkRecords()
                MessageBox.Show("تم حفظ البصمة وتحديث الساعات. تظهر الحركة إذا كان وقتها داخل الفترة المعروضة.")
            Catch ex As Exception
                MessageBox.Show(ex.Message, "حفظ البصمة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' True only while btnZkDownload_Click is reading and saving. Download, export, add, edit and
    ''' form closing all check it.
    ''' </summary>
    Private zkBusy As Boolean

    Private Sub PreventClosingDuringZkDownload(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If zkBusy Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' Balance is Credit minus Debit, the opposite sign of the purchase debt figure, over all
    ''' ledger rows with no date filter, matched on trimmed codes. For example, credit 100 and debit
    ''' 250 display as -150.00.
    ''' </summary>
    Private Sub LoadLinkedCustomerBalance()
        Using Con As New SqlConnection(cs)
            Con.Open()
            Using Cmd As New SqlCommand("SELECT c.CustomerID, c.[Name], (SELECT ISNULL(SUM(ISNULL(l.Credit,0)-ISNULL(l.Debit,0)),0) FROM dbo.LedgerBook l WHERE LTRIM(RTRIM(l.PartyID))=LTRIM(RTRIM(c.CustomerID))) AS Balance FROM dbo.Employee e INNER JOIN dbo.Customer c ON c.ID=e.LinkedCustomerID WHERE e.EmployeeID=@EmployeeID", Con)
                Cmd.Parameters.AddWithValue("@EmployeeID", SelectedEmployeeId())
                Using Dr = Cmd.ExecuteReader()
                    If Dr.Read() Then
                        lblLinkedCustomerBalance.Text = "العميل: " & Convert.ToString(Dr("Name")) & " | رصيد حساب العميل الحالي: " & Convert.ToDecimal(Dr("Balance")).ToString("0.00") & " | تتم تسويته بالكامل عند اعتماد صرف المرتب"
                    Else
                        lblLinkedCustomerBalance.Text = "لا يوجد عميل مرتبط"
                    End If
                End Using
            End Using
        End Using
    End Sub

    Private Sub dgvAccount_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) _
        Handles dgvAccount.CellDoubleClick
        ' A row index of -1 is the header row, which has no movement to show.
        If e.RowIndex >= 0 Then ShowSelectedAccountMovement()
    End Sub

    Private Sub dgvAccount_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvAccount.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Suppressing the key stops the grid from moving to the next row before the current
            ' row's details open.
            e.Handled = True
            e.SuppressKeyPress = True
            ShowSelectedAccountMovement()
        End If
    End Sub

    Private Sub ShowSelectedAccountMovement()
        Dim row = If(dgvAccount.CurrentRow Is Nothing, Nothing,
                     TryCast(dgvAccount.CurrentRow.DataBoundItem, DataRowView))
        ' Rows without a MovementID have nothing to open. The employee name passed on is the
        ' combo's text.
        If row Is Nothing OrElse IsDBNull(row("MovementID")) Then Exit Sub
        LedgerMovementDetailsViewer.ShowEmployeeMovementDetails(Me, Convert.ToInt32(row("MovementID")), cmbEmployee.Text, row("MovementType").ToString, row("MovementDate"), row("Debit"), row("Credit"))
    End Sub

    ''' <summary>
    ''' Reads movements where the employee is on the From or To side, comparing type keys trimmed,
    ''' upper-cased and with NULL as empty. When the employee is From, the amount goes to Credit;
    ''' otherwise it goes to Debit. The running balance adds credit minus debit in date-then-ID
    ''' order. For example, 500 paid to the employee gives balance -500, then 200 from the employee
    ''' gives -300.
    ''' </summary>
    Private Sub LoadFinancialAccount()
        Dim dt As New DataTable()
        dt.Columns.Add("MovementDate", GetType(DateTime))
        dt.Columns.Add("MovementType", GetType(String))
        dt.Columns.Add("Reason", GetType(String))
        dt.Columns.Add("FromName", GetType(String))
        dt.Columns.Add("ToName", GetType(String))
        dt.Columns.Add("Debit", GetType(Decimal))
        dt.Columns.Add("Credit", GetType(Decimal))
        dt.Columns.Add("Balance", GetType(Decimal))
        dt.Columns.Add("UserName", GetType(String))
        ' Kept for ShowSelectedAccountMovement and hidden from the grid after binding.
        dt.Columns.Add("MovementID", GetType(Integer))

        Dim Sql As String =
            "SELECT MovementID, MovementDate, OperationName, Reason, FromEntityName, " &
            "ToEntityName, Amount, " &
            "CASE WHEN UPPER(LTRIM(RTRIM(ISNULL(FromTypeKey,''))))" &
            "='EMPLOYEE' THEN 1 ELSE 0 END AS EmployeeIsFrom, " &
            "ISNULL(CreatedByUserName,'') AS UserName " &
            "FROM dbo.FinanceMovement " &
            "WHERE MovementDate >= @FromDate AND MovementDate < @ToDate " &
            "AND ((UPPER(LTRIM(RTRIM(ISNULL(FromTypeKey,''))))='EMPLOYEE' " &
            "AND FromEntityID=@EmployeeID) OR " &
            "(UPPER(LTRIM(RTRIM(ISNULL(ToTypeKey,''))))='EMPLOYEE' " &
            "AND ToEntityID=@EmployeeID)) " &
            "ORDER BY MovementDate, MovementID"
        Dim debit As Decimal = 0D
        Dim credit As Decimal = 0D
        Dim balance As Decimal = 0D

        Using con As New SqlConnection(cs)
            con.Open()
            Using cmd As New SqlCommand(Sql, con)
                cmd.Parameters.Add("@FromDate", SqlDbType.DateTime).Value = dtpFrom.Value.Date
                cmd.Parameters.Add("@ToDate", SqlDbType.DateTime).Value = dtpTo.Value.Date.AddDays(1)
                cmd.Parameters.Add("@EmployeeID", SqlDbType.Int).Value = SelectedEmployeeId()
                Using dr = cmd.ExecuteReader()
                    While dr.Read()
                        Dim amount = Convert.ToDecimal(dr("Amount"))
                        Dim employeeIsFrom = Convert.ToInt32(
                            dr("EmployeeIsFrom")) = 1
                        Dim d = If(employeeIsFrom, 0D, amount)
                        Dim c = If(employeeIsFrom, amount, 0D)
                        debit += d
                        credit += c
                        balance += c - d
                        dt.Rows.Add(dr("MovementDate"),
                            dr("OperationName").ToString,
                            dr("Reason").ToString,
                            dr("FromEntityName").ToString,
                            dr("ToEntityName").ToString, d, c,
                            balance, dr("UserName").ToString,
                            Convert.ToInt32(dr("MovementID")))
                    End While
                End Using
            End Using
        End Using

        ' The Balance column already holds values accumulated in the query's date-then-ID order.
        dt.DefaultView.Sort = "MovementDate ASC"
        dgvAccount.DataSource = dt.DefaultView
        If dgvAccount.Columns.Contains("MovementID") Then _
            dgvAccount.Columns("MovementID").Visible = False
        lblAccountCount.Text = dt.Rows.Count.ToString
        lblAccountDebit.Text = debit.ToString("N2")
        lblAccountCredit.Text = credit.ToString("N2")
        ' Shows the magnitude only, with the sign carried by the caption: one caption when
        ' negative (300.00 in the example above), another when positive, and the neutral caption
        ' at zero.
        lblAccountBalance.Text = Math.Abs(balance).ToString("N2")
        lblAccountBalanceCaption.Text =
            If(balance < 0, "عليه",
               If(balance > 0, "له", "الرصيد"))
    End Sub

    ''' <summary>
    ''' UNION ALL joins the sales invoices filtered by the invoice's EmployeeID with the returns
    ''' filtered by the return's own EmployeeID. Returns get a negated amount and zero Paid and
    ''' Balance. Their customer comes through the original invoice and becomes empty if that invoice
    ''' is missing.
    ''' </summary>
    Private Sub LoadSalesAndReturns()
        Dim dt As New DataTable()
        dt.Columns.Add("MovementDate", GetType(DateTime))
        dt.Columns.Add("MovementType", GetType(String))
        dt.Columns.Add("InvoiceNo", GetType(String))
        dt.Columns.Add("CustomerName", GetType(String))
        dt.Columns.Add("Amount", GetType(Decimal))
        dt.Columns.Add("Paid", GetType(Decimal))
        dt.Columns.Add("Balance", GetType(Decimal))

        Dim sales As Decimal = 0D
        Dim returns As Decimal = 0D
        Dim salesCount As Integer = 0
        Dim returnsCount As Integer = 0

        Using con As New SqlConnection(cs)
            con.Open()
            Using cmd As New SqlCommand("SELECT InvoiceDate, N'مبيعات' AS MovementType, InvoiceNo, ISNULL(c.Name,N'') AS CustomerName, ISNULL(GrandTotal,0) AS Amount, ISNULL(TotalPaid,0) AS Paid, ISNULL(Balance,0) AS Balance FROM dbo.InvoiceInfo ii LEFT JOIN dbo.Customer c ON c.ID=ii.CustomerID WHERE ii.EmployeeID=@EmployeeID AND ii.InvoiceDate>=@FromDate AND ii.InvoiceDate<@ToDate UNION ALL SELECT sr.[Date], N'مرتجع مبيعات', ISNULL(sr.SRNo,N''), ISNULL(c.Name,N''), -ISNULL(sr.GrandTotal,0), 0, 0 FROM dbo.SalesReturn sr LEFT JOIN dbo.InvoiceInfo ii ON ii.Inv_ID=sr.SalesID LEFT JOIN dbo.Customer c ON c.ID=ii.CustomerID WHERE sr.EmployeeID=@EmployeeID AND sr.[Date]>=@FromDate AND sr.[Date]<@ToDate ", con)
                cmd.Parameters.Add("@EmployeeID", SqlDbType.Int).Value = SelectedEmployeeId()
                cmd.Parameters.Add("@FromDate", SqlDbType.DateTime).Value = dtpFrom.Value.Date
                cmd.Parameters.Add("@ToDate", SqlDbType.DateTime).Value = dtpTo.Value.Date.AddDays(1)
                Using dr = cmd.ExecuteReader
                    While dr.Read()
                        Dim amount = Convert.ToDecimal(dr("Amount"))
                        ' The sales and returns totals are split by the sign of the amount, while
                        ' the counts below are split by the MovementType text.
                        If amount >= 0 Then sales += amount Else returns += Math.Abs(amount)
                        If dr("MovementType").ToString = "مرتجع مبيعات" Then
                            returnsCount += 1
                        Else
                            salesCount += 1
                        End If
                        ' dr(0) is the first column, the invoice date or the return date. Its name
                        ' comes from the first SELECT of the union.
                        dt.Rows.Add(dr(0), dr("MovementType").ToString, dr("InvoiceNo").ToString, dr("CustomerName").ToString, amount, dr("Paid"), dr("Balance"))
                    End While
                End Using
            End Using
        End Using

        ' Orders by date, then by invoice number as text.
        dt.DefaultView.Sort = "MovementDate ASC, InvoiceNo ASC"
        dgvSales.DataSource = dt.DefaultView
        lblSalesTotal.Text = sales.ToString("N2")
        lblReturnsTotal.Text = returns.ToString("N2")
        lblSalesCount.Text = salesCount.ToString("N0")
        lblReturnsCount.Text = returnsCount.ToString("N0")
    End Sub

    Private Sub LoadAttendanceAndSalary()
        Dim dt As New DataTable()
        dt.Columns.Add("WorkDate", GetType(DateTime))
        dt.Columns.Add("CheckIn", GetType(DateTime))
        dt.Columns.Add("CheckOut", GetType(DateTime))
        dt.Columns.Add("WorkedHours", GetType(TimeSpan))
        dt.Columns.Add("Status", GetType(String))

        Dim days As Integer = 0
        Dim totalHours As Decimal = 0D
        Dim totalDuration As TimeSpan = TimeSpan.Zero
        Using con As New SqlConnection(cs)
            con.Open()
            ' WorkDate is a DATE, so both bounds are passed as SqlDbType.Date and the range is
            ' inclusive at each end, unlike the other half-open queries.
            Using cmd As New SqlCommand("SELECT WorkDate, CheckInTime, CheckOutTime FROM dbo.EmployeeAttendance WHERE EmployeeID=@EmployeeID AND WorkDate>=@FromDate AND WorkDate<=@ToDate", con)
                cmd.Parameters.Add("@EmployeeID", SqlDbType.Int).Value = SelectedEmployeeId()
                cmd.Parameters.Add("@FromDate", SqlDbType.Date).Value = dtpFrom.Value.Date
                cmd.Parameters.Add("@ToDate", SqlDbType.Date).Value = dtpTo.Value.Date
                Using dr = cmd.ExecuteReader
                    While dr.Read()
                        ' Every row counts as an attendance day, including open rows with no
                        ' check-out, which add zero hours.
                        days += 1
                        Dim hours As Decimal = 0D
                        Dim duration As Object = DBNull.Value
                        Dim durationSpan = TimeSpan.Zero
                        If Not dr.IsDBNull(2) Then
                            Dim checkOut = Convert.ToDateTime(dr.GetValue(2))
                            durationSpan = checkOut - Convert.ToDateTime(dr.GetValue(1))
                            ' A check-out earlier than check-in is clamped to zero rather than
                            ' subtracting time.
                            If durationSpan < TimeSpan.Zero Then durationSpan = TimeSpan.Zero
                            hours = CDec(durationSpan.TotalHours)
                            ' The CheckOut column receives the check-out time, or DBNull for an
                            ' open row.
                            duration = checkOut
                        End If
                        ' Decimal hours feed the salary calculation, and the TimeSpan total feeds
                        ' the display. Both sum the same clamped spans.
                        totalHours += hours
                        totalDuration = totalDuration.Add(durationSpan)
                        dt.Rows.Add(dr("WorkDate"), dr("CheckInTime"), duration, durationSpan, If(dr.IsDBNull(2), "مفتوح", "مغلق"))
                    End While
                End Using
            End Using
        End Using
        dt.DefaultView.Sort = "WorkDate ASC"
        dgvAttendance.DataSource = dt.DefaultView
        lblAttendanceDays.Text = days.ToString
        lblWorkedHours.Text = FormatWorkedDuration(totalDuration)
        CalculateSalary(days, totalHours)
    End Sub

    ''' <summary>
    ''' Hours are not wrapped at 24, and fractional seconds are dropped. For example, 1 day 3h 5m 9s
    ''' has TotalHours of about 27.09, which floors to 27 and gives "27:05:09".
    ''' </summary>
    Private Shared Function FormatWorkedDuration(duration As TimeSpan) As String
        Return CInt(Math.Floor(duration.TotalHours)).ToString("00") & ":" &
               duration.Minutes.ToString("00") & ":" &
               duration.Seconds.ToString("00")
    End Function

    Private Sub AttendanceDurationFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) _
        Handles dgvAttendance.CellFormatting
        ' Matches on DataPropertyName, so the format holds whatever the column's position or
        ' header text.
        If e.ColumnIndex >= 0 AndAlso
           dgvAttendance.Columns(e.ColumnIndex).DataPropertyName = "WorkedHours" AndAlso
           TypeOf e.Value Is TimeSpan Then
            e.Value = FormatWorkedDuration(DirectCast(e.Value, TimeSpan))
            e.FormattingApplied = True
        End If
    End Sub

    ''' <summary>
    ''' Takes the employee's highest SalaryID whose ApplyDate is NULL or not after the last tick of
    ''' the dtpTo day. With no such row, every figure stays 0. Pay is prorated by attendance days
    ''' over the inclusive period length. For example, basic 3000 over 30 days with 20 attended
    ''' gives 2000. Then 160 hours at rate 5 adds 800 and deductions of 300 subtract, giving 2500.
    ''' </summary>
    Private Sub CalculateSalary(attendanceDays As Integer, workedHours As Decimal)
        Dim basic As Decimal = 0D
        Dim variable As Decimal = 0D
        Dim overtimeRate As Decimal = 0D
        Dim deductions As Decimal = 0D

        Dim sql = "SELECT BasicSalary, VariableSalary, OvertimeRate, TaxAmount, InsuranceDeduction FROM dbo.EmployeeSalaryHistory WHERE EmployeeID=@EmployeeID AND SalaryID=(SELECT MAX(SalaryID) FROM dbo.EmployeeSalaryHistory WHERE EmployeeID=@EmployeeID AND (ApplyDate IS NULL OR ApplyDate<=@ToDate))"
        Using con As New SqlConnection(cs), cmd As New SqlCommand(sql, con)
            con.Open()
            cmd.Parameters.Add("@EmployeeID", SqlDbType.Int).Value = SelectedEmployeeId()
            cmd.Parameters.Add("@ToDate", SqlDbType.DateTime).Value = dtpTo.Value.Date.AddDays(1).AddTicks(-1)
            Using dr = cmd.ExecuteReader
                If dr.Read Then
                    basic = Convert.ToDecimal(dr("BasicSalary"))
                    variable = Convert.ToDecimal(dr("VariableSalary"))
                    overtimeRate = Convert.ToDecimal(dr("OvertimeRate"))
                    deductions = Convert.ToDecimal(dr("TaxAmount")) + Convert.ToDecimal(dr("InsuranceDeduction"))
                End If
            End Using
        End Using

        ' The floor of 1 keeps the division defined. After ValidFilters, the count is already at
        ' least 1.
        Dim periodDays = Math.Max(1, CInt((dtpTo.Value.Date - dtpFrom.Value.Date).TotalDays) + 1)
        Dim earned = (basic + variable) * attendanceDays / periodDays
        ' All worked hours are multiplied by OvertimeRate. The result is floored at zero only when
        ' displayed.
        Dim calculated = earned + (workedHours * overtimeRate) - deductions
        lblBasicSalary.Text = basic.ToString("N2")
        lblCalculatedSalary.Text = Math.Max(0D, calculated).ToString("N2")
        lblSalaryDetails.Text = "أساسي: " & basic.ToString("N2") & " | متغير: " & variable.ToString("N2") & " | إضافي/ساعة: " & overtimeRate.ToString("N2") & " | خصومات: " & deductions.ToString("N2")
    End Sub

    ''' <summary>
    ''' Creates the table only when it does not exist. An existing table is left unchanged.
    ''' </summary>
    Private Sub EnsureAttendanceSchema()
        Using con As New SqlConnection(cs)
            con.Open()
            Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.EmployeeAttendance', N'U') IS NULL BEGIN CREATE TABLE dbo.EmployeeAttendance(AttendanceID INT IDENTITY(1,1) PRIMARY KEY, EmployeeID INT NOT NULL, EmployeeCode NVARCHAR(30) NOT NULL, FullName NVARCHAR(150) NOT NULL, JobTitle NVARCHAR(100) NULL, WorkDate DATE NOT NULL, CheckInTime DATETIME NOT NULL, CheckOutTime DATETIME NULL, CheckInByUserID NVARCHAR(50) NULL, CheckOutByUserID NVARCHAR(50) NULL, DeviceName NVARCHAR(100) NULL, CreatedAt DATETIME NOT NULL DEFAULT(GETDATE()), UpdatedAt DATETIME NULL); END", con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Class

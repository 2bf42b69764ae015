' Builds a purchases-over-a-period report from a filter panel. It queries head-office purchases
' from the Stock tables and branch purchases from the RepPurchase tables, and merges both into one
' invoice grid. Selecting an invoice loads its line details, and profit figures follow the two
' profit check boxes. The filter values are read at query time, while the print header text, print
' lines and print timestamp are captured in fields and later consumed by the PrintDocument page
' handler. Reset runs on Load, Search marks the form as searched, and preview, print and export
' only work on whatever the invoice grid currently holds.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Globalization


Partial Public Class frmPurchaseSummaryReport
    Inherits Form

    ''' <summary>
    ''' Save-state codes must match the integers produced by the SQL save-state expression built in
    ''' BuildHqInvoicesTable, where an IsSuspended flag of 1 also maps to the suspended code 1 and
    ''' everything else without a state maps to 0.
    ''' </summary>
    Private Const PurchaseSaveStateSaved As Integer = 0
    Private Const PurchaseSaveStateSuspended As Integer = 1
    Private Const PurchaseSaveStateIncomplete As Integer = 2

    ''' <summary>
    ''' Holds a clone because CultureInfo.GetCultureInfo returns a read-only instance, and only a
    ''' writable copy lets the constructor set NumberDecimalDigits; all grid counts, amounts and
    ''' print dates are formatted with it.
    ''' </summary>
    Private ReadOnly _reportCulture As CultureInfo
    ''' <summary>
    ''' Raised only while Reset sets the two profit check boxes, so their CheckedChanged handler
    ''' does not fire a database reload in the middle of resetting the filters.
    ''' </summary>
    Private _isResettingFilters As Boolean
    Private ReadOnly _reportPrintDocument As New PrintDocument()
    ''' <summary>
    ''' Flat list of print lines (group headers, invoice rows, group totals, report total) rebuilt
    ''' by PrepareReportPrintData before each preview or print and walked by the PrintPage handler.
    ''' </summary>
    Private _printLines As New List(Of PurchaseSummaryPrintLine)
    ''' <summary>
    ''' Position in _printLines where the next page resumes; it carries over between PrintPage calls
    ''' and is reset to 0 in BeginPrint so each print or preview run starts from the first line.
    ''' </summary>
    Private _printLineIndex As Integer
    Private _printPageNumber As Integer
    ''' <summary>
    ''' Set once per PrepareReportPrintData call, so every page of a run shows the same print time.
    ''' </summary>
    Private _printedAt As Date
    ''' <summary>
    ''' True only after the user pressed Search; Reset clears it so toggling a profit option before
    ''' any search does not run a query.
    ''' </summary>
    Private _searched As Boolean
    ''' <summary>
    ''' Tracks which grid was entered last via their Enter events; the export button uses it to
    ''' choose between the details grid and the invoice grid.
    ''' </summary>
    Private _detailsGridLastFocused As Boolean
    ''' <summary>
    ''' Both print header strings are captured in LoadInvoices from the filters used for the loaded
    ''' rows, so changing filters afterwards without searching does not alter the printed header.
    ''' </summary>
    Private _printRangeText As String = ""
    Private _printFilterSummary As String = ""
    ''' <summary>
    ''' Branch line sale value: LineTotal / Price recovers the quantity charged, which is then
    ''' priced at SellingPrice. Example: LineTotal 100, Price 10, SellingPrice 12 gives 10 × 12 =
    ''' 120. A zero, negative or NULL price yields 0 instead of a division by zero.
    ''' </summary>
    Private Const BranchLineSaleValueExpr As String =
        "(CASE WHEN ISNULL(d.Price,0) > 0 THEN ISNULL(d.LineTotal,0) / d.Price * ISNULL(d.SellingPrice,0) ELSE 0 END)"
    ''' <summary>
    ''' Branch warehouse IDs returned when the warehouse combo is filled; passed back to the scope
    ''' helper to decide whether the current selection covers head office, branches or both.
    ''' </summary>
    Private _branchIds As New HashSet(Of Integer)

    ''' <summary>
    ''' Prepares the report culture and the print document before the layout is built. Page settings
    ''' are applied here and again before every print, and the BeginPrint and PrintPage handlers are
    ''' attached once for the form's lifetime.
    ''' </summary>
    Public Sub New()
        _reportCulture = CType(CultureInfo.GetCultureInfo("ar-EG").Clone(), CultureInfo)
        _reportCulture.NumberFormat.NumberDecimalDigits = 2

        _reportPrintDocument.DocumentName = "Purchase Summary Report"
        EnsurePrintDocumentPageSettings()
        AddHandler _reportPrintDocument.BeginPrint, AddressOf ReportPrintDocument_BeginPrint
        AddHandler _reportPrintDocument.PrintPage, AddressOf ReportPrintDocument_PrintPage
        InitializeLayout()
    End Sub

    ''' <summary>
    ''' Restores every filter to its default and clears both grids. The warehouse schema is ensured
    ''' before the warehouse combo is loaded, because loading reads those tables. Both combos that
    ''' use index 0 rely on their first item being the "all" entry.
    ''' </summary>
    Public Sub Reset()
        WarehouseHelper.EnsureWarehouseSchema(cs)
        LoadWarehouseFilter()
        LoadSupplierFilter()
        cmbPayment.SelectedIndex = 0
        ' Default range runs from midnight today to the current moment, seconds included; the
        ' queries add one second to the end value so rows at exactly that time are still included.
        dtpFrom.Value = Date.Today
        dtpTo.Value = Date.Now
        chkCreatedAt.Checked = False
        cmbSupplier.SelectedIndex = 0
        txtSerial.Clear()
        txtInvoiceNo.Clear()
        txtBatch.Clear()
        chkSaved.Checked = True
        chkSuspended.Checked = False
        chkIncomplete.Checked = False
        chkSummaryOnly.Checked = False
        cmbPaidStatus.SelectedIndex = 0
        ' The flag is cleared in Finally so an exception while setting the check boxes cannot
        ' leave profit-option reloads permanently disabled.
        _isResettingFilters = True
        Try
            chkProfitWithBonus.Checked = True
            chkProfitWithInvoiceDiscount.Checked = True
        Finally
            _isResettingFilters = False
        End Try
        ' Cleared after the check boxes are set, so a later profit toggle reloads only once a new
        ' search has run.
        _searched = False
        ReportProductFilters.ClearReportGrids(Me)
    End Sub

    ''' <summary>
    ''' Detaches the print handlers that the constructor attached before the base close processing
    ''' runs.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        RemoveHandler _reportPrintDocument.BeginPrint, AddressOf ReportPrintDocument_BeginPrint
        RemoveHandler _reportPrintDocument.PrintPage, AddressOf ReportPrintDocument_PrintPage
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' Builds the whole form in code with absolute bounds laid out for a right-to-left window, then
    ''' wires every event handler. Layout is suspended for the whole build so controls are not
    ''' re-laid out on each property change.
    ''' </summary>
    Private Sub InitializeLayout()
        SuspendLayout()

        Text = "مشتريات خلال فترة"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterScreen
        WindowState = FormWindowState.Maximized
        BackColor = Color.Gainsboro
        Font = New Font("Tahoma", 9, FontStyle.Bold)

        pnlHeader.Dock = DockStyle.Top
        pnlHeader.Height = 48
        pnlHeader.BackColor = Color.WhiteSmoke
        lblTitle.Dock = DockStyle.Fill
        lblTitle.Text = "تقرير المشتريات خلال فترة"
        lblTitle.Font = New Font("Tahoma", 16, FontStyle.Bold)
        lblTitle.TextAlign = ContentAlignment.MiddleCenter
        pnlHeader.Controls.Add(lblTitle)

        pnlFilters.Dock = DockStyle.Top
        pnlFilters.Height = 160
        pnlFilters.BackColor = Color.WhiteSmoke
        pnlFilters.BorderStyle = BorderStyle.FixedSingle
        lblWarehouse.Text = "المخزن"
        lblWarehouse.TextAlign = ContentAlignment.MiddleCenter
        lblWarehouse.SetBounds(1530, 10, 90, 24)
        cmbWarehouse.DropDownStyle = ComboBoxStyle.DropDownList
        cmbWarehouse.SetBounds(1340, 8, 180, 28)

        lblPayment.Text = "طريقة السداد"
        lblPayment.TextAlign = ContentAlignment.MiddleCenter
        lblPayment.SetBounds(1160, 10, 110, 24)
        cmbPayment.DropDownStyle = ComboBoxStyle.DropDownList
        cmbPayment.Items.AddRange(New Object() {"<< الكل >>", "كاش", "أجل"})
        cmbPayment.SetBounds(1010, 8, 140, 28)

        lblFrom.Text = "من"
        lblFrom.TextAlign = ContentAlignment.MiddleCenter
        lblFrom.SetBounds(940, 10, 50, 24)
        dtpFrom.CustomFormat = "yyyy/MM/dd HH:mm"
        dtpFrom.Format = DateTimePickerFormat.Custom
        dtpFrom.SetBounds(760, 8, 170, 28)

        lblTo.Text = "إلى"
        lblTo.TextAlign = ContentAlignment.MiddleCenter
        lblTo.SetBounds(690, 10, 50, 24)
        dtpTo.CustomFormat = "yyyy/MM/dd HH:mm"
        dtpTo.Format = DateTimePickerFormat.Custom
        dtpTo.SetBounds(510, 8, 170, 28)

        chkCreatedAt.Text = "حسب تاريخ الإنشاء"
        chkCreatedAt.AutoSize = True
        chkCreatedAt.SetBounds(340, 12, 150, 24)

        lblSupplier.Text = "المورد"
        lblSupplier.TextAlign = ContentAlignment.MiddleCenter
        lblSupplier.SetBounds(1530, 46, 90, 24)
        cmbSupplier.DropDownStyle = ComboBoxStyle.DropDownList
        cmbSupplier.AutoCompleteSource = AutoCompleteSource.ListItems
        cmbSupplier.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        cmbSupplier.SetBounds(1170, 44, 350, 28)

        lblSerial.Text = "مسلسل الفاتورة"
        lblSerial.TextAlign = ContentAlignment.MiddleCenter
        lblSerial.SetBounds(1020, 46, 120, 24)
        txtSerial.SetBounds(900, 44, 110, 28)
        txtSerial.TextAlign = HorizontalAlignment.Center

        lblInvoiceNo.Text = "رقم فاتورة المورد"
        lblInvoiceNo.TextAlign = ContentAlignment.MiddleCenter
        lblInvoiceNo.SetBounds(740, 46, 130, 24)
        txtInvoiceNo.SetBounds(610, 44, 120, 28)
        txtInvoiceNo.TextAlign = HorizontalAlignment.Center

        lblBatch.Text = "تشغيلة / باركود"
        lblBatch.TextAlign = ContentAlignment.MiddleCenter
        lblBatch.SetBounds(450, 46, 130, 24)
        txtBatch.SetBounds(320, 44, 120, 28)
        txtBatch.TextAlign = HorizontalAlignment.Center

        chkSaved.Text = "فواتير مباشرة"
        chkSaved.AutoSize = True
        chkSaved.SetBounds(1400, 88, 110, 24)

        chkSuspended.Text = "فواتير معلقة"
        chkSuspended.AutoSize = True
        chkSuspended.SetBounds(1280, 88, 110, 24)

        chkIncomplete.Text = "فواتير غير مكتملة"
        chkIncomplete.AutoSize = True
        chkIncomplete.SetBounds(1140, 88, 130, 24)

        chkSummaryOnly.Text = "مختصر"
        chkSummaryOnly.AutoSize = True
        chkSummaryOnly.SetBounds(1060, 88, 70, 24)

        chkProfitWithBonus.Text = "الربح شامل البونص"
        chkProfitWithBonus.AutoSize = True
        chkProfitWithBonus.SetBounds(1380, 124, 140, 24)

        chkProfitWithInvoiceDiscount.Text = "خصم الفاتورة يدخل في الربح"
        chkProfitWithInvoiceDiscount.AutoSize = True
        chkProfitWithInvoiceDiscount.SetBounds(1170, 124, 200, 24)

        lblPaidStatus.Text = "حالة السداد"
        lblPaidStatus.TextAlign = ContentAlignment.MiddleCenter
        lblPaidStatus.SetBounds(1040, 124, 110, 24)

        cmbPaidStatus.DropDownStyle = ComboBoxStyle.DropDownList
        cmbPaidStatus.Items.AddRange(New Object() {"<< الكل >>", "مسدد", "غير مسدد"})
        cmbPaidStatus.SetBounds(880, 122, 150, 28)

        btnSearch.Text = "بحث"
        btnSearch.BackColor = Color.Gainsboro
        btnSearch.FlatStyle = FlatStyle.Popup
        btnSearch.SetBounds(880, 84, 120, 34)

        btnPreview.Text = "معاينة"
        btnPreview.BackColor = Color.LightSkyBlue
        btnPreview.FlatStyle = FlatStyle.Popup
        btnPreview.SetBounds(740, 84, 120, 34)

        btnPrint.Text = "طباعة"
        btnPrint.BackColor = Color.MediumSeaGreen
        btnPrint.FlatStyle = FlatStyle.Popup
        btnPrint.SetBounds(600, 84, 120, 34)

        btnExport.Text = "تصدير إكسل"
        btnExport.BackColor = Color.Goldenrod
        btnExport.FlatStyle = FlatStyle.Popup
        btnExport.SetBounds(460, 84, 120, 34)

        btnClose.Text = "إغلاق"
        btnClose.BackColor = Color.WhiteSmoke
        btnClose.FlatStyle = FlatStyle.Popup
        btnClose.SetBounds(320, 84, 120, 34)

        pnlFilters.Controls.AddRange(New Control() {
            lblWarehouse, cmbWarehouse, lblPayment, cmbPayment, lblFrom, dtpFrom, lblTo, dtpTo, chkCreatedAt,
            lblSupplier, cmbSupplier, lblSerial, txtSerial, lblInvoiceNo, txtInvoiceNo, lblBatch, txtBatch,
            chkSaved, chkSuspended, chkIncomplete, chkSummaryOnly, chkProfitWithBonus, chkProfitWithInvoiceDiscount,
            lblPaidStatus, cmbPaidStatus, btnSearch, btnPreview, btnPrint, btnExport, btnClose
        })

        pnlInvoices.Dock = DockStyle.Top
        pnlInvoices.Height = 275
        pnlInvoices.Padding = New Padding(6)
        lblInvoices.Dock = DockStyle.Top
        lblInvoices.Height = 28
        lblInvoices.Text = "الفواتير"
        lblInvoices.ForeColor = Color.Navy
        lblInvoices.TextAlign = ContentAlignment.MiddleRight
        dgvInvoices.Dock = DockStyle.Fill
        ConfigureGrid(dgvInvoices)
        ConfigureInvoicesGrid()
        pnlInvoices.Controls.Add(dgvInvoices)
        pnlInvoices.Controls.Add(lblInvoices)

        pnlDetails.Dock = DockStyle.Fill
        pnlDetails.Padding = New Padding(6)
        lblDetails.Dock = DockStyle.Top
        lblDetails.Height = 28
        lblDetails.Text = "التفاصيل"
        lblDetails.ForeColor = Color.Navy
        lblDetails.TextAlign = ContentAlignment.MiddleRight
        dgvDetails.Dock = DockStyle.Fill
        ConfigureGrid(dgvDetails)
        ConfigureDetailsGrid()
        pnlDetails.Controls.Add(dgvDetails)
        pnlDetails.Controls.Add(lblDetails)

        pnlFooter.Dock = DockStyle.Bottom
        pnlFooter.Height = 42
        pnlFooter.BackColor = Color.WhiteSmoke
        lblInvoicesCount.AutoSize = False
        lblInvoicesCount.ForeColor = Color.Firebrick
        lblInvoicesCount.TextAlign = ContentAlignment.MiddleRight
        lblInvoicesCount.SetBounds(1380, 8, 240, 24)
        lblSummary.AutoSize = False
        lblSummary.ForeColor = Color.DarkSlateGray
        lblSummary.TextAlign = ContentAlignment.MiddleLeft
        lblSummary.SetBounds(12, 8, 980, 24)
        pnlFooter.Controls.Add(lblInvoicesCount)
        pnlFooter.Controls.Add(lblSummary)

        ' WinForms docks controls in reverse order of addition, so the footer and header added
        ' last take the bottom and top edges first. The filter panel and invoice panel stack under
        ' the header, and the details panel added first fills what is left.
        Controls.Add(pnlDetails)
        Controls.Add(pnlInvoices)
        Controls.Add(pnlFilters)
        Controls.Add(pnlHeader)
        Controls.Add(pnlFooter)

        AddHandler Load, AddressOf frmPurchaseSummaryReport_Load
        AddHandler btnSearch.Click, AddressOf btnSearch_Click
        AddHandler btnPreview.Click, AddressOf btnPreview_Click
        AddHandler btnPrint.Click, AddressOf btnPrint_Click
        AddHandler btnExport.Click, AddressOf btnExport_Click
        AddHandler btnClose.Click, AddressOf btnClose_Click
        AddHandler chkSummaryOnly.CheckedChanged, AddressOf chkSummaryOnly_CheckedChanged
        AddHandler dgvInvoices.SelectionChanged, AddressOf dgvInvoices_SelectionChanged
        ' Lambdas record which grid last received focus; btnExport_Click reads the flag.
        AddHandler dgvDetails.Enter, Sub(s, e) _detailsGridLastFocused = True
        AddHandler dgvInvoices.Enter, Sub(s, e) _detailsGridLastFocused = False
        AddHandler chkProfitWithBonus.CheckedChanged, AddressOf ProfitOption_CheckedChanged
        AddHandler chkProfitWithInvoiceDiscount.CheckedChanged, AddressOf ProfitOption_CheckedChanged
        ' Pressing Enter anywhere on the form runs the search.
        AcceptButton = btnSearch

        ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Shared read-only, single full-row selection setup for both grids. AutoGenerateColumns is
    ''' off, so only columns added explicitly are shown. Extra fields in the bound table, such as
    ''' RepID or IsBranchRow, stay reachable through DataBoundItem without appearing as columns.
    ''' </summary>
    Private Sub ConfigureGrid(grid As DataGridView)
        grid.AllowUserToAddRows = False
        grid.AllowUserToDeleteRows = False
        grid.AllowUserToResizeRows = False
        grid.MultiSelect = False
        grid.ReadOnly = True
        grid.RowHeadersVisible = False
        grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        grid.BackgroundColor = Color.White
        grid.BorderStyle = BorderStyle.FixedSingle
        grid.AutoGenerateColumns = False
        grid.ColumnHeadersHeight = 32
        grid.EnableHeadersVisualStyles = False
        grid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        grid.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
        grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        grid.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        grid.DefaultCellStyle.SelectionBackColor = Color.DodgerBlue
        grid.DefaultCellStyle.SelectionForeColor = Color.White
        grid.AlternatingRowsDefaultCellStyle.BackColor = Color.WhiteSmoke
    End Sub

    ''' <summary>
    ''' Column names must match the aliases returned by both the head-office and the branch invoice
    ''' queries, because binding is by DataPropertyName. ST_ID is read by name to load details.
    ''' </summary>
    Private Sub ConfigureInvoicesGrid()
        dgvInvoices.Columns.Clear()
        ' StoreID is kept hidden so GetCurrentInvoiceCellValue can still read the selected
        ' invoice's store.
        AddHiddenColumn(dgvInvoices, "StoreID")
        AddTextColumn(dgvInvoices, "ST_ID", "مسلسل", 90)
        AddTextColumn(dgvInvoices, "PurchaseDate", "تاريخ", 130)
        AddTextColumn(dgvInvoices, "StoreName", "من", 110)
        AddTextColumn(dgvInvoices, "SupplierName", "المورد", 170)
        AddTextColumn(dgvInvoices, "PurchaseType", "الدفع", 70)
        AddTextColumn(dgvInvoices, "FinanceAccountName", "دُفعت من", 130)
        AddTextColumn(dgvInvoices, "DeviceName", "الجهاز (PC)", 120)
        AddTextColumn(dgvInvoices, "ItemsCount", "عدد الأصناف", 95)
        AddTextColumn(dgvInvoices, "GrandTotal", "إجمالي الفاتورة", 120)
        AddTextColumn(dgvInvoices, "ReturnTotal", "إجمالي المرتجع", 120)
        AddTextColumn(dgvInvoices, "DiscountAmount", "خصم قيمة", 95)
        AddTextColumn(dgvInvoices, "DiscountPer", "خصم نسبة", 85)
        AddTextColumn(dgvInvoices, "Expenses", "مصاريف", 85)
        AddTextColumn(dgvInvoices, "VATPer", "ض.إضافة%", 85)
        AddTextColumn(dgvInvoices, "VATAmt", "ض.إضافة", 85)
        AddTextColumn(dgvInvoices, "NetTotal", "الصافي", 110)
        AddTextColumn(dgvInvoices, "PaidAmount", "المدفوع", 100)
        AddTextColumn(dgvInvoices, "RemainingAmount", "الباقي من الفاتورة", 115)
        AddTextColumn(dgvInvoices, "PaymentStatus", "حالة السداد", 95)
        AddTextColumn(dgvInvoices, "SaleValue", "قيمة البيع", 110)
        AddTextColumn(dgvInvoices, "Profit", "الربح", 95)
        AddTextColumn(dgvInvoices, "ProfitPer", "ن.الربح %", 85)
        AddTextColumn(dgvInvoices, "InvoiceNo", "رقم فاتورة المورد", 125)
        AddTextColumn(dgvInvoices, "EmployeeSerial", "المستخدم", 110)
        AddTextColumn(dgvInvoices, "StateText", "الحالة", 100)
    End Sub

    ''' <summary>
    ''' Detail column names match the aliases of BuildDetailsTable and the columns filled by
    ''' BuildBranchDetailsTable. CreateEmptyDetailsTable also derives its schema from these columns.
    ''' </summary>
    Private Sub ConfigureDetailsGrid()
        dgvDetails.Columns.Clear()
        AddTextColumn(dgvDetails, "RowNo", "م", 40)
        AddTextColumn(dgvDetails, "ProductCode", "كود", 90)
        AddTextColumn(dgvDetails, "ProductName", "اسم الصنف", 260)
        AddTextColumn(dgvDetails, "Qty", "الكمية", 70)
        AddTextColumn(dgvDetails, "BonusQty", "بونص", 70)
        AddTextColumn(dgvDetails, "UnitName", "الوحدة", 80)
        AddTextColumn(dgvDetails, "ExpiryDate", "ت.صلاحية", 95)
        AddTextColumn(dgvDetails, "BatchNo", "تشغيلة", 110)
        AddTextColumn(dgvDetails, "SellingPrice", "سعر البيع", 85)
        AddTextColumn(dgvDetails, "PurchasePrice", "سعر شراء", 85)
        AddTextColumn(dgvDetails, "VATPer", "ضريبة", 70)
        AddTextColumn(dgvDetails, "DiscountPer", "خصم إضافي", 85)
        AddTextColumn(dgvDetails, "CurrentBalance", "الرصيد الحالي", 90)
        AddTextColumn(dgvDetails, "CompanyName", "الشركة", 120)
        AddTextColumn(dgvDetails, "ReturnQty", "مرتجع", 80)
        AddTextColumn(dgvDetails, "ReturnCost", "تكلفة المرتجع", 95)
        AddTextColumn(dgvDetails, "TotalAmount", "إجمالي شراء", 95)
        AddTextColumn(dgvDetails, "SaleValue", "قيمة البيع", 95)
        AddTextColumn(dgvDetails, "Profit", "الربح", 85)
        AddTextColumn(dgvDetails, "ProfitPer", "ن.الربح %", 75)
    End Sub

    ''' <summary>
    ''' The column Name is set equal to the bound field so code can address cells by field name, as
    ''' in Cells("ST_ID"). Sorting is disabled so the grid keeps the row order produced by the query
    ''' or the table's default view.
    ''' </summary>
    Private Sub AddTextColumn(grid As DataGridView, propertyName As String, headerText As String, width As Integer)
        Dim c As New DataGridViewTextBoxColumn() With {
            .DataPropertyName = propertyName,
            .Name = propertyName,
            .HeaderText = headerText,
            .Width = width,
            .SortMode = DataGridViewColumnSortMode.NotSortable
        }
        grid.Columns.Add(c)
    End Sub

    Private Sub AddHiddenColumn(grid As DataGridView, propertyName As String)
        Dim c As New DataGridViewTextBoxColumn() With {
            .DataPropertyName = propertyName,
            .Name = propertyName,
            .Visible = False
        }
        grid.Columns.Add(c)
    End Sub

    Private Sub frmPurchaseSummaryReport_Load(sender As Object, e As EventArgs)
        Reset()
    End Sub

    ''' <summary>
    ''' Marks that a search has happened, which enables automatic reloads when profit options
    ''' change, and then queries.
    ''' </summary>
    Private Sub btnSearch_Click(sender As Object, e As EventArgs)
        _searched = True
        LoadInvoices()
    End Sub

    ''' <summary>
    ''' Preview always opens the preview window with the configured report printer, whatever print
    ''' mode the company settings hold; the print button is the path that honours the mode.
    ''' </summary>
    Private Sub btnPreview_Click(sender As Object, e As EventArgs)
        ShowReportPreview(GetCurrentReportPrinterName())
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs)
        ExecuteConfiguredReportPrint()
    End Sub
    Private Sub btnExport_Click(sender As Object, e As EventArgs)
        ' Details are exported only when the details grid was the last grid focused and has rows.
        ' Otherwise the invoice grid is exported if it has rows.
        If _detailsGridLastFocused AndAlso dgvDetails.RowCount > 0 Then
            ModFunc.ExportExcel(dgvDetails)
            Return
        End If
        If dgvInvoices.RowCount > 0 Then
            ModFunc.ExportExcel(dgvInvoices)
            Return
        End If
        MessageBox.Show("لا توجد بيانات لتصديرها.", "مشتريات خلال فترة", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs)
        Close()
    End Sub

    ''' <summary>
    ''' Only hides the details panel; details are still loaded on every selection change.
    ''' </summary>
    Private Sub chkSummaryOnly_CheckedChanged(sender As Object, e As EventArgs)
        pnlDetails.Visible = Not chkSummaryOnly.Checked
    End Sub

    ''' <summary>
    ''' Fires on user selection and also when the grid's DataSource is replaced, so the details grid
    ''' follows the bound invoice list.
    ''' </summary>
    Private Sub dgvInvoices_SelectionChanged(sender As Object, e As EventArgs)
        LoadSelectedInvoiceDetails()
    End Sub

    ''' <summary>
    ''' Reruns the invoice query so profit columns reflect the new option. It is skipped during
    ''' Reset, before the form's handle exists (designer-time or construction-time toggles), and
    ''' before the first search.
    ''' </summary>
    Private Sub ProfitOption_CheckedChanged(sender As Object, e As EventArgs)
        If _isResettingFilters OrElse Not IsHandleCreated Then
            Return
        End If

        If Not _searched Then
            Return
        End If

        LoadInvoices()
    End Sub

    ''' <summary>
    ''' Converts a purchase line quantity into purchase units when Stock_Product has UnitQty.
    ''' Example: Qty 24 with UnitQty 12 gives 2; UnitQty 0 or NULL leaves 24. The column probe runs
    ''' a query on every call.
    ''' </summary>
    Private Function BuildPurchaseUnitQtyExpr(cn As SqlConnection) As String
        If ColumnExists(cn, "Stock_Product", "UnitQty") Then
            Return "(CASE WHEN ISNULL(sp.UnitQty,0) > 0 THEN ISNULL(sp.Qty,0) / sp.UnitQty ELSE ISNULL(sp.Qty,0) END)"
        End If

        Return "ISNULL(sp.Qty,0)"
    End Function

    ''' <summary>
    ''' Falls back to a literal 0 when the column is absent, so expressions built from it stay valid
    ''' SQL on older schemas.
    ''' </summary>
    Private Function BuildBonusQtyExpr(cn As SqlConnection) As String
        If ColumnExists(cn, "Stock_Product", "BonusQty") Then
            Return "ISNULL(sp.BonusQty,0)"
        End If

        Return "0"
    End Function

    ''' <summary>
    ''' Charged quantity is quantity minus bonus, floored at zero. Example: 10 with bonus 2 gives 8;
    ''' 1 with bonus 3 gives 0 rather than −2.
    ''' </summary>
    Private Function BuildChargedQtyExpr(cn As SqlConnection) As String
        Dim qtyExpr As String = BuildPurchaseUnitQtyExpr(cn)
        Dim bonusExpr As String = BuildBonusQtyExpr(cn)
        Return "(CASE WHEN " & qtyExpr & " - " & bonusExpr & " < 0 THEN 0 ELSE " & qtyExpr & " - " & bonusExpr & " END)"
    End Function

    ''' <summary>
    ''' Prefers the selling price stored on the purchase line and falls back to the product's
    ''' current selling price, then to 0.
    ''' </summary>
    Private Function BuildSellingPriceExpr(cn As SqlConnection) As String
        If ColumnExists(cn, "Stock_Product", "SellingPrice") Then
            Return "ISNULL(sp.SellingPrice, ISNULL(Product.SellingPrice,0))"
        End If

        Return "ISNULL(Product.SellingPrice,0)"
    End Function

    ''' <summary>
    ''' Sale value is quantity × selling price; with the bonus option on, the full quantity
    ''' including bonus is priced. Example: 10 units, bonus 2, selling price 5 gives 50 with the
    ''' option and 40 without it.
    ''' </summary>
    Private Function BuildSaleValueExpr(cn As SqlConnection) As String
        Dim qtyExpr As String = If(chkProfitWithBonus.Checked, BuildPurchaseUnitQtyExpr(cn), BuildChargedQtyExpr(cn))
        Return "(" & qtyExpr & " * " & BuildSellingPriceExpr(cn) & ")"
    End Function

    ''' <summary>
    ''' Builds the invoice-level amount that profit formulas subtract along with item cost: VAT,
    ''' less the invoice discount when that option is checked. Example: VAT 14, discount 20 gives 14
    ''' − 20 = −6, so checking the option raises profit by the discount.
    ''' </summary>
    Private Function BuildInvoiceCostAdjustmentExpr(vatExpr As String, discountExpr As String) As String
        Dim valueExpr As String = "ISNULL(" & vatExpr & ",0)"

        If chkProfitWithInvoiceDiscount.Checked Then
            valueExpr &= " - ISNULL(" & discountExpr & ",0)"
        End If

        Return "(" & valueExpr & ")"
    End Function

    ''' <summary>
    ''' Profit as a percentage of sale value, rounded to two places. Example: profit 25 on sale
    ''' value 200 gives 12.5. A zero sale value returns 0 instead of dividing by zero.
    ''' </summary>
    Private Function CalcProfitPer(profit As Decimal, saleValue As Decimal) As Decimal
        If saleValue = 0D Then
            Return 0D
        End If
        Return Math.Round(profit * 100D / saleValue, 2)
    End Function

    ''' <summary>
    ''' Fills the warehouse combo, adds the branch scope entries, and records the branch IDs for
    ''' later scope resolution. It then selects value 0; failures are reported in a message box and
    ''' leave the combo as it stands.
    ''' </summary>
    Private Sub LoadWarehouseFilter()
        Try
            WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbWarehouse, cs, "")
            _branchIds = BranchScopeHelper.AddBranchScopeToWarehouseCombo(cmbWarehouse, cs)
            cmbWarehouse.SelectedValue = 0
        Catch ex As Exception
            MessageBox.Show(ex.Message, "مشتريات خلال فترة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the supplier list in memory with an "all" row of ID 0 first; value 0 later means no
    ''' supplier filter.
    ''' </summary>
    Private Sub LoadSupplierFilter()
        Dim supplierTable As New DataTable()
        supplierTable.Columns.Add("ID", GetType(Integer))
        supplierTable.Columns.Add("Name", GetType(String))
        supplierTable.Rows.Add(0, "<< الكل >>")

        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand("SELECT ID, RTRIM(ISNULL(Name,'')) AS Name FROM dbo.Supplier ORDER BY Name", cn)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    While dr.Read()
                        supplierTable.Rows.Add(SafeInt(dr("ID")), SafeString(dr("Name")))
                    End While
                End Using
            End Using
        End Using

        ' The DataSource is detached before Items.Clear, because a bound combo's items cannot be
        ' cleared. DisplayMember and ValueMember are set before rebinding so the new table is
        ' shown by name and valued by ID.
        cmbSupplier.DataSource = Nothing
        cmbSupplier.Items.Clear()
        cmbSupplier.DisplayMember = "Name"
        cmbSupplier.ValueMember = "ID"
        cmbSupplier.DataSource = supplierTable
        cmbSupplier.SelectedValue = 0
    End Sub

    ''' <summary>
    ''' Runs the full search: it validates the date range, builds the merged invoice table on one
    ''' connection and binds it. It then captures the print header texts, loads details for the
    ''' first invoice, and updates the count and summary labels. Any database error is shown and
    ''' leaves the previous grid contents bound.
    ''' </summary>
    Private Sub LoadInvoices()
        ' A reversed range is rejected before any query, with focus moved to the end date.
        If dtpTo.Value < dtpFrom.Value Then
            MessageBox.Show("تاريخ إلى يجب أن يكون أكبر من أو يساوي تاريخ من.", "مشتريات خلال فترة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            dtpTo.Focus()
            Return
        End If

        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                Dim invoicesTable As DataTable = BuildInvoicesTable(cn)

                dgvInvoices.DataSource = invoicesTable
                ' The printed header describes the filters used for the rows just loaded.
                _printRangeText = BuildDateRangeText(dtpFrom.Value, dtpTo.Value)
                _printFilterSummary = BuildPrintFilterSummary()

                ' The first row is selected explicitly and its details loaded; with no rows, the
                ' details grid gets an empty table with the right columns so its headers stay
                ' visible.
                If dgvInvoices.Rows.Count > 0 Then
                    dgvInvoices.Rows(0).Selected = True
                    LoadSelectedInvoiceDetails()
                Else
                    dgvDetails.DataSource = CreateEmptyDetailsTable()
                End If

                lblInvoicesCount.Text = "عدد الفواتير : " & dgvInvoices.Rows.Count.ToString(_reportCulture)
                lblSummary.Text = BuildSummaryText(invoicesTable)
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "مشتريات خلال فترة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Head-office rows are queried first when the scope includes head office; otherwise an empty
    ''' table is used. Branch rows are then filled into the same table, which works because both
    ''' queries return matching column aliases. When the table starts empty, the branch query
    ''' defines its schema.
    ''' </summary>
    Private Function BuildInvoicesTable(cn As SqlConnection) As DataTable
        Dim scope As BranchScopeHelper.BranchScope = BranchScopeHelper.GetBranchScopeFromWarehouseCombo(cmbWarehouse, _branchIds)

        Dim table As DataTable = If(scope.IncludesHq, BuildHqInvoicesTable(cn, scope), New DataTable())

        If scope.IncludesBranches Then
            FillBranchInvoices(cn, table, scope)
            ' The grid binds through the table's DefaultView, so this sort orders the merged rows.
            ' PurchaseDate is a "yyyy-mm-dd hh:mi" string, so descending string order is newest
            ' first. Head-office-only results keep the SQL ORDER BY.
            table.DefaultView.Sort = "PurchaseDate DESC"
        End If

        Return table
    End Function

    ''' <summary>
    ''' Appends branch purchase invoices to the shared table using the same filters where branch
    ''' data supports them.
    ''' </summary>
    Private Sub FillBranchInvoices(cn As SqlConnection, table As DataTable, scope As BranchScopeHelper.BranchScope)
        ' Branch invoices are always shown as saved, so when only suspended or incomplete states
        ' are requested without saved, no branch row can qualify.
        If (chkSuspended.Checked OrElse chkIncomplete.Checked) AndAlso Not chkSaved.Checked Then
            Return
        End If

        ' Branch rows carry no paid or remaining amounts, so any specific paid-status filter
        ' excludes all of them.
        If cmbPaidStatus.SelectedIndex > 0 Then
            Return
        End If

        ' Branch profit is sale value minus line cost minus the VAT/discount adjustment of the
        ' header; it is reused for both Profit and ProfitPer.
        Dim costAdjustExpr As String =
            "(ISNULL(bp.SaleValue,0) - ISNULL(bp.ItemsCost,0) - " & BuildInvoiceCostAdjustmentExpr("h.VatAmount", "h.DiscountAmount") & ")"

        Using cmd As New SqlCommand()
            cmd.Connection = cn
            ' Aliases mirror the head-office query so both fill the same DataTable columns.
            ' GrandTotal and NetTotal exclude PreviousDue, while returns, finance account and
            ' device are constant here. RepID, BranchWarehouseID and IsBranchRow are extra fields
            ' used only to load branch details.
            Dim sqlText As String = "
SELECT h.SourceDocumentID AS ST_ID, CAST(0 AS INT) AS StoreID,
       CONVERT(NVARCHAR(16), h.PurchaseDate, 120) AS PurchaseDate,
       N'فرع: ' + ISNULL(h.SourceWarehouseName, N'') AS StoreName,
       ISNULL(h.SupplierName, N'') AS SupplierName, ISNULL(h.PurchaseType, N'') AS PurchaseType,
       N'' AS FinanceAccountName, N'' AS DeviceName, h.ItemsCount,
       CAST(h.GrandTotal - h.PreviousDue AS DECIMAL(18,2)) AS GrandTotal, CAST(0 AS DECIMAL(18,2)) AS ReturnTotal,
       CAST(h.DiscountAmount AS DECIMAL(18,2)) AS DiscountAmount, CAST(h.DiscountPer AS DECIMAL(18,2)) AS DiscountPer,
       CAST(h.FreightCharges + h.OtherCharges AS DECIMAL(18,2)) AS Expenses,
       CAST(h.VatPer AS DECIMAL(18,2)) AS VATPer, CAST(h.VatAmount AS DECIMAL(18,2)) AS VATAmt,
       CAST(h.GrandTotal - h.PreviousDue AS DECIMAL(18,2)) AS NetTotal,
       N'' AS PaymentStatus, CAST(NULL AS DECIMAL(18,2)) AS PaidAmount, CAST(NULL AS DECIMAL(18,2)) AS RemainingAmount,
       CAST(ISNULL(bp.SaleValue,0) AS DECIMAL(18,2)) AS SaleValue,
       CAST(" & costAdjustExpr & " AS DECIMAL(18,2)) AS Profit,
       CAST(CASE WHEN ISNULL(bp.SaleValue,0) <> 0 THEN " & costAdjustExpr & " * 100.0 / bp.SaleValue ELSE 0 END AS DECIMAL(18,2)) AS ProfitPer,
       ISNULL(h.InvoiceNo, N'') AS InvoiceNo, ISNULL(h.EmployeeSerial, N'') AS EmployeeSerial,
       N'مباشرة' AS StateText, N'' AS ReturnStatusText,
       h.RepPurchaseID AS RepID, ISNULL(h.SourceWarehouseID, 0) AS BranchWarehouseID, CAST(1 AS BIT) AS IsBranchRow
FROM dbo.RepPurchaseHeader h
OUTER APPLY (
    SELECT SUM(" & BranchLineSaleValueExpr & ") AS SaleValue, SUM(ISNULL(d.LineTotal,0)) AS ItemsCost
    FROM dbo.RepPurchaseDetail d WHERE d.RepPurchaseID = h.RepPurchaseID
) bp
WHERE h.IsDeleted = 0 AND h.PurchaseDate >= @FromDate AND h.PurchaseDate < @ToDate" &
BranchScopeHelper.BranchScopeCondition(scope, "h.SourceWarehouseID", cmd)

            ' The end bound is exclusive and shifted by one second, so a purchase stamped exactly
            ' at the picked end time is included. Example: end 10:30:00 becomes "< 10:30:01".
            cmd.Parameters.AddWithValue("@FromDate", dtpFrom.Value)
            cmd.Parameters.AddWithValue("@ToDate", dtpTo.Value.AddSeconds(1))

            ' Payment index 1 matches one type exactly after trimming; index 2 accepts two
            ' spellings of the other type, the same pair NormalizePaymentType merges for printing.
            If cmbPayment.SelectedIndex = 1 Then
                sqlText &= " AND LTRIM(RTRIM(ISNULL(h.PurchaseType,N'')))=N'كاش'"
            ElseIf cmbPayment.SelectedIndex = 2 Then
                sqlText &= " AND LTRIM(RTRIM(ISNULL(h.PurchaseType,N''))) IN (N'أجل', N'اجل')"
            End If

            ' Supplier ID 0 is the "all" row, so the filter is added only for a real supplier;
            ' branch headers are matched on SupplierDbID.
            If cmbSupplier.SelectedValue IsNot Nothing AndAlso SafeInt(cmbSupplier.SelectedValue) > 0 Then
                sqlText &= " AND h.SupplierDbID = @SupplierID"
                cmd.Parameters.AddWithValue("@SupplierID", SafeInt(cmbSupplier.SelectedValue))
            End If

            ' Text filters are substring matches: the user text is wrapped in % and passed as a
            ' parameter, not concatenated into the SQL.
            If txtSerial.Text.Trim() <> "" Then
                sqlText &= " AND CONVERT(NVARCHAR(50), h.SourceDocumentID) LIKE @SerialFilter"
                cmd.Parameters.AddWithValue("@SerialFilter", "%" & txtSerial.Text.Trim() & "%")
            End If

            If txtInvoiceNo.Text.Trim() <> "" Then
                sqlText &= " AND h.InvoiceNo LIKE @InvoiceNoFilter"
                cmd.Parameters.AddWithValue("@InvoiceNoFilter", "%" & txtInvoiceNo.Text.Trim() & "%")
            End If

            ' The batch/barcode filter keeps an invoice if any of its lines has a matching
            ' barcode.
            If txtBatch.Text.Trim() <> "" Then
                sqlText &= " AND EXISTS (SELECT 1 FROM dbo.RepPurchaseDetail d WHERE d.RepPurchaseID = h.RepPurchaseID AND d.Barcode LIKE @BatchFilter)"
                cmd.Parameters.AddWithValue("@BatchFilter", "%" & txtBatch.Text.Trim() & "%")
            End If

            cmd.CommandText = sqlText
            Using da As New SqlDataAdapter(cmd)
                da.Fill(table)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Builds the detail rows for one branch purchase in the same column layout as the head-office
    ''' details. The display unit of each line is inferred from its numbers, and the invoice
    ''' VAT/discount adjustment is spread over lines in proportion to their totals.
    ''' </summary>
    Private Function BuildBranchDetailsTable(cn As SqlConnection, repId As Integer, branchWarehouseId As Integer) As DataTable
        Dim table As DataTable = CreateEmptyDetailsTable()
        Dim lines As New DataTable()
        Dim invoiceTotal As Decimal

        Using cmd As New SqlCommand("
SELECT d.[LineNo], ISNULL(d.ProductID, 0) AS ProductID, ISNULL(d.ProductCode, N'') AS ProductCode, ISNULL(d.ProductName, N'') AS ProductName,
       ISNULL(d.Barcode, N'') AS Barcode, d.Qty, d.Price, d.SellingPrice, d.LineTotal,
       ISNULL((SELECT SUM(b.Qty) FROM dbo.BranchProductBalance b WHERE b.BranchWarehouseID = @Branch AND b.ProductID = d.ProductID), 0) AS BranchBalance,
       CAST(" & BranchLineSaleValueExpr & " AS DECIMAL(18,4)) AS SaleValue,
       CAST(" & BuildInvoiceCostAdjustmentExpr("h.VatAmount", "h.DiscountAmount") & " AS DECIMAL(18,4)) AS InvoiceCostAdjustment
FROM dbo.RepPurchaseDetail d
INNER JOIN dbo.RepPurchaseHeader h ON h.RepPurchaseID = d.RepPurchaseID
WHERE d.RepPurchaseID = @ID
ORDER BY d.[LineNo]", cn)
            cmd.Parameters.AddWithValue("@ID", repId)
            cmd.Parameters.AddWithValue("@Branch", branchWarehouseId)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(lines)
            End Using
        End Using

        ' Sum of all line totals, used as the denominator when prorating the invoice adjustment to
        ' each line.
        invoiceTotal = lines.AsEnumerable().Sum(Function(r) SafeDecimal(r("LineTotal")))

        For Each r As DataRow In lines.Rows
            ' Unit information is loaded per line through the helper, so a long invoice makes one
            ' lookup per line.
            Dim unitInfo As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(SafeInt(r("ProductID")))
            Dim qty As Decimal = SafeDecimal(r("Qty"))
            Dim priceValue As Decimal = SafeDecimal(r("Price"))
            Dim lineTotal As Decimal = SafeDecimal(r("LineTotal"))
            ' Tries unit levels 1 to 3 and keeps the first one where quantity ÷ that level's
            ' factor × price matches the line total within 0.05; level 3 is the default when none
            ' match or when any value is zero. Example: Qty 24, factor 12, price 50, line total
            ' 100 gives 24/12×50 = 100, so level 1 is chosen.
            Dim detectedLevel As Integer = 3
            If qty > 0D AndAlso priceValue > 0D AndAlso lineTotal > 0D Then
                For chargeLevel As Integer = 1 To 3
                    ' Factors below 1 are raised to 1, which avoids dividing by zero when a level
                    ' has no factor.
                    Dim candidateFactor As Decimal = Math.Max(1D, ProductUnitHelper.GetFactorToSmall(unitInfo, chargeLevel))
                    If Math.Abs(((qty / candidateFactor) * priceValue) - lineTotal) <= 0.05D Then
                        detectedLevel = chargeLevel
                        Exit For
                    End If
                Next
            End If
            ' The quantity shown is converted to the detected level's unit, and the same level
            ' supplies the unit name, so quantity and unit agree. Example: Qty 24 at level 1 with
            ' factor 12 shows 2.
            Dim displayFactor As Decimal = Math.Max(1D, ProductUnitHelper.GetFactorToSmall(unitInfo, detectedLevel))
            Dim newRow As DataRow = table.NewRow()
            newRow("RowNo") = r("LineNo")
            newRow("ProductCode") = r("ProductCode")
            newRow("ProductName") = r("ProductName")
            newRow("Qty") = Math.Round(qty / displayFactor, 2)
            ' Bonus, VAT, discount, returns, expiry and company are not carried by branch lines,
            ' so they are filled with zeros or blanks to match the head-office detail columns.
            newRow("BonusQty") = 0
            newRow("UnitName") = ProductUnitHelper.GetUnitNameByLevel(unitInfo, detectedLevel)
            newRow("ExpiryDate") = ""
            newRow("BatchNo") = r("Barcode")
            newRow("SellingPrice") = Math.Round(SafeDecimal(r("SellingPrice")), 2)
            newRow("PurchasePrice") = Math.Round(priceValue, 2)
            newRow("VATPer") = 0
            newRow("DiscountPer") = 0
            ' Branch balance is always expressed in level-1 units, regardless of the unit detected
            ' for the line.
            newRow("CurrentBalance") = Math.Round(SafeDecimal(r("BranchBalance")) / Math.Max(1D, ProductUnitHelper.GetFactorToSmall(unitInfo, 1)), 2)
            newRow("CompanyName") = ""
            newRow("ReturnQty") = 0
            newRow("ReturnCost") = 0
            newRow("TotalAmount") = Math.Round(lineTotal, 2)
            Dim saleVal As Decimal = SafeDecimal(r("SaleValue"))
            Dim costVal As Decimal = lineTotal
            If invoiceTotal <> 0D Then
                costVal += lineTotal / invoiceTotal * SafeDecimal(r("InvoiceCostAdjustment"))
            End If
            newRow("SaleValue") = Math.Round(saleVal, 2)
            newRow("Profit") = Math.Round(saleVal - costVal, 2)
            newRow("ProfitPer") = CalcProfitPer(saleVal - costVal, saleVal)
            table.Rows.Add(newRow)
        Next

        Return table
    End Function

    ''' <summary>
    ''' Builds and runs the head-office invoice query. Optional Stock columns are probed first, and
    ''' each missing column is replaced by a constant so the SQL still runs. Filters are collected
    ''' as AND-ed conditions, and only user-entered values go in through parameters.
    ''' </summary>
    Private Function BuildHqInvoicesTable(cn As SqlConnection, scope As BranchScopeHelper.BranchScope) As DataTable
        Dim table As New DataTable()

        Dim hasCreatedAt As Boolean = ColumnExists(cn, "Stock", "CreatedAt")
        Dim hasStoreId As Boolean = ColumnExists(cn, "Stock", "StoreID")
        Dim hasStoreName As Boolean = ColumnExists(cn, "Stock", "StoreName")
        Dim hasItemsCount As Boolean = ColumnExists(cn, "Stock", "ItemsCount")
        Dim hasIsDeleted As Boolean = ColumnExists(cn, "Stock", "IsDeleted")
        Dim hasPurchaseSaveState As Boolean = ColumnExists(cn, "Stock", "PurchaseSaveState")
        Dim hasIsSuspended As Boolean = ColumnExists(cn, "Stock", "IsSuspended")
        Dim hasEmployeeSerial As Boolean = ColumnExists(cn, "Stock", "EmployeeSerial")
        Dim hasReturnStatus As Boolean = ColumnExists(cn, "Stock", "PurchaseReturnStatus")

        ' The created-at date is used only when the check box is on and the column exists; the
        ' same expression drives the range filter, the displayed date and the ordering.
        Dim dateExpr As String = If(chkCreatedAt.Checked AndAlso hasCreatedAt, "ISNULL(Stock.CreatedAt, Stock.[Date])", "Stock.[Date]")
        Dim itemsCountExpr As String = If(hasItemsCount, "ISNULL(Stock.ItemsCount,0)", "0")
        Dim storeIdExpr As String = If(hasStoreId, "ISNULL(Stock.StoreID,0)", "0")
        Dim storeNameExpr As String = If(hasStoreName, "RTRIM(ISNULL(Stock.StoreName,''))", "N''")
        Dim employeeSerialExpr As String = If(hasEmployeeSerial, "RTRIM(ISNULL(Stock.EmployeeSerial,''))", "N''")
        Dim financeNameExpr As String = If(ColumnExists(cn, "Stock", "FinanceAccountName"), "RTRIM(ISNULL(Stock.FinanceAccountName,''))", "N''")
        Dim deviceNameExpr As String = If(ColumnExists(cn, "Stock", "DeviceName"), "RTRIM(ISNULL(Stock.DeviceName,''))", "N''")

        ' Save state comes from PurchaseSaveState when present, falling back per row to
        ' IsSuspended when it is NULL. Without either column, every invoice counts as saved (0).
        Dim saveStateExpr As String
        If hasPurchaseSaveState Then
            saveStateExpr = "CASE WHEN Stock.PurchaseSaveState IS NULL THEN CASE WHEN ISNULL(Stock.IsSuspended,0)=1 THEN 1 ELSE 0 END ELSE Stock.PurchaseSaveState END"
        ElseIf hasIsSuspended Then
            saveStateExpr = "CASE WHEN ISNULL(Stock.IsSuspended,0)=1 THEN 1 ELSE 0 END"
        Else
            saveStateExpr = "0"
        End If

        ' State caption is derived from the same save-state expression, so the caption and the
        ' state filter cannot disagree; unknown codes fall to the saved caption.
        Dim stateTextExpr As String = "CASE " & saveStateExpr & "
    WHEN " & PurchaseSaveStateSuspended.ToString() & " THEN N'معلقة'
    WHEN " & PurchaseSaveStateIncomplete.ToString() & " THEN N'غير مكتملة'
    ELSE N'مباشرة'
 END"

        ' Return status codes 2 and 1 map to two return captions and any other value, including
        ' NULL, to the no-return caption; without the column every row gets the no-return caption.
        Dim returnStatusExpr As String
        If hasReturnStatus Then
            returnStatusExpr = "CASE ISNULL(Stock.PurchaseReturnStatus,0)
    WHEN " & (2).ToString() & " THEN N'مرتجع كلي'
    WHEN " & (1).ToString() & " THEN N'مرتجع جزئي'
    ELSE N'بدون مرتجع'
 END"
        Else
            returnStatusExpr = "N'بدون مرتجع'"
        End If

        ' The date bounds are always present, so the WHERE clause joined below is never empty.
        Dim whereParts As New List(Of String) From {
            dateExpr & " >= @FromDate",
            dateExpr & " < @ToDate"
        }

        If hasIsDeleted Then
            whereParts.Add("ISNULL(Stock.IsDeleted,0)=0")
        End If

        ' A warehouse ID is taken only when the scope is head office only; for scopes that include
        ' branches, head-office rows are not narrowed to a store.
        Dim selectedWarehouseId As Integer? =
            If(scope.Kind <> BranchScopeHelper.BranchScopeKind.HqOnly, Nothing, WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse))

        ' This condition is repeated where the @StoreID parameter is added; the two must stay
        ' identical or the SQL references an undeclared parameter.
        If hasStoreId AndAlso selectedWarehouseId.HasValue AndAlso selectedWarehouseId.Value > 0 Then
            whereParts.Add("ISNULL(Stock.StoreID,0)=@StoreID")
        End If

        If cmbPayment.SelectedIndex = 1 Then
            whereParts.Add("LTRIM(RTRIM(ISNULL(Stock.PurchaseType,N'')))=N'كاش'")
        ElseIf cmbPayment.SelectedIndex = 2 Then
            whereParts.Add("(LTRIM(RTRIM(ISNULL(Stock.PurchaseType,N'')))=N'أجل' OR LTRIM(RTRIM(ISNULL(Stock.PurchaseType,N'')))=N'اجل')")
        End If

        If cmbSupplier.SelectedValue IsNot Nothing AndAlso SafeInt(cmbSupplier.SelectedValue) > 0 Then
            whereParts.Add("ISNULL(Stock.SupplierID,0)=@SupplierID")
        End If

        If txtSerial.Text.Trim() <> "" Then
            whereParts.Add("CONVERT(NVARCHAR(50), Stock.ST_ID) LIKE @SerialFilter")
        End If

        If txtInvoiceNo.Text.Trim() <> "" Then
            whereParts.Add("RTRIM(ISNULL(Stock.InvoiceNo,'')) LIKE @InvoiceNoFilter")
        End If

        If txtBatch.Text.Trim() <> "" Then
            whereParts.Add("EXISTS (SELECT 1 FROM dbo.Stock_Product sp WHERE sp.StockID=Stock.ST_ID AND RTRIM(ISNULL(sp.Barcode,'')) LIKE @BatchFilter)")
        End If

        ' With no state box checked, all three states are included, matching the "all" caption
        ' printed by GetSelectedStateCaption.
        Dim selectedStates As New List(Of Integer)
        If chkSaved.Checked Then selectedStates.Add(PurchaseSaveStateSaved)
        If chkSuspended.Checked Then selectedStates.Add(PurchaseSaveStateSuspended)
        If chkIncomplete.Checked Then selectedStates.Add(PurchaseSaveStateIncomplete)
        If selectedStates.Count = 0 Then
            selectedStates.Add(PurchaseSaveStateSaved)
            selectedStates.Add(PurchaseSaveStateSuspended)
            selectedStates.Add(PurchaseSaveStateIncomplete)
        End If
        ' The IN list is built from the integer constants, so no user text reaches this part of
        ' the SQL.
        whereParts.Add(saveStateExpr & " IN (" & String.Join(",", selectedStates.Select(Function(x) x.ToString()).ToArray()) & ")")

        ' Called before the query because the payment-apply SQL inserted below reads the
        ' allocation schema.
        SupplierPaymentAllocationHelper.EnsureSupplierPaymentAllocationSchema(cs)

        ' A remaining amount up to 0.005 counts as paid, so rounding leftovers do not mark an
        ' invoice unpaid. Example: 0.004 remaining is paid and 0.01 is unpaid.
        If cmbPaidStatus.SelectedIndex = 1 Then
            whereParts.Add("ppay.Remaining <= 0.005")
        ElseIf cmbPaidStatus.SelectedIndex = 2 Then
            whereParts.Add("ppay.Remaining > 0.005")
        End If

        Dim saleValueExpr As String = BuildSaleValueExpr(cn)
        ' Head-office profit subtracts item cost plus the VAT/discount adjustment taken from
        ' Stock.VATAmt and Stock.Discount.
        Dim costAdjustedExpr As String = "(ISNULL(prof.SaleValue,0) - ISNULL(prof.ItemsCost,0) - " & BuildInvoiceCostAdjustmentExpr("Stock.VATAmt", "Stock.Discount") & ")"

        ' NetTotal removes PreviousDue and the summed purchase returns from the grand total.
        ' RemainingAmount is clamped at 0 for overpaid invoices, and ProfitPer is 0 when sale
        ' value is 0. Rows are ordered newest first, ties broken by serial descending.
        Dim sqlText As String = "SELECT Stock.ST_ID,
        CAST(" & storeIdExpr & " AS INT) AS StoreID,
        CONVERT(NVARCHAR(16), CAST(" & dateExpr & " AS DATETIME), 120) AS PurchaseDate,
        " & storeNameExpr & " AS StoreName,
        RTRIM(ISNULL(Supplier.Name,'')) AS SupplierName,
        RTRIM(ISNULL(Stock.PurchaseType,'')) AS PurchaseType,
        " & financeNameExpr & " AS FinanceAccountName,
        " & deviceNameExpr & " AS DeviceName,
        " & itemsCountExpr & " AS ItemsCount,
        CAST(ISNULL(Stock.GrandTotal,0) - ISNULL(Stock.PreviousDue,0) AS DECIMAL(18,2)) AS GrandTotal,
        CAST(ISNULL(ret.ReturnTotal,0) AS DECIMAL(18,2)) AS ReturnTotal,
        CAST(ISNULL(Stock.Discount,0) AS DECIMAL(18,2)) AS DiscountAmount,
        CAST(ISNULL(Stock.DiscountPer,0) AS DECIMAL(18,2)) AS DiscountPer,
        CAST(ISNULL(Stock.FreightCharges,0) + ISNULL(Stock.OtherCharges,0) AS DECIMAL(18,2)) AS Expenses,
        CAST(ISNULL(Stock.VATPer,0) AS DECIMAL(18,2)) AS VATPer,
        CAST(ISNULL(Stock.VATAmt,0) AS DECIMAL(18,2)) AS VATAmt,
        CAST((ISNULL(Stock.GrandTotal,0) - ISNULL(Stock.PreviousDue,0)) - ISNULL(ret.ReturnTotal,0) AS DECIMAL(18,2)) AS NetTotal,
        " & SupplierPaymentAllocationHelper.PurchasePaymentStatusSql("ppay") & " AS PaymentStatus,
        ppay.Paid AS PaidAmount,
        CAST(CASE WHEN ppay.Remaining < 0 THEN 0 ELSE ppay.Remaining END AS DECIMAL(18,2)) AS RemainingAmount,
        CAST(ISNULL(prof.SaleValue,0) AS DECIMAL(18,2)) AS SaleValue,
        CAST(" & costAdjustedExpr & " AS DECIMAL(18,2)) AS Profit,
        CAST(CASE WHEN ISNULL(prof.SaleValue,0) <> 0 THEN " & costAdjustedExpr & " * 100.0 / prof.SaleValue ELSE 0 END AS DECIMAL(18,2)) AS ProfitPer,
        RTRIM(ISNULL(Stock.InvoiceNo,'')) AS InvoiceNo,
        " & employeeSerialExpr & " AS EmployeeSerial,
        " & stateTextExpr & " AS StateText,
        " & returnStatusExpr & " AS ReturnStatusText
FROM dbo.Stock
LEFT JOIN dbo.Supplier ON Supplier.ID = Stock.SupplierID
OUTER APPLY (
    SELECT SUM(ISNULL(pr.GrandTotal,0)) AS ReturnTotal
    FROM dbo.PurchaseReturn pr
    WHERE pr.PurchaseID = Stock.ST_ID
) ret
" & SupplierPaymentAllocationHelper.PurchasePaymentApplySql("Stock", "ppay") & "
OUTER APPLY (
    SELECT SUM(" & saleValueExpr & ") AS SaleValue,
           SUM(ISNULL(sp.TotalAmount,0)) AS ItemsCost
    FROM dbo.Stock_Product sp
    INNER JOIN dbo.Product ON Product.PID = sp.ProductID
    WHERE sp.StockID = Stock.ST_ID
) prof
WHERE " & String.Join(" AND ", whereParts) & "
ORDER BY " & dateExpr & " DESC, Stock.ST_ID DESC"

        Using cmd As New SqlCommand(sqlText, cn)
            ' Parameters are added under the same conditions that added their placeholders to
            ' whereParts; adding a filter requires changing both places.
            cmd.Parameters.AddWithValue("@FromDate", dtpFrom.Value)
            cmd.Parameters.AddWithValue("@ToDate", dtpTo.Value.AddSeconds(1))

            If hasStoreId AndAlso selectedWarehouseId.HasValue AndAlso selectedWarehouseId.Value > 0 Then
                cmd.Parameters.AddWithValue("@StoreID", selectedWarehouseId.Value)
            End If

            If cmbSupplier.SelectedValue IsNot Nothing AndAlso SafeInt(cmbSupplier.SelectedValue) > 0 Then
                cmd.Parameters.AddWithValue("@SupplierID", SafeInt(cmbSupplier.SelectedValue))
            End If

            If txtSerial.Text.Trim() <> "" Then
                cmd.Parameters.AddWithValue("@SerialFilter", "%" & txtSerial.Text.Trim() & "%")
            End If

            If txtInvoiceNo.Text.Trim() <> "" Then
                cmd.Parameters.AddWithValue("@InvoiceNoFilter", "%" & txtInvoiceNo.Text.Trim() & "%")
            End If

            If txtBatch.Text.Trim() <> "" Then
                cmd.Parameters.AddWithValue("@BatchFilter", "%" & txtBatch.Text.Trim() & "%")
            End If

            Using da As New SqlDataAdapter(cmd)
                da.Fill(table)
            End Using
        End Using

        Return table
    End Function

    ''' <summary>
    ''' Loads details for the selected invoice, choosing the branch or head-office builder from the
    ''' row itself. With no binding, no selection or a non-positive serial, it binds an empty
    ''' details table instead.
    ''' </summary>
    Private Sub LoadSelectedInvoiceDetails()
        If dgvInvoices.DataSource Is Nothing OrElse dgvInvoices.SelectedRows.Count = 0 Then
            dgvDetails.DataSource = CreateEmptyDetailsTable()
            Return
        End If

        ' For branch rows ST_ID holds the source document ID; it is only checked for being
        ' positive here, while the details themselves are fetched by RepID.
        Dim purchaseId As Integer = SafeInt(dgvInvoices.SelectedRows(0).Cells("ST_ID").Value)
        If purchaseId <= 0 Then
            dgvDetails.DataSource = CreateEmptyDetailsTable()
            Return
        End If

        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                Dim selectedRow As DataGridViewRow = dgvInvoices.SelectedRows(0)
                ' Branch rows are read through DataBoundItem because RepID and BranchWarehouseID
                ' have no grid columns.
                If BranchScopeHelper.IsBranchRow(selectedRow) Then
                    Dim branchView As DataRowView = TryCast(selectedRow.DataBoundItem, DataRowView)
                    dgvDetails.DataSource = BuildBranchDetailsTable(cn, SafeInt(branchView("RepID")), SafeInt(branchView("BranchWarehouseID")))
                Else
                    dgvDetails.DataSource = BuildDetailsTable(cn, purchaseId)
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "مشتريات خلال فترة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the line details of one head-office purchase. Optional columns and tables are probed
    ''' first, and every missing one is replaced by a constant or skipped join. Quantity shown is
    ''' the charged quantity with bonus in its own column, and each line's profit carries its share
    ''' of the invoice VAT/discount adjustment.
    ''' </summary>
    Private Function BuildDetailsTable(cn As SqlConnection, purchaseId As Integer) As DataTable
        Dim table As New DataTable()
        Dim hasStockSellingPrice As Boolean = ColumnExists(cn, "Stock_Product", "SellingPrice")
        Dim hasBonusQty As Boolean = ColumnExists(cn, "Stock_Product", "BonusQty")
        Dim hasDiscountPer As Boolean = ColumnExists(cn, "Stock_Product", "DiscountPer")
        Dim hasVatPer As Boolean = ColumnExists(cn, "Stock_Product", "VATPer")
        Dim hasExpiryDate As Boolean = ColumnExists(cn, "Stock_Product", "ExpiryDate")
        Dim hasUnitName As Boolean = ColumnExists(cn, "Stock_Product", "UnitName")
        Dim hasUnitQty As Boolean = ColumnExists(cn, "Stock_Product", "UnitQty")
        Dim hasStoreID As Boolean = ColumnExists(cn, "Stock", "StoreID")
        Dim hasStockMovement As Boolean = TableExists(cn, "StockMovement")
        Dim hasCompaniesVendors As Boolean = TableExists(cn, "Companies_Vendor")
        Dim hasProducerCompanyID As Boolean = ColumnExists(cn, "Product", "ProducerCompanyID")
        Dim vendorIdColumn As String = ""
        Dim vendorNameColumn As String = ""

        If hasCompaniesVendors Then
            ResolveCompanyVendorColumns(cn, vendorIdColumn, vendorNameColumn)
        End If

        ' Each optional per-line value falls back to the product's own value and then to 0 or
        ' blank, so older schemas still produce every detail column.
        Dim sellingPriceExpr As String = If(hasStockSellingPrice, "ISNULL(sp.SellingPrice, Product.SellingPrice)", "ISNULL(Product.SellingPrice,0)")
        Dim bonusQtyExpr As String = If(hasBonusQty, "ISNULL(sp.BonusQty,0)", "0")
        Dim discountPerExpr As String = If(hasDiscountPer, "ISNULL(sp.DiscountPer, Product.Discount)", "ISNULL(Product.Discount,0)")
        Dim vatPerExpr As String = If(hasVatPer, "ISNULL(sp.VATPer, Product.VAT)", "ISNULL(Product.VAT,0)")
        Dim expiryExpr As String = If(hasExpiryDate, "CONVERT(NVARCHAR(10), sp.ExpiryDate, 111)", "N''")
        Dim unitNameExpr As String = If(hasUnitName, "RTRIM(ISNULL(sp.UnitName,N''))", "N''")
        Dim chargedQtyExpr As String = BuildChargedQtyExpr(cn)
        Dim lineSaleValueExpr As String = BuildSaleValueExpr(cn)
        ' Line cost is its TotalAmount plus a share of the adjustment proportional to TotalAmount
        ' over the invoice's summed item cost. Example: 200 of 800 with adjustment 40 gives 200 +
        ' 10 = 210; a zero item cost adds nothing.
        Dim proratedInvoiceCostAdjustmentExpr As String = "(ISNULL(sp.TotalAmount,0) + CASE WHEN ISNULL(tot.ItemsCost,0) <> 0 THEN ISNULL(sp.TotalAmount,0) / tot.ItemsCost * " & BuildInvoiceCostAdjustmentExpr("st.VATAmt", "st.Discount") & " ELSE 0 END)"
        Dim lineProfitExpr As String = "(" & lineSaleValueExpr & " - " & proratedInvoiceCostAdjustmentExpr & ")"
        Dim currentBalanceExpr As String = "CAST(0 AS DECIMAL(18,2))"
        If hasStockMovement Then
            ' Current balance sums signed stock movements of the product, then divides by the
            ' helper's large-unit factor so it is shown in large units; without StockMovement it
            ' is 0.
            currentBalanceExpr = "ISNULL((SELECT SUM(ISNULL(sm.SignedQty,0)) FROM dbo.StockMovement sm WHERE sm.ProductID = sp.ProductID),0) / " & ProductUnitHelper.BuildLargeUnitFactorSql(cn, "Product")
        End If
        Dim vendorJoinSql As String = ""
        Dim vendorNameSelect As String = "N''"
        ' The producer company join is added only when the vendor table, the product's
        ' ProducerCompanyID column and both resolved vendor columns all exist; otherwise the
        ' company name is blank.
        If hasCompaniesVendors Then
            If hasProducerCompanyID AndAlso vendorIdColumn <> "" AndAlso vendorNameColumn <> "" Then
                vendorJoinSql = " LEFT JOIN dbo.Companies_Vendor cv ON cv." & vendorIdColumn & " = Product.ProducerCompanyID "
                vendorNameSelect = "RTRIM(ISNULL(cv." & vendorNameColumn & ",N''))"
            End If
        End If

        ' Returns are summed per purchase line by product, narrowed further by barcode and by
        ' expiry date when those columns exist. Expiry dates are compared as yyyymmdd text with
        ' NULL turned into '', so two missing dates match.
        Dim returnJoinSql As String = ""
        If TableExists(cn, "PurchaseReturn_Join") Then
            Dim hasPurchaseReturnJoinBarcode As Boolean = ColumnExists(cn, "PurchaseReturn_Join", "Barcode")
            Dim hasPurchaseReturnJoinExpiryDate As Boolean = ColumnExists(cn, "PurchaseReturn_Join", "ExpiryDate")
            Dim returnBarcodeJoin As String = If(hasPurchaseReturnJoinBarcode, "AND RTRIM(ISNULL(prj.Barcode,'')) = RTRIM(ISNULL(sp.Barcode,'')) ", "")
            Dim returnExpiryJoin As String =
                If(hasPurchaseReturnJoinExpiryDate AndAlso hasExpiryDate,
                   "AND ISNULL(CONVERT(NVARCHAR(10), prj.ExpiryDate, 112),'') = ISNULL(CONVERT(NVARCHAR(10), sp.ExpiryDate, 112),'') ",
                   "")
            returnJoinSql = " OUTER APPLY ( SELECT SUM(ISNULL(prj.ReturnQty,0)) AS ReturnQty, SUM(ISNULL(prj.TotalAmount,0)) AS ReturnCost " &
                            " FROM dbo.PurchaseReturn pr " &
                            " INNER JOIN dbo.PurchaseReturn_Join prj ON prj.PurchaseReturnID = pr.PR_ID " &
                            " WHERE pr.PurchaseID = st.ST_ID AND prj.ProductID = sp.ProductID " & returnBarcodeJoin & returnExpiryJoin & " ) ret "
        Else
            ' Without a returns link table, the same ret alias yields zeros so the SELECT list
            ' does not change.
            returnJoinSql = " OUTER APPLY (SELECT CAST(0 AS DECIMAL(18,2)) AS ReturnQty, CAST(0 AS DECIMAL(18,2)) AS ReturnCost) ret "
        End If

        ' RowNo numbers lines in SP_ID order. The sale value and profit expressions are inlined
        ' several times, so they must stay free of side effects and parameters.
        Dim sqlText As String = "SELECT ROW_NUMBER() OVER (ORDER BY sp.SP_ID) AS RowNo,
        RTRIM(ISNULL(Product.ProductCode,N'')) AS ProductCode,
        RTRIM(ISNULL(Product.ProductName,N'')) AS ProductName,
        CAST(" & chargedQtyExpr & " AS DECIMAL(18,2)) AS Qty,
        CAST(" & bonusQtyExpr & " AS DECIMAL(18,2)) AS BonusQty,
        " & unitNameExpr & " AS UnitName,
        " & expiryExpr & " AS ExpiryDate,
        RTRIM(ISNULL(sp.Barcode,N'')) AS BatchNo,
        CAST(" & sellingPriceExpr & " AS DECIMAL(18,2)) AS SellingPrice,
        CAST(ISNULL(sp.Price,0) AS DECIMAL(18,2)) AS PurchasePrice,
        CAST(" & vatPerExpr & " AS DECIMAL(18,2)) AS VATPer,
        CAST(" & discountPerExpr & " AS DECIMAL(18,2)) AS DiscountPer,
        CAST(" & currentBalanceExpr & " AS DECIMAL(18,2)) AS CurrentBalance,
        " & vendorNameSelect & " AS CompanyName,
        CAST(ISNULL(ret.ReturnQty,0) AS DECIMAL(18,2)) AS ReturnQty,
        CAST(ISNULL(ret.ReturnCost,0) AS DECIMAL(18,2)) AS ReturnCost,
        CAST(ISNULL(sp.TotalAmount,0) AS DECIMAL(18,2)) AS TotalAmount,
        CAST(" & lineSaleValueExpr & " AS DECIMAL(18,2)) AS SaleValue,
        CAST(" & lineProfitExpr & " AS DECIMAL(18,2)) AS Profit,
        CAST(CASE WHEN " & lineSaleValueExpr & " <> 0 THEN " & lineProfitExpr & " * 100.0 / " & lineSaleValueExpr & " ELSE 0 END AS DECIMAL(18,2)) AS ProfitPer
FROM dbo.Stock st
INNER JOIN dbo.Stock_Product sp ON sp.StockID = st.ST_ID
INNER JOIN dbo.Product ON Product.PID = sp.ProductID
OUTER APPLY (SELECT SUM(ISNULL(x.TotalAmount,0)) AS ItemsCost FROM dbo.Stock_Product x WHERE x.StockID = st.ST_ID) tot
" & vendorJoinSql & "
" & returnJoinSql & "
WHERE st.ST_ID = @PurchaseID
ORDER BY sp.SP_ID"

        Using cmd As New SqlCommand(sqlText, cn)
            cmd.Parameters.AddWithValue("@PurchaseID", purchaseId)
            If hasStoreID Then
                cmd.Parameters.AddWithValue("@WarehouseID", SafeInt(GetCurrentInvoiceCellValue("StoreID")))
            End If

            Using da As New SqlDataAdapter(cmd)
                da.Fill(table)
            End Using
        End Using

        Return table
    End Function

    ''' <summary>
    ''' Builds a row-less table whose column names come from the details grid's DataPropertyName
    ''' values, so binding it keeps all columns and headers visible; every column is untyped string.
    ''' </summary>
    Private Function CreateEmptyDetailsTable() As DataTable
        Dim table As New DataTable()
        For Each column As DataGridViewColumn In dgvDetails.Columns
            table.Columns.Add(column.DataPropertyName)
        Next
        Return table
    End Function

    ''' <summary>
    ''' Returns Nothing when nothing is selected or the column is missing, so callers converting
    ''' with SafeInt get 0.
    ''' </summary>
    Private Function GetCurrentInvoiceCellValue(columnName As String) As Object
        If dgvInvoices.SelectedRows.Count = 0 OrElse Not dgvInvoices.Columns.Contains(columnName) Then
            Return Nothing
        End If

        Return dgvInvoices.SelectedRows(0).Cells(columnName).Value
    End Function

    ''' <summary>
    ''' Sums the loaded rows for the footer. The profit percentage is total profit over total sale
    ''' value, not the average of invoice percentages. Example: 10 on 100 and 50 on 400 gives 60/500
    ''' = 12%, not 11.25%. An empty table gives a no-data message.
    ''' </summary>
    Private Function BuildSummaryText(table As DataTable) As String
        If table Is Nothing OrElse table.Rows.Count = 0 Then
            Return "لا توجد بيانات."
        End If

        Dim grandTotal As Decimal = table.AsEnumerable().Sum(Function(r) SafeDecimal(r("GrandTotal")))
        Dim returnTotal As Decimal = table.AsEnumerable().Sum(Function(r) SafeDecimal(r("ReturnTotal")))
        Dim netTotal As Decimal = table.AsEnumerable().Sum(Function(r) SafeDecimal(r("NetTotal")))
        Dim saleTotal As Decimal = table.AsEnumerable().Sum(Function(r) SafeDecimal(r("SaleValue")))
        Dim profitTotal As Decimal = table.AsEnumerable().Sum(Function(r) SafeDecimal(r("Profit")))

        Return "إجمالي الفواتير: " & FormatAmount(grandTotal) &
               " | إجمالي المرتجع: " & FormatAmount(returnTotal) &
               " | الصافي: " & FormatAmount(netTotal) &
               " | إجمالي الربح: " & FormatAmount(profitTotal) &
               " | نسبة الربح: " & FormatAmount(CalcProfitPer(profitTotal, saleTotal)) & "%"
    End Function

    ''' <summary>
    ''' Preview needs print data first; it swaps in a PreviewPrintController for the dialog's
    ''' lifetime and restores the previous controller in Finally, even if the dialog throws.
    ''' </summary>
    Private Sub ShowReportPreview(Optional printerName As String = "")
        If Not PrepareReportPrintData() Then
            Return
        End If

        ApplyConfiguredReportPrinter(printerName)

        Dim originalController As PrintController = _reportPrintDocument.PrintController
        _reportPrintDocument.PrintController = New PreviewPrintController()

        Try
            Using previewForm As Form = CreateReportPreviewForm()
                previewForm.ShowDialog(Me)
            End Using
        Finally
            _reportPrintDocument.PrintController = originalController
        End Try
    End Sub

    ''' <summary>
    ''' Builds the preview window around a PrintPreviewControl bound to the shared print document.
    ''' The page count is learned by printing once more through the preview controller captured
    ''' here, and the navigation buttons and page label share totalPages through closures.
    ''' </summary>
    Private Function CreateReportPreviewForm() As Form
        Dim previewForm As New Form()
        Dim topPanel As New Panel()
        Dim closeButton As Button
        Dim zoomInButton As Button
        Dim zoomOutButton As Button
        Dim previousButton As Button
        Dim nextButton As Button
        Dim pageLabel As Label = New Label()
        Dim titleLabel As Label = New Label()
        Dim previewControl As New PrintPreviewControl()
        Dim totalPages As Integer = 1
        ' Captured while ShowReportPreview has the preview controller installed; it is Nothing if
        ' the document had any other controller.
        Dim previewController As PreviewPrintController = TryCast(_reportPrintDocument.PrintController, PreviewPrintController)
        ' Declared before assignment so the page-count lambda can invoke the button-state lambda
        ' and both can be referenced from event handlers.
        Dim setPreviewActionsPlaceHolder As Action
        Dim syncPreviewToWidthPlaceHolder As Action

        previewForm.Text = "معاينة تقرير المشتريات خلال فترة"
        previewForm.StartPosition = FormStartPosition.CenterParent
        previewForm.WindowState = FormWindowState.Maximized
        previewForm.RightToLeft = RightToLeft.No
        previewForm.RightToLeftLayout = False
        previewForm.BackColor = Color.Gainsboro
        previewForm.Font = New Font("Tahoma", 9, FontStyle.Bold)

        topPanel.Dock = DockStyle.Top
        topPanel.Height = 48
        topPanel.Padding = New Padding(10, 8, 10, 8)
        topPanel.BackColor = Color.WhiteSmoke

        closeButton = New Button()
        closeButton.Text = "إغلاق"
        closeButton.Width = 88
        closeButton.Dock = DockStyle.Left
        closeButton.BackColor = Color.White
        closeButton.FlatStyle = FlatStyle.Popup

        zoomInButton = New Button()
        zoomInButton.Text = "+"
        zoomInButton.Width = 46
        zoomInButton.Dock = DockStyle.Right
        zoomInButton.BackColor = Color.White
        zoomInButton.FlatStyle = FlatStyle.Popup

        zoomOutButton = New Button()
        zoomOutButton.Text = "-"
        zoomOutButton.Width = 46
        zoomOutButton.Dock = DockStyle.Right
        zoomOutButton.BackColor = Color.White
        zoomOutButton.FlatStyle = FlatStyle.Popup

        nextButton = New Button()
        nextButton.Text = ">"
        nextButton.Width = 46
        nextButton.Dock = DockStyle.Right
        nextButton.BackColor = Color.White
        nextButton.FlatStyle = FlatStyle.Popup

        previousButton = New Button()
        previousButton.Text = "<"
        previousButton.Width = 46
        previousButton.Dock = DockStyle.Right
        previousButton.BackColor = Color.White
        previousButton.FlatStyle = FlatStyle.Popup

        pageLabel.Width = 120
        pageLabel.Dock = DockStyle.Right
        pageLabel.TextAlign = ContentAlignment.MiddleCenter
        pageLabel.ForeColor = Color.DarkSlateGray

        titleLabel.Dock = DockStyle.Fill
        titleLabel.TextAlign = ContentAlignment.MiddleCenter
        titleLabel.ForeColor = Color.DarkSlateGray
        titleLabel.Text = "معاينة صفحة واحدة بعرض مناسب"

        previewControl.Dock = DockStyle.Fill
        previewControl.Document = _reportPrintDocument
        previewControl.UseAntiAlias = False
        previewControl.Rows = 1
        previewControl.Columns = 1
        previewControl.AutoZoom = True
        previewControl.StartPage = 0

        ' Shows "page n / total" and enables previous/next only when a neighbouring page exists;
        ' totalPages is clamped to at least 1.
        setPreviewActionsPlaceHolder = Sub()
            If totalPages < 1 Then
                totalPages = 1
            End If

            pageLabel.Text = "صفحة " & (previewControl.StartPage + 1).ToString() & " / " & totalPages.ToString()
            previousButton.Enabled = previewControl.StartPage > 0
            nextButton.Enabled = previewControl.StartPage < totalPages - 1
        End Sub

        syncPreviewToWidthPlaceHolder = Sub()
            previewControl.AutoZoom = True
            previewControl.InvalidatePreview()

            If previewController IsNot Nothing Then
                Try
                    ' The preview control renders through its own controller, so after the form is
                    ' shown the document is printed once through the captured controller to count
                    ' the pages. Any failure or empty result leaves it at 1.
                    _reportPrintDocument.Print()
                    ' BeginPrint resets the line index and page number, so this extra print
                    ' paginates from the first line and its page count equals what the preview
                    ' shows.
                    Dim previewPageInfo As PreviewPageInfo() = previewController.GetPreviewPageInfo()
                    If previewPageInfo IsNot Nothing AndAlso previewPageInfo.Length > 0 Then
                        totalPages = previewPageInfo.Length
                        For Each pageInfo As PreviewPageInfo In previewPageInfo
                            ' The page images are only needed for counting, so each one is
                            ' disposed to release its memory.
                            pageInfo.Image.Dispose()
                        Next
                    Else
                        totalPages = 1
                    End If
                Catch
                    totalPages = 1
                End Try
            Else
                totalPages = 1
            End If

            setPreviewActionsPlaceHolder.Invoke()
        End Sub

        ' Counting runs on Shown, after the window is visible, rather than while the form is being
        ' built.
        AddHandler previewForm.Shown, Sub(s, e)
                                          syncPreviewToWidthPlaceHolder.Invoke()
                                      End Sub

        AddHandler zoomInButton.Click, Sub(s, e)
                                          ' Manual zoom turns AutoZoom off and moves in steps of
                                          ' 0.1, kept between 0.3 and 2.0.
                                          previewControl.AutoZoom = False
                                          previewControl.Zoom = Math.Min(previewControl.Zoom + 0.1, 2.0)
                                      End Sub

        AddHandler zoomOutButton.Click, Sub(s, e)
                                           previewControl.AutoZoom = False
                                           previewControl.Zoom = Math.Max(previewControl.Zoom - 0.1, 0.3)
                                       End Sub

        AddHandler previousButton.Click, Sub(s, e)
                                             If previewControl.StartPage > 0 Then
                                                 previewControl.StartPage -= 1
                                                 setPreviewActionsPlaceHolder.Invoke()
                                             End If
                                         End Sub

        AddHandler nextButton.Click, Sub(s, e)
                                             If previewControl.StartPage < totalPages - 1 Then
                                                 previewControl.StartPage += 1
                                                 setPreviewActionsPlaceHolder.Invoke()
                                             End If
                                         End Sub

        AddHandler closeButton.Click, Sub(s, e)
                                          previewForm.Close()
                                      End Sub

        ' Controls added later are docked first: the close button takes the left edge, the
        ' right-docked zoom, navigation and page controls stack from the right edge inward, and
        ' the title, added first, fills the remaining middle.
        topPanel.Controls.Add(titleLabel)
        topPanel.Controls.Add(pageLabel)
        topPanel.Controls.Add(previousButton)
        topPanel.Controls.Add(nextButton)
        topPanel.Controls.Add(zoomInButton)
        topPanel.Controls.Add(zoomOutButton)
        topPanel.Controls.Add(closeButton)
        previewForm.Controls.Add(previewControl)
        previewForm.Controls.Add(topPanel)

        Return previewForm
    End Function

    ''' <summary>
    ''' Prints straight to the printer after preparing the data. StandardPrintController is used,
    ''' which does not show the print-progress dialog. An invalid printer becomes an exception shown
    ''' in a message box, as do all print errors.
    ''' </summary>
    Private Sub PrintReportDirect(Optional printerName As String = "")
        If Not PrepareReportPrintData() Then
            Return
        End If

        Try
            ApplyConfiguredReportPrinter(printerName)
            _reportPrintDocument.PrintController = New StandardPrintController()
            If Not _reportPrintDocument.PrinterSettings.IsValid Then
                Throw New InvalidOperationException("لا توجد طابعة افتراضية متاحة حالياً.")
            End If

            _reportPrintDocument.Print()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "مشتريات خلال فترة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Print mode from company settings: 0 only informs the user that report printing is disabled,
    ''' 2 prints directly, and any other normalized value opens the preview.
    ''' </summary>
    Private Sub ExecuteConfiguredReportPrint()
        Dim settings As CompanySettingsSnapshot = GetCurrentCompanySettingsSnapshot()
        Dim printMode As Integer = CompanySettingsHelper.NormalizeSalesPrintMode(settings.ReportPrintMode)
        Dim printerName As String = If(settings.ReportPrinterName, "").Trim()

        Select Case printMode
            Case 0
                MessageBox.Show("إعداد طباعة التقارير في شاشة الشركة مضبوط على عدم الطباعة.", "مشتريات خلال فترة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case 2
                PrintReportDirect(printerName)
            Case Else
                ShowReportPreview(printerName)
        End Select
    End Sub

    ''' <summary>
    ''' Any failure while reading company settings yields a default snapshot, so printing falls back
    ''' to the default printer and mode.
    ''' </summary>
    Private Function GetCurrentCompanySettingsSnapshot() As CompanySettingsSnapshot
        Try
            Return CompanySettingsHelper.GetCompanySettings(cs, 0)
        Catch
            Return New CompanySettingsSnapshot()
        End Try
    End Function

    Private Function GetCurrentReportPrinterName() As String
        Dim settings As CompanySettingsSnapshot = GetCurrentCompanySettingsSnapshot()
        Return If(settings.ReportPrinterName, "").Trim()
    End Function

    ''' <summary>
    ''' A blank name keeps the document's current printer. Page settings are applied again
    ''' afterwards so a printer change still prints landscape A4 with the fixed margins.
    ''' </summary>
    Private Sub ApplyConfiguredReportPrinter(printerName As String)
        Dim selectedPrinterName As String = If(printerName, "").Trim()

        If selectedPrinterName <> "" Then
            _reportPrintDocument.PrinterSettings.PrinterName = selectedPrinterName
        End If

        EnsurePrintDocumentPageSettings()
    End Sub

    ''' <summary>
    ''' Forces landscape A4 (827 × 1169 hundredths of an inch) with margins of 0.20 inch left/right
    ''' and 0.25 inch top/bottom. The printer's own defaults are set too, and any exception there is
    ''' ignored because the document's page settings above were already applied.
    ''' </summary>
    Private Sub EnsurePrintDocumentPageSettings()
        Dim reportMargins = New Margins(20, 20, 25, 25)
        Dim reportPaper = New PaperSize("A4", 827, 1169)

        _reportPrintDocument.OriginAtMargins = False
        _reportPrintDocument.DefaultPageSettings.Landscape = True
        _reportPrintDocument.DefaultPageSettings.Margins = reportMargins
        _reportPrintDocument.DefaultPageSettings.PaperSize = reportPaper

        Try
            _reportPrintDocument.PrinterSettings.DefaultPageSettings.Landscape = True
            _reportPrintDocument.PrinterSettings.DefaultPageSettings.Margins = reportMargins
            _reportPrintDocument.PrinterSettings.DefaultPageSettings.PaperSize = reportPaper
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds print lines from the table currently bound to the invoice grid, so printing reflects
    ''' the last search and not edited filters. It returns False with a message when there is
    ''' nothing to print, and stamps the print time for the header.
    ''' </summary>
    Private Function PrepareReportPrintData() As Boolean
        Dim sourceTable As DataTable = TryCast(dgvInvoices.DataSource, DataTable)
        If sourceTable Is Nothing OrElse sourceTable.Rows.Count = 0 Then
            MessageBox.Show("لا توجد بيانات للطباعة.", "مشتريات خلال فترة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        _printLines = BuildPrintLines(sourceTable)
        If _printLines.Count = 0 Then
            MessageBox.Show("لا توجد بيانات للطباعة.", "مشتريات خلال فترة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        _printedAt = Date.Now
        Return True
    End Function

    ''' <summary>
    ''' Turns invoice rows into grouped print lines. Rows are ordered by supplier, normalized
    ''' payment type, date text and serial; each supplier/payment pair gets a header line, its
    ''' invoice lines and a total line. A report total follows only when at least one row exists.
    ''' </summary>
    Private Function BuildPrintLines(sourceTable As DataTable) As List(Of PurchaseSummaryPrintLine)
        Dim lines As New List(Of PurchaseSummaryPrintLine)()
        Dim orderedRows = sourceTable.AsEnumerable().
                          OrderBy(Function(r) SafeString(r("SupplierName"))).
                          ThenBy(Function(r) NormalizePaymentType(SafeString(r("PurchaseType")))).
                          ThenBy(Function(r) SafeString(r("PurchaseDate"))).
                          ThenBy(Function(r) SafeInt(r("ST_ID")))

        Dim currentSupplier As String = ""
        Dim currentPaymentType As String = ""
        Dim supInvoiceTotal As Decimal = 0D
        Dim supReturnTotal As Decimal = 0D
        Dim supDiscountAmount As Decimal = 0D
        Dim supExpenses As Decimal = 0D
        Dim supNetTotal As Decimal = 0D
        Dim supItemsCount As Integer = 0
        Dim supSaleValue As Decimal = 0D
        Dim supProfit As Decimal = 0D
        Dim totalSaleValue As Decimal = 0D
        Dim totalProfit As Decimal = 0D
        Dim totalInvoiceTotal As Decimal = 0D
        Dim totalReturnTotal As Decimal = 0D
        Dim totalDiscountAmount As Decimal = 0D
        Dim totalExpenses As Decimal = 0D
        Dim totalNetTotal As Decimal = 0D
        Dim totalItemsCount As Integer = 0
        Dim supPaid As Decimal = 0D
        Dim supRemaining As Decimal = 0D
        Dim reportPaidTotal As Decimal = 0D
        Dim reportRemainingTotal As Decimal = 0D

        For Each r As DataRow In orderedRows
            Dim supplierName As String = SafeString(r("SupplierName"))
            ' Blank supplier and payment values get fixed captions, so group names are never empty
            ' and an empty currentSupplier can only mean no row has been processed yet.
            If supplierName = "" Then
                supplierName = "بدون مورد"
            End If

            Dim paymentType As String = NormalizePaymentType(SafeString(r("PurchaseType")))
            If paymentType = "" Then
                paymentType = "غير محدد"
            End If

            ' A change of supplier or payment type, compared case-insensitively, closes the
            ' previous group with its totals and zeroes the group accumulators before the new
            ' group's header is written.
            If currentSupplier <> "" AndAlso (Not String.Equals(currentSupplier, supplierName, StringComparison.OrdinalIgnoreCase) OrElse Not String.Equals(currentPaymentType, paymentType, StringComparison.OrdinalIgnoreCase)) Then
                lines.Add(CreateGroupTotalLine(currentSupplier, currentPaymentType, supItemsCount, supInvoiceTotal, supReturnTotal, supDiscountAmount, supExpenses, supNetTotal, supSaleValue, supProfit, supPaid, supRemaining))
                supPaid = 0D
                supRemaining = 0D
                supSaleValue = 0D
                supProfit = 0D
                supInvoiceTotal = 0D
                supReturnTotal = 0D
                supDiscountAmount = 0D
                supExpenses = 0D
                supNetTotal = 0D
                supItemsCount = 0
            End If

            If currentSupplier = "" OrElse Not String.Equals(currentSupplier, supplierName, StringComparison.OrdinalIgnoreCase) OrElse Not String.Equals(currentPaymentType, paymentType, StringComparison.OrdinalIgnoreCase) Then
                currentSupplier = supplierName
                currentPaymentType = paymentType
                lines.Add(New PurchaseSummaryPrintLine() With {
                    .LineType = PurchaseSummaryPrintLineType.GroupHeader,
                    .SupplierName = currentSupplier,
                    .PaymentType = currentPaymentType
                })
            End If

            Dim invoiceTotal As Decimal = SafeDecimal(r("GrandTotal"))
            Dim returnTotal As Decimal = SafeDecimal(r("ReturnTotal"))
            Dim discountAmount As Decimal = SafeDecimal(r("DiscountAmount"))
            Dim expenses As Decimal = SafeDecimal(r("Expenses"))
            Dim netTotal As Decimal = SafeDecimal(r("NetTotal"))
            Dim itemsCount As Integer = SafeInt(r("ItemsCount"))
            Dim saleValue As Decimal = SafeDecimal(r("SaleValue"))
            Dim profit As Decimal = SafeDecimal(r("Profit"))
            ' Paid and remaining amounts are NULL for branch rows, so SafeDecimal turns them into
            ' 0 in both the row and the totals.
            Dim rowPaidAmount As Decimal = If(r.Table.Columns.Contains("PaidAmount"), SafeDecimal(r("PaidAmount")), 0D)
            Dim rowRemainingAmount As Decimal = If(r.Table.Columns.Contains("RemainingAmount"), SafeDecimal(r("RemainingAmount")), 0D)
            supPaid += rowPaidAmount
            supRemaining += rowRemainingAmount
            reportPaidTotal += rowPaidAmount
            reportRemainingTotal += rowRemainingAmount

            lines.Add(New PurchaseSummaryPrintLine() With {
                .LineType = PurchaseSummaryPrintLineType.InvoiceRow,
                .SupplierName = currentSupplier,
                .PaymentType = currentPaymentType,
                .PurchaseDate = SafeString(r("PurchaseDate")),
                .SerialNo = SafeInt(r("ST_ID")).ToString(_reportCulture),
                .ItemsCount = itemsCount,
                .InvoiceTotal = invoiceTotal,
                .ReturnTotal = returnTotal,
                .DiscountAmount = discountAmount,
                .DiscountPer = SafeDecimal(r("DiscountPer")),
                .Expenses = expenses,
                .NetTotal = netTotal,
                .EmployeeName = SafeString(r("EmployeeSerial")),
                .SaleValue = saleValue,
                .Profit = profit,
                .PaidAmount = rowPaidAmount,
                .RemainingAmount = rowRemainingAmount,
                .PaymentStatus = If(r.Table.Columns.Contains("PaymentStatus"), SafeString(r("PaymentStatus")), "")
            })

            supSaleValue += saleValue
            supProfit += profit
            totalSaleValue += saleValue
            totalProfit += profit
            supInvoiceTotal += invoiceTotal
            supReturnTotal += returnTotal
            supDiscountAmount += discountAmount
            supExpenses += expenses
            supNetTotal += netTotal
            supItemsCount += itemsCount

            totalInvoiceTotal += invoiceTotal
            totalReturnTotal += returnTotal
            totalDiscountAmount += discountAmount
            totalExpenses += expenses
            totalNetTotal += netTotal
            totalItemsCount += itemsCount
        Next

        ' The last group is only closed here, after the loop; with no rows neither a group total
        ' nor a report total is added.
        If currentSupplier <> "" Then
            lines.Add(CreateGroupTotalLine(currentSupplier, currentPaymentType, supItemsCount, supInvoiceTotal, supReturnTotal, supDiscountAmount, supExpenses, supNetTotal, supSaleValue, supProfit, supPaid, supRemaining))
            lines.Add(New PurchaseSummaryPrintLine() With {
                .LineType = PurchaseSummaryPrintLineType.ReportTotal,
                .PaidAmount = reportPaidTotal,
                .RemainingAmount = reportRemainingTotal,
                .Caption = "إجمالي التقرير",
                .SaleValue = totalSaleValue,
                .Profit = totalProfit,
                .ItemsCount = totalItemsCount,
                .InvoiceTotal = totalInvoiceTotal,
                .ReturnTotal = totalReturnTotal,
                .DiscountAmount = totalDiscountAmount,
                .Expenses = totalExpenses,
                .NetTotal = totalNetTotal
            })
        End If

        Return lines
    End Function

    ''' <summary>
    ''' Packs one supplier/payment group's accumulated sums into a total line captioned with the
    ''' supplier and payment type.
    ''' </summary>
    Private Function CreateGroupTotalLine(supplierName As String, paymentType As String, itemsCount As Integer, invoiceTotal As Decimal, returnTotal As Decimal, discountAmount As Decimal, expenses As Decimal, netTotal As Decimal, saleValue As Decimal, profit As Decimal, paidAmount As Decimal, remainingAmount As Decimal) As PurchaseSummaryPrintLine
        Return New PurchaseSummaryPrintLine() With {
            .LineType = PurchaseSummaryPrintLineType.GroupTotal,
            .PaidAmount = paidAmount,
            .RemainingAmount = remainingAmount,
            .SaleValue = saleValue,
            .Profit = profit,
            .Caption = "إجمالي " & supplierName & " - " & paymentType,
            .ItemsCount = itemsCount,
            .InvoiceTotal = invoiceTotal,
            .ReturnTotal = returnTotal,
            .DiscountAmount = discountAmount,
            .Expenses = expenses,
            .NetTotal = netTotal
        }
    End Function

    ''' <summary>
    ''' Runs at the start of every print or preview pass, so repeated passes, such as the preview's
    ''' page count, each start from the first line and page 1.
    ''' </summary>
    Private Sub ReportPrintDocument_BeginPrint(sender As Object, e As PrintEventArgs)
        _printLineIndex = 0
        _printPageNumber = 0
    End Sub

    ''' <summary>
    ''' Draws one page: the report header and column header on every page, then lines from
    ''' _printLineIndex while they fit. A line that would cross 26 units above the margin bottom
    ''' starts a new page. Example: bottom 800, y 760, height 24 gives 784 &gt; 774, so the page
    ''' breaks.
    ''' </summary>
    Private Sub ReportPrintDocument_PrintPage(sender As Object, e As PrintPageEventArgs)
        _printPageNumber += 1

        e.Graphics.Clear(Color.White)
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        e.Graphics.SmoothingMode = SmoothingMode.HighQuality

        ' Falls back to the page bounds inset by 20 on each side when the margin bounds are empty.
        Dim bounds As RectangleF = e.MarginBounds
        If bounds.Width <= 0 OrElse bounds.Height <= 0 Then
            bounds = New RectangleF(e.PageBounds.Left + 20, e.PageBounds.Top + 20, e.PageBounds.Width - 40, e.PageBounds.Height - 40)
        End If
        Dim y As Single = bounds.Top

        y = DrawPrintHeader(e.Graphics, bounds, y)
        y = DrawPrintColumnHeader(e.Graphics, bounds, y)

        While _printLineIndex < _printLines.Count
            Dim line As PurchaseSummaryPrintLine = _printLines(_printLineIndex)
            Dim lineHeight As Single = GetPrintLineHeight(line)
            If y + lineHeight > bounds.Bottom - 26 Then
                DrawPrintFooter(e.Graphics, bounds)
                e.HasMorePages = True
                Return
            End If

            DrawPrintLine(e.Graphics, bounds, y, line)
            y += lineHeight
            _printLineIndex += 1
        End While

        DrawPrintFooter(e.Graphics, bounds)
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Draws the title bar, the date range and the boxed filter summary with the print time, and
    ''' returns the y below them, 98 units lower than the starting y. The fonts and brushes are
    ''' disposed on every page.
    ''' </summary>
    Private Function DrawPrintHeader(graphics As Graphics, bounds As RectangleF, y As Single) As Single
        Using titleFont As New Font("Tahoma", 16, FontStyle.Bold)
            Using secondaryFont As New Font("Tahoma", 10, FontStyle.Bold)
                Using smallFont As New Font("Tahoma", 8.5F, FontStyle.Regular)
                    Using headerBrush As New SolidBrush(Color.FromArgb(46, 84, 84))
                        Using whiteText As New SolidBrush(Color.White)
                            Dim titleRect As New RectangleF(bounds.Left, y, bounds.Width, 30)
                            graphics.FillRectangle(headerBrush, titleRect)
                            graphics.DrawRectangle(Pens.Gray, Rectangle.Round(titleRect))
                            graphics.DrawString("المشتريات خلال فترة", titleFont, whiteText, titleRect, CreateCenteredFormat())
                            y += 36

                            Dim rangeText As String = _printRangeText
                            graphics.DrawString(rangeText, secondaryFont, Brushes.Black, New RectangleF(bounds.Left, y, bounds.Width, 20), CreateCenteredRtlFormat())
                            y += 22

                            Dim filterRect As New RectangleF(bounds.Left, y, bounds.Width, 34)
                            graphics.DrawRectangle(Pens.Gray, Rectangle.Round(filterRect))
                            graphics.DrawString(_printFilterSummary & "    |    وقت الطباعة: " & _printedAt.ToString("yyyy/MM/dd HH:mm", _reportCulture), smallFont, Brushes.Black, filterRect, CreateRightAlignedFormat())
                            y += 40
                        End Using
                    End Using
                End Using
            End Using
        End Using

        Return y
    End Function

    ''' <summary>
    ''' Uses the combos' displayed captions, not their values, so the printout shows the filter as
    ''' the user saw it; text filters are listed only when non-blank.
    ''' </summary>
    Private Function BuildPrintFilterSummary() As String
        Dim parts As New List(Of String) From {
            "المخزن: " & GetComboText(cmbWarehouse),
            "طريقة السداد: " & GetComboText(cmbPayment),
            "المورد: " & GetComboText(cmbSupplier),
            "الحالة: " & GetSelectedStateCaption(),
            "حالة السداد: " & GetComboText(cmbPaidStatus)
        }

        If txtSerial.Text.Trim() <> "" Then parts.Add("مسلسل الفاتورة: " & txtSerial.Text.Trim())
        If txtInvoiceNo.Text.Trim() <> "" Then parts.Add("فاتورة المورد: " & txtInvoiceNo.Text.Trim())
        If txtBatch.Text.Trim() <> "" Then parts.Add("تشغيلة/باركود: " & txtBatch.Text.Trim())

        Return String.Join("    |    ", parts.ToArray())
    End Function

    ''' <summary>
    ''' With no state checked the caption says all, matching the head-office query, which then
    ''' includes all three states.
    ''' </summary>
    Private Function GetSelectedStateCaption() As String
        Dim stateParts As New List(Of String)

        If chkSaved.Checked Then
            stateParts.Add("مباشرة")
        End If
        If chkSuspended.Checked Then
            stateParts.Add("معلقة")
        End If
        If chkIncomplete.Checked Then
            stateParts.Add("غير مكتملة")
        End If
        If stateParts.Count = 0 Then
            stateParts.Add("الكل")
        End If

        Return String.Join(" - ", stateParts.ToArray())
    End Function

    ''' <summary>
    ''' Returns "" for a missing combo or a null Text, and otherwise the trimmed caption.
    ''' </summary>
    Private Function GetComboText(combo As ComboBox) As String
        If combo Is Nothing Then
            Return ""
        End If

        Return If(combo.Text, "").Trim()
    End Function

    ''' <summary>
    ''' The header cells come from the same layout as the data rows, so labels line up with values;
    ''' the returned y advances by the 24-unit row height.
    ''' </summary>
    Private Function DrawPrintColumnHeader(graphics As Graphics, bounds As RectangleF, y As Single) As Single
        Using columnFont As New Font("Tahoma", 8.5F, FontStyle.Bold)
            Using headerBrush As New SolidBrush(Color.LightSteelBlue)
                Dim columns = GetPrintColumns(bounds, y)
                For Each column In columns
                    graphics.FillRectangle(headerBrush, column.Value)
                    graphics.DrawRectangle(Pens.Gray, Rectangle.Round(column.Value))
                    graphics.DrawString(column.Key, columnFont, Brushes.Black, column.Value, CreateCenteredFormat())
                Next
            End Using
        End Using

        Return y + 24
    End Function

    ''' <summary>
    ''' Routes each print line to its drawer by type; group totals and the report total share one
    ''' drawer and differ only in background colour.
    ''' </summary>
    Private Sub DrawPrintLine(graphics As Graphics, bounds As RectangleF, y As Single, line As PurchaseSummaryPrintLine)
        Select Case line.LineType
            Case PurchaseSummaryPrintLineType.GroupHeader
                DrawGroupHeaderLine(graphics, bounds, y, line)
            Case PurchaseSummaryPrintLineType.InvoiceRow
                DrawInvoicePrintRow(graphics, bounds, y, line)
            Case PurchaseSummaryPrintLineType.GroupTotal
                DrawTotalPrintRow(graphics, bounds, y, line, Color.LemonChiffon)
            Case PurchaseSummaryPrintLineType.ReportTotal
                DrawTotalPrintRow(graphics, bounds, y, line, Color.LightGoldenrodYellow)
        End Select
    End Sub

    Private Sub DrawGroupHeaderLine(graphics As Graphics, bounds As RectangleF, y As Single, line As PurchaseSummaryPrintLine)
        Dim headerRect As New RectangleF(bounds.Left, y, bounds.Width, 28)
        Using headerBrush As New SolidBrush(Color.FromArgb(236, 242, 242))
            Using headerFont As New Font("Tahoma", 9, FontStyle.Bold)
                graphics.FillRectangle(headerBrush, headerRect)
                graphics.DrawRectangle(Pens.Gray, Rectangle.Round(headerRect))
                graphics.DrawString("المورد: " & line.SupplierName & "    |    الدفع: " & line.PaymentType, headerFont, Brushes.Black, headerRect, CreateRightAlignedFormat())
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Each value goes in the column keyed by its header label. The profit percentage is computed
    ''' from the line's profit and sale value rather than read from the grid's ProfitPer.
    ''' </summary>
    Private Sub DrawInvoicePrintRow(graphics As Graphics, bounds As RectangleF, y As Single, line As PurchaseSummaryPrintLine)
        Dim columns = GetPrintColumns(bounds, y)
        Using rowFont As New Font("Tahoma", 8, FontStyle.Regular)
            DrawCell(graphics, columns("التاريخ"), Brushes.White, rowFont, line.PurchaseDate)
            DrawCell(graphics, columns("مسلسل"), Brushes.White, rowFont, line.SerialNo)
            DrawCell(graphics, columns("العدد"), Brushes.White, rowFont, line.ItemsCount.ToString(_reportCulture))
            DrawCell(graphics, columns("ق.الفاتورة"), Brushes.White, rowFont, FormatAmount(line.InvoiceTotal))
            DrawCell(graphics, columns("ق.المرتجع"), Brushes.White, rowFont, FormatAmount(line.ReturnTotal))
            DrawCell(graphics, columns("خصم قيمة"), Brushes.White, rowFont, FormatAmount(line.DiscountAmount))
            DrawCell(graphics, columns("خصم %"), Brushes.White, rowFont, FormatAmount(line.DiscountPer))
            DrawCell(graphics, columns("مصاريف"), Brushes.White, rowFont, FormatAmount(line.Expenses))
            DrawCell(graphics, columns("الصافي"), Brushes.White, rowFont, FormatAmount(line.NetTotal))
            DrawCell(graphics, columns("المدفوع"), Brushes.White, rowFont, FormatAmount(line.PaidAmount))
            DrawCell(graphics, columns("الباقي"), Brushes.White, rowFont, FormatAmount(line.RemainingAmount))
            DrawCell(graphics, columns("السداد"), Brushes.White, rowFont, line.PaymentStatus)
            DrawCell(graphics, columns("الربح"), Brushes.White, rowFont, FormatAmount(line.Profit))
            DrawCell(graphics, columns("ن.الربح"), Brushes.White, rowFont, FormatAmount(CalcProfitPer(line.Profit, line.SaleValue)) & "%")
            DrawCell(graphics, columns("المستخدم"), Brushes.White, rowFont, line.EmployeeName)
        End Using
    End Sub

    ''' <summary>
    ''' The caption spans the date and serial columns via their union rectangle. Discount
    ''' percentage, payment status and user are left blank because they have no meaningful total,
    ''' and the percentage is recomputed from the summed profit and sale value.
    ''' </summary>
    Private Sub DrawTotalPrintRow(graphics As Graphics, bounds As RectangleF, y As Single, line As PurchaseSummaryPrintLine, backColor As Color)
        Dim columns = GetPrintColumns(bounds, y)
        Using bgBrush As New SolidBrush(backColor)
            Using totalFont As New Font("Tahoma", 8.5F, FontStyle.Bold)
                Dim captionRect As RectangleF = RectangleF.Union(columns("التاريخ"), columns("مسلسل"))
                DrawCell(graphics, captionRect, bgBrush, totalFont, line.Caption)
                DrawCell(graphics, columns("العدد"), bgBrush, totalFont, line.ItemsCount.ToString(_reportCulture))
                DrawCell(graphics, columns("ق.الفاتورة"), bgBrush, totalFont, FormatAmount(line.InvoiceTotal))
                DrawCell(graphics, columns("ق.المرتجع"), bgBrush, totalFont, FormatAmount(line.ReturnTotal))
                DrawCell(graphics, columns("خصم قيمة"), bgBrush, totalFont, FormatAmount(line.DiscountAmount))
                DrawCell(graphics, columns("خصم %"), bgBrush, totalFont, "")
                DrawCell(graphics, columns("مصاريف"), bgBrush, totalFont, FormatAmount(line.Expenses))
                DrawCell(graphics, columns("الصافي"), bgBrush, totalFont, FormatAmount(line.NetTotal))
                DrawCell(graphics, columns("المدفوع"), bgBrush, totalFont, FormatAmount(line.PaidAmount))
                DrawCell(graphics, columns("الباقي"), bgBrush, totalFont, FormatAmount(line.RemainingAmount))
                DrawCell(graphics, columns("السداد"), bgBrush, totalFont, "")
                DrawCell(graphics, columns("الربح"), bgBrush, totalFont, FormatAmount(line.Profit))
                DrawCell(graphics, columns("ن.الربح"), bgBrush, totalFont, FormatAmount(CalcProfitPer(line.Profit, line.SaleValue)) & "%")
                DrawCell(graphics, columns("المستخدم"), bgBrush, totalFont, "")
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Fills and outlines the cell, then centres the text in it; the StringFormat is disposed after
    ''' each cell.
    ''' </summary>
    Private Sub DrawCell(graphics As Graphics, rect As RectangleF, background As Brush, cellFont As Font, value As String)
        graphics.FillRectangle(background, rect)
        graphics.DrawRectangle(Pens.Gray, Rectangle.Round(rect))
        Using cellFormat As StringFormat = CreateCenteredFormat()
            graphics.DrawString(value, cellFont, Brushes.Black, rect, cellFormat)
        End Using
    End Sub

    ''' <summary>
    ''' Lays out the 15 print columns from the right edge leftwards in units of width/1024. The
    ''' first 14 take 940 units and the user column takes the rest, so the row always spans the full
    ''' width. Example: width 1024 gives the user column 84. Keys are case-insensitive.
    ''' </summary>
    Private Function GetPrintColumns(bounds As RectangleF, y As Single) As Dictionary(Of String, RectangleF)
        Dim unit As Single = bounds.Width / 1024.0F
        Dim widths As New List(Of KeyValuePair(Of String, Single)) From {
            New KeyValuePair(Of String, Single)("التاريخ", 105 * unit),
            New KeyValuePair(Of String, Single)("مسلسل", 50 * unit),
            New KeyValuePair(Of String, Single)("العدد", 40 * unit),
            New KeyValuePair(Of String, Single)("ق.الفاتورة", 80 * unit),
            New KeyValuePair(Of String, Single)("ق.المرتجع", 70 * unit),
            New KeyValuePair(Of String, Single)("خصم قيمة", 65 * unit),
            New KeyValuePair(Of String, Single)("خصم %", 45 * unit),
            New KeyValuePair(Of String, Single)("مصاريف", 60 * unit),
            New KeyValuePair(Of String, Single)("الصافي", 80 * unit),
            New KeyValuePair(Of String, Single)("المدفوع", 80 * unit),
            New KeyValuePair(Of String, Single)("الباقي", 80 * unit),
            New KeyValuePair(Of String, Single)("السداد", 65 * unit),
            New KeyValuePair(Of String, Single)("الربح", 70 * unit),
            New KeyValuePair(Of String, Single)("ن.الربح", 50 * unit),
            New KeyValuePair(Of String, Single)("المستخدم", bounds.Width - (940 * unit))
        }

        Dim columns As New Dictionary(Of String, RectangleF)(StringComparer.OrdinalIgnoreCase)
        Dim x As Single = bounds.Right

        For Each item In widths
            x -= item.Value
            columns(item.Key) = New RectangleF(x, y, item.Value, 24)
        Next

        Return columns
    End Function

    Private Function GetPrintLineHeight(line As PurchaseSummaryPrintLine) As Single
        Select Case line.LineType
            Case PurchaseSummaryPrintLineType.GroupHeader
                Return 28
            Case PurchaseSummaryPrintLineType.ReportTotal
                Return 26
            Case Else
                Return 24
        End Select
    End Function

    ''' <summary>
    ''' The page number is drawn just below the margin bounds, in the space kept free by the 26-unit
    ''' reserve in the page loop.
    ''' </summary>
    Private Sub DrawPrintFooter(graphics As Graphics, bounds As RectangleF)
        Using pageFont As New Font("Tahoma", 8, FontStyle.Regular)
            Dim pageRect As New RectangleF(bounds.Left, bounds.Bottom + 4, bounds.Width, 18)
            graphics.DrawString("صفحة " & _printPageNumber.ToString(_reportCulture), pageFont, Brushes.Black, pageRect, CreateLeftAlignedFormat())
        End Using
    End Sub

    Private Function CreateCenteredFormat() As StringFormat
        Return New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
    End Function

    Private Function CreateCenteredRtlFormat() As StringFormat
        Return New StringFormat(StringFormatFlags.DirectionRightToLeft) With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
    End Function

    Private Function CreateLeftAlignedFormat() As StringFormat
        Return New StringFormat() With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center}
    End Function

    Private Function CreateRightAlignedFormat() As StringFormat
        Return New StringFormat(StringFormatFlags.DirectionRightToLeft) With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center}
    End Function

    ''' <summary>
    ''' Wraps each date in left-to-right marks (U+200E) so the dates keep their digit order inside
    ''' the right-to-left sentence.
    ''' </summary>
    Private Function BuildDateRangeText(fromDate As Date, toDate As Date) As String
        Const ltr As String = ChrW(&H200E)
        Dim fromText As String = fromDate.ToString("yyyy/MM/dd HH:mm", _reportCulture)
        Dim toText As String = toDate.ToString("yyyy/MM/dd HH:mm", _reportCulture)
        Return "من " & ltr & fromText & ltr & " إلى " & ltr & toText & ltr
    End Function

    ''' <summary>
    ''' Trims the value and maps one spelling of the deferred payment type onto the other, so both
    ''' group together in print, matching the two-spelling SQL filter.
    ''' </summary>
    Private Function NormalizePaymentType(value As String) As String
        Dim paymentType As String = value.Trim()
        If paymentType = "" Then
            Return ""
        End If

        If String.Equals(paymentType, "اجل", StringComparison.OrdinalIgnoreCase) Then
            Return "أجل"
        End If

        Return paymentType
    End Function

    ''' <summary>
    ''' OBJECT_ID with type 'U' finds only user tables, always under the dbo schema.
    ''' </summary>
    Private Function TableExists(cn As SqlConnection, tableName As String) As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(@TableName, 'U') IS NULL THEN 0 ELSE 1 END", cn)
            cmd.Parameters.AddWithValue("@TableName", "dbo." & tableName)
            Return SafeInt(cmd.ExecuteScalar()) = 1
        End Using
    End Function

    ''' <summary>
    ''' COL_LENGTH returns NULL when the table or column is missing, which maps to False; the probe
    ''' is a database round trip on each call.
    ''' </summary>
    Private Function ColumnExists(cn As SqlConnection, tableName As String, columnName As String) As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(@TableName, @ColumnName) IS NULL THEN 0 ELSE 1 END", cn)
            cmd.Parameters.AddWithValue("@TableName", "dbo." & tableName)
            cmd.Parameters.AddWithValue("@ColumnName", columnName)
            Return SafeInt(cmd.ExecuteScalar()) = 1
        End Using
    End Function

    ''' <summary>
    ''' Picks the ID and name columns of Companies_Vendor from INFORMATION_SCHEMA. The set compares
    ''' names case-insensitively; when no candidate is found the outputs stay empty, which disables
    ''' the vendor join in BuildDetailsTable.
    ''' </summary>
    Private Sub ResolveCompanyVendorColumns(cn As SqlConnection, ByRef idColumn As String, ByRef nameColumn As String)
        idColumn = ""
        nameColumn = ""

        Using cmd As New SqlCommand("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='Companies_Vendor'", cn)
            Using dr As SqlDataReader = cmd.ExecuteReader()
                Dim cols As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                While dr.Read()
                    cols.Add(dr(0).ToString().Trim())
                End While

                If cols.Contains("ID") Then
                    idColumn = "ID"
                ElseIf cols.Contains("Id") Then
                    idColumn = "Id"
                End If

                If cols.Contains("Name") Then
                    nameColumn = "Name"
                ElseIf cols.Contains("CompanyName") Then
                    nameColumn = "CompanyName"
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Nothing and DBNull become 0; any other value goes through Convert, which throws for text
    ''' that is not numeric.
    ''' </summary>
    Private Function SafeDecimal(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return 0D
        End If

        Return Convert.ToDecimal(value)
    End Function

    Private Function SafeInt(value As Object) As Integer
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return 0
        End If

        Return Convert.ToInt32(value)
    End Function

    ''' <summary>
    ''' Nothing and DBNull become ""; other values are converted and trimmed, so grouping and
    ''' comparisons ignore padding.
    ''' </summary>
    Private Function SafeString(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return ""
        End If

        Return Convert.ToString(value).Trim()
    End Function

    ''' <summary>
    ''' Rounds to two places, then formats with group separators and two decimals in the report
    ''' culture.
    ''' </summary>
    Private Function FormatAmount(value As Decimal) As String
        Return Math.Round(value, 2).ToString("N2", _reportCulture)
    End Function

    ''' <summary>
    ''' Kind of print line; it selects both the drawing routine and the line height used for
    ''' pagination.
    ''' </summary>
    Private Enum PurchaseSummaryPrintLineType
        GroupHeader = 0
        InvoiceRow = 1
        GroupTotal = 2
        ReportTotal = 3
    End Enum

    ''' <summary>
    ''' One printed line. Invoice rows fill the per-invoice fields, totals fill Caption and the
    ''' summed amounts, and group headers use only SupplierName and PaymentType.
    ''' </summary>
    Private Class PurchaseSummaryPrintLine
        Public Property LineType As PurchaseSummaryPrintLineType
        Public Property SupplierName As String = ""
        Public Property PaymentType As String = ""
        Public Property PurchaseDate As String = ""
        Public Property SerialNo As String = ""
        Public Property ItemsCount As Integer
        Public Property InvoiceTotal As Decimal
        Public Property ReturnTotal As Decimal
        Public Property DiscountAmount As Decimal
        Public Property DiscountPer As Decimal
        Public Property Expenses As Decimal
        Public Property NetTotal As Decimal
        Public Property EmployeeName As String = ""
        Public Property Caption As String = ""
        Public Property SaleValue As Decimal
        Public Property Profit As Decimal
        Public Property PaidAmount As Decimal
        Public Property RemainingAmount As Decimal
        Public Property PaymentStatus As String = ""
    End Class

End Class

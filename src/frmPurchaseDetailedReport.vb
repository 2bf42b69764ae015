' Builds and prints a detailed purchase report. A filter panel drives a dynamically composed SQL
' query that lists invoices in the top grid. Each selected invoice loads its product lines into
' the lower grid. The queries probe the database schema first and substitute constants for missing
' columns or tables. Printing flattens every listed invoice and its lines into a list of typed
' print lines, and the print-page handler walks that list across pages. The list must be rebuilt
' by PrepareReportPrintData before each preview or print, and the page handlers reset their cursor
' at the start of every render.
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Globalization

Partial Public Class frmPurchaseDetailedReport

    ''' <summary>
    ''' Numeric save-state codes. They must equal the values produced by the SQL save-state
    ''' expression in BuildInvoicesTable, because both the state filter's IN list and the state
    ''' caption CASE compare against them.
    ''' </summary>
    Private Const PurchaseSaveStateSaved As Integer = 0
    Private Const PurchaseSaveStateSuspended As Integer = 1
    Private Const PurchaseSaveStateIncomplete As Integer = 2

    ''' <summary>
    ''' GetCultureInfo returns a read-only culture, so it is cloned here to let the constructor
    ''' change NumberDecimalDigits.
    ''' </summary>
    Private ReadOnly _reportCulture As CultureInfo =
        DirectCast(CultureInfo.GetCultureInfo("ar-EG").Clone(), CultureInfo)

    ''' <summary>
    ''' Set while Reset assigns the profit checkboxes, so ProfitOption_CheckedChanged does not
    ''' re-run the invoice query in the middle of a reset.
    ''' </summary>
    Private _isResettingFilters As Boolean
    Private ReadOnly _reportPrintDocument As Printing.PrintDocument = New Printing.PrintDocument
    ''' <summary>
    ''' Flattened output of BuildPrintLines. PrintPage walks it with _printLineIndex, and a value
    ''' left from an earlier preview is replaced on every PrepareReportPrintData call.
    ''' </summary>
    Private _printLines As New List(Of PurchaseDetailPrintLine)
    Private _printLineIndex As Integer
    Private _printPageNumber As Integer
    Private _printedAt As DateTime
    ''' <summary>
    ''' Becomes True only after the first explicit search. Until then, toggling a profit option does
    ''' not load invoices.
    ''' </summary>
    Private _searched As Boolean
    ''' <summary>
    ''' Tracks which grid last received focus, so export can pick the details grid only when the
    ''' user was working in it.
    ''' </summary>
    Private _detailsGridActive As Boolean
    Private _printRangeText As String = ""
    Private _printFilterSummary As String = ""

    ''' <summary>
    ''' The print handlers are attached once here and detached in OnFormClosed. The page settings
    ''' are applied before any printer is chosen, so a preview is landscape A4 even if no printer
    ''' name is configured.
    ''' </summary>
    Public Sub New()
        _reportCulture.NumberFormat.NumberDecimalDigits = 2
        _reportPrintDocument.DocumentName = "Purchase Detailed Report"
        EnsurePrintDocumentPageSettings()
        AddHandler _reportPrintDocument.BeginPrint, AddressOf ReportPrintDocument_BeginPrint
        AddHandler _reportPrintDocument.PrintPage, AddressOf ReportPrintDocument_PrintPage
        InitializeLayout()
    End Sub

    ''' <summary>
    ''' Resets every filter to its default and clears the grids. The warehouse and supplier lists
    ''' are reloaded before their SelectedIndex is set, because index 0 must already be the "all"
    ''' entry; LoadSupplierFilter inserts it with ID 0.
    ''' </summary>
    Public Sub Reset()
        WarehouseHelper.EnsureWarehouseSchema(cs)
        LoadWarehouseFilter()
        LoadSupplierFilter()

        cmbPayment.SelectedIndex = 0
        cmbPaidStatus.SelectedIndex = 0
        ' The range defaults to midnight today up to the current moment, so an immediate search
        ' covers today's purchases so far.
        dtpFrom.Value = Date.Today
        dtpTo.Value = DateTime.Now
        chkCreatedAt.Checked = False
        cmbSupplier.SelectedIndex = 0
        txtSerial.Clear()
        txtInvoiceNo.Clear()
        txtBatch.Clear()
        chkSaved.Checked = True
        chkSuspended.Checked = False
        chkIncomplete.Checked = False
        _isResettingFilters = True
        ' Try/Finally guarantees the suppression flag is cleared even if a CheckedChanged handler
        ' throws, so later option toggles can still refresh the report.
        Try
            chkProfitWithBonus.Checked = True
            chkProfitWithInvoiceDiscount.Checked = True
        Finally
            _isResettingFilters = False
        End Try

        ' Returning to the unsearched state means profit-option changes are ignored until the next
        ' explicit search.
        _searched = False

        ReportProductFilters.ClearReportGrids(Me)
    End Sub

    ''' <summary>
    ''' Detaches the handlers added in the constructor, so the print document keeps no references to
    ''' this form after it closes.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        RemoveHandler _reportPrintDocument.BeginPrint, AddressOf ReportPrintDocument_BeginPrint
        RemoveHandler _reportPrintDocument.PrintPage, AddressOf ReportPrintDocument_PrintPage
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' Builds the whole form in code with absolute coordinates on the filter panel. The docked
    ''' panels are added with the Fill panel first: WinForms docks controls in reverse order of
    ''' addition, so the footer, header, filters and invoices claim their edges before the details
    ''' panel fills what is left.
    ''' </summary>
    Private Sub InitializeLayout()
        Me.SuspendLayout()

        Me.Text = "مشتريات تفصيلي"
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.WindowState = FormWindowState.Maximized
        Me.BackColor = Color.Gainsboro
        Me.Font = New Font("Tahoma", 9, FontStyle.Bold)

        pnlHeader.Dock = DockStyle.Top
        pnlHeader.Height = 48
        pnlHeader.BackColor = Color.WhiteSmoke

        lblTitle.Dock = DockStyle.Fill
        lblTitle.Text = "تقرير المشتريات التفصيلي"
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
        cmbPayment.Items.AddRange({"<< الكل >>", "كاش", "أجل"})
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
        cmbPaidStatus.Items.AddRange({"<< الكل >>", "مسدد", "غير مسدد"})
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

        pnlFilters.Controls.AddRange({
            lblWarehouse, cmbWarehouse, lblPayment, cmbPayment, lblFrom, dtpFrom, lblTo, dtpTo, chkCreatedAt,
            lblSupplier, cmbSupplier, lblSerial, txtSerial, lblInvoiceNo, txtInvoiceNo, lblBatch, txtBatch,
            chkSaved, chkSuspended, chkIncomplete, chkProfitWithBonus, chkProfitWithInvoiceDiscount, lblPaidStatus, cmbPaidStatus,
            btnSearch, btnPreview, btnPrint, btnExport, btnClose
        })

        pnlInvoices.Dock = DockStyle.Top
        pnlInvoices.Height = 250
        pnlInvoices.Padding = New Padding(6)

        lblInvoices.Dock = DockStyle.Top
        lblInvoices.Height = 28
        lblInvoices.Text = "الفواتير"
        lblInvoices.ForeColor = Color.Navy
        lblInvoices.TextAlign = ContentAlignment.MiddleRight

        dgvInvoices.Dock = DockStyle.Fill
        ConfigureGrid(dgvInvoices)
        ConfigureInvoicesGrid()
        ' The grid is added before its caption label for the same docking reason: the label, added
        ' last, takes the top strip and the grid fills below it.
        pnlInvoices.Controls.Add(dgvInvoices)
        pnlInvoices.Controls.Add(lblInvoices)

        pnlDetails.Dock = DockStyle.Fill
        pnlDetails.Padding = New Padding(6)

        lblDetails.Dock = DockStyle.Top
        lblDetails.Height = 28
        lblDetails.Text = "تفاصيل الأصناف"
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

        Me.Controls.Add(pnlDetails)
        Me.Controls.Add(pnlInvoices)
        Me.Controls.Add(pnlFilters)
        Me.Controls.Add(pnlHeader)
        Me.Controls.Add(pnlFooter)

        AddHandler Load, AddressOf frmPurchaseDetailedReport_Load
        AddHandler btnSearch.Click, AddressOf btnSearch_Click
        AddHandler btnPreview.Click, AddressOf btnPreview_Click
        AddHandler btnPrint.Click, AddressOf btnPrint_Click
        AddHandler btnExport.Click, AddressOf btnExport_Click
        AddHandler btnClose.Click, AddressOf btnClose_Click
        AddHandler dgvInvoices.SelectionChanged, AddressOf dgvInvoices_SelectionChanged
        ' Entering either grid updates the export target. Focus moving to a button does not change
        ' it, so the last grid the user visited stays the target.
        AddHandler dgvDetails.Enter, Sub(s, ev) _detailsGridActive = True
        AddHandler dgvInvoices.Enter, Sub(s, ev) _detailsGridActive = False
        AddHandler chkProfitWithBonus.CheckedChanged, AddressOf ProfitOption_CheckedChanged
        AddHandler chkProfitWithInvoiceDiscount.CheckedChanged, AddressOf ProfitOption_CheckedChanged
        ' Pressing Enter anywhere on the form runs the search.
        Me.AcceptButton = btnSearch

        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Shared read-only, single-row-selection styling. AutoGenerateColumns is off, so only the
    ''' declared columns appear and each binds by DataPropertyName to a query column of the same
    ''' alias.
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
    ''' Each DataPropertyName here must match an alias in the BuildInvoicesTable SELECT. StoreID is
    ''' bound but hidden so GetCurrentInvoiceCellValue can read the invoice's warehouse without
    ''' showing it.
    ''' </summary>
    Private Sub ConfigureInvoicesGrid()
        dgvInvoices.Columns.Clear()

        AddHiddenColumn(dgvInvoices, "StoreID")
        AddTextColumn(dgvInvoices, "ST_ID", "مسلسل", 80)
        AddTextColumn(dgvInvoices, "PurchaseDate", "تاريخ", 130)
        AddTextColumn(dgvInvoices, "StoreName", "من", 95)
        AddTextColumn(dgvInvoices, "SupplierName", "المورد", 160)
        AddTextColumn(dgvInvoices, "PurchaseType", "الدفع", 70)
        AddTextColumn(dgvInvoices, "ItemsCount", "عدد الأصناف", 90)
        AddTextColumn(dgvInvoices, "GrandTotal", "إجمالي الفاتورة", 110)
        AddTextColumn(dgvInvoices, "ReturnTotal", "إجمالي المرتجع", 110)
        AddTextColumn(dgvInvoices, "DiscountAmount", "خصم قيمة", 90)
        AddTextColumn(dgvInvoices, "DiscountPer", "خصم نسبة", 80)
        AddTextColumn(dgvInvoices, "Expenses", "مصاريف", 85)
        AddTextColumn(dgvInvoices, "VATPer", "ض.إضافة%", 80)
        AddTextColumn(dgvInvoices, "VATAmt", "ض.إضافة", 80)
        AddTextColumn(dgvInvoices, "NetTotal", "الصافي", 100)
        AddTextColumn(dgvInvoices, "PaidAmount", "المدفوع", 100)
        AddTextColumn(dgvInvoices, "RemainingAmount", "الباقي من الفاتورة", 115)
        AddTextColumn(dgvInvoices, "PaymentStatus", "حالة السداد", 95)
        AddTextColumn(dgvInvoices, "SaleValue", "قيمة البيع", 100)
        AddTextColumn(dgvInvoices, "Profit", "الربح", 90)
        AddTextColumn(dgvInvoices, "ProfitPer", "ن.الربح %", 80)
        AddTextColumn(dgvInvoices, "InvoiceNo", "رقم فاتورة المورد", 115)
        AddTextColumn(dgvInvoices, "EmployeeSerial", "المستخدم", 105)
        AddTextColumn(dgvInvoices, "StateText", "الحالة", 95)
    End Sub

    ''' <summary>
    ''' Column names must match aliases in the BuildDetailsTable SELECT. CreateEmptyDetailsTable
    ''' also derives an empty table's columns from this list.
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
    ''' Name is set to the data property, so code can address cells by the SQL alias, for example
    ''' Cells("ST_ID").
    ''' </summary>
    Private Sub AddTextColumn(grid As DataGridView, propertyName As String, headerText As String, width As Integer)
        Dim column As New DataGridViewTextBoxColumn With {
            .DataPropertyName = propertyName,
            .Name = propertyName,
            .HeaderText = headerText,
            .Width = width,
            .SortMode = DataGridViewColumnSortMode.NotSortable
        }
        grid.Columns.Add(column)
    End Sub

    Private Sub AddHiddenColumn(grid As DataGridView, propertyName As String)
        Dim column As New DataGridViewTextBoxColumn With {
            .DataPropertyName = propertyName,
            .Name = propertyName,
            .Visible = False
        }
        grid.Columns.Add(column)
    End Sub

    Private Sub frmPurchaseDetailedReport_Load(sender As Object, e As EventArgs)
        Reset()
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs)
        _searched = True
        LoadInvoices()
    End Sub

    Private Sub btnPreview_Click(sender As Object, e As EventArgs)
        ShowReportPreview(GetCurrentReportPrinterName())
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs)
        ExecuteConfiguredReportPrint()
    End Sub

    ''' <summary>
    ''' Exports the details grid only if it was the last focused grid and has rows. Otherwise it
    ''' falls back to the invoices grid, and it shows a message only when both are empty.
    ''' </summary>
    Private Sub btnExport_Click(sender As Object, e As EventArgs)
        If _detailsGridActive AndAlso dgvDetails.RowCount > 0 Then
            ModFunc.ExportExcel(dgvDetails)
        ElseIf dgvInvoices.RowCount > 0 Then
            ModFunc.ExportExcel(dgvInvoices)
        Else
            MessageBox.Show("لا توجد بيانات لتصديرها.", "مشتريات تفصيلي", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs)
        Close()
    End Sub

    Private Sub dgvInvoices_SelectionChanged(sender As Object, e As EventArgs)
        LoadSelectedInvoiceDetails()
    End Sub

    ''' <summary>
    ''' Profit options change the SQL text, so the invoices are re-queried. The guards skip reloads
    ''' during Reset, before the window handle exists, and before the first search.
    ''' </summary>
    Private Sub ProfitOption_CheckedChanged(sender As Object, e As EventArgs)
        If Not _isResettingFilters AndAlso IsHandleCreated AndAlso _searched Then
            LoadInvoices()
        End If
    End Sub

    ''' <summary>
    ''' Expresses the line quantity in purchase units, dividing by UnitQty when it is positive; for
    ''' example Qty 24 with UnitQty 12 gives 2. It returns the raw quantity when the column is
    ''' missing or UnitQty is zero or null. Callers must alias Stock_Product as sp.
    ''' </summary>
    Private Function BuildPurchaseUnitQtyExpr(cn As SqlConnection) As String
        If ColumnExists(cn, "Stock_Product", "UnitQty") Then
            Return "(CASE WHEN ISNULL(sp.UnitQty,0) > 0 THEN ISNULL(sp.Qty,0) / sp.UnitQty ELSE ISNULL(sp.Qty,0) END)"
        End If
        Return "ISNULL(sp.Qty,0)"
    End Function

    Private Function BuildBonusQtyExpr(cn As SqlConnection) As String
        If ColumnExists(cn, "Stock_Product", "BonusQty") Then
            Return "ISNULL(sp.BonusQty,0)"
        End If
        Return "0"
    End Function

    ''' <summary>
    ''' Charged quantity is the unit quantity minus bonus, floored at zero. For example, unit
    ''' quantity 10 with bonus 2 gives 8, and bonus 12 gives 0 rather than -2.
    ''' </summary>
    Private Function BuildChargedQtyExpr(cn As SqlConnection) As String
        Dim unitQty As String = BuildPurchaseUnitQtyExpr(cn)
        Dim bonusQty As String = BuildBonusQtyExpr(cn)
        Return "(CASE WHEN " & unitQty & " - " & bonusQty & " < 0 THEN 0 ELSE " & unitQty & " - " & bonusQty & " END)"
    End Function

    ''' <summary>
    ''' Prefers the selling price stored on the purchase line and falls back to the product's
    ''' current price, then to zero.
    ''' </summary>
    Private Function BuildSellingPriceExpr(cn As SqlConnection) As String
        If ColumnExists(cn, "Stock_Product", "SellingPrice") Then
            Return "ISNULL(sp.SellingPrice, ISNULL(Product.SellingPrice,0))"
        End If
        Return "ISNULL(Product.SellingPrice,0)"
    End Function

    ''' <summary>
    ''' Chooses the quantity that is valued at selling price. With the bonus option on it uses the
    ''' full quantity, otherwise the charged quantity. For example, quantity 10, bonus 2 and price 5
    ''' give 50 with the option on and 40 with it off.
    ''' </summary>
    Private Function BuildSaleValueExpr(cn As SqlConnection) As String
        Dim saleQty As String = If(chkProfitWithBonus.Checked, BuildPurchaseUnitQtyExpr(cn), BuildChargedQtyExpr(cn))
        Return "(" & saleQty & " * " & BuildSellingPriceExpr(cn) & ")"
    End Function

    ''' <summary>
    ''' Builds the invoice-level amount added to item cost: VAT always, minus the invoice discount
    ''' only when that option is checked. For example, VAT 14 and discount 20 give -6 or 14. The
    ''' alias parameter lets the invoice query pass Stock and the details query pass st.
    ''' </summary>
    Private Function BuildInvoiceCostAdjustmentExpr(stockAlias As String) As String
        Dim adjustment As String = "ISNULL(" & stockAlias & ".VATAmt,0)"
        If chkProfitWithInvoiceDiscount.Checked Then
            adjustment &= " - ISNULL(" & stockAlias & ".Discount,0)"
        End If
        Return "(" & adjustment & ")"
    End Function

    ''' <summary>
    ''' Errors are shown rather than thrown, so a failing warehouse list does not stop the rest of
    ''' Reset. Value 0 means no warehouse filter, because BuildInvoicesTable filters only on ids
    ''' above 0.
    ''' </summary>
    Private Sub LoadWarehouseFilter()
        Try
            WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbWarehouse, cs, "")
            cmbWarehouse.SelectedValue = 0
        Catch ex As Exception
            MessageBox.Show(ex.Message, "مشتريات تفصيلي", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the supplier list into a local table whose first row is the "all" entry with ID 0.
    ''' BuildInvoicesTable treats that ID as no supplier filter.
    ''' </summary>
    Private Sub LoadSupplierFilter()
        Dim dt As New DataTable()
        dt.Columns.Add("ID", GetType(Integer))
        dt.Columns.Add("Name", GetType(String))
        dt.Rows.Add(0, "<< الكل >>")

        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand("SELECT ID, RTRIM(ISNULL(Name,'')) AS Name FROM dbo.Supplier ORDER BY Name", cn)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    While dr.Read()
                        dt.Rows.Add(SafeInt(dr("ID")), SafeString(dr("Name")))
                    End While
                End Using
            End Using
        End Using

        ' The DataSource is cleared before Items.Clear because a bound ComboBox does not allow its
        ' Items to be modified. Display and value members are set before rebinding.
        cmbSupplier.DataSource = Nothing
        cmbSupplier.Items.Clear()
        cmbSupplier.DisplayMember = "Name"
        cmbSupplier.ValueMember = "ID"
        cmbSupplier.DataSource = dt
        cmbSupplier.SelectedValue = 0
    End Sub

    ''' <summary>
    ''' Runs the invoice query with the current filters, binds the result, selects the first row and
    ''' loads its details, then refreshes the count and summary labels. A reversed date range is
    ''' rejected before any database work.
    ''' </summary>
    Private Sub LoadInvoices()
        If dtpTo.Value < dtpFrom.Value Then
            MessageBox.Show("تاريخ إلى يجب أن يكون أكبر من أو يساوي تاريخ من.", "مشتريات تفصيلي", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            dtpTo.Focus()
            Return
        End If

        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                Dim dt As DataTable = BuildInvoicesTable(cn)
                dgvInvoices.DataSource = dt
                ' The printed header describes the filters used for the rows just loaded.
                _printRangeText = BuildDateRangeText(dtpFrom.Value, dtpTo.Value)
                _printFilterSummary = BuildPrintFilterSummary()

                ' The first row is selected and its details are loaded explicitly, so the lower
                ' grid always matches the top row after a search. When nothing matched, the
                ' details grid gets an empty table with the same columns, so its headers remain
                ' visible.
                If dgvInvoices.Rows.Count > 0 Then
                    dgvInvoices.Rows(0).Selected = True
                    LoadSelectedInvoiceDetails()
                Else
                    dgvDetails.DataSource = CreateEmptyDetailsTable()
                End If

                lblInvoicesCount.Text = "عدد الفواتير : " & dgvInvoices.Rows.Count.ToString(_reportCulture)
                lblSummary.Text = BuildSummaryText(dt)
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "مشتريات تفصيلي", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Composes the invoice query from schema probes and filter controls. Every optional column is
    ''' checked first, and a constant is substituted when it is missing, so the same code runs
    ''' against older databases.
    ''' </summary>
    Private Function BuildInvoicesTable(cn As SqlConnection) As DataTable
        Dim dt As New DataTable()
        Dim hasCreatedAt As Boolean = ColumnExists(cn, "Stock", "CreatedAt")
        Dim hasStoreID As Boolean = ColumnExists(cn, "Stock", "StoreID")
        Dim hasStoreName As Boolean = ColumnExists(cn, "Stock", "StoreName")
        Dim hasItemsCount As Boolean = ColumnExists(cn, "Stock", "ItemsCount")
        Dim hasIsDeleted As Boolean = ColumnExists(cn, "Stock", "IsDeleted")
        Dim hasPurchaseSaveState As Boolean = ColumnExists(cn, "Stock", "PurchaseSaveState")
        Dim hasIsSuspended As Boolean = ColumnExists(cn, "Stock", "IsSuspended")
        Dim hasEmployeeSerial As Boolean = ColumnExists(cn, "Stock", "EmployeeSerial")

        ' The creation timestamp is used only when requested and present. Rows whose CreatedAt is
        ' null fall back to the document date.
        Dim dateExpr As String = If(chkCreatedAt.Checked AndAlso hasCreatedAt, "ISNULL(Stock.CreatedAt, Stock.[Date])", "Stock.[Date]")
        Dim itemsExpr As String = If(hasItemsCount, "ISNULL(Stock.ItemsCount,0)", "0")
        Dim storeIdExpr As String = If(hasStoreID, "ISNULL(Stock.StoreID,0)", "0")
        Dim storeNameExpr As String = If(hasStoreName, "RTRIM(ISNULL(Stock.StoreName,''))", "N''")
        Dim employeeExpr As String = If(hasEmployeeSerial, "RTRIM(ISNULL(Stock.EmployeeSerial,''))", "N''")
        Dim saveStateExpr As String
        ' The save state comes from PurchaseSaveState when set. When it is null, the state is
        ' derived from IsSuspended: 1 means suspended and anything else means saved. Databases
        ' with neither column treat every invoice as saved.
        If hasPurchaseSaveState Then
            saveStateExpr = "CASE WHEN Stock.PurchaseSaveState IS NULL THEN CASE WHEN ISNULL(Stock.IsSuspended,0)=1 THEN 1 ELSE 0 END ELSE Stock.PurchaseSaveState END"
        ElseIf hasIsSuspended Then
            saveStateExpr = "CASE WHEN ISNULL(Stock.IsSuspended,0)=1 THEN 1 ELSE 0 END"
        Else
            saveStateExpr = "0"
        End If

        ' Maps the state code to its caption. Any code other than suspended or incomplete,
        ' including unknown values, shows the saved caption.
        Dim stateTextExpr As String = "CASE " & saveStateExpr & "
    WHEN " & PurchaseSaveStateSuspended.ToString() & " THEN N'معلقة'
    WHEN " & PurchaseSaveStateIncomplete.ToString() & " THEN N'غير مكتملة'
    ELSE N'مباشرة'
 END"

        Dim whereParts As New List(Of String)
        ' The upper bound is exclusive but is passed as the picker value plus one second. For
        ' example, a To value of 18:30:00 becomes 18:30:01, so a purchase stamped exactly 18:30:00
        ' is still included.
        whereParts.Add(dateExpr & " >= @FromDate")
        whereParts.Add(dateExpr & " < @ToDate")
        If hasIsDeleted Then whereParts.Add("ISNULL(Stock.IsDeleted,0)=0")

        Dim selectedWarehouseId As Integer? = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
        If hasStoreID AndAlso selectedWarehouseId.HasValue AndAlso selectedWarehouseId.Value > 0 Then
            whereParts.Add("ISNULL(Stock.StoreID,0)=@StoreID")
        End If
        ' The indexes follow the item order in cmbPayment. The deferred option accepts both
        ' spellings of the deferred label, with and without the hamza, after trimming.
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
        ' The batch filter keeps an invoice when any of its lines has a matching barcode. The
        ' details grid still shows all lines of that invoice.
        If txtBatch.Text.Trim() <> "" Then
            whereParts.Add("EXISTS (SELECT 1 FROM dbo.Stock_Product sp WHERE sp.StockID=Stock.ST_ID AND RTRIM(ISNULL(sp.Barcode,'')) LIKE @BatchFilter)")
        End If

        ' When no state box is checked, all three states are used, so unchecking everything widens
        ' the result instead of emptying it. The IN list is built only from these integer
        ' constants.
        Dim states As New List(Of Integer)
        If chkSaved.Checked Then states.Add(PurchaseSaveStateSaved)
        If chkSuspended.Checked Then states.Add(PurchaseSaveStateSuspended)
        If chkIncomplete.Checked Then states.Add(PurchaseSaveStateIncomplete)
        If states.Count = 0 Then
            states.Add(PurchaseSaveStateSaved)
            states.Add(PurchaseSaveStateSuspended)
            states.Add(PurchaseSaveStateIncomplete)
        End If
        whereParts.Add(saveStateExpr & " IN (" & String.Join(",", states.Select(Function(x) x.ToString()).ToArray()) & ")")

        ' Called before the helper's SQL fragments are embedded in the query. The ppay alias used
        ' by the paid-status filter and the SELECT comes from the apply fragment inserted after
        ' the returns OUTER APPLY.
        SupplierPaymentAllocationHelper.EnsureSupplierPaymentAllocationSchema(cs)
        ' Remainders up to 0.005 count as paid, so rounding residue below half a cent does not
        ' leave an invoice marked unpaid.
        If cmbPaidStatus.SelectedIndex = 1 Then
            whereParts.Add("ppay.Remaining <= 0.005")
        ElseIf cmbPaidStatus.SelectedIndex = 2 Then
            whereParts.Add("ppay.Remaining > 0.005")
        End If

        ' Invoice profit is sale value minus items cost plus the VAT/discount adjustment. For
        ' example, SaleValue 1200, ItemsCost 1000, VAT 14 and discount 20 give cost 994 and profit
        ' 206 (17.17%) with the discount option on, or cost 1014 and profit 186 (15.50%) with it
        ' off.
        Dim saleValueExpr As String = BuildSaleValueExpr(cn)
        Dim costExpr As String = "(ISNULL(prof.ItemsCost,0) + " & BuildInvoiceCostAdjustmentExpr("Stock") & ")"
        Dim profitExpr As String = "(ISNULL(prof.SaleValue,0) - " & costExpr & ")"

        ' GrandTotal excludes PreviousDue, and NetTotal subtracts returns from that. For example,
        ' GrandTotal 1500, PreviousDue 300 and returns 200 give 1200 and 1000. Style 120 truncated
        ' to 16 characters yields a date with hours and minutes. The prof apply inner-joins
        ' Product, so lines whose product row is missing contribute neither sale value nor cost.
        Dim sql As String = "SELECT Stock.ST_ID,
        CAST(" & storeIdExpr & " AS INT) AS StoreID,
        CONVERT(NVARCHAR(16), CAST(" & dateExpr & " AS DATETIME), 120) AS PurchaseDate,
        " & storeNameExpr & " AS StoreName,
        RTRIM(ISNULL(Supplier.Name,'')) AS SupplierName,
        RTRIM(ISNULL(Stock.PurchaseType,'')) AS PurchaseType,
        " & itemsExpr & " AS ItemsCount,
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
        CAST(" & profitExpr & " AS DECIMAL(18,2)) AS Profit,
        CAST(CASE WHEN ISNULL(prof.SaleValue,0) <> 0 THEN " & profitExpr & " * 100.0 / prof.SaleValue ELSE 0 END AS DECIMAL(18,2)) AS ProfitPer,
        RTRIM(ISNULL(Stock.InvoiceNo,'')) AS InvoiceNo,
        " & employeeExpr & " AS EmployeeSerial,
        " & stateTextExpr & " AS StateText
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
WHERE " & String.Join(" AND ", whereParts.ToArray()) & "
ORDER BY " & dateExpr & " DESC, Stock.ST_ID DESC"

        ' Each optional parameter is added under exactly the same condition as its WHERE fragment
        ' above. If one side changes without the other, the query either references an undeclared
        ' parameter or sends an unused one. The LIKE values are wrapped in % for substring
        ' matching.
        Using cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@FromDate", dtpFrom.Value)
            cmd.Parameters.AddWithValue("@ToDate", dtpTo.Value.AddSeconds(1))
            If hasStoreID AndAlso selectedWarehouseId.HasValue AndAlso selectedWarehouseId.Value > 0 Then
                cmd.Parameters.AddWithValue("@StoreID", selectedWarehouseId.Value)
            End If
            If cmbSupplier.SelectedValue IsNot Nothing AndAlso SafeInt(cmbSupplier.SelectedValue) > 0 Then
                cmd.Parameters.AddWithValue("@SupplierID", SafeInt(cmbSupplier.SelectedValue))
            End If
            If txtSerial.Text.Trim() <> "" Then cmd.Parameters.AddWithValue("@SerialFilter", "%" & txtSerial.Text.Trim() & "%")
            If txtInvoiceNo.Text.Trim() <> "" Then cmd.Parameters.AddWithValue("@InvoiceNoFilter", "%" & txtInvoiceNo.Text.Trim() & "%")
            If txtBatch.Text.Trim() <> "" Then cmd.Parameters.AddWithValue("@BatchFilter", "%" & txtBatch.Text.Trim() & "%")

            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using

        Return dt
    End Function

    ''' <summary>
    ''' Loads the lower grid for the first selected invoice row. With no binding, no selection or a
    ''' non-positive serial, it shows an empty table instead of querying.
    ''' </summary>
    Private Sub LoadSelectedInvoiceDetails()
        If dgvInvoices.DataSource Is Nothing OrElse dgvInvoices.SelectedRows.Count = 0 Then
            dgvDetails.DataSource = CreateEmptyDetailsTable()
            Exit Sub
        End If

        Dim purchaseId As Integer = SafeInt(dgvInvoices.SelectedRows(0).Cells("ST_ID").Value)
        If purchaseId <= 0 Then
            dgvDetails.DataSource = CreateEmptyDetailsTable()
            Exit Sub
        End If

        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                ' The invoice's warehouse comes from the hidden StoreID cell. A missing column or
                ' selection yields Nothing, which SafeInt turns into 0.
                dgvDetails.DataSource = BuildDetailsTable(cn, purchaseId, SafeInt(GetCurrentInvoiceCellValue("StoreID")))
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "مشتريات تفصيلي", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one row per purchase line of a single invoice. Line-level price, discount and VAT
    ''' fall back to the product's values when the line column is missing or null. Callers: the
    ''' details grid and BuildPrintLines, once per printed invoice.
    ''' </summary>
    Private Function BuildDetailsTable(cn As SqlConnection, purchaseId As Integer, warehouseId As Integer) As DataTable
        Dim dt As New DataTable()

        Dim hasSellingPrice As Boolean = ColumnExists(cn, "Stock_Product", "SellingPrice")
        Dim hasBonusQty As Boolean = ColumnExists(cn, "Stock_Product", "BonusQty")
        Dim hasDiscountPer As Boolean = ColumnExists(cn, "Stock_Product", "DiscountPer")
        Dim hasVATPer As Boolean = ColumnExists(cn, "Stock_Product", "VATPer")
        Dim hasExpiryDate As Boolean = ColumnExists(cn, "Stock_Product", "ExpiryDate")
        Dim hasUnitName As Boolean = ColumnExists(cn, "Stock_Product", "UnitName")
        Dim hasUnitQty As Boolean = ColumnExists(cn, "Stock_Product", "UnitQty")
        Dim hasStoreID As Boolean = ColumnExists(cn, "Stock", "StoreID")
        Dim hasStockMovement As Boolean = TableExists(cn, "StockMovement")
        Dim hasCompaniesVendor As Boolean = TableExists(cn, "Companies_Vendor")
        Dim hasProductProducerCompany As Boolean = ColumnExists(cn, "Product", "ProducerCompanyID")

        Dim companyIdColumn As String = ""
        Dim companyNameColumn As String = ""
        If hasCompaniesVendor Then ResolveCompanyVendorColumns(cn, companyIdColumn, companyNameColumn)

        Dim sellingPriceExpr As String = If(hasSellingPrice, "ISNULL(sp.SellingPrice, Product.SellingPrice)", "ISNULL(Product.SellingPrice,0)")
        Dim bonusQtyExpr As String = If(hasBonusQty, "ISNULL(sp.BonusQty,0)", "0")
        Dim discountLinePerExpr As String = If(hasDiscountPer, "ISNULL(sp.DiscountPer, Product.Discount)", "ISNULL(Product.Discount,0)")
        Dim vatPerExpr As String = If(hasVATPer, "ISNULL(sp.VATPer, Product.VAT)", "ISNULL(Product.VAT,0)")
        Dim expiryDateExpr As String = If(hasExpiryDate, "CONVERT(NVARCHAR(10), sp.ExpiryDate, 111)", "N''")
        Dim unitNameExpr As String = If(hasUnitName, "RTRIM(ISNULL(sp.UnitName,N''))", "N''")
        Dim chargedQtyExpr As String = BuildChargedQtyExpr(cn)
        Dim saleValueExpr As String = BuildSaleValueExpr(cn)
        Dim totalCostExpr As String = "(ISNULL(sp.TotalAmount,0) + CASE WHEN ISNULL(tot.ItemsCost,0) <> 0 THEN ISNULL(sp.TotalAmount,0) / tot.ItemsCost * " & BuildInvoiceCostAdjustmentExpr("st") & " ELSE 0 END)"
        Dim profitExpr As String = "(" & saleValueExpr & " - " & totalCostExpr & ")"

        Dim currentBalanceExpr As String = "CAST(0 AS DECIMAL(18,2))"
        ' The current balance sums the signed movement quantities of the product over all its
        ' movement rows, then divides by the large-unit factor expression the helper builds
        ' against the Product alias. Without the movement table it is zero.
        If hasStockMovement Then
            currentBalanceExpr = "ISNULL((SELECT SUM(ISNULL(sm.SignedQty,0)) FROM dbo.StockMovement sm WHERE sm.ProductID = sp.ProductID),0) / " & ProductUnitHelper.BuildLargeUnitFactorSql(cn, "Product")
        End If

        Dim companiesJoinPart As String = ""
        Dim companyNameExpr As String = "N''"
        ' The company name is joined only when Product has a producer reference and both vendor
        ' key and name columns were resolved. Otherwise an empty name is returned without a join.
        If hasCompaniesVendor Then
            If hasProductProducerCompany AndAlso companyIdColumn <> "" AndAlso companyNameColumn <> "" Then
                companiesJoinPart = " LEFT JOIN dbo.Companies_Vendor cv ON cv." & companyIdColumn & " = Product.ProducerCompanyID "
                companyNameExpr = "RTRIM(ISNULL(cv." & companyNameColumn & ",N''))"
            End If
        End If

        Dim returnJoinPart As String = ""
        Dim sql As String
        ' Returns are matched to a purchase line by invoice and product, and also by barcode and
        ' expiry date when both sides have those columns. This way the same product bought in two
        ' batches gets separate return totals. Expiry dates compare as yyyymmdd text, with null
        ' matching null through the empty string.
        If TableExists(cn, "PurchaseReturn_Join") Then
            Dim hasBarcode As Boolean = ColumnExists(cn, "PurchaseReturn_Join", "Barcode")
            Dim hasExpiryDate2 As Boolean = ColumnExists(cn, "PurchaseReturn_Join", "ExpiryDate")
            Dim barcodeCondition As String = If(hasBarcode, "AND RTRIM(ISNULL(prj.Barcode,'')) = RTRIM(ISNULL(sp.Barcode,'')) ", "")
            Dim expiryCondition As String = If(hasExpiryDate2 AndAlso hasExpiryDate, "AND ISNULL(CONVERT(NVARCHAR(10), prj.ExpiryDate, 112),'') = ISNULL(CONVERT(NVARCHAR(10), sp.ExpiryDate, 112),'') ", "")
            returnJoinPart = " OUTER APPLY ( SELECT SUM(ISNULL(prj.ReturnQty,0)) AS ReturnQty, SUM(ISNULL(prj.TotalAmount,0)) AS ReturnCost " &
                             " FROM dbo.PurchaseReturn pr " &
                             " INNER JOIN dbo.PurchaseReturn_Join prj ON prj.PurchaseReturnID = pr.PR_ID " &
                             " WHERE pr.PurchaseID = st.ST_ID AND prj.ProductID = sp.ProductID " &
                             barcodeCondition & expiryCondition & " ) ret "
        Else
            returnJoinPart = " OUTER APPLY (SELECT CAST(0 AS DECIMAL(18,2)) AS ReturnQty, CAST(0 AS DECIMAL(18,2)) AS ReturnCost) ret "
        End If

        ' Qty is the charged quantity and BonusQty is shown separately. RowNo uses the same SP_ID
        ' order as the final ORDER BY, so numbering follows the output order.
        sql = "SELECT ROW_NUMBER() OVER (ORDER BY sp.SP_ID) AS RowNo,
        RTRIM(ISNULL(Product.ProductCode,N'')) AS ProductCode,
        RTRIM(ISNULL(Product.ProductName,N'')) AS ProductName,
        CAST(" & chargedQtyExpr & " AS DECIMAL(18,2)) AS Qty,
        CAST(" & bonusQtyExpr & " AS DECIMAL(18,2)) AS BonusQty,
        " & unitNameExpr & " AS UnitName,
        " & expiryDateExpr & " AS ExpiryDate,
        RTRIM(ISNULL(sp.Barcode,N'')) AS BatchNo,
        CAST(" & sellingPriceExpr & " AS DECIMAL(18,2)) AS SellingPrice,
        CAST(ISNULL(sp.Price,0) AS DECIMAL(18,2)) AS PurchasePrice,
        CAST(" & vatPerExpr & " AS DECIMAL(18,2)) AS VATPer,
        CAST(" & discountLinePerExpr & " AS DECIMAL(18,2)) AS DiscountPer,
        CAST(" & currentBalanceExpr & " AS DECIMAL(18,2)) AS CurrentBalance,
        " & companyNameExpr & " AS CompanyName,
        CAST(ISNULL(ret.ReturnQty,0) AS DECIMAL(18,2)) AS ReturnQty,
        CAST(ISNULL(ret.ReturnCost,0) AS DECIMAL(18,2)) AS ReturnCost,
        CAST(ISNULL(sp.TotalAmount,0) AS DECIMAL(18,2)) AS TotalAmount,
        CAST(" & saleValueExpr & " AS DECIMAL(18,2)) AS SaleValue,
        CAST(" & profitExpr & " AS DECIMAL(18,2)) AS Profit,
        CAST(CASE WHEN " & saleValueExpr & " <> 0 THEN " & profitExpr & " * 100.0 / " & saleValueExpr & " ELSE 0 END AS DECIMAL(18,2)) AS ProfitPer
FROM dbo.Stock st
INNER JOIN dbo.Stock_Product sp ON sp.StockID = st.ST_ID
INNER JOIN dbo.Product ON Product.PID = sp.ProductID
OUTER APPLY (SELECT SUM(ISNULL(x.TotalAmount,0)) AS ItemsCost FROM dbo.Stock_Product x WHERE x.StockID = st.ST_ID) tot
" & companiesJoinPart & "
" & returnJoinPart & "
WHERE st.ST_ID = @PurchaseID
ORDER BY sp.SP_ID"

        Using cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@PurchaseID", purchaseId)
            If hasStoreID Then cmd.Parameters.AddWithValue("@WarehouseID", warehouseId)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using

        Return dt
    End Function

    ''' <summary>
    ''' Creates a zero-row table whose columns are named after the details grid's data properties,
    ''' so binding it keeps the headers without querying. All its columns are string-typed.
    ''' </summary>
    Private Function CreateEmptyDetailsTable() As DataTable
        Dim dt As New DataTable()
        For Each column As DataGridViewColumn In dgvDetails.Columns
            dt.Columns.Add(column.DataPropertyName)
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Returns Nothing when nothing is selected or the column is absent, instead of throwing.
    ''' </summary>
    Private Function GetCurrentInvoiceCellValue(columnName As String) As Object
        If dgvInvoices.SelectedRows.Count = 0 OrElse Not dgvInvoices.Columns.Contains(columnName) Then
            Return Nothing
        End If
        Return dgvInvoices.SelectedRows(0).Cells(columnName).Value
    End Function

    ''' <summary>
    ''' Totals come from the already-loaded table, not a new query. The profit percentage is
    ''' recomputed from the summed profit and sale value rather than averaged. For example, 100/1000
    ''' and 50/200 give 150/1200 = 12.5%, not 17.5%.
    ''' </summary>
    Private Function BuildSummaryText(table As DataTable) As String
        If table Is Nothing OrElse table.Rows.Count = 0 Then Return "لا توجد بيانات."

        Dim grandTotal As Decimal = table.AsEnumerable().Sum(Function(r) SafeDecimal(r("GrandTotal")))
        Dim returnTotal As Decimal = table.AsEnumerable().Sum(Function(r) SafeDecimal(r("ReturnTotal")))
        Dim netTotal As Decimal = table.AsEnumerable().Sum(Function(r) SafeDecimal(r("NetTotal")))
        Dim saleValue As Decimal = table.AsEnumerable().Sum(Function(r) SafeDecimal(r("SaleValue")))
        Dim profit As Decimal = table.AsEnumerable().Sum(Function(r) SafeDecimal(r("Profit")))

        Return "إجمالي الفواتير: " & FormatAmount(grandTotal) &
               " | إجمالي المرتجع: " & FormatAmount(returnTotal) &
               " | الصافي: " & FormatAmount(netTotal) &
               " | إجمالي الربح: " & FormatAmount(profit) &
               " | نسبة الربح: " & FormatAmount(CalcProfitPer(profit, saleValue)) & "%"
    End Function

    ''' <summary>
    ''' A zero sale value yields 0 instead of a division error.
    ''' </summary>
    Private Function CalcProfitPer(profit As Decimal, saleValue As Decimal) As Decimal
        If saleValue = 0D Then Return 0D
        Return (profit * 100D) / saleValue
    End Function

    ''' <summary>
    ''' Reads the report print mode from company settings: 0 only explains that printing is
    ''' disabled, 2 prints directly to the configured printer, and every other value opens the
    ''' preview.
    ''' </summary>
    Private Sub ExecuteConfiguredReportPrint()
        Dim snapshot As CompanySettingsSnapshot = GetCurrentCompanySettingsSnapshot()
        Dim printMode As Integer = CompanySettingsHelper.NormalizeSalesPrintMode(snapshot.ReportPrintMode)
        Dim printerName As String = If(snapshot.ReportPrinterName, "").Trim()
        Select Case printMode
            Case 0
                MessageBox.Show("إعداد طباعة التقارير في شاشة الشركة مضبوط على عدم الطباعة.", "مشتريات تفصيلي", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case 2
                PrintReportDirect(printerName)
            Case Else
                ShowReportPreview(printerName)
        End Select
    End Sub

    ''' <summary>
    ''' The shared document's controller is swapped for a preview controller for the duration of the
    ''' dialog, so CreateReportPreviewForm can read rendered page info from it. The Finally restores
    ''' whatever controller was there before.
    ''' </summary>
    Private Sub ShowReportPreview(Optional printerName As String = "")
        If Not PrepareReportPrintData() Then Return
        ApplyConfiguredReportPrinter(printerName)

        Dim originalPrintController As PrintController = _reportPrintDocument.PrintController
        _reportPrintDocument.PrintController = New PreviewPrintController()
        Try
            Using previewForm As Form = CreateReportPreviewForm()
                previewForm.ShowDialog(Me)
            End Using
        Finally
            _reportPrintDocument.PrintController = originalPrintController
        End Try
    End Sub

    ''' <summary>
    ''' Builds a single-page preview window with page navigation and zoom. pageCount is captured by
    ''' the lambdas below and is updated after each render.
    ''' </summary>
    Private Function CreateReportPreviewForm() As Form
        Dim previewForm As New Form()
        Dim topPanel As New Panel()
        Dim btnPrevPage As New Button()
        Dim btnNextPage As New Button()
        Dim btnZoomIn As New Button()
        Dim btnZoomOut As New Button()
        Dim btnClosePreview As New Button()
        Dim lblPageState As New Label()
        Dim lblHint As New Label()
        Dim previewControl As New PrintPreviewControl()
        Dim previewPrintController As PreviewPrintController = TryCast(_reportPrintDocument.PrintController, PreviewPrintController)
        Dim pageCount As Integer = 1

        previewForm.Text = "معاينة تقرير المشتريات التفصيلي"
        previewForm.StartPosition = FormStartPosition.CenterParent
        previewForm.WindowState = FormWindowState.Maximized
        ' The preview is left-to-right so the rendered page is not mirrored. The right-docked
        ' buttons, added last-first, end up in the order page label, <, >, +, - from left to
        ' right.
        previewForm.RightToLeft = RightToLeft.No
        previewForm.RightToLeftLayout = False
        previewForm.BackColor = Color.Gainsboro
        previewForm.Font = New Font("Tahoma", 9, FontStyle.Bold)

        topPanel.Dock = DockStyle.Top
        topPanel.Height = 48
        topPanel.Padding = New Padding(10, 8, 10, 8)
        topPanel.BackColor = Color.WhiteSmoke

        btnClosePreview.Text = "إغلاق"
        btnClosePreview.Width = 88
        btnClosePreview.Dock = DockStyle.Left
        btnClosePreview.BackColor = Color.White
        btnClosePreview.FlatStyle = FlatStyle.Popup
        AddHandler btnClosePreview.Click, Sub()
                                              previewForm.Close()
                                          End Sub

        btnZoomOut.Text = "-"
        btnZoomOut.Width = 46
        btnZoomOut.Dock = DockStyle.Right
        btnZoomOut.BackColor = Color.White
        btnZoomOut.FlatStyle = FlatStyle.Popup

        btnZoomIn.Text = "+"
        btnZoomIn.Width = 46
        btnZoomIn.Dock = DockStyle.Right
        btnZoomIn.BackColor = Color.White
        btnZoomIn.FlatStyle = FlatStyle.Popup

        btnNextPage.Text = ">"
        btnNextPage.Width = 46
        btnNextPage.Dock = DockStyle.Right
        btnNextPage.BackColor = Color.White
        btnNextPage.FlatStyle = FlatStyle.Popup

        btnPrevPage.Text = "<"
        btnPrevPage.Width = 46
        btnPrevPage.Dock = DockStyle.Right
        btnPrevPage.BackColor = Color.White
        btnPrevPage.FlatStyle = FlatStyle.Popup

        lblPageState.Width = 120
        lblPageState.Dock = DockStyle.Right
        lblPageState.TextAlign = ContentAlignment.MiddleCenter
        lblPageState.ForeColor = Color.DarkSlateGray

        lblHint.Dock = DockStyle.Fill
        lblHint.TextAlign = ContentAlignment.MiddleCenter
        lblHint.ForeColor = Color.DarkSlateGray
        lblHint.Text = "معاينة صفحة واحدة بعرض مناسب"

        previewControl.Dock = DockStyle.Fill
        previewControl.Document = _reportPrintDocument
        previewControl.UseAntiAlias = False
        previewControl.Rows = 1
        previewControl.Columns = 1
        previewControl.AutoZoom = True
        previewControl.StartPage = 0

        ' Clamps the count to at least one and shows a 1-based page number. The buttons are
        ' disabled at the ends; for example, with 3 pages and StartPage 2 the label reads 3 / 3
        ' and Next is disabled.
        Dim updatePageState As Action =
            Sub()
                If pageCount < 1 Then pageCount = 1
                lblPageState.Text = "صفحة " & (previewControl.StartPage + 1).ToString() & " / " & pageCount.ToString()
                btnPrevPage.Enabled = previewControl.StartPage > 0
                btnNextPage.Enabled = previewControl.StartPage < pageCount - 1
            End Sub

        ' InvalidatePreview makes the control regenerate its own pages. The extra Print call
        ' renders through the captured preview controller, and BeginPrint resets the line cursor,
        ' so each render starts again at the first line.
        Dim refreshPreviewMetrics As Action =
            Sub()
                previewControl.AutoZoom = True
                previewControl.InvalidatePreview()

                If previewPrintController IsNot Nothing Then
                    Try
                        ' The document is rendered once through this controller, and the page
                        ' count is read from the pages it produced. A failure here falls back to a
                        ' single page.
                        _reportPrintDocument.Print()
                        Dim pageInfo As PreviewPageInfo() = previewPrintController.GetPreviewPageInfo()
                        pageCount = If(pageInfo IsNot Nothing AndAlso pageInfo.Length > 0, pageInfo.Length, 1)
                    Catch
                        pageCount = 1
                    End Try
                Else
                    pageCount = 1
                End If

                updatePageState()
            End Sub

        ' Page metrics are computed after the form is shown, when the preview control has a size
        ' to fit.
        AddHandler previewForm.Shown, Sub()
                                          refreshPreviewMetrics()
                                      End Sub
        ' Manual zoom turns off auto-zoom so the value sticks, and moves in steps of 0.1 within
        ' 0.3 to 2.0.
        AddHandler btnZoomIn.Click, Sub()
                                        previewControl.AutoZoom = False
                                        previewControl.Zoom = Math.Min(previewControl.Zoom + 0.1, 2.0)
                                    End Sub
        AddHandler btnZoomOut.Click, Sub()
                                         previewControl.AutoZoom = False
                                         previewControl.Zoom = Math.Max(previewControl.Zoom - 0.1, 0.3)
                                     End Sub
        AddHandler btnPrevPage.Click, Sub()
                                          If previewControl.StartPage > 0 Then
                                              previewControl.StartPage -= 1
                                              updatePageState()
                                          End If
                                      End Sub
        AddHandler btnNextPage.Click, Sub()
                                          If previewControl.StartPage < pageCount - 1 Then
                                              previewControl.StartPage += 1
                                              updatePageState()
                                          End If
                                      End Sub

        topPanel.Controls.Add(lblHint)
        topPanel.Controls.Add(lblPageState)
        topPanel.Controls.Add(btnPrevPage)
        topPanel.Controls.Add(btnNextPage)
        topPanel.Controls.Add(btnZoomIn)
        topPanel.Controls.Add(btnZoomOut)
        topPanel.Controls.Add(btnClosePreview)
        previewForm.Controls.Add(previewControl)
        previewForm.Controls.Add(topPanel)
        Return previewForm
    End Function

    ''' <summary>
    ''' Prints without a dialog. StandardPrintController shows no progress window. An invalid
    ''' printer is reported by throwing into the same catch that shows the other print errors.
    ''' </summary>
    Private Sub PrintReportDirect(Optional printerName As String = "")
        If Not PrepareReportPrintData() Then Return

        Try
            ApplyConfiguredReportPrinter(printerName)
            _reportPrintDocument.PrintController = New StandardPrintController()
            If Not _reportPrintDocument.PrinterSettings.IsValid Then
                Throw New InvalidOperationException("لا توجد طابعة افتراضية متاحة حالياً.")
            End If
            _reportPrintDocument.Print()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "مشتريات تفصيلي", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the print lines from the invoices currently bound to the grid, not from a new
    ''' invoice query. It returns False after showing a message when there is nothing to print or
    ''' the detail queries fail. The print time is stamped only after a successful build.
    ''' </summary>
    Private Function PrepareReportPrintData() As Boolean
        Dim invoicesTable As DataTable = TryCast(dgvInvoices.DataSource, DataTable)
        If invoicesTable Is Nothing OrElse invoicesTable.Rows.Count = 0 Then
            MessageBox.Show("لا توجد بيانات للطباعة.", "مشتريات تفصيلي", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                _printLines = BuildPrintLines(cn, invoicesTable)
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "مشتريات تفصيلي", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        If _printLines.Count = 0 Then
            MessageBox.Show("لا توجد بيانات للطباعة.", "مشتريات تفصيلي", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        _printedAt = DateTime.Now
        Return True
    End Function

    ''' <summary>
    ''' Produces, for each invoice, a header, a column header, its detail rows and a footer,
    ''' followed by a single grand-total line. PrintPage draws this sequence in order. Each
    ''' invoice's lines are queried again through BuildDetailsTable on the shared connection.
    ''' </summary>
    Private Function BuildPrintLines(cn As SqlConnection, invoicesTable As DataTable) As List(Of PurchaseDetailPrintLine)
        Dim lines As New List(Of PurchaseDetailPrintLine)()

        For Each invoiceRow As DataRow In invoicesTable.AsEnumerable()
            Dim purchaseId As Integer = SafeInt(invoiceRow("ST_ID"))
            Dim warehouseId As Integer = SafeInt(invoiceRow("StoreID"))
            ' Rows without a positive serial are skipped entirely, so they appear in neither the
            ' body nor the per-invoice lines.
            If purchaseId <= 0 Then Continue For

            lines.Add(New PurchaseDetailPrintLine With {
                .LineType = PurchaseDetailPrintLineType.InvoiceHeader,
                .PurchaseId = purchaseId,
                .PurchaseDate = SafeString(invoiceRow("PurchaseDate")),
                .StoreName = SafeString(invoiceRow("StoreName")),
                .SupplierName = SafeString(invoiceRow("SupplierName")),
                .PurchaseType = NormalizePaymentType(SafeString(invoiceRow("PurchaseType"))),
                .ItemsCount = SafeInt(invoiceRow("ItemsCount")),
                .GrandTotal = SafeDecimal(invoiceRow("GrandTotal")),
                .ReturnTotal = SafeDecimal(invoiceRow("ReturnTotal")),
                .DiscountAmount = SafeDecimal(invoiceRow("DiscountAmount")),
                .DiscountPer = SafeDecimal(invoiceRow("DiscountPer")),
                .Expenses = SafeDecimal(invoiceRow("Expenses")),
                .NetTotal = SafeDecimal(invoiceRow("NetTotal")),
                .InvoiceNo = SafeString(invoiceRow("InvoiceNo")),
                .EmployeeName = SafeString(invoiceRow("EmployeeSerial"))
            })

            lines.Add(New PurchaseDetailPrintLine With {
                .LineType = PurchaseDetailPrintLineType.DetailHeader
            })

            Dim detailsTable As DataTable = BuildDetailsTable(cn, purchaseId, warehouseId)

            For Each detailRow As DataRow In detailsTable.Rows
                lines.Add(New PurchaseDetailPrintLine With {
                    .LineType = PurchaseDetailPrintLineType.DetailRow,
                    .ProductCode = SafeString(detailRow("ProductCode")),
                    .ProductName = SafeString(detailRow("ProductName")),
                    .Qty = SafeDecimal(detailRow("Qty")),
                    .BonusQty = SafeDecimal(detailRow("BonusQty")),
                    .UnitName = SafeString(detailRow("UnitName")),
                    .ExpiryDate = SafeString(detailRow("ExpiryDate")),
                    .BatchNo = SafeString(detailRow("BatchNo")),
                    .SellingPrice = SafeDecimal(detailRow("SellingPrice")),
                    .PurchasePrice = SafeDecimal(detailRow("PurchasePrice")),
                    .VATPer = SafeDecimal(detailRow("VATPer")),
                    .DiscountLinePer = SafeDecimal(detailRow("DiscountPer")),
                    .ReturnCost = SafeDecimal(detailRow("ReturnCost")),
                    .TotalAmount = SafeDecimal(detailRow("TotalAmount")),
                    .SaleValue = SafeDecimal(detailRow("SaleValue")),
                    .Profit = SafeDecimal(detailRow("Profit")),
                    .ProfitPer = SafeDecimal(detailRow("ProfitPer"))
                })
            Next

            lines.Add(New PurchaseDetailPrintLine With {
                .LineType = PurchaseDetailPrintLineType.InvoiceFooter,
                .ItemsCount = SafeInt(invoiceRow("ItemsCount")),
                .GrandTotal = SafeDecimal(invoiceRow("GrandTotal")),
                .ReturnTotal = SafeDecimal(invoiceRow("ReturnTotal")),
                .DiscountAmount = SafeDecimal(invoiceRow("DiscountAmount")),
                .Expenses = SafeDecimal(invoiceRow("Expenses")),
                .NetTotal = SafeDecimal(invoiceRow("NetTotal")),
                .SaleValue = SafeDecimal(invoiceRow("SaleValue")),
                .Profit = SafeDecimal(invoiceRow("Profit")),
                .ProfitPer = SafeDecimal(invoiceRow("ProfitPer")),
                .PaidAmount = SafeDecimal(invoiceRow("PaidAmount")),
                .RemainingAmount = SafeDecimal(invoiceRow("RemainingAmount")),
                .PaymentStatus = SafeString(invoiceRow("PaymentStatus"))
            })
        Next

        ' A grand total is appended only if at least one invoice produced lines. Its ItemsCount
        ' holds the number of invoice rows, which DrawGrandTotalLine labels as the invoice count.
        If lines.Count > 0 Then
            Dim grandSaleValue As Decimal = invoicesTable.AsEnumerable().Sum(Function(r) SafeDecimal(r("SaleValue")))
            Dim grandProfit As Decimal = invoicesTable.AsEnumerable().Sum(Function(r) SafeDecimal(r("Profit")))

            lines.Add(New PurchaseDetailPrintLine With {
                .LineType = PurchaseDetailPrintLineType.GrandTotal,
                .ItemsCount = invoicesTable.Rows.Count,
                .GrandTotal = invoicesTable.AsEnumerable().Sum(Function(r) SafeDecimal(r("GrandTotal"))),
                .ReturnTotal = invoicesTable.AsEnumerable().Sum(Function(r) SafeDecimal(r("ReturnTotal"))),
                .DiscountAmount = invoicesTable.AsEnumerable().Sum(Function(r) SafeDecimal(r("DiscountAmount"))),
                .NetTotal = invoicesTable.AsEnumerable().Sum(Function(r) SafeDecimal(r("NetTotal"))),
                .PaidAmount = invoicesTable.AsEnumerable().Sum(Function(r) SafeDecimal(r("PaidAmount"))),
                .RemainingAmount = invoicesTable.AsEnumerable().Sum(Function(r) SafeDecimal(r("RemainingAmount"))),
                .SaleValue = grandSaleValue,
                .Profit = grandProfit,
                .ProfitPer = CalcProfitPer(grandProfit, grandSaleValue)
            })
        End If

        Return lines
    End Function

    ''' <summary>
    ''' Runs at the start of every render, both preview and print, so each one paginates from the
    ''' first line and page 1.
    ''' </summary>
    Private Sub ReportPrintDocument_BeginPrint(sender As Object, e As PrintEventArgs)
        _printLineIndex = 0
        _printPageNumber = 0
    End Sub

    ''' <summary>
    ''' Draws the header on every page, then as many lines as fit. A line that would cross 24 units
    ''' above the bottom margin ends the page without advancing the index, so the next page starts
    ''' with that same line. When the margins are empty, the page bounds inset by 18 are used
    ''' instead.
    ''' </summary>
    Private Sub ReportPrintDocument_PrintPage(sender As Object, e As PrintPageEventArgs)
        _printPageNumber += 1
        e.Graphics.Clear(Color.White)
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        e.Graphics.SmoothingMode = SmoothingMode.HighQuality

        Dim bounds As RectangleF = e.MarginBounds
        If bounds.Width <= 0 OrElse bounds.Height <= 0 Then
            bounds = New RectangleF(e.PageBounds.Left + 18, e.PageBounds.Top + 18, e.PageBounds.Width - 36, e.PageBounds.Height - 36)
        End If

        Dim currentY As Single = bounds.Top
        currentY = DrawPrintHeader(e.Graphics, bounds, currentY)

        While _printLineIndex < _printLines.Count
            Dim line As PurchaseDetailPrintLine = _printLines(_printLineIndex)
            Dim rowHeight As Single = GetPrintLineHeight(line)

            If currentY + rowHeight > bounds.Bottom - 24 Then
                DrawPrintFooter(e.Graphics, bounds)
                e.HasMorePages = True
                Exit Sub
            End If

            DrawPrintLine(e.Graphics, bounds, currentY, line)
            currentY += rowHeight
            _printLineIndex += 1
        End While

        DrawPrintFooter(e.Graphics, bounds)
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Draws the title band, the date range captured at load time, and the filter summary with the
    ''' print time. It returns the next free y position, 78 units below the start.
    ''' </summary>
    Private Function DrawPrintHeader(graphics As Graphics, bounds As RectangleF, y As Single) As Single
        Using titleFont As New Font("Tahoma", 15, FontStyle.Bold)
            Using infoFont As New Font("Tahoma", 9, FontStyle.Bold)
                Using subInfoFont As New Font("Tahoma", 8, FontStyle.Regular)
                    Using headerBrush As New SolidBrush(Color.FromArgb(46, 84, 84))
                        Using textBrush As New SolidBrush(Color.White)
                            Dim titleRect As New RectangleF(bounds.Left, y, bounds.Width, 28)
                            graphics.FillRectangle(headerBrush, titleRect)
                            graphics.DrawRectangle(Pens.Gray, Rectangle.Round(titleRect))
                            graphics.DrawString("المشتريات التفصيلي", titleFont, textBrush, titleRect, CreateCenteredFormat())

                            y += 34

                            Dim dateRangeText As String = _printRangeText
                            graphics.DrawString(dateRangeText, infoFont, Brushes.Black, New RectangleF(bounds.Left, y, bounds.Width, 18), CreateCenteredRtlFormat())
                            y += 20

                            graphics.DrawString(_printFilterSummary & "    |    وقت الطباعة: " & _printedAt.ToString("yyyy/MM/dd HH:mm", _reportCulture), subInfoFont, Brushes.Black, New RectangleF(bounds.Left, y, bounds.Width, 18), CreateRightAlignedFormat())
                            y += 24
                        End Using
                    End Using
                End Using
            End Using
        End Using

        Return y
    End Function

    ''' <summary>
    ''' Uses the combo boxes' display texts and adds text filters only when non-empty. LoadInvoices
    ''' stores the result so the printout describes the loaded rows.
    ''' </summary>
    Private Function BuildPrintFilterSummary() As String
        Dim parts As New List(Of String) From {
            "المخزن: " & GetComboText(cmbWarehouse),
            "طريقة السداد: " & GetComboText(cmbPayment),
            "المورد: " & GetComboText(cmbSupplier),
            "الحالة: " & GetSelectedStateCaption(),
            "حالة السداد: " & GetComboText(cmbPaidStatus)
        }

        If txtSerial.Text.Trim() <> "" Then parts.Add("مسلسل: " & txtSerial.Text.Trim())
        If txtInvoiceNo.Text.Trim() <> "" Then parts.Add("فاتورة المورد: " & txtInvoiceNo.Text.Trim())
        If txtBatch.Text.Trim() <> "" Then parts.Add("تشغيلة/باركود: " & txtBatch.Text.Trim())

        Return String.Join("    |    ", parts.ToArray())
    End Function

    ''' <summary>
    ''' When no state is checked, the caption reads as all states, mirroring the query's fallback to
    ''' all three codes.
    ''' </summary>
    Private Function GetSelectedStateCaption() As String
        Dim states As New List(Of String)
        If chkSaved.Checked Then states.Add("مباشرة")
        If chkSuspended.Checked Then states.Add("معلقة")
        If chkIncomplete.Checked Then states.Add("غير مكتملة")
        If states.Count = 0 Then states.Add("الكل")
        Return String.Join(" - ", states.ToArray())
    End Function

    ''' <summary>
    ''' Dispatches on the line kind. Each drawer must fill exactly the height GetPrintLineHeight
    ''' reports, or lines overlap or leave gaps.
    ''' </summary>
    Private Sub DrawPrintLine(graphics As Graphics, bounds As RectangleF, y As Single, line As PurchaseDetailPrintLine)
        Select Case line.LineType
            Case PurchaseDetailPrintLineType.InvoiceHeader
                DrawInvoiceHeaderLine(graphics, bounds, y, line)
            Case PurchaseDetailPrintLineType.DetailHeader
                DrawDetailHeaderLine(graphics, bounds, y)
            Case PurchaseDetailPrintLineType.DetailRow
                DrawDetailRowLine(graphics, bounds, y, line)
            Case PurchaseDetailPrintLineType.InvoiceFooter
                DrawInvoiceFooterLine(graphics, bounds, y, line)
            Case PurchaseDetailPrintLineType.GrandTotal
                DrawGrandTotalLine(graphics, bounds, y, line)
        End Select
    End Sub

    ''' <summary>
    ''' Fills the 38-unit band with two text rows at offsets 2 and 18.
    ''' </summary>
    Private Sub DrawInvoiceHeaderLine(graphics As Graphics, bounds As RectangleF, y As Single, line As PurchaseDetailPrintLine)
        Using headerFont As New Font("Tahoma", 8.5F, FontStyle.Bold)
            Using fillBrush As New SolidBrush(Color.FromArgb(236, 242, 242))
                Dim rect As New RectangleF(bounds.Left, y, bounds.Width, 38)
                graphics.FillRectangle(fillBrush, rect)
                graphics.DrawRectangle(Pens.Gray, Rectangle.Round(rect))

                Dim headerText1 As String = "مسلسل: " & line.PurchaseId.ToString(_reportCulture) &
                                            "    |    التاريخ: " & line.PurchaseDate &
                                            "    |    المورد: " & line.SupplierName &
                                            "    |    الدفع: " & line.PurchaseType
                Dim headerText2 As String = "المخزن: " & line.StoreName &
                                             "    |    فاتورة المورد: " & line.InvoiceNo &
                                             "    |    المستخدم: " & line.EmployeeName &
                                             "    |    إجمالي الفاتورة: " & FormatAmount(line.GrandTotal)

                graphics.DrawString(headerText1, headerFont, Brushes.Black, New RectangleF(rect.Left, rect.Top + 2, rect.Width, 16), CreateRightAlignedFormat())
                graphics.DrawString(headerText2, headerFont, Brushes.Black, New RectangleF(rect.Left, rect.Top + 18, rect.Width, 16), CreateRightAlignedFormat())
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Column captions are the keys of GetDetailPrintColumns, the same keys DrawDetailRowLine looks
    ''' up.
    ''' </summary>
    Private Sub DrawDetailHeaderLine(graphics As Graphics, bounds As RectangleF, y As Single)
        Using columnFont As New Font("Tahoma", 7, FontStyle.Bold)
            Using fillBrush As New SolidBrush(Color.LightSteelBlue)
                Dim columns As Dictionary(Of String, RectangleF) = GetDetailPrintColumns(bounds, y)
                For Each pair As KeyValuePair(Of String, RectangleF) In columns
                    graphics.FillRectangle(fillBrush, pair.Value)
                    graphics.DrawRectangle(Pens.Gray, Rectangle.Round(pair.Value))
                    graphics.DrawString(pair.Key, columnFont, Brushes.Black, pair.Value, CreateCenteredFormat())
                Next
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Each lookup must use a key defined in GetDetailPrintColumns. The dictionary ignores case,
    ''' but a key that is misspelled or removed throws when the row is drawn.
    ''' </summary>
    Private Sub DrawDetailRowLine(graphics As Graphics, bounds As RectangleF, y As Single, line As PurchaseDetailPrintLine)
        Using cellFont As New Font("Tahoma", 6.8F, FontStyle.Regular)
            Dim columns As Dictionary(Of String, RectangleF) = GetDetailPrintColumns(bounds, y)

            DrawPrintCell(graphics, columns("الكود"), Brushes.White, cellFont, line.ProductCode)
            DrawPrintCell(graphics, columns("الاسم"), Brushes.White, cellFont, line.ProductName)
            DrawPrintCell(graphics, columns("كمية"), Brushes.White, cellFont, FormatAmount(line.Qty))
            DrawPrintCell(graphics, columns("بونص"), Brushes.White, cellFont, FormatAmount(line.BonusQty))
            DrawPrintCell(graphics, columns("الوحدة"), Brushes.White, cellFont, line.UnitName)
            DrawPrintCell(graphics, columns("الصلاحية"), Brushes.White, cellFont, line.ExpiryDate)
            DrawPrintCell(graphics, columns("التشغيلة"), Brushes.White, cellFont, line.BatchNo)
            DrawPrintCell(graphics, columns("س.البيع"), Brushes.White, cellFont, FormatAmount(line.SellingPrice))
            DrawPrintCell(graphics, columns("س.الشراء"), Brushes.White, cellFont, FormatAmount(line.PurchasePrice))
            DrawPrintCell(graphics, columns("ضريبة"), Brushes.White, cellFont, FormatAmount(line.VATPer))
            DrawPrintCell(graphics, columns("خصم%"), Brushes.White, cellFont, FormatAmount(line.DiscountLinePer))
            DrawPrintCell(graphics, columns("مرتجع"), Brushes.White, cellFont, FormatAmount(line.ReturnCost))
            DrawPrintCell(graphics, columns("الإجمالي"), Brushes.White, cellFont, FormatAmount(line.TotalAmount))
            DrawPrintCell(graphics, columns("الربح"), Brushes.White, cellFont, FormatAmount(line.Profit))
            DrawPrintCell(graphics, columns("ن.الربح"), Brushes.White, cellFont, FormatAmount(line.ProfitPer) & "%")
        End Using
    End Sub

    ''' <summary>
    ''' Fills the 42-unit band. The summary row is drawn at offset 2 and the payment row at offset
    ''' 21.
    ''' </summary>
    Private Sub DrawInvoiceFooterLine(graphics As Graphics, bounds As RectangleF, y As Single, line As PurchaseDetailPrintLine)
        Using footerFont As New Font("Tahoma", 8, FontStyle.Bold)
            Using fillBrush As New SolidBrush(Color.LemonChiffon)
                Dim rect As New RectangleF(bounds.Left, y, bounds.Width, 42)
                graphics.FillRectangle(fillBrush, rect)
                graphics.DrawRectangle(Pens.Gray, Rectangle.Round(rect))

                Dim footerPrimary As String = "المدفوع: " & FormatAmount(line.PaidAmount) &
                                              "    |    الباقي من الفاتورة: " & FormatAmount(line.RemainingAmount) &
                                              "    |    حالة السداد: " & line.PaymentStatus

                graphics.DrawString(footerPrimary, footerFont, Brushes.Black, New RectangleF(rect.Left, rect.Top + 21, rect.Width, 20), CreateRightAlignedFormat())

                rect = New RectangleF(rect.Left, rect.Top + 2, rect.Width, 20)
                Dim footerSummary As String = "عدد الأصناف: " & line.ItemsCount.ToString(_reportCulture) &
                                              "    |    خصم: " & FormatAmount(line.DiscountAmount) &
                                              "    |    مصاريف: " & FormatAmount(line.Expenses) &
                                              "    |    المرتجع: " & FormatAmount(line.ReturnTotal) &
                                              "    |    الصافي: " & FormatAmount(line.NetTotal) &
                                              "    |    قيمة البيع: " & FormatAmount(line.SaleValue) &
                                              "    |    الربح: " & FormatAmount(line.Profit) &
                                              "    |    ن.الربح: " & FormatAmount(line.ProfitPer) & "%"

                graphics.DrawString(footerSummary, footerFont, Brushes.Black, rect, CreateRightAlignedFormat())
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The 52-unit box starts 6 units down, so it fits inside the 64 units GetPrintLineHeight
    ''' reserves. The options caption reflects the checkboxes at print time.
    ''' </summary>
    Private Sub DrawGrandTotalLine(graphics As Graphics, bounds As RectangleF, y As Single, line As PurchaseDetailPrintLine)
        Using totalFont As New Font("Tahoma", 9, FontStyle.Bold)
            Using fillBrush As New SolidBrush(Color.FromArgb(214, 234, 214))
                Dim rect As New RectangleF(bounds.Left, y + 6, bounds.Width, 52)
                graphics.FillRectangle(fillBrush, rect)
                graphics.DrawRectangle(Pens.Black, Rectangle.Round(rect))

                Dim firstLine As String = "الإجمالي    |    عدد الفواتير: " & line.ItemsCount.ToString(_reportCulture) &
                                          "    |    قيمة الفواتير: " & FormatAmount(line.GrandTotal) &
                                          "    |    خصم: " & FormatAmount(line.DiscountAmount) &
                                          "    |    المرتجع: " & FormatAmount(line.ReturnTotal) &
                                          "    |    الصافي: " & FormatAmount(line.NetTotal) &
                                          "    |    المدفوع: " & FormatAmount(line.PaidAmount) &
                                          "    |    الباقي: " & FormatAmount(line.RemainingAmount)

                Dim secondLine As String = "قيمة البيع: " & FormatAmount(line.SaleValue) &
                                           "    |    إجمالي الربح: " & FormatAmount(line.Profit) &
                                           "    |    نسبة الربح: " & FormatAmount(line.ProfitPer) & "%    |    " & BuildProfitOptionsCaption()

                graphics.DrawString(firstLine, totalFont, Brushes.Black, New RectangleF(rect.Left, rect.Top + 4, rect.Width, 20), CreateRightAlignedFormat())
                graphics.DrawString(secondLine, totalFont, Brushes.Black, New RectangleF(rect.Left, rect.Top + 27, rect.Width, 20), CreateRightAlignedFormat())
            End Using
        End Using
    End Sub

    Private Function BuildProfitOptionsCaption() As String
        Return If(chkProfitWithBonus.Checked, "شامل البونص", "بدون البونص") & " - " &
               If(chkProfitWithInvoiceDiscount.Checked, "شامل خصم الفاتورة", "بدون خصم الفاتورة")
    End Function

    ''' <summary>
    ''' Scales the nominal widths, which total 1090, to the available width. For example, landscape
    ''' A4 with 18-unit side margins gives 1133, a scale of about 1.039, and a 210-wide name column
    ''' of about 218.3. The last column absorbs rounding so each row ends exactly at the right
    ''' bound. Columns run left to right in list order.
    ''' </summary>
    Private Function GetDetailPrintColumns(bounds As RectangleF, y As Single) As Dictionary(Of String, RectangleF)
        Dim specs As New List(Of KeyValuePair(Of String, Single)) From {
            New KeyValuePair(Of String, Single)("الكود", 70),
            New KeyValuePair(Of String, Single)("الاسم", 210),
            New KeyValuePair(Of String, Single)("كمية", 55),
            New KeyValuePair(Of String, Single)("بونص", 55),
            New KeyValuePair(Of String, Single)("الوحدة", 60),
            New KeyValuePair(Of String, Single)("الصلاحية", 70),
            New KeyValuePair(Of String, Single)("التشغيلة", 85),
            New KeyValuePair(Of String, Single)("س.البيع", 70),
            New KeyValuePair(Of String, Single)("س.الشراء", 70),
            New KeyValuePair(Of String, Single)("ضريبة", 55),
            New KeyValuePair(Of String, Single)("خصم%", 55),
            New KeyValuePair(Of String, Single)("مرتجع", 70),
            New KeyValuePair(Of String, Single)("الإجمالي", 55),
            New KeyValuePair(Of String, Single)("الربح", 60),
            New KeyValuePair(Of String, Single)("ن.الربح", 50)
        }

        Dim totalWidth As Single = specs.Sum(Function(spec) spec.Value)
        Dim scale As Single = bounds.Width / totalWidth
        Dim scaledSpecs As New List(Of KeyValuePair(Of String, Single))()

        For Each pair As KeyValuePair(Of String, Single) In specs
            scaledSpecs.Add(New KeyValuePair(Of String, Single)(pair.Key, pair.Value * scale))
        Next

        Dim dictionary As New Dictionary(Of String, RectangleF)(StringComparer.OrdinalIgnoreCase)
        Dim currentLeft As Single = bounds.Left

        For index As Integer = 0 To scaledSpecs.Count - 1
            Dim width As Single = scaledSpecs(index).Value
            If index = scaledSpecs.Count - 1 Then
                width = bounds.Right - currentLeft
            End If
            dictionary(scaledSpecs(index).Key) = New RectangleF(currentLeft, y, width, 20)
            currentLeft += width
        Next

        Return dictionary
    End Function

    Private Sub DrawPrintCell(graphics As Graphics, rect As RectangleF, background As Brush, font As Font, text As String)
        graphics.FillRectangle(background, rect)
        graphics.DrawRectangle(Pens.Gray, Rectangle.Round(rect))
        graphics.DrawString(text, font, Brushes.Black, rect, CreateCenteredFormat())
    End Sub

    ''' <summary>
    ''' Heights must match what each drawer paints. Detail rows and column headers use 20 units.
    ''' </summary>
    Private Function GetPrintLineHeight(line As PurchaseDetailPrintLine) As Single
        Select Case line.LineType
            Case PurchaseDetailPrintLineType.InvoiceHeader
                Return 38
            Case PurchaseDetailPrintLineType.DetailHeader
                Return 20
            Case PurchaseDetailPrintLineType.InvoiceFooter
                Return 42
            Case PurchaseDetailPrintLineType.GrandTotal
                Return 64
            Case Else
                Return 20
        End Select
    End Function

    ''' <summary>
    ''' The page number is drawn just below the margin bounds, inside the 24-unit bottom margin,
    ''' left-aligned.
    ''' </summary>
    Private Sub DrawPrintFooter(graphics As Graphics, bounds As RectangleF)
        Using pageFont As New Font("Tahoma", 8, FontStyle.Regular)
            Dim rect As New RectangleF(bounds.Left, bounds.Bottom + 4, bounds.Width, 18)
            graphics.DrawString("صفحة " & _printPageNumber.ToString(_reportCulture), pageFont, Brushes.Black, rect, CreateLeftAlignedFormat())
        End Using
    End Sub

    Private Function CreateCenteredRtlFormat() As StringFormat
        Return New StringFormat(StringFormatFlags.DirectionRightToLeft) With {
            .Alignment = StringAlignment.Center,
            .LineAlignment = StringAlignment.Center
        }
    End Function

    ''' <summary>
    ''' Wraps each date in left-to-right marks (U+200E) so the digits and separators keep their
    ''' order inside the surrounding right-to-left text.
    ''' </summary>
    Private Function BuildDateRangeText(fromDate As DateTime, toDate As DateTime) As String
        Dim ltr As String = ChrW(8206)
        Dim fromText As String = fromDate.ToString("yyyy/MM/dd HH:mm", _reportCulture)
        Dim toText As String = toDate.ToString("yyyy/MM/dd HH:mm", _reportCulture)

        Return "من " & ltr & fromText & ltr & " إلى " & ltr & toText & ltr
    End Function

    ''' <summary>
    ''' Any failure reading settings yields a default snapshot, so print and preview still proceed
    ''' with its default mode and printer name.
    ''' </summary>
    Private Function GetCurrentCompanySettingsSnapshot() As CompanySettingsSnapshot
        Try
            Return CompanySettingsHelper.GetCompanySettings(cs, 0)
        Catch
            Return New CompanySettingsSnapshot()
        End Try
    End Function

    Private Function GetCurrentReportPrinterName() As String
        Dim snapshot As CompanySettingsSnapshot = GetCurrentCompanySettingsSnapshot()
        Return If(snapshot.ReportPrinterName, "").Trim()
    End Function

    ''' <summary>
    ''' An empty name keeps the document's current printer. The page settings are reapplied after
    ''' every printer assignment.
    ''' </summary>
    Private Sub ApplyConfiguredReportPrinter(printerName As String)
        Dim resolvedPrinterName As String = If(printerName, "").Trim()
        If resolvedPrinterName <> "" Then
            _reportPrintDocument.PrinterSettings.PrinterName = resolvedPrinterName
        End If
        EnsurePrintDocumentPageSettings()
    End Sub

    ''' <summary>
    ''' Sizes are in hundredths of an inch: 827 × 1169 is A4, used in landscape with 18-unit side
    ''' margins and 24-unit top and bottom margins. OriginAtMargins is False, so drawing uses page
    ''' coordinates and MarginBounds directly. Failures while setting the printer's own defaults are
    ''' ignored, so the document-level settings still apply.
    ''' </summary>
    Private Sub EnsurePrintDocumentPageSettings()
        Dim margins As New Printing.Margins(18, 18, 24, 24)
        Dim paperSize As New PaperSize("A4", 827, 1169)

        _reportPrintDocument.OriginAtMargins = False
        _reportPrintDocument.DefaultPageSettings.Landscape = True
        _reportPrintDocument.DefaultPageSettings.Margins = margins
        _reportPrintDocument.DefaultPageSettings.PaperSize = paperSize

        Try
            _reportPrintDocument.PrinterSettings.DefaultPageSettings.Landscape = True
            _reportPrintDocument.PrinterSettings.DefaultPageSettings.Margins = margins
            _reportPrintDocument.PrinterSettings.DefaultPageSettings.PaperSize = paperSize
        Catch
        End Try
    End Sub

    Private Function GetComboText(combo As ComboBox) As String
        If combo Is Nothing Then Return ""
        Return If(combo.Text, "").Trim()
    End Function

    Private Function CreateCenteredFormat() As StringFormat
        Return New StringFormat() With {
            .Alignment = StringAlignment.Center,
            .LineAlignment = StringAlignment.Center
        }
    End Function

    Private Function CreateLeftAlignedFormat() As StringFormat
        Return New StringFormat() With {
            .Alignment = StringAlignment.Near,
            .LineAlignment = StringAlignment.Center
        }
    End Function

    Private Function CreateRightAlignedFormat() As StringFormat
        Return New StringFormat(StringFormatFlags.DirectionRightToLeft) With {
            .Alignment = StringAlignment.Far,
            .LineAlignment = StringAlignment.Center
        }
    End Function

    ''' <summary>
    ''' Trims the value and maps the spelling without the hamza to the hamza form, so printed
    ''' payment types are uniform.
    ''' </summary>
    Private Function NormalizePaymentType(value As String) As String
        Dim normalized As String = value.Trim()
        If normalized = "" Then Return ""
        If String.Equals(normalized, "اجل", StringComparison.OrdinalIgnoreCase) Then Return "أجل"
        Return normalized
    End Function

    ''' <summary>
    ''' OBJECT_ID with type 'U' matches only user tables, and the name is qualified with dbo.
    ''' </summary>
    Private Function TableExists(cn As SqlConnection, tableName As String) As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(@TableName, 'U') IS NULL THEN 0 ELSE 1 END", cn)
            cmd.Parameters.AddWithValue("@TableName", "dbo." & tableName)
            Return SafeInt(cmd.ExecuteScalar()) = 1
        End Using
    End Function

    ''' <summary>
    ''' COL_LENGTH returns NULL when either the table or the column is missing, so both cases report
    ''' False.
    ''' </summary>
    Private Function ColumnExists(cn As SqlConnection, tableName As String, columnName As String) As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(@TableName, @ColumnName) IS NULL THEN 0 ELSE 1 END", cn)
            cmd.Parameters.AddWithValue("@TableName", "dbo." & tableName)
            cmd.Parameters.AddWithValue("@ColumnName", columnName)
            Return SafeInt(cmd.ExecuteScalar()) = 1
        End Using
    End Function

    ''' <summary>
    ''' Reads the vendor table's column names into a case-insensitive set and picks the key and name
    ''' columns. A column left empty tells BuildDetailsTable to skip the company join.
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
    ''' Null and DBNull become zero. Other values go through Convert, which throws on non-numeric
    ''' input.
    ''' </summary>
    Private Function SafeDecimal(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        Return Convert.ToDecimal(value)
    End Function

    Private Function SafeInt(value As Object) As Integer
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Return Convert.ToInt32(value)
    End Function

    ''' <summary>
    ''' Null and DBNull become an empty string. Other values are converted and trimmed.
    ''' </summary>
    Private Function SafeString(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return Convert.ToString(value).Trim()
    End Function

    ''' <summary>
    ''' Rounds to two places with the default to-even rule, then formats with group separators from
    ''' the report culture. For example, 1234.565 becomes 1,234.56 before culture separators are
    ''' applied.
    ''' </summary>
    Private Function FormatAmount(value As Decimal) As String
        Return Math.Round(value, 2).ToString("N2", _reportCulture)
    End Function

    ''' <summary>
    ''' One flat record for every print-line kind. Each kind fills only the fields its drawer reads,
    ''' and the strings default to empty so drawing never receives Nothing.
    ''' </summary>
    Private Class PurchaseDetailPrintLine
        Public Property LineType As PurchaseDetailPrintLineType
        Public Property PurchaseId As Integer
        Public Property PurchaseDate As String = ""
        Public Property StoreName As String = ""
        Public Property SupplierName As String = ""
        Public Property PurchaseType As String = ""
        Public Property ItemsCount As Integer
        Public Property GrandTotal As Decimal
        Public Property ReturnTotal As Decimal
        Public Property DiscountAmount As Decimal
        Public Property DiscountPer As Decimal
        Public Property Expenses As Decimal
        Public Property NetTotal As Decimal
        Public Property InvoiceNo As String = ""
        Public Property EmployeeName As String = ""
        Public Property ProductCode As String = ""
        Public Property ProductName As String = ""
        Public Property Qty As Decimal
        Public Property BonusQty As Decimal
        Public Property UnitName As String = ""
        Public Property ExpiryDate As String = ""
        Public Property BatchNo As String = ""
        Public Property SellingPrice As Decimal
        Public Property PurchasePrice As Decimal
        Public Property VATPer As Decimal
        Public Property DiscountLinePer As Decimal
        Public Property ReturnCost As Decimal
        Public Property TotalAmount As Decimal
        Public Property SaleValue As Decimal
        Public Property Profit As Decimal
        Public Property ProfitPer As Decimal
        Public Property PaidAmount As Decimal
        Public Property RemainingAmount As Decimal
        Public Property PaymentStatus As String = ""
    End Class

    ''' <summary>
    ''' The line kind selects both the drawer in DrawPrintLine and the height in GetPrintLineHeight.
    ''' </summary>
    Private Enum PurchaseDetailPrintLineType
        InvoiceHeader
        DetailHeader
        DetailRow
        InvoiceFooter
        GrandTotal
    End Enum
End Class

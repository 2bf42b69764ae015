' A Windows Forms report that totals sales, sales returns, purchases, purchase returns and
' vouchers over a date range. It shows the results in two grids plus a line of footer labels, and
' prints or previews that view on landscape A4. A search runs LoadReport, which opens one SQL
' Server connection, probes the schema to adapt each query, loads typed summary lists and hands
' them to BindSalesGrid and BindPurchasesGrid. Those two turn the lists into DataTables of already
' formatted strings. Printing reads back from the bound grids and labels rather than the database,
' and the page-state fields carry a paginated walk from BeginPrint through successive PrintPage
' calls. Company settings decide whether the print button previews, prints directly or only shows
' a message.
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Printing

Partial Public Class frmTotalsReport

    ''' <summary>
    ''' Writable clone of the ar-EG culture, needed because GetCultureInfo returns a read-only
    ''' instance; every amount, percentage, count and date in the grids and printout is formatted
    ''' with it.
    ''' </summary>
    Private ReadOnly _reportCulture As Globalization.CultureInfo
    ''' <summary>
    ''' One PrintDocument reused by preview and direct print; its handlers are attached in the
    ''' constructor and detached in OnFormClosed.
    ''' </summary>
    Private ReadOnly _reportPrintDocument As New PrintDocument
    ''' <summary>
    ''' Pagination cursor naming the part of the report the next PrintPage call resumes with;
    ''' BeginPrint resets it, the two row indexes and the page number before every print or preview
    ''' pass.
    ''' </summary>
    Private _printSection As TotalsPrintSection = TotalsPrintSection.Sales
    ''' <summary>
    ''' Index of the next sales grid row to print, advanced by reference inside DrawGridForPrinting
    ''' so a page break resumes exactly at the row that did not fit.
    ''' </summary>
    Private _printSalesRowIndex As Integer
    ''' <summary>
    ''' Same role as the sales index, for the purchases grid.
    ''' </summary>
    Private _printPurchasesRowIndex As Integer
    ''' <summary>
    ''' Incremented at the top of each PrintPage and drawn by DrawPrintPageFooter.
    ''' </summary>
    Private _printPageNumber As Integer
    ''' <summary>
    ''' Set by the first explicit search; until then checkbox changes do not reload the grids.
    ''' </summary>
    Private _searched As Boolean
    ''' <summary>
    ''' Date range text for the printed header, captured at load time so the printout describes the
    ''' data in the grids even if the pickers were changed afterwards.
    ''' </summary>
    Private _printRangeText As String = ""

    ''' <summary>
    ''' Sections are printed in this declared order; PrintPage only moves forward through them and
    ''' stops at Completed.
    ''' </summary>
    Private Enum TotalsPrintSection
        Sales = 0
        Purchases = 1
        Footer = 2
        Completed = 3
    End Enum

    ''' <summary>
    ''' One sales invoice after LoadSalesInvoices has reduced it to a payment code and money
    ''' figures; the home delivery and contract fields hold the after-discount amount only when the
    ''' code is 2 or 5 respectively, otherwise zero.
    ''' </summary>
    Private NotInheritable Class SalesInvoiceSummaryItem
        Public Property InvoiceId As Integer
        Public Property PaymentMethodCode As Integer
        Public Property GrossSales As Decimal
        Public Property AfterDiscount As Decimal
        Public Property HomeDeliveryAfterDiscount As Decimal
        Public Property ContractAfterDiscount As Decimal
        Public Property HeaderDiscountAmount As Decimal
        Public Property CostAverage As Decimal
        Public Property CostAlternative As Decimal
    End Class

    ''' <summary>
    ''' One sales return. IsInvoiceReturn is true when SalesId is above zero, and
    ''' SourcePaymentMethodCode is the code of that source invoice; a return with no matching
    ''' invoice finds no header or payment row, so its code evaluates to 0.
    ''' </summary>
    Private NotInheritable Class SalesReturnSummaryItem
        Public Property ReturnId As Integer
        Public Property SalesId As Integer
        Public Property SourcePaymentMethodCode As Integer
        Public Property GrandTotal As Decimal
        Public Property CostAverage As Decimal
        Public Property CostAlternative As Decimal
        Public Property IsInvoiceReturn As Boolean
    End Class

    ''' <summary>
    ''' One purchase row from Stock with its trimmed type text, matched later against normalized
    ''' name sets.
    ''' </summary>
    Private NotInheritable Class PurchaseSummaryItem
        Public Property PurchaseId As Integer
        Public Property PurchaseType As String
        Public Property GrandTotal As Decimal
    End Class

    ''' <summary>
    ''' One purchase return; BindPurchasesGrid treats PurchaseId above zero as an invoice return and
    ''' zero or less as a general return.
    ''' </summary>
    Private NotInheritable Class PurchaseReturnSummaryItem
        Public Property ReturnId As Integer
        Public Property PurchaseId As Integer
        Public Property PaymentMode As String
        Public Property GrandTotal As Decimal
    End Class

    ''' <summary>
    ''' Describes one grid row. Sales rows use PaymentCodes, while purchase rows use the two
    ''' normalized text sets; the sets a grid does not use are left Nothing.
    ''' </summary>
    Private NotInheritable Class SummaryRowDefinition
        Public Property Name As String
        Public Property PaymentCodes As HashSet(Of Integer)
        Public Property PurchaseTypeNames As HashSet(Of String)
        Public Property PurchaseReturnModes As HashSet(Of String)
    End Class

    ''' <summary>
    ''' The culture is prepared first because layout and all later formatting depend on it, and page
    ''' settings are fixed before any printer is chosen.
    ''' </summary>
    Public Sub New()
        _reportCulture = CType(Globalization.CultureInfo.GetCultureInfo("ar-EG").Clone(), Globalization.CultureInfo)
        _reportCulture.NumberFormat.NumberDecimalDigits = 2
        _reportPrintDocument.DocumentName = "Totals Report"
        EnsurePrintDocumentPageSettings()
        AddHandler _reportPrintDocument.BeginPrint, AddressOf ReportPrintDocument_BeginPrint
        AddHandler _reportPrintDocument.PrintPage, AddressOf ReportPrintDocument_PrintPage
        InitializeLayout()
    End Sub

    ''' <summary>
    ''' Restores the default filters: From at today's midnight and To at the current time, so a
    ''' first search covers today up to now. Unchecking the options raises CheckedChanged, which is
    ''' why FilterOption_CheckedChanged checks _searched and visibility before reloading.
    ''' </summary>
    Public Sub Reset()
        dtpFrom.Value = Date.Today
        dtpTo.Value = Date.Now
        chkIncludeExpenses.Checked = False
        chkShowContracts.Checked = False
        chkAverageCost.Checked = False
        _searched = False
        ReportProductFilters.ClearReportGrids(Me)
    End Sub

    ''' <summary>
    ''' Detaches the print handlers so the reused PrintDocument keeps no delegates pointing back at
    ''' the closed form.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        RemoveHandler _reportPrintDocument.BeginPrint, AddressOf ReportPrintDocument_BeginPrint
        RemoveHandler _reportPrintDocument.PrintPage, AddressOf ReportPrintDocument_PrintPage
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' Builds the whole layout in code: a header title, a filter bar of absolutely positioned
    ''' pickers, checkboxes and buttons, two grid panels and a footer of caption/value label pairs.
    ''' The form is right-to-left with a mirrored layout, so the given X positions are mirrored on
    ''' screen.
    ''' </summary>
    Private Sub InitializeLayout()
        SuspendLayout()
        Text = "إجماليات"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterScreen
        WindowState = FormWindowState.Maximized
        BackColor = Color.Gainsboro
        Font = New Font("Tahoma", 9, FontStyle.Bold)

        pnlHeader.Dock = DockStyle.Top
        pnlHeader.Height = 56
        pnlHeader.BackColor = Color.WhiteSmoke
        pnlHeader.Padding = New Padding(10, 6, 10, 6)

        lblTitle.Dock = DockStyle.Fill
        lblTitle.Font = New Font("Tahoma", 16, FontStyle.Bold)
        lblTitle.Text = "إجماليات"
        lblTitle.TextAlign = ContentAlignment.MiddleCenter
        pnlHeader.Controls.Add(lblTitle)

        pnlFilters.Dock = DockStyle.Top
        pnlFilters.Height = 76
        pnlFilters.BackColor = Color.WhiteSmoke
        pnlFilters.BorderStyle = BorderStyle.FixedSingle

        lblFrom.AutoSize = False
        lblFrom.Text = "من"
        lblFrom.TextAlign = ContentAlignment.MiddleCenter
        lblFrom.SetBounds(34, 18, 45, 28)

        ' The pickers display only minutes, but their Value still carries seconds; LoadReport's
        ' one-second extension of the end bound works on that full value.
        dtpFrom.CustomFormat = "yyyy/MM/dd HH:mm"
        dtpFrom.Format = DateTimePickerFormat.Custom
        dtpFrom.SetBounds(84, 18, 190, 28)

        lblTo.AutoSize = False
        lblTo.Text = "إلى"
        lblTo.TextAlign = ContentAlignment.MiddleCenter
        lblTo.SetBounds(286, 18, 45, 28)

        dtpTo.CustomFormat = "yyyy/MM/dd HH:mm"
        dtpTo.Format = DateTimePickerFormat.Custom
        dtpTo.SetBounds(336, 18, 190, 28)

        chkAverageCost.Text = "حسب متوسط التكلفة"
        chkAverageCost.AutoSize = True
        chkAverageCost.SetBounds(548, 22, 155, 24)

        chkShowContracts.Text = "إظهار التعاقد"
        chkShowContracts.AutoSize = True
        chkShowContracts.SetBounds(720, 22, 120, 24)

        chkIncludeExpenses.Text = "إضافة المصاريف"
        chkIncludeExpenses.AutoSize = True
        chkIncludeExpenses.SetBounds(856, 22, 125, 24)

        btnSearch.Text = "بحث"
        btnSearch.BackColor = Color.DeepSkyBlue
        btnSearch.FlatStyle = FlatStyle.Popup
        btnSearch.ForeColor = Color.Black
        btnSearch.SetBounds(998, 16, 82, 34)

        btnPreview.Text = "معاينة"
        btnPreview.BackColor = Color.LightSkyBlue
        btnPreview.FlatStyle = FlatStyle.Popup
        btnPreview.ForeColor = Color.Black
        btnPreview.SetBounds(1088, 16, 82, 34)

        btnPrint.Text = "طباعة"
        btnPrint.BackColor = Color.MediumSeaGreen
        btnPrint.FlatStyle = FlatStyle.Popup
        btnPrint.ForeColor = Color.Black
        btnPrint.SetBounds(1178, 16, 82, 34)

        btnExport.Text = "تصدير إكسل"
        btnExport.BackColor = Color.Goldenrod
        btnExport.FlatStyle = FlatStyle.Popup
        btnExport.ForeColor = Color.Black
        btnExport.SetBounds(1268, 16, 104, 34)

        btnClose.Text = "إغلاق"
        btnClose.BackColor = Color.WhiteSmoke
        btnClose.FlatStyle = FlatStyle.Popup
        btnClose.ForeColor = Color.Black
        btnClose.SetBounds(1380, 16, 82, 34)

        pnlFilters.Controls.AddRange(New Control() {lblFrom, dtpFrom, lblTo, dtpTo, chkAverageCost, chkShowContracts, chkIncludeExpenses, btnSearch, btnPreview, btnPrint, btnExport, btnClose})

        pnlSales.Dock = DockStyle.Top
        pnlSales.Height = 302
        pnlSales.Padding = New Padding(6)
        pnlSales.BackColor = Color.Gainsboro

        lblSales.Dock = DockStyle.Top
        lblSales.Height = 28
        lblSales.ForeColor = Color.Blue
        lblSales.Text = "مبيعات"
        lblSales.TextAlign = ContentAlignment.MiddleRight

        dgvSales.Dock = DockStyle.Fill
        ConfigureGrid(dgvSales)
        ConfigureSalesGridColumns()
        ' The Fill grid is added before its Top label because docking lays out later-added
        ' controls first, so the label takes the top strip and the grid fills the rest.
        pnlSales.Controls.Add(dgvSales)
        pnlSales.Controls.Add(lblSales)

        pnlPurchases.Dock = DockStyle.Top
        pnlPurchases.Height = 170
        pnlPurchases.Padding = New Padding(6)
        pnlPurchases.BackColor = Color.Gainsboro

        lblPurchases.Dock = DockStyle.Top
        lblPurchases.Height = 28
        lblPurchases.ForeColor = Color.Blue
        lblPurchases.Text = "مشتريات"
        lblPurchases.TextAlign = ContentAlignment.MiddleRight

        dgvPurchases.Dock = DockStyle.Fill
        ConfigureGrid(dgvPurchases)
        ConfigurePurchasesGridColumns()
        pnlPurchases.Controls.Add(dgvPurchases)
        pnlPurchases.Controls.Add(lblPurchases)

        pnlFooter.Dock = DockStyle.Fill
        pnlFooter.BackColor = Color.Gainsboro
        pnlFooter.Padding = New Padding(10)

        lblOtherExpensesCaption.AutoSize = False
        lblOtherExpensesCaption.Text = "مصاريف أخرى :"
        lblOtherExpensesCaption.ForeColor = Color.Blue
        lblOtherExpensesCaption.TextAlign = ContentAlignment.MiddleRight
        lblOtherExpensesCaption.SetBounds(1040, 8, 150, 28)

        lblOtherExpensesValue.AutoSize = False
        lblOtherExpensesValue.ForeColor = Color.Red
        lblOtherExpensesValue.TextAlign = ContentAlignment.MiddleCenter
        lblOtherExpensesValue.SetBounds(920, 8, 110, 28)

        lblSalesReturnInvoiceCaption.AutoSize = False
        lblSalesReturnInvoiceCaption.Text = "مرتجع بيع على فاتورة :"
        lblSalesReturnInvoiceCaption.ForeColor = Color.Blue
        lblSalesReturnInvoiceCaption.TextAlign = ContentAlignment.MiddleRight
        lblSalesReturnInvoiceCaption.SetBounds(670, 8, 190, 28)

        lblSalesReturnInvoiceValue.AutoSize = False
        lblSalesReturnInvoiceValue.ForeColor = Color.Red
        lblSalesReturnInvoiceValue.TextAlign = ContentAlignment.MiddleCenter
        lblSalesReturnInvoiceValue.SetBounds(550, 8, 110, 28)

        lblSalesReturnGeneralCaption.AutoSize = False
        lblSalesReturnGeneralCaption.Text = "مرتجع بيع عام :"
        lblSalesReturnGeneralCaption.ForeColor = Color.Blue
        lblSalesReturnGeneralCaption.TextAlign = ContentAlignment.MiddleRight
        lblSalesReturnGeneralCaption.SetBounds(330, 8, 150, 28)

        lblSalesReturnGeneralValue.AutoSize = False
        lblSalesReturnGeneralValue.ForeColor = Color.Red
        lblSalesReturnGeneralValue.TextAlign = ContentAlignment.MiddleCenter
        lblSalesReturnGeneralValue.SetBounds(210, 8, 110, 28)

        pnlFooter.Controls.AddRange(New Control() {lblOtherExpensesCaption, lblOtherExpensesValue, lblSalesReturnInvoiceCaption, lblSalesReturnInvoiceValue, lblSalesReturnGeneralCaption, lblSalesReturnGeneralValue})

        ' Panels are added in reverse of their on-screen order for the same docking reason: the
        ' header, added last, is placed first at the top, followed by the filters, sales and
        ' purchases panels, and the footer fills the remaining space.
        Controls.Add(pnlFooter)
        Controls.Add(pnlPurchases)
        Controls.Add(pnlSales)
        Controls.Add(pnlFilters)
        Controls.Add(pnlHeader)

        AddHandler Load, AddressOf frmTotalsReport_Load
        AddHandler btnSearch.Click, AddressOf btnSearch_Click
        AddHandler btnPreview.Click, AddressOf btnPreview_Click
        AddHandler btnPrint.Click, AddressOf btnPrint_Click
        AddHandler btnExport.Click, AddressOf btnExport_Click
        AddHandler btnClose.Click, AddressOf btnClose_Click
        ' All three options share one handler that reloads a report that has already been
        ' searched.
        AddHandler chkIncludeExpenses.CheckedChanged, AddressOf FilterOption_CheckedChanged
        AddHandler chkShowContracts.CheckedChanged, AddressOf FilterOption_CheckedChanged
        AddHandler chkAverageCost.CheckedChanged, AddressOf FilterOption_CheckedChanged
        ' Pressing Enter on the form runs the search.
        AcceptButton = btnSearch

        ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Shared read-only look for both grids; EnableHeadersVisualStyles must be off for the custom
    ''' header colours to take effect.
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
        grid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        grid.ColumnHeadersHeight = 34
        grid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        grid.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
        grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9, FontStyle.Bold)
        grid.EnableHeadersVisualStyles = False
        grid.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        grid.DefaultCellStyle.Font = New Font("Tahoma", 9, FontStyle.Bold)
        grid.DefaultCellStyle.SelectionBackColor = Color.DodgerBlue
        grid.DefaultCellStyle.SelectionForeColor = Color.White
        grid.AlternatingRowsDefaultCellStyle.BackColor = Color.WhiteSmoke
    End Sub

    ''' <summary>
    ''' These column names must match the DataTable columns built in BindSalesGrid, since binding
    ''' goes through DataPropertyName with AutoGenerateColumns off; ApplyContractVisibility and the
    ''' print routine also look columns up by these names.
    ''' </summary>
    Private Sub ConfigureSalesGridColumns()
        dgvSales.AutoGenerateColumns = False
        dgvSales.Columns.Clear()

        AddTextColumn(dgvSales, "InvoiceType", "نوع الفاتورة", 110)
        AddTextColumn(dgvSales, "GrossSales", "إجمالي المبيعات", 120)
        AddTextColumn(dgvSales, "AfterDiscount", "بعد الخصم", 110)
        AddTextColumn(dgvSales, "HomeDeliveryAfterDiscount", "مبيعات توصيل منزلي بعد الخصم", 160)
        AddTextColumn(dgvSales, "ContractAfterDiscount", "مبيعات تعاقد بعد الخصم", 150)
        AddTextColumn(dgvSales, "TotalReturn", "إجمالي المرتجع", 120)
        AddTextColumn(dgvSales, "NetCashReturn", "صافي المرتجع", 110)
        AddTextColumn(dgvSales, "HomeDeliveryReturn", "صافي مرتجع توصيل منزلي", 160)
        AddTextColumn(dgvSales, "ContractReturn", "صافي مرتجع تعاقد", 140)
        AddTextColumn(dgvSales, "NetSales", "صافي المبيعات", 120)
        AddTextColumn(dgvSales, "DiscountPer", "ق.الخصم", 90)
        AddTextColumn(dgvSales, "DiscountAmount", "ب.خصم", 100)
        AddTextColumn(dgvSales, "SalesCost", "تكلفة المبيعات", 120)
        AddTextColumn(dgvSales, "Profit", "الربحية", 110)
        AddTextColumn(dgvSales, "NetProfit", "ن.الربحية", 110)
        AddTextColumn(dgvSales, "InvoicesCount", "عدد الفواتير", 95)
        AddTextColumn(dgvSales, "CountRatio", "عدد/إجمال", 90)
        AddTextColumn(dgvSales, "ValueRatio", "قيمة/إجمالي", 90)
    End Sub

    ''' <summary>
    ''' Same binding contract as the sales grid, against the four DataTable columns of
    ''' BindPurchasesGrid.
    ''' </summary>
    Private Sub ConfigurePurchasesGridColumns()
        dgvPurchases.AutoGenerateColumns = False
        dgvPurchases.Columns.Clear()

        AddTextColumn(dgvPurchases, "PaymentType", "نوع الدفع", 140)
        AddTextColumn(dgvPurchases, "PurchaseInvoices", "فواتير شراء", 140)
        AddTextColumn(dgvPurchases, "PurchaseInvoiceReturn", "مرتجع فاتورة", 140)
        AddTextColumn(dgvPurchases, "PurchaseGeneralReturn", "مرتجع عام", 140)
    End Sub

    ''' <summary>
    ''' Name and DataPropertyName get the same key. Sorting is disabled, which keeps the grand-total
    ''' row last, where HighlightTotalRow and DrawGridForPrinting expect it.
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

    ''' <summary>
    ''' Every load starts from fresh default dates and cleared options.
    ''' </summary>
    Private Sub frmTotalsReport_Load(sender As Object, e As EventArgs)
        Reset()
    End Sub

    ''' <summary>
    ''' Only an explicit search arms the live reload on checkbox changes.
    ''' </summary>
    Private Sub btnSearch_Click(sender As Object, e As EventArgs)
        _searched = True
        LoadReport()
    End Sub

    ''' <summary>
    ''' Preview always targets the configured report printer name, whatever print mode is
    ''' configured.
    ''' </summary>
    Private Sub btnPreview_Click(sender As Object, e As EventArgs)
        ShowReportPreview(GetCurrentReportPrinterName())
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs)
        ExecuteConfiguredReportPrint()
    End Sub

    ''' <summary>
    ''' Exports a single grid. After a search the sales grid holds at least its total row, so the
    ''' purchases grid is exported only when the sales grid is empty.
    ''' </summary>
    Private Sub btnExport_Click(sender As Object, e As EventArgs)
        If dgvSales.RowCount > 0 Then
            ModFunc.ExportExcel(dgvSales)
        ElseIf dgvPurchases.RowCount > 0 Then
            ModFunc.ExportExcel(dgvPurchases)
        Else
            MessageBox.Show("لا توجد بيانات لتصديرها.", "إجماليات", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs)
        Close()
    End Sub

    ''' <summary>
    ''' Reloads with the changed option only if a search has happened and the form is visible;
    ''' otherwise the option simply takes effect at the next search.
    ''' </summary>
    Private Sub FilterOption_CheckedChanged(sender As Object, e As EventArgs)
        If Not Visible OrElse Not _searched Then
            Return
        End If

        LoadReport()
    End Sub

    ''' <summary>
    ''' Runs the five range queries one after another on one open connection, then binds both grids
    ''' and fills the footer labels. All loading finishes before any binding, so a failing query
    ''' leaves the previous grids unchanged and only shows the error text.
    ''' </summary>
    Private Sub LoadReport()
        ' Equal From and To values are accepted; only a reversed range is rejected.
        If dtpTo.Value < dtpFrom.Value Then
            MessageBox.Show("تاريخ إلى يجب أن يكون أكبر من أو يساوي تاريخ من.", "إجماليات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            dtpTo.Focus()
            Return
        End If

        Try
            Dim fromDate = dtpFrom.Value
            ' Queries treat From as inclusive and To as exclusive, and adding one second brings
            ' the picked To instant itself into range. For example, To at 14:25:37 gives a bound
            ' of 14:25:38, so a row stamped 14:25:37.500 still counts.
            Dim toDateExclusive = dtpTo.Value.AddSeconds(1)

            Using cn As New SqlConnection(ModCS.cs)
                cn.Open()

                Dim salesInvoices = LoadSalesInvoices(cn, fromDate, toDateExclusive)
                Dim salesReturns = LoadSalesReturns(cn, fromDate, toDateExclusive)
                Dim purchases = LoadPurchases(cn, fromDate, toDateExclusive)
                Dim purchaseReturns = LoadPurchaseReturns(cn, fromDate, toDateExclusive)
                Dim otherExpensesTotal = LoadOtherExpenses(cn, fromDate, toDateExclusive)

                ' The footer totals below come from the same return list, including general
                ' returns that the grid rows leave out.
                BindSalesGrid(salesInvoices, salesReturns, otherExpensesTotal)
                BindPurchasesGrid(purchases, purchaseReturns)
                ' The printed period is the one the grids were loaded for.
                _printRangeText = BuildDateRangeText(dtpFrom.Value, dtpTo.Value)

                ' Returns with a source invoice and general returns are totalled separately for
                ' the two footer labels.
                Dim salesReturnInvoiceTotal = salesReturns.Where(Function(x) x.IsInvoiceReturn).Sum(Function(x) x.GrandTotal)
                Dim salesReturnGeneralTotal = salesReturns.Where(Function(x) Not x.IsInvoiceReturn).Sum(Function(x) x.GrandTotal)

                lblOtherExpensesValue.Text = FormatAmount(otherExpensesTotal)
                lblSalesReturnInvoiceValue.Text = FormatAmount(salesReturnInvoiceTotal)
                lblSalesReturnGeneralValue.Text = FormatAmount(salesReturnGeneralTotal)
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "إجماليات", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Loads one summary per invoice in range. The query is assembled from optional fragments after
    ''' probing the schema, with literal zeros or empty strings in place of absent tables or
    ''' columns, so it runs against databases without the payment table, status, header discount,
    ''' extra charges, margin or cost columns.
    ''' </summary>
    Private Function LoadSalesInvoices(cn As SqlConnection, fromDate As Date, toDateExclusive As Date) As List(Of SalesInvoiceSummaryItem)
        Dim items As New List(Of SalesInvoiceSummaryItem)
        ' Each probe is its own small query on the same connection, and all of them run before the
        ' main SQL text is built.
        Dim hasInvoicePayment = TableExists(cn, "Invoice_Payment")
        Dim hasInvoiceInfoPaymentMethodCode = ColumnExists(cn, "InvoiceInfo", "PaymentMethodCode")
        Dim hasInvoicePaymentMethodCode = hasInvoicePayment AndAlso ColumnExists(cn, "Invoice_Payment", "PaymentMethodCode")
        Dim hasInvoicePaymentMode = hasInvoicePayment AndAlso ColumnExists(cn, "Invoice_Payment", "PaymentMode")
        Dim hasInvoiceStatus = ColumnExists(cn, "InvoiceInfo", "InvoiceStatus")
        Dim hasHeaderDiscountAmount = ColumnExists(cn, "InvoiceInfo", "InvoiceDiscountAmount")
        Dim hasExtraCharges = ColumnExists(cn, "InvoiceInfo", "ExtraCharges")
        Dim hasMargin = ColumnExists(cn, "Invoice_Product", "Margin")
        Dim hasCostPrice = ColumnExists(cn, "Invoice_Product", "CostPrice")
        Dim invoicePaymentJoin As String = ""

        ' The payment lookup takes one Invoice_Payment row per invoice; OUTER APPLY keeps invoices
        ' that have no payment row, and for those the pay columns are NULL.
        If hasInvoicePayment Then
            invoicePaymentJoin =
                " OUTER APPLY ( SELECT TOP 1 " &
                If(hasInvoicePaymentMethodCode, "ISNULL(ip.PaymentMethodCode,0)", "0") &
                " AS PaymentMethodCode, " &
                If(hasInvoicePaymentMode, "LTRIM(RTRIM(ISNULL(ip.PaymentMode,N'')))", "N''") &
                " AS PaymentMode " &
                " FROM dbo.Invoice_Payment ip WHERE ip.InvoiceID = ii.Inv_ID ) pay "
        End If

        Dim paymentCodeSql = BuildInvoicePaymentCodeSql(hasInvoiceInfoPaymentMethodCode, hasInvoicePayment)
        ' A NULL status counts as 1, so invoices without a status value are included.
        Dim statusCondition = If(hasInvoiceStatus, " AND ISNULL(ii.InvoiceStatus,1)=1", "")
        Dim headerDiscountSql = If(hasHeaderDiscountAmount, "ISNULL(ii.InvoiceDiscountAmount,0)", "0")
        Dim extraChargesSql = If(hasExtraCharges, "ISNULL(ii.ExtraCharges,0)", "0")
        Dim averageCostSourceSql = If(hasCostPrice, "SUM(ISNULL(ip.CostPrice,0) * ISNULL(ip.Qty,0))", "0")
        ' The alternative cost is line total minus margin; without a Margin column it falls back
        ' to the average-cost expression, so both cost options then give the same figure.
        Dim alternativeCostSourceSql = If(hasMargin, "SUM(ISNULL(ip.TotalAmount,0) - ISNULL(ip.Margin,0))", averageCostSourceSql)

        ' The detail OUTER APPLY aggregates product lines per invoice and always yields one row;
        ' an invoice with no lines gets NULL sums, which the outer ISNULL turns into zero.
        Dim sql As String =
            "SELECT ii.Inv_ID," & vbLf &
            "        " & paymentCodeSql & " AS PaymentMethodCode," & vbLf &
            "        CAST(ISNULL(ii.GrandTotal,0) AS DECIMAL(18,4)) AS GrandTotal," & vbLf &
            "        CAST(" & headerDiscountSql & " AS DECIMAL(18,4)) AS HeaderDiscountAmount," & vbLf &
            "        CAST(" & extraChargesSql & " AS DECIMAL(18,4)) AS ExtraCharges," & vbLf &
            "        CAST(ISNULL(det.GrossAmount,0) AS DECIMAL(18,4)) AS GrossAmount," & vbLf &
            "        CAST(ISNULL(det.LineTotalAmount,0) AS DECIMAL(18,4)) AS LineTotalAmount," & vbLf &
            "        CAST(ISNULL(det.AverageCostAmount,0) AS DECIMAL(18,4)) AS AverageCostAmount," & vbLf &
            "        CAST(ISNULL(det.AlternativeCostAmount,0) AS DECIMAL(18,4)) AS AlternativeCostAmount" & vbLf &
            "FROM dbo.InvoiceInfo ii" & vbLf &
            invoicePaymentJoin & vbLf &
            "OUTER APPLY (" & vbLf &
            "    SELECT SUM(ISNULL(ip.Amount,0)) AS GrossAmount," & vbLf &
            "           SUM(ISNULL(ip.TotalAmount,0)) AS LineTotalAmount," & vbLf &
            "           " & averageCostSourceSql & " AS AverageCostAmount," & vbLf &
            "           " & alternativeCostSourceSql & " AS AlternativeCostAmount" & vbLf &
            "    FROM dbo.Invoice_Product ip" & vbLf &
            "    WHERE ip.InvoiceID = ii.Inv_ID" & vbLf &
            ") det" & vbLf &
            "WHERE ii.InvoiceDate >= @FromDate" & vbLf &
            "  AND ii.InvoiceDate < @ToDate" & statusCondition

        Using cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@FromDate", fromDate)
            cmd.Parameters.AddWithValue("@ToDate", toDateExclusive)

            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    Dim paymentMethodCode = SafeInt(rd("PaymentMethodCode"))
                    Dim grandTotal = SafeDecimal(rd("GrandTotal"))
                    Dim extraCharges = SafeDecimal(rd("ExtraCharges"))
                    ' Header after-discount is the grand total less extra charges, floored at
                    ' zero.
                    Dim headerAfterDiscount = Math.Max(0D, grandTotal - extraCharges)
                    Dim grossAmount = SafeDecimal(rd("GrossAmount"))
                    Dim lineTotalAmount = SafeDecimal(rd("LineTotalAmount"))
                    ' Gross sales is the larger of the line Amount sum and the header figure
                    ' rebuilt by adding the header discount back. Example: GrandTotal 110,
                    ' ExtraCharges 10, header discount 15 and line sum 120 give after-discount
                    ' 100, rebuilt header 115, gross 120, and a stored discount of 20.
                    Dim grossSales = Math.Max(grossAmount, headerAfterDiscount + SafeDecimal(rd("HeaderDiscountAmount")))
                    ' When both candidates are zero or negative, gross falls back to the larger of
                    ' the grand total and the line TotalAmount sum.
                    If grossSales <= 0 Then
                        grossSales = Math.Max(grandTotal, lineTotalAmount)
                    End If

                    items.Add(New SalesInvoiceSummaryItem With {
                        .InvoiceId = SafeInt(rd("Inv_ID")),
                        .PaymentMethodCode = paymentMethodCode,
                        .GrossSales = grossSales,
                        .AfterDiscount = headerAfterDiscount,
                        .HomeDeliveryAfterDiscount = If(paymentMethodCode = 2, headerAfterDiscount, 0D),
                        .ContractAfterDiscount = If(paymentMethodCode = 5, headerAfterDiscount, 0D),
                        .HeaderDiscountAmount = Math.Max(0D, grossSales - headerAfterDiscount),
                        .CostAverage = SafeDecimal(rd("AverageCostAmount")),
                        .CostAlternative = SafeDecimal(rd("AlternativeCostAmount"))
                    })
                End While
            End Using
        End Using

        Return items
    End Function

    ''' <summary>
    ''' Loads returns in range with their cost and, through the LEFT JOINed invoice, the payment
    ''' code of the original sale. Without a SalesReturn table the list is empty and the sales grid
    ''' shows no returns.
    ''' </summary>
    Private Function LoadSalesReturns(cn As SqlConnection, fromDate As Date, toDateExclusive As Date) As List(Of SalesReturnSummaryItem)
        Dim items As New List(Of SalesReturnSummaryItem)
        If Not TableExists(cn, "SalesReturn") Then
            Return items
        End If

        Dim hasSalesInvoicePayment = TableExists(cn, "Invoice_Payment")
        Dim hasSalesInvoiceInfoPaymentMethodCode = ColumnExists(cn, "InvoiceInfo", "PaymentMethodCode")
        Dim hasSalesInvoicePaymentMethodCode = hasSalesInvoicePayment AndAlso ColumnExists(cn, "Invoice_Payment", "PaymentMethodCode")
        Dim hasSalesInvoicePaymentMode = hasSalesInvoicePayment AndAlso ColumnExists(cn, "Invoice_Payment", "PaymentMode")
        ' Cost columns are probed only when the detail table exists.
        Dim hasMargin = TableExists(cn, "SalesReturn_Join") AndAlso ColumnExists(cn, "SalesReturn_Join", "Margin")
        Dim hasCostPrice = TableExists(cn, "SalesReturn_Join") AndAlso ColumnExists(cn, "SalesReturn_Join", "CostPrice")
        Dim invoicePaymentJoin As String = ""

        If hasSalesInvoicePayment Then
            invoicePaymentJoin =
                " OUTER APPLY ( SELECT TOP 1 " &
                If(hasSalesInvoicePaymentMethodCode, "ISNULL(ip.PaymentMethodCode,0)", "0") &
                " AS PaymentMethodCode, " &
                If(hasSalesInvoicePaymentMode, "LTRIM(RTRIM(ISNULL(ip.PaymentMode,N'')))", "N''") &
                " AS PaymentMode " &
                " FROM dbo.Invoice_Payment ip WHERE ip.InvoiceID = ii.Inv_ID ) pay "
        End If

        Dim paymentCodeSql = BuildInvoicePaymentCodeSql(hasSalesInvoiceInfoPaymentMethodCode, hasSalesInvoicePayment)
        Dim averageCostSql = If(hasCostPrice, "SUM(ISNULL(srj.CostPrice,0) * ISNULL(srj.ReturnQty,0))", "0")
        Dim alternativeCostSql = If(hasMargin, "SUM(ISNULL(srj.TotalAmount,0) - ISNULL(srj.Margin,0))", averageCostSql)
        Dim detailJoin As String = ""

        ' Without the detail table, a constant zero row keeps the det column references in the
        ' main query valid.
        If TableExists(cn, "SalesReturn_Join") Then
            detailJoin =
                " OUTER APPLY ( SELECT " & averageCostSql & " AS AverageCostAmount, " &
                alternativeCostSql & " AS AlternativeCostAmount " &
                " FROM dbo.SalesReturn_Join srj WHERE srj.SalesReturnID = sr.SR_ID ) det "
        Else
            detailJoin =
                " OUTER APPLY ( SELECT CAST(0 AS DECIMAL(18,4)) AS AverageCostAmount, CAST(0 AS DECIMAL(18,4)) AS AlternativeCostAmount ) det "
        End If

        ' Unlike the invoice query, this one applies no status filter.
        Dim sql As String =
            "SELECT sr.SR_ID," & vbLf &
            "        ISNULL(sr.SalesID,0) AS SalesID," & vbLf &
            "        " & paymentCodeSql & " AS PaymentMethodCode," & vbLf &
            "        CAST(ISNULL(sr.GrandTotal,0) AS DECIMAL(18,4)) AS GrandTotal," & vbLf &
            "        CAST(ISNULL(det.AverageCostAmount,0) AS DECIMAL(18,4)) AS AverageCostAmount," & vbLf &
            "        CAST(ISNULL(det.AlternativeCostAmount,0) AS DECIMAL(18,4)) AS AlternativeCostAmount" & vbLf &
            "FROM dbo.SalesReturn sr" & vbLf &
            "LEFT JOIN dbo.InvoiceInfo ii ON ii.Inv_ID = sr.SalesID" & vbLf &
            invoicePaymentJoin & vbLf &
            detailJoin & vbLf &
            "WHERE sr.[Date] >= @FromDate" & vbLf &
            "  AND sr.[Date] < @ToDate"

        Using cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@FromDate", fromDate)
            cmd.Parameters.AddWithValue("@ToDate", toDateExclusive)
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    ' A NULL SalesID reads as 0, which marks the return as general rather than
                    ' tied to an invoice.
                    Dim salesId = SafeInt(rd("SalesID"))
                    items.Add(New SalesReturnSummaryItem With {
                        .ReturnId = SafeInt(rd("SR_ID")),
                        .SalesId = salesId,
                        .SourcePaymentMethodCode = SafeInt(rd("PaymentMethodCode")),
                        .GrandTotal = SafeDecimal(rd("GrandTotal")),
                        .CostAverage = SafeDecimal(rd("AverageCostAmount")),
                        .CostAlternative = SafeDecimal(rd("AlternativeCostAmount")),
                        .IsInvoiceReturn = salesId > 0
                    })
                End While
            End Using
        End Using

        Return items
    End Function

    ''' <summary>
    ''' Loads purchases in range from Stock and adds exclusion conditions only for the columns that
    ''' exist; a NULL in IsDeleted or PurchaseSaveState counts as 0, so the row is kept.
    ''' </summary>
    Private Function LoadPurchases(cn As SqlConnection, fromDate As Date, toDateExclusive As Date) As List(Of PurchaseSummaryItem)
        Dim items As New List(Of PurchaseSummaryItem)
        If Not TableExists(cn, "Stock") Then
            Return items
        End If

        Dim purchaseConditions As New List(Of String) From {
            "s.[Date] >= @FromDate",
            "s.[Date] < @ToDate"
        }

        If ColumnExists(cn, "Stock", "IsDeleted") Then
            purchaseConditions.Add("ISNULL(s.IsDeleted,0)=0")
        End If

        If ColumnExists(cn, "Stock", "PurchaseSaveState") Then
            purchaseConditions.Add("ISNULL(s.PurchaseSaveState,0)=0")
        End If

        ' Only fixed condition strings are joined into the WHERE clause, and the dates still go in
        ' as parameters.
        Dim sql As String =
            "SELECT s.ST_ID," & vbLf &
            "        LTRIM(RTRIM(ISNULL(s.PurchaseType,N''))) AS PurchaseType," & vbLf &
            "        CAST(ISNULL(s.GrandTotal,0) AS DECIMAL(18,4)) AS GrandTotal" &
            vbLf & "FROM dbo.Stock s" &
            vbLf & "WHERE " & String.Join(" AND ", purchaseConditions)

        Using cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@FromDate", fromDate)
            cmd.Parameters.AddWithValue("@ToDate", toDateExclusive)
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    items.Add(New PurchaseSummaryItem With {
                        .PurchaseId = SafeInt(rd("ST_ID")),
                        .PurchaseType = SafeString(rd("PurchaseType")),
                        .GrandTotal = SafeDecimal(rd("GrandTotal"))
                    })
                End While
            End Using
        End Using

        Return items
    End Function

    ''' <summary>
    ''' Purchase returns in range with their trimmed payment mode; without the table the list is
    ''' empty.
    ''' </summary>
    Private Function LoadPurchaseReturns(cn As SqlConnection, fromDate As Date, toDateExclusive As Date) As List(Of PurchaseReturnSummaryItem)
        Dim items As New List(Of PurchaseReturnSummaryItem)
        If Not TableExists(cn, "PurchaseReturn") Then
            Return items
        End If

        Dim sql As String =
            "SELECT pr.PR_ID," & vbLf &
            "        ISNULL(pr.PurchaseID,0) AS PurchaseID," & vbLf &
            "        LTRIM(RTRIM(ISNULL(pr.PaymentMode,N''))) AS PaymentMode," & vbLf &
            "        CAST(ISNULL(pr.GrandTotal,0) AS DECIMAL(18,4)) AS GrandTotal" & vbLf &
            "FROM dbo.PurchaseReturn pr" & vbLf &
            "WHERE pr.[Date] >= @FromDate" & vbLf &
            "  AND pr.[Date] < @ToDate"

        Using cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@FromDate", fromDate)
            cmd.Parameters.AddWithValue("@ToDate", toDateExclusive)
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    items.Add(New PurchaseReturnSummaryItem With {
                        .ReturnId = SafeInt(rd("PR_ID")),
                        .PurchaseId = SafeInt(rd("PurchaseID")),
                        .PaymentMode = SafeString(rd("PaymentMode")),
                        .GrandTotal = SafeDecimal(rd("GrandTotal"))
                    })
                End While
            End Using
        End Using

        Return items
    End Function

    ''' <summary>
    ''' Sum of voucher grand totals in range. The result is 0 when the table is absent or no rows
    ''' match, because the outer ISNULL turns an empty SUM into 0.
    ''' </summary>
    Private Function LoadOtherExpenses(cn As SqlConnection, fromDate As Date, toDateExclusive As Date) As Decimal
        If Not TableExists(cn, "Voucher") Then
            Return 0D
        End If

        Using cmd As New SqlCommand("SELECT CAST(ISNULL(SUM(ISNULL(GrandTotal,0)),0) AS DECIMAL(18,4)) FROM dbo.Voucher WHERE [Date] >= @FromDate AND [Date] < @ToDate", cn)
            cmd.Parameters.AddWithValue("@FromDate", fromDate)
            cmd.Parameters.AddWithValue("@ToDate", toDateExclusive)
            Return SafeDecimal(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Builds the sales table with one row per row definition, an optional row for invoices whose
    ''' code no definition covers, and a closing grand-total row. Every value is stored as a
    ''' formatted string, so later code compares and prints text rather than numbers.
    ''' </summary>
    Private Sub BindSalesGrid(salesInvoices As List(Of SalesInvoiceSummaryItem), salesReturns As List(Of SalesReturnSummaryItem), totalExpenses As Decimal)
        Dim dt As New DataTable
        dt.Columns.Add("InvoiceType")
        dt.Columns.Add("GrossSales")
        dt.Columns.Add("AfterDiscount")
        dt.Columns.Add("HomeDeliveryAfterDiscount")
        dt.Columns.Add("ContractAfterDiscount")
        dt.Columns.Add("TotalReturn")
        dt.Columns.Add("NetCashReturn")
        dt.Columns.Add("HomeDeliveryReturn")
        dt.Columns.Add("ContractReturn")
        dt.Columns.Add("NetSales")
        dt.Columns.Add("DiscountPer")
        dt.Columns.Add("DiscountAmount")
        dt.Columns.Add("SalesCost")
        dt.Columns.Add("Profit")
        dt.Columns.Add("NetProfit")
        dt.Columns.Add("InvoicesCount")
        dt.Columns.Add("CountRatio")
        dt.Columns.Add("ValueRatio")

        Dim rows = BuildSalesRowDefinitions(salesInvoices)
        Dim totalInvoicesCount = salesInvoices.Count
        ' Base for the defined rows' value ratios and expense shares: the after-discount sum of
        ' invoices whose code belongs to some definition. Example: code 1 and code 4 invoices of
        ' 300 and 200 plus a code 6 invoice of 50 give a base of 500, so a row with 200 shows 40
        ' %.
        Dim totalAfterDiscount = 0D

        For Each rowDef In rows
            Dim currentRowDef = rowDef
            totalAfterDiscount += salesInvoices.Where(Function(x) currentRowDef.PaymentCodes.Contains(x.PaymentMethodCode)).Sum(Function(x) x.AfterDiscount)
        Next

        ' With the expenses option off the grid receives zero, so net profit equals profit; the
        ' footer label still shows the voucher total.
        Dim totalExpensesForGrid = If(chkIncludeExpenses.Checked, totalExpenses, 0D)
        ' Union of the codes claimed by the defined rows; invoices and returns with any other code
        ' go to the extra row.
        Dim numericCodes As New HashSet(Of Integer)(rows.SelectMany(Function(x) x.PaymentCodes))

        For Each definition In rows
            Dim rowDefinition = definition
            Dim rowInvoices = salesInvoices.Where(Function(x) rowDefinition.PaymentCodes.Contains(x.PaymentMethodCode)).ToList
            ' Only invoice returns are matched to rows, by the payment code of the invoice they
            ' came from; general returns appear only in the footer label.
            Dim rowReturns = salesReturns.Where(Function(x) x.IsInvoiceReturn AndAlso rowDefinition.PaymentCodes.Contains(x.SourcePaymentMethodCode)).ToList
            dt.Rows.Add(BuildSalesRowValues(rowDefinition.Name, rowInvoices, rowReturns, totalInvoicesCount, totalAfterDiscount, totalExpensesForGrid))
        Next

        Dim otherInvoices = salesInvoices.Where(Function(x) Not numericCodes.Contains(x.PaymentMethodCode)).ToList
        Dim otherReturns = salesReturns.Where(Function(x) x.IsInvoiceReturn AndAlso Not numericCodes.Contains(x.SourcePaymentMethodCode)).ToList
        ' The extra row appears only when unmatched invoices or returns exist, and its ratios use
        ' the defined base plus its own after-discount amount (550 in the example above).
        If otherInvoices.Count > 0 OrElse otherReturns.Count > 0 Then
            dt.Rows.Add(BuildSalesRowValues("أخرى", otherInvoices, otherReturns, totalInvoicesCount, totalAfterDiscount + otherInvoices.Sum(Function(x) x.AfterDiscount), totalExpensesForGrid))
        End If

        ' The total row covers all invoices and all invoice returns. Its ratio base is the defined
        ' base plus the unmatched invoices, or the plain sum over all invoices when that is zero
        ' or less; passing True makes it take the whole expense amount and show 100 % ratios.
        dt.Rows.Add(BuildSalesRowValues("الإجمالي", salesInvoices, salesReturns.Where(Function(x) x.IsInvoiceReturn).ToList, totalInvoicesCount, If(totalAfterDiscount + otherInvoices.Sum(Function(x) x.AfterDiscount) <= 0, salesInvoices.Sum(Function(x) x.AfterDiscount), totalAfterDiscount + otherInvoices.Sum(Function(x) x.AfterDiscount)), totalExpensesForGrid, True))

        ' Visibility and highlighting are applied after binding because both read the bound rows.
        dgvSales.DataSource = dt
        ApplyContractVisibility()
        HighlightTotalRow(dgvSales)
    End Sub

    ''' <summary>
    ''' Computes one row's figures and returns them formatted, in the same order as the DataTable
    ''' columns.
    ''' </summary>
    Private Function BuildSalesRowValues(rowName As String, rowInvoices As List(Of SalesInvoiceSummaryItem), rowReturns As List(Of SalesReturnSummaryItem), totalInvoiceCount As Integer, totalAfterDiscount As Decimal, totalExpenses As Decimal, Optional isTotalRow As Boolean = False) As Object()
        Dim grossSales = rowInvoices.Sum(Function(x) x.GrossSales)
        Dim afterDiscount = rowInvoices.Sum(Function(x) x.AfterDiscount)
        Dim homeDeliveryAfterDiscount = rowInvoices.Sum(Function(x) x.HomeDeliveryAfterDiscount)
        Dim contractAfterDiscount = rowInvoices.Sum(Function(x) x.ContractAfterDiscount)
        ' The after-discount column shows what remains once home delivery (code 2) and contract
        ' (code 5) amounts are taken out, floored at zero. Example: a cash row with a code 1
        ' invoice of 100 and a code 2 invoice of 40 shows 100, with 40 in the home delivery
        ' column.
        Dim netAfterDiscount = afterDiscount - homeDeliveryAfterDiscount - contractAfterDiscount
        If netAfterDiscount < 0D Then
            netAfterDiscount = 0D
        End If

        Dim totalReturn = rowReturns.Sum(Function(x) x.GrandTotal)
        Dim homeDeliveryReturn = rowReturns.Where(Function(x) x.SourcePaymentMethodCode = 2).Sum(Function(x) x.GrandTotal)
        Dim contractReturn = rowReturns.Where(Function(x) x.SourcePaymentMethodCode = 5).Sum(Function(x) x.GrandTotal)
        ' Net cash return makes the same split on the return side, by source invoice code, floored
        ' at zero.
        Dim netCashReturn = totalReturn - homeDeliveryReturn - contractReturn
        If netCashReturn < 0D Then
            netCashReturn = 0D
        End If

        ' The checkbox picks which of the two precomputed cost figures is used; return cost is
        ' subtracted from invoice cost, and the result is floored at zero.
        Dim salesCost = If(chkAverageCost.Checked,
            rowInvoices.Sum(Function(x) x.CostAverage) - rowReturns.Sum(Function(x) x.CostAverage),
            rowInvoices.Sum(Function(x) x.CostAlternative) - rowReturns.Sum(Function(x) x.CostAlternative))
        If salesCost < 0 Then
            salesCost = 0D
        End If

        ' Net sales subtract all of the row's invoice returns from the full after-discount amount,
        ' not from the net column shown beside it.
        Dim netSales = afterDiscount - totalReturn
        Dim discountAmount = Math.Max(0D, grossSales - afterDiscount)
        ' The discount percentage is the discount over gross, and a zero gross gives 0 instead of
        ' dividing.
        Dim discountPercentage = If(grossSales > 0D, (discountAmount / grossSales) * 100D, 0D)
        Dim profit = netSales - salesCost
        Dim expensesPortion = 0D
        ' Expenses are spread in proportion to after-discount value, and the total row takes all
        ' of them. Example: expenses 50, base 500 and a row of 200 give a share of 20.
        If totalExpenses > 0D AndAlso totalAfterDiscount > 0D Then
            If isTotalRow Then
                expensesPortion = totalExpenses
            Else
                expensesPortion = totalExpenses * (afterDiscount / totalAfterDiscount)
            End If
        End If
        Dim netProfit = profit - expensesPortion
        Dim invoicesCount = rowInvoices.Count
        ' The count ratio is taken against all invoices in range; for example, 3 of 12 invoices
        ' gives 25 %.
        Dim countRatio As Decimal = CDec(If(totalInvoiceCount > 0, invoicesCount / totalInvoiceCount * 100.0R, 0.0R))
        Dim valueRatio = If(totalAfterDiscount > 0D, (afterDiscount / totalAfterDiscount) * 100D, 0D)

        ' The total row is forced to 100 % whenever its base is positive, instead of using its
        ' computed ratio.
        If isTotalRow Then
            countRatio = If(totalInvoiceCount > 0, 100D, 0D)
            valueRatio = If(totalAfterDiscount > 0D, 100D, 0D)
        End If

        Return New Object() {
            rowName,
            FormatAmount(grossSales),
            FormatAmount(netAfterDiscount),
            FormatAmount(homeDeliveryAfterDiscount),
            FormatAmount(contractAfterDiscount),
            FormatAmount(totalReturn),
            FormatAmount(netCashReturn),
            FormatAmount(homeDeliveryReturn),
            FormatAmount(contractReturn),
            FormatAmount(netSales),
            FormatPercent(discountPercentage),
            FormatAmount(discountAmount),
            FormatAmount(salesCost),
            FormatAmount(profit),
            FormatAmount(netProfit),
            invoicesCount.ToString(_reportCulture),
            FormatPercent(countRatio),
            FormatPercent(valueRatio)
        }
    End Function

    ''' <summary>
    ''' Groups purchases by type text and returns by payment mode, comparing normalized text against
    ''' each definition's sets; returns split into invoice and general by PurchaseId.
    ''' </summary>
    Private Sub BindPurchasesGrid(purchases As List(Of PurchaseSummaryItem), purchaseReturns As List(Of PurchaseReturnSummaryItem))
        Dim dt As New DataTable
        dt.Columns.Add("PaymentType")
        dt.Columns.Add("PurchaseInvoices")
        dt.Columns.Add("PurchaseInvoiceReturn")
        dt.Columns.Add("PurchaseGeneralReturn")

        Dim rows = BuildPurchaseRowDefinitions()

        For Each rowDef In rows
            Dim currentRowDef = rowDef
            ' Both sides pass through NormalizeText, because the definition sets were normalized
            ' when they were built.
            Dim purchaseInvoices = purchases.Where(Function(x) currentRowDef.PurchaseTypeNames.Contains(NormalizeText(x.PurchaseType))).Sum(Function(x) x.GrandTotal)
            Dim invoiceReturn = purchaseReturns.Where(Function(x) x.PurchaseId > 0 AndAlso currentRowDef.PurchaseReturnModes.Contains(NormalizeText(x.PaymentMode))).Sum(Function(x) x.GrandTotal)
            Dim generalReturn = purchaseReturns.Where(Function(x) x.PurchaseId <= 0 AndAlso currentRowDef.PurchaseReturnModes.Contains(NormalizeText(x.PaymentMode))).Sum(Function(x) x.GrandTotal)
            dt.Rows.Add(currentRowDef.Name, FormatAmount(purchaseInvoices), FormatAmount(invoiceReturn), FormatAmount(generalReturn))
        Next

        ' The totals sum every purchase and return, including those whose text matched no row, so
        ' a total can exceed the sum of the rows above it.
        dt.Rows.Add("الإجمالي",
            FormatAmount(purchases.Sum(Function(x) x.GrandTotal)),
            FormatAmount(purchaseReturns.Where(Function(x) x.PurchaseId > 0).Sum(Function(x) x.GrandTotal)),
            FormatAmount(purchaseReturns.Where(Function(x) x.PurchaseId <= 0).Sum(Function(x) x.GrandTotal)))

        dgvPurchases.DataSource = dt
        HighlightTotalRow(dgvPurchases)
    End Sub

    ''' <summary>
    ''' Fixed rows take codes {1,2}, {4} and {3}. The code 5 row is added when the option is on or
    ''' any invoice in range carries code 5, so code 5 invoices always get their own row.
    ''' </summary>
    Private Function BuildSalesRowDefinitions(salesInvoices As List(Of SalesInvoiceSummaryItem)) As List(Of SummaryRowDefinition)
        Dim items As New List(Of SummaryRowDefinition)
        items.Add(New SummaryRowDefinition With {
            .Name = "كاش",
            .PaymentCodes = New HashSet(Of Integer)(New Integer() {1, 2})
        })
        items.Add(New SummaryRowDefinition With {
            .Name = "أجل",
            .PaymentCodes = New HashSet(Of Integer)(New Integer() {4})
        })
        items.Add(New SummaryRowDefinition With {
            .Name = "فيزا",
            .PaymentCodes = New HashSet(Of Integer)(New Integer() {3})
        })

        If chkShowContracts.Checked OrElse salesInvoices.Any(Function(x) x.PaymentMethodCode = 5) Then
            items.Add(New SummaryRowDefinition With {
                .Name = "تعاقد",
                .PaymentCodes = New HashSet(Of Integer)(New Integer() {5})
            })
        End If

        Return items
    End Function

    ''' <summary>
    ''' Every name is passed through NormalizeText, so matching tolerates alef, ya and ta marbuta
    ''' spelling variants, letter case and surrounding spaces.
    ''' </summary>
    Private Function BuildPurchaseRowDefinitions() As List(Of SummaryRowDefinition)
        Dim items As New List(Of SummaryRowDefinition)
        items.Add(New SummaryRowDefinition With {
            .Name = "نقدي",
            .PurchaseTypeNames = New HashSet(Of String)(New String() {NormalizeText("كاش"), NormalizeText("نقدي")}),
            .PurchaseReturnModes = New HashSet(Of String)(New String() {NormalizeText("نقدي"), NormalizeText("نقدى"), NormalizeText("نقدا")})
        })
        items.Add(New SummaryRowDefinition With {
            .Name = "أجل",
            .PurchaseTypeNames = New HashSet(Of String)(New String() {NormalizeText("أجل"), NormalizeText("اجل")}),
            .PurchaseReturnModes = New HashSet(Of String)(New String() {NormalizeText("أجل"), NormalizeText("اجل")})
        })
        items.Add(New SummaryRowDefinition With {
            .Name = "أوراق مالية",
            .PurchaseTypeNames = New HashSet(Of String)(New String() {NormalizeText("أوراق مالية"), NormalizeText("اوراق مالية"), NormalizeText("شيك"), NormalizeText("شيكات")}),
            .PurchaseReturnModes = New HashSet(Of String)(New String() {NormalizeText("أوراق مالية"), NormalizeText("اوراق مالية"), NormalizeText("شيك"), NormalizeText("شيكات")})
        })
        Return items
    End Function

    ''' <summary>
    ''' The contract columns show when the option is on or any bound row has a contract figure other
    ''' than formatted zero; the comparison is on text because the cells hold formatted strings.
    ''' </summary>
    Private Sub ApplyContractVisibility()
        Dim showContract = chkShowContracts.Checked OrElse dgvSales.Rows.Cast(Of DataGridViewRow).Any(Function(row) row.Cells("ContractAfterDiscount").Value IsNot Nothing AndAlso row.Cells("ContractAfterDiscount").Value.ToString() <> FormatAmount(0D))
        If dgvSales.Columns.Contains("ContractAfterDiscount") Then
            dgvSales.Columns("ContractAfterDiscount").Visible = showContract
        End If
        If dgvSales.Columns.Contains("ContractReturn") Then
            dgvSales.Columns("ContractReturn").Visible = showContract
        End If
    End Sub

    ''' <summary>
    ''' Styles the last row, which both bind methods always make the total row.
    ''' </summary>
    Private Sub HighlightTotalRow(grid As DataGridView)
        If grid Is Nothing OrElse grid.Rows.Count = 0 Then
            Return
        End If

        Dim row = grid.Rows(grid.Rows.Count - 1)
        row.DefaultCellStyle.BackColor = Color.LemonChiffon
        row.DefaultCellStyle.ForeColor = Color.Navy
        row.DefaultCellStyle.SelectionBackColor = Color.Goldenrod
        row.DefaultCellStyle.SelectionForeColor = Color.Navy
    End Sub

    ''' <summary>
    ''' Builds the SQL expression for an invoice's payment code. Without the payment table the
    ''' invoice header code is used. Otherwise a positive code on the payment row wins, then a
    ''' positive header code, then the payment-mode text mapped to codes 1 to 8, and finally the
    ''' header code (or 0) when the text is not recognised.
    ''' </summary>
    Private Function BuildInvoicePaymentCodeSql(hasInvoiceInfoPaymentCode As Boolean, hasInvoicePaymentTable As Boolean) As String
        Dim invoiceInfoPaymentSql = If(hasInvoiceInfoPaymentCode, "ISNULL(ii.PaymentMethodCode,0)", "0")
        If Not hasInvoicePaymentTable Then
            Return invoiceInfoPaymentSql
        End If

        Return "CASE" & vbLf &
               "    WHEN ISNULL(pay.PaymentMethodCode,0) > 0 THEN ISNULL(pay.PaymentMethodCode,0)" & vbLf &
               "    WHEN " & invoiceInfoPaymentSql & " > 0 THEN " & invoiceInfoPaymentSql & vbLf &
               "    ELSE CASE" & vbLf &
               "             WHEN LTRIM(RTRIM(ISNULL(pay.PaymentMode,N''))) IN (N'نقدا', N'نقدي', N'نقدى') THEN 1" & vbLf &
               "             WHEN LTRIM(RTRIM(ISNULL(pay.PaymentMode,N''))) IN (N'توصيل منزلى', N'توصيل منزلي') THEN 2" & vbLf &
               "             WHEN LTRIM(RTRIM(ISNULL(pay.PaymentMode,N''))) IN (N'فيزا', N'فيزا كارت', N'بطاقة إئتمان') THEN 3" & vbLf &
               "             WHEN LTRIM(RTRIM(ISNULL(pay.PaymentMode,N''))) = N'أجل' THEN 4" & vbLf &
               "             WHEN LTRIM(RTRIM(ISNULL(pay.PaymentMode,N''))) = N'تعاقد' THEN 5" & vbLf &
               "             WHEN LTRIM(RTRIM(ISNULL(pay.PaymentMode,N''))) IN (N'انستاباي', N'انستاباى') THEN 6" & vbLf &
               "             WHEN LTRIM(RTRIM(ISNULL(pay.PaymentMode,N''))) IN (N'محفظة', N'محفظة ') THEN 7" & vbLf &
               "             WHEN LTRIM(RTRIM(ISNULL(pay.PaymentMode,N''))) = N'مختلط' THEN 8" & vbLf &
               "             ELSE " & invoiceInfoPaymentSql & vbLf &
               "         END" & vbLf &
               " END"
    End Function

    ''' <summary>
    ''' Print mode 0 only informs the user, 2 prints straight to the configured printer, and any
    ''' other value opens the preview.
    ''' </summary>
    Private Sub ExecuteConfiguredReportPrint()
        Dim settings = GetCurrentCompanySettingsSnapshot()
        Dim printMode = CompanySettingsHelper.NormalizeSalesPrintMode(settings.ReportPrintMode)
        Dim printerName = If(settings.ReportPrinterName, "").Trim()

        Select Case printMode
            Case 0
                MessageBox.Show("إعداد طباعة التقارير في شاشة الشركة مضبوط على عدم الطباعة.", "إجماليات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case 2
                PrintReportDirect(printerName)
            Case Else
                ShowReportPreview(printerName)
        End Select
    End Sub

    ''' <summary>
    ''' The document's print controller is swapped for a preview controller while the dialog is
    ''' open, and the Finally block restores it even if the preview throws.
    ''' </summary>
    Private Sub ShowReportPreview(Optional printerName As String = "")
        If Not ValidateReportForPrinting() Then
            Return
        End If

        Try
            ApplyConfiguredReportPrinter(printerName)
            Dim previousPrintController = _reportPrintDocument.PrintController
            _reportPrintDocument.PrintController = New PreviewPrintController()
            Try
                Using previewForm = CreateReportPreviewForm()
                    previewForm.ShowDialog(Me)
                End Using
            Finally
                _reportPrintDocument.PrintController = previousPrintController
            End Try
        Catch ex As Exception
            MessageBox.Show("تعذر فتح معاينة التقرير." & vbCrLf & ex.Message, "إجماليات", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a single-page preview window around the shared PrintDocument, with zoom and page
    ''' buttons. The page count comes from rendering the document once through the preview
    ''' controller when the form is shown.
    ''' </summary>
    Private Function CreateReportPreviewForm() As Form
        Dim previewForm As New Form With {
            .Text = "معاينة الإجماليات",
            .StartPosition = FormStartPosition.CenterParent,
            .WindowState = FormWindowState.Maximized,
            .RightToLeft = RightToLeft.No,
            .RightToLeftLayout = False,
            .BackColor = Color.Gainsboro,
            .Font = New Font("Tahoma", 9, FontStyle.Bold)
        }

        Dim pnlTop As New Panel With {
            .Dock = DockStyle.Top,
            .Height = 48,
            .Padding = New Padding(10, 8, 10, 8),
            .BackColor = Color.WhiteSmoke
        }
        Dim btnClosePreview As New Button With {
            .Text = "إغلاق",
            .Width = 88,
            .Dock = DockStyle.Left,
            .BackColor = Color.White,
            .FlatStyle = FlatStyle.Popup
        }
        Dim btnZoomOutPreview As New Button With {
            .Text = "-",
            .Width = 46,
            .Dock = DockStyle.Right,
            .BackColor = Color.White,
            .FlatStyle = FlatStyle.Popup
        }
        Dim btnZoomInPreview As New Button With {
            .Text = "+",
            .Width = 46,
            .Dock = DockStyle.Right,
            .BackColor = Color.White,
            .FlatStyle = FlatStyle.Popup
        }
        Dim btnPrevPreview As New Button With {
            .Text = ">",
            .Width = 46,
            .Dock = DockStyle.Right,
            .BackColor = Color.White,
            .FlatStyle = FlatStyle.Popup
        }
        Dim btnNextPreview As New Button With {
            .Text = "<",
            .Width = 46,
            .Dock = DockStyle.Right,
            .BackColor = Color.White,
            .FlatStyle = FlatStyle.Popup
        }
        Dim lblPageInfo As New Label With {
            .Width = 120,
            .Dock = DockStyle.Right,
            .TextAlign = ContentAlignment.MiddleCenter,
            .ForeColor = Color.DarkSlateGray
        }
        Dim lblPreviewInfo As New Label With {
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleCenter,
            .ForeColor = Color.DarkSlateGray,
            .Text = "معاينة صفحة واحدة بحجم مناسب"
        }

        ' One row by one column starting at page 0 shows a single page, and AutoZoom fits it to
        ' the window until a zoom button is pressed.
        Dim previewControl As New PrintPreviewControl With {
            .Dock = DockStyle.Fill,
            .Document = _reportPrintDocument,
            .UseAntiAlias = False,
            .Rows = 1,
            .Columns = 1,
            .AutoZoom = True,
            .StartPage = 0
        }

        ' This is set only when ShowReportPreview has installed a PreviewPrintController;
        ' otherwise the page count stays at 1.
        Dim previewController = TryCast(_reportPrintDocument.PrintController, PreviewPrintController)
        Dim totalPages = 1
        ' Updates the page label and enables each arrow only when a page exists in its direction.
        Dim refreshPageInfo As Action =
            Sub()
                If totalPages < 1 Then totalPages = 1
                lblPageInfo.Text = "صفحة " & (previewControl.StartPage + 1).ToString() & " / " & totalPages.ToString()
                btnNextPreview.Enabled = previewControl.StartPage > 0
                btnPrevPreview.Enabled = previewControl.StartPage < totalPages - 1
            End Sub
        ' Calls Print on the document, which through the preview controller runs BeginPrint and
        ' every PrintPage, then reads how many pages were produced; any failure leaves a count of
        ' 1.
        Dim resetPreviewZoomToPage As Action =
            Sub()
                previewControl.AutoZoom = True
                previewControl.InvalidatePreview()
                If previewController IsNot Nothing Then
                    Try
                        _reportPrintDocument.Print()
                        Dim pageInfos = previewController.GetPreviewPageInfo()
                        If pageInfos IsNot Nothing AndAlso pageInfos.Length > 0 Then
                            totalPages = pageInfos.Length
                        Else
                            totalPages = 1
                        End If
                    Catch
                        totalPages = 1
                    End Try
                Else
                    totalPages = 1
                End If
                refreshPageInfo()
            End Sub

        ' Runs once the form is visible, so the page count reflects a complete render.
        AddHandler previewForm.Shown, Sub() resetPreviewZoomToPage()

        AddHandler btnClosePreview.Click, Sub() previewForm.Close()
        ' Zoom steps by 0.1 within 0.3 to 2.0 and turns AutoZoom off so the chosen zoom is kept.
        AddHandler btnZoomInPreview.Click, Sub()
                                               previewControl.AutoZoom = False
                                               previewControl.Zoom = Math.Min(previewControl.Zoom + 0.1, 2.0R)
                                           End Sub
        AddHandler btnZoomOutPreview.Click, Sub()
                                                previewControl.AutoZoom = False
                                                previewControl.Zoom = Math.Max(previewControl.Zoom - 0.1, 0.3R)
                                            End Sub
        ' The button showing "<" moves back one page and the one showing ">" moves forward,
        ' bounded by page 0 and the last counted page.
        AddHandler btnNextPreview.Click, Sub()
                                             If previewControl.StartPage > 0 Then
                                                 previewControl.StartPage -= 1
                                                 refreshPageInfo()
                                             End If
                                         End Sub
        AddHandler btnPrevPreview.Click, Sub()
                                             If previewControl.StartPage < totalPages - 1 Then
                                                 previewControl.StartPage += 1
                                                 refreshPageInfo()
                                             End If
                                         End Sub

        ' Docking lays out the last-added control first, so the close button goes to the left
        ' edge, the zoom buttons, arrows and page label stack in from the right, and the info
        ' label fills the middle.
        pnlTop.Controls.Add(lblPreviewInfo)
        pnlTop.Controls.Add(lblPageInfo)
        pnlTop.Controls.Add(btnNextPreview)
        pnlTop.Controls.Add(btnPrevPreview)
        pnlTop.Controls.Add(btnZoomInPreview)
        pnlTop.Controls.Add(btnZoomOutPreview)
        pnlTop.Controls.Add(btnClosePreview)

        ' The preview control is added before the panel, so the panel docks on top and the preview
        ' fills the rest.
        previewForm.Controls.Add(previewControl)
        previewForm.Controls.Add(pnlTop)
        Return previewForm
    End Function

    ''' <summary>
    ''' Direct printing installs a StandardPrintController and checks that the printer settings are
    ''' valid before printing; errors are shown in a message box rather than thrown.
    ''' </summary>
    Private Sub PrintReportDirect(Optional printerName As String = "")
        If Not ValidateReportForPrinting() Then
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
            MessageBox.Show(ex.Message, "إجماليات", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Printing needs at least one bound row in either grid.
    ''' </summary>
    Private Function ValidateReportForPrinting() As Boolean
        If dgvSales.RowCount = 0 AndAlso dgvPurchases.RowCount = 0 Then
            MessageBox.Show("لا توجد بيانات للطباعة.", "إجماليات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' A failure to read the company settings yields a default snapshot instead of an exception,
    ''' which is why callers guard ReportPrinterName against Nothing.
    ''' </summary>
    Private Function GetCurrentCompanySettingsSnapshot() As CompanySettingsSnapshot
        Try
            Return CompanySettingsHelper.GetCompanySettings(ModCS.cs, 0)
        Catch
            Return New CompanySettingsSnapshot()
        End Try
    End Function

    Private Function GetCurrentReportPrinterName() As String
        Return If(GetCurrentCompanySettingsSnapshot().ReportPrinterName, "").Trim()
    End Function

    ''' <summary>
    ''' A blank name keeps whatever printer the document already targets. Page settings are applied
    ''' again after the choice so that landscape A4 and the margins hold for the selected printer.
    ''' </summary>
    Private Sub ApplyConfiguredReportPrinter(printerName As String)
        Dim normalizedPrinterName = If(printerName, "").Trim()
        If normalizedPrinterName <> "" Then
            _reportPrintDocument.PrinterSettings.PrinterName = normalizedPrinterName
        End If

        EnsurePrintDocumentPageSettings()
    End Sub

    ''' <summary>
    ''' Sizes are in hundredths of an inch: 827 by 1169 is A4, with margins of 0.18 in left and
    ''' right and 0.20 in top and bottom. OriginAtMargins puts the drawing origin at the top-left
    ''' margin, which is why PrintPage lays out from 0,0.
    ''' </summary>
    Private Sub EnsurePrintDocumentPageSettings()
        Dim normalizedMargins As New Margins(18, 18, 20, 20)
        Dim a4Paper As New PaperSize("A4", 827, 1169)

        _reportPrintDocument.OriginAtMargins = True
        _reportPrintDocument.DefaultPageSettings.Landscape = True
        _reportPrintDocument.DefaultPageSettings.Margins = normalizedMargins
        _reportPrintDocument.DefaultPageSettings.PaperSize = a4Paper

        ' The printer-level defaults are set too where the printer allows it; any exception there
        ' is ignored, and the document-level settings still apply.
        Try
            _reportPrintDocument.PrinterSettings.DefaultPageSettings.Landscape = True
            _reportPrintDocument.PrinterSettings.DefaultPageSettings.Margins = normalizedMargins
            _reportPrintDocument.PrinterSettings.DefaultPageSettings.PaperSize = a4Paper
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Every print or preview pass, including the page-count render in the preview, restarts from
    ''' the first sales row on page 1.
    ''' </summary>
    Private Sub ReportPrintDocument_BeginPrint(sender As Object, e As PrintEventArgs)
        _printSection = TotalsPrintSection.Sales
        _printSalesRowIndex = 0
        _printPurchasesRowIndex = 0
        _printPageNumber = 0
    End Sub

    ''' <summary>
    ''' Draws one page as a state machine over _printSection. The header goes on every page,
    ''' followed by as much of the sales grid, purchases grid and footer line as fits above a strip
    ''' reserved for the page number. When a section runs out of room the page is closed with its
    ''' number and HasMorePages is set, and the next call resumes from the saved section and row
    ''' index.
    ''' </summary>
    Private Sub ReportPrintDocument_PrintPage(sender As Object, e As PrintPageEventArgs)
        _printPageNumber += 1
        e.Graphics.Clear(Color.White)
        e.Graphics.TextRenderingHint = TextRenderingHint.ClearTypeGridFit
        e.Graphics.SmoothingMode = SmoothingMode.HighQuality

        ' With OriginAtMargins on, the margin area starts at 0,0; if that area is empty, the page
        ' bounds inset by 18 units on each side are used instead.
        Dim bounds = New RectangleF(0, 0, e.MarginBounds.Width, e.MarginBounds.Height)
        If bounds.Width <= 0 OrElse bounds.Height <= 0 Then
            bounds = New RectangleF(e.PageBounds.Left + 18, e.PageBounds.Top + 18, e.PageBounds.Width - 36, e.PageBounds.Height - 36)
        End If

        Dim y As Single = bounds.Top
        y = DrawTotalsReportHeader(e.Graphics, bounds, y)
        ' Keeps 24 units at the bottom free for the page-number footer, which is 18 units high.
        Dim contentBottom = bounds.Bottom - 24
        Dim hasMorePages = False

        While _printSection <> TotalsPrintSection.Completed
            Select Case _printSection
                Case TotalsPrintSection.Sales
                    Dim completed = False
                    Dim nextY = DrawGridForPrinting(e.Graphics, bounds, y, contentBottom, lblSales.Text, dgvSales, _printSalesRowIndex, completed)
                    If Not completed Then
                        DrawPrintPageFooter(e.Graphics, bounds)
                        hasMorePages = True
                        Exit While
                    End If
                    ' A finished section leaves a 10-unit gap before the next section starts on
                    ' the same page.
                    y = nextY + 10
                    _printSection = TotalsPrintSection.Purchases
                Case TotalsPrintSection.Purchases
                    Dim completed = False
                    Dim nextY = DrawGridForPrinting(e.Graphics, bounds, y, contentBottom, lblPurchases.Text, dgvPurchases, _printPurchasesRowIndex, completed)
                    If Not completed Then
                        DrawPrintPageFooter(e.Graphics, bounds)
                        hasMorePages = True
                        Exit While
                    End If
                    y = nextY + 10
                    _printSection = TotalsPrintSection.Footer
                Case TotalsPrintSection.Footer
                    ' The one-line footer needs 22 units; if they are not left, it moves to a new
                    ' page.
                    If y + 22 > contentBottom Then
                        DrawPrintPageFooter(e.Graphics, bounds)
                        hasMorePages = True
                        Exit While
                    End If
                    DrawTotalsFooterSection(e.Graphics, bounds, y)
                    _printSection = TotalsPrintSection.Completed
            End Select
        End While

        ' On the last page the number is drawn here, since the early exits have already drawn it
        ' on the other pages.
        If Not hasMorePages Then
            DrawPrintPageFooter(e.Graphics, bounds)
        End If

        e.HasMorePages = hasMorePages
    End Sub

    ''' <summary>
    ''' Draws the title band (36 units with its gap), the captured date range (22) and a line of the
    ''' three option states (24), returning y 82 units lower; the option states are read from the
    ''' checkboxes at print time.
    ''' </summary>
    Private Function DrawTotalsReportHeader(graphics As Graphics, bounds As RectangleF, y As Single) As Single
        Using titleFont As New Font("Tahoma", 16, FontStyle.Bold),
              infoFont As New Font("Tahoma", 9, FontStyle.Bold),
              smallFont As New Font("Tahoma", 8, FontStyle.Regular),
              brush As New SolidBrush(Color.FromArgb(46, 84, 84)),
              spaceBrush As New SolidBrush(Color.White)

            Dim titleRect As New RectangleF(bounds.Left, y, bounds.Width, 30)
            graphics.FillRectangle(brush, titleRect)
            graphics.DrawRectangle(Pens.Gray, Rectangle.Round(titleRect))
            graphics.DrawString("إجماليات", titleFont, spaceBrush, titleRect, CreateCenteredFormat())
            y += 36

            Dim rangeText = _printRangeText
            graphics.DrawString(rangeText, infoFont, Brushes.Black, New RectangleF(bounds.Left, y, bounds.Width, 18), CreateCenteredRtlFormat())
            y += 22

            Dim optionsText = $"حسب متوسط التكلفة: {If(chkAverageCost.Checked, "نعم", "لا")}    |    إظهار التعاقد: {If(chkShowContracts.Checked, "نعم", "لا")}    |    إضافة المصاريف: {If(chkIncludeExpenses.Checked, "نعم", "لا")}"
            graphics.DrawString(optionsText, smallFont, Brushes.Black, New RectangleF(bounds.Left, y, bounds.Width, 18), CreateRightAlignedFormat())
            y += 24
        End Using

        Return y
    End Function

    ''' <summary>
    ''' Prints a grid's section title, column header and rows from rowIndex onward, advancing
    ''' rowIndex by reference. completed is False when the page ran out of space, with rowIndex left
    ''' on the first unprinted row, and the next page repeats the title and header before
    ''' continuing.
    ''' </summary>
    Private Function DrawGridForPrinting(graphics As Graphics,
                                         bounds As RectangleF,
                                         startY As Single,
                                         contentBottom As Single,
                                         sectionTitle As String,
                                         grid As DataGridView,
                                         ByRef rowIndex As Integer,
                                         ByRef completed As Boolean) As Single
        ' A missing grid, no columns, no visible columns or no rows left all count as completed
        ' without drawing anything, not even the title.
        If grid Is Nothing OrElse grid.Columns.Count = 0 Then
            completed = True
            Return startY
        End If

        Dim visibleColumns = grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).ToList
        If visibleColumns.Count = 0 Then
            completed = True
            Return startY
        End If

        Dim rows = grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).ToList
        If rows.Count = 0 OrElse rowIndex >= rows.Count Then
            completed = True
            Return startY
        End If

        Dim sectionTitleHeight As Single = 24
        Dim sectionTitleGap As Single = 2
        Dim headerHeight As Single = 22
        Dim rowHeight As Single = 20
        Dim footerSpace As Single = 20

        ' The section starts only if the title, gap, header and a footer allowance fit, which is
        ' 68 units. Example: at y 700 with contentBottom 760 it would need 768, so it is deferred
        ' to the next page without drawing.
        If startY + sectionTitleHeight + sectionTitleGap + headerHeight + footerSpace > contentBottom Then
            completed = False
            Return startY
        End If

        Using sectionFont As New Font("Tahoma", 10, FontStyle.Bold),
              headerFont As New Font("Tahoma", 7.5F, FontStyle.Bold),
              rowFont As New Font("Tahoma", 7, FontStyle.Regular),
              headerBg As New SolidBrush(Color.FromArgb(236, 242, 242)),
              headerCellBrush As New SolidBrush(Color.LightSteelBlue)

            Dim y As Single = startY
            Dim titleRect As New RectangleF(bounds.Left, y, bounds.Width, sectionTitleHeight)
            graphics.FillRectangle(headerBg, titleRect)
            graphics.DrawRectangle(Pens.Gray, Rectangle.Round(titleRect))
            graphics.DrawString(sectionTitle, sectionFont, Brushes.Black, titleRect, CreateRightAlignedFormat())
            y += sectionTitleHeight + sectionTitleGap

            ' Widths follow the grid's visible columns, so hidden contract columns are left out of
            ' the printout as well.
            Dim columnRects = BuildGridPrintColumns(bounds, visibleColumns, y)

            For i As Integer = 0 To visibleColumns.Count - 1
                graphics.FillRectangle(headerCellBrush, columnRects(i))
                graphics.DrawRectangle(Pens.Gray, Rectangle.Round(columnRects(i)))
                graphics.DrawString(visibleColumns(i).HeaderText, headerFont, Brushes.Black, columnRects(i), CreateCenteredFormat())
            Next

            y += headerHeight

            While rowIndex < rows.Count
                ' A row whose 20 units would pass contentBottom ends the page before it is drawn.
                If y + rowHeight > contentBottom Then
                    completed = False
                    Return y
                End If

                Dim row = rows(rowIndex)
                ' The last row, the total row, is tinted to match its on-screen colour from
                ' HighlightTotalRow.
                Dim rowBrush As Brush = If(rowIndex = rows.Count - 1, Brushes.LemonChiffon, Brushes.White)

                For i As Integer = 0 To visibleColumns.Count - 1
                    Dim column = visibleColumns(i)
                    Dim rect As New RectangleF(columnRects(i).Left, y, columnRects(i).Width, rowHeight)
                    graphics.FillRectangle(rowBrush, rect)
                    graphics.DrawRectangle(Pens.Gray, Rectangle.Round(rect))

                    Dim cellText As String = ""
                    ' Cells are read by column name, which equals the bound DataTable column name.
                    If row.Cells(column.Name).Value IsNot Nothing Then
                        cellText = row.Cells(column.Name).Value.ToString()
                    End If

                    graphics.DrawString(cellText, rowFont, Brushes.Black, rect, CreateCenteredFormat())
                Next

                y += rowHeight
                rowIndex += 1
            End While

            completed = True
            Return y
        End Using
    End Function

    ''' <summary>
    ''' Scales each visible column's on-screen width to the printable width, using at least 1 per
    ''' column so none gets zero width. Example: widths 110 and 120 over 1000 units give 478.26 and
    ''' 521.74. Cells are 22 high, matching the header height.
    ''' </summary>
    Private Function BuildGridPrintColumns(bounds As RectangleF, visibleColumns As List(Of DataGridViewColumn), y As Single) As List(Of RectangleF)
        Dim result As New List(Of RectangleF)
        Dim totalColumnsWidth As Integer = visibleColumns.Sum(Function(c) Math.Max(c.Width, 1))
        Dim currentX As Single = bounds.Left

        For Each column In visibleColumns
            Dim width As Single = CSng(Math.Max(column.Width, 1) / totalColumnsWidth * bounds.Width)
            result.Add(New RectangleF(currentX, y, width, 22))
            currentX += width
        Next

        Return result
    End Function

    ''' <summary>
    ''' Repeats the three footer label values in one bordered line, so it prints whatever the labels
    ''' held after the last load.
    ''' </summary>
    Private Sub DrawTotalsFooterSection(graphics As Graphics, bounds As RectangleF, y As Single)
        Using footerFont As New Font("Tahoma", 8.5F, FontStyle.Bold)
            Dim footerText = $"مصاريف أخرى: {lblOtherExpensesValue.Text}    |    مرتجع بيع على فاتورة: {lblSalesReturnInvoiceValue.Text}    |    مرتجع بيع عام: {lblSalesReturnGeneralValue.Text}"
            Dim footerRect As New RectangleF(bounds.Left, y, bounds.Width, 22)
            graphics.DrawRectangle(Pens.Gray, Rectangle.Round(footerRect))
            graphics.DrawString(footerText, footerFont, Brushes.Black, footerRect, CreateRightAlignedFormat())
        End Using
    End Sub

    ''' <summary>
    ''' Page number at the bottom of the bounds, formatted with the report culture.
    ''' </summary>
    Private Sub DrawPrintPageFooter(graphics As Graphics, bounds As RectangleF)
        Using pageFont As New Font("Tahoma", 8, FontStyle.Regular)
            Dim footerRect As New RectangleF(bounds.Left, bounds.Bottom - 18, bounds.Width, 18)
            graphics.DrawString("صفحة " & _printPageNumber.ToString(_reportCulture), pageFont, Brushes.Black, footerRect, CreateLeftAlignedFormat())
        End Using
    End Sub

    ''' <summary>
    ''' A new StringFormat is created on each call, and callers pass it straight to DrawString.
    ''' </summary>
    Private Function CreateCenteredFormat() As StringFormat
        Return New StringFormat With {
            .Alignment = StringAlignment.Center,
            .LineAlignment = StringAlignment.Center
        }
    End Function

    Private Function CreateCenteredRtlFormat() As StringFormat
        Return New StringFormat(StringFormatFlags.DirectionRightToLeft) With {
            .Alignment = StringAlignment.Center,
            .LineAlignment = StringAlignment.Center
        }
    End Function

    Private Function CreateRightAlignedFormat() As StringFormat
        Return New StringFormat(StringFormatFlags.DirectionRightToLeft) With {
            .Alignment = StringAlignment.Far,
            .LineAlignment = StringAlignment.Center
        }
    End Function

    Private Function CreateLeftAlignedFormat() As StringFormat
        Return New StringFormat With {
            .Alignment = StringAlignment.Near,
            .LineAlignment = StringAlignment.Center
        }
    End Function

    ''' <summary>
    ''' ChrW(8206) is the Unicode left-to-right mark; wrapping each date in it keeps the date's
    ''' digits and separators in order inside the right-to-left sentence.
    ''' </summary>
    Private Function BuildDateRangeText(fromDate As Date, toDate As Date) As String
        Dim ltr As String = ChrW(8206)
        Dim fromText = fromDate.ToString("yyyy/MM/dd HH:mm", _reportCulture)
        Dim toText = toDate.ToString("yyyy/MM/dd HH:mm", _reportCulture)
        Return $"من {ltr}{fromText}{ltr} إلى {ltr}{toText}{ltr}"
    End Function

    ''' <summary>
    ''' OBJECT_ID with type U finds only user tables, and the name is looked up in the dbo schema.
    ''' </summary>
    Private Function TableExists(cn As SqlConnection, tableName As String) As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(@TableName, 'U') IS NULL THEN 0 ELSE 1 END", cn)
            cmd.Parameters.AddWithValue("@TableName", "dbo." & tableName)
            Return SafeInt(cmd.ExecuteScalar()) = 1
        End Using
    End Function

    ''' <summary>
    ''' COL_LENGTH returns NULL when either the table or the column is absent, so both cases give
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
    ''' Folds spelling variants before comparing. It trims, lowercases, maps the three marked alef
    ''' forms to bare alef, alef maqsura to ya and ta marbuta to ha, and replaces double spaces in a
    ''' single pass, so a run of three spaces still leaves two.
    ''' </summary>
    Private Function NormalizeText(value As String) As String
        Dim text = If(value, "").Trim().ToLowerInvariant()
        text = text.Replace("أ", "ا").Replace("إ", "ا").Replace("آ", "ا")
        text = text.Replace("ى", "ي")
        text = text.Replace("ة", "ه")
        text = text.Replace("  ", " ")
        Return text
    End Function

    ''' <summary>
    ''' Nothing and DBNull become 0; other values go through Convert, which throws on text that is
    ''' not a number.
    ''' </summary>
    Private Function SafeDecimal(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return 0D
        End If

        Return Convert.ToDecimal(value)
    End Function

    ''' <summary>
    ''' Same rule as SafeDecimal, converting to Int32.
    ''' </summary>
    Private Function SafeInt(value As Object) As Integer
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return 0
        End If

        Return Convert.ToInt32(value)
    End Function

    ''' <summary>
    ''' Nothing and DBNull become empty text; other values are converted and trimmed.
    ''' </summary>
    Private Function SafeString(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return ""
        End If

        Return Convert.ToString(value).Trim()
    End Function

    ''' <summary>
    ''' Rounds to two places before formatting with the culture's N2 pattern, so grid cells and the
    ''' zero comparison in ApplyContractVisibility produce the same text.
    ''' </summary>
    Private Function FormatAmount(value As Decimal) As String
        Return Math.Round(value, 2).ToString("N2", _reportCulture)
    End Function

    ''' <summary>
    ''' Same rounding and format as FormatAmount, followed by a space and a percent sign.
    ''' </summary>
    Private Function FormatPercent(value As Decimal) As String
        Return Math.Round(value, 2).ToString("N2", _reportCulture) & " %"
    End Function

End Class

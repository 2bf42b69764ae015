<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEmployeeAccountReport
    Inherits System.Windows.Forms.Form

    Friend WithEvents tabPurchases As TabPage
    Friend WithEvents splitPurchases As SplitContainer
    Friend WithEvents dgvPurchaseInvoices As DataGridView
    Friend WithEvents dgvPurchaseItems As DataGridView
    Friend WithEvents pnlPurchasesSummary As TableLayoutPanel
    Friend WithEvents lblPurchaseHint As Label
    Friend WithEvents lblPurchaseCountCaption As Label
    Friend WithEvents lblPurchaseCount As Label
    Friend WithEvents lblPurchaseDiscountCaption As Label
    Friend WithEvents lblPurchaseDiscount As Label
    Friend WithEvents lblPurchaseNetCaption As Label
    Friend WithEvents lblPurchaseNet As Label
    Friend WithEvents lblPurchaseReturnsCaption As Label
    Friend WithEvents lblPurchaseReturns As Label
    Friend WithEvents lblPurchaseDebtCaption As Label
    Friend WithEvents lblPurchaseDebt As Label

    Friend WithEvents tabZk As TabPage
    Friend WithEvents dgvZk As DataGridView
    Friend WithEvents pnlZkActions As FlowLayoutPanel
    Friend WithEvents btnZkSettings As Button
    Friend WithEvents btnZkDownload As Button
    Friend WithEvents btnZkLoad As Button
    Friend WithEvents chkZkAllEmployees As CheckBox
    Friend WithEvents lblZkStatus As Label
    Friend WithEvents pnlZkSummary As TableLayoutPanel
    Friend WithEvents lblZkEmployee As Label
    Friend WithEvents lblZkHours As Label
    Friend WithEvents lblZkIssues As Label
    Friend WithEvents btnZkAdd As Button
    Friend WithEvents btnZkEdit As Button
    Friend WithEvents btnZkExport As Button

    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlHeader As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents pnlFilters As Panel
    Friend WithEvents lblEmployee As Label
    Friend WithEvents cmbEmployee As ComboBox
    Friend WithEvents lblFrom As Label
    Friend WithEvents lblTo As Label
    Friend WithEvents dtpFrom As DateTimePicker
    Friend WithEvents dtpTo As DateTimePicker
    Friend WithEvents btnSearch As Button
    Friend WithEvents btnReset As Button
    Friend WithEvents btnExport As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents tabMain As TabControl
    Friend WithEvents tabAccount As TabPage
    Friend WithEvents tabSales As TabPage
    Friend WithEvents tabAttendance As TabPage
    Friend WithEvents dgvAccount As DataGridView
    Friend WithEvents dgvSales As DataGridView
    Friend WithEvents dgvAttendance As DataGridView
    Friend WithEvents pnlAccountSummary As Panel
    Friend WithEvents pnlSalesSummary As Panel
    Friend WithEvents pnlSalarySummary As Panel
    Friend WithEvents lblAccountCountCaption As Label
    Friend WithEvents lblAccountCount As Label
    Friend WithEvents lblAccountDebitCaption As Label
    Friend WithEvents lblAccountDebit As Label
    Friend WithEvents lblAccountCreditCaption As Label
    Friend WithEvents lblAccountCredit As Label
    Friend WithEvents lblAccountBalanceCaption As Label
    Friend WithEvents lblAccountBalance As Label
    Friend WithEvents lblSalesCaption As Label
    Friend WithEvents lblSalesTotal As Label
    Friend WithEvents lblReturnsCaption As Label
    Friend WithEvents lblReturnsTotal As Label
    Friend WithEvents lblSalesCountCaption As Label
    Friend WithEvents lblSalesCount As Label
    Friend WithEvents lblReturnsCountCaption As Label
    Friend WithEvents lblReturnsCount As Label
    Friend WithEvents lblAttendanceCaption As Label
    Friend WithEvents lblAttendanceDays As Label
    Friend WithEvents lblHoursCaption As Label
    Friend WithEvents lblWorkedHours As Label
    Friend WithEvents lblBasicCaption As Label
    Friend WithEvents lblBasicSalary As Label
    Friend WithEvents lblCalculatedCaption As Label
    Friend WithEvents lblCalculatedSalary As Label
    Friend WithEvents lblLinkedCustomerBalance As Label
    Friend WithEvents lblSalaryDetails As Label

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.tabPurchases = New System.Windows.Forms.TabPage()
        Me.splitPurchases = New System.Windows.Forms.SplitContainer()
        Me.dgvPurchaseInvoices = New System.Windows.Forms.DataGridView()
        Me.dgvPurchaseItems = New System.Windows.Forms.DataGridView()
        Me.pnlPurchasesSummary = New System.Windows.Forms.TableLayoutPanel()
        Me.lblPurchaseHint = New System.Windows.Forms.Label()
        Me.lblPurchaseCountCaption = New System.Windows.Forms.Label()
        Me.lblPurchaseCount = New System.Windows.Forms.Label()
        Me.lblPurchaseDiscountCaption = New System.Windows.Forms.Label()
        Me.lblPurchaseDiscount = New System.Windows.Forms.Label()
        Me.lblPurchaseNetCaption = New System.Windows.Forms.Label()
        Me.lblPurchaseNet = New System.Windows.Forms.Label()
        Me.lblPurchaseReturnsCaption = New System.Windows.Forms.Label()
        Me.lblPurchaseReturns = New System.Windows.Forms.Label()
        Me.lblPurchaseDebtCaption = New System.Windows.Forms.Label()
        Me.lblPurchaseDebt = New System.Windows.Forms.Label()
        Me.pnlZkSummary = New System.Windows.Forms.TableLayoutPanel()
        Me.lblZkEmployee = New System.Windows.Forms.Label()
        Me.lblZkHours = New System.Windows.Forms.Label()
        Me.lblZkIssues = New System.Windows.Forms.Label()
        Me.btnZkAdd = New System.Windows.Forms.Button()
        Me.btnZkEdit = New System.Windows.Forms.Button()
        Me.btnZkExport = New System.Windows.Forms.Button()
        Me.tabZk = New System.Windows.Forms.TabPage()
        Me.dgvZk = New System.Windows.Forms.DataGridView()
        Me.pnlZkActions = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnZkSettings = New System.Windows.Forms.Button()
        Me.btnZkDownload = New System.Windows.Forms.Button()
        Me.btnZkLoad = New System.Windows.Forms.Button()
        Me.chkZkAllEmployees = New System.Windows.Forms.CheckBox()
        Me.lblZkStatus = New System.Windows.Forms.Label()
        Me.components = New System.ComponentModel.Container()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlFilters = New System.Windows.Forms.Panel()
        Me.lblEmployee = New System.Windows.Forms.Label()
        Me.cmbEmployee = New System.Windows.Forms.ComboBox()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.dtpFrom = New System.Windows.Forms.DateTimePicker()
        Me.dtpTo = New System.Windows.Forms.DateTimePicker()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tabAccount = New System.Windows.Forms.TabPage()
        Me.tabSales = New System.Windows.Forms.TabPage()
        Me.tabAttendance = New System.Windows.Forms.TabPage()
        Me.dgvAccount = New System.Windows.Forms.DataGridView()
        Me.dgvSales = New System.Windows.Forms.DataGridView()
        Me.dgvAttendance = New System.Windows.Forms.DataGridView()
        Me.pnlAccountSummary = New System.Windows.Forms.Panel()
        Me.pnlSalesSummary = New System.Windows.Forms.Panel()
        Me.pnlSalarySummary = New System.Windows.Forms.Panel()
        Me.lblAccountCountCaption = New System.Windows.Forms.Label()
        Me.lblAccountCount = New System.Windows.Forms.Label()
        Me.lblAccountDebitCaption = New System.Windows.Forms.Label()
        Me.lblAccountDebit = New System.Windows.Forms.Label()
        Me.lblAccountCreditCaption = New System.Windows.Forms.Label()
        Me.lblAccountCredit = New System.Windows.Forms.Label()
        Me.lblAccountBalanceCaption = New System.Windows.Forms.Label()
        Me.lblAccountBalance = New System.Windows.Forms.Label()
        Me.lblSalesCaption = New System.Windows.Forms.Label()
        Me.lblSalesTotal = New System.Windows.Forms.Label()
        Me.lblReturnsCaption = New System.Windows.Forms.Label()
        Me.lblReturnsTotal = New System.Windows.Forms.Label()
        Me.lblSalesCountCaption = New System.Windows.Forms.Label()
        Me.lblSalesCount = New System.Windows.Forms.Label()
        Me.lblReturnsCountCaption = New System.Windows.Forms.Label()
        Me.lblReturnsCount = New System.Windows.Forms.Label()
        Me.lblAttendanceCaption = New System.Windows.Forms.Label()
        Me.lblAttendanceDays = New System.Windows.Forms.Label()
        Me.lblHoursCaption = New System.Windows.Forms.Label()
        Me.lblWorkedHours = New System.Windows.Forms.Label()
        Me.lblBasicCaption = New System.Windows.Forms.Label()
        Me.lblBasicSalary = New System.Windows.Forms.Label()
        Me.lblCalculatedCaption = New System.Windows.Forms.Label()
        Me.lblCalculatedSalary = New System.Windows.Forms.Label()
        Me.lblSalaryDetails = New System.Windows.Forms.Label()
        Me.lblLinkedCustomerBalance = New System.Windows.Forms.Label()
        Me.pnlHeader.SuspendLayout()
        Me.pnlFilters.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tabAccount.SuspendLayout()
        Me.tabSales.SuspendLayout()
        Me.tabAttendance.SuspendLayout()
        CType(Me.dgvAccount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvSales, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvAttendance, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAccountSummary.SuspendLayout()
        Me.pnlSalesSummary.SuspendLayout()
        Me.pnlSalarySummary.SuspendLayout()
        Me.SuspendLayout()

        Me.pnlHeader.BackColor = System.Drawing.Color.DarkSlateGray
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Height = 72
        Me.pnlHeader.Controls.Add(Me.lblTitle)

        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.Text = "كشف حساب موظف"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter

        Me.pnlFilters.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlFilters.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFilters.Height = 86
        Me.pnlFilters.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFilters.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblEmployee, Me.cmbEmployee, Me.lblFrom, Me.dtpFrom, Me.lblTo, Me.dtpTo, Me.btnSearch, Me.btnReset, Me.btnExport, Me.btnClose})

        Me.lblEmployee.AutoSize = True
        Me.lblEmployee.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblEmployee.Location = New System.Drawing.Point(1040, 27)
        Me.lblEmployee.Text = "الموظف"

        Me.cmbEmployee.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmployee.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.cmbEmployee.Location = New System.Drawing.Point(790, 22)
        Me.cmbEmployee.Size = New System.Drawing.Size(235, 28)

        Me.lblFrom.AutoSize = True
        Me.lblFrom.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblFrom.Location = New System.Drawing.Point(748, 27)
        Me.lblFrom.Text = "من"

        Me.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpFrom.Location = New System.Drawing.Point(585, 22)
        Me.dtpFrom.Size = New System.Drawing.Size(150, 26)

        Me.lblTo.AutoSize = True
        Me.lblTo.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblTo.Location = New System.Drawing.Point(550, 27)
        Me.lblTo.Text = "إلى"

        Me.dtpTo.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpTo.Location = New System.Drawing.Point(385, 22)
        Me.dtpTo.Size = New System.Drawing.Size(150, 26)

        For Each filterButton As System.Windows.Forms.Button In New System.Windows.Forms.Button() {Me.btnSearch, Me.btnReset, Me.btnExport, Me.btnClose}
            filterButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
            filterButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            filterButton.Height = 36
            filterButton.Width = 105
        Next

        Me.btnSearch.BackColor = System.Drawing.Color.Goldenrod
        Me.btnSearch.Text = "بحث"
        Me.btnSearch.Location = New System.Drawing.Point(260, 17)

        Me.btnReset.BackColor = System.Drawing.Color.Firebrick
        Me.btnReset.ForeColor = System.Drawing.Color.White
        Me.btnReset.Text = "إعادة تعيين"
        Me.btnReset.Location = New System.Drawing.Point(145, 17)

        Me.btnExport.BackColor = System.Drawing.Color.ForestGreen
        Me.btnExport.ForeColor = System.Drawing.Color.White
        Me.btnExport.Text = "تصدير Excel"
        Me.btnExport.Location = New System.Drawing.Point(30, 17)

        Me.btnClose.BackColor = System.Drawing.Color.DimGray
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.Location = New System.Drawing.Point(1170, 17)

        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.tabMain.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.tabMain.Controls.AddRange(New System.Windows.Forms.TabPage() {Me.tabAccount, Me.tabSales, Me.tabAttendance, Me.tabPurchases, Me.tabZk})

        Me.tabZk.Name = "tabZk"
        Me.tabZk.Text = "حضور وانصراف البصمة"

        Me.dgvZk.Name = "dgvZk"
        Me.dgvZk.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvZk.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvZk.AutoGenerateColumns = False
        Me.dgvZk.AllowUserToAddRows = False
        Me.dgvZk.AllowUserToDeleteRows = False
        Me.dgvZk.ReadOnly = True
        Me.dgvZk.RowHeadersVisible = False
        Me.dgvZk.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvZk.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvZk.BackgroundColor = System.Drawing.Color.White
        Me.dgvZk.EnableHeadersVisualStyles = False
        Me.dgvZk.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.DarkSlateGray
        Me.dgvZk.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.White
        Me.dgvZk.Font = New System.Drawing.Font("Tahoma", 9.0!)

        Me.pnlZkActions.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblZkStatus.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.pnlZkActions.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlZkActions.Height = 60
        Me.pnlZkActions.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.pnlZkActions.Padding = New System.Windows.Forms.Padding(6)

        Me.btnZkSettings.Text = "إعدادات الجهاز"
        Me.btnZkSettings.Size = New System.Drawing.Size(180, 40)
        Me.btnZkDownload.Text = "سحب سجلات الفترة"
        Me.btnZkDownload.Size = New System.Drawing.Size(210, 40)
        Me.btnZkDownload.BackColor = System.Drawing.Color.Goldenrod
        Me.btnZkLoad.Text = "عرض المحفوظ"
        Me.btnZkLoad.Size = New System.Drawing.Size(180, 40)
        Me.chkZkAllEmployees.Text = "عرض جميع الموظفين"
        Me.chkZkAllEmployees.Size = New System.Drawing.Size(235, 40)
        Me.chkZkAllEmployees.Checked = True
        Me.pnlZkActions.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnZkSettings, Me.btnZkDownload, Me.btnZkLoad, Me.chkZkAllEmployees})

        Me.lblZkStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblZkStatus.Height = 45
        Me.lblZkStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblZkStatus.BackColor = System.Drawing.Color.Honeydew
        Me.lblZkStatus.Text = "حدد الفترة بالأعلى ثم اسحب سجلات الجهاز. السجلات الأصلية للمراجعة ولا تُرحل للمرتب تلقائيًا."

        Me.tabZk.Controls.Add(Me.dgvZk)
        Me.tabZk.Controls.Add(Me.pnlZkActions)
        Me.tabZk.Controls.Add(Me.pnlZkSummary)
        Me.tabZk.Controls.Add(Me.lblZkStatus)

        Me.pnlZkSummary.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlZkSummary.Height = 105
        Me.pnlZkSummary.BackColor = System.Drawing.Color.FromArgb(239, 245, 244)
        Me.pnlZkSummary.ColumnCount = 3
        Me.pnlZkSummary.RowCount = 2
        Me.pnlZkSummary.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.pnlZkSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.pnlZkSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.pnlZkSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.pnlZkSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlZkSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))

        Me.lblZkEmployee.Text = "الموظف: —"
        Me.lblZkHours.Text = "ساعات الفترة: 00:00:00"
        Me.lblZkIssues.Text = "حركات تحتاج مراجعة: 0"
        For Each summaryLabel As System.Windows.Forms.Label In New System.Windows.Forms.Label() {Me.lblZkEmployee, Me.lblZkHours, Me.lblZkIssues}
            summaryLabel.Dock = System.Windows.Forms.DockStyle.Fill
            summaryLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            summaryLabel.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Next
        Me.pnlZkSummary.Controls.Add(Me.lblZkEmployee, 0, 0)
        Me.pnlZkSummary.Controls.Add(Me.lblZkHours, 1, 0)
        Me.pnlZkSummary.Controls.Add(Me.lblZkIssues, 2, 0)

        Me.btnZkAdd.Text = "إضافة بصمة منسية"
        Me.btnZkEdit.Text = "تعديل البصمة المحددة"
        Me.btnZkExport.Text = "تصدير السجلات والساعات Excel"
        For Each summaryButton As System.Windows.Forms.Button In New System.Windows.Forms.Button() {Me.btnZkAdd, Me.btnZkEdit, Me.btnZkExport}
            summaryButton.Dock = System.Windows.Forms.DockStyle.Fill
            summaryButton.Margin = New System.Windows.Forms.Padding(12, 5, 12, 7)
            summaryButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Next
        Me.btnZkExport.BackColor = System.Drawing.Color.ForestGreen
        Me.btnZkExport.ForeColor = System.Drawing.Color.White
        Me.pnlZkSummary.Controls.Add(Me.btnZkAdd, 0, 1)
        Me.pnlZkSummary.Controls.Add(Me.btnZkEdit, 1, 1)
        Me.pnlZkSummary.Controls.Add(Me.btnZkExport, 2, 1)

        Me.dgvZk.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "zkDeviceCode", .DataPropertyName = "DeviceCode", .HeaderText = "كود البصمة"})
        Me.dgvZk.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "zkEmployeeName", .DataPropertyName = "EmployeeName", .HeaderText = "الموظف"})
        Me.dgvZk.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "zkPunchTime", .DataPropertyName = "PunchTime", .HeaderText = "وقت البصمة", .DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle With {.Format = "dd/MM/yyyy HH:mm:ss"}})
        Me.dgvZk.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "zkStateName", .DataPropertyName = "StateName", .HeaderText = "الحركة"})
        Me.dgvZk.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "zkPunchState", .DataPropertyName = "PunchState", .HeaderText = "كود الحركة"})
        Me.dgvZk.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "zkVerifyMode", .DataPropertyName = "VerifyMode", .HeaderText = "طريقة التحقق"})
        Me.dgvZk.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "zkDeviceSerial", .DataPropertyName = "DeviceSerial", .HeaderText = "رقم الجهاز التسلسلي"})
        Me.dgvZk.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "zkImportedAt", .DataPropertyName = "ImportedAt", .HeaderText = "وقت السحب", .DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle With {.Format = "dd/MM/yyyy HH:mm:ss"}})
        Me.dgvZk.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "zkSource", .DataPropertyName = "Source", .HeaderText = "المصدر"})
        Me.dgvZk.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "zkReason", .DataPropertyName = "Reason", .HeaderText = "سبب التعديل"})
        Me.dgvZk.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "zkChangedBy", .DataPropertyName = "ChangedBy", .HeaderText = "المستخدم"})
        For Each zkColumn As System.Windows.Forms.DataGridViewColumn In Me.dgvZk.Columns
            zkColumn.Width = 125
        Next
        Me.dgvZk.Columns("zkPunchTime").Width = 180
        Me.dgvZk.Columns("zkImportedAt").Width = 180
        Me.dgvZk.Columns("zkReason").Width = 200
        Me.dgvZk.Columns("zkEmployeeName").Width = 160

        Me.tabPurchases.Text = "مشتريات الموظف"
        Me.tabPurchases.Name = "tabPurchases"

        Me.splitPurchases.Name = "splitPurchases"
        Me.splitPurchases.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitPurchases.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.splitPurchases.Size = New System.Drawing.Size(1200, 430)
        Me.splitPurchases.SplitterDistance = 210
        Me.splitPurchases.Panel1MinSize = 100
        Me.splitPurchases.Panel2MinSize = 100
        Me.splitPurchases.Panel1.Controls.Add(Me.dgvPurchaseInvoices)
        Me.splitPurchases.Panel2.Controls.Add(Me.dgvPurchaseItems)

        Me.dgvPurchaseInvoices.Name = "dgvPurchaseInvoices"
        Me.dgvPurchaseItems.Name = "dgvPurchaseItems"
        Me.dgvPurchaseInvoices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPurchaseItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPurchaseInvoices.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvPurchaseItems.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvPurchaseInvoices.AutoGenerateColumns = False
        Me.dgvPurchaseItems.AutoGenerateColumns = False

        Me.dgvPurchaseInvoices.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "dgvPurchaseInvoices_InvoiceID", .DataPropertyName = "InvoiceID", .HeaderText = "", .Visible = False})
        Me.dgvPurchaseInvoices.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "dgvPurchaseInvoices_InvoiceDate", .DataPropertyName = "InvoiceDate", .HeaderText = "التاريخ", .DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle With {.Format = "dd/MM/yyyy HH:mm"}})
        Me.dgvPurchaseInvoices.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "dgvPurchaseInvoices_InvoiceNo", .DataPropertyName = "InvoiceNo", .HeaderText = "رقم الفاتورة"})
        Me.dgvPurchaseInvoices.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "dgvPurchaseInvoices_Discount", .DataPropertyName = "Discount", .HeaderText = "إجمالي الخصم", .DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle With {.Format = "N2"}})
        Me.dgvPurchaseInvoices.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "dgvPurchaseInvoices_Net", .DataPropertyName = "Net", .HeaderText = "صافي الفاتورة", .DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle With {.Format = "N2"}})
        Me.dgvPurchaseInvoices.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "dgvPurchaseInvoices_Paid", .DataPropertyName = "Paid", .HeaderText = "المدفوع بالفاتورة", .DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle With {.Format = "N2"}})

        Me.dgvPurchaseItems.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "dgvPurchaseItems_ProductCode", .DataPropertyName = "ProductCode", .HeaderText = "كود الصنف"})
        Me.dgvPurchaseItems.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "dgvPurchaseItems_ProductName", .DataPropertyName = "ProductName", .HeaderText = "الصنف"})
        Me.dgvPurchaseItems.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "dgvPurchaseItems_UnitName", .DataPropertyName = "UnitName", .HeaderText = "الوحدة"})
        Me.dgvPurchaseItems.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "dgvPurchaseItems_Qty", .DataPropertyName = "Qty", .HeaderText = "الكمية", .DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle With {.Format = "N2"}})
        Me.dgvPurchaseItems.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "dgvPurchaseItems_Price", .DataPropertyName = "Price", .HeaderText = "السعر", .DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle With {.Format = "N2"}})
        Me.dgvPurchaseItems.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "dgvPurchaseItems_Discount", .DataPropertyName = "Discount", .HeaderText = "خصم الصنف", .DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle With {.Format = "N2"}})
        Me.dgvPurchaseItems.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "dgvPurchaseItems_Total", .DataPropertyName = "Total", .HeaderText = "صافي السطر", .DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle With {.Format = "N2"}})

        Me.pnlPurchasesSummary.Name = "pnlPurchasesSummary"
        Me.pnlPurchasesSummary.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlPurchasesSummary.Height = 95
        Me.pnlPurchasesSummary.ColumnCount = 5
        Me.pnlPurchasesSummary.RowCount = 2
        Me.pnlPurchasesSummary.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.pnlPurchasesSummary.BackColor = System.Drawing.Color.FromArgb(239, 245, 244)
        Me.pnlPurchasesSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlPurchasesSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))

        Me.pnlPurchasesSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.lblPurchaseCountCaption.Text = "عدد الفواتير خلال الفترة"
        Me.lblPurchaseCountCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPurchaseCountCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPurchaseCount.Text = "0.00"
        Me.lblPurchaseCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPurchaseCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPurchaseCount.BackColor = System.Drawing.Color.White
        Me.lblPurchaseCount.Margin = New System.Windows.Forms.Padding(12, 4, 12, 8)
        Me.pnlPurchasesSummary.Controls.Add(Me.lblPurchaseCountCaption, 0, 0)
        Me.pnlPurchasesSummary.Controls.Add(Me.lblPurchaseCount, 0, 1)

        Me.pnlPurchasesSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.lblPurchaseDiscountCaption.Text = "إجمالي الخصم"
        Me.lblPurchaseDiscountCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPurchaseDiscountCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPurchaseDiscount.Text = "0.00"
        Me.lblPurchaseDiscount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPurchaseDiscount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPurchaseDiscount.BackColor = System.Drawing.Color.White
        Me.lblPurchaseDiscount.Margin = New System.Windows.Forms.Padding(12, 4, 12, 8)
        Me.pnlPurchasesSummary.Controls.Add(Me.lblPurchaseDiscountCaption, 1, 0)
        Me.pnlPurchasesSummary.Controls.Add(Me.lblPurchaseDiscount, 1, 1)

        Me.pnlPurchasesSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.lblPurchaseNetCaption.Text = "صافي الفواتير"
        Me.lblPurchaseNetCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPurchaseNetCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPurchaseNet.Text = "0.00"
        Me.lblPurchaseNet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPurchaseNet.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPurchaseNet.BackColor = System.Drawing.Color.White
        Me.lblPurchaseNet.Margin = New System.Windows.Forms.Padding(12, 4, 12, 8)
        Me.pnlPurchasesSummary.Controls.Add(Me.lblPurchaseNetCaption, 2, 0)
        Me.pnlPurchasesSummary.Controls.Add(Me.lblPurchaseNet, 2, 1)

        Me.pnlPurchasesSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.lblPurchaseReturnsCaption.Text = "المرتجع خلال الفترة"
        Me.lblPurchaseReturnsCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPurchaseReturnsCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPurchaseReturns.Text = "0.00"
        Me.lblPurchaseReturns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPurchaseReturns.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPurchaseReturns.BackColor = System.Drawing.Color.White
        Me.lblPurchaseReturns.Margin = New System.Windows.Forms.Padding(12, 4, 12, 8)
        Me.pnlPurchasesSummary.Controls.Add(Me.lblPurchaseReturnsCaption, 3, 0)
        Me.pnlPurchasesSummary.Controls.Add(Me.lblPurchaseReturns, 3, 1)

        Me.pnlPurchasesSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.lblPurchaseDebtCaption.Text = "المديونية الحالية"
        Me.lblPurchaseDebtCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPurchaseDebtCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPurchaseDebt.Text = "0.00"
        Me.lblPurchaseDebt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPurchaseDebt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPurchaseDebt.BackColor = System.Drawing.Color.White
        Me.lblPurchaseDebt.Margin = New System.Windows.Forms.Padding(12, 4, 12, 8)
        Me.pnlPurchasesSummary.Controls.Add(Me.lblPurchaseDebtCaption, 4, 0)
        Me.pnlPurchasesSummary.Controls.Add(Me.lblPurchaseDebt, 4, 1)

        Me.lblPurchaseHint.Name = "lblPurchaseHint"
        Me.lblPurchaseHint.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblPurchaseHint.Height = 35
        Me.lblPurchaseHint.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblPurchaseHint.Text = "اختر الموظف والفترة ثم اضغط بحث. اختر فاتورة لعرض أصنافها."

        Me.tabPurchases.Controls.Add(Me.splitPurchases)
        Me.tabPurchases.Controls.Add(Me.pnlPurchasesSummary)
        Me.tabPurchases.Controls.Add(Me.lblPurchaseHint)

        Me.tabAccount.Text = "الحساب النقدي"
        Me.tabSales.Text = "المبيعات والمرتجعات"
        Me.tabAttendance.Text = "الحضور والمرتب"

        For Each page As System.Windows.Forms.TabPage In New System.Windows.Forms.TabPage() {Me.tabAccount, Me.tabSales, Me.tabAttendance, Me.tabPurchases, Me.tabZk}
            page.BackColor = System.Drawing.Color.White
            page.Padding = New System.Windows.Forms.Padding(8)
        Next

        For Each grid As System.Windows.Forms.DataGridView In New System.Windows.Forms.DataGridView() {Me.dgvAccount, Me.dgvSales}
            grid.Dock = System.Windows.Forms.DockStyle.Fill
            grid.AutoGenerateColumns = True
            grid.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Next

        Me.dgvAttendance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvAttendance.AutoGenerateColumns = False
        Me.dgvAttendance.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {
            New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "colWorkDate", .DataPropertyName = "WorkDate", .HeaderText = "التاريخ", .DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle With {.Format = "dd/MM/yyyy"}},
            New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "colCheckIn", .DataPropertyName = "CheckIn", .HeaderText = "الحضور", .DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle With {.Format = "dd/MM/yyyy hh:mm tt", .FormatProvider = New System.Globalization.CultureInfo("ar-EG")}},
            New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "colCheckOut", .DataPropertyName = "CheckOut", .HeaderText = "الانصراف", .DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle With {.Format = "dd/MM/yyyy hh:mm tt", .FormatProvider = New System.Globalization.CultureInfo("ar-EG"), .NullValue = "مفتوح"}},
            New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "colWorkedHours", .DataPropertyName = "WorkedHours", .HeaderText = "مدة العمل (س:د:ث)"},
            New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "colAttendanceStatus", .DataPropertyName = "Status", .HeaderText = "الحالة"}})
        Me.dgvAttendance.RightToLeft = System.Windows.Forms.RightToLeft.Yes

        Me.tabAccount.Controls.Add(Me.dgvAccount)
        Me.tabAccount.Controls.Add(Me.pnlAccountSummary)
        Me.tabSales.Controls.Add(Me.dgvSales)
        Me.tabSales.Controls.Add(Me.pnlSalesSummary)
        Me.tabAttendance.Controls.Add(Me.dgvAttendance)
        Me.tabAttendance.Controls.Add(Me.pnlSalarySummary)

        Me.pnlAccountSummary.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlAccountSummary.Height = 58
        Me.pnlAccountSummary.BackColor = System.Drawing.Color.FromArgb(239, 245, 244)
        Me.pnlAccountSummary.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblAccountCountCaption, Me.lblAccountCount, Me.lblAccountDebitCaption, Me.lblAccountDebit, Me.lblAccountCreditCaption, Me.lblAccountCredit, Me.lblAccountBalanceCaption, Me.lblAccountBalance})
        SetupSummaryLabel(Me.lblAccountCountCaption, "عدد الحركات", 930)
        SetupValueLabel(Me.lblAccountCount, 815)
        SetupSummaryLabel(Me.lblAccountDebitCaption, "إجمالي المدين", 650)
        SetupValueLabel(Me.lblAccountDebit, 535)
        SetupSummaryLabel(Me.lblAccountCreditCaption, "إجمالي الدائن", 370)
        SetupValueLabel(Me.lblAccountCredit, 255)
        SetupSummaryLabel(Me.lblAccountBalanceCaption, "الرصيد", 120)
        SetupValueLabel(Me.lblAccountBalance, 15)

        Me.pnlSalesSummary.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlSalesSummary.Height = 96
        Me.pnlSalesSummary.BackColor = System.Drawing.Color.FromArgb(239, 245, 244)
        Me.pnlSalesSummary.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSalesCaption, Me.lblSalesTotal, Me.lblReturnsCaption, Me.lblReturnsTotal, Me.lblSalesCountCaption, Me.lblSalesCount, Me.lblReturnsCountCaption, Me.lblReturnsCount})
        SetupSummaryLabel(Me.lblSalesCaption, "إجمالي المبيعات", 760)
        SetupValueLabel(Me.lblSalesTotal, 600)
        SetupSummaryLabel(Me.lblReturnsCaption, "إجمالي المرتجعات", 360)
        SetupValueLabel(Me.lblReturnsTotal, 190)
        SetupSummaryLabel(Me.lblSalesCountCaption, "عدد فواتير البيع", 730)
        Me.lblSalesCountCaption.Location = New System.Drawing.Point(730, 55)
        Me.lblSalesCountCaption.Size = New System.Drawing.Size(200, 25)
        SetupValueLabel(Me.lblSalesCount, 600)
        Me.lblSalesCount.Location = New System.Drawing.Point(600, 55)
        Me.lblSalesCount.Text = "0"
        SetupSummaryLabel(Me.lblReturnsCountCaption, "عدد فواتير مرتجع البيع", 330)
        Me.lblReturnsCountCaption.Location = New System.Drawing.Point(330, 55)
        Me.lblReturnsCountCaption.Size = New System.Drawing.Size(200, 25)
        SetupValueLabel(Me.lblReturnsCount, 190)
        Me.lblReturnsCount.Location = New System.Drawing.Point(190, 55)
        Me.lblReturnsCount.Text = "0"

        Me.pnlSalarySummary.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlSalarySummary.Height = 185
        Me.pnlSalarySummary.BackColor = System.Drawing.Color.FromArgb(239, 245, 244)
        Me.pnlSalarySummary.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblAttendanceCaption, Me.lblAttendanceDays, Me.lblHoursCaption, Me.lblWorkedHours, Me.lblBasicCaption, Me.lblBasicSalary, Me.lblCalculatedCaption, Me.lblCalculatedSalary, Me.lblSalaryDetails})
        SetupSummaryLabel(Me.lblAttendanceCaption, "أيام الحضور", 1020)
        SetupValueLabel(Me.lblAttendanceDays, 890)
        SetupSummaryLabel(Me.lblHoursCaption, "إجمالي الساعات", 760)
        SetupValueLabel(Me.lblWorkedHours, 625)
        SetupSummaryLabel(Me.lblBasicCaption, "المرتب الأساسي", 485)
        SetupValueLabel(Me.lblBasicSalary, 350)
        SetupSummaryLabel(Me.lblCalculatedCaption, "المرتب المحسوب", 210)
        SetupValueLabel(Me.lblCalculatedSalary, 65)
        Me.pnlSalarySummary.Controls.Add(Me.lblLinkedCustomerBalance)

        Me.lblLinkedCustomerBalance.Name = "lblLinkedCustomerBalance"
        Me.lblLinkedCustomerBalance.Location = New System.Drawing.Point(20, 90)
        Me.lblLinkedCustomerBalance.Size = New System.Drawing.Size(1220, 40)
        Me.lblLinkedCustomerBalance.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.lblLinkedCustomerBalance.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblLinkedCustomerBalance.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblLinkedCustomerBalance.Text = "لا يوجد عميل مرتبط"

        Me.lblSalaryDetails.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblSalaryDetails.Height = 45
        Me.lblSalaryDetails.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblSalaryDetails.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)

        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1280, 760)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.pnlFilters)
        Me.Controls.Add(Me.pnlHeader)
        Me.Name = "frmEmployeeAccountReport"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "كشف حساب موظف"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlFilters.ResumeLayout(False)
        Me.pnlFilters.PerformLayout()
        Me.tabMain.ResumeLayout(False)
        Me.tabAccount.ResumeLayout(False)
        Me.tabSales.ResumeLayout(False)
        Me.tabAttendance.ResumeLayout(False)
        CType(Me.dgvAccount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvSales, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvAttendance, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAccountSummary.ResumeLayout(False)
        Me.pnlSalesSummary.ResumeLayout(False)
        Me.pnlSalarySummary.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
End Class

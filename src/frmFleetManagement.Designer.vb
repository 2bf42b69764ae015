<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFleetManagement
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.pnlHeader = New System.Windows.Forms.Panel()
		Me.lblSubtitle = New System.Windows.Forms.Label()
		Me.lblTitle = New System.Windows.Forms.Label()
		Me.pnlSummary = New System.Windows.Forms.TableLayoutPanel()
		Me.pnlCardTotal = New System.Windows.Forms.Panel()
		Me.lblTotalCaption = New System.Windows.Forms.Label()
		Me.lblTotalValue = New System.Windows.Forms.Label()
		Me.pnlCardNew = New System.Windows.Forms.Panel()
		Me.lblNewCaption = New System.Windows.Forms.Label()
		Me.lblNewValue = New System.Windows.Forms.Label()
		Me.pnlCardPreparing = New System.Windows.Forms.Panel()
		Me.lblPreparingCaption = New System.Windows.Forms.Label()
		Me.lblPreparingValue = New System.Windows.Forms.Label()
		Me.pnlCardOut = New System.Windows.Forms.Panel()
		Me.lblOutCaption = New System.Windows.Forms.Label()
		Me.lblOutValue = New System.Windows.Forms.Label()
		Me.pnlCardClosed = New System.Windows.Forms.Panel()
		Me.lblClosedCaption = New System.Windows.Forms.Label()
		Me.lblClosedValue = New System.Windows.Forms.Label()
		Me.pnlFilters = New System.Windows.Forms.Panel()
		Me.btnFinalizeDirect = New System.Windows.Forms.Button()
		Me.btnOpenInvoice = New System.Windows.Forms.Button()
		Me.btnRefresh = New System.Windows.Forms.Button()
		Me.cmbDeliveryEmployee = New System.Windows.Forms.ComboBox()
		Me.lblDeliveryEmployee = New System.Windows.Forms.Label()
		Me.cmbStatus = New System.Windows.Forms.ComboBox()
		Me.lblStatus = New System.Windows.Forms.Label()
		Me.dtpDateTo = New System.Windows.Forms.DateTimePicker()
		Me.lblDateTo = New System.Windows.Forms.Label()
		Me.dtpDateFrom = New System.Windows.Forms.DateTimePicker()
		Me.lblDateFrom = New System.Windows.Forms.Label()
		Me.splitMain = New System.Windows.Forms.SplitContainer()
		Me.dgwOrders = New System.Windows.Forms.DataGridView()
		Me.colInvoiceId = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colInvoiceNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colInvoiceDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colCustomerName = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colContactNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colDeliveryEmployee = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colGrandTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colBalance = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colLastNote = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colUpdatedAt = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.splitDetails = New System.Windows.Forms.SplitContainer()
		Me.grpDetails = New System.Windows.Forms.GroupBox()
		Me.btnMarkFailed = New System.Windows.Forms.Button()
		Me.btnMarkDelivered = New System.Windows.Forms.Button()
		Me.btnMarkOut = New System.Windows.Forms.Button()
		Me.btnMarkPreparing = New System.Windows.Forms.Button()
		Me.txtTrackingNote = New System.Windows.Forms.TextBox()
		Me.lblTrackingNote = New System.Windows.Forms.Label()
		Me.txtRemarks = New System.Windows.Forms.TextBox()
		Me.lblRemarks = New System.Windows.Forms.Label()
		Me.txtAddress = New System.Windows.Forms.TextBox()
		Me.lblAddress = New System.Windows.Forms.Label()
		Me.txtPhone = New System.Windows.Forms.TextBox()
		Me.lblPhone = New System.Windows.Forms.Label()
		Me.txtCustomer = New System.Windows.Forms.TextBox()
		Me.lblCustomer = New System.Windows.Forms.Label()
		Me.grpHistory = New System.Windows.Forms.GroupBox()
		Me.dgwHistory = New System.Windows.Forms.DataGridView()
		Me.colHistoryDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colHistoryStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colHistoryActor = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colHistoryNote = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.pnlHeader.SuspendLayout()
		Me.pnlSummary.SuspendLayout()
		Me.pnlCardTotal.SuspendLayout()
		Me.pnlCardNew.SuspendLayout()
		Me.pnlCardPreparing.SuspendLayout()
		Me.pnlCardOut.SuspendLayout()
		Me.pnlCardClosed.SuspendLayout()
		Me.pnlFilters.SuspendLayout()
		CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.splitMain.Panel1.SuspendLayout()
		Me.splitMain.Panel2.SuspendLayout()
		Me.splitMain.SuspendLayout()
		CType(Me.dgwOrders, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.splitDetails, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.splitDetails.Panel1.SuspendLayout()
		Me.splitDetails.Panel2.SuspendLayout()
		Me.splitDetails.SuspendLayout()
		Me.grpDetails.SuspendLayout()
		Me.grpHistory.SuspendLayout()
		CType(Me.dgwHistory, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'pnlHeader
		'
		Me.pnlHeader.BackColor = System.Drawing.Color.DarkSlateGray
		Me.pnlHeader.Controls.Add(Me.lblSubtitle)
		Me.pnlHeader.Controls.Add(Me.lblTitle)
		Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
		Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
		Me.pnlHeader.Name = "pnlHeader"
		Me.pnlHeader.Size = New System.Drawing.Size(1326, 78)
		Me.pnlHeader.TabIndex = 0
		'
		'lblSubtitle
		'
		Me.lblSubtitle.Dock = System.Windows.Forms.DockStyle.Top
		Me.lblSubtitle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
		Me.lblSubtitle.ForeColor = System.Drawing.Color.WhiteSmoke
		Me.lblSubtitle.Location = New System.Drawing.Point(0, 47)
		Me.lblSubtitle.Name = "lblSubtitle"
		Me.lblSubtitle.Size = New System.Drawing.Size(1326, 30)
		Me.lblSubtitle.TabIndex = 1
		Me.lblSubtitle.Text = "متابعة طلبات التوصيل المنزلي المعلقة وربطها بحالة التسليم والإغلاق النهائي"
		Me.lblSubtitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lblTitle
		'
		Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
		Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 15.0!, System.Drawing.FontStyle.Bold)
		Me.lblTitle.ForeColor = System.Drawing.Color.White
		Me.lblTitle.Location = New System.Drawing.Point(0, 0)
		Me.lblTitle.Name = "lblTitle"
		Me.lblTitle.Size = New System.Drawing.Size(1326, 47)
		Me.lblTitle.TabIndex = 0
		Me.lblTitle.Text = "إدارة أسطول التوصيل المنزلي"
		Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'pnlSummary
		'
		Me.pnlSummary.BackColor = System.Drawing.Color.WhiteSmoke
		Me.pnlSummary.ColumnCount = 5
		Me.pnlSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
		Me.pnlSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
		Me.pnlSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
		Me.pnlSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
		Me.pnlSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
		Me.pnlSummary.Controls.Add(Me.pnlCardTotal, 0, 0)
		Me.pnlSummary.Controls.Add(Me.pnlCardNew, 1, 0)
		Me.pnlSummary.Controls.Add(Me.pnlCardPreparing, 2, 0)
		Me.pnlSummary.Controls.Add(Me.pnlCardOut, 3, 0)
		Me.pnlSummary.Controls.Add(Me.pnlCardClosed, 4, 0)
		Me.pnlSummary.Dock = System.Windows.Forms.DockStyle.Top
		Me.pnlSummary.Location = New System.Drawing.Point(0, 78)
		Me.pnlSummary.Name = "pnlSummary"
		Me.pnlSummary.Padding = New System.Windows.Forms.Padding(10, 10, 10, 8)
		Me.pnlSummary.RowCount = 1
		Me.pnlSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.pnlSummary.Size = New System.Drawing.Size(1326, 80)
		Me.pnlSummary.TabIndex = 1
		'
		'pnlCardTotal
		'
		Me.pnlCardTotal.BackColor = System.Drawing.Color.White
		Me.pnlCardTotal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlCardTotal.Controls.Add(Me.lblTotalCaption)
		Me.pnlCardTotal.Controls.Add(Me.lblTotalValue)
		Me.pnlCardTotal.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pnlCardTotal.Location = New System.Drawing.Point(1058, 13)
		Me.pnlCardTotal.Name = "pnlCardTotal"
		Me.pnlCardTotal.Size = New System.Drawing.Size(255, 56)
		Me.pnlCardTotal.TabIndex = 0
		'
		'lblTotalCaption
		'
		Me.lblTotalCaption.Dock = System.Windows.Forms.DockStyle.Top
		Me.lblTotalCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
		Me.lblTotalCaption.ForeColor = System.Drawing.Color.DarkSlateGray
		Me.lblTotalCaption.Location = New System.Drawing.Point(0, 0)
		Me.lblTotalCaption.Name = "lblTotalCaption"
		Me.lblTotalCaption.Size = New System.Drawing.Size(253, 25)
		Me.lblTotalCaption.TabIndex = 0
		Me.lblTotalCaption.Text = "إجمالي الطلبات"
		Me.lblTotalCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lblTotalValue
		'
		Me.lblTotalValue.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lblTotalValue.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
		Me.lblTotalValue.ForeColor = System.Drawing.Color.MidnightBlue
		Me.lblTotalValue.Location = New System.Drawing.Point(0, 0)
		Me.lblTotalValue.Name = "lblTotalValue"
		Me.lblTotalValue.Padding = New System.Windows.Forms.Padding(0, 18, 0, 0)
		Me.lblTotalValue.Size = New System.Drawing.Size(253, 54)
		Me.lblTotalValue.TabIndex = 1
		Me.lblTotalValue.Text = "0"
		Me.lblTotalValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'pnlCardNew
		'
		Me.pnlCardNew.BackColor = System.Drawing.Color.White
		Me.pnlCardNew.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlCardNew.Controls.Add(Me.lblNewCaption)
		Me.pnlCardNew.Controls.Add(Me.lblNewValue)
		Me.pnlCardNew.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pnlCardNew.Location = New System.Drawing.Point(797, 13)
		Me.pnlCardNew.Name = "pnlCardNew"
		Me.pnlCardNew.Size = New System.Drawing.Size(255, 56)
		Me.pnlCardNew.TabIndex = 1
		'
		'lblNewCaption
		'
		Me.lblNewCaption.Dock = System.Windows.Forms.DockStyle.Top
		Me.lblNewCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
		Me.lblNewCaption.ForeColor = System.Drawing.Color.DarkSlateGray
		Me.lblNewCaption.Location = New System.Drawing.Point(0, 0)
		Me.lblNewCaption.Name = "lblNewCaption"
		Me.lblNewCaption.Size = New System.Drawing.Size(253, 25)
		Me.lblNewCaption.TabIndex = 0
		Me.lblNewCaption.Text = "جديد"
		Me.lblNewCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lblNewValue
		'
		Me.lblNewValue.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lblNewValue.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
		Me.lblNewValue.ForeColor = System.Drawing.Color.RoyalBlue
		Me.lblNewValue.Location = New System.Drawing.Point(0, 0)
		Me.lblNewValue.Name = "lblNewValue"
		Me.lblNewValue.Padding = New System.Windows.Forms.Padding(0, 18, 0, 0)
		Me.lblNewValue.Size = New System.Drawing.Size(253, 54)
		Me.lblNewValue.TabIndex = 1
		Me.lblNewValue.Text = "0"
		Me.lblNewValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'pnlCardPreparing
		'
		Me.pnlCardPreparing.BackColor = System.Drawing.Color.White
		Me.pnlCardPreparing.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlCardPreparing.Controls.Add(Me.lblPreparingCaption)
		Me.pnlCardPreparing.Controls.Add(Me.lblPreparingValue)
		Me.pnlCardPreparing.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pnlCardPreparing.Location = New System.Drawing.Point(536, 13)
		Me.pnlCardPreparing.Name = "pnlCardPreparing"
		Me.pnlCardPreparing.Size = New System.Drawing.Size(255, 56)
		Me.pnlCardPreparing.TabIndex = 2
		'
		'lblPreparingCaption
		'
		Me.lblPreparingCaption.Dock = System.Windows.Forms.DockStyle.Top
		Me.lblPreparingCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
		Me.lblPreparingCaption.ForeColor = System.Drawing.Color.DarkSlateGray
		Me.lblPreparingCaption.Location = New System.Drawing.Point(0, 0)
		Me.lblPreparingCaption.Name = "lblPreparingCaption"
		Me.lblPreparingCaption.Size = New System.Drawing.Size(253, 25)
		Me.lblPreparingCaption.TabIndex = 0
		Me.lblPreparingCaption.Text = "قيد التجهيز"
		Me.lblPreparingCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lblPreparingValue
		'
		Me.lblPreparingValue.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lblPreparingValue.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
		Me.lblPreparingValue.ForeColor = System.Drawing.Color.DarkOrange
		Me.lblPreparingValue.Location = New System.Drawing.Point(0, 0)
		Me.lblPreparingValue.Name = "lblPreparingValue"
		Me.lblPreparingValue.Padding = New System.Windows.Forms.Padding(0, 18, 0, 0)
		Me.lblPreparingValue.Size = New System.Drawing.Size(253, 54)
		Me.lblPreparingValue.TabIndex = 1
		Me.lblPreparingValue.Text = "0"
		Me.lblPreparingValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'pnlCardOut
		'
		Me.pnlCardOut.BackColor = System.Drawing.Color.White
		Me.pnlCardOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlCardOut.Controls.Add(Me.lblOutCaption)
		Me.pnlCardOut.Controls.Add(Me.lblOutValue)
		Me.pnlCardOut.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pnlCardOut.Location = New System.Drawing.Point(275, 13)
		Me.pnlCardOut.Name = "pnlCardOut"
		Me.pnlCardOut.Size = New System.Drawing.Size(255, 56)
		Me.pnlCardOut.TabIndex = 3
		'
		'lblOutCaption
		'
		Me.lblOutCaption.Dock = System.Windows.Forms.DockStyle.Top
		Me.lblOutCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
		Me.lblOutCaption.ForeColor = System.Drawing.Color.DarkSlateGray
		Me.lblOutCaption.Location = New System.Drawing.Point(0, 0)
		Me.lblOutCaption.Name = "lblOutCaption"
		Me.lblOutCaption.Size = New System.Drawing.Size(253, 25)
		Me.lblOutCaption.TabIndex = 0
		Me.lblOutCaption.Text = "خرج للتوصيل"
		Me.lblOutCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lblOutValue
		'
		Me.lblOutValue.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lblOutValue.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
		Me.lblOutValue.ForeColor = System.Drawing.Color.MediumVioletRed
		Me.lblOutValue.Location = New System.Drawing.Point(0, 0)
		Me.lblOutValue.Name = "lblOutValue"
		Me.lblOutValue.Padding = New System.Windows.Forms.Padding(0, 18, 0, 0)
		Me.lblOutValue.Size = New System.Drawing.Size(253, 54)
		Me.lblOutValue.TabIndex = 1
		Me.lblOutValue.Text = "0"
		Me.lblOutValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'pnlCardClosed
		'
		Me.pnlCardClosed.BackColor = System.Drawing.Color.White
		Me.pnlCardClosed.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlCardClosed.Controls.Add(Me.lblClosedCaption)
		Me.pnlCardClosed.Controls.Add(Me.lblClosedValue)
		Me.pnlCardClosed.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pnlCardClosed.Location = New System.Drawing.Point(13, 13)
		Me.pnlCardClosed.Name = "pnlCardClosed"
		Me.pnlCardClosed.Size = New System.Drawing.Size(256, 56)
		Me.pnlCardClosed.TabIndex = 4
		'
		'lblClosedCaption
		'
		Me.lblClosedCaption.Dock = System.Windows.Forms.DockStyle.Top
		Me.lblClosedCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
		Me.lblClosedCaption.ForeColor = System.Drawing.Color.DarkSlateGray
		Me.lblClosedCaption.Location = New System.Drawing.Point(0, 0)
		Me.lblClosedCaption.Name = "lblClosedCaption"
		Me.lblClosedCaption.Size = New System.Drawing.Size(254, 25)
		Me.lblClosedCaption.TabIndex = 0
		Me.lblClosedCaption.Text = "مغلق / تعذر"
		Me.lblClosedCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lblClosedValue
		'
		Me.lblClosedValue.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lblClosedValue.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
		Me.lblClosedValue.ForeColor = System.Drawing.Color.SeaGreen
		Me.lblClosedValue.Location = New System.Drawing.Point(0, 0)
		Me.lblClosedValue.Name = "lblClosedValue"
		Me.lblClosedValue.Padding = New System.Windows.Forms.Padding(0, 18, 0, 0)
		Me.lblClosedValue.Size = New System.Drawing.Size(254, 54)
		Me.lblClosedValue.TabIndex = 1
		Me.lblClosedValue.Text = "0"
		Me.lblClosedValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'pnlFilters
		'
		Me.pnlFilters.BackColor = System.Drawing.Color.Gainsboro
		Me.pnlFilters.Controls.Add(Me.btnFinalizeDirect)
		Me.pnlFilters.Controls.Add(Me.btnOpenInvoice)
		Me.pnlFilters.Controls.Add(Me.btnRefresh)
		Me.pnlFilters.Controls.Add(Me.cmbDeliveryEmployee)
		Me.pnlFilters.Controls.Add(Me.lblDeliveryEmployee)
		Me.pnlFilters.Controls.Add(Me.cmbStatus)
		Me.pnlFilters.Controls.Add(Me.lblStatus)
		Me.pnlFilters.Controls.Add(Me.dtpDateTo)
		Me.pnlFilters.Controls.Add(Me.lblDateTo)
		Me.pnlFilters.Controls.Add(Me.dtpDateFrom)
		Me.pnlFilters.Controls.Add(Me.lblDateFrom)
		Me.pnlFilters.Dock = System.Windows.Forms.DockStyle.Top
		Me.pnlFilters.Location = New System.Drawing.Point(0, 158)
		Me.pnlFilters.Name = "pnlFilters"
		Me.pnlFilters.Size = New System.Drawing.Size(1326, 58)
		Me.pnlFilters.TabIndex = 2
		'
		'btnFinalizeDirect
		'
		Me.btnFinalizeDirect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnFinalizeDirect.BackColor = System.Drawing.Color.MediumSeaGreen
		Me.btnFinalizeDirect.Enabled = False
		Me.btnFinalizeDirect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnFinalizeDirect.Font = New System.Drawing.Font("Tahoma", 8.5!, System.Drawing.FontStyle.Bold)
		Me.btnFinalizeDirect.ForeColor = System.Drawing.Color.White
		Me.btnFinalizeDirect.Location = New System.Drawing.Point(10, 10)
		Me.btnFinalizeDirect.Name = "btnFinalizeDirect"
		Me.btnFinalizeDirect.Size = New System.Drawing.Size(145, 38)
		Me.btnFinalizeDirect.TabIndex = 10
		Me.btnFinalizeDirect.Text = "إقفال مباشر"
		Me.btnFinalizeDirect.UseVisualStyleBackColor = False
		'
		'btnOpenInvoice
		'
		Me.btnOpenInvoice.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnOpenInvoice.BackColor = System.Drawing.Color.SteelBlue
		Me.btnOpenInvoice.Enabled = False
		Me.btnOpenInvoice.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnOpenInvoice.Font = New System.Drawing.Font("Tahoma", 8.5!, System.Drawing.FontStyle.Bold)
		Me.btnOpenInvoice.ForeColor = System.Drawing.Color.White
		Me.btnOpenInvoice.Location = New System.Drawing.Point(161, 10)
		Me.btnOpenInvoice.Name = "btnOpenInvoice"
		Me.btnOpenInvoice.Size = New System.Drawing.Size(130, 38)
		Me.btnOpenInvoice.TabIndex = 9
		Me.btnOpenInvoice.Text = "فتح الفاتورة"
		Me.btnOpenInvoice.UseVisualStyleBackColor = False
		'
		'btnRefresh
		'
		Me.btnRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnRefresh.BackColor = System.Drawing.Color.DarkGoldenrod
		Me.btnRefresh.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnRefresh.Font = New System.Drawing.Font("Tahoma", 8.5!, System.Drawing.FontStyle.Bold)
		Me.btnRefresh.ForeColor = System.Drawing.Color.White
		Me.btnRefresh.Location = New System.Drawing.Point(297, 10)
		Me.btnRefresh.Name = "btnRefresh"
		Me.btnRefresh.Size = New System.Drawing.Size(117, 38)
		Me.btnRefresh.TabIndex = 8
		Me.btnRefresh.Text = "تحديث"
		Me.btnRefresh.UseVisualStyleBackColor = False
		'
		'cmbDeliveryEmployee
		'
		Me.cmbDeliveryEmployee.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmbDeliveryEmployee.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbDeliveryEmployee.Font = New System.Drawing.Font("Tahoma", 8.5!, System.Drawing.FontStyle.Bold)
		Me.cmbDeliveryEmployee.FormattingEnabled = True
		Me.cmbDeliveryEmployee.Location = New System.Drawing.Point(419, 16)
		Me.cmbDeliveryEmployee.Name = "cmbDeliveryEmployee"
		Me.cmbDeliveryEmployee.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Me.cmbDeliveryEmployee.Size = New System.Drawing.Size(192, 25)
		Me.cmbDeliveryEmployee.TabIndex = 7
		'
		'lblDeliveryEmployee
		'
		Me.lblDeliveryEmployee.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblDeliveryEmployee.BackColor = System.Drawing.Color.DarkSlateGray
		Me.lblDeliveryEmployee.Font = New System.Drawing.Font("Tahoma", 8.5!, System.Drawing.FontStyle.Bold)
		Me.lblDeliveryEmployee.ForeColor = System.Drawing.Color.White
		Me.lblDeliveryEmployee.Location = New System.Drawing.Point(616, 12)
		Me.lblDeliveryEmployee.Name = "lblDeliveryEmployee"
		Me.lblDeliveryEmployee.Size = New System.Drawing.Size(113, 31)
		Me.lblDeliveryEmployee.TabIndex = 6
		Me.lblDeliveryEmployee.Text = "مندوب التوصيل"
		Me.lblDeliveryEmployee.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'cmbStatus
		'
		Me.cmbStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmbStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbStatus.Font = New System.Drawing.Font("Tahoma", 8.5!, System.Drawing.FontStyle.Bold)
		Me.cmbStatus.FormattingEnabled = True
		Me.cmbStatus.Location = New System.Drawing.Point(734, 16)
		Me.cmbStatus.Name = "cmbStatus"
		Me.cmbStatus.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Me.cmbStatus.Size = New System.Drawing.Size(136, 25)
		Me.cmbStatus.TabIndex = 5
		'
		'lblStatus
		'
		Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblStatus.BackColor = System.Drawing.Color.DarkSlateGray
		Me.lblStatus.Font = New System.Drawing.Font("Tahoma", 8.5!, System.Drawing.FontStyle.Bold)
		Me.lblStatus.ForeColor = System.Drawing.Color.White
		Me.lblStatus.Location = New System.Drawing.Point(875, 12)
		Me.lblStatus.Name = "lblStatus"
		Me.lblStatus.Size = New System.Drawing.Size(86, 31)
		Me.lblStatus.TabIndex = 4
		Me.lblStatus.Text = "الحالة"
		Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'dtpDateTo
		'
		Me.dtpDateTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dtpDateTo.CustomFormat = "dd/MM/yyyy"
		Me.dtpDateTo.Font = New System.Drawing.Font("Tahoma", 8.5!, System.Drawing.FontStyle.Bold)
		Me.dtpDateTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
		Me.dtpDateTo.Location = New System.Drawing.Point(966, 15)
		Me.dtpDateTo.Name = "dtpDateTo"
		Me.dtpDateTo.Size = New System.Drawing.Size(109, 25)
		Me.dtpDateTo.TabIndex = 3
		'
		'lblDateTo
		'
		Me.lblDateTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblDateTo.BackColor = System.Drawing.Color.DarkSlateGray
		Me.lblDateTo.Font = New System.Drawing.Font("Tahoma", 8.5!, System.Drawing.FontStyle.Bold)
		Me.lblDateTo.ForeColor = System.Drawing.Color.White
		Me.lblDateTo.Location = New System.Drawing.Point(1080, 12)
		Me.lblDateTo.Name = "lblDateTo"
		Me.lblDateTo.Size = New System.Drawing.Size(52, 31)
		Me.lblDateTo.TabIndex = 2
		Me.lblDateTo.Text = "إلى"
		Me.lblDateTo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'dtpDateFrom
		'
		Me.dtpDateFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dtpDateFrom.CustomFormat = "dd/MM/yyyy"
		Me.dtpDateFrom.Font = New System.Drawing.Font("Tahoma", 8.5!, System.Drawing.FontStyle.Bold)
		Me.dtpDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
		Me.dtpDateFrom.Location = New System.Drawing.Point(1138, 15)
		Me.dtpDateFrom.Name = "dtpDateFrom"
		Me.dtpDateFrom.Size = New System.Drawing.Size(109, 25)
		Me.dtpDateFrom.TabIndex = 1
		'
		'lblDateFrom
		'
		Me.lblDateFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblDateFrom.BackColor = System.Drawing.Color.DarkSlateGray
		Me.lblDateFrom.Font = New System.Drawing.Font("Tahoma", 8.5!, System.Drawing.FontStyle.Bold)
		Me.lblDateFrom.ForeColor = System.Drawing.Color.White
		Me.lblDateFrom.Location = New System.Drawing.Point(1251, 12)
		Me.lblDateFrom.Name = "lblDateFrom"
		Me.lblDateFrom.Size = New System.Drawing.Size(52, 31)
		Me.lblDateFrom.TabIndex = 0
		Me.lblDateFrom.Text = "من"
		Me.lblDateFrom.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'splitMain
		'
		Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
		Me.splitMain.Location = New System.Drawing.Point(0, 216)
		Me.splitMain.Name = "splitMain"
		Me.splitMain.Orientation = System.Windows.Forms.Orientation.Horizontal
		'
		'splitMain.Panel1
		'
		Me.splitMain.Panel1.Controls.Add(Me.dgwOrders)
		Me.splitMain.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		'
		'splitMain.Panel2
		'
		Me.splitMain.Panel2.Controls.Add(Me.splitDetails)
		Me.splitMain.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Me.splitMain.Size = New System.Drawing.Size(1326, 612)
		Me.splitMain.SplitterDistance = 297
		Me.splitMain.TabIndex = 3
		'
		'dgwOrders
		'
		Me.dgwOrders.AllowUserToAddRows = False
		Me.dgwOrders.AllowUserToDeleteRows = False
		Me.dgwOrders.AllowUserToResizeRows = False
		Me.dgwOrders.BackgroundColor = System.Drawing.Color.White
		Me.dgwOrders.ColumnHeadersHeight = 34
		Me.dgwOrders.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colInvoiceId, Me.colInvoiceNo, Me.colInvoiceDate, Me.colCustomerName, Me.colContactNo, Me.colDeliveryEmployee, Me.colGrandTotal, Me.colBalance, Me.colStatus, Me.colLastNote, Me.colUpdatedAt})
		Me.dgwOrders.Dock = System.Windows.Forms.DockStyle.Fill
		Me.dgwOrders.EnableHeadersVisualStyles = False
		Me.dgwOrders.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
		Me.dgwOrders.GridColor = System.Drawing.Color.Silver
		Me.dgwOrders.Location = New System.Drawing.Point(0, 0)
		Me.dgwOrders.MultiSelect = False
		Me.dgwOrders.Name = "dgwOrders"
		Me.dgwOrders.ReadOnly = True
		Me.dgwOrders.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Me.dgwOrders.RowHeadersVisible = False
		Me.dgwOrders.RowHeadersWidth = 51
		Me.dgwOrders.RowTemplate.Height = 30
		Me.dgwOrders.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
		Me.dgwOrders.Size = New System.Drawing.Size(1326, 297)
		Me.dgwOrders.TabIndex = 0
		'
		'colInvoiceId
		'
		Me.colInvoiceId.HeaderText = "ID"
		Me.colInvoiceId.MinimumWidth = 6
		Me.colInvoiceId.Name = "colInvoiceId"
		Me.colInvoiceId.ReadOnly = True
		Me.colInvoiceId.Visible = False
		Me.colInvoiceId.Width = 125
		'
		'colInvoiceNo
		'
		Me.colInvoiceNo.HeaderText = "رقم الفاتورة"
		Me.colInvoiceNo.MinimumWidth = 6
		Me.colInvoiceNo.Name = "colInvoiceNo"
		Me.colInvoiceNo.ReadOnly = True
		Me.colInvoiceNo.Width = 115
		'
		'colInvoiceDate
		'
		Me.colInvoiceDate.HeaderText = "التاريخ"
		Me.colInvoiceDate.MinimumWidth = 6
		Me.colInvoiceDate.Name = "colInvoiceDate"
		Me.colInvoiceDate.ReadOnly = True
		Me.colInvoiceDate.Width = 135
		'
		'colCustomerName
		'
		Me.colCustomerName.HeaderText = "العميل"
		Me.colCustomerName.MinimumWidth = 6
		Me.colCustomerName.Name = "colCustomerName"
		Me.colCustomerName.ReadOnly = True
		Me.colCustomerName.Width = 175
		'
		'colContactNo
		'
		Me.colContactNo.HeaderText = "الموبايل"
		Me.colContactNo.MinimumWidth = 6
		Me.colContactNo.Name = "colContactNo"
		Me.colContactNo.ReadOnly = True
		Me.colContactNo.Width = 125
		'
		'colDeliveryEmployee
		'
		Me.colDeliveryEmployee.HeaderText = "المندوب"
		Me.colDeliveryEmployee.MinimumWidth = 6
		Me.colDeliveryEmployee.Name = "colDeliveryEmployee"
		Me.colDeliveryEmployee.ReadOnly = True
		Me.colDeliveryEmployee.Width = 170
		'
		'colGrandTotal
		'
		Me.colGrandTotal.HeaderText = "الإجمالي"
		Me.colGrandTotal.MinimumWidth = 6
		Me.colGrandTotal.Name = "colGrandTotal"
		Me.colGrandTotal.ReadOnly = True
		Me.colGrandTotal.Width = 95
		'
		'colBalance
		'
		Me.colBalance.HeaderText = "الباقي"
		Me.colBalance.MinimumWidth = 6
		Me.colBalance.Name = "colBalance"
		Me.colBalance.ReadOnly = True
		Me.colBalance.Width = 95
		'
		'colStatus
		'
		Me.colStatus.HeaderText = "الحالة"
		Me.colStatus.MinimumWidth = 6
		Me.colStatus.Name = "colStatus"
		Me.colStatus.ReadOnly = True
		Me.colStatus.Width = 120
		'
		'colLastNote
		'
		Me.colLastNote.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colLastNote.HeaderText = "آخر متابعة"
		Me.colLastNote.MinimumWidth = 6
		Me.colLastNote.Name = "colLastNote"
		Me.colLastNote.ReadOnly = True
		'
		'colUpdatedAt
		'
		Me.colUpdatedAt.HeaderText = "آخر تحديث"
		Me.colUpdatedAt.MinimumWidth = 6
		Me.colUpdatedAt.Name = "colUpdatedAt"
		Me.colUpdatedAt.ReadOnly = True
		Me.colUpdatedAt.Width = 145
		'
		'splitDetails
		'
		Me.splitDetails.Dock = System.Windows.Forms.DockStyle.Fill
		Me.splitDetails.Location = New System.Drawing.Point(0, 0)
		Me.splitDetails.Name = "splitDetails"
		'
		'splitDetails.Panel1
		'
		Me.splitDetails.Panel1.Controls.Add(Me.grpDetails)
		Me.splitDetails.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		'
		'splitDetails.Panel2
		'
		Me.splitDetails.Panel2.Controls.Add(Me.grpHistory)
		Me.splitDetails.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Me.splitDetails.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Me.splitDetails.Size = New System.Drawing.Size(1326, 311)
		Me.splitDetails.SplitterDistance = 745
		Me.splitDetails.TabIndex = 0
		'
		'grpDetails
		'
		Me.grpDetails.Controls.Add(Me.btnMarkFailed)
		Me.grpDetails.Controls.Add(Me.btnMarkDelivered)
		Me.grpDetails.Controls.Add(Me.btnMarkOut)
		Me.grpDetails.Controls.Add(Me.btnMarkPreparing)
		Me.grpDetails.Controls.Add(Me.txtTrackingNote)
		Me.grpDetails.Controls.Add(Me.lblTrackingNote)
		Me.grpDetails.Controls.Add(Me.txtRemarks)
		Me.grpDetails.Controls.Add(Me.lblRemarks)
		Me.grpDetails.Controls.Add(Me.txtAddress)
		Me.grpDetails.Controls.Add(Me.lblAddress)
		Me.grpDetails.Controls.Add(Me.txtPhone)
		Me.grpDetails.Controls.Add(Me.lblPhone)
		Me.grpDetails.Controls.Add(Me.txtCustomer)
		Me.grpDetails.Controls.Add(Me.lblCustomer)
		Me.grpDetails.Dock = System.Windows.Forms.DockStyle.Right
		Me.grpDetails.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
		Me.grpDetails.Location = New System.Drawing.Point(2, 0)
		Me.grpDetails.Name = "grpDetails"
		Me.grpDetails.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Me.grpDetails.Size = New System.Drawing.Size(743, 311)
		Me.grpDetails.TabIndex = 0
		Me.grpDetails.TabStop = False
		Me.grpDetails.Text = "تفاصيل الطلب والمتابعة"
		'
		'btnMarkFailed
		'
		Me.btnMarkFailed.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnMarkFailed.BackColor = System.Drawing.Color.Firebrick
		Me.btnMarkFailed.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnMarkFailed.ForeColor = System.Drawing.Color.White
		Me.btnMarkFailed.Location = New System.Drawing.Point(224, 247)
		Me.btnMarkFailed.Name = "btnMarkFailed"
		Me.btnMarkFailed.Size = New System.Drawing.Size(121, 36)
		Me.btnMarkFailed.TabIndex = 13
		Me.btnMarkFailed.Text = "تعذر التسليم"
		Me.btnMarkFailed.UseVisualStyleBackColor = False
		'
		'btnMarkDelivered
		'
		Me.btnMarkDelivered.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnMarkDelivered.BackColor = System.Drawing.Color.SeaGreen
		Me.btnMarkDelivered.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnMarkDelivered.ForeColor = System.Drawing.Color.White
		Me.btnMarkDelivered.Location = New System.Drawing.Point(350, 247)
		Me.btnMarkDelivered.Name = "btnMarkDelivered"
		Me.btnMarkDelivered.Size = New System.Drawing.Size(121, 36)
		Me.btnMarkDelivered.TabIndex = 12
		Me.btnMarkDelivered.Text = "تم التسليم"
		Me.btnMarkDelivered.UseVisualStyleBackColor = False
		'
		'btnMarkOut
		'
		Me.btnMarkOut.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnMarkOut.BackColor = System.Drawing.Color.DarkOrange
		Me.btnMarkOut.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnMarkOut.ForeColor = System.Drawing.Color.White
		Me.btnMarkOut.Location = New System.Drawing.Point(476, 247)
		Me.btnMarkOut.Name = "btnMarkOut"
		Me.btnMarkOut.Size = New System.Drawing.Size(128, 36)
		Me.btnMarkOut.TabIndex = 11
		Me.btnMarkOut.Text = "خرج للتوصيل"
		Me.btnMarkOut.UseVisualStyleBackColor = False
		'
		'btnMarkPreparing
		'
		Me.btnMarkPreparing.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnMarkPreparing.BackColor = System.Drawing.Color.SteelBlue
		Me.btnMarkPreparing.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnMarkPreparing.ForeColor = System.Drawing.Color.White
		Me.btnMarkPreparing.Location = New System.Drawing.Point(609, 247)
		Me.btnMarkPreparing.Name = "btnMarkPreparing"
		Me.btnMarkPreparing.Size = New System.Drawing.Size(128, 36)
		Me.btnMarkPreparing.TabIndex = 10
		Me.btnMarkPreparing.Text = "قيد التجهيز"
		Me.btnMarkPreparing.UseVisualStyleBackColor = False
		'
		'txtTrackingNote
		'
		Me.txtTrackingNote.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtTrackingNote.Location = New System.Drawing.Point(12, 166)
		Me.txtTrackingNote.Multiline = True
		Me.txtTrackingNote.Name = "txtTrackingNote"
		Me.txtTrackingNote.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtTrackingNote.Size = New System.Drawing.Size(630, 75)
		Me.txtTrackingNote.TabIndex = 9
		'
		'lblTrackingNote
		'
		Me.lblTrackingNote.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblTrackingNote.BackColor = System.Drawing.Color.DarkSlateGray
		Me.lblTrackingNote.ForeColor = System.Drawing.Color.White
		Me.lblTrackingNote.Location = New System.Drawing.Point(647, 166)
		Me.lblTrackingNote.Name = "lblTrackingNote"
		Me.lblTrackingNote.Size = New System.Drawing.Size(84, 75)
		Me.lblTrackingNote.TabIndex = 8
		Me.lblTrackingNote.Text = "ملاحظة المتابعة"
		Me.lblTrackingNote.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'txtRemarks
		'
		Me.txtRemarks.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtRemarks.Location = New System.Drawing.Point(12, 101)
		Me.txtRemarks.Multiline = True
		Me.txtRemarks.Name = "txtRemarks"
		Me.txtRemarks.ReadOnly = True
		Me.txtRemarks.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtRemarks.Size = New System.Drawing.Size(630, 53)
		Me.txtRemarks.TabIndex = 7
		'
		'lblRemarks
		'
		Me.lblRemarks.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblRemarks.BackColor = System.Drawing.Color.DarkSlateGray
		Me.lblRemarks.ForeColor = System.Drawing.Color.White
		Me.lblRemarks.Location = New System.Drawing.Point(647, 101)
		Me.lblRemarks.Name = "lblRemarks"
		Me.lblRemarks.Size = New System.Drawing.Size(84, 53)
		Me.lblRemarks.TabIndex = 6
		Me.lblRemarks.Text = "ملاحظات الفاتورة"
		Me.lblRemarks.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'txtAddress
		'
		Me.txtAddress.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtAddress.Location = New System.Drawing.Point(12, 60)
		Me.txtAddress.Name = "txtAddress"
		Me.txtAddress.ReadOnly = True
		Me.txtAddress.Size = New System.Drawing.Size(630, 26)
		Me.txtAddress.TabIndex = 5
		'
		'lblAddress
		'
		Me.lblAddress.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblAddress.BackColor = System.Drawing.Color.DarkSlateGray
		Me.lblAddress.ForeColor = System.Drawing.Color.White
		Me.lblAddress.Location = New System.Drawing.Point(647, 58)
		Me.lblAddress.Name = "lblAddress"
		Me.lblAddress.Size = New System.Drawing.Size(84, 30)
		Me.lblAddress.TabIndex = 4
		Me.lblAddress.Text = "العنوان"
		Me.lblAddress.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'txtPhone
		'
		Me.txtPhone.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtPhone.Location = New System.Drawing.Point(12, 27)
		Me.txtPhone.Name = "txtPhone"
		Me.txtPhone.ReadOnly = True
		Me.txtPhone.Size = New System.Drawing.Size(178, 26)
		Me.txtPhone.TabIndex = 3
		'
		'lblPhone
		'
		Me.lblPhone.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblPhone.BackColor = System.Drawing.Color.DarkSlateGray
		Me.lblPhone.ForeColor = System.Drawing.Color.White
		Me.lblPhone.Location = New System.Drawing.Point(195, 25)
		Me.lblPhone.Name = "lblPhone"
		Me.lblPhone.Size = New System.Drawing.Size(81, 30)
		Me.lblPhone.TabIndex = 2
		Me.lblPhone.Text = "الموبايل"
		Me.lblPhone.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'txtCustomer
		'
		Me.txtCustomer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtCustomer.Location = New System.Drawing.Point(282, 27)
		Me.txtCustomer.Name = "txtCustomer"
		Me.txtCustomer.ReadOnly = True
		Me.txtCustomer.Size = New System.Drawing.Size(361, 26)
		Me.txtCustomer.TabIndex = 1
		'
		'lblCustomer
		'
		Me.lblCustomer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblCustomer.BackColor = System.Drawing.Color.DarkSlateGray
		Me.lblCustomer.ForeColor = System.Drawing.Color.White
		Me.lblCustomer.Location = New System.Drawing.Point(647, 25)
		Me.lblCustomer.Name = "lblCustomer"
		Me.lblCustomer.Size = New System.Drawing.Size(84, 30)
		Me.lblCustomer.TabIndex = 0
		Me.lblCustomer.Text = "العميل"
		Me.lblCustomer.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'grpHistory
		'
		Me.grpHistory.Controls.Add(Me.dgwHistory)
		Me.grpHistory.Dock = System.Windows.Forms.DockStyle.Fill
		Me.grpHistory.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
		Me.grpHistory.Location = New System.Drawing.Point(0, 0)
		Me.grpHistory.Name = "grpHistory"
		Me.grpHistory.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Me.grpHistory.Size = New System.Drawing.Size(577, 311)
		Me.grpHistory.TabIndex = 0
		Me.grpHistory.TabStop = False
		Me.grpHistory.Text = "سجل المتابعة"
		'
		'dgwHistory
		'
		Me.dgwHistory.AllowUserToAddRows = False
		Me.dgwHistory.AllowUserToDeleteRows = False
		Me.dgwHistory.AllowUserToResizeRows = False
		Me.dgwHistory.BackgroundColor = System.Drawing.Color.White
		Me.dgwHistory.ColumnHeadersHeight = 32
		Me.dgwHistory.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colHistoryDate, Me.colHistoryStatus, Me.colHistoryActor, Me.colHistoryNote})
		Me.dgwHistory.Dock = System.Windows.Forms.DockStyle.Fill
		Me.dgwHistory.EnableHeadersVisualStyles = False
		Me.dgwHistory.Font = New System.Drawing.Font("Tahoma", 8.5!, System.Drawing.FontStyle.Bold)
		Me.dgwHistory.GridColor = System.Drawing.Color.Silver
		Me.dgwHistory.Location = New System.Drawing.Point(3, 22)
		Me.dgwHistory.MultiSelect = False
		Me.dgwHistory.Name = "dgwHistory"
		Me.dgwHistory.ReadOnly = True
		Me.dgwHistory.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Me.dgwHistory.RowHeadersVisible = False
		Me.dgwHistory.RowHeadersWidth = 51
		Me.dgwHistory.RowTemplate.Height = 28
		Me.dgwHistory.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
		Me.dgwHistory.Size = New System.Drawing.Size(571, 286)
		Me.dgwHistory.TabIndex = 0
		'
		'colHistoryDate
		'
		Me.colHistoryDate.HeaderText = "التاريخ"
		Me.colHistoryDate.MinimumWidth = 6
		Me.colHistoryDate.Name = "colHistoryDate"
		Me.colHistoryDate.ReadOnly = True
		Me.colHistoryDate.Width = 130
		'
		'colHistoryStatus
		'
		Me.colHistoryStatus.HeaderText = "الحالة"
		Me.colHistoryStatus.MinimumWidth = 6
		Me.colHistoryStatus.Name = "colHistoryStatus"
		Me.colHistoryStatus.ReadOnly = True
		Me.colHistoryStatus.Width = 110
		'
		'colHistoryActor
		'
		Me.colHistoryActor.HeaderText = "بواسطة"
		Me.colHistoryActor.MinimumWidth = 6
		Me.colHistoryActor.Name = "colHistoryActor"
		Me.colHistoryActor.ReadOnly = True
		Me.colHistoryActor.Width = 120
		'
		'colHistoryNote
		'
		Me.colHistoryNote.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colHistoryNote.HeaderText = "ملاحظات"
		Me.colHistoryNote.MinimumWidth = 6
		Me.colHistoryNote.Name = "colHistoryNote"
		Me.colHistoryNote.ReadOnly = True
		'
		'frmFleetManagement
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(1326, 828)
		Me.Controls.Add(Me.splitMain)
		Me.Controls.Add(Me.pnlFilters)
		Me.Controls.Add(Me.pnlSummary)
		Me.Controls.Add(Me.pnlHeader)
		Me.Name = "frmFleetManagement"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Me.RightToLeftLayout = True
		Me.Text = "إدارة أسطول التوصيل"
		Me.pnlHeader.ResumeLayout(False)
		Me.pnlSummary.ResumeLayout(False)
		Me.pnlCardTotal.ResumeLayout(False)
		Me.pnlCardNew.ResumeLayout(False)
		Me.pnlCardPreparing.ResumeLayout(False)
		Me.pnlCardOut.ResumeLayout(False)
		Me.pnlCardClosed.ResumeLayout(False)
		Me.pnlFilters.ResumeLayout(False)
		Me.splitMain.Panel1.ResumeLayout(False)
		Me.splitMain.Panel2.ResumeLayout(False)
		CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
		Me.splitMain.ResumeLayout(False)
		CType(Me.dgwOrders, System.ComponentModel.ISupportInitialize).EndInit()
		Me.splitDetails.Panel1.ResumeLayout(False)
		Me.splitDetails.Panel2.ResumeLayout(False)
		CType(Me.splitDetails, System.ComponentModel.ISupportInitialize).EndInit()
		Me.splitDetails.ResumeLayout(False)
		Me.grpDetails.ResumeLayout(False)
		Me.grpDetails.PerformLayout()
		Me.grpHistory.ResumeLayout(False)
		CType(Me.dgwHistory, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

	Friend WithEvents pnlHeader As Panel
	Friend WithEvents lblSubtitle As Label
	Friend WithEvents lblTitle As Label
	Friend WithEvents pnlSummary As TableLayoutPanel
	Friend WithEvents pnlCardTotal As Panel
	Friend WithEvents lblTotalCaption As Label
	Friend WithEvents lblTotalValue As Label
	Friend WithEvents pnlCardNew As Panel
	Friend WithEvents lblNewCaption As Label
	Friend WithEvents lblNewValue As Label
	Friend WithEvents pnlCardPreparing As Panel
	Friend WithEvents lblPreparingCaption As Label
	Friend WithEvents lblPreparingValue As Label
	Friend WithEvents pnlCardOut As Panel
	Friend WithEvents lblOutCaption As Label
	Friend WithEvents lblOutValue As Label
	Friend WithEvents pnlCardClosed As Panel
	Friend WithEvents lblClosedCaption As Label
	Friend WithEvents lblClosedValue As Label
	Friend WithEvents pnlFilters As Panel
	Friend WithEvents btnFinalizeDirect As Button
	Friend WithEvents btnOpenInvoice As Button
	Friend WithEvents btnRefresh As Button
	Friend WithEvents cmbDeliveryEmployee As ComboBox
	Friend WithEvents lblDeliveryEmployee As Label
	Friend WithEvents cmbStatus As ComboBox
	Friend WithEvents lblStatus As Label
	Friend WithEvents dtpDateTo As DateTimePicker
	Friend WithEvents lblDateTo As Label
	Friend WithEvents dtpDateFrom As DateTimePicker
	Friend WithEvents lblDateFrom As Label
	Friend WithEvents splitMain As SplitContainer
	Friend WithEvents dgwOrders As DataGridView
	Friend WithEvents splitDetails As SplitContainer
	Friend WithEvents grpDetails As GroupBox
	Friend WithEvents btnMarkFailed As Button
	Friend WithEvents btnMarkDelivered As Button
	Friend WithEvents btnMarkOut As Button
	Friend WithEvents btnMarkPreparing As Button
	Friend WithEvents txtTrackingNote As TextBox
	Friend WithEvents lblTrackingNote As Label
	Friend WithEvents txtRemarks As TextBox
	Friend WithEvents lblRemarks As Label
	Friend WithEvents txtAddress As TextBox
	Friend WithEvents lblAddress As Label
	Friend WithEvents txtPhone As TextBox
	Friend WithEvents lblPhone As Label
	Friend WithEvents txtCustomer As TextBox
	Friend WithEvents lblCustomer As Label
	Friend WithEvents grpHistory As GroupBox
	Friend WithEvents dgwHistory As DataGridView
	Friend WithEvents colInvoiceId As DataGridViewTextBoxColumn
	Friend WithEvents colInvoiceNo As DataGridViewTextBoxColumn
	Friend WithEvents colInvoiceDate As DataGridViewTextBoxColumn
	Friend WithEvents colCustomerName As DataGridViewTextBoxColumn
	Friend WithEvents colContactNo As DataGridViewTextBoxColumn
	Friend WithEvents colDeliveryEmployee As DataGridViewTextBoxColumn
	Friend WithEvents colGrandTotal As DataGridViewTextBoxColumn
	Friend WithEvents colBalance As DataGridViewTextBoxColumn
	Friend WithEvents colStatus As DataGridViewTextBoxColumn
	Friend WithEvents colLastNote As DataGridViewTextBoxColumn
	Friend WithEvents colUpdatedAt As DataGridViewTextBoxColumn
	Friend WithEvents colHistoryDate As DataGridViewTextBoxColumn
	Friend WithEvents colHistoryStatus As DataGridViewTextBoxColumn
	Friend WithEvents colHistoryActor As DataGridViewTextBoxColumn
	Friend WithEvents colHistoryNote As DataGridViewTextBoxColumn
End Class

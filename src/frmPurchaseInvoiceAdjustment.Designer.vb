Partial Class frmPurchaseInvoiceAdjustment
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle22 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblHeaderNote = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.grpFilters = New System.Windows.Forms.GroupBox()
        Me.chkEligibleOnly = New System.Windows.Forms.CheckBox()
        Me.btnResetFilters = New System.Windows.Forms.Button()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.dtpDateTo = New System.Windows.Forms.DateTimePicker()
        Me.lblDateTo = New System.Windows.Forms.Label()
        Me.dtpDateFrom = New System.Windows.Forms.DateTimePicker()
        Me.lblDateFrom = New System.Windows.Forms.Label()
        Me.txtSupplierFilter = New System.Windows.Forms.TextBox()
        Me.lblSupplierFilter = New System.Windows.Forms.Label()
        Me.txtInvoiceNoFilter = New System.Windows.Forms.TextBox()
        Me.lblInvoiceNoFilter = New System.Windows.Forms.Label()
        Me.grpInvoiceInfo = New System.Windows.Forms.GroupBox()
        Me.lblLastModifiedAtValue = New System.Windows.Forms.Label()
        Me.lblLastModifiedAt = New System.Windows.Forms.Label()
        Me.lblLastModifiedByValue = New System.Windows.Forms.Label()
        Me.lblLastModifiedBy = New System.Windows.Forms.Label()
        Me.lblCurrentUserValue = New System.Windows.Forms.Label()
        Me.lblCurrentUser = New System.Windows.Forms.Label()
        Me.lblInvoiceStatusValue = New System.Windows.Forms.Label()
        Me.lblInvoiceStatus = New System.Windows.Forms.Label()
        Me.lblSupplierValue = New System.Windows.Forms.Label()
        Me.lblSupplier = New System.Windows.Forms.Label()
        Me.lblInvoiceDateValue = New System.Windows.Forms.Label()
        Me.lblInvoiceDate = New System.Windows.Forms.Label()
        Me.lblInvoiceNoValue = New System.Windows.Forms.Label()
        Me.lblInvoiceNo = New System.Windows.Forms.Label()
        Me.grpInvoices = New System.Windows.Forms.GroupBox()
        Me.dgvInvoices = New System.Windows.Forms.DataGridView()
        Me.colInvoiceId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInvoiceNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInvoiceDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInvoiceSupplier = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInvoiceGrandTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInvoicePaymentDue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInvoiceReturnStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInvoiceEligibility = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.grpItems = New System.Windows.Forms.GroupBox()
        Me.dgvItems = New System.Windows.Forms.DataGridView()
        Me.colSPID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemProductId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemBarcode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemExpiry = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemUnit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemPrice = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemBaseAmount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemDiscountPer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemDiscountAmount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemVATPer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemVATAmount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemLineTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.lblFooterHint = New System.Windows.Forms.Label()
        Me.txtAdjustmentNotes = New System.Windows.Forms.TextBox()
        Me.lblAdjustmentNotes = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnSaveAdjustments = New System.Windows.Forms.Button()
        Me.lblDifferenceValue = New System.Windows.Forms.Label()
        Me.lblDifference = New System.Windows.Forms.Label()
        Me.lblNewPaymentDueValue = New System.Windows.Forms.Label()
        Me.lblNewPaymentDue = New System.Windows.Forms.Label()
        Me.lblOldPaymentDueValue = New System.Windows.Forms.Label()
        Me.lblOldPaymentDue = New System.Windows.Forms.Label()
        Me.lblNewGrandTotalValue = New System.Windows.Forms.Label()
        Me.lblNewGrandTotal = New System.Windows.Forms.Label()
        Me.lblOldGrandTotalValue = New System.Windows.Forms.Label()
        Me.lblOldGrandTotal = New System.Windows.Forms.Label()
        Me.lblNewVATValue = New System.Windows.Forms.Label()
        Me.lblNewVAT = New System.Windows.Forms.Label()
        Me.lblOldVATValue = New System.Windows.Forms.Label()
        Me.lblOldVAT = New System.Windows.Forms.Label()
        Me.lblNewDiscountValue = New System.Windows.Forms.Label()
        Me.lblNewDiscount = New System.Windows.Forms.Label()
        Me.lblOldDiscountValue = New System.Windows.Forms.Label()
        Me.lblOldDiscount = New System.Windows.Forms.Label()
        Me.pnlHeader.SuspendLayout()
        Me.grpFilters.SuspendLayout()
        Me.grpInvoiceInfo.SuspendLayout()
        Me.grpInvoices.SuspendLayout()
        CType(Me.dgvInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpItems.SuspendLayout()
        CType(Me.dgvItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.DarkSlateGray
        Me.pnlHeader.Controls.Add(Me.lblHeaderNote)
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(1564, 82)
        Me.pnlHeader.TabIndex = 0
        '
        'lblHeaderNote
        '
        Me.lblHeaderNote.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblHeaderNote.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblHeaderNote.Location = New System.Drawing.Point(22, 47)
        Me.lblHeaderNote.Name = "lblHeaderNote"
        Me.lblHeaderNote.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblHeaderNote.Size = New System.Drawing.Size(1520, 24)
        Me.lblHeaderNote.TabIndex = 1
        Me.lblHeaderNote.Text = "التعديل متاح فقط لفواتير الشراء الآجلة غير المدفوعة والتي لا يوجد عليها مرتجع."
        Me.lblHeaderNote.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(22, 8)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblTitle.Size = New System.Drawing.Size(1520, 37)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "تعديل خصومات وضرائب فواتير الشراء"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grpFilters
        '
        Me.grpFilters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpFilters.Controls.Add(Me.chkEligibleOnly)
        Me.grpFilters.Controls.Add(Me.btnResetFilters)
        Me.grpFilters.Controls.Add(Me.btnSearch)
        Me.grpFilters.Controls.Add(Me.dtpDateTo)
        Me.grpFilters.Controls.Add(Me.lblDateTo)
        Me.grpFilters.Controls.Add(Me.dtpDateFrom)
        Me.grpFilters.Controls.Add(Me.lblDateFrom)
        Me.grpFilters.Controls.Add(Me.txtSupplierFilter)
        Me.grpFilters.Controls.Add(Me.lblSupplierFilter)
        Me.grpFilters.Controls.Add(Me.txtInvoiceNoFilter)
        Me.grpFilters.Controls.Add(Me.lblInvoiceNoFilter)
        Me.grpFilters.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpFilters.Location = New System.Drawing.Point(12, 88)
        Me.grpFilters.Name = "grpFilters"
        Me.grpFilters.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.grpFilters.Size = New System.Drawing.Size(1540, 88)
        Me.grpFilters.TabIndex = 1
        Me.grpFilters.TabStop = False
        Me.grpFilters.Text = "بحث عن فواتير الشراء"
        '
        'chkEligibleOnly
        '
        Me.chkEligibleOnly.Checked = True
        Me.chkEligibleOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEligibleOnly.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.chkEligibleOnly.Location = New System.Drawing.Point(15, 33)
        Me.chkEligibleOnly.Name = "chkEligibleOnly"
        Me.chkEligibleOnly.Size = New System.Drawing.Size(196, 24)
        Me.chkEligibleOnly.TabIndex = 10
        Me.chkEligibleOnly.Text = "فقط الفواتير القابلة للتعديل"
        Me.chkEligibleOnly.UseVisualStyleBackColor = True
        '
        'btnResetFilters
        '
        Me.btnResetFilters.BackColor = System.Drawing.Color.Gainsboro
        Me.btnResetFilters.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnResetFilters.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnResetFilters.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnResetFilters.Location = New System.Drawing.Point(217, 28)
        Me.btnResetFilters.Name = "btnResetFilters"
        Me.btnResetFilters.Size = New System.Drawing.Size(96, 36)
        Me.btnResetFilters.TabIndex = 9
        Me.btnResetFilters.Text = "إعادة ضبط"
        Me.btnResetFilters.UseVisualStyleBackColor = False
        '
        'btnSearch
        '
        Me.btnSearch.BackColor = System.Drawing.Color.Goldenrod
        Me.btnSearch.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSearch.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnSearch.Location = New System.Drawing.Point(319, 28)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(111, 36)
        Me.btnSearch.TabIndex = 8
        Me.btnSearch.Text = "بحث"
        Me.btnSearch.UseVisualStyleBackColor = False
        '
        'dtpDateTo
        '
        Me.dtpDateTo.CustomFormat = "yyyy/MM/dd"
        Me.dtpDateTo.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.dtpDateTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateTo.Location = New System.Drawing.Point(441, 34)
        Me.dtpDateTo.Name = "dtpDateTo"
        Me.dtpDateTo.Size = New System.Drawing.Size(135, 28)
        Me.dtpDateTo.TabIndex = 7
        '
        'lblDateTo
        '
        Me.lblDateTo.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblDateTo.ForeColor = System.Drawing.Color.White
        Me.lblDateTo.Location = New System.Drawing.Point(582, 33)
        Me.lblDateTo.Name = "lblDateTo"
        Me.lblDateTo.Size = New System.Drawing.Size(71, 30)
        Me.lblDateTo.TabIndex = 6
        Me.lblDateTo.Text = "إلى :"
        Me.lblDateTo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateFrom
        '
        Me.dtpDateFrom.CustomFormat = "yyyy/MM/dd"
        Me.dtpDateFrom.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.dtpDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateFrom.Location = New System.Drawing.Point(659, 34)
        Me.dtpDateFrom.Name = "dtpDateFrom"
        Me.dtpDateFrom.Size = New System.Drawing.Size(135, 28)
        Me.dtpDateFrom.TabIndex = 5
        '
        'lblDateFrom
        '
        Me.lblDateFrom.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblDateFrom.ForeColor = System.Drawing.Color.White
        Me.lblDateFrom.Location = New System.Drawing.Point(800, 33)
        Me.lblDateFrom.Name = "lblDateFrom"
        Me.lblDateFrom.Size = New System.Drawing.Size(74, 30)
        Me.lblDateFrom.TabIndex = 4
        Me.lblDateFrom.Text = "من :"
        Me.lblDateFrom.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtSupplierFilter
        '
        Me.txtSupplierFilter.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.txtSupplierFilter.Location = New System.Drawing.Point(880, 34)
        Me.txtSupplierFilter.Name = "txtSupplierFilter"
        Me.txtSupplierFilter.Size = New System.Drawing.Size(290, 28)
        Me.txtSupplierFilter.TabIndex = 3
        Me.txtSupplierFilter.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblSupplierFilter
        '
        Me.lblSupplierFilter.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblSupplierFilter.ForeColor = System.Drawing.Color.White
        Me.lblSupplierFilter.Location = New System.Drawing.Point(1176, 33)
        Me.lblSupplierFilter.Name = "lblSupplierFilter"
        Me.lblSupplierFilter.Size = New System.Drawing.Size(132, 30)
        Me.lblSupplierFilter.TabIndex = 2
        Me.lblSupplierFilter.Text = "اسم المورد :"
        Me.lblSupplierFilter.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtInvoiceNoFilter
        '
        Me.txtInvoiceNoFilter.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.txtInvoiceNoFilter.Location = New System.Drawing.Point(1314, 34)
        Me.txtInvoiceNoFilter.Name = "txtInvoiceNoFilter"
        Me.txtInvoiceNoFilter.Size = New System.Drawing.Size(114, 28)
        Me.txtInvoiceNoFilter.TabIndex = 1
        Me.txtInvoiceNoFilter.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblInvoiceNoFilter
        '
        Me.lblInvoiceNoFilter.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblInvoiceNoFilter.ForeColor = System.Drawing.Color.White
        Me.lblInvoiceNoFilter.Location = New System.Drawing.Point(1434, 33)
        Me.lblInvoiceNoFilter.Name = "lblInvoiceNoFilter"
        Me.lblInvoiceNoFilter.Size = New System.Drawing.Size(91, 30)
        Me.lblInvoiceNoFilter.TabIndex = 0
        Me.lblInvoiceNoFilter.Text = "الفاتورة :"
        Me.lblInvoiceNoFilter.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grpInvoiceInfo
        '
        Me.grpInvoiceInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpInvoiceInfo.Controls.Add(Me.lblLastModifiedAtValue)
        Me.grpInvoiceInfo.Controls.Add(Me.lblLastModifiedAt)
        Me.grpInvoiceInfo.Controls.Add(Me.lblLastModifiedByValue)
        Me.grpInvoiceInfo.Controls.Add(Me.lblLastModifiedBy)
        Me.grpInvoiceInfo.Controls.Add(Me.lblCurrentUserValue)
        Me.grpInvoiceInfo.Controls.Add(Me.lblCurrentUser)
        Me.grpInvoiceInfo.Controls.Add(Me.lblInvoiceStatusValue)
        Me.grpInvoiceInfo.Controls.Add(Me.lblInvoiceStatus)
        Me.grpInvoiceInfo.Controls.Add(Me.lblSupplierValue)
        Me.grpInvoiceInfo.Controls.Add(Me.lblSupplier)
        Me.grpInvoiceInfo.Controls.Add(Me.lblInvoiceDateValue)
        Me.grpInvoiceInfo.Controls.Add(Me.lblInvoiceDate)
        Me.grpInvoiceInfo.Controls.Add(Me.lblInvoiceNoValue)
        Me.grpInvoiceInfo.Controls.Add(Me.lblInvoiceNo)
        Me.grpInvoiceInfo.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpInvoiceInfo.Location = New System.Drawing.Point(12, 182)
        Me.grpInvoiceInfo.Name = "grpInvoiceInfo"
        Me.grpInvoiceInfo.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.grpInvoiceInfo.Size = New System.Drawing.Size(1540, 82)
        Me.grpInvoiceInfo.TabIndex = 2
        Me.grpInvoiceInfo.TabStop = False
        Me.grpInvoiceInfo.Text = "بيانات الفاتورة المحددة"
        '
        'lblLastModifiedAtValue
        '
        Me.lblLastModifiedAtValue.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblLastModifiedAtValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblLastModifiedAtValue.Location = New System.Drawing.Point(22, 33)
        Me.lblLastModifiedAtValue.Name = "lblLastModifiedAtValue"
        Me.lblLastModifiedAtValue.Size = New System.Drawing.Size(150, 30)
        Me.lblLastModifiedAtValue.TabIndex = 13
        Me.lblLastModifiedAtValue.Text = "-"
        Me.lblLastModifiedAtValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLastModifiedAt
        '
        Me.lblLastModifiedAt.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblLastModifiedAt.ForeColor = System.Drawing.Color.White
        Me.lblLastModifiedAt.Location = New System.Drawing.Point(178, 33)
        Me.lblLastModifiedAt.Name = "lblLastModifiedAt"
        Me.lblLastModifiedAt.Size = New System.Drawing.Size(95, 30)
        Me.lblLastModifiedAt.TabIndex = 12
        Me.lblLastModifiedAt.Text = "آخر تعديل في :"
        Me.lblLastModifiedAt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLastModifiedByValue
        '
        Me.lblLastModifiedByValue.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblLastModifiedByValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblLastModifiedByValue.Location = New System.Drawing.Point(279, 33)
        Me.lblLastModifiedByValue.Name = "lblLastModifiedByValue"
        Me.lblLastModifiedByValue.Size = New System.Drawing.Size(120, 30)
        Me.lblLastModifiedByValue.TabIndex = 11
        Me.lblLastModifiedByValue.Text = "-"
        Me.lblLastModifiedByValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLastModifiedBy
        '
        Me.lblLastModifiedBy.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblLastModifiedBy.ForeColor = System.Drawing.Color.White
        Me.lblLastModifiedBy.Location = New System.Drawing.Point(405, 33)
        Me.lblLastModifiedBy.Name = "lblLastModifiedBy"
        Me.lblLastModifiedBy.Size = New System.Drawing.Size(102, 30)
        Me.lblLastModifiedBy.TabIndex = 10
        Me.lblLastModifiedBy.Text = "آخر معدل :"
        Me.lblLastModifiedBy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCurrentUserValue
        '
        Me.lblCurrentUserValue.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblCurrentUserValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCurrentUserValue.Location = New System.Drawing.Point(513, 33)
        Me.lblCurrentUserValue.Name = "lblCurrentUserValue"
        Me.lblCurrentUserValue.Size = New System.Drawing.Size(120, 30)
        Me.lblCurrentUserValue.TabIndex = 9
        Me.lblCurrentUserValue.Text = "-"
        Me.lblCurrentUserValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCurrentUser
        '
        Me.lblCurrentUser.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblCurrentUser.ForeColor = System.Drawing.Color.White
        Me.lblCurrentUser.Location = New System.Drawing.Point(639, 33)
        Me.lblCurrentUser.Name = "lblCurrentUser"
        Me.lblCurrentUser.Size = New System.Drawing.Size(95, 30)
        Me.lblCurrentUser.TabIndex = 8
        Me.lblCurrentUser.Text = "المستخدم :"
        Me.lblCurrentUser.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblInvoiceStatusValue
        '
        Me.lblInvoiceStatusValue.BackColor = System.Drawing.Color.Moccasin
        Me.lblInvoiceStatusValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblInvoiceStatusValue.Location = New System.Drawing.Point(740, 33)
        Me.lblInvoiceStatusValue.Name = "lblInvoiceStatusValue"
        Me.lblInvoiceStatusValue.Size = New System.Drawing.Size(165, 30)
        Me.lblInvoiceStatusValue.TabIndex = 7
        Me.lblInvoiceStatusValue.Text = "-"
        Me.lblInvoiceStatusValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblInvoiceStatus
        '
        Me.lblInvoiceStatus.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblInvoiceStatus.ForeColor = System.Drawing.Color.White
        Me.lblInvoiceStatus.Location = New System.Drawing.Point(911, 33)
        Me.lblInvoiceStatus.Name = "lblInvoiceStatus"
        Me.lblInvoiceStatus.Size = New System.Drawing.Size(83, 30)
        Me.lblInvoiceStatus.TabIndex = 6
        Me.lblInvoiceStatus.Text = "الحالة :"
        Me.lblInvoiceStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSupplierValue
        '
        Me.lblSupplierValue.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblSupplierValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSupplierValue.Location = New System.Drawing.Point(1000, 33)
        Me.lblSupplierValue.Name = "lblSupplierValue"
        Me.lblSupplierValue.Size = New System.Drawing.Size(125, 30)
        Me.lblSupplierValue.TabIndex = 5
        Me.lblSupplierValue.Text = "-"
        Me.lblSupplierValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSupplier
        '
        Me.lblSupplier.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblSupplier.ForeColor = System.Drawing.Color.White
        Me.lblSupplier.Location = New System.Drawing.Point(1131, 33)
        Me.lblSupplier.Name = "lblSupplier"
        Me.lblSupplier.Size = New System.Drawing.Size(82, 30)
        Me.lblSupplier.TabIndex = 4
        Me.lblSupplier.Text = "المورد :"
        Me.lblSupplier.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblInvoiceDateValue
        '
        Me.lblInvoiceDateValue.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblInvoiceDateValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblInvoiceDateValue.Location = New System.Drawing.Point(1384, 33)
        Me.lblInvoiceDateValue.Name = "lblInvoiceDateValue"
        Me.lblInvoiceDateValue.Size = New System.Drawing.Size(78, 30)
        Me.lblInvoiceDateValue.TabIndex = 3
        Me.lblInvoiceDateValue.Text = "-"
        Me.lblInvoiceDateValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblInvoiceDate
        '
        Me.lblInvoiceDate.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblInvoiceDate.ForeColor = System.Drawing.Color.White
        Me.lblInvoiceDate.Location = New System.Drawing.Point(1468, 33)
        Me.lblInvoiceDate.Name = "lblInvoiceDate"
        Me.lblInvoiceDate.Size = New System.Drawing.Size(57, 30)
        Me.lblInvoiceDate.TabIndex = 2
        Me.lblInvoiceDate.Text = "التاريخ"
        Me.lblInvoiceDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblInvoiceNoValue
        '
        Me.lblInvoiceNoValue.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblInvoiceNoValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblInvoiceNoValue.Location = New System.Drawing.Point(1218, 33)
        Me.lblInvoiceNoValue.Name = "lblInvoiceNoValue"
        Me.lblInvoiceNoValue.Size = New System.Drawing.Size(90, 30)
        Me.lblInvoiceNoValue.TabIndex = 1
        Me.lblInvoiceNoValue.Text = "-"
        Me.lblInvoiceNoValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblInvoiceNo
        '
        Me.lblInvoiceNo.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblInvoiceNo.ForeColor = System.Drawing.Color.White
        Me.lblInvoiceNo.Location = New System.Drawing.Point(1314, 33)
        Me.lblInvoiceNo.Name = "lblInvoiceNo"
        Me.lblInvoiceNo.Size = New System.Drawing.Size(64, 30)
        Me.lblInvoiceNo.TabIndex = 0
        Me.lblInvoiceNo.Text = "الفاتورة"
        Me.lblInvoiceNo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grpInvoices
        '
        Me.grpInvoices.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpInvoices.Controls.Add(Me.dgvInvoices)
        Me.grpInvoices.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpInvoices.Location = New System.Drawing.Point(12, 270)
        Me.grpInvoices.Name = "grpInvoices"
        Me.grpInvoices.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.grpInvoices.Size = New System.Drawing.Size(1540, 241)
        Me.grpInvoices.TabIndex = 3
        Me.grpInvoices.TabStop = False
        Me.grpInvoices.Text = "الفواتير"
        '
        'dgvInvoices
        '
        Me.dgvInvoices.AllowUserToAddRows = False
        Me.dgvInvoices.AllowUserToDeleteRows = False
        Me.dgvInvoices.AllowUserToResizeRows = False
        DataGridViewCellStyle14.BackColor = System.Drawing.Color.FloralWhite
        Me.dgvInvoices.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle14
        Me.dgvInvoices.BackgroundColor = System.Drawing.Color.White
        Me.dgvInvoices.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvInvoices.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle15.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle15.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.Color.LightSteelBlue
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvInvoices.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle15
        Me.dgvInvoices.ColumnHeadersHeight = 36
        Me.dgvInvoices.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colInvoiceId, Me.colInvoiceNo, Me.colInvoiceDate, Me.colInvoiceSupplier, Me.colInvoiceGrandTotal, Me.colInvoicePaymentDue, Me.colInvoiceReturnStatus, Me.colInvoiceEligibility})
        Me.dgvInvoices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvInvoices.EnableHeadersVisualStyles = False
        Me.dgvInvoices.GridColor = System.Drawing.Color.Gray
        Me.dgvInvoices.Location = New System.Drawing.Point(3, 24)
        Me.dgvInvoices.MultiSelect = False
        Me.dgvInvoices.Name = "dgvInvoices"
        Me.dgvInvoices.ReadOnly = True
        Me.dgvInvoices.RowHeadersWidth = 25
        Me.dgvInvoices.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle16.SelectionBackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle16.SelectionForeColor = System.Drawing.Color.White
        Me.dgvInvoices.RowsDefaultCellStyle = DataGridViewCellStyle16
        Me.dgvInvoices.RowTemplate.Height = 28
        Me.dgvInvoices.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvInvoices.Size = New System.Drawing.Size(1534, 214)
        Me.dgvInvoices.TabIndex = 0
        '
        'colInvoiceId
        '
        Me.colInvoiceId.HeaderText = "ID"
        Me.colInvoiceId.Name = "colInvoiceId"
        Me.colInvoiceId.ReadOnly = True
        Me.colInvoiceId.Visible = False
        '
        'colInvoiceNo
        '
        Me.colInvoiceNo.HeaderText = "رقم الفاتورة"
        Me.colInvoiceNo.Name = "colInvoiceNo"
        Me.colInvoiceNo.ReadOnly = True
        Me.colInvoiceNo.Width = 110
        '
        'colInvoiceDate
        '
        DataGridViewCellStyle17.Format = "yyyy/MM/dd"
        Me.colInvoiceDate.DefaultCellStyle = DataGridViewCellStyle17
        Me.colInvoiceDate.HeaderText = "التاريخ"
        Me.colInvoiceDate.Name = "colInvoiceDate"
        Me.colInvoiceDate.ReadOnly = True
        Me.colInvoiceDate.Width = 120
        '
        'colInvoiceSupplier
        '
        Me.colInvoiceSupplier.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colInvoiceSupplier.HeaderText = "المورد"
        Me.colInvoiceSupplier.Name = "colInvoiceSupplier"
        Me.colInvoiceSupplier.ReadOnly = True
        '
        'colInvoiceGrandTotal
        '
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle18.Format = "N2"
        Me.colInvoiceGrandTotal.DefaultCellStyle = DataGridViewCellStyle18
        Me.colInvoiceGrandTotal.HeaderText = "الإجمالي"
        Me.colInvoiceGrandTotal.Name = "colInvoiceGrandTotal"
        Me.colInvoiceGrandTotal.ReadOnly = True
        Me.colInvoiceGrandTotal.Width = 120
        '
        'colInvoicePaymentDue
        '
        DataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle19.Format = "N2"
        Me.colInvoicePaymentDue.DefaultCellStyle = DataGridViewCellStyle19
        Me.colInvoicePaymentDue.HeaderText = "المتبقي"
        Me.colInvoicePaymentDue.Name = "colInvoicePaymentDue"
        Me.colInvoicePaymentDue.ReadOnly = True
        Me.colInvoicePaymentDue.Width = 120
        '
        'colInvoiceReturnStatus
        '
        Me.colInvoiceReturnStatus.HeaderText = "حالة المرتجع"
        Me.colInvoiceReturnStatus.Name = "colInvoiceReturnStatus"
        Me.colInvoiceReturnStatus.ReadOnly = True
        Me.colInvoiceReturnStatus.Width = 120
        '
        'colInvoiceEligibility
        '
        Me.colInvoiceEligibility.HeaderText = "موقف التعديل"
        Me.colInvoiceEligibility.Name = "colInvoiceEligibility"
        Me.colInvoiceEligibility.ReadOnly = True
        Me.colInvoiceEligibility.Width = 220
        '
        'grpItems
        '
        Me.grpItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpItems.Controls.Add(Me.dgvItems)
        Me.grpItems.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpItems.Location = New System.Drawing.Point(12, 517)
        Me.grpItems.Name = "grpItems"
        Me.grpItems.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.grpItems.Size = New System.Drawing.Size(1540, 304)
        Me.grpItems.TabIndex = 4
        Me.grpItems.TabStop = False
        Me.grpItems.Text = "أصناف الفاتورة"
        '
        'dgvItems
        '
        Me.dgvItems.AllowUserToAddRows = False
        Me.dgvItems.AllowUserToDeleteRows = False
        Me.dgvItems.AllowUserToResizeRows = False
        DataGridViewCellStyle20.BackColor = System.Drawing.Color.WhiteSmoke
        Me.dgvItems.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle20
        Me.dgvItems.BackgroundColor = System.Drawing.Color.White
        Me.dgvItems.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvItems.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle21.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle21.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle21.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle21.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle21.SelectionBackColor = System.Drawing.Color.LightSteelBlue
        DataGridViewCellStyle21.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle21.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvItems.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle21
        Me.dgvItems.ColumnHeadersHeight = 38
        Me.dgvItems.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSPID, Me.colItemProductId, Me.colItemCode, Me.colItemName, Me.colItemBarcode, Me.colItemExpiry, Me.colItemQty, Me.colItemUnit, Me.colItemPrice, Me.colItemBaseAmount, Me.colItemDiscountPer, Me.colItemDiscountAmount, Me.colItemVATPer, Me.colItemVATAmount, Me.colItemLineTotal})
        Me.dgvItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvItems.EnableHeadersVisualStyles = False
        Me.dgvItems.GridColor = System.Drawing.Color.Gray
        Me.dgvItems.Location = New System.Drawing.Point(3, 24)
        Me.dgvItems.MultiSelect = False
        Me.dgvItems.Name = "dgvItems"
        Me.dgvItems.RowHeadersWidth = 25
        Me.dgvItems.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle22.SelectionBackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle22.SelectionForeColor = System.Drawing.Color.White
        Me.dgvItems.RowsDefaultCellStyle = DataGridViewCellStyle22
        Me.dgvItems.RowTemplate.Height = 28
        Me.dgvItems.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvItems.Size = New System.Drawing.Size(1534, 277)
        Me.dgvItems.TabIndex = 0
        '
        'colSPID
        '
        Me.colSPID.HeaderText = "SP_ID"
        Me.colSPID.Name = "colSPID"
        Me.colSPID.Visible = False
        '
        'colItemProductId
        '
        Me.colItemProductId.HeaderText = "PID"
        Me.colItemProductId.Name = "colItemProductId"
        Me.colItemProductId.Visible = False
        '
        'colItemCode
        '
        Me.colItemCode.HeaderText = "كود الصنف"
        Me.colItemCode.Name = "colItemCode"
        Me.colItemCode.ReadOnly = True
        Me.colItemCode.Width = 90
        '
        'colItemName
        '
        Me.colItemName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colItemName.HeaderText = "اسم الصنف"
        Me.colItemName.Name = "colItemName"
        Me.colItemName.ReadOnly = True
        '
        'colItemBarcode
        '
        Me.colItemBarcode.HeaderText = "الباركود"
        Me.colItemBarcode.Name = "colItemBarcode"
        Me.colItemBarcode.ReadOnly = True
        Me.colItemBarcode.Width = 110
        '
        'colItemExpiry
        '
        Me.colItemExpiry.HeaderText = "الصلاحية"
        Me.colItemExpiry.Name = "colItemExpiry"
        Me.colItemExpiry.ReadOnly = True
        Me.colItemExpiry.Width = 80
        '
        'colItemQty
        '
        Me.colItemQty.HeaderText = "الكمية"
        Me.colItemQty.Name = "colItemQty"
        Me.colItemQty.ReadOnly = True
        Me.colItemQty.Width = 70
        '
        'colItemUnit
        '
        Me.colItemUnit.HeaderText = "الوحدة"
        Me.colItemUnit.Name = "colItemUnit"
        Me.colItemUnit.ReadOnly = True
        Me.colItemUnit.Width = 80
        '
        'colItemPrice
        '
        Me.colItemPrice.HeaderText = "سعر الشراء"
        Me.colItemPrice.Name = "colItemPrice"
        Me.colItemPrice.ReadOnly = True
        Me.colItemPrice.Width = 90
        '
        'colItemBaseAmount
        '
        Me.colItemBaseAmount.HeaderText = "القيمة قبل الخصم"
        Me.colItemBaseAmount.Name = "colItemBaseAmount"
        Me.colItemBaseAmount.ReadOnly = True
        Me.colItemBaseAmount.Width = 110
        '
        'colItemDiscountPer
        '
        Me.colItemDiscountPer.HeaderText = "خصم %"
        Me.colItemDiscountPer.Name = "colItemDiscountPer"
        Me.colItemDiscountPer.Width = 80
        '
        'colItemDiscountAmount
        '
        Me.colItemDiscountAmount.HeaderText = "قيمة الخصم"
        Me.colItemDiscountAmount.Name = "colItemDiscountAmount"
        Me.colItemDiscountAmount.Width = 95
        '
        'colItemVATPer
        '
        Me.colItemVATPer.HeaderText = "ضريبة %"
        Me.colItemVATPer.Name = "colItemVATPer"
        Me.colItemVATPer.Width = 80
        '
        'colItemVATAmount
        '
        Me.colItemVATAmount.HeaderText = "قيمة الضريبة"
        Me.colItemVATAmount.Name = "colItemVATAmount"
        Me.colItemVATAmount.Width = 95
        '
        'colItemLineTotal
        '
        Me.colItemLineTotal.HeaderText = "إجمالي السطر"
        Me.colItemLineTotal.Name = "colItemLineTotal"
        Me.colItemLineTotal.ReadOnly = True
        Me.colItemLineTotal.Width = 110
        '
        'pnlFooter
        '
        Me.pnlFooter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFooter.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlFooter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFooter.Controls.Add(Me.lblFooterHint)
        Me.pnlFooter.Controls.Add(Me.txtAdjustmentNotes)
        Me.pnlFooter.Controls.Add(Me.lblAdjustmentNotes)
        Me.pnlFooter.Controls.Add(Me.btnClose)
        Me.pnlFooter.Controls.Add(Me.btnSaveAdjustments)
        Me.pnlFooter.Controls.Add(Me.lblDifferenceValue)
        Me.pnlFooter.Controls.Add(Me.lblDifference)
        Me.pnlFooter.Controls.Add(Me.lblNewPaymentDueValue)
        Me.pnlFooter.Controls.Add(Me.lblNewPaymentDue)
        Me.pnlFooter.Controls.Add(Me.lblOldPaymentDueValue)
        Me.pnlFooter.Controls.Add(Me.lblOldPaymentDue)
        Me.pnlFooter.Controls.Add(Me.lblNewGrandTotalValue)
        Me.pnlFooter.Controls.Add(Me.lblNewGrandTotal)
        Me.pnlFooter.Controls.Add(Me.lblOldGrandTotalValue)
        Me.pnlFooter.Controls.Add(Me.lblOldGrandTotal)
        Me.pnlFooter.Controls.Add(Me.lblNewVATValue)
        Me.pnlFooter.Controls.Add(Me.lblNewVAT)
        Me.pnlFooter.Controls.Add(Me.lblOldVATValue)
        Me.pnlFooter.Controls.Add(Me.lblOldVAT)
        Me.pnlFooter.Controls.Add(Me.lblNewDiscountValue)
        Me.pnlFooter.Controls.Add(Me.lblNewDiscount)
        Me.pnlFooter.Controls.Add(Me.lblOldDiscountValue)
        Me.pnlFooter.Controls.Add(Me.lblOldDiscount)
        Me.pnlFooter.Location = New System.Drawing.Point(12, 827)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.pnlFooter.Size = New System.Drawing.Size(1540, 122)
        Me.pnlFooter.TabIndex = 5
        '
        'lblFooterHint
        '
        Me.lblFooterHint.ForeColor = System.Drawing.Color.Firebrick
        Me.lblFooterHint.Location = New System.Drawing.Point(17, 90)
        Me.lblFooterHint.Name = "lblFooterHint"
        Me.lblFooterHint.Size = New System.Drawing.Size(1505, 23)
        Me.lblFooterHint.TabIndex = 22
        Me.lblFooterHint.Text = "أفضل سيناريو للتعديل: فاتورة أجل، بدون مدفوعات، بدون مرتجع. أي تعديل هنا يعيد حسا" &
    "ب مستحق المورد ويسجل اسم المعدل."
        Me.lblFooterHint.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAdjustmentNotes
        '
        Me.txtAdjustmentNotes.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtAdjustmentNotes.Location = New System.Drawing.Point(332, 58)
        Me.txtAdjustmentNotes.Name = "txtAdjustmentNotes"
        Me.txtAdjustmentNotes.Size = New System.Drawing.Size(330, 26)
        Me.txtAdjustmentNotes.TabIndex = 21
        Me.txtAdjustmentNotes.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblAdjustmentNotes
        '
        Me.lblAdjustmentNotes.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblAdjustmentNotes.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblAdjustmentNotes.ForeColor = System.Drawing.Color.White
        Me.lblAdjustmentNotes.Location = New System.Drawing.Point(668, 56)
        Me.lblAdjustmentNotes.Name = "lblAdjustmentNotes"
        Me.lblAdjustmentNotes.Size = New System.Drawing.Size(70, 28)
        Me.lblAdjustmentNotes.TabIndex = 20
        Me.lblAdjustmentNotes.Text = "ملاحظات :"
        Me.lblAdjustmentNotes.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.Gainsboro
        Me.btnClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnClose.Location = New System.Drawing.Point(179, 51)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(147, 34)
        Me.btnClose.TabIndex = 19
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnSaveAdjustments
        '
        Me.btnSaveAdjustments.BackColor = System.Drawing.Color.SeaGreen
        Me.btnSaveAdjustments.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSaveAdjustments.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveAdjustments.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnSaveAdjustments.ForeColor = System.Drawing.Color.White
        Me.btnSaveAdjustments.Location = New System.Drawing.Point(20, 51)
        Me.btnSaveAdjustments.Name = "btnSaveAdjustments"
        Me.btnSaveAdjustments.Size = New System.Drawing.Size(147, 34)
        Me.btnSaveAdjustments.TabIndex = 18
        Me.btnSaveAdjustments.Text = "حفظ التعديلات"
        Me.btnSaveAdjustments.UseVisualStyleBackColor = False
        '
        'lblDifferenceValue
        '
        Me.lblDifferenceValue.BackColor = System.Drawing.Color.Moccasin
        Me.lblDifferenceValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDifferenceValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblDifferenceValue.Location = New System.Drawing.Point(345, 15)
        Me.lblDifferenceValue.Name = "lblDifferenceValue"
        Me.lblDifferenceValue.Size = New System.Drawing.Size(110, 28)
        Me.lblDifferenceValue.TabIndex = 17
        Me.lblDifferenceValue.Text = "0.00"
        Me.lblDifferenceValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDifference
        '
        Me.lblDifference.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblDifference.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblDifference.ForeColor = System.Drawing.Color.White
        Me.lblDifference.Location = New System.Drawing.Point(461, 15)
        Me.lblDifference.Name = "lblDifference"
        Me.lblDifference.Size = New System.Drawing.Size(90, 28)
        Me.lblDifference.TabIndex = 16
        Me.lblDifference.Text = "الفرق :"
        Me.lblDifference.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNewPaymentDueValue
        '
        Me.lblNewPaymentDueValue.BackColor = System.Drawing.Color.White
        Me.lblNewPaymentDueValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNewPaymentDueValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblNewPaymentDueValue.Location = New System.Drawing.Point(557, 15)
        Me.lblNewPaymentDueValue.Name = "lblNewPaymentDueValue"
        Me.lblNewPaymentDueValue.Size = New System.Drawing.Size(110, 28)
        Me.lblNewPaymentDueValue.TabIndex = 15
        Me.lblNewPaymentDueValue.Text = "0.00"
        Me.lblNewPaymentDueValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNewPaymentDue
        '
        Me.lblNewPaymentDue.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblNewPaymentDue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblNewPaymentDue.ForeColor = System.Drawing.Color.White
        Me.lblNewPaymentDue.Location = New System.Drawing.Point(673, 15)
        Me.lblNewPaymentDue.Name = "lblNewPaymentDue"
        Me.lblNewPaymentDue.Size = New System.Drawing.Size(103, 28)
        Me.lblNewPaymentDue.TabIndex = 14
        Me.lblNewPaymentDue.Text = "المتبقي الجديد"
        Me.lblNewPaymentDue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOldPaymentDueValue
        '
        Me.lblOldPaymentDueValue.BackColor = System.Drawing.Color.White
        Me.lblOldPaymentDueValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblOldPaymentDueValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblOldPaymentDueValue.Location = New System.Drawing.Point(782, 15)
        Me.lblOldPaymentDueValue.Name = "lblOldPaymentDueValue"
        Me.lblOldPaymentDueValue.Size = New System.Drawing.Size(110, 28)
        Me.lblOldPaymentDueValue.TabIndex = 13
        Me.lblOldPaymentDueValue.Text = "0.00"
        Me.lblOldPaymentDueValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOldPaymentDue
        '
        Me.lblOldPaymentDue.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblOldPaymentDue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblOldPaymentDue.ForeColor = System.Drawing.Color.White
        Me.lblOldPaymentDue.Location = New System.Drawing.Point(898, 15)
        Me.lblOldPaymentDue.Name = "lblOldPaymentDue"
        Me.lblOldPaymentDue.Size = New System.Drawing.Size(103, 28)
        Me.lblOldPaymentDue.TabIndex = 12
        Me.lblOldPaymentDue.Text = "المتبقي السابق"
        Me.lblOldPaymentDue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNewGrandTotalValue
        '
        Me.lblNewGrandTotalValue.BackColor = System.Drawing.Color.White
        Me.lblNewGrandTotalValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNewGrandTotalValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblNewGrandTotalValue.Location = New System.Drawing.Point(1007, 15)
        Me.lblNewGrandTotalValue.Name = "lblNewGrandTotalValue"
        Me.lblNewGrandTotalValue.Size = New System.Drawing.Size(100, 28)
        Me.lblNewGrandTotalValue.TabIndex = 11
        Me.lblNewGrandTotalValue.Text = "0.00"
        Me.lblNewGrandTotalValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNewGrandTotal
        '
        Me.lblNewGrandTotal.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblNewGrandTotal.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblNewGrandTotal.ForeColor = System.Drawing.Color.White
        Me.lblNewGrandTotal.Location = New System.Drawing.Point(1113, 15)
        Me.lblNewGrandTotal.Name = "lblNewGrandTotal"
        Me.lblNewGrandTotal.Size = New System.Drawing.Size(99, 28)
        Me.lblNewGrandTotal.TabIndex = 10
        Me.lblNewGrandTotal.Text = "الإجمالي الجديد"
        Me.lblNewGrandTotal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOldGrandTotalValue
        '
        Me.lblOldGrandTotalValue.BackColor = System.Drawing.Color.White
        Me.lblOldGrandTotalValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblOldGrandTotalValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblOldGrandTotalValue.Location = New System.Drawing.Point(1218, 15)
        Me.lblOldGrandTotalValue.Name = "lblOldGrandTotalValue"
        Me.lblOldGrandTotalValue.Size = New System.Drawing.Size(100, 28)
        Me.lblOldGrandTotalValue.TabIndex = 9
        Me.lblOldGrandTotalValue.Text = "0.00"
        Me.lblOldGrandTotalValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOldGrandTotal
        '
        Me.lblOldGrandTotal.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblOldGrandTotal.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblOldGrandTotal.ForeColor = System.Drawing.Color.White
        Me.lblOldGrandTotal.Location = New System.Drawing.Point(1324, 15)
        Me.lblOldGrandTotal.Name = "lblOldGrandTotal"
        Me.lblOldGrandTotal.Size = New System.Drawing.Size(97, 28)
        Me.lblOldGrandTotal.TabIndex = 8
        Me.lblOldGrandTotal.Text = "الإجمالي السابق"
        Me.lblOldGrandTotal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNewVATValue
        '
        Me.lblNewVATValue.BackColor = System.Drawing.Color.White
        Me.lblNewVATValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNewVATValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblNewVATValue.Location = New System.Drawing.Point(940, 56)
        Me.lblNewVATValue.Name = "lblNewVATValue"
        Me.lblNewVATValue.Size = New System.Drawing.Size(95, 28)
        Me.lblNewVATValue.TabIndex = 7
        Me.lblNewVATValue.Text = "0.00"
        Me.lblNewVATValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNewVAT
        '
        Me.lblNewVAT.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblNewVAT.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblNewVAT.ForeColor = System.Drawing.Color.White
        Me.lblNewVAT.Location = New System.Drawing.Point(1036, 56)
        Me.lblNewVAT.Name = "lblNewVAT"
        Me.lblNewVAT.Size = New System.Drawing.Size(87, 28)
        Me.lblNewVAT.TabIndex = 6
        Me.lblNewVAT.Text = "الضريبة الجديدة"
        Me.lblNewVAT.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOldVATValue
        '
        Me.lblOldVATValue.BackColor = System.Drawing.Color.White
        Me.lblOldVATValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblOldVATValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblOldVATValue.Location = New System.Drawing.Point(1130, 56)
        Me.lblOldVATValue.Name = "lblOldVATValue"
        Me.lblOldVATValue.Size = New System.Drawing.Size(95, 28)
        Me.lblOldVATValue.TabIndex = 5
        Me.lblOldVATValue.Text = "0.00"
        Me.lblOldVATValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOldVAT
        '
        Me.lblOldVAT.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblOldVAT.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblOldVAT.ForeColor = System.Drawing.Color.White
        Me.lblOldVAT.Location = New System.Drawing.Point(1232, 56)
        Me.lblOldVAT.Name = "lblOldVAT"
        Me.lblOldVAT.Size = New System.Drawing.Size(91, 28)
        Me.lblOldVAT.TabIndex = 4
        Me.lblOldVAT.Text = "الضريبة السابقة"
        Me.lblOldVAT.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNewDiscountValue
        '
        Me.lblNewDiscountValue.BackColor = System.Drawing.Color.White
        Me.lblNewDiscountValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNewDiscountValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblNewDiscountValue.Location = New System.Drawing.Point(1330, 56)
        Me.lblNewDiscountValue.Name = "lblNewDiscountValue"
        Me.lblNewDiscountValue.Size = New System.Drawing.Size(95, 28)
        Me.lblNewDiscountValue.TabIndex = 3
        Me.lblNewDiscountValue.Text = "0.00"
        Me.lblNewDiscountValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNewDiscount
        '
        Me.lblNewDiscount.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblNewDiscount.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblNewDiscount.ForeColor = System.Drawing.Color.White
        Me.lblNewDiscount.Location = New System.Drawing.Point(1431, 56)
        Me.lblNewDiscount.Name = "lblNewDiscount"
        Me.lblNewDiscount.Size = New System.Drawing.Size(91, 28)
        Me.lblNewDiscount.TabIndex = 2
        Me.lblNewDiscount.Text = "الخصم الجديد"
        Me.lblNewDiscount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOldDiscountValue
        '
        Me.lblOldDiscountValue.BackColor = System.Drawing.Color.White
        Me.lblOldDiscountValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblOldDiscountValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblOldDiscountValue.Location = New System.Drawing.Point(744, 56)
        Me.lblOldDiscountValue.Name = "lblOldDiscountValue"
        Me.lblOldDiscountValue.Size = New System.Drawing.Size(90, 28)
        Me.lblOldDiscountValue.TabIndex = 1
        Me.lblOldDiscountValue.Text = "0.00"
        Me.lblOldDiscountValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOldDiscount
        '
        Me.lblOldDiscount.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblOldDiscount.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblOldDiscount.ForeColor = System.Drawing.Color.White
        Me.lblOldDiscount.Location = New System.Drawing.Point(840, 56)
        Me.lblOldDiscount.Name = "lblOldDiscount"
        Me.lblOldDiscount.Size = New System.Drawing.Size(94, 28)
        Me.lblOldDiscount.TabIndex = 0
        Me.lblOldDiscount.Text = "الخصم السابق"
        Me.lblOldDiscount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmPurchaseInvoiceAdjustment
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1564, 961)
        Me.Controls.Add(Me.pnlFooter)
        Me.Controls.Add(Me.grpItems)
        Me.Controls.Add(Me.grpInvoices)
        Me.Controls.Add(Me.grpInvoiceInfo)
        Me.Controls.Add(Me.grpFilters)
        Me.Controls.Add(Me.pnlHeader)
        Me.MinimumSize = New System.Drawing.Size(1400, 900)
        Me.Name = "frmPurchaseInvoiceAdjustment"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "تعديل خصومات وضرائب شراء"
        Me.pnlHeader.ResumeLayout(False)
        Me.grpFilters.ResumeLayout(False)
        Me.grpFilters.PerformLayout()
        Me.grpInvoiceInfo.ResumeLayout(False)
        Me.grpInvoices.ResumeLayout(False)
        CType(Me.dgvInvoices, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpItems.ResumeLayout(False)
        CType(Me.dgvItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlFooter.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class

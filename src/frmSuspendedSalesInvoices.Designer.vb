Partial Class frmSuspendedSalesInvoices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle37 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle38 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle39 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle43 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle40 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle41 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle42 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle44 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlRoot = New System.Windows.Forms.Panel()
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.dgwInvoices = New System.Windows.Forms.DataGridView()
        Me.grpItems = New System.Windows.Forms.GroupBox()
        Me.dgwItems = New System.Windows.Forms.DataGridView()
        Me.colItemCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUnitName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPrice = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDiscount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colExpiry = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.btnPrintRecipt = New System.Windows.Forms.Button()
        Me.lblBalanceTotalCaption = New System.Windows.Forms.Label()
        Me.lblBalanceTotalValue = New System.Windows.Forms.Label()
        Me.lblInvoiceTotalCaption = New System.Windows.Forms.Label()
        Me.lblInvoiceTotalValue = New System.Windows.Forms.Label()
        Me.lblInvoiceCountCaption = New System.Windows.Forms.Label()
        Me.lblInvoiceCountValue = New System.Windows.Forms.Label()
        Me.btnContinue = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.pnlFilters = New System.Windows.Forms.Panel()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.chkAutoSearch = New System.Windows.Forms.CheckBox()
        Me.cmbDeliveryEmployeeFilter = New System.Windows.Forms.ComboBox()
        Me.lblDeliveryEmployeeFilter = New System.Windows.Forms.Label()
        Me.cmbPaymentMethodFilter = New System.Windows.Forms.ComboBox()
        Me.lblPaymentMethodFilter = New System.Windows.Forms.Label()
        Me.cmbWarehouseFilter = New System.Windows.Forms.ComboBox()
        Me.lblWarehouseFilter = New System.Windows.Forms.Label()
        Me.txtCustomerNameFilter = New System.Windows.Forms.TextBox()
        Me.lblCustomerNameFilter = New System.Windows.Forms.Label()
        Me.txtInvoiceNoFilter = New System.Windows.Forms.TextBox()
        Me.lblInvoiceNoFilter = New System.Windows.Forms.Label()
        Me.dtpDateTo = New System.Windows.Forms.DateTimePicker()
        Me.lblDateTo = New System.Windows.Forms.Label()
        Me.dtpDateFrom = New System.Windows.Forms.DateTimePicker()
        Me.lblDateFrom = New System.Windows.Forms.Label()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.colInvID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInvoiceNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInvoiceDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCustomerDbId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCustomerCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCustomerName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCustomerAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSalesmanName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemsCount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPaymentMethod = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colGrandTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTotalPaid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colBalance = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStoreName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRemarks = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlRoot.SuspendLayout()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        CType(Me.dgwInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpItems.SuspendLayout()
        CType(Me.dgwItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        Me.pnlFilters.SuspendLayout()
        Me.pnlHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlRoot
        '
        Me.pnlRoot.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlRoot.Controls.Add(Me.splitMain)
        Me.pnlRoot.Controls.Add(Me.pnlFooter)
        Me.pnlRoot.Controls.Add(Me.pnlFilters)
        Me.pnlRoot.Controls.Add(Me.pnlHeader)
        Me.pnlRoot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRoot.Location = New System.Drawing.Point(0, 0)
        Me.pnlRoot.Name = "pnlRoot"
        Me.pnlRoot.Size = New System.Drawing.Size(1313, 680)
        Me.pnlRoot.TabIndex = 0
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.Location = New System.Drawing.Point(0, 131)
        Me.splitMain.Name = "splitMain"
        Me.splitMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.dgwInvoices)
        Me.splitMain.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.grpItems)
        Me.splitMain.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.splitMain.Size = New System.Drawing.Size(1313, 491)
        Me.splitMain.SplitterDistance = 238
        Me.splitMain.TabIndex = 3
        '
        'dgwInvoices
        '
        Me.dgwInvoices.AllowUserToAddRows = False
        Me.dgwInvoices.AllowUserToDeleteRows = False
        Me.dgwInvoices.AllowUserToResizeRows = False
        DataGridViewCellStyle37.BackColor = System.Drawing.Color.White
        Me.dgwInvoices.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle37
        Me.dgwInvoices.BackgroundColor = System.Drawing.Color.White
        Me.dgwInvoices.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgwInvoices.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle38.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle38.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle38.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle38.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle38.SelectionBackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle38.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle38.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgwInvoices.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle38
        Me.dgwInvoices.ColumnHeadersHeight = 34
        Me.dgwInvoices.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colInvID, Me.colInvoiceNo, Me.colInvoiceDate, Me.colCustomerDbId, Me.colCustomerCode, Me.colCustomerName, Me.colCustomerAddress, Me.colSalesmanName, Me.colItemsCount, Me.colPaymentMethod, Me.colGrandTotal, Me.colTotalPaid, Me.colBalance, Me.colStoreName, Me.colRemarks})
        DataGridViewCellStyle39.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle39.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle39.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle39.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle39.SelectionBackColor = System.Drawing.Color.SteelBlue
        DataGridViewCellStyle39.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle39.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgwInvoices.DefaultCellStyle = DataGridViewCellStyle39
        Me.dgwInvoices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgwInvoices.EnableHeadersVisualStyles = False
        Me.dgwInvoices.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgwInvoices.GridColor = System.Drawing.Color.Silver
        Me.dgwInvoices.Location = New System.Drawing.Point(0, 0)
        Me.dgwInvoices.MultiSelect = False
        Me.dgwInvoices.Name = "dgwInvoices"
        Me.dgwInvoices.ReadOnly = False
        Me.dgwInvoices.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        DataGridViewCellStyle43.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle43.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle43.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle43.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle43.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle43.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle43.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgwInvoices.RowHeadersDefaultCellStyle = DataGridViewCellStyle43
        Me.dgwInvoices.RowHeadersVisible = False
        Me.dgwInvoices.RowHeadersWidth = 51
        DataGridViewCellStyle40.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgwInvoices.RowsDefaultCellStyle = DataGridViewCellStyle40
        Me.dgwInvoices.RowTemplate.Height = 30
        Me.dgwInvoices.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgwInvoices.Size = New System.Drawing.Size(1313, 238)
        Me.dgwInvoices.TabIndex = 1
        '
        'grpItems
        '
        Me.grpItems.Controls.Add(Me.dgwItems)
        Me.grpItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpItems.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpItems.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.grpItems.Location = New System.Drawing.Point(0, 0)
        Me.grpItems.Name = "grpItems"
        Me.grpItems.Padding = New System.Windows.Forms.Padding(10, 8, 10, 10)
        Me.grpItems.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.grpItems.Size = New System.Drawing.Size(1313, 249)
        Me.grpItems.TabIndex = 0
        Me.grpItems.TabStop = False
        Me.grpItems.Text = "أصناف الفاتورة"
        '
        'dgwItems
        '
        Me.dgwItems.AllowUserToAddRows = False
        Me.dgwItems.AllowUserToDeleteRows = False
        Me.dgwItems.AllowUserToResizeRows = False
        DataGridViewCellStyle41.BackColor = System.Drawing.Color.White
        Me.dgwItems.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle41
        Me.dgwItems.BackgroundColor = System.Drawing.Color.White
        Me.dgwItems.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle42.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle42.BackColor = System.Drawing.Color.DimGray
        DataGridViewCellStyle42.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle42.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle42.SelectionBackColor = System.Drawing.Color.DimGray
        DataGridViewCellStyle42.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle42.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgwItems.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle42
        Me.dgwItems.ColumnHeadersHeight = 32
        Me.dgwItems.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colItemCode, Me.colItemName, Me.colUnitName, Me.colQty, Me.colPrice, Me.colDiscount, Me.colItemTotal, Me.colExpiry})
        DataGridViewCellStyle44.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle44.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle44.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle44.ForeColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle44.SelectionBackColor = System.Drawing.Color.Gainsboro
        DataGridViewCellStyle44.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle44.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgwItems.DefaultCellStyle = DataGridViewCellStyle44
        Me.dgwItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgwItems.EnableHeadersVisualStyles = False
        Me.dgwItems.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgwItems.GridColor = System.Drawing.Color.Silver
        Me.dgwItems.Location = New System.Drawing.Point(10, 27)
        Me.dgwItems.MultiSelect = False
        Me.dgwItems.Name = "dgwItems"
        Me.dgwItems.ReadOnly = True
        Me.dgwItems.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgwItems.RowHeadersVisible = False
        Me.dgwItems.RowHeadersWidth = 51
        Me.dgwItems.RowTemplate.Height = 28
        Me.dgwItems.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgwItems.Size = New System.Drawing.Size(1293, 212)
        Me.dgwItems.TabIndex = 0
        '
        'colItemCode
        '
        Me.colItemCode.HeaderText = "الكود"
        Me.colItemCode.MinimumWidth = 6
        Me.colItemCode.Name = "colItemCode"
        Me.colItemCode.ReadOnly = True
        Me.colItemCode.Width = 110
        '
        'colItemName
        '
        Me.colItemName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colItemName.HeaderText = "اسم الصنف"
        Me.colItemName.MinimumWidth = 6
        Me.colItemName.Name = "colItemName"
        Me.colItemName.ReadOnly = True
        '
        'colUnitName
        '
        Me.colUnitName.HeaderText = "الوحدة"
        Me.colUnitName.MinimumWidth = 6
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.ReadOnly = True
        Me.colUnitName.Width = 90
        '
        'colQty
        '
        Me.colQty.HeaderText = "الكمية"
        Me.colQty.MinimumWidth = 6
        Me.colQty.Name = "colQty"
        Me.colQty.ReadOnly = True
        Me.colQty.Width = 80
        '
        'colPrice
        '
        Me.colPrice.HeaderText = "سعر البيع"
        Me.colPrice.MinimumWidth = 6
        Me.colPrice.Name = "colPrice"
        Me.colPrice.ReadOnly = True
        Me.colPrice.Width = 95
        '
        'colDiscount
        '
        Me.colDiscount.HeaderText = "الخصم"
        Me.colDiscount.MinimumWidth = 6
        Me.colDiscount.Name = "colDiscount"
        Me.colDiscount.ReadOnly = True
        Me.colDiscount.Width = 90
        '
        'colItemTotal
        '
        Me.colItemTotal.HeaderText = "الإجمالي"
        Me.colItemTotal.MinimumWidth = 6
        Me.colItemTotal.Name = "colItemTotal"
        Me.colItemTotal.ReadOnly = True
        Me.colItemTotal.Width = 95
        '
        'colExpiry
        '
        Me.colExpiry.HeaderText = "الصلاحية"
        Me.colExpiry.MinimumWidth = 6
        Me.colExpiry.Name = "colExpiry"
        Me.colExpiry.ReadOnly = True
        Me.colExpiry.Width = 90
        '
        'pnlFooter
        '
        Me.pnlFooter.BackColor = System.Drawing.Color.White
        Me.pnlFooter.Controls.Add(Me.btnPrintRecipt)
        Me.pnlFooter.Controls.Add(Me.lblBalanceTotalCaption)
        Me.pnlFooter.Controls.Add(Me.lblBalanceTotalValue)
        Me.pnlFooter.Controls.Add(Me.lblInvoiceTotalCaption)
        Me.pnlFooter.Controls.Add(Me.lblInvoiceTotalValue)
        Me.pnlFooter.Controls.Add(Me.lblInvoiceCountCaption)
        Me.pnlFooter.Controls.Add(Me.lblInvoiceCountValue)
        Me.pnlFooter.Controls.Add(Me.btnContinue)
        Me.pnlFooter.Controls.Add(Me.btnDelete)
        Me.pnlFooter.Controls.Add(Me.btnClose)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlFooter.Location = New System.Drawing.Point(0, 622)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Size = New System.Drawing.Size(1313, 58)
        Me.pnlFooter.TabIndex = 2
        '
        'btnPrintRecipt
        '
        Me.btnPrintRecipt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrintRecipt.BackColor = System.Drawing.Color.RoyalBlue
        Me.btnPrintRecipt.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPrintRecipt.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrintRecipt.ForeColor = System.Drawing.Color.White
        Me.btnPrintRecipt.Location = New System.Drawing.Point(948, 11)
        Me.btnPrintRecipt.Name = "btnPrintRecipt"
        Me.btnPrintRecipt.Size = New System.Drawing.Size(113, 35)
        Me.btnPrintRecipt.TabIndex = 9
        Me.btnPrintRecipt.Text = "طباعة"
        Me.btnPrintRecipt.UseVisualStyleBackColor = False
        '
        'lblBalanceTotalCaption
        '
        Me.lblBalanceTotalCaption.AutoSize = True
        Me.lblBalanceTotalCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBalanceTotalCaption.ForeColor = System.Drawing.Color.Firebrick
        Me.lblBalanceTotalCaption.Location = New System.Drawing.Point(16, 18)
        Me.lblBalanceTotalCaption.Name = "lblBalanceTotalCaption"
        Me.lblBalanceTotalCaption.Size = New System.Drawing.Size(109, 18)
        Me.lblBalanceTotalCaption.TabIndex = 8
        Me.lblBalanceTotalCaption.Text = "إجمالي الباقي"
        '
        'lblBalanceTotalValue
        '
        Me.lblBalanceTotalValue.BackColor = System.Drawing.Color.MistyRose
        Me.lblBalanceTotalValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblBalanceTotalValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBalanceTotalValue.ForeColor = System.Drawing.Color.Firebrick
        Me.lblBalanceTotalValue.Location = New System.Drawing.Point(131, 13)
        Me.lblBalanceTotalValue.Name = "lblBalanceTotalValue"
        Me.lblBalanceTotalValue.Size = New System.Drawing.Size(125, 30)
        Me.lblBalanceTotalValue.TabIndex = 7
        Me.lblBalanceTotalValue.Text = "0.00"
        Me.lblBalanceTotalValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblInvoiceTotalCaption
        '
        Me.lblInvoiceTotalCaption.AutoSize = True
        Me.lblInvoiceTotalCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInvoiceTotalCaption.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblInvoiceTotalCaption.Location = New System.Drawing.Point(272, 22)
        Me.lblInvoiceTotalCaption.Name = "lblInvoiceTotalCaption"
        Me.lblInvoiceTotalCaption.Size = New System.Drawing.Size(113, 18)
        Me.lblInvoiceTotalCaption.TabIndex = 6
        Me.lblInvoiceTotalCaption.Text = "إجمالي الفواتير"
        '
        'lblInvoiceTotalValue
        '
        Me.lblInvoiceTotalValue.BackColor = System.Drawing.Color.Honeydew
        Me.lblInvoiceTotalValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblInvoiceTotalValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInvoiceTotalValue.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblInvoiceTotalValue.Location = New System.Drawing.Point(391, 14)
        Me.lblInvoiceTotalValue.Name = "lblInvoiceTotalValue"
        Me.lblInvoiceTotalValue.Size = New System.Drawing.Size(125, 30)
        Me.lblInvoiceTotalValue.TabIndex = 5
        Me.lblInvoiceTotalValue.Text = "0.00"
        Me.lblInvoiceTotalValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblInvoiceCountCaption
        '
        Me.lblInvoiceCountCaption.AutoSize = True
        Me.lblInvoiceCountCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInvoiceCountCaption.ForeColor = System.Drawing.Color.Navy
        Me.lblInvoiceCountCaption.Location = New System.Drawing.Point(522, 22)
        Me.lblInvoiceCountCaption.Name = "lblInvoiceCountCaption"
        Me.lblInvoiceCountCaption.Size = New System.Drawing.Size(88, 18)
        Me.lblInvoiceCountCaption.TabIndex = 4
        Me.lblInvoiceCountCaption.Text = "عدد الفواتير"
        '
        'lblInvoiceCountValue
        '
        Me.lblInvoiceCountValue.BackColor = System.Drawing.Color.AliceBlue
        Me.lblInvoiceCountValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblInvoiceCountValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInvoiceCountValue.ForeColor = System.Drawing.Color.Navy
        Me.lblInvoiceCountValue.Location = New System.Drawing.Point(616, 16)
        Me.lblInvoiceCountValue.Name = "lblInvoiceCountValue"
        Me.lblInvoiceCountValue.Size = New System.Drawing.Size(100, 30)
        Me.lblInvoiceCountValue.TabIndex = 3
        Me.lblInvoiceCountValue.Text = "0"
        Me.lblInvoiceCountValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnContinue
        '
        Me.btnContinue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnContinue.BackColor = System.Drawing.Color.Goldenrod
        Me.btnContinue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnContinue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnContinue.ForeColor = System.Drawing.Color.White
        Me.btnContinue.Location = New System.Drawing.Point(829, 12)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(113, 35)
        Me.btnContinue.TabIndex = 0
        Me.btnContinue.Text = "حفظ"
        Me.btnContinue.UseVisualStyleBackColor = False
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.BackColor = System.Drawing.Color.Firebrick
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelete.ForeColor = System.Drawing.Color.White
        Me.btnDelete.Location = New System.Drawing.Point(1067, 11)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(110, 35)
        Me.btnDelete.TabIndex = 1
        Me.btnDelete.Text = "حذف"
        Me.btnDelete.UseVisualStyleBackColor = False
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.BackColor = System.Drawing.Color.DimGray
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(1183, 11)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(110, 35)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'pnlFilters
        '
        Me.pnlFilters.BackColor = System.Drawing.Color.White
        Me.pnlFilters.Controls.Add(Me.btnReset)
        Me.pnlFilters.Controls.Add(Me.btnSearch)
        Me.pnlFilters.Controls.Add(Me.chkAutoSearch)
        Me.pnlFilters.Controls.Add(Me.cmbDeliveryEmployeeFilter)
        Me.pnlFilters.Controls.Add(Me.lblDeliveryEmployeeFilter)
        Me.pnlFilters.Controls.Add(Me.cmbPaymentMethodFilter)
        Me.pnlFilters.Controls.Add(Me.lblPaymentMethodFilter)
        Me.pnlFilters.Controls.Add(Me.cmbWarehouseFilter)
        Me.pnlFilters.Controls.Add(Me.lblWarehouseFilter)
        Me.pnlFilters.Controls.Add(Me.txtCustomerNameFilter)
        Me.pnlFilters.Controls.Add(Me.lblCustomerNameFilter)
        Me.pnlFilters.Controls.Add(Me.txtInvoiceNoFilter)
        Me.pnlFilters.Controls.Add(Me.lblInvoiceNoFilter)
        Me.pnlFilters.Controls.Add(Me.dtpDateTo)
        Me.pnlFilters.Controls.Add(Me.lblDateTo)
        Me.pnlFilters.Controls.Add(Me.dtpDateFrom)
        Me.pnlFilters.Controls.Add(Me.lblDateFrom)
        Me.pnlFilters.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFilters.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlFilters.Location = New System.Drawing.Point(0, 30)
        Me.pnlFilters.Name = "pnlFilters"
        Me.pnlFilters.Padding = New System.Windows.Forms.Padding(12, 10, 12, 10)
        Me.pnlFilters.Size = New System.Drawing.Size(1313, 101)
        Me.pnlFilters.TabIndex = 1
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReset.BackColor = System.Drawing.Color.Firebrick
        Me.btnReset.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnReset.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReset.ForeColor = System.Drawing.Color.White
        Me.btnReset.Location = New System.Drawing.Point(12, 60)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(125, 36)
        Me.btnReset.TabIndex = 14
        Me.btnReset.Text = "إعادة تعيين"
        Me.btnReset.UseVisualStyleBackColor = False
        '
        'btnSearch
        '
        Me.btnSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch.BackColor = System.Drawing.Color.Goldenrod
        Me.btnSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSearch.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSearch.ForeColor = System.Drawing.Color.White
        Me.btnSearch.Location = New System.Drawing.Point(12, 16)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(125, 36)
        Me.btnSearch.TabIndex = 13
        Me.btnSearch.Text = "بحث"
        Me.btnSearch.UseVisualStyleBackColor = False
        '
        'chkAutoSearch
        '
        Me.chkAutoSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAutoSearch.AutoSize = True
        Me.chkAutoSearch.Checked = True
        Me.chkAutoSearch.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAutoSearch.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoSearch.ForeColor = System.Drawing.Color.DarkGreen
        Me.chkAutoSearch.Location = New System.Drawing.Point(295, 21)
        Me.chkAutoSearch.Name = "chkAutoSearch"
        Me.chkAutoSearch.Size = New System.Drawing.Size(99, 20)
        Me.chkAutoSearch.TabIndex = 12
        Me.chkAutoSearch.Text = "بحث تلقائي"
        Me.chkAutoSearch.UseVisualStyleBackColor = True
        '
        'cmbDeliveryEmployeeFilter
        '
        Me.cmbDeliveryEmployeeFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDeliveryEmployeeFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDeliveryEmployeeFilter.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDeliveryEmployeeFilter.FormattingEnabled = True
        Me.cmbDeliveryEmployeeFilter.Location = New System.Drawing.Point(411, 66)
        Me.cmbDeliveryEmployeeFilter.Name = "cmbDeliveryEmployeeFilter"
        Me.cmbDeliveryEmployeeFilter.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmbDeliveryEmployeeFilter.Size = New System.Drawing.Size(181, 24)
        Me.cmbDeliveryEmployeeFilter.TabIndex = 15
        '
        'lblDeliveryEmployeeFilter
        '
        Me.lblDeliveryEmployeeFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDeliveryEmployeeFilter.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblDeliveryEmployeeFilter.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDeliveryEmployeeFilter.ForeColor = System.Drawing.Color.White
        Me.lblDeliveryEmployeeFilter.Location = New System.Drawing.Point(598, 66)
        Me.lblDeliveryEmployeeFilter.Name = "lblDeliveryEmployeeFilter"
        Me.lblDeliveryEmployeeFilter.Size = New System.Drawing.Size(125, 29)
        Me.lblDeliveryEmployeeFilter.TabIndex = 16
        Me.lblDeliveryEmployeeFilter.Text = "مندوب التوصيل"
        Me.lblDeliveryEmployeeFilter.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbPaymentMethodFilter
        '
        Me.cmbPaymentMethodFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbPaymentMethodFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPaymentMethodFilter.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPaymentMethodFilter.FormattingEnabled = True
        Me.cmbPaymentMethodFilter.Location = New System.Drawing.Point(153, 64)
        Me.cmbPaymentMethodFilter.Name = "cmbPaymentMethodFilter"
        Me.cmbPaymentMethodFilter.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmbPaymentMethodFilter.Size = New System.Drawing.Size(113, 24)
        Me.cmbPaymentMethodFilter.TabIndex = 11
        '
        'lblPaymentMethodFilter
        '
        Me.lblPaymentMethodFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPaymentMethodFilter.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblPaymentMethodFilter.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPaymentMethodFilter.ForeColor = System.Drawing.Color.White
        Me.lblPaymentMethodFilter.Location = New System.Drawing.Point(272, 61)
        Me.lblPaymentMethodFilter.Name = "lblPaymentMethodFilter"
        Me.lblPaymentMethodFilter.Size = New System.Drawing.Size(125, 29)
        Me.lblPaymentMethodFilter.TabIndex = 10
        Me.lblPaymentMethodFilter.Text = "طريقة السداد"
        Me.lblPaymentMethodFilter.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbWarehouseFilter
        '
        Me.cmbWarehouseFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbWarehouseFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWarehouseFilter.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbWarehouseFilter.FormattingEnabled = True
        Me.cmbWarehouseFilter.Location = New System.Drawing.Point(740, 63)
        Me.cmbWarehouseFilter.Name = "cmbWarehouseFilter"
        Me.cmbWarehouseFilter.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmbWarehouseFilter.Size = New System.Drawing.Size(155, 24)
        Me.cmbWarehouseFilter.TabIndex = 9
        '
        'lblWarehouseFilter
        '
        Me.lblWarehouseFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarehouseFilter.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblWarehouseFilter.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarehouseFilter.ForeColor = System.Drawing.Color.White
        Me.lblWarehouseFilter.Location = New System.Drawing.Point(901, 63)
        Me.lblWarehouseFilter.Name = "lblWarehouseFilter"
        Me.lblWarehouseFilter.Size = New System.Drawing.Size(122, 29)
        Me.lblWarehouseFilter.TabIndex = 8
        Me.lblWarehouseFilter.Text = "المخزن"
        Me.lblWarehouseFilter.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtCustomerNameFilter
        '
        Me.txtCustomerNameFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCustomerNameFilter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCustomerNameFilter.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomerNameFilter.Location = New System.Drawing.Point(1037, 63)
        Me.txtCustomerNameFilter.Name = "txtCustomerNameFilter"
        Me.txtCustomerNameFilter.Size = New System.Drawing.Size(142, 23)
        Me.txtCustomerNameFilter.TabIndex = 7
        Me.txtCustomerNameFilter.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCustomerNameFilter
        '
        Me.lblCustomerNameFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCustomerNameFilter.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblCustomerNameFilter.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomerNameFilter.ForeColor = System.Drawing.Color.White
        Me.lblCustomerNameFilter.Location = New System.Drawing.Point(1185, 63)
        Me.lblCustomerNameFilter.Name = "lblCustomerNameFilter"
        Me.lblCustomerNameFilter.Size = New System.Drawing.Size(120, 29)
        Me.lblCustomerNameFilter.TabIndex = 6
        Me.lblCustomerNameFilter.Text = "اسم العميل"
        Me.lblCustomerNameFilter.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtInvoiceNoFilter
        '
        Me.txtInvoiceNoFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtInvoiceNoFilter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtInvoiceNoFilter.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInvoiceNoFilter.Location = New System.Drawing.Point(411, 20)
        Me.txtInvoiceNoFilter.Name = "txtInvoiceNoFilter"
        Me.txtInvoiceNoFilter.Size = New System.Drawing.Size(181, 23)
        Me.txtInvoiceNoFilter.TabIndex = 5
        Me.txtInvoiceNoFilter.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblInvoiceNoFilter
        '
        Me.lblInvoiceNoFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInvoiceNoFilter.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblInvoiceNoFilter.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInvoiceNoFilter.ForeColor = System.Drawing.Color.White
        Me.lblInvoiceNoFilter.Location = New System.Drawing.Point(598, 20)
        Me.lblInvoiceNoFilter.Name = "lblInvoiceNoFilter"
        Me.lblInvoiceNoFilter.Size = New System.Drawing.Size(125, 29)
        Me.lblInvoiceNoFilter.TabIndex = 4
        Me.lblInvoiceNoFilter.Text = "رقم الفاتورة"
        Me.lblInvoiceNoFilter.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateTo
        '
        Me.dtpDateTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpDateTo.CustomFormat = "dd/MM/yyyy HH:mm:ss"
        Me.dtpDateTo.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDateTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateTo.Location = New System.Drawing.Point(740, 20)
        Me.dtpDateTo.Name = "dtpDateTo"
        Me.dtpDateTo.Size = New System.Drawing.Size(190, 23)
        Me.dtpDateTo.TabIndex = 3
        '
        'lblDateTo
        '
        Me.lblDateTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDateTo.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblDateTo.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDateTo.ForeColor = System.Drawing.Color.White
        Me.lblDateTo.Location = New System.Drawing.Point(936, 20)
        Me.lblDateTo.Name = "lblDateTo"
        Me.lblDateTo.Size = New System.Drawing.Size(87, 29)
        Me.lblDateTo.TabIndex = 2
        Me.lblDateTo.Text = "إلى تاريخ"
        Me.lblDateTo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateFrom
        '
        Me.dtpDateFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpDateFrom.CustomFormat = "dd/MM/yyyy HH:mm:ss"
        Me.dtpDateFrom.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateFrom.Location = New System.Drawing.Point(1028, 20)
        Me.dtpDateFrom.Name = "dtpDateFrom"
        Me.dtpDateFrom.Size = New System.Drawing.Size(190, 23)
        Me.dtpDateFrom.TabIndex = 1
        '
        'lblDateFrom
        '
        Me.lblDateFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDateFrom.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblDateFrom.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDateFrom.ForeColor = System.Drawing.Color.White
        Me.lblDateFrom.Location = New System.Drawing.Point(1224, 20)
        Me.lblDateFrom.Name = "lblDateFrom"
        Me.lblDateFrom.Size = New System.Drawing.Size(81, 29)
        Me.lblDateFrom.TabIndex = 0
        Me.lblDateFrom.Text = "من تاريخ"
        Me.lblDateFrom.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.DarkSlateGray
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(1313, 30)
        Me.pnlHeader.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1313, 30)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "فواتير البيع المعلقة"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'colInvID
        '
        Me.colInvID.HeaderText = "InvID"
        Me.colInvID.MinimumWidth = 6
        Me.colInvID.Name = "colInvID"
        Me.colInvID.ReadOnly = True
        Me.colInvID.Visible = False
        Me.colInvID.Width = 125
        '
        'colInvoiceNo
        '
        Me.colInvoiceNo.HeaderText = "رقم الفاتورة"
        Me.colInvoiceNo.MinimumWidth = 6
        Me.colInvoiceNo.Name = "colInvoiceNo"
        Me.colInvoiceNo.ReadOnly = True
        Me.colInvoiceNo.Width = 120
        '
        'colInvoiceDate
        '
        Me.colInvoiceDate.HeaderText = "تاريخ الإنشاء"
        Me.colInvoiceDate.MinimumWidth = 6
        Me.colInvoiceDate.Name = "colInvoiceDate"
        Me.colInvoiceDate.ReadOnly = True
        Me.colInvoiceDate.Width = 150
        '
        'colCustomerDbId
        '
        Me.colCustomerDbId.HeaderText = "CustomerDbId"
        Me.colCustomerDbId.MinimumWidth = 6
        Me.colCustomerDbId.Name = "colCustomerDbId"
        Me.colCustomerDbId.ReadOnly = True
        Me.colCustomerDbId.Visible = False
        Me.colCustomerDbId.Width = 125
        '
        'colCustomerCode
        '
        Me.colCustomerCode.HeaderText = "كود العميل"
        Me.colCustomerCode.MinimumWidth = 6
        Me.colCustomerCode.Name = "colCustomerCode"
        Me.colCustomerCode.ReadOnly = True
        '
        'colCustomerName
        '
        Me.colCustomerName.HeaderText = "اسم العميل"
        Me.colCustomerName.MinimumWidth = 6
        Me.colCustomerName.Name = "colCustomerName"
        Me.colCustomerName.ReadOnly = True
        Me.colCustomerName.Width = 170
        '
        'colCustomerAddress
        '
        Me.colCustomerAddress.HeaderText = "عنوان العميل"
        Me.colCustomerAddress.MinimumWidth = 100
        Me.colCustomerAddress.Name = "colCustomerAddress"
        Me.colCustomerAddress.ReadOnly = True
        Me.colCustomerAddress.Width = 240
        '
        'colSalesmanName
        '
        Me.colSalesmanName.HeaderText = "المندوب"
        Me.colSalesmanName.MinimumWidth = 6
        Me.colSalesmanName.Name = "colSalesmanName"
        Me.colSalesmanName.ReadOnly = True
        Me.colSalesmanName.Width = 120
        '
        'colItemsCount
        '
        Me.colItemsCount.HeaderText = "عدد الأصناف"
        Me.colItemsCount.MinimumWidth = 6
        Me.colItemsCount.Name = "colItemsCount"
        Me.colItemsCount.ReadOnly = True
        Me.colItemsCount.Width = 95
        '
        'colPaymentMethod
        '
        Me.colPaymentMethod.HeaderText = "طريقة السداد"
        Me.colPaymentMethod.MinimumWidth = 6
        Me.colPaymentMethod.Name = "colPaymentMethod"
        Me.colPaymentMethod.ReadOnly = True
        Me.colPaymentMethod.Width = 120
        '
        'colGrandTotal
        '
        Me.colGrandTotal.HeaderText = "الإجمالي"
        Me.colGrandTotal.MinimumWidth = 6
        Me.colGrandTotal.Name = "colGrandTotal"
        Me.colGrandTotal.ReadOnly = True
        Me.colGrandTotal.Width = 110
        '
        'colTotalPaid
        '
        Me.colTotalPaid.HeaderText = "المدفوع"
        Me.colTotalPaid.MinimumWidth = 6
        Me.colTotalPaid.Name = "colTotalPaid"
        Me.colTotalPaid.ReadOnly = True
        Me.colTotalPaid.Width = 110
        '
        'colBalance
        '
        Me.colBalance.HeaderText = "الباقي"
        Me.colBalance.MinimumWidth = 6
        Me.colBalance.Name = "colBalance"
        Me.colBalance.ReadOnly = True
        Me.colBalance.Width = 110
        '
        'colStoreName
        '
        Me.colStoreName.HeaderText = "المخزن"
        Me.colStoreName.MinimumWidth = 6
        Me.colStoreName.Name = "colStoreName"
        Me.colStoreName.ReadOnly = True
        Me.colStoreName.Width = 120
        '
        'colRemarks
        '
        Me.colRemarks.HeaderText = "ملاحظات"
        Me.colRemarks.MinimumWidth = 6
        Me.colRemarks.Name = "colRemarks"
        Me.colRemarks.ReadOnly = True
        Me.colRemarks.Width = 160
        '
        'frmSuspendedSalesInvoices
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1313, 680)
        Me.Controls.Add(Me.pnlRoot)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Name = "frmSuspendedSalesInvoices"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.TabText = "فواتير بيع معلقة"
        Me.Text = "فواتير بيع معلقة"
        Me.pnlRoot.ResumeLayout(False)
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel2.ResumeLayout(False)
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        CType(Me.dgwInvoices, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpItems.ResumeLayout(False)
        CType(Me.dgwItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlFooter.PerformLayout()
        Me.pnlFilters.ResumeLayout(False)
        Me.pnlFilters.PerformLayout()
        Me.pnlHeader.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

Partial Class frmPeriodicInventory
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlRoot = New System.Windows.Forms.Panel()
        Me.pnlWorkArea = New System.Windows.Forms.Panel()
        Me.dgwAudit = New System.Windows.Forms.DataGridView()
        Me.colProductID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colBarcode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCategory = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colUnitName = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colCurrentQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNewQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDifference = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCurrentExpiry = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNewExpiry = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSellingPrice = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSellingPriceBase = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUnitLevel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCurrentQtyBase = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNewQtyBase = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOriginalCategory = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.lblItemsCount = New System.Windows.Forms.Label()
        Me.pnlMeta = New System.Windows.Forms.Panel()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.chkOnlyExpiryWithBalance = New System.Windows.Forms.CheckBox()
        Me.lblNotes = New System.Windows.Forms.Label()
        Me.txtScan = New System.Windows.Forms.TextBox()
        Me.lblScan = New System.Windows.Forms.Label()
        Me.txtAuditStatus = New System.Windows.Forms.TextBox()
        Me.lblAuditStatus = New System.Windows.Forms.Label()
        Me.txtAuditTime = New System.Windows.Forms.TextBox()
        Me.lblAuditTime = New System.Windows.Forms.Label()
        Me.dtpAuditDate = New System.Windows.Forms.DateTimePicker()
        Me.lblAuditDate = New System.Windows.Forms.Label()
        Me.cmbWarehouse = New System.Windows.Forms.ComboBox()
        Me.lblWarehouse = New System.Windows.Forms.Label()
        Me.txtAuditId = New System.Windows.Forms.TextBox()
        Me.lblAuditId = New System.Windows.Forms.Label()
        Me.pnlActions = New System.Windows.Forms.Panel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnExportExcel = New System.Windows.Forms.Button()
        Me.btnDeleteRow = New System.Windows.Forms.Button()
        Me.btnAddProduct = New System.Windows.Forms.Button()
        Me.btnRestore = New System.Windows.Forms.Button()
        Me.btnSaveSuspended = New System.Windows.Forms.Button()
        Me.btnSaveFinal = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.pnlTitle = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblRecentAuditAlert = New System.Windows.Forms.Label()
        Me.tmrClock = New System.Windows.Forms.Timer(Me.components)
        Me.tmrAutoSave = New System.Windows.Forms.Timer(Me.components)
        Me.pnlRoot.SuspendLayout()
        Me.pnlWorkArea.SuspendLayout()
        CType(Me.dgwAudit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        Me.pnlMeta.SuspendLayout()
        Me.pnlActions.SuspendLayout()
        Me.pnlTitle.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlRoot
        '
        Me.pnlRoot.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlRoot.Controls.Add(Me.pnlWorkArea)
        Me.pnlRoot.Controls.Add(Me.pnlActions)
        Me.pnlRoot.Controls.Add(Me.pnlTitle)
        Me.pnlRoot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRoot.Location = New System.Drawing.Point(0, 0)
        Me.pnlRoot.Name = "pnlRoot"
        Me.pnlRoot.Padding = New System.Windows.Forms.Padding(9, 10, 9, 10)
        Me.pnlRoot.Size = New System.Drawing.Size(1293, 900)
        Me.pnlRoot.TabIndex = 0
        '
        'pnlWorkArea
        '
        Me.pnlWorkArea.Controls.Add(Me.dgwAudit)
        Me.pnlWorkArea.Controls.Add(Me.pnlFooter)
        Me.pnlWorkArea.Controls.Add(Me.pnlMeta)
        Me.pnlWorkArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlWorkArea.Location = New System.Drawing.Point(147, 74)
        Me.pnlWorkArea.Name = "pnlWorkArea"
        Me.pnlWorkArea.Padding = New System.Windows.Forms.Padding(9, 0, 0, 0)
        Me.pnlWorkArea.Size = New System.Drawing.Size(1137, 816)
        Me.pnlWorkArea.TabIndex = 2
        '
        'dgwAudit
        '
        Me.dgwAudit.AllowUserToAddRows = False
        Me.dgwAudit.AllowUserToDeleteRows = False
        Me.dgwAudit.AllowUserToResizeRows = False
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.AliceBlue
        Me.dgwAudit.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle4
        Me.dgwAudit.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgwAudit.BackgroundColor = System.Drawing.Color.White
        Me.dgwAudit.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle5.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgwAudit.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.dgwAudit.ColumnHeadersHeight = 36
        Me.dgwAudit.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colProductID, Me.colProductCode, Me.colBarcode, Me.colProductName, Me.colCategory, Me.colUnitName, Me.colCurrentQty, Me.colNewQty, Me.colDifference, Me.colCurrentExpiry, Me.colNewExpiry, Me.colSellingPrice, Me.colSellingPriceBase, Me.colUnitLevel, Me.colCurrentQtyBase, Me.colNewQtyBase, Me.colOriginalCategory})
        Me.dgwAudit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgwAudit.EnableHeadersVisualStyles = False
        Me.dgwAudit.GridColor = System.Drawing.Color.Silver
        Me.dgwAudit.Location = New System.Drawing.Point(9, 93)
        Me.dgwAudit.MultiSelect = False
        Me.dgwAudit.Name = "dgwAudit"
        Me.dgwAudit.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgwAudit.RowHeadersWidth = 28
        Me.dgwAudit.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.dgwAudit.RowsDefaultCellStyle = DataGridViewCellStyle6
        Me.dgwAudit.RowTemplate.Height = 30
        Me.dgwAudit.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgwAudit.Size = New System.Drawing.Size(1128, 683)
        Me.dgwAudit.TabIndex = 2
        '
        'colProductID
        '
        Me.colProductID.HeaderText = "PID"
        Me.colProductID.MinimumWidth = 6
        Me.colProductID.Name = "colProductID"
        Me.colProductID.Visible = False
        '
        'colProductCode
        '
        Me.colProductCode.FillWeight = 75.0!
        Me.colProductCode.HeaderText = "كود الصنف"
        Me.colProductCode.MinimumWidth = 6
        Me.colProductCode.Name = "colProductCode"
        '
        'colBarcode
        '
        Me.colBarcode.FillWeight = 80.0!
        Me.colBarcode.HeaderText = "الباركود"
        Me.colBarcode.MinimumWidth = 6
        Me.colBarcode.Name = "colBarcode"
        '
        'colProductName
        '
        Me.colProductName.FillWeight = 180.0!
        Me.colProductName.HeaderText = "اسم الصنف"
        Me.colProductName.MinimumWidth = 6
        Me.colProductName.Name = "colProductName"
        Me.colProductName.ReadOnly = True
        '
        'colCategory
        '
        Me.colCategory.FillWeight = 95.0!
        Me.colCategory.HeaderText = "نوع الصنف"
        Me.colCategory.MinimumWidth = 6
        Me.colCategory.Name = "colCategory"
        Me.colCategory.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colCategory.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'colUnitName
        '
        Me.colUnitName.FillWeight = 70.0!
        Me.colUnitName.HeaderText = "الوحدة"
        Me.colUnitName.MinimumWidth = 6
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colUnitName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'colCurrentQty
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colCurrentQty.DefaultCellStyle = DataGridViewCellStyle7
        Me.colCurrentQty.FillWeight = 85.0!
        Me.colCurrentQty.HeaderText = "الرصيد الحالي"
        Me.colCurrentQty.MinimumWidth = 6
        Me.colCurrentQty.Name = "colCurrentQty"
        Me.colCurrentQty.ReadOnly = True
        '
        'colNewQty
        '
        Me.colNewQty.FillWeight = 85.0!
        Me.colNewQty.HeaderText = "الرصيد الجديد"
        Me.colNewQty.MinimumWidth = 6
        Me.colNewQty.Name = "colNewQty"
        '
        'colDifference
        '
        Me.colDifference.FillWeight = 80.0!
        Me.colDifference.HeaderText = "الفرق"
        Me.colDifference.MinimumWidth = 6
        Me.colDifference.Name = "colDifference"
        Me.colDifference.ReadOnly = True
        '
        'colCurrentExpiry
        '
        Me.colCurrentExpiry.FillWeight = 85.0!
        Me.colCurrentExpiry.HeaderText = "الصلاحية الحالية"
        Me.colCurrentExpiry.MinimumWidth = 6
        Me.colCurrentExpiry.Name = "colCurrentExpiry"
        Me.colCurrentExpiry.ReadOnly = True
        '
        'colNewExpiry
        '
        Me.colNewExpiry.FillWeight = 85.0!
        Me.colNewExpiry.HeaderText = "الصلاحية الجديدة"
        Me.colNewExpiry.MinimumWidth = 6
        Me.colNewExpiry.Name = "colNewExpiry"
        '
        'colSellingPrice
        '
        Me.colSellingPrice.FillWeight = 75.0!
        Me.colSellingPrice.HeaderText = "سعر البيع"
        Me.colSellingPrice.MinimumWidth = 6
        Me.colSellingPrice.Name = "colSellingPrice"
        '
        'colSellingPriceBase
        '
        Me.colSellingPriceBase.HeaderText = "SellingPriceBase"
        Me.colSellingPriceBase.MinimumWidth = 6
        Me.colSellingPriceBase.Name = "colSellingPriceBase"
        Me.colSellingPriceBase.Visible = False
        '
        'colUnitLevel
        '
        Me.colUnitLevel.HeaderText = "UnitLevel"
        Me.colUnitLevel.MinimumWidth = 6
        Me.colUnitLevel.Name = "colUnitLevel"
        Me.colUnitLevel.Visible = False
        '
        'colCurrentQtyBase
        '
        Me.colCurrentQtyBase.HeaderText = "CurrentQtyBase"
        Me.colCurrentQtyBase.MinimumWidth = 6
        Me.colCurrentQtyBase.Name = "colCurrentQtyBase"
        Me.colCurrentQtyBase.Visible = False
        '
        'colNewQtyBase
        '
        Me.colNewQtyBase.HeaderText = "NewQtyBase"
        Me.colNewQtyBase.MinimumWidth = 6
        Me.colNewQtyBase.Name = "colNewQtyBase"
        Me.colNewQtyBase.Visible = False
        '
        'colOriginalCategory
        '
        Me.colOriginalCategory.HeaderText = "OriginalCategory"
        Me.colOriginalCategory.MinimumWidth = 6
        Me.colOriginalCategory.Name = "colOriginalCategory"
        Me.colOriginalCategory.Visible = False
        '
        'pnlFooter
        '
        Me.pnlFooter.BackColor = System.Drawing.Color.White
        Me.pnlFooter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFooter.Controls.Add(Me.lblItemsCount)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Location = New System.Drawing.Point(9, 776)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Size = New System.Drawing.Size(1128, 40)
        Me.pnlFooter.TabIndex = 1
        '
        'lblItemsCount
        '
        Me.lblItemsCount.Dock = System.Windows.Forms.DockStyle.Right
        Me.lblItemsCount.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblItemsCount.Location = New System.Drawing.Point(926, 0)
        Me.lblItemsCount.Name = "lblItemsCount"
        Me.lblItemsCount.Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.lblItemsCount.Size = New System.Drawing.Size(200, 38)
        Me.lblItemsCount.TabIndex = 0
        Me.lblItemsCount.Text = "عدد الأصناف: 0"
        Me.lblItemsCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlMeta
        '
        Me.pnlMeta.BackColor = System.Drawing.Color.White
        Me.pnlMeta.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlMeta.Controls.Add(Me.txtNotes)
        Me.pnlMeta.Controls.Add(Me.chkOnlyExpiryWithBalance)
        Me.pnlMeta.Controls.Add(Me.lblNotes)
        Me.pnlMeta.Controls.Add(Me.txtScan)
        Me.pnlMeta.Controls.Add(Me.lblScan)
        Me.pnlMeta.Controls.Add(Me.txtAuditStatus)
        Me.pnlMeta.Controls.Add(Me.lblAuditStatus)
        Me.pnlMeta.Controls.Add(Me.txtAuditTime)
        Me.pnlMeta.Controls.Add(Me.lblAuditTime)
        Me.pnlMeta.Controls.Add(Me.dtpAuditDate)
        Me.pnlMeta.Controls.Add(Me.lblAuditDate)
        Me.pnlMeta.Controls.Add(Me.cmbWarehouse)
        Me.pnlMeta.Controls.Add(Me.lblWarehouse)
        Me.pnlMeta.Controls.Add(Me.txtAuditId)
        Me.pnlMeta.Controls.Add(Me.lblAuditId)
        Me.pnlMeta.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMeta.Location = New System.Drawing.Point(9, 0)
        Me.pnlMeta.Name = "pnlMeta"
        Me.pnlMeta.Size = New System.Drawing.Size(1128, 93)
        Me.pnlMeta.TabIndex = 0
        '
        'txtNotes
        '
        Me.txtNotes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNotes.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txtNotes.Location = New System.Drawing.Point(540, 49)
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(488, 26)
        Me.txtNotes.TabIndex = 6
        '
        'chkOnlyExpiryWithBalance
        '
        Me.chkOnlyExpiryWithBalance.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkOnlyExpiryWithBalance.Checked = True
        Me.chkOnlyExpiryWithBalance.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOnlyExpiryWithBalance.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.chkOnlyExpiryWithBalance.Location = New System.Drawing.Point(305, 50)
        Me.chkOnlyExpiryWithBalance.Name = "chkOnlyExpiryWithBalance"
        Me.chkOnlyExpiryWithBalance.Size = New System.Drawing.Size(229, 24)
        Me.chkOnlyExpiryWithBalance.TabIndex = 14
        Me.chkOnlyExpiryWithBalance.Text = "التواريخ اللي عليها رصيد فقط"
        Me.chkOnlyExpiryWithBalance.UseVisualStyleBackColor = True
        '
        'lblNotes
        '
        Me.lblNotes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNotes.AutoSize = True
        Me.lblNotes.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblNotes.Location = New System.Drawing.Point(1037, 49)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Size = New System.Drawing.Size(71, 18)
        Me.lblNotes.TabIndex = 13
        Me.lblNotes.Text = "ملاحظات"
        '
        'txtScan
        '
        Me.txtScan.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtScan.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtScan.Location = New System.Drawing.Point(18, 49)
        Me.txtScan.Name = "txtScan"
        Me.txtScan.Size = New System.Drawing.Size(150, 26)
        Me.txtScan.TabIndex = 3
        Me.txtScan.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblScan
        '
        Me.lblScan.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblScan.AutoSize = True
        Me.lblScan.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblScan.Location = New System.Drawing.Point(174, 52)
        Me.lblScan.Name = "lblScan"
        Me.lblScan.Size = New System.Drawing.Size(125, 18)
        Me.lblScan.TabIndex = 11
        Me.lblScan.Text = "الاسكانر/الباركود"
        '
        'txtAuditStatus
        '
        Me.txtAuditStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAuditStatus.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtAuditStatus.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtAuditStatus.Location = New System.Drawing.Point(19, 15)
        Me.txtAuditStatus.Name = "txtAuditStatus"
        Me.txtAuditStatus.ReadOnly = True
        Me.txtAuditStatus.Size = New System.Drawing.Size(149, 26)
        Me.txtAuditStatus.TabIndex = 5
        Me.txtAuditStatus.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblAuditStatus
        '
        Me.lblAuditStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAuditStatus.AutoSize = True
        Me.lblAuditStatus.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblAuditStatus.Location = New System.Drawing.Point(174, 18)
        Me.lblAuditStatus.Name = "lblAuditStatus"
        Me.lblAuditStatus.Size = New System.Drawing.Size(79, 18)
        Me.lblAuditStatus.TabIndex = 9
        Me.lblAuditStatus.Text = "حالة الجرد"
        '
        'txtAuditTime
        '
        Me.txtAuditTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAuditTime.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtAuditTime.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtAuditTime.Location = New System.Drawing.Point(296, 14)
        Me.txtAuditTime.Name = "txtAuditTime"
        Me.txtAuditTime.ReadOnly = True
        Me.txtAuditTime.Size = New System.Drawing.Size(140, 26)
        Me.txtAuditTime.TabIndex = 4
        Me.txtAuditTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblAuditTime
        '
        Me.lblAuditTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAuditTime.AutoSize = True
        Me.lblAuditTime.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblAuditTime.Location = New System.Drawing.Point(441, 18)
        Me.lblAuditTime.Name = "lblAuditTime"
        Me.lblAuditTime.Size = New System.Drawing.Size(48, 18)
        Me.lblAuditTime.TabIndex = 7
        Me.lblAuditTime.Text = "الوقت"
        '
        'dtpAuditDate
        '
        Me.dtpAuditDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpAuditDate.CustomFormat = "dd/MM/yyyy"
        Me.dtpAuditDate.Enabled = False
        Me.dtpAuditDate.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.dtpAuditDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpAuditDate.Location = New System.Drawing.Point(515, 14)
        Me.dtpAuditDate.Name = "dtpAuditDate"
        Me.dtpAuditDate.Size = New System.Drawing.Size(149, 26)
        Me.dtpAuditDate.TabIndex = 2
        '
        'lblAuditDate
        '
        Me.lblAuditDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAuditDate.AutoSize = True
        Me.lblAuditDate.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblAuditDate.Location = New System.Drawing.Point(669, 18)
        Me.lblAuditDate.Name = "lblAuditDate"
        Me.lblAuditDate.Size = New System.Drawing.Size(52, 18)
        Me.lblAuditDate.TabIndex = 5
        Me.lblAuditDate.Text = "التاريخ"
        '
        'cmbWarehouse
        '
        Me.cmbWarehouse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbWarehouse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWarehouse.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.cmbWarehouse.FormattingEnabled = True
        Me.cmbWarehouse.Location = New System.Drawing.Point(727, 13)
        Me.cmbWarehouse.Name = "cmbWarehouse"
        Me.cmbWarehouse.Size = New System.Drawing.Size(123, 26)
        Me.cmbWarehouse.TabIndex = 1
        '
        'lblWarehouse
        '
        Me.lblWarehouse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarehouse.AutoSize = True
        Me.lblWarehouse.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblWarehouse.Location = New System.Drawing.Point(856, 16)
        Me.lblWarehouse.Name = "lblWarehouse"
        Me.lblWarehouse.Size = New System.Drawing.Size(58, 18)
        Me.lblWarehouse.TabIndex = 3
        Me.lblWarehouse.Text = "المخزن"
        '
        'txtAuditId
        '
        Me.txtAuditId.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAuditId.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtAuditId.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtAuditId.Location = New System.Drawing.Point(920, 10)
        Me.txtAuditId.Name = "txtAuditId"
        Me.txtAuditId.ReadOnly = True
        Me.txtAuditId.Size = New System.Drawing.Size(108, 26)
        Me.txtAuditId.TabIndex = 0
        Me.txtAuditId.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblAuditId
        '
        Me.lblAuditId.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAuditId.AutoSize = True
        Me.lblAuditId.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblAuditId.Location = New System.Drawing.Point(1034, 10)
        Me.lblAuditId.Name = "lblAuditId"
        Me.lblAuditId.Size = New System.Drawing.Size(74, 18)
        Me.lblAuditId.TabIndex = 1
        Me.lblAuditId.Text = "رقم الجرد"
        '
        'pnlActions
        '
        Me.pnlActions.BackColor = System.Drawing.Color.White
        Me.pnlActions.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlActions.Controls.Add(Me.btnClose)
        Me.pnlActions.Controls.Add(Me.btnExportExcel)
        Me.pnlActions.Controls.Add(Me.btnDeleteRow)
        Me.pnlActions.Controls.Add(Me.btnAddProduct)
        Me.pnlActions.Controls.Add(Me.btnRestore)
        Me.pnlActions.Controls.Add(Me.btnSaveSuspended)
        Me.pnlActions.Controls.Add(Me.btnSaveFinal)
        Me.pnlActions.Controls.Add(Me.btnNew)
        Me.pnlActions.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlActions.Location = New System.Drawing.Point(9, 74)
        Me.pnlActions.Name = "pnlActions"
        Me.pnlActions.Size = New System.Drawing.Size(138, 816)
        Me.pnlActions.TabIndex = 1
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.IndianRed
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(15, 402)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(106, 38)
        Me.btnClose.TabIndex = 7
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnExportExcel
        '
        Me.btnExportExcel.BackColor = System.Drawing.Color.ForestGreen
        Me.btnExportExcel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnExportExcel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnExportExcel.ForeColor = System.Drawing.Color.White
        Me.btnExportExcel.Location = New System.Drawing.Point(15, 346)
        Me.btnExportExcel.Name = "btnExportExcel"
        Me.btnExportExcel.Size = New System.Drawing.Size(106, 38)
        Me.btnExportExcel.TabIndex = 6
        Me.btnExportExcel.Text = "تصدير إكسل"
        Me.btnExportExcel.UseVisualStyleBackColor = False
        '
        'btnDeleteRow
        '
        Me.btnDeleteRow.BackColor = System.Drawing.Color.Firebrick
        Me.btnDeleteRow.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnDeleteRow.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnDeleteRow.ForeColor = System.Drawing.Color.White
        Me.btnDeleteRow.Location = New System.Drawing.Point(15, 292)
        Me.btnDeleteRow.Name = "btnDeleteRow"
        Me.btnDeleteRow.Size = New System.Drawing.Size(106, 38)
        Me.btnDeleteRow.TabIndex = 5
        Me.btnDeleteRow.Text = "حذف صنف"
        Me.btnDeleteRow.UseVisualStyleBackColor = False
        '
        'btnAddProduct
        '
        Me.btnAddProduct.BackColor = System.Drawing.Color.SteelBlue
        Me.btnAddProduct.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAddProduct.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnAddProduct.ForeColor = System.Drawing.Color.White
        Me.btnAddProduct.Location = New System.Drawing.Point(15, 236)
        Me.btnAddProduct.Name = "btnAddProduct"
        Me.btnAddProduct.Size = New System.Drawing.Size(106, 38)
        Me.btnAddProduct.TabIndex = 4
        Me.btnAddProduct.Text = "إضافة صنف"
        Me.btnAddProduct.UseVisualStyleBackColor = False
        '
        'btnRestore
        '
        Me.btnRestore.BackColor = System.Drawing.Color.DarkOrange
        Me.btnRestore.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnRestore.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnRestore.ForeColor = System.Drawing.Color.White
        Me.btnRestore.Location = New System.Drawing.Point(15, 181)
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.Size = New System.Drawing.Size(106, 38)
        Me.btnRestore.TabIndex = 3
        Me.btnRestore.Text = "استرجاع"
        Me.btnRestore.UseVisualStyleBackColor = False
        '
        'btnSaveSuspended
        '
        Me.btnSaveSuspended.BackColor = System.Drawing.Color.Goldenrod
        Me.btnSaveSuspended.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnSaveSuspended.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnSaveSuspended.ForeColor = System.Drawing.Color.White
        Me.btnSaveSuspended.Location = New System.Drawing.Point(15, 125)
        Me.btnSaveSuspended.Name = "btnSaveSuspended"
        Me.btnSaveSuspended.Size = New System.Drawing.Size(106, 38)
        Me.btnSaveSuspended.TabIndex = 2
        Me.btnSaveSuspended.Text = "تعليق"
        Me.btnSaveSuspended.UseVisualStyleBackColor = False
        '
        'btnSaveFinal
        '
        Me.btnSaveFinal.BackColor = System.Drawing.Color.SeaGreen
        Me.btnSaveFinal.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnSaveFinal.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnSaveFinal.ForeColor = System.Drawing.Color.White
        Me.btnSaveFinal.Location = New System.Drawing.Point(15, 70)
        Me.btnSaveFinal.Name = "btnSaveFinal"
        Me.btnSaveFinal.Size = New System.Drawing.Size(106, 38)
        Me.btnSaveFinal.TabIndex = 1
        Me.btnSaveFinal.Text = "حفظ نهائي"
        Me.btnSaveFinal.UseVisualStyleBackColor = False
        '
        'btnNew
        '
        Me.btnNew.BackColor = System.Drawing.Color.RoyalBlue
        Me.btnNew.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnNew.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnNew.ForeColor = System.Drawing.Color.White
        Me.btnNew.Location = New System.Drawing.Point(15, 13)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(106, 38)
        Me.btnNew.TabIndex = 0
        Me.btnNew.Text = "مستند جديد"
        Me.btnNew.UseVisualStyleBackColor = False
        '
        'pnlTitle
        '
        Me.pnlTitle.BackColor = System.Drawing.Color.DarkSlateGray
        Me.pnlTitle.Controls.Add(Me.lblTitle)
        Me.pnlTitle.Controls.Add(Me.lblRecentAuditAlert)
        Me.pnlTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTitle.Location = New System.Drawing.Point(9, 10)
        Me.pnlTitle.Name = "pnlTitle"
        Me.pnlTitle.Size = New System.Drawing.Size(1275, 64)
        Me.pnlTitle.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(265, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1010, 64)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = PeriodicInventoryAdjustmentReason
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblRecentAuditAlert
        '
        Me.lblRecentAuditAlert.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblRecentAuditAlert.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblRecentAuditAlert.ForeColor = System.Drawing.Color.Khaki
        Me.lblRecentAuditAlert.Location = New System.Drawing.Point(0, 0)
        Me.lblRecentAuditAlert.Name = "lblRecentAuditAlert"
        Me.lblRecentAuditAlert.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.lblRecentAuditAlert.Size = New System.Drawing.Size(265, 64)
        Me.lblRecentAuditAlert.TabIndex = 1
        Me.lblRecentAuditAlert.Text = "تنبيه: الأصناف التي تم جردها خلال فترة X يوم"
        Me.lblRecentAuditAlert.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tmrClock
        '
        Me.tmrClock.Enabled = True
        Me.tmrClock.Interval = 1000
        '
        'tmrAutoSave
        '
        Me.tmrAutoSave.Interval = 30000
        '
        'frmPeriodicInventory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1293, 900)
        Me.Controls.Add(Me.pnlRoot)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(1122, 760)
        Me.Name = "frmPeriodicInventory"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = PeriodicInventoryAdjustmentReason
        Me.pnlRoot.ResumeLayout(False)
        Me.pnlWorkArea.ResumeLayout(False)
        CType(Me.dgwAudit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlMeta.ResumeLayout(False)
        Me.pnlMeta.PerformLayout()
        Me.pnlActions.ResumeLayout(False)
        Me.pnlTitle.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

Partial Class frmSalesBasedReorder
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlFilters = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.chkRoundRequiredQty = New System.Windows.Forms.CheckBox()
        Me.chkOnlyEnough = New System.Windows.Forms.CheckBox()
        Me.chkOnlyShortage = New System.Windows.Forms.CheckBox()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.lblSearch = New System.Windows.Forms.Label()
        Me.cmbCategoryFilter = New System.Windows.Forms.ComboBox()
        Me.lblCategoryFilter = New System.Windows.Forms.Label()
        Me.txtSupplier = New System.Windows.Forms.TextBox()
        Me.lblSupplier = New System.Windows.Forms.Label()
        Me.cmbWarehouse = New System.Windows.Forms.ComboBox()
        Me.lblWarehouse = New System.Windows.Forms.Label()
        Me.nudCoverageDays = New System.Windows.Forms.NumericUpDown()
        Me.lblCoverageDays = New System.Windows.Forms.Label()
        Me.nudSalesDays = New System.Windows.Forms.NumericUpDown()
        Me.lblSalesDays = New System.Windows.Forms.Label()
        Me.dtpAsOf = New System.Windows.Forms.DateTimePicker()
        Me.lblAsOf = New System.Windows.Forms.Label()
        Me.dgvReorder = New System.Windows.Forms.DataGridView()
        Me.colSelect = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colProductCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInternationalBarcode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSellingPrice = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPurchasePrice = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProfit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSalesQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAvgSalesRate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIssueQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRequiredQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCurrentQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReorderPoint = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCoverDays = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUnitName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCompanyName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSupplierName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.grpOnlineOrderQtyRounding = New System.Windows.Forms.GroupBox()
        Me.rdoOnlineOrderRoundDown = New System.Windows.Forms.RadioButton()
        Me.rdoOnlineOrderRoundUp = New System.Windows.Forms.RadioButton()
        Me.btnExsl = New System.Windows.Forms.Button()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnUpdateReorder = New System.Windows.Forms.Button()
        Me.btnOnlineOrder = New System.Windows.Forms.Button()
        Me.btnAddToShortage = New System.Windows.Forms.Button()
        Me.pnlHeader.SuspendLayout()
        Me.pnlFilters.SuspendLayout()
        CType(Me.nudCoverageDays, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudSalesDays, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvReorder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        Me.grpOnlineOrderQtyRounding.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlHeader.BackColor = System.Drawing.Color.DarkSlateGray
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Location = New System.Drawing.Point(12, 12)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(1546, 44)
        Me.pnlHeader.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1546, 44)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "أصناف حد الطلب حسب البيع"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlFilters
        '
        Me.pnlFilters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFilters.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlFilters.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFilters.Controls.Add(Me.Button1)
        Me.pnlFilters.Controls.Add(Me.chkRoundRequiredQty)
        Me.pnlFilters.Controls.Add(Me.chkOnlyEnough)
        Me.pnlFilters.Controls.Add(Me.chkOnlyShortage)
        Me.pnlFilters.Controls.Add(Me.btnReset)
        Me.pnlFilters.Controls.Add(Me.btnSearch)
        Me.pnlFilters.Controls.Add(Me.txtSearch)
        Me.pnlFilters.Controls.Add(Me.lblSearch)
        Me.pnlFilters.Controls.Add(Me.cmbCategoryFilter)
        Me.pnlFilters.Controls.Add(Me.lblCategoryFilter)
        Me.pnlFilters.Controls.Add(Me.txtSupplier)
        Me.pnlFilters.Controls.Add(Me.lblSupplier)
        Me.pnlFilters.Controls.Add(Me.cmbWarehouse)
        Me.pnlFilters.Controls.Add(Me.lblWarehouse)
        Me.pnlFilters.Controls.Add(Me.nudCoverageDays)
        Me.pnlFilters.Controls.Add(Me.lblCoverageDays)
        Me.pnlFilters.Controls.Add(Me.nudSalesDays)
        Me.pnlFilters.Controls.Add(Me.lblSalesDays)
        Me.pnlFilters.Controls.Add(Me.dtpAsOf)
        Me.pnlFilters.Controls.Add(Me.lblAsOf)
        Me.pnlFilters.Location = New System.Drawing.Point(12, 62)
        Me.pnlFilters.Name = "pnlFilters"
        Me.pnlFilters.Size = New System.Drawing.Size(1546, 105)
        Me.pnlFilters.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.BackColor = System.Drawing.Color.MediumSeaGreen
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Button1.ForeColor = System.Drawing.Color.White
        Me.Button1.Location = New System.Drawing.Point(15, 60)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(95, 35)
        Me.Button1.TabIndex = 19
        Me.Button1.Text = "تحديد الكل"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'chkRoundRequiredQty
        '
        Me.chkRoundRequiredQty.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkRoundRequiredQty.AutoSize = True
        Me.chkRoundRequiredQty.Checked = True
        Me.chkRoundRequiredQty.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRoundRequiredQty.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.chkRoundRequiredQty.Location = New System.Drawing.Point(329, 74)
        Me.chkRoundRequiredQty.Name = "chkRoundRequiredQty"
        Me.chkRoundRequiredQty.Size = New System.Drawing.Size(185, 22)
        Me.chkRoundRequiredQty.TabIndex = 18
        Me.chkRoundRequiredQty.Text = "تقريب الكمية المطلوبة"
        Me.chkRoundRequiredQty.UseVisualStyleBackColor = True
        '
        'chkOnlyEnough
        '
        Me.chkOnlyEnough.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkOnlyEnough.AutoSize = True
        Me.chkOnlyEnough.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.chkOnlyEnough.ForeColor = System.Drawing.Color.DarkGreen
        Me.chkOnlyEnough.Location = New System.Drawing.Point(520, 73)
        Me.chkOnlyEnough.Name = "chkOnlyEnough"
        Me.chkOnlyEnough.Size = New System.Drawing.Size(270, 22)
        Me.chkOnlyEnough.TabIndex = 17
        Me.chkOnlyEnough.Text = "عرض الأصناف التي يغطي مخزونها"
        Me.chkOnlyEnough.UseVisualStyleBackColor = True
        '
        'chkOnlyShortage
        '
        Me.chkOnlyShortage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkOnlyShortage.AutoSize = True
        Me.chkOnlyShortage.Checked = True
        Me.chkOnlyShortage.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOnlyShortage.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.chkOnlyShortage.ForeColor = System.Drawing.Color.Firebrick
        Me.chkOnlyShortage.Location = New System.Drawing.Point(796, 73)
        Me.chkOnlyShortage.Name = "chkOnlyShortage"
        Me.chkOnlyShortage.Size = New System.Drawing.Size(296, 22)
        Me.chkOnlyShortage.TabIndex = 16
        Me.chkOnlyShortage.Text = "عرض الأصناف التي لا تكفي لهذه المدة"
        Me.chkOnlyShortage.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReset.BackColor = System.Drawing.Color.Firebrick
        Me.btnReset.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnReset.ForeColor = System.Drawing.Color.White
        Me.btnReset.Location = New System.Drawing.Point(127, 60)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(95, 35)
        Me.btnReset.TabIndex = 15
        Me.btnReset.Text = "إعادة تعيين"
        Me.btnReset.UseVisualStyleBackColor = False
        '
        'btnSearch
        '
        Me.btnSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch.BackColor = System.Drawing.Color.RoyalBlue
        Me.btnSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnSearch.ForeColor = System.Drawing.Color.White
        Me.btnSearch.Location = New System.Drawing.Point(228, 60)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(95, 35)
        Me.btnSearch.TabIndex = 14
        Me.btnSearch.Text = "بحث"
        Me.btnSearch.UseVisualStyleBackColor = False
        '
        'txtSearch
        '
        Me.txtSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSearch.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtSearch.Location = New System.Drawing.Point(49, 23)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(338, 26)
        Me.txtSearch.TabIndex = 13
        Me.txtSearch.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblSearch
        '
        Me.lblSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSearch.AutoSize = True
        Me.lblSearch.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblSearch.Location = New System.Drawing.Point(393, 28)
        Me.lblSearch.Name = "lblSearch"
        Me.lblSearch.Size = New System.Drawing.Size(107, 18)
        Me.lblSearch.TabIndex = 12
        Me.lblSearch.Text = "بحث اسم/كود"
        '
        'cmbCategoryFilter
        '
        Me.cmbCategoryFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCategoryFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCategoryFilter.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.cmbCategoryFilter.FormattingEnabled = True
        Me.cmbCategoryFilter.Location = New System.Drawing.Point(506, 24)
        Me.cmbCategoryFilter.Name = "cmbCategoryFilter"
        Me.cmbCategoryFilter.Size = New System.Drawing.Size(191, 26)
        Me.cmbCategoryFilter.TabIndex = 11
        '
        'lblCategoryFilter
        '
        Me.lblCategoryFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCategoryFilter.AutoSize = True
        Me.lblCategoryFilter.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblCategoryFilter.Location = New System.Drawing.Point(703, 28)
        Me.lblCategoryFilter.Name = "lblCategoryFilter"
        Me.lblCategoryFilter.Size = New System.Drawing.Size(81, 18)
        Me.lblCategoryFilter.TabIndex = 10
        Me.lblCategoryFilter.Text = "نوع الصنف"
        '
        'txtSupplier
        '
        Me.txtSupplier.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSupplier.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtSupplier.Location = New System.Drawing.Point(796, 24)
        Me.txtSupplier.Name = "txtSupplier"
        Me.txtSupplier.Size = New System.Drawing.Size(191, 26)
        Me.txtSupplier.TabIndex = 9
        Me.txtSupplier.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblSupplier
        '
        Me.lblSupplier.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSupplier.AutoSize = True
        Me.lblSupplier.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblSupplier.Location = New System.Drawing.Point(993, 28)
        Me.lblSupplier.Name = "lblSupplier"
        Me.lblSupplier.Size = New System.Drawing.Size(50, 18)
        Me.lblSupplier.TabIndex = 8
        Me.lblSupplier.Text = "المورد"
        '
        'cmbWarehouse
        '
        Me.cmbWarehouse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbWarehouse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWarehouse.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.cmbWarehouse.FormattingEnabled = True
        Me.cmbWarehouse.Location = New System.Drawing.Point(1089, 23)
        Me.cmbWarehouse.Name = "cmbWarehouse"
        Me.cmbWarehouse.Size = New System.Drawing.Size(184, 26)
        Me.cmbWarehouse.TabIndex = 7
        '
        'lblWarehouse
        '
        Me.lblWarehouse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarehouse.AutoSize = True
        Me.lblWarehouse.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblWarehouse.Location = New System.Drawing.Point(1279, 27)
        Me.lblWarehouse.Name = "lblWarehouse"
        Me.lblWarehouse.Size = New System.Drawing.Size(58, 18)
        Me.lblWarehouse.TabIndex = 6
        Me.lblWarehouse.Text = "المخزن"
        '
        'nudCoverageDays
        '
        Me.nudCoverageDays.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudCoverageDays.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.nudCoverageDays.Location = New System.Drawing.Point(1351, 69)
        Me.nudCoverageDays.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        Me.nudCoverageDays.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudCoverageDays.Name = "nudCoverageDays"
        Me.nudCoverageDays.Size = New System.Drawing.Size(72, 26)
        Me.nudCoverageDays.TabIndex = 5
        Me.nudCoverageDays.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudCoverageDays.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'lblCoverageDays
        '
        Me.lblCoverageDays.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCoverageDays.AutoSize = True
        Me.lblCoverageDays.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblCoverageDays.Location = New System.Drawing.Point(1429, 73)
        Me.lblCoverageDays.Name = "lblCoverageDays"
        Me.lblCoverageDays.Size = New System.Drawing.Size(111, 18)
        Me.lblCoverageDays.TabIndex = 4
        Me.lblCoverageDays.Text = "تكفي لمدة يوم"
        '
        'nudSalesDays
        '
        Me.nudSalesDays.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudSalesDays.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.nudSalesDays.Location = New System.Drawing.Point(1351, 24)
        Me.nudSalesDays.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        Me.nudSalesDays.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudSalesDays.Name = "nudSalesDays"
        Me.nudSalesDays.Size = New System.Drawing.Size(72, 26)
        Me.nudSalesDays.TabIndex = 3
        Me.nudSalesDays.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudSalesDays.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'lblSalesDays
        '
        Me.lblSalesDays.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSalesDays.AutoSize = True
        Me.lblSalesDays.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblSalesDays.Location = New System.Drawing.Point(1429, 28)
        Me.lblSalesDays.Name = "lblSalesDays"
        Me.lblSalesDays.Size = New System.Drawing.Size(110, 18)
        Me.lblSalesDays.TabIndex = 2
        Me.lblSalesDays.Text = "معدل بيع خلال"
        '
        'dtpAsOf
        '
        Me.dtpAsOf.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpAsOf.CustomFormat = "dd/MM/yyyy"
        Me.dtpAsOf.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.dtpAsOf.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpAsOf.Location = New System.Drawing.Point(1103, 69)
        Me.dtpAsOf.Name = "dtpAsOf"
        Me.dtpAsOf.Size = New System.Drawing.Size(145, 26)
        Me.dtpAsOf.TabIndex = 1
        '
        'lblAsOf
        '
        Me.lblAsOf.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAsOf.AutoSize = True
        Me.lblAsOf.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblAsOf.Location = New System.Drawing.Point(1254, 73)
        Me.lblAsOf.Name = "lblAsOf"
        Me.lblAsOf.Size = New System.Drawing.Size(91, 18)
        Me.lblAsOf.TabIndex = 0
        Me.lblAsOf.Text = "الرصيد حتى"
        '
        'dgvReorder
        '
        Me.dgvReorder.AllowUserToAddRows = False
        Me.dgvReorder.AllowUserToDeleteRows = False
        Me.dgvReorder.AllowUserToOrderColumns = True
        Me.dgvReorder.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvReorder.BackgroundColor = System.Drawing.Color.White
        Me.dgvReorder.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvReorder.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvReorder.ColumnHeadersHeight = 38
        Me.dgvReorder.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvReorder.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSelect, Me.colProductCode, Me.colInternationalBarcode, Me.colProductName, Me.colSellingPrice, Me.colPurchasePrice, Me.colProfit, Me.colSalesQty, Me.colAvgSalesRate, Me.colIssueQty, Me.colRequiredQty, Me.colCurrentQty, Me.colReorderPoint, Me.colCoverDays, Me.colUnitName, Me.colCompanyName, Me.colSupplierName, Me.colProductID})
        Me.dgvReorder.EnableHeadersVisualStyles = False
        Me.dgvReorder.GridColor = System.Drawing.Color.Silver
        Me.dgvReorder.Location = New System.Drawing.Point(12, 164)
        Me.dgvReorder.MultiSelect = False
        Me.dgvReorder.Name = "dgvReorder"
        Me.dgvReorder.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvReorder.RowHeadersVisible = False
        Me.dgvReorder.RowHeadersWidth = 51
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.dgvReorder.RowsDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvReorder.RowTemplate.Height = 30
        Me.dgvReorder.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvReorder.Size = New System.Drawing.Size(1546, 457)
        Me.dgvReorder.TabIndex = 2
        '
        'colSelect
        '
        Me.colSelect.HeaderText = ""
        Me.colSelect.MinimumWidth = 6
        Me.colSelect.Name = "colSelect"
        Me.colSelect.Width = 35
        '
        'colProductCode
        '
        Me.colProductCode.HeaderText = "الكود"
        Me.colProductCode.MinimumWidth = 6
        Me.colProductCode.Name = "colProductCode"
        Me.colProductCode.ReadOnly = True
        Me.colProductCode.Width = 85
        '
        'colInternationalBarcode
        '
        Me.colInternationalBarcode.HeaderText = "الباركود الدولي"
        Me.colInternationalBarcode.MinimumWidth = 6
        Me.colInternationalBarcode.Name = "colInternationalBarcode"
        Me.colInternationalBarcode.ReadOnly = True
        Me.colInternationalBarcode.Width = 130
        '
        'colProductName
        '
        Me.colProductName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colProductName.HeaderText = "اسم الصنف"
        Me.colProductName.MinimumWidth = 6
        Me.colProductName.Name = "colProductName"
        Me.colProductName.ReadOnly = True
        '
        'colSellingPrice
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.Format = "0.00"
        Me.colSellingPrice.DefaultCellStyle = DataGridViewCellStyle3
        Me.colSellingPrice.HeaderText = "البيع"
        Me.colSellingPrice.MinimumWidth = 6
        Me.colSellingPrice.Name = "colSellingPrice"
        Me.colSellingPrice.ReadOnly = True
        Me.colSellingPrice.Width = 80
        '
        'colPurchasePrice
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle4.Format = "0.00"
        Me.colPurchasePrice.DefaultCellStyle = DataGridViewCellStyle4
        Me.colPurchasePrice.HeaderText = "الشراء"
        Me.colPurchasePrice.MinimumWidth = 6
        Me.colPurchasePrice.Name = "colPurchasePrice"
        Me.colPurchasePrice.ReadOnly = True
        Me.colPurchasePrice.Width = 80
        '
        'colProfit
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.Format = "0.00"
        Me.colProfit.DefaultCellStyle = DataGridViewCellStyle5
        Me.colProfit.HeaderText = "هامش ربح"
        Me.colProfit.MinimumWidth = 6
        Me.colProfit.Name = "colProfit"
        Me.colProfit.ReadOnly = True
        Me.colProfit.Width = 90
        '
        'colSalesQty
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle6.Format = "0.00"
        Me.colSalesQty.DefaultCellStyle = DataGridViewCellStyle6
        Me.colSalesQty.HeaderText = "مبيعات الفترة"
        Me.colSalesQty.MinimumWidth = 6
        Me.colSalesQty.Name = "colSalesQty"
        Me.colSalesQty.ReadOnly = True
        Me.colSalesQty.Width = 95
        '
        'colAvgSalesRate
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle7.Format = "0.00"
        Me.colAvgSalesRate.DefaultCellStyle = DataGridViewCellStyle7
        Me.colAvgSalesRate.HeaderText = "معدل البيع"
        Me.colAvgSalesRate.MinimumWidth = 6
        Me.colAvgSalesRate.Name = "colAvgSalesRate"
        Me.colAvgSalesRate.ReadOnly = True
        Me.colAvgSalesRate.Width = 90
        '
        'colIssueQty
        '
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle8.Format = "0.00"
        Me.colIssueQty.DefaultCellStyle = DataGridViewCellStyle8
        Me.colIssueQty.HeaderText = "أذون صرف"
        Me.colIssueQty.MinimumWidth = 6
        Me.colIssueQty.Name = "colIssueQty"
        Me.colIssueQty.ReadOnly = True
        Me.colIssueQty.Width = 80
        '
        'colRequiredQty
        '
        Me.colRequiredQty.HeaderText = "الكمية المطلوبة"
        Me.colRequiredQty.MinimumWidth = 6
        Me.colRequiredQty.Name = "colRequiredQty"
        Me.colRequiredQty.ReadOnly = True
        Me.colRequiredQty.Width = 90
        '
        'colCurrentQty
        '
        Me.colCurrentQty.HeaderText = "الرصيد الحالي"
        Me.colCurrentQty.MinimumWidth = 6
        Me.colCurrentQty.Name = "colCurrentQty"
        Me.colCurrentQty.ReadOnly = True
        Me.colCurrentQty.Width = 90
        '
        'colReorderPoint
        '
        Me.colReorderPoint.HeaderText = "حد الطلب"
        Me.colReorderPoint.MinimumWidth = 6
        Me.colReorderPoint.Name = "colReorderPoint"
        Me.colReorderPoint.ReadOnly = True
        Me.colReorderPoint.Width = 80
        '
        'colCoverDays
        '
        Me.colCoverDays.HeaderText = "يغطي لأيام"
        Me.colCoverDays.MinimumWidth = 6
        Me.colCoverDays.Name = "colCoverDays"
        Me.colCoverDays.ReadOnly = True
        Me.colCoverDays.Width = 80
        '
        'colUnitName
        '
        Me.colUnitName.HeaderText = "الوحدة"
        Me.colUnitName.MinimumWidth = 6
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.ReadOnly = True
        Me.colUnitName.Width = 80
        '
        'colCompanyName
        '
        Me.colCompanyName.HeaderText = "الشركة"
        Me.colCompanyName.MinimumWidth = 6
        Me.colCompanyName.Name = "colCompanyName"
        Me.colCompanyName.ReadOnly = True
        Me.colCompanyName.Width = 110
        '
        'colSupplierName
        '
        Me.colSupplierName.HeaderText = "المورد"
        Me.colSupplierName.MinimumWidth = 6
        Me.colSupplierName.Name = "colSupplierName"
        Me.colSupplierName.ReadOnly = True
        Me.colSupplierName.Width = 120
        '
        'colProductID
        '
        Me.colProductID.HeaderText = "PID"
        Me.colProductID.MinimumWidth = 6
        Me.colProductID.Name = "colProductID"
        Me.colProductID.ReadOnly = True
        Me.colProductID.Visible = False
        Me.colProductID.Width = 125
        '
        'pnlFooter
        '
        Me.pnlFooter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFooter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFooter.Controls.Add(Me.Button3)
        Me.pnlFooter.Controls.Add(Me.Button2)
        Me.pnlFooter.Controls.Add(Me.grpOnlineOrderQtyRounding)
        Me.pnlFooter.Controls.Add(Me.btnExsl)
        Me.pnlFooter.Controls.Add(Me.lblCount)
        Me.pnlFooter.Controls.Add(Me.btnClose)
        Me.pnlFooter.Controls.Add(Me.btnPrint)
        Me.pnlFooter.Controls.Add(Me.btnUpdateReorder)
        Me.pnlFooter.Controls.Add(Me.btnOnlineOrder)
        Me.pnlFooter.Controls.Add(Me.btnAddToShortage)
        Me.pnlFooter.Location = New System.Drawing.Point(12, 627)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Size = New System.Drawing.Size(1546, 52)
        Me.pnlFooter.TabIndex = 3
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.BackColor = System.Drawing.Color.RoyalBlue
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Button3.ForeColor = System.Drawing.Color.Black
        Me.Button3.Location = New System.Drawing.Point(419, 10)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(130, 31)
        Me.Button3.TabIndex = 8
        Me.Button3.Text = "طلب ابن سينا"
        Me.Button3.UseVisualStyleBackColor = False
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.BackColor = System.Drawing.Color.SpringGreen
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Button2.ForeColor = System.Drawing.Color.Black
        Me.Button2.Location = New System.Drawing.Point(555, 10)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(130, 31)
        Me.Button2.TabIndex = 7
        Me.Button2.Text = "طلب واتس اب"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'grpOnlineOrderQtyRounding
        '
        Me.grpOnlineOrderQtyRounding.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpOnlineOrderQtyRounding.Controls.Add(Me.rdoOnlineOrderRoundDown)
        Me.grpOnlineOrderQtyRounding.Controls.Add(Me.rdoOnlineOrderRoundUp)
        Me.grpOnlineOrderQtyRounding.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.grpOnlineOrderQtyRounding.Location = New System.Drawing.Point(127, 2)
        Me.grpOnlineOrderQtyRounding.Name = "grpOnlineOrderQtyRounding"
        Me.grpOnlineOrderQtyRounding.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.grpOnlineOrderQtyRounding.Size = New System.Drawing.Size(279, 45)
        Me.grpOnlineOrderQtyRounding.TabIndex = 6
        Me.grpOnlineOrderQtyRounding.TabStop = False
        Me.grpOnlineOrderQtyRounding.Text = "تقريب كمية الطلب أون لاين"
        '
        'rdoOnlineOrderRoundDown
        '
        Me.rdoOnlineOrderRoundDown.AutoSize = True
        Me.rdoOnlineOrderRoundDown.Location = New System.Drawing.Point(25, 18)
        Me.rdoOnlineOrderRoundDown.Name = "rdoOnlineOrderRoundDown"
        Me.rdoOnlineOrderRoundDown.Size = New System.Drawing.Size(132, 21)
        Me.rdoOnlineOrderRoundDown.TabIndex = 1
        Me.rdoOnlineOrderRoundDown.Text = "لأسفل: 1.4 > 1"
        Me.rdoOnlineOrderRoundDown.UseVisualStyleBackColor = True
        '
        'rdoOnlineOrderRoundUp
        '
        Me.rdoOnlineOrderRoundUp.AutoSize = True
        Me.rdoOnlineOrderRoundUp.Checked = True
        Me.rdoOnlineOrderRoundUp.Location = New System.Drawing.Point(146, 18)
        Me.rdoOnlineOrderRoundUp.Name = "rdoOnlineOrderRoundUp"
        Me.rdoOnlineOrderRoundUp.Size = New System.Drawing.Size(128, 21)
        Me.rdoOnlineOrderRoundUp.TabIndex = 0
        Me.rdoOnlineOrderRoundUp.TabStop = True
        Me.rdoOnlineOrderRoundUp.Text = "لأعلى: 1.6 > 2"
        Me.rdoOnlineOrderRoundUp.UseVisualStyleBackColor = True
        '
        'btnExsl
        '
        Me.btnExsl.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExsl.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnExsl.Location = New System.Drawing.Point(1186, 10)
        Me.btnExsl.Name = "btnExsl"
        Me.btnExsl.Size = New System.Drawing.Size(111, 31)
        Me.btnExsl.TabIndex = 5
        Me.btnExsl.Text = "XLS"
        Me.btnExsl.UseVisualStyleBackColor = True
        '
        'lblCount
        '
        Me.lblCount.AutoSize = True
        Me.lblCount.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblCount.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblCount.Location = New System.Drawing.Point(15, 16)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(112, 18)
        Me.lblCount.TabIndex = 4
        Me.lblCount.Text = "عدد الأصناف: 0"
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnClose.Location = New System.Drawing.Point(1420, 10)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(111, 31)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrint.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnPrint.Location = New System.Drawing.Point(1303, 10)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(111, 31)
        Me.btnPrint.TabIndex = 2
        Me.btnPrint.Text = "طباعة"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'btnUpdateReorder
        '
        Me.btnUpdateReorder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUpdateReorder.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnUpdateReorder.Location = New System.Drawing.Point(1018, 10)
        Me.btnUpdateReorder.Name = "btnUpdateReorder"
        Me.btnUpdateReorder.Size = New System.Drawing.Size(162, 31)
        Me.btnUpdateReorder.TabIndex = 1
        Me.btnUpdateReorder.Text = "تحديث حد الطلب"
        Me.btnUpdateReorder.UseVisualStyleBackColor = True
        '
        'btnOnlineOrder
        '
        Me.btnOnlineOrder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOnlineOrder.BackColor = System.Drawing.Color.DarkOrange
        Me.btnOnlineOrder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOnlineOrder.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnOnlineOrder.ForeColor = System.Drawing.Color.White
        Me.btnOnlineOrder.Location = New System.Drawing.Point(691, 10)
        Me.btnOnlineOrder.Name = "btnOnlineOrder"
        Me.btnOnlineOrder.Size = New System.Drawing.Size(130, 31)
        Me.btnOnlineOrder.TabIndex = 0
        Me.btnOnlineOrder.Text = "طلب اون لاين"
        Me.btnOnlineOrder.UseVisualStyleBackColor = False
        '
        'btnAddToShortage
        '
        Me.btnAddToShortage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddToShortage.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnAddToShortage.Location = New System.Drawing.Point(827, 10)
        Me.btnAddToShortage.Name = "btnAddToShortage"
        Me.btnAddToShortage.Size = New System.Drawing.Size(185, 31)
        Me.btnAddToShortage.TabIndex = 1
        Me.btnAddToShortage.Text = "إلى كشكول النواقص"
        Me.btnAddToShortage.UseVisualStyleBackColor = True
        '
        'frmSalesBasedReorder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1570, 691)
        Me.Controls.Add(Me.pnlFooter)
        Me.Controls.Add(Me.dgvReorder)
        Me.Controls.Add(Me.pnlFilters)
        Me.Controls.Add(Me.pnlHeader)
        Me.Name = "frmSalesBasedReorder"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "أصناف حد الطلب حسب البيع"
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlFilters.ResumeLayout(False)
        Me.pnlFilters.PerformLayout()
        CType(Me.nudCoverageDays, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudSalesDays, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvReorder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlFooter.PerformLayout()
        Me.grpOnlineOrderQtyRounding.ResumeLayout(False)
        Me.grpOnlineOrderQtyRounding.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class

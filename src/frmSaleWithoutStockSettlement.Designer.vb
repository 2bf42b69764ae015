<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSaleWithoutStockSettlement
    Inherits System.Windows.Forms.Form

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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblSubtitle = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlFilters = New System.Windows.Forms.Panel()
        Me.lblWarehouse = New System.Windows.Forms.Label()
        Me.cmbWarehouse = New System.Windows.Forms.ComboBox()
        Me.chkPeriod = New System.Windows.Forms.CheckBox()
        Me.dtpDateFrom = New System.Windows.Forms.DateTimePicker()
        Me.lblDateTo = New System.Windows.Forms.Label()
        Me.dtpDateTo = New System.Windows.Forms.DateTimePicker()
        Me.lblProductCode = New System.Windows.Forms.Label()
        Me.txtProductCode = New System.Windows.Forms.TextBox()
        Me.btnProductPicker = New System.Windows.Forms.Button()
        Me.chkOnlyWithBalance = New System.Windows.Forms.CheckBox()
        Me.chkShowSettled = New System.Windows.Forms.CheckBox()
        Me.chkSelectAll = New System.Windows.Forms.CheckBox()
        Me.btnSettle = New System.Windows.Forms.Button()
        Me.btnExportExcel = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.pnlSummary = New System.Windows.Forms.Panel()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.pnlRemainingCard = New System.Windows.Forms.Panel()
        Me.lblRemainingCaption = New System.Windows.Forms.Label()
        Me.lblRemainingValue = New System.Windows.Forms.Label()
        Me.pnlWaitingCard = New System.Windows.Forms.Panel()
        Me.lblWaitingCaption = New System.Windows.Forms.Label()
        Me.lblWaitingValue = New System.Windows.Forms.Label()
        Me.pnlReadyCard = New System.Windows.Forms.Panel()
        Me.lblReadyCaption = New System.Windows.Forms.Label()
        Me.lblReadyValue = New System.Windows.Forms.Label()
        Me.pnlCountCard = New System.Windows.Forms.Panel()
        Me.lblCountCaption = New System.Windows.Forms.Label()
        Me.lblCountValue = New System.Windows.Forms.Label()
        Me.pnlGrid = New System.Windows.Forms.Panel()
        Me.dgvItems = New System.Windows.Forms.DataGridView()
        Me.colSelect = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colInvoiceNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSaleDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colWarehouse = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colExpiry = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSoldQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRemainingQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCurrentBalance = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEstimatedCost = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSellingPrice = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSoldBy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colWarehouseID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlHeader.SuspendLayout()
        Me.pnlFilters.SuspendLayout()
        Me.pnlSummary.SuspendLayout()
        Me.pnlRemainingCard.SuspendLayout()
        Me.pnlWaitingCard.SuspendLayout()
        Me.pnlReadyCard.SuspendLayout()
        Me.pnlCountCard.SuspendLayout()
        Me.pnlGrid.SuspendLayout()
        CType(Me.dgvItems, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.pnlHeader.Size = New System.Drawing.Size(1484, 88)
        Me.pnlHeader.TabIndex = 0
        '
        'lblSubtitle
        '
        Me.lblSubtitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblSubtitle.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSubtitle.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblSubtitle.Location = New System.Drawing.Point(0, 50)
        Me.lblSubtitle.Name = "lblSubtitle"
        Me.lblSubtitle.Size = New System.Drawing.Size(1484, 24)
        Me.lblSubtitle.TabIndex = 1
        Me.lblSubtitle.Text = "تسوية الكميات المباعة بدون رصيد على الصلاحية والتكلفة الفعلية — الأزرق له رصيد و" & _
    "يمكن تسويته، الأحمر رصيده صفر"
        Me.lblSubtitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1484, 50)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "تسوية أصناف مباعة بدون رصيد"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlFilters
        '
        Me.pnlFilters.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlFilters.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFilters.Controls.Add(Me.lblWarehouse)
        Me.pnlFilters.Controls.Add(Me.cmbWarehouse)
        Me.pnlFilters.Controls.Add(Me.chkPeriod)
        Me.pnlFilters.Controls.Add(Me.dtpDateFrom)
        Me.pnlFilters.Controls.Add(Me.lblDateTo)
        Me.pnlFilters.Controls.Add(Me.dtpDateTo)
        Me.pnlFilters.Controls.Add(Me.lblProductCode)
        Me.pnlFilters.Controls.Add(Me.txtProductCode)
        Me.pnlFilters.Controls.Add(Me.btnProductPicker)
        Me.pnlFilters.Controls.Add(Me.chkOnlyWithBalance)
        Me.pnlFilters.Controls.Add(Me.chkShowSettled)
        Me.pnlFilters.Controls.Add(Me.chkSelectAll)
        Me.pnlFilters.Controls.Add(Me.btnSettle)
        Me.pnlFilters.Controls.Add(Me.btnExportExcel)
        Me.pnlFilters.Controls.Add(Me.btnReset)
        Me.pnlFilters.Controls.Add(Me.btnSearch)
        Me.pnlFilters.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFilters.Location = New System.Drawing.Point(0, 88)
        Me.pnlFilters.Name = "pnlFilters"
        Me.pnlFilters.Size = New System.Drawing.Size(1484, 110)
        Me.pnlFilters.TabIndex = 1
        '
        'lblWarehouse
        '
        Me.lblWarehouse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarehouse.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblWarehouse.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblWarehouse.Location = New System.Drawing.Point(1279, 22)
        Me.lblWarehouse.Name = "lblWarehouse"
        Me.lblWarehouse.Size = New System.Drawing.Size(126, 25)
        Me.lblWarehouse.TabIndex = 20
        Me.lblWarehouse.Text = "المخزن"
        Me.lblWarehouse.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbWarehouse
        '
        Me.cmbWarehouse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbWarehouse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWarehouse.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cmbWarehouse.FormattingEnabled = True
        Me.cmbWarehouse.Location = New System.Drawing.Point(1063, 20)
        Me.cmbWarehouse.Name = "cmbWarehouse"
        Me.cmbWarehouse.Size = New System.Drawing.Size(210, 29)
        Me.cmbWarehouse.TabIndex = 0
        '
        'chkPeriod
        '
        Me.chkPeriod.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkPeriod.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.chkPeriod.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.chkPeriod.Location = New System.Drawing.Point(945, 22)
        Me.chkPeriod.Name = "chkPeriod"
        Me.chkPeriod.Size = New System.Drawing.Size(110, 25)
        Me.chkPeriod.TabIndex = 1
        Me.chkPeriod.Text = "الفترة من"
        Me.chkPeriod.UseVisualStyleBackColor = True
        '
        'dtpDateFrom
        '
        Me.dtpDateFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpDateFrom.CustomFormat = "dd/MM/yyyy"
        Me.dtpDateFrom.Enabled = False
        Me.dtpDateFrom.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.dtpDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateFrom.Location = New System.Drawing.Point(790, 21)
        Me.dtpDateFrom.Name = "dtpDateFrom"
        Me.dtpDateFrom.Size = New System.Drawing.Size(150, 28)
        Me.dtpDateFrom.TabIndex = 2
        '
        'lblDateTo
        '
        Me.lblDateTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDateTo.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblDateTo.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblDateTo.Location = New System.Drawing.Point(740, 22)
        Me.lblDateTo.Name = "lblDateTo"
        Me.lblDateTo.Size = New System.Drawing.Size(45, 25)
        Me.lblDateTo.TabIndex = 21
        Me.lblDateTo.Text = "إلى"
        Me.lblDateTo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtpDateTo
        '
        Me.dtpDateTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpDateTo.CustomFormat = "dd/MM/yyyy"
        Me.dtpDateTo.Enabled = False
        Me.dtpDateTo.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.dtpDateTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateTo.Location = New System.Drawing.Point(585, 21)
        Me.dtpDateTo.Name = "dtpDateTo"
        Me.dtpDateTo.Size = New System.Drawing.Size(150, 28)
        Me.dtpDateTo.TabIndex = 3
        '
        'lblProductCode
        '
        Me.lblProductCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProductCode.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblProductCode.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblProductCode.Location = New System.Drawing.Point(1279, 68)
        Me.lblProductCode.Name = "lblProductCode"
        Me.lblProductCode.Size = New System.Drawing.Size(126, 25)
        Me.lblProductCode.TabIndex = 22
        Me.lblProductCode.Text = "كود الصنف"
        Me.lblProductCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtProductCode
        '
        Me.txtProductCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProductCode.BackColor = System.Drawing.Color.White
        Me.txtProductCode.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.txtProductCode.Location = New System.Drawing.Point(1083, 67)
        Me.txtProductCode.Name = "txtProductCode"
        Me.txtProductCode.Size = New System.Drawing.Size(190, 28)
        Me.txtProductCode.TabIndex = 4
        Me.txtProductCode.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btnProductPicker
        '
        Me.btnProductPicker.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnProductPicker.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnProductPicker.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnProductPicker.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnProductPicker.ForeColor = System.Drawing.Color.White
        Me.btnProductPicker.Location = New System.Drawing.Point(1040, 67)
        Me.btnProductPicker.Name = "btnProductPicker"
        Me.btnProductPicker.Size = New System.Drawing.Size(38, 28)
        Me.btnProductPicker.TabIndex = 5
        Me.btnProductPicker.Text = "..."
        Me.btnProductPicker.UseVisualStyleBackColor = False
        '
        'chkOnlyWithBalance
        '
        Me.chkOnlyWithBalance.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkOnlyWithBalance.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.chkOnlyWithBalance.Location = New System.Drawing.Point(860, 68)
        Me.chkOnlyWithBalance.Name = "chkOnlyWithBalance"
        Me.chkOnlyWithBalance.Size = New System.Drawing.Size(175, 25)
        Me.chkOnlyWithBalance.TabIndex = 6
        Me.chkOnlyWithBalance.Text = "أصناف لها رصيد فقط"
        Me.chkOnlyWithBalance.UseVisualStyleBackColor = True
        '
        'chkShowSettled
        '
        Me.chkShowSettled.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkShowSettled.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.chkShowSettled.Location = New System.Drawing.Point(703, 68)
        Me.chkShowSettled.Name = "chkShowSettled"
        Me.chkShowSettled.Size = New System.Drawing.Size(152, 25)
        Me.chkShowSettled.TabIndex = 7
        Me.chkShowSettled.Text = "عرض المسوّى"
        Me.chkShowSettled.UseVisualStyleBackColor = True
        '
        'chkSelectAll
        '
        Me.chkSelectAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSelectAll.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.chkSelectAll.Location = New System.Drawing.Point(578, 68)
        Me.chkSelectAll.Name = "chkSelectAll"
        Me.chkSelectAll.Size = New System.Drawing.Size(122, 25)
        Me.chkSelectAll.TabIndex = 8
        Me.chkSelectAll.Text = "تحديد الكل"
        Me.chkSelectAll.UseVisualStyleBackColor = True
        '
        'btnSettle
        '
        Me.btnSettle.BackColor = System.Drawing.Color.RoyalBlue
        Me.btnSettle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSettle.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnSettle.ForeColor = System.Drawing.Color.White
        Me.btnSettle.Location = New System.Drawing.Point(20, 23)
        Me.btnSettle.Name = "btnSettle"
        Me.btnSettle.Size = New System.Drawing.Size(135, 72)
        Me.btnSettle.TabIndex = 12
        Me.btnSettle.Text = "تسوية المحدد"
        Me.btnSettle.UseVisualStyleBackColor = False
        '
        'btnExportExcel
        '
        Me.btnExportExcel.BackColor = System.Drawing.Color.ForestGreen
        Me.btnExportExcel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExportExcel.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnExportExcel.ForeColor = System.Drawing.Color.White
        Me.btnExportExcel.Location = New System.Drawing.Point(160, 23)
        Me.btnExportExcel.Name = "btnExportExcel"
        Me.btnExportExcel.Size = New System.Drawing.Size(135, 72)
        Me.btnExportExcel.TabIndex = 11
        Me.btnExportExcel.Text = "تصدير إلى إكسل"
        Me.btnExportExcel.UseVisualStyleBackColor = False
        '
        'btnReset
        '
        Me.btnReset.BackColor = System.Drawing.Color.Firebrick
        Me.btnReset.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnReset.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnReset.ForeColor = System.Drawing.Color.White
        Me.btnReset.Location = New System.Drawing.Point(300, 23)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(135, 72)
        Me.btnReset.TabIndex = 10
        Me.btnReset.Text = "إعادة تعيين"
        Me.btnReset.UseVisualStyleBackColor = False
        '
        'btnSearch
        '
        Me.btnSearch.BackColor = System.Drawing.Color.Goldenrod
        Me.btnSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSearch.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnSearch.ForeColor = System.Drawing.Color.Black
        Me.btnSearch.Location = New System.Drawing.Point(440, 23)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(135, 72)
        Me.btnSearch.TabIndex = 9
        Me.btnSearch.Text = "استرجاع الأصناف"
        Me.btnSearch.UseVisualStyleBackColor = False
        '
        'pnlSummary
        '
        Me.pnlSummary.BackColor = System.Drawing.Color.White
        Me.pnlSummary.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSummary.Controls.Add(Me.lblStatus)
        Me.pnlSummary.Controls.Add(Me.pnlRemainingCard)
        Me.pnlSummary.Controls.Add(Me.pnlWaitingCard)
        Me.pnlSummary.Controls.Add(Me.pnlReadyCard)
        Me.pnlSummary.Controls.Add(Me.pnlCountCard)
        Me.pnlSummary.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSummary.Location = New System.Drawing.Point(0, 198)
        Me.pnlSummary.Name = "pnlSummary"
        Me.pnlSummary.Size = New System.Drawing.Size(1484, 88)
        Me.pnlSummary.TabIndex = 2
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblStatus.ForeColor = System.Drawing.Color.DimGray
        Me.lblStatus.Location = New System.Drawing.Point(18, 54)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(610, 22)
        Me.lblStatus.TabIndex = 4
        Me.lblStatus.Text = "لم يتم استرجاع الأصناف بعد."
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlRemainingCard
        '
        Me.pnlRemainingCard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlRemainingCard.BackColor = System.Drawing.Color.FromArgb(CType(CType(254, Byte), Integer), CType(CType(249, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.pnlRemainingCard.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlRemainingCard.Controls.Add(Me.lblRemainingCaption)
        Me.pnlRemainingCard.Controls.Add(Me.lblRemainingValue)
        Me.pnlRemainingCard.Location = New System.Drawing.Point(649, 13)
        Me.pnlRemainingCard.Name = "pnlRemainingCard"
        Me.pnlRemainingCard.Size = New System.Drawing.Size(196, 59)
        Me.pnlRemainingCard.TabIndex = 3
        '
        'lblRemainingCaption
        '
        Me.lblRemainingCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblRemainingCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblRemainingCaption.ForeColor = System.Drawing.Color.DarkGoldenrod
        Me.lblRemainingCaption.Location = New System.Drawing.Point(0, 0)
        Me.lblRemainingCaption.Name = "lblRemainingCaption"
        Me.lblRemainingCaption.Size = New System.Drawing.Size(194, 24)
        Me.lblRemainingCaption.TabIndex = 1
        Me.lblRemainingCaption.Text = "الكمية غير المسوّاة (صغرى)"
        Me.lblRemainingCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblRemainingValue
        '
        Me.lblRemainingValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRemainingValue.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblRemainingValue.ForeColor = System.Drawing.Color.Black
        Me.lblRemainingValue.Location = New System.Drawing.Point(0, 0)
        Me.lblRemainingValue.Name = "lblRemainingValue"
        Me.lblRemainingValue.Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)
        Me.lblRemainingValue.Size = New System.Drawing.Size(194, 57)
        Me.lblRemainingValue.TabIndex = 0
        Me.lblRemainingValue.Text = "0"
        Me.lblRemainingValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlWaitingCard
        '
        Me.pnlWaitingCard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlWaitingCard.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.pnlWaitingCard.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlWaitingCard.Controls.Add(Me.lblWaitingCaption)
        Me.pnlWaitingCard.Controls.Add(Me.lblWaitingValue)
        Me.pnlWaitingCard.Location = New System.Drawing.Point(851, 13)
        Me.pnlWaitingCard.Name = "pnlWaitingCard"
        Me.pnlWaitingCard.Size = New System.Drawing.Size(196, 59)
        Me.pnlWaitingCard.TabIndex = 2
        '
        'lblWaitingCaption
        '
        Me.lblWaitingCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblWaitingCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblWaitingCaption.ForeColor = System.Drawing.Color.Firebrick
        Me.lblWaitingCaption.Location = New System.Drawing.Point(0, 0)
        Me.lblWaitingCaption.Name = "lblWaitingCaption"
        Me.lblWaitingCaption.Size = New System.Drawing.Size(194, 24)
        Me.lblWaitingCaption.TabIndex = 1
        Me.lblWaitingCaption.Text = "بانتظار رصيد"
        Me.lblWaitingCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblWaitingValue
        '
        Me.lblWaitingValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblWaitingValue.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblWaitingValue.ForeColor = System.Drawing.Color.Black
        Me.lblWaitingValue.Location = New System.Drawing.Point(0, 0)
        Me.lblWaitingValue.Name = "lblWaitingValue"
        Me.lblWaitingValue.Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)
        Me.lblWaitingValue.Size = New System.Drawing.Size(194, 57)
        Me.lblWaitingValue.TabIndex = 0
        Me.lblWaitingValue.Text = "0"
        Me.lblWaitingValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlReadyCard
        '
        Me.pnlReadyCard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlReadyCard.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.pnlReadyCard.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlReadyCard.Controls.Add(Me.lblReadyCaption)
        Me.pnlReadyCard.Controls.Add(Me.lblReadyValue)
        Me.pnlReadyCard.Location = New System.Drawing.Point(1053, 13)
        Me.pnlReadyCard.Name = "pnlReadyCard"
        Me.pnlReadyCard.Size = New System.Drawing.Size(196, 59)
        Me.pnlReadyCard.TabIndex = 1
        '
        'lblReadyCaption
        '
        Me.lblReadyCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblReadyCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblReadyCaption.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblReadyCaption.Location = New System.Drawing.Point(0, 0)
        Me.lblReadyCaption.Name = "lblReadyCaption"
        Me.lblReadyCaption.Size = New System.Drawing.Size(194, 24)
        Me.lblReadyCaption.TabIndex = 1
        Me.lblReadyCaption.Text = "قابل للتسوية"
        Me.lblReadyCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblReadyValue
        '
        Me.lblReadyValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblReadyValue.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblReadyValue.ForeColor = System.Drawing.Color.Black
        Me.lblReadyValue.Location = New System.Drawing.Point(0, 0)
        Me.lblReadyValue.Name = "lblReadyValue"
        Me.lblReadyValue.Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)
        Me.lblReadyValue.Size = New System.Drawing.Size(194, 57)
        Me.lblReadyValue.TabIndex = 0
        Me.lblReadyValue.Text = "0"
        Me.lblReadyValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlCountCard
        '
        Me.pnlCountCard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCountCard.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.pnlCountCard.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCountCard.Controls.Add(Me.lblCountCaption)
        Me.pnlCountCard.Controls.Add(Me.lblCountValue)
        Me.pnlCountCard.Location = New System.Drawing.Point(1255, 13)
        Me.pnlCountCard.Name = "pnlCountCard"
        Me.pnlCountCard.Size = New System.Drawing.Size(196, 59)
        Me.pnlCountCard.TabIndex = 0
        '
        'lblCountCaption
        '
        Me.lblCountCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblCountCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblCountCaption.ForeColor = System.Drawing.Color.SeaGreen
        Me.lblCountCaption.Location = New System.Drawing.Point(0, 0)
        Me.lblCountCaption.Name = "lblCountCaption"
        Me.lblCountCaption.Size = New System.Drawing.Size(194, 24)
        Me.lblCountCaption.TabIndex = 1
        Me.lblCountCaption.Text = "عدد الأصناف"
        Me.lblCountCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCountValue
        '
        Me.lblCountValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCountValue.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblCountValue.ForeColor = System.Drawing.Color.Black
        Me.lblCountValue.Location = New System.Drawing.Point(0, 0)
        Me.lblCountValue.Name = "lblCountValue"
        Me.lblCountValue.Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)
        Me.lblCountValue.Size = New System.Drawing.Size(194, 57)
        Me.lblCountValue.TabIndex = 0
        Me.lblCountValue.Text = "0"
        Me.lblCountValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlGrid
        '
        Me.pnlGrid.BackColor = System.Drawing.Color.White
        Me.pnlGrid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlGrid.Controls.Add(Me.dgvItems)
        Me.pnlGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlGrid.Location = New System.Drawing.Point(0, 286)
        Me.pnlGrid.Name = "pnlGrid"
        Me.pnlGrid.Padding = New System.Windows.Forms.Padding(12)
        Me.pnlGrid.Size = New System.Drawing.Size(1484, 475)
        Me.pnlGrid.TabIndex = 3
        '
        'dgvItems
        '
        Me.dgvItems.AllowUserToAddRows = False
        Me.dgvItems.AllowUserToDeleteRows = False
        Me.dgvItems.AllowUserToResizeRows = False
        Me.dgvItems.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvItems.BackgroundColor = System.Drawing.Color.White
        Me.dgvItems.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvItems.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvItems.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvItems.ColumnHeadersHeight = 36
        Me.dgvItems.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSelect, Me.colInvoiceNo, Me.colSaleDate, Me.colProductCode, Me.colProductName, Me.colWarehouse, Me.colExpiry, Me.colSoldQty, Me.colRemainingQty, Me.colCurrentBalance, Me.colEstimatedCost, Me.colSellingPrice, Me.colSoldBy, Me.colStatus, Me.colID, Me.colProductID, Me.colWarehouseID})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.LightSteelBlue
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvItems.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvItems.EnableHeadersVisualStyles = False
        Me.dgvItems.GridColor = System.Drawing.Color.Gainsboro
        Me.dgvItems.Location = New System.Drawing.Point(12, 12)
        Me.dgvItems.MultiSelect = False
        Me.dgvItems.Name = "dgvItems"
        Me.dgvItems.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvItems.RowHeadersVisible = False
        Me.dgvItems.RowTemplate.Height = 30
        Me.dgvItems.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvItems.Size = New System.Drawing.Size(1458, 449)
        Me.dgvItems.TabIndex = 0
        '
        'colSelect
        '
        Me.colSelect.FillWeight = 40.0!
        Me.colSelect.HeaderText = "اختيار"
        Me.colSelect.Name = "colSelect"
        '
        'colInvoiceNo
        '
        Me.colInvoiceNo.FillWeight = 70.0!
        Me.colInvoiceNo.HeaderText = "م.الفاتورة"
        Me.colInvoiceNo.Name = "colInvoiceNo"
        Me.colInvoiceNo.ReadOnly = True
        '
        'colSaleDate
        '
        Me.colSaleDate.FillWeight = 85.0!
        Me.colSaleDate.HeaderText = "تاريخ البيع"
        Me.colSaleDate.Name = "colSaleDate"
        Me.colSaleDate.ReadOnly = True
        '
        'colProductCode
        '
        Me.colProductCode.FillWeight = 70.0!
        Me.colProductCode.HeaderText = "ك.الصنف"
        Me.colProductCode.Name = "colProductCode"
        Me.colProductCode.ReadOnly = True
        '
        'colProductName
        '
        Me.colProductName.FillWeight = 190.0!
        Me.colProductName.HeaderText = "اسم الصنف"
        Me.colProductName.Name = "colProductName"
        Me.colProductName.ReadOnly = True
        '
        'colWarehouse
        '
        Me.colWarehouse.FillWeight = 90.0!
        Me.colWarehouse.HeaderText = "المخزن"
        Me.colWarehouse.Name = "colWarehouse"
        Me.colWarehouse.ReadOnly = True
        '
        'colExpiry
        '
        Me.colExpiry.FillWeight = 70.0!
        Me.colExpiry.HeaderText = "ت.الصلاحية"
        Me.colExpiry.Name = "colExpiry"
        Me.colExpiry.ReadOnly = True
        '
        'colSoldQty
        '
        Me.colSoldQty.FillWeight = 75.0!
        Me.colSoldQty.HeaderText = "الكمية المباعة بالصغرى"
        Me.colSoldQty.Name = "colSoldQty"
        Me.colSoldQty.ReadOnly = True
        '
        'colRemainingQty
        '
        Me.colRemainingQty.FillWeight = 75.0!
        Me.colRemainingQty.HeaderText = "المتبقي بلا تسوية"
        Me.colRemainingQty.Name = "colRemainingQty"
        Me.colRemainingQty.ReadOnly = True
        '
        'colCurrentBalance
        '
        Me.colCurrentBalance.FillWeight = 70.0!
        Me.colCurrentBalance.HeaderText = "الرصيد المتاح"
        Me.colCurrentBalance.Name = "colCurrentBalance"
        Me.colCurrentBalance.ReadOnly = True
        '
        'colEstimatedCost
        '
        Me.colEstimatedCost.FillWeight = 70.0!
        Me.colEstimatedCost.HeaderText = "التكلفة التقديرية"
        Me.colEstimatedCost.Name = "colEstimatedCost"
        Me.colEstimatedCost.ReadOnly = True
        '
        'colSellingPrice
        '
        Me.colSellingPrice.FillWeight = 65.0!
        Me.colSellingPrice.HeaderText = "س.البيع"
        Me.colSellingPrice.Name = "colSellingPrice"
        Me.colSellingPrice.ReadOnly = True
        '
        'colSoldBy
        '
        Me.colSoldBy.FillWeight = 90.0!
        Me.colSoldBy.HeaderText = "الموظف"
        Me.colSoldBy.Name = "colSoldBy"
        Me.colSoldBy.ReadOnly = True
        '
        'colStatus
        '
        Me.colStatus.FillWeight = 75.0!
        Me.colStatus.HeaderText = "الحالة"
        Me.colStatus.Name = "colStatus"
        Me.colStatus.ReadOnly = True
        '
        'colID
        '
        Me.colID.HeaderText = "ID"
        Me.colID.Name = "colID"
        Me.colID.ReadOnly = True
        Me.colID.Visible = False
        '
        'colProductID
        '
        Me.colProductID.HeaderText = "ProductID"
        Me.colProductID.Name = "colProductID"
        Me.colProductID.ReadOnly = True
        Me.colProductID.Visible = False
        '
        'colWarehouseID
        '
        Me.colWarehouseID.HeaderText = "WarehouseID"
        Me.colWarehouseID.Name = "colWarehouseID"
        Me.colWarehouseID.ReadOnly = True
        Me.colWarehouseID.Visible = False
        '
        'frmSaleWithoutStockSettlement
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1484, 761)
        Me.Controls.Add(Me.pnlGrid)
        Me.Controls.Add(Me.pnlSummary)
        Me.Controls.Add(Me.pnlFilters)
        Me.Controls.Add(Me.pnlHeader)
        Me.MinimumSize = New System.Drawing.Size(1200, 650)
        Me.Name = "frmSaleWithoutStockSettlement"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "تسوية أصناف مباعة بدون رصيد"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlFilters.ResumeLayout(False)
        Me.pnlFilters.PerformLayout()
        Me.pnlSummary.ResumeLayout(False)
        Me.pnlRemainingCard.ResumeLayout(False)
        Me.pnlWaitingCard.ResumeLayout(False)
        Me.pnlReadyCard.ResumeLayout(False)
        Me.pnlCountCard.ResumeLayout(False)
        Me.pnlGrid.ResumeLayout(False)
        CType(Me.dgvItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents lblSubtitle As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents pnlFilters As System.Windows.Forms.Panel
    Friend WithEvents lblWarehouse As System.Windows.Forms.Label
    Friend WithEvents cmbWarehouse As System.Windows.Forms.ComboBox
    Friend WithEvents chkPeriod As System.Windows.Forms.CheckBox
    Friend WithEvents dtpDateFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblDateTo As System.Windows.Forms.Label
    Friend WithEvents dtpDateTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblProductCode As System.Windows.Forms.Label
    Friend WithEvents txtProductCode As System.Windows.Forms.TextBox
    Friend WithEvents btnProductPicker As System.Windows.Forms.Button
    Friend WithEvents chkOnlyWithBalance As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowSettled As System.Windows.Forms.CheckBox
    Friend WithEvents chkSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents btnSettle As System.Windows.Forms.Button
    Friend WithEvents btnExportExcel As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents pnlSummary As System.Windows.Forms.Panel
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents pnlRemainingCard As System.Windows.Forms.Panel
    Friend WithEvents lblRemainingCaption As System.Windows.Forms.Label
    Friend WithEvents lblRemainingValue As System.Windows.Forms.Label
    Friend WithEvents pnlWaitingCard As System.Windows.Forms.Panel
    Friend WithEvents lblWaitingCaption As System.Windows.Forms.Label
    Friend WithEvents lblWaitingValue As System.Windows.Forms.Label
    Friend WithEvents pnlReadyCard As System.Windows.Forms.Panel
    Friend WithEvents lblReadyCaption As System.Windows.Forms.Label
    Friend WithEvents lblReadyValue As System.Windows.Forms.Label
    Friend WithEvents pnlCountCard As System.Windows.Forms.Panel
    Friend WithEvents lblCountCaption As System.Windows.Forms.Label
    Friend WithEvents lblCountValue As System.Windows.Forms.Label
    Friend WithEvents pnlGrid As System.Windows.Forms.Panel
    Friend WithEvents dgvItems As System.Windows.Forms.DataGridView
    Friend WithEvents colSelect As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colInvoiceNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSaleDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colProductCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colProductName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colWarehouse As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colExpiry As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSoldQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRemainingQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCurrentBalance As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colEstimatedCost As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSellingPrice As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSoldBy As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colProductID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colWarehouseID As System.Windows.Forms.DataGridViewTextBoxColumn
End Class

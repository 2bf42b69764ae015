<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProductsLedger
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.cmbDisplayUnit = New System.Windows.Forms.ComboBox()
        Me.lblDisplayUnit = New System.Windows.Forms.Label()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblWarehouse = New System.Windows.Forms.Label()
        Me.cmbWarehouse = New System.Windows.Forms.ComboBox()
        Me.lblSearch = New System.Windows.Forms.Label()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.btnPicker = New System.Windows.Forms.Button()
        Me.lblCompany = New System.Windows.Forms.Label()
        Me.cmbCompany = New System.Windows.Forms.ComboBox()
        Me.lblCategoryFilter = New System.Windows.Forms.Label()
        Me.cmbCategoryFilter = New System.Windows.Forms.ComboBox()
        Me.chkPendingInvoices = New System.Windows.Forms.CheckBox()
        Me.chkPrintCatalogCost = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.dtpDateFrom = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.dtpDateTo = New System.Windows.Forms.DateTimePicker()
        Me.lblTopCount = New System.Windows.Forms.Label()
        Me.nudTopCount = New System.Windows.Forms.NumericUpDown()
        Me.rbMostSales = New System.Windows.Forms.RadioButton()
        Me.rbLeastSales = New System.Windows.Forms.RadioButton()
        Me.rbMostProfit = New System.Windows.Forms.RadioButton()
        Me.rbLeastProfit = New System.Windows.Forms.RadioButton()
        Me.rbStagnant = New System.Windows.Forms.RadioButton()
        Me.grpStagnantMetric = New System.Windows.Forms.GroupBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.rbStagnantBySalesQty = New System.Windows.Forms.RadioButton()
        Me.rbStagnantBySalesCount = New System.Windows.Forms.RadioButton()
        Me.btnSalesLedger = New System.Windows.Forms.Button()
        Me.pnlStagnantFilter = New System.Windows.Forms.Panel()
        Me.lblStagnantValue = New System.Windows.Forms.Label()
        Me.nudMaxSalesCount = New System.Windows.Forms.NumericUpDown()
        Me.pnlGrid = New System.Windows.Forms.Panel()
        Me.dgw = New System.Windows.Forms.DataGridView()
        Me.Column0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.lblRecordCount = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.btnExportExcel = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnCloseView = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.pnlHeader.SuspendLayout()
        CType(Me.nudTopCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpStagnantMetric.SuspendLayout()
        Me.pnlStagnantFilter.SuspendLayout()
        CType(Me.nudMaxSalesCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlGrid.SuspendLayout()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmbDisplayUnit
        '
        Me.cmbDisplayUnit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDisplayUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDisplayUnit.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold)
        Me.cmbDisplayUnit.FormattingEnabled = True
        Me.cmbDisplayUnit.Items.AddRange(New Object() {"كبرى", "متوسطة", "صغرى"})
        Me.cmbDisplayUnit.Location = New System.Drawing.Point(174, 73)
        Me.cmbDisplayUnit.Name = "cmbDisplayUnit"
        Me.cmbDisplayUnit.Size = New System.Drawing.Size(132, 22)
        Me.cmbDisplayUnit.TabIndex = 30
        Me.cmbDisplayUnit.SelectedIndex = 0
        '
        'lblDisplayUnit
        '
        Me.lblDisplayUnit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDisplayUnit.AutoSize = True
        Me.lblDisplayUnit.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold)
        Me.lblDisplayUnit.Location = New System.Drawing.Point(312, 77)
        Me.lblDisplayUnit.Name = "lblDisplayUnit"
        Me.lblDisplayUnit.Size = New System.Drawing.Size(45, 14)
        Me.lblDisplayUnit.TabIndex = 31
        Me.lblDisplayUnit.Text = "الوحدة"
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.White
        Me.pnlHeader.Controls.Add(Me.cmbDisplayUnit)
        Me.pnlHeader.Controls.Add(Me.lblDisplayUnit)
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Controls.Add(Me.lblWarehouse)
        Me.pnlHeader.Controls.Add(Me.cmbWarehouse)
        Me.pnlHeader.Controls.Add(Me.lblSearch)
        Me.pnlHeader.Controls.Add(Me.txtSearch)
        Me.pnlHeader.Controls.Add(Me.btnPicker)
        Me.pnlHeader.Controls.Add(Me.lblCompany)
        Me.pnlHeader.Controls.Add(Me.cmbCompany)
        Me.pnlHeader.Controls.Add(Me.lblCategoryFilter)
        Me.pnlHeader.Controls.Add(Me.cmbCategoryFilter)
        Me.pnlHeader.Controls.Add(Me.chkPendingInvoices)
        Me.pnlHeader.Controls.Add(Me.chkPrintCatalogCost)
        Me.pnlHeader.Controls.Add(Me.Label4)
        Me.pnlHeader.Controls.Add(Me.dtpDateFrom)
        Me.pnlHeader.Controls.Add(Me.Label2)
        Me.pnlHeader.Controls.Add(Me.dtpDateTo)
        Me.pnlHeader.Controls.Add(Me.lblTopCount)
        Me.pnlHeader.Controls.Add(Me.nudTopCount)
        Me.pnlHeader.Controls.Add(Me.rbMostSales)
        Me.pnlHeader.Controls.Add(Me.rbLeastSales)
        Me.pnlHeader.Controls.Add(Me.rbMostProfit)
        Me.pnlHeader.Controls.Add(Me.rbLeastProfit)
        Me.pnlHeader.Controls.Add(Me.rbStagnant)
        Me.pnlHeader.Controls.Add(Me.grpStagnantMetric)
        Me.pnlHeader.Controls.Add(Me.btnSalesLedger)
        Me.pnlHeader.Controls.Add(Me.pnlStagnantFilter)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(1334, 166)
        Me.pnlHeader.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1334, 25)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "استعلام عن أصناف البيع"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblWarehouse
        '
        Me.lblWarehouse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarehouse.AutoSize = True
        Me.lblWarehouse.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarehouse.Location = New System.Drawing.Point(1250, 83)
        Me.lblWarehouse.Name = "lblWarehouse"
        Me.lblWarehouse.Size = New System.Drawing.Size(47, 14)
        Me.lblWarehouse.TabIndex = 1
        Me.lblWarehouse.Text = "المخزن"
        '
        'cmbWarehouse
        '
        Me.cmbWarehouse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbWarehouse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWarehouse.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbWarehouse.FormattingEnabled = True
        Me.cmbWarehouse.Location = New System.Drawing.Point(1112, 78)
        Me.cmbWarehouse.Name = "cmbWarehouse"
        Me.cmbWarehouse.Size = New System.Drawing.Size(132, 22)
        Me.cmbWarehouse.TabIndex = 2
        '
        'lblSearch
        '
        Me.lblSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSearch.AutoSize = True
        Me.lblSearch.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSearch.Location = New System.Drawing.Point(1262, 49)
        Me.lblSearch.Name = "lblSearch"
        Me.lblSearch.Size = New System.Drawing.Size(32, 14)
        Me.lblSearch.TabIndex = 3
        Me.lblSearch.Text = "بحث"
        '
        'txtSearch
        '
        Me.txtSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSearch.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtSearch.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSearch.Location = New System.Drawing.Point(936, 44)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(308, 22)
        Me.txtSearch.TabIndex = 4
        Me.txtSearch.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnPicker
        '
        Me.btnPicker.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPicker.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPicker.Location = New System.Drawing.Point(885, 44)
        Me.btnPicker.Name = "btnPicker"
        Me.btnPicker.Size = New System.Drawing.Size(30, 26)
        Me.btnPicker.TabIndex = 5
        Me.btnPicker.Text = "..."
        Me.btnPicker.UseVisualStyleBackColor = True
        '
        'lblCompany
        '
        Me.lblCompany.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCompany.AutoSize = True
        Me.lblCompany.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompany.Location = New System.Drawing.Point(791, 44)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.Size = New System.Drawing.Size(50, 14)
        Me.lblCompany.TabIndex = 6
        Me.lblCompany.Text = "الشركة"
        '
        'cmbCompany
        '
        Me.cmbCompany.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCompany.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCompany.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbCompany.FormattingEnabled = True
        Me.cmbCompany.Location = New System.Drawing.Point(683, 43)
        Me.cmbCompany.Name = "cmbCompany"
        Me.cmbCompany.Size = New System.Drawing.Size(102, 22)
        Me.cmbCompany.TabIndex = 7
        '
        'lblCategoryFilter
        '
        Me.lblCategoryFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCategoryFilter.AutoSize = True
        Me.lblCategoryFilter.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCategoryFilter.Location = New System.Drawing.Point(1030, 81)
        Me.lblCategoryFilter.Name = "lblCategoryFilter"
        Me.lblCategoryFilter.Size = New System.Drawing.Size(68, 14)
        Me.lblCategoryFilter.TabIndex = 8
        Me.lblCategoryFilter.Text = "نوع الصنف"
        '
        'cmbCategoryFilter
        '
        Me.cmbCategoryFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCategoryFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCategoryFilter.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbCategoryFilter.FormattingEnabled = True
        Me.cmbCategoryFilter.Location = New System.Drawing.Point(885, 77)
        Me.cmbCategoryFilter.Name = "cmbCategoryFilter"
        Me.cmbCategoryFilter.Size = New System.Drawing.Size(139, 22)
        Me.cmbCategoryFilter.TabIndex = 9
        '
        'chkPendingInvoices
        '
        Me.chkPendingInvoices.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkPendingInvoices.AutoSize = True
        Me.chkPendingInvoices.Checked = True
        Me.chkPendingInvoices.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPendingInvoices.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPendingInvoices.Location = New System.Drawing.Point(575, 42)
        Me.chkPendingInvoices.Name = "chkPendingInvoices"
        Me.chkPendingInvoices.Size = New System.Drawing.Size(100, 18)
        Me.chkPendingInvoices.TabIndex = 10
        Me.chkPendingInvoices.Text = "فواتير معلقة"
        Me.chkPendingInvoices.UseVisualStyleBackColor = True
        '
        'chkPrintCatalogCost
        '
        Me.chkPrintCatalogCost.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkPrintCatalogCost.AutoSize = True
        Me.chkPrintCatalogCost.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPrintCatalogCost.Location = New System.Drawing.Point(412, 42)
        Me.chkPrintCatalogCost.Name = "chkPrintCatalogCost"
        Me.chkPrintCatalogCost.Size = New System.Drawing.Size(146, 18)
        Me.chkPrintCatalogCost.TabIndex = 11
        Me.chkPrintCatalogCost.Text = "طباعة تكلفة الكتالوج"
        Me.chkPrintCatalogCost.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(826, 78)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(24, 14)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "من"
        '
        'dtpDateFrom
        '
        Me.dtpDateFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpDateFrom.CustomFormat = "dd/MM/yyyy HH:mm"
        Me.dtpDateFrom.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateFrom.Location = New System.Drawing.Point(614, 74)
        Me.dtpDateFrom.Name = "dtpDateFrom"
        Me.dtpDateFrom.Size = New System.Drawing.Size(171, 22)
        Me.dtpDateFrom.TabIndex = 13
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(558, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(28, 14)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "إلى"
        '
        'dtpDateTo
        '
        Me.dtpDateTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpDateTo.CustomFormat = "dd/MM/yyyy HH:mm"
        Me.dtpDateTo.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDateTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateTo.Location = New System.Drawing.Point(383, 73)
        Me.dtpDateTo.Name = "dtpDateTo"
        Me.dtpDateTo.Size = New System.Drawing.Size(171, 22)
        Me.dtpDateTo.TabIndex = 15
        '
        'lblTopCount
        '
        Me.lblTopCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTopCount.AutoSize = True
        Me.lblTopCount.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTopCount.Location = New System.Drawing.Point(1195, 127)
        Me.lblTopCount.Name = "lblTopCount"
        Me.lblTopCount.Size = New System.Drawing.Size(77, 14)
        Me.lblTopCount.TabIndex = 16
        Me.lblTopCount.Text = "عدد الأصناف"
        '
        'nudTopCount
        '
        Me.nudTopCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudTopCount.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudTopCount.Location = New System.Drawing.Point(1112, 125)
        Me.nudTopCount.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudTopCount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudTopCount.Name = "nudTopCount"
        Me.nudTopCount.Size = New System.Drawing.Size(68, 22)
        Me.nudTopCount.TabIndex = 17
        Me.nudTopCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudTopCount.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'rbMostSales
        '
        Me.rbMostSales.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbMostSales.AutoSize = True
        Me.rbMostSales.Checked = True
        Me.rbMostSales.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbMostSales.Location = New System.Drawing.Point(1015, 127)
        Me.rbMostSales.Name = "rbMostSales"
        Me.rbMostSales.Size = New System.Drawing.Size(90, 18)
        Me.rbMostSales.TabIndex = 18
        Me.rbMostSales.TabStop = True
        Me.rbMostSales.Text = "الأكثر مبيعاً"
        Me.rbMostSales.UseVisualStyleBackColor = True
        '
        'rbLeastSales
        '
        Me.rbLeastSales.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbLeastSales.AutoSize = True
        Me.rbLeastSales.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbLeastSales.Location = New System.Drawing.Point(905, 126)
        Me.rbLeastSales.Name = "rbLeastSales"
        Me.rbLeastSales.Size = New System.Drawing.Size(89, 18)
        Me.rbLeastSales.TabIndex = 19
        Me.rbLeastSales.Text = "الأقل مبيعاً"
        Me.rbLeastSales.UseVisualStyleBackColor = True
        '
        'rbMostProfit
        '
        Me.rbMostProfit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbMostProfit.AutoSize = True
        Me.rbMostProfit.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbMostProfit.Location = New System.Drawing.Point(791, 127)
        Me.rbMostProfit.Name = "rbMostProfit"
        Me.rbMostProfit.Size = New System.Drawing.Size(94, 18)
        Me.rbMostProfit.TabIndex = 20
        Me.rbMostProfit.Text = "الأكثر ربحية"
        Me.rbMostProfit.UseVisualStyleBackColor = True
        '
        'rbLeastProfit
        '
        Me.rbLeastProfit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbLeastProfit.AutoSize = True
        Me.rbLeastProfit.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbLeastProfit.Location = New System.Drawing.Point(678, 128)
        Me.rbLeastProfit.Name = "rbLeastProfit"
        Me.rbLeastProfit.Size = New System.Drawing.Size(93, 18)
        Me.rbLeastProfit.TabIndex = 21
        Me.rbLeastProfit.Text = "الأقل ربحية"
        Me.rbLeastProfit.UseVisualStyleBackColor = True
        '
        'rbStagnant
        '
        Me.rbStagnant.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbStagnant.AutoSize = True
        Me.rbStagnant.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbStagnant.Location = New System.Drawing.Point(590, 126)
        Me.rbStagnant.Name = "rbStagnant"
        Me.rbStagnant.Size = New System.Drawing.Size(67, 18)
        Me.rbStagnant.TabIndex = 22
        Me.rbStagnant.Text = "الراكدة"
        Me.rbStagnant.UseVisualStyleBackColor = True
        '
        'grpStagnantMetric
        '
        Me.grpStagnantMetric.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpStagnantMetric.Controls.Add(Me.CheckBox1)
        Me.grpStagnantMetric.Controls.Add(Me.rbStagnantBySalesQty)
        Me.grpStagnantMetric.Controls.Add(Me.rbStagnantBySalesCount)
        Me.grpStagnantMetric.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpStagnantMetric.Location = New System.Drawing.Point(37, 104)
        Me.grpStagnantMetric.Name = "grpStagnantMetric"
        Me.grpStagnantMetric.Size = New System.Drawing.Size(301, 48)
        Me.grpStagnantMetric.TabIndex = 23
        Me.grpStagnantMetric.TabStop = False
        Me.grpStagnantMetric.Text = "الراكدة حسب"
        Me.grpStagnantMetric.Visible = False
        '
        'CheckBox1
        '
        Me.CheckBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(14, 20)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(74, 18)
        Me.CheckBox1.TabIndex = 2
        Me.CheckBox1.Text = "له رصيد"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'rbStagnantBySalesQty
        '
        Me.rbStagnantBySalesQty.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbStagnantBySalesQty.AutoSize = True
        Me.rbStagnantBySalesQty.Checked = True
        Me.rbStagnantBySalesQty.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.rbStagnantBySalesQty.Location = New System.Drawing.Point(191, 19)
        Me.rbStagnantBySalesQty.Name = "rbStagnantBySalesQty"
        Me.rbStagnantBySalesQty.Size = New System.Drawing.Size(91, 22)
        Me.rbStagnantBySalesQty.TabIndex = 0
        Me.rbStagnantBySalesQty.TabStop = True
        Me.rbStagnantBySalesQty.Text = "كمية البيع"
        Me.rbStagnantBySalesQty.UseVisualStyleBackColor = True
        '
        'rbStagnantBySalesCount
        '
        Me.rbStagnantBySalesCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbStagnantBySalesCount.AutoSize = True
        Me.rbStagnantBySalesCount.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.rbStagnantBySalesCount.Location = New System.Drawing.Point(94, 18)
        Me.rbStagnantBySalesCount.Name = "rbStagnantBySalesCount"
        Me.rbStagnantBySalesCount.Size = New System.Drawing.Size(91, 22)
        Me.rbStagnantBySalesCount.TabIndex = 1
        Me.rbStagnantBySalesCount.Text = "مرات البيع"
        Me.rbStagnantBySalesCount.UseVisualStyleBackColor = True
        '
        'btnSalesLedger
        '
        Me.btnSalesLedger.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSalesLedger.BackColor = System.Drawing.Color.White
        Me.btnSalesLedger.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalesLedger.Location = New System.Drawing.Point(8, 49)
        Me.btnSalesLedger.Name = "btnSalesLedger"
        Me.btnSalesLedger.Size = New System.Drawing.Size(140, 52)
        Me.btnSalesLedger.TabIndex = 24
        Me.btnSalesLedger.Text = "بحث"
        Me.btnSalesLedger.UseVisualStyleBackColor = False
        '
        'pnlStagnantFilter
        '
        Me.pnlStagnantFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlStagnantFilter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlStagnantFilter.Controls.Add(Me.lblStagnantValue)
        Me.pnlStagnantFilter.Controls.Add(Me.nudMaxSalesCount)
        Me.pnlStagnantFilter.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlStagnantFilter.Location = New System.Drawing.Point(344, 109)
        Me.pnlStagnantFilter.Name = "pnlStagnantFilter"
        Me.pnlStagnantFilter.Size = New System.Drawing.Size(239, 43)
        Me.pnlStagnantFilter.TabIndex = 25
        Me.pnlStagnantFilter.Visible = False
        '
        'lblStagnantValue
        '
        Me.lblStagnantValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStagnantValue.AutoSize = True
        Me.lblStagnantValue.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblStagnantValue.Location = New System.Drawing.Point(112, 10)
        Me.lblStagnantValue.Name = "lblStagnantValue"
        Me.lblStagnantValue.Size = New System.Drawing.Size(122, 21)
        Me.lblStagnantValue.TabIndex = 2
        Me.lblStagnantValue.Text = "كمية البيع <="
        '
        'nudMaxSalesCount
        '
        Me.nudMaxSalesCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudMaxSalesCount.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.nudMaxSalesCount.Location = New System.Drawing.Point(40, 7)
        Me.nudMaxSalesCount.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudMaxSalesCount.Name = "nudMaxSalesCount"
        Me.nudMaxSalesCount.Size = New System.Drawing.Size(64, 28)
        Me.nudMaxSalesCount.TabIndex = 3
        Me.nudMaxSalesCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'pnlGrid
        '
        Me.pnlGrid.BackColor = System.Drawing.Color.Gainsboro
        Me.pnlGrid.Controls.Add(Me.dgw)
        Me.pnlGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlGrid.Location = New System.Drawing.Point(0, 166)
        Me.pnlGrid.Name = "pnlGrid"
        Me.pnlGrid.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.pnlGrid.Size = New System.Drawing.Size(1334, 473)
        Me.pnlGrid.TabIndex = 1
        '
        'dgw
        '
        Me.dgw.AllowUserToAddRows = False
        Me.dgw.AllowUserToDeleteRows = False
        Me.dgw.BackgroundColor = System.Drawing.Color.White
        Me.dgw.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.SteelBlue
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.SteelBlue
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgw.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgw.ColumnHeadersHeight = 34
        Me.dgw.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column0, Me.Column2, Me.Column6, Me.Column4, Me.Column5, Me.Column8, Me.Column7, Me.Column3, Me.Column1})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 9.0!)
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.Format = "g"
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.DodgerBlue
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgw.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgw.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgw.EnableHeadersVisualStyles = False
        Me.dgw.GridColor = System.Drawing.Color.Silver
        Me.dgw.Location = New System.Drawing.Point(0, 2)
        Me.dgw.MultiSelect = False
        Me.dgw.Name = "dgw"
        Me.dgw.ReadOnly = True
        Me.dgw.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgw.RowHeadersVisible = False
        Me.dgw.RowHeadersWidth = 30
        Me.dgw.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgw.RowTemplate.Height = 28
        Me.dgw.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgw.Size = New System.Drawing.Size(1334, 471)
        Me.dgw.TabIndex = 0
        '
        'Column0
        '
        Me.Column0.HeaderText = "م"
        Me.Column0.MinimumWidth = 6
        Me.Column0.Name = "Column0"
        Me.Column0.ReadOnly = True
        Me.Column0.Width = 55
        '
        'Column2
        '
        Me.Column2.HeaderText = "مسلسل الصنف"
        Me.Column2.MinimumWidth = 6
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.Width = 110
        '
        'Column6
        '
        Me.Column6.FillWeight = 45.0!
        Me.Column6.HeaderText = "اسم الصنف"
        Me.Column6.MinimumWidth = 6
        Me.Column6.Name = "Column6"
        Me.Column6.ReadOnly = True
        Me.Column6.Width = 450
        '
        'Column4
        '
        Me.Column4.HeaderText = "رقم الفاتورة"
        Me.Column4.MinimumWidth = 6
        Me.Column4.Name = "Column4"
        Me.Column4.ReadOnly = True
        Me.Column4.Width = 120
        '
        'Column5
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column5.DefaultCellStyle = DataGridViewCellStyle3
        Me.Column5.HeaderText = "عدد مرات البيع"
        Me.Column5.MinimumWidth = 6
        Me.Column5.Name = "Column5"
        Me.Column5.ReadOnly = True
        Me.Column5.Width = 110
        '
        'Column8
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column8.DefaultCellStyle = DataGridViewCellStyle4
        Me.Column8.HeaderText = "الرصيد الحالي"
        Me.Column8.MinimumWidth = 6
        Me.Column8.Name = "Column8"
        Me.Column8.ReadOnly = True
        Me.Column8.Width = 90
        '
        'Column7
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.Format = "N2"
        Me.Column7.DefaultCellStyle = DataGridViewCellStyle5
        Me.Column7.HeaderText = "إجمالي التكلفة"
        Me.Column7.MinimumWidth = 6
        Me.Column7.Name = "Column7"
        Me.Column7.ReadOnly = True
        Me.Column7.Width = 120
        '
        'Column3
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle6.Format = "N2"
        Me.Column3.DefaultCellStyle = DataGridViewCellStyle6
        Me.Column3.HeaderText = "إجمالي البيع"
        Me.Column3.MinimumWidth = 6
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        Me.Column3.Width = 120
        '
        'Column1
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Tahoma", 9.0!)
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.Format = "g"
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.Color.DodgerBlue
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column1.DefaultCellStyle = DataGridViewCellStyle7
        Me.Column1.HeaderText = "التاريخ"
        Me.Column1.MinimumWidth = 6
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Width = 170
        '
        'pnlFooter
        '
        Me.pnlFooter.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlFooter.Controls.Add(Me.lblRecordCount)
        Me.pnlFooter.Controls.Add(Me.Label1)
        Me.pnlFooter.Controls.Add(Me.TextBox1)
        Me.pnlFooter.Controls.Add(Me.Label5)
        Me.pnlFooter.Controls.Add(Me.TextBox2)
        Me.pnlFooter.Controls.Add(Me.btnExportExcel)
        Me.pnlFooter.Controls.Add(Me.btnReset)
        Me.pnlFooter.Controls.Add(Me.btnCloseView)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Location = New System.Drawing.Point(0, 639)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Size = New System.Drawing.Size(1334, 55)
        Me.pnlFooter.TabIndex = 2
        '
        'lblRecordCount
        '
        Me.lblRecordCount.AutoSize = True
        Me.lblRecordCount.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblRecordCount.ForeColor = System.Drawing.Color.Blue
        Me.lblRecordCount.Location = New System.Drawing.Point(37, 24)
        Me.lblRecordCount.Name = "lblRecordCount"
        Me.lblRecordCount.Size = New System.Drawing.Size(144, 21)
        Me.lblRecordCount.TabIndex = 0
        Me.lblRecordCount.Text = "عدد الأصناف = 0"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(585, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(123, 21)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "الكمية المباعة"
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.TextBox1.Location = New System.Drawing.Point(459, 14)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(120, 28)
        Me.TextBox1.TabIndex = 2
        Me.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.Location = New System.Drawing.Point(319, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(134, 21)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "المبلغ الإجمالي"
        '
        'TextBox2
        '
        Me.TextBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBox2.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.TextBox2.Location = New System.Drawing.Point(187, 17)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New System.Drawing.Size(126, 28)
        Me.TextBox2.TabIndex = 4
        Me.TextBox2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btnExportExcel
        '
        Me.btnExportExcel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExportExcel.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnExportExcel.Location = New System.Drawing.Point(908, 11)
        Me.btnExportExcel.Name = "btnExportExcel"
        Me.btnExportExcel.Size = New System.Drawing.Size(120, 32)
        Me.btnExportExcel.TabIndex = 5
        Me.btnExportExcel.Text = "تصدير Excel"
        Me.btnExportExcel.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReset.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnReset.Location = New System.Drawing.Point(1036, 11)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(120, 32)
        Me.btnReset.TabIndex = 6
        Me.btnReset.Text = "إعادة تعيين"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'btnCloseView
        '
        Me.btnCloseView.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCloseView.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnCloseView.Location = New System.Drawing.Point(1164, 11)
        Me.btnCloseView.Name = "btnCloseView"
        Me.btnCloseView.Size = New System.Drawing.Size(120, 32)
        Me.btnCloseView.TabIndex = 7
        Me.btnCloseView.Text = "إغلاق  C"
        Me.btnCloseView.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        '
        'frmProductsLedger
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.ClientSize = New System.Drawing.Size(1334, 694)
        Me.Controls.Add(Me.pnlGrid)
        Me.Controls.Add(Me.pnlFooter)
        Me.Controls.Add(Me.pnlHeader)
        Me.MinimumSize = New System.Drawing.Size(1100, 650)
        Me.Name = "frmProductsLedger"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Text = "استعلام عن أصناف البيع"
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        CType(Me.nudTopCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpStagnantMetric.ResumeLayout(False)
        Me.grpStagnantMetric.PerformLayout()
        Me.pnlStagnantFilter.ResumeLayout(False)
        Me.pnlStagnantFilter.PerformLayout()
        CType(Me.nudMaxSalesCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlGrid.ResumeLayout(False)
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlFooter.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cmbDisplayUnit As ComboBox
    Friend WithEvents lblDisplayUnit As Label
    Friend WithEvents pnlHeader As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents lblWarehouse As Label
    Friend WithEvents cmbWarehouse As ComboBox
    Friend WithEvents lblSearch As Label
    Friend WithEvents txtSearch As TextBox
    Friend WithEvents btnPicker As Button
    Friend WithEvents lblCompany As Label
    Friend WithEvents cmbCompany As ComboBox
    Friend WithEvents lblCategoryFilter As Label
    Friend WithEvents cmbCategoryFilter As ComboBox
    Friend WithEvents chkPendingInvoices As CheckBox
    Friend WithEvents chkPrintCatalogCost As CheckBox
    Friend WithEvents Label4 As Label
    Friend WithEvents dtpDateFrom As DateTimePicker
    Friend WithEvents Label2 As Label
    Friend WithEvents dtpDateTo As DateTimePicker
    Friend WithEvents lblTopCount As Label
    Friend WithEvents nudTopCount As NumericUpDown
    Friend WithEvents rbMostSales As RadioButton
    Friend WithEvents rbLeastSales As RadioButton
    Friend WithEvents rbMostProfit As RadioButton
    Friend WithEvents rbLeastProfit As RadioButton
    Friend WithEvents rbStagnant As RadioButton
    Friend WithEvents grpStagnantMetric As GroupBox
    Friend WithEvents rbStagnantBySalesQty As RadioButton
    Friend WithEvents rbStagnantBySalesCount As RadioButton
    Friend WithEvents btnSalesLedger As Button
    Friend WithEvents pnlStagnantFilter As Panel
    Friend WithEvents lblStagnantValue As Label
    Friend WithEvents nudMaxSalesCount As NumericUpDown
    Friend WithEvents pnlGrid As Panel
    Friend WithEvents dgw As DataGridView
    Friend WithEvents pnlFooter As Panel
    Friend WithEvents lblRecordCount As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents btnExportExcel As Button
    Friend WithEvents btnReset As Button
    Friend WithEvents btnCloseView As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents Column0 As DataGridViewTextBoxColumn
    Friend WithEvents Column2 As DataGridViewTextBoxColumn
    Friend WithEvents Column6 As DataGridViewTextBoxColumn
    Friend WithEvents Column4 As DataGridViewTextBoxColumn
    Friend WithEvents Column5 As DataGridViewTextBoxColumn
    Friend WithEvents Column8 As DataGridViewTextBoxColumn
    Friend WithEvents Column7 As DataGridViewTextBoxColumn
    Friend WithEvents Column3 As DataGridViewTextBoxColumn
    Friend WithEvents Column1 As DataGridViewTextBoxColumn
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmItemMovement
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
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.PanelFilters = New System.Windows.Forms.Panel()
        Me.btnExportExcel = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.cmbDisplayUnit = New System.Windows.Forms.ComboBox()
        Me.lblDisplayUnit = New System.Windows.Forms.Label()
        Me.cmbWarehouse = New System.Windows.Forms.ComboBox()
        Me.lblWarehouse = New System.Windows.Forms.Label()
        Me.dtpTo = New System.Windows.Forms.DateTimePicker()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.dtpFrom = New System.Windows.Forms.DateTimePicker()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtBarcode = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtProductName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtProductCode = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PanelSummary = New System.Windows.Forms.Panel()
        Me.txtMovementCount = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtCurrentBalance = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtPeriodChange = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtOpeningBalance = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.colProductCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colBarcode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMovementDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMovementType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEmployeeName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPartyName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSignedQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRunningBalance = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colWarehouse = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colExpiryDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colBatchNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReason = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReferenceNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PanelFilters.SuspendLayout()
        Me.PanelSummary.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelFilters
        '
        Me.PanelFilters.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelFilters.Controls.Add(Me.btnExportExcel)
        Me.PanelFilters.Controls.Add(Me.btnReset)
        Me.PanelFilters.Controls.Add(Me.btnSearch)
        Me.PanelFilters.Controls.Add(Me.cmbDisplayUnit)
        Me.PanelFilters.Controls.Add(Me.lblDisplayUnit)
        Me.PanelFilters.Controls.Add(Me.cmbWarehouse)
        Me.PanelFilters.Controls.Add(Me.lblWarehouse)
        Me.PanelFilters.Controls.Add(Me.dtpTo)
        Me.PanelFilters.Controls.Add(Me.Label5)
        Me.PanelFilters.Controls.Add(Me.dtpFrom)
        Me.PanelFilters.Controls.Add(Me.Label4)
        Me.PanelFilters.Controls.Add(Me.txtBarcode)
        Me.PanelFilters.Controls.Add(Me.Label3)
        Me.PanelFilters.Controls.Add(Me.txtProductName)
        Me.PanelFilters.Controls.Add(Me.Label2)
        Me.PanelFilters.Controls.Add(Me.txtProductCode)
        Me.PanelFilters.Controls.Add(Me.Label1)
        Me.PanelFilters.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFilters.Location = New System.Drawing.Point(0, 0)
        Me.PanelFilters.Margin = New System.Windows.Forms.Padding(4)
        Me.PanelFilters.Name = "PanelFilters"
        Me.PanelFilters.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.PanelFilters.Size = New System.Drawing.Size(1731, 103)
        Me.PanelFilters.TabIndex = 0
        '
        'btnExportExcel
        '
        Me.btnExportExcel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExportExcel.BackColor = System.Drawing.Color.ForestGreen
        Me.btnExportExcel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnExportExcel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnExportExcel.ForeColor = System.Drawing.Color.White
        Me.btnExportExcel.Location = New System.Drawing.Point(65, 52)
        Me.btnExportExcel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnExportExcel.Name = "btnExportExcel"
        Me.btnExportExcel.Size = New System.Drawing.Size(161, 38)
        Me.btnExportExcel.TabIndex = 12
        Me.btnExportExcel.Text = "تصدير اكسل"
        Me.btnExportExcel.UseVisualStyleBackColor = False
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReset.BackColor = System.Drawing.SystemColors.Control
        Me.btnReset.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnReset.Location = New System.Drawing.Point(66, 11)
        Me.btnReset.Margin = New System.Windows.Forms.Padding(4)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(161, 38)
        Me.btnReset.TabIndex = 11
        Me.btnReset.Text = "إعادة تعيين"
        Me.btnReset.UseVisualStyleBackColor = False
        '
        'btnSearch
        '
        Me.btnSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch.BackColor = System.Drawing.Color.Gold
        Me.btnSearch.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnSearch.Location = New System.Drawing.Point(234, 12)
        Me.btnSearch.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(121, 79)
        Me.btnSearch.TabIndex = 10
        Me.btnSearch.Text = "بحث"
        Me.btnSearch.UseVisualStyleBackColor = False
        '
        'cmbDisplayUnit
        '
        Me.cmbDisplayUnit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDisplayUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDisplayUnit.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.cmbDisplayUnit.FormattingEnabled = True
        Me.cmbDisplayUnit.Location = New System.Drawing.Point(367, 59)
        Me.cmbDisplayUnit.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbDisplayUnit.Name = "cmbDisplayUnit"
        Me.cmbDisplayUnit.Size = New System.Drawing.Size(291, 31)
        Me.cmbDisplayUnit.TabIndex = 16
        '
        'lblDisplayUnit
        '
        Me.lblDisplayUnit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDisplayUnit.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblDisplayUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblDisplayUnit.ForeColor = System.Drawing.Color.White
        Me.lblDisplayUnit.Location = New System.Drawing.Point(665, 57)
        Me.lblDisplayUnit.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDisplayUnit.Name = "lblDisplayUnit"
        Me.lblDisplayUnit.Size = New System.Drawing.Size(119, 37)
        Me.lblDisplayUnit.TabIndex = 15
        Me.lblDisplayUnit.Text = "وحدة العرض"
        Me.lblDisplayUnit.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbWarehouse
        '
        Me.cmbWarehouse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbWarehouse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWarehouse.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.cmbWarehouse.FormattingEnabled = True
        Me.cmbWarehouse.Location = New System.Drawing.Point(367, 15)
        Me.cmbWarehouse.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbWarehouse.Name = "cmbWarehouse"
        Me.cmbWarehouse.Size = New System.Drawing.Size(291, 31)
        Me.cmbWarehouse.TabIndex = 14
        '
        'lblWarehouse
        '
        Me.lblWarehouse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarehouse.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblWarehouse.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblWarehouse.ForeColor = System.Drawing.Color.White
        Me.lblWarehouse.Location = New System.Drawing.Point(665, 13)
        Me.lblWarehouse.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblWarehouse.Name = "lblWarehouse"
        Me.lblWarehouse.Size = New System.Drawing.Size(119, 37)
        Me.lblWarehouse.TabIndex = 13
        Me.lblWarehouse.Text = "المخزن"
        Me.lblWarehouse.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpTo
        '
        Me.dtpTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpTo.CustomFormat = "dd/MM/yyyy"
        Me.dtpTo.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Bold)
        Me.dtpTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTo.Location = New System.Drawing.Point(804, 62)
        Me.dtpTo.Margin = New System.Windows.Forms.Padding(4)
        Me.dtpTo.Name = "dtpTo"
        Me.dtpTo.Size = New System.Drawing.Size(162, 29)
        Me.dtpTo.TabIndex = 9
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(804, 12)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(162, 37)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "إلى تاريخ"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpFrom
        '
        Me.dtpFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpFrom.CustomFormat = "dd/MM/yyyy"
        Me.dtpFrom.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Bold)
        Me.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFrom.Location = New System.Drawing.Point(987, 62)
        Me.dtpFrom.Margin = New System.Windows.Forms.Padding(4)
        Me.dtpFrom.Name = "dtpFrom"
        Me.dtpFrom.Size = New System.Drawing.Size(162, 29)
        Me.dtpFrom.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(987, 12)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(162, 37)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "من تاريخ"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtBarcode
        '
        Me.txtBarcode.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtBarcode.Location = New System.Drawing.Point(1363, -9)
        Me.txtBarcode.Margin = New System.Windows.Forms.Padding(4)
        Me.txtBarcode.Name = "txtBarcode"
        Me.txtBarcode.Size = New System.Drawing.Size(256, 30)
        Me.txtBarcode.TabIndex = 5
        Me.txtBarcode.Visible = False
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(1114, -12)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(257, 37)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "الباركود"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label3.Visible = False
        '
        'txtProductName
        '
        Me.txtProductName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProductName.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtProductName.Location = New System.Drawing.Point(1162, 60)
        Me.txtProductName.Margin = New System.Windows.Forms.Padding(4)
        Me.txtProductName.Name = "txtProductName"
        Me.txtProductName.Size = New System.Drawing.Size(256, 30)
        Me.txtProductName.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(1162, 10)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(257, 37)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "اسم الصنف"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtProductCode
        '
        Me.txtProductCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProductCode.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtProductCode.Location = New System.Drawing.Point(1445, 60)
        Me.txtProductCode.Margin = New System.Windows.Forms.Padding(4)
        Me.txtProductCode.Name = "txtProductCode"
        Me.txtProductCode.Size = New System.Drawing.Size(256, 30)
        Me.txtProductCode.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(1445, 10)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(257, 37)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "كود الصنف"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PanelSummary
        '
        Me.PanelSummary.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelSummary.Controls.Add(Me.txtMovementCount)
        Me.PanelSummary.Controls.Add(Me.Label9)
        Me.PanelSummary.Controls.Add(Me.txtCurrentBalance)
        Me.PanelSummary.Controls.Add(Me.Label8)
        Me.PanelSummary.Controls.Add(Me.txtPeriodChange)
        Me.PanelSummary.Controls.Add(Me.Label7)
        Me.PanelSummary.Controls.Add(Me.txtOpeningBalance)
        Me.PanelSummary.Controls.Add(Me.Label6)
        Me.PanelSummary.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelSummary.Location = New System.Drawing.Point(0, 103)
        Me.PanelSummary.Margin = New System.Windows.Forms.Padding(4)
        Me.PanelSummary.Name = "PanelSummary"
        Me.PanelSummary.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.PanelSummary.Size = New System.Drawing.Size(1731, 72)
        Me.PanelSummary.TabIndex = 1
        '
        'txtMovementCount
        '
        Me.txtMovementCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMovementCount.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtMovementCount.Location = New System.Drawing.Point(54, 20)
        Me.txtMovementCount.Margin = New System.Windows.Forms.Padding(4)
        Me.txtMovementCount.Name = "txtMovementCount"
        Me.txtMovementCount.ReadOnly = True
        Me.txtMovementCount.Size = New System.Drawing.Size(146, 30)
        Me.txtMovementCount.TabIndex = 7
        Me.txtMovementCount.Text = "0"
        Me.txtMovementCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label9.ForeColor = System.Drawing.Color.White
        Me.Label9.Location = New System.Drawing.Point(208, 17)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(170, 34)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "عدد الحركات"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtCurrentBalance
        '
        Me.txtCurrentBalance.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCurrentBalance.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtCurrentBalance.Location = New System.Drawing.Point(443, 20)
        Me.txtCurrentBalance.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCurrentBalance.Name = "txtCurrentBalance"
        Me.txtCurrentBalance.ReadOnly = True
        Me.txtCurrentBalance.Size = New System.Drawing.Size(192, 30)
        Me.txtCurrentBalance.TabIndex = 5
        Me.txtCurrentBalance.Text = "0"
        Me.txtCurrentBalance.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label8.ForeColor = System.Drawing.Color.White
        Me.Label8.Location = New System.Drawing.Point(643, 17)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(170, 34)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "الرصيد الحالي"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtPeriodChange
        '
        Me.txtPeriodChange.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPeriodChange.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtPeriodChange.Location = New System.Drawing.Point(889, 20)
        Me.txtPeriodChange.Margin = New System.Windows.Forms.Padding(4)
        Me.txtPeriodChange.Name = "txtPeriodChange"
        Me.txtPeriodChange.ReadOnly = True
        Me.txtPeriodChange.Size = New System.Drawing.Size(192, 30)
        Me.txtPeriodChange.TabIndex = 3
        Me.txtPeriodChange.Text = "0"
        Me.txtPeriodChange.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(1088, 17)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(170, 34)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "صافي الحركة"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtOpeningBalance
        '
        Me.txtOpeningBalance.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOpeningBalance.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtOpeningBalance.Location = New System.Drawing.Point(1335, 20)
        Me.txtOpeningBalance.Margin = New System.Windows.Forms.Padding(4)
        Me.txtOpeningBalance.Name = "txtOpeningBalance"
        Me.txtOpeningBalance.ReadOnly = True
        Me.txtOpeningBalance.Size = New System.Drawing.Size(192, 30)
        Me.txtOpeningBalance.TabIndex = 1
        Me.txtOpeningBalance.Text = "0"
        Me.txtOpeningBalance.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(1534, 17)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(167, 34)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "رصيد قبل الفترة"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToOrderColumns = True
        Me.DataGridView1.BackgroundColor = System.Drawing.SystemColors.ButtonHighlight
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DataGridView1.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle11.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Tahoma", 8.0!)
        DataGridViewCellStyle11.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colProductCode, Me.colProductName, Me.colBarcode, Me.colMovementDate, Me.colMovementType, Me.colEmployeeName, Me.colPartyName, Me.colQty, Me.colSignedQty, Me.colRunningBalance, Me.colWarehouse, Me.colExpiryDate, Me.colBatchNo, Me.colReason, Me.colReferenceNo})
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Tahoma", 8.0!)
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle12
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.EnableHeadersVisualStyles = False
        Me.DataGridView1.Location = New System.Drawing.Point(0, 175)
        Me.DataGridView1.Margin = New System.Windows.Forms.Padding(4)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.RowHeadersWidth = 51
        Me.DataGridView1.RowTemplate.Height = 26
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(1731, 685)
        Me.DataGridView1.TabIndex = 3
        '
        'colProductCode
        '
        Me.colProductCode.HeaderText = "كود الصنف"
        Me.colProductCode.MinimumWidth = 6
        Me.colProductCode.Name = "colProductCode"
        Me.colProductCode.ReadOnly = True
        Me.colProductCode.Width = 110
        '
        'colProductName
        '
        Me.colProductName.HeaderText = "اسم الصنف"
        Me.colProductName.MinimumWidth = 6
        Me.colProductName.Name = "colProductName"
        Me.colProductName.ReadOnly = True
        Me.colProductName.Width = 125
        '
        'colBarcode
        '
        Me.colBarcode.HeaderText = "الباركود"
        Me.colBarcode.MinimumWidth = 6
        Me.colBarcode.Name = "colBarcode"
        Me.colBarcode.ReadOnly = True
        Me.colBarcode.Visible = False
        Me.colBarcode.Width = 125
        '
        'colMovementDate
        '
        Me.colMovementDate.HeaderText = "تاريخ الحركة"
        Me.colMovementDate.MinimumWidth = 6
        Me.colMovementDate.Name = "colMovementDate"
        Me.colMovementDate.ReadOnly = True
        Me.colMovementDate.Width = 125
        '
        'colMovementType
        '
        Me.colMovementType.HeaderText = "نوع الحركة"
        Me.colMovementType.MinimumWidth = 6
        Me.colMovementType.Name = "colMovementType"
        Me.colMovementType.ReadOnly = True
        Me.colMovementType.Width = 125
        '
        'colEmployeeName
        '
        Me.colEmployeeName.HeaderText = "اسم الموظف"
        Me.colEmployeeName.MinimumWidth = 6
        Me.colEmployeeName.Name = "colEmployeeName"
        Me.colEmployeeName.ReadOnly = True
        Me.colEmployeeName.Width = 125
        '
        'colPartyName
        '
        Me.colPartyName.HeaderText = "اسم المورد / العميل"
        Me.colPartyName.MinimumWidth = 6
        Me.colPartyName.Name = "colPartyName"
        Me.colPartyName.ReadOnly = True
        Me.colPartyName.Width = 125
        '
        'colQty
        '
        DataGridViewCellStyle13.Format = "0.####"
        DataGridViewCellStyle13.NullValue = Nothing
        Me.colQty.DefaultCellStyle = DataGridViewCellStyle13
        Me.colQty.HeaderText = "الكمية"
        Me.colQty.MinimumWidth = 6
        Me.colQty.Name = "colQty"
        Me.colQty.ReadOnly = True
        Me.colQty.Width = 125
        '
        'colSignedQty
        '
        Me.colSignedQty.HeaderText = "تأثير الحركة"
        Me.colSignedQty.MinimumWidth = 6
        Me.colSignedQty.Name = "colSignedQty"
        Me.colSignedQty.ReadOnly = True
        Me.colSignedQty.Width = 125
        '
        'colRunningBalance
        '
        Me.colRunningBalance.HeaderText = "الرصيد التراكمي"
        Me.colRunningBalance.MinimumWidth = 6
        Me.colRunningBalance.Name = "colRunningBalance"
        Me.colRunningBalance.ReadOnly = True
        Me.colRunningBalance.Width = 125
        '
        'colWarehouse
        '
        Me.colWarehouse.HeaderText = "المخزن"
        Me.colWarehouse.MinimumWidth = 6
        Me.colWarehouse.Name = "colWarehouse"
        Me.colWarehouse.ReadOnly = True
        Me.colWarehouse.Width = 125
        '
        'colExpiryDate
        '
        Me.colExpiryDate.HeaderText = "الصلاحية"
        Me.colExpiryDate.MinimumWidth = 6
        Me.colExpiryDate.Name = "colExpiryDate"
        Me.colExpiryDate.ReadOnly = True
        Me.colExpiryDate.Width = 125
        '
        'colBatchNo
        '
        Me.colBatchNo.HeaderText = "الباتش"
        Me.colBatchNo.MinimumWidth = 6
        Me.colBatchNo.Name = "colBatchNo"
        Me.colBatchNo.ReadOnly = True
        Me.colBatchNo.Visible = False
        Me.colBatchNo.Width = 125
        '
        'colReason
        '
        Me.colReason.HeaderText = "السبب"
        Me.colReason.MinimumWidth = 6
        Me.colReason.Name = "colReason"
        Me.colReason.ReadOnly = True
        Me.colReason.Width = 125
        '
        'colReferenceNo
        '
        Me.colReferenceNo.HeaderText = "المرجع"
        Me.colReferenceNo.MinimumWidth = 6
        Me.colReferenceNo.Name = "colReferenceNo"
        Me.colReferenceNo.ReadOnly = True
        Me.colReferenceNo.Width = 125
        '
        'frmItemMovement
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1731, 860)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.PanelSummary)
        Me.Controls.Add(Me.PanelFilters)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmItemMovement"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Text = "حركة صنف"
        Me.PanelFilters.ResumeLayout(False)
        Me.PanelFilters.PerformLayout()
        Me.PanelSummary.ResumeLayout(False)
        Me.PanelSummary.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelFilters As Panel
    Friend WithEvents btnExportExcel As Button
    Friend WithEvents btnReset As Button
    Friend WithEvents btnSearch As Button
    Friend WithEvents cmbDisplayUnit As ComboBox
    Friend WithEvents lblDisplayUnit As Label
    Friend WithEvents cmbWarehouse As ComboBox
    Friend WithEvents lblWarehouse As Label
    Friend WithEvents dtpTo As DateTimePicker
    Friend WithEvents Label5 As Label
    Friend WithEvents dtpFrom As DateTimePicker
    Friend WithEvents Label4 As Label
    Friend WithEvents txtBarcode As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtProductName As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents txtProductCode As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents PanelSummary As Panel
    Friend WithEvents txtMovementCount As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents txtCurrentBalance As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents txtPeriodChange As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtOpeningBalance As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents colProductCode As DataGridViewTextBoxColumn
    Friend WithEvents colProductName As DataGridViewTextBoxColumn
    Friend WithEvents colBarcode As DataGridViewTextBoxColumn
    Friend WithEvents colMovementDate As DataGridViewTextBoxColumn
    Friend WithEvents colMovementType As DataGridViewTextBoxColumn
    Friend WithEvents colEmployeeName As DataGridViewTextBoxColumn
    Friend WithEvents colPartyName As DataGridViewTextBoxColumn
    Friend WithEvents colQty As DataGridViewTextBoxColumn
    Friend WithEvents colSignedQty As DataGridViewTextBoxColumn
    Friend WithEvents colRunningBalance As DataGridViewTextBoxColumn
    Friend WithEvents colWarehouse As DataGridViewTextBoxColumn
    Friend WithEvents colExpiryDate As DataGridViewTextBoxColumn
    Friend WithEvents colBatchNo As DataGridViewTextBoxColumn
    Friend WithEvents colReason As DataGridViewTextBoxColumn
    Friend WithEvents colReferenceNo As DataGridViewTextBoxColumn
End Class

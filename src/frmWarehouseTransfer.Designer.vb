<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmWarehouseTransfer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.PanelHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.PanelBody = New System.Windows.Forms.Panel()
        Me.grpHeader = New System.Windows.Forms.GroupBox()
        Me.lblTotalBaseQty = New System.Windows.Forms.Label()
        Me.lblItemsCount = New System.Windows.Forms.Label()
        Me.lblTotalSelling = New System.Windows.Forms.Label()
        Me.lblTotalCost = New System.Windows.Forms.Label()
        Me.lblCurrentUser = New System.Windows.Forms.Label()
        Me.txtRemarks = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbToWarehouse = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbFromWarehouse = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.dtpTransferDate = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtTransferNo = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.chkTransferFullBalance = New System.Windows.Forms.CheckBox()
        Me.btnLoadStockItems = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnLoadPrevious = New System.Windows.Forms.Button()
        Me.btnCloseForm = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnRemoveLine = New System.Windows.Forms.Button()
        Me.grpDetails = New System.Windows.Forms.GroupBox()
        Me.dgvDetails = New System.Windows.Forms.DataGridView()
        Me.colTransferProductID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTransferCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTransferName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTransferUnit = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colTransferQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTransferCostPrice = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTransferSellingPrice = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTransferExpiry = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTransferAvailableQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTransferBaseQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTransferAvailableBaseQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTransferExpiryValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PanelHeader.SuspendLayout()
        Me.grpHeader.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.grpDetails.SuspendLayout()
        CType(Me.dgvDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelHeader
        '
        Me.PanelHeader.BackColor = System.Drawing.Color.DarkSlateGray
        Me.PanelHeader.Controls.Add(Me.lblTitle)
        Me.PanelHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelHeader.Location = New System.Drawing.Point(0, 0)
        Me.PanelHeader.Name = "PanelHeader"
        Me.PanelHeader.Size = New System.Drawing.Size(1256, 52)
        Me.PanelHeader.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1256, 52)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "تحويل مخزني بين المخازن"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PanelBody
        '
        Me.PanelBody.BackColor = System.Drawing.Color.WhiteSmoke
        Me.PanelBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBody.Location = New System.Drawing.Point(0, 52)
        Me.PanelBody.Name = "PanelBody"
        Me.PanelBody.Padding = New System.Windows.Forms.Padding(8)
        Me.PanelBody.Size = New System.Drawing.Size(1256, 634)
        Me.PanelBody.TabIndex = 1
        '
        'grpHeader
        '
        Me.grpHeader.Controls.Add(Me.lblTotalBaseQty)
        Me.grpHeader.Controls.Add(Me.lblItemsCount)
        Me.grpHeader.Controls.Add(Me.lblTotalSelling)
        Me.grpHeader.Controls.Add(Me.lblTotalCost)
        Me.grpHeader.Controls.Add(Me.lblCurrentUser)
        Me.grpHeader.Controls.Add(Me.txtRemarks)
        Me.grpHeader.Controls.Add(Me.Label5)
        Me.grpHeader.Controls.Add(Me.cmbToWarehouse)
        Me.grpHeader.Controls.Add(Me.Label4)
        Me.grpHeader.Controls.Add(Me.cmbFromWarehouse)
        Me.grpHeader.Controls.Add(Me.Label3)
        Me.grpHeader.Controls.Add(Me.dtpTransferDate)
        Me.grpHeader.Controls.Add(Me.Label2)
        Me.grpHeader.Controls.Add(Me.txtTransferNo)
        Me.grpHeader.Controls.Add(Me.Label1)
        Me.grpHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpHeader.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.grpHeader.Location = New System.Drawing.Point(0, 52)
        Me.grpHeader.Name = "grpHeader"
        Me.grpHeader.Size = New System.Drawing.Size(1256, 136)
        Me.grpHeader.TabIndex = 2
        Me.grpHeader.TabStop = False
        Me.grpHeader.Text = "بيانات التحويل"
        '
        'lblTotalBaseQty
        '
        Me.lblTotalBaseQty.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalBaseQty.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblTotalBaseQty.Location = New System.Drawing.Point(41, 101)
        Me.lblTotalBaseQty.Name = "lblTotalBaseQty"
        Me.lblTotalBaseQty.Size = New System.Drawing.Size(273, 27)
        Me.lblTotalBaseQty.TabIndex = 12
        Me.lblTotalBaseQty.Text = "إجمالي الكمية الفعلية: 0"
        Me.lblTotalBaseQty.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblItemsCount
        '
        Me.lblItemsCount.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblItemsCount.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblItemsCount.Location = New System.Drawing.Point(41, 66)
        Me.lblItemsCount.Name = "lblItemsCount"
        Me.lblItemsCount.Size = New System.Drawing.Size(273, 23)
        Me.lblItemsCount.TabIndex = 11
        Me.lblItemsCount.Text = "عدد الأصناف: 0"
        Me.lblItemsCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTotalSelling
        '
        Me.lblTotalSelling.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalSelling.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblTotalSelling.Location = New System.Drawing.Point(11, 18)
        Me.lblTotalSelling.Name = "lblTotalSelling"
        Me.lblTotalSelling.Size = New System.Drawing.Size(182, 27)
        Me.lblTotalSelling.TabIndex = 14
        Me.lblTotalSelling.Text = "إجمالي البيع: 0"
        Me.lblTotalSelling.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTotalCost
        '
        Me.lblTotalCost.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalCost.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblTotalCost.Location = New System.Drawing.Point(199, 22)
        Me.lblTotalCost.Name = "lblTotalCost"
        Me.lblTotalCost.Size = New System.Drawing.Size(205, 20)
        Me.lblTotalCost.TabIndex = 13
        Me.lblTotalCost.Text = "إجمالي التكلفة: 0"
        Me.lblTotalCost.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCurrentUser
        '
        Me.lblCurrentUser.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblCurrentUser.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblCurrentUser.Location = New System.Drawing.Point(398, 23)
        Me.lblCurrentUser.Name = "lblCurrentUser"
        Me.lblCurrentUser.Size = New System.Drawing.Size(162, 22)
        Me.lblCurrentUser.TabIndex = 10
        Me.lblCurrentUser.Text = "المستخدم الحالي:"
        Me.lblCurrentUser.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtRemarks
        '
        Me.txtRemarks.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.txtRemarks.Location = New System.Drawing.Point(320, 52)
        Me.txtRemarks.Multiline = True
        Me.txtRemarks.Name = "txtRemarks"
        Me.txtRemarks.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRemarks.Size = New System.Drawing.Size(376, 77)
        Me.txtRemarks.TabIndex = 9
        Me.txtRemarks.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(584, 22)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(116, 27)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "ملاحظات"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbToWarehouse
        '
        Me.cmbToWarehouse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbToWarehouse.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cmbToWarehouse.FormattingEnabled = True
        Me.cmbToWarehouse.Location = New System.Drawing.Point(721, 100)
        Me.cmbToWarehouse.Name = "cmbToWarehouse"
        Me.cmbToWarehouse.Size = New System.Drawing.Size(332, 29)
        Me.cmbToWarehouse.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(1059, 62)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(193, 27)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "من مخزن"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbFromWarehouse
        '
        Me.cmbFromWarehouse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFromWarehouse.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cmbFromWarehouse.FormattingEnabled = True
        Me.cmbFromWarehouse.Location = New System.Drawing.Point(721, 60)
        Me.cmbFromWarehouse.Name = "cmbFromWarehouse"
        Me.cmbFromWarehouse.Size = New System.Drawing.Size(332, 29)
        Me.cmbFromWarehouse.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(1059, 102)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(193, 27)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "الى مخزن"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpTransferDate
        '
        Me.dtpTransferDate.CustomFormat = "dd/MM/yyyy"
        Me.dtpTransferDate.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.dtpTransferDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTransferDate.Location = New System.Drawing.Point(721, 24)
        Me.dtpTransferDate.Name = "dtpTransferDate"
        Me.dtpTransferDate.Size = New System.Drawing.Size(192, 28)
        Me.dtpTransferDate.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(919, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(134, 27)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "تاريخ التحويل"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtTransferNo
        '
        Me.txtTransferNo.BackColor = System.Drawing.Color.White
        Me.txtTransferNo.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.txtTransferNo.Location = New System.Drawing.Point(1059, 24)
        Me.txtTransferNo.Name = "txtTransferNo"
        Me.txtTransferNo.ReadOnly = True
        Me.txtTransferNo.Size = New System.Drawing.Size(94, 28)
        Me.txtTransferNo.TabIndex = 1
        Me.txtTransferNo.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(1158, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(94, 27)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "رقم التحويل"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.Color.White
        Me.PanelBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelBottom.Controls.Add(Me.chkTransferFullBalance)
        Me.PanelBottom.Controls.Add(Me.btnLoadStockItems)
        Me.PanelBottom.Controls.Add(Me.Button1)
        Me.PanelBottom.Controls.Add(Me.btnLoadPrevious)
        Me.PanelBottom.Controls.Add(Me.btnCloseForm)
        Me.PanelBottom.Controls.Add(Me.btnSave)
        Me.PanelBottom.Controls.Add(Me.btnNew)
        Me.PanelBottom.Controls.Add(Me.btnRemoveLine)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelBottom.Location = New System.Drawing.Point(0, 188)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(1256, 76)
        Me.PanelBottom.TabIndex = 6
        '
        'chkTransferFullBalance
        '
        Me.chkTransferFullBalance.AutoSize = True
        Me.chkTransferFullBalance.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.chkTransferFullBalance.Location = New System.Drawing.Point(1010, 45)
        Me.chkTransferFullBalance.Name = "chkTransferFullBalance"
        Me.chkTransferFullBalance.Size = New System.Drawing.Size(220, 22)
        Me.chkTransferFullBalance.TabIndex = 15
        Me.chkTransferFullBalance.Text = "تحويل كامل الرصيد المتاح"
        Me.chkTransferFullBalance.UseVisualStyleBackColor = True
        '
        'btnLoadStockItems
        '
        Me.btnLoadStockItems.BackColor = System.Drawing.Color.Teal
        Me.btnLoadStockItems.ForeColor = System.Drawing.Color.White
        Me.btnLoadStockItems.Location = New System.Drawing.Point(989, 8)
        Me.btnLoadStockItems.Name = "btnLoadStockItems"
        Me.btnLoadStockItems.Size = New System.Drawing.Size(244, 30)
        Me.btnLoadStockItems.TabIndex = 14
        Me.btnLoadStockItems.Text = "تحديد كل الأصناف ذات الرصيد"
        Me.btnLoadStockItems.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Goldenrod
        Me.Button1.Location = New System.Drawing.Point(637, 8)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(170, 30)
        Me.Button1.TabIndex = 12
        Me.Button1.Text = "بحث الأصناف"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'btnLoadPrevious
        '
        Me.btnLoadPrevious.BackColor = System.Drawing.Color.DarkCyan
        Me.btnLoadPrevious.ForeColor = System.Drawing.Color.White
        Me.btnLoadPrevious.Location = New System.Drawing.Point(813, 8)
        Me.btnLoadPrevious.Name = "btnLoadPrevious"
        Me.btnLoadPrevious.Size = New System.Drawing.Size(170, 30)
        Me.btnLoadPrevious.TabIndex = 13
        Me.btnLoadPrevious.Text = "استرجاع التحويلات"
        Me.btnLoadPrevious.UseVisualStyleBackColor = False
        '
        'btnCloseForm
        '
        Me.btnCloseForm.BackColor = System.Drawing.Color.SteelBlue
        Me.btnCloseForm.ForeColor = System.Drawing.Color.White
        Me.btnCloseForm.Location = New System.Drawing.Point(123, 5)
        Me.btnCloseForm.Name = "btnCloseForm"
        Me.btnCloseForm.Size = New System.Drawing.Size(110, 32)
        Me.btnCloseForm.TabIndex = 3
        Me.btnCloseForm.Text = "إغلاق"
        Me.btnCloseForm.UseVisualStyleBackColor = False
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.SeaGreen
        Me.btnSave.ForeColor = System.Drawing.Color.White
        Me.btnSave.Location = New System.Drawing.Point(239, 5)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(132, 32)
        Me.btnSave.TabIndex = 2
        Me.btnSave.Text = "حفظ التحويل"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'btnNew
        '
        Me.btnNew.BackColor = System.Drawing.Color.DimGray
        Me.btnNew.ForeColor = System.Drawing.Color.White
        Me.btnNew.Location = New System.Drawing.Point(377, 6)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(110, 32)
        Me.btnNew.TabIndex = 1
        Me.btnNew.Text = "جديد"
        Me.btnNew.UseVisualStyleBackColor = False
        '
        'btnRemoveLine
        '
        Me.btnRemoveLine.BackColor = System.Drawing.Color.Firebrick
        Me.btnRemoveLine.ForeColor = System.Drawing.Color.White
        Me.btnRemoveLine.Location = New System.Drawing.Point(493, 6)
        Me.btnRemoveLine.Name = "btnRemoveLine"
        Me.btnRemoveLine.Size = New System.Drawing.Size(138, 32)
        Me.btnRemoveLine.TabIndex = 0
        Me.btnRemoveLine.Text = "حذف السطر"
        Me.btnRemoveLine.UseVisualStyleBackColor = False
        '
        'grpDetails
        '
        Me.grpDetails.Controls.Add(Me.dgvDetails)
        Me.grpDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDetails.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.grpDetails.Location = New System.Drawing.Point(0, 264)
        Me.grpDetails.Name = "grpDetails"
        Me.grpDetails.Padding = New System.Windows.Forms.Padding(8)
        Me.grpDetails.Size = New System.Drawing.Size(1256, 422)
        Me.grpDetails.TabIndex = 7
        Me.grpDetails.TabStop = False
        Me.grpDetails.Text = "تفاصيل التحويل"
        '
        'dgvDetails
        '
        Me.dgvDetails.AllowUserToAddRows = False
        Me.dgvDetails.AllowUserToDeleteRows = False
        Me.dgvDetails.AllowUserToResizeRows = False
        Me.dgvDetails.BackgroundColor = System.Drawing.Color.White
        Me.dgvDetails.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvDetails.ColumnHeadersHeight = 32
        Me.dgvDetails.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colTransferProductID, Me.colTransferCode, Me.colTransferName, Me.colTransferUnit, Me.colTransferQty, Me.colTransferCostPrice, Me.colTransferSellingPrice, Me.colTransferExpiry, Me.colTransferAvailableQty, Me.colTransferBaseQty, Me.colTransferAvailableBaseQty, Me.colTransferExpiryValue})
        Me.dgvDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvDetails.Location = New System.Drawing.Point(8, 28)
        Me.dgvDetails.Name = "dgvDetails"
        Me.dgvDetails.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvDetails.RowHeadersWidth = 25
        Me.dgvDetails.RowTemplate.Height = 28
        Me.dgvDetails.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvDetails.Size = New System.Drawing.Size(1240, 409)
        Me.dgvDetails.TabIndex = 0
        '
        'colTransferProductID
        '
        Me.colTransferProductID.HeaderText = "PID"
        Me.colTransferProductID.MinimumWidth = 6
        Me.colTransferProductID.Name = "colTransferProductID"
        Me.colTransferProductID.Visible = False
        Me.colTransferProductID.Width = 125
        '
        'colTransferCode
        '
        Me.colTransferCode.HeaderText = "كود الصنف"
        Me.colTransferCode.MinimumWidth = 6
        Me.colTransferCode.Name = "colTransferCode"
        Me.colTransferCode.Width = 120
        '
        'colTransferName
        '
        Me.colTransferName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colTransferName.HeaderText = "اسم الصنف"
        Me.colTransferName.MinimumWidth = 200
        Me.colTransferName.Name = "colTransferName"
        '
        'colTransferUnit
        '
        Me.colTransferUnit.HeaderText = "الوحدة"
        Me.colTransferUnit.MinimumWidth = 6
        Me.colTransferUnit.Name = "colTransferUnit"
        Me.colTransferUnit.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colTransferUnit.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colTransferUnit.Width = 120
        '
        'colTransferQty
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.colTransferQty.DefaultCellStyle = DataGridViewCellStyle1
        Me.colTransferQty.HeaderText = "الكمية"
        Me.colTransferQty.MinimumWidth = 6
        Me.colTransferQty.Name = "colTransferQty"
        Me.colTransferQty.Width = 90
        '
        'colTransferCostPrice
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle2.Format = "0.##"
        Me.colTransferCostPrice.DefaultCellStyle = DataGridViewCellStyle2
        Me.colTransferCostPrice.HeaderText = "التكلفة"
        Me.colTransferCostPrice.MinimumWidth = 6
        Me.colTransferCostPrice.Name = "colTransferCostPrice"
        Me.colTransferCostPrice.Width = 95
        '
        'colTransferSellingPrice
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle3.Format = "0.##"
        Me.colTransferSellingPrice.DefaultCellStyle = DataGridViewCellStyle3
        Me.colTransferSellingPrice.HeaderText = "سعر البيع"
        Me.colTransferSellingPrice.MinimumWidth = 6
        Me.colTransferSellingPrice.Name = "colTransferSellingPrice"
        Me.colTransferSellingPrice.Width = 95
        '
        'colTransferExpiry
        '
        Me.colTransferExpiry.HeaderText = "الصلاحية"
        Me.colTransferExpiry.MinimumWidth = 6
        Me.colTransferExpiry.Name = "colTransferExpiry"
        Me.colTransferExpiry.Width = 90
        '
        'colTransferAvailableQty
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.colTransferAvailableQty.DefaultCellStyle = DataGridViewCellStyle4
        Me.colTransferAvailableQty.HeaderText = "الرصيد"
        Me.colTransferAvailableQty.MinimumWidth = 6
        Me.colTransferAvailableQty.Name = "colTransferAvailableQty"
        Me.colTransferAvailableQty.Width = 95
        '
        'colTransferBaseQty
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.colTransferBaseQty.DefaultCellStyle = DataGridViewCellStyle5
        Me.colTransferBaseQty.HeaderText = "الكمية الفعلية"
        Me.colTransferBaseQty.MinimumWidth = 6
        Me.colTransferBaseQty.Name = "colTransferBaseQty"
        Me.colTransferBaseQty.Visible = False
        Me.colTransferBaseQty.Width = 110
        '
        'colTransferAvailableBaseQty
        '
        Me.colTransferAvailableBaseQty.HeaderText = "AvailableBaseQty"
        Me.colTransferAvailableBaseQty.MinimumWidth = 6
        Me.colTransferAvailableBaseQty.Name = "colTransferAvailableBaseQty"
        Me.colTransferAvailableBaseQty.Visible = False
        Me.colTransferAvailableBaseQty.Width = 125
        '
        'colTransferExpiryValue
        '
        Me.colTransferExpiryValue.HeaderText = "ExpiryValue"
        Me.colTransferExpiryValue.MinimumWidth = 6
        Me.colTransferExpiryValue.Name = "colTransferExpiryValue"
        Me.colTransferExpiryValue.Visible = False
        Me.colTransferExpiryValue.Width = 125
        '
        'frmWarehouseTransfer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1256, 686)
        Me.Controls.Add(Me.grpDetails)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.grpHeader)
        Me.Controls.Add(Me.PanelBody)
        Me.Controls.Add(Me.PanelHeader)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(1100, 680)
        Me.Name = "frmWarehouseTransfer"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "تحويل مخزني"
        Me.PanelHeader.ResumeLayout(False)
        Me.grpHeader.ResumeLayout(False)
        Me.grpHeader.PerformLayout()
        Me.PanelBottom.ResumeLayout(False)
        Me.grpDetails.ResumeLayout(False)
        CType(Me.dgvDetails, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelHeader As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents PanelBody As Panel
    Friend WithEvents grpHeader As GroupBox
    Friend WithEvents lblCurrentUser As Label
    Friend WithEvents txtRemarks As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents cmbToWarehouse As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents cmbFromWarehouse As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents dtpTransferDate As DateTimePicker
    Friend WithEvents Label2 As Label
    Friend WithEvents txtTransferNo As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents PanelBottom As Panel
    Friend WithEvents chkTransferFullBalance As CheckBox
    Friend WithEvents btnLoadStockItems As Button
    Friend WithEvents btnLoadPrevious As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents btnCloseForm As Button
    Friend WithEvents btnSave As Button
    Friend WithEvents btnNew As Button
    Friend WithEvents btnRemoveLine As Button
    Friend WithEvents grpDetails As GroupBox
    Friend WithEvents dgvDetails As DataGridView
    Friend WithEvents colTransferProductID As DataGridViewTextBoxColumn
    Friend WithEvents colTransferCode As DataGridViewTextBoxColumn
    Friend WithEvents colTransferName As DataGridViewTextBoxColumn
    Friend WithEvents colTransferUnit As DataGridViewComboBoxColumn
    Friend WithEvents colTransferQty As DataGridViewTextBoxColumn
    Friend WithEvents colTransferCostPrice As DataGridViewTextBoxColumn
    Friend WithEvents colTransferSellingPrice As DataGridViewTextBoxColumn
    Friend WithEvents colTransferExpiry As DataGridViewTextBoxColumn
    Friend WithEvents colTransferAvailableQty As DataGridViewTextBoxColumn
    Friend WithEvents colTransferBaseQty As DataGridViewTextBoxColumn
    Friend WithEvents colTransferAvailableBaseQty As DataGridViewTextBoxColumn
    Friend WithEvents colTransferExpiryValue As DataGridViewTextBoxColumn
    Friend WithEvents lblTotalBaseQty As Label
    Friend WithEvents lblItemsCount As Label
    Friend WithEvents lblTotalCost As Label
    Friend WithEvents lblTotalSelling As Label
End Class

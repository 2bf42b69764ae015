<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmPurchaseEntry
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtInvoiceNo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.dtpDate = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbPurchaseType = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbstore = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtSupplierID = New System.Windows.Forms.TextBox()
        Me.txtSupplierName = New System.Windows.Forms.TextBox()
        Me.btnSelectSupplier = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtContactNo = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtPreviousDue = New System.Windows.Forms.TextBox()
        Me.txtSup_ID = New System.Windows.Forms.TextBox()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.pnlEntry = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtBarcode = New System.Windows.Forms.TextBox()
        Me.btnAddProduct = New System.Windows.Forms.Button()
        Me.btnRemoveRow = New System.Windows.Forms.Button()
        Me.btnPrintBarcode = New System.Windows.Forms.Button()
        Me.lblItemsCount = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PurchaseBonusQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PurchaseUnitName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PurchaseDiscountPer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PurchaseVATPer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PurchaseUnitPrice = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PurchasePrintBarcode = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.PurchaseUnitLevel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PurchaseUnitQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlTotals = New System.Windows.Forms.Panel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtSubTotal = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtDiscountPer = New System.Windows.Forms.TextBox()
        Me.txtDiscount = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtVATPer = New System.Windows.Forms.TextBox()
        Me.txtVATAmt = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtFreightCharges = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtOtherCharges = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtTotal = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtRoundOff = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtGrandTotal = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtTotalPayment = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtPaymentDue = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtRemarks = New System.Windows.Forms.TextBox()
        Me.chkPrintBarcodeOnSave = New System.Windows.Forms.CheckBox()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.lblUserType = New System.Windows.Forms.Label()
        Me.pnlHeader.SuspendLayout()
        Me.pnlEntry.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTotals.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.AliceBlue
        Me.pnlHeader.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.txtInvoiceNo, Me.Label2, Me.dtpDate, Me.Label3, Me.cmbPurchaseType, Me.Label4, Me.cmbstore, Me.Label5, Me.txtSupplierID, Me.txtSupplierName, Me.btnSelectSupplier, Me.Label6, Me.txtContactNo, Me.Label7, Me.txtPreviousDue, Me.txtSup_ID, Me.txtAddress})
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(1100, 84)
        Me.pnlHeader.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(1010, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "رقم الفاتورة"
        '
        'txtInvoiceNo
        '
        Me.txtInvoiceNo.Location = New System.Drawing.Point(860, 9)
        Me.txtInvoiceNo.MaxLength = 30
        Me.txtInvoiceNo.Name = "txtInvoiceNo"
        Me.txtInvoiceNo.Size = New System.Drawing.Size(140, 24)
        Me.txtInvoiceNo.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(800, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "التاريخ"
        '
        'dtpDate
        '
        Me.dtpDate.CustomFormat = "dd/MM/yyyy HH:mm"
        Me.dtpDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDate.Location = New System.Drawing.Point(630, 9)
        Me.dtpDate.Name = "dtpDate"
        Me.dtpDate.Size = New System.Drawing.Size(160, 24)
        Me.dtpDate.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(560, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "نوع الشراء"
        '
        'cmbPurchaseType
        '
        Me.cmbPurchaseType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPurchaseType.Items.AddRange(New Object() {"كاش", "اجل"})
        Me.cmbPurchaseType.Location = New System.Drawing.Point(450, 9)
        Me.cmbPurchaseType.Name = "cmbPurchaseType"
        Me.cmbPurchaseType.Size = New System.Drawing.Size(100, 24)
        Me.cmbPurchaseType.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(390, 12)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "المخزن"
        '
        'cmbstore
        '
        Me.cmbstore.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbstore.Location = New System.Drawing.Point(200, 9)
        Me.cmbstore.Name = "cmbstore"
        Me.cmbstore.Size = New System.Drawing.Size(180, 24)
        Me.cmbstore.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(1030, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "المورد"
        '
        'txtSupplierID
        '
        Me.txtSupplierID.Location = New System.Drawing.Point(910, 45)
        Me.txtSupplierID.Name = "txtSupplierID"
        Me.txtSupplierID.ReadOnly = True
        Me.txtSupplierID.Size = New System.Drawing.Size(110, 24)
        Me.txtSupplierID.TabIndex = 4
        '
        'txtSupplierName
        '
        Me.txtSupplierName.Location = New System.Drawing.Point(660, 45)
        Me.txtSupplierName.Name = "txtSupplierName"
        Me.txtSupplierName.ReadOnly = True
        Me.txtSupplierName.Size = New System.Drawing.Size(245, 24)
        Me.txtSupplierName.TabIndex = 5
        '
        'btnSelectSupplier
        '
        Me.btnSelectSupplier.Location = New System.Drawing.Point(570, 43)
        Me.btnSelectSupplier.Name = "btnSelectSupplier"
        Me.btnSelectSupplier.Size = New System.Drawing.Size(85, 28)
        Me.btnSelectSupplier.TabIndex = 6
        Me.btnSelectSupplier.Text = "اختيار مورد"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(510, 48)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "الهاتف"
        '
        'txtContactNo
        '
        Me.txtContactNo.Location = New System.Drawing.Point(380, 45)
        Me.txtContactNo.Name = "txtContactNo"
        Me.txtContactNo.ReadOnly = True
        Me.txtContactNo.Size = New System.Drawing.Size(120, 24)
        Me.txtContactNo.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(290, 48)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "رصيد المورد"
        '
        'txtPreviousDue
        '
        Me.txtPreviousDue.Location = New System.Drawing.Point(180, 45)
        Me.txtPreviousDue.Name = "txtPreviousDue"
        Me.txtPreviousDue.ReadOnly = True
        Me.txtPreviousDue.Size = New System.Drawing.Size(100, 24)
        Me.txtPreviousDue.TabIndex = 8
        Me.txtPreviousDue.Text = "0.00"
        '
        'txtSup_ID
        '
        Me.txtSup_ID.Location = New System.Drawing.Point(10, 45)
        Me.txtSup_ID.Name = "txtSup_ID"
        Me.txtSup_ID.Size = New System.Drawing.Size(40, 24)
        Me.txtSup_ID.Visible = False
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(60, 45)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(40, 24)
        Me.txtAddress.Visible = False
        '
        'pnlEntry
        '
        Me.pnlEntry.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label8, Me.txtBarcode, Me.btnAddProduct, Me.btnRemoveRow, Me.btnPrintBarcode, Me.lblItemsCount})
        Me.pnlEntry.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlEntry.Location = New System.Drawing.Point(0, 84)
        Me.pnlEntry.Name = "pnlEntry"
        Me.pnlEntry.Size = New System.Drawing.Size(1100, 40)
        Me.pnlEntry.TabIndex = 1
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(990, 11)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "باركود / كود الصنف"
        '
        'txtBarcode
        '
        Me.txtBarcode.Location = New System.Drawing.Point(780, 8)
        Me.txtBarcode.Name = "txtBarcode"
        Me.txtBarcode.Size = New System.Drawing.Size(200, 24)
        Me.txtBarcode.TabIndex = 0
        '
        'btnAddProduct
        '
        Me.btnAddProduct.Location = New System.Drawing.Point(640, 6)
        Me.btnAddProduct.Name = "btnAddProduct"
        Me.btnAddProduct.Size = New System.Drawing.Size(130, 28)
        Me.btnAddProduct.TabIndex = 1
        Me.btnAddProduct.Text = "بحث عن صنف (F2)"
        '
        'btnRemoveRow
        '
        Me.btnRemoveRow.Location = New System.Drawing.Point(520, 6)
        Me.btnRemoveRow.Name = "btnRemoveRow"
        Me.btnRemoveRow.Size = New System.Drawing.Size(110, 28)
        Me.btnRemoveRow.TabIndex = 2
        Me.btnRemoveRow.Text = "حذف الصنف"
        '
        'btnPrintBarcode
        '
        Me.btnPrintBarcode.Location = New System.Drawing.Point(400, 6)
        Me.btnPrintBarcode.Name = "btnPrintBarcode"
        Me.btnPrintBarcode.Size = New System.Drawing.Size(110, 28)
        Me.btnPrintBarcode.TabIndex = 3
        Me.btnPrintBarcode.Text = "طباعة باركود"
        '
        'lblItemsCount
        '
        Me.lblItemsCount.AutoSize = True
        Me.lblItemsCount.Location = New System.Drawing.Point(200, 11)
        Me.lblItemsCount.Name = "lblItemsCount"
        Me.lblItemsCount.Text = "عدد الأصناف: 0"
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Column7, Me.Column8, Me.Column4, Me.PurchaseBonusQty, Me.PurchaseUnitName, Me.Column5, Me.PurchaseDiscountPer, Me.PurchaseVATPer, Me.Column6, Me.PurchaseUnitPrice, Me.PurchasePrintBarcode, Me.PurchaseUnitLevel, Me.PurchaseUnitQty})
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.Location = New System.Drawing.Point(0, 124)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DataGridView1.Size = New System.Drawing.Size(1100, 330)
        Me.DataGridView1.TabIndex = 2
        '
        'Column1
        '
        Me.Column1.HeaderText = "ID"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Visible = False
        '
        'Column2
        '
        Me.Column2.HeaderText = "كود الصنف"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.Width = 90
        '
        'Column3
        '
        Me.Column3.HeaderText = "اسم الصنف"
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        Me.Column3.Width = 220
        '
        'Column7
        '
        Me.Column7.HeaderText = "الباركود"
        Me.Column7.Name = "Column7"
        Me.Column7.ReadOnly = True
        Me.Column7.Width = 110
        '
        'Column8
        '
        Me.Column8.HeaderText = "الصلاحية"
        Me.Column8.Name = "Column8"
        Me.Column8.Width = 75
        '
        'Column4
        '
        Me.Column4.HeaderText = "الكمية"
        Me.Column4.Name = "Column4"
        Me.Column4.Width = 60
        '
        'PurchaseBonusQty
        '
        Me.PurchaseBonusQty.HeaderText = "بونص"
        Me.PurchaseBonusQty.Name = "PurchaseBonusQty"
        Me.PurchaseBonusQty.Width = 55
        '
        'PurchaseUnitName
        '
        Me.PurchaseUnitName.HeaderText = "الوحدة"
        Me.PurchaseUnitName.Name = "PurchaseUnitName"
        Me.PurchaseUnitName.ReadOnly = True
        Me.PurchaseUnitName.Width = 60
        '
        'Column5
        '
        Me.Column5.HeaderText = "سعر الشراء"
        Me.Column5.Name = "Column5"
        Me.Column5.Width = 75
        '
        'PurchaseDiscountPer
        '
        Me.PurchaseDiscountPer.HeaderText = "خصم %"
        Me.PurchaseDiscountPer.Name = "PurchaseDiscountPer"
        Me.PurchaseDiscountPer.Width = 55
        '
        'PurchaseVATPer
        '
        Me.PurchaseVATPer.HeaderText = "ضريبة %"
        Me.PurchaseVATPer.Name = "PurchaseVATPer"
        Me.PurchaseVATPer.Width = 55
        '
        'Column6
        '
        Me.Column6.HeaderText = "الإجمالي"
        Me.Column6.Name = "Column6"
        Me.Column6.ReadOnly = True
        Me.Column6.Width = 85
        '
        'PurchaseUnitPrice
        '
        Me.PurchaseUnitPrice.HeaderText = "سعر البيع"
        Me.PurchaseUnitPrice.Name = "PurchaseUnitPrice"
        Me.PurchaseUnitPrice.Width = 75
        '
        'PurchasePrintBarcode
        '
        Me.PurchasePrintBarcode.HeaderText = "باركود"
        Me.PurchasePrintBarcode.Name = "PurchasePrintBarcode"
        Me.PurchasePrintBarcode.Width = 50
        '
        'PurchaseUnitLevel
        '
        Me.PurchaseUnitLevel.HeaderText = "UnitLevel"
        Me.PurchaseUnitLevel.Name = "PurchaseUnitLevel"
        Me.PurchaseUnitLevel.Visible = False
        '
        'PurchaseUnitQty
        '
        Me.PurchaseUnitQty.HeaderText = "UnitQty"
        Me.PurchaseUnitQty.Name = "PurchaseUnitQty"
        Me.PurchaseUnitQty.Visible = False
        '
        'pnlTotals
        '
        Me.pnlTotals.BackColor = System.Drawing.Color.AliceBlue
        Me.pnlTotals.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label9, Me.txtSubTotal, Me.Label10, Me.txtDiscountPer, Me.txtDiscount, Me.Label11, Me.txtVATPer, Me.txtVATAmt, Me.Label12, Me.txtFreightCharges, Me.Label13, Me.txtOtherCharges, Me.Label14, Me.txtTotal, Me.Label15, Me.txtRoundOff, Me.Label16, Me.txtGrandTotal, Me.Label17, Me.txtTotalPayment, Me.Label18, Me.txtPaymentDue, Me.Label19, Me.txtRemarks, Me.chkPrintBarcodeOnSave, Me.btnNew, Me.btnSave, Me.btnClose, Me.lblUser, Me.lblUserType})
        Me.pnlTotals.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlTotals.Location = New System.Drawing.Point(0, 454)
        Me.pnlTotals.Name = "pnlTotals"
        Me.pnlTotals.Size = New System.Drawing.Size(1100, 130)
        Me.pnlTotals.TabIndex = 3
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(1010, 12)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "إجمالي الأصناف"
        '
        'txtSubTotal
        '
        Me.txtSubTotal.Location = New System.Drawing.Point(900, 9)
        Me.txtSubTotal.Name = "txtSubTotal"
        Me.txtSubTotal.ReadOnly = True
        Me.txtSubTotal.Size = New System.Drawing.Size(100, 24)
        Me.txtSubTotal.Text = "0.00"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(840, 12)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "خصم %"
        '
        'txtDiscountPer
        '
        Me.txtDiscountPer.Location = New System.Drawing.Point(780, 9)
        Me.txtDiscountPer.Name = "txtDiscountPer"
        Me.txtDiscountPer.Size = New System.Drawing.Size(55, 24)
        Me.txtDiscountPer.Text = "0"
        '
        'txtDiscount
        '
        Me.txtDiscount.Location = New System.Drawing.Point(690, 9)
        Me.txtDiscount.Name = "txtDiscount"
        Me.txtDiscount.ReadOnly = True
        Me.txtDiscount.Size = New System.Drawing.Size(85, 24)
        Me.txtDiscount.Text = "0.00"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(625, 12)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "ضريبة %"
        '
        'txtVATPer
        '
        Me.txtVATPer.Location = New System.Drawing.Point(565, 9)
        Me.txtVATPer.Name = "txtVATPer"
        Me.txtVATPer.Size = New System.Drawing.Size(55, 24)
        Me.txtVATPer.Text = "0"
        '
        'txtVATAmt
        '
        Me.txtVATAmt.Location = New System.Drawing.Point(475, 9)
        Me.txtVATAmt.Name = "txtVATAmt"
        Me.txtVATAmt.ReadOnly = True
        Me.txtVATAmt.Size = New System.Drawing.Size(85, 24)
        Me.txtVATAmt.Text = "0.00"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(405, 12)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "مصاريف شحن"
        '
        'txtFreightCharges
        '
        Me.txtFreightCharges.Location = New System.Drawing.Point(320, 9)
        Me.txtFreightCharges.Name = "txtFreightCharges"
        Me.txtFreightCharges.Size = New System.Drawing.Size(80, 24)
        Me.txtFreightCharges.Text = "0"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(245, 12)
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "مصاريف أخرى"
        '
        'txtOtherCharges
        '
        Me.txtOtherCharges.Location = New System.Drawing.Point(160, 9)
        Me.txtOtherCharges.Name = "txtOtherCharges"
        Me.txtOtherCharges.Size = New System.Drawing.Size(80, 24)
        Me.txtOtherCharges.Text = "0"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(1040, 48)
        Me.Label14.Name = "Label14"
        Me.Label14.Text = "الإجمالي"
        '
        'txtTotal
        '
        Me.txtTotal.Location = New System.Drawing.Point(930, 45)
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.ReadOnly = True
        Me.txtTotal.Size = New System.Drawing.Size(100, 24)
        Me.txtTotal.Text = "0.00"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(860, 48)
        Me.Label15.Name = "Label15"
        Me.Label15.Text = "جبر الكسور"
        '
        'txtRoundOff
        '
        Me.txtRoundOff.Location = New System.Drawing.Point(780, 45)
        Me.txtRoundOff.Name = "txtRoundOff"
        Me.txtRoundOff.Size = New System.Drawing.Size(70, 24)
        Me.txtRoundOff.Text = "0"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(680, 48)
        Me.Label16.Name = "Label16"
        Me.Label16.Text = "الإجمالي بالرصيد"
        '
        'txtGrandTotal
        '
        Me.txtGrandTotal.Location = New System.Drawing.Point(570, 45)
        Me.txtGrandTotal.Name = "txtGrandTotal"
        Me.txtGrandTotal.ReadOnly = True
        Me.txtGrandTotal.Size = New System.Drawing.Size(100, 24)
        Me.txtGrandTotal.Text = "0.00"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(505, 48)
        Me.Label17.Name = "Label17"
        Me.Label17.Text = "المدفوع"
        '
        'txtTotalPayment
        '
        Me.txtTotalPayment.Location = New System.Drawing.Point(395, 45)
        Me.txtTotalPayment.Name = "txtTotalPayment"
        Me.txtTotalPayment.Size = New System.Drawing.Size(100, 24)
        Me.txtTotalPayment.Text = "0"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(320, 48)
        Me.Label18.Name = "Label18"
        Me.Label18.Text = "المتبقي"
        '
        'txtPaymentDue
        '
        Me.txtPaymentDue.Location = New System.Drawing.Point(210, 45)
        Me.txtPaymentDue.Name = "txtPaymentDue"
        Me.txtPaymentDue.ReadOnly = True
        Me.txtPaymentDue.Size = New System.Drawing.Size(100, 24)
        Me.txtPaymentDue.Text = "0.00"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(1040, 88)
        Me.Label19.Name = "Label19"
        Me.Label19.Text = "ملاحظات"
        '
        'txtRemarks
        '
        Me.txtRemarks.Location = New System.Drawing.Point(650, 85)
        Me.txtRemarks.Name = "txtRemarks"
        Me.txtRemarks.Size = New System.Drawing.Size(380, 24)
        '
        'chkPrintBarcodeOnSave
        '
        Me.chkPrintBarcodeOnSave.AutoSize = True
        Me.chkPrintBarcodeOnSave.Location = New System.Drawing.Point(470, 87)
        Me.chkPrintBarcodeOnSave.Name = "chkPrintBarcodeOnSave"
        Me.chkPrintBarcodeOnSave.Text = "طباعة الباركود بعد الحفظ"
        '
        'btnNew
        '
        Me.btnNew.Location = New System.Drawing.Point(340, 82)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(110, 34)
        Me.btnNew.Text = "جديد"
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnSave.Location = New System.Drawing.Point(220, 82)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(110, 34)
        Me.btnSave.Text = "حفظ (F10)"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(100, 82)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(110, 34)
        Me.btnClose.Text = "إغلاق"
        '
        'lblUser
        '
        Me.lblUser.AutoSize = True
        Me.lblUser.Location = New System.Drawing.Point(10, 90)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Visible = False
        '
        'lblUserType
        '
        Me.lblUserType.AutoSize = True
        Me.lblUserType.Location = New System.Drawing.Point(50, 90)
        Me.lblUserType.Name = "lblUserType"
        Me.lblUserType.Visible = False
        '
        'frmPurchaseEntry
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 584)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.pnlTotals)
        Me.Controls.Add(Me.pnlEntry)
        Me.Controls.Add(Me.pnlHeader)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!)
        Me.KeyPreview = True
        Me.Name = "frmPurchaseEntry"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Text = "فاتورة شراء"
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        Me.pnlEntry.ResumeLayout(False)
        Me.pnlEntry.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTotals.ResumeLayout(False)
        Me.pnlTotals.PerformLayout()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtInvoiceNo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents dtpDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbPurchaseType As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbstore As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtSupplierID As System.Windows.Forms.TextBox
    Friend WithEvents txtSupplierName As System.Windows.Forms.TextBox
    Friend WithEvents btnSelectSupplier As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtContactNo As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtPreviousDue As System.Windows.Forms.TextBox
    Friend WithEvents txtSup_ID As System.Windows.Forms.TextBox
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents pnlEntry As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtBarcode As System.Windows.Forms.TextBox
    Friend WithEvents btnAddProduct As System.Windows.Forms.Button
    Friend WithEvents btnRemoveRow As System.Windows.Forms.Button
    Friend WithEvents btnPrintBarcode As System.Windows.Forms.Button
    Friend WithEvents lblItemsCount As System.Windows.Forms.Label
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PurchaseBonusQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PurchaseUnitName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PurchaseDiscountPer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PurchaseVATPer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PurchaseUnitPrice As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PurchasePrintBarcode As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents PurchaseUnitLevel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PurchaseUnitQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlTotals As System.Windows.Forms.Panel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtSubTotal As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtDiscountPer As System.Windows.Forms.TextBox
    Friend WithEvents txtDiscount As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtVATPer As System.Windows.Forms.TextBox
    Friend WithEvents txtVATAmt As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtFreightCharges As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtOtherCharges As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtTotal As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtRoundOff As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtGrandTotal As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtTotalPayment As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtPaymentDue As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtRemarks As System.Windows.Forms.TextBox
    Friend WithEvents chkPrintBarcodeOnSave As System.Windows.Forms.CheckBox
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents lblUserType As System.Windows.Forms.Label
End Class

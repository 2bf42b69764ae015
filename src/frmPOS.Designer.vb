<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmPOS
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

    ''' <summary>
    ''' The screen is three bands around the lines grid: header (invoice, customer, salesman,
    ''' warehouse), item entry with the product search grid dgw under it, and the totals, payment
    ''' and command buttons. Hidden text boxes carry the ids the callers fill.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.pnlHeader = New FlowLayoutPanel()
        Me.pnlEntry = New FlowLayoutPanel()
        Me.pnlFooter = New FlowLayoutPanel()
        Me.pnlButtons = New FlowLayoutPanel()
        Me.DataGridView1 = New DataGridView()
        Me.dgw = New DataGridView()
        Me.txtID = New TextBox()
        Me.txtInvoiceNo = New TextBox()
        Me.dtpInvoiceDate = New DateTimePicker()
        Me.cmbstore = New ComboBox()
        Me.txtCID = New TextBox()
        Me.txtCustomerID = New TextBox()
        Me.txtCustomerName = New TextBox()
        Me.txtContactNo = New TextBox()
        Me.txtCustomerType = New TextBox()
        Me.txtSM_ID = New TextBox()
        Me.txtSalesmanID = New TextBox()
        Me.txtSalesman = New TextBox()
        Me.txtProductID = New TextBox()
        Me.txtProductCode = New TextBox()
        Me.txtProductName = New TextBox()
        Me.txtBarcode = New TextBox()
        Me.txtCostPrice = New TextBox()
        Me.txtVAT = New TextBox()
        Me.cmbUnit = New ComboBox()
        Me.cmbExpiry = New ComboBox()
        Me.txtQty = New TextBox()
        Me.txtSellingPrice = New TextBox()
        Me.txtDiscountPer = New TextBox()
        Me.btnAdd = New Button()
        Me.btnLookup = New Button()
        Me.btnProductInfo = New Button()
        Me.btnStock = New Button()
        Me.txtItemsCount = New TextBox()
        Me.txtGrandTotal = New TextBox()
        Me.txtInvoiceDiscountPer = New TextBox()
        Me.txtInvoiceDiscountAmount = New TextBox()
        Me.txtExtraCharges = New TextBox()
        Me.txtNetTotal = New TextBox()
        Me.cmbPaymentMethod = New ComboBox()
        Me.txtTotalPayment = New TextBox()
        Me.txtPaymentDue = New TextBox()
        Me.txtRemarks = New TextBox()
        Me.TxtNotes = New TextBox()
        Me.chkPrintAfterSave = New CheckBox()
        Me.btnNew = New Button()
        Me.btnSave = New Button()
        Me.Button2 = New Button()
        Me.btnUpdate = New Button()
        Me.btnDelete = New Button()
        Me.btnPrint = New Button()
        Me.Button3 = New Button()
        Me.btnLegacyInvoices = New Button()
        Me.lblUser = New Label()
        Me.lblUserType = New Label()
        Me.lblUser1 = New Label()
        Me.lblSet = New Label()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()

        For Each band As FlowLayoutPanel In {Me.pnlHeader, Me.pnlEntry, Me.pnlFooter, Me.pnlButtons}
            band.Dock = DockStyle.Top
            band.AutoSize = True
            band.Padding = New Padding(4)
            band.FlowDirection = FlowDirection.RightToLeft
            band.WrapContents = True
        Next
        Me.pnlFooter.Dock = DockStyle.Bottom
        Me.pnlButtons.Dock = DockStyle.Bottom
        Me.pnlButtons.BackColor = Color.Gainsboro

        ' Header
        Me.txtInvoiceNo.ReadOnly = True
        Me.txtInvoiceNo.Width = 90
        Me.dtpInvoiceDate.Format = DateTimePickerFormat.Custom
        Me.dtpInvoiceDate.CustomFormat = "dd/MM/yyyy HH:mm"
        Me.dtpInvoiceDate.Width = 140
        Me.cmbstore.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbstore.Width = 150
        Me.txtCustomerID.Width = 80
        Me.txtCustomerName.Width = 190
        Me.txtContactNo.Width = 110
        Me.txtCustomerType.ReadOnly = True
        Me.txtCustomerType.Width = 70
        Me.txtSalesmanID.Width = 70
        Me.txtSalesman.Width = 150
        AddField(Me.pnlHeader, "رقم الفاتورة", Me.txtInvoiceNo)
        AddField(Me.pnlHeader, "التاريخ", Me.dtpInvoiceDate)
        AddField(Me.pnlHeader, "المخزن", Me.cmbstore)
        AddField(Me.pnlHeader, "كود العميل", Me.txtCustomerID)
        AddField(Me.pnlHeader, "العميل", Me.txtCustomerName)
        AddField(Me.pnlHeader, "الموبايل", Me.txtContactNo)
        AddField(Me.pnlHeader, "النوع", Me.txtCustomerType)
        AddField(Me.pnlHeader, "كود المندوب", Me.txtSalesmanID)
        AddField(Me.pnlHeader, "المندوب", Me.txtSalesman)

        ' Item entry
        Me.txtProductCode.Width = 120
        Me.txtProductName.Width = 240
        Me.cmbUnit.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbUnit.Width = 90
        Me.cmbExpiry.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbExpiry.Width = 80
        Me.txtQty.Width = 60
        Me.txtQty.Text = "1"
        Me.txtSellingPrice.Width = 70
        Me.txtDiscountPer.Width = 50
        Me.txtDiscountPer.Text = "0"
        Me.btnAdd.Text = "إضافة"
        Me.btnLookup.Text = "بحث F2"
        Me.btnProductInfo.Text = "بيانات الصنف"
        Me.btnStock.Text = "المخزون"
        AddField(Me.pnlEntry, "الكود / الباركود", Me.txtProductCode)
        AddField(Me.pnlEntry, "الصنف", Me.txtProductName)
        AddField(Me.pnlEntry, "الوحدة", Me.cmbUnit)
        AddField(Me.pnlEntry, "الصلاحية", Me.cmbExpiry)
        AddField(Me.pnlEntry, "الكمية", Me.txtQty)
        AddField(Me.pnlEntry, "السعر", Me.txtSellingPrice)
        AddField(Me.pnlEntry, "خصم %", Me.txtDiscountPer)
        For Each b As Button In {Me.btnAdd, Me.btnLookup, Me.btnProductInfo, Me.btnStock}
            b.AutoSize = True
            Me.pnlEntry.Controls.Add(b)
        Next

        ' Ids, prices of the entry line and flags the callers read or fill.
        For Each hidden As Control In {Me.txtID, Me.txtCID, Me.txtSM_ID, Me.txtProductID, Me.txtBarcode, Me.txtCostPrice, Me.txtVAT, Me.lblSet}
            hidden.Visible = False
            Me.pnlHeader.Controls.Add(hidden)
        Next

        ' Product search results, shown under the entry band while typing a name.
        Me.dgw.Visible = False
        Me.dgw.ReadOnly = True
        Me.dgw.AllowUserToAddRows = False
        Me.dgw.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.dgw.MultiSelect = False
        Me.dgw.RowHeadersVisible = False
        Me.dgw.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Me.dgw.Size = New Size(640, 220)
        Me.dgw.Anchor = AnchorStyles.Top Or AnchorStyles.Right

        ' Lines
        Me.DataGridView1.Dock = DockStyle.Fill
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView1.BackgroundColor = Color.White
        AddLineColumn("colCode", "الكود", True)
        AddLineColumn("colName", "الصنف", True)
        AddLineColumn("colBarcode", "الباركود", True, False)
        AddLineColumn("colCost", "التكلفة", True, False)
        AddLineColumn("colPrice", "السعر", False)
        AddLineColumn("colMargin", "الربح", True, False)
        AddLineColumn("colQty", "الكمية", False)
        AddLineColumn("colUnit", "الوحدة", True)
        AddLineColumn("colAmount", "القيمة", True)
        AddLineColumn("colDiscountPer", "خصم %", False)
        AddLineColumn("colDiscount", "الخصم", True)
        AddLineColumn("colVATPer", "ضريبة %", True, False)
        AddLineColumn("colVAT", "الضريبة", True, False)
        AddLineColumn("colTotal", "الإجمالي", True)
        AddLineColumn("colPID", "PID", True, False)
        AddLineColumn("colExpiry", "الصلاحية", True)
        AddLineColumn("colUnitQty", "معامل الوحدة", True, False)
        AddLineColumn("colBasePrice", "سعر الوحدة", True, False)
        AddLineColumn("colUnitLevel", "مستوى الوحدة", True, False)
        Me.DataGridView1.Columns("colName").FillWeight = 250

        ' Totals and payment
        For Each box As TextBox In {Me.txtItemsCount, Me.txtGrandTotal, Me.txtNetTotal, Me.txtPaymentDue}
            box.ReadOnly = True
            box.Width = 90
            box.TextAlign = HorizontalAlignment.Center
        Next
        For Each box As TextBox In {Me.txtInvoiceDiscountPer, Me.txtInvoiceDiscountAmount, Me.txtExtraCharges, Me.txtTotalPayment}
            box.Width = 80
            box.Text = "0"
            box.TextAlign = HorizontalAlignment.Center
        Next
        Me.txtNetTotal.Font = New Font("Tahoma", 12, FontStyle.Bold)
        Me.txtNetTotal.Width = 120
        Me.cmbPaymentMethod.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbPaymentMethod.Width = 110
        Me.txtRemarks.Width = 200
        Me.TxtNotes.Width = 200
        Me.chkPrintAfterSave.Text = "طباعة بعد الحفظ"
        Me.chkPrintAfterSave.AutoSize = True
        Me.chkPrintAfterSave.Checked = True
        AddField(Me.pnlFooter, "عدد الأصناف", Me.txtItemsCount)
        AddField(Me.pnlFooter, "الإجمالي", Me.txtGrandTotal)
        AddField(Me.pnlFooter, "خصم %", Me.txtInvoiceDiscountPer)
        AddField(Me.pnlFooter, "قيمة الخصم", Me.txtInvoiceDiscountAmount)
        AddField(Me.pnlFooter, "مصاريف إضافية", Me.txtExtraCharges)
        AddField(Me.pnlFooter, "الصافي", Me.txtNetTotal)
        AddField(Me.pnlFooter, "طريقة الدفع", Me.cmbPaymentMethod)
        AddField(Me.pnlFooter, "المدفوع", Me.txtTotalPayment)
        AddField(Me.pnlFooter, "الباقي", Me.txtPaymentDue)
        AddField(Me.pnlFooter, "ملاحظات", Me.txtRemarks)
        AddField(Me.pnlFooter, "ملاحظات الفاتورة", Me.TxtNotes)
        Me.pnlFooter.Controls.Add(Me.chkPrintAfterSave)

        ' Commands
        Me.btnNew.Text = "جديد F5"
        Me.btnSave.Text = "حفظ F12"
        Me.Button2.Text = "تعليق F9"
        Me.btnUpdate.Text = "تعديل"
        Me.btnDelete.Text = "حذف"
        Me.btnPrint.Text = "طباعة"
        Me.Button3.Text = "إرسال واتساب"
        Me.btnLegacyInvoices.Text = "فواتير قديمة"
        For Each b As Button In {Me.btnNew, Me.btnSave, Me.Button2, Me.btnUpdate, Me.btnDelete, Me.btnPrint, Me.Button3, Me.btnLegacyInvoices}
            b.Size = New Size(110, 36)
            Me.pnlButtons.Controls.Add(b)
        Next
        For Each l As Label In {Me.lblUser, Me.lblUserType, Me.lblUser1}
            l.AutoSize = True
            l.Margin = New Padding(12, 12, 3, 3)
            Me.pnlButtons.Controls.Add(l)
        Next

        ' frmPOS
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ClientSize = New Size(1200, 700)
        Me.Font = New Font("Tahoma", 9.75F)
        Me.KeyPreview = True
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Name = "frmPOS"
        Me.Text = "فاتورة البيع"
        Me.TabText = Me.Text
        Me.Controls.Add(Me.dgw)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.pnlEntry)
        Me.Controls.Add(Me.pnlHeader)
        Me.Controls.Add(Me.pnlFooter)
        Me.Controls.Add(Me.pnlButtons)
        Me.dgw.BringToFront()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>A caption and its field, kept together when the band wraps.</summary>
    Private Shared Sub AddField(band As FlowLayoutPanel, caption As String, field As Control)
        Dim pair As New FlowLayoutPanel() With {.AutoSize = True, .WrapContents = False, .FlowDirection = FlowDirection.RightToLeft, .Margin = New Padding(0)}
        pair.Controls.Add(New Label() With {.Text = caption, .AutoSize = True, .Margin = New Padding(6, 8, 2, 3)})
        pair.Controls.Add(field)
        band.Controls.Add(pair)
    End Sub

    Private Sub AddLineColumn(name As String, header As String, isReadOnly As Boolean, Optional visible As Boolean = True)
        Dim index = Me.DataGridView1.Columns.Add(name, header)
        Me.DataGridView1.Columns(index).ReadOnly = isReadOnly
        Me.DataGridView1.Columns(index).Visible = visible
    End Sub

    Friend WithEvents pnlHeader As FlowLayoutPanel
    Friend WithEvents pnlEntry As FlowLayoutPanel
    Friend WithEvents pnlFooter As FlowLayoutPanel
    Friend WithEvents pnlButtons As FlowLayoutPanel
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents dgw As DataGridView
    Friend WithEvents txtID As TextBox
    Friend WithEvents txtInvoiceNo As TextBox
    Friend WithEvents dtpInvoiceDate As DateTimePicker
    Friend WithEvents cmbstore As ComboBox
    Friend WithEvents txtCID As TextBox
    Friend WithEvents txtCustomerID As TextBox
    Friend WithEvents txtCustomerName As TextBox
    Friend WithEvents txtContactNo As TextBox
    Friend WithEvents txtCustomerType As TextBox
    Friend WithEvents txtSM_ID As TextBox
    Friend WithEvents txtSalesmanID As TextBox
    Friend WithEvents txtSalesman As TextBox
    Friend WithEvents txtProductID As TextBox
    Friend WithEvents txtProductCode As TextBox
    Friend WithEvents txtProductName As TextBox
    Friend WithEvents txtBarcode As TextBox
    Friend WithEvents txtCostPrice As TextBox
    Friend WithEvents txtVAT As TextBox
    Friend WithEvents cmbUnit As ComboBox
    Friend WithEvents cmbExpiry As ComboBox
    Friend WithEvents txtQty As TextBox
    Friend WithEvents txtSellingPrice As TextBox
    Friend WithEvents txtDiscountPer As TextBox
    Friend WithEvents btnAdd As Button
    Friend WithEvents btnLookup As Button
    Friend WithEvents btnProductInfo As Button
    Friend WithEvents btnStock As Button
    Friend WithEvents txtItemsCount As TextBox
    Friend WithEvents txtGrandTotal As TextBox
    Friend WithEvents txtInvoiceDiscountPer As TextBox
    Friend WithEvents txtInvoiceDiscountAmount As TextBox
    Friend WithEvents txtExtraCharges As TextBox
    Friend WithEvents txtNetTotal As TextBox
    Friend WithEvents cmbPaymentMethod As ComboBox
    Friend WithEvents txtTotalPayment As TextBox
    Friend WithEvents txtPaymentDue As TextBox
    Friend WithEvents txtRemarks As TextBox
    Friend WithEvents TxtNotes As TextBox
    Friend WithEvents chkPrintAfterSave As CheckBox
    Friend WithEvents btnNew As Button
    Friend WithEvents btnSave As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents btnUpdate As Button
    Friend WithEvents btnDelete As Button
    Friend WithEvents btnPrint As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents btnLegacyInvoices As Button
    Friend WithEvents lblUser As Label
    Friend WithEvents lblUserType As Label
    Friend WithEvents lblUser1 As Label
    Friend WithEvents lblSet As Label
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmServiceBilling
    Inherits System.Windows.Forms.Form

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
    ''' Header with the service ticket, the product entry line the current-stock screen fills, the
    ''' parts grid, and the charges, tax, payment and commands.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.pnlHeader = New FlowLayoutPanel()
        Me.pnlEntry = New FlowLayoutPanel()
        Me.pnlFooter = New FlowLayoutPanel()
        Me.dgw = New DataGridView()
        Me.txtInvoiceNo = New TextBox()
        Me.dtpInvoiceDate = New DateTimePicker()
        Me.txtServiceID = New TextBox()
        Me.txtServiceCode = New TextBox()
        Me.txtCustomerName = New TextBox()
        Me.txtItemDescription = New TextBox()
        Me.txtProductID = New TextBox()
        Me.txtProductCode = New TextBox()
        Me.txtProductName = New TextBox()
        Me.txtBarcode = New TextBox()
        Me.txtCostPrice = New TextBox()
        Me.txtSellingPrice = New TextBox()
        Me.txtMargin = New TextBox()
        Me.txtDiscountPer = New TextBox()
        Me.txtVAT = New TextBox()
        Me.txtQty = New TextBox()
        Me.btnAdd = New Button()
        Me.btnSelectProduct = New Button()
        Me.txtProductCharges = New TextBox()
        Me.txtRepairCharges = New TextBox()
        Me.txtUpfront = New TextBox()
        Me.txtServiceTaxPer = New TextBox()
        Me.txtServiceTax = New TextBox()
        Me.txtGrandTotal = New TextBox()
        Me.cmbPaymentMode = New ComboBox()
        Me.txtTotalPaid = New TextBox()
        Me.txtBalance = New TextBox()
        Me.txtRemarks = New TextBox()
        Me.btnNew = New Button()
        Me.btnSave = New Button()
        Me.btnPrint = New Button()
        Me.btnClose = New Button()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()

        For Each band As FlowLayoutPanel In {Me.pnlHeader, Me.pnlEntry, Me.pnlFooter}
            band.AutoSize = True
            band.Padding = New Padding(4)
            band.FlowDirection = FlowDirection.RightToLeft
            band.Dock = DockStyle.Top
        Next
        Me.pnlFooter.Dock = DockStyle.Bottom
        For Each box As TextBox In {Me.txtInvoiceNo, Me.txtCustomerName, Me.txtItemDescription, Me.txtProductCharges, Me.txtServiceTax, Me.txtGrandTotal, Me.txtBalance}
            box.ReadOnly = True
        Next
        Me.txtInvoiceNo.Width = 80
        Me.dtpInvoiceDate.Format = DateTimePickerFormat.Short
        Me.dtpInvoiceDate.Width = 110
        Me.txtServiceCode.Width = 100
        Me.txtCustomerName.Width = 180
        Me.txtItemDescription.Width = 260
        AddField(Me.pnlHeader, "رقم الفاتورة", Me.txtInvoiceNo)
        AddField(Me.pnlHeader, "التاريخ", Me.dtpInvoiceDate)
        AddField(Me.pnlHeader, "كود الخدمة", Me.txtServiceCode)
        AddField(Me.pnlHeader, "العميل", Me.txtCustomerName)
        AddField(Me.pnlHeader, "الجهاز / المشكلة", Me.txtItemDescription)

        Me.txtProductCode.Width = 110
        Me.txtProductName.Width = 220
        Me.txtSellingPrice.Width = 70
        Me.txtDiscountPer.Width = 50
        Me.txtQty.Width = 50
        Me.btnAdd.Text = "إضافة"
        Me.btnAdd.AutoSize = True
        Me.btnSelectProduct.Text = "اختيار من المخزون"
        Me.btnSelectProduct.AutoSize = True
        AddField(Me.pnlEntry, "الكود", Me.txtProductCode)
        AddField(Me.pnlEntry, "الصنف", Me.txtProductName)
        AddField(Me.pnlEntry, "السعر", Me.txtSellingPrice)
        AddField(Me.pnlEntry, "خصم %", Me.txtDiscountPer)
        AddField(Me.pnlEntry, "الكمية", Me.txtQty)
        Me.pnlEntry.Controls.AddRange(New Control() {Me.btnAdd, Me.btnSelectProduct})
        For Each hidden As Control In {Me.txtServiceID, Me.txtProductID, Me.txtBarcode, Me.txtCostPrice, Me.txtMargin, Me.txtVAT}
            hidden.Visible = False
            Me.pnlEntry.Controls.Add(hidden)
        Next

        Me.dgw.Dock = DockStyle.Fill
        Me.dgw.AllowUserToAddRows = False
        Me.dgw.ReadOnly = True
        Me.dgw.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.dgw.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Me.dgw.BackgroundColor = Color.White
        For Each column In {({"colPID", "PID"}), ({"colCode", "الكود"}), ({"colName", "الصنف"}), ({"colBarcode", "الباركود"}), ({"colCost", "التكلفة"}), ({"colPrice", "السعر"}),
                            ({"colMargin", "الربح"}), ({"colQty", "الكمية"}), ({"colAmount", "القيمة"}), ({"colDiscountPer", "خصم %"}), ({"colDiscount", "الخصم"}),
                            ({"colVATPer", "ضريبة %"}), ({"colVAT", "الضريبة"}), ({"colTotal", "الإجمالي"})}
            Me.dgw.Columns.Add(column(0), column(1))
        Next
        For Each hidden In {"colPID", "colBarcode", "colCost", "colMargin"}
            Me.dgw.Columns(hidden).Visible = False
        Next
        Me.dgw.Columns("colName").FillWeight = 250

        For Each box As TextBox In {Me.txtProductCharges, Me.txtRepairCharges, Me.txtUpfront, Me.txtServiceTaxPer, Me.txtServiceTax, Me.txtGrandTotal, Me.txtTotalPaid, Me.txtBalance}
            box.Width = 80
            box.Text = "0"
            box.TextAlign = HorizontalAlignment.Center
        Next
        Me.cmbPaymentMode.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbPaymentMode.Items.AddRange(New Object() {"نقدي", "فيزا", "أجل"})
        Me.cmbPaymentMode.SelectedIndex = 0
        Me.txtRemarks.Width = 200
        AddField(Me.pnlFooter, "قطع الغيار", Me.txtProductCharges)
        AddField(Me.pnlFooter, "أجر الإصلاح", Me.txtRepairCharges)
        AddField(Me.pnlFooter, "ضريبة الخدمة %", Me.txtServiceTaxPer)
        AddField(Me.pnlFooter, "الضريبة", Me.txtServiceTax)
        AddField(Me.pnlFooter, "الإجمالي", Me.txtGrandTotal)
        AddField(Me.pnlFooter, "المقدم", Me.txtUpfront)
        AddField(Me.pnlFooter, "طريقة الدفع", Me.cmbPaymentMode)
        AddField(Me.pnlFooter, "المدفوع", Me.txtTotalPaid)
        AddField(Me.pnlFooter, "الباقي", Me.txtBalance)
        AddField(Me.pnlFooter, "ملاحظات", Me.txtRemarks)
        Me.btnNew.Text = "جديد"
        Me.btnSave.Text = "حفظ"
        Me.btnPrint.Text = "طباعة"
        Me.btnClose.Text = "إغلاق"
        For Each b As Button In {Me.btnNew, Me.btnSave, Me.btnPrint, Me.btnClose}
            b.Size = New Size(100, 34)
            Me.pnlFooter.Controls.Add(b)
        Next

        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ClientSize = New Size(1050, 600)
        Me.Font = New Font("Tahoma", 9.75F)
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Name = "frmServiceBilling"
        Me.Text = "فاتورة خدمة"
        Me.Controls.Add(Me.dgw)
        Me.Controls.Add(Me.pnlEntry)
        Me.Controls.Add(Me.pnlHeader)
        Me.Controls.Add(Me.pnlFooter)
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

    Friend WithEvents pnlHeader As FlowLayoutPanel
    Friend WithEvents pnlEntry As FlowLayoutPanel
    Friend WithEvents pnlFooter As FlowLayoutPanel
    Friend WithEvents dgw As DataGridView
    Friend WithEvents txtInvoiceNo As TextBox
    Friend WithEvents dtpInvoiceDate As DateTimePicker
    Friend WithEvents txtServiceID As TextBox
    Friend WithEvents txtServiceCode As TextBox
    Friend WithEvents txtCustomerName As TextBox
    Friend WithEvents txtItemDescription As TextBox
    Friend WithEvents txtProductID As TextBox
    Friend WithEvents txtProductCode As TextBox
    Friend WithEvents txtProductName As TextBox
    Friend WithEvents txtBarcode As TextBox
    Friend WithEvents txtCostPrice As TextBox
    Friend WithEvents txtSellingPrice As TextBox
    Friend WithEvents txtMargin As TextBox
    Friend WithEvents txtDiscountPer As TextBox
    Friend WithEvents txtVAT As TextBox
    Friend WithEvents txtQty As TextBox
    Friend WithEvents btnAdd As Button
    Friend WithEvents btnSelectProduct As Button
    Friend WithEvents txtProductCharges As TextBox
    Friend WithEvents txtRepairCharges As TextBox
    Friend WithEvents txtUpfront As TextBox
    Friend WithEvents txtServiceTaxPer As TextBox
    Friend WithEvents txtServiceTax As TextBox
    Friend WithEvents txtGrandTotal As TextBox
    Friend WithEvents cmbPaymentMode As ComboBox
    Friend WithEvents txtTotalPaid As TextBox
    Friend WithEvents txtBalance As TextBox
    Friend WithEvents txtRemarks As TextBox
    Friend WithEvents btnNew As Button
    Friend WithEvents btnSave As Button
    Friend WithEvents btnPrint As Button
    Friend WithEvents btnClose As Button
End Class

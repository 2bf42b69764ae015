<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSalesReturn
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
    ''' Header with the invoice being returned, the lines grid with the quantity to return on each,
    ''' and the refund account, total and commands at the bottom.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.pnlHeader = New FlowLayoutPanel()
        Me.pnlFooter = New FlowLayoutPanel()
        Me.dgw = New DataGridView()
        Me.txtInvoiceNo = New TextBox()
        Me.txtInvoiceDate = New TextBox()
        Me.txtCustomerID = New TextBox()
        Me.txtCustomerName = New TextBox()
        Me.txtStore = New TextBox()
        Me.txtReturnNo = New TextBox()
        Me.dtpReturnDate = New DateTimePicker()
        Me.cmbRefundAccount = New ComboBox()
        Me.chkCurrencyRefund = New CheckBox()
        Me.cmbCurrency = New ComboBox()
        Me.txtGrandTotal = New TextBox()
        Me.btnNew = New Button()
        Me.btnSave = New Button()
        Me.btnDelete = New Button()
        Me.btnRecords = New Button()
        Me.btnClose = New Button()
        Me.lblUser = New Label()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()

        For Each band As FlowLayoutPanel In {Me.pnlHeader, Me.pnlFooter}
            band.AutoSize = True
            band.Padding = New Padding(4)
            band.FlowDirection = FlowDirection.RightToLeft
        Next
        Me.pnlHeader.Dock = DockStyle.Top
        Me.pnlFooter.Dock = DockStyle.Bottom
        For Each box As TextBox In {Me.txtInvoiceDate, Me.txtCustomerID, Me.txtCustomerName, Me.txtStore, Me.txtReturnNo, Me.txtGrandTotal}
            box.ReadOnly = True
        Next
        Me.txtInvoiceNo.Width = 100
        Me.txtInvoiceDate.Width = 130
        Me.txtCustomerID.Width = 80
        Me.txtCustomerName.Width = 190
        Me.txtStore.Width = 120
        Me.txtReturnNo.Width = 80
        Me.dtpReturnDate.Format = DateTimePickerFormat.Custom
        Me.dtpReturnDate.CustomFormat = "dd/MM/yyyy HH:mm"
        Me.dtpReturnDate.Width = 140
        AddField(Me.pnlHeader, "رقم الفاتورة", Me.txtInvoiceNo)
        AddField(Me.pnlHeader, "تاريخ الفاتورة", Me.txtInvoiceDate)
        AddField(Me.pnlHeader, "كود العميل", Me.txtCustomerID)
        AddField(Me.pnlHeader, "العميل", Me.txtCustomerName)
        AddField(Me.pnlHeader, "المخزن", Me.txtStore)
        AddField(Me.pnlHeader, "رقم المرتجع", Me.txtReturnNo)
        AddField(Me.pnlHeader, "تاريخ المرتجع", Me.dtpReturnDate)

        Me.dgw.Dock = DockStyle.Fill
        Me.dgw.AllowUserToAddRows = False
        Me.dgw.AllowUserToDeleteRows = False
        Me.dgw.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Me.dgw.BackgroundColor = Color.White
        For Each column In {({"colPID", "PID"}), ({"colCode", "الكود"}), ({"colName", "الصنف"}), ({"colBarcode", "الباركود"}), ({"colUnit", "الوحدة"}), ({"colExpiry", "الصلاحية"}),
                            ({"colSoldQty", "الكمية المباعة"}), ({"colReturnedQty", "مرتجع سابق"}), ({"colRemaining", "المتاح للإرجاع"}), ({"colReturnQty", "كمية المرتجع"}),
                            ({"colPrice", "السعر"}), ({"colNetPrice", "صافي الوحدة"}), ({"colAmount", "قيمة المرتجع"}), ({"colUnitQty", "معامل الوحدة"}), ({"colCost", "التكلفة"}),
                            ({"colVATPer", "ضريبة %"}), ({"colDiscountPer", "خصم %"})}
            Dim index = Me.dgw.Columns.Add(column(0), column(1))
            Me.dgw.Columns(index).ReadOnly = column(0) <> "colReturnQty"
        Next
        For Each hidden In {"colPID", "colBarcode", "colUnitQty", "colCost", "colVATPer", "colDiscountPer"}
            Me.dgw.Columns(hidden).Visible = False
        Next
        Me.dgw.Columns("colName").FillWeight = 250

        Me.cmbRefundAccount.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbRefundAccount.Width = 220
        Me.chkCurrencyRefund.Text = "رد بالعملة"
        Me.chkCurrencyRefund.AutoSize = True
        Me.cmbCurrency.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbCurrency.Width = 150
        Me.txtGrandTotal.Width = 110
        Me.txtGrandTotal.Font = New Font("Tahoma", 12, FontStyle.Bold)
        Me.btnNew.Text = "جديد"
        Me.btnSave.Text = "حفظ المرتجع"
        Me.btnDelete.Text = "حذف المرتجع"
        Me.btnRecords.Text = "سجل المرتجعات"
        Me.btnClose.Text = "إغلاق"
        AddField(Me.pnlFooter, "رد المبلغ من", Me.cmbRefundAccount)
        Me.pnlFooter.Controls.Add(Me.chkCurrencyRefund)
        Me.pnlFooter.Controls.Add(Me.cmbCurrency)
        AddField(Me.pnlFooter, "إجمالي المرتجع", Me.txtGrandTotal)
        For Each b As Button In {Me.btnNew, Me.btnSave, Me.btnDelete, Me.btnRecords, Me.btnClose}
            b.Size = New Size(110, 34)
            Me.pnlFooter.Controls.Add(b)
        Next
        Me.lblUser.AutoSize = True
        Me.lblUser.Margin = New Padding(12, 10, 3, 3)
        Me.pnlFooter.Controls.Add(Me.lblUser)

        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ClientSize = New Size(1100, 620)
        Me.Font = New Font("Tahoma", 9.75F)
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Name = "frmSalesReturn"
        Me.Text = "مرتجع بيع"
        Me.Controls.Add(Me.dgw)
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
    Friend WithEvents pnlFooter As FlowLayoutPanel
    Friend WithEvents dgw As DataGridView
    Friend WithEvents txtInvoiceNo As TextBox
    Friend WithEvents txtInvoiceDate As TextBox
    Friend WithEvents txtCustomerID As TextBox
    Friend WithEvents txtCustomerName As TextBox
    Friend WithEvents txtStore As TextBox
    Friend WithEvents txtReturnNo As TextBox
    Friend WithEvents dtpReturnDate As DateTimePicker
    Friend WithEvents cmbRefundAccount As ComboBox
    Friend WithEvents chkCurrencyRefund As CheckBox
    Friend WithEvents cmbCurrency As ComboBox
    Friend WithEvents txtGrandTotal As TextBox
    Friend WithEvents btnNew As Button
    Friend WithEvents btnSave As Button
    Friend WithEvents btnDelete As Button
    Friend WithEvents btnRecords As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents lblUser As Label
End Class

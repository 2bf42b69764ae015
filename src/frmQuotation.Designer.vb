<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmQuotation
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
    ''' Two tabs: the quotation being written (customer, lines, total) and the list of saved
    ''' quotations, where a double-click opens one.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.tabMain = New TabControl()
        Me.tabEntry = New TabPage()
        Me.tabList = New TabPage()
        Me.pnlHeader = New FlowLayoutPanel()
        Me.pnlFooter = New FlowLayoutPanel()
        Me.dgwItems = New DataGridView()
        Me.dgwList = New DataGridView()
        Me.txtQuotationID = New TextBox()
        Me.txtQuotationNo = New TextBox()
        Me.dtpDate = New DateTimePicker()
        Me.txtCID = New TextBox()
        Me.txtCustomerID = New TextBox()
        Me.txtCustomerName = New TextBox()
        Me.txtProductCode = New TextBox()
        Me.txtQty = New TextBox()
        Me.btnAdd = New Button()
        Me.btnLookup = New Button()
        Me.txtGrandTotal = New TextBox()
        Me.txtRemarks = New TextBox()
        Me.btnNew = New Button()
        Me.btnSave = New Button()
        Me.btnDelete = New Button()
        Me.btnPrint = New Button()
        CType(Me.dgwItems, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgwList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()

        For Each band As FlowLayoutPanel In {Me.pnlHeader, Me.pnlFooter}
            band.AutoSize = True
            band.Padding = New Padding(4)
            band.FlowDirection = FlowDirection.RightToLeft
        Next
        Me.pnlHeader.Dock = DockStyle.Top
        Me.pnlFooter.Dock = DockStyle.Bottom
        Me.txtQuotationID.Visible = False
        Me.txtCID.Visible = False
        Me.txtQuotationNo.ReadOnly = True
        Me.txtQuotationNo.Width = 80
        Me.dtpDate.Format = DateTimePickerFormat.Short
        Me.dtpDate.Width = 110
        Me.txtCustomerID.Width = 80
        Me.txtCustomerName.Width = 200
        Me.txtProductCode.Width = 130
        Me.txtQty.Width = 60
        Me.txtQty.Text = "1"
        Me.btnAdd.Text = "إضافة"
        Me.btnAdd.AutoSize = True
        Me.btnLookup.Text = "بحث عن صنف"
        Me.btnLookup.AutoSize = True
        AddField(Me.pnlHeader, "رقم العرض", Me.txtQuotationNo)
        AddField(Me.pnlHeader, "التاريخ", Me.dtpDate)
        AddField(Me.pnlHeader, "كود العميل", Me.txtCustomerID)
        AddField(Me.pnlHeader, "العميل", Me.txtCustomerName)
        AddField(Me.pnlHeader, "الكود / الباركود", Me.txtProductCode)
        AddField(Me.pnlHeader, "الكمية", Me.txtQty)
        Me.pnlHeader.Controls.AddRange(New Control() {Me.btnAdd, Me.btnLookup, Me.txtQuotationID, Me.txtCID})

        Me.dgwItems.Dock = DockStyle.Fill
        Me.dgwItems.AllowUserToAddRows = False
        Me.dgwItems.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Me.dgwItems.BackgroundColor = Color.White
        For Each column In {({"colPID", "PID"}), ({"colCode", "الكود"}), ({"colName", "الصنف"}), ({"colPrice", "السعر"}), ({"colQty", "الكمية"}), ({"colAmount", "القيمة"}),
                            ({"colDiscountPer", "خصم %"}), ({"colDiscount", "الخصم"}), ({"colVATPer", "ضريبة %"}), ({"colVAT", "الضريبة"}), ({"colTotal", "الإجمالي"})}
            Dim index = Me.dgwItems.Columns.Add(column(0), column(1))
            Me.dgwItems.Columns(index).ReadOnly = Not {"colPrice", "colQty", "colDiscountPer"}.Contains(column(0))
        Next
        Me.dgwItems.Columns("colPID").Visible = False
        Me.dgwItems.Columns("colName").FillWeight = 250

        Me.txtGrandTotal.ReadOnly = True
        Me.txtGrandTotal.Width = 110
        Me.txtGrandTotal.Font = New Font("Tahoma", 12, FontStyle.Bold)
        Me.txtRemarks.Width = 260
        Me.btnNew.Text = "جديد"
        Me.btnSave.Text = "حفظ"
        Me.btnDelete.Text = "حذف"
        Me.btnPrint.Text = "طباعة"
        AddField(Me.pnlFooter, "الإجمالي", Me.txtGrandTotal)
        AddField(Me.pnlFooter, "ملاحظات", Me.txtRemarks)
        For Each b As Button In {Me.btnNew, Me.btnSave, Me.btnDelete, Me.btnPrint}
            b.Size = New Size(100, 34)
            Me.pnlFooter.Controls.Add(b)
        Next

        Me.dgwList.Dock = DockStyle.Fill
        Me.dgwList.ReadOnly = True
        Me.dgwList.AllowUserToAddRows = False
        Me.dgwList.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.dgwList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Me.dgwList.BackgroundColor = Color.White

        Me.tabEntry.Text = "عرض سعر"
        Me.tabEntry.Controls.Add(Me.dgwItems)
        Me.tabEntry.Controls.Add(Me.pnlHeader)
        Me.tabEntry.Controls.Add(Me.pnlFooter)
        Me.tabList.Text = "قائمة عروض الأسعار"
        Me.tabList.Controls.Add(Me.dgwList)
        Me.tabMain.Dock = DockStyle.Fill
        Me.tabMain.RightToLeftLayout = True
        Me.tabMain.TabPages.Add(Me.tabEntry)
        Me.tabMain.TabPages.Add(Me.tabList)

        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ClientSize = New Size(1000, 600)
        Me.Font = New Font("Tahoma", 9.75F)
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Name = "frmQuotation"
        Me.Text = "عرض سعر"
        Me.Controls.Add(Me.tabMain)
        CType(Me.dgwItems, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgwList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>A caption and its field, kept together when the band wraps.</summary>
    Private Shared Sub AddField(band As FlowLayoutPanel, caption As String, field As Control)
        Dim pair As New FlowLayoutPanel() With {.AutoSize = True, .WrapContents = False, .FlowDirection = FlowDirection.RightToLeft, .Margin = New Padding(0)}
        pair.Controls.Add(New Label() With {.Text = caption, .AutoSize = True, .Margin = New Padding(6, 8, 2, 3)})
        pair.Controls.Add(field)
        band.Controls.Add(pair)
    End Sub

    Friend WithEvents tabMain As TabControl
    Friend WithEvents tabEntry As TabPage
    Friend WithEvents tabList As TabPage
    Friend WithEvents pnlHeader As FlowLayoutPanel
    Friend WithEvents pnlFooter As FlowLayoutPanel
    Friend WithEvents dgwItems As DataGridView
    Friend WithEvents dgwList As DataGridView
    Friend WithEvents txtQuotationID As TextBox
    Friend WithEvents txtQuotationNo As TextBox
    Friend WithEvents dtpDate As DateTimePicker
    Friend WithEvents txtCID As TextBox
    Friend WithEvents txtCustomerID As TextBox
    Friend WithEvents txtCustomerName As TextBox
    Friend WithEvents txtProductCode As TextBox
    Friend WithEvents txtQty As TextBox
    Friend WithEvents btnAdd As Button
    Friend WithEvents btnLookup As Button
    Friend WithEvents txtGrandTotal As TextBox
    Friend WithEvents txtRemarks As TextBox
    Friend WithEvents btnNew As Button
    Friend WithEvents btnSave As Button
    Friend WithEvents btnDelete As Button
    Friend WithEvents btnPrint As Button
End Class

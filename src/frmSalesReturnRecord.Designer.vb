<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSalesReturnRecord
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.lblTotalAmount = New System.Windows.Forms.Label()
        Me.lblSourceBreakdown = New System.Windows.Forms.Label()
        Me.lblItemsCount = New System.Windows.Forms.Label()
        Me.lblReturnsCount = New System.Windows.Forms.Label()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tabInvoices = New System.Windows.Forms.TabPage()
        Me.dgw = New System.Windows.Forms.DataGridView()
        Me.tabItems = New System.Windows.Forms.TabPage()
        Me.dgwItems = New System.Windows.Forms.DataGridView()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnExportExcel = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnGetData = New System.Windows.Forms.Button()
        Me.cmbReturnMode = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtProductCode = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtInvoiceNo = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtCustomerName = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.dtpDateTo = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.dtpDateFrom = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lblSet = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tabInvoices.SuspendLayout()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabItems.SuspendLayout()
        CType(Me.dgwItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Panel5)
        Me.Panel1.Controls.Add(Me.tabMain)
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1400, 760)
        Me.Panel1.TabIndex = 0
        '
        'Panel5
        '
        Me.Panel5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel5.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.lblTotalAmount)
        Me.Panel5.Controls.Add(Me.lblSourceBreakdown)
        Me.Panel5.Controls.Add(Me.lblItemsCount)
        Me.Panel5.Controls.Add(Me.lblReturnsCount)
        Me.Panel5.Location = New System.Drawing.Point(10, 618)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(1378, 92)
        Me.Panel5.TabIndex = 2
        '
        'lblTotalAmount
        '
        Me.lblTotalAmount.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblTotalAmount.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblTotalAmount.Location = New System.Drawing.Point(13, 17)
        Me.lblTotalAmount.Name = "lblTotalAmount"
        Me.lblTotalAmount.Size = New System.Drawing.Size(280, 24)
        Me.lblTotalAmount.TabIndex = 2
        Me.lblTotalAmount.Text = "إجمالي المرتجع: 0.00"
        Me.lblTotalAmount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSourceBreakdown
        '
        Me.lblSourceBreakdown.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Bold)
        Me.lblSourceBreakdown.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(121, Byte), Integer), CType(CType(107, Byte), Integer))
        Me.lblSourceBreakdown.Location = New System.Drawing.Point(13, 54)
        Me.lblSourceBreakdown.Name = "lblSourceBreakdown"
        Me.lblSourceBreakdown.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblSourceBreakdown.Size = New System.Drawing.Size(1350, 28)
        Me.lblSourceBreakdown.TabIndex = 3
        Me.lblSourceBreakdown.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblItemsCount
        '
        Me.lblItemsCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblItemsCount.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblItemsCount.Location = New System.Drawing.Point(574, 17)
        Me.lblItemsCount.Name = "lblItemsCount"
        Me.lblItemsCount.Size = New System.Drawing.Size(210, 24)
        Me.lblItemsCount.TabIndex = 1
        Me.lblItemsCount.Text = "عدد الأصناف: 0"
        Me.lblItemsCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblReturnsCount
        '
        Me.lblReturnsCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblReturnsCount.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblReturnsCount.Location = New System.Drawing.Point(1177, 17)
        Me.lblReturnsCount.Name = "lblReturnsCount"
        Me.lblReturnsCount.Size = New System.Drawing.Size(200, 24)
        Me.lblReturnsCount.TabIndex = 0
        Me.lblReturnsCount.Text = "عدد المرتجعات: 0"
        Me.lblReturnsCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tabMain
        '
        Me.tabMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabMain.Controls.Add(Me.tabInvoices)
        Me.tabMain.Controls.Add(Me.tabItems)
        Me.tabMain.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.tabMain.Location = New System.Drawing.Point(10, 174)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.tabMain.RightToLeftLayout = True
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(1378, 435)
        Me.tabMain.TabIndex = 3
        '
        'tabInvoices
        '
        Me.tabInvoices.Controls.Add(Me.dgw)
        Me.tabInvoices.Location = New System.Drawing.Point(4, 29)
        Me.tabInvoices.Name = "tabInvoices"
        Me.tabInvoices.Padding = New System.Windows.Forms.Padding(6)
        Me.tabInvoices.Size = New System.Drawing.Size(1370, 435)
        Me.tabInvoices.TabIndex = 0
        Me.tabInvoices.Text = "الفواتير"
        Me.tabInvoices.UseVisualStyleBackColor = True
        '
        'dgw
        '
        Me.dgw.AllowUserToAddRows = False
        Me.dgw.AllowUserToDeleteRows = False
        Me.dgw.AllowUserToResizeRows = False
        Me.dgw.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgw.BackgroundColor = System.Drawing.Color.White
        Me.dgw.ColumnHeadersHeight = 36
        Me.dgw.EnableHeadersVisualStyles = False
        Me.dgw.GridColor = System.Drawing.Color.Gainsboro
        Me.dgw.Location = New System.Drawing.Point(6, 6)
        Me.dgw.MultiSelect = False
        Me.dgw.Name = "dgw"
        Me.dgw.ReadOnly = True
        Me.dgw.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgw.RowHeadersWidth = 25
        Me.dgw.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgw.RowTemplate.Height = 28
        Me.dgw.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgw.Size = New System.Drawing.Size(1358, 423)
        Me.dgw.TabIndex = 0
        '
        'tabItems
        '
        Me.tabItems.Controls.Add(Me.dgwItems)
        Me.tabItems.Location = New System.Drawing.Point(4, 29)
        Me.tabItems.Name = "tabItems"
        Me.tabItems.Padding = New System.Windows.Forms.Padding(6)
        Me.tabItems.Size = New System.Drawing.Size(1370, 435)
        Me.tabItems.TabIndex = 1
        Me.tabItems.Text = "الأصناف"
        Me.tabItems.UseVisualStyleBackColor = True
        '
        'dgwItems
        '
        Me.dgwItems.AllowUserToAddRows = False
        Me.dgwItems.AllowUserToDeleteRows = False
        Me.dgwItems.AllowUserToResizeRows = False
        Me.dgwItems.BackgroundColor = System.Drawing.Color.White
        Me.dgwItems.ColumnHeadersHeight = 36
        Me.dgwItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgwItems.EnableHeadersVisualStyles = False
        Me.dgwItems.GridColor = System.Drawing.Color.Gainsboro
        Me.dgwItems.Location = New System.Drawing.Point(6, 6)
        Me.dgwItems.MultiSelect = False
        Me.dgwItems.Name = "dgwItems"
        Me.dgwItems.ReadOnly = True
        Me.dgwItems.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgwItems.RowHeadersWidth = 25
        Me.dgwItems.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgwItems.RowTemplate.Height = 28
        Me.dgwItems.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgwItems.Size = New System.Drawing.Size(1358, 423)
        Me.dgwItems.TabIndex = 0
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BackColor = System.Drawing.Color.White
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.btnClose)
        Me.Panel3.Controls.Add(Me.btnExportExcel)
        Me.Panel3.Controls.Add(Me.btnReset)
        Me.Panel3.Controls.Add(Me.btnGetData)
        Me.Panel3.Controls.Add(Me.cmbReturnMode)
        Me.Panel3.Controls.Add(Me.Label7)
        Me.Panel3.Controls.Add(Me.txtProductCode)
        Me.Panel3.Controls.Add(Me.Label6)
        Me.Panel3.Controls.Add(Me.txtInvoiceNo)
        Me.Panel3.Controls.Add(Me.Label5)
        Me.Panel3.Controls.Add(Me.txtCustomerName)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Controls.Add(Me.dtpDateTo)
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Controls.Add(Me.dtpDateFrom)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Location = New System.Drawing.Point(0, 56)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(1387, 112)
        Me.Panel3.TabIndex = 1
        '
        'btnClose
        '
        Me.btnClose.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnClose.BackColor = System.Drawing.Color.SteelBlue
        Me.btnClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.5!, System.Drawing.FontStyle.Bold)
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(143, 58)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(110, 34)
        Me.btnClose.TabIndex = 15
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnExportExcel
        '
        Me.btnExportExcel.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnExportExcel.BackColor = System.Drawing.Color.ForestGreen
        Me.btnExportExcel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnExportExcel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExportExcel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.5!, System.Drawing.FontStyle.Bold)
        Me.btnExportExcel.ForeColor = System.Drawing.Color.White
        Me.btnExportExcel.Location = New System.Drawing.Point(143, 15)
        Me.btnExportExcel.Name = "btnExportExcel"
        Me.btnExportExcel.Size = New System.Drawing.Size(110, 34)
        Me.btnExportExcel.TabIndex = 14
        Me.btnExportExcel.Text = "تصدير إكسل"
        Me.btnExportExcel.UseVisualStyleBackColor = False
        '
        'btnReset
        '
        Me.btnReset.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnReset.BackColor = System.Drawing.Color.Firebrick
        Me.btnReset.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnReset.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.5!, System.Drawing.FontStyle.Bold)
        Me.btnReset.ForeColor = System.Drawing.Color.White
        Me.btnReset.Location = New System.Drawing.Point(16, 58)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(110, 34)
        Me.btnReset.TabIndex = 13
        Me.btnReset.Text = "إعادة تعيين"
        Me.btnReset.UseVisualStyleBackColor = False
        '
        'btnGetData
        '
        Me.btnGetData.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnGetData.BackColor = System.Drawing.Color.Goldenrod
        Me.btnGetData.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnGetData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGetData.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.5!, System.Drawing.FontStyle.Bold)
        Me.btnGetData.ForeColor = System.Drawing.Color.Black
        Me.btnGetData.Location = New System.Drawing.Point(16, 15)
        Me.btnGetData.Name = "btnGetData"
        Me.btnGetData.Size = New System.Drawing.Size(110, 34)
        Me.btnGetData.TabIndex = 12
        Me.btnGetData.Text = "عرض التقرير"
        Me.btnGetData.UseVisualStyleBackColor = False
        '
        'cmbReturnMode
        '
        Me.cmbReturnMode.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.cmbReturnMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbReturnMode.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Bold)
        Me.cmbReturnMode.FormattingEnabled = True
        Me.cmbReturnMode.Location = New System.Drawing.Point(301, 56)
        Me.cmbReturnMode.Name = "cmbReturnMode"
        Me.cmbReturnMode.Size = New System.Drawing.Size(131, 31)
        Me.cmbReturnMode.TabIndex = 11
        '
        'Label7
        '
        Me.Label7.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label7.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.5!, System.Drawing.FontStyle.Bold)
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(301, 15)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(131, 26)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "نوع المرتجع"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtProductCode
        '
        Me.txtProductCode.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.txtProductCode.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtProductCode.Location = New System.Drawing.Point(447, 56)
        Me.txtProductCode.Name = "txtProductCode"
        Me.txtProductCode.Size = New System.Drawing.Size(159, 31)
        Me.txtProductCode.TabIndex = 9
        Me.txtProductCode.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label6.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.5!, System.Drawing.FontStyle.Bold)
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(447, 15)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(159, 26)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "كود الصنف / الباركود"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtInvoiceNo
        '
        Me.txtInvoiceNo.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.txtInvoiceNo.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtInvoiceNo.Location = New System.Drawing.Point(620, 58)
        Me.txtInvoiceNo.Name = "txtInvoiceNo"
        Me.txtInvoiceNo.Size = New System.Drawing.Size(159, 31)
        Me.txtInvoiceNo.TabIndex = 7
        Me.txtInvoiceNo.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label5
        '
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label5.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.5!, System.Drawing.FontStyle.Bold)
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(620, 17)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(159, 26)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "رقم الفاتورة / رقم المرتجع"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtCustomerName
        '
        Me.txtCustomerName.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.txtCustomerName.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtCustomerName.Location = New System.Drawing.Point(790, 56)
        Me.txtCustomerName.Name = "txtCustomerName"
        Me.txtCustomerName.Size = New System.Drawing.Size(149, 31)
        Me.txtCustomerName.TabIndex = 5
        Me.txtCustomerName.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label4.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.5!, System.Drawing.FontStyle.Bold)
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(790, 15)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(149, 26)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "العميل / كود العميل"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateTo
        '
        Me.dtpDateTo.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.dtpDateTo.CustomFormat = "dd/MM/yyyy HH:mm:ss tt"
        Me.dtpDateTo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDateTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateTo.Location = New System.Drawing.Point(949, 60)
        Me.dtpDateTo.Name = "dtpDateTo"
        Me.dtpDateTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.dtpDateTo.Size = New System.Drawing.Size(204, 27)
        Me.dtpDateTo.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label3.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.5!, System.Drawing.FontStyle.Bold)
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(949, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(204, 26)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "إلى تاريخ"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateFrom
        '
        Me.dtpDateFrom.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.dtpDateFrom.CustomFormat = "dd/MM/yyyy HH:mm:ss tt"
        Me.dtpDateFrom.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateFrom.Location = New System.Drawing.Point(1162, 60)
        Me.dtpDateFrom.Name = "dtpDateFrom"
        Me.dtpDateFrom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.dtpDateFrom.Size = New System.Drawing.Size(214, 27)
        Me.dtpDateFrom.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label2.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.5!, System.Drawing.FontStyle.Bold)
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(1162, 17)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(214, 26)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "من تاريخ"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Panel2.Controls.Add(Me.lblSet)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1398, 56)
        Me.Panel2.TabIndex = 0
        '
        'lblSet
        '
        Me.lblSet.AutoSize = True
        Me.lblSet.Location = New System.Drawing.Point(14, 21)
        Me.lblSet.Name = "lblSet"
        Me.lblSet.Size = New System.Drawing.Size(28, 17)
        Me.lblSet.TabIndex = 1
        Me.lblSet.Text = "Set"
        Me.lblSet.Visible = False
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(1398, 56)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "تقرير مرتجع البيع"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmSalesReturnRecord
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1400, 760)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmSalesReturnRecord"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "تقرير مرتجع البيع"
        Me.Panel1.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.tabInvoices.ResumeLayout(False)
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabItems.ResumeLayout(False)
        CType(Me.dgwItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lblSet As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents dtpDateTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents dtpDateFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtCustomerName As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtInvoiceNo As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtProductCode As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbReturnMode As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents btnGetData As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnExportExcel As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents lblTotalAmount As System.Windows.Forms.Label
    Friend WithEvents lblSourceBreakdown As System.Windows.Forms.Label
    Friend WithEvents lblItemsCount As System.Windows.Forms.Label
    Friend WithEvents lblReturnsCount As System.Windows.Forms.Label
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabInvoices As System.Windows.Forms.TabPage
    Friend WithEvents tabItems As System.Windows.Forms.TabPage
    Friend WithEvents dgw As System.Windows.Forms.DataGridView
    Friend WithEvents dgwItems As System.Windows.Forms.DataGridView
    Friend WithEvents colSalesReturnId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colReturnNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colReturnDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSalesId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colInvoiceNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colInvoiceDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCustomerCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCustomerName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStoreName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colEmployeeName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colReturnType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemsCount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colGrandTotal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemSalesReturnId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemReturnNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemReturnDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemInvoiceNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemCustomerName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemStoreName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemProductCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemProductName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemBarcode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemUnitName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemSoldQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemReturnQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemPrice As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemTotalAmount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemEmployeeName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colItemReturnType As System.Windows.Forms.DataGridViewTextBoxColumn
End Class

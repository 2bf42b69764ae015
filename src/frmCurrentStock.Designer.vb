<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCurrentStock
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
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.dgw = New System.Windows.Forms.DataGridView()
        Me.Column9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUnitName = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNewQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNewExpiry = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNewPrice = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUnitLevel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCurrentQtyBase = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNewQtyBase = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DiscountHidden = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VATHidden = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SellingPrice2Hidden = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCostPriceBase = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSellingPriceBase = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNewCostPriceBase = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnZeroBalances = New System.Windows.Forms.Button()
        Me.BtnSave = New System.Windows.Forms.Button()
        Me.lblBalanceTo = New System.Windows.Forms.Label()
        Me.txtBalanceTo = New System.Windows.Forms.TextBox()
        Me.lblBalanceFrom = New System.Windows.Forms.Label()
        Me.txtBalanceFrom = New System.Windows.Forms.TextBox()
        Me.lblExpiryFilter = New System.Windows.Forms.Label()
        Me.txtExpiryFilter = New System.Windows.Forms.TextBox()
        Me.lblUnit = New System.Windows.Forms.Label()
        Me.cmbUnit = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.btnBulkUpdate = New System.Windows.Forms.Button()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.btnExportExcel = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.cmbWarehouse = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtProductName = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtBarcode = New System.Windows.Forms.TextBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lblSet = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.checkboxoutofstocck = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.checkboxoutofstocck)
        Me.Panel1.Controls.Add(Me.dgw)
        Me.Panel1.Controls.Add(Me.btnZeroBalances)
        Me.Panel1.Controls.Add(Me.BtnSave)
        Me.Panel1.Controls.Add(Me.lblBalanceTo)
        Me.Panel1.Controls.Add(Me.txtBalanceTo)
        Me.Panel1.Controls.Add(Me.lblBalanceFrom)
        Me.Panel1.Controls.Add(Me.txtBalanceFrom)
        Me.Panel1.Controls.Add(Me.lblExpiryFilter)
        Me.Panel1.Controls.Add(Me.txtExpiryFilter)
        Me.Panel1.Controls.Add(Me.lblUnit)
        Me.Panel1.Controls.Add(Me.cmbUnit)
        Me.Panel1.Controls.Add(Me.GroupBox3)
        Me.Panel1.Controls.Add(Me.GroupBox4)
        Me.Panel1.Controls.Add(Me.GroupBox2)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Location = New System.Drawing.Point(5, 5)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1283, 742)
        Me.Panel1.TabIndex = 2
        '
        'dgw
        '
        Me.dgw.AllowUserToAddRows = False
        Me.dgw.AllowUserToDeleteRows = False
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.Azure
        Me.dgw.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle6
        Me.dgw.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgw.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgw.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgw.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgw.ColumnHeadersHeight = 35
        Me.dgw.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column9, Me.Column1, Me.Column2, Me.colUnitName, Me.Column3, Me.Column4, Me.Column7, Me.colNewQty, Me.Column11, Me.colNewExpiry, Me.colNewPrice, Me.colUnitLevel, Me.colCurrentQtyBase, Me.colNewQtyBase, Me.DiscountHidden, Me.VATHidden, Me.SellingPrice2Hidden, Me.colCostPriceBase, Me.colSellingPriceBase, Me.colNewCostPriceBase})
        Me.dgw.Cursor = System.Windows.Forms.Cursors.Hand
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Arial", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgw.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgw.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.dgw.EnableHeadersVisualStyles = False
        Me.dgw.GridColor = System.Drawing.Color.Gray
        Me.dgw.Location = New System.Drawing.Point(0, 185)
        Me.dgw.Margin = New System.Windows.Forms.Padding(4)
        Me.dgw.MultiSelect = False
        Me.dgw.Name = "dgw"
        Me.dgw.ReadOnly = True
        Me.dgw.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgw.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Arial", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgw.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgw.RowHeadersWidth = 25
        Me.dgw.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Arial", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.White
        Me.dgw.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.dgw.RowTemplate.Height = 30
        Me.dgw.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgw.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgw.Size = New System.Drawing.Size(1281, 555)
        Me.dgw.TabIndex = 55
        '
        'Column9
        '
        Me.Column9.HeaderText = "PID"
        Me.Column9.MinimumWidth = 6
        Me.Column9.Name = "Column9"
        Me.Column9.ReadOnly = True
        Me.Column9.Visible = False
        '
        'Column1
        '
        Me.Column1.FillWeight = 28.87701!
        Me.Column1.HeaderText = "كود الصنف"
        Me.Column1.MinimumWidth = 6
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        '
        'Column2
        '
        Me.Column2.FillWeight = 120.0!
        Me.Column2.HeaderText = "اسم الصنف"
        Me.Column2.MinimumWidth = 6
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        '
        'colUnitName
        '
        Me.colUnitName.FillWeight = 28.87701!
        Me.colUnitName.HeaderText = "الوحدة"
        Me.colUnitName.MinimumWidth = 6
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.ReadOnly = True
        Me.colUnitName.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colUnitName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'Column3
        '
        Me.Column3.FillWeight = 28.87701!
        Me.Column3.HeaderText = "السعر القديم"
        Me.Column3.MinimumWidth = 6
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        '
        'Column4
        '
        Me.Column4.FillWeight = 28.87701!
        Me.Column4.HeaderText = "سعر البيع"
        Me.Column4.MinimumWidth = 6
        Me.Column4.Name = "Column4"
        Me.Column4.ReadOnly = True
        '
        'Column7
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column7.DefaultCellStyle = DataGridViewCellStyle5
        Me.Column7.FillWeight = 28.87701!
        Me.Column7.HeaderText = "الكمية القديمة"
        Me.Column7.MinimumWidth = 6
        Me.Column7.Name = "Column7"
        Me.Column7.ReadOnly = True
        '
        'colNewQty
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        Me.colNewQty.DefaultCellStyle = DataGridViewCellStyle7
        Me.colNewQty.FillWeight = 28.87701!
        Me.colNewQty.HeaderText = "الكمية الجديدة"
        Me.colNewQty.MinimumWidth = 6
        Me.colNewQty.Name = "colNewQty"
        Me.colNewQty.ReadOnly = True
        '
        'Column11
        '
        Me.Column11.FillWeight = 28.87701!
        Me.Column11.HeaderText = "تاريخ قديم"
        Me.Column11.MinimumWidth = 6
        Me.Column11.Name = "Column11"
        Me.Column11.ReadOnly = True
        '
        'colNewExpiry
        '
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        Me.colNewExpiry.DefaultCellStyle = DataGridViewCellStyle8
        Me.colNewExpiry.FillWeight = 28.87701!
        Me.colNewExpiry.HeaderText = "تاريخ جديد"
        Me.colNewExpiry.MinimumWidth = 6
        Me.colNewExpiry.Name = "colNewExpiry"
        Me.colNewExpiry.ReadOnly = True
        '
        'colNewPrice
        '
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        Me.colNewPrice.DefaultCellStyle = DataGridViewCellStyle9
        Me.colNewPrice.FillWeight = 28.87701!
        Me.colNewPrice.HeaderText = "السعر الجديد"
        Me.colNewPrice.MinimumWidth = 6
        Me.colNewPrice.Name = "colNewPrice"
        Me.colNewPrice.ReadOnly = True
        '
        'colUnitLevel
        '
        Me.colUnitLevel.HeaderText = "UnitLevel"
        Me.colUnitLevel.MinimumWidth = 6
        Me.colUnitLevel.Name = "colUnitLevel"
        Me.colUnitLevel.ReadOnly = True
        Me.colUnitLevel.Visible = False
        '
        'colCurrentQtyBase
        '
        Me.colCurrentQtyBase.HeaderText = "CurrentQtyBase"
        Me.colCurrentQtyBase.MinimumWidth = 6
        Me.colCurrentQtyBase.Name = "colCurrentQtyBase"
        Me.colCurrentQtyBase.ReadOnly = True
        Me.colCurrentQtyBase.Visible = False
        '
        'colNewQtyBase
        '
        Me.colNewQtyBase.HeaderText = "NewQtyBase"
        Me.colNewQtyBase.MinimumWidth = 6
        Me.colNewQtyBase.Name = "colNewQtyBase"
        Me.colNewQtyBase.ReadOnly = True
        Me.colNewQtyBase.Visible = False
        '
        'DiscountHidden
        '
        Me.DiscountHidden.HeaderText = "DiscountHidden"
        Me.DiscountHidden.MinimumWidth = 6
        Me.DiscountHidden.Name = "DiscountHidden"
        Me.DiscountHidden.ReadOnly = True
        Me.DiscountHidden.Visible = False
        '
        'VATHidden
        '
        Me.VATHidden.HeaderText = "VATHidden"
        Me.VATHidden.MinimumWidth = 6
        Me.VATHidden.Name = "VATHidden"
        Me.VATHidden.ReadOnly = True
        Me.VATHidden.Visible = False
        '
        'SellingPrice2Hidden
        '
        Me.SellingPrice2Hidden.HeaderText = "SellingPrice2Hidden"
        Me.SellingPrice2Hidden.MinimumWidth = 6
        Me.SellingPrice2Hidden.Name = "SellingPrice2Hidden"
        Me.SellingPrice2Hidden.ReadOnly = True
        Me.SellingPrice2Hidden.Visible = False
        '
        'colCostPriceBase
        '
        Me.colCostPriceBase.HeaderText = "CostPriceBase"
        Me.colCostPriceBase.MinimumWidth = 6
        Me.colCostPriceBase.Name = "colCostPriceBase"
        Me.colCostPriceBase.ReadOnly = True
        Me.colCostPriceBase.Visible = False
        '
        'colSellingPriceBase
        '
        Me.colSellingPriceBase.HeaderText = "SellingPriceBase"
        Me.colSellingPriceBase.MinimumWidth = 6
        Me.colSellingPriceBase.Name = "colSellingPriceBase"
        Me.colSellingPriceBase.ReadOnly = True
        Me.colSellingPriceBase.Visible = False
        '
        'colNewCostPriceBase
        '
        Me.colNewCostPriceBase.HeaderText = "NewCostPriceBase"
        Me.colNewCostPriceBase.MinimumWidth = 6
        Me.colNewCostPriceBase.Name = "colNewCostPriceBase"
        Me.colNewCostPriceBase.ReadOnly = True
        Me.colNewCostPriceBase.Visible = False
        '
        'btnZeroBalances
        '
        Me.btnZeroBalances.BackColor = System.Drawing.Color.Maroon
        Me.btnZeroBalances.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnZeroBalances.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnZeroBalances.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnZeroBalances.ForeColor = System.Drawing.Color.White
        Me.btnZeroBalances.Location = New System.Drawing.Point(8, 144)
        Me.btnZeroBalances.Margin = New System.Windows.Forms.Padding(4)
        Me.btnZeroBalances.Name = "btnZeroBalances"
        Me.btnZeroBalances.Size = New System.Drawing.Size(258, 33)
        Me.btnZeroBalances.TabIndex = 62
        Me.btnZeroBalances.Text = "تصفير الأرصدة الظاهرة"
        Me.btnZeroBalances.UseVisualStyleBackColor = False
        Me.btnZeroBalances.Visible = False
        '
        'BtnSave
        '
        Me.BtnSave.BackColor = System.Drawing.Color.Green
        Me.BtnSave.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.BtnSave.ForeColor = System.Drawing.Color.White
        Me.BtnSave.Location = New System.Drawing.Point(274, 144)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(228, 33)
        Me.BtnSave.TabIndex = 54
        Me.BtnSave.Text = "حفظ"
        Me.BtnSave.UseVisualStyleBackColor = False
        '
        'lblBalanceTo
        '
        Me.lblBalanceTo.AutoSize = True
        Me.lblBalanceTo.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBalanceTo.Location = New System.Drawing.Point(828, 156)
        Me.lblBalanceTo.Name = "lblBalanceTo"
        Me.lblBalanceTo.Size = New System.Drawing.Size(29, 16)
        Me.lblBalanceTo.TabIndex = 58
        Me.lblBalanceTo.Text = "إلى"
        Me.lblBalanceTo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtBalanceTo
        '
        Me.txtBalanceTo.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtBalanceTo.Location = New System.Drawing.Point(724, 148)
        Me.txtBalanceTo.Name = "txtBalanceTo"
        Me.txtBalanceTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtBalanceTo.Size = New System.Drawing.Size(98, 30)
        Me.txtBalanceTo.TabIndex = 57
        Me.txtBalanceTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblBalanceFrom
        '
        Me.lblBalanceFrom.AutoSize = True
        Me.lblBalanceFrom.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBalanceFrom.Location = New System.Drawing.Point(974, 156)
        Me.lblBalanceFrom.Name = "lblBalanceFrom"
        Me.lblBalanceFrom.Size = New System.Drawing.Size(69, 16)
        Me.lblBalanceFrom.TabIndex = 56
        Me.lblBalanceFrom.Text = "الرصيد من"
        Me.lblBalanceFrom.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtBalanceFrom
        '
        Me.txtBalanceFrom.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtBalanceFrom.Location = New System.Drawing.Point(870, 148)
        Me.txtBalanceFrom.Name = "txtBalanceFrom"
        Me.txtBalanceFrom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtBalanceFrom.Size = New System.Drawing.Size(98, 30)
        Me.txtBalanceFrom.TabIndex = 55
        Me.txtBalanceFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblExpiryFilter
        '
        Me.lblExpiryFilter.AutoSize = True
        Me.lblExpiryFilter.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExpiryFilter.Location = New System.Drawing.Point(567, 156)
        Me.lblExpiryFilter.Name = "lblExpiryFilter"
        Me.lblExpiryFilter.Size = New System.Drawing.Size(51, 16)
        Me.lblExpiryFilter.TabIndex = 60
        Me.lblExpiryFilter.Text = "الشهور"
        Me.lblExpiryFilter.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtExpiryFilter
        '
        Me.txtExpiryFilter.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtExpiryFilter.Location = New System.Drawing.Point(509, 145)
        Me.txtExpiryFilter.Name = "txtExpiryFilter"
        Me.txtExpiryFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtExpiryFilter.Size = New System.Drawing.Size(56, 30)
        Me.txtExpiryFilter.TabIndex = 59
        Me.txtExpiryFilter.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblUnit
        '
        Me.lblUnit.AutoSize = True
        Me.lblUnit.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnit.Location = New System.Drawing.Point(1228, 148)
        Me.lblUnit.Name = "lblUnit"
        Me.lblUnit.Size = New System.Drawing.Size(47, 16)
        Me.lblUnit.TabIndex = 53
        Me.lblUnit.Text = "الوحدة"
        Me.lblUnit.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbUnit
        '
        Me.cmbUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUnit.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.cmbUnit.FormattingEnabled = True
        Me.cmbUnit.Items.AddRange(New Object() {"كبرى", "متوسطة", "صغرى"})
        Me.cmbUnit.Location = New System.Drawing.Point(1069, 148)
        Me.cmbUnit.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbUnit.Name = "cmbUnit"
        Me.cmbUnit.Size = New System.Drawing.Size(136, 31)
        Me.cmbUnit.TabIndex = 52
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.btnBulkUpdate)
        Me.GroupBox3.Controls.Add(Me.btnSearch)
        Me.GroupBox3.Controls.Add(Me.btnExportExcel)
        Me.GroupBox3.Controls.Add(Me.btnReset)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(0, 74)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox3.Size = New System.Drawing.Size(502, 66)
        Me.GroupBox3.TabIndex = 50
        Me.GroupBox3.TabStop = False
        '
        'btnBulkUpdate
        '
        Me.btnBulkUpdate.BackColor = System.Drawing.Color.MediumTurquoise
        Me.btnBulkUpdate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnBulkUpdate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBulkUpdate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnBulkUpdate.ForeColor = System.Drawing.Color.White
        Me.btnBulkUpdate.Location = New System.Drawing.Point(8, 20)
        Me.btnBulkUpdate.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBulkUpdate.Name = "btnBulkUpdate"
        Me.btnBulkUpdate.Size = New System.Drawing.Size(110, 36)
        Me.btnBulkUpdate.TabIndex = 7
        Me.btnBulkUpdate.Text = "تعديل جماعي"
        Me.btnBulkUpdate.UseVisualStyleBackColor = False
        '
        'btnSearch
        '
        Me.btnSearch.BackColor = System.Drawing.Color.Blue
        Me.btnSearch.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.btnSearch.ForeColor = System.Drawing.Color.White
        Me.btnSearch.Location = New System.Drawing.Point(390, 19)
        Me.btnSearch.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(104, 36)
        Me.btnSearch.TabIndex = 6
        Me.btnSearch.Text = "بحث"
        Me.btnSearch.UseVisualStyleBackColor = False
        '
        'btnExportExcel
        '
        Me.btnExportExcel.BackColor = System.Drawing.Color.Gold
        Me.btnExportExcel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnExportExcel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExportExcel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.btnExportExcel.ForeColor = System.Drawing.Color.White
        Me.btnExportExcel.Image = My.Resources.Resources.Excel_icon
        Me.btnExportExcel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportExcel.Location = New System.Drawing.Point(120, 20)
        Me.btnExportExcel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnExportExcel.Name = "btnExportExcel"
        Me.btnExportExcel.Size = New System.Drawing.Size(149, 36)
        Me.btnExportExcel.TabIndex = 5
        Me.btnExportExcel.Text = "تصدير للأكسل"
        Me.btnExportExcel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnExportExcel.UseVisualStyleBackColor = False
        '
        'btnReset
        '
        Me.btnReset.BackColor = System.Drawing.Color.Firebrick
        Me.btnReset.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnReset.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.btnReset.ForeColor = System.Drawing.Color.White
        Me.btnReset.Location = New System.Drawing.Point(277, 19)
        Me.btnReset.Margin = New System.Windows.Forms.Padding(4)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(107, 36)
        Me.btnReset.TabIndex = 0
        Me.btnReset.Text = "إعادة تعيين"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.cmbWarehouse)
        Me.GroupBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBox4.Location = New System.Drawing.Point(1061, 74)
        Me.GroupBox4.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox4.Size = New System.Drawing.Size(218, 68)
        Me.GroupBox4.TabIndex = 51
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "المخزن :"
        '
        'cmbWarehouse
        '
        Me.cmbWarehouse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWarehouse.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.cmbWarehouse.FormattingEnabled = True
        Me.cmbWarehouse.Location = New System.Drawing.Point(8, 25)
        Me.cmbWarehouse.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbWarehouse.Name = "cmbWarehouse"
        Me.cmbWarehouse.Size = New System.Drawing.Size(136, 31)
        Me.cmbWarehouse.TabIndex = 14
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtProductName)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBox2.Location = New System.Drawing.Point(510, 76)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Size = New System.Drawing.Size(330, 67)
        Me.GroupBox2.TabIndex = 49
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "بحث باسم الصنف :"
        '
        'txtProductName
        '
        Me.txtProductName.BackColor = System.Drawing.Color.White
        Me.txtProductName.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtProductName.Location = New System.Drawing.Point(8, 31)
        Me.txtProductName.Margin = New System.Windows.Forms.Padding(4)
        Me.txtProductName.Name = "txtProductName"
        Me.txtProductName.Size = New System.Drawing.Size(257, 30)
        Me.txtProductName.TabIndex = 13
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtBarcode)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBox1.Location = New System.Drawing.Point(848, 74)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(205, 68)
        Me.GroupBox1.TabIndex = 48
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "بحث بواسطة الباركود :"
        '
        'txtBarcode
        '
        Me.txtBarcode.BackColor = System.Drawing.Color.White
        Me.txtBarcode.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtBarcode.Location = New System.Drawing.Point(8, 30)
        Me.txtBarcode.Margin = New System.Windows.Forms.Padding(4)
        Me.txtBarcode.Name = "txtBarcode"
        Me.txtBarcode.Size = New System.Drawing.Size(184, 30)
        Me.txtBarcode.TabIndex = 13
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Panel2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel2.Controls.Add(Me.lblSet)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.lblCount)
        Me.Panel2.Location = New System.Drawing.Point(10, 9)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1279, 61)
        Me.Panel2.TabIndex = 0
        '
        'lblSet
        '
        Me.lblSet.AutoSize = True
        Me.lblSet.Location = New System.Drawing.Point(218, 36)
        Me.lblSet.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSet.Name = "lblSet"
        Me.lblSet.Size = New System.Drawing.Size(28, 17)
        Me.lblSet.TabIndex = 45
        Me.lblSet.Text = "Set"
        Me.lblSet.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(527, 17)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(230, 36)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "تسوية كميات اصناف"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCount
        '
        Me.lblCount.AutoSize = True
        Me.lblCount.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCount.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.lblCount.Location = New System.Drawing.Point(8, 28)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(112, 18)
        Me.lblCount.TabIndex = 100
        Me.lblCount.Text = "عدد الأصناف: 0"
        '
        'checkboxoutofstocck
        '
        Me.checkboxoutofstocck.AutoSize = True
        Me.checkboxoutofstocck.Location = New System.Drawing.Point(624, 154)
        Me.checkboxoutofstocck.Name = "checkboxoutofstocck"
        Me.checkboxoutofstocck.Size = New System.Drawing.Size(90, 21)
        Me.checkboxoutofstocck.TabIndex = 61
        Me.checkboxoutofstocck.Text = "بدون رصيد"
        Me.checkboxoutofstocck.UseVisualStyleBackColor = True
        '
        'frmCurrentStock
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DarkSlateGray
        Me.ClientSize = New System.Drawing.Size(1293, 756)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "frmCurrentStock"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents lblCount As Label
    Friend WithEvents btnReset As Button
    Friend WithEvents txtProductName As TextBox
    Friend WithEvents btnExportExcel As Button
    Friend WithEvents lblSet As Label
    Friend WithEvents txtBarcode As TextBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents cmbWarehouse As ComboBox
    Friend WithEvents cmbUnit As ComboBox
    Friend WithEvents btnBulkUpdate As Button
    Friend WithEvents btnSearch As Button
    Friend WithEvents lblUnit As Label
    Friend WithEvents BtnSave As Button
    Friend WithEvents lblBalanceTo As Label
    Friend WithEvents txtBalanceTo As TextBox
    Friend WithEvents lblBalanceFrom As Label
    Friend WithEvents txtBalanceFrom As TextBox
    Friend WithEvents lblExpiryFilter As Label
    Friend WithEvents txtExpiryFilter As TextBox
    Friend WithEvents dgw As DataGridView
    Friend WithEvents Column9 As DataGridViewTextBoxColumn
    Friend WithEvents Column1 As DataGridViewTextBoxColumn
    Friend WithEvents Column2 As DataGridViewTextBoxColumn
    Friend WithEvents colUnitName As DataGridViewComboBoxColumn
    Friend WithEvents Column3 As DataGridViewTextBoxColumn
    Friend WithEvents Column4 As DataGridViewTextBoxColumn
    Friend WithEvents Column7 As DataGridViewTextBoxColumn
    Friend WithEvents colNewQty As DataGridViewTextBoxColumn
    Friend WithEvents Column11 As DataGridViewTextBoxColumn
    Friend WithEvents colNewExpiry As DataGridViewTextBoxColumn
    Friend WithEvents colNewPrice As DataGridViewTextBoxColumn
    Friend WithEvents colUnitLevel As DataGridViewTextBoxColumn
    Friend WithEvents colCurrentQtyBase As DataGridViewTextBoxColumn
    Friend WithEvents colNewQtyBase As DataGridViewTextBoxColumn
    Friend WithEvents DiscountHidden As DataGridViewTextBoxColumn
    Friend WithEvents VATHidden As DataGridViewTextBoxColumn
    Friend WithEvents SellingPrice2Hidden As DataGridViewTextBoxColumn
    Friend WithEvents colCostPriceBase As DataGridViewTextBoxColumn
    Friend WithEvents colSellingPriceBase As DataGridViewTextBoxColumn
    Friend WithEvents colNewCostPriceBase As DataGridViewTextBoxColumn
    Friend WithEvents checkboxoutofstocck As CheckBox
    Friend WithEvents btnZeroBalances As Button
End Class

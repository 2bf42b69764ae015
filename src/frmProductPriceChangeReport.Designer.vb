<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmProductPriceChangeReport
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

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
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.dgw = New System.Windows.Forms.DataGridView()
        Me.colProductCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSellingPriceBefore = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSellingPriceAfter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCostPriceBefore = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCostPriceAfter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colChangedAt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colWarehouseName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEmployeeName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colChangeSource = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReason = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlFilters = New System.Windows.Forms.Panel()
        Me.lblItemsCount = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnExportExcel = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnGetData = New System.Windows.Forms.Button()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.lblSearch = New System.Windows.Forms.Label()
        Me.cmbChangeSource = New System.Windows.Forms.ComboBox()
        Me.lblChangeSource = New System.Windows.Forms.Label()
        Me.cmbEmployee = New System.Windows.Forms.ComboBox()
        Me.lblEmployee = New System.Windows.Forms.Label()
        Me.dtpDateTo = New System.Windows.Forms.DateTimePicker()
        Me.lblDateTo = New System.Windows.Forms.Label()
        Me.dtpDateFrom = New System.Windows.Forms.DateTimePicker()
        Me.lblDateFrom = New System.Windows.Forms.Label()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlMain.SuspendLayout()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFilters.SuspendLayout()
        Me.pnlHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.White
        Me.pnlMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlMain.Controls.Add(Me.dgw)
        Me.pnlMain.Controls.Add(Me.pnlFilters)
        Me.pnlMain.Controls.Add(Me.pnlHeader)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(1281, 706)
        Me.pnlMain.TabIndex = 0
        '
        'dgw
        '
        Me.dgw.AllowUserToAddRows = False
        Me.dgw.AllowUserToDeleteRows = False
        Me.dgw.BackgroundColor = System.Drawing.Color.White
        Me.dgw.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgw.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colProductCode, Me.colProductName, Me.colSellingPriceBefore, Me.colSellingPriceAfter, Me.colCostPriceBefore, Me.colCostPriceAfter, Me.colChangedAt, Me.colWarehouseName, Me.colEmployeeName, Me.colChangeSource, Me.colReason})
        Me.dgw.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgw.Location = New System.Drawing.Point(0, 165)
        Me.dgw.MultiSelect = False
        Me.dgw.Name = "dgw"
        Me.dgw.ReadOnly = True
        Me.dgw.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgw.RowHeadersWidth = 51
        Me.dgw.RowTemplate.Height = 26
        Me.dgw.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgw.Size = New System.Drawing.Size(1279, 539)
        Me.dgw.TabIndex = 2
        '
        'colProductCode
        '
        Me.colProductCode.DataPropertyName = "ProductCode"
        Me.colProductCode.HeaderText = "كود الصنف"
        Me.colProductCode.MinimumWidth = 6
        Me.colProductCode.Name = "colProductCode"
        Me.colProductCode.ReadOnly = True
        Me.colProductCode.Width = 110
        '
        'colProductName
        '
        Me.colProductName.DataPropertyName = "ProductName"
        Me.colProductName.HeaderText = "اسم الصنف"
        Me.colProductName.MinimumWidth = 6
        Me.colProductName.Name = "colProductName"
        Me.colProductName.ReadOnly = True
        Me.colProductName.Width = 240
        '
        'colSellingPriceBefore
        '
        Me.colSellingPriceBefore.DataPropertyName = "SellingPriceBefore"
        Me.colSellingPriceBefore.HeaderText = "سعر بيع قبل"
        Me.colSellingPriceBefore.MinimumWidth = 6
        Me.colSellingPriceBefore.Name = "colSellingPriceBefore"
        Me.colSellingPriceBefore.ReadOnly = True
        Me.colSellingPriceBefore.Width = 110
        '
        'colSellingPriceAfter
        '
        Me.colSellingPriceAfter.DataPropertyName = "SellingPriceAfter"
        Me.colSellingPriceAfter.HeaderText = "سعر بيع بعد"
        Me.colSellingPriceAfter.MinimumWidth = 6
        Me.colSellingPriceAfter.Name = "colSellingPriceAfter"
        Me.colSellingPriceAfter.ReadOnly = True
        Me.colSellingPriceAfter.Width = 110
        '
        'colCostPriceBefore
        '
        Me.colCostPriceBefore.DataPropertyName = "CostPriceBefore"
        Me.colCostPriceBefore.HeaderText = "سعر شراء قبل"
        Me.colCostPriceBefore.MinimumWidth = 6
        Me.colCostPriceBefore.Name = "colCostPriceBefore"
        Me.colCostPriceBefore.ReadOnly = True
        Me.colCostPriceBefore.Width = 110
        '
        'colCostPriceAfter
        '
        Me.colCostPriceAfter.DataPropertyName = "CostPriceAfter"
        Me.colCostPriceAfter.HeaderText = "سعر شراء بعد"
        Me.colCostPriceAfter.MinimumWidth = 6
        Me.colCostPriceAfter.Name = "colCostPriceAfter"
        Me.colCostPriceAfter.ReadOnly = True
        Me.colCostPriceAfter.Width = 110
        '
        'colChangedAt
        '
        Me.colChangedAt.DataPropertyName = "ChangedAt"
        Me.colChangedAt.HeaderText = "التاريخ والوقت"
        Me.colChangedAt.MinimumWidth = 6
        Me.colChangedAt.Name = "colChangedAt"
        Me.colChangedAt.ReadOnly = True
        Me.colChangedAt.Width = 170
        '
        'colWarehouseName
        '
        Me.colWarehouseName.DataPropertyName = "WarehouseName"
        Me.colWarehouseName.HeaderText = "المخزن"
        Me.colWarehouseName.MinimumWidth = 6
        Me.colWarehouseName.Name = "colWarehouseName"
        Me.colWarehouseName.ReadOnly = True
        Me.colWarehouseName.Width = 140
        '
        'colEmployeeName
        '
        Me.colEmployeeName.DataPropertyName = "EmployeeName"
        Me.colEmployeeName.HeaderText = "الموظف"
        Me.colEmployeeName.MinimumWidth = 6
        Me.colEmployeeName.Name = "colEmployeeName"
        Me.colEmployeeName.ReadOnly = True
        Me.colEmployeeName.Width = 150
        '
        'colChangeSource
        '
        Me.colChangeSource.DataPropertyName = "ChangeSource"
        Me.colChangeSource.HeaderText = "تم من شاشة"
        Me.colChangeSource.MinimumWidth = 6
        Me.colChangeSource.Name = "colChangeSource"
        Me.colChangeSource.ReadOnly = True
        Me.colChangeSource.Width = 120
        '
        'colReason
        '
        Me.colReason.DataPropertyName = "Reason"
        Me.colReason.HeaderText = "السبب"
        Me.colReason.MinimumWidth = 6
        Me.colReason.Name = "colReason"
        Me.colReason.ReadOnly = True
        Me.colReason.Width = 180
        '
        'pnlFilters
        '
        Me.pnlFilters.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFilters.Controls.Add(Me.lblItemsCount)
        Me.pnlFilters.Controls.Add(Me.btnClose)
        Me.pnlFilters.Controls.Add(Me.btnExportExcel)
        Me.pnlFilters.Controls.Add(Me.btnReset)
        Me.pnlFilters.Controls.Add(Me.btnGetData)
        Me.pnlFilters.Controls.Add(Me.txtSearch)
        Me.pnlFilters.Controls.Add(Me.lblSearch)
        Me.pnlFilters.Controls.Add(Me.cmbChangeSource)
        Me.pnlFilters.Controls.Add(Me.lblChangeSource)
        Me.pnlFilters.Controls.Add(Me.cmbEmployee)
        Me.pnlFilters.Controls.Add(Me.lblEmployee)
        Me.pnlFilters.Controls.Add(Me.dtpDateTo)
        Me.pnlFilters.Controls.Add(Me.lblDateTo)
        Me.pnlFilters.Controls.Add(Me.dtpDateFrom)
        Me.pnlFilters.Controls.Add(Me.lblDateFrom)
        Me.pnlFilters.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFilters.Location = New System.Drawing.Point(0, 58)
        Me.pnlFilters.Name = "pnlFilters"
        Me.pnlFilters.Size = New System.Drawing.Size(1279, 107)
        Me.pnlFilters.TabIndex = 1
        '
        'lblItemsCount
        '
        Me.lblItemsCount.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblItemsCount.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblItemsCount.Location = New System.Drawing.Point(18, 74)
        Me.lblItemsCount.Name = "lblItemsCount"
        Me.lblItemsCount.Size = New System.Drawing.Size(349, 25)
        Me.lblItemsCount.TabIndex = 14
        Me.lblItemsCount.Text = "عدد الأصناف: 0"
        Me.lblItemsCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.SteelBlue
        Me.btnClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(18, 18)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(96, 38)
        Me.btnClose.TabIndex = 13
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnExportExcel
        '
        Me.btnExportExcel.BackColor = System.Drawing.Color.ForestGreen
        Me.btnExportExcel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnExportExcel.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExportExcel.ForeColor = System.Drawing.Color.White
        Me.btnExportExcel.Location = New System.Drawing.Point(127, 18)
        Me.btnExportExcel.Name = "btnExportExcel"
        Me.btnExportExcel.Size = New System.Drawing.Size(114, 38)
        Me.btnExportExcel.TabIndex = 12
        Me.btnExportExcel.Text = "تصدير إكسل"
        Me.btnExportExcel.UseVisualStyleBackColor = False
        '
        'btnReset
        '
        Me.btnReset.BackColor = System.Drawing.Color.Firebrick
        Me.btnReset.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnReset.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReset.ForeColor = System.Drawing.Color.White
        Me.btnReset.Location = New System.Drawing.Point(262, 18)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(105, 38)
        Me.btnReset.TabIndex = 11
        Me.btnReset.Text = "إعادة تعيين"
        Me.btnReset.UseVisualStyleBackColor = False
        '
        'btnGetData
        '
        Me.btnGetData.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGetData.BackColor = System.Drawing.Color.Goldenrod
        Me.btnGetData.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnGetData.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGetData.ForeColor = System.Drawing.Color.Black
        Me.btnGetData.Location = New System.Drawing.Point(422, 8)
        Me.btnGetData.Name = "btnGetData"
        Me.btnGetData.Size = New System.Drawing.Size(96, 88)
        Me.btnGetData.TabIndex = 10
        Me.btnGetData.Text = "بحث"
        Me.btnGetData.UseVisualStyleBackColor = False
        '
        'txtSearch
        '
        Me.txtSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSearch.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSearch.Location = New System.Drawing.Point(960, 41)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(307, 23)
        Me.txtSearch.TabIndex = 9
        '
        'lblSearch
        '
        Me.lblSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSearch.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblSearch.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSearch.ForeColor = System.Drawing.Color.White
        Me.lblSearch.Location = New System.Drawing.Point(960, 10)
        Me.lblSearch.Name = "lblSearch"
        Me.lblSearch.Size = New System.Drawing.Size(306, 28)
        Me.lblSearch.TabIndex = 8
        Me.lblSearch.Text = "بحث: كود / اسم الصنف / المخزن / الموظف"
        Me.lblSearch.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbChangeSource
        '
        Me.cmbChangeSource.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbChangeSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbChangeSource.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbChangeSource.FormattingEnabled = True
        Me.cmbChangeSource.Items.AddRange(New Object() {"الكل", "كارت الصنف", "فاتورة شراء", "جرد دوري"})
        Me.cmbChangeSource.Location = New System.Drawing.Point(534, 73)
        Me.cmbChangeSource.Name = "cmbChangeSource"
        Me.cmbChangeSource.Size = New System.Drawing.Size(198, 24)
        Me.cmbChangeSource.TabIndex = 7
        '
        'lblChangeSource
        '
        Me.lblChangeSource.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblChangeSource.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblChangeSource.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblChangeSource.ForeColor = System.Drawing.Color.White
        Me.lblChangeSource.Location = New System.Drawing.Point(749, 70)
        Me.lblChangeSource.Name = "lblChangeSource"
        Me.lblChangeSource.Size = New System.Drawing.Size(198, 28)
        Me.lblChangeSource.TabIndex = 6
        Me.lblChangeSource.Text = "تم التغيير من شاشة"
        Me.lblChangeSource.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbEmployee
        '
        Me.cmbEmployee.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbEmployee.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmployee.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEmployee.FormattingEnabled = True
        Me.cmbEmployee.Location = New System.Drawing.Point(960, 73)
        Me.cmbEmployee.Name = "cmbEmployee"
        Me.cmbEmployee.Size = New System.Drawing.Size(154, 24)
        Me.cmbEmployee.TabIndex = 5
        '
        'lblEmployee
        '
        Me.lblEmployee.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEmployee.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblEmployee.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmployee.ForeColor = System.Drawing.Color.White
        Me.lblEmployee.Location = New System.Drawing.Point(1129, 70)
        Me.lblEmployee.Name = "lblEmployee"
        Me.lblEmployee.Size = New System.Drawing.Size(137, 28)
        Me.lblEmployee.TabIndex = 4
        Me.lblEmployee.Text = "الموظف"
        Me.lblEmployee.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateTo
        '
        Me.dtpDateTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpDateTo.CustomFormat = "dd/MM/yyyy HH:mm:ss"
        Me.dtpDateTo.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDateTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateTo.Location = New System.Drawing.Point(534, 41)
        Me.dtpDateTo.Name = "dtpDateTo"
        Me.dtpDateTo.Size = New System.Drawing.Size(198, 23)
        Me.dtpDateTo.TabIndex = 3
        '
        'lblDateTo
        '
        Me.lblDateTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDateTo.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblDateTo.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDateTo.ForeColor = System.Drawing.Color.White
        Me.lblDateTo.Location = New System.Drawing.Point(534, 10)
        Me.lblDateTo.Name = "lblDateTo"
        Me.lblDateTo.Size = New System.Drawing.Size(198, 28)
        Me.lblDateTo.TabIndex = 2
        Me.lblDateTo.Text = "إلى وقت"
        Me.lblDateTo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateFrom
        '
        Me.dtpDateFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpDateFrom.CustomFormat = "dd/MM/yyyy HH:mm:ss"
        Me.dtpDateFrom.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateFrom.Location = New System.Drawing.Point(749, 41)
        Me.dtpDateFrom.Name = "dtpDateFrom"
        Me.dtpDateFrom.Size = New System.Drawing.Size(195, 23)
        Me.dtpDateFrom.TabIndex = 1
        '
        'lblDateFrom
        '
        Me.lblDateFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDateFrom.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblDateFrom.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDateFrom.ForeColor = System.Drawing.Color.White
        Me.lblDateFrom.Location = New System.Drawing.Point(749, 9)
        Me.lblDateFrom.Name = "lblDateFrom"
        Me.lblDateFrom.Size = New System.Drawing.Size(194, 28)
        Me.lblDateFrom.TabIndex = 0
        Me.lblDateFrom.Text = "من وقت"
        Me.lblDateFrom.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.DarkSlateGray
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(1279, 58)
        Me.pnlHeader.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1279, 58)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "الأصناف التي تغيّر سعرها"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmProductPriceChangeReport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1281, 706)
        Me.Controls.Add(Me.pnlMain)
        Me.Name = "frmProductPriceChangeReport"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.TabText = "الأصناف التي تغيّر سعرها"
        Me.Text = "الأصناف التي تغيّر سعرها"
        Me.pnlMain.ResumeLayout(False)
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFilters.ResumeLayout(False)
        Me.pnlFilters.PerformLayout()
        Me.pnlHeader.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlMain As Panel
    Friend WithEvents pnlHeader As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents pnlFilters As Panel
    Friend WithEvents lblDateFrom As Label
    Friend WithEvents dtpDateFrom As DateTimePicker
    Friend WithEvents dtpDateTo As DateTimePicker
    Friend WithEvents lblDateTo As Label
    Friend WithEvents cmbEmployee As ComboBox
    Friend WithEvents lblEmployee As Label
    Friend WithEvents cmbChangeSource As ComboBox
    Friend WithEvents lblChangeSource As Label
    Friend WithEvents txtSearch As TextBox
    Friend WithEvents lblSearch As Label
    Friend WithEvents btnGetData As Button
    Friend WithEvents btnReset As Button
    Friend WithEvents btnExportExcel As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents lblItemsCount As Label
    Friend WithEvents dgw As DataGridView
    Friend WithEvents colProductCode As DataGridViewTextBoxColumn
    Friend WithEvents colProductName As DataGridViewTextBoxColumn
    Friend WithEvents colSellingPriceBefore As DataGridViewTextBoxColumn
    Friend WithEvents colSellingPriceAfter As DataGridViewTextBoxColumn
    Friend WithEvents colCostPriceBefore As DataGridViewTextBoxColumn
    Friend WithEvents colCostPriceAfter As DataGridViewTextBoxColumn
    Friend WithEvents colChangedAt As DataGridViewTextBoxColumn
    Friend WithEvents colWarehouseName As DataGridViewTextBoxColumn
    Friend WithEvents colEmployeeName As DataGridViewTextBoxColumn
    Friend WithEvents colChangeSource As DataGridViewTextBoxColumn
    Friend WithEvents colReason As DataGridViewTextBoxColumn
End Class

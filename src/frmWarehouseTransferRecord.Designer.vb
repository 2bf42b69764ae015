<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWarehouseTransferRecord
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
        Me.PanelHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.PanelFilters = New System.Windows.Forms.Panel()
        Me.lblTransferCount = New System.Windows.Forms.Label()
        Me.btnCloseForm = New System.Windows.Forms.Button()
        Me.btnOpenTransfer = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.cmbToWarehouseFilter = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbFromWarehouseFilter = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.dtpDateTo = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.dtpDateFrom = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dgw = New System.Windows.Forms.DataGridView()
        Me.colTransferID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTransferNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTransferDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFromWarehouse = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colToWarehouse = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemsCount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCreatedBy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRemarks = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PanelHeader.SuspendLayout()
        Me.PanelFilters.SuspendLayout()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelHeader
        '
        Me.PanelHeader.BackColor = System.Drawing.Color.DarkSlateGray
        Me.PanelHeader.Controls.Add(Me.lblTitle)
        Me.PanelHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelHeader.Location = New System.Drawing.Point(0, 0)
        Me.PanelHeader.Name = "PanelHeader"
        Me.PanelHeader.Size = New System.Drawing.Size(1184, 52)
        Me.PanelHeader.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1184, 52)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "استرجاع التحويلات السابقة"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PanelFilters
        '
        Me.PanelFilters.BackColor = System.Drawing.Color.WhiteSmoke
        Me.PanelFilters.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelFilters.Controls.Add(Me.lblTransferCount)
        Me.PanelFilters.Controls.Add(Me.btnCloseForm)
        Me.PanelFilters.Controls.Add(Me.btnOpenTransfer)
        Me.PanelFilters.Controls.Add(Me.btnReset)
        Me.PanelFilters.Controls.Add(Me.btnSearch)
        Me.PanelFilters.Controls.Add(Me.cmbToWarehouseFilter)
        Me.PanelFilters.Controls.Add(Me.Label4)
        Me.PanelFilters.Controls.Add(Me.cmbFromWarehouseFilter)
        Me.PanelFilters.Controls.Add(Me.Label3)
        Me.PanelFilters.Controls.Add(Me.dtpDateTo)
        Me.PanelFilters.Controls.Add(Me.Label2)
        Me.PanelFilters.Controls.Add(Me.dtpDateFrom)
        Me.PanelFilters.Controls.Add(Me.Label1)
        Me.PanelFilters.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFilters.Location = New System.Drawing.Point(0, 52)
        Me.PanelFilters.Name = "PanelFilters"
        Me.PanelFilters.Size = New System.Drawing.Size(1184, 109)
        Me.PanelFilters.TabIndex = 1
        '
        'lblTransferCount
        '
        Me.lblTransferCount.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblTransferCount.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblTransferCount.Location = New System.Drawing.Point(27, 74)
        Me.lblTransferCount.Name = "lblTransferCount"
        Me.lblTransferCount.Size = New System.Drawing.Size(292, 22)
        Me.lblTransferCount.TabIndex = 12
        Me.lblTransferCount.Text = "عدد التحويلات خلال الفترة: 0"
        Me.lblTransferCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnCloseForm
        '
        Me.btnCloseForm.BackColor = System.Drawing.Color.SteelBlue
        Me.btnCloseForm.ForeColor = System.Drawing.Color.White
        Me.btnCloseForm.Location = New System.Drawing.Point(27, 19)
        Me.btnCloseForm.Name = "btnCloseForm"
        Me.btnCloseForm.Size = New System.Drawing.Size(108, 34)
        Me.btnCloseForm.TabIndex = 11
        Me.btnCloseForm.Text = "إغلاق"
        Me.btnCloseForm.UseVisualStyleBackColor = False
        '
        'btnOpenTransfer
        '
        Me.btnOpenTransfer.BackColor = System.Drawing.Color.ForestGreen
        Me.btnOpenTransfer.ForeColor = System.Drawing.Color.White
        Me.btnOpenTransfer.Location = New System.Drawing.Point(141, 19)
        Me.btnOpenTransfer.Name = "btnOpenTransfer"
        Me.btnOpenTransfer.Size = New System.Drawing.Size(155, 34)
        Me.btnOpenTransfer.TabIndex = 10
        Me.btnOpenTransfer.Text = "عرض التحويل"
        Me.btnOpenTransfer.UseVisualStyleBackColor = False
        '
        'btnReset
        '
        Me.btnReset.BackColor = System.Drawing.Color.DimGray
        Me.btnReset.ForeColor = System.Drawing.Color.White
        Me.btnReset.Location = New System.Drawing.Point(302, 19)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(108, 34)
        Me.btnReset.TabIndex = 9
        Me.btnReset.Text = "إعادة ضبط"
        Me.btnReset.UseVisualStyleBackColor = False
        '
        'btnSearch
        '
        Me.btnSearch.BackColor = System.Drawing.Color.Goldenrod
        Me.btnSearch.Location = New System.Drawing.Point(416, 19)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(108, 34)
        Me.btnSearch.TabIndex = 8
        Me.btnSearch.Text = "بحث"
        Me.btnSearch.UseVisualStyleBackColor = False
        '
        'cmbToWarehouseFilter
        '
        Me.cmbToWarehouseFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbToWarehouseFilter.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.cmbToWarehouseFilter.FormattingEnabled = True
        Me.cmbToWarehouseFilter.Location = New System.Drawing.Point(574, 61)
        Me.cmbToWarehouseFilter.Name = "cmbToWarehouseFilter"
        Me.cmbToWarehouseFilter.Size = New System.Drawing.Size(211, 27)
        Me.cmbToWarehouseFilter.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(791, 59)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(134, 27)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "إلى مخزن"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbFromWarehouseFilter
        '
        Me.cmbFromWarehouseFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFromWarehouseFilter.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.cmbFromWarehouseFilter.FormattingEnabled = True
        Me.cmbFromWarehouseFilter.Location = New System.Drawing.Point(574, 21)
        Me.cmbFromWarehouseFilter.Name = "cmbFromWarehouseFilter"
        Me.cmbFromWarehouseFilter.Size = New System.Drawing.Size(211, 27)
        Me.cmbFromWarehouseFilter.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(791, 19)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(134, 27)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "من مخزن"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateTo
        '
        Me.dtpDateTo.CustomFormat = "dd/MM/yyyy"
        Me.dtpDateTo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.dtpDateTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateTo.Location = New System.Drawing.Point(931, 61)
        Me.dtpDateTo.Name = "dtpDateTo"
        Me.dtpDateTo.Size = New System.Drawing.Size(142, 27)
        Me.dtpDateTo.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(1079, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 27)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "إلى"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateFrom
        '
        Me.dtpDateFrom.CustomFormat = "dd/MM/yyyy"
        Me.dtpDateFrom.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.dtpDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateFrom.Location = New System.Drawing.Point(931, 21)
        Me.dtpDateFrom.Name = "dtpDateFrom"
        Me.dtpDateFrom.Size = New System.Drawing.Size(142, 27)
        Me.dtpDateFrom.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(1079, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(87, 27)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "من"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dgw
        '
        Me.dgw.AllowUserToAddRows = False
        Me.dgw.AllowUserToDeleteRows = False
        Me.dgw.AllowUserToResizeRows = False
        Me.dgw.BackgroundColor = System.Drawing.Color.White
        Me.dgw.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgw.ColumnHeadersHeight = 32
        Me.dgw.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colTransferID, Me.colTransferNo, Me.colTransferDate, Me.colFromWarehouse, Me.colToWarehouse, Me.colItemsCount, Me.colCreatedBy, Me.colRemarks})
        Me.dgw.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgw.Location = New System.Drawing.Point(0, 161)
        Me.dgw.MultiSelect = False
        Me.dgw.Name = "dgw"
        Me.dgw.ReadOnly = True
        Me.dgw.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgw.RowHeadersWidth = 25
        Me.dgw.RowTemplate.Height = 28
        Me.dgw.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgw.Size = New System.Drawing.Size(1184, 500)
        Me.dgw.TabIndex = 2
        '
        'colTransferID
        '
        Me.colTransferID.HeaderText = "ID"
        Me.colTransferID.MinimumWidth = 6
        Me.colTransferID.Name = "colTransferID"
        Me.colTransferID.ReadOnly = True
        Me.colTransferID.Visible = False
        Me.colTransferID.Width = 125
        '
        'colTransferNo
        '
        Me.colTransferNo.HeaderText = "رقم التحويل"
        Me.colTransferNo.MinimumWidth = 6
        Me.colTransferNo.Name = "colTransferNo"
        Me.colTransferNo.ReadOnly = True
        Me.colTransferNo.Width = 130
        '
        'colTransferDate
        '
        Me.colTransferDate.HeaderText = "التاريخ"
        Me.colTransferDate.MinimumWidth = 6
        Me.colTransferDate.Name = "colTransferDate"
        Me.colTransferDate.ReadOnly = True
        Me.colTransferDate.Width = 120
        '
        'colFromWarehouse
        '
        Me.colFromWarehouse.HeaderText = "من مخزن"
        Me.colFromWarehouse.MinimumWidth = 6
        Me.colFromWarehouse.Name = "colFromWarehouse"
        Me.colFromWarehouse.ReadOnly = True
        Me.colFromWarehouse.Width = 170
        '
        'colToWarehouse
        '
        Me.colToWarehouse.HeaderText = "إلى مخزن"
        Me.colToWarehouse.MinimumWidth = 6
        Me.colToWarehouse.Name = "colToWarehouse"
        Me.colToWarehouse.ReadOnly = True
        Me.colToWarehouse.Width = 170
        '
        'colItemsCount
        '
        Me.colItemsCount.HeaderText = "عدد الأصناف"
        Me.colItemsCount.MinimumWidth = 6
        Me.colItemsCount.Name = "colItemsCount"
        Me.colItemsCount.ReadOnly = True
        Me.colItemsCount.Width = 95
        '
        'colCreatedBy
        '
        Me.colCreatedBy.HeaderText = "بواسطة"
        Me.colCreatedBy.MinimumWidth = 6
        Me.colCreatedBy.Name = "colCreatedBy"
        Me.colCreatedBy.ReadOnly = True
        Me.colCreatedBy.Width = 120
        '
        'colRemarks
        '
        Me.colRemarks.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colRemarks.HeaderText = "ملاحظات"
        Me.colRemarks.MinimumWidth = 6
        Me.colRemarks.Name = "colRemarks"
        Me.colRemarks.ReadOnly = True
        '
        'frmWarehouseTransferRecord
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1184, 661)
        Me.Controls.Add(Me.dgw)
        Me.Controls.Add(Me.PanelFilters)
        Me.Controls.Add(Me.PanelHeader)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.Name = "frmWarehouseTransferRecord"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "استرجاع التحويلات السابقة"
        Me.PanelHeader.ResumeLayout(False)
        Me.PanelFilters.ResumeLayout(False)
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelHeader As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents PanelFilters As Panel
    Friend WithEvents lblTransferCount As Label
    Friend WithEvents btnCloseForm As Button
    Friend WithEvents btnOpenTransfer As Button
    Friend WithEvents btnReset As Button
    Friend WithEvents btnSearch As Button
    Friend WithEvents cmbToWarehouseFilter As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents cmbFromWarehouseFilter As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents dtpDateTo As DateTimePicker
    Friend WithEvents Label2 As Label
    Friend WithEvents dtpDateFrom As DateTimePicker
    Friend WithEvents Label1 As Label
    Friend WithEvents dgw As DataGridView
    Friend WithEvents colTransferID As DataGridViewTextBoxColumn
    Friend WithEvents colTransferNo As DataGridViewTextBoxColumn
    Friend WithEvents colTransferDate As DataGridViewTextBoxColumn
    Friend WithEvents colFromWarehouse As DataGridViewTextBoxColumn
    Friend WithEvents colToWarehouse As DataGridViewTextBoxColumn
    Friend WithEvents colItemsCount As DataGridViewTextBoxColumn
    Friend WithEvents colCreatedBy As DataGridViewTextBoxColumn
    Friend WithEvents colRemarks As DataGridViewTextBoxColumn
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDeliveryAreas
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
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.txtDeliveryCharge = New System.Windows.Forms.TextBox()
        Me.cmbGovernorate = New System.Windows.Forms.ComboBox()
        Me.txtAreaName = New System.Windows.Forms.TextBox()
        Me.txtAreaId = New System.Windows.Forms.TextBox()
        Me.lblDeliveryCharge = New System.Windows.Forms.Label()
        Me.lblGovernorate = New System.Windows.Forms.Label()
        Me.lblAreaName = New System.Windows.Forms.Label()
        Me.lblAreaId = New System.Windows.Forms.Label()
        Me.dgw = New System.Windows.Forms.DataGridView()
        Me.colAreaId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAreaName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colGovernorate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDeliveryCharge = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1.SuspendLayout()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnClose)
        Me.Panel1.Controls.Add(Me.btnDelete)
        Me.Panel1.Controls.Add(Me.btnSave)
        Me.Panel1.Controls.Add(Me.btnNew)
        Me.Panel1.Controls.Add(Me.txtDeliveryCharge)
        Me.Panel1.Controls.Add(Me.cmbGovernorate)
        Me.Panel1.Controls.Add(Me.txtAreaName)
        Me.Panel1.Controls.Add(Me.txtAreaId)
        Me.Panel1.Controls.Add(Me.lblDeliveryCharge)
        Me.Panel1.Controls.Add(Me.lblGovernorate)
        Me.Panel1.Controls.Add(Me.lblAreaName)
        Me.Panel1.Controls.Add(Me.lblAreaId)
        Me.Panel1.Controls.Add(Me.dgw)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(894, 571)
        Me.Panel1.TabIndex = 0
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.DimGray
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(21, 510)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(174, 40)
        Me.btnClose.TabIndex = 12
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnDelete
        '
        Me.btnDelete.BackColor = System.Drawing.Color.Firebrick
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnDelete.ForeColor = System.Drawing.Color.White
        Me.btnDelete.Location = New System.Drawing.Point(214, 510)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(174, 40)
        Me.btnDelete.TabIndex = 11
        Me.btnDelete.Text = "حذف"
        Me.btnDelete.UseVisualStyleBackColor = False
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.ForestGreen
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnSave.ForeColor = System.Drawing.Color.White
        Me.btnSave.Location = New System.Drawing.Point(407, 510)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(174, 40)
        Me.btnSave.TabIndex = 10
        Me.btnSave.Text = "حفظ"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'btnNew
        '
        Me.btnNew.BackColor = System.Drawing.Color.SteelBlue
        Me.btnNew.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnNew.ForeColor = System.Drawing.Color.White
        Me.btnNew.Location = New System.Drawing.Point(600, 510)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(174, 40)
        Me.btnNew.TabIndex = 9
        Me.btnNew.Text = "جديد"
        Me.btnNew.UseVisualStyleBackColor = False
        '
        'txtDeliveryCharge
        '
        Me.txtDeliveryCharge.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtDeliveryCharge.Location = New System.Drawing.Point(21, 73)
        Me.txtDeliveryCharge.Name = "txtDeliveryCharge"
        Me.txtDeliveryCharge.Size = New System.Drawing.Size(229, 30)
        Me.txtDeliveryCharge.TabIndex = 3
        Me.txtDeliveryCharge.Text = "0"
        Me.txtDeliveryCharge.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cmbGovernorate
        '
        Me.cmbGovernorate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGovernorate.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.cmbGovernorate.FormattingEnabled = True
        Me.cmbGovernorate.Location = New System.Drawing.Point(273, 73)
        Me.cmbGovernorate.Name = "cmbGovernorate"
        Me.cmbGovernorate.Size = New System.Drawing.Size(229, 31)
        Me.cmbGovernorate.TabIndex = 2
        '
        'txtAreaName
        '
        Me.txtAreaName.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtAreaName.Location = New System.Drawing.Point(525, 73)
        Me.txtAreaName.Name = "txtAreaName"
        Me.txtAreaName.Size = New System.Drawing.Size(229, 30)
        Me.txtAreaName.TabIndex = 1
        Me.txtAreaName.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtAreaId
        '
        Me.txtAreaId.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtAreaId.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtAreaId.Location = New System.Drawing.Point(777, 73)
        Me.txtAreaId.Name = "txtAreaId"
        Me.txtAreaId.ReadOnly = True
        Me.txtAreaId.Size = New System.Drawing.Size(88, 30)
        Me.txtAreaId.TabIndex = 0
        Me.txtAreaId.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblDeliveryCharge
        '
        Me.lblDeliveryCharge.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblDeliveryCharge.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblDeliveryCharge.ForeColor = System.Drawing.Color.White
        Me.lblDeliveryCharge.Location = New System.Drawing.Point(21, 32)
        Me.lblDeliveryCharge.Name = "lblDeliveryCharge"
        Me.lblDeliveryCharge.Size = New System.Drawing.Size(229, 30)
        Me.lblDeliveryCharge.TabIndex = 7
        Me.lblDeliveryCharge.Text = "قيمة التوصيل"
        Me.lblDeliveryCharge.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblGovernorate
        '
        Me.lblGovernorate.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblGovernorate.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblGovernorate.ForeColor = System.Drawing.Color.White
        Me.lblGovernorate.Location = New System.Drawing.Point(273, 32)
        Me.lblGovernorate.Name = "lblGovernorate"
        Me.lblGovernorate.Size = New System.Drawing.Size(229, 30)
        Me.lblGovernorate.TabIndex = 6
        Me.lblGovernorate.Text = "المحافظة"
        Me.lblGovernorate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblAreaName
        '
        Me.lblAreaName.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblAreaName.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblAreaName.ForeColor = System.Drawing.Color.White
        Me.lblAreaName.Location = New System.Drawing.Point(525, 32)
        Me.lblAreaName.Name = "lblAreaName"
        Me.lblAreaName.Size = New System.Drawing.Size(229, 30)
        Me.lblAreaName.TabIndex = 5
        Me.lblAreaName.Text = "اسم المنطقة"
        Me.lblAreaName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblAreaId
        '
        Me.lblAreaId.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblAreaId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblAreaId.ForeColor = System.Drawing.Color.White
        Me.lblAreaId.Location = New System.Drawing.Point(777, 32)
        Me.lblAreaId.Name = "lblAreaId"
        Me.lblAreaId.Size = New System.Drawing.Size(88, 30)
        Me.lblAreaId.TabIndex = 4
        Me.lblAreaId.Text = "مسلسل"
        Me.lblAreaId.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dgw
        '
        Me.dgw.AllowUserToAddRows = False
        Me.dgw.AllowUserToDeleteRows = False
        Me.dgw.AllowUserToResizeRows = False
        Me.dgw.BackgroundColor = System.Drawing.Color.White
        Me.dgw.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle7.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgw.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.dgw.ColumnHeadersHeight = 35
        Me.dgw.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgw.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colAreaId, Me.colAreaName, Me.colGovernorate, Me.colDeliveryCharge})
        Me.dgw.EnableHeadersVisualStyles = False
        Me.dgw.GridColor = System.Drawing.Color.Gainsboro
        Me.dgw.Location = New System.Drawing.Point(21, 126)
        Me.dgw.MultiSelect = False
        Me.dgw.Name = "dgw"
        Me.dgw.ReadOnly = True
        Me.dgw.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgw.RowHeadersVisible = False
        Me.dgw.RowHeadersWidth = 51
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Times New Roman", 11.0!, System.Drawing.FontStyle.Bold)
        Me.dgw.RowsDefaultCellStyle = DataGridViewCellStyle8
        Me.dgw.RowTemplate.Height = 28
        Me.dgw.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgw.Size = New System.Drawing.Size(844, 365)
        Me.dgw.TabIndex = 8
        '
        'colAreaId
        '
        Me.colAreaId.HeaderText = "مسلسل"
        Me.colAreaId.MinimumWidth = 6
        Me.colAreaId.Name = "colAreaId"
        Me.colAreaId.ReadOnly = True
        Me.colAreaId.Width = 90
        '
        'colAreaName
        '
        Me.colAreaName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colAreaName.HeaderText = "اسم المنطقة"
        Me.colAreaName.MinimumWidth = 6
        Me.colAreaName.Name = "colAreaName"
        Me.colAreaName.ReadOnly = True
        '
        'colGovernorate
        '
        Me.colGovernorate.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colGovernorate.HeaderText = "المحافظة"
        Me.colGovernorate.MinimumWidth = 6
        Me.colGovernorate.Name = "colGovernorate"
        Me.colGovernorate.ReadOnly = True
        '
        'colDeliveryCharge
        '
        Me.colDeliveryCharge.HeaderText = "قيمة التوصيل"
        Me.colDeliveryCharge.MinimumWidth = 6
        Me.colDeliveryCharge.Name = "colDeliveryCharge"
        Me.colDeliveryCharge.ReadOnly = True
        Me.colDeliveryCharge.Width = 140
        '
        'frmDeliveryAreas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(894, 571)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDeliveryAreas"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "إدارة المناطق"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents btnClose As Button
    Friend WithEvents btnDelete As Button
    Friend WithEvents btnSave As Button
    Friend WithEvents btnNew As Button
    Friend WithEvents txtDeliveryCharge As TextBox
    Friend WithEvents cmbGovernorate As ComboBox
    Friend WithEvents txtAreaName As TextBox
    Friend WithEvents txtAreaId As TextBox
    Friend WithEvents lblDeliveryCharge As Label
    Friend WithEvents lblGovernorate As Label
    Friend WithEvents lblAreaName As Label
    Friend WithEvents lblAreaId As Label
    Friend WithEvents dgw As DataGridView
    Friend WithEvents colAreaId As DataGridViewTextBoxColumn
    Friend WithEvents colAreaName As DataGridViewTextBoxColumn
    Friend WithEvents colGovernorate As DataGridViewTextBoxColumn
    Friend WithEvents colDeliveryCharge As DataGridViewTextBoxColumn
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWarehouseMaster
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
        Me.LabelTitle = New System.Windows.Forms.Label()
        Me.PanelEditor = New System.Windows.Forms.Panel()
        Me.cmbDefaultTransferWarehouse = New System.Windows.Forms.ComboBox()
        Me.LabelDefaultTransfer = New System.Windows.Forms.Label()
        Me.cmbDefaultSaleWarehouse = New System.Windows.Forms.ComboBox()
        Me.LabelDefaultSale = New System.Windows.Forms.Label()
        Me.cmbDefaultPurchaseWarehouse = New System.Windows.Forms.ComboBox()
        Me.LabelDefaultPurchase = New System.Windows.Forms.Label()
        Me.btnSaveDefaults = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtWarehouseName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtWarehouseID = New System.Windows.Forms.TextBox()
        Me.dgw = New System.Windows.Forms.DataGridView()
        Me.ColumnWarehouseID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnWarehouseName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PanelHeader.SuspendLayout()
        Me.PanelEditor.SuspendLayout()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelHeader
        '
        Me.PanelHeader.BackColor = System.Drawing.Color.Teal
        Me.PanelHeader.Controls.Add(Me.LabelTitle)
        Me.PanelHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelHeader.Location = New System.Drawing.Point(0, 0)
        Me.PanelHeader.Name = "PanelHeader"
        Me.PanelHeader.Size = New System.Drawing.Size(884, 53)
        Me.PanelHeader.TabIndex = 0
        '
        'LabelTitle
        '
        Me.LabelTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelTitle.Font = New System.Drawing.Font("Tajawal", 14.25!, System.Drawing.FontStyle.Bold)
        Me.LabelTitle.ForeColor = System.Drawing.Color.White
        Me.LabelTitle.Location = New System.Drawing.Point(0, 0)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.Size = New System.Drawing.Size(884, 53)
        Me.LabelTitle.TabIndex = 0
        Me.LabelTitle.Text = "تعريف المخازن"
        Me.LabelTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PanelEditor
        '
        Me.PanelEditor.BackColor = System.Drawing.Color.WhiteSmoke
        Me.PanelEditor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelEditor.Controls.Add(Me.cmbDefaultTransferWarehouse)
        Me.PanelEditor.Controls.Add(Me.LabelDefaultTransfer)
        Me.PanelEditor.Controls.Add(Me.cmbDefaultSaleWarehouse)
        Me.PanelEditor.Controls.Add(Me.LabelDefaultSale)
        Me.PanelEditor.Controls.Add(Me.cmbDefaultPurchaseWarehouse)
        Me.PanelEditor.Controls.Add(Me.LabelDefaultPurchase)
        Me.PanelEditor.Controls.Add(Me.btnSaveDefaults)
        Me.PanelEditor.Controls.Add(Me.btnClose)
        Me.PanelEditor.Controls.Add(Me.btnDelete)
        Me.PanelEditor.Controls.Add(Me.btnUpdate)
        Me.PanelEditor.Controls.Add(Me.btnSave)
        Me.PanelEditor.Controls.Add(Me.btnNew)
        Me.PanelEditor.Controls.Add(Me.Label1)
        Me.PanelEditor.Controls.Add(Me.txtWarehouseName)
        Me.PanelEditor.Controls.Add(Me.Label2)
        Me.PanelEditor.Controls.Add(Me.txtWarehouseID)
        Me.PanelEditor.Location = New System.Drawing.Point(12, 68)
        Me.PanelEditor.Name = "PanelEditor"
        Me.PanelEditor.Size = New System.Drawing.Size(860, 271)
        Me.PanelEditor.TabIndex = 1
        '
        'cmbDefaultTransferWarehouse
        '
        Me.cmbDefaultTransferWarehouse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDefaultTransferWarehouse.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold)
        Me.cmbDefaultTransferWarehouse.FormattingEnabled = True
        Me.cmbDefaultTransferWarehouse.Location = New System.Drawing.Point(132, 182)
        Me.cmbDefaultTransferWarehouse.Name = "cmbDefaultTransferWarehouse"
        Me.cmbDefaultTransferWarehouse.Size = New System.Drawing.Size(581, 26)
        Me.cmbDefaultTransferWarehouse.TabIndex = 9
        '
        'LabelDefaultTransfer
        '
        Me.LabelDefaultTransfer.BackColor = System.Drawing.Color.DarkSlateGray
        Me.LabelDefaultTransfer.Font = New System.Drawing.Font("Tajawal", 11.25!, System.Drawing.FontStyle.Bold)
        Me.LabelDefaultTransfer.ForeColor = System.Drawing.Color.White
        Me.LabelDefaultTransfer.Location = New System.Drawing.Point(724, 181)
        Me.LabelDefaultTransfer.Name = "LabelDefaultTransfer"
        Me.LabelDefaultTransfer.Size = New System.Drawing.Size(115, 27)
        Me.LabelDefaultTransfer.TabIndex = 8
        Me.LabelDefaultTransfer.Text = "افتراضي التحويل"
        Me.LabelDefaultTransfer.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbDefaultSaleWarehouse
        '
        Me.cmbDefaultSaleWarehouse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDefaultSaleWarehouse.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold)
        Me.cmbDefaultSaleWarehouse.FormattingEnabled = True
        Me.cmbDefaultSaleWarehouse.Location = New System.Drawing.Point(132, 142)
        Me.cmbDefaultSaleWarehouse.Name = "cmbDefaultSaleWarehouse"
        Me.cmbDefaultSaleWarehouse.Size = New System.Drawing.Size(581, 26)
        Me.cmbDefaultSaleWarehouse.TabIndex = 7
        '
        'LabelDefaultSale
        '
        Me.LabelDefaultSale.BackColor = System.Drawing.Color.DarkSlateGray
        Me.LabelDefaultSale.Font = New System.Drawing.Font("Tajawal", 11.25!, System.Drawing.FontStyle.Bold)
        Me.LabelDefaultSale.ForeColor = System.Drawing.Color.White
        Me.LabelDefaultSale.Location = New System.Drawing.Point(724, 141)
        Me.LabelDefaultSale.Name = "LabelDefaultSale"
        Me.LabelDefaultSale.Size = New System.Drawing.Size(115, 27)
        Me.LabelDefaultSale.TabIndex = 6
        Me.LabelDefaultSale.Text = "افتراضي البيع"
        Me.LabelDefaultSale.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbDefaultPurchaseWarehouse
        '
        Me.cmbDefaultPurchaseWarehouse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDefaultPurchaseWarehouse.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold)
        Me.cmbDefaultPurchaseWarehouse.FormattingEnabled = True
        Me.cmbDefaultPurchaseWarehouse.Location = New System.Drawing.Point(132, 102)
        Me.cmbDefaultPurchaseWarehouse.Name = "cmbDefaultPurchaseWarehouse"
        Me.cmbDefaultPurchaseWarehouse.Size = New System.Drawing.Size(581, 26)
        Me.cmbDefaultPurchaseWarehouse.TabIndex = 5
        '
        'LabelDefaultPurchase
        '
        Me.LabelDefaultPurchase.BackColor = System.Drawing.Color.DarkSlateGray
        Me.LabelDefaultPurchase.Font = New System.Drawing.Font("Tajawal", 11.25!, System.Drawing.FontStyle.Bold)
        Me.LabelDefaultPurchase.ForeColor = System.Drawing.Color.White
        Me.LabelDefaultPurchase.Location = New System.Drawing.Point(724, 101)
        Me.LabelDefaultPurchase.Name = "LabelDefaultPurchase"
        Me.LabelDefaultPurchase.Size = New System.Drawing.Size(115, 27)
        Me.LabelDefaultPurchase.TabIndex = 4
        Me.LabelDefaultPurchase.Text = "افتراضي الشراء"
        Me.LabelDefaultPurchase.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnSaveDefaults
        '
        Me.btnSaveDefaults.BackColor = System.Drawing.Color.MediumOrchid
        Me.btnSaveDefaults.Font = New System.Drawing.Font("Tajawal", 10.8!, System.Drawing.FontStyle.Bold)
        Me.btnSaveDefaults.ForeColor = System.Drawing.Color.White
        Me.btnSaveDefaults.Location = New System.Drawing.Point(287, 225)
        Me.btnSaveDefaults.Name = "btnSaveDefaults"
        Me.btnSaveDefaults.Size = New System.Drawing.Size(154, 30)
        Me.btnSaveDefaults.TabIndex = 13
        Me.btnSaveDefaults.Text = "حفظ الافتراضيات"
        Me.btnSaveDefaults.UseVisualStyleBackColor = False
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.Firebrick
        Me.btnClose.Font = New System.Drawing.Font("Tajawal", 10.8!, System.Drawing.FontStyle.Bold)
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(179, 225)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(102, 30)
        Me.btnClose.TabIndex = 14
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnDelete
        '
        Me.btnDelete.BackColor = System.Drawing.Color.Firebrick
        Me.btnDelete.Font = New System.Drawing.Font("Tajawal", 10.8!, System.Drawing.FontStyle.Bold)
        Me.btnDelete.ForeColor = System.Drawing.Color.White
        Me.btnDelete.Location = New System.Drawing.Point(71, 225)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(102, 30)
        Me.btnDelete.TabIndex = 15
        Me.btnDelete.Text = "حذف"
        Me.btnDelete.Enabled = False
        Me.btnDelete.UseVisualStyleBackColor = False
        '
        'btnUpdate
        '
        Me.btnUpdate.BackColor = System.Drawing.Color.SteelBlue
        Me.btnUpdate.Font = New System.Drawing.Font("Tajawal", 10.8!, System.Drawing.FontStyle.Bold)
        Me.btnUpdate.ForeColor = System.Drawing.Color.White
        Me.btnUpdate.Location = New System.Drawing.Point(447, 225)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(102, 30)
        Me.btnUpdate.TabIndex = 12
        Me.btnUpdate.Text = "تعديل"
        Me.btnUpdate.UseVisualStyleBackColor = False
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.SeaGreen
        Me.btnSave.Font = New System.Drawing.Font("Tajawal", 10.8!, System.Drawing.FontStyle.Bold)
        Me.btnSave.ForeColor = System.Drawing.Color.White
        Me.btnSave.Location = New System.Drawing.Point(555, 225)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(102, 30)
        Me.btnSave.TabIndex = 11
        Me.btnSave.Text = "حفظ"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'btnNew
        '
        Me.btnNew.BackColor = System.Drawing.Color.Goldenrod
        Me.btnNew.Font = New System.Drawing.Font("Tajawal", 10.8!, System.Drawing.FontStyle.Bold)
        Me.btnNew.Location = New System.Drawing.Point(663, 225)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(102, 30)
        Me.btnNew.TabIndex = 10
        Me.btnNew.Text = "جديد"
        Me.btnNew.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label1.Font = New System.Drawing.Font("Tajawal", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(724, 63)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(115, 27)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "اسم المخزن"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtWarehouseName
        '
        Me.txtWarehouseName.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtWarehouseName.Location = New System.Drawing.Point(132, 63)
        Me.txtWarehouseName.Name = "txtWarehouseName"
        Me.txtWarehouseName.Size = New System.Drawing.Size(581, 26)
        Me.txtWarehouseName.TabIndex = 3
        Me.txtWarehouseName.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label2.Font = New System.Drawing.Font("Tajawal", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(724, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(115, 27)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "مسلسل"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtWarehouseID
        '
        Me.txtWarehouseID.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtWarehouseID.Location = New System.Drawing.Point(533, 20)
        Me.txtWarehouseID.Name = "txtWarehouseID"
        Me.txtWarehouseID.ReadOnly = True
        Me.txtWarehouseID.Size = New System.Drawing.Size(180, 26)
        Me.txtWarehouseID.TabIndex = 1
        Me.txtWarehouseID.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'dgw
        '
        Me.dgw.AllowUserToAddRows = False
        Me.dgw.AllowUserToDeleteRows = False
        Me.dgw.BackgroundColor = System.Drawing.Color.White
        Me.dgw.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgw.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnWarehouseID, Me.ColumnWarehouseName})
        Me.dgw.Location = New System.Drawing.Point(12, 352)
        Me.dgw.MultiSelect = False
        Me.dgw.Name = "dgw"
        Me.dgw.ReadOnly = True
        Me.dgw.RowHeadersWidth = 25
        Me.dgw.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgw.Size = New System.Drawing.Size(860, 246)
        Me.dgw.TabIndex = 2
        '
        'ColumnWarehouseID
        '
        Me.ColumnWarehouseID.HeaderText = "المسلسل"
        Me.ColumnWarehouseID.Name = "ColumnWarehouseID"
        Me.ColumnWarehouseID.ReadOnly = True
        Me.ColumnWarehouseID.Width = 140
        '
        'ColumnWarehouseName
        '
        Me.ColumnWarehouseName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnWarehouseName.HeaderText = "اسم المخزن"
        Me.ColumnWarehouseName.Name = "ColumnWarehouseName"
        Me.ColumnWarehouseName.ReadOnly = True
        '
        'frmWarehouseMaster
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 610)
        Me.Controls.Add(Me.dgw)
        Me.Controls.Add(Me.PanelEditor)
        Me.Controls.Add(Me.PanelHeader)
        Me.Name = "frmWarehouseMaster"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "تعريف المخازن"
        Me.PanelHeader.ResumeLayout(False)
        Me.PanelEditor.ResumeLayout(False)
        Me.PanelEditor.PerformLayout()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelHeader As Windows.Forms.Panel
    Friend WithEvents LabelTitle As Windows.Forms.Label
    Friend WithEvents PanelEditor As Windows.Forms.Panel
    Friend WithEvents btnSaveDefaults As Windows.Forms.Button
    Friend WithEvents btnClose As Windows.Forms.Button
    Friend WithEvents btnDelete As Windows.Forms.Button
    Friend WithEvents btnUpdate As Windows.Forms.Button
    Friend WithEvents btnSave As Windows.Forms.Button
    Friend WithEvents btnNew As Windows.Forms.Button
    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents txtWarehouseName As Windows.Forms.TextBox
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents txtWarehouseID As Windows.Forms.TextBox
    Friend WithEvents cmbDefaultTransferWarehouse As Windows.Forms.ComboBox
    Friend WithEvents LabelDefaultTransfer As Windows.Forms.Label
    Friend WithEvents cmbDefaultSaleWarehouse As Windows.Forms.ComboBox
    Friend WithEvents LabelDefaultSale As Windows.Forms.Label
    Friend WithEvents cmbDefaultPurchaseWarehouse As Windows.Forms.ComboBox
    Friend WithEvents LabelDefaultPurchase As Windows.Forms.Label
    Friend WithEvents dgw As Windows.Forms.DataGridView
    Friend WithEvents ColumnWarehouseID As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnWarehouseName As Windows.Forms.DataGridViewTextBoxColumn
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSalesProductInfo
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
        Me.lblProductName = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.lblCode = New System.Windows.Forms.Label()
        Me.txtProductCode = New System.Windows.Forms.TextBox()
        Me.lblBarcode = New System.Windows.Forms.Label()
        Me.txtBarcode = New System.Windows.Forms.TextBox()
        Me.lblWarehouse = New System.Windows.Forms.Label()
        Me.txtWarehouse = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lblMonths = New System.Windows.Forms.Label()
        Me.txtMonths = New System.Windows.Forms.TextBox()
        Me.lblUnit = New System.Windows.Forms.Label()
        Me.cmbUnit = New System.Windows.Forms.ComboBox()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.lblSold = New System.Windows.Forms.Label()
        Me.txtSold = New System.Windows.Forms.TextBox()
        Me.lblReturned = New System.Windows.Forms.Label()
        Me.txtReturned = New System.Windows.Forms.TextBox()
        Me.lblNet = New System.Windows.Forms.Label()
        Me.txtNet = New System.Windows.Forms.TextBox()
        Me.lblStock = New System.Windows.Forms.Label()
        Me.txtStock = New System.Windows.Forms.TextBox()
        Me.lblHint = New System.Windows.Forms.Label()
        Me.txtUnits = New System.Windows.Forms.TextBox()
        Me.lblPeriod = New System.Windows.Forms.TextBox()
        Me.Panel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblProductName
        '
        Me.lblProductName.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblProductName.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblProductName.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblProductName.ForeColor = System.Drawing.Color.White
        Me.lblProductName.Location = New System.Drawing.Point(0, 0)
        Me.lblProductName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblProductName.Name = "lblProductName"
        Me.lblProductName.Size = New System.Drawing.Size(569, 56)
        Me.lblProductName.TabIndex = 0
        Me.lblProductName.Text = "معلومات الصنف"
        Me.lblProductName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnClose)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 391)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(569, 46)
        Me.Panel1.TabIndex = 21
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(182, 3)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(4)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(175, 35)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "إغلاق"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 56)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(569, 335)
        Me.TabControl1.TabIndex = 22
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lblCode)
        Me.TabPage1.Controls.Add(Me.txtProductCode)
        Me.TabPage1.Controls.Add(Me.lblBarcode)
        Me.TabPage1.Controls.Add(Me.txtBarcode)
        Me.TabPage1.Controls.Add(Me.lblWarehouse)
        Me.TabPage1.Controls.Add(Me.txtWarehouse)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(561, 280)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "بيانات اساسية"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'lblCode
        '
        Me.lblCode.Location = New System.Drawing.Point(462, 8)
        Me.lblCode.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCode.Name = "lblCode"
        Me.lblCode.Size = New System.Drawing.Size(85, 35)
        Me.lblCode.TabIndex = 21
        Me.lblCode.Text = "كود الصنف"
        Me.lblCode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtProductCode
        '
        Me.txtProductCode.Location = New System.Drawing.Point(307, 12)
        Me.txtProductCode.Margin = New System.Windows.Forms.Padding(4)
        Me.txtProductCode.Name = "txtProductCode"
        Me.txtProductCode.ReadOnly = True
        Me.txtProductCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtProductCode.Size = New System.Drawing.Size(147, 23)
        Me.txtProductCode.TabIndex = 23
        Me.txtProductCode.TabStop = False
        Me.txtProductCode.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblBarcode
        '
        Me.lblBarcode.Location = New System.Drawing.Point(243, 8)
        Me.lblBarcode.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblBarcode.Name = "lblBarcode"
        Me.lblBarcode.Size = New System.Drawing.Size(122, 35)
        Me.lblBarcode.TabIndex = 25
        Me.lblBarcode.Text = "الباركود"
        Me.lblBarcode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBarcode
        '
        Me.txtBarcode.Location = New System.Drawing.Point(4, 8)
        Me.txtBarcode.Margin = New System.Windows.Forms.Padding(4)
        Me.txtBarcode.Name = "txtBarcode"
        Me.txtBarcode.ReadOnly = True
        Me.txtBarcode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtBarcode.Size = New System.Drawing.Size(231, 23)
        Me.txtBarcode.TabIndex = 26
        Me.txtBarcode.TabStop = False
        Me.txtBarcode.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblWarehouse
        '
        Me.lblWarehouse.Location = New System.Drawing.Point(462, 43)
        Me.lblWarehouse.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblWarehouse.Name = "lblWarehouse"
        Me.lblWarehouse.Size = New System.Drawing.Size(85, 35)
        Me.lblWarehouse.TabIndex = 27
        Me.lblWarehouse.Text = "المخزن"
        Me.lblWarehouse.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtWarehouse
        '
        Me.txtWarehouse.Location = New System.Drawing.Point(4, 48)
        Me.txtWarehouse.Margin = New System.Windows.Forms.Padding(4)
        Me.txtWarehouse.Name = "txtWarehouse"
        Me.txtWarehouse.ReadOnly = True
        Me.txtWarehouse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtWarehouse.Size = New System.Drawing.Size(450, 23)
        Me.txtWarehouse.TabIndex = 28
        Me.txtWarehouse.TabStop = False
        Me.txtWarehouse.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lblPeriod)
        Me.TabPage2.Controls.Add(Me.txtUnits)
        Me.TabPage2.Controls.Add(Me.lblMonths)
        Me.TabPage2.Controls.Add(Me.txtMonths)
        Me.TabPage2.Controls.Add(Me.lblUnit)
        Me.TabPage2.Controls.Add(Me.cmbUnit)
        Me.TabPage2.Controls.Add(Me.btnRefresh)
        Me.TabPage2.Controls.Add(Me.lblSold)
        Me.TabPage2.Controls.Add(Me.txtSold)
        Me.TabPage2.Controls.Add(Me.lblReturned)
        Me.TabPage2.Controls.Add(Me.txtReturned)
        Me.TabPage2.Controls.Add(Me.lblNet)
        Me.TabPage2.Controls.Add(Me.txtNet)
        Me.TabPage2.Controls.Add(Me.lblStock)
        Me.TabPage2.Controls.Add(Me.txtStock)
        Me.TabPage2.Controls.Add(Me.lblHint)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(561, 306)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "متوسط استهلاك"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lblMonths
        '
        Me.lblMonths.Location = New System.Drawing.Point(380, 36)
        Me.lblMonths.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMonths.Name = "lblMonths"
        Me.lblMonths.Size = New System.Drawing.Size(161, 30)
        Me.lblMonths.TabIndex = 45
        Me.lblMonths.Text = "المبيعات خلال (شهور)"
        Me.lblMonths.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtMonths
        '
        Me.txtMonths.Location = New System.Drawing.Point(345, 40)
        Me.txtMonths.Margin = New System.Windows.Forms.Padding(4)
        Me.txtMonths.MaxLength = 4
        Me.txtMonths.Name = "txtMonths"
        Me.txtMonths.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMonths.Size = New System.Drawing.Size(39, 23)
        Me.txtMonths.TabIndex = 42
        Me.txtMonths.Text = "3"
        Me.txtMonths.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblUnit
        '
        Me.lblUnit.Location = New System.Drawing.Point(274, 40)
        Me.lblUnit.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblUnit.Name = "lblUnit"
        Me.lblUnit.Size = New System.Drawing.Size(63, 22)
        Me.lblUnit.TabIndex = 46
        Me.lblUnit.Text = "الوحدة"
        Me.lblUnit.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbUnit
        '
        Me.cmbUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUnit.Items.AddRange(New Object() {"كبرى", "متوسطة", "صغرى"})
        Me.cmbUnit.Location = New System.Drawing.Point(161, 38)
        Me.cmbUnit.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbUnit.Name = "cmbUnit"
        Me.cmbUnit.Size = New System.Drawing.Size(105, 24)
        Me.cmbUnit.TabIndex = 43
        '
        'btnRefresh
        '
        Me.btnRefresh.BackColor = System.Drawing.Color.SandyBrown
        Me.btnRefresh.Location = New System.Drawing.Point(9, 34)
        Me.btnRefresh.Margin = New System.Windows.Forms.Padding(4)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(144, 32)
        Me.btnRefresh.TabIndex = 44
        Me.btnRefresh.Text = "عرض"
        Me.btnRefresh.UseVisualStyleBackColor = False
        '
        'lblSold
        '
        Me.lblSold.Location = New System.Drawing.Point(380, 104)
        Me.lblSold.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSold.Name = "lblSold"
        Me.lblSold.Size = New System.Drawing.Size(170, 40)
        Me.lblSold.TabIndex = 48
        Me.lblSold.Text = "الكمية المباعة خلال الفترة"
        Me.lblSold.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtSold
        '
        Me.txtSold.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
        Me.txtSold.ForeColor = System.Drawing.Color.DarkGreen
        Me.txtSold.Location = New System.Drawing.Point(13, 110)
        Me.txtSold.Margin = New System.Windows.Forms.Padding(4)
        Me.txtSold.Name = "txtSold"
        Me.txtSold.ReadOnly = True
        Me.txtSold.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSold.Size = New System.Drawing.Size(359, 36)
        Me.txtSold.TabIndex = 49
        Me.txtSold.TabStop = False
        Me.txtSold.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblReturned
        '
        Me.lblReturned.Location = New System.Drawing.Point(373, 142)
        Me.lblReturned.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblReturned.Name = "lblReturned"
        Me.lblReturned.Size = New System.Drawing.Size(177, 35)
        Me.lblReturned.TabIndex = 50
        Me.lblReturned.Text = "مرتجعات البيع خلال الفترة"
        Me.lblReturned.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtReturned
        '
        Me.txtReturned.Location = New System.Drawing.Point(11, 154)
        Me.txtReturned.Margin = New System.Windows.Forms.Padding(4)
        Me.txtReturned.Name = "txtReturned"
        Me.txtReturned.ReadOnly = True
        Me.txtReturned.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtReturned.Size = New System.Drawing.Size(363, 23)
        Me.txtReturned.TabIndex = 51
        Me.txtReturned.TabStop = False
        Me.txtReturned.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblNet
        '
        Me.lblNet.Location = New System.Drawing.Point(380, 185)
        Me.lblNet.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNet.Name = "lblNet"
        Me.lblNet.Size = New System.Drawing.Size(157, 35)
        Me.lblNet.TabIndex = 52
        Me.lblNet.Text = "صافي الكمية (المبيعات − المرتجعات)"
        Me.lblNet.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtNet
        '
        Me.txtNet.Location = New System.Drawing.Point(9, 185)
        Me.txtNet.Margin = New System.Windows.Forms.Padding(4)
        Me.txtNet.Name = "txtNet"
        Me.txtNet.ReadOnly = True
        Me.txtNet.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNet.Size = New System.Drawing.Size(363, 23)
        Me.txtNet.TabIndex = 53
        Me.txtNet.TabStop = False
        Me.txtNet.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblStock
        '
        Me.lblStock.Location = New System.Drawing.Point(389, 230)
        Me.lblStock.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStock.Name = "lblStock"
        Me.lblStock.Size = New System.Drawing.Size(148, 35)
        Me.lblStock.TabIndex = 54
        Me.lblStock.Text = "الرصيد الحالي"
        Me.lblStock.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtStock
        '
        Me.txtStock.Location = New System.Drawing.Point(8, 230)
        Me.txtStock.Margin = New System.Windows.Forms.Padding(4)
        Me.txtStock.Name = "txtStock"
        Me.txtStock.ReadOnly = True
        Me.txtStock.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtStock.Size = New System.Drawing.Size(363, 23)
        Me.txtStock.TabIndex = 55
        Me.txtStock.TabStop = False
        Me.txtStock.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblHint
        '
        Me.lblHint.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblHint.Location = New System.Drawing.Point(3, 251)
        Me.lblHint.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHint.Name = "lblHint"
        Me.lblHint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHint.Size = New System.Drawing.Size(555, 52)
        Me.lblHint.TabIndex = 56
        Me.lblHint.Text = "الكميات تخص مخزن الفاتورة وبالوحدة المختارة. المبيعات من حركات البيع المسجلة."
        Me.lblHint.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtUnits
        '
        Me.txtUnits.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtUnits.Location = New System.Drawing.Point(3, 3)
        Me.txtUnits.Margin = New System.Windows.Forms.Padding(4)
        Me.txtUnits.Name = "txtUnits"
        Me.txtUnits.ReadOnly = True
        Me.txtUnits.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUnits.Size = New System.Drawing.Size(555, 23)
        Me.txtUnits.TabIndex = 57
        Me.txtUnits.TabStop = False
        Me.txtUnits.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblPeriod
        '
        Me.lblPeriod.Location = New System.Drawing.Point(13, 77)
        Me.lblPeriod.Margin = New System.Windows.Forms.Padding(4)
        Me.lblPeriod.Name = "lblPeriod"
        Me.lblPeriod.ReadOnly = True
        Me.lblPeriod.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPeriod.Size = New System.Drawing.Size(534, 23)
        Me.lblPeriod.TabIndex = 58
        Me.lblPeriod.TabStop = False
        Me.lblPeriod.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'frmSalesProductInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(569, 437)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblProductName)
        Me.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSalesProductInfo"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "معلومات إضافية عن الصنف"
        Me.Panel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblProductName As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents btnClose As Button
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents lblCode As Label
    Friend WithEvents txtProductCode As TextBox
    Friend WithEvents lblBarcode As Label
    Friend WithEvents txtBarcode As TextBox
    Friend WithEvents lblWarehouse As Label
    Friend WithEvents txtWarehouse As TextBox
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents lblMonths As Label
    Friend WithEvents txtMonths As TextBox
    Friend WithEvents lblUnit As Label
    Friend WithEvents cmbUnit As ComboBox
    Friend WithEvents btnRefresh As Button
    Friend WithEvents lblSold As Label
    Friend WithEvents txtSold As TextBox
    Friend WithEvents lblReturned As Label
    Friend WithEvents txtReturned As TextBox
    Friend WithEvents lblNet As Label
    Friend WithEvents txtNet As TextBox
    Friend WithEvents lblStock As Label
    Friend WithEvents txtStock As TextBox
    Friend WithEvents lblHint As Label
    Friend WithEvents txtUnits As TextBox
    Friend WithEvents lblPeriod As TextBox
End Class

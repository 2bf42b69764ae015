<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomerRequestEntry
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
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlBody = New System.Windows.Forms.Panel()
        Me.lblCustomerCode = New System.Windows.Forms.Label()
        Me.txtCustomerCode = New System.Windows.Forms.TextBox()
        Me.lblCustomerHint = New System.Windows.Forms.Label()
        Me.btnCustomerPicker = New System.Windows.Forms.Button()
        Me.btnNewCustomer = New System.Windows.Forms.Button()
        Me.cmbUnit = New System.Windows.Forms.ComboBox()
        Me.lblCustomerName = New System.Windows.Forms.Label()
        Me.txtCustomerName = New System.Windows.Forms.TextBox()
        Me.lblPhone = New System.Windows.Forms.Label()
        Me.txtPhone = New System.Windows.Forms.TextBox()
        Me.lblProductCode = New System.Windows.Forms.Label()
        Me.txtProductCode = New System.Windows.Forms.TextBox()
        Me.btnProductPicker = New System.Windows.Forms.Button()
        Me.lblProductName = New System.Windows.Forms.Label()
        Me.txtProductName = New System.Windows.Forms.TextBox()
        Me.lblQty = New System.Windows.Forms.Label()
        Me.numQty = New System.Windows.Forms.NumericUpDown()
        Me.lblQtyUnit = New System.Windows.Forms.Label()
        Me.lblDeposit = New System.Windows.Forms.Label()
        Me.numDeposit = New System.Windows.Forms.NumericUpDown()
        Me.lblDepositHint = New System.Windows.Forms.Label()
        Me.lblNotes = New System.Windows.Forms.Label()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnSaveAndNext = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.pnlHeader.SuspendLayout()
        Me.pnlBody.SuspendLayout()
        CType(Me.numQty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numDeposit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.DarkSlateGray
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(620, 56)
        Me.pnlHeader.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 15.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(620, 56)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "طلب صنف لعميل"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlBody
        '
        Me.pnlBody.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlBody.Controls.Add(Me.lblCustomerCode)
        Me.pnlBody.Controls.Add(Me.txtCustomerCode)
        Me.pnlBody.Controls.Add(Me.lblCustomerHint)
        Me.pnlBody.Controls.Add(Me.btnCustomerPicker)
        Me.pnlBody.Controls.Add(Me.btnNewCustomer)
        Me.pnlBody.Controls.Add(Me.cmbUnit)
        Me.pnlBody.Controls.Add(Me.lblCustomerName)
        Me.pnlBody.Controls.Add(Me.txtCustomerName)
        Me.pnlBody.Controls.Add(Me.lblPhone)
        Me.pnlBody.Controls.Add(Me.txtPhone)
        Me.pnlBody.Controls.Add(Me.lblProductCode)
        Me.pnlBody.Controls.Add(Me.txtProductCode)
        Me.pnlBody.Controls.Add(Me.btnProductPicker)
        Me.pnlBody.Controls.Add(Me.lblProductName)
        Me.pnlBody.Controls.Add(Me.txtProductName)
        Me.pnlBody.Controls.Add(Me.lblQty)
        Me.pnlBody.Controls.Add(Me.numQty)
        Me.pnlBody.Controls.Add(Me.lblQtyUnit)
        Me.pnlBody.Controls.Add(Me.lblDeposit)
        Me.pnlBody.Controls.Add(Me.numDeposit)
        Me.pnlBody.Controls.Add(Me.lblDepositHint)
        Me.pnlBody.Controls.Add(Me.lblNotes)
        Me.pnlBody.Controls.Add(Me.txtNotes)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Location = New System.Drawing.Point(0, 56)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Size = New System.Drawing.Size(620, 406)
        Me.pnlBody.TabIndex = 1
        '
        'lblCustomerCode
        '
        Me.lblCustomerCode.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblCustomerCode.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblCustomerCode.Location = New System.Drawing.Point(470, 20)
        Me.lblCustomerCode.Name = "lblCustomerCode"
        Me.lblCustomerCode.Size = New System.Drawing.Size(130, 26)
        Me.lblCustomerCode.TabIndex = 20
        Me.lblCustomerCode.Text = "كود العميل"
        Me.lblCustomerCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCustomerCode
        '
        Me.txtCustomerCode.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.txtCustomerCode.Location = New System.Drawing.Point(300, 20)
        Me.txtCustomerCode.Name = "txtCustomerCode"
        Me.txtCustomerCode.Size = New System.Drawing.Size(165, 28)
        Me.txtCustomerCode.TabIndex = 0
        Me.txtCustomerCode.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCustomerHint
        '
        Me.lblCustomerHint.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.lblCustomerHint.ForeColor = System.Drawing.Color.DimGray
        Me.lblCustomerHint.Location = New System.Drawing.Point(20, 20)
        Me.lblCustomerHint.Name = "lblCustomerHint"
        Me.lblCustomerHint.Size = New System.Drawing.Size(186, 28)
        Me.lblCustomerHint.TabIndex = 21
        Me.lblCustomerHint.Text = "... بحث   |   + تسجيل عميل جديد"
        Me.lblCustomerHint.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnCustomerPicker
        '
        Me.btnCustomerPicker.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnCustomerPicker.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCustomerPicker.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnCustomerPicker.ForeColor = System.Drawing.Color.White
        Me.btnCustomerPicker.Location = New System.Drawing.Point(256, 20)
        Me.btnCustomerPicker.Name = "btnCustomerPicker"
        Me.btnCustomerPicker.Size = New System.Drawing.Size(38, 28)
        Me.btnCustomerPicker.TabIndex = 8
        Me.btnCustomerPicker.Text = "..."
        Me.btnCustomerPicker.UseVisualStyleBackColor = False
        '
        'btnNewCustomer
        '
        Me.btnNewCustomer.BackColor = System.Drawing.Color.ForestGreen
        Me.btnNewCustomer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNewCustomer.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.btnNewCustomer.ForeColor = System.Drawing.Color.White
        Me.btnNewCustomer.Location = New System.Drawing.Point(212, 20)
        Me.btnNewCustomer.Name = "btnNewCustomer"
        Me.btnNewCustomer.Size = New System.Drawing.Size(38, 28)
        Me.btnNewCustomer.TabIndex = 9
        Me.btnNewCustomer.Text = "+"
        Me.btnNewCustomer.UseVisualStyleBackColor = False
        '
        'cmbUnit
        '
        Me.cmbUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUnit.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cmbUnit.Location = New System.Drawing.Point(186, 242)
        Me.cmbUnit.Name = "cmbUnit"
        Me.cmbUnit.Size = New System.Drawing.Size(108, 28)
        Me.cmbUnit.TabIndex = 6
        '
        'lblCustomerName
        '
        Me.lblCustomerName.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblCustomerName.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblCustomerName.Location = New System.Drawing.Point(470, 62)
        Me.lblCustomerName.Name = "lblCustomerName"
        Me.lblCustomerName.Size = New System.Drawing.Size(130, 26)
        Me.lblCustomerName.TabIndex = 22
        Me.lblCustomerName.Text = "اسم العميل *"
        Me.lblCustomerName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCustomerName
        '
        Me.txtCustomerName.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.txtCustomerName.Location = New System.Drawing.Point(20, 62)
        Me.txtCustomerName.MaxLength = 150
        Me.txtCustomerName.Name = "txtCustomerName"
        Me.txtCustomerName.Size = New System.Drawing.Size(445, 28)
        Me.txtCustomerName.TabIndex = 1
        '
        'lblPhone
        '
        Me.lblPhone.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblPhone.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblPhone.Location = New System.Drawing.Point(470, 104)
        Me.lblPhone.Name = "lblPhone"
        Me.lblPhone.Size = New System.Drawing.Size(130, 26)
        Me.lblPhone.TabIndex = 23
        Me.lblPhone.Text = "الموبايل *"
        Me.lblPhone.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPhone
        '
        Me.txtPhone.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.txtPhone.Location = New System.Drawing.Point(300, 104)
        Me.txtPhone.MaxLength = 30
        Me.txtPhone.Name = "txtPhone"
        Me.txtPhone.Size = New System.Drawing.Size(165, 28)
        Me.txtPhone.TabIndex = 2
        Me.txtPhone.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblProductCode
        '
        Me.lblProductCode.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblProductCode.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblProductCode.Location = New System.Drawing.Point(470, 158)
        Me.lblProductCode.Name = "lblProductCode"
        Me.lblProductCode.Size = New System.Drawing.Size(130, 26)
        Me.lblProductCode.TabIndex = 24
        Me.lblProductCode.Text = "كود الصنف"
        Me.lblProductCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtProductCode
        '
        Me.txtProductCode.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.txtProductCode.Location = New System.Drawing.Point(300, 158)
        Me.txtProductCode.Name = "txtProductCode"
        Me.txtProductCode.Size = New System.Drawing.Size(165, 28)
        Me.txtProductCode.TabIndex = 3
        Me.txtProductCode.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btnProductPicker
        '
        Me.btnProductPicker.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnProductPicker.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnProductPicker.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnProductPicker.ForeColor = System.Drawing.Color.White
        Me.btnProductPicker.Location = New System.Drawing.Point(256, 158)
        Me.btnProductPicker.Name = "btnProductPicker"
        Me.btnProductPicker.Size = New System.Drawing.Size(38, 28)
        Me.btnProductPicker.TabIndex = 4
        Me.btnProductPicker.Text = "..."
        Me.btnProductPicker.UseVisualStyleBackColor = False
        '
        'lblProductName
        '
        Me.lblProductName.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblProductName.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblProductName.Location = New System.Drawing.Point(470, 200)
        Me.lblProductName.Name = "lblProductName"
        Me.lblProductName.Size = New System.Drawing.Size(130, 26)
        Me.lblProductName.TabIndex = 25
        Me.lblProductName.Text = "اسم الصنف *"
        Me.lblProductName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtProductName
        '
        Me.txtProductName.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.txtProductName.Location = New System.Drawing.Point(20, 200)
        Me.txtProductName.MaxLength = 250
        Me.txtProductName.Name = "txtProductName"
        Me.txtProductName.Size = New System.Drawing.Size(445, 28)
        Me.txtProductName.TabIndex = 5
        '
        'lblQty
        '
        Me.lblQty.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblQty.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblQty.Location = New System.Drawing.Point(470, 242)
        Me.lblQty.Name = "lblQty"
        Me.lblQty.Size = New System.Drawing.Size(130, 26)
        Me.lblQty.TabIndex = 26
        Me.lblQty.Text = "الكمية *"
        Me.lblQty.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numQty
        '
        Me.numQty.DecimalPlaces = 2
        Me.numQty.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.numQty.Location = New System.Drawing.Point(300, 242)
        Me.numQty.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numQty.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.numQty.Name = "numQty"
        Me.numQty.Size = New System.Drawing.Size(165, 28)
        Me.numQty.TabIndex = 6
        Me.numQty.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numQty.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblQtyUnit
        '
        Me.lblQtyUnit.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.lblQtyUnit.ForeColor = System.Drawing.Color.DimGray
        Me.lblQtyUnit.Location = New System.Drawing.Point(20, 238)
        Me.lblQtyUnit.Name = "lblQtyUnit"
        Me.lblQtyUnit.Size = New System.Drawing.Size(160, 36)
        Me.lblQtyUnit.TabIndex = 27
        Me.lblQtyUnit.Text = ""
        Me.lblQtyUnit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDeposit
        '
        Me.lblDeposit.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblDeposit.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblDeposit.Location = New System.Drawing.Point(470, 284)
        Me.lblDeposit.Name = "lblDeposit"
        Me.lblDeposit.Size = New System.Drawing.Size(130, 26)
        Me.lblDeposit.TabIndex = 30
        Me.lblDeposit.Text = "عربون"
        Me.lblDeposit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numDeposit
        '
        Me.numDeposit.DecimalPlaces = 2
        Me.numDeposit.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.numDeposit.Location = New System.Drawing.Point(300, 284)
        Me.numDeposit.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numDeposit.Name = "numDeposit"
        Me.numDeposit.Size = New System.Drawing.Size(165, 28)
        Me.numDeposit.TabIndex = 7
        Me.numDeposit.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblDepositHint
        '
        Me.lblDepositHint.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.lblDepositHint.ForeColor = System.Drawing.Color.DimGray
        Me.lblDepositHint.Location = New System.Drawing.Point(20, 284)
        Me.lblDepositHint.Name = "lblDepositHint"
        Me.lblDepositHint.Size = New System.Drawing.Size(275, 28)
        Me.lblDepositHint.TabIndex = 31
        Me.lblDepositHint.Text = "اختياري — توريد نقدية لنقطة البيع (لعميل متسجل)"
        Me.lblDepositHint.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblNotes
        '
        Me.lblNotes.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblNotes.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblNotes.Location = New System.Drawing.Point(470, 326)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Size = New System.Drawing.Size(130, 26)
        Me.lblNotes.TabIndex = 28
        Me.lblNotes.Text = "ملاحظات"
        Me.lblNotes.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtNotes
        '
        Me.txtNotes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtNotes.Location = New System.Drawing.Point(20, 326)
        Me.txtNotes.MaxLength = 500
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(445, 62)
        Me.txtNotes.TabIndex = 8
        '
        'pnlButtons
        '
        Me.pnlButtons.BackColor = System.Drawing.Color.White
        Me.pnlButtons.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlButtons.Controls.Add(Me.lblStatus)
        Me.pnlButtons.Controls.Add(Me.btnSave)
        Me.pnlButtons.Controls.Add(Me.btnSaveAndNext)
        Me.pnlButtons.Controls.Add(Me.btnCancel)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 420)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(620, 64)
        Me.pnlButtons.TabIndex = 2
        '
        'lblStatus
        '
        Me.lblStatus.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblStatus.ForeColor = System.Drawing.Color.Firebrick
        Me.lblStatus.Location = New System.Drawing.Point(425, 6)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(185, 50)
        Me.lblStatus.TabIndex = 2
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.ForestGreen
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSave.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnSave.ForeColor = System.Drawing.Color.White
        Me.btnSave.Location = New System.Drawing.Point(131, 12)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(120, 38)
        Me.btnSave.TabIndex = 0
        Me.btnSave.Text = "حفظ الطلب"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'btnSaveAndNext
        '
        Me.btnSaveAndNext.BackColor = System.Drawing.Color.SteelBlue
        Me.btnSaveAndNext.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveAndNext.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnSaveAndNext.ForeColor = System.Drawing.Color.White
        Me.btnSaveAndNext.Location = New System.Drawing.Point(257, 12)
        Me.btnSaveAndNext.Name = "btnSaveAndNext"
        Me.btnSaveAndNext.Size = New System.Drawing.Size(163, 38)
        Me.btnSaveAndNext.TabIndex = 3
        Me.btnSaveAndNext.Text = "حفظ + صنف تاني"
        Me.btnSaveAndNext.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.Firebrick
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnCancel.ForeColor = System.Drawing.Color.White
        Me.btnCancel.Location = New System.Drawing.Point(15, 12)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(110, 38)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "إلغاء"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'frmCustomerRequestEntry
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(620, 526)
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.pnlHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCustomerRequestEntry"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "طلب صنف لعميل"
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlBody.ResumeLayout(False)
        Me.pnlBody.PerformLayout()
        CType(Me.numQty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numDeposit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents pnlBody As System.Windows.Forms.Panel
    Friend WithEvents lblCustomerCode As System.Windows.Forms.Label
    Friend WithEvents txtCustomerCode As System.Windows.Forms.TextBox
    Friend WithEvents lblCustomerHint As System.Windows.Forms.Label
    Friend WithEvents btnCustomerPicker As System.Windows.Forms.Button
    Friend WithEvents lblCustomerName As System.Windows.Forms.Label
    Friend WithEvents txtCustomerName As System.Windows.Forms.TextBox
    Friend WithEvents lblPhone As System.Windows.Forms.Label
    Friend WithEvents txtPhone As System.Windows.Forms.TextBox
    Friend WithEvents lblProductCode As System.Windows.Forms.Label
    Friend WithEvents txtProductCode As System.Windows.Forms.TextBox
    Friend WithEvents btnProductPicker As System.Windows.Forms.Button
    Friend WithEvents lblProductName As System.Windows.Forms.Label
    Friend WithEvents txtProductName As System.Windows.Forms.TextBox
    Friend WithEvents lblQty As System.Windows.Forms.Label
    Friend WithEvents numQty As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblQtyUnit As System.Windows.Forms.Label
    Friend WithEvents cmbUnit As System.Windows.Forms.ComboBox
    Friend WithEvents btnNewCustomer As System.Windows.Forms.Button
    Friend WithEvents lblDeposit As System.Windows.Forms.Label
    Friend WithEvents numDeposit As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblDepositHint As System.Windows.Forms.Label
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnSaveAndNext As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class

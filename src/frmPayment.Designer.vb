<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmPayment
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

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtTransactionID = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.dtpDate = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtSupplierID = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtSupplierName = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtCity = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtContactNo = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtBalance = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cmbPaymentMode = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtAmount = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtRemarks = New System.Windows.Forms.TextBox()
        Me.txtSup_ID = New System.Windows.Forms.TextBox()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.btnSelectSupplier = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(468, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "رقم السند"
        '
        'txtTransactionID
        '
        Me.txtTransactionID.Location = New System.Drawing.Point(200, 20)
        Me.txtTransactionID.Name = "txtTransactionID"
        Me.txtTransactionID.Size = New System.Drawing.Size(260, 24)
        Me.txtTransactionID.TabIndex = 0
        Me.txtTransactionID.ReadOnly = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(468, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "التاريخ"
        '
        'dtpDate
        '
        Me.dtpDate.Location = New System.Drawing.Point(200, 54)
        Me.dtpDate.Name = "dtpDate"
        Me.dtpDate.Size = New System.Drawing.Size(260, 24)
        Me.dtpDate.TabIndex = 1
        Me.dtpDate.CustomFormat = "dd/MM/yyyy HH:mm"
        Me.dtpDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(468, 91)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "كود المورد"
        '
        'txtSupplierID
        '
        Me.txtSupplierID.Location = New System.Drawing.Point(300, 88)
        Me.txtSupplierID.Name = "txtSupplierID"
        Me.txtSupplierID.Size = New System.Drawing.Size(160, 24)
        Me.txtSupplierID.TabIndex = 2
        Me.txtSupplierID.ReadOnly = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(468, 125)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "اسم المورد"
        '
        'txtSupplierName
        '
        Me.txtSupplierName.Location = New System.Drawing.Point(200, 122)
        Me.txtSupplierName.Name = "txtSupplierName"
        Me.txtSupplierName.Size = New System.Drawing.Size(260, 24)
        Me.txtSupplierName.TabIndex = 3
        Me.txtSupplierName.ReadOnly = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(468, 159)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "العنوان"
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(200, 156)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(260, 24)
        Me.txtAddress.TabIndex = 4
        Me.txtAddress.ReadOnly = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(468, 193)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "المدينة"
        '
        'txtCity
        '
        Me.txtCity.Location = New System.Drawing.Point(200, 190)
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(260, 24)
        Me.txtCity.TabIndex = 5
        Me.txtCity.ReadOnly = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(468, 227)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "الهاتف"
        '
        'txtContactNo
        '
        Me.txtContactNo.Location = New System.Drawing.Point(200, 224)
        Me.txtContactNo.Name = "txtContactNo"
        Me.txtContactNo.Size = New System.Drawing.Size(260, 24)
        Me.txtContactNo.TabIndex = 6
        Me.txtContactNo.ReadOnly = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(468, 261)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "رصيد المورد"
        '
        'txtBalance
        '
        Me.txtBalance.Location = New System.Drawing.Point(200, 258)
        Me.txtBalance.Name = "txtBalance"
        Me.txtBalance.Size = New System.Drawing.Size(260, 24)
        Me.txtBalance.TabIndex = 7
        Me.txtBalance.ReadOnly = True
        Me.txtBalance.Text = "0.00"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(468, 295)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "طريقة الدفع"
        '
        'cmbPaymentMode
        '
        Me.cmbPaymentMode.Location = New System.Drawing.Point(200, 292)
        Me.cmbPaymentMode.Name = "cmbPaymentMode"
        Me.cmbPaymentMode.Size = New System.Drawing.Size(260, 24)
        Me.cmbPaymentMode.TabIndex = 8
        Me.cmbPaymentMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPaymentMode.Items.AddRange(New Object() {"نقدا", "شيك", "تحويل بنكي"})
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(468, 329)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "المبلغ"
        '
        'txtAmount
        '
        Me.txtAmount.Location = New System.Drawing.Point(200, 326)
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.Size = New System.Drawing.Size(260, 24)
        Me.txtAmount.TabIndex = 9
        Me.txtAmount.Text = "0"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(468, 363)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "ملاحظات"
        '
        'txtRemarks
        '
        Me.txtRemarks.Location = New System.Drawing.Point(200, 360)
        Me.txtRemarks.Name = "txtRemarks"
        Me.txtRemarks.Size = New System.Drawing.Size(260, 24)
        Me.txtRemarks.TabIndex = 10
        '
        'txtSup_ID
        '
        Me.txtSup_ID.Location = New System.Drawing.Point(10, 394)
        Me.txtSup_ID.Name = "txtSup_ID"
        Me.txtSup_ID.Size = New System.Drawing.Size(30, 24)
        Me.txtSup_ID.TabIndex = 11
        Me.txtSup_ID.Visible = False
        '
        'lblUser
        '
        Me.lblUser.Location = New System.Drawing.Point(50, 394)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(30, 24)
        Me.lblUser.TabIndex = 12
        Me.lblUser.Visible = False
        '
        'btnSelectSupplier
        '
        Me.btnSelectSupplier.Location = New System.Drawing.Point(200, 84)
        Me.btnSelectSupplier.Name = "btnSelectSupplier"
        Me.btnSelectSupplier.TabIndex = 13
        Me.btnSelectSupplier.Text = "اختيار مورد"
        Me.btnSelectSupplier.Size = New System.Drawing.Size(90, 30)
        '
        'btnNew
        '
        Me.btnNew.Location = New System.Drawing.Point(340, 430)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(100, 32)
        Me.btnNew.TabIndex = 14
        Me.btnNew.Text = "جديد"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(230, 430)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(100, 32)
        Me.btnSave.TabIndex = 15
        Me.btnSave.Text = "حفظ"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(120, 430)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 32)
        Me.btnClose.TabIndex = 16
        Me.btnClose.Text = "إغلاق"
        '
        'frmPayment
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(580, 480)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.txtTransactionID, Me.Label2, Me.dtpDate, Me.Label3, Me.txtSupplierID, Me.Label4, Me.txtSupplierName, Me.Label5, Me.txtAddress, Me.Label6, Me.txtCity, Me.Label7, Me.txtContactNo, Me.Label8, Me.txtBalance, Me.Label9, Me.cmbPaymentMode, Me.Label10, Me.txtAmount, Me.Label11, Me.txtRemarks, Me.txtSup_ID, Me.lblUser, Me.btnSelectSupplier, Me.btnNew, Me.btnSave, Me.btnClose})
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmPayment"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "دفعة مورد"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtTransactionID As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents dtpDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtSupplierID As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtSupplierName As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtContactNo As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtBalance As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbPaymentMode As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtAmount As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtRemarks As System.Windows.Forms.TextBox
    Friend WithEvents txtSup_ID As System.Windows.Forms.TextBox
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents btnSelectSupplier As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSupplier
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
        Me.txtSupplierID = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSupplierName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtContactNo = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtEmailID = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtCity = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmbState = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtZipCode = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtOpeningBalance = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmbOpeningBalanceType = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtCurrentCradit = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtTIN = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtSTNo = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtCSTNo = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtPAN = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtAccountName = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtAccountNo = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtBank = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtBranch = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtIFSCcode = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtRemarks = New System.Windows.Forms.TextBox()
        Me.txtID = New System.Windows.Forms.TextBox()
        Me.txtSupName = New System.Windows.Forms.TextBox()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnGetData = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(658, 33)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "كود المورد"
        '
        'txtSupplierID
        '
        Me.txtSupplierID.Location = New System.Drawing.Point(420, 30)
        Me.txtSupplierID.Name = "txtSupplierID"
        Me.txtSupplierID.Size = New System.Drawing.Size(230, 24)
        Me.txtSupplierID.TabIndex = 0
        Me.txtSupplierID.MaxLength = 30
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(658, 67)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "اسم المورد"
        '
        'txtSupplierName
        '
        Me.txtSupplierName.Location = New System.Drawing.Point(420, 64)
        Me.txtSupplierName.Name = "txtSupplierName"
        Me.txtSupplierName.Size = New System.Drawing.Size(230, 24)
        Me.txtSupplierName.TabIndex = 1
        Me.txtSupplierName.MaxLength = 200
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(658, 101)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "الهاتف / الموبايل"
        '
        'txtContactNo
        '
        Me.txtContactNo.Location = New System.Drawing.Point(420, 98)
        Me.txtContactNo.Name = "txtContactNo"
        Me.txtContactNo.Size = New System.Drawing.Size(230, 24)
        Me.txtContactNo.TabIndex = 2
        Me.txtContactNo.MaxLength = 150
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(658, 135)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "البريد الإلكتروني"
        '
        'txtEmailID
        '
        Me.txtEmailID.Location = New System.Drawing.Point(420, 132)
        Me.txtEmailID.Name = "txtEmailID"
        Me.txtEmailID.Size = New System.Drawing.Size(230, 24)
        Me.txtEmailID.TabIndex = 3
        Me.txtEmailID.MaxLength = 200
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(658, 169)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "العنوان"
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(420, 166)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(230, 24)
        Me.txtAddress.TabIndex = 4
        Me.txtAddress.MaxLength = 250
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(658, 203)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "المدينة"
        '
        'txtCity
        '
        Me.txtCity.Location = New System.Drawing.Point(420, 200)
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(230, 24)
        Me.txtCity.TabIndex = 5
        Me.txtCity.MaxLength = 200
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(658, 237)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "المحافظة"
        '
        'cmbState
        '
        Me.cmbState.Location = New System.Drawing.Point(420, 234)
        Me.cmbState.Name = "cmbState"
        Me.cmbState.Size = New System.Drawing.Size(230, 24)
        Me.cmbState.TabIndex = 6
        Me.cmbState.MaxLength = 150
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(658, 271)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "الرمز البريدي"
        '
        'txtZipCode
        '
        Me.txtZipCode.Location = New System.Drawing.Point(420, 268)
        Me.txtZipCode.Name = "txtZipCode"
        Me.txtZipCode.Size = New System.Drawing.Size(230, 24)
        Me.txtZipCode.TabIndex = 7
        Me.txtZipCode.MaxLength = 15
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(658, 305)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "الرصيد الافتتاحي"
        '
        'txtOpeningBalance
        '
        Me.txtOpeningBalance.Location = New System.Drawing.Point(420, 302)
        Me.txtOpeningBalance.Name = "txtOpeningBalance"
        Me.txtOpeningBalance.Size = New System.Drawing.Size(230, 24)
        Me.txtOpeningBalance.TabIndex = 8
        Me.txtOpeningBalance.Text = "0"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(658, 339)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "نوع الرصيد"
        '
        'cmbOpeningBalanceType
        '
        Me.cmbOpeningBalanceType.Location = New System.Drawing.Point(420, 336)
        Me.cmbOpeningBalanceType.Name = "cmbOpeningBalanceType"
        Me.cmbOpeningBalanceType.Size = New System.Drawing.Size(230, 24)
        Me.cmbOpeningBalanceType.TabIndex = 9
        Me.cmbOpeningBalanceType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOpeningBalanceType.Items.AddRange(New Object() {"دائن", "مدين"})
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(658, 373)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "الرصيد الحالي"
        '
        'txtCurrentCradit
        '
        Me.txtCurrentCradit.Location = New System.Drawing.Point(420, 370)
        Me.txtCurrentCradit.Name = "txtCurrentCradit"
        Me.txtCurrentCradit.Size = New System.Drawing.Size(230, 24)
        Me.txtCurrentCradit.TabIndex = 10
        Me.txtCurrentCradit.ReadOnly = True
        Me.txtCurrentCradit.Text = "0.00"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(278, 33)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "الرقم الضريبي"
        '
        'txtTIN
        '
        Me.txtTIN.Location = New System.Drawing.Point(40, 30)
        Me.txtTIN.Name = "txtTIN"
        Me.txtTIN.Size = New System.Drawing.Size(230, 24)
        Me.txtTIN.TabIndex = 11
        Me.txtTIN.MaxLength = 100
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(278, 67)
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "السجل التجاري"
        '
        'txtSTNo
        '
        Me.txtSTNo.Location = New System.Drawing.Point(40, 64)
        Me.txtSTNo.Name = "txtSTNo"
        Me.txtSTNo.Size = New System.Drawing.Size(230, 24)
        Me.txtSTNo.TabIndex = 12
        Me.txtSTNo.MaxLength = 100
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(278, 101)
        Me.Label14.Name = "Label14"
        Me.Label14.Text = "رقم الترخيص"
        '
        'txtCSTNo
        '
        Me.txtCSTNo.Location = New System.Drawing.Point(40, 98)
        Me.txtCSTNo.Name = "txtCSTNo"
        Me.txtCSTNo.Size = New System.Drawing.Size(230, 24)
        Me.txtCSTNo.TabIndex = 13
        Me.txtCSTNo.MaxLength = 100
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(278, 135)
        Me.Label15.Name = "Label15"
        Me.Label15.Text = "رقم البطاقة"
        '
        'txtPAN
        '
        Me.txtPAN.Location = New System.Drawing.Point(40, 132)
        Me.txtPAN.Name = "txtPAN"
        Me.txtPAN.Size = New System.Drawing.Size(230, 24)
        Me.txtPAN.TabIndex = 14
        Me.txtPAN.MaxLength = 100
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(278, 169)
        Me.Label16.Name = "Label16"
        Me.Label16.Text = "اسم الحساب البنكي"
        '
        'txtAccountName
        '
        Me.txtAccountName.Location = New System.Drawing.Point(40, 166)
        Me.txtAccountName.Name = "txtAccountName"
        Me.txtAccountName.Size = New System.Drawing.Size(230, 24)
        Me.txtAccountName.TabIndex = 15
        Me.txtAccountName.MaxLength = 150
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(278, 203)
        Me.Label17.Name = "Label17"
        Me.Label17.Text = "رقم الحساب"
        '
        'txtAccountNo
        '
        Me.txtAccountNo.Location = New System.Drawing.Point(40, 200)
        Me.txtAccountNo.Name = "txtAccountNo"
        Me.txtAccountNo.Size = New System.Drawing.Size(230, 24)
        Me.txtAccountNo.TabIndex = 16
        Me.txtAccountNo.MaxLength = 150
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(278, 237)
        Me.Label18.Name = "Label18"
        Me.Label18.Text = "البنك"
        '
        'txtBank
        '
        Me.txtBank.Location = New System.Drawing.Point(40, 234)
        Me.txtBank.Name = "txtBank"
        Me.txtBank.Size = New System.Drawing.Size(230, 24)
        Me.txtBank.TabIndex = 17
        Me.txtBank.MaxLength = 150
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(278, 271)
        Me.Label19.Name = "Label19"
        Me.Label19.Text = "الفرع"
        '
        'txtBranch
        '
        Me.txtBranch.Location = New System.Drawing.Point(40, 268)
        Me.txtBranch.Name = "txtBranch"
        Me.txtBranch.Size = New System.Drawing.Size(230, 24)
        Me.txtBranch.TabIndex = 18
        Me.txtBranch.MaxLength = 150
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(278, 305)
        Me.Label20.Name = "Label20"
        Me.Label20.Text = "كود البنك"
        '
        'txtIFSCcode
        '
        Me.txtIFSCcode.Location = New System.Drawing.Point(40, 302)
        Me.txtIFSCcode.Name = "txtIFSCcode"
        Me.txtIFSCcode.Size = New System.Drawing.Size(230, 24)
        Me.txtIFSCcode.TabIndex = 19
        Me.txtIFSCcode.MaxLength = 50
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(278, 339)
        Me.Label21.Name = "Label21"
        Me.Label21.Text = "ملاحظات"
        '
        'txtRemarks
        '
        Me.txtRemarks.Location = New System.Drawing.Point(40, 336)
        Me.txtRemarks.Name = "txtRemarks"
        Me.txtRemarks.Size = New System.Drawing.Size(230, 24)
        Me.txtRemarks.TabIndex = 20
        Me.txtRemarks.Multiline = True
        Me.txtRemarks.Height = 58
        '
        'txtID
        '
        Me.txtID.Location = New System.Drawing.Point(10, 440)
        Me.txtID.Name = "txtID"
        Me.txtID.Size = New System.Drawing.Size(30, 24)
        Me.txtID.TabIndex = 21
        Me.txtID.Visible = False
        '
        'txtSupName
        '
        Me.txtSupName.Location = New System.Drawing.Point(45, 440)
        Me.txtSupName.Name = "txtSupName"
        Me.txtSupName.Size = New System.Drawing.Size(30, 24)
        Me.txtSupName.TabIndex = 22
        Me.txtSupName.Visible = False
        '
        'lblUser
        '
        Me.lblUser.Location = New System.Drawing.Point(80, 440)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(30, 24)
        Me.lblUser.TabIndex = 23
        Me.lblUser.Visible = False
        '
        'btnNew
        '
        Me.btnNew.Location = New System.Drawing.Point(600, 430)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(100, 32)
        Me.btnNew.TabIndex = 24
        Me.btnNew.Text = "جديد"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(490, 430)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(100, 32)
        Me.btnSave.TabIndex = 25
        Me.btnSave.Text = "حفظ"
        '
        'btnUpdate
        '
        Me.btnUpdate.Location = New System.Drawing.Point(380, 430)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(100, 32)
        Me.btnUpdate.TabIndex = 26
        Me.btnUpdate.Text = "تعديل"
        Me.btnUpdate.Enabled = False
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(270, 430)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(100, 32)
        Me.btnDelete.TabIndex = 27
        Me.btnDelete.Text = "حذف"
        Me.btnDelete.Enabled = False
        '
        'btnGetData
        '
        Me.btnGetData.Location = New System.Drawing.Point(160, 430)
        Me.btnGetData.Name = "btnGetData"
        Me.btnGetData.Size = New System.Drawing.Size(100, 32)
        Me.btnGetData.TabIndex = 28
        Me.btnGetData.Text = "بحث"
        '
        'frmSupplier
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(780, 480)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.txtSupplierID, Me.Label2, Me.txtSupplierName, Me.Label3, Me.txtContactNo, Me.Label4, Me.txtEmailID, Me.Label5, Me.txtAddress, Me.Label6, Me.txtCity, Me.Label7, Me.cmbState, Me.Label8, Me.txtZipCode, Me.Label9, Me.txtOpeningBalance, Me.Label10, Me.cmbOpeningBalanceType, Me.Label11, Me.txtCurrentCradit, Me.Label12, Me.txtTIN, Me.Label13, Me.txtSTNo, Me.Label14, Me.txtCSTNo, Me.Label15, Me.txtPAN, Me.Label16, Me.txtAccountName, Me.Label17, Me.txtAccountNo, Me.Label18, Me.txtBank, Me.Label19, Me.txtBranch, Me.Label20, Me.txtIFSCcode, Me.Label21, Me.txtRemarks, Me.txtID, Me.txtSupName, Me.lblUser, Me.btnNew, Me.btnSave, Me.btnUpdate, Me.btnDelete, Me.btnGetData})
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmSupplier"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "بيانات المورد"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSupplierID As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSupplierName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtContactNo As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtEmailID As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmbState As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtZipCode As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtOpeningBalance As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmbOpeningBalanceType As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtCurrentCradit As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtTIN As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtSTNo As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtCSTNo As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtPAN As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtAccountName As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtAccountNo As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtBank As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtBranch As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtIFSCcode As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtRemarks As System.Windows.Forms.TextBox
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents txtSupName As System.Windows.Forms.TextBox
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnGetData As System.Windows.Forms.Button
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmZkDeviceSettings
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.numPort = New System.Windows.Forms.NumericUpDown()
        Me.numMachine = New System.Windows.Forms.NumericUpDown()
        Me.txtCommKey = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblField0 = New System.Windows.Forms.Label()
        Me.lblField1 = New System.Windows.Forms.Label()
        Me.lblField2 = New System.Windows.Forms.Label()
        Me.lblField3 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        Me.lblTitle.Name = "lblTitle"
        Me.txtAddress.Name = "txtAddress"
        Me.numPort.Name = "numPort"
        Me.numMachine.Name = "numMachine"
        Me.txtCommKey.Name = "txtCommKey"
        Me.btnSave.Name = "btnSave"
        Me.btnTest.Name = "btnTest"
        Me.btnClose.Name = "btnClose"
        Me.lblStatus.Name = "lblStatus"
        Me.lblField0.Name = "lblField0"
        Me.lblField1.Name = "lblField1"
        Me.lblField2.Name = "lblField2"
        Me.lblField3.Name = "lblField3"
        Me.lblTitle.Text = "إعدادات جهاز البصمة ZK"
        Me.lblTitle.Location = New System.Drawing.Point(20, 15)
        Me.lblTitle.Size = New System.Drawing.Size(610, 45)
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 15.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblField0.Text = "عنوان الجهاز IP"
        Me.lblField0.Location = New System.Drawing.Point(360, 85)
        Me.lblField0.Size = New System.Drawing.Size(265, 34)
        Me.lblField0.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.txtAddress.Location = New System.Drawing.Point(35, 85)
        Me.txtAddress.Size = New System.Drawing.Size(300, 34)
        Me.txtAddress.TabIndex = 0
        Me.lblField1.Text = "البورت"
        Me.lblField1.Location = New System.Drawing.Point(360, 135)
        Me.lblField1.Size = New System.Drawing.Size(265, 34)
        Me.lblField1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.numPort.Location = New System.Drawing.Point(35, 135)
        Me.numPort.Size = New System.Drawing.Size(300, 34)
        Me.numPort.TabIndex = 1
        Me.lblField2.Text = "رقم الجهاز"
        Me.lblField2.Location = New System.Drawing.Point(360, 185)
        Me.lblField2.Size = New System.Drawing.Size(265, 34)
        Me.lblField2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.numMachine.Location = New System.Drawing.Point(35, 185)
        Me.numMachine.Size = New System.Drawing.Size(300, 34)
        Me.numMachine.TabIndex = 2
        Me.lblField3.Text = "كلمة مرور الاتصال (0 بدون)"
        Me.lblField3.Location = New System.Drawing.Point(360, 235)
        Me.lblField3.Size = New System.Drawing.Size(265, 34)
        Me.lblField3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.txtCommKey.Location = New System.Drawing.Point(35, 235)
        Me.txtCommKey.Size = New System.Drawing.Size(300, 34)
        Me.txtCommKey.TabIndex = 3
        Me.numPort.Maximum = New Decimal(65535)
        Me.numPort.Minimum = Decimal.One
        Me.numPort.Value = New Decimal(4370)
        Me.numMachine.Maximum = New Decimal(65535)
        Me.numMachine.Minimum = Decimal.One
        Me.numMachine.Value = Decimal.One
        Me.txtCommKey.UseSystemPasswordChar = True
        Me.txtCommKey.MaxLength = 10
        Me.txtAddress.MaxLength = 100
        Me.lblStatus.Location = New System.Drawing.Point(30, 300)
        Me.lblStatus.Size = New System.Drawing.Size(595, 90)
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblStatus.BackColor = System.Drawing.Color.Honeydew
        Me.lblStatus.Text = "لم يتم اختبار الاتصال."
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.Location = New System.Drawing.Point(30, 420)
        Me.btnClose.Size = New System.Drawing.Size(185, 45)
        Me.btnClose.TabIndex = 4
        Me.btnSave.Text = "حفظ الإعدادات"
        Me.btnSave.Location = New System.Drawing.Point(235, 420)
        Me.btnSave.Size = New System.Drawing.Size(185, 45)
        Me.btnSave.TabIndex = 5
        Me.btnTest.Text = "اختبار الاتصال"
        Me.btnTest.Location = New System.Drawing.Point(440, 420)
        Me.btnTest.Size = New System.Drawing.Size(185, 45)
        Me.btnTest.TabIndex = 6
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton = Me.btnClose
        Me.btnTest.BackColor = System.Drawing.Color.Goldenrod
        Me.btnSave.BackColor = System.Drawing.Color.SeaGreen
        Me.btnSave.ForeColor = System.Drawing.Color.White
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.txtAddress)
        Me.Controls.Add(Me.numPort)
        Me.Controls.Add(Me.numMachine)
        Me.Controls.Add(Me.txtCommKey)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblField0)
        Me.Controls.Add(Me.lblField1)
        Me.Controls.Add(Me.lblField2)
        Me.Controls.Add(Me.lblField3)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(660, 495)
        Me.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Text = "إعدادات البصمة"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents numPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents numMachine As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtCommKey As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblField0 As System.Windows.Forms.Label
    Friend WithEvents lblField1 As System.Windows.Forms.Label
    Friend WithEvents lblField2 As System.Windows.Forms.Label
    Friend WithEvents lblField3 As System.Windows.Forms.Label
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPosShiftClose
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.headerLabel = New System.Windows.Forms.Label()
        Me.lblShiftSerial = New System.Windows.Forms.Label()
        Me.txtShiftSerial = New System.Windows.Forms.TextBox()
        Me.lblCurrentUser = New System.Windows.Forms.Label()
        Me.txtCurrentUser = New System.Windows.Forms.TextBox()
        Me.lblCurrentUserName = New System.Windows.Forms.Label()
        Me.txtCurrentUserName = New System.Windows.Forms.TextBox()
        Me.lblCashPoint = New System.Windows.Forms.Label()
        Me.txtCashPoint = New System.Windows.Forms.TextBox()
        Me.lblOpeningBalance = New System.Windows.Forms.Label()
        Me.txtOpeningBalance = New System.Windows.Forms.TextBox()
        Me.lblStartAt = New System.Windows.Forms.Label()
        Me.txtStartAt = New System.Windows.Forms.TextBox()
        Me.lblExpectedCash = New System.Windows.Forms.Label()
        Me.txtExpectedCash = New System.Windows.Forms.TextBox()
        Me.lblActualCash = New System.Windows.Forms.Label()
        Me.txtActualCash = New System.Windows.Forms.TextBox()
        Me.lblDrawerFeed = New System.Windows.Forms.Label()
        Me.txtDrawerFeed = New System.Windows.Forms.TextBox()
        Me.lblDestination = New System.Windows.Forms.Label()
        Me.cmbDestination = New System.Windows.Forms.ComboBox()
        Me.lblTransferAmount = New System.Windows.Forms.Label()
        Me.txtTransferAmount = New System.Windows.Forms.TextBox()
        Me.lblRemaining = New System.Windows.Forms.Label()
        Me.txtRemaining = New System.Windows.Forms.TextBox()
        Me.lblDifference = New System.Windows.Forms.Label()
        Me.txtDifference = New System.Windows.Forms.TextBox()
        Me.lblReceiverUser = New System.Windows.Forms.Label()
        Me.cmbReceiverUser = New System.Windows.Forms.ComboBox()
        Me.lblCurrentPassword = New System.Windows.Forms.Label()
        Me.txtCurrentPassword = New System.Windows.Forms.TextBox()
        Me.lblNotes = New System.Windows.Forms.Label()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnDetails = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'headerLabel
        '
        Me.headerLabel.BackColor = System.Drawing.Color.DarkSlateGray
        Me.headerLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.headerLabel.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.headerLabel.ForeColor = System.Drawing.Color.White
        Me.headerLabel.Location = New System.Drawing.Point(0, 0)
        Me.headerLabel.Name = "headerLabel"
        Me.headerLabel.Size = New System.Drawing.Size(430, 47)
        Me.headerLabel.TabIndex = 0
        Me.headerLabel.Text = "تسليم درج نقطة البيع"
        Me.headerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblShiftSerial
        '
        Me.lblShiftSerial.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblShiftSerial.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblShiftSerial.ForeColor = System.Drawing.Color.White
        Me.lblShiftSerial.Location = New System.Drawing.Point(18, 54)
        Me.lblShiftSerial.Name = "lblShiftSerial"
        Me.lblShiftSerial.Size = New System.Drawing.Size(150, 30)
        Me.lblShiftSerial.TabIndex = 1
        Me.lblShiftSerial.Text = "مسلسل الشيفت :"
        Me.lblShiftSerial.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtShiftSerial
        '
        Me.txtShiftSerial.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtShiftSerial.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtShiftSerial.Font = New System.Drawing.Font("Tahoma", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtShiftSerial.ForeColor = System.Drawing.Color.Blue
        Me.txtShiftSerial.Location = New System.Drawing.Point(181, 54)
        Me.txtShiftSerial.Name = "txtShiftSerial"
        Me.txtShiftSerial.ReadOnly = True
        Me.txtShiftSerial.Size = New System.Drawing.Size(240, 24)
        Me.txtShiftSerial.TabIndex = 2
        Me.txtShiftSerial.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCurrentUser
        '
        Me.lblCurrentUser.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblCurrentUser.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblCurrentUser.ForeColor = System.Drawing.Color.White
        Me.lblCurrentUser.Location = New System.Drawing.Point(18, 87)
        Me.lblCurrentUser.Name = "lblCurrentUser"
        Me.lblCurrentUser.Size = New System.Drawing.Size(150, 30)
        Me.lblCurrentUser.TabIndex = 3
        Me.lblCurrentUser.Text = "المستخدم الحالي :"
        Me.lblCurrentUser.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtCurrentUser
        '
        Me.txtCurrentUser.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtCurrentUser.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCurrentUser.Font = New System.Drawing.Font("Tahoma", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtCurrentUser.Location = New System.Drawing.Point(181, 87)
        Me.txtCurrentUser.Name = "txtCurrentUser"
        Me.txtCurrentUser.ReadOnly = True
        Me.txtCurrentUser.Size = New System.Drawing.Size(240, 24)
        Me.txtCurrentUser.TabIndex = 4
        Me.txtCurrentUser.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCurrentUserName
        '
        Me.lblCurrentUserName.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblCurrentUserName.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblCurrentUserName.ForeColor = System.Drawing.Color.White
        Me.lblCurrentUserName.Location = New System.Drawing.Point(18, 120)
        Me.lblCurrentUserName.Name = "lblCurrentUserName"
        Me.lblCurrentUserName.Size = New System.Drawing.Size(150, 30)
        Me.lblCurrentUserName.TabIndex = 5
        Me.lblCurrentUserName.Text = "اسم المستخدم :"
        Me.lblCurrentUserName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtCurrentUserName
        '
        Me.txtCurrentUserName.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtCurrentUserName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCurrentUserName.Font = New System.Drawing.Font("Tahoma", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtCurrentUserName.Location = New System.Drawing.Point(181, 120)
        Me.txtCurrentUserName.Name = "txtCurrentUserName"
        Me.txtCurrentUserName.ReadOnly = True
        Me.txtCurrentUserName.Size = New System.Drawing.Size(240, 24)
        Me.txtCurrentUserName.TabIndex = 6
        Me.txtCurrentUserName.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCashPoint
        '
        Me.lblCashPoint.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblCashPoint.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblCashPoint.ForeColor = System.Drawing.Color.White
        Me.lblCashPoint.Location = New System.Drawing.Point(18, 154)
        Me.lblCashPoint.Name = "lblCashPoint"
        Me.lblCashPoint.Size = New System.Drawing.Size(150, 30)
        Me.lblCashPoint.TabIndex = 7
        Me.lblCashPoint.Text = "نقطة البيع :"
        Me.lblCashPoint.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtCashPoint
        '
        Me.txtCashPoint.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtCashPoint.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCashPoint.Font = New System.Drawing.Font("Tahoma", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtCashPoint.Location = New System.Drawing.Point(181, 154)
        Me.txtCashPoint.Name = "txtCashPoint"
        Me.txtCashPoint.ReadOnly = True
        Me.txtCashPoint.Size = New System.Drawing.Size(240, 24)
        Me.txtCashPoint.TabIndex = 8
        Me.txtCashPoint.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblOpeningBalance
        '
        Me.lblOpeningBalance.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblOpeningBalance.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblOpeningBalance.ForeColor = System.Drawing.Color.White
        Me.lblOpeningBalance.Location = New System.Drawing.Point(18, 189)
        Me.lblOpeningBalance.Name = "lblOpeningBalance"
        Me.lblOpeningBalance.Size = New System.Drawing.Size(150, 30)
        Me.lblOpeningBalance.TabIndex = 9
        Me.lblOpeningBalance.Text = "الرصيد الافتتاحي :"
        Me.lblOpeningBalance.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtOpeningBalance
        '
        Me.txtOpeningBalance.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtOpeningBalance.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOpeningBalance.Font = New System.Drawing.Font("Tahoma", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtOpeningBalance.Location = New System.Drawing.Point(181, 189)
        Me.txtOpeningBalance.Name = "txtOpeningBalance"
        Me.txtOpeningBalance.ReadOnly = True
        Me.txtOpeningBalance.Size = New System.Drawing.Size(240, 24)
        Me.txtOpeningBalance.TabIndex = 10
        Me.txtOpeningBalance.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblStartAt
        '
        Me.lblStartAt.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblStartAt.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblStartAt.ForeColor = System.Drawing.Color.White
        Me.lblStartAt.Location = New System.Drawing.Point(18, 223)
        Me.lblStartAt.Name = "lblStartAt"
        Me.lblStartAt.Size = New System.Drawing.Size(150, 30)
        Me.lblStartAt.TabIndex = 11
        Me.lblStartAt.Text = "بداية الفترة :"
        Me.lblStartAt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtStartAt
        '
        Me.txtStartAt.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtStartAt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStartAt.Font = New System.Drawing.Font("Tahoma", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtStartAt.ForeColor = System.Drawing.Color.Blue
        Me.txtStartAt.Location = New System.Drawing.Point(181, 223)
        Me.txtStartAt.Name = "txtStartAt"
        Me.txtStartAt.ReadOnly = True
        Me.txtStartAt.Size = New System.Drawing.Size(240, 24)
        Me.txtStartAt.TabIndex = 12
        Me.txtStartAt.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblExpectedCash
        '
        Me.lblExpectedCash.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblExpectedCash.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblExpectedCash.ForeColor = System.Drawing.Color.White
        Me.lblExpectedCash.Location = New System.Drawing.Point(18, 260)
        Me.lblExpectedCash.Name = "lblExpectedCash"
        Me.lblExpectedCash.Size = New System.Drawing.Size(150, 30)
        Me.lblExpectedCash.TabIndex = 13
        Me.lblExpectedCash.Text = "النقدية المتوقعة :"
        Me.lblExpectedCash.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtExpectedCash
        '
        Me.txtExpectedCash.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtExpectedCash.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtExpectedCash.Font = New System.Drawing.Font("Tahoma", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtExpectedCash.Location = New System.Drawing.Point(181, 260)
        Me.txtExpectedCash.Name = "txtExpectedCash"
        Me.txtExpectedCash.ReadOnly = True
        Me.txtExpectedCash.Size = New System.Drawing.Size(240, 24)
        Me.txtExpectedCash.TabIndex = 14
        Me.txtExpectedCash.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblActualCash
        '
        Me.lblActualCash.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblActualCash.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblActualCash.ForeColor = System.Drawing.Color.White
        Me.lblActualCash.Location = New System.Drawing.Point(18, 301)
        Me.lblActualCash.Name = "lblActualCash"
        Me.lblActualCash.Size = New System.Drawing.Size(150, 30)
        Me.lblActualCash.TabIndex = 15
        Me.lblActualCash.Text = "النقدية الفعلية :"
        Me.lblActualCash.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtActualCash
        '
        Me.txtActualCash.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtActualCash.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtActualCash.Font = New System.Drawing.Font("Tahoma", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtActualCash.Location = New System.Drawing.Point(181, 301)
        Me.txtActualCash.Name = "txtActualCash"
        Me.txtActualCash.Size = New System.Drawing.Size(240, 24)
        Me.txtActualCash.TabIndex = 16
        Me.txtActualCash.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtActualCash.Text = "0.00"
        '
        'lblDrawerFeed
        '
        Me.lblDrawerFeed.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblDrawerFeed.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblDrawerFeed.ForeColor = System.Drawing.Color.White
        Me.lblDrawerFeed.Location = New System.Drawing.Point(18, 341)
        Me.lblDrawerFeed.Name = "lblDrawerFeed"
        Me.lblDrawerFeed.Size = New System.Drawing.Size(150, 30)
        Me.lblDrawerFeed.TabIndex = 17
        Me.lblDrawerFeed.Text = "التغذية بالدرج :"
        Me.lblDrawerFeed.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtDrawerFeed
        '
        Me.txtDrawerFeed.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtDrawerFeed.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDrawerFeed.Font = New System.Drawing.Font("Tahoma", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtDrawerFeed.Location = New System.Drawing.Point(181, 341)
        Me.txtDrawerFeed.Name = "txtDrawerFeed"
        Me.txtDrawerFeed.Size = New System.Drawing.Size(240, 24)
        Me.txtDrawerFeed.TabIndex = 18
        Me.txtDrawerFeed.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtDrawerFeed.Text = "0.00"
        '
        'lblDestination
        '
        Me.lblDestination.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblDestination.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblDestination.ForeColor = System.Drawing.Color.White
        Me.lblDestination.Location = New System.Drawing.Point(18, 375)
        Me.lblDestination.Name = "lblDestination"
        Me.lblDestination.Size = New System.Drawing.Size(150, 30)
        Me.lblDestination.TabIndex = 19
        Me.lblDestination.Text = "تحويل إلى :"
        Me.lblDestination.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbDestination
        '
        Me.cmbDestination.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDestination.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cmbDestination.Location = New System.Drawing.Point(181, 375)
        Me.cmbDestination.Name = "cmbDestination"
        Me.cmbDestination.Size = New System.Drawing.Size(240, 24)
        Me.cmbDestination.TabIndex = 20
        '
        'lblTransferAmount
        '
        Me.lblTransferAmount.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblTransferAmount.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblTransferAmount.ForeColor = System.Drawing.Color.White
        Me.lblTransferAmount.Location = New System.Drawing.Point(18, 409)
        Me.lblTransferAmount.Name = "lblTransferAmount"
        Me.lblTransferAmount.Size = New System.Drawing.Size(150, 30)
        Me.lblTransferAmount.TabIndex = 21
        Me.lblTransferAmount.Text = "تحويل مبلغ :"
        Me.lblTransferAmount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtTransferAmount
        '
        Me.txtTransferAmount.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtTransferAmount.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTransferAmount.Font = New System.Drawing.Font("Tahoma", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtTransferAmount.Location = New System.Drawing.Point(181, 409)
        Me.txtTransferAmount.Name = "txtTransferAmount"
        Me.txtTransferAmount.Size = New System.Drawing.Size(240, 24)
        Me.txtTransferAmount.TabIndex = 22
        Me.txtTransferAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtTransferAmount.Text = "0.00"
        '
        'lblRemaining
        '
        Me.lblRemaining.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblRemaining.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblRemaining.ForeColor = System.Drawing.Color.White
        Me.lblRemaining.Location = New System.Drawing.Point(18, 445)
        Me.lblRemaining.Name = "lblRemaining"
        Me.lblRemaining.Size = New System.Drawing.Size(150, 30)
        Me.lblRemaining.TabIndex = 23
        Me.lblRemaining.Text = "الباقي :"
        Me.lblRemaining.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtRemaining
        '
        Me.txtRemaining.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtRemaining.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRemaining.Font = New System.Drawing.Font("Tahoma", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtRemaining.ForeColor = System.Drawing.Color.Red
        Me.txtRemaining.Location = New System.Drawing.Point(181, 445)
        Me.txtRemaining.Name = "txtRemaining"
        Me.txtRemaining.ReadOnly = True
        Me.txtRemaining.Size = New System.Drawing.Size(240, 24)
        Me.txtRemaining.TabIndex = 24
        Me.txtRemaining.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblDifference
        '
        Me.lblDifference.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblDifference.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblDifference.ForeColor = System.Drawing.Color.White
        Me.lblDifference.Location = New System.Drawing.Point(18, 481)
        Me.lblDifference.Name = "lblDifference"
        Me.lblDifference.Size = New System.Drawing.Size(150, 30)
        Me.lblDifference.TabIndex = 25
        Me.lblDifference.Text = "الفرق :"
        Me.lblDifference.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtDifference
        '
        Me.txtDifference.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtDifference.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDifference.Font = New System.Drawing.Font("Tahoma", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtDifference.ForeColor = System.Drawing.Color.ForestGreen
        Me.txtDifference.Location = New System.Drawing.Point(181, 481)
        Me.txtDifference.Name = "txtDifference"
        Me.txtDifference.ReadOnly = True
        Me.txtDifference.Size = New System.Drawing.Size(240, 24)
        Me.txtDifference.TabIndex = 26
        Me.txtDifference.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblReceiverUser
        '
        Me.lblReceiverUser.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblReceiverUser.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblReceiverUser.ForeColor = System.Drawing.Color.White
        Me.lblReceiverUser.Location = New System.Drawing.Point(18, 516)
        Me.lblReceiverUser.Name = "lblReceiverUser"
        Me.lblReceiverUser.Size = New System.Drawing.Size(150, 30)
        Me.lblReceiverUser.TabIndex = 27
        Me.lblReceiverUser.Text = "المستلم :"
        Me.lblReceiverUser.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbReceiverUser
        '
        Me.cmbReceiverUser.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbReceiverUser.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cmbReceiverUser.Location = New System.Drawing.Point(181, 516)
        Me.cmbReceiverUser.Name = "cmbReceiverUser"
        Me.cmbReceiverUser.Size = New System.Drawing.Size(240, 24)
        Me.cmbReceiverUser.TabIndex = 35
        '
        'lblCurrentPassword
        '
        Me.lblCurrentPassword.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblCurrentPassword.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblCurrentPassword.ForeColor = System.Drawing.Color.White
        Me.lblCurrentPassword.Location = New System.Drawing.Point(18, 553)
        Me.lblCurrentPassword.Name = "lblCurrentPassword"
        Me.lblCurrentPassword.Size = New System.Drawing.Size(150, 30)
        Me.lblCurrentPassword.TabIndex = 28
        Me.lblCurrentPassword.Text = "كلمة مرور المستلم :"
        Me.lblCurrentPassword.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtCurrentPassword
        '
        Me.txtCurrentPassword.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtCurrentPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCurrentPassword.Font = New System.Drawing.Font("Tahoma", 10.5!, System.Drawing.FontStyle.Bold)
        Me.txtCurrentPassword.Location = New System.Drawing.Point(181, 553)
        Me.txtCurrentPassword.Name = "txtCurrentPassword"
        Me.txtCurrentPassword.Size = New System.Drawing.Size(240, 24)
        Me.txtCurrentPassword.TabIndex = 29
        Me.txtCurrentPassword.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtCurrentPassword.UseSystemPasswordChar = True
        '
        'lblNotes
        '
        Me.lblNotes.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblNotes.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblNotes.ForeColor = System.Drawing.Color.White
        Me.lblNotes.Location = New System.Drawing.Point(18, 588)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Size = New System.Drawing.Size(150, 30)
        Me.lblNotes.TabIndex = 30
        Me.lblNotes.Text = "ملاحظات :"
        Me.lblNotes.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtNotes
        '
        Me.txtNotes.BackColor = System.Drawing.Color.White
        Me.txtNotes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNotes.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txtNotes.Location = New System.Drawing.Point(181, 588)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(240, 48)
        Me.txtNotes.TabIndex = 31
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(61, 642)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(100, 36)
        Me.btnSave.TabIndex = 32
        Me.btnSave.Text = "حفظ"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnDetails
        '
        Me.btnDetails.Location = New System.Drawing.Point(174, 642)
        Me.btnDetails.Name = "btnDetails"
        Me.btnDetails.Size = New System.Drawing.Size(100, 36)
        Me.btnDetails.TabIndex = 33
        Me.btnDetails.Text = "تفاصيل"
        Me.btnDetails.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(294, 642)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 36)
        Me.btnClose.TabIndex = 34
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmPosShiftClose
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.ClientSize = New System.Drawing.Size(430, 692)
        Me.Controls.Add(Me.cmbReceiverUser)
        Me.Controls.Add(Me.lblReceiverUser)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnDetails)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.txtNotes)
        Me.Controls.Add(Me.lblNotes)
        Me.Controls.Add(Me.txtCurrentPassword)
        Me.Controls.Add(Me.lblCurrentPassword)
        Me.Controls.Add(Me.txtDifference)
        Me.Controls.Add(Me.lblDifference)
        Me.Controls.Add(Me.txtRemaining)
        Me.Controls.Add(Me.lblRemaining)
        Me.Controls.Add(Me.txtTransferAmount)
        Me.Controls.Add(Me.lblTransferAmount)
        Me.Controls.Add(Me.cmbDestination)
        Me.Controls.Add(Me.lblDestination)
        Me.Controls.Add(Me.txtDrawerFeed)
        Me.Controls.Add(Me.lblDrawerFeed)
        Me.Controls.Add(Me.txtActualCash)
        Me.Controls.Add(Me.lblActualCash)
        Me.Controls.Add(Me.txtExpectedCash)
        Me.Controls.Add(Me.lblExpectedCash)
        Me.Controls.Add(Me.txtStartAt)
        Me.Controls.Add(Me.lblStartAt)
        Me.Controls.Add(Me.txtOpeningBalance)
        Me.Controls.Add(Me.lblOpeningBalance)
        Me.Controls.Add(Me.txtCashPoint)
        Me.Controls.Add(Me.lblCashPoint)
        Me.Controls.Add(Me.txtCurrentUserName)
        Me.Controls.Add(Me.lblCurrentUserName)
        Me.Controls.Add(Me.txtCurrentUser)
        Me.Controls.Add(Me.lblCurrentUser)
        Me.Controls.Add(Me.txtShiftSerial)
        Me.Controls.Add(Me.lblShiftSerial)
        Me.Controls.Add(Me.headerLabel)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPosShiftClose"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "تسليم درج نقطة البيع"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents headerLabel As System.Windows.Forms.Label
    Friend WithEvents lblShiftSerial As System.Windows.Forms.Label
    Friend WithEvents txtShiftSerial As System.Windows.Forms.TextBox
    Friend WithEvents lblCurrentUser As System.Windows.Forms.Label
    Friend WithEvents txtCurrentUser As System.Windows.Forms.TextBox
    Friend WithEvents lblCurrentUserName As System.Windows.Forms.Label
    Friend WithEvents txtCurrentUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblCashPoint As System.Windows.Forms.Label
    Friend WithEvents txtCashPoint As System.Windows.Forms.TextBox
    Friend WithEvents lblOpeningBalance As System.Windows.Forms.Label
    Friend WithEvents txtOpeningBalance As System.Windows.Forms.TextBox
    Friend WithEvents lblStartAt As System.Windows.Forms.Label
    Friend WithEvents txtStartAt As System.Windows.Forms.TextBox
    Friend WithEvents lblExpectedCash As System.Windows.Forms.Label
    Friend WithEvents txtExpectedCash As System.Windows.Forms.TextBox
    Friend WithEvents lblActualCash As System.Windows.Forms.Label
    Friend WithEvents txtActualCash As System.Windows.Forms.TextBox
    Friend WithEvents lblDrawerFeed As System.Windows.Forms.Label
    Friend WithEvents txtDrawerFeed As System.Windows.Forms.TextBox
    Friend WithEvents lblDestination As System.Windows.Forms.Label
    Friend WithEvents cmbDestination As System.Windows.Forms.ComboBox
    Friend WithEvents lblTransferAmount As System.Windows.Forms.Label
    Friend WithEvents txtTransferAmount As System.Windows.Forms.TextBox
    Friend WithEvents lblRemaining As System.Windows.Forms.Label
    Friend WithEvents txtRemaining As System.Windows.Forms.TextBox
    Friend WithEvents lblDifference As System.Windows.Forms.Label
    Friend WithEvents txtDifference As System.Windows.Forms.TextBox
    Friend WithEvents lblReceiverUser As System.Windows.Forms.Label
    Friend WithEvents cmbReceiverUser As System.Windows.Forms.ComboBox
    Friend WithEvents lblCurrentPassword As System.Windows.Forms.Label
    Friend WithEvents txtCurrentPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnDetails As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class

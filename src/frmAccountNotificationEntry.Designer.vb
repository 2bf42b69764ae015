<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmAccountNotificationEntry
    Inherits System.Windows.Forms.Form

    Friend WithEvents pnlHeader As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents grpOperation As GroupBox
    Friend WithEvents rdoDeduction As RadioButton
    Friend WithEvents rdoAddition As RadioButton
    Friend WithEvents lblTypeCaption As Label
    Friend WithEvents cmbType As ComboBox
    Friend WithEvents lblEntityCaption As Label
    Friend WithEvents cmbEntity As ComboBox
    Friend WithEvents lblDateCaption As Label
    Friend WithEvents dtpMovementDate As DateTimePicker
    Friend WithEvents lblCurrentBalanceCaption As Label
    Friend WithEvents lblCurrentBalanceValue As Label
    Friend WithEvents lblAmountCaption As Label
    Friend WithEvents nudAmount As NumericUpDown
    Friend WithEvents lblReasonCaption As Label
    Friend WithEvents cmbReason As ComboBox
    Friend WithEvents lblNotesCaption As Label
    Friend WithEvents txtNotes As TextBox
    Friend WithEvents lblResultBalanceValue As Label
    Friend WithEvents btnSave As Button
    Friend WithEvents btnCancel As Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.grpOperation = New System.Windows.Forms.GroupBox()
        Me.rdoDeduction = New System.Windows.Forms.RadioButton()
        Me.rdoAddition = New System.Windows.Forms.RadioButton()
        Me.lblTypeCaption = New System.Windows.Forms.Label()
        Me.cmbType = New System.Windows.Forms.ComboBox()
        Me.lblEntityCaption = New System.Windows.Forms.Label()
        Me.cmbEntity = New System.Windows.Forms.ComboBox()
        Me.lblDateCaption = New System.Windows.Forms.Label()
        Me.dtpMovementDate = New System.Windows.Forms.DateTimePicker()
        Me.lblCurrentBalanceCaption = New System.Windows.Forms.Label()
        Me.lblCurrentBalanceValue = New System.Windows.Forms.Label()
        Me.lblAmountCaption = New System.Windows.Forms.Label()
        Me.nudAmount = New System.Windows.Forms.NumericUpDown()
        Me.lblReasonCaption = New System.Windows.Forms.Label()
        Me.cmbReason = New System.Windows.Forms.ComboBox()
        Me.lblNotesCaption = New System.Windows.Forms.Label()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.lblResultBalanceValue = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.pnlHeader.SuspendLayout()
        Me.grpOperation.SuspendLayout()
        CType(Me.nudAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.White
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(734, 49)
        Me.pnlHeader.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(84, Byte), Integer))
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(734, 49)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "إشعار جديد"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grpOperation
        '
        Me.grpOperation.Controls.Add(Me.rdoDeduction)
        Me.grpOperation.Controls.Add(Me.rdoAddition)
        Me.grpOperation.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.grpOperation.Location = New System.Drawing.Point(26, 68)
        Me.grpOperation.Name = "grpOperation"
        Me.grpOperation.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.grpOperation.Size = New System.Drawing.Size(674, 60)
        Me.grpOperation.TabIndex = 0
        Me.grpOperation.TabStop = False
        Me.grpOperation.Text = "نوع الإشعار"
        '
        'rdoDeduction
        '
        Me.rdoDeduction.AutoSize = True
        Me.rdoDeduction.Location = New System.Drawing.Point(490, 25)
        Me.rdoDeduction.Name = "rdoDeduction"
        Me.rdoDeduction.Size = New System.Drawing.Size(57, 20)
        Me.rdoDeduction.TabIndex = 1
        Me.rdoDeduction.Text = "خصم"
        Me.rdoDeduction.UseVisualStyleBackColor = True
        '
        'rdoAddition
        '
        Me.rdoAddition.AutoSize = True
        Me.rdoAddition.Checked = True
        Me.rdoAddition.Location = New System.Drawing.Point(587, 25)
        Me.rdoAddition.Name = "rdoAddition"
        Me.rdoAddition.Size = New System.Drawing.Size(59, 20)
        Me.rdoAddition.TabIndex = 0
        Me.rdoAddition.TabStop = True
        Me.rdoAddition.Text = "إضافة"
        Me.rdoAddition.UseVisualStyleBackColor = True
        '
        'lblTypeCaption
        '
        Me.lblTypeCaption.Location = New System.Drawing.Point(607, 146)
        Me.lblTypeCaption.Name = "lblTypeCaption"
        Me.lblTypeCaption.Size = New System.Drawing.Size(93, 28)
        Me.lblTypeCaption.TabIndex = 1
        Me.lblTypeCaption.Text = "نوع الجهة"
        Me.lblTypeCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbType
        '
        Me.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbType.FormattingEnabled = True
        Me.cmbType.Location = New System.Drawing.Point(349, 146)
        Me.cmbType.Name = "cmbType"
        Me.cmbType.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmbType.Size = New System.Drawing.Size(241, 24)
        Me.cmbType.TabIndex = 1
        '
        'lblEntityCaption
        '
        Me.lblEntityCaption.Location = New System.Drawing.Point(607, 187)
        Me.lblEntityCaption.Name = "lblEntityCaption"
        Me.lblEntityCaption.Size = New System.Drawing.Size(93, 28)
        Me.lblEntityCaption.TabIndex = 3
        Me.lblEntityCaption.Text = "الجهة"
        Me.lblEntityCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbEntity
        '
        Me.cmbEntity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEntity.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbEntity.FormattingEnabled = True
        Me.cmbEntity.Location = New System.Drawing.Point(26, 188)
        Me.cmbEntity.Name = "cmbEntity"
        Me.cmbEntity.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmbEntity.Size = New System.Drawing.Size(564, 24)
        Me.cmbEntity.TabIndex = 2
        '
        'lblDateCaption
        '
        Me.lblDateCaption.Location = New System.Drawing.Point(607, 228)
        Me.lblDateCaption.Name = "lblDateCaption"
        Me.lblDateCaption.Size = New System.Drawing.Size(93, 28)
        Me.lblDateCaption.TabIndex = 5
        Me.lblDateCaption.Text = "التاريخ"
        Me.lblDateCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpMovementDate
        '
        Me.dtpMovementDate.CustomFormat = "dd/MM/yyyy hh:mm tt"
        Me.dtpMovementDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpMovementDate.Location = New System.Drawing.Point(349, 230)
        Me.dtpMovementDate.Name = "dtpMovementDate"
        Me.dtpMovementDate.RightToLeftLayout = True
        Me.dtpMovementDate.Size = New System.Drawing.Size(241, 22)
        Me.dtpMovementDate.TabIndex = 3
        '
        'lblCurrentBalanceCaption
        '
        Me.lblCurrentBalanceCaption.Location = New System.Drawing.Point(607, 270)
        Me.lblCurrentBalanceCaption.Name = "lblCurrentBalanceCaption"
        Me.lblCurrentBalanceCaption.Size = New System.Drawing.Size(93, 28)
        Me.lblCurrentBalanceCaption.TabIndex = 7
        Me.lblCurrentBalanceCaption.Text = "الرصيد"
        Me.lblCurrentBalanceCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCurrentBalanceValue
        '
        Me.lblCurrentBalanceValue.BackColor = System.Drawing.Color.White
        Me.lblCurrentBalanceValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCurrentBalanceValue.Location = New System.Drawing.Point(26, 270)
        Me.lblCurrentBalanceValue.Name = "lblCurrentBalanceValue"
        Me.lblCurrentBalanceValue.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblCurrentBalanceValue.Size = New System.Drawing.Size(564, 29)
        Me.lblCurrentBalanceValue.TabIndex = 8
        Me.lblCurrentBalanceValue.Text = "الرصيد الحالي: 0.00"
        Me.lblCurrentBalanceValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAmountCaption
        '
        Me.lblAmountCaption.Location = New System.Drawing.Point(607, 313)
        Me.lblAmountCaption.Name = "lblAmountCaption"
        Me.lblAmountCaption.Size = New System.Drawing.Size(93, 28)
        Me.lblAmountCaption.TabIndex = 9
        Me.lblAmountCaption.Text = "القيمة"
        Me.lblAmountCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'nudAmount
        '
        Me.nudAmount.DecimalPlaces = 2
        Me.nudAmount.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.nudAmount.Location = New System.Drawing.Point(349, 314)
        Me.nudAmount.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.nudAmount.Name = "nudAmount"
        Me.nudAmount.Size = New System.Drawing.Size(241, 24)
        Me.nudAmount.TabIndex = 4
        Me.nudAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudAmount.ThousandsSeparator = True
        '
        'lblReasonCaption
        '
        Me.lblReasonCaption.Location = New System.Drawing.Point(607, 355)
        Me.lblReasonCaption.Name = "lblReasonCaption"
        Me.lblReasonCaption.Size = New System.Drawing.Size(93, 28)
        Me.lblReasonCaption.TabIndex = 11
        Me.lblReasonCaption.Text = "السبب"
        Me.lblReasonCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbReason
        '
        Me.cmbReason.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbReason.FormattingEnabled = True
        Me.cmbReason.Location = New System.Drawing.Point(26, 355)
        Me.cmbReason.Name = "cmbReason"
        Me.cmbReason.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmbReason.Size = New System.Drawing.Size(564, 24)
        Me.cmbReason.TabIndex = 5
        '
        'lblNotesCaption
        '
        Me.lblNotesCaption.Location = New System.Drawing.Point(607, 397)
        Me.lblNotesCaption.Name = "lblNotesCaption"
        Me.lblNotesCaption.Size = New System.Drawing.Size(93, 28)
        Me.lblNotesCaption.TabIndex = 13
        Me.lblNotesCaption.Text = "ملاحظات"
        Me.lblNotesCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtNotes
        '
        Me.txtNotes.Location = New System.Drawing.Point(26, 397)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.txtNotes.Size = New System.Drawing.Size(564, 84)
        Me.txtNotes.TabIndex = 6
        '
        'lblResultBalanceValue
        '
        Me.lblResultBalanceValue.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(249, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblResultBalanceValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblResultBalanceValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblResultBalanceValue.Location = New System.Drawing.Point(26, 496)
        Me.lblResultBalanceValue.Name = "lblResultBalanceValue"
        Me.lblResultBalanceValue.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblResultBalanceValue.Size = New System.Drawing.Size(564, 29)
        Me.lblResultBalanceValue.TabIndex = 14
        Me.lblResultBalanceValue.Text = "الرصيد بعد الإشعار: 0.00"
        Me.lblResultBalanceValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.FromArgb(CType(CType(36, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(185, Byte), Integer))
        Me.btnSave.FlatAppearance.BorderSize = 0
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSave.ForeColor = System.Drawing.Color.White
        Me.btnSave.Location = New System.Drawing.Point(486, 544)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(104, 38)
        Me.btnSave.TabIndex = 7
        Me.btnSave.Text = "حفظ"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(375, 544)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(93, 38)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "إلغاء"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmAccountNotificationEntry
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(734, 603)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.lblResultBalanceValue)
        Me.Controls.Add(Me.txtNotes)
        Me.Controls.Add(Me.lblNotesCaption)
        Me.Controls.Add(Me.cmbReason)
        Me.Controls.Add(Me.lblReasonCaption)
        Me.Controls.Add(Me.nudAmount)
        Me.Controls.Add(Me.lblAmountCaption)
        Me.Controls.Add(Me.lblCurrentBalanceValue)
        Me.Controls.Add(Me.lblCurrentBalanceCaption)
        Me.Controls.Add(Me.dtpMovementDate)
        Me.Controls.Add(Me.lblDateCaption)
        Me.Controls.Add(Me.cmbEntity)
        Me.Controls.Add(Me.lblEntityCaption)
        Me.Controls.Add(Me.cmbType)
        Me.Controls.Add(Me.lblTypeCaption)
        Me.Controls.Add(Me.grpOperation)
        Me.Controls.Add(Me.pnlHeader)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccountNotificationEntry"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "إشعار جديد"
        Me.pnlHeader.ResumeLayout(False)
        Me.grpOperation.ResumeLayout(False)
        Me.grpOperation.PerformLayout()
        CType(Me.nudAmount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class

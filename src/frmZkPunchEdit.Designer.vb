<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmZkPunchEdit
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblEmployee As System.Windows.Forms.Label
    Friend WithEvents dtpPunch As System.Windows.Forms.DateTimePicker
    Friend WithEvents cmbState As System.Windows.Forms.ComboBox
    Friend WithEvents txtReason As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Private lblTitle As System.Windows.Forms.Label
    Private lblTime As System.Windows.Forms.Label
    Private lblState As System.Windows.Forms.Label
    Private lblReason As System.Windows.Forms.Label
    Private lblHint As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblEmployee = New System.Windows.Forms.Label()
        Me.dtpPunch = New System.Windows.Forms.DateTimePicker()
        Me.cmbState = New System.Windows.Forms.ComboBox()
        Me.txtReason = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblTime = New System.Windows.Forms.Label()
        Me.lblState = New System.Windows.Forms.Label()
        Me.lblReason = New System.Windows.Forms.Label()
        Me.lblHint = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Text = "إضافة / تعديل بصمة"
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Height = 65
        Me.lblTitle.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 17.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblEmployee
        '
        Me.lblEmployee.SetBounds(25, 78, 550, 35)
        Me.lblEmployee.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblEmployee.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        '
        'lblTime
        '
        Me.lblTime.Text = "وقت البصمة"
        Me.lblTime.SetBounds(435, 129, 140, 30)
        '
        'dtpPunch
        '
        Me.dtpPunch.SetBounds(25, 125, 390, 30)
        Me.dtpPunch.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpPunch.CustomFormat = "dd/MM/yyyy HH:mm:ss"
        '
        'lblState
        '
        Me.lblState.Text = "نوع الحركة"
        Me.lblState.SetBounds(435, 176, 140, 30)
        '
        'cmbState
        '
        Me.cmbState.SetBounds(25, 170, 390, 30)
        Me.cmbState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbState.Items.AddRange(New Object() {"حضور", "انصراف", "خروج مؤقت", "عودة", "حضور إضافي", "انصراف إضافي"})
        '
        'lblReason
        '
        Me.lblReason.Text = "سبب التعديل / الإضافة"
        Me.lblReason.SetBounds(360, 215, 215, 30)
        '
        'txtReason
        '
        Me.txtReason.SetBounds(25, 247, 550, 95)
        Me.txtReason.Multiline = True
        Me.txtReason.MaxLength = 500
        '
        'lblHint
        '
        Me.lblHint.SetBounds(25, 355, 550, 50)
        Me.lblHint.Text = "يُحفظ السبب والمستخدم مع الاحتفاظ بسجل الجهاز الأصلي. التصحيح داخل البرنامج فقط."
        Me.lblHint.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnSave
        '
        Me.btnSave.Text = "حفظ البصمة"
        Me.btnSave.SetBounds(315, 418, 260, 42)
        Me.btnSave.BackColor = System.Drawing.Color.ForestGreen
        Me.btnSave.ForeColor = System.Drawing.Color.White
        '
        'btnCancel
        '
        Me.btnCancel.Text = "إلغاء"
        Me.btnCancel.SetBounds(25, 418, 260, 42)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'frmZkPunchEdit
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblTitle, Me.lblEmployee, Me.lblTime, Me.dtpPunch, Me.lblState, Me.cmbState, Me.lblReason, Me.txtReason, Me.lblHint, Me.btnSave, Me.btnCancel})
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ClientSize = New System.Drawing.Size(600, 485)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "تصحيح سجل البصمة"
        Me.CancelButton = Me.btnCancel
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class

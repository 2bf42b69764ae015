<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSalarySettlement
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblTitle As Label
    Friend WithEvents lblEmployeeCaption As Label
    Friend WithEvents lblEmployeeValue As Label
    Friend WithEvents lblCustomerCaption As Label
    Friend WithEvents lblCustomerValue As Label
    Friend WithEvents lblGrossCaption As Label
    Friend WithEvents lblGrossValue As Label
    Friend WithEvents lblDebtCaption As Label
    Friend WithEvents lblDebtValue As Label
    Friend WithEvents lblNetCaption As Label
    Friend WithEvents lblNetValue As Label
    Friend WithEvents lblHint As Label
    Friend WithEvents btnConfirm As Button
    Friend WithEvents btnCancel As Button

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblEmployeeCaption = New System.Windows.Forms.Label()
        Me.lblEmployeeValue = New System.Windows.Forms.Label()
        Me.lblCustomerCaption = New System.Windows.Forms.Label()
        Me.lblCustomerValue = New System.Windows.Forms.Label()
        Me.lblGrossCaption = New System.Windows.Forms.Label()
        Me.lblGrossValue = New System.Windows.Forms.Label()
        Me.lblDebtCaption = New System.Windows.Forms.Label()
        Me.lblDebtValue = New System.Windows.Forms.Label()
        Me.lblNetCaption = New System.Windows.Forms.Label()
        Me.lblNetValue = New System.Windows.Forms.Label()
        Me.lblHint = New System.Windows.Forms.Label()
        Me.btnConfirm = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Text = "مراجعة صرف المرتب وسداد المشتريات"
        Me.lblTitle.Location = New System.Drawing.Point(20, 15)
        Me.lblTitle.Size = New System.Drawing.Size(660, 45)
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblEmployeeCaption
        '
        Me.lblEmployeeCaption.Text = "الموظف"
        Me.lblEmployeeCaption.Location = New System.Drawing.Point(410, 80)
        Me.lblEmployeeCaption.Size = New System.Drawing.Size(260, 32)
        '
        'lblEmployeeValue
        '
        Me.lblEmployeeValue.Location = New System.Drawing.Point(25, 80)
        Me.lblEmployeeValue.Size = New System.Drawing.Size(375, 32)
        '
        'lblCustomerCaption
        '
        Me.lblCustomerCaption.Text = "حساب العميل المرتبط"
        Me.lblCustomerCaption.Location = New System.Drawing.Point(410, 125)
        Me.lblCustomerCaption.Size = New System.Drawing.Size(260, 32)
        '
        'lblCustomerValue
        '
        Me.lblCustomerValue.Location = New System.Drawing.Point(25, 125)
        Me.lblCustomerValue.Size = New System.Drawing.Size(375, 32)
        '
        'lblGrossCaption
        '
        Me.lblGrossCaption.Text = "المستحق قبل سداد المشتريات"
        Me.lblGrossCaption.Location = New System.Drawing.Point(410, 180)
        Me.lblGrossCaption.Size = New System.Drawing.Size(260, 32)
        '
        'lblGrossValue
        '
        Me.lblGrossValue.Location = New System.Drawing.Point(25, 180)
        Me.lblGrossValue.Size = New System.Drawing.Size(375, 32)
        '
        'lblDebtCaption
        '
        Me.lblDebtCaption.Text = "سداد كامل مديونية العميل"
        Me.lblDebtCaption.Location = New System.Drawing.Point(410, 230)
        Me.lblDebtCaption.Size = New System.Drawing.Size(260, 32)
        '
        'lblDebtValue
        '
        Me.lblDebtValue.Location = New System.Drawing.Point(25, 230)
        Me.lblDebtValue.Size = New System.Drawing.Size(375, 32)
        Me.lblDebtValue.ForeColor = System.Drawing.Color.Firebrick
        '
        'lblNetCaption
        '
        Me.lblNetCaption.Text = "المبلغ الذي يستلمه الموظف"
        Me.lblNetCaption.Location = New System.Drawing.Point(410, 280)
        Me.lblNetCaption.Size = New System.Drawing.Size(260, 32)
        '
        'lblNetValue
        '
        Me.lblNetValue.Location = New System.Drawing.Point(25, 280)
        Me.lblNetValue.Size = New System.Drawing.Size(375, 32)
        Me.lblNetValue.ForeColor = System.Drawing.Color.DarkGreen
        '
        'lblHint
        '
        Me.lblHint.Location = New System.Drawing.Point(25, 330)
        Me.lblHint.Size = New System.Drawing.Size(650, 85)
        Me.lblHint.BackColor = System.Drawing.Color.Honeydew
        Me.lblHint.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnConfirm
        '
        Me.btnConfirm.Text = "اعتماد الصرف والسداد"
        Me.btnConfirm.Location = New System.Drawing.Point(370, 435)
        Me.btnConfirm.Size = New System.Drawing.Size(285, 45)
        Me.btnConfirm.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnConfirm.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnConfirm.ForeColor = System.Drawing.Color.White
        Me.btnConfirm.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        '
        'btnCancel
        '
        Me.btnCancel.Text = "رجوع"
        Me.btnCancel.Location = New System.Drawing.Point(45, 435)
        Me.btnCancel.Size = New System.Drawing.Size(285, 45)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'frmSalarySettlement
        '
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lblEmployeeCaption)
        Me.Controls.Add(Me.lblEmployeeValue)
        Me.Controls.Add(Me.lblCustomerCaption)
        Me.Controls.Add(Me.lblCustomerValue)
        Me.Controls.Add(Me.lblGrossCaption)
        Me.Controls.Add(Me.lblGrossValue)
        Me.Controls.Add(Me.lblDebtCaption)
        Me.Controls.Add(Me.lblDebtValue)
        Me.Controls.Add(Me.lblNetCaption)
        Me.Controls.Add(Me.lblNetValue)
        Me.Controls.Add(Me.lblHint)
        Me.Controls.Add(Me.btnConfirm)
        Me.Controls.Add(Me.btnCancel)
        Me.AcceptButton = Me.btnConfirm
        Me.CancelButton = Me.btnCancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(700, 505)
        Me.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Text = "صرف مرتب"
        Me.ResumeLayout(False)
    End Sub
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStockBulkUpdateDialog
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
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.chkUpdateExpiry = New System.Windows.Forms.CheckBox()
        Me.lblToExpiry = New System.Windows.Forms.Label()
        Me.txtToExpiry = New System.Windows.Forms.TextBox()
        Me.chkUpdateQty = New System.Windows.Forms.CheckBox()
        Me.lblQtyTo = New System.Windows.Forms.Label()
        Me.txtQtyTo = New System.Windows.Forms.TextBox()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblHint = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(432, 48)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "تعديل جماعي للأصناف"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkUpdateExpiry
        '
        Me.chkUpdateExpiry.AutoSize = True
        Me.chkUpdateExpiry.Checked = True
        Me.chkUpdateExpiry.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUpdateExpiry.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.chkUpdateExpiry.Location = New System.Drawing.Point(12, 67)
        Me.chkUpdateExpiry.Name = "chkUpdateExpiry"
        Me.chkUpdateExpiry.Size = New System.Drawing.Size(113, 22)
        Me.chkUpdateExpiry.TabIndex = 1
        Me.chkUpdateExpiry.Text = "تعديل الصلاحية"
        Me.chkUpdateExpiry.UseVisualStyleBackColor = True
        '
        'lblToExpiry
        '
        Me.lblToExpiry.AutoSize = True
        Me.lblToExpiry.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblToExpiry.Location = New System.Drawing.Point(319, 69)
        Me.lblToExpiry.Name = "lblToExpiry"
        Me.lblToExpiry.Size = New System.Drawing.Size(89, 18)
        Me.lblToExpiry.TabIndex = 2
        Me.lblToExpiry.Text = "إلى تاريخ جديد"
        '
        'txtToExpiry
        '
        Me.txtToExpiry.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtToExpiry.Location = New System.Drawing.Point(145, 62)
        Me.txtToExpiry.Name = "txtToExpiry"
        Me.txtToExpiry.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtToExpiry.Size = New System.Drawing.Size(165, 30)
        Me.txtToExpiry.TabIndex = 3
        Me.txtToExpiry.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chkUpdateQty
        '
        Me.chkUpdateQty.AutoSize = True
        Me.chkUpdateQty.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.chkUpdateQty.Location = New System.Drawing.Point(12, 110)
        Me.chkUpdateQty.Name = "chkUpdateQty"
        Me.chkUpdateQty.Size = New System.Drawing.Size(104, 22)
        Me.chkUpdateQty.TabIndex = 4
        Me.chkUpdateQty.Text = "تعديل الرصيد"
        Me.chkUpdateQty.UseVisualStyleBackColor = True
        '
        'lblQtyTo
        '
        Me.lblQtyTo.AutoSize = True
        Me.lblQtyTo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblQtyTo.Location = New System.Drawing.Point(336, 112)
        Me.lblQtyTo.Name = "lblQtyTo"
        Me.lblQtyTo.Size = New System.Drawing.Size(72, 18)
        Me.lblQtyTo.TabIndex = 5
        Me.lblQtyTo.Text = "إلى رصيد"
        '
        'txtQtyTo
        '
        Me.txtQtyTo.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtQtyTo.Location = New System.Drawing.Point(145, 105)
        Me.txtQtyTo.Name = "txtQtyTo"
        Me.txtQtyTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtQtyTo.Size = New System.Drawing.Size(165, 30)
        Me.txtQtyTo.TabIndex = 6
        Me.txtQtyTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btnOk
        '
        Me.btnOk.BackColor = System.Drawing.Color.ForestGreen
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnOk.ForeColor = System.Drawing.Color.White
        Me.btnOk.Location = New System.Drawing.Point(233, 171)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(120, 38)
        Me.btnOk.TabIndex = 7
        Me.btnOk.Text = "موافق"
        Me.btnOk.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.Firebrick
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnCancel.ForeColor = System.Drawing.Color.White
        Me.btnCancel.Location = New System.Drawing.Point(84, 171)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(120, 38)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "إلغاء"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'lblHint
        '
        Me.lblHint.ForeColor = System.Drawing.Color.DimGray
        Me.lblHint.Location = New System.Drawing.Point(12, 140)
        Me.lblHint.Name = "lblHint"
        Me.lblHint.Size = New System.Drawing.Size(396, 22)
        Me.lblHint.TabIndex = 9
        Me.lblHint.Text = "يمكنك تفعيل تعديل الصلاحية أو الرصيد أو الاثنين معًا."
        Me.lblHint.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmStockBulkUpdateDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(432, 221)
        Me.Controls.Add(Me.lblHint)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.txtQtyTo)
        Me.Controls.Add(Me.lblQtyTo)
        Me.Controls.Add(Me.chkUpdateQty)
        Me.Controls.Add(Me.txtToExpiry)
        Me.Controls.Add(Me.lblToExpiry)
        Me.Controls.Add(Me.chkUpdateExpiry)
        Me.Controls.Add(Me.lblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStockBulkUpdateDialog"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "تعديل جماعي"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents chkUpdateExpiry As System.Windows.Forms.CheckBox
    Friend WithEvents lblToExpiry As System.Windows.Forms.Label
    Friend WithEvents txtToExpiry As System.Windows.Forms.TextBox
    Friend WithEvents chkUpdateQty As System.Windows.Forms.CheckBox
    Friend WithEvents lblQtyTo As System.Windows.Forms.Label
    Friend WithEvents txtQtyTo As System.Windows.Forms.TextBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblHint As System.Windows.Forms.Label
End Class

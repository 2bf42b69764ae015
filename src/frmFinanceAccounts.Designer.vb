<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmFinanceAccounts
    Inherits System.Windows.Forms.Form

    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabSafe As System.Windows.Forms.TabPage
    Friend WithEvents tabPos As System.Windows.Forms.TabPage
    Friend WithEvents tabBank As System.Windows.Forms.TabPage
    Friend WithEvents tabWallet As System.Windows.Forms.TabPage
    Friend WithEvents dgvAccounts As System.Windows.Forms.DataGridView
    Friend WithEvents txtAccountId As System.Windows.Forms.TextBox
    Friend WithEvents txtCode As System.Windows.Forms.TextBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtBalance As System.Windows.Forms.TextBox
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents chkIsActive As System.Windows.Forms.CheckBox
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents lblCurrentBalance As System.Windows.Forms.Label
    Friend WithEvents lblCodeCaption As System.Windows.Forms.Label
    Friend WithEvents lblNameCaption As System.Windows.Forms.Label
    Friend WithEvents lblBalanceCaption As System.Windows.Forms.Label
    Friend WithEvents lblNotesCaption As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tabSafe = New System.Windows.Forms.TabPage()
        Me.tabPos = New System.Windows.Forms.TabPage()
        Me.tabBank = New System.Windows.Forms.TabPage()
        Me.tabWallet = New System.Windows.Forms.TabPage()
        Me.dgvAccounts = New System.Windows.Forms.DataGridView()
        Me.txtAccountId = New System.Windows.Forms.TextBox()
        Me.txtCode = New System.Windows.Forms.TextBox()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.txtBalance = New System.Windows.Forms.TextBox()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.chkIsActive = New System.Windows.Forms.CheckBox()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.lblCurrentBalance = New System.Windows.Forms.Label()
        Me.lblCodeCaption = New System.Windows.Forms.Label()
        Me.lblNameCaption = New System.Windows.Forms.Label()
        Me.lblBalanceCaption = New System.Windows.Forms.Label()
        Me.lblNotesCaption = New System.Windows.Forms.Label()
        Me.tabMain.SuspendLayout()
        CType(Me.dgvAccounts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabSafe)
        Me.tabMain.Controls.Add(Me.tabPos)
        Me.tabMain.Controls.Add(Me.tabBank)
        Me.tabMain.Controls.Add(Me.tabWallet)
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.tabMain.Location = New System.Drawing.Point(12, 12)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.RightToLeftLayout = True
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(956, 48)
        Me.tabMain.TabIndex = 0
        '
        'tabSafe
        '
        Me.tabSafe.Location = New System.Drawing.Point(4, 30)
        Me.tabSafe.Name = "tabSafe"
        Me.tabSafe.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSafe.Size = New System.Drawing.Size(948, 14)
        Me.tabSafe.TabIndex = 0
        Me.tabSafe.Text = "الخزن"
        Me.tabSafe.UseVisualStyleBackColor = True
        '
        'tabPos
        '
        Me.tabPos.Location = New System.Drawing.Point(4, 30)
        Me.tabPos.Name = "tabPos"
        Me.tabPos.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPos.Size = New System.Drawing.Size(948, 14)
        Me.tabPos.TabIndex = 1
        Me.tabPos.Text = "نقاط البيع"
        Me.tabPos.UseVisualStyleBackColor = True
        '
        'tabBank
        '
        Me.tabBank.Location = New System.Drawing.Point(4, 30)
        Me.tabBank.Name = "tabBank"
        Me.tabBank.Padding = New System.Windows.Forms.Padding(3)
        Me.tabBank.Size = New System.Drawing.Size(948, 14)
        Me.tabBank.TabIndex = 2
        Me.tabBank.Text = "البنوك"
        Me.tabBank.UseVisualStyleBackColor = True
        '
        'tabWallet
        '
        Me.tabWallet.Location = New System.Drawing.Point(4, 30)
        Me.tabWallet.Name = "tabWallet"
        Me.tabWallet.Padding = New System.Windows.Forms.Padding(3)
        Me.tabWallet.Size = New System.Drawing.Size(948, 14)
        Me.tabWallet.TabIndex = 3
        Me.tabWallet.Text = "المحافظ الإلكترونية"
        Me.tabWallet.UseVisualStyleBackColor = True
        '
        'dgvAccounts
        '
        Me.dgvAccounts.AllowUserToAddRows = False
        Me.dgvAccounts.AllowUserToDeleteRows = False
        Me.dgvAccounts.AllowUserToResizeRows = False
        Me.dgvAccounts.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvAccounts.BackgroundColor = System.Drawing.Color.White
        Me.dgvAccounts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvAccounts.Location = New System.Drawing.Point(16, 80)
        Me.dgvAccounts.MultiSelect = False
        Me.dgvAccounts.Name = "dgvAccounts"
        Me.dgvAccounts.ReadOnly = True
        Me.dgvAccounts.RowHeadersVisible = False
        Me.dgvAccounts.RowHeadersWidth = 51
        Me.dgvAccounts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvAccounts.Size = New System.Drawing.Size(580, 540)
        Me.dgvAccounts.TabIndex = 1
        '
        'txtAccountId
        '
        Me.txtAccountId.Location = New System.Drawing.Point(620, 41)
        Me.txtAccountId.Name = "txtAccountId"
        Me.txtAccountId.Size = New System.Drawing.Size(75, 27)
        Me.txtAccountId.TabIndex = 2
        Me.txtAccountId.Visible = False
        '
        'txtCode
        '
        Me.txtCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCode.Location = New System.Drawing.Point(620, 80)
        Me.txtCode.Name = "txtCode"
        Me.txtCode.Size = New System.Drawing.Size(190, 27)
        Me.txtCode.TabIndex = 3
        Me.txtCode.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtName
        '
        Me.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtName.Location = New System.Drawing.Point(620, 118)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(190, 27)
        Me.txtName.TabIndex = 4
        Me.txtName.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtBalance
        '
        Me.txtBalance.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBalance.Location = New System.Drawing.Point(620, 156)
        Me.txtBalance.Name = "txtBalance"
        Me.txtBalance.Size = New System.Drawing.Size(190, 27)
        Me.txtBalance.TabIndex = 5
        Me.txtBalance.Text = "0.00"
        Me.txtBalance.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtNotes
        '
        Me.txtNotes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNotes.Location = New System.Drawing.Point(620, 225)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(300, 72)
        Me.txtNotes.TabIndex = 6
        '
        'chkIsActive
        '
        Me.chkIsActive.AutoSize = True
        Me.chkIsActive.Location = New System.Drawing.Point(620, 309)
        Me.chkIsActive.Name = "chkIsActive"
        Me.chkIsActive.Size = New System.Drawing.Size(72, 25)
        Me.chkIsActive.TabIndex = 7
        Me.chkIsActive.Text = "نشط"
        Me.chkIsActive.UseVisualStyleBackColor = True
        '
        'btnNew
        '
        Me.btnNew.Location = New System.Drawing.Point(620, 351)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(90, 34)
        Me.btnNew.TabIndex = 8
        Me.btnNew.Text = "جديد"
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(720, 351)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(90, 34)
        Me.btnSave.TabIndex = 9
        Me.btnSave.Text = "حفظ"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(820, 351)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(90, 34)
        Me.btnDelete.TabIndex = 10
        Me.btnDelete.Text = "حذف"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'lblCurrentBalance
        '
        Me.lblCurrentBalance.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblCurrentBalance.Location = New System.Drawing.Point(710, 305)
        Me.lblCurrentBalance.Name = "lblCurrentBalance"
        Me.lblCurrentBalance.Size = New System.Drawing.Size(210, 28)
        Me.lblCurrentBalance.TabIndex = 11
        Me.lblCurrentBalance.Text = "الرصيد الحالي: 0.00"
        Me.lblCurrentBalance.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCodeCaption
        '
        Me.lblCodeCaption.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblCodeCaption.ForeColor = System.Drawing.Color.White
        Me.lblCodeCaption.Location = New System.Drawing.Point(830, 80)
        Me.lblCodeCaption.Name = "lblCodeCaption"
        Me.lblCodeCaption.Size = New System.Drawing.Size(90, 28)
        Me.lblCodeCaption.TabIndex = 12
        Me.lblCodeCaption.Text = "الكود :"
        Me.lblCodeCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNameCaption
        '
        Me.lblNameCaption.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblNameCaption.ForeColor = System.Drawing.Color.White
        Me.lblNameCaption.Location = New System.Drawing.Point(830, 118)
        Me.lblNameCaption.Name = "lblNameCaption"
        Me.lblNameCaption.Size = New System.Drawing.Size(90, 28)
        Me.lblNameCaption.TabIndex = 13
        Me.lblNameCaption.Text = "الاسم :"
        Me.lblNameCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblBalanceCaption
        '
        Me.lblBalanceCaption.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblBalanceCaption.ForeColor = System.Drawing.Color.White
        Me.lblBalanceCaption.Location = New System.Drawing.Point(830, 156)
        Me.lblBalanceCaption.Name = "lblBalanceCaption"
        Me.lblBalanceCaption.Size = New System.Drawing.Size(90, 28)
        Me.lblBalanceCaption.TabIndex = 14
        Me.lblBalanceCaption.Text = "الرصيد :"
        Me.lblBalanceCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNotesCaption
        '
        Me.lblNotesCaption.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblNotesCaption.ForeColor = System.Drawing.Color.White
        Me.lblNotesCaption.Location = New System.Drawing.Point(830, 194)
        Me.lblNotesCaption.Name = "lblNotesCaption"
        Me.lblNotesCaption.Size = New System.Drawing.Size(90, 28)
        Me.lblNotesCaption.TabIndex = 15
        Me.lblNotesCaption.Text = "ملاحظات :"
        Me.lblNotesCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmFinanceAccounts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(980, 650)
        Me.Controls.Add(Me.lblNotesCaption)
        Me.Controls.Add(Me.lblBalanceCaption)
        Me.Controls.Add(Me.lblNameCaption)
        Me.Controls.Add(Me.lblCodeCaption)
        Me.Controls.Add(Me.lblCurrentBalance)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.chkIsActive)
        Me.Controls.Add(Me.txtNotes)
        Me.Controls.Add(Me.txtBalance)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.txtCode)
        Me.Controls.Add(Me.txtAccountId)
        Me.Controls.Add(Me.dgvAccounts)
        Me.Controls.Add(Me.tabMain)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFinanceAccounts"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "إدارة الخزن ونقاط البيع والبنوك"
        Me.tabMain.ResumeLayout(False)
        CType(Me.dgvAccounts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSuspendedPaymentSaveDialog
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlCurrent = New System.Windows.Forms.Panel()
        Me.txtCurrentDue = New System.Windows.Forms.TextBox()
        Me.lblCurrentDue = New System.Windows.Forms.Label()
        Me.txtCurrentPaid = New System.Windows.Forms.TextBox()
        Me.lblCurrentPaid = New System.Windows.Forms.Label()
        Me.txtCurrentMethod = New System.Windows.Forms.TextBox()
        Me.lblCurrentMethod = New System.Windows.Forms.Label()
        Me.pnlDeliveryOptions = New System.Windows.Forms.Panel()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.chkChangePayment = New System.Windows.Forms.CheckBox()
        Me.chkPrintReceipt = New System.Windows.Forms.CheckBox()
        Me.cmbDeliverySalesman = New System.Windows.Forms.ComboBox()
        Me.lblDeliverySalesman = New System.Windows.Forms.Label()
        Me.pnlChange = New System.Windows.Forms.Panel()
        Me.grpMixed = New System.Windows.Forms.GroupBox()
        Me.lblMixedRemaining = New System.Windows.Forms.Label()
        Me.lblMixedTotal = New System.Windows.Forms.Label()
        Me.btnRemovePart = New System.Windows.Forms.Button()
        Me.btnAddPart = New System.Windows.Forms.Button()
        Me.txtPartAmount = New System.Windows.Forms.TextBox()
        Me.lblPartAmount = New System.Windows.Forms.Label()
        Me.cmbPartMethod = New System.Windows.Forms.ComboBox()
        Me.lblPartMethod = New System.Windows.Forms.Label()
        Me.dgvParts = New System.Windows.Forms.DataGridView()
        Me.colPartMethodCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPartMethod = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPartAmount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmbPaymentMethod = New System.Windows.Forms.ComboBox()
        Me.lblPaymentMethod = New System.Windows.Forms.Label()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.pnlCurrent.SuspendLayout()
        Me.pnlDeliveryOptions.SuspendLayout()
        Me.pnlChange.SuspendLayout()
        Me.grpMixed.SuspendLayout()
        CType(Me.dgvParts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(758, 46)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "حفظ الفاتورة المعلقة"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlCurrent
        '
        Me.pnlCurrent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCurrent.Controls.Add(Me.txtCurrentDue)
        Me.pnlCurrent.Controls.Add(Me.lblCurrentDue)
        Me.pnlCurrent.Controls.Add(Me.txtCurrentPaid)
        Me.pnlCurrent.Controls.Add(Me.lblCurrentPaid)
        Me.pnlCurrent.Controls.Add(Me.txtCurrentMethod)
        Me.pnlCurrent.Controls.Add(Me.lblCurrentMethod)
        Me.pnlCurrent.Location = New System.Drawing.Point(12, 60)
        Me.pnlCurrent.Name = "pnlCurrent"
        Me.pnlCurrent.Size = New System.Drawing.Size(740, 80)
        Me.pnlCurrent.TabIndex = 1
        '
        'txtCurrentDue
        '
        Me.txtCurrentDue.BackColor = System.Drawing.Color.White
        Me.txtCurrentDue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCurrentDue.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.txtCurrentDue.Location = New System.Drawing.Point(16, 45)
        Me.txtCurrentDue.Name = "txtCurrentDue"
        Me.txtCurrentDue.ReadOnly = True
        Me.txtCurrentDue.Size = New System.Drawing.Size(181, 27)
        Me.txtCurrentDue.TabIndex = 5
        Me.txtCurrentDue.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCurrentDue
        '
        Me.lblCurrentDue.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblCurrentDue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblCurrentDue.ForeColor = System.Drawing.Color.White
        Me.lblCurrentDue.Location = New System.Drawing.Point(203, 45)
        Me.lblCurrentDue.Name = "lblCurrentDue"
        Me.lblCurrentDue.Size = New System.Drawing.Size(101, 23)
        Me.lblCurrentDue.TabIndex = 4
        Me.lblCurrentDue.Text = "الباقي الحالي"
        Me.lblCurrentDue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtCurrentPaid
        '
        Me.txtCurrentPaid.BackColor = System.Drawing.Color.White
        Me.txtCurrentPaid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCurrentPaid.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.txtCurrentPaid.Location = New System.Drawing.Point(310, 45)
        Me.txtCurrentPaid.Name = "txtCurrentPaid"
        Me.txtCurrentPaid.ReadOnly = True
        Me.txtCurrentPaid.Size = New System.Drawing.Size(181, 27)
        Me.txtCurrentPaid.TabIndex = 3
        Me.txtCurrentPaid.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCurrentPaid
        '
        Me.lblCurrentPaid.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblCurrentPaid.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblCurrentPaid.ForeColor = System.Drawing.Color.White
        Me.lblCurrentPaid.Location = New System.Drawing.Point(497, 45)
        Me.lblCurrentPaid.Name = "lblCurrentPaid"
        Me.lblCurrentPaid.Size = New System.Drawing.Size(101, 23)
        Me.lblCurrentPaid.TabIndex = 2
        Me.lblCurrentPaid.Text = "المدفوع الحالي"
        Me.lblCurrentPaid.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtCurrentMethod
        '
        Me.txtCurrentMethod.BackColor = System.Drawing.Color.White
        Me.txtCurrentMethod.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCurrentMethod.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.txtCurrentMethod.Location = New System.Drawing.Point(16, 14)
        Me.txtCurrentMethod.Name = "txtCurrentMethod"
        Me.txtCurrentMethod.ReadOnly = True
        Me.txtCurrentMethod.Size = New System.Drawing.Size(582, 27)
        Me.txtCurrentMethod.TabIndex = 1
        Me.txtCurrentMethod.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCurrentMethod
        '
        Me.lblCurrentMethod.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblCurrentMethod.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblCurrentMethod.ForeColor = System.Drawing.Color.White
        Me.lblCurrentMethod.Location = New System.Drawing.Point(604, 14)
        Me.lblCurrentMethod.Name = "lblCurrentMethod"
        Me.lblCurrentMethod.Size = New System.Drawing.Size(120, 23)
        Me.lblCurrentMethod.TabIndex = 0
        Me.lblCurrentMethod.Text = "السداد الحالي"
        Me.lblCurrentMethod.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlDeliveryOptions
        '
        Me.pnlDeliveryOptions.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDeliveryOptions.Controls.Add(Me.CheckBox1)
        Me.pnlDeliveryOptions.Controls.Add(Me.chkChangePayment)
        Me.pnlDeliveryOptions.Controls.Add(Me.chkPrintReceipt)
        Me.pnlDeliveryOptions.Controls.Add(Me.cmbDeliverySalesman)
        Me.pnlDeliveryOptions.Controls.Add(Me.lblDeliverySalesman)
        Me.pnlDeliveryOptions.Location = New System.Drawing.Point(12, 146)
        Me.pnlDeliveryOptions.Name = "pnlDeliveryOptions"
        Me.pnlDeliveryOptions.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.pnlDeliveryOptions.Size = New System.Drawing.Size(740, 65)
        Me.pnlDeliveryOptions.TabIndex = 2
        Me.pnlDeliveryOptions.Visible = False
        '
        'CheckBox1
        '
        Me.CheckBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.CheckBox1.Location = New System.Drawing.Point(17, 36)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(274, 25)
        Me.CheckBox1.TabIndex = 5
        Me.CheckBox1.Text = "تغيير طريقة السداد قبل الحفظ"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'chkChangePayment
        '
        Me.chkChangePayment.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkChangePayment.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.chkChangePayment.Location = New System.Drawing.Point(422, 39)
        Me.chkChangePayment.Name = "chkChangePayment"
        Me.chkChangePayment.Size = New System.Drawing.Size(301, 25)
        Me.chkChangePayment.TabIndex = 3
        Me.chkChangePayment.Text = "تغيير طريقة السداد قبل اللحفظ"
        Me.chkChangePayment.UseVisualStyleBackColor = True
        '
        'chkPrintReceipt
        '
        Me.chkPrintReceipt.AutoSize = True
        Me.chkPrintReceipt.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.chkPrintReceipt.Location = New System.Drawing.Point(60, 6)
        Me.chkPrintReceipt.Name = "chkPrintReceipt"
        Me.chkPrintReceipt.Size = New System.Drawing.Size(137, 25)
        Me.chkPrintReceipt.TabIndex = 2
        Me.chkPrintReceipt.Text = "طباعة ريست"
        Me.chkPrintReceipt.UseVisualStyleBackColor = True
        '
        'cmbDeliverySalesman
        '
        Me.cmbDeliverySalesman.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDeliverySalesman.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.cmbDeliverySalesman.FormattingEnabled = True
        Me.cmbDeliverySalesman.Location = New System.Drawing.Point(203, 3)
        Me.cmbDeliverySalesman.Name = "cmbDeliverySalesman"
        Me.cmbDeliverySalesman.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmbDeliverySalesman.Size = New System.Drawing.Size(398, 27)
        Me.cmbDeliverySalesman.TabIndex = 1
        '
        'lblDeliverySalesman
        '
        Me.lblDeliverySalesman.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblDeliverySalesman.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblDeliverySalesman.ForeColor = System.Drawing.Color.White
        Me.lblDeliverySalesman.Location = New System.Drawing.Point(608, 6)
        Me.lblDeliverySalesman.Name = "lblDeliverySalesman"
        Me.lblDeliverySalesman.Size = New System.Drawing.Size(116, 24)
        Me.lblDeliverySalesman.TabIndex = 0
        Me.lblDeliverySalesman.Text = "مندوب التوصيل"
        Me.lblDeliverySalesman.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlChange
        '
        Me.pnlChange.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlChange.Controls.Add(Me.grpMixed)
        Me.pnlChange.Controls.Add(Me.cmbPaymentMethod)
        Me.pnlChange.Controls.Add(Me.lblPaymentMethod)
        Me.pnlChange.Enabled = False
        Me.pnlChange.Location = New System.Drawing.Point(12, 217)
        Me.pnlChange.Name = "pnlChange"
        Me.pnlChange.Size = New System.Drawing.Size(740, 268)
        Me.pnlChange.TabIndex = 3
        '
        'grpMixed
        '
        Me.grpMixed.Controls.Add(Me.lblMixedRemaining)
        Me.grpMixed.Controls.Add(Me.lblMixedTotal)
        Me.grpMixed.Controls.Add(Me.btnRemovePart)
        Me.grpMixed.Controls.Add(Me.btnAddPart)
        Me.grpMixed.Controls.Add(Me.txtPartAmount)
        Me.grpMixed.Controls.Add(Me.lblPartAmount)
        Me.grpMixed.Controls.Add(Me.cmbPartMethod)
        Me.grpMixed.Controls.Add(Me.lblPartMethod)
        Me.grpMixed.Controls.Add(Me.dgvParts)
        Me.grpMixed.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpMixed.Location = New System.Drawing.Point(15, 41)
        Me.grpMixed.Name = "grpMixed"
        Me.grpMixed.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.grpMixed.Size = New System.Drawing.Size(708, 219)
        Me.grpMixed.TabIndex = 2
        Me.grpMixed.TabStop = False
        Me.grpMixed.Text = "توزيع السداد المختلط"
        Me.grpMixed.Visible = False
        '
        'lblMixedRemaining
        '
        Me.lblMixedRemaining.AutoSize = True
        Me.lblMixedRemaining.ForeColor = System.Drawing.Color.Maroon
        Me.lblMixedRemaining.Location = New System.Drawing.Point(16, 189)
        Me.lblMixedRemaining.Name = "lblMixedRemaining"
        Me.lblMixedRemaining.Size = New System.Drawing.Size(109, 18)
        Me.lblMixedRemaining.TabIndex = 8
        Me.lblMixedRemaining.Text = "المتبقي: 0.00"
        '
        'lblMixedTotal
        '
        Me.lblMixedTotal.AutoSize = True
        Me.lblMixedTotal.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblMixedTotal.Location = New System.Drawing.Point(141, 189)
        Me.lblMixedTotal.Name = "lblMixedTotal"
        Me.lblMixedTotal.Size = New System.Drawing.Size(151, 18)
        Me.lblMixedTotal.TabIndex = 7
        Me.lblMixedTotal.Text = "إجمالي الأجزاء: 0.00"
        '
        'btnRemovePart
        '
        Me.btnRemovePart.BackColor = System.Drawing.Color.LightCoral
        Me.btnRemovePart.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRemovePart.Location = New System.Drawing.Point(16, 23)
        Me.btnRemovePart.Name = "btnRemovePart"
        Me.btnRemovePart.Size = New System.Drawing.Size(79, 29)
        Me.btnRemovePart.TabIndex = 6
        Me.btnRemovePart.Text = "حذف جزء"
        Me.btnRemovePart.UseVisualStyleBackColor = False
        '
        'btnAddPart
        '
        Me.btnAddPart.BackColor = System.Drawing.Color.Khaki
        Me.btnAddPart.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddPart.Location = New System.Drawing.Point(101, 23)
        Me.btnAddPart.Name = "btnAddPart"
        Me.btnAddPart.Size = New System.Drawing.Size(79, 29)
        Me.btnAddPart.TabIndex = 5
        Me.btnAddPart.Text = "إضافة جزء"
        Me.btnAddPart.UseVisualStyleBackColor = False
        '
        'txtPartAmount
        '
        Me.txtPartAmount.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPartAmount.Location = New System.Drawing.Point(186, 27)
        Me.txtPartAmount.Name = "txtPartAmount"
        Me.txtPartAmount.Size = New System.Drawing.Size(129, 26)
        Me.txtPartAmount.TabIndex = 4
        Me.txtPartAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblPartAmount
        '
        Me.lblPartAmount.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblPartAmount.ForeColor = System.Drawing.Color.White
        Me.lblPartAmount.Location = New System.Drawing.Point(321, 26)
        Me.lblPartAmount.Name = "lblPartAmount"
        Me.lblPartAmount.Size = New System.Drawing.Size(95, 23)
        Me.lblPartAmount.TabIndex = 3
        Me.lblPartAmount.Text = "قيمة الجزء"
        Me.lblPartAmount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbPartMethod
        '
        Me.cmbPartMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPartMethod.FormattingEnabled = True
        Me.cmbPartMethod.Location = New System.Drawing.Point(422, 26)
        Me.cmbPartMethod.Name = "cmbPartMethod"
        Me.cmbPartMethod.Size = New System.Drawing.Size(179, 26)
        Me.cmbPartMethod.TabIndex = 2
        '
        'lblPartMethod
        '
        Me.lblPartMethod.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblPartMethod.ForeColor = System.Drawing.Color.White
        Me.lblPartMethod.Location = New System.Drawing.Point(607, 26)
        Me.lblPartMethod.Name = "lblPartMethod"
        Me.lblPartMethod.Size = New System.Drawing.Size(85, 23)
        Me.lblPartMethod.TabIndex = 1
        Me.lblPartMethod.Text = "طريقة الجزء"
        Me.lblPartMethod.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dgvParts
        '
        Me.dgvParts.AllowUserToAddRows = False
        Me.dgvParts.AllowUserToDeleteRows = False
        Me.dgvParts.AllowUserToResizeRows = False
        Me.dgvParts.BackgroundColor = System.Drawing.Color.White
        Me.dgvParts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvParts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colPartMethodCode, Me.colPartMethod, Me.colPartAmount})
        Me.dgvParts.Location = New System.Drawing.Point(16, 58)
        Me.dgvParts.MultiSelect = False
        Me.dgvParts.Name = "dgvParts"
        Me.dgvParts.ReadOnly = True
        Me.dgvParts.RowHeadersVisible = False
        Me.dgvParts.RowHeadersWidth = 51
        Me.dgvParts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvParts.Size = New System.Drawing.Size(676, 122)
        Me.dgvParts.TabIndex = 0
        '
        'colPartMethodCode
        '
        Me.colPartMethodCode.HeaderText = "Code"
        Me.colPartMethodCode.MinimumWidth = 6
        Me.colPartMethodCode.Name = "colPartMethodCode"
        Me.colPartMethodCode.ReadOnly = True
        Me.colPartMethodCode.Visible = False
        Me.colPartMethodCode.Width = 125
        '
        'colPartMethod
        '
        Me.colPartMethod.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colPartMethod.DefaultCellStyle = DataGridViewCellStyle1
        Me.colPartMethod.HeaderText = "طريقة السداد"
        Me.colPartMethod.MinimumWidth = 6
        Me.colPartMethod.Name = "colPartMethod"
        Me.colPartMethod.ReadOnly = True
        '
        'colPartAmount
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colPartAmount.DefaultCellStyle = DataGridViewCellStyle2
        Me.colPartAmount.HeaderText = "المبلغ"
        Me.colPartAmount.MinimumWidth = 6
        Me.colPartAmount.Name = "colPartAmount"
        Me.colPartAmount.ReadOnly = True
        Me.colPartAmount.Width = 160
        '
        'cmbPaymentMethod
        '
        Me.cmbPaymentMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPaymentMethod.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.cmbPaymentMethod.FormattingEnabled = True
        Me.cmbPaymentMethod.Location = New System.Drawing.Point(17, 8)
        Me.cmbPaymentMethod.Name = "cmbPaymentMethod"
        Me.cmbPaymentMethod.Size = New System.Drawing.Size(584, 27)
        Me.cmbPaymentMethod.TabIndex = 1
        '
        'lblPaymentMethod
        '
        Me.lblPaymentMethod.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblPaymentMethod.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblPaymentMethod.ForeColor = System.Drawing.Color.White
        Me.lblPaymentMethod.Location = New System.Drawing.Point(608, 9)
        Me.lblPaymentMethod.Name = "lblPaymentMethod"
        Me.lblPaymentMethod.Size = New System.Drawing.Size(116, 24)
        Me.lblPaymentMethod.TabIndex = 0
        Me.lblPaymentMethod.Text = "طريقة السداد الجديدة"
        Me.lblPaymentMethod.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.btnCancel)
        Me.pnlButtons.Controls.Add(Me.btnOk)
        Me.pnlButtons.Location = New System.Drawing.Point(12, 484)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(740, 45)
        Me.pnlButtons.TabIndex = 4
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(537, 9)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(187, 32)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "إلغاء"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.BackColor = System.Drawing.Color.LimeGreen
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOk.Location = New System.Drawing.Point(16, 9)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(187, 32)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "متابعة الحفظ"
        Me.btnOk.UseVisualStyleBackColor = False
        '
        'frmSuspendedPaymentSaveDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(758, 530)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.pnlChange)
        Me.Controls.Add(Me.pnlDeliveryOptions)
        Me.Controls.Add(Me.pnlCurrent)
        Me.Controls.Add(Me.lblTitle)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSuspendedPaymentSaveDialog"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "حفظ الفاتورة المعلقة"
        Me.pnlCurrent.ResumeLayout(False)
        Me.pnlCurrent.PerformLayout()
        Me.pnlDeliveryOptions.ResumeLayout(False)
        Me.pnlDeliveryOptions.PerformLayout()
        Me.pnlChange.ResumeLayout(False)
        Me.grpMixed.ResumeLayout(False)
        Me.grpMixed.PerformLayout()
        CType(Me.dgvParts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblTitle As Label
    Friend WithEvents pnlCurrent As Panel
    Friend WithEvents txtCurrentDue As TextBox
    Friend WithEvents lblCurrentDue As Label
    Friend WithEvents txtCurrentPaid As TextBox
    Friend WithEvents lblCurrentPaid As Label
    Friend WithEvents txtCurrentMethod As TextBox
    Friend WithEvents lblCurrentMethod As Label
    Friend WithEvents pnlChange As Panel
    Friend WithEvents grpMixed As GroupBox
    Friend WithEvents lblMixedRemaining As Label
    Friend WithEvents lblMixedTotal As Label
    Friend WithEvents btnRemovePart As Button
    Friend WithEvents btnAddPart As Button
    Friend WithEvents txtPartAmount As TextBox
    Friend WithEvents lblPartAmount As Label
    Friend WithEvents cmbPartMethod As ComboBox
    Friend WithEvents lblPartMethod As Label
    Friend WithEvents dgvParts As DataGridView
    Friend WithEvents colPartMethodCode As DataGridViewTextBoxColumn
    Friend WithEvents colPartMethod As DataGridViewTextBoxColumn
    Friend WithEvents colPartAmount As DataGridViewTextBoxColumn
    Friend WithEvents cmbPaymentMethod As ComboBox
    Friend WithEvents lblPaymentMethod As Label
    Friend WithEvents pnlDeliveryOptions As Panel
    Friend WithEvents chkPrintReceipt As CheckBox
    Friend WithEvents cmbDeliverySalesman As ComboBox
    Friend WithEvents lblDeliverySalesman As Label
    Friend WithEvents pnlButtons As Panel
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOk As Button
    Friend WithEvents chkChangePayment As CheckBox
    Friend WithEvents CheckBox1 As CheckBox
End Class

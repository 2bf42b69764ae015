<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFinanceMovement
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
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlEditor = New System.Windows.Forms.Panel()
        Me.lblSourceBalance = New System.Windows.Forms.Label()
        Me.lblDestinationBalance = New System.Windows.Forms.Label()
        Me.btnCancelEdit = New System.Windows.Forms.Button()
        Me.btnDeleteMovement = New System.Windows.Forms.Button()
        Me.btnSaveMovement = New System.Windows.Forms.Button()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.lblNotesCaption = New System.Windows.Forms.Label()
        Me.nudAmount = New System.Windows.Forms.NumericUpDown()
        Me.lblAmountCaption = New System.Windows.Forms.Label()
        Me.cmbReason = New System.Windows.Forms.ComboBox()
        Me.lblReasonCaption = New System.Windows.Forms.Label()
        Me.cmbToAccount = New System.Windows.Forms.ComboBox()
        Me.lblToAccountCaption = New System.Windows.Forms.Label()
        Me.cmbToType = New System.Windows.Forms.ComboBox()
        Me.lblToTypeCaption = New System.Windows.Forms.Label()
        Me.cmbFromAccount = New System.Windows.Forms.ComboBox()
        Me.lblFromAccountCaption = New System.Windows.Forms.Label()
        Me.cmbFromType = New System.Windows.Forms.ComboBox()
        Me.lblFromTypeCaption = New System.Windows.Forms.Label()
        Me.cmbOperation = New System.Windows.Forms.ComboBox()
        Me.lblOperationCaption = New System.Windows.Forms.Label()
        Me.pnlFilters = New System.Windows.Forms.Panel()
        Me.btnDeleteSelected = New System.Windows.Forms.Button()
        Me.btnEditSelected = New System.Windows.Forms.Button()
        Me.btnRepairLegacy = New System.Windows.Forms.Button()
        Me.rdoIndirect = New System.Windows.Forms.RadioButton()
        Me.rdoDirect = New System.Windows.Forms.RadioButton()
        Me.btnLoadMovements = New System.Windows.Forms.Button()
        Me.dtpDateTo = New System.Windows.Forms.DateTimePicker()
        Me.lblDateToCaption = New System.Windows.Forms.Label()
        Me.dtpDateFrom = New System.Windows.Forms.DateTimePicker()
        Me.lblDateFromCaption = New System.Windows.Forms.Label()
        Me.dgvMovements = New System.Windows.Forms.DataGridView()
        Me.colMovementDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOperationName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReason = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFromName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colToName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAmount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUserName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNotes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.lblFooterSummary = New System.Windows.Forms.Label()
        Me.pnlHeader.SuspendLayout()
        Me.pnlEditor.SuspendLayout()
        CType(Me.nudAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFilters.SuspendLayout()
        CType(Me.dgvMovements, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.White
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Padding = New System.Windows.Forms.Padding(16, 10, 16, 10)
        Me.pnlHeader.Size = New System.Drawing.Size(1236, 39)
        Me.pnlHeader.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(84, Byte), Integer))
        Me.lblTitle.Location = New System.Drawing.Point(16, 10)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1204, 19)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "صرف وتوريد نقدية"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlEditor
        '
        Me.pnlEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlEditor.BackColor = System.Drawing.Color.White
        Me.pnlEditor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlEditor.Controls.Add(Me.lblSourceBalance)
        Me.pnlEditor.Controls.Add(Me.lblDestinationBalance)
        Me.pnlEditor.Controls.Add(Me.btnCancelEdit)
        Me.pnlEditor.Controls.Add(Me.btnDeleteMovement)
        Me.pnlEditor.Controls.Add(Me.btnSaveMovement)
        Me.pnlEditor.Controls.Add(Me.txtNotes)
        Me.pnlEditor.Controls.Add(Me.lblNotesCaption)
        Me.pnlEditor.Controls.Add(Me.nudAmount)
        Me.pnlEditor.Controls.Add(Me.lblAmountCaption)
        Me.pnlEditor.Controls.Add(Me.cmbReason)
        Me.pnlEditor.Controls.Add(Me.lblReasonCaption)
        Me.pnlEditor.Controls.Add(Me.cmbToAccount)
        Me.pnlEditor.Controls.Add(Me.lblToAccountCaption)
        Me.pnlEditor.Controls.Add(Me.cmbToType)
        Me.pnlEditor.Controls.Add(Me.lblToTypeCaption)
        Me.pnlEditor.Controls.Add(Me.cmbFromAccount)
        Me.pnlEditor.Controls.Add(Me.lblFromAccountCaption)
        Me.pnlEditor.Controls.Add(Me.cmbFromType)
        Me.pnlEditor.Controls.Add(Me.lblFromTypeCaption)
        Me.pnlEditor.Controls.Add(Me.cmbOperation)
        Me.pnlEditor.Controls.Add(Me.lblOperationCaption)
        Me.pnlEditor.Location = New System.Drawing.Point(10, 45)
        Me.pnlEditor.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.pnlEditor.Name = "pnlEditor"
        Me.pnlEditor.Size = New System.Drawing.Size(1217, 219)
        Me.pnlEditor.TabIndex = 1
        '
        'lblSourceBalance
        '
        Me.lblSourceBalance.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSourceBalance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(73, Byte), Integer), CType(CType(95, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblSourceBalance.Location = New System.Drawing.Point(146, 8)
        Me.lblSourceBalance.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSourceBalance.Name = "lblSourceBalance"
        Me.lblSourceBalance.Size = New System.Drawing.Size(250, 24)
        Me.lblSourceBalance.TabIndex = 18
        Me.lblSourceBalance.Text = "رصيد المصدر: 0.00"
        Me.lblSourceBalance.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDestinationBalance
        '
        Me.lblDestinationBalance.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDestinationBalance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(73, Byte), Integer), CType(CType(95, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblDestinationBalance.Location = New System.Drawing.Point(143, 42)
        Me.lblDestinationBalance.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDestinationBalance.Name = "lblDestinationBalance"
        Me.lblDestinationBalance.Size = New System.Drawing.Size(250, 24)
        Me.lblDestinationBalance.TabIndex = 17
        Me.lblDestinationBalance.Text = "رصيد الجهة: 0.00"
        Me.lblDestinationBalance.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnCancelEdit
        '
        Me.btnCancelEdit.BackColor = System.Drawing.Color.Gainsboro
        Me.btnCancelEdit.FlatAppearance.BorderSize = 0
        Me.btnCancelEdit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancelEdit.ForeColor = System.Drawing.Color.Black
        Me.btnCancelEdit.Location = New System.Drawing.Point(1121, 175)
        Me.btnCancelEdit.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnCancelEdit.Name = "btnCancelEdit"
        Me.btnCancelEdit.Size = New System.Drawing.Size(70, 29)
        Me.btnCancelEdit.TabIndex = 9
        Me.btnCancelEdit.Text = "إلغاء"
        Me.btnCancelEdit.UseVisualStyleBackColor = False
        Me.btnCancelEdit.Visible = False
        '
        'btnDeleteMovement
        '
        Me.btnDeleteMovement.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(43, Byte), Integer))
        Me.btnDeleteMovement.FlatAppearance.BorderSize = 0
        Me.btnDeleteMovement.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDeleteMovement.ForeColor = System.Drawing.Color.White
        Me.btnDeleteMovement.Location = New System.Drawing.Point(1041, 175)
        Me.btnDeleteMovement.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnDeleteMovement.Name = "btnDeleteMovement"
        Me.btnDeleteMovement.Size = New System.Drawing.Size(70, 29)
        Me.btnDeleteMovement.TabIndex = 8
        Me.btnDeleteMovement.Text = "حذف"
        Me.btnDeleteMovement.UseVisualStyleBackColor = False
        Me.btnDeleteMovement.Visible = False
        '
        'btnSaveMovement
        '
        Me.btnSaveMovement.BackColor = System.Drawing.Color.FromArgb(CType(CType(36, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(185, Byte), Integer))
        Me.btnSaveMovement.FlatAppearance.BorderSize = 0
        Me.btnSaveMovement.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveMovement.ForeColor = System.Drawing.Color.White
        Me.btnSaveMovement.Location = New System.Drawing.Point(1044, 127)
        Me.btnSaveMovement.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnSaveMovement.Name = "btnSaveMovement"
        Me.btnSaveMovement.Size = New System.Drawing.Size(147, 33)
        Me.btnSaveMovement.TabIndex = 7
        Me.btnSaveMovement.Text = "حفظ الحركة"
        Me.btnSaveMovement.UseVisualStyleBackColor = False
        '
        'txtNotes
        '
        Me.txtNotes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNotes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtNotes.Location = New System.Drawing.Point(173, 127)
        Me.txtNotes.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(722, 77)
        Me.txtNotes.TabIndex = 6
        '
        'lblNotesCaption
        '
        Me.lblNotesCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(58, Byte), Integer), CType(CType(74, Byte), Integer), CType(CType(97, Byte), Integer))
        Me.lblNotesCaption.Location = New System.Drawing.Point(927, 131)
        Me.lblNotesCaption.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblNotesCaption.Name = "lblNotesCaption"
        Me.lblNotesCaption.Size = New System.Drawing.Size(78, 24)
        Me.lblNotesCaption.TabIndex = 15
        Me.lblNotesCaption.Text = "ملاحظات"
        Me.lblNotesCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'nudAmount
        '
        Me.nudAmount.DecimalPlaces = 2
        Me.nudAmount.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.nudAmount.Location = New System.Drawing.Point(964, 94)
        Me.nudAmount.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.nudAmount.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.nudAmount.Name = "nudAmount"
        Me.nudAmount.Size = New System.Drawing.Size(147, 28)
        Me.nudAmount.TabIndex = 5
        Me.nudAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudAmount.ThousandsSeparator = True
        '
        'lblAmountCaption
        '
        Me.lblAmountCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(58, Byte), Integer), CType(CType(74, Byte), Integer), CType(CType(97, Byte), Integer))
        Me.lblAmountCaption.Location = New System.Drawing.Point(1116, 94)
        Me.lblAmountCaption.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblAmountCaption.Name = "lblAmountCaption"
        Me.lblAmountCaption.Size = New System.Drawing.Size(78, 24)
        Me.lblAmountCaption.TabIndex = 13
        Me.lblAmountCaption.Text = "المبلغ"
        Me.lblAmountCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbReason
        '
        Me.cmbReason.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbReason.FormattingEnabled = True
        Me.cmbReason.Location = New System.Drawing.Point(630, 96)
        Me.cmbReason.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cmbReason.Name = "cmbReason"
        Me.cmbReason.Size = New System.Drawing.Size(218, 26)
        Me.cmbReason.TabIndex = 4
        '
        'lblReasonCaption
        '
        Me.lblReasonCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(58, Byte), Integer), CType(CType(74, Byte), Integer), CType(CType(97, Byte), Integer))
        Me.lblReasonCaption.Location = New System.Drawing.Point(842, 95)
        Me.lblReasonCaption.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblReasonCaption.Name = "lblReasonCaption"
        Me.lblReasonCaption.Size = New System.Drawing.Size(78, 24)
        Me.lblReasonCaption.TabIndex = 11
        Me.lblReasonCaption.Text = "السبب"
        Me.lblReasonCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbToAccount
        '
        Me.cmbToAccount.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbToAccount.FormattingEnabled = True
        Me.cmbToAccount.Location = New System.Drawing.Point(401, 43)
        Me.cmbToAccount.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cmbToAccount.Name = "cmbToAccount"
        Me.cmbToAccount.Size = New System.Drawing.Size(204, 26)
        Me.cmbToAccount.TabIndex = 3
        '
        'lblToAccountCaption
        '
        Me.lblToAccountCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(58, Byte), Integer), CType(CType(74, Byte), Integer), CType(CType(97, Byte), Integer))
        Me.lblToAccountCaption.Location = New System.Drawing.Point(602, 44)
        Me.lblToAccountCaption.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblToAccountCaption.Name = "lblToAccountCaption"
        Me.lblToAccountCaption.Size = New System.Drawing.Size(78, 24)
        Me.lblToAccountCaption.TabIndex = 9
        Me.lblToAccountCaption.Text = "إلى الحساب"
        Me.lblToAccountCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbToType
        '
        Me.cmbToType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbToType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbToType.FormattingEnabled = True
        Me.cmbToType.Location = New System.Drawing.Point(684, 44)
        Me.cmbToType.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cmbToType.Name = "cmbToType"
        Me.cmbToType.Size = New System.Drawing.Size(148, 26)
        Me.cmbToType.TabIndex = 2
        '
        'lblToTypeCaption
        '
        Me.lblToTypeCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(58, Byte), Integer), CType(CType(74, Byte), Integer), CType(CType(97, Byte), Integer))
        Me.lblToTypeCaption.Location = New System.Drawing.Point(842, 44)
        Me.lblToTypeCaption.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblToTypeCaption.Name = "lblToTypeCaption"
        Me.lblToTypeCaption.Size = New System.Drawing.Size(78, 24)
        Me.lblToTypeCaption.TabIndex = 7
        Me.lblToTypeCaption.Text = "إلى النوع"
        Me.lblToTypeCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbFromAccount
        '
        Me.cmbFromAccount.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbFromAccount.FormattingEnabled = True
        Me.cmbFromAccount.Location = New System.Drawing.Point(401, 6)
        Me.cmbFromAccount.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cmbFromAccount.Name = "cmbFromAccount"
        Me.cmbFromAccount.Size = New System.Drawing.Size(204, 26)
        Me.cmbFromAccount.TabIndex = 2
        '
        'lblFromAccountCaption
        '
        Me.lblFromAccountCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(58, Byte), Integer), CType(CType(74, Byte), Integer), CType(CType(97, Byte), Integer))
        Me.lblFromAccountCaption.Location = New System.Drawing.Point(599, 6)
        Me.lblFromAccountCaption.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFromAccountCaption.Name = "lblFromAccountCaption"
        Me.lblFromAccountCaption.Size = New System.Drawing.Size(78, 24)
        Me.lblFromAccountCaption.TabIndex = 5
        Me.lblFromAccountCaption.Text = "من الحساب"
        Me.lblFromAccountCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbFromType
        '
        Me.cmbFromType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFromType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbFromType.FormattingEnabled = True
        Me.cmbFromType.Location = New System.Drawing.Point(684, 7)
        Me.cmbFromType.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cmbFromType.Name = "cmbFromType"
        Me.cmbFromType.Size = New System.Drawing.Size(148, 26)
        Me.cmbFromType.TabIndex = 1
        '
        'lblFromTypeCaption
        '
        Me.lblFromTypeCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(58, Byte), Integer), CType(CType(74, Byte), Integer), CType(CType(97, Byte), Integer))
        Me.lblFromTypeCaption.Location = New System.Drawing.Point(842, 7)
        Me.lblFromTypeCaption.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFromTypeCaption.Name = "lblFromTypeCaption"
        Me.lblFromTypeCaption.Size = New System.Drawing.Size(78, 24)
        Me.lblFromTypeCaption.TabIndex = 3
        Me.lblFromTypeCaption.Text = "من النوع"
        Me.lblFromTypeCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbOperation
        '
        Me.cmbOperation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperation.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbOperation.FormattingEnabled = True
        Me.cmbOperation.Items.AddRange(New Object() {"صرف", "توريد"})
        Me.cmbOperation.Location = New System.Drawing.Point(964, 10)
        Me.cmbOperation.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cmbOperation.Name = "cmbOperation"
        Me.cmbOperation.Size = New System.Drawing.Size(148, 26)
        Me.cmbOperation.TabIndex = 0
        '
        'lblOperationCaption
        '
        Me.lblOperationCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(58, Byte), Integer), CType(CType(74, Byte), Integer), CType(CType(97, Byte), Integer))
        Me.lblOperationCaption.Location = New System.Drawing.Point(1116, 9)
        Me.lblOperationCaption.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblOperationCaption.Name = "lblOperationCaption"
        Me.lblOperationCaption.Size = New System.Drawing.Size(78, 24)
        Me.lblOperationCaption.TabIndex = 0
        Me.lblOperationCaption.Text = "العملية"
        Me.lblOperationCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlFilters
        '
        Me.pnlFilters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFilters.BackColor = System.Drawing.Color.Transparent
        Me.pnlFilters.Controls.Add(Me.btnDeleteSelected)
        Me.pnlFilters.Controls.Add(Me.btnEditSelected)
        Me.pnlFilters.Controls.Add(Me.btnRepairLegacy)
        Me.pnlFilters.Controls.Add(Me.rdoIndirect)
        Me.pnlFilters.Controls.Add(Me.rdoDirect)
        Me.pnlFilters.Controls.Add(Me.btnLoadMovements)
        Me.pnlFilters.Controls.Add(Me.dtpDateTo)
        Me.pnlFilters.Controls.Add(Me.lblDateToCaption)
        Me.pnlFilters.Controls.Add(Me.dtpDateFrom)
        Me.pnlFilters.Controls.Add(Me.lblDateFromCaption)
        Me.pnlFilters.Location = New System.Drawing.Point(10, 268)
        Me.pnlFilters.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.pnlFilters.Name = "pnlFilters"
        Me.pnlFilters.Size = New System.Drawing.Size(1217, 45)
        Me.pnlFilters.TabIndex = 2
        '
        'btnDeleteSelected
        '
        Me.btnDeleteSelected.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(43, Byte), Integer))
        Me.btnDeleteSelected.FlatAppearance.BorderSize = 0
        Me.btnDeleteSelected.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDeleteSelected.ForeColor = System.Drawing.Color.White
        Me.btnDeleteSelected.Location = New System.Drawing.Point(11, 9)
        Me.btnDeleteSelected.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnDeleteSelected.Name = "btnDeleteSelected"
        Me.btnDeleteSelected.Size = New System.Drawing.Size(59, 29)
        Me.btnDeleteSelected.TabIndex = 6
        Me.btnDeleteSelected.Text = "حذف"
        Me.btnDeleteSelected.UseVisualStyleBackColor = False
        '
        'btnEditSelected
        '
        Me.btnEditSelected.BackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.btnEditSelected.FlatAppearance.BorderSize = 0
        Me.btnEditSelected.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEditSelected.ForeColor = System.Drawing.Color.White
        Me.btnEditSelected.Location = New System.Drawing.Point(74, 9)
        Me.btnEditSelected.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnEditSelected.Name = "btnEditSelected"
        Me.btnEditSelected.Size = New System.Drawing.Size(59, 29)
        Me.btnEditSelected.TabIndex = 5
        Me.btnEditSelected.Text = "تعديل"
        Me.btnEditSelected.UseVisualStyleBackColor = False
        '
        'btnRepairLegacy
        '
        Me.btnRepairLegacy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRepairLegacy.BackColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(123, Byte), Integer), CType(CType(67, Byte), Integer))
        Me.btnRepairLegacy.FlatAppearance.BorderSize = 0
        Me.btnRepairLegacy.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRepairLegacy.ForeColor = System.Drawing.Color.White
        Me.btnRepairLegacy.Location = New System.Drawing.Point(937, 9)
        Me.btnRepairLegacy.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnRepairLegacy.Name = "btnRepairLegacy"
        Me.btnRepairLegacy.Size = New System.Drawing.Size(133, 29)
        Me.btnRepairLegacy.TabIndex = 7
        Me.btnRepairLegacy.Text = "فحص القديم وإصلاحه"
        Me.btnRepairLegacy.UseVisualStyleBackColor = False
        '
        'rdoIndirect
        '
        Me.rdoIndirect.AutoSize = True
        Me.rdoIndirect.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoIndirect.Location = New System.Drawing.Point(261, 12)
        Me.rdoIndirect.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.rdoIndirect.Name = "rdoIndirect"
        Me.rdoIndirect.Size = New System.Drawing.Size(136, 20)
        Me.rdoIndirect.TabIndex = 4
        Me.rdoIndirect.Text = "حركة غير مباشرة"
        Me.rdoIndirect.UseVisualStyleBackColor = True
        '
        'rdoDirect
        '
        Me.rdoDirect.AutoSize = True
        Me.rdoDirect.Checked = True
        Me.rdoDirect.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoDirect.Location = New System.Drawing.Point(143, 12)
        Me.rdoDirect.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.rdoDirect.Name = "rdoDirect"
        Me.rdoDirect.Size = New System.Drawing.Size(111, 20)
        Me.rdoDirect.TabIndex = 3
        Me.rdoDirect.TabStop = True
        Me.rdoDirect.Text = "حركة مباشرة"
        Me.rdoDirect.UseVisualStyleBackColor = True
        '
        'btnLoadMovements
        '
        Me.btnLoadMovements.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLoadMovements.BackColor = System.Drawing.Color.FromArgb(CType(CType(36, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(185, Byte), Integer))
        Me.btnLoadMovements.FlatAppearance.BorderSize = 0
        Me.btnLoadMovements.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLoadMovements.ForeColor = System.Drawing.Color.White
        Me.btnLoadMovements.Location = New System.Drawing.Point(1074, 9)
        Me.btnLoadMovements.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnLoadMovements.Name = "btnLoadMovements"
        Me.btnLoadMovements.Size = New System.Drawing.Size(133, 29)
        Me.btnLoadMovements.TabIndex = 2
        Me.btnLoadMovements.Text = "عرض الحركات"
        Me.btnLoadMovements.UseVisualStyleBackColor = False
        '
        'dtpDateTo
        '
        Me.dtpDateTo.CustomFormat = "yyyy/MM/dd hh:mm:ss tt"
        Me.dtpDateTo.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDateTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateTo.Location = New System.Drawing.Point(415, 12)
        Me.dtpDateTo.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.dtpDateTo.Name = "dtpDateTo"
        Me.dtpDateTo.Size = New System.Drawing.Size(215, 23)
        Me.dtpDateTo.TabIndex = 1
        '
        'lblDateToCaption
        '
        Me.lblDateToCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(58, Byte), Integer), CType(CType(74, Byte), Integer), CType(CType(97, Byte), Integer))
        Me.lblDateToCaption.Location = New System.Drawing.Point(634, 10)
        Me.lblDateToCaption.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDateToCaption.Name = "lblDateToCaption"
        Me.lblDateToCaption.Size = New System.Drawing.Size(33, 24)
        Me.lblDateToCaption.TabIndex = 3
        Me.lblDateToCaption.Text = "إلى"
        Me.lblDateToCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateFrom
        '
        Me.dtpDateFrom.CustomFormat = "yyyy/MM/dd hh:mm:ss tt"
        Me.dtpDateFrom.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateFrom.Location = New System.Drawing.Point(671, 12)
        Me.dtpDateFrom.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.dtpDateFrom.Name = "dtpDateFrom"
        Me.dtpDateFrom.Size = New System.Drawing.Size(225, 23)
        Me.dtpDateFrom.TabIndex = 0
        '
        'lblDateFromCaption
        '
        Me.lblDateFromCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(58, Byte), Integer), CType(CType(74, Byte), Integer), CType(CType(97, Byte), Integer))
        Me.lblDateFromCaption.Location = New System.Drawing.Point(900, 11)
        Me.lblDateFromCaption.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDateFromCaption.Name = "lblDateFromCaption"
        Me.lblDateFromCaption.Size = New System.Drawing.Size(33, 24)
        Me.lblDateFromCaption.TabIndex = 1
        Me.lblDateFromCaption.Text = "من"
        Me.lblDateFromCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dgvMovements
        '
        Me.dgvMovements.AllowUserToAddRows = False
        Me.dgvMovements.AllowUserToDeleteRows = False
        Me.dgvMovements.AllowUserToResizeRows = False
        Me.dgvMovements.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvMovements.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvMovements.BackgroundColor = System.Drawing.Color.White
        Me.dgvMovements.ColumnHeadersHeight = 34
        Me.dgvMovements.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvMovements.EnableHeadersVisualStyles = False
        Me.dgvMovements.Location = New System.Drawing.Point(10, 318)
        Me.dgvMovements.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.dgvMovements.MultiSelect = False
        Me.dgvMovements.Name = "dgvMovements"
        Me.dgvMovements.ReadOnly = True
        Me.dgvMovements.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvMovements.RowHeadersVisible = False
        Me.dgvMovements.RowHeadersWidth = 51
        Me.dgvMovements.RowTemplate.Height = 28
        Me.dgvMovements.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvMovements.Size = New System.Drawing.Size(1217, 265)
        Me.dgvMovements.TabIndex = 3
        '
        'colMovementDate
        '
        Me.colMovementDate.DataPropertyName = "MovementDate"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colMovementDate.DefaultCellStyle = DataGridViewCellStyle4
        Me.colMovementDate.FillWeight = 80.0!
        Me.colMovementDate.HeaderText = "التاريخ"
        Me.colMovementDate.MinimumWidth = 6
        Me.colMovementDate.Name = "colMovementDate"
        Me.colMovementDate.ReadOnly = True
        Me.colMovementDate.Width = 125
        '
        'colOperationName
        '
        Me.colOperationName.DataPropertyName = "OperationName"
        Me.colOperationName.FillWeight = 70.0!
        Me.colOperationName.HeaderText = "العملية"
        Me.colOperationName.MinimumWidth = 6
        Me.colOperationName.Name = "colOperationName"
        Me.colOperationName.ReadOnly = True
        Me.colOperationName.Width = 125
        '
        'colReason
        '
        Me.colReason.DataPropertyName = "Reason"
        Me.colReason.FillWeight = 120.0!
        Me.colReason.HeaderText = "السبب"
        Me.colReason.MinimumWidth = 6
        Me.colReason.Name = "colReason"
        Me.colReason.ReadOnly = True
        Me.colReason.Width = 125
        '
        'colFromName
        '
        Me.colFromName.DataPropertyName = "FromName"
        Me.colFromName.FillWeight = 110.0!
        Me.colFromName.HeaderText = "من"
        Me.colFromName.MinimumWidth = 6
        Me.colFromName.Name = "colFromName"
        Me.colFromName.ReadOnly = True
        Me.colFromName.Width = 125
        '
        'colToName
        '
        Me.colToName.DataPropertyName = "ToName"
        Me.colToName.FillWeight = 110.0!
        Me.colToName.HeaderText = "إلى"
        Me.colToName.MinimumWidth = 6
        Me.colToName.Name = "colToName"
        Me.colToName.ReadOnly = True
        Me.colToName.Width = 125
        '
        'colAmount
        '
        Me.colAmount.DataPropertyName = "Amount"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colAmount.DefaultCellStyle = DataGridViewCellStyle5
        Me.colAmount.FillWeight = 80.0!
        Me.colAmount.HeaderText = "المبلغ"
        Me.colAmount.MinimumWidth = 6
        Me.colAmount.Name = "colAmount"
        Me.colAmount.ReadOnly = True
        Me.colAmount.Width = 125
        '
        'colUserName
        '
        Me.colUserName.DataPropertyName = "UserName"
        Me.colUserName.FillWeight = 95.0!
        Me.colUserName.HeaderText = "المستخدم"
        Me.colUserName.MinimumWidth = 6
        Me.colUserName.Name = "colUserName"
        Me.colUserName.ReadOnly = True
        Me.colUserName.Width = 125
        '
        'colNotes
        '
        Me.colNotes.DataPropertyName = "Notes"
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colNotes.DefaultCellStyle = DataGridViewCellStyle6
        Me.colNotes.FillWeight = 140.0!
        Me.colNotes.HeaderText = "ملاحظات"
        Me.colNotes.MinimumWidth = 6
        Me.colNotes.Name = "colNotes"
        Me.colNotes.ReadOnly = True
        Me.colNotes.Width = 125
        '
        'pnlFooter
        '
        Me.pnlFooter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFooter.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.pnlFooter.Controls.Add(Me.lblFooterSummary)
        Me.pnlFooter.Location = New System.Drawing.Point(10, 588)
        Me.pnlFooter.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.pnlFooter.Size = New System.Drawing.Size(1217, 34)
        Me.pnlFooter.TabIndex = 4
        '
        'lblFooterSummary
        '
        Me.lblFooterSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFooterSummary.ForeColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(84, Byte), Integer))
        Me.lblFooterSummary.Location = New System.Drawing.Point(10, 0)
        Me.lblFooterSummary.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFooterSummary.Name = "lblFooterSummary"
        Me.lblFooterSummary.Size = New System.Drawing.Size(1197, 34)
        Me.lblFooterSummary.TabIndex = 0
        Me.lblFooterSummary.Text = "خلال فترة: 0.00 | إجمالي المبالغ: 0.00 | عدد الحركات: 0"
        Me.lblFooterSummary.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmFinanceMovement
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1236, 633)
        Me.Controls.Add(Me.pnlFooter)
        Me.Controls.Add(Me.dgvMovements)
        Me.Controls.Add(Me.pnlFilters)
        Me.Controls.Add(Me.pnlEditor)
        Me.Controls.Add(Me.pnlHeader)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.MinimumSize = New System.Drawing.Size(985, 658)
        Me.Name = "frmFinanceMovement"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "صرف وتوريد نقدية"
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlEditor.ResumeLayout(False)
        Me.pnlEditor.PerformLayout()
        CType(Me.nudAmount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFilters.ResumeLayout(False)
        Me.pnlFilters.PerformLayout()
        CType(Me.dgvMovements, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlHeader As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents pnlEditor As Panel
    Friend WithEvents lblSourceBalance As Label
    Friend WithEvents lblDestinationBalance As Label
    Friend WithEvents btnCancelEdit As Button
    Friend WithEvents btnDeleteMovement As Button
    Friend WithEvents btnSaveMovement As Button
    Friend WithEvents txtNotes As TextBox
    Friend WithEvents lblNotesCaption As Label
    Friend WithEvents nudAmount As NumericUpDown
    Friend WithEvents lblAmountCaption As Label
    Friend WithEvents cmbReason As ComboBox
    Friend WithEvents lblReasonCaption As Label
    Friend WithEvents cmbToAccount As ComboBox
    Friend WithEvents lblToAccountCaption As Label
    Friend WithEvents cmbToType As ComboBox
    Friend WithEvents lblToTypeCaption As Label
    Friend WithEvents cmbFromAccount As ComboBox
    Friend WithEvents lblFromAccountCaption As Label
    Friend WithEvents cmbFromType As ComboBox
    Friend WithEvents lblFromTypeCaption As Label
    Friend WithEvents cmbOperation As ComboBox
    Friend WithEvents lblOperationCaption As Label
    Friend WithEvents pnlFilters As Panel
    Friend WithEvents rdoIndirect As RadioButton
    Friend WithEvents rdoDirect As RadioButton
    Friend WithEvents btnDeleteSelected As Button
    Friend WithEvents btnEditSelected As Button
    Friend WithEvents btnRepairLegacy As Button
    Friend WithEvents btnLoadMovements As Button
    Friend WithEvents dtpDateTo As DateTimePicker
    Friend WithEvents lblDateToCaption As Label
    Friend WithEvents dtpDateFrom As DateTimePicker
    Friend WithEvents lblDateFromCaption As Label
    Friend WithEvents dgvMovements As DataGridView
    Friend WithEvents pnlFooter As Panel
    Friend WithEvents lblFooterSummary As Label
    Friend WithEvents colMovementDate As DataGridViewTextBoxColumn
    Friend WithEvents colOperationName As DataGridViewTextBoxColumn
    Friend WithEvents colReason As DataGridViewTextBoxColumn
    Friend WithEvents colFromName As DataGridViewTextBoxColumn
    Friend WithEvents colToName As DataGridViewTextBoxColumn
    Friend WithEvents colAmount As DataGridViewTextBoxColumn
    Friend WithEvents colUserName As DataGridViewTextBoxColumn
    Friend WithEvents colNotes As DataGridViewTextBoxColumn
End Class

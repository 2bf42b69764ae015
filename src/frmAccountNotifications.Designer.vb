<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccountNotifications
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlFilters = New System.Windows.Forms.Panel()
        Me.chkSafe = New System.Windows.Forms.CheckBox()
        Me.chkPosPoint = New System.Windows.Forms.CheckBox()
        Me.chkEmployee = New System.Windows.Forms.CheckBox()
        Me.chkCustomer = New System.Windows.Forms.CheckBox()
        Me.chkSupplier = New System.Windows.Forms.CheckBox()
        Me.chkDeduction = New System.Windows.Forms.CheckBox()
        Me.chkAddition = New System.Windows.Forms.CheckBox()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.lblSearchCaption = New System.Windows.Forms.Label()
        Me.dtpDateTo = New System.Windows.Forms.DateTimePicker()
        Me.lblDateToCaption = New System.Windows.Forms.Label()
        Me.dtpDateFrom = New System.Windows.Forms.DateTimePicker()
        Me.lblDateFromCaption = New System.Windows.Forms.Label()
        Me.dgvNotifications = New System.Windows.Forms.DataGridView()
        Me.colCreatedAt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOperationName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTargetTypeName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEntityCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEntityName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAmount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReason = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUserName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNotes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.lblCountCaption = New System.Windows.Forms.Label()
        Me.lblCountValue = New System.Windows.Forms.Label()
        Me.lblAdditionCaption = New System.Windows.Forms.Label()
        Me.lblAdditionValue = New System.Windows.Forms.Label()
        Me.lblDeductionCaption = New System.Windows.Forms.Label()
        Me.lblDeductionValue = New System.Windows.Forms.Label()
        Me.btnRepairOld = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.pnlHeader.SuspendLayout()
        Me.pnlFilters.SuspendLayout()
        CType(Me.dgvNotifications, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.White
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(1231, 48)
        Me.pnlHeader.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(84, Byte), Integer))
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1231, 48)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "إشعارات الحسابات"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlFilters
        '
        Me.pnlFilters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFilters.BackColor = System.Drawing.Color.White
        Me.pnlFilters.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFilters.Controls.Add(Me.chkSafe)
        Me.pnlFilters.Controls.Add(Me.chkPosPoint)
        Me.pnlFilters.Controls.Add(Me.chkEmployee)
        Me.pnlFilters.Controls.Add(Me.chkCustomer)
        Me.pnlFilters.Controls.Add(Me.chkSupplier)
        Me.pnlFilters.Controls.Add(Me.chkDeduction)
        Me.pnlFilters.Controls.Add(Me.chkAddition)
        Me.pnlFilters.Controls.Add(Me.btnSearch)
        Me.pnlFilters.Controls.Add(Me.txtSearch)
        Me.pnlFilters.Controls.Add(Me.lblSearchCaption)
        Me.pnlFilters.Controls.Add(Me.dtpDateTo)
        Me.pnlFilters.Controls.Add(Me.lblDateToCaption)
        Me.pnlFilters.Controls.Add(Me.dtpDateFrom)
        Me.pnlFilters.Controls.Add(Me.lblDateFromCaption)
        Me.pnlFilters.Location = New System.Drawing.Point(12, 57)
        Me.pnlFilters.Name = "pnlFilters"
        Me.pnlFilters.Size = New System.Drawing.Size(1207, 101)
        Me.pnlFilters.TabIndex = 1
        '
        'chkSafe
        '
        Me.chkSafe.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSafe.AutoSize = True
        Me.chkSafe.Location = New System.Drawing.Point(915, 63)
        Me.chkSafe.Name = "chkSafe"
        Me.chkSafe.Size = New System.Drawing.Size(82, 25)
        Me.chkSafe.TabIndex = 11
        Me.chkSafe.Text = "الخزائن"
        Me.chkSafe.UseVisualStyleBackColor = True
        '
        'chkPosPoint
        '
        Me.chkPosPoint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkPosPoint.AutoSize = True
        Me.chkPosPoint.Location = New System.Drawing.Point(999, 63)
        Me.chkPosPoint.Name = "chkPosPoint"
        Me.chkPosPoint.Size = New System.Drawing.Size(98, 25)
        Me.chkPosPoint.TabIndex = 10
        Me.chkPosPoint.Text = "نقاط البيع"
        Me.chkPosPoint.UseVisualStyleBackColor = True
        '
        'chkEmployee
        '
        Me.chkEmployee.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkEmployee.AutoSize = True
        Me.chkEmployee.Location = New System.Drawing.Point(1103, 63)
        Me.chkEmployee.Name = "chkEmployee"
        Me.chkEmployee.Size = New System.Drawing.Size(88, 25)
        Me.chkEmployee.TabIndex = 9
        Me.chkEmployee.Text = "موظفين"
        Me.chkEmployee.UseVisualStyleBackColor = True
        '
        'chkCustomer
        '
        Me.chkCustomer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkCustomer.AutoSize = True
        Me.chkCustomer.Location = New System.Drawing.Point(752, 63)
        Me.chkCustomer.Name = "chkCustomer"
        Me.chkCustomer.Size = New System.Drawing.Size(70, 25)
        Me.chkCustomer.TabIndex = 12
        Me.chkCustomer.Text = "عملاء"
        Me.chkCustomer.UseVisualStyleBackColor = True
        '
        'chkSupplier
        '
        Me.chkSupplier.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSupplier.AutoSize = True
        Me.chkSupplier.Location = New System.Drawing.Point(828, 63)
        Me.chkSupplier.Name = "chkSupplier"
        Me.chkSupplier.Size = New System.Drawing.Size(81, 25)
        Me.chkSupplier.TabIndex = 13
        Me.chkSupplier.Text = "موردين"
        Me.chkSupplier.UseVisualStyleBackColor = True
        '
        'chkDeduction
        '
        Me.chkDeduction.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkDeduction.AutoSize = True
        Me.chkDeduction.Location = New System.Drawing.Point(601, 63)
        Me.chkDeduction.Name = "chkDeduction"
        Me.chkDeduction.Size = New System.Drawing.Size(68, 25)
        Me.chkDeduction.TabIndex = 14
        Me.chkDeduction.Text = "خصم"
        Me.chkDeduction.UseVisualStyleBackColor = True
        '
        'chkAddition
        '
        Me.chkAddition.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAddition.AutoSize = True
        Me.chkAddition.Location = New System.Drawing.Point(675, 63)
        Me.chkAddition.Name = "chkAddition"
        Me.chkAddition.Size = New System.Drawing.Size(71, 25)
        Me.chkAddition.TabIndex = 15
        Me.chkAddition.Text = "إضافة"
        Me.chkAddition.UseVisualStyleBackColor = True
        '
        'btnSearch
        '
        Me.btnSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(36, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(185, Byte), Integer))
        Me.btnSearch.FlatAppearance.BorderSize = 0
        Me.btnSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSearch.ForeColor = System.Drawing.Color.White
        Me.btnSearch.Location = New System.Drawing.Point(18, 55)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(125, 30)
        Me.btnSearch.TabIndex = 7
        Me.btnSearch.Text = "بحث"
        Me.btnSearch.UseVisualStyleBackColor = False
        '
        'txtSearch
        '
        Me.txtSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSearch.Location = New System.Drawing.Point(18, 17)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.txtSearch.Size = New System.Drawing.Size(588, 27)
        Me.txtSearch.TabIndex = 6
        '
        'lblSearchCaption
        '
        Me.lblSearchCaption.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSearchCaption.Location = New System.Drawing.Point(601, 15)
        Me.lblSearchCaption.Name = "lblSearchCaption"
        Me.lblSearchCaption.Size = New System.Drawing.Size(93, 28)
        Me.lblSearchCaption.TabIndex = 5
        Me.lblSearchCaption.Text = "بحث"
        Me.lblSearchCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateTo
        '
        Me.dtpDateTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpDateTo.CustomFormat = "dd/MM/yyyy"
        Me.dtpDateTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateTo.Location = New System.Drawing.Point(712, 17)
        Me.dtpDateTo.Name = "dtpDateTo"
        Me.dtpDateTo.RightToLeftLayout = True
        Me.dtpDateTo.Size = New System.Drawing.Size(152, 27)
        Me.dtpDateTo.TabIndex = 4
        '
        'lblDateToCaption
        '
        Me.lblDateToCaption.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDateToCaption.Location = New System.Drawing.Point(870, 15)
        Me.lblDateToCaption.Name = "lblDateToCaption"
        Me.lblDateToCaption.Size = New System.Drawing.Size(60, 28)
        Me.lblDateToCaption.TabIndex = 3
        Me.lblDateToCaption.Text = "إلى"
        Me.lblDateToCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateFrom
        '
        Me.dtpDateFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpDateFrom.CustomFormat = "dd/MM/yyyy"
        Me.dtpDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateFrom.Location = New System.Drawing.Point(936, 17)
        Me.dtpDateFrom.Name = "dtpDateFrom"
        Me.dtpDateFrom.RightToLeftLayout = True
        Me.dtpDateFrom.Size = New System.Drawing.Size(152, 27)
        Me.dtpDateFrom.TabIndex = 2
        '
        'lblDateFromCaption
        '
        Me.lblDateFromCaption.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDateFromCaption.Location = New System.Drawing.Point(1094, 15)
        Me.lblDateFromCaption.Name = "lblDateFromCaption"
        Me.lblDateFromCaption.Size = New System.Drawing.Size(93, 28)
        Me.lblDateFromCaption.TabIndex = 1
        Me.lblDateFromCaption.Text = "من"
        Me.lblDateFromCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dgvNotifications
        '
        Me.dgvNotifications.AllowUserToAddRows = False
        Me.dgvNotifications.AllowUserToDeleteRows = False
        Me.dgvNotifications.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvNotifications.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvNotifications.BackgroundColor = System.Drawing.Color.White
        Me.dgvNotifications.ColumnHeadersHeight = 32
        Me.dgvNotifications.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvNotifications.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCreatedAt, Me.colOperationName, Me.colTargetTypeName, Me.colEntityCode, Me.colEntityName, Me.colAmount, Me.colReason, Me.colUserName, Me.colNotes})
        Me.dgvNotifications.Location = New System.Drawing.Point(12, 173)
        Me.dgvNotifications.MultiSelect = False
        Me.dgvNotifications.Name = "dgvNotifications"
        Me.dgvNotifications.ReadOnly = True
        Me.dgvNotifications.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvNotifications.RowHeadersVisible = False
        Me.dgvNotifications.RowHeadersWidth = 51
        Me.dgvNotifications.RowTemplate.Height = 28
        Me.dgvNotifications.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvNotifications.Size = New System.Drawing.Size(1207, 497)
        Me.dgvNotifications.TabIndex = 2
        '
        'colCreatedAt
        '
        Me.colCreatedAt.DataPropertyName = "CreatedAt"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colCreatedAt.DefaultCellStyle = DataGridViewCellStyle1
        Me.colCreatedAt.FillWeight = 120.0!
        Me.colCreatedAt.HeaderText = "التاريخ والوقت"
        Me.colCreatedAt.MinimumWidth = 6
        Me.colCreatedAt.Name = "colCreatedAt"
        Me.colCreatedAt.ReadOnly = True
        '
        'colOperationName
        '
        Me.colOperationName.DataPropertyName = "OperationName"
        Me.colOperationName.FillWeight = 70.0!
        Me.colOperationName.HeaderText = "النوع"
        Me.colOperationName.MinimumWidth = 6
        Me.colOperationName.Name = "colOperationName"
        Me.colOperationName.ReadOnly = True
        '
        'colTargetTypeName
        '
        Me.colTargetTypeName.DataPropertyName = "TargetTypeName"
        Me.colTargetTypeName.FillWeight = 85.0!
        Me.colTargetTypeName.HeaderText = "إلى"
        Me.colTargetTypeName.MinimumWidth = 6
        Me.colTargetTypeName.Name = "colTargetTypeName"
        Me.colTargetTypeName.ReadOnly = True
        '
        'colEntityCode
        '
        Me.colEntityCode.DataPropertyName = "EntityCode"
        Me.colEntityCode.FillWeight = 75.0!
        Me.colEntityCode.HeaderText = "الكود"
        Me.colEntityCode.MinimumWidth = 6
        Me.colEntityCode.Name = "colEntityCode"
        Me.colEntityCode.ReadOnly = True
        '
        'colEntityName
        '
        Me.colEntityName.DataPropertyName = "EntityName"
        Me.colEntityName.FillWeight = 140.0!
        Me.colEntityName.HeaderText = "الاسم"
        Me.colEntityName.MinimumWidth = 6
        Me.colEntityName.Name = "colEntityName"
        Me.colEntityName.ReadOnly = True
        '
        'colAmount
        '
        Me.colAmount.DataPropertyName = "Amount"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colAmount.DefaultCellStyle = DataGridViewCellStyle2
        Me.colAmount.FillWeight = 80.0!
        Me.colAmount.HeaderText = "القيمة"
        Me.colAmount.MinimumWidth = 6
        Me.colAmount.Name = "colAmount"
        Me.colAmount.ReadOnly = True
        '
        'colReason
        '
        Me.colReason.DataPropertyName = "Reason"
        Me.colReason.FillWeight = 110.0!
        Me.colReason.HeaderText = "السبب"
        Me.colReason.MinimumWidth = 6
        Me.colReason.Name = "colReason"
        Me.colReason.ReadOnly = True
        '
        'colUserName
        '
        Me.colUserName.DataPropertyName = "UserName"
        Me.colUserName.FillWeight = 90.0!
        Me.colUserName.HeaderText = "المستخدم"
        Me.colUserName.MinimumWidth = 6
        Me.colUserName.Name = "colUserName"
        Me.colUserName.ReadOnly = True
        '
        'colNotes
        '
        Me.colNotes.DataPropertyName = "Notes"
        Me.colNotes.FillWeight = 150.0!
        Me.colNotes.HeaderText = "ملاحظات"
        Me.colNotes.MinimumWidth = 6
        Me.colNotes.Name = "colNotes"
        Me.colNotes.ReadOnly = True
        '
        'pnlFooter
        '
        Me.pnlFooter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFooter.BackColor = System.Drawing.Color.White
        Me.pnlFooter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFooter.Controls.Add(Me.lblCountCaption)
        Me.pnlFooter.Controls.Add(Me.lblCountValue)
        Me.pnlFooter.Controls.Add(Me.lblAdditionCaption)
        Me.pnlFooter.Controls.Add(Me.lblAdditionValue)
        Me.pnlFooter.Controls.Add(Me.lblDeductionCaption)
        Me.pnlFooter.Controls.Add(Me.lblDeductionValue)
        Me.pnlFooter.Controls.Add(Me.btnRepairOld)
        Me.pnlFooter.Controls.Add(Me.btnAdd)
        Me.pnlFooter.Controls.Add(Me.btnClose)
        Me.pnlFooter.Location = New System.Drawing.Point(12, 681)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Size = New System.Drawing.Size(1207, 58)
        Me.pnlFooter.TabIndex = 3
        '
        'lblCountCaption
        '
        Me.lblCountCaption.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCountCaption.Location = New System.Drawing.Point(1081, 15)
        Me.lblCountCaption.Name = "lblCountCaption"
        Me.lblCountCaption.Size = New System.Drawing.Size(70, 24)
        Me.lblCountCaption.TabIndex = 0
        Me.lblCountCaption.Text = "عدد الحركات"
        Me.lblCountCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCountValue
        '
        Me.lblCountValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCountValue.ForeColor = System.Drawing.Color.FromArgb(CType(CType(38, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(185, Byte), Integer))
        Me.lblCountValue.Location = New System.Drawing.Point(998, 15)
        Me.lblCountValue.Name = "lblCountValue"
        Me.lblCountValue.Size = New System.Drawing.Size(77, 24)
        Me.lblCountValue.TabIndex = 1
        Me.lblCountValue.Text = "0"
        Me.lblCountValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblAdditionCaption
        '
        Me.lblAdditionCaption.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAdditionCaption.Location = New System.Drawing.Point(838, 15)
        Me.lblAdditionCaption.Name = "lblAdditionCaption"
        Me.lblAdditionCaption.Size = New System.Drawing.Size(86, 24)
        Me.lblAdditionCaption.TabIndex = 2
        Me.lblAdditionCaption.Text = "إجمالي الإضافة"
        Me.lblAdditionCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblAdditionValue
        '
        Me.lblAdditionValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAdditionValue.ForeColor = System.Drawing.Color.ForestGreen
        Me.lblAdditionValue.Location = New System.Drawing.Point(731, 15)
        Me.lblAdditionValue.Name = "lblAdditionValue"
        Me.lblAdditionValue.Size = New System.Drawing.Size(101, 24)
        Me.lblAdditionValue.TabIndex = 3
        Me.lblAdditionValue.Text = "0.00"
        Me.lblAdditionValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDeductionCaption
        '
        Me.lblDeductionCaption.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDeductionCaption.Location = New System.Drawing.Point(580, 15)
        Me.lblDeductionCaption.Name = "lblDeductionCaption"
        Me.lblDeductionCaption.Size = New System.Drawing.Size(80, 24)
        Me.lblDeductionCaption.TabIndex = 4
        Me.lblDeductionCaption.Text = "إجمالي الخصم"
        Me.lblDeductionCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDeductionValue
        '
        Me.lblDeductionValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDeductionValue.ForeColor = System.Drawing.Color.Firebrick
        Me.lblDeductionValue.Location = New System.Drawing.Point(473, 15)
        Me.lblDeductionValue.Name = "lblDeductionValue"
        Me.lblDeductionValue.Size = New System.Drawing.Size(101, 24)
        Me.lblDeductionValue.TabIndex = 5
        Me.lblDeductionValue.Text = "0.00"
        Me.lblDeductionValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnRepairOld
        '
        Me.btnRepairOld.BackColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(123, Byte), Integer), CType(CType(67, Byte), Integer))
        Me.btnRepairOld.FlatAppearance.BorderSize = 0
        Me.btnRepairOld.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRepairOld.ForeColor = System.Drawing.Color.White
        Me.btnRepairOld.Location = New System.Drawing.Point(230, 10)
        Me.btnRepairOld.Name = "btnRepairOld"
        Me.btnRepairOld.Size = New System.Drawing.Size(160, 34)
        Me.btnRepairOld.TabIndex = 8
        Me.btnRepairOld.Text = "فحص القديم وإصلاحه"
        Me.btnRepairOld.UseVisualStyleBackColor = False
        '
        'btnAdd
        '
        Me.btnAdd.BackColor = System.Drawing.Color.FromArgb(CType(CType(36, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(185, Byte), Integer))
        Me.btnAdd.FlatAppearance.BorderSize = 0
        Me.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAdd.ForeColor = System.Drawing.Color.White
        Me.btnAdd.Location = New System.Drawing.Point(112, 10)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(112, 34)
        Me.btnAdd.TabIndex = 6
        Me.btnAdd.Text = "إضافة إشعار"
        Me.btnAdd.UseVisualStyleBackColor = False
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(18, 10)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(78, 34)
        Me.btnClose.TabIndex = 7
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmAccountNotifications
        '
        Me.AcceptButton = Me.btnSearch
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1231, 751)
        Me.Controls.Add(Me.pnlFooter)
        Me.Controls.Add(Me.dgvNotifications)
        Me.Controls.Add(Me.pnlFilters)
        Me.Controls.Add(Me.pnlHeader)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmAccountNotifications"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "إشعارات الحسابات"
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlFilters.ResumeLayout(False)
        Me.pnlFilters.PerformLayout()
        CType(Me.dgvNotifications, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents pnlFilters As System.Windows.Forms.Panel
    Friend WithEvents chkSafe As System.Windows.Forms.CheckBox
    Friend WithEvents chkPosPoint As System.Windows.Forms.CheckBox
    Friend WithEvents chkEmployee As System.Windows.Forms.CheckBox
    Friend WithEvents chkCustomer As System.Windows.Forms.CheckBox
    Friend WithEvents chkSupplier As System.Windows.Forms.CheckBox
    Friend WithEvents chkDeduction As System.Windows.Forms.CheckBox
    Friend WithEvents chkAddition As System.Windows.Forms.CheckBox
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents lblSearchCaption As System.Windows.Forms.Label
    Friend WithEvents dtpDateTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblDateToCaption As System.Windows.Forms.Label
    Friend WithEvents dtpDateFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblDateFromCaption As System.Windows.Forms.Label
    Friend WithEvents dgvNotifications As System.Windows.Forms.DataGridView
    Friend WithEvents colCreatedAt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colOperationName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTargetTypeName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colEntityCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colEntityName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAmount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colReason As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUserName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colNotes As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlFooter As System.Windows.Forms.Panel
    Friend WithEvents lblCountCaption As System.Windows.Forms.Label
    Friend WithEvents lblCountValue As System.Windows.Forms.Label
    Friend WithEvents lblAdditionCaption As System.Windows.Forms.Label
    Friend WithEvents lblAdditionValue As System.Windows.Forms.Label
    Friend WithEvents lblDeductionCaption As System.Windows.Forms.Label
    Friend WithEvents lblDeductionValue As System.Windows.Forms.Label
    Friend WithEvents btnRepairOld As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class

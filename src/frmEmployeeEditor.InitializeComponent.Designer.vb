Partial Class frmEmployeeEditor
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tblPersonalMain = New System.Windows.Forms.TableLayoutPanel()
        Me.grpPersonalInfo = New System.Windows.Forms.GroupBox()
        Me.tblPersonalInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtEmployeeCode = New System.Windows.Forms.TextBox()
        Me.txtEmployeeName = New System.Windows.Forms.TextBox()
        Me.cboJobTitle = New System.Windows.Forms.ComboBox()
        Me.cboQualification = New System.Windows.Forms.ComboBox()
        Me.txtNationalId = New System.Windows.Forms.TextBox()
        Me.txtMobile = New System.Windows.Forms.TextBox()
        Me.txtPhone = New System.Windows.Forms.TextBox()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.dtBirthDate = New System.Windows.Forms.DateTimePicker()
        Me.cboGender = New System.Windows.Forms.ComboBox()
        Me.cboMaritalStatus = New System.Windows.Forms.ComboBox()
        Me.dtHireDate = New System.Windows.Forms.DateTimePicker()
        Me.cboWorkType = New System.Windows.Forms.ComboBox()
        Me.cboShiftName = New System.Windows.Forms.ComboBox()
        Me.flpStatus = New System.Windows.Forms.FlowLayoutPanel()
        Me.chkProgramUser = New System.Windows.Forms.CheckBox()
        Me.chkDeliveryRep = New System.Windows.Forms.CheckBox()
        Me.chkIsActive = New System.Windows.Forms.CheckBox()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me._chkLinkedCustomer = New System.Windows.Forms.CheckBox()
        Me._cboLinkedCustomer = New System.Windows.Forms.ComboBox()
        Me.lblBiometricCode = New System.Windows.Forms.Label()
        Me.txtBiometricCode = New System.Windows.Forms.TextBox()
        Me.grpProgramUser = New System.Windows.Forms.GroupBox()
        Me.tblProgramUser = New System.Windows.Forms.TableLayoutPanel()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtProgramUserId = New System.Windows.Forms.TextBox()
        Me.cboAssignedRole = New System.Windows.Forms.ComboBox()
        Me.txtProgramPassword = New System.Windows.Forms.TextBox()
        Me.txtProgramPasswordConfirm = New System.Windows.Forms.TextBox()
        Me.chkShowProgramPasswords = New System.Windows.Forms.CheckBox()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.grpSalesLimits = New System.Windows.Forms.GroupBox()
        Me.tblSalesLimits = New System.Windows.Forms.TableLayoutPanel()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.nudMaxDiscountPercent = New System.Windows.Forms.NumericUpDown()
        Me.lblDiscountInfo = New System.Windows.Forms.Label()
        Me.pnlBlank = New System.Windows.Forms.Panel()
        Me.cboProgramUserType = New System.Windows.Forms.ComboBox()
        Me.grpGeneralPermissions = New System.Windows.Forms.GroupBox()
        Me.flpPermissionGroups = New System.Windows.Forms.FlowLayoutPanel()
        Me.tblPermissionsMain = New System.Windows.Forms.TableLayoutPanel()
        Me.grpWarehouseAccess = New System.Windows.Forms.GroupBox()
        Me.dgvWarehouseAccess = New System.Windows.Forms.DataGridView()
        Me.grpPosPointAccess = New System.Windows.Forms.GroupBox()
        Me.dgvPosPointAccess = New System.Windows.Forms.DataGridView()
        Me.tblRolesMain = New System.Windows.Forms.TableLayoutPanel()
        Me.grpRoleInfo = New System.Windows.Forms.GroupBox()
        Me.tblRoleInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.cboRoleList = New System.Windows.Forms.ComboBox()
        Me.txtRoleName = New System.Windows.Forms.TextBox()
        Me.txtRoleNotes = New System.Windows.Forms.TextBox()
        Me.chkRoleIsActive = New System.Windows.Forms.CheckBox()
        Me.flpRoleButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnRoleNew = New System.Windows.Forms.Button()
        Me.btnRoleSave = New System.Windows.Forms.Button()
        Me.btnRoleDelete = New System.Windows.Forms.Button()
        Me.grpRoleScreens = New System.Windows.Forms.GroupBox()
        Me.tblRoleScreens = New System.Windows.Forms.TableLayoutPanel()
        Me.tblRoleFilter = New System.Windows.Forms.TableLayoutPanel()
        Me.txtRoleScreenFilter = New System.Windows.Forms.TextBox()
        Me.lblRoleScreenSummary = New System.Windows.Forms.Label()
        Me.flpRoleBulkButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnRoleSelectAll = New System.Windows.Forms.Button()
        Me.btnRoleClearAll = New System.Windows.Forms.Button()
        Me.btnRoleSelectVisible = New System.Windows.Forms.Button()
        Me.btnRoleClearVisible = New System.Windows.Forms.Button()
        Me.dgvRoleScreens = New System.Windows.Forms.DataGridView()
        Me.tblSalaryMain = New System.Windows.Forms.TableLayoutPanel()
        Me.grpSalaryInput = New System.Windows.Forms.GroupBox()
        Me.tblSalaryInput = New System.Windows.Forms.TableLayoutPanel()
        Me.dtSalaryApplyDate = New System.Windows.Forms.DateTimePicker()
        Me.cboSalaryType = New System.Windows.Forms.ComboBox()
        Me.nudBasicSalary = New System.Windows.Forms.NumericUpDown()
        Me.nudVariableSalary = New System.Windows.Forms.NumericUpDown()
        Me.nudTaxExemption = New System.Windows.Forms.NumericUpDown()
        Me.nudOvertimeRate = New System.Windows.Forms.NumericUpDown()
        Me.nudEmployeeInsuranceBasic = New System.Windows.Forms.NumericUpDown()
        Me.nudCompanyInsuranceBasic = New System.Windows.Forms.NumericUpDown()
        Me.nudEmployeeInsuranceVariable = New System.Windows.Forms.NumericUpDown()
        Me.nudCompanyInsuranceVariable = New System.Windows.Forms.NumericUpDown()
        Me.nudTaxAmount = New System.Windows.Forms.NumericUpDown()
        Me.nudInsuranceDeduction = New System.Windows.Forms.NumericUpDown()
        Me.txtSalaryNotes = New System.Windows.Forms.TextBox()
        Me.flpSalaryActions = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnAddSalary = New System.Windows.Forms.Button()
        Me.btnDeleteSalary = New System.Windows.Forms.Button()
        Me.dgvSalaryHistory = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tblRelativesMain = New System.Windows.Forms.TableLayoutPanel()
        Me.grpRelativeInput = New System.Windows.Forms.GroupBox()
        Me.tblRelativeInput = New System.Windows.Forms.TableLayoutPanel()
        Me.txtRelativeName = New System.Windows.Forms.TextBox()
        Me.cboRelativeRelationship = New System.Windows.Forms.ComboBox()
        Me.cboRelativeGender = New System.Windows.Forms.ComboBox()
        Me.dtRelativeBirthDate = New System.Windows.Forms.DateTimePicker()
        Me.flpRelativeActions = New System.Windows.Forms.FlowLayoutPanel()
        Me.chkRelativeWorking = New System.Windows.Forms.CheckBox()
        Me.btnAddRelative = New System.Windows.Forms.Button()
        Me.btnDeleteRelative = New System.Windows.Forms.Button()
        Me.dgvRelatives = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn15 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn16 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn17 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn18 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tabPersonal = New System.Windows.Forms.TabPage()
        Me.tabPermissions = New System.Windows.Forms.TabPage()
        Me.tabRoles = New System.Windows.Forms.TabPage()
        Me.tabSalary = New System.Windows.Forms.TabPage()
        Me.tabRelatives = New System.Windows.Forms.TabPage()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.tblPersonalMain.SuspendLayout()
        Me.grpPersonalInfo.SuspendLayout()
        Me.tblPersonalInfo.SuspendLayout()
        Me.flpStatus.SuspendLayout()
        Me.grpProgramUser.SuspendLayout()
        Me.tblProgramUser.SuspendLayout()
        Me.grpSalesLimits.SuspendLayout()
        Me.tblSalesLimits.SuspendLayout()
        CType(Me.nudMaxDiscountPercent, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpGeneralPermissions.SuspendLayout()
        Me.tblPermissionsMain.SuspendLayout()
        Me.grpWarehouseAccess.SuspendLayout()
        CType(Me.dgvWarehouseAccess, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpPosPointAccess.SuspendLayout()
        CType(Me.dgvPosPointAccess, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tblRolesMain.SuspendLayout()
        Me.grpRoleInfo.SuspendLayout()
        Me.tblRoleInfo.SuspendLayout()
        Me.flpRoleButtons.SuspendLayout()
        Me.grpRoleScreens.SuspendLayout()
        Me.tblRoleScreens.SuspendLayout()
        Me.tblRoleFilter.SuspendLayout()
        Me.flpRoleBulkButtons.SuspendLayout()
        CType(Me.dgvRoleScreens, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tblSalaryMain.SuspendLayout()
        Me.grpSalaryInput.SuspendLayout()
        Me.tblSalaryInput.SuspendLayout()
        CType(Me.nudBasicSalary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVariableSalary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTaxExemption, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudOvertimeRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudEmployeeInsuranceBasic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCompanyInsuranceBasic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudEmployeeInsuranceVariable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCompanyInsuranceVariable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTaxAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudInsuranceDeduction, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.flpSalaryActions.SuspendLayout()
        CType(Me.dgvSalaryHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tblRelativesMain.SuspendLayout()
        Me.grpRelativeInput.SuspendLayout()
        Me.tblRelativeInput.SuspendLayout()
        Me.flpRelativeActions.SuspendLayout()
        CType(Me.dgvRelatives, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabMain.SuspendLayout()
        Me.tabPersonal.SuspendLayout()
        Me.tabPermissions.SuspendLayout()
        Me.tabRoles.SuspendLayout()
        Me.tabSalary.SuspendLayout()
        Me.tabRelatives.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'tblPersonalMain
        '
        Me.tblPersonalMain.ColumnCount = 2
        Me.tblPersonalMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 52.0!))
        Me.tblPersonalMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 48.0!))
        Me.tblPersonalMain.Controls.Add(Me.grpPersonalInfo, 0, 0)
        Me.tblPersonalMain.Controls.Add(Me.grpProgramUser, 0, 1)
        Me.tblPersonalMain.Controls.Add(Me.grpSalesLimits, 1, 1)
        Me.tblPersonalMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblPersonalMain.Location = New System.Drawing.Point(6, 6)
        Me.tblPersonalMain.Name = "tblPersonalMain"
        Me.tblPersonalMain.Padding = New System.Windows.Forms.Padding(14, 12, 14, 12)
        Me.tblPersonalMain.RowCount = 2
        Me.tblPersonalMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 400.0!))
        Me.tblPersonalMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblPersonalMain.Size = New System.Drawing.Size(1300, 616)
        Me.tblPersonalMain.TabIndex = 0
        '
        'grpPersonalInfo
        '
        Me.grpPersonalInfo.BackColor = System.Drawing.Color.White
        Me.tblPersonalMain.SetColumnSpan(Me.grpPersonalInfo, 2)
        Me.grpPersonalInfo.Controls.Add(Me.tblPersonalInfo)
        Me.grpPersonalInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpPersonalInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpPersonalInfo.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.grpPersonalInfo.Location = New System.Drawing.Point(17, 15)
        Me.grpPersonalInfo.Name = "grpPersonalInfo"
        Me.grpPersonalInfo.Size = New System.Drawing.Size(1266, 394)
        Me.grpPersonalInfo.TabIndex = 0
        Me.grpPersonalInfo.TabStop = False
        Me.grpPersonalInfo.Text = "بيانات شخصية"
        '
        'tblPersonalInfo
        '
        Me.tblPersonalInfo.ColumnCount = 4
        Me.tblPersonalInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tblPersonalInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblPersonalInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tblPersonalInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblPersonalInfo.Controls.Add(Me.Label16, 2, 7)
        Me.tblPersonalInfo.Controls.Add(Me.Label15, 0, 7)
        Me.tblPersonalInfo.Controls.Add(Me.Label14, 2, 6)
        Me.tblPersonalInfo.Controls.Add(Me.Label13, 0, 6)
        Me.tblPersonalInfo.Controls.Add(Me.Label12, 2, 5)
        Me.tblPersonalInfo.Controls.Add(Me.Label11, 0, 5)
        Me.tblPersonalInfo.Controls.Add(Me.Label10, 2, 4)
        Me.tblPersonalInfo.Controls.Add(Me.Label9, 0, 4)
        Me.tblPersonalInfo.Controls.Add(Me.Label8, 2, 3)
        Me.tblPersonalInfo.Controls.Add(Me.Label7, 0, 3)
        Me.tblPersonalInfo.Controls.Add(Me.Label6, 2, 2)
        Me.tblPersonalInfo.Controls.Add(Me.Label5, 0, 2)
        Me.tblPersonalInfo.Controls.Add(Me.txtEmployeeCode, 1, 0)
        Me.tblPersonalInfo.Controls.Add(Me.txtEmployeeName, 3, 0)
        Me.tblPersonalInfo.Controls.Add(Me.cboJobTitle, 1, 1)
        Me.tblPersonalInfo.Controls.Add(Me.cboQualification, 3, 1)
        Me.tblPersonalInfo.Controls.Add(Me.txtNationalId, 1, 2)
        Me.tblPersonalInfo.Controls.Add(Me.txtMobile, 3, 2)
        Me.tblPersonalInfo.Controls.Add(Me.txtPhone, 1, 3)
        Me.tblPersonalInfo.Controls.Add(Me.txtEmail, 3, 3)
        Me.tblPersonalInfo.Controls.Add(Me.dtBirthDate, 1, 4)
        Me.tblPersonalInfo.Controls.Add(Me.cboGender, 3, 4)
        Me.tblPersonalInfo.Controls.Add(Me.cboMaritalStatus, 1, 5)
        Me.tblPersonalInfo.Controls.Add(Me.dtHireDate, 3, 5)
        Me.tblPersonalInfo.Controls.Add(Me.cboWorkType, 1, 6)
        Me.tblPersonalInfo.Controls.Add(Me.cboShiftName, 3, 6)
        Me.tblPersonalInfo.Controls.Add(Me.flpStatus, 1, 7)
        Me.tblPersonalInfo.Controls.Add(Me.txtAddress, 3, 7)
        Me.tblPersonalInfo.Controls.Add(Me.Label1, 0, 0)
        Me.tblPersonalInfo.Controls.Add(Me.Label2, 2, 0)
        Me.tblPersonalInfo.Controls.Add(Me.Label3, 0, 1)
        Me.tblPersonalInfo.Controls.Add(Me.Label4, 2, 1)
        Me.tblPersonalInfo.Controls.Add(Me._chkLinkedCustomer, 0, 8)
        Me.tblPersonalInfo.Controls.Add(Me._cboLinkedCustomer, 1, 8)
        Me.tblPersonalInfo.Controls.Add(Me.lblBiometricCode, 0, 9)
        Me.tblPersonalInfo.Controls.Add(Me.txtBiometricCode, 1, 9)
        Me.tblPersonalInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblPersonalInfo.Location = New System.Drawing.Point(3, 22)
        Me.tblPersonalInfo.Name = "tblPersonalInfo"
        Me.tblPersonalInfo.Padding = New System.Windows.Forms.Padding(12, 10, 12, 10)
        Me.tblPersonalInfo.RowCount = 10
        Me.tblPersonalInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblPersonalInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblPersonalInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblPersonalInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblPersonalInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblPersonalInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblPersonalInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblPersonalInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 64.0!))
        Me.tblPersonalInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblPersonalInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblPersonalInfo.Size = New System.Drawing.Size(1260, 369)
        Me.tblPersonalInfo.TabIndex = 0
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(560, 234)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(67, 20)
        Me.Label16.TabIndex = 47
        Me.Label16.Text = "ملاحظات"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(1144, 234)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(101, 20)
        Me.Label15.TabIndex = 46
        Me.Label15.Text = "نوع الاصلاحية"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(572, 202)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(55, 20)
        Me.Label14.TabIndex = 45
        Me.Label14.Text = "الوردية"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(1200, 202)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(45, 20)
        Me.Label13.TabIndex = 44
        Me.Label13.Text = "العمل"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(540, 170)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(87, 20)
        Me.Label12.TabIndex = 43
        Me.Label12.Text = "تاريخ التعين"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(1131, 170)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(114, 20)
        Me.Label11.TabIndex = 42
        Me.Label11.Text = "الحالة الاجتماعية"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(585, 138)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(42, 20)
        Me.Label10.TabIndex = 41
        Me.Label10.Text = "النوع"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(1155, 138)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(90, 20)
        Me.Label9.TabIndex = 40
        Me.Label9.Text = "تاريخ الميلاد"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(575, 106)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(52, 20)
        Me.Label8.TabIndex = 39
        Me.Label8.Text = "الايميل"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(1188, 106)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(57, 20)
        Me.Label7.TabIndex = 38
        Me.Label7.Text = "التليفون"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(567, 74)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(60, 20)
        Me.Label6.TabIndex = 37
        Me.Label6.Text = "الموبايل"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(1156, 74)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(89, 20)
        Me.Label5.TabIndex = 36
        Me.Label5.Text = "الرقم القومى"
        '
        'txtEmployeeCode
        '
        Me.txtEmployeeCode.BackColor = System.Drawing.Color.White
        Me.txtEmployeeCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEmployeeCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtEmployeeCode.Location = New System.Drawing.Point(633, 13)
        Me.txtEmployeeCode.Name = "txtEmployeeCode"
        Me.txtEmployeeCode.ReadOnly = True
        Me.txtEmployeeCode.Size = New System.Drawing.Size(492, 26)
        Me.txtEmployeeCode.TabIndex = 1
        Me.txtEmployeeCode.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtEmployeeName
        '
        Me.txtEmployeeName.BackColor = System.Drawing.Color.White
        Me.txtEmployeeName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEmployeeName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtEmployeeName.Location = New System.Drawing.Point(15, 13)
        Me.txtEmployeeName.Name = "txtEmployeeName"
        Me.txtEmployeeName.Size = New System.Drawing.Size(492, 26)
        Me.txtEmployeeName.TabIndex = 3
        Me.txtEmployeeName.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cboJobTitle
        '
        Me.cboJobTitle.BackColor = System.Drawing.Color.White
        Me.cboJobTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboJobTitle.Items.AddRange(New Object() {"صيدلي", "طبيب", "مساعد", "كاشير", "مندوب توصيل", "إدارة"})
        Me.cboJobTitle.Location = New System.Drawing.Point(633, 45)
        Me.cboJobTitle.Name = "cboJobTitle"
        Me.cboJobTitle.Size = New System.Drawing.Size(492, 28)
        Me.cboJobTitle.TabIndex = 5
        '
        'cboQualification
        '
        Me.cboQualification.BackColor = System.Drawing.Color.White
        Me.cboQualification.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboQualification.Items.AddRange(New Object() {"بكالوريوس", "ليسانس", "دبلوم", "معهد", "ثانوي", "أخرى"})
        Me.cboQualification.Location = New System.Drawing.Point(15, 45)
        Me.cboQualification.Name = "cboQualification"
        Me.cboQualification.Size = New System.Drawing.Size(492, 28)
        Me.cboQualification.TabIndex = 7
        '
        'txtNationalId
        '
        Me.txtNationalId.BackColor = System.Drawing.Color.White
        Me.txtNationalId.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNationalId.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNationalId.Location = New System.Drawing.Point(633, 77)
        Me.txtNationalId.Name = "txtNationalId"
        Me.txtNationalId.Size = New System.Drawing.Size(492, 26)
        Me.txtNationalId.TabIndex = 9
        Me.txtNationalId.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtMobile
        '
        Me.txtMobile.BackColor = System.Drawing.Color.White
        Me.txtMobile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMobile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMobile.Location = New System.Drawing.Point(15, 77)
        Me.txtMobile.Name = "txtMobile"
        Me.txtMobile.Size = New System.Drawing.Size(492, 26)
        Me.txtMobile.TabIndex = 11
        Me.txtMobile.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtPhone
        '
        Me.txtPhone.BackColor = System.Drawing.Color.White
        Me.txtPhone.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPhone.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPhone.Location = New System.Drawing.Point(633, 109)
        Me.txtPhone.Name = "txtPhone"
        Me.txtPhone.Size = New System.Drawing.Size(492, 26)
        Me.txtPhone.TabIndex = 13
        Me.txtPhone.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtEmail
        '
        Me.txtEmail.BackColor = System.Drawing.Color.White
        Me.txtEmail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEmail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtEmail.Location = New System.Drawing.Point(15, 109)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(492, 26)
        Me.txtEmail.TabIndex = 15
        Me.txtEmail.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'dtBirthDate
        '
        Me.dtBirthDate.CustomFormat = "yyyy/MM/dd"
        Me.dtBirthDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtBirthDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtBirthDate.Location = New System.Drawing.Point(633, 141)
        Me.dtBirthDate.Name = "dtBirthDate"
        Me.dtBirthDate.Size = New System.Drawing.Size(492, 26)
        Me.dtBirthDate.TabIndex = 17
        '
        'cboGender
        '
        Me.cboGender.BackColor = System.Drawing.Color.White
        Me.cboGender.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboGender.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGender.Items.AddRange(New Object() {"ذكر", "أنثى"})
        Me.cboGender.Location = New System.Drawing.Point(15, 141)
        Me.cboGender.Name = "cboGender"
        Me.cboGender.Size = New System.Drawing.Size(492, 28)
        Me.cboGender.TabIndex = 19
        '
        'cboMaritalStatus
        '
        Me.cboMaritalStatus.BackColor = System.Drawing.Color.White
        Me.cboMaritalStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboMaritalStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMaritalStatus.Items.AddRange(New Object() {"أعزب", "متزوج", "مطلق", "أرمل"})
        Me.cboMaritalStatus.Location = New System.Drawing.Point(633, 173)
        Me.cboMaritalStatus.Name = "cboMaritalStatus"
        Me.cboMaritalStatus.Size = New System.Drawing.Size(492, 28)
        Me.cboMaritalStatus.TabIndex = 21
        '
        'dtHireDate
        '
        Me.dtHireDate.CustomFormat = "yyyy/MM/dd"
        Me.dtHireDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtHireDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtHireDate.Location = New System.Drawing.Point(15, 173)
        Me.dtHireDate.Name = "dtHireDate"
        Me.dtHireDate.Size = New System.Drawing.Size(492, 26)
        Me.dtHireDate.TabIndex = 23
        '
        'cboWorkType
        '
        Me.cboWorkType.BackColor = System.Drawing.Color.White
        Me.cboWorkType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboWorkType.Items.AddRange(New Object() {"كل الوقت", "جزئي", "وردية", "توصيل"})
        Me.cboWorkType.Location = New System.Drawing.Point(633, 205)
        Me.cboWorkType.Name = "cboWorkType"
        Me.cboWorkType.Size = New System.Drawing.Size(492, 28)
        Me.cboWorkType.TabIndex = 25
        '
        'cboShiftName
        '
        Me.cboShiftName.BackColor = System.Drawing.Color.White
        Me.cboShiftName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboShiftName.Items.AddRange(New Object() {"Pharmacy", "Morning", "Evening", "Night"})
        Me.cboShiftName.Location = New System.Drawing.Point(15, 205)
        Me.cboShiftName.Name = "cboShiftName"
        Me.cboShiftName.Size = New System.Drawing.Size(492, 28)
        Me.cboShiftName.TabIndex = 27
        '
        'flpStatus
        '
        Me.flpStatus.AutoSize = True
        Me.flpStatus.Controls.Add(Me.chkProgramUser)
        Me.flpStatus.Controls.Add(Me.chkDeliveryRep)
        Me.flpStatus.Controls.Add(Me.chkIsActive)
        Me.flpStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpStatus.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpStatus.Location = New System.Drawing.Point(633, 237)
        Me.flpStatus.Name = "flpStatus"
        Me.flpStatus.Size = New System.Drawing.Size(492, 58)
        Me.flpStatus.TabIndex = 29
        '
        'chkProgramUser
        '
        Me.chkProgramUser.AutoSize = True
        Me.chkProgramUser.Location = New System.Drawing.Point(3, 3)
        Me.chkProgramUser.Name = "chkProgramUser"
        Me.chkProgramUser.Size = New System.Drawing.Size(136, 24)
        Me.chkProgramUser.TabIndex = 0
        Me.chkProgramUser.Text = "مستخدم للبرنامج"
        '
        'chkDeliveryRep
        '
        Me.chkDeliveryRep.AutoSize = True
        Me.chkDeliveryRep.Location = New System.Drawing.Point(145, 3)
        Me.chkDeliveryRep.Name = "chkDeliveryRep"
        Me.chkDeliveryRep.Size = New System.Drawing.Size(121, 24)
        Me.chkDeliveryRep.TabIndex = 1
        Me.chkDeliveryRep.Text = "مندوب توصيل"
        '
        'chkIsActive
        '
        Me.chkIsActive.AutoSize = True
        Me.chkIsActive.Location = New System.Drawing.Point(272, 3)
        Me.chkIsActive.Name = "chkIsActive"
        Me.chkIsActive.Size = New System.Drawing.Size(62, 24)
        Me.chkIsActive.TabIndex = 2
        Me.chkIsActive.Text = "يعمل"
        '
        'txtAddress
        '
        Me.txtAddress.BackColor = System.Drawing.Color.White
        Me.txtAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtAddress.Location = New System.Drawing.Point(15, 237)
        Me.txtAddress.Multiline = True
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtAddress.Size = New System.Drawing.Size(492, 58)
        Me.txtAddress.TabIndex = 31
        Me.txtAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(1203, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(42, 20)
        Me.Label1.TabIndex = 32
        Me.Label1.Text = "الكود"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(586, 10)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 20)
        Me.Label2.TabIndex = 33
        Me.Label2.Text = "الاسم"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(1190, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 20)
        Me.Label3.TabIndex = 34
        Me.Label3.Text = "الوظيفة"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(573, 42)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(54, 20)
        Me.Label4.TabIndex = 35
        Me.Label4.Text = "المؤهل"
        '
        '_chkLinkedCustomer
        '
        Me._chkLinkedCustomer.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me._chkLinkedCustomer.AutoSize = True
        Me._chkLinkedCustomer.Location = New System.Drawing.Point(1131, 302)
        Me._chkLinkedCustomer.Name = "_chkLinkedCustomer"
        Me._chkLinkedCustomer.Size = New System.Drawing.Size(114, 24)
        Me._chkLinkedCustomer.TabIndex = 48
        Me._chkLinkedCustomer.Text = "مرتبط بعميل موجود"
        Me._chkLinkedCustomer.Visible = False
        '
        '_cboLinkedCustomer
        '
        Me.tblPersonalInfo.SetColumnSpan(Me._cboLinkedCustomer, 3)
        Me._cboLinkedCustomer.Dock = System.Windows.Forms.DockStyle.Fill
        Me._cboLinkedCustomer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cboLinkedCustomer.Enabled = False
        Me._cboLinkedCustomer.Location = New System.Drawing.Point(15, 301)
        Me._cboLinkedCustomer.Name = "_cboLinkedCustomer"
        Me._cboLinkedCustomer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me._cboLinkedCustomer.Size = New System.Drawing.Size(1110, 28)
        Me._cboLinkedCustomer.TabIndex = 49
        Me._cboLinkedCustomer.Visible = False
        '
        'lblBiometricCode
        '
        Me.lblBiometricCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBiometricCode.Location = New System.Drawing.Point(1131, 330)
        Me.lblBiometricCode.Name = "lblBiometricCode"
        Me.lblBiometricCode.Size = New System.Drawing.Size(114, 29)
        Me.lblBiometricCode.TabIndex = 50
        Me.lblBiometricCode.Text = "كود في البصمة"
        Me.lblBiometricCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBiometricCode
        '
        Me.txtBiometricCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtBiometricCode.Location = New System.Drawing.Point(633, 333)
        Me.txtBiometricCode.MaxLength = 24
        Me.txtBiometricCode.Name = "txtBiometricCode"
        Me.txtBiometricCode.Size = New System.Drawing.Size(492, 26)
        Me.txtBiometricCode.TabIndex = 51
        '
        'grpProgramUser
        '
        Me.grpProgramUser.BackColor = System.Drawing.Color.White
        Me.grpProgramUser.Controls.Add(Me.tblProgramUser)
        Me.grpProgramUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpProgramUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpProgramUser.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.grpProgramUser.Location = New System.Drawing.Point(628, 415)
        Me.grpProgramUser.Name = "grpProgramUser"
        Me.grpProgramUser.Size = New System.Drawing.Size(655, 186)
        Me.grpProgramUser.TabIndex = 1
        Me.grpProgramUser.TabStop = False
        Me.grpProgramUser.Text = "بيانات دخول البرنامج"
        '
        'tblProgramUser
        '
        Me.tblProgramUser.ColumnCount = 4
        Me.tblProgramUser.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tblProgramUser.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblProgramUser.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tblProgramUser.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblProgramUser.Controls.Add(Me.Label21, 0, 3)
        Me.tblProgramUser.Controls.Add(Me.Label20, 2, 1)
        Me.tblProgramUser.Controls.Add(Me.Label19, 0, 1)
        Me.tblProgramUser.Controls.Add(Me.Label18, 2, 0)
        Me.tblProgramUser.Controls.Add(Me.Label17, 0, 0)
        Me.tblProgramUser.Controls.Add(Me.txtProgramUserId, 1, 0)
        Me.tblProgramUser.Controls.Add(Me.cboAssignedRole, 3, 0)
        Me.tblProgramUser.Controls.Add(Me.txtProgramPassword, 1, 1)
        Me.tblProgramUser.Controls.Add(Me.txtProgramPasswordConfirm, 3, 1)
        Me.tblProgramUser.Controls.Add(Me.chkShowProgramPasswords, 0, 2)
        Me.tblProgramUser.Controls.Add(Me.txtNotes, 1, 3)
        Me.tblProgramUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblProgramUser.Location = New System.Drawing.Point(3, 22)
        Me.tblProgramUser.Name = "tblProgramUser"
        Me.tblProgramUser.Padding = New System.Windows.Forms.Padding(12, 10, 12, 10)
        Me.tblProgramUser.RowCount = 4
        Me.tblProgramUser.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblProgramUser.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblProgramUser.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tblProgramUser.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblProgramUser.Size = New System.Drawing.Size(649, 161)
        Me.tblProgramUser.TabIndex = 0
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(567, 104)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(67, 20)
        Me.Label21.TabIndex = 49
        Me.Label21.Text = "ملاحظات"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(223, 42)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(99, 20)
        Me.Label20.TabIndex = 48
        Me.Label20.Text = "تاكيد الباسورد"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(571, 42)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(63, 20)
        Me.Label19.TabIndex = 47
        Me.Label19.Text = "الباسورد"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(279, 10)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(43, 20)
        Me.Label18.TabIndex = 46
        Me.Label18.Text = "الدور"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(540, 10)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(94, 20)
        Me.Label17.TabIndex = 45
        Me.Label17.Text = "اسم المستخدم"
        '
        'txtProgramUserId
        '
        Me.txtProgramUserId.BackColor = System.Drawing.Color.White
        Me.txtProgramUserId.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProgramUserId.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtProgramUserId.Location = New System.Drawing.Point(328, 13)
        Me.txtProgramUserId.Name = "txtProgramUserId"
        Me.txtProgramUserId.Size = New System.Drawing.Size(186, 26)
        Me.txtProgramUserId.TabIndex = 1
        Me.txtProgramUserId.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cboAssignedRole
        '
        Me.cboAssignedRole.BackColor = System.Drawing.Color.White
        Me.cboAssignedRole.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboAssignedRole.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAssignedRole.Location = New System.Drawing.Point(15, 13)
        Me.cboAssignedRole.Name = "cboAssignedRole"
        Me.cboAssignedRole.Size = New System.Drawing.Size(187, 28)
        Me.cboAssignedRole.TabIndex = 1
        '
        'txtProgramPassword
        '
        Me.txtProgramPassword.BackColor = System.Drawing.Color.White
        Me.txtProgramPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProgramPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtProgramPassword.Location = New System.Drawing.Point(328, 45)
        Me.txtProgramPassword.Name = "txtProgramPassword"
        Me.txtProgramPassword.Size = New System.Drawing.Size(186, 26)
        Me.txtProgramPassword.TabIndex = 5
        Me.txtProgramPassword.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtProgramPassword.UseSystemPasswordChar = True
        '
        'txtProgramPasswordConfirm
        '
        Me.txtProgramPasswordConfirm.BackColor = System.Drawing.Color.White
        Me.txtProgramPasswordConfirm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProgramPasswordConfirm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtProgramPasswordConfirm.Location = New System.Drawing.Point(15, 45)
        Me.txtProgramPasswordConfirm.Name = "txtProgramPasswordConfirm"
        Me.txtProgramPasswordConfirm.Size = New System.Drawing.Size(187, 26)
        Me.txtProgramPasswordConfirm.TabIndex = 7
        Me.txtProgramPasswordConfirm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtProgramPasswordConfirm.UseSystemPasswordChar = True
        '
        'chkShowProgramPasswords
        '
        Me.chkShowProgramPasswords.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.chkShowProgramPasswords.AutoSize = True
        Me.tblProgramUser.SetColumnSpan(Me.chkShowProgramPasswords, 4)
        Me.chkShowProgramPasswords.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.chkShowProgramPasswords.Location = New System.Drawing.Point(15, 77)
        Me.chkShowProgramPasswords.Name = "chkShowProgramPasswords"
        Me.chkShowProgramPasswords.Size = New System.Drawing.Size(69, 24)
        Me.chkShowProgramPasswords.TabIndex = 8
        Me.chkShowProgramPasswords.Text = "إظهار"
        Me.chkShowProgramPasswords.UseVisualStyleBackColor = True
        '
        'txtNotes
        '
        Me.txtNotes.BackColor = System.Drawing.Color.White
        Me.txtNotes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tblProgramUser.SetColumnSpan(Me.txtNotes, 3)
        Me.txtNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNotes.Location = New System.Drawing.Point(15, 107)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNotes.Size = New System.Drawing.Size(499, 41)
        Me.txtNotes.TabIndex = 9
        Me.txtNotes.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'grpSalesLimits
        '
        Me.grpSalesLimits.BackColor = System.Drawing.Color.White
        Me.grpSalesLimits.Controls.Add(Me.tblSalesLimits)
        Me.grpSalesLimits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSalesLimits.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpSalesLimits.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.grpSalesLimits.Location = New System.Drawing.Point(17, 415)
        Me.grpSalesLimits.Name = "grpSalesLimits"
        Me.grpSalesLimits.Size = New System.Drawing.Size(605, 186)
        Me.grpSalesLimits.TabIndex = 2
        Me.grpSalesLimits.TabStop = False
        Me.grpSalesLimits.Text = "حدود البيع والصلاحيات الأساسية"
        '
        'tblSalesLimits
        '
        Me.tblSalesLimits.ColumnCount = 2
        Me.tblSalesLimits.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.tblSalesLimits.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblSalesLimits.Controls.Add(Me.Label22, 0, 0)
        Me.tblSalesLimits.Controls.Add(Me.nudMaxDiscountPercent, 1, 0)
        Me.tblSalesLimits.Controls.Add(Me.lblDiscountInfo, 0, 1)
        Me.tblSalesLimits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblSalesLimits.Location = New System.Drawing.Point(3, 22)
        Me.tblSalesLimits.Name = "tblSalesLimits"
        Me.tblSalesLimits.Padding = New System.Windows.Forms.Padding(12, 10, 12, 10)
        Me.tblSalesLimits.RowCount = 2
        Me.tblSalesLimits.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.tblSalesLimits.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblSalesLimits.Size = New System.Drawing.Size(599, 161)
        Me.tblSalesLimits.TabIndex = 0
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(500, 10)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(84, 20)
        Me.Label22.TabIndex = 47
        Me.Label22.Text = "اقصى خصم"
        '
        'nudMaxDiscountPercent
        '
        Me.nudMaxDiscountPercent.DecimalPlaces = 2
        Me.nudMaxDiscountPercent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nudMaxDiscountPercent.Location = New System.Drawing.Point(15, 13)
        Me.nudMaxDiscountPercent.Name = "nudMaxDiscountPercent"
        Me.nudMaxDiscountPercent.Size = New System.Drawing.Size(409, 26)
        Me.nudMaxDiscountPercent.TabIndex = 1
        Me.nudMaxDiscountPercent.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudMaxDiscountPercent.ThousandsSeparator = True
        '
        'lblDiscountInfo
        '
        Me.tblSalesLimits.SetColumnSpan(Me.lblDiscountInfo, 2)
        Me.lblDiscountInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDiscountInfo.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblDiscountInfo.Location = New System.Drawing.Point(15, 44)
        Me.lblDiscountInfo.Name = "lblDiscountInfo"
        Me.lblDiscountInfo.Size = New System.Drawing.Size(569, 107)
        Me.lblDiscountInfo.TabIndex = 2
        Me.lblDiscountInfo.Text = "في حال اختيار مستخدم للبرنامج سيتم تحديث جدول المستخدمين الحالي تلقائيًا عند الحف" &
    "ظ."
        Me.lblDiscountInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlBlank
        '
        Me.pnlBlank.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBlank.Location = New System.Drawing.Point(520, 176)
        Me.pnlBlank.Name = "pnlBlank"
        Me.pnlBlank.Size = New System.Drawing.Size(114, 14)
        Me.pnlBlank.TabIndex = 10
        '
        'cboProgramUserType
        '
        Me.cboProgramUserType.BackColor = System.Drawing.Color.White
        Me.cboProgramUserType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboProgramUserType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProgramUserType.Items.AddRange(New Object() {"Admin", "Sales Person", "Inventory Manager", "accountant"})
        Me.cboProgramUserType.Location = New System.Drawing.Point(15, 13)
        Me.cboProgramUserType.Name = "cboProgramUserType"
        Me.cboProgramUserType.Size = New System.Drawing.Size(187, 25)
        Me.cboProgramUserType.TabIndex = 3
        '
        'grpGeneralPermissions
        '
        Me.grpGeneralPermissions.BackColor = System.Drawing.Color.White
        Me.grpGeneralPermissions.Controls.Add(Me.flpPermissionGroups)
        Me.grpGeneralPermissions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpGeneralPermissions.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpGeneralPermissions.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.grpGeneralPermissions.Location = New System.Drawing.Point(590, 15)
        Me.grpGeneralPermissions.Name = "grpGeneralPermissions"
        Me.tblPermissionsMain.SetRowSpan(Me.grpGeneralPermissions, 2)
        Me.grpGeneralPermissions.Size = New System.Drawing.Size(693, 586)
        Me.grpGeneralPermissions.TabIndex = 0
        Me.grpGeneralPermissions.TabStop = False
        Me.grpGeneralPermissions.Text = "صلاحيات المستخدم"
        '
        'flpPermissionGroups
        '
        Me.flpPermissionGroups.AutoScroll = True
        Me.flpPermissionGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpPermissionGroups.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpPermissionGroups.Location = New System.Drawing.Point(3, 22)
        Me.flpPermissionGroups.Name = "flpPermissionGroups"
        Me.flpPermissionGroups.Padding = New System.Windows.Forms.Padding(8)
        Me.flpPermissionGroups.Size = New System.Drawing.Size(687, 561)
        Me.flpPermissionGroups.TabIndex = 0
        '
        'tblPermissionsMain
        '
        Me.tblPermissionsMain.ColumnCount = 2
        Me.tblPermissionsMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.tblPermissionsMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.tblPermissionsMain.Controls.Add(Me.grpGeneralPermissions, 0, 0)
        Me.tblPermissionsMain.Controls.Add(Me.grpWarehouseAccess, 1, 0)
        Me.tblPermissionsMain.Controls.Add(Me.grpPosPointAccess, 1, 1)
        Me.tblPermissionsMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblPermissionsMain.Location = New System.Drawing.Point(6, 6)
        Me.tblPermissionsMain.Name = "tblPermissionsMain"
        Me.tblPermissionsMain.Padding = New System.Windows.Forms.Padding(14, 12, 14, 12)
        Me.tblPermissionsMain.RowCount = 2
        Me.tblPermissionsMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 58.0!))
        Me.tblPermissionsMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 42.0!))
        Me.tblPermissionsMain.Size = New System.Drawing.Size(1300, 616)
        Me.tblPermissionsMain.TabIndex = 0
        '
        'grpWarehouseAccess
        '
        Me.grpWarehouseAccess.BackColor = System.Drawing.Color.White
        Me.grpWarehouseAccess.Controls.Add(Me.dgvWarehouseAccess)
        Me.grpWarehouseAccess.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpWarehouseAccess.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpWarehouseAccess.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.grpWarehouseAccess.Location = New System.Drawing.Point(17, 15)
        Me.grpWarehouseAccess.Name = "grpWarehouseAccess"
        Me.grpWarehouseAccess.Size = New System.Drawing.Size(567, 337)
        Me.grpWarehouseAccess.TabIndex = 1
        Me.grpWarehouseAccess.TabStop = False
        Me.grpWarehouseAccess.Text = "التعامل مع المخازن"
        '
        'dgvWarehouseAccess
        '
        Me.dgvWarehouseAccess.AllowUserToAddRows = False
        Me.dgvWarehouseAccess.AllowUserToDeleteRows = False
        Me.dgvWarehouseAccess.AllowUserToResizeRows = False
        Me.dgvWarehouseAccess.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvWarehouseAccess.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvWarehouseAccess.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvWarehouseAccess.ColumnHeadersHeight = 28
        Me.dgvWarehouseAccess.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWarehouseAccess.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgvWarehouseAccess.EnableHeadersVisualStyles = False
        Me.dgvWarehouseAccess.Location = New System.Drawing.Point(3, 22)
        Me.dgvWarehouseAccess.Name = "dgvWarehouseAccess"
        Me.dgvWarehouseAccess.RowHeadersVisible = False
        Me.dgvWarehouseAccess.RowHeadersWidth = 51
        Me.dgvWarehouseAccess.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvWarehouseAccess.Size = New System.Drawing.Size(561, 312)
        Me.dgvWarehouseAccess.TabIndex = 0
        '
        'grpPosPointAccess
        '
        Me.grpPosPointAccess.BackColor = System.Drawing.Color.White
        Me.grpPosPointAccess.Controls.Add(Me.dgvPosPointAccess)
        Me.grpPosPointAccess.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpPosPointAccess.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpPosPointAccess.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.grpPosPointAccess.Location = New System.Drawing.Point(17, 358)
        Me.grpPosPointAccess.Name = "grpPosPointAccess"
        Me.grpPosPointAccess.Size = New System.Drawing.Size(567, 243)
        Me.grpPosPointAccess.TabIndex = 2
        Me.grpPosPointAccess.TabStop = False
        Me.grpPosPointAccess.Text = "التعامل مع نقاط البيع والخزائن"
        '
        'dgvPosPointAccess
        '
        Me.dgvPosPointAccess.AllowUserToAddRows = False
        Me.dgvPosPointAccess.AllowUserToDeleteRows = False
        Me.dgvPosPointAccess.AllowUserToResizeRows = False
        Me.dgvPosPointAccess.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvPosPointAccess.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPosPointAccess.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvPosPointAccess.ColumnHeadersHeight = 28
        Me.dgvPosPointAccess.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPosPointAccess.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgvPosPointAccess.EnableHeadersVisualStyles = False
        Me.dgvPosPointAccess.Location = New System.Drawing.Point(3, 22)
        Me.dgvPosPointAccess.Name = "dgvPosPointAccess"
        Me.dgvPosPointAccess.RowHeadersVisible = False
        Me.dgvPosPointAccess.RowHeadersWidth = 51
        Me.dgvPosPointAccess.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPosPointAccess.Size = New System.Drawing.Size(561, 218)
        Me.dgvPosPointAccess.TabIndex = 0
        '
        'tblRolesMain
        '
        Me.tblRolesMain.ColumnCount = 2
        Me.tblRolesMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 360.0!))
        Me.tblRolesMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRolesMain.Controls.Add(Me.grpRoleInfo, 0, 0)
        Me.tblRolesMain.Controls.Add(Me.grpRoleScreens, 1, 0)
        Me.tblRolesMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblRolesMain.Location = New System.Drawing.Point(6, 6)
        Me.tblRolesMain.Name = "tblRolesMain"
        Me.tblRolesMain.Padding = New System.Windows.Forms.Padding(14, 12, 14, 12)
        Me.tblRolesMain.RowCount = 2
        Me.tblRolesMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 220.0!))
        Me.tblRolesMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRolesMain.Size = New System.Drawing.Size(1300, 616)
        Me.tblRolesMain.TabIndex = 0
        '
        'grpRoleInfo
        '
        Me.grpRoleInfo.BackColor = System.Drawing.Color.White
        Me.grpRoleInfo.Controls.Add(Me.tblRoleInfo)
        Me.grpRoleInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpRoleInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpRoleInfo.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.grpRoleInfo.Location = New System.Drawing.Point(929, 15)
        Me.grpRoleInfo.Name = "grpRoleInfo"
        Me.tblRolesMain.SetRowSpan(Me.grpRoleInfo, 2)
        Me.grpRoleInfo.Size = New System.Drawing.Size(354, 586)
        Me.grpRoleInfo.TabIndex = 0
        Me.grpRoleInfo.TabStop = False
        Me.grpRoleInfo.Text = "بيانات الدور"
        '
        'tblRoleInfo
        '
        Me.tblRoleInfo.ColumnCount = 2
        Me.tblRoleInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.tblRoleInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRoleInfo.Controls.Add(Me.cboRoleList, 1, 1)
        Me.tblRoleInfo.Controls.Add(Me.txtRoleName, 1, 2)
        Me.tblRoleInfo.Controls.Add(Me.txtRoleNotes, 1, 3)
        Me.tblRoleInfo.Controls.Add(Me.chkRoleIsActive, 1, 4)
        Me.tblRoleInfo.Controls.Add(Me.flpRoleButtons, 0, 5)
        Me.tblRoleInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblRoleInfo.Location = New System.Drawing.Point(3, 22)
        Me.tblRoleInfo.Name = "tblRoleInfo"
        Me.tblRoleInfo.Padding = New System.Windows.Forms.Padding(12, 10, 12, 10)
        Me.tblRoleInfo.RowCount = 6
        Me.tblRoleInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblRoleInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblRoleInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblRoleInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 72.0!))
        Me.tblRoleInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblRoleInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRoleInfo.Size = New System.Drawing.Size(348, 561)
        Me.tblRoleInfo.TabIndex = 0
        '
        'cboRoleList
        '
        Me.cboRoleList.BackColor = System.Drawing.Color.White
        Me.cboRoleList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboRoleList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRoleList.Location = New System.Drawing.Point(15, 45)
        Me.cboRoleList.Name = "cboRoleList"
        Me.cboRoleList.Size = New System.Drawing.Size(208, 28)
        Me.cboRoleList.TabIndex = 3
        '
        'txtRoleName
        '
        Me.txtRoleName.BackColor = System.Drawing.Color.White
        Me.txtRoleName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRoleName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRoleName.Location = New System.Drawing.Point(15, 77)
        Me.txtRoleName.Name = "txtRoleName"
        Me.txtRoleName.Size = New System.Drawing.Size(208, 26)
        Me.txtRoleName.TabIndex = 5
        Me.txtRoleName.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtRoleNotes
        '
        Me.txtRoleNotes.BackColor = System.Drawing.Color.White
        Me.txtRoleNotes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRoleNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRoleNotes.Location = New System.Drawing.Point(15, 109)
        Me.txtRoleNotes.Multiline = True
        Me.txtRoleNotes.Name = "txtRoleNotes"
        Me.txtRoleNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRoleNotes.Size = New System.Drawing.Size(208, 66)
        Me.txtRoleNotes.TabIndex = 7
        Me.txtRoleNotes.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkRoleIsActive
        '
        Me.chkRoleIsActive.AutoSize = True
        Me.chkRoleIsActive.Location = New System.Drawing.Point(166, 181)
        Me.chkRoleIsActive.Name = "chkRoleIsActive"
        Me.chkRoleIsActive.Size = New System.Drawing.Size(57, 24)
        Me.chkRoleIsActive.TabIndex = 9
        Me.chkRoleIsActive.Text = "نشط"
        '
        'flpRoleButtons
        '
        Me.tblRoleInfo.SetColumnSpan(Me.flpRoleButtons, 2)
        Me.flpRoleButtons.Controls.Add(Me.btnRoleNew)
        Me.flpRoleButtons.Controls.Add(Me.btnRoleSave)
        Me.flpRoleButtons.Controls.Add(Me.btnRoleDelete)
        Me.flpRoleButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpRoleButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpRoleButtons.Location = New System.Drawing.Point(15, 213)
        Me.flpRoleButtons.Name = "flpRoleButtons"
        Me.flpRoleButtons.Size = New System.Drawing.Size(318, 335)
        Me.flpRoleButtons.TabIndex = 10
        '
        'btnRoleNew
        '
        Me.btnRoleNew.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnRoleNew.FlatAppearance.BorderColor = System.Drawing.Color.DarkSlateGray
        Me.btnRoleNew.FlatAppearance.BorderSize = 0
        Me.btnRoleNew.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRoleNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnRoleNew.ForeColor = System.Drawing.Color.White
        Me.btnRoleNew.Location = New System.Drawing.Point(3, 3)
        Me.btnRoleNew.Name = "btnRoleNew"
        Me.btnRoleNew.Size = New System.Drawing.Size(90, 32)
        Me.btnRoleNew.TabIndex = 0
        Me.btnRoleNew.Text = "دور جديد"
        Me.btnRoleNew.UseVisualStyleBackColor = False
        '
        'btnRoleSave
        '
        Me.btnRoleSave.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnRoleSave.FlatAppearance.BorderColor = System.Drawing.Color.DarkSlateGray
        Me.btnRoleSave.FlatAppearance.BorderSize = 0
        Me.btnRoleSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRoleSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnRoleSave.ForeColor = System.Drawing.Color.White
        Me.btnRoleSave.Location = New System.Drawing.Point(99, 3)
        Me.btnRoleSave.Name = "btnRoleSave"
        Me.btnRoleSave.Size = New System.Drawing.Size(90, 32)
        Me.btnRoleSave.TabIndex = 1
        Me.btnRoleSave.Text = "حفظ الدور"
        Me.btnRoleSave.UseVisualStyleBackColor = False
        '
        'btnRoleDelete
        '
        Me.btnRoleDelete.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnRoleDelete.FlatAppearance.BorderColor = System.Drawing.Color.DarkSlateGray
        Me.btnRoleDelete.FlatAppearance.BorderSize = 0
        Me.btnRoleDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRoleDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnRoleDelete.ForeColor = System.Drawing.Color.White
        Me.btnRoleDelete.Location = New System.Drawing.Point(195, 3)
        Me.btnRoleDelete.Name = "btnRoleDelete"
        Me.btnRoleDelete.Size = New System.Drawing.Size(90, 32)
        Me.btnRoleDelete.TabIndex = 2
        Me.btnRoleDelete.Text = "حذف الدور"
        Me.btnRoleDelete.UseVisualStyleBackColor = False
        '
        'grpRoleScreens
        '
        Me.grpRoleScreens.BackColor = System.Drawing.Color.White
        Me.grpRoleScreens.Controls.Add(Me.tblRoleScreens)
        Me.grpRoleScreens.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpRoleScreens.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpRoleScreens.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.grpRoleScreens.Location = New System.Drawing.Point(17, 15)
        Me.grpRoleScreens.Name = "grpRoleScreens"
        Me.tblRolesMain.SetRowSpan(Me.grpRoleScreens, 2)
        Me.grpRoleScreens.Size = New System.Drawing.Size(906, 586)
        Me.grpRoleScreens.TabIndex = 1
        Me.grpRoleScreens.TabStop = False
        Me.grpRoleScreens.Text = "شاشات البرنامج"
        '
        'tblRoleScreens
        '
        Me.tblRoleScreens.ColumnCount = 1
        Me.tblRoleScreens.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRoleScreens.Controls.Add(Me.tblRoleFilter, 0, 0)
        Me.tblRoleScreens.Controls.Add(Me.flpRoleBulkButtons, 0, 1)
        Me.tblRoleScreens.Controls.Add(Me.dgvRoleScreens, 0, 2)
        Me.tblRoleScreens.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblRoleScreens.Location = New System.Drawing.Point(3, 22)
        Me.tblRoleScreens.Name = "tblRoleScreens"
        Me.tblRoleScreens.Padding = New System.Windows.Forms.Padding(10, 8, 10, 8)
        Me.tblRoleScreens.RowCount = 3
        Me.tblRoleScreens.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.tblRoleScreens.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.tblRoleScreens.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRoleScreens.Size = New System.Drawing.Size(900, 561)
        Me.tblRoleScreens.TabIndex = 0
        '
        'tblRoleFilter
        '
        Me.tblRoleFilter.ColumnCount = 3
        Me.tblRoleFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.tblRoleFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRoleFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 220.0!))
        Me.tblRoleFilter.Controls.Add(Me.txtRoleScreenFilter, 1, 0)
        Me.tblRoleFilter.Controls.Add(Me.lblRoleScreenSummary, 2, 0)
        Me.tblRoleFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblRoleFilter.Location = New System.Drawing.Point(13, 11)
        Me.tblRoleFilter.Name = "tblRoleFilter"
        Me.tblRoleFilter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblRoleFilter.Size = New System.Drawing.Size(874, 32)
        Me.tblRoleFilter.TabIndex = 0
        '
        'txtRoleScreenFilter
        '
        Me.txtRoleScreenFilter.BackColor = System.Drawing.Color.White
        Me.txtRoleScreenFilter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRoleScreenFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRoleScreenFilter.Location = New System.Drawing.Point(223, 3)
        Me.txtRoleScreenFilter.Name = "txtRoleScreenFilter"
        Me.txtRoleScreenFilter.Size = New System.Drawing.Size(538, 26)
        Me.txtRoleScreenFilter.TabIndex = 1
        Me.txtRoleScreenFilter.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblRoleScreenSummary
        '
        Me.lblRoleScreenSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRoleScreenSummary.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblRoleScreenSummary.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblRoleScreenSummary.Location = New System.Drawing.Point(3, 0)
        Me.lblRoleScreenSummary.Name = "lblRoleScreenSummary"
        Me.lblRoleScreenSummary.Size = New System.Drawing.Size(214, 32)
        Me.lblRoleScreenSummary.TabIndex = 2
        Me.lblRoleScreenSummary.Text = "المحدد: 0 / 0"
        Me.lblRoleScreenSummary.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'flpRoleBulkButtons
        '
        Me.flpRoleBulkButtons.Controls.Add(Me.btnRoleSelectAll)
        Me.flpRoleBulkButtons.Controls.Add(Me.btnRoleClearAll)
        Me.flpRoleBulkButtons.Controls.Add(Me.btnRoleSelectVisible)
        Me.flpRoleBulkButtons.Controls.Add(Me.btnRoleClearVisible)
        Me.flpRoleBulkButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpRoleBulkButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpRoleBulkButtons.Location = New System.Drawing.Point(13, 49)
        Me.flpRoleBulkButtons.Name = "flpRoleBulkButtons"
        Me.flpRoleBulkButtons.Size = New System.Drawing.Size(874, 32)
        Me.flpRoleBulkButtons.TabIndex = 1
        Me.flpRoleBulkButtons.WrapContents = False
        '
        'btnRoleSelectAll
        '
        Me.btnRoleSelectAll.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnRoleSelectAll.FlatAppearance.BorderColor = System.Drawing.Color.DarkSlateGray
        Me.btnRoleSelectAll.FlatAppearance.BorderSize = 0
        Me.btnRoleSelectAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRoleSelectAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnRoleSelectAll.ForeColor = System.Drawing.Color.White
        Me.btnRoleSelectAll.Location = New System.Drawing.Point(3, 3)
        Me.btnRoleSelectAll.Name = "btnRoleSelectAll"
        Me.btnRoleSelectAll.Size = New System.Drawing.Size(100, 30)
        Me.btnRoleSelectAll.TabIndex = 0
        Me.btnRoleSelectAll.Text = "اختيار الكل"
        Me.btnRoleSelectAll.UseVisualStyleBackColor = False
        '
        'btnRoleClearAll
        '
        Me.btnRoleClearAll.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnRoleClearAll.FlatAppearance.BorderColor = System.Drawing.Color.DarkSlateGray
        Me.btnRoleClearAll.FlatAppearance.BorderSize = 0
        Me.btnRoleClearAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRoleClearAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnRoleClearAll.ForeColor = System.Drawing.Color.White
        Me.btnRoleClearAll.Location = New System.Drawing.Point(109, 3)
        Me.btnRoleClearAll.Name = "btnRoleClearAll"
        Me.btnRoleClearAll.Size = New System.Drawing.Size(100, 30)
        Me.btnRoleClearAll.TabIndex = 1
        Me.btnRoleClearAll.Text = "إلغاء الكل"
        Me.btnRoleClearAll.UseVisualStyleBackColor = False
        '
        'btnRoleSelectVisible
        '
        Me.btnRoleSelectVisible.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnRoleSelectVisible.FlatAppearance.BorderColor = System.Drawing.Color.DarkSlateGray
        Me.btnRoleSelectVisible.FlatAppearance.BorderSize = 0
        Me.btnRoleSelectVisible.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRoleSelectVisible.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnRoleSelectVisible.ForeColor = System.Drawing.Color.White
        Me.btnRoleSelectVisible.Location = New System.Drawing.Point(215, 3)
        Me.btnRoleSelectVisible.Name = "btnRoleSelectVisible"
        Me.btnRoleSelectVisible.Size = New System.Drawing.Size(110, 30)
        Me.btnRoleSelectVisible.TabIndex = 2
        Me.btnRoleSelectVisible.Text = "اختيار الظاهر"
        Me.btnRoleSelectVisible.UseVisualStyleBackColor = False
        '
        'btnRoleClearVisible
        '
        Me.btnRoleClearVisible.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnRoleClearVisible.FlatAppearance.BorderColor = System.Drawing.Color.DarkSlateGray
        Me.btnRoleClearVisible.FlatAppearance.BorderSize = 0
        Me.btnRoleClearVisible.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRoleClearVisible.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnRoleClearVisible.ForeColor = System.Drawing.Color.White
        Me.btnRoleClearVisible.Location = New System.Drawing.Point(331, 3)
        Me.btnRoleClearVisible.Name = "btnRoleClearVisible"
        Me.btnRoleClearVisible.Size = New System.Drawing.Size(110, 30)
        Me.btnRoleClearVisible.TabIndex = 3
        Me.btnRoleClearVisible.Text = "إلغاء الظاهر"
        Me.btnRoleClearVisible.UseVisualStyleBackColor = False
        '
        'dgvRoleScreens
        '
        Me.dgvRoleScreens.AllowUserToAddRows = False
        Me.dgvRoleScreens.AllowUserToDeleteRows = False
        Me.dgvRoleScreens.AllowUserToResizeRows = False
        Me.dgvRoleScreens.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvRoleScreens.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvRoleScreens.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgvRoleScreens.ColumnHeadersHeight = 29
        Me.dgvRoleScreens.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvRoleScreens.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgvRoleScreens.EnableHeadersVisualStyles = False
        Me.dgvRoleScreens.Location = New System.Drawing.Point(13, 87)
        Me.dgvRoleScreens.Name = "dgvRoleScreens"
        Me.dgvRoleScreens.RowHeadersVisible = False
        Me.dgvRoleScreens.RowHeadersWidth = 51
        Me.dgvRoleScreens.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvRoleScreens.Size = New System.Drawing.Size(874, 463)
        Me.dgvRoleScreens.TabIndex = 2
        '
        'tblSalaryMain
        '
        Me.tblSalaryMain.ColumnCount = 1
        Me.tblSalaryMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblSalaryMain.Controls.Add(Me.grpSalaryInput, 0, 0)
        Me.tblSalaryMain.Controls.Add(Me.dgvSalaryHistory, 0, 1)
        Me.tblSalaryMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblSalaryMain.Location = New System.Drawing.Point(6, 6)
        Me.tblSalaryMain.Name = "tblSalaryMain"
        Me.tblSalaryMain.Padding = New System.Windows.Forms.Padding(14, 12, 14, 12)
        Me.tblSalaryMain.RowCount = 2
        Me.tblSalaryMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 330.0!))
        Me.tblSalaryMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblSalaryMain.Size = New System.Drawing.Size(1300, 616)
        Me.tblSalaryMain.TabIndex = 0
        '
        'grpSalaryInput
        '
        Me.grpSalaryInput.BackColor = System.Drawing.Color.White
        Me.grpSalaryInput.Controls.Add(Me.tblSalaryInput)
        Me.grpSalaryInput.Controls.Add(Me.flpSalaryActions)
        Me.grpSalaryInput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSalaryInput.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpSalaryInput.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.grpSalaryInput.Location = New System.Drawing.Point(17, 15)
        Me.grpSalaryInput.Name = "grpSalaryInput"
        Me.grpSalaryInput.Size = New System.Drawing.Size(1266, 324)
        Me.grpSalaryInput.TabIndex = 0
        Me.grpSalaryInput.TabStop = False
        Me.grpSalaryInput.Text = "إضافة سجل مرتب"
        '
        'tblSalaryInput
        '
        Me.tblSalaryInput.ColumnCount = 4
        Me.tblSalaryInput.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.tblSalaryInput.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblSalaryInput.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.tblSalaryInput.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblSalaryInput.Controls.Add(Me.dtSalaryApplyDate, 1, 0)
        Me.tblSalaryInput.Controls.Add(Me.cboSalaryType, 3, 0)
        Me.tblSalaryInput.Controls.Add(Me.nudBasicSalary, 1, 1)
        Me.tblSalaryInput.Controls.Add(Me.nudVariableSalary, 3, 1)
        Me.tblSalaryInput.Controls.Add(Me.nudTaxExemption, 1, 2)
        Me.tblSalaryInput.Controls.Add(Me.nudOvertimeRate, 3, 2)
        Me.tblSalaryInput.Controls.Add(Me.nudEmployeeInsuranceBasic, 1, 3)
        Me.tblSalaryInput.Controls.Add(Me.nudCompanyInsuranceBasic, 3, 3)
        Me.tblSalaryInput.Controls.Add(Me.nudEmployeeInsuranceVariable, 1, 4)
        Me.tblSalaryInput.Controls.Add(Me.nudCompanyInsuranceVariable, 3, 4)
        Me.tblSalaryInput.Controls.Add(Me.nudTaxAmount, 1, 5)
        Me.tblSalaryInput.Controls.Add(Me.nudInsuranceDeduction, 3, 5)
        Me.tblSalaryInput.Controls.Add(Me.txtSalaryNotes, 1, 6)
        Me.tblSalaryInput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblSalaryInput.Location = New System.Drawing.Point(3, 22)
        Me.tblSalaryInput.Name = "tblSalaryInput"
        Me.tblSalaryInput.Padding = New System.Windows.Forms.Padding(12, 10, 12, 48)
        Me.tblSalaryInput.RowCount = 7
        Me.tblSalaryInput.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblSalaryInput.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblSalaryInput.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblSalaryInput.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblSalaryInput.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblSalaryInput.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblSalaryInput.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblSalaryInput.Size = New System.Drawing.Size(1260, 259)
        Me.tblSalaryInput.TabIndex = 0
        '
        'dtSalaryApplyDate
        '
        Me.dtSalaryApplyDate.CustomFormat = "yyyy/MM/dd"
        Me.dtSalaryApplyDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtSalaryApplyDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtSalaryApplyDate.Location = New System.Drawing.Point(633, 13)
        Me.dtSalaryApplyDate.Name = "dtSalaryApplyDate"
        Me.dtSalaryApplyDate.Size = New System.Drawing.Size(482, 26)
        Me.dtSalaryApplyDate.TabIndex = 1
        '
        'cboSalaryType
        '
        Me.cboSalaryType.BackColor = System.Drawing.Color.White
        Me.cboSalaryType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboSalaryType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSalaryType.Items.AddRange(New Object() {"بالشهر", "باليوم", "بالساعة"})
        Me.cboSalaryType.Location = New System.Drawing.Point(15, 13)
        Me.cboSalaryType.Name = "cboSalaryType"
        Me.cboSalaryType.Size = New System.Drawing.Size(482, 28)
        Me.cboSalaryType.TabIndex = 3
        '
        'nudBasicSalary
        '
        Me.nudBasicSalary.DecimalPlaces = 2
        Me.nudBasicSalary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nudBasicSalary.Location = New System.Drawing.Point(633, 45)
        Me.nudBasicSalary.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudBasicSalary.Name = "nudBasicSalary"
        Me.nudBasicSalary.Size = New System.Drawing.Size(482, 26)
        Me.nudBasicSalary.TabIndex = 5
        Me.nudBasicSalary.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudBasicSalary.ThousandsSeparator = True
        '
        'nudVariableSalary
        '
        Me.nudVariableSalary.DecimalPlaces = 2
        Me.nudVariableSalary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nudVariableSalary.Location = New System.Drawing.Point(15, 45)
        Me.nudVariableSalary.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudVariableSalary.Name = "nudVariableSalary"
        Me.nudVariableSalary.Size = New System.Drawing.Size(482, 26)
        Me.nudVariableSalary.TabIndex = 7
        Me.nudVariableSalary.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudVariableSalary.ThousandsSeparator = True
        '
        'nudTaxExemption
        '
        Me.nudTaxExemption.DecimalPlaces = 2
        Me.nudTaxExemption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nudTaxExemption.Location = New System.Drawing.Point(633, 77)
        Me.nudTaxExemption.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudTaxExemption.Name = "nudTaxExemption"
        Me.nudTaxExemption.Size = New System.Drawing.Size(482, 26)
        Me.nudTaxExemption.TabIndex = 9
        Me.nudTaxExemption.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudTaxExemption.ThousandsSeparator = True
        '
        'nudOvertimeRate
        '
        Me.nudOvertimeRate.DecimalPlaces = 2
        Me.nudOvertimeRate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nudOvertimeRate.Location = New System.Drawing.Point(15, 77)
        Me.nudOvertimeRate.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudOvertimeRate.Name = "nudOvertimeRate"
        Me.nudOvertimeRate.Size = New System.Drawing.Size(482, 26)
        Me.nudOvertimeRate.TabIndex = 11
        Me.nudOvertimeRate.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudOvertimeRate.ThousandsSeparator = True
        '
        'nudEmployeeInsuranceBasic
        '
        Me.nudEmployeeInsuranceBasic.DecimalPlaces = 2
        Me.nudEmployeeInsuranceBasic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nudEmployeeInsuranceBasic.Location = New System.Drawing.Point(633, 109)
        Me.nudEmployeeInsuranceBasic.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudEmployeeInsuranceBasic.Name = "nudEmployeeInsuranceBasic"
        Me.nudEmployeeInsuranceBasic.Size = New System.Drawing.Size(482, 26)
        Me.nudEmployeeInsuranceBasic.TabIndex = 13
        Me.nudEmployeeInsuranceBasic.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudEmployeeInsuranceBasic.ThousandsSeparator = True
        '
        'nudCompanyInsuranceBasic
        '
        Me.nudCompanyInsuranceBasic.DecimalPlaces = 2
        Me.nudCompanyInsuranceBasic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nudCompanyInsuranceBasic.Location = New System.Drawing.Point(15, 109)
        Me.nudCompanyInsuranceBasic.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudCompanyInsuranceBasic.Name = "nudCompanyInsuranceBasic"
        Me.nudCompanyInsuranceBasic.Size = New System.Drawing.Size(482, 26)
        Me.nudCompanyInsuranceBasic.TabIndex = 15
        Me.nudCompanyInsuranceBasic.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudCompanyInsuranceBasic.ThousandsSeparator = True
        '
        'nudEmployeeInsuranceVariable
        '
        Me.nudEmployeeInsuranceVariable.DecimalPlaces = 2
        Me.nudEmployeeInsuranceVariable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nudEmployeeInsuranceVariable.Location = New System.Drawing.Point(633, 141)
        Me.nudEmployeeInsuranceVariable.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudEmployeeInsuranceVariable.Name = "nudEmployeeInsuranceVariable"
        Me.nudEmployeeInsuranceVariable.Size = New System.Drawing.Size(482, 26)
        Me.nudEmployeeInsuranceVariable.TabIndex = 17
        Me.nudEmployeeInsuranceVariable.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudEmployeeInsuranceVariable.ThousandsSeparator = True
        '
        'nudCompanyInsuranceVariable
        '
        Me.nudCompanyInsuranceVariable.DecimalPlaces = 2
        Me.nudCompanyInsuranceVariable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nudCompanyInsuranceVariable.Location = New System.Drawing.Point(15, 141)
        Me.nudCompanyInsuranceVariable.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudCompanyInsuranceVariable.Name = "nudCompanyInsuranceVariable"
        Me.nudCompanyInsuranceVariable.Size = New System.Drawing.Size(482, 26)
        Me.nudCompanyInsuranceVariable.TabIndex = 19
        Me.nudCompanyInsuranceVariable.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudCompanyInsuranceVariable.ThousandsSeparator = True
        '
        'nudTaxAmount
        '
        Me.nudTaxAmount.DecimalPlaces = 2
        Me.nudTaxAmount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nudTaxAmount.Location = New System.Drawing.Point(633, 173)
        Me.nudTaxAmount.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudTaxAmount.Name = "nudTaxAmount"
        Me.nudTaxAmount.Size = New System.Drawing.Size(482, 26)
        Me.nudTaxAmount.TabIndex = 21
        Me.nudTaxAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudTaxAmount.ThousandsSeparator = True
        '
        'nudInsuranceDeduction
        '
        Me.nudInsuranceDeduction.DecimalPlaces = 2
        Me.nudInsuranceDeduction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nudInsuranceDeduction.Location = New System.Drawing.Point(15, 173)
        Me.nudInsuranceDeduction.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudInsuranceDeduction.Name = "nudInsuranceDeduction"
        Me.nudInsuranceDeduction.Size = New System.Drawing.Size(482, 26)
        Me.nudInsuranceDeduction.TabIndex = 23
        Me.nudInsuranceDeduction.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudInsuranceDeduction.ThousandsSeparator = True
        '
        'txtSalaryNotes
        '
        Me.txtSalaryNotes.BackColor = System.Drawing.Color.White
        Me.txtSalaryNotes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tblSalaryInput.SetColumnSpan(Me.txtSalaryNotes, 3)
        Me.txtSalaryNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSalaryNotes.Location = New System.Drawing.Point(15, 205)
        Me.txtSalaryNotes.Multiline = True
        Me.txtSalaryNotes.Name = "txtSalaryNotes"
        Me.txtSalaryNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSalaryNotes.Size = New System.Drawing.Size(1100, 3)
        Me.txtSalaryNotes.TabIndex = 25
        Me.txtSalaryNotes.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'flpSalaryActions
        '
        Me.flpSalaryActions.Controls.Add(Me.btnAddSalary)
        Me.flpSalaryActions.Controls.Add(Me.btnDeleteSalary)
        Me.flpSalaryActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.flpSalaryActions.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpSalaryActions.Location = New System.Drawing.Point(3, 281)
        Me.flpSalaryActions.Name = "flpSalaryActions"
        Me.flpSalaryActions.Size = New System.Drawing.Size(1260, 40)
        Me.flpSalaryActions.TabIndex = 1
        Me.flpSalaryActions.WrapContents = False
        '
        'btnAddSalary
        '
        Me.btnAddSalary.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnAddSalary.FlatAppearance.BorderColor = System.Drawing.Color.DarkSlateGray
        Me.btnAddSalary.FlatAppearance.BorderSize = 0
        Me.btnAddSalary.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddSalary.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnAddSalary.ForeColor = System.Drawing.Color.White
        Me.btnAddSalary.Location = New System.Drawing.Point(3, 3)
        Me.btnAddSalary.Name = "btnAddSalary"
        Me.btnAddSalary.Size = New System.Drawing.Size(100, 30)
        Me.btnAddSalary.TabIndex = 0
        Me.btnAddSalary.Text = "إضافة سجل"
        Me.btnAddSalary.UseVisualStyleBackColor = False
        '
        'btnDeleteSalary
        '
        Me.btnDeleteSalary.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnDeleteSalary.FlatAppearance.BorderColor = System.Drawing.Color.DarkSlateGray
        Me.btnDeleteSalary.FlatAppearance.BorderSize = 0
        Me.btnDeleteSalary.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDeleteSalary.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnDeleteSalary.ForeColor = System.Drawing.Color.White
        Me.btnDeleteSalary.Location = New System.Drawing.Point(109, 3)
        Me.btnDeleteSalary.Name = "btnDeleteSalary"
        Me.btnDeleteSalary.Size = New System.Drawing.Size(100, 30)
        Me.btnDeleteSalary.TabIndex = 1
        Me.btnDeleteSalary.Text = "حذف السجل"
        Me.btnDeleteSalary.UseVisualStyleBackColor = False
        '
        'dgvSalaryHistory
        '
        Me.dgvSalaryHistory.AllowUserToAddRows = False
        Me.dgvSalaryHistory.AllowUserToDeleteRows = False
        Me.dgvSalaryHistory.AllowUserToResizeRows = False
        Me.dgvSalaryHistory.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvSalaryHistory.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvSalaryHistory.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.dgvSalaryHistory.ColumnHeadersHeight = 29
        Me.dgvSalaryHistory.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3, Me.DataGridViewTextBoxColumn4, Me.DataGridViewTextBoxColumn5, Me.DataGridViewTextBoxColumn6, Me.DataGridViewTextBoxColumn7, Me.DataGridViewTextBoxColumn8, Me.DataGridViewTextBoxColumn9, Me.DataGridViewTextBoxColumn10, Me.DataGridViewTextBoxColumn11, Me.DataGridViewTextBoxColumn12, Me.DataGridViewTextBoxColumn13})
        Me.dgvSalaryHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvSalaryHistory.EnableHeadersVisualStyles = False
        Me.dgvSalaryHistory.Location = New System.Drawing.Point(17, 345)
        Me.dgvSalaryHistory.Name = "dgvSalaryHistory"
        Me.dgvSalaryHistory.RowHeadersVisible = False
        Me.dgvSalaryHistory.RowHeadersWidth = 51
        Me.dgvSalaryHistory.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvSalaryHistory.Size = New System.Drawing.Size(1266, 256)
        Me.dgvSalaryHistory.TabIndex = 1
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "تاريخ التطبيق"
        Me.DataGridViewTextBoxColumn1.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn1.Name = "ApplyDate"
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "نوعية المرتب"
        Me.DataGridViewTextBoxColumn2.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn2.Name = "SalaryType"
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.HeaderText = "قيمة المرتب"
        Me.DataGridViewTextBoxColumn3.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn3.Name = "BasicSalary"
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "مرتب متغير"
        Me.DataGridViewTextBoxColumn4.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn4.Name = "VariableSalary"
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.HeaderText = "إعفاء ضريبي"
        Me.DataGridViewTextBoxColumn5.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn5.Name = "TaxExemption"
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.HeaderText = "تأمين موظف"
        Me.DataGridViewTextBoxColumn6.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn6.Name = "EmployeeInsuranceBasic"
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.HeaderText = "تأمين شركة"
        Me.DataGridViewTextBoxColumn7.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn7.Name = "CompanyInsuranceBasic"
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.HeaderText = "متغير موظف"
        Me.DataGridViewTextBoxColumn8.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn8.Name = "EmployeeInsuranceVariable"
        '
        'DataGridViewTextBoxColumn9
        '
        Me.DataGridViewTextBoxColumn9.HeaderText = "متغير شركة"
        Me.DataGridViewTextBoxColumn9.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn9.Name = "CompanyInsuranceVariable"
        '
        'DataGridViewTextBoxColumn10
        '
        Me.DataGridViewTextBoxColumn10.HeaderText = "ساعة إضافي"
        Me.DataGridViewTextBoxColumn10.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn10.Name = "OvertimeRate"
        '
        'DataGridViewTextBoxColumn11
        '
        Me.DataGridViewTextBoxColumn11.HeaderText = "ضريبة"
        Me.DataGridViewTextBoxColumn11.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn11.Name = "TaxAmount"
        '
        'DataGridViewTextBoxColumn12
        '
        Me.DataGridViewTextBoxColumn12.HeaderText = "خصم تأمين"
        Me.DataGridViewTextBoxColumn12.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn12.Name = "InsuranceDeduction"
        '
        'DataGridViewTextBoxColumn13
        '
        Me.DataGridViewTextBoxColumn13.HeaderText = "ملاحظات"
        Me.DataGridViewTextBoxColumn13.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn13.Name = "SalaryNotes"
        '
        'tblRelativesMain
        '
        Me.tblRelativesMain.ColumnCount = 1
        Me.tblRelativesMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRelativesMain.Controls.Add(Me.grpRelativeInput, 0, 0)
        Me.tblRelativesMain.Controls.Add(Me.dgvRelatives, 0, 1)
        Me.tblRelativesMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblRelativesMain.Location = New System.Drawing.Point(6, 6)
        Me.tblRelativesMain.Name = "tblRelativesMain"
        Me.tblRelativesMain.Padding = New System.Windows.Forms.Padding(14, 12, 14, 12)
        Me.tblRelativesMain.RowCount = 2
        Me.tblRelativesMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 190.0!))
        Me.tblRelativesMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRelativesMain.Size = New System.Drawing.Size(1300, 616)
        Me.tblRelativesMain.TabIndex = 0
        '
        'grpRelativeInput
        '
        Me.grpRelativeInput.BackColor = System.Drawing.Color.White
        Me.grpRelativeInput.Controls.Add(Me.tblRelativeInput)
        Me.grpRelativeInput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpRelativeInput.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpRelativeInput.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.grpRelativeInput.Location = New System.Drawing.Point(17, 15)
        Me.grpRelativeInput.Name = "grpRelativeInput"
        Me.grpRelativeInput.Size = New System.Drawing.Size(1266, 184)
        Me.grpRelativeInput.TabIndex = 0
        Me.grpRelativeInput.TabStop = False
        Me.grpRelativeInput.Text = "إضافة قريب"
        '
        'tblRelativeInput
        '
        Me.tblRelativeInput.ColumnCount = 4
        Me.tblRelativeInput.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tblRelativeInput.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblRelativeInput.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tblRelativeInput.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblRelativeInput.Controls.Add(Me.txtRelativeName, 1, 0)
        Me.tblRelativeInput.Controls.Add(Me.cboRelativeRelationship, 3, 0)
        Me.tblRelativeInput.Controls.Add(Me.cboRelativeGender, 1, 1)
        Me.tblRelativeInput.Controls.Add(Me.dtRelativeBirthDate, 3, 1)
        Me.tblRelativeInput.Controls.Add(Me.flpRelativeActions, 1, 2)
        Me.tblRelativeInput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblRelativeInput.Location = New System.Drawing.Point(3, 22)
        Me.tblRelativeInput.Name = "tblRelativeInput"
        Me.tblRelativeInput.Padding = New System.Windows.Forms.Padding(12, 10, 12, 10)
        Me.tblRelativeInput.RowCount = 3
        Me.tblRelativeInput.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblRelativeInput.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblRelativeInput.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRelativeInput.Size = New System.Drawing.Size(1260, 159)
        Me.tblRelativeInput.TabIndex = 0
        '
        'txtRelativeName
        '
        Me.txtRelativeName.BackColor = System.Drawing.Color.White
        Me.txtRelativeName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRelativeName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRelativeName.Location = New System.Drawing.Point(633, 13)
        Me.txtRelativeName.Name = "txtRelativeName"
        Me.txtRelativeName.Size = New System.Drawing.Size(492, 26)
        Me.txtRelativeName.TabIndex = 1
        Me.txtRelativeName.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cboRelativeRelationship
        '
        Me.cboRelativeRelationship.BackColor = System.Drawing.Color.White
        Me.cboRelativeRelationship.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboRelativeRelationship.Items.AddRange(New Object() {"أب", "أم", "زوج", "زوجة", "أخ", "أخت", "ابن", "ابنة", "أخرى"})
        Me.cboRelativeRelationship.Location = New System.Drawing.Point(15, 13)
        Me.cboRelativeRelationship.Name = "cboRelativeRelationship"
        Me.cboRelativeRelationship.Size = New System.Drawing.Size(492, 28)
        Me.cboRelativeRelationship.TabIndex = 3
        '
        'cboRelativeGender
        '
        Me.cboRelativeGender.BackColor = System.Drawing.Color.White
        Me.cboRelativeGender.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboRelativeGender.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRelativeGender.Items.AddRange(New Object() {"ذكر", "أنثى"})
        Me.cboRelativeGender.Location = New System.Drawing.Point(633, 45)
        Me.cboRelativeGender.Name = "cboRelativeGender"
        Me.cboRelativeGender.Size = New System.Drawing.Size(492, 28)
        Me.cboRelativeGender.TabIndex = 5
        '
        'dtRelativeBirthDate
        '
        Me.dtRelativeBirthDate.CustomFormat = "yyyy/MM/dd"
        Me.dtRelativeBirthDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtRelativeBirthDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtRelativeBirthDate.Location = New System.Drawing.Point(15, 45)
        Me.dtRelativeBirthDate.Name = "dtRelativeBirthDate"
        Me.dtRelativeBirthDate.Size = New System.Drawing.Size(492, 26)
        Me.dtRelativeBirthDate.TabIndex = 7
        '
        'flpRelativeActions
        '
        Me.tblRelativeInput.SetColumnSpan(Me.flpRelativeActions, 3)
        Me.flpRelativeActions.Controls.Add(Me.chkRelativeWorking)
        Me.flpRelativeActions.Controls.Add(Me.btnAddRelative)
        Me.flpRelativeActions.Controls.Add(Me.btnDeleteRelative)
        Me.flpRelativeActions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpRelativeActions.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpRelativeActions.Location = New System.Drawing.Point(15, 77)
        Me.flpRelativeActions.Name = "flpRelativeActions"
        Me.flpRelativeActions.Size = New System.Drawing.Size(1110, 69)
        Me.flpRelativeActions.TabIndex = 9
        '
        'chkRelativeWorking
        '
        Me.chkRelativeWorking.AutoSize = True
        Me.chkRelativeWorking.Location = New System.Drawing.Point(3, 3)
        Me.chkRelativeWorking.Name = "chkRelativeWorking"
        Me.chkRelativeWorking.Size = New System.Drawing.Size(62, 24)
        Me.chkRelativeWorking.TabIndex = 0
        Me.chkRelativeWorking.Text = "يعمل"
        '
        'btnAddRelative
        '
        Me.btnAddRelative.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnAddRelative.FlatAppearance.BorderColor = System.Drawing.Color.DarkSlateGray
        Me.btnAddRelative.FlatAppearance.BorderSize = 0
        Me.btnAddRelative.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddRelative.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnAddRelative.ForeColor = System.Drawing.Color.White
        Me.btnAddRelative.Location = New System.Drawing.Point(71, 3)
        Me.btnAddRelative.Name = "btnAddRelative"
        Me.btnAddRelative.Size = New System.Drawing.Size(90, 30)
        Me.btnAddRelative.TabIndex = 1
        Me.btnAddRelative.Text = "إضافة"
        Me.btnAddRelative.UseVisualStyleBackColor = False
        '
        'btnDeleteRelative
        '
        Me.btnDeleteRelative.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnDeleteRelative.FlatAppearance.BorderColor = System.Drawing.Color.DarkSlateGray
        Me.btnDeleteRelative.FlatAppearance.BorderSize = 0
        Me.btnDeleteRelative.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDeleteRelative.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnDeleteRelative.ForeColor = System.Drawing.Color.White
        Me.btnDeleteRelative.Location = New System.Drawing.Point(167, 3)
        Me.btnDeleteRelative.Name = "btnDeleteRelative"
        Me.btnDeleteRelative.Size = New System.Drawing.Size(90, 30)
        Me.btnDeleteRelative.TabIndex = 2
        Me.btnDeleteRelative.Text = "حذف"
        Me.btnDeleteRelative.UseVisualStyleBackColor = False
        '
        'dgvRelatives
        '
        Me.dgvRelatives.AllowUserToAddRows = False
        Me.dgvRelatives.AllowUserToDeleteRows = False
        Me.dgvRelatives.AllowUserToResizeRows = False
        Me.dgvRelatives.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvRelatives.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle5.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvRelatives.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.dgvRelatives.ColumnHeadersHeight = 29
        Me.dgvRelatives.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn14, Me.DataGridViewTextBoxColumn15, Me.DataGridViewTextBoxColumn16, Me.DataGridViewTextBoxColumn17, Me.DataGridViewTextBoxColumn18})
        Me.dgvRelatives.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvRelatives.EnableHeadersVisualStyles = False
        Me.dgvRelatives.Location = New System.Drawing.Point(17, 205)
        Me.dgvRelatives.Name = "dgvRelatives"
        Me.dgvRelatives.RowHeadersVisible = False
        Me.dgvRelatives.RowHeadersWidth = 51
        Me.dgvRelatives.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvRelatives.Size = New System.Drawing.Size(1266, 396)
        Me.dgvRelatives.TabIndex = 1
        '
        'DataGridViewTextBoxColumn14
        '
        Me.DataGridViewTextBoxColumn14.HeaderText = "الاسم"
        Me.DataGridViewTextBoxColumn14.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn14.Name = "RelativeName"
        '
        'DataGridViewTextBoxColumn15
        '
        Me.DataGridViewTextBoxColumn15.HeaderText = "صلة القرابة"
        Me.DataGridViewTextBoxColumn15.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn15.Name = "Relationship"
        '
        'DataGridViewTextBoxColumn16
        '
        Me.DataGridViewTextBoxColumn16.HeaderText = "النوع"
        Me.DataGridViewTextBoxColumn16.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn16.Name = "RelativeGender"
        '
        'DataGridViewTextBoxColumn17
        '
        Me.DataGridViewTextBoxColumn17.HeaderText = "تاريخ الميلاد"
        Me.DataGridViewTextBoxColumn17.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn17.Name = "RelativeBirthDate"
        '
        'DataGridViewTextBoxColumn18
        '
        Me.DataGridViewTextBoxColumn18.HeaderText = "العمل"
        Me.DataGridViewTextBoxColumn18.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn18.Name = "RelativeWorking"
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 17.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1320, 42)
        Me.lblTitle.TabIndex = 2
        Me.lblTitle.Text = "بيانات الموظف0"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabPersonal)
        Me.tabMain.Controls.Add(Me.tabPermissions)
        Me.tabMain.Controls.Add(Me.tabRoles)
        Me.tabMain.Controls.Add(Me.tabSalary)
        Me.tabMain.Controls.Add(Me.tabRelatives)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.tabMain.ItemSize = New System.Drawing.Size(170, 34)
        Me.tabMain.Location = New System.Drawing.Point(0, 42)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.Padding = New System.Drawing.Point(18, 4)
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(1320, 670)
        Me.tabMain.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tabMain.TabIndex = 0
        '
        'tabPersonal
        '
        Me.tabPersonal.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tabPersonal.Controls.Add(Me.tblPersonalMain)
        Me.tabPersonal.Location = New System.Drawing.Point(4, 38)
        Me.tabPersonal.Name = "tabPersonal"
        Me.tabPersonal.Padding = New System.Windows.Forms.Padding(6)
        Me.tabPersonal.Size = New System.Drawing.Size(1312, 628)
        Me.tabPersonal.TabIndex = 0
        Me.tabPersonal.Text = "بيانات الموظف"
        '
        'tabPermissions
        '
        Me.tabPermissions.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tabPermissions.Controls.Add(Me.tblPermissionsMain)
        Me.tabPermissions.Location = New System.Drawing.Point(4, 38)
        Me.tabPermissions.Name = "tabPermissions"
        Me.tabPermissions.Padding = New System.Windows.Forms.Padding(6)
        Me.tabPermissions.Size = New System.Drawing.Size(1312, 628)
        Me.tabPermissions.TabIndex = 1
        Me.tabPermissions.Text = "الصلاحيات"
        '
        'tabRoles
        '
        Me.tabRoles.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tabRoles.Controls.Add(Me.tblRolesMain)
        Me.tabRoles.Location = New System.Drawing.Point(4, 38)
        Me.tabRoles.Name = "tabRoles"
        Me.tabRoles.Padding = New System.Windows.Forms.Padding(6)
        Me.tabRoles.Size = New System.Drawing.Size(1312, 628)
        Me.tabRoles.TabIndex = 2
        Me.tabRoles.Text = "الأدوار"
        '
        'tabSalary
        '
        Me.tabSalary.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tabSalary.Controls.Add(Me.tblSalaryMain)
        Me.tabSalary.Location = New System.Drawing.Point(4, 38)
        Me.tabSalary.Name = "tabSalary"
        Me.tabSalary.Padding = New System.Windows.Forms.Padding(6)
        Me.tabSalary.Size = New System.Drawing.Size(1312, 628)
        Me.tabSalary.TabIndex = 3
        Me.tabSalary.Text = "المرتب"
        '
        'tabRelatives
        '
        Me.tabRelatives.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tabRelatives.Controls.Add(Me.tblRelativesMain)
        Me.tabRelatives.Location = New System.Drawing.Point(4, 38)
        Me.tabRelatives.Name = "tabRelatives"
        Me.tabRelatives.Padding = New System.Windows.Forms.Padding(6)
        Me.tabRelatives.Size = New System.Drawing.Size(1312, 628)
        Me.tabRelatives.TabIndex = 4
        Me.tabRelatives.Text = "أقارب الموظف"
        '
        'pnlBottom
        '
        Me.pnlBottom.BackColor = System.Drawing.Color.White
        Me.pnlBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBottom.Controls.Add(Me.btnSave)
        Me.pnlBottom.Controls.Add(Me.btnClose)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 712)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(1320, 64)
        Me.pnlBottom.TabIndex = 1
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnSave.FlatAppearance.BorderColor = System.Drawing.Color.DarkSlateGray
        Me.btnSave.FlatAppearance.BorderSize = 0
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnSave.ForeColor = System.Drawing.Color.White
        Me.btnSave.Location = New System.Drawing.Point(610, 12)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(120, 38)
        Me.btnSave.TabIndex = 0
        Me.btnSave.Text = "حفظ  S"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnClose.FlatAppearance.BorderColor = System.Drawing.Color.DarkSlateGray
        Me.btnClose.FlatAppearance.BorderSize = 0
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(480, 12)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(120, 38)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "إغلاق  C"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'frmEmployeeEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(1320, 776)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.lblTitle)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEmployeeEditor"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "بيانات الموظف"
        Me.tblPersonalMain.ResumeLayout(False)
        Me.grpPersonalInfo.ResumeLayout(False)
        Me.tblPersonalInfo.ResumeLayout(False)
        Me.tblPersonalInfo.PerformLayout()
        Me.flpStatus.ResumeLayout(False)
        Me.flpStatus.PerformLayout()
        Me.grpProgramUser.ResumeLayout(False)
        Me.tblProgramUser.ResumeLayout(False)
        Me.tblProgramUser.PerformLayout()
        Me.grpSalesLimits.ResumeLayout(False)
        Me.tblSalesLimits.ResumeLayout(False)
        Me.tblSalesLimits.PerformLayout()
        CType(Me.nudMaxDiscountPercent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpGeneralPermissions.ResumeLayout(False)
        Me.tblPermissionsMain.ResumeLayout(False)
        Me.grpWarehouseAccess.ResumeLayout(False)
        CType(Me.dgvWarehouseAccess, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpPosPointAccess.ResumeLayout(False)
        CType(Me.dgvPosPointAccess, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tblRolesMain.ResumeLayout(False)
        Me.grpRoleInfo.ResumeLayout(False)
        Me.tblRoleInfo.ResumeLayout(False)
        Me.tblRoleInfo.PerformLayout()
        Me.flpRoleButtons.ResumeLayout(False)
        Me.grpRoleScreens.ResumeLayout(False)
        Me.tblRoleScreens.ResumeLayout(False)
        Me.tblRoleFilter.ResumeLayout(False)
        Me.tblRoleFilter.PerformLayout()
        Me.flpRoleBulkButtons.ResumeLayout(False)
        CType(Me.dgvRoleScreens, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tblSalaryMain.ResumeLayout(False)
        Me.grpSalaryInput.ResumeLayout(False)
        Me.tblSalaryInput.ResumeLayout(False)
        Me.tblSalaryInput.PerformLayout()
        CType(Me.nudBasicSalary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVariableSalary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTaxExemption, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudOvertimeRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudEmployeeInsuranceBasic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCompanyInsuranceBasic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudEmployeeInsuranceVariable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCompanyInsuranceVariable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTaxAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudInsuranceDeduction, System.ComponentModel.ISupportInitialize).EndInit()
        Me.flpSalaryActions.ResumeLayout(False)
        CType(Me.dgvSalaryHistory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tblRelativesMain.ResumeLayout(False)
        Me.grpRelativeInput.ResumeLayout(False)
        Me.tblRelativeInput.ResumeLayout(False)
        Me.tblRelativeInput.PerformLayout()
        Me.flpRelativeActions.ResumeLayout(False)
        Me.flpRelativeActions.PerformLayout()
        CType(Me.dgvRelatives, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabMain.ResumeLayout(False)
        Me.tabPersonal.ResumeLayout(False)
        Me.tabPermissions.ResumeLayout(False)
        Me.tabRoles.ResumeLayout(False)
        Me.tabSalary.ResumeLayout(False)
        Me.tabRelatives.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

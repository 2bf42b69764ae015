Partial Class frmEmployeeEditor
    Inherits System.Windows.Forms.Form

    Private Shared ReadOnly ThemePrimaryColor As Color = Color.DarkSlateGray

    Private WithEvents _chkLinkedCustomer As CheckBox
    Private WithEvents _cboLinkedCustomer As ComboBox
    Private WithEvents lblTitle As Label
    Private WithEvents tabMain As TabControl
    Private WithEvents tabPersonal As TabPage
    Private WithEvents tabPermissions As TabPage
    Private WithEvents tabRoles As TabPage
    Private WithEvents tabSalary As TabPage
    Private WithEvents tabRelatives As TabPage
    Private WithEvents pnlBottom As Panel
    Private WithEvents btnSave As Button
    Private WithEvents btnClose As Button
    Private WithEvents txtEmployeeCode As TextBox
    Private WithEvents txtEmployeeName As TextBox
    Private WithEvents cboJobTitle As ComboBox
    Private WithEvents cboQualification As ComboBox
    Private WithEvents txtBiometricCode As TextBox
    Private WithEvents lblBiometricCode As Label
    Private WithEvents txtNationalId As TextBox
    Private WithEvents txtMobile As TextBox
    Private WithEvents txtPhone As TextBox
    Private WithEvents txtEmail As TextBox
    Private WithEvents txtAddress As TextBox
    Private WithEvents dtBirthDate As DateTimePicker
    Private WithEvents cboGender As ComboBox
    Private WithEvents cboMaritalStatus As ComboBox
    Private WithEvents dtHireDate As DateTimePicker
    Private WithEvents cboWorkType As ComboBox
    Private WithEvents cboShiftName As ComboBox
    Private WithEvents chkProgramUser As CheckBox
    Private WithEvents txtProgramUserId As TextBox
    Private WithEvents txtProgramPassword As TextBox
    Private WithEvents txtProgramPasswordConfirm As TextBox
    Private WithEvents chkShowProgramPasswords As CheckBox
    Private WithEvents cboProgramUserType As ComboBox
    Private WithEvents chkDeliveryRep As CheckBox
    Private WithEvents chkIsActive As CheckBox
    Private WithEvents txtNotes As TextBox
    Private WithEvents nudMaxDiscountPercent As NumericUpDown
    Private WithEvents flpPermissionGroups As FlowLayoutPanel
    Private WithEvents dgvWarehouseAccess As DataGridView
    Private WithEvents dgvPosPointAccess As DataGridView
    Private WithEvents cboAssignedRole As ComboBox
    Private WithEvents cboRoleList As ComboBox
    Private WithEvents txtRoleName As TextBox
    Private WithEvents txtRoleNotes As TextBox
    Private WithEvents chkRoleIsActive As CheckBox
    Private WithEvents btnRoleNew As Button
    Private WithEvents btnRoleSave As Button
    Private WithEvents btnRoleDelete As Button
    Private WithEvents txtRoleScreenFilter As TextBox
    Private WithEvents btnRoleSelectAll As Button
    Private WithEvents btnRoleClearAll As Button
    Private WithEvents btnRoleSelectVisible As Button
    Private WithEvents btnRoleClearVisible As Button
    Private WithEvents lblRoleScreenSummary As Label
    Private WithEvents dgvRoleScreens As DataGridView
    Private WithEvents dtSalaryApplyDate As DateTimePicker
    Private WithEvents cboSalaryType As ComboBox
    Private WithEvents nudBasicSalary As NumericUpDown
    Private WithEvents nudVariableSalary As NumericUpDown
    Private WithEvents nudTaxExemption As NumericUpDown
    Private WithEvents nudEmployeeInsuranceBasic As NumericUpDown
    Private WithEvents nudCompanyInsuranceBasic As NumericUpDown
    Private WithEvents nudEmployeeInsuranceVariable As NumericUpDown
    Private WithEvents nudCompanyInsuranceVariable As NumericUpDown
    Private WithEvents nudOvertimeRate As NumericUpDown

End Class

' Validates and saves the employee editor's data, and loads security roles into the role combos
' and a roles list grid. btnSave_Click checks required fields in a fixed order. It then calls
' CollectEmployeeFromForm, which reads the controls and grids into one EmployeeInfo that goes to
' EmployeeHelper.SaveEmployee with the trimmed password. The SafeObjectTo* converters turn
' Nothing, DBNull or unparsable values into empty text, zero or False, so reading the grids does
' not throw on bad cells. Role combos are rebound by LoadRoles, which keeps the current
' selections. SyncProgramUserTypeWithAssignedRole then makes cboProgramUserType follow
' cboAssignedRole, guarded by the _isSyncingAssignedRole flag.
Imports System.Drawing.Printing
Imports Sales_and_Inventory_System.Theme
Imports ClosedXML.Excel

Partial Public Class frmEmployeeEditor
    Inherits Form

    ''' <summary>
    ''' Checks stop at the first failure. Each one warns, switches to tabPersonal where the later
    ''' fields live, and focuses the bad control, so nothing is saved until every check passes.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' Trim makes whitespace-only input count as empty.
        If txtEmployeeCode.Text.Trim() = "" Then
            MessageBox.Show("الرجاء إدخال كود الموظف.", "الموظفين", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtEmployeeCode.Focus()
            Return
        End If

        If txtEmployeeName.Text.Trim() = "" Then
            MessageBox.Show("الرجاء إدخال اسم الموظف.", "الموظفين", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtEmployeeName.Focus()
            Return
        End If

        ' Program-user fields are checked only when the box is ticked. Otherwise
        ' CollectEmployeeFromForm sends a blank ProgramUserID and ProgramUserType.
        If chkProgramUser.Checked Then
            If txtProgramUserId.Text.Trim() = "" Then
                MessageBox.Show("الرجاء إدخال اسم مستخدم البرنامج.", "الموظفين", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                tabMain.SelectedTab = tabPersonal
                txtProgramUserId.Focus()
                Return
            End If

            ' The role must have a positive RoleID. The blank placeholder row from BindRolesCombo
            ' has RoleID 0, so leaving the combo on it fails. So does a typed name that matches no
            ' row, which resolves with RoleID 0.
            Dim selectedRoleInfo = ResolveSelectedAssignedRole()
            If selectedRoleInfo Is Nothing OrElse selectedRoleInfo.RoleID <= 0 Then
                MessageBox.Show("الرجاء اختيار الدور المرتبط بالمستخدم.", "الموظفين", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                tabMain.SelectedTab = tabPersonal
                cboAssignedRole.Focus()
                Return
            End If

            ' A password is required for a new record (_employeeId <= 0), in copy mode, or when
            ' one is typed. Example: editing employee 7 with both boxes blank skips the block, and
            ' an empty password string is passed to SaveEmployee.
            Dim shouldValidatePassword = (_employeeId <= 0 OrElse _copyMode OrElse txtProgramPassword.Text.Trim() <> "")
            ' Typing only the confirmation also enters the block, so the empty-password check
            ' below catches it.
            If shouldValidatePassword OrElse txtProgramPasswordConfirm.Text.Trim() <> "" Then
                If txtProgramPassword.Text.Trim() = "" Then
                    MessageBox.Show("الرجاء إدخال كلمة مرور البرنامج.", "الموظفين", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    tabMain.SelectedTab = tabPersonal
                    txtProgramPassword.Focus()
                    Return
                End If

                ' This compares the untrimmed texts, while the emptiness check and the saved value
                ' use Trim. So "abc " against "abc" is rejected here.
                If txtProgramPassword.Text <> txtProgramPasswordConfirm.Text Then
                    MessageBox.Show("تأكيد كلمة المرور غير مطابق.", "الموظفين", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    tabMain.SelectedTab = tabPersonal
                    txtProgramPasswordConfirm.Focus()
                    Return
                End If
            End If
        End If

        ' These optional controls can be Nothing, and then their checks are skipped. A ticked
        ' discount limit needs a value above zero.
        If _chkUseInvoiceDiscountLimit IsNot Nothing AndAlso _chkUseInvoiceDiscountLimit.Checked AndAlso nudMaxDiscountPercent.Value <= 0 Then
            MessageBox.Show("الرجاء تحديد نسبة أكبر من صفر لحد خصم الفاتورة.", "الموظفين", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            tabMain.SelectedTab = tabPersonal
            nudMaxDiscountPercent.Focus()
            Return
        End If

        If _chkLinkedCustomer IsNot Nothing AndAlso _chkLinkedCustomer.Checked AndAlso GetLinkedCustomerIDFromForm() <= 0 Then
            MessageBox.Show("الرجاء اختيار العميل المرتبط بالموظف.", "الموظفين", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            tabMain.SelectedTab = tabPersonal
            _cboLinkedCustomer.Focus()
            Return
        End If

        ' Collecting and saving share one Try. Any exception shows its message and leaves the form
        ' open with the entered data intact.
        Try
            Dim employee = CollectEmployeeFromForm()
            Dim savedId = EmployeeHelper.SaveEmployee(cs, employee, txtProgramPassword.Text.Trim())
            ' The message is chosen from the id as collected, before saving. Copy mode has already
            ' zeroed EmployeeID, so new and copied records get the "saved" text and existing ones
            ' get the "edited" text.
            Dim actionText = If(employee.EmployeeID > 0 AndAlso Not _copyMode, "تم تعديل بيانات الموظف بنجاح.", "تم حفظ بيانات الموظف بنجاح.")

            ' Logging errors are swallowed, so a successful save is never reported as failed.
            Try
                ModFunc.LogFunc(If(CurrentUserId, ""), actionText & " الكود: " & employee.EmployeeCode)
            Catch
            End Try

            MessageBox.Show(actionText, "الموظفين", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Setting DialogResult to OK lets a caller that used ShowDialog tell a save apart from
            ' closing with btnClose.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "الموظفين", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' All text is trimmed, and dates keep only their Date part. Copy mode zeroes EmployeeID and
    ''' RegistrationID. MaxDiscountPercent is 0 whenever the limit box is absent or unticked.
    ''' </summary>
    Private Function CollectEmployeeFromForm() As EmployeeInfo
        Dim selectedRoleInfo = ResolveSelectedAssignedRole()

        Dim employee As New EmployeeInfo With {
            .EmployeeID = If(_copyMode, 0, _employeeId),
            .RegistrationID = If(_copyMode, 0, _registrationId),
            .EmployeeCode = txtEmployeeCode.Text.Trim(),
            .FullName = txtEmployeeName.Text.Trim(),
            .JobTitle = cboJobTitle.Text.Trim(),
            .Qualification = cboQualification.Text.Trim(),
            .NationalId = txtNationalId.Text.Trim(),
            .BiometricCode = txtBiometricCode.Text.Trim(),
            .MobileNo = txtMobile.Text.Trim(),
            .PhoneNo = txtPhone.Text.Trim(),
            .EmailAddress = txtEmail.Text.Trim(),
            .AddressLine = txtAddress.Text.Trim(),
            .BirthDate = dtBirthDate.Value.Date,
            .Gender = cboGender.Text.Trim(),
            .MaritalStatus = cboMaritalStatus.Text.Trim(),
            .HireDate = dtHireDate.Value.Date,
            .WorkType = cboWorkType.Text.Trim(),
            .ShiftName = cboShiftName.Text.Trim(),
            .Notes = txtNotes.Text.Trim(),
            .IsProgramUser = chkProgramUser.Checked,
            .ProgramUserID = If(chkProgramUser.Checked, txtProgramUserId.Text.Trim(), ""),
            .ProgramUserType = If(chkProgramUser.Checked AndAlso selectedRoleInfo IsNot Nothing, selectedRoleInfo.RoleName, ""),
            .IsDeliveryRepresentative = chkDeliveryRep.Checked,
            .IsActive = chkIsActive.Checked,
            .IsDeleted = False,
            .MaxDiscountPercent = If(_chkUseInvoiceDiscountLimit IsNot Nothing AndAlso _chkUseInvoiceDiscountLimit.Checked, nudMaxDiscountPercent.Value, 0D),
            .LinkedCustomerID = GetLinkedCustomerIDFromForm()
        }

        ' Seller fields are set only when the seller controls exist; otherwise they keep
        ' EmployeeInfo's defaults. Commission index 1 stores a fixed amount with percent 0. Any
        ' other index stores the value as a percent with the fixed amount Nothing.
        If _chkSeller IsNot Nothing Then
            employee.IsSeller = _chkSeller.Checked
            If _cboCommissionType.SelectedIndex = 1 Then
                employee.SellerFixedCommission = _nudCommission.Value
                employee.SellerCommissionPer = 0
            Else
                employee.SellerFixedCommission = Nothing
                employee.SellerCommissionPer = _nudCommission.Value
            End If
        End If

        ' RoleID and RoleName come from the same resolved role as ProgramUserType. Unlike
        ' ProgramUserType, they are filled even when the employee is not a program user.
        employee.PermissionKeys = GetCheckedPermissionKeys()
        employee.RoleID = If(selectedRoleInfo IsNot Nothing, selectedRoleInfo.RoleID, 0)
        employee.RoleName = If(selectedRoleInfo IsNot Nothing, selectedRoleInfo.RoleName, "")
        employee.AllowedWarehouseIds = GetAllowedIdsFromGrid(dgvWarehouseAccess)
        ' POS points and safes come from the same grid, split by each row's AccountType compared
        ' with the enum's integer value.
        employee.AllowedPosPointIds = GetAllowedCashIdsFromGrid(dgvPosPointAccess, FinanceAccountType.PosPoint)
        employee.AllowedSafeIds = GetAllowedCashIdsFromGrid(dgvPosPointAccess, FinanceAccountType.Safe)
        employee.Relatives = GetRelativesFromGrid()
        employee.SalaryHistory = GetSalaryHistoryFromGrid()

        Return employee
    End Function

    ''' <summary>
    ''' Collects the key of every checked item across all lists in _permissionLists. Items that are
    ''' not PermissionListItem, or have no Definition, are skipped. Duplicates are removed ignoring
    ''' case, keeping the first spelling: "Sales.View" and "sales.view" give one key.
    ''' </summary>
    Private Function GetCheckedPermissionKeys() As List(Of String)
        Dim result As New List(Of String)()

        For Each list In _permissionLists.Values
            For Each item As Object In list.CheckedItems
                Dim listItem = TryCast(item, PermissionListItem)
                If listItem IsNot Nothing AndAlso listItem.Definition IsNot Nothing Then
                    result.Add(listItem.Definition.KeyName)
                End If
            Next
        Next

        Return result.Distinct(StringComparer.OrdinalIgnoreCase).ToList()
    End Function

    ''' <summary>
    ''' Only rows whose Allowed cell converts to True are kept. An EntityID that does not parse
    ''' becomes 0 and is still added. Distinct drops repeated ids.
    ''' </summary>
    Private Function GetAllowedIdsFromGrid(grid As DataGridView) As List(Of Integer)
        Dim result As New List(Of Integer)()

        For Each row As DataGridViewRow In grid.Rows
            If row.IsNewRow Then Continue For
            Dim isAllowed = SafeObjectToBoolean(row.Cells("Allowed").Value)
            If isAllowed Then
                result.Add(SafeObjectToInteger(row.Cells("EntityID").Value))
            End If
        Next

        Return result.Distinct().ToList()
    End Function

    ''' <summary>
    ''' The AccountType cell is converted through its text, so it must hold a number. Text that does
    ''' not parse as an integer becomes 0 and matches only an enum member whose value is 0.
    ''' </summary>
    Private Function GetAllowedCashIdsFromGrid(grid As DataGridView, accountType As FinanceAccountType) As List(Of Integer)
        Dim result As New List(Of Integer)()

        For Each row As DataGridViewRow In grid.Rows
            If row.IsNewRow Then Continue For
            If SafeObjectToBoolean(row.Cells("Allowed").Value) = False Then Continue For
            If SafeObjectToInteger(row.Cells("AccountType").Value) = CInt(accountType) Then
                result.Add(SafeObjectToInteger(row.Cells("EntityID").Value))
            End If
        Next

        Return result.Distinct().ToList()
    End Function

    ''' <summary>
    ''' Rows with a blank RelativeName are dropped. IsWorking is True only when the cell text equals
    ''' the fixed label in the comparison. A birth date that does not parse under the current
    ''' culture leaves BirthDate at its default.
    ''' </summary>
    Private Function GetRelativesFromGrid() As List(Of EmployeeRelativeInfo)
        Dim result As New List(Of EmployeeRelativeInfo)()

        For Each row As DataGridViewRow In dgvRelatives.Rows
            If row.IsNewRow Then Continue For

            Dim relative As New EmployeeRelativeInfo()
            relative.RelativeName = SafeObjectToText(row.Cells("RelativeName").Value)
            relative.Relationship = SafeObjectToText(row.Cells("Relationship").Value)
            relative.Gender = SafeObjectToText(row.Cells("RelativeGender").Value)
            relative.IsWorking = String.Equals(SafeObjectToText(row.Cells("RelativeWorking").Value), "يعمل", StringComparison.OrdinalIgnoreCase)

            Dim birthDate As DateTime
            If DateTime.TryParse(SafeObjectToText(row.Cells("RelativeBirthDate").Value), birthDate) Then
                relative.BirthDate = birthDate
            End If

            If relative.RelativeName <> "" Then
                result.Add(relative)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Every non-new row is kept, even a blank one. Amounts that do not parse become 0, and an
    ''' unparsable ApplyDate keeps its default.
    ''' </summary>
    Private Function GetSalaryHistoryFromGrid() As List(Of EmployeeSalaryInfo)
        Dim result As New List(Of EmployeeSalaryInfo)()

        For Each row As DataGridViewRow In dgvSalaryHistory.Rows
            If row.IsNewRow Then Continue For

            Dim salaryItem As New EmployeeSalaryInfo()
            salaryItem.SalaryType = SafeObjectToText(row.Cells("SalaryType").Value)
            salaryItem.BasicSalary = SafeObjectToDecimal(row.Cells("BasicSalary").Value)
            salaryItem.VariableSalary = SafeObjectToDecimal(row.Cells("VariableSalary").Value)
            salaryItem.TaxExemption = SafeObjectToDecimal(row.Cells("TaxExemption").Value)
            salaryItem.EmployeeInsuranceBasic = SafeObjectToDecimal(row.Cells("EmployeeInsuranceBasic").Value)
            salaryItem.CompanyInsuranceBasic = SafeObjectToDecimal(row.Cells("CompanyInsuranceBasic").Value)
            salaryItem.EmployeeInsuranceVariable = SafeObjectToDecimal(row.Cells("EmployeeInsuranceVariable").Value)
            salaryItem.CompanyInsuranceVariable = SafeObjectToDecimal(row.Cells("CompanyInsuranceVariable").Value)
            salaryItem.OvertimeRate = SafeObjectToDecimal(row.Cells("OvertimeRate").Value)
            salaryItem.TaxAmount = SafeObjectToDecimal(row.Cells("TaxAmount").Value)
            salaryItem.InsuranceDeduction = SafeObjectToDecimal(row.Cells("InsuranceDeduction").Value)
            salaryItem.Notes = SafeObjectToText(row.Cells("SalaryNotes").Value)

            Dim applyDate As DateTime
            If DateTime.TryParse(SafeObjectToText(row.Cells("ApplyDate").Value), applyDate) Then
                salaryItem.ApplyDate = applyDate
            End If

            result.Add(salaryItem)
        Next

        Return result
    End Function

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Current selections are read before rebinding, because assigning a new DataSource resets
    ''' them. The assigned role is restored by id. The final sync then overwrites the program user
    ''' type with the assigned role's name, so the restored user type does not survive.
    ''' </summary>
    Private Sub LoadRoles()
        EmployeeHelper.EnsureDefaultSecurityRolesCatalog(cs)
        Dim dt = EmployeeHelper.GetSecurityRolesTable(cs)
        Dim selectedAssignedRoleId = GetSelectedComboId(cboAssignedRole)
        Dim selectedProgramUserType = GetComboRoleName(cboProgramUserType)

        BindRolesCombo(cboAssignedRole, dt)
        BindProgramUserTypeCombo(dt, selectedProgramUserType)

        If selectedAssignedRoleId > 0 Then
            SelectRoleInCombo(cboAssignedRole, selectedAssignedRoleId)
        End If

        SyncProgramUserTypeWithAssignedRole()
    End Sub

    ''' <summary>
    ''' Makes the same catalog call that LoadRoles does, without rebinding anything.
    ''' </summary>
    Private Sub EnsureDefaultSecurityRoles()
        EmployeeHelper.EnsureDefaultSecurityRolesCatalog(cs)
    End Sub

    ''' <summary>
    ''' Builds a one-column table of role names with a blank first row and no blank names; repeated
    ''' names stay as separate rows. It restores the previous name if there was one, otherwise it
    ''' selects the blank row.
    ''' </summary>
    Private Sub BindProgramUserTypeCombo(rolesTable As DataTable, selectedRoleName As String)
        If cboProgramUserType Is Nothing Then Return

        Dim comboTable As New DataTable()
        comboTable.Columns.Add("RoleName", GetType(String))

        Dim emptyRow = comboTable.NewRow()
        emptyRow("RoleName") = ""
        comboTable.Rows.Add(emptyRow)

        If rolesTable IsNot Nothing Then
            For Each dr As DataRow In rolesTable.Rows
                Dim roleName = SafeObjectToText(dr("RoleName"))
                If roleName = "" Then Continue For

                Dim newRow = comboTable.NewRow()
                newRow("RoleName") = roleName
                comboTable.Rows.Add(newRow)
            Next
        End If

        cboProgramUserType.DataSource = comboTable
        cboProgramUserType.DisplayMember = "RoleName"
        cboProgramUserType.ValueMember = "RoleName"

        If selectedRoleName <> "" Then
            cboProgramUserType.SelectedValue = selectedRoleName
        ElseIf cboProgramUserType.Items.Count > 0 Then
            cboProgramUserType.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Works on a copy, so inserting the placeholder leaves the caller's table unchanged; LoadRoles
    ''' passes that same table on to BindProgramUserTypeCombo. The table must have RoleID, RoleName,
    ''' Notes and IsActive columns, or filling the placeholder row throws.
    ''' </summary>
    Private Sub BindRolesCombo(combo As ComboBox, rolesTable As DataTable)
        Dim comboTable = rolesTable.Copy()

        Dim emptyRow = comboTable.NewRow()
        emptyRow("RoleID") = 0
        emptyRow("RoleName") = ""
        emptyRow("Notes") = ""
        emptyRow("IsActive") = True
        comboTable.Rows.InsertAt(emptyRow, 0)

        combo.DataSource = comboTable
        combo.DisplayMember = "RoleName"
        combo.ValueMember = "RoleID"
    End Sub

    ''' <summary>
    ''' An id missing from the list leaves SelectedIndex at -1, so the placeholder at index 0 is
    ''' selected instead.
    ''' </summary>
    Private Sub SelectRoleInCombo(combo As ComboBox, roleId As Integer)
        If combo Is Nothing Then Return
        combo.SelectedValue = roleId
        If combo.SelectedIndex < 0 AndAlso combo.Items.Count > 0 Then
            combo.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Tries three sources in turn: the selected DataRowView's RoleID, then a SelectedValue that is
    ''' itself a DataRowView, then SelectedValue parsed as an integer. Missing or DBNull values give
    ''' 0. Val reads the leading number, so "12" gives 12.
    ''' </summary>
    Private Function GetSelectedComboId(combo As ComboBox) As Integer
        If combo Is Nothing OrElse combo.SelectedValue Is Nothing OrElse combo.SelectedValue Is DBNull.Value Then Return 0

        Dim rowView = TryCast(combo.SelectedItem, DataRowView)
        If rowView IsNot Nothing AndAlso rowView.Row.Table.Columns.Contains("RoleID") Then
            If rowView("RoleID") Is DBNull.Value Then Return 0
            Return CInt(Val(rowView("RoleID").ToString()))
        End If

        If TypeOf combo.SelectedValue Is DataRowView Then
            Dim valueRowView As DataRowView = DirectCast(combo.SelectedValue, DataRowView)
            If valueRowView.Row.Table.Columns.Contains("RoleID") Then
                If valueRowView("RoleID") Is DBNull.Value Then Return 0
                Return CInt(Val(valueRowView("RoleID").ToString()))
            End If
            Return 0
        End If

        Return SafeObjectToInteger(combo.SelectedValue)
    End Function

    ''' <summary>
    ''' The displayed text is matched first, ignoring case, so a typed name that matches a role wins
    ''' over the selected id; the id is tried only after that. With no table match it returns what
    ''' it has. Example: typing "Cashier" with no such row and no selection gives RoleID 0 with that
    ''' name. The blank placeholder gives Nothing.
    ''' </summary>
    Private Function ResolveSelectedAssignedRole() As SecurityRoleInfo
        If cboAssignedRole Is Nothing Then Return Nothing

        Dim roleName = SafeObjectToText(cboAssignedRole.Text)
        Dim roleId = GetSelectedComboId(cboAssignedRole)
        ' The data source may be a DataView or a DataTable; BindRolesCombo assigns a DataTable.
        Dim sourceView = TryCast(cboAssignedRole.DataSource, DataView)
        Dim sourceTable As DataTable = Nothing

        If sourceView IsNot Nothing Then
            sourceTable = sourceView.Table
        Else
            sourceTable = TryCast(cboAssignedRole.DataSource, DataTable)
        End If

        If sourceTable IsNot Nothing Then
            If roleName <> "" Then
                For Each dr As DataRow In sourceTable.Rows
                    If SafeObjectToText(dr("RoleName")).Equals(roleName, StringComparison.OrdinalIgnoreCase) Then
                        Return New SecurityRoleInfo() With {
                            .RoleID = SafeObjectToInteger(dr("RoleID")),
                            .RoleName = SafeObjectToText(dr("RoleName"))
                        }
                    End If
                Next
            End If

            If roleId > 0 Then
                For Each dr As DataRow In sourceTable.Rows
                    If SafeObjectToInteger(dr("RoleID")) = roleId Then
                        Return New SecurityRoleInfo() With {
                            .RoleID = SafeObjectToInteger(dr("RoleID")),
                            .RoleName = SafeObjectToText(dr("RoleName"))
                        }
                    End If
                Next
            End If
        End If

        If roleId > 0 OrElse roleName <> "" Then
            Return New SecurityRoleInfo() With {
                .RoleID = roleId,
                .RoleName = roleName
            }
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Every conversion below goes through this one, so the text is trimmed before parsing.
    ''' </summary>
    Private Function SafeObjectToText(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return value.ToString().Trim()
    End Function

    ''' <summary>
    ''' Parsing is strict: "12.0" or "abc" gives 0, because Integer.TryParse rejects decimals.
    ''' </summary>
    Private Function SafeObjectToInteger(value As Object) As Integer
        Dim result As Integer = 0
        Integer.TryParse(SafeObjectToText(value), result)
        Return result
    End Function

    ''' <summary>
    ''' Parses with the current culture's separators; failure gives 0.
    ''' </summary>
    Private Function SafeObjectToDecimal(value As Object) As Decimal
        Dim result As Decimal = 0D
        Decimal.TryParse(SafeObjectToText(value), result)
        Return result
    End Function

    ''' <summary>
    ''' A real Boolean is returned as is. Text must read "True" or "False" in any case; anything
    ''' else, such as "1", gives False.
    ''' </summary>
    Private Function SafeObjectToBoolean(value As Object) As Boolean
        If TypeOf value Is Boolean Then Return CBool(value)
        Dim result As Boolean = False
        Boolean.TryParse(SafeObjectToText(value), result)
        Return result
    End Function

    ''' <summary>
    ''' Prefers RoleName from the selected row and falls back to the combo's text when the item is
    ''' not a DataRowView.
    ''' </summary>
    Private Function GetComboRoleName(combo As ComboBox) As String
        If combo Is Nothing Then Return ""

        Dim rowView = TryCast(combo.SelectedItem, DataRowView)
        If rowView IsNot Nothing AndAlso rowView.Row.Table.Columns.Contains("RoleName") Then
            Return SafeObjectToText(rowView("RoleName"))
        End If

        Return SafeObjectToText(combo.Text)
    End Function

    ''' <summary>
    ''' The flag stops re-entry if setting SelectedValue fires selection handlers that call back
    ''' here. Finally clears it even if an exception is thrown.
    ''' </summary>
    Private Sub SyncProgramUserTypeWithAssignedRole()
        If cboAssignedRole Is Nothing OrElse cboProgramUserType Is Nothing Then Return
        If _isSyncingAssignedRole Then Return

        Dim assignedRoleName = GetComboRoleName(cboAssignedRole)
        _isSyncingAssignedRole = True
        Try
            cboProgramUserType.SelectedValue = assignedRoleName
            ' When the name is not in the list, SelectedIndex is -1, so the name is shown as plain
            ' text instead.
            If cboProgramUserType.SelectedIndex < 0 Then
                cboProgramUserType.Text = assignedRoleName
            End If
        Finally
            _isSyncingAssignedRole = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds the host only once. It moves flpRoleButtons out of tblRoleInfo into a two-row panel:
    ''' 40 pixels for the buttons, and the rest for a read-only grid. The host is placed at column
    ''' 0, row 5, spanning two columns. The SelectionChanged handler is added inside this guard, so
    ''' repeated calls do not attach it twice.
    ''' </summary>
    Private Sub ConfigureRolesListGrid()
        If tblRoleInfo Is Nothing OrElse flpRoleButtons Is Nothing Then Return

        If _rolesPanelHost Is Nothing Then
            _rolesPanelHost = New TableLayoutPanel() With {
                .ColumnCount = 1,
                .Dock = DockStyle.Fill,
                .BackColor = Color.White,
                .Margin = New Padding(0)
            }
            _rolesPanelHost.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
            _rolesPanelHost.RowCount = 2
            _rolesPanelHost.RowStyles.Add(New RowStyle(SizeType.Absolute, 40.0F))
            _rolesPanelHost.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))

            tblRoleInfo.Controls.Remove(flpRoleButtons)
            flpRoleButtons.Dock = DockStyle.Fill
            flpRoleButtons.Margin = New Padding(0, 0, 0, 6)
            _rolesPanelHost.Controls.Add(flpRoleButtons, 0, 0)

            _rolesGrid = New DataGridView() With {
                .Name = "dgvRolesList",
                .Dock = DockStyle.Fill,
                .AllowUserToAddRows = False,
                .AllowUserToDeleteRows = False,
                .AllowUserToResizeRows = False,
                .AllowUserToOrderColumns = False,
                .ReadOnly = True,
                .MultiSelect = False,
                .RowHeadersVisible = False,
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
                .AutoGenerateColumns = False,
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
                .BackgroundColor = Color.White,
                .BorderStyle = BorderStyle.FixedSingle,
                .RightToLeft = RightToLeft.Yes
            }
            _rolesGrid.DefaultCellStyle.Font = New Font("Tajawal", 9.0F, FontStyle.Regular)
            _rolesGrid.ColumnHeadersDefaultCellStyle.Font = New Font("Tajawal", 9.0F, FontStyle.Bold)
            _rolesGrid.ColumnHeadersDefaultCellStyle.BackColor = ThemePrimaryColor
            _rolesGrid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
            _rolesGrid.EnableHeadersVisualStyles = False
            _rolesGrid.RowTemplate.Height = 28
            AddHandler _rolesGrid.SelectionChanged, AddressOf dgvRolesList_SelectionChanged
            _rolesPanelHost.Controls.Add(_rolesGrid, 0, 1)

            tblRoleInfo.Controls.Add(_rolesPanelHost, 0, 5)
            tblRoleInfo.SetColumnSpan(_rolesPanelHost, 2)
        End If

        ' Columns are cleared and rebuilt on every call, so calling again does not duplicate them.
        _rolesGrid.Columns.Clear()

        ' RoleID is bound but hidden, so each row still carries its id without showing it.
        Dim roleIdColumn As New DataGridViewTextBoxColumn() With {
            .Name = "RoleID",
            .DataPropertyName = "RoleID",
            .Visible = False
        }
        _rolesGrid.Columns.Add(roleIdColumn)

        Dim roleNameColumn As New DataGridViewTextBoxColumn() With {
            .Name = "RoleName",
            .DataPropertyName = "RoleName",
            .HeaderText = "الأدوار الموجودة",
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        }
        _rolesGrid.Columns.Add(roleNameColumn)

        Dim isActiveColumn As New DataGridViewCheckBoxColumn() With {
            .Name = "IsActive",
            .DataPropertyName = "IsActive",
            .HeaderText = "نشط",
            .Width = 55,
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        }
        _rolesGrid.Columns.Add(isActiveColumn)

        ' AutoGenerateColumns is False, so only the three defined columns show. Binding through
        ' _rolesListBinding lets BindRolesGrid swap the data without touching the columns.
        _rolesGrid.DataSource = _rolesListBinding
    End Sub

    ''' <summary>
    ''' Does nothing until ConfigureRolesListGrid has created the grid. It binds a copy of the table
    ''' and clears the selection, so no row looks selected after a rebind.
    ''' </summary>
    Private Sub BindRolesGrid(rolesTable As DataTable)
        If _rolesGrid Is Nothing Then Return
        Dim gridTable = rolesTable.Copy()
        _rolesListBinding.DataSource = gridTable
        _rolesGrid.ClearSelection()
    End Sub

End Class

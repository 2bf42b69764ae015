' Builds the employee editor at runtime and fills it from the database. The constructor loads
' permission definitions, then the designer layout, then adds runtime-only controls: the
' sales-limit checkbox, seller commission inputs and one permission list per group. On Load, each
' input is reset to a default and the lookup grids are filled; an existing employee's record then
' overwrites those defaults, and copy mode clears the identity fields afterwards. Checkbox
' handlers keep dependent inputs enabled or disabled to match their checkbox. The tables behind
' _permissionLists and the access grids are what later code reads back.
Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Public Class frmEmployeeEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Maps each permission group name to its list, matched case-insensitively;
    ''' PopulatePermissionGroups fills it and SetPermissionChecks walks all its values.
    ''' </summary>
    Private ReadOnly _permissionLists As New Dictionary(Of String, CheckedListBox)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _roleScreensBinding As New BindingSource()
    Private ReadOnly _rolesListBinding As New BindingSource()
    ''' <summary>
    ''' Snapshot of the program user type texts the designer placed in cboProgramUserType, taken
    ''' before any runtime code changes that combo.
    ''' </summary>
    Private ReadOnly _legacyProgramUserTypes As New List(Of String)
    Private _isSyncingRoleSelection As Boolean = False
    Private _isSyncingAssignedRole As Boolean = False
    Private _isLoadingRoleEditor As Boolean = False
    Private _roleEditorDirty As Boolean = False

    ''' <summary>
    ''' Definitions must exist before the runtime layout builds one checked list per group. Under
    ''' the designer an empty list is used and the runtime steps are skipped, so no helper call or
    ''' layout change runs there.
    ''' </summary>
    Public Sub New(employeeId As Integer, Optional copyMode As Boolean = False)
        _employeeId = employeeId
        _copyMode = copyMode
        Dim designerHosted As Boolean = IsDesignerHosted()
        _permissionDefinitions = If(designerHosted, New List(Of EmployeePermissionDefinition)(), EmployeeHelper.GetEmployeePermissionDefinitions())
        If Not designerHosted Then EnsureAdditionalPermissionDefinitions(_permissionDefinitions)
        InitializeComponent()
        If designerHosted Then Return
        CaptureLegacyProgramUserTypes()
        InitializeEditorRuntimeLayout()
    End Sub

    ''' <summary>
    ''' UsageMode alone can report runtime in some designer cases, so the host process name is
    ''' checked as a second test; if the process cannot be read, the form is treated as running
    ''' normally.
    ''' </summary>
    Private Shared Function IsDesignerHosted() As Boolean
        Dim hosted As Boolean
        If LicenseManager.UsageMode = LicenseUsageMode.Designtime Then
            hosted = True
        Else
            Try
                Dim processName As String = Process.GetCurrentProcess().ProcessName
                hosted = processName.Equals("devenv", StringComparison.OrdinalIgnoreCase)
            Catch ex As Exception
                hosted = False
            End Try
        End If
        Return hosted
    End Function

    ''' <summary>
    ''' Appends the pending-inventory-delete permission only when no definition already has that
    ''' key, compared case-insensitively, so repeated calls add it at most once. A null list is
    ''' ignored.
    ''' </summary>
    Private Sub EnsureAdditionalPermissionDefinitions(definitions As List(Of EmployeePermissionDefinition))
        If definitions Is Nothing Then Return
        If Not definitions.Any(Function(x) x.KeyName.Equals("periodic_inventory_delete_pending", StringComparison.OrdinalIgnoreCase)) Then definitions.Add(New EmployeePermissionDefinition() With {.GroupName = "مخازن", .KeyName = "periodic_inventory_delete_pending", .DisplayText = "إمكانية حذف أذون الجرد غير النهائية"})
    End Sub

    ''' <summary>
    ''' Empty texts are skipped, and a text that matches an earlier one apart from letter case is
    ''' kept only once.
    ''' </summary>
    Private Sub CaptureLegacyProgramUserTypes()
        _legacyProgramUserTypes.Clear()
        If cboProgramUserType Is Nothing Then Return
        For Each item As Object In cboProgramUserType.Items
            Dim typeText As String = SafeObjectToText(item)
            If typeText = "" Then
            Else
                If Not _legacyProgramUserTypes.Any(Function(x) String.Equals(x, typeText, StringComparison.OrdinalIgnoreCase)) Then _legacyProgramUserTypes.Add(typeText)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The order matters: EnsureSellerControls places its row from the row of lblDiscountInfo,
    ''' which EnsureSalesLimitControls has just moved to row 2. The discount UI state is applied
    ''' once here, so the percent box starts disabled until the checkbox is ticked.
    ''' </summary>
    Private Sub InitializeEditorRuntimeLayout()
        If _copyMode Then
            Text = "نسخ بيانات الموظف"
            lblTitle.Text = "نسخ بيانات الموظف"
        Else
            Text = "بيانات الموظف"
            lblTitle.Text = "بيانات الموظف"
        End If
        HideLegacyRoleManagementTab()
        EnsureSalesLimitControls()
        EnsureSellerControls()
        AddHandler _chkLinkedCustomer.CheckedChanged, AddressOf LinkedCustomerCheckedChanged
        ApplyInvoiceDiscountLimitUiState()
        PopulatePermissionGroups()
    End Sub

    ''' <summary>
    ''' The customer combo can only be changed while the link checkbox is ticked.
    ''' </summary>
    Private Sub LinkedCustomerCheckedChanged(sender As Object, e As EventArgs)
        If _cboLinkedCustomer IsNot Nothing Then _cboLinkedCustomer.Enabled = _chkLinkedCustomer.Checked
    End Sub

    ''' <summary>
    ''' Row ID 0 is a placeholder meaning no customer. Database rows with ID 0 or less are skipped
    ''' so none can be mistaken for it. A row with code 17 and name Main shows as "17 - Main"; a row
    ''' with an empty code shows only its name.
    ''' </summary>
    Private Sub LoadLinkedCustomerOptions()
        If _cboLinkedCustomer Is Nothing Then Return
        Dim table As New DataTable : table.Columns.Add("ID", GetType(Integer)) : table.Columns.Add("DisplayText", GetType(String)) : table.Rows.Add(0, "-- اختر عميلًا --")
        Using cn As New SqlConnection(cs), cmd As New SqlCommand("SELECT ID, RTRIM(ISNULL(CustomerID,'')) AS CustomerID, RTRIM(ISNULL([Name],'')) AS CustomerName FROM dbo.Customer ORDER BY [Name], CustomerID", cn)
            cn.Open()
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim id = If(r.IsDBNull(0), 0, Convert.ToInt32(r(0))) : If id <= 0 Then Continue While
                    Dim code = If(r.IsDBNull(1), "", r(1).ToString().Trim()) : Dim nm = If(r.IsDBNull(2), "", r(2).ToString().Trim()) : table.Rows.Add(id, If(code = "", nm, code & " - " & nm))
                End While
            End Using
        End Using
        ' DisplayMember and ValueMember are set before DataSource so the combo binds to the right
        ' columns from the start.
        _cboLinkedCustomer.DisplayMember = "DisplayText" : _cboLinkedCustomer.ValueMember = "ID" : _cboLinkedCustomer.DataSource = table
    End Sub

    ''' <summary>
    ''' Returns 0 when the link is off or the combo is missing. Otherwise the selected value passes
    ''' through Val, so a null selection or the placeholder row also gives 0.
    ''' </summary>
    Private Function GetLinkedCustomerIDFromForm() As Integer
        If _chkLinkedCustomer Is Nothing OrElse Not _chkLinkedCustomer.Checked OrElse _cboLinkedCustomer Is Nothing Then Return 0
        Return CInt(Val((If(_cboLinkedCustomer.SelectedValue, 0)).ToString()))
    End Function

    ''' <summary>
    ''' Safe to call more than once: the checkbox is created only once, and the table is rebuilt
    ''' only when the checkbox is not yet in it. The final layout is row 0 for the checkbox across
    ''' both columns, row 1 for the percent label and box, and row 2 for the info text filling the
    ''' remaining height.
    ''' </summary>
    Private Sub EnsureSalesLimitControls()
        If tblSalesLimits Is Nothing Then Return
        If _chkUseInvoiceDiscountLimit Is Nothing Then _chkUseInvoiceDiscountLimit = New CheckBox() With {.AutoSize = True, .Text = "تفعيل حد أقصى لخصم الفاتورة", .ForeColor = ThemePrimaryColor, .Anchor = AnchorStyles.Right, .Margin = New Padding(3, 3, 3, 6)}
        If Not tblSalesLimits.Controls.Contains(_chkUseInvoiceDiscountLimit) Then
            tblSalesLimits.SuspendLayout()
            Try
                tblSalesLimits.RowStyles.Clear() : tblSalesLimits.RowCount = 3 : tblSalesLimits.RowStyles.Add(New RowStyle(SizeType.Absolute, 34)) : tblSalesLimits.RowStyles.Add(New RowStyle(SizeType.Absolute, 34)) : tblSalesLimits.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
                tblSalesLimits.Controls.Add(_chkUseInvoiceDiscountLimit, 0, 0) : tblSalesLimits.SetColumnSpan(_chkUseInvoiceDiscountLimit, 2) : tblSalesLimits.SetRow(Label22, 1) : tblSalesLimits.SetRow(nudMaxDiscountPercent, 1) : tblSalesLimits.SetRow(lblDiscountInfo, 2)
            Finally : tblSalesLimits.ResumeLayout() : End Try
        End If
        ' The texts are reset on every call, but ApplyInvoiceDiscountLimitUiState later replaces
        ' the info text to match the checkbox.
        If Label22 IsNot Nothing Then Label22.Text = "نسبة الخصم %"
        If lblDiscountInfo IsNot Nothing Then lblDiscountInfo.Text = "عند تفعيل هذا الخيار يتم منع المستخدم من تجاوز نسبة خصم الفاتورة المحددة أثناء البيع."
    End Sub


    ''' <summary>
    ''' Runs once, because the early return fires as soon as the seller checkbox exists.
    ''' </summary>
    Private Sub EnsureSellerControls()
        If _chkSeller IsNot Nothing Then Return

        _chkSeller = New CheckBox() With {.AutoSize = True, .Text = "بائع في المبيعات", .Name = "chkSeller"}
        flpStatus.Controls.Add(_chkSeller)
        ' Places the seller checkbox right after the delivery checkbox; if that checkbox is not in
        ' the panel, IndexOf gives -1 and the seller box goes first.
        flpStatus.Controls.SetChildIndex(_chkSeller, flpStatus.Controls.IndexOf(chkDeliveryRep) + 1)

        _cboCommissionType = New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 80, .Name = "cboSellerCommissionType"}

        _cboCommissionType.Items.AddRange(New Object() {"نسبة %", "قيمة لكل فاتورة"})
        _cboCommissionType.SelectedIndex = 0
        _nudCommission = New NumericUpDown() With {.DecimalPlaces = 2, .Maximum = 1000000D, .Width = 120, .TextAlign = HorizontalAlignment.Center, .ThousandsSeparator = True, .Name = "nudSellerCommission"}

        AddHandler _cboCommissionType.SelectedIndexChanged, Sub() OnSellerCommissionTypeChanged()
        ' Index 0 (percent) is selected, so the starting cap is 100 to match it; choosing the
        ' per-invoice type raises it through the handler.
        _nudCommission.Maximum = 100D

        Dim flpComm = New FlowLayoutPanel() With {.FlowDirection = FlowDirection.RightToLeft, .WrapContents = False, .Dock = DockStyle.Fill, .Margin = Padding.Empty}
        flpComm.Controls.Add(_cboCommissionType)
        flpComm.Controls.Add(_nudCommission)

        ' Font and color are copied from the discount label so the new row matches the existing
        ' rows.
        Dim lblComm = New Label() With {.Text = "عمولة البائع / التوصيل", .AutoSize = False, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleRight, .Font = Label22.Font, .ForeColor = Label22.ForeColor}

        tblSalesLimits.SuspendLayout()
        Try
            ' With the info text at row 2, RowCount becomes 4: rows 0 to 2 are fixed at 34 and row
            ' 3 fills the rest. The commission label and inputs take row 2, and the info text
            ' moves down to row 3.
            Dim rowIndex = tblSalesLimits.GetRow(lblDiscountInfo)
            tblSalesLimits.RowStyles.Clear()
            tblSalesLimits.RowCount = rowIndex + 2
            For i = 0 To rowIndex : tblSalesLimits.RowStyles.Add(New RowStyle(SizeType.Absolute, 34)) : Next
            tblSalesLimits.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
            tblSalesLimits.Controls.Add(lblComm, 0, rowIndex)
            tblSalesLimits.Controls.Add(flpComm, 1, rowIndex)
            tblSalesLimits.SetRow(lblDiscountInfo, rowIndex + 1)
        Finally
            tblSalesLimits.ResumeLayout()
        End Try
    End Sub
    ''' <summary>
    ''' A percent is capped at 100; a fixed amount per invoice keeps the wide cap.
    ''' </summary>
    Private Sub OnSellerCommissionTypeChanged()
        ' NumericUpDown clamps Value when Maximum drops below it, so going from a fixed 250 back
        ' to percent leaves the value at 100.
        If _cboCommissionType Is Nothing OrElse _nudCommission Is Nothing Then Return
        _nudCommission.Maximum = If(_cboCommissionType.SelectedIndex = 1, 1000000D, 100D)
    End Sub
    ''' <summary>
    ''' Runs at startup, after defaults and after loading so the percent box and info text always
    ''' follow the checkbox; a missing checkbox counts as unchecked.
    ''' </summary>
    Private Sub ApplyInvoiceDiscountLimitUiState()
        If nudMaxDiscountPercent Is Nothing Then Return
        Dim limitEnabled = _chkUseInvoiceDiscountLimit IsNot Nothing AndAlso _chkUseInvoiceDiscountLimit.Checked
        nudMaxDiscountPercent.Enabled = limitEnabled : nudMaxDiscountPercent.BackColor = If(limitEnabled, Color.White, Color.WhiteSmoke)
        If lblDiscountInfo IsNot Nothing Then lblDiscountInfo.Text = If(limitEnabled, "سيتم تطبيق هذا الحد على خصم الفاتورة بالكامل في شاشة البيع.", "عند إلغاء التفعيل لن يُسمح للمستخدم بعمل خصم على مستوى الفاتورة.")
    End Sub
    ''' <summary>
    ''' Also fires when code sets Checked, as InitializeDefaults and LoadEmployeeData do.
    ''' </summary>
    Private Sub _chkUseInvoiceDiscountLimit_CheckedChanged(sender As Object, e As EventArgs) Handles _chkUseInvoiceDiscountLimit.CheckedChanged
        ApplyInvoiceDiscountLimitUiState()
    End Sub

    ''' <summary>
    ''' The roles tab is removed from view only if it is still attached, so repeated calls do
    ''' nothing.
    ''' </summary>
    Private Sub HideLegacyRoleManagementTab()
        If tabMain IsNot Nothing AndAlso tabRoles IsNot Nothing AndAlso tabMain.TabPages.Contains(tabRoles) Then tabMain.TabPages.Remove(tabRoles)
    End Sub

    ''' <summary>
    ''' Rebuilds from scratch each time: existing group boxes and the lookup table are cleared
    ''' first. Groups are ordered by name, and each gets a fixed-size box holding a check-on-click
    ''' list of its definitions, all unchecked.
    ''' </summary>
    Private Sub PopulatePermissionGroups()
        If flpPermissionGroups Is Nothing Then Return
        flpPermissionGroups.Controls.Clear()
        _permissionLists.Clear()
        Dim groupItems As List(Of EmployeePermissionDefinition)
        Dim groupBox As GroupBox
        Dim permissionList As CheckedListBox
        For Each groupName As String In _permissionDefinitions.Select(Function(x) x.GroupName).Distinct().OrderBy(Function(x) x)
            groupItems = _permissionDefinitions.Where(Function(x) x.GroupName = groupName).ToList()
            groupBox = New GroupBox() With {.Text = groupName, .Width = 310, .Height = 170, .BackColor = Color.White, .ForeColor = ThemePrimaryColor, .Font = New Font("Tajawal", 9.0F, FontStyle.Bold)}
            permissionList = New CheckedListBox() With {.Dock = DockStyle.Fill, .CheckOnClick = True, .Font = New Font("Tajawal", 9.0F, FontStyle.Regular), .BackColor = Color.White, .BorderStyle = BorderStyle.None}
            For Each definition As EmployeePermissionDefinition In groupItems
                permissionList.Items.Add(New PermissionListItem() With {.Definition = definition}, False)
            Next
            groupBox.Controls.Add(permissionList)
            flpPermissionGroups.Controls.Add(groupBox)
            ' The key is the group name, so a later group whose name matches apart from letter
            ' case replaces the earlier entry in the lookup.
            _permissionLists(groupName) = permissionList
        Next
    End Sub

    ''' <summary>
    ''' The schema is ensured before anything reads employee tables. Defaults are set before
    ''' LoadEmployeeData so that fields the record leaves empty, such as missing dates, keep them.
    ''' Access grids are first built with no selection, then rebuilt with the employee's selection
    ''' when one is loaded.
    ''' </summary>
    Private Sub frmEmployeeEditor_Load(sender As Object, e As EventArgs) Handles Me.Load
        If IsDesignerHosted() OrElse Me.DesignMode Then Return
        EmployeeHelper.EnsureEmployeeSchema(cs)
        LoadLinkedCustomerOptions()
        ApplyEmployeeCodeState()
        ApplyProgramPasswordVisibility()
        ApplyProgramUserInputsState()
        LoadAccessTables(Nothing, Nothing, Nothing)
        InitializeDefaults()
        LoadRoles()
        If _employeeId > 0 Then
            LoadEmployeeData()
        Else
            ' A new employee always gets a fresh code, even if the box already has text.
            AssignNextEmployeeCodeIfNeeded(True)
        End If
        BranchReadOnlyHelper.ApplyBranchMasterDataReadOnly(Me, cs, New Control() {btnSave})
    End Sub

    ''' <summary>
    ''' The code is generated, never typed, so the box is read-only and skipped by Tab.
    ''' </summary>
    Private Sub ApplyEmployeeCodeState()
        If txtEmployeeCode Is Nothing Then Return
        txtEmployeeCode.ReadOnly = True
        txtEmployeeCode.BackColor = Color.WhiteSmoke
        txtEmployeeCode.TabStop = False
    End Sub

    ''' <summary>
    ''' Each combo here is set to index 0, so each one needs at least one designer item or the
    ''' assignment throws.
    ''' </summary>
    Private Sub InitializeDefaults()
        chkIsActive.Checked = True
        dtHireDate.Value = DateTime.Today
        dtBirthDate.Value = DateTime.Today
        dtSalaryApplyDate.Value = DateTime.Today
        dtRelativeBirthDate.Value = DateTime.Today
        cboGender.SelectedIndex = 0
        cboRelativeGender.SelectedIndex = 0
        cboSalaryType.SelectedIndex = 0
        cboProgramUserType.SelectedIndex = 0
        cboWorkType.SelectedIndex = 0
        cboQualification.SelectedIndex = 0
        cboMaritalStatus.SelectedIndex = 0
        cboJobTitle.SelectedIndex = 0
        cboShiftName.SelectedIndex = 0
        chkRoleIsActive.Checked = True
        If _chkUseInvoiceDiscountLimit IsNot Nothing Then _chkUseInvoiceDiscountLimit.Checked = False
        nudMaxDiscountPercent.Value = 0D
        ApplyInvoiceDiscountLimitUiState()
    End Sub

    ''' <summary>
    ''' When no record is found the form keeps its defaults. In copy mode the loaded data is kept
    ''' but the identity fields are cleared: registration id, biometric code, employee code and
    ''' login credentials.
    ''' </summary>
    Private Sub LoadEmployeeData()
        Dim employee As EmployeeInfo = EmployeeHelper.GetEmployeeById(cs, _employeeId)
        If employee Is Nothing Then Return
        _registrationId = employee.RegistrationID
        txtEmployeeCode.Text = employee.EmployeeCode
        txtEmployeeName.Text = employee.FullName
        cboJobTitle.Text = employee.JobTitle
        cboQualification.Text = employee.Qualification
        txtNationalId.Text = employee.NationalId
        txtBiometricCode.Text = If(_copyMode, "", employee.BiometricCode)
        txtMobile.Text = employee.MobileNo
        txtPhone.Text = employee.PhoneNo
        txtEmail.Text = employee.EmailAddress
        txtAddress.Text = employee.AddressLine
        If employee.BirthDate.HasValue Then dtBirthDate.Value = employee.BirthDate.Value
        cboGender.Text = employee.Gender
        cboMaritalStatus.Text = employee.MaritalStatus
        If employee.HireDate.HasValue Then dtHireDate.Value = employee.HireDate.Value
        cboWorkType.Text = employee.WorkType
        cboShiftName.Text = employee.ShiftName
        txtNotes.Text = employee.Notes
        chkProgramUser.Checked = employee.IsProgramUser
        txtProgramUserId.Text = employee.ProgramUserID
        cboProgramUserType.Text = employee.ProgramUserType
        chkDeliveryRep.Checked = employee.IsDeliveryRepresentative
        If _chkSeller IsNot Nothing Then
            _chkSeller.Checked = employee.IsSeller
            ' The type is set before the value so the handler has already set the matching
            ' Maximum. A fixed commission of 250 selects index 1 with a cap of 1,000,000 and keeps
            ' 250; a percent of 150 stays on index 0 and is clamped to 100.
            _cboCommissionType.SelectedIndex = If(employee.SellerFixedCommission.HasValue, 1, 0)
            Dim commission As Decimal = If(employee.SellerFixedCommission.HasValue, employee.SellerFixedCommission.Value, employee.SellerCommissionPer)
            _nudCommission.Value = Math.Max(0D, Math.Min(_nudCommission.Maximum, commission))
        End If
        ' A deleted employee is shown as inactive even if the record is still flagged active.
        chkIsActive.Checked = employee.IsActive AndAlso Not employee.IsDeleted
        nudMaxDiscountPercent.Value = Math.Min(nudMaxDiscountPercent.Maximum, employee.MaxDiscountPercent)
        If _cboLinkedCustomer IsNot Nothing Then
            _chkLinkedCustomer.Checked = employee.LinkedCustomerID > 0
            If employee.LinkedCustomerID > 0 Then _cboLinkedCustomer.SelectedValue = employee.LinkedCustomerID
            _cboLinkedCustomer.Enabled = _chkLinkedCustomer.Checked
        End If
        ' A stored limit of 0 leaves the checkbox unticked; per the info text, that means no
        ' invoice-level discount is allowed at all.
        If _chkUseInvoiceDiscountLimit IsNot Nothing Then _chkUseInvoiceDiscountLimit.Checked = employee.MaxDiscountPercent > 0D
        ApplyInvoiceDiscountLimitUiState()
        SelectRoleInCombo(cboAssignedRole, employee.RoleID)
        SetPermissionChecks(employee.PermissionKeys)
        LoadAccessTables(employee.AllowedWarehouseIds, employee.AllowedPosPointIds, employee.AllowedSafeIds)
        LoadSalaryRows(employee.SalaryHistory)
        LoadRelativeRows(employee.Relatives)
        If _copyMode Then
            _registrationId = 0
            AssignNextEmployeeCodeIfNeeded(True)
            txtProgramUserId.Text = ""
            txtProgramPassword.Text = ""
            txtProgramPasswordConfirm.Text = ""
            lblTitle.Text = "نسخ بيانات الموظف " & employee.FullName
            Text = lblTitle.Text
        Else
            lblTitle.Text = "تعديل بيانات الموظف " & employee.FullName
            Text = lblTitle.Text
        End If
    End Sub

    ''' <summary>
    ''' Without force, an existing code is kept and only a blank box is filled.
    ''' </summary>
    Private Sub AssignNextEmployeeCodeIfNeeded(Optional force As Boolean = False)
        If txtEmployeeCode Is Nothing Then Return
        If Not force AndAlso txtEmployeeCode.Text.Trim() <> "" Then Return
        txtEmployeeCode.Text = EmployeeHelper.GetNextEmployeeCode(cs)
    End Sub

    ''' <summary>
    ''' Null selections give grids with nothing pre-selected. The ID and account type columns are
    ''' hidden only when the returned tables contain them.
    ''' </summary>
    Private Sub LoadAccessTables(selectedWarehouseIds As IEnumerable(Of Integer), selectedPosPointIds As IEnumerable(Of Integer), selectedSafeIds As IEnumerable(Of Integer))
        dgvWarehouseAccess.DataSource = EmployeeHelper.GetEmployeeWarehouseAccessTable(cs, selectedWarehouseIds)
        dgvPosPointAccess.DataSource = EmployeeHelper.GetEmployeeCashAccessTable(cs, selectedPosPointIds, selectedSafeIds)
        HideAccessGridIdColumn(dgvWarehouseAccess)
        HideAccessGridIdColumn(dgvPosPointAccess)
        If dgvPosPointAccess.Columns.Contains("AccountType") Then dgvPosPointAccess.Columns("AccountType").Visible = False
    End Sub

    Private Sub HideAccessGridIdColumn(grid As DataGridView)
        If grid.Columns.Contains("EntityID") Then grid.Columns("EntityID").Visible = False
        If grid.Columns.Contains("EntityName") Then grid.Columns("EntityName").HeaderText = "الاسم"
        If grid.Columns.Contains("Allowed") Then
            grid.Columns("Allowed").HeaderText = "مسموح"
            grid.Columns("Allowed").Width = 75
        End If
    End Sub

    ''' <summary>
    ''' A null key list becomes an empty set, so every item is unchecked. In copy mode the
    ''' barcode-editing permission is dropped and never carries over. Each list item is checked
    ''' exactly when its key is in the set, ignoring case.
    ''' </summary>
    Private Sub SetPermissionChecks(permissionKeys As IEnumerable(Of String))
        Dim selectedKeys As New HashSet(Of String)(If(permissionKeys, Enumerable.Empty(Of String)()), StringComparer.OrdinalIgnoreCase)
        If _copyMode Then selectedKeys.Remove("periodic_inventory_edit_barcode")
        For Each permissionList As CheckedListBox In _permissionLists.Values
            For i As Integer = 0 To permissionList.Items.Count - 1
                Dim item As PermissionListItem = TryCast(permissionList.Items(i), PermissionListItem)
                If item IsNot Nothing AndAlso item.Definition IsNot Nothing Then permissionList.SetItemChecked(i, selectedKeys.Contains(item.Definition.KeyName))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Cell order must match the grid's column order. A missing apply date is shown as today. The
    ''' "/" in the format is the current culture's date separator. Tag keeps the source object, so
    ''' loaded rows can be told apart from rows added by btnAddSalary, which have no Tag.
    ''' </summary>
    Private Sub LoadSalaryRows(items As IEnumerable(Of EmployeeSalaryInfo))
        dgvSalaryHistory.Rows.Clear()
        If items Is Nothing Then Return
        For Each salary As EmployeeSalaryInfo In items
            dgvSalaryHistory.Rows.Add(New Object() {salary.ApplyDate.GetValueOrDefault(DateTime.Today).ToString("yyyy/MM/dd"), salary.SalaryType, salary.BasicSalary.ToString("0.00"), salary.VariableSalary.ToString("0.00"), salary.TaxExemption.ToString("0.00"), salary.EmployeeInsuranceBasic.ToString("0.00"), salary.CompanyInsuranceBasic.ToString("0.00"), salary.EmployeeInsuranceVariable.ToString("0.00"), salary.CompanyInsuranceVariable.ToString("0.00"), salary.OvertimeRate.ToString("0.00"), salary.TaxAmount.ToString("0.00"), salary.InsuranceDeduction.ToString("0.00"), salary.Notes})
            dgvSalaryHistory.Rows(dgvSalaryHistory.Rows.Count - 1).Tag = salary
        Next
    End Sub

    ''' <summary>
    ''' A missing birth date is shown as an empty cell. Tag holds the source record, as it does for
    ''' salary rows.
    ''' </summary>
    Private Sub LoadRelativeRows(items As IEnumerable(Of EmployeeRelativeInfo))
        dgvRelatives.Rows.Clear()
        If items Is Nothing Then Return
        For Each relative As EmployeeRelativeInfo In items
            dgvRelatives.Rows.Add(New Object() {relative.RelativeName, relative.Relationship, relative.Gender, If(relative.BirthDate.HasValue, relative.BirthDate.Value.ToString("yyyy/MM/dd"), ""), If(relative.IsWorking, "يعمل", "لا يعمل")})
            dgvRelatives.Rows(dgvRelatives.Rows.Count - 1).Tag = relative
        Next
    End Sub

    Private Sub chkProgramUser_CheckedChanged(sender As Object, e As EventArgs) Handles chkProgramUser.CheckedChanged
        ApplyProgramUserInputsState()
    End Sub

    ''' <summary>
    ''' The user type combo stays disabled in every case. Unticking program user also clears the
    ''' show-passwords option, so the passwords are masked again.
    ''' </summary>
    Private Sub ApplyProgramUserInputsState()
        txtProgramUserId.Enabled = chkProgramUser.Checked
        txtProgramPassword.Enabled = chkProgramUser.Checked
        txtProgramPasswordConfirm.Enabled = chkProgramUser.Checked
        cboAssignedRole.Enabled = chkProgramUser.Checked
        cboProgramUserType.Enabled = False
        chkShowProgramPasswords.Enabled = chkProgramUser.Checked
        If Not chkProgramUser.Checked AndAlso chkShowProgramPasswords.Checked Then chkShowProgramPasswords.Checked = False
        ApplyProgramPasswordVisibility()
    End Sub

    Private Sub chkShowProgramPasswords_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowProgramPasswords.CheckedChanged
        ApplyProgramPasswordVisibility()
    End Sub

    Private Sub ApplyProgramPasswordVisibility()
        Dim hidePasswords As Boolean = Not chkShowProgramPasswords.Checked
        txtProgramPassword.UseSystemPasswordChar = hidePasswords
        txtProgramPasswordConfirm.UseSystemPasswordChar = hidePasswords
    End Sub

    ''' <summary>
    ''' Amounts are stored as text with two decimals, the same as loaded rows; the new row has no
    ''' Tag.
    ''' </summary>
    Private Sub btnAddSalary_Click(sender As Object, e As EventArgs) Handles btnAddSalary.Click
        dgvSalaryHistory.Rows.Add(New Object() {dtSalaryApplyDate.Value.ToString("yyyy/MM/dd"), cboSalaryType.Text, nudBasicSalary.Value.ToString("0.00"), nudVariableSalary.Value.ToString("0.00"), nudTaxExemption.Value.ToString("0.00"), nudEmployeeInsuranceBasic.Value.ToString("0.00"), nudCompanyInsuranceBasic.Value.ToString("0.00"), nudEmployeeInsuranceVariable.Value.ToString("0.00"), nudCompanyInsuranceVariable.Value.ToString("0.00"), nudOvertimeRate.Value.ToString("0.00"), nudTaxAmount.Value.ToString("0.00"), nudInsuranceDeduction.Value.ToString("0.00"), txtSalaryNotes.Text.Trim()})
    End Sub

    Private Sub btnDeleteSalary_Click(sender As Object, e As EventArgs) Handles btnDeleteSalary.Click
        ' Only the first selected row is removed.
        If dgvSalaryHistory.SelectedRows.Count > 0 Then dgvSalaryHistory.Rows.RemoveAt(dgvSalaryHistory.SelectedRows(0).Index)
    End Sub

    Private Sub btnAddRelative_Click(sender As Object, e As EventArgs) Handles btnAddRelative.Click
        ' Name, relationship and gender must all be non-blank. Gender and birth date stay filled
        ' after an add, so the next relative can reuse them.
        If Not (txtRelativeName.Text.Trim() <> "" AndAlso cboRelativeRelationship.Text.Trim() <> "") OrElse cboRelativeGender.Text.Trim() = "" Then
            MessageBox.Show("الرجاء إدخال بيانات القريب الأساسية أولاً.", "الموظفين", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            dgvRelatives.Rows.Add(New Object() {txtRelativeName.Text.Trim(), cboRelativeRelationship.Text.Trim(), cboRelativeGender.Text.Trim(), dtRelativeBirthDate.Value.ToString("yyyy/MM/dd"), If(chkRelativeWorking.Checked, "يعمل", "لا يعمل")})
            txtRelativeName.Clear()
            cboRelativeRelationship.Text = ""
            chkRelativeWorking.Checked = False
        End If
    End Sub

    Private Sub btnDeleteRelative_Click(sender As Object, e As EventArgs) Handles btnDeleteRelative.Click
        If dgvRelatives.SelectedRows.Count > 0 Then dgvRelatives.Rows.RemoveAt(dgvRelatives.SelectedRows(0).Index)
    End Sub
End Class

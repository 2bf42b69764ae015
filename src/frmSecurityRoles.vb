' Manages security roles on a form: a grid lists the existing roles, and an editor holds one
' role's name, notes, active flag and the screens it may open. Choosing a role in the list reads
' it back through EmployeeHelper and fills the editor. The screens grid is rebuilt for every role
' from the application's screen definitions, with each one ticked if the role allows it. Saving
' gathers the editor and the ticked screen keys into a SecurityRoleInfo, reloads the list and
' selects the saved role again. The _isLoadingRoleEditor flag stops the list's selection events
' from reloading the editor while the code itself is changing that selection.
Imports System.Data
Imports System.Collections.Generic
Imports System.Linq
Imports System.Drawing

Public Class frmSecurityRoles

    ''' <summary>
    ''' Holds the DataTable of roles for dgvRolesList. LoadRoles replaces its DataSource on each
    ''' reload and keeps the same BindingSource.
    ''' </summary>
    Private ReadOnly _rolesListBinding As New BindingSource()
    ''' <summary>
    ''' Holds the per-role screens table. Filtering and the summary counts work on the DataTable
    ''' behind it, not on the grid's rows.
    ''' </summary>
    Private ReadOnly _roleScreensBinding As New BindingSource()
    ''' <summary>
    ''' Set while the editor is cleared or filled, so dgvRolesList_SelectionChanged ignores the
    ''' selection changes made by ClearSelection and CurrentCell there.
    ''' </summary>
    Private _isLoadingRoleEditor As Boolean = False
    ''' <summary>
    ''' The id of the role in the editor. Zero means a new, unsaved role, and it goes to
    ''' SaveSecurityRole as RoleID.
    ''' </summary>
    Private _currentRoleId As Integer = 0
    Public Property CurrentUserId As String = ""
    Private Shared ReadOnly ThemePrimaryColor As Color = Color.DarkSlateGray
    Private Shared ReadOnly ThemeAccentColor As Color = Color.FromArgb(24, 119, 212)

    Public Sub New()
        InitializeComponent()
        ApplyTheme()
    End Sub

    Private Sub ApplyTheme()
        BackColor = Color.WhiteSmoke
        grpRoleInfo.BackColor = Color.White
        grpRoleScreens.BackColor = Color.White

        lblExistingRoles.ForeColor = ThemePrimaryColor
        lblRoleName.ForeColor = ThemePrimaryColor
        lblRoleNotes.ForeColor = ThemePrimaryColor

        ConfigureActionButton(btnRoleNew, ThemeAccentColor)
        ConfigureActionButton(btnRoleSave, ThemePrimaryColor)
        ConfigureActionButton(btnRoleDelete, Color.FromArgb(180, 64, 64))
        ConfigureActionButton(btnClose, ThemePrimaryColor)
        ConfigureActionButton(btnRoleSelectAll, ThemePrimaryColor)
        ConfigureActionButton(btnRoleClearAll, ThemePrimaryColor)
        ConfigureActionButton(btnRoleSelectVisible, ThemePrimaryColor)
        ConfigureActionButton(btnRoleClearVisible, ThemePrimaryColor)

        ConfigureGrid(dgvRolesList)
        ConfigureGrid(dgvRoleScreens)
    End Sub

    ''' <summary>
    ''' Gives a button white bold text on a flat, borderless face in the given color. The delete
    ''' button gets a red tone here and the others use the theme colors.
    ''' </summary>
    Private Sub ConfigureActionButton(target As Button, backColor As Color)
        target.BackColor = backColor
        target.ForeColor = Color.White
        target.FlatStyle = FlatStyle.Flat
        target.FlatAppearance.BorderSize = 0
        target.Font = New Font("Tajawal", 9.0!, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Makes a grid display-only apart from its cells: users cannot add, delete or resize rows, and
    ''' one whole row is selected at a time.
    ''' </summary>
    Private Sub ConfigureGrid(target As DataGridView)
        target.AllowUserToAddRows = False
        target.AllowUserToDeleteRows = False
        target.AllowUserToResizeRows = False
        target.RowHeadersVisible = False
        target.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        target.MultiSelect = False
        target.BackgroundColor = Color.White
        target.BorderStyle = BorderStyle.FixedSingle
        target.EnableHeadersVisualStyles = False
        target.ColumnHeadersDefaultCellStyle.BackColor = ThemePrimaryColor
        target.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        target.ColumnHeadersDefaultCellStyle.Font = New Font("Tajawal", 9.0!, FontStyle.Bold)
        target.DefaultCellStyle.Font = New Font("Tajawal", 9.0!, FontStyle.Regular)
        target.DefaultCellStyle.SelectionBackColor = Color.LightSteelBlue
        target.RowTemplate.Height = 28
    End Sub

    ''' <summary>
    ''' The schema and default catalog calls come before any reads. Both grids get their columns
    ''' before LoadRoles binds data, and the editor starts empty. The branch read-only helper runs
    ''' last and gets the New, Save and Delete buttons.
    ''' </summary>
    Private Sub frmSecurityRoles_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        EmployeeHelper.EnsureEmployeeSchema(cs)
        EmployeeHelper.EnsureDefaultSecurityRolesCatalog(cs)
        ConfigureRoleScreensGrid()
        ConfigureRolesListGrid()
        LoadRoles()
        ClearRoleEditor()
        BranchReadOnlyHelper.ApplyBranchMasterDataReadOnly(Me, cs, btnRoleNew, btnRoleSave, btnRoleDelete)
    End Sub

    ''' <summary>
    ''' Uses explicit columns bound by DataPropertyName. The hidden RoleID column is what
    ''' GetSelectedRoleGridId and SelectRoleInGrid read.
    ''' </summary>
    Private Sub ConfigureRolesListGrid()
        dgvRolesList.AutoGenerateColumns = False
        dgvRolesList.Columns.Clear()

        dgvRolesList.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "RoleID",
            .DataPropertyName = "RoleID",
            .Visible = False
        })

        dgvRolesList.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "RoleName",
            .DataPropertyName = "RoleName",
            .HeaderText = "الأدوار الموجودة",
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        })

        dgvRolesList.Columns.Add(New DataGridViewCheckBoxColumn() With {
            .Name = "IsActive",
            .DataPropertyName = "IsActive",
            .HeaderText = "نشط",
            .Width = 60,
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        })

        dgvRolesList.DataSource = _rolesListBinding
    End Sub

    ''' <summary>
    ''' EditOnEnter lets one click on the Allowed checkbox start editing. ScreenKey stays hidden but
    ''' is read when the role is saved.
    ''' </summary>
    Private Sub ConfigureRoleScreensGrid()
        dgvRoleScreens.AutoGenerateColumns = False
        dgvRoleScreens.Columns.Clear()

        dgvRoleScreens.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "ScreenKey",
            .DataPropertyName = "ScreenKey",
            .Visible = False
        })

        dgvRoleScreens.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "DisplayText",
            .DataPropertyName = "DisplayText",
            .HeaderText = "الشاشة",
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        })

        dgvRoleScreens.Columns.Add(New DataGridViewCheckBoxColumn() With {
            .Name = "Allowed",
            .DataPropertyName = "Allowed",
            .HeaderText = "مسموح",
            .Width = 80,
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        })

        dgvRoleScreens.EditMode = DataGridViewEditMode.EditOnEnter
        dgvRoleScreens.DataSource = _roleScreensBinding
    End Sub

    ''' <summary>
    ''' With a positive id the matching row is selected again, which fires SelectionChanged and
    ''' fills the editor. With the default 0 the grid is left with no selection.
    ''' </summary>
    Private Sub LoadRoles(Optional selectedRoleId As Integer = 0)
        Dim dtRoles As DataTable = EmployeeHelper.GetSecurityRolesTable(cs)
        _rolesListBinding.DataSource = dtRoles
        ' Mono binds a grid's columns only to the list its source holds when DataSource is set.
        dgvRolesList.DataSource = Nothing : dgvRolesList.DataSource = _rolesListBinding

        If selectedRoleId > 0 Then
            SelectRoleInGrid(selectedRoleId)
        Else
            dgvRolesList.ClearSelection()
        End If
    End Sub

    ''' <summary>
    ''' Resets the editor to a new role, active by default. LoadRoleScreens(Nothing) lists every
    ''' screen unticked.
    ''' </summary>
    Private Sub ClearRoleEditor()
        _isLoadingRoleEditor = True
        Try
            _currentRoleId = 0
            txtRoleName.Text = ""
            txtRoleNotes.Text = ""
            chkRoleIsActive.Checked = True
            LoadRoleScreens(Nothing)
            dgvRolesList.ClearSelection()
            dgvRolesList.CurrentCell = Nothing
        Finally
            _isLoadingRoleEditor = False
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing role, for example when the id is not found, falls back to ClearRoleEditor.
    ''' </summary>
    Private Sub PopulateRoleEditor(role As SecurityRoleInfo)
        _isLoadingRoleEditor = True
        Try
            If role Is Nothing Then
                ClearRoleEditor()
                Return
            End If

            _currentRoleId = role.RoleID
            txtRoleName.Text = role.RoleName
            txtRoleNotes.Text = role.Notes
            chkRoleIsActive.Checked = role.IsActive
            LoadRoleScreens(role)
        Finally
            _isLoadingRoleEditor = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new table each time, so ticks from the previous role never carry over. Screens are
    ''' sorted by DisplayText.
    ''' </summary>
    Private Sub LoadRoleScreens(role As SecurityRoleInfo)
        Dim screenTable As New DataTable()
        screenTable.Columns.Add("ScreenKey", GetType(String))
        screenTable.Columns.Add("DisplayText", GetType(String))
        screenTable.Columns.Add("Allowed", GetType(Boolean))

        ' A missing role or missing key list becomes an empty set. The comparer ignores case, so a
        ' stored key "sales" ticks the screen whose key is "Sales".
        Dim allowedScreens As New HashSet(Of String)(If(role?.AllowedScreenKeys, Enumerable.Empty(Of String)()), StringComparer.OrdinalIgnoreCase)

        For Each screen In EmployeeHelper.GetApplicationScreenDefinitions().OrderBy(Function(x) x.DisplayText)
            Dim row As DataRow = screenTable.NewRow()
            row("ScreenKey") = screen.ScreenKey
            row("DisplayText") = screen.DisplayText
            row("Allowed") = allowedScreens.Contains(screen.ScreenKey)
            screenTable.Rows.Add(row)
        Next

        _roleScreensBinding.DataSource = screenTable
        dgvRoleScreens.DataSource = Nothing : dgvRoleScreens.DataSource = _roleScreensBinding
        ' Clears any filter left from the old table, then applies the current search text to the
        ' new rows and refreshes the summary.
        _roleScreensBinding.RemoveFilter()
        ApplyRoleScreenFilter()
    End Sub

    ''' <summary>
    ''' Copies the trimmed editor fields into a new SecurityRoleInfo and collects the ticked screen
    ''' keys.
    ''' </summary>
    Private Function GetRoleInfoFromEditor() As SecurityRoleInfo
        Dim role As New SecurityRoleInfo() With {
            .RoleID = _currentRoleId,
            .RoleName = txtRoleName.Text.Trim(),
            .Notes = txtRoleNotes.Text.Trim(),
            .IsActive = chkRoleIsActive.Checked
        }

        ' Ends any open cell edit and the BindingSource edit first. Without this, a checkbox the
        ' user has just clicked may not yet be in the DataTable, and that screen would be left out
        ' of the saved role.
        If dgvRoleScreens.IsCurrentCellInEditMode Then
            dgvRoleScreens.EndEdit()
        End If
        _roleScreensBinding.EndEdit()

        ' Reads the DataTable rather than the grid so screens hidden by the search filter still
        ' count. The grid-row loop below runs only when the source does not hold a DataTable.
        Dim roleScreenTable = TryCast(_roleScreensBinding.DataSource, DataTable)
        If roleScreenTable IsNot Nothing Then
            For Each row As DataRow In roleScreenTable.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                If SafeObjectToBoolean(row("Allowed")) Then
                    role.AllowedScreenKeys.Add(SafeObjectToText(row("ScreenKey")))
                End If
            Next
            Return role
        End If

        For Each row As DataGridViewRow In dgvRoleScreens.Rows
            If row.IsNewRow Then Continue For
            If SafeObjectToBoolean(row.Cells("Allowed").Value) Then
                role.AllowedScreenKeys.Add(SafeObjectToText(row.Cells("ScreenKey").Value))
            End If
        Next

        Return role
    End Function

    ''' <summary>
    ''' Builds a DataView RowFilter that matches the text anywhere in DisplayText or ScreenKey.
    ''' Single quotes are doubled so they stay inside the string literal.
    ''' </summary>
    Private Sub ApplyRoleScreenFilter()
        Dim rawFilter As String = txtRoleScreenFilter.Text.Trim().Replace("'", "''")
        If rawFilter = "" Then
            _roleScreensBinding.RemoveFilter()
        Else
            Dim escapedFilter As New System.Text.StringBuilder()
            For Each ch As Char In rawFilter
                ' Brackets and LIKE wildcards are wrapped in brackets so they match as plain
                ' characters. For example, typing 50% gives the pattern '%50[%]%'.
                If ch = "["c OrElse ch = "]"c OrElse ch = "*"c OrElse ch = "%"c Then
                    escapedFilter.Append("[").Append(ch).Append("]")
                Else
                    escapedFilter.Append(ch)
                End If
            Next
            _roleScreensBinding.Filter = "DisplayText LIKE '%" & escapedFilter.ToString() & "%' OR ScreenKey LIKE '%" & escapedFilter.ToString() & "%'"
        End If

        UpdateRoleScreenSummary()
    End Sub

    ''' <summary>
    ''' Counts every non-deleted row of the table, filtered out or not. For example, 40 screens with
    ''' 3 ticked shows 3 / 40 whatever the search text.
    ''' </summary>
    Private Sub UpdateRoleScreenSummary()
        Dim totalCount As Integer = 0
        Dim allowedCount As Integer = 0

        Dim roleScreenTable = TryCast(_roleScreensBinding.DataSource, DataTable)
        If roleScreenTable IsNot Nothing Then
            For Each row As DataRow In roleScreenTable.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                totalCount += 1
                If SafeObjectToBoolean(row("Allowed")) Then
                    allowedCount += 1
                End If
            Next
        Else
            For Each row As DataGridViewRow In dgvRoleScreens.Rows
                If row.IsNewRow Then Continue For
                totalCount += 1
                If SafeObjectToBoolean(row.Cells("Allowed").Value) Then
                    allowedCount += 1
                End If
            Next
        End If

        lblRoleScreenSummary.Text = "المحدد: " & allowedCount.ToString() & " / " & totalCount.ToString()
    End Sub

    Private Sub SetRoleScreenSelection(isAllowed As Boolean, visibleOnly As Boolean)
        ' 'All' works on the DataTable rows so rows hidden by the search filter are included.
        Dim roleScreenTable = TryCast(_roleScreensBinding.DataSource, DataTable)
        ' The visible-only buttons skip this branch and go through the grid rows, which hold only
        ' rows that pass the filter.
        If Not visibleOnly AndAlso roleScreenTable IsNot Nothing Then
            For Each dataRow As DataRow In roleScreenTable.Rows
                If dataRow.RowState = DataRowState.Deleted Then Continue For
                dataRow("Allowed") = isAllowed
            Next
            UpdateRoleScreenSummary()
            Return
        End If
        For Each row As DataGridViewRow In dgvRoleScreens.Rows
            If row.IsNewRow Then Continue For
            If visibleOnly AndAlso Not row.Visible Then Continue For
            row.Cells("Allowed").Value = isAllowed
        Next
        UpdateRoleScreenSummary()
    End Sub

    ''' <summary>
    ''' Returns 0 when nothing is current, and also when the RoleID cell cannot be read as an
    ''' integer. Callers treat 0 as no role.
    ''' </summary>
    Private Function GetSelectedRoleGridId() As Integer
        If dgvRolesList.CurrentRow Is Nothing OrElse dgvRolesList.CurrentRow.IsNewRow Then
            Return 0
        End If

        Return SafeObjectToInteger(dgvRolesList.CurrentRow.Cells("RoleID").Value)
    End Function

    ''' <summary>
    ''' Scans the bound rows for the id, selects the first match and makes its name cell current so
    ''' CurrentRow follows. An id of 0 or less only clears the selection.
    ''' </summary>
    Private Sub SelectRoleInGrid(roleId As Integer)
        dgvRolesList.ClearSelection()
        If roleId <= 0 Then Return

        For Each row As DataGridViewRow In dgvRolesList.Rows
            If row.IsNewRow Then Continue For
            If SafeObjectToInteger(row.Cells("RoleID").Value) = roleId Then
                row.Selected = True
                dgvRolesList.CurrentCell = row.Cells("RoleName")
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Null and DBNull both give "", so the converters below never need their own null checks.
    ''' </summary>
    Private Function SafeObjectToText(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return value.ToString().Trim()
    End Function

    ''' <summary>
    ''' Anything that does not parse gives 0. For example, DBNull and "abc" both return 0.
    ''' </summary>
    Private Function SafeObjectToInteger(value As Object) As Integer
        Dim number As Integer = 0
        Integer.TryParse(SafeObjectToText(value), number)
        Return number
    End Function

    ''' <summary>
    ''' Boolean cell values pass through as they are. Otherwise only text that Boolean.TryParse
    ''' accepts, such as "True" or "false", counts; "1" gives False.
    ''' </summary>
    Private Function SafeObjectToBoolean(value As Object) As Boolean
        If TypeOf value Is Boolean Then Return DirectCast(value, Boolean)

        Dim flag As Boolean = False
        Boolean.TryParse(SafeObjectToText(value), flag)
        Return flag
    End Function

    Private Sub btnRoleNew_Click(sender As Object, e As EventArgs) Handles btnRoleNew.Click
        ClearRoleEditor()
        txtRoleName.Focus()
    End Sub

    ''' <summary>
    ''' A trimmed empty name stops the save before anything is sent.
    ''' </summary>
    Private Sub btnRoleSave_Click(sender As Object, e As EventArgs) Handles btnRoleSave.Click
        If txtRoleName.Text.Trim() = "" Then
            MessageBox.Show("الرجاء إدخال اسم الدور.", "الأدوار", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtRoleName.Focus()
            Return
        End If

        Try
            Dim roleId As Integer = EmployeeHelper.SaveSecurityRole(cs, GetRoleInfoFromEditor())
            _currentRoleId = roleId
            ' Reloads the list with the returned id selected, then reads the role back so the
            ' editor shows what was stored, including the new id for a new role.
            LoadRoles(roleId)
            PopulateRoleEditor(EmployeeHelper.GetSecurityRoleById(cs, roleId))
            ' The logging call has its own empty Catch, so a logging failure does not reach the
            ' outer handler and the save still reports success.
            Try
                ModFunc.LogFunc(If(CurrentUserId, ""), "تم حفظ الدور بنجاح: " & txtRoleName.Text.Trim())
            Catch
            End Try
            MessageBox.Show("تم حفظ الدور بنجاح.", "الأدوار", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "الأدوار", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the role selected in the list, not _currentRoleId, and asks for confirmation first.
    ''' </summary>
    Private Sub btnRoleDelete_Click(sender As Object, e As EventArgs) Handles btnRoleDelete.Click
        Dim roleId As Integer = GetSelectedRoleGridId()
        If roleId <= 0 Then
            MessageBox.Show("الرجاء اختيار دور أولاً.", "الأدوار", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If MessageBox.Show("هل تريد حذف هذا الدور؟", "الأدوار", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return
        End If

        Try
            EmployeeHelper.DeleteSecurityRole(cs, roleId)
            ' Reloads with no selection and empties the editor so the deleted role's data is not
            ' left there to save again.
            LoadRoles()
            ClearRoleEditor()
            MessageBox.Show("تم حذف الدور بنجاح.", "الأدوار", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "الأدوار", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves early while the code itself is changing the selection, and when there is no real
    ''' current row.
    ''' </summary>
    Private Sub dgvRolesList_SelectionChanged(sender As Object, e As EventArgs) Handles dgvRolesList.SelectionChanged
        If _isLoadingRoleEditor OrElse dgvRolesList.CurrentRow Is Nothing OrElse dgvRolesList.CurrentRow.IsNewRow Then Return
        Dim roleId As Integer = GetSelectedRoleGridId()
        _currentRoleId = roleId
        PopulateRoleEditor(EmployeeHelper.GetSecurityRoleById(cs, roleId))
    End Sub

    ''' <summary>
    ''' Commits a checkbox click at once. Without this, CellValueChanged would wait until the cell
    ''' loses focus, and the summary would lag one click behind.
    ''' </summary>
    Private Sub dgvRoleScreens_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvRoleScreens.CurrentCellDirtyStateChanged
        If dgvRoleScreens.IsCurrentCellDirty Then
            dgvRoleScreens.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' Skips header events (index -1) and recounts after each committed change.
    ''' </summary>
    Private Sub dgvRoleScreens_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvRoleScreens.CellValueChanged
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        UpdateRoleScreenSummary()
    End Sub

    Private Sub txtRoleScreenFilter_TextChanged(sender As Object, e As EventArgs) Handles txtRoleScreenFilter.TextChanged
        ApplyRoleScreenFilter()
    End Sub

    Private Sub btnRoleSelectAll_Click(sender As Object, e As EventArgs) Handles btnRoleSelectAll.Click
        SetRoleScreenSelection(True, False)
    End Sub

    Private Sub btnRoleClearAll_Click(sender As Object, e As EventArgs) Handles btnRoleClearAll.Click
        SetRoleScreenSelection(False, False)
    End Sub

    Private Sub btnRoleSelectVisible_Click(sender As Object, e As EventArgs) Handles btnRoleSelectVisible.Click
        SetRoleScreenSelection(True, True)
    End Sub

    Private Sub btnRoleClearVisible_Click(sender As Object, e As EventArgs) Handles btnRoleClearVisible.Click
        SetRoleScreenSelection(False, True)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class

' Drives the role editor inside the employee form: choosing a role, editing its name, notes and
' active flag, and ticking which application screens the role may open. The role combo and the
' roles grid mirror each other's selection, and the `_isSyncingRoleSelection` flag stops each from
' re-triggering the other. Every selection change reloads the editor from
' `EmployeeHelper.GetSecurityRoleById`. `_isLoadingRoleEditor` keeps those programmatic fills from
' counting as user edits, and `_roleEditorDirty` records real edits so
' `PersistRoleEditorChangesIfNeeded` can save them quietly. The screen checklist is a `DataTable`
' behind `_roleScreensBinding`, which the text filter narrows without dropping hidden rows from a
' save.
Partial Public Class frmEmployeeEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns 0 when there is no grid or no current row, the same value the rest of the editor
    ''' treats as "no role".
    ''' </summary>
    Private Function GetSelectedRoleGridId() As Integer
        If _rolesGrid Is Nothing OrElse _rolesGrid.CurrentRow Is Nothing Then Return 0
        Return SafeObjectToInteger(_rolesGrid.CurrentRow.Cells("RoleID").Value)
    End Function

    Private Sub SelectRoleInGrid(ByVal roleId As Integer)
        If _rolesGrid Is Nothing Then Return
        ' Selection is cleared before the id check, so an id of 0 or less leaves the grid with
        ' nothing selected.
        _rolesGrid.ClearSelection()
        If roleId <= 0 Then Return

        For Each row As DataGridViewRow In _rolesGrid.Rows
            If row.IsNewRow Then Continue For
            Dim currentRoleId As Integer = SafeObjectToInteger(row.Cells("RoleID").Value)
            If currentRoleId <> roleId Then Continue For
            row.Selected = True
            ' Setting `CurrentCell` also moves `CurrentRow`, which `GetSelectedRoleGridId` reads;
            ' only the first row with a matching id is selected.
            _rolesGrid.CurrentCell = row.Cells("RoleName")
            Exit For
        Next
    End Sub

    Private Sub SelectRoleInEditor(ByVal roleId As Integer)
        ' The flag makes `dgvRolesList_SelectionChanged` return early while both controls are
        ' moved. The editor is filled once afterwards, from the stored role.
        _isSyncingRoleSelection = True
        Try
            SelectRoleInCombo(Me.cboRoleList, roleId)
            SelectRoleInGrid(roleId)
        Finally
            _isSyncingRoleSelection = False
        End Try

        PopulateRoleEditor(EmployeeHelper.GetSecurityRoleById(ModCS.cs, roleId))
    End Sub


    Private Sub ConfigureRoleScreensGrid()
        Me.dgvRoleScreens.Dock = DockStyle.Fill
        Me.dgvRoleScreens.AllowUserToAddRows = False
        Me.dgvRoleScreens.AllowUserToDeleteRows = False
        Me.dgvRoleScreens.AllowUserToResizeRows = False
        Me.dgvRoleScreens.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.dgvRoleScreens.RowHeadersVisible = False
        Me.dgvRoleScreens.BackgroundColor = Color.White
        Me.dgvRoleScreens.BorderStyle = BorderStyle.FixedSingle
        Me.dgvRoleScreens.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvRoleScreens.DefaultCellStyle.Font = New Font("Tajawal", 9, FontStyle.Regular)
        Me.dgvRoleScreens.ColumnHeadersDefaultCellStyle.Font = New Font("Tajawal", 9, FontStyle.Bold)
        Me.dgvRoleScreens.EnableHeadersVisualStyles = False
        Me.dgvRoleScreens.ColumnHeadersDefaultCellStyle.BackColor = ThemePrimaryColor
        Me.dgvRoleScreens.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        ' `EditOnEnter` together with the two handlers below lets a single click on a checkbox
        ' commit at once and update the summary.
        Me.dgvRoleScreens.EditMode = DataGridViewEditMode.EditOnEnter
        Me.dgvRoleScreens.DataSource = _roleScreensBinding
        AddHandler Me.dgvRoleScreens.CurrentCellDirtyStateChanged, AddressOf dgvRoleScreens_CurrentCellDirtyStateChanged
        AddHandler Me.dgvRoleScreens.CellValueChanged, AddressOf dgvRoleScreens_CellValueChanged
    End Sub

    Private Sub LoadRoleScreens(ByVal role As SecurityRoleInfo)
        Dim dt As New DataTable()
        dt.Columns.Add("ScreenKey", GetType(String))
        dt.Columns.Add("DisplayText", GetType(String))
        dt.Columns.Add("Allowed", GetType(Boolean))

        ' Keys are matched case-insensitively. A null role, or null key list, leaves every screen
        ' unticked.
        Dim allowedScreens As New HashSet(Of String)(If(role Is Nothing OrElse role.AllowedScreenKeys Is Nothing, New List(Of String)(), role.AllowedScreenKeys), StringComparer.OrdinalIgnoreCase)
        ' Every defined screen gets a row, sorted by display text, so the grid always lists the
        ' full catalogue whatever the role already allows.
        For Each screen In EmployeeHelper.GetApplicationScreenDefinitions().OrderBy(Function(x) x.DisplayText)
            Dim row = dt.NewRow()
            row("ScreenKey") = screen.ScreenKey
            row("DisplayText") = screen.DisplayText
            row("Allowed") = allowedScreens.Contains(screen.ScreenKey)
            dt.Rows.Add(row)
        Next

        _roleScreensBinding.DataSource = dt
        _roleScreensBinding.RemoveFilter()
        ' The grid is unbound and its columns rebuilt by hand with auto-generation off, so only
        ' these three columns appear. `ScreenKey` stays as a hidden column so the filter and the
        ' save can still reach it.
        Me.dgvRoleScreens.DataSource = Nothing
        Me.dgvRoleScreens.Columns.Clear()
        Me.dgvRoleScreens.AutoGenerateColumns = False

        Dim hiddenColumn As New DataGridViewTextBoxColumn()
        hiddenColumn.Name = "ScreenKey"
        hiddenColumn.DataPropertyName = "ScreenKey"
        hiddenColumn.Visible = False
        Me.dgvRoleScreens.Columns.Add(hiddenColumn)

        Dim displayColumn As New DataGridViewTextBoxColumn()
        displayColumn.Name = "DisplayText"
        displayColumn.DataPropertyName = "DisplayText"
        displayColumn.HeaderText = "الشاشة"
        displayColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Me.dgvRoleScreens.Columns.Add(displayColumn)

        Dim allowedColumn As New DataGridViewCheckBoxColumn()
        allowedColumn.Name = "Allowed"
        allowedColumn.DataPropertyName = "Allowed"
        allowedColumn.HeaderText = "مسموح"
        allowedColumn.Width = 80
        Me.dgvRoleScreens.Columns.Add(allowedColumn)
        Me.dgvRoleScreens.DataSource = _roleScreensBinding

        ' Re-applies whatever text is in the filter box, so a filter the user typed survives
        ' switching roles.
        ApplyRoleScreenFilter()
        UpdateRoleScreenSummary()
    End Sub

    Private Sub ApplyRoleScreenFilter()
        ' Doubling single quotes keeps the text a valid literal inside the filter expression. A
        ' box holding only spaces trims to empty and removes the filter.
        Dim filterText As String = Me.txtRoleScreenFilter.Text.Trim().Replace("'", "''")
        If filterText = "" Then
            _roleScreensBinding.RemoveFilter()
        Else
            filterText = EscapeLikeValue(filterText)
            ' The text may match either the display text or the key. For example, typing `50%`
            ' becomes `50[%]` and matches rows containing `50%` literally, not as a wildcard.
            _roleScreensBinding.Filter = "DisplayText LIKE '%" & filterText & "%' OR ScreenKey LIKE '%" & filterText & "%'"
        End If
        UpdateRoleScreenSummary()
    End Sub

    ''' <summary>
    ''' Wraps each `[`, `]`, `*` and `%` in brackets so LIKE treats it as a plain character. For
    ''' example, `a*b` becomes `a[*]b`.
    ''' </summary>
    Private Shared Function EscapeLikeValue(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder()
        For Each ch As Char In value
            If ch = "["c OrElse ch = "]"c OrElse ch = "*"c OrElse ch = "%"c Then
                sb.Append("[").Append(ch).Append("]")
            Else
                sb.Append(ch)
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Counts the rows the grid currently shows, so with a filter active the label reports only the
    ''' filtered rows. For example, 3 ticked of 10 matches shows `3 / 10`.
    ''' </summary>
    Private Sub UpdateRoleScreenSummary()
        Dim total As Integer = 0
        Dim allowed As Integer = 0
        For Each row As DataGridViewRow In dgvRoleScreens.Rows
            If row.IsNewRow Then Continue For
            total += 1
            If SafeObjectToBoolean(row.Cells("Allowed").Value) Then allowed += 1
        Next
        Me.lblRoleScreenSummary.Text = "المحدد: " & allowed.ToString() & " / " & total.ToString()
    End Sub

    Private Sub SetRoleScreenSelection(ByVal isAllowed As Boolean, ByVal visibleOnly As Boolean)
        Dim screensTable As DataTable = TryCast(_roleScreensBinding.DataSource, DataTable)
        ' The "all" buttons write straight to the `DataTable`, so rows hidden by the filter change
        ' too. The "visible" buttons, and the case where no table is bound, walk only the grid's
        ' rows.
        If Not visibleOnly AndAlso screensTable IsNot Nothing Then
            For Each screenRow As DataRow In screensTable.Rows
                screenRow("Allowed") = isAllowed
            Next
        Else
            For Each row As DataGridViewRow In dgvRoleScreens.Rows
                If row.IsNewRow Then Continue For
                If visibleOnly AndAlso Not row.Visible Then Continue For
                row.Cells("Allowed").Value = isAllowed
            Next
        End If
        ' Marks the editor dirty here directly, whichever path changed the values.
        MarkRoleEditorDirty()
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

    Private Sub dgvRoleScreens_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs)
        ' A checkbox edit stays pending until committed. Committing here writes the value through
        ' to the row and raises `CellValueChanged` straight away.
        If dgvRoleScreens.IsCurrentCellDirty Then
            dgvRoleScreens.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub dgvRoleScreens_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        ' Indices of -1 mean a header cell, not a data cell.
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        MarkRoleEditorDirty()
        UpdateRoleScreenSummary()
    End Sub

    Private Sub PopulateRoleEditor(ByVal role As SecurityRoleInfo)
        _isLoadingRoleEditor = True
        Try
            ' With no role the editor becomes a blank new role: active, with no screens allowed.
            If role Is Nothing Then
                Me.txtRoleName.Text = ""
                Me.txtRoleNotes.Text = ""
                Me.chkRoleIsActive.Checked = True
                LoadRoleScreens(Nothing)
                ' The early `Return` still runs `Finally`, so the loading flag and the dirty flag
                ' are reset on this path too.
                Return
            End If

            Me.txtRoleName.Text = role.RoleName
            Me.txtRoleNotes.Text = role.Notes
            Me.chkRoleIsActive.Checked = role.IsActive
            LoadRoleScreens(role)
        Finally
            _isLoadingRoleEditor = False
            ' Clearing dirty last discards any marks raised while filling, so a freshly loaded
            ' role never counts as edited.
            _roleEditorDirty = False
        End Try
    End Sub

    Private Function GetRoleInfoFromEditor() As SecurityRoleInfo
        ' The id comes from the role combo. Name and notes are trimmed before saving.
        Dim info As New SecurityRoleInfo() With {
            .RoleID = GetSelectedComboId(Me.cboRoleList),
            .RoleName = Me.txtRoleName.Text.Trim(),
            .Notes = Me.txtRoleNotes.Text.Trim(),
            .IsActive = Me.chkRoleIsActive.Checked
        }

        ' Reads the `DataTable` rather than the grid, so screens hidden by the current filter are
        ' still saved with their ticks.
        Dim screensTable As DataTable = TryCast(_roleScreensBinding.DataSource, DataTable)
        If screensTable IsNot Nothing Then
            For Each screenRow As DataRow In screensTable.Rows
                If SafeObjectToBoolean(screenRow("Allowed")) Then
                    info.AllowedScreenKeys.Add(SafeObjectToText(screenRow("ScreenKey")))
                End If
            Next
        End If

        Return info
    End Function

    Private Sub btnRoleNew_Click(sender As Object, e As EventArgs) Handles btnRoleNew.Click
        ' Clears both selections and loads whatever the lookup returns for id 0. The fields are
        ' then blanked explicitly, so the form is empty whatever that lookup returned.
        SelectRoleInEditor(0)
        _isLoadingRoleEditor = True
        Try
            Me.txtRoleName.Text = ""
            Me.txtRoleNotes.Text = ""
            Me.chkRoleIsActive.Checked = True
            LoadRoleScreens(Nothing)
        Finally
            _isLoadingRoleEditor = False
            ' Dirty is reset so an untouched new form is not auto-saved by
            ' `PersistRoleEditorChangesIfNeeded`.
            _roleEditorDirty = False
        End Try
        Me.txtRoleName.Focus()
    End Sub

    Private Sub btnRoleSave_Click(sender As Object, e As EventArgs) Handles btnRoleSave.Click
        Try
            ' A blank name makes `SaveRoleFromEditor` throw. Its message is shown as an error, and
            ' the success box appears only when no exception occurs.
            SaveRoleFromEditor(True)
            MessageBox.Show("تم حفظ الدور بنجاح.", "الأدوار", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "الأدوار", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnRoleDelete_Click(sender As Object, e As EventArgs) Handles btnRoleDelete.Click
        Dim roleId As Integer = GetSelectedComboId(Me.cboRoleList)
        ' An id of 0 or less means no role is chosen in the combo.
        If roleId <= 0 Then
            MessageBox.Show("الرجاء اختيار دور أولاً.", "الأدوار", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If MessageBox.Show("هل تريد حذف هذا الدور؟", "الأدوار", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        Try
            EmployeeHelper.DeleteSecurityRole(ModCS.cs, roleId)
            LoadRoles()
            ' After the list reloads, the editor is reset to an empty new role.
            SelectRoleInEditor(0)
            MessageBox.Show("تم حذف الدور بنجاح.", "الأدوار", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "الأدوار", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cboRoleList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboRoleList.SelectedIndexChanged
        Dim roleId As Integer = GetSelectedComboId(Me.cboRoleList)
        ' When the combo moved because of a grid click or `SelectRoleInEditor`, the grid is
        ' already in step, so only the editor is refilled.
        If Not _isSyncingRoleSelection Then
            _isSyncingRoleSelection = True
            Try
                SelectRoleInGrid(roleId)
            Finally
                _isSyncingRoleSelection = False
            End Try
        End If
        PopulateRoleEditor(EmployeeHelper.GetSecurityRoleById(ModCS.cs, roleId))
    End Sub

    Private Sub dgvRolesList_SelectionChanged(sender As Object, e As EventArgs)
        ' Ignores selection changes made by code while the combo and grid are being synchronised.
        If _isSyncingRoleSelection Then Return
        Dim roleId As Integer = GetSelectedRoleGridId()
        _isSyncingRoleSelection = True
        Try
            SelectRoleInCombo(Me.cboRoleList, roleId)
        Finally
            _isSyncingRoleSelection = False
        End Try
        PopulateRoleEditor(EmployeeHelper.GetSecurityRoleById(ModCS.cs, roleId))
    End Sub

    Private Sub cboAssignedRole_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboAssignedRole.SelectedIndexChanged
        SyncProgramUserTypeWithAssignedRole()
    End Sub

    Private Sub txtRoleName_TextChanged(sender As Object, e As EventArgs) Handles txtRoleName.TextChanged
        MarkRoleEditorDirty()
    End Sub

    Private Sub txtRoleNotes_TextChanged(sender As Object, e As EventArgs) Handles txtRoleNotes.TextChanged
        MarkRoleEditorDirty()
    End Sub

    Private Sub chkRoleIsActive_CheckedChanged(sender As Object, e As EventArgs) Handles chkRoleIsActive.CheckedChanged
        MarkRoleEditorDirty()
    End Sub

    Private Sub MarkRoleEditorDirty()
        ' Changes raised while `PopulateRoleEditor` or `btnRoleNew_Click` fill the controls are
        ' ignored.
        If _isLoadingRoleEditor Then Return
        _roleEditorDirty = True
    End Sub

    Private Sub PersistRoleEditorChangesIfNeeded()
        If Not _roleEditorDirty Then Return
        ' Skips silently when the name is blank, instead of letting `SaveRoleFromEditor` throw and
        ' move focus.
        If Me.txtRoleName.Text.Trim() = "" Then Return
        SaveRoleFromEditor(False)
    End Sub

    Private Function SaveRoleFromEditor(ByVal showSuccessMessage As Boolean) As Integer
        ' Focus moves to the name box before the exception, so the user lands on the missing
        ' field.
        If Me.txtRoleName.Text.Trim() = "" Then
            Me.txtRoleName.Focus()
            Throw New ApplicationException("الرجاء إدخال اسم الدور.")
        End If

        Dim role As SecurityRoleInfo = GetRoleInfoFromEditor()
        ' The id returned by `SaveSecurityRole` is used for all the re-selection below.
        Dim roleId As Integer = EmployeeHelper.SaveSecurityRole(ModCS.cs, role)

        ' Both role lists are reloaded and re-pointed at the saved id. The editor is then refilled
        ' from storage, so it shows exactly what was persisted.
        LoadRoles()
        SelectRoleInCombo(Me.cboRoleList, roleId)
        SelectRoleInCombo(Me.cboAssignedRole, roleId)
        SelectRoleInGrid(roleId)
        PopulateRoleEditor(EmployeeHelper.GetSecurityRoleById(ModCS.cs, roleId))
        _roleEditorDirty = False

        Return roleId
    End Function

    ''' <summary>
    ''' Wraps a permission definition so list controls display its text through `ToString`. A null
    ''' definition shows as empty text.
    ''' </summary>
    Private Class PermissionListItem
        Public Property Definition As EmployeePermissionDefinition

        Public Overrides Function ToString() As String
            If Definition Is Nothing Then Return ""
            Return Definition.DisplayText
        End Function
    End Class
End Class

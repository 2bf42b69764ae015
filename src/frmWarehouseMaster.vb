' Manages the warehouse list: adding, renaming and deleting warehouses, choosing the default
' purchase, sale and transfer warehouses, and locking a warehouse with a password. On load the
' schema is checked first, then the extra controls are built, then the grid and combos are filled.
' BuildLockControls and BuildLocationControls add buttons, columns and an optional location combo
' at run time, and the loaders rely on them already existing. Double-clicking a grid row puts the
' form into edit mode by filling the ID and name boxes. Every other action reads those boxes, and
' each successful change ends with RefreshWarehouseScreen or RefreshAfterLockChange.
Imports System.Data
Imports System.Data.SqlClient
Imports Sales_and_Inventory_System.ModCS

Public Class frmWarehouseMaster

    ''' <summary>
    ''' Created at run time in BuildLockControls; WithEvents is what lets the Handles clauses below
    ''' attach to buttons that the designer does not create.
    ''' </summary>
    Private WithEvents btnToggleLock As Button
    Private WithEvents btnChangeLockPassword As Button
    ''' <summary>
    ''' Grid column that shows the lock text, appended after the designer's ID and name columns, so
    ''' each grid row holds ID, name and lock state in that order.
    ''' </summary>
    Private colLockState As DataGridViewTextBoxColumn
    ''' <summary>
    ''' Stays Nothing unless branches exist and master data is editable, so every use checks it for
    ''' Nothing first.
    ''' </summary>
    Private cmbLocation As ComboBox
    ''' <summary>
    ''' Location and last-sync columns are added only when branches exist; they come after
    ''' colLockState, which matches the five-value rows LoadWarehouses writes in that case.
    ''' </summary>
    Private colLocation As DataGridViewTextBoxColumn
    Private colLastSync As DataGridViewTextBoxColumn
    ''' <summary>
    ''' Set once in BuildLocationControls and read by LoadWarehouses and RefreshWarehouseScreen, so
    ''' it decides both the grid query and whether warehouse locations are ensured.
    ''' </summary>
    Private _hasBranches As Boolean
    Private Const LockedStateText As String = "مقفول بباسورد"

    Private Sub frmWarehouseMaster_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' If the schema cannot be ensured, the form closes before any control or query touches the
        ' warehouse tables.
        If Not WarehouseHelper.EnsureWarehouseSchema(cs) Then
            Close()
            Return
        End If
        ' Order matters: ResetForm calls UpdateLockButtons, which does nothing until the lock
        ' buttons exist, and RefreshWarehouseScreen needs cmbLocation and the extra columns
        ' already in place.
        BuildLockControls()
        ResetForm()
        RefreshWarehouseScreen()
    End Sub

    Private Sub BuildLockControls()
        ' Guard so a second call cannot add duplicate buttons and grid columns.
        If btnToggleLock IsNot Nothing Then Return

        btnToggleLock = New Button() With {
            .Name = "btnToggleLock",
            .Location = New Point(338, 18),
            .Size = New Size(180, 30),
            .Text = "قفل المخزن بباسورد"
        }

        btnChangeLockPassword = New Button() With {
            .Name = "btnChangeLockPassword",
            .Location = New Point(132, 18),
            .Size = New Size(200, 30),
            .Text = "تغيير باسورد المخزن"
        }


        PanelEditor.Controls.Add(btnToggleLock)
        PanelEditor.Controls.Add(btnChangeLockPassword)

        ' The branch setup button is offered only where branch master data is not read-only. After
        ' its dialog closes, the screen is reloaded because branch setup can add warehouses.
        If Not BranchReadOnlyHelper.IsBranchMasterDataReadOnly(cs) Then
            Dim btnBranches As New Button() With {
                .Name = "btnBranches",
                .Location = New Point(12, 11),
                .Size = New Size(360, 31),
                .Text = "الفروع على سيرفرات تانية (إنشاء فرع / ملف داتا)..."
            }
            AddHandler btnBranches.Click,
                Sub()
                    Using frm As New frmBranchSetup()
                        frm.ShowDialog(Me)
                    End Using
                    RefreshWarehouseScreen()
                End Sub
            PanelHeader.Controls.Add(btnBranches)
            btnBranches.BringToFront()
        End If

        colLockState = New DataGridViewTextBoxColumn() With {
            .Name = "colLockState",
            .HeaderText = "القفل",
            .ReadOnly = True,
            .Width = 160
        }
        ' Added before BuildLocationControls adds its columns, so the lock column always sits
        ' third in the grid.
        dgw.Columns.Add(colLockState)

        BuildLocationControls()
    End Sub

    Private Sub BuildLocationControls()
        Try
            ' _hasBranches becomes True when at least one warehouse row has WarehouseScope
            ' 'External'. Any failure here, including in the schema call, is treated as having no
            ' branches.
            WarehouseLocationHelper.EnsureWarehouseLocationSchema(cs)
            Using cn As New SqlConnection(cs)
                cn.Open()
                Using cmd As New SqlCommand("SELECT CASE WHEN EXISTS (SELECT 1 FROM dbo.Warehouses WHERE WarehouseScope = @External) THEN 1 ELSE 0 END", cn)
                    cmd.Parameters.AddWithValue("@External", "External")
                    _hasBranches = Convert.ToInt32(cmd.ExecuteScalar()) = 1
                End Using
            End Using
        Catch
            _hasBranches = False
        End Try
        ' Without branches, no location combo and no extra columns are built, and LoadWarehouses
        ' uses its three-column query.
        If Not _hasBranches Then Return

        BranchSyncHelper.EnsureBranchSyncSchema(cs)

        ' In read-only branch mode the helper receives the save, update and delete buttons and no
        ' location combo is created. The location and sync columns are still added below, so the
        ' grid keeps the five-column layout.
        If BranchReadOnlyHelper.IsBranchMasterDataReadOnly(cs) Then
            BranchReadOnlyHelper.ApplyBranchMasterDataReadOnly(Me, cs, btnSave, btnUpdate, btnDelete)
        Else
            ' The name box is shortened to make room for the "belongs to" label and combo placed
            ' to its left.
            txtWarehouseName.Left = 413
            txtWarehouseName.Width = 300

            Dim lblLoc As New Label() With {.Text = "تابع لـ", .Location = New Point(330, 63), .Size = New Size(75, 27),
                                            .TextAlign = ContentAlignment.MiddleCenter,
                                            .BackColor = Color.DarkSlateGray, .ForeColor = Color.White,
                                            .Font = New Font("Tajawal", 11.25!, FontStyle.Bold)}
            cmbLocation = New ComboBox() With {.Location = New Point(132, 63), .Size = New Size(190, 27),
                                               .DropDownStyle = ComboBoxStyle.DropDownList,
                                               .Font = New Font("Arial", 11.25!, FontStyle.Bold)}
            PanelEditor.Controls.Add(lblLoc)
            PanelEditor.Controls.Add(cmbLocation)
        End If

        ' These columns are added whether or not the combo was created, because LoadWarehouses
        ' writes five values per row whenever _hasBranches is True.
        colLocation = New DataGridViewTextBoxColumn() With {.Name = "colLocation", .HeaderText = "تابع لـ", .ReadOnly = True, .Width = 160}
        colLastSync = New DataGridViewTextBoxColumn() With {.Name = "colLastSync", .HeaderText = "آخر مزامنة", .ReadOnly = True, .Width = 150}
        dgw.Columns.Add(colLocation)
        dgw.Columns.Add(colLastSync)
    End Sub

    Private Sub LoadLocationCombo()
        ' Does nothing when the location combo was not built.
        If cmbLocation Is Nothing Then Return
        Dim dt As New DataTable()
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Only active warehouses that are their own location (LocationWarehouseID =
            ' WarehouseID) can be chosen, with head offices listed first and then ordered by ID.
            Using da As New SqlDataAdapter("SELECT WarehouseID, WarehouseName FROM dbo.Warehouses WHERE IsActive = 1 AND LocationWarehouseID = WarehouseID ORDER BY IsHeadOffice DESC, WarehouseID", cn)
                da.Fill(dt)
            End Using
        End Using
        cmbLocation.DisplayMember = "WarehouseName"
        cmbLocation.ValueMember = "WarehouseID"
        cmbLocation.DataSource = dt
        ' The first entry is preselected, so a new warehouse is attached to the first listed
        ' location unless the user picks another.
        If dt.Rows.Count > 0 Then cmbLocation.SelectedIndex = 0
        cmbLocation.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns 0 when there is no combo, no selection, or a value that does not parse; callers
    ''' treat 0 as "leave the location unchanged".
    ''' </summary>
    Private Function SelectedLocationId() As Integer
        If cmbLocation Is Nothing OrElse cmbLocation.SelectedValue Is Nothing Then Return 0
        Dim id As Integer
        Integer.TryParse(Convert.ToString(cmbLocation.SelectedValue), id)
        Return id
    End Function

    ''' <summary>
    ''' Returns the form to "new warehouse" mode: boxes cleared, only Save enabled, and both lock
    ''' buttons disabled through UpdateLockButtons(Nothing).
    ''' </summary>
    Private Sub ResetForm()
        txtWarehouseID.Text = ""
        txtWarehouseName.Text = ""
        If cmbLocation IsNot Nothing Then
            cmbLocation.Enabled = True
            If cmbLocation.Items.Count > 0 Then cmbLocation.SelectedIndex = 0
        End If
        btnSave.Enabled = True
        btnUpdate.Enabled = False
        btnDelete.Enabled = False
        UpdateLockButtons(Nothing)
        txtWarehouseName.Focus()
    End Sub

    Private Function GetEditedWarehouseLockInfo() As WarehouseLockHelper.WarehouseLockInfo
        Dim warehouseId As Integer
        ' Nothing means no warehouse is being edited, for example an empty box, non-numeric text
        ' or an ID of 0 or less. Callers use this to disable or refuse lock actions.
        If Not Integer.TryParse(txtWarehouseID.Text, warehouseId) OrElse warehouseId <= 0 Then Return Nothing

        Return WarehouseLockHelper.GetWarehouseLockInfo(cs, warehouseId)
    End Function

    ''' <summary>
    ''' Button state comes from two permissions plus the lock info. Example: a locked warehouse,
    ''' with the user lacking manage permission but having reset permission, gets the "unlock" text,
    ''' a disabled toggle and an enabled change-password button.
    ''' </summary>
    Private Sub UpdateLockButtons(info As WarehouseLockHelper.WarehouseLockInfo)
        If btnToggleLock Is Nothing Then Return

        Dim canManage = WarehouseLockHelper.CurrentUserCanManageWarehouseLock()
        Dim canReset = WarehouseLockHelper.CurrentUserCanResetWarehousePassword()
        Dim isLocked = info IsNot Nothing AndAlso info.IsLocked

        btnToggleLock.Text = If(isLocked, "إلغاء قفل المخزن", "قفل المخزن بباسورد")
        ' With no warehouse selected, the toggle is disabled whatever the user's permissions.
        btnToggleLock.Enabled = If(info Is Nothing, False, canManage)
        btnChangeLockPassword.Enabled = isLocked AndAlso (canManage OrElse canReset)
    End Sub

    Private Sub btnToggleLock_Click(sender As Object, e As EventArgs) Handles btnToggleLock.Click
        Try
            ' Permission is checked again on click instead of relying only on the enabled state
            ' set by UpdateLockButtons.
            If Not WarehouseLockHelper.CurrentUserCanManageWarehouseLock() Then
                MessageBox.Show("ليست لديك صلاحية قفل وفتح المخازن.", "صلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' Lock info is read fresh from the database here, so the decision to lock or unlock
            ' follows the stored state, not the button caption.
            Dim info = GetEditedWarehouseLockInfo()
            If info Is Nothing Then
                MessageBox.Show("اختر المخزن من القائمة أولًا.", "قفل المخزن", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            If Not info.IsLocked Then
                ' Lock path: the password comes from the set-password dialog, and nothing is
                ' written if the dialog is cancelled.
                Using dlg As New WarehouseSetPasswordDialog("قفل المخزن بباسورد", info.WarehouseName, False, Nothing)
                    If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
                    WarehouseLockHelper.LockWarehouseWithPassword(cs, info.WarehouseId, dlg.NewPassword)
                End Using
                MessageBox.Show("تم قفل المخزن. سيُطلب الباسورد عند البيع أو الشراء أو التسوية أو عرض الأرصدة.", "قفل المخزن", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' Unlock path: users with reset permission skip the password prompt. Everyone else
                ' must enter the current password, which is checked against the stored hash before
                ' the confirmation is shown.
                Dim resetByAdmin = WarehouseLockHelper.CurrentUserCanResetWarehousePassword()
                If Not resetByAdmin Then
                    Using prompt As New WarehousePasswordPromptDialog(info.WarehouseName, False)
                        If prompt.ShowDialog(Me) <> DialogResult.OK Then Return
                        If Not WarehouseLockHelper.VerifyWarehousePassword(prompt.Password, info.PasswordHash) Then
                            MessageBox.Show("باسورد المخزن غير صحيح.", "إلغاء القفل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return
                        End If
                    End Using
                End If

                ' The confirmation defaults to No (Button2), so pressing Enter does not remove the
                ' lock.
                If MessageBox.Show("هل تريد إلغاء قفل المخزن """ & info.WarehouseName & """؟",
                                   "إلغاء القفل", MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                   MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
                WarehouseLockHelper.RemoveWarehouseLock(cs, info.WarehouseId)
                MessageBox.Show("تم إلغاء قفل المخزن.", "إلغاء القفل", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' Reached only after a lock or an unlock has been written; every cancel or failed
            ' check returns earlier without refreshing.
            RefreshAfterLockChange()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "قفل المخزن", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnChangeLockPassword_Click(sender As Object, e As EventArgs) Handles btnChangeLockPassword.Click
        Try
            Dim canReset = WarehouseLockHelper.CurrentUserCanResetWarehousePassword()
            ' Either permission is enough to change the password, which matches the enabled rule
            ' in UpdateLockButtons.
            If Not canReset AndAlso Not WarehouseLockHelper.CurrentUserCanManageWarehouseLock() Then
                MessageBox.Show("ليست لديك صلاحية تغيير باسورد المخزن.", "صلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            Dim info = GetEditedWarehouseLockInfo()
            ' Changing the password applies only to a warehouse that is currently locked.
            If info Is Nothing OrElse Not info.IsLocked Then
                MessageBox.Show("اختر مخزنًا مقفولًا من القائمة أولًا.", "تغيير الباسورد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' The third argument is True exactly when the user lacks reset permission, and the
            ' stored hash is passed along with it.
            Using dlg As New WarehouseSetPasswordDialog("تغيير باسورد المخزن", info.WarehouseName, Not canReset, info.PasswordHash)
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
                WarehouseLockHelper.ChangeWarehousePassword(cs, info.WarehouseId, dlg.NewPassword)
            End Using

            MessageBox.Show("تم تغيير باسورد المخزن.", "تغيير الباسورد", MessageBoxButtons.OK, MessageBoxIcon.Information)
            RefreshAfterLockChange()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "تغيير الباسورد", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The ID text is saved before the grid is reloaded, because LoadWarehouses clears all rows.
    ''' The ID box itself is left as it is, so the form stays in edit mode for the same warehouse.
    ''' </summary>
    Private Sub RefreshAfterLockChange()
        Dim selectedId As String = txtWarehouseID.Text
        LoadWarehouses()
        ' Lock info is read again so the button caption and enabled state match the new lock
        ' state.
        UpdateLockButtons(GetEditedWarehouseLockInfo())
        For Each row As DataGridViewRow In dgw.Rows
            ' The row is matched by comparing cell 0 as text with the saved ID text.
            If Convert.ToString(row.Cells(0).Value) = selectedId Then
                row.Selected = True
                Exit For
            End If
        Next
    End Sub

    Private Sub RefreshWarehouseScreen()
        ' Errors from ensuring warehouse locations are ignored, so the rest of the screen still
        ' loads.
        If _hasBranches Then
            Try
                WarehouseLocationHelper.EnsureWarehouseLocations(cs)
            Catch
            End Try
        End If
        LoadLocationCombo()
        LoadWarehouses()
        ' The combos are filled before their selections are applied, since setting SelectedValue
        ' needs the items to be loaded. LoadDefaultWarehouseSelections runs last, so the stored
        ' flags decide the final selection.
        LoadDefaultWarehouseCombos()
        LoadDefaultWarehouseSelections()
    End Sub

    Private Sub LoadDefaultWarehouseSelections()
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' An aggregate with no GROUP BY always returns exactly one row, even for an empty
            ' table. Each MAX over a CASE gives the highest flagged ID or NULL. Example: if
            ' warehouses 3 and 7 both have IsDefaultSale = 1, SaleID is 7.
            Using cmd As New SqlCommand("SELECT " & _
                                        "MAX(CASE WHEN IsDefaultPurchase = 1 THEN WarehouseID END) AS PurchaseID, " & _
                                        "MAX(CASE WHEN IsDefaultSale = 1 THEN WarehouseID END) AS SaleID, " & _
                                        "MAX(CASE WHEN IsDefaultTransfer = 1 THEN WarehouseID END) AS TransferID " & _
                                        "FROM dbo.Warehouses;", cn)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If dr.Read() Then
                        If Not Convert.IsDBNull(dr("PurchaseID")) Then
                            cmbDefaultPurchaseWarehouse.SelectedValue = Convert.ToInt32(dr("PurchaseID"))
                        Else
                            ' A NULL result clears the combo's selection instead of leaving an
                            ' earlier choice shown.
                            cmbDefaultPurchaseWarehouse.SelectedIndex = -1
                        End If
                        If Not Convert.IsDBNull(dr("SaleID")) Then
                            cmbDefaultSaleWarehouse.SelectedValue = Convert.ToInt32(dr("SaleID"))
                        Else
                            cmbDefaultSaleWarehouse.SelectedIndex = -1
                        End If
                        If Not Convert.IsDBNull(dr("TransferID")) Then
                            cmbDefaultTransferWarehouse.SelectedValue = Convert.ToInt32(dr("TransferID"))
                        Else
                            cmbDefaultTransferWarehouse.SelectedIndex = -1
                        End If
                    End If
                End Using
            End Using
        End Using
    End Sub

    Private Sub LoadWarehouses()
        ' Rows are added by hand to unbound columns, so the grid is cleared first to avoid
        ' duplicates on every reload.
        dgw.Rows.Clear()

        Using cn As New SqlConnection(cs)
            cn.Open()
            If _hasBranches Then
                ' A warehouse counts as locked only when IsLocked is 1 and the hash is not blank.
                ' LastSync is filled only for replicating warehouses and is the later of the last
                ' successful dispatch to it and the last inbox entry from it; MAX skips NULLs.
                ' Rows are grouped by location, with each location's own row first. Example: 1
                ' (location 1), 5 (location 1), 2 (location 2) come out as 1, 5, 2.
                Using cmd As New SqlCommand("
SELECT w.WarehouseID, w.WarehouseName,
    CAST(CASE WHEN ISNULL(w.IsLocked,0)=1 AND LTRIM(RTRIM(ISNULL(w.LockPasswordHash,N'')))<>N'' THEN 1 ELSE 0 END AS bit) AS IsLockedNow,
    ISNULL(l.WarehouseName, N'') AS LocationName,
    CASE WHEN ISNULL(w.IsReplicationEnabled,0) = 1 THEN
        (SELECT MAX(t) FROM (
            SELECT MAX(CreatedAt) AS t FROM dbo.SyncDispatchLog WHERE TargetWarehouseID = w.WarehouseID AND IsSuccess = 1
            UNION ALL SELECT MAX(CreatedAt) FROM dbo.SyncInbox WHERE SourceWarehouseID = w.WarehouseID) x)
    END AS LastSync
FROM dbo.Warehouses w
LEFT JOIN dbo.Warehouses l ON l.WarehouseID = w.LocationWarehouseID
WHERE w.IsActive = 1
ORDER BY ISNULL(w.LocationWarehouseID, w.WarehouseID), CASE WHEN w.LocationWarehouseID = w.WarehouseID THEN 0 ELSE 1 END, w.WarehouseID", cn)
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            Dim lockState As String = If(Convert.ToBoolean(dr("IsLockedNow")), LockedStateText, "")
                            ' hh with tt gives a 12-hour clock with an AM/PM marker, and an empty
                            ' cell is shown when there is no sync time.
                            Dim lastSync As String = If(dr("LastSync") Is DBNull.Value, "", Convert.ToDateTime(dr("LastSync")).ToString("yyyy/MM/dd hh:mm tt"))
                            dgw.Rows.Add(dr("WarehouseID"), dr("WarehouseName"), lockState, dr("LocationName"), lastSync)
                        End While
                    End Using
                End Using
                ' The branch query has filled the grid, so the simpler query below is skipped.
                Exit Sub
            End If

            Using cmd As New SqlCommand("SELECT WarehouseID, WarehouseName, CAST(CASE WHEN ISNULL(IsLocked,0)=1 AND LTRIM(RTRIM(ISNULL(LockPasswordHash,N'')))<>N'' THEN 1 ELSE 0 END AS bit) AS IsLockedNow FROM dbo.Warehouses WHERE IsActive = 1 " &
                                        "ORDER BY CASE WHEN WarehouseName = @DefaultWarehouseName THEN 0 ELSE 1 END, WarehouseName", cn)
                ' The warehouse with this fixed name sorts first; the others follow alphabetically
                ' by name.
                cmd.Parameters.AddWithValue("@DefaultWarehouseName", "المخزن الرئيسي")
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    While dr.Read()
                        Dim lockState As String = If(Convert.ToBoolean(dr("IsLockedNow")), LockedStateText, "")
                        ' The number of values must match the number of grid columns, so the lock
                        ' value is added only when its column exists.
                        If colLockState IsNot Nothing Then
                            dgw.Rows.Add(dr("WarehouseID"), dr("WarehouseName"), lockState)
                        Else
                            dgw.Rows.Add(dr("WarehouseID"), dr("WarehouseName"))
                        End If
                    End While
                End Using
            End Using
        End Using
    End Sub

    Private Sub LoadDefaultWarehouseCombos()
        ' All three default combos are filled the same way; the helper's own default selection is
        ' then overridden by LoadDefaultWarehouseSelections in RefreshWarehouseScreen.
        WarehouseHelper.LoadWarehousesIntoCombo(cmbDefaultPurchaseWarehouse, cs, "", Nothing, False)
        WarehouseHelper.LoadWarehousesIntoCombo(cmbDefaultSaleWarehouse, cs, "", Nothing, False)
        WarehouseHelper.LoadWarehousesIntoCombo(cmbDefaultTransferWarehouse, cs, "", Nothing, False)
        WarehouseHelper.SelectDefaultWarehouseInCombo(cmbDefaultPurchaseWarehouse, cs, "Purchase")
        WarehouseHelper.SelectDefaultWarehouseInCombo(cmbDefaultSaleWarehouse, cs, "Sale")
        WarehouseHelper.SelectDefaultWarehouseInCombo(cmbDefaultTransferWarehouse, cs, "Transfer")
    End Sub

    Private Function ValidateInput() As Boolean
        ' Whitespace-only names are rejected because the text is trimmed before checking.
        If txtWarehouseName.Text.Trim() = "" Then
            MessageBox.Show("الرجاء كتابة اسم المخزن", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtWarehouseName.Focus()
            Return False
        End If
        Return True
    End Function

    Private Function ValidateDefaultSelections() As Boolean
        ' An empty purchase combo is taken to mean that no warehouses exist yet.
        If cmbDefaultPurchaseWarehouse.Items.Count = 0 Then
            MessageBox.Show("أضف مخزنًا واحدًا على الأقل أولًا.", "المخازن", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Each of the three defaults must be chosen. The first missing one gets focus and stops
        ' the check, in the order purchase, sale, transfer.
        Dim purchaseId = WarehouseHelper.GetSelectedWarehouseId(cmbDefaultPurchaseWarehouse)
        If Not purchaseId.HasValue Then
            MessageBox.Show("اختر المخزن الافتراضي للشراء.", "المخازن", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbDefaultPurchaseWarehouse.Focus()
            Return False
        End If

        Dim saleId = WarehouseHelper.GetSelectedWarehouseId(cmbDefaultSaleWarehouse)
        If Not saleId.HasValue Then
            MessageBox.Show("اختر المخزن الافتراضي للبيع.", "المخازن", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbDefaultSaleWarehouse.Focus()
            Return False
        End If

        Dim transferId = WarehouseHelper.GetSelectedWarehouseId(cmbDefaultTransferWarehouse)
        If Not transferId.HasValue Then
            MessageBox.Show("اختر المخزن الافتراضي للتحويل.", "المخازن", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbDefaultTransferWarehouse.Focus()
            Return False
        End If

        Return True
    End Function

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        ResetForm()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Try
            If Not ValidateInput() Then Return

            Using cn As New SqlConnection(cs)
                cn.Open()

                ' The duplicate check compares the trimmed name against active warehouses only, so
                ' the name of an inactive warehouse can be reused.
                Using cmd As New SqlCommand("SELECT 1 FROM dbo.Warehouses WHERE WarehouseName = @WarehouseName AND IsActive = 1", cn)
                    cmd.Parameters.AddWithValue("@WarehouseName", txtWarehouseName.Text.Trim())
                    Dim exist = cmd.ExecuteScalar()
                    If exist IsNot Nothing Then
                        MessageBox.Show("اسم المخزن موجود بالفعل", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        txtWarehouseName.Focus()
                        Return
                    End If
                End Using

                ' SET NOCOUNT ON and the trailing SELECT make ExecuteScalar return the new
                ' identity value instead of a row count.
                Using cmd As New SqlCommand("SET NOCOUNT ON; INSERT INTO dbo.Warehouses(WarehouseName, IsActive) VALUES(@WarehouseName, 1); SELECT CAST(SCOPE_IDENTITY() AS INT);", cn)
                    cmd.Parameters.AddWithValue("@WarehouseName", txtWarehouseName.Text.Trim())
                    Dim newId As Integer = Convert.ToInt32(cmd.ExecuteScalar())
                    ' The location is written as a separate update, and only when a location is
                    ' selected (ID greater than 0).
                    If SelectedLocationId() > 0 Then
                        Using cmd2 As New SqlCommand("UPDATE dbo.Warehouses SET LocationWarehouseID = @Loc WHERE WarehouseID = @ID", cn)
                            cmd2.Parameters.AddWithValue("@Loc", SelectedLocationId())
                            cmd2.Parameters.AddWithValue("@ID", newId)
                            cmd2.ExecuteNonQuery()
                        End Using
                    End If
                End Using
            End Using

            MessageBox.Show("تم حفظ المخزن بنجاح", "المخازن", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The lookup cache is cleared before reloading, so other screens see the new
            ' warehouse.
            WarehouseHelper.InvalidateWarehouseLookupCache()
            ResetForm()
            RefreshWarehouseScreen()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Dim warehouseId As Integer
        If Not Integer.TryParse(txtWarehouseID.Text, warehouseId) OrElse warehouseId <= 0 Then
            MessageBox.Show("اختر المخزن من القائمة أولًا.", "حذف مخزن", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If MessageBox.Show("هل تريد حذف المخزن المحدد؟" & Environment.NewLine &
                           "يُسمح بالحذف فقط بعد تصفير أرصدة جميع أصنافه وصلاحياته. ستظل الحركات السابقة محفوظة.",
                           "حذف مخزن", MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                           MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return

        Try
            ' The button is disabled while the delete runs and enabled again only on failure; on
            ' success ResetForm keeps it disabled.
            btnDelete.Enabled = False
            ' The helper decides whether the warehouse can be deleted. Its exception message is
            ' shown to the user as the reason it failed.
            WarehouseHelper.DeleteEmptyWarehouse(cs, warehouseId)
            ResetForm()
            RefreshWarehouseScreen()
            ' Open screens that show warehouse selections are refreshed so they drop the deleted
            ' warehouse.
            WarehouseHelper.RefreshOpenWarehouseSelections(cs)
            MessageBox.Show("تم حذف المخزن من قائمة المخازن المتاحة.", "حذف مخزن", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            btnDelete.Enabled = True
            MessageBox.Show(ex.Message, "تعذر حذف المخزن", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Try
            ' An empty ID box means no row was double-clicked, so there is nothing to update.
            If txtWarehouseID.Text.Trim() = "" Then
                MessageBox.Show("الرجاء اختيار مخزن من القائمة", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            If Not ValidateInput() Then Return

            ' The old name is read from the grid row of the edited warehouse before any update,
            ' because it is the key used to find the invoice and stock rows.
            Dim oldName As String = ""
            For Each row As DataGridViewRow In dgw.Rows
                If Convert.ToString(row.Cells(0).Value) = txtWarehouseID.Text Then
                    oldName = Convert.ToString(row.Cells(1).Value)
                    Exit For
                End If
            Next

            Using cn As New SqlConnection(cs)
                cn.Open()

                ' The warehouse being edited is excluded by ID, so saving an unchanged name is not
                ' reported as a duplicate.
                Using cmd As New SqlCommand("SELECT 1 FROM dbo.Warehouses WHERE WarehouseName = @WarehouseName AND WarehouseID <> @WarehouseID AND IsActive = 1", cn)
                    cmd.Parameters.AddWithValue("@WarehouseName", txtWarehouseName.Text.Trim())
                    cmd.Parameters.AddWithValue("@WarehouseID", Val(txtWarehouseID.Text))
                    Dim dupExist = cmd.ExecuteScalar()
                    If dupExist IsNot Nothing Then
                        MessageBox.Show("اسم المخزن مستخدم في مخزن آخر", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        txtWarehouseName.Focus()
                        Return
                    End If
                End Using

                ' The rename and the StoreName updates share one transaction; if any statement
                ' throws, the Using block ends without Commit and none of the changes are kept.
                Using tx = cn.BeginTransaction()
                    Using cmd As New SqlCommand("UPDATE dbo.Warehouses SET WarehouseName = @WarehouseName WHERE WarehouseID = @WarehouseID", cn, tx)
                        cmd.Parameters.AddWithValue("@WarehouseName", txtWarehouseName.Text.Trim())
                        cmd.Parameters.AddWithValue("@WarehouseID", Val(txtWarehouseID.Text))
                        cmd.ExecuteNonQuery()
                    End Using
                    ' The location is changed only while the combo is enabled. In SQL, a warehouse
                    ' that is its own location is never repointed.
                    If cmbLocation IsNot Nothing AndAlso cmbLocation.Enabled AndAlso SelectedLocationId() > 0 Then
                        Using cmdL As New SqlCommand("UPDATE dbo.Warehouses SET LocationWarehouseID = @Loc WHERE WarehouseID = @ID AND ISNULL(LocationWarehouseID, 0) <> WarehouseID", cn, tx)
                            cmdL.Parameters.AddWithValue("@Loc", SelectedLocationId())
                            cmdL.Parameters.AddWithValue("@ID", Val(txtWarehouseID.Text))
                            cmdL.ExecuteNonQuery()
                        End Using
                    End If
                    ' InvoiceInfo and Stock refer to the warehouse by name, so both are renamed
                    ' from the old name to the new one inside the same transaction.
                    Using cmd As New SqlCommand("UPDATE dbo.InvoiceInfo SET StoreName = @NewName WHERE StoreName = @OldName", cn, tx)
                        cmd.Parameters.AddWithValue("@NewName", txtWarehouseName.Text.Trim())
                        cmd.Parameters.AddWithValue("@OldName", oldName)
                        cmd.ExecuteNonQuery()
                    End Using

                    Using cmd As New SqlCommand("UPDATE dbo.Stock SET StoreName = @NewName WHERE StoreName = @OldName", cn, tx)
                        cmd.Parameters.AddWithValue("@NewName", txtWarehouseName.Text.Trim())
                        cmd.Parameters.AddWithValue("@OldName", oldName)
                        cmd.ExecuteNonQuery()
                    End Using

                    tx.Commit()
                End Using
            End Using

            MessageBox.Show("تم تعديل اسم المخزن بنجاح", "المخازن", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Cleared after the commit, so lookups pick up the new name.
            WarehouseHelper.InvalidateWarehouseLookupCache()
            ResetForm()
            RefreshWarehouseScreen()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnSaveDefaults_Click(sender As Object, e As EventArgs) Handles btnSaveDefaults.Click
        Try
            If Not ValidateDefaultSelections() Then Return

            ' The IDs are read again after validation and passed as nullable values to the helper
            ' that stores the defaults.
            Dim purchaseId = WarehouseHelper.GetSelectedWarehouseId(cmbDefaultPurchaseWarehouse)
            Dim saleId = WarehouseHelper.GetSelectedWarehouseId(cmbDefaultSaleWarehouse)
            Dim transferId = WarehouseHelper.GetSelectedWarehouseId(cmbDefaultTransferWarehouse)
            WarehouseHelper.SaveDefaultWarehouseSelections(cs, purchaseId, saleId, transferId)
            RefreshWarehouseScreen()
            ' Open screens are refreshed so their warehouse selections follow the new defaults.
            WarehouseHelper.RefreshOpenWarehouseSelections(cs)

            MessageBox.Show("تم حفظ المخازن الافتراضية بنجاح" & Environment.NewLine &
                            "مخزن الشراء: " & If(purchaseId.HasValue, purchaseId.Value.ToString(), "غير محدد") & Environment.NewLine &
                            "مخزن البيع: " & If(saleId.HasValue, saleId.Value.ToString(), "غير محدد") & Environment.NewLine &
                            "مخزن التحويل: " & If(transferId.HasValue, transferId.Value.ToString(), "غير محدد"), "المخازن", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' The full exception text, not only its message, is shown for failures while saving
            ' defaults.
            MessageBox.Show(ex.ToString(), "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub dgw_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles dgw.MouseDoubleClick
        Try
            If dgw.SelectedRows.Count > 0 Then
                Dim row As DataGridViewRow = dgw.SelectedRows(0)
                ' Cell 0 holds the ID and cell 1 the name, as in every grid row written by
                ' LoadWarehouses.
                txtWarehouseID.Text = row.Cells(0).Value.ToString()
                txtWarehouseName.Text = row.Cells(1).Value.ToString()
                If cmbLocation IsNot Nothing Then
                    Using cn As New SqlConnection(cs)
                        cn.Open()
                        ' ISNULL makes a warehouse with no location resolve to itself. Example:
                        ' warehouse 4 with location 4 gives a disabled combo showing 4, while
                        ' warehouse 9 with location 4 gives an enabled combo showing 4.
                        Using cmd As New SqlCommand("SELECT ISNULL(LocationWarehouseID, WarehouseID) FROM dbo.Warehouses WHERE WarehouseID = @ID", cn)
                            cmd.Parameters.AddWithValue("@ID", Convert.ToInt32(row.Cells(0).Value))
                            Dim locId As Integer = Convert.ToInt32(cmd.ExecuteScalar())
                            cmbLocation.SelectedValue = locId
                            cmbLocation.Enabled = (locId <> Convert.ToInt32(row.Cells(0).Value))
                        End Using
                    End Using
                End If

                ' Edit mode: Save is disabled so a double-clicked row cannot be inserted again,
                ' and Update and Delete act on the ID in the box.
                btnSave.Enabled = False
                btnUpdate.Enabled = True
                btnDelete.Enabled = True
                ' The lock buttons follow the stored lock state of the warehouse just loaded into
                ' the form.
                UpdateLockButtons(GetEditedWarehouseLockInfo())
                txtWarehouseName.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

End Class

' A Windows form for finance accounts of four kinds: safe, POS point, bank and e-wallet, one kind
' per tab, shown in a grid with an editor for creating, saving and deleting them. Each tab's table
' is fetched through FinanceAccountHelper once and cached by account type; a save or delete drops
' that entry and reloads it. Grid selection events all lead to SyncEditorWithGridSelection, which
' fills the editor, shows the row's owner and sets which actions are allowed.
' _suppressSelectionChanged is raised around selection changes made in code, so the editor is
' filled once and on purpose. When branch warehouses are configured, an owner combo appears, and
' saves and deletes also queue master-data sync to branches.
Imports System.Reflection

Friend Class frmFinanceAccounts
    ''' <summary>
    ''' Keeps one DataTable per account type, so returning to a tab reuses it until forceReload or
    ''' RefreshCurrentTabData replaces it.
    ''' </summary>
    Private ReadOnly _tabDataCache As New Dictionary(Of FinanceAccountType, DataTable)
    ''' <summary>
    ''' Becomes True only at the end of Load, so tab-change handling does nothing until schema setup
    ''' and the first load are done.
    ''' </summary>
    Private _isLoaded As Boolean = False
    ''' <summary>
    ''' While True, SyncEditorWithGridSelection ignores grid events. Each method that sets it resets
    ''' it to False right after its grid changes.
    ''' </summary>
    Private _suppressSelectionChanged As Boolean = False

    ' ── إدارة تابعية المخزن (تظهر فقط لو فيه سيرفر فرع مربُوط) ─────────────
    Private ReadOnly lblOwnerCaption As New Label() With {.Text = "تابعة لـ :", .AutoSize = True, .Location = New System.Drawing.Point(830, 455)}
    ''' <summary>
    ''' Items are KeyValuePair values, where key 0 is the local server and a positive key is a
    ''' branch warehouse ID.
    ''' </summary>
    Private ReadOnly cmbOwner As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New System.Drawing.Point(620, 452), .Size = New System.Drawing.Size(200, 28)}
    ''' <summary>
    ''' True only when at least one branch target was added. It decides whether the owner is shown,
    ''' saved and looked up on delete.
    ''' </summary>
    Private _ownerVisible As Boolean = False
    ''' <summary>
    ''' The owner read when the current account was shown. Save compares it with the new choice to
    ''' detect a move away from a branch.
    ''' </summary>
    Private _loadedOwnerId As Integer = 0

    Private Sub LoadOwnerOptions()
        _ownerVisible = False
        Try
            ' The Return here skips the visibility lines below, so the owner row keeps the hidden
            ' state set in the constructor.
            If BranchSyncHelper.IsCurrentDatabaseExternalBranch(cs) OrElse Not BranchSyncHelper.HasConfiguredBranchSyncWarehouse(cs) Then Return
            Dim list As New List(Of KeyValuePair(Of Integer, String)) From {
                New KeyValuePair(Of Integer, String)(0, "الإدارة (السيرفر ده)")
            }
            For Each tg As ExternalWarehouseSyncTarget In BranchSyncHelper.GetExternalReplicationTargets(cs)
                If tg IsNot Nothing AndAlso tg.WarehouseID > 0 Then
                    list.Add(New KeyValuePair(Of Integer, String)(tg.WarehouseID, "فرع: " & tg.WarehouseName))
                End If
            Next
            cmbOwner.DisplayMember = "Value"
            cmbOwner.ValueMember = "Key"
            cmbOwner.DataSource = list
            ' The list always holds entry 0, so the row appears only when there is at least one
            ' target. For example, two targets give Count 3.
            _ownerVisible = list.Count > 1
        Catch
            _ownerVisible = False
        End Try

        lblOwnerCaption.Visible = _ownerVisible
        cmbOwner.Visible = _ownerVisible
    End Sub

    ''' <summary>
    ''' Starting from 0 means a hidden row or a failed lookup leaves the owner as the local server.
    ''' </summary>
    Private Sub ShowOwnerOf(accountId As Integer)
        _loadedOwnerId = 0
        If Not _ownerVisible Then Return
        Try
            _loadedOwnerId = If(accountId > 0, FinanceAccountHelper.GetFinanceAccountOwner(cs, accountId), 0)
        Catch
            _loadedOwnerId = 0
        End Try
        cmbOwner.SelectedValue = _loadedOwnerId
        ' If the stored owner is not among the items and nothing ends up selected, the first item
        ' (the local entry 0) is chosen.
        If cmbOwner.SelectedIndex < 0 AndAlso cmbOwner.Items.Count > 0 Then cmbOwner.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The statement button and the hidden owner row are built here in code. Load decides later
    ''' whether the owner row shows.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' زر كشف الحساب
        Dim btnStmt As New Button() With {.Text = "كشف حساب / إكسيل", .Location = New System.Drawing.Point(630, 400), .Size = New System.Drawing.Size(280, 38)}
        AddHandler btnStmt.Click, Sub() OpenAccountStatement()
        Me.Controls.Add(btnStmt)

        ' صف التابعية (مخفي حتى يتحمّل OK)
        lblOwnerCaption.Visible = False
        cmbOwner.Visible = False
        Me.Controls.Add(lblOwnerCaption)
        Me.Controls.Add(cmbOwner)
    End Sub

    ''' <summary>
    ''' The order matters: the schema is ensured before any table is read, and owner options are
    ''' loaded before the first fill, so ShowOwnerOf sees the final _ownerVisible.
    ''' </summary>
    Private Sub frmFinanceAccounts_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FinanceAccountHelper.EnsureFinanceAccountSchema(cs)
        BranchReadOnlyHelper.ApplyBranchMasterDataReadOnly(Me, cs, New Control() {btnNew, btnSave, btnDelete})
        LoadOwnerOptions()
        ConfigureBalanceDisplay()
        EnableSmoothDrawing(tabMain)
        EnableSmoothDrawing(dgvAccounts)

        ' The first load always queries the database, even though the cache is empty anyway.
        LoadCurrentTabData(True)
        If dgvAccounts.Rows.Count = 0 Then
            ResetEditor()
        End If
        _isLoaded = True
    End Sub

    Private Sub frmFinanceAccounts_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        If Not Me.Visible OrElse Not _isLoaded Then Return
    End Sub

    ''' <summary>
    ''' Later tab switches reuse the cached table for the newly selected type if one exists.
    ''' </summary>
    Private Sub tabMain_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabMain.SelectedIndexChanged
        If Not _isLoaded Then Return
        LoadCurrentTabData()
        If dgvAccounts.Rows.Count = 0 Then ResetEditor()
    End Sub

    ''' <summary>
    ''' SelectionChanged, CurrentCellChanged and CellClick all call the same sync. Repeated events
    ''' from one user click just refill the editor with the same row.
    ''' </summary>
    Private Sub dgvAccounts_SelectionChanged(sender As Object, e As EventArgs) Handles dgvAccounts.SelectionChanged
        SyncEditorWithGridSelection()
    End Sub

    Private Sub dgvAccounts_CurrentCellChanged(sender As Object, e As EventArgs) Handles dgvAccounts.CurrentCellChanged
        SyncEditorWithGridSelection()
    End Sub

    Private Sub dgvAccounts_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvAccounts.CellClick
        SyncEditorWithGridSelection()
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        ResetEditor()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If txtName.Text.Trim = "" Then
            MessageBox.Show("يجب إدخال اسم الحساب.", "الحسابات المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtName.Focus()
            Return
        End If

        ' The helper reports rejections as ApplicationException, shown here as a warning. Other
        ' exception types are not caught.
        Try
            ' A new record has ID 0. The ID the helper returns is used for the owner update and
            ' for reselecting the row.
            Dim accountId As Integer = CInt(Val(txtAccountId.Text))
            accountId = FinanceAccountHelper.SaveFinanceAccount(
                cs,
                accountId,
                GetCurrentAccountType(),
                txtCode.Text,
                txtName.Text,
                0D,
                chkIsActive.Checked,
                txtNotes.Text,
                False)

            ' تعيين تابعية المخزن (إن كان مرئياً)
            If _ownerVisible Then
                Dim newOwner As Integer = CInt(If(cmbOwner.SelectedValue, 0))
                ' The text box still holds the pre-save ID, so a new account gets prevOwner 0 and
                ' no move sync. For example, if account 12 was loaded with owner 5 and saved with
                ' owner 0, one queue call uses owner 5 and the second call is skipped. Moving from
                ' 5 to 7 queues both.
                Dim prevOwner As Integer = If(CInt(Val(txtAccountId.Text)) > 0, _loadedOwnerId, 0)
                FinanceAccountHelper.SetFinanceAccountOwner(cs, accountId, newOwner)

                ' لو اتنقل من فرع لتابعية تانية: ابعت بالتابعية القديمة عشان الفرع يحذف نسخته المحلية
                If prevOwner > 0 AndAlso prevOwner <> newOwner Then
                    FinanceAccountMasterSyncHelper.QueueFinanceAccountMasterSyncForAllBranches(cs,
                        accountId, "UPSERT", lblUserName(), "", "", prevOwner, True)
                End If
                ' لو التابعية الحالية فرع → ابعت التحديث للفروع
                If newOwner > 0 Then
                    FinanceAccountMasterSyncHelper.QueueFinanceAccountMasterSyncForAllBranches(cs,
                        accountId, "UPSERT", lblUserName(), "", "", 0, False)
                End If
            End If

            ' The reload uses fresh data, then SelectAccount finds the saved row, new ones
            ' included, and refills the editor.
            RefreshCurrentTabData()
            SelectAccount(accountId)
            MessageBox.Show("تم حفظ الحساب بنجاح.", "الحسابات المالية", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As ApplicationException
            MessageBox.Show(ex.Message, "الحسابات المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Dim accountId As Integer = CInt(Val(txtAccountId.Text))
        ' An unsaved editor has ID 0, so there is nothing to delete.
        If accountId <= 0 Then
            Return
        End If

        If MessageBox.Show("هل تريد حذف هذا الحساب؟", "الحسابات المالية", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return
        End If

        Try
            ' لو الحساب بتابعية فرع → ابعت للفروع قبل الحذف
            Dim ownerId As Integer = If(_ownerVisible, FinanceAccountHelper.GetFinanceAccountOwner(cs, accountId), 0)
            If ownerId > 0 Then
                FinanceAccountMasterSyncHelper.QueueFinanceAccountMasterSyncForAllBranches(cs,
                    accountId, "UPSERT", lblUserName(), "", "", 0, True)
            End If

            FinanceAccountHelper.DeleteFinanceAccount(cs, accountId)
            RefreshCurrentTabData()
            ResetEditor()
        Catch ex As ApplicationException
            MessageBox.Show(ex.Message, "الحسابات المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' The editor's ID is used to keep the same account selected after rebinding. After a tab
    ''' switch, an ID of another type is normally not found, so the first row is selected or the
    ''' editor is cleared.
    ''' </summary>
    Private Sub LoadCurrentTabData(Optional forceReload As Boolean = False)
        Dim currentAccountId As Integer = CInt(Val(txtAccountId.Text))
        Dim accountType = GetCurrentAccountType()
        If forceReload OrElse Not _tabDataCache.ContainsKey(accountType) Then
            _tabDataCache(accountType) = FinanceAccountHelper.GetFinanceAccountsTable(cs, accountType)
        End If

        _suppressSelectionChanged = True
        ' Clearing the source first forces a rebind even when the cached table is the same object.
        ' The selection events this raises are suppressed.
        dgvAccounts.DataSource = Nothing
        dgvAccounts.DataSource = _tabDataCache(accountType)
        _suppressSelectionChanged = False

        If currentAccountId > 0 AndAlso SelectAccount(currentAccountId) Then
            Return
        End If

        If dgvAccounts.Rows.Count > 0 Then
            SelectFirstRow()
        Else
            ResetEditor()
        End If
    End Sub

    Private Sub RefreshCurrentTabData()
        Dim accountType = GetCurrentAccountType()
        ' Drops the cached table before forcing a fresh query, so the cache always holds the
        ' latest data for this type.
        If _tabDataCache.ContainsKey(accountType) Then _tabDataCache.Remove(accountType)
        LoadCurrentTabData(True)
    End Sub

    ''' <summary>
    ''' Any tab other than the three named ones maps to EWallet.
    ''' </summary>
    Private Function GetCurrentAccountType() As FinanceAccountType
        If tabMain.SelectedTab Is tabSafe Then Return FinanceAccountType.Safe
        If tabMain.SelectedTab Is tabPos Then Return FinanceAccountType.PosPoint
        If tabMain.SelectedTab Is tabBank Then Return FinanceAccountType.Bank
        Return FinanceAccountType.EWallet
    End Function

    Private Sub ConfigureBalanceDisplay()
        txtBalance.ReadOnly = True
        txtBalance.TabStop = False
        txtBalance.BackColor = Color.White
        lblBalanceCaption.Text = "الرصيد :"
        lblCurrentBalance.Text = "الرصيد الحالي: 0.00"
    End Sub

    ''' <summary>
    ''' DoubleBuffered is a protected property, so it is set through reflection. Any failure is
    ''' ignored and drawing stays as it was.
    ''' </summary>
    Private Sub EnableSmoothDrawing(target As Control)
        If target Is Nothing Then Return
        Try
            Dim pi As PropertyInfo = target.GetType().GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic)
            If pi IsNot Nothing Then pi.SetValue(target, True, Nothing)
        Catch
        End Try
    End Sub

    Private Sub PopulateEditorFromRow(row As DataGridViewRow)
        If row Is Nothing Then Return
        txtAccountId.Text = If(row.Cells("AccountID").Value, "0").ToString()
        txtCode.Text = If(row.Cells("AccountCode").Value, "").ToString()
        txtName.Text = If(row.Cells("AccountName").Value, "").ToString()
        ' Val plus the "0.00" format turns a balance such as 1234.5 into "1234.50".
        txtBalance.Text = Val(row.Cells("CurrentBalance").Value).ToString("0.00")
        chkIsActive.Checked = CBool(If(row.Cells("IsActive").Value, False))
        txtNotes.Text = If(row.Cells("Notes").Value, "").ToString()
        lblCurrentBalance.Text = "الرصيد الحالي: " & Val(row.Cells("CurrentBalance").Value).ToString("0.00")

        ' إظهار التابعية
        ShowOwnerOf(CInt(Val(txtAccountId.Text)))

        UpdateAccountActionState()
    End Sub

    ''' <summary>
    ''' Returns the Windows login name, which the sync queue calls receive as the user.
    ''' </summary>
    Private Function lblUserName() As String
        Return Environment.UserName
    End Function

    ''' <summary>
    ''' Clearing the selection under suppression stops the emptied editor from being refilled. ID
    ''' "0" marks a new record for save, delete and the action state.
    ''' </summary>
    Private Sub ResetEditor()
        _suppressSelectionChanged = True
        dgvAccounts.ClearSelection()
        txtAccountId.Text = "0"
        txtCode.Text = ""
        txtName.Text = ""
        txtBalance.Text = "0.00"
        txtNotes.Text = ""
        chkIsActive.Checked = True
        lblCurrentBalance.Text = "الرصيد الحالي: 0.00"
        _suppressSelectionChanged = False
        ShowOwnerOf(0)
        UpdateAccountActionState()
    End Sub

    Private Sub SyncEditorWithGridSelection()
        If _suppressSelectionChanged Then Return
        ' CurrentRow is preferred. SelectedRows is the fallback when no current cell is set.
        If dgvAccounts.CurrentRow IsNot Nothing Then
            PopulateEditorFromRow(dgvAccounts.CurrentRow)
        ElseIf dgvAccounts.SelectedRows.Count > 0 Then
            PopulateEditorFromRow(dgvAccounts.SelectedRows(0))
        End If
    End Sub

    Private Sub SelectFirstRow()
        If dgvAccounts.Rows.Count = 0 Then
            ResetEditor()
            Return
        End If
        _suppressSelectionChanged = True
        dgvAccounts.ClearSelection()
        dgvAccounts.Rows(0).Selected = True
        dgvAccounts.CurrentCell = dgvAccounts.Rows(0).Cells(0)
        _suppressSelectionChanged = False
        PopulateEditorFromRow(dgvAccounts.Rows(0))
    End Sub

    ''' <summary>
    ''' Scans the rows linearly, comparing Val of AccountID. It returns False when nothing is bound
    ''' or no row matches, so the caller can fall back.
    ''' </summary>
    Private Function SelectAccount(accountId As Integer) As Boolean
        If dgvAccounts.DataSource Is Nothing Then Return False
        For Each row As DataGridViewRow In dgvAccounts.Rows
            If CInt(Val(row.Cells("AccountID").Value)) = accountId Then
                _suppressSelectionChanged = True
                dgvAccounts.ClearSelection()
                row.Selected = True
                dgvAccounts.CurrentCell = row.Cells(0)
                _suppressSelectionChanged = False
                PopulateEditorFromRow(row)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' A new record can't be deleted but can be set active. For a saved account, any non-blank
    ''' blocking reason from the helper locks both delete and the active box. A failed lookup counts
    ''' as no reason.
    ''' </summary>
    Private Sub UpdateAccountActionState()
        Dim accountId = CInt(Val(txtAccountId.Text))
        If accountId <= 0 Then
            btnDelete.Enabled = False
            chkIsActive.Enabled = True
            Return
        End If
        Dim blockingReason As String = ""
        Try
            blockingReason = FinanceAccountHelper.GetFinanceAccountBlockingReason(cs, accountId)
        Catch
            blockingReason = ""
        End Try
        Dim isLocked = blockingReason.Trim <> ""
        btnDelete.Enabled = Not isLocked
        chkIsActive.Enabled = Not isLocked
    End Sub

    Private Sub OpenAccountStatement()
        ' Passes the editor's ID (0 when nothing is selected) and the tab's type as an integer.
        ' The form is modal and is disposed after it closes.
        Using frm As New frmFinanceAccountStatement(CInt(Val(txtAccountId.Text)), CInt(GetCurrentAccountType()))
            frm.ShowDialog(Me)
        End Using
    End Sub

End Class

' Lists periodic inventory audits in a grid, filtered by date range, status, free text and
' product. It lets the user open one audit or bulk-delete the non-final ones shown. LoadRecords
' builds one grouped SQL query from the current filter controls, fills dgw, and stores each row's
' numeric status in the row's Tag; every filter control's event leads back to LoadRecords. Opening
' an audit sets SelectedAuditId and closes the form with DialogResult.OK so the caller can read
' the id. Bulk delete takes its ids and Tag values from the rows currently shown, then calls
' DeletePendingAudit once per id on a shared connection. The two loading flags stop reload events
' while the code itself sets the date pickers or rebuilds the status list.
Imports System.Data.SqlClient

Public Class frmPeriodicInventoryRecord
    ''' <summary>
    ''' Permission key looked up in the user's security info, but only for users that EmployeeHelper
    ''' reports as using employee security.
    ''' </summary>
    Private Const DeletePendingAuditsPermissionKey As String = "periodic_inventory_delete_pending"

    ''' <summary>
    ''' Set while EnsureStatusFilterOptions rebuilds the combo, so SelectedIndexChanged skips
    ''' reloading and a nested rebuild returns at once.
    ''' </summary>
    Private _loadingStatusFilter As Boolean = False
    ''' <summary>
    ''' When non-empty, these values take precedence over the user labels on the open main menu;
    ''' empty means fall back to the menu.
    ''' </summary>
    Private _currentUserName As String = ""
    Private _currentUserType As String = ""

    ''' <summary>
    ''' Null arguments become empty strings, so an empty name or type still falls back to the main
    ''' menu. Call this before the form loads so the Delete All button state on first load reflects
    ''' this user.
    ''' </summary>
    Public Sub SetUserContext(ByVal userName As String, ByVal userType As String)
        _currentUserName = If(userName, "").Trim()
        _currentUserType = If(userType, "").Trim()
    End Sub

    ''' <summary>
    ''' The pickers are set to today under _loadingDates so their ValueChanged events don't reload.
    ''' After the status options exist, one LoadRecords fills the grid and the button state is
    ''' refreshed.
    ''' </summary>
    Private Sub frmPeriodicInventoryRecord_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ApplyLocalizedCaptions()
        _loadingDates = True
        Try
            dtpDateFrom.Value = Today
            dtpDateTo.Value = Today
        Finally
            _loadingDates = False
        End Try

        EnsureStatusFilterOptions()
        Call LoadRecords()
        UpdateDeleteAllButtonState()
    End Sub

    ''' <summary>
    ''' Each control is checked for Nothing, and each header is set only if the column exists, so a
    ''' form without some of them still loads.
    ''' </summary>
    Private Sub ApplyLocalizedCaptions()
        Text = "استرجاع أذون الجرد الدوري"
        If btnOpen IsNot Nothing Then btnOpen.Text = "فتح الإذن"
        If btnClose IsNot Nothing Then btnClose.Text = "إغلاق"
        If btnDeleteAll IsNot Nothing Then btnDeleteAll.Text = "حذف الكل"
        If lblStatus IsNot Nothing Then lblStatus.Text = "حالة الإذن"
        If lblSearch IsNot Nothing Then lblSearch.Text = "بحث برقم/ملاحظات"
        If Label1 IsNot Nothing Then Label1.Text = "الصنف"

        If dgw IsNot Nothing Then
            If dgw.Columns.Contains("colAuditId") Then dgw.Columns("colAuditId").HeaderText = "رقم الإذن"
            If dgw.Columns.Contains("colWarehouse") Then dgw.Columns("colWarehouse").HeaderText = "المخزن"
            If dgw.Columns.Contains("colAuditDate") Then dgw.Columns("colAuditDate").HeaderText = "التاريخ"
            If dgw.Columns.Contains("colStatus") Then dgw.Columns("colStatus").HeaderText = "الحالة"
            If dgw.Columns.Contains("colItems") Then dgw.Columns("colItems").HeaderText = "الأصناف"
            If dgw.Columns.Contains("colNotes") Then dgw.Columns("colNotes").HeaderText = "ملاحظات"
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the fixed status list and keeps the earlier choice if it is still present.
    ''' Otherwise it selects index 0, which LoadRecords turns into StatusID IN (1,2), meaning only
    ''' non-final audits.
    ''' </summary>
    Private Sub EnsureStatusFilterOptions()
        If cmbStatusFilter Is Nothing Then Return
        If _loadingStatusFilter Then Return

        Try
            _loadingStatusFilter = True
            Dim previousSelection As String = ""

            If cmbStatusFilter.SelectedItem IsNot Nothing Then
                previousSelection = cmbStatusFilter.SelectedItem.ToString().Trim()
            End If

            cmbStatusFilter.Items.Clear()
            cmbStatusFilter.Items.AddRange(New Object() {
                "غير محفوظ نهائي",
                "الكل",
                "محفوظ نهائي",
                "معلق",
                "غير مكتمل"})

            If previousSelection <> "" AndAlso cmbStatusFilter.Items.Contains(previousSelection) Then
                cmbStatusFilter.SelectedItem = previousSelection
            ElseIf cmbStatusFilter.Items.Count > 0 Then
                cmbStatusFilter.SelectedIndex = 0
            End If
        Finally
            _loadingStatusFilter = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first open frmMainMenu in Application.OpenForms, or Nothing when none is open.
    ''' </summary>
    Private Function GetOpenMainMenu() As frmMainMenu
        For Each child As Form In Application.OpenForms
            Dim menu = TryCast(child, frmMainMenu)
            If menu IsNot Nothing Then Return menu
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Explicit context first, then the trimmed text of the main menu's user label; empty when
    ''' neither is available.
    ''' </summary>
    Private Function GetCurrentProgramUserId() As String
        If _currentUserName <> "" Then Return _currentUserName

        Dim menu = GetOpenMainMenu()
        If menu Is Nothing OrElse menu.lblUser Is Nothing Then Return ""
        Return menu.lblUser.Text.Trim()
    End Function

    Private Function GetCurrentProgramUserType() As String
        If _currentUserType <> "" Then Return _currentUserType

        Dim menu = GetOpenMainMenu()
        If menu Is Nothing OrElse menu.lblUserType Is Nothing Then Return ""
        Return menu.lblUserType.Text.Trim()
    End Function

    ''' <summary>
    ''' Decided in order: an Admin type (case-insensitive) always may delete, an empty user id never
    ''' may, a user outside employee security may, and everyone else needs
    ''' DeletePendingAuditsPermissionKey.
    ''' </summary>
    Private Function CurrentUserCanDeletePendingAudits() As Boolean
        Dim userId As String = GetCurrentProgramUserId()
        Dim userType As String = GetCurrentProgramUserType()

        If userType.Equals("Admin", StringComparison.OrdinalIgnoreCase) Then Return True
        If userId = "" Then Return False
        If Not EmployeeHelper.CurrentUserUsesEmployeeSecurity(cs, userId) Then Return True

        Try
            Dim security As EmployeeHelper.UserSecurityInfo = EmployeeHelper.GetUserSecurity(cs, userId)
            Return security.PermissionKeys.Contains(DeletePendingAuditsPermissionKey)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The button is hidden without permission, and even with permission it stays disabled while
    ''' the grid has no rows.
    ''' </summary>
    Private Sub UpdateDeleteAllButtonState()
        If btnDeleteAll Is Nothing Then Return

        Dim canDelete As Boolean = CurrentUserCanDeletePendingAudits()
        btnDeleteAll.Visible = canDelete
        btnDeleteAll.Enabled = canDelete AndAlso dgw IsNot Nothing AndAlso dgw.Rows.Count > 0
    End Sub

    ''' <summary>
    ''' Public, so other forms can refresh the list. Any exception is shown in a message box, and
    ''' the Finally block refreshes the delete button whether or not the load succeeded.
    ''' </summary>
    Public Sub LoadRecords()
        EnsureStatusFilterOptions()

        Try
            ' When the schema helper returns False, the sub exits without touching the grid; the
            ' Finally block still runs.
            If Not PeriodicInventoryHelper.EnsurePeriodicInventorySchema(cs) Then
                Exit Sub
            End If

            Using con As New SqlClient.SqlConnection(cs)
                con.Open()
                Dim searchTerm As String = If(txtSearch IsNot Nothing, txtSearch.Text.Trim(), "")
                Dim productTerm As String = If(txtProductFilter IsNot Nothing, txtProductFilter.Text.Trim(), "")
                Dim hasSearchTerm As Boolean = searchTerm <> ""
                Dim hasProductTerm As Boolean = productTerm <> ""
                ' Non-final audits (StatusID 1 or 2, with NULL treated as 2) always pass the base
                ' condition whatever their date. Final audits (0) pass only when their AuditDate
                ' falls inside the picked range.
                Dim sql As String = "SELECT h.AuditID, ISNULL(h.WarehouseName,''), h.AuditDate, h.StatusID, ISNULL(h.Notes,''), COUNT(d.DetailID) AS ItemsCount " &
                                    "FROM dbo.PeriodicInventoryHeader h " &
                                    "LEFT JOIN dbo.PeriodicInventoryDetails d ON d.AuditID = h.AuditID " &
                                    "WHERE (ISNULL(h.StatusID,2) IN (1,2) OR (h.AuditDate >= @DateFrom AND h.AuditDate < @DateToNext)) "

                ' The term matches the audit id, notes or reference number, or any detail line's
                ' id, code, name or barcode. It checks both the values stored on the detail row
                ' and those on the linked Product row, which the LEFT JOIN allows to be missing.
                If hasSearchTerm Then
                    sql &= " AND (CAST(h.AuditID AS NVARCHAR(50)) LIKE @Term " &
                          "OR ISNULL(h.Notes,'') LIKE @Term " &
                          "OR ISNULL(h.ReferenceNo,'') LIKE @Term " &
                          "OR EXISTS (SELECT 1 FROM dbo.PeriodicInventoryDetails d2 " &
                          "LEFT OUTER JOIN dbo.Product p ON p.PID = d2.ProductID " &
                          "WHERE d2.AuditID = h.AuditID " &
                          "AND (CAST(d2.DetailID AS NVARCHAR(50)) LIKE @Term " &
                          "OR RTRIM(ISNULL(d2.ProductCode,'')) LIKE @Term " &
                          "OR RTRIM(ISNULL(d2.ProductName,'')) LIKE @Term " &
                          "OR RTRIM(ISNULL(d2.Barcode,'')) LIKE @Term " &
                          "OR RTRIM(ISNULL(p.ProductCode,'')) LIKE @Term " &
                          "OR RTRIM(ISNULL(p.ProductName,'')) LIKE @Term " &
                          "OR RTRIM(ISNULL(p.Barcode,'')) LIKE @Term)))"
                End If

                ' Each option adds an AND on top of the base condition; an option not listed here
                ' adds nothing. Choosing final audits, for example, leaves only status-0 audits
                ' dated inside the range, because non-final ones fail this extra condition.
                Select Case If(cmbStatusFilter.SelectedItem, "").ToString().Trim()
                    Case "غير محفوظ نهائي"
                        sql &= " AND ISNULL(h.StatusID,2) IN (1,2)"
                    Case "محفوظ نهائي"
                        sql &= " AND ISNULL(h.StatusID,2)=0"
                    Case "معلق"
                        sql &= " AND h.StatusID=1"
                    Case "غير مكتمل"
                        sql &= " AND ISNULL(h.StatusID,2)=2"
                End Select

                ' INNER JOIN, so only detail lines whose ProductID matches a Product row can
                ' satisfy the product filter. The LIKE pattern comes from ProductSearchHelper
                ' rather than plain wrapping with %.
                If hasProductTerm Then
                    sql &= " AND EXISTS (SELECT 1 FROM dbo.PeriodicInventoryDetails d2 " &
                          "INNER JOIN dbo.Product p ON p.PID = d2.ProductID " &
                          "WHERE d2.AuditID = h.AuditID " &
                          "AND (RTRIM(ISNULL(p.ProductCode,'')) LIKE @ProductTerm " &
                          "OR RTRIM(ISNULL(p.ProductName,'')) LIKE @ProductTerm " &
                          "OR RTRIM(ISNULL(p.Barcode,'')) LIKE @ProductTerm " &
                          "OR RTRIM(ISNULL(d2.Barcode,'')) LIKE @ProductTerm))"
                End If

                ' Grouping by every selected header column lets COUNT(d.DetailID) give the line
                ' count per audit. An audit with no details counts 0 because of the LEFT JOIN.
                ' Newest ids come first.
                sql &= " GROUP BY h.AuditID, h.WarehouseName, h.AuditDate, h.StatusID, h.Notes ORDER BY h.AuditID DESC"

                Dim dateFrom As Date = dtpDateFrom.Value.Date
                Dim dateTo As Date = dtpDateTo.Value.Date
                ' A reversed range is swapped instead of returning nothing.
                If dateTo < dateFrom Then
                    Dim temp As Date = dateFrom
                    dateFrom = dateTo
                    dateTo = temp
                End If

                Using cmd As New SqlClient.SqlCommand(sql, con)
                    cmd.Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dateFrom
                    ' Exclusive upper bound at the next midnight. With both pickers on day D, the
                    ' range is D 00:00 up to but not including D+1 00:00, which takes in every
                    ' time on D.
                    cmd.Parameters.Add("@DateToNext", SqlDbType.DateTime).Value = dateTo.AddDays(1)
                    If hasSearchTerm Then cmd.Parameters.AddWithValue("@Term", "%" & searchTerm & "%")
                    If hasProductTerm Then cmd.Parameters.AddWithValue("@ProductTerm", ProductSearchHelper.BuildProductSearchPattern(productTerm, True))

                    Using rdr = cmd.ExecuteReader()
                        ' The grid is cleared only after the reader opens, so a query that fails
                        ' earlier leaves the old rows on screen.
                        dgw.Rows.Clear()
                        While rdr.Read()
                            ' A NULL status reads as 2, matching the ISNULL(...,2) used in the
                            ' SQL, so its display text and Tag agree with the filters.
                            Dim statusId As Integer = If(IsDBNull(rdr(3)), 2, CInt(Val(rdr(3))))
                            Dim statusText As String
                            Select Case statusId
                                Case 0
                                    statusText = "محفوظ نهائي"
                                Case 1
                                    statusText = "معلق"
                                Case Else
                                    statusText = "غير مكتمل"
                            End Select

                            ' Values are added in grid column order, which differs from SELECT
                            ' order: reader index 5 (item count) comes before index 4 (notes).
                            Dim rowIndex As Integer = dgw.Rows.Add(
                                rdr(0),
                                rdr(1).ToString(),
                                Convert.ToDateTime(rdr(2)).ToString("dd/MM/yyyy hh:mm tt"),
                                statusText,
                                CInt(Val(rdr(5))).ToString(),
                                rdr(4).ToString())
                            ' Delete All reads this Tag to skip final audits without querying
                            ' again.
                            dgw.Rows(rowIndex).Tag = statusId
                            If statusId = 0 Then
                                dgw.Rows(rowIndex).DefaultCellStyle.ForeColor = Color.DarkGreen
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "استرجاع الجرد الدوري", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            UpdateDeleteAllButtonState()
        End Try
    End Sub

    Private Sub OpenSelectedAudit()
        ' Ignores the placeholder new row. A missing or non-positive id leaves the form open.
        If dgw.CurrentRow Is Nothing OrElse dgw.CurrentRow.IsNewRow Then Exit Sub

        SelectedAuditId = CInt(Val(dgw.CurrentRow.Cells("colAuditId").Value))
        If SelectedAuditId <= 0 Then Exit Sub

        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Deletes one non-final audit in its own transaction on a connection the caller opened and
    ''' still owns. It returns True only when the header row was removed; otherwise skipReason
    ''' explains why and everything is rolled back.
    ''' </summary>
    Private Function DeletePendingAudit(connection As SqlClient.SqlConnection, auditId As Integer, ByRef skipReason As String) As Boolean
        skipReason = ""

        Using transaction As SqlClient.SqlTransaction = connection.BeginTransaction()
            Try
                Dim statusValue As Integer = -1
                Dim referenceNo As String = ""

                Using checkCmd As New SqlClient.SqlCommand("SELECT TOP 1 ISNULL(StatusID,2), ISNULL(ReferenceNo,N'') FROM dbo.PeriodicInventoryHeader WHERE AuditID=@AuditID", connection, transaction)
                    checkCmd.Parameters.AddWithValue("@AuditID", auditId)
                    Using reader As SqlClient.SqlDataReader = checkCmd.ExecuteReader()
                        ' The reader is closed before Rollback, because the connection can't run
                        ' other work while a reader is still open on it.
                        If Not reader.Read() Then
                            skipReason = "غير موجود"
                            reader.Close()
                            transaction.Rollback()
                            Return False
                        End If

                        statusValue = CInt(Val(reader(0)))
                        referenceNo = reader(1).ToString().Trim()
                    End Using
                End Using

                ' Status is checked again here because the grid may be stale; an audit finalized
                ' since the list loaded is skipped.
                If statusValue = 0 Then
                    skipReason = "محفوظ نهائي"
                    transaction.Rollback()
                    Return False
                End If

                ' Stock movements of type Adjustment tied to the reference number are removed
                ' inside the same transaction, so they come back if a later step rolls back.
                If referenceNo <> "" Then
                    StockMovementHelper.DeleteStockMovementsByReference(connection, transaction, referenceNo, StockMovementHelper.StockMovementType.Adjustment, auditId)
                End If

                Using deleteDetails As New SqlClient.SqlCommand("DELETE FROM dbo.PeriodicInventoryDetails WHERE AuditID=@AuditID", connection, transaction)
                    deleteDetails.Parameters.AddWithValue("@AuditID", auditId)
                    deleteDetails.ExecuteNonQuery()
                End Using

                Dim deletedRows As Integer
                ' The DELETE repeats the non-final condition, so a status change after the check
                ' above makes it affect 0 rows instead of deleting a final audit.
                Using deleteHeader As New SqlClient.SqlCommand("DELETE FROM dbo.PeriodicInventoryHeader WHERE AuditID=@AuditID AND ISNULL(StatusID,2) IN (1,2)", connection, transaction)
                    deleteHeader.Parameters.AddWithValue("@AuditID", auditId)
                    deletedRows = deleteHeader.ExecuteNonQuery()
                End Using

                ' Zero deleted rows rolls back the detail and stock movement deletions already
                ' made in this transaction.
                If deletedRows <= 0 Then
                    skipReason = "تعذر الحذف"
                    transaction.Rollback()
                    Return False
                End If

                transaction.Commit()
                Return True
            Catch ex As Exception
                ' The exception message becomes the skip reason. A failing Rollback is swallowed
                ' so the method still returns False instead of throwing.
                skipReason = ex.Message
                Try
                    transaction.Rollback()
                Catch
                End Try
                Return False
            End Try
        End Using
    End Function

    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click
        OpenSelectedAudit()
    End Sub

    Private Sub btnDeleteAll_Click(sender As Object, e As EventArgs) Handles btnDeleteAll.Click
        If Not CurrentUserCanDeletePendingAudits() Then
            MessageBox.Show("ليس لديك صلاحية حذف أذون الجرد غير النهائية.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            UpdateDeleteAllButtonState()
            Exit Sub
        End If

        ' Ids come only from rows currently displayed, so the active filters decide what is
        ' deleted. Duplicates and non-positive ids are dropped.
        Dim auditIds As New List(Of Integer)
        For Each row As DataGridViewRow In dgw.Rows
            If row Is Nothing OrElse row.IsNewRow Then Continue For

            ' Rows tagged 0 are final audits and are never sent for deletion. A row without an
            ' Integer Tag is still included, and DeletePendingAudit checks its status.
            If TypeOf row.Tag Is Integer AndAlso CInt(row.Tag) = 0 Then
                Continue For
            End If

            Dim auditId As Integer = CInt(Val(row.Cells("colAuditId").Value))
            If auditId > 0 AndAlso Not auditIds.Contains(auditId) Then
                auditIds.Add(auditId)
            End If
        Next

        If auditIds.Count = 0 Then
            MessageBox.Show("لا توجد أذون غير نهائية مطابقة للفلاتر الحالية.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
            UpdateDeleteAllButtonState()
            Exit Sub
        End If

        Dim confirmationText As String = "سيتم حذف " & auditIds.Count.ToString() & " إذن جرد غير نهائي من القائمة الحالية." & ControlChars.CrLf &
                                         "لن يتم حذف أي إذن محفوظ نهائي." & ControlChars.CrLf &
                                         "هل تريد المتابعة؟"

        If MessageBox.Show(confirmationText, "تأكيد الحذف", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Exit Sub
        End If

        Dim deletedCount As Integer = 0
        Dim skippedItems As New List(Of String)

        Try
            Me.Cursor = Cursors.WaitCursor

            ' One connection is shared, but each audit commits or rolls back on its own, so one
            ' failure doesn't undo deletions that already succeeded.
            Using connection As New SqlClient.SqlConnection(cs)
                connection.Open()

                For Each auditId As Integer In auditIds
                    Dim skipReason As String = ""
                    If DeletePendingAudit(connection, auditId, skipReason) Then
                        deletedCount += 1
                    Else
                        ' Each skip is recorded as the id plus its reason in parentheses, for
                        ' example "42 (reason)", and the entries are joined with " - " in the
                        ' final message.
                        skippedItems.Add(auditId.ToString() & If(skipReason <> "", " (" & skipReason & ")", ""))
                    End If
                Next
            End Using
        Finally
            Me.Cursor = Cursors.Default
        End Try

        ' The grid is reloaded before the summary appears, so it already reflects what was
        ' deleted.
        LoadRecords()

        If skippedItems.Count = 0 Then
            MessageBox.Show("تم حذف " & deletedCount.ToString() & " إذن جرد بنجاح.", "حذف الأذون", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("تم حذف " & deletedCount.ToString() & " إذن جرد." & ControlChars.CrLf &
                            "تعذر حذف " & skippedItems.Count.ToString() & " إذن:" & ControlChars.CrLf &
                            String.Join(" - ", skippedItems), "حذف الأذون", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Header clicks have RowIndex -1 and are ignored.
    ''' </summary>
    Private Sub dgw_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgw.CellDoubleClick
        If e.RowIndex < 0 Then Exit Sub
        OpenSelectedAudit()
    End Sub

    ''' <summary>
    ''' Enter reloads, and SuppressKeyPress stops the key from reaching the text box.
    ''' </summary>
    Private Sub txtSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            LoadRecords()
        End If
    End Sub

    ''' <summary>
    ''' Skipped while the option list is being rebuilt and before the window handle exists, so
    ''' setting the selection during construction doesn't start a query.
    ''' </summary>
    Private Sub cmbStatusFilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbStatusFilter.SelectedIndexChanged
        If _loadingStatusFilter Then Exit Sub
        If Not Me.IsHandleCreated Then Exit Sub
        Call LoadRecords()
    End Sub

    ''' <summary>
    ''' Read by the caller after the form closes with DialogResult.OK; it holds the grid's audit id.
    ''' </summary>
    Public Property SelectedAuditId As Integer

    ''' <summary>
    ''' Set while Load assigns the pickers so the shared ValueChanged handler does not reload.
    ''' </summary>
    Private _loadingDates As Boolean = False

    ''' <summary>
    ''' Both pickers share this handler, so changing either end of the range reloads the list.
    ''' </summary>
    Private Sub dtpDate_ValueChanged(sender As Object, e As EventArgs) _
        Handles dtpDateFrom.ValueChanged, dtpDateTo.ValueChanged
        If _loadingDates Then Exit Sub
        If Not Me.IsHandleCreated Then Exit Sub
        LoadRecords()
    End Sub

    ''' <summary>
    ''' Like the search box, Enter applies the product filter; the product text is not applied while
    ''' typing.
    ''' </summary>
    Private Sub txtProductFilter_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProductFilter.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            LoadRecords()
        End If
    End Sub
End Class

' Shows finance account notifications for a date range in a grid and filters them in memory by
' operation, target type and free-text search. Loading ensures three schemas first, then fetches
' rows once per date range into _allNotifications. Every checkbox or search change re-runs
' ApplyFilters on that cached table without a new query, and UpdateSummary recomputes the totals
' from whatever is shown. The repair button works only on the movement ids currently visible in
' the grid, checking them first and repairing them only after the user confirms.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data

Public Class frmAccountNotifications
    ''' <summary>
    ''' Trimmed once in the constructor and fixed for the form's life; it is handed to the entry
    ''' dialog when adding a notification.
    ''' </summary>
    Private ReadOnly _currentUserId As String
    ''' <summary>
    ''' Unfiltered result of the last date-range query; it stays Nothing until the first load, which
    ''' ApplyFilters tolerates.
    ''' </summary>
    Private _allNotifications As DataTable

    Public Sub New(Optional currentUserId As String = "")
        ' The If guards against an explicit Nothing argument, so the field is never Nothing, only
        ' possibly empty.
        _currentUserId = If(currentUserId, String.Empty).Trim
        InitializeComponent()
    End Sub

    Private Sub frmAccountNotifications_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The three schema checks run in this order, and each failure closes the form before any
        ' grid setup or query runs.
        If Not FinanceAccountHelper.EnsureFinanceAccountSchema(cs) Then
            Close()
            Return
        End If

        If Not PosShiftHelper.EnsurePosShiftSchema(cs) Then
            Close()
            Return
        End If

        If Not FinanceMovementHelper.EnsureFinanceMovementSchema(cs) Then
            Close()
            Return
        End If

        ConfigureGrid()
        ' The default range runs from the first of the current month to today; for example, on the
        ' 17th it covers days 1 to 17.
        dtpDateFrom.Value = New Date(Today.Year, Today.Month, 1)
        dtpDateTo.Value = Today
        ' Checking a box that is already checked raises no CheckedChanged, but any box that was
        ' unchecked fires ApplyFilters here before data exists; that call shows an empty table
        ' instead of failing.
        chkAddition.Checked = True
        chkDeduction.Checked = True
        chkSupplier.Checked = True
        chkCustomer.Checked = True
        chkEmployee.Checked = True
        chkPosPoint.Checked = True
        chkSafe.Checked = True
        ' Clearing a non-empty box raises TextChanged, which also runs ApplyFilters against the
        ' not-yet-loaded data.
        txtSearch.Clear()
        LoadNotificationData()
    End Sub

    Private Sub ConfigureGrid()
        ' With auto-generation off, only the designer's columns appear, so the named columns used
        ' below must exist there.
        dgvNotifications.AutoGenerateColumns = False
        dgvNotifications.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(246, 249, 255)
        dgvNotifications.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(38, 105, 181)
        dgvNotifications.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        dgvNotifications.DefaultCellStyle.SelectionBackColor = Color.FromArgb(224, 236, 252)
        dgvNotifications.DefaultCellStyle.SelectionForeColor = Color.Black

        ' The "hh" and "tt" parts give a 12-hour clock with an AM/PM marker.
        dgvNotifications.Columns("colCreatedAt").DefaultCellStyle.Format = "dd/MM/yyyy hh:mm:ss tt"
        dgvNotifications.Columns("colAmount").DefaultCellStyle.Format = "N2"
        dgvNotifications.Columns("colAmount").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
    End Sub

    Private Sub LoadNotificationData()
        ' Only the date parts are passed, and only this method queries; changing the pickers alone
        ' does nothing until Search is clicked.
        _allNotifications = FinanceMovementHelper.GetAccountNotificationReportTable(cs, dtpDateFrom.Value.Date, dtpDateTo.Value.Date)
        ApplyFilters()
    End Sub

    Private Function GetAllowedOperationNames() As HashSet(Of String)
        ' These names must match the OperationName values in the data exactly, apart from case.
        Dim values As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If chkAddition.Checked Then values.Add("إضافة")
        If chkDeduction.Checked Then values.Add("خصم")
        Return values
    End Function

    Private Function GetAllowedTypeKeys() As HashSet(Of String)
        Dim values As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If chkSupplier.Checked Then values.Add("SUPPLIER")
        If chkCustomer.Checked Then values.Add("CUSTOMER")
        If chkEmployee.Checked Then values.Add("EMPLOYEE")
        If chkPosPoint.Checked Then values.Add("POS_POINT")
        If chkSafe.Checked Then values.Add("SAFE")
        Return values
    End Function

    Private Sub ApplyFilters()
        ' Clone copies only the columns, so rows are added one by one below and the cached table
        ' is never altered.
        Dim filteredTable As DataTable = If(_allNotifications IsNot Nothing, _allNotifications.Clone(), New DataTable())
        Dim operationFilters As HashSet(Of String) = GetAllowedOperationNames()
        Dim typeFilters As HashSet(Of String) = GetAllowedTypeKeys()
        Dim searchText As String = If(txtSearch.Text, String.Empty).Trim.ToLowerInvariant

        ' An empty selection in either group shows an empty grid rather than all rows, so
        ' unchecking every type box hides everything.
        If operationFilters.Count = 0 OrElse typeFilters.Count = 0 Then
            dgvNotifications.DataSource = filteredTable
            UpdateSummary(filteredTable)
            Return
        End If

        If _allNotifications IsNot Nothing Then
            For Each row As DataRow In _allNotifications.Rows
                Dim operationName As String = row("OperationName").ToString.Trim
                ' The key is upper-cased even though the set already ignores case, so either form
                ' matches.
                Dim typeKey As String = row("TargetTypeKey").ToString.Trim.ToUpperInvariant

                If operationFilters.Count > 0 AndAlso Not operationFilters.Contains(operationName) Then Continue For
                If typeFilters.Count > 0 AndAlso Not typeFilters.Contains(typeKey) Then Continue For

                If searchText <> "" Then
                    ' The fields are joined with spaces, so a search such as "s01 ali" can match
                    ' EntityCode "S01" followed by EntityName "Ali".
                    Dim searchable As String = String.Join(" ", New String() {
                        row("TargetTypeName").ToString(),
                        row("EntityCode").ToString(),
                        row("EntityName").ToString(),
                        row("Reason").ToString(),
                        row("UserName").ToString(),
                        row("Notes").ToString()
                    }).ToLowerInvariant

                    If Not searchable.Contains(searchText) Then Continue For
                End If

                ' ImportRow copies the row's values into the filtered table, which becomes the
                ' grid's source.
                filteredTable.ImportRow(row)
            Next
        End If

        dgvNotifications.DataSource = filteredTable
        UpdateSummary(filteredTable)
    End Sub

    Private Sub UpdateSummary(table As DataTable)
        Dim totalAdd As Decimal = 0D
        Dim totalDed As Decimal = 0D

        If table IsNot Nothing Then
            For Each row As DataRow In table.Rows
                Dim value As Decimal = 0D
                ' A blank or unparsable Amount counts as 0 instead of raising an error.
                Decimal.TryParse(row("Amount").ToString(), value)
                ' Unlike the filter sets, this comparison is case-sensitive; rows with any other
                ' operation name are counted but added to neither total.
                If row("OperationName").ToString.Trim = "إضافة" Then
                    totalAdd += value
                ElseIf row("OperationName").ToString.Trim = "خصم" Then
                    totalDed += value
                End If
            Next

            ' N0 adds group separators; for example, 1234 rows shows as "1,234" under a culture
            ' that uses commas.
            lblCountValue.Text = table.Rows.Count.ToString("N0")
        Else
            lblCountValue.Text = "0"
        End If

        lblAdditionValue.Text = totalAdd.ToString("N2")
        lblDeductionValue.Text = totalDed.ToString("N2")
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        LoadNotificationData()
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        ' The list is reloaded only when the dialog returns OK, so a cancelled entry leaves the
        ' current view and filters as they were.
        Using dialog As New frmAccountNotificationEntry(_currentUserId)
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                LoadNotificationData()
            End If
        End Using
    End Sub

    Private Function GetDisplayedNotificationMovementIds() As List(Of Integer)
        Dim ids As New List(Of Integer)
        ' Reading the grid's source means the ids follow the current filters and search, not the
        ' full date-range result.
        Dim visibleTable As DataTable = TryCast(dgvNotifications.DataSource, DataTable)

        If visibleTable Is Nothing Then Return ids

        For Each row As DataRow In visibleTable.Rows
            Dim movementId As Integer = 0
            ' Unparsable or non-positive ids are skipped, and duplicates are added only once, so
            ' each movement is sent at most once.
            Integer.TryParse(row("MovementID").ToString(), movementId)
            If movementId > 0 AndAlso Not ids.Contains(movementId) Then
                ids.Add(movementId)
            End If
        Next

        Return ids
    End Function

    Private Sub btnRepairOld_Click(sender As Object, e As EventArgs) Handles btnRepairOld.Click
        Dim displayedIds As List(Of Integer) = GetDisplayedNotificationMovementIds()

        If displayedIds.Count = 0 Then
            MessageBox.Show("لا توجد إشعارات ظاهرة ليتم فحصها.", "إشعارات الحسابات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' The call with True acts as a check pass, and only its ScannedCount and NeedsRepairCount
        ' are read to drive the confirmation.
        Dim auditResult As LegacyPostingRepairResult = FinanceMovementHelper.AuditAndRepairAccountNotificationLegacyEntries(cs, displayedIds, True)
        If Not auditResult.Success Then
            MessageBox.Show(auditResult.Message, "إشعارات الحسابات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If auditResult.NeedsRepairCount <= 0 Then
            MessageBox.Show("تم فحص " & auditResult.ScannedCount.ToString("N0") & " إشعار، ولا توجد قيود قديمة تحتاج إصلاحًا.", "إشعارات الحسابات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim confirmText As String = "تم فحص " & auditResult.ScannedCount.ToString("N0") & " إشعار." & vbCrLf &
                                    "عدد الإشعارات التي تحتاج إصلاحًا: " & auditResult.NeedsRepairCount.ToString("N0") & vbCrLf & vbCrLf &
                                    "هل تريد تنفيذ الإصلاح الآن؟"
        If MessageBox.Show(confirmText, "إشعارات الحسابات", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return
        End If

        ' The same id list is passed again with False after the user agrees; its RepairedCount is
        ' what the success message reports.
        Dim repairResult As LegacyPostingRepairResult = FinanceMovementHelper.AuditAndRepairAccountNotificationLegacyEntries(cs, displayedIds, False)
        If Not repairResult.Success Then
            MessageBox.Show(repairResult.Message, "إشعارات الحسابات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The grid is reloaded before the message so the repaired rows are already visible when
        ' the user dismisses it.
        LoadNotificationData()
        MessageBox.Show("تم إصلاح " & repairResult.RepairedCount.ToString("N0") & " إشعار قديم بنجاح.", "إشعارات الحسابات", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub txtSearch_TextChanged(sender As Object, e As EventArgs) Handles txtSearch.TextChanged
        ApplyFilters()
    End Sub

    Private Sub FilterCheckChanged(sender As Object, e As EventArgs) Handles chkAddition.CheckedChanged,
                                                                            chkDeduction.CheckedChanged,
                                                                            chkSupplier.CheckedChanged,
                                                                            chkCustomer.CheckedChanged,
                                                                            chkEmployee.CheckedChanged,
                                                                            chkPosPoint.CheckedChanged,
                                                                            chkSafe.CheckedChanged
        ApplyFilters()
    End Sub

    Private Sub pnlFilters_Paint(sender As Object, e As PaintEventArgs) Handles pnlFilters.Paint

    End Sub
End Class

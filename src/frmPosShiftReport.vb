' Lists the POS shifts opened in a date range, merging shifts returned by PosShiftHelper with
' shifts read directly from dbo.RepPosShiftHeader, according to the branch scope chosen in a combo
' that is built on first load. LoadReport builds a single DataTable from whichever sources the
' scope includes, binds it to the grid, hides the branch marker column and sets Arabic headers.
' The details and print actions read the first selected row, stop on branch rows through
' BranchScopeHelper, and load the stored shift summary by ShiftID. The handler passed when the
' combo is created calls LoadReport, as does the search button.
Imports System.Data.SqlClient

Partial Friend Class frmPosShiftReport

    ''' <summary>
    ''' Created once in the Load handler; LoadReport reads the current branch scope from it.
    ''' </summary>
    Private _branchScopeCombo As ComboBox

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Resets both dates to today and clears the grid without running a query, so the user must
    ''' search or change scope to see rows.
    ''' </summary>
    Public Sub Reset()
        dtpDateFrom.Value = DateTime.Today
        dtpDateTo.Value = DateTime.Today
        dgvReport.DataSource = Nothing
    End Sub

    Private Sub frmPosShiftReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The Nothing check keeps the combo from being created twice if Load runs again; its event
        ' handler reloads the report.
        If _branchScopeCombo Is Nothing Then _branchScopeCombo = BranchScopeHelper.CreateBranchScopeCombo(dtpDateFrom, cs, New EventHandler(Sub(s, a) LoadReport()))
        Reset()
    End Sub

    ''' <summary>
    ''' Appends rows to the passed table, which may already hold the other source's rows, so the
    ''' aliases match those column names. The branch-name column and IsBranchRow are added to the
    ''' table by Fill if they are not already present.
    ''' </summary>
    Private Sub FillBranchShifts(table As DataTable, scope As BranchScopeHelper.BranchScope)
        Using c As New SqlConnection(cs)
            c.Open()
            Using cmd As New SqlCommand()
                cmd.Connection = c
                ' The date range is half-open. With both dates set to today, it matches OpenedAt
                ' from 00:00 today up to, but not including, 00:00 tomorrow, so the whole To day
                ' is included. BranchScopeCondition appends a filter on SourceWarehouseID and may
                ' add its own parameters to cmd.
                cmd.CommandText = "
SELECT h.SourceDocumentID AS ShiftID, ISNULL(h.CashPointName, N'') AS CashPointName, ISNULL(h.OpenedByUserName, N'') AS OpenedByUserName,
       ISNULL(h.RecipientUserName, N'') AS RecipientUserName, h.OpenedAt, h.ClosedAt, h.OpeningBalance,
       h.ExpectedCash AS ExpectedCashAmount, h.ActualCash AS ActualCashAmount, h.TransferAmount, h.TotalShiftAmount,
       h.RemainingAmount, h.DifferenceAmount, ISNULL(h.DestinationAccountName, N'') AS DestinationAccountName,
       h.StatusValue, ISNULL(h.StatusName, N'') AS StatusName,
       ISNULL(h.SourceWarehouseName, N'') AS [الفرع], CAST(1 AS BIT) AS IsBranchRow
FROM dbo.RepPosShiftHeader h
WHERE h.OpenedAt >= @DateFrom AND h.OpenedAt < DATEADD(DAY, 1, @DateTo)" &
                               BranchScopeHelper.BranchScopeCondition(scope, "h.SourceWarehouseID", cmd) & "
ORDER BY h.OpenedAt DESC"
                ' .Date drops the picker's time part so the bounds fall at midnight.
                cmd.Parameters.AddWithValue("@DateFrom", dtpDateFrom.Value.Date)
                cmd.Parameters.AddWithValue("@DateTo", dtpDateTo.Value.Date)
                Using a As New SqlDataAdapter(cmd)
                    a.Fill(table)
                End Using
            End Using
        End Using
        ' The SQL ORDER BY only orders the branch rows. Sorting the view interleaves those rows
        ' with the rows already in the table. The grid binds through DefaultView, so it shows this
        ' order.
        table.DefaultView.Sort = "OpenedAt DESC"
    End Sub

    ''' <summary>
    ''' Callers return when this is True, so details and print never run for rows flagged as branch
    ''' shifts.
    ''' </summary>
    Private Function IsSelectedBranchShift() As Boolean
        Return BranchScopeHelper.BlockBranchRowAction(dgvReport)
    End Function

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        LoadReport()
    End Sub

    Private Sub btnDetails_Click(sender As Object, e As EventArgs) Handles btnDetails.Click
        OpenSelectedShiftDetails()
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        PrintSelectedShift()
    End Sub

    Private Sub dgvReport_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvReport.CellDoubleClick
        ' A double-click on the column header has RowIndex -1 and is ignored.
        If e.RowIndex < 0 Then Return
        OpenSelectedShiftDetails()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub LoadReport()
        Dim scope = BranchScopeHelper.GetBranchScope(_branchScopeCombo)
        Dim table As DataTable
        Using OpenPerfTrace.StepTimer("ShiftReport", "search")
            ' When the scope excludes the non-branch source, the table starts empty and takes its
            ' columns only from the branch query. If neither source is included, the grid gets an
            ' empty table and the count shows 0.
            table = If(scope.IncludesHq, PosShiftHelper.GetPosShiftReportTable(cs, dtpDateFrom.Value.Date, dtpDateTo.Value.Date), New DataTable())
            If scope.IncludesBranches Then Me.FillBranchShifts(table, scope)
        End Using
        dgvReport.DataSource = table
        ' The grid creates its columns on binding, so the marker column can only be hidden after
        ' DataSource is set.
        BranchScopeHelper.HideBranchMarkerColumn(dgvReport)

        ' Each header is guarded because the set of columns depends on which sources filled the
        ' table.
        If dgvReport.Columns.Contains("ShiftID") Then dgvReport.Columns("ShiftID").HeaderText = "مسلسل"
        If dgvReport.Columns.Contains("CashPointName") Then dgvReport.Columns("CashPointName").HeaderText = "نقطة البيع"
        If dgvReport.Columns.Contains("OpenedByUserName") Then dgvReport.Columns("OpenedByUserName").HeaderText = "فاتح الشيفت"
        If dgvReport.Columns.Contains("RecipientUserName") Then dgvReport.Columns("RecipientUserName").HeaderText = "المستلم"
        If dgvReport.Columns.Contains("OpenedAt") Then dgvReport.Columns("OpenedAt").HeaderText = "بداية الفترة"
        If dgvReport.Columns.Contains("ClosedAt") Then dgvReport.Columns("ClosedAt").HeaderText = "وقت التسليم"
        If dgvReport.Columns.Contains("OpeningBalance") Then dgvReport.Columns("OpeningBalance").HeaderText = "افتتاحي"
        If dgvReport.Columns.Contains("ExpectedCashAmount") Then dgvReport.Columns("ExpectedCashAmount").HeaderText = "المتوقع"
        If dgvReport.Columns.Contains("ActualCashAmount") Then dgvReport.Columns("ActualCashAmount").HeaderText = "الفعلي"
        If dgvReport.Columns.Contains("TransferAmount") Then dgvReport.Columns("TransferAmount").HeaderText = "المحول"
        If dgvReport.Columns.Contains("RemainingAmount") Then dgvReport.Columns("RemainingAmount").HeaderText = "الباقي"
        If dgvReport.Columns.Contains("DifferenceAmount") Then dgvReport.Columns("DifferenceAmount").HeaderText = "الفرق"
        If dgvReport.Columns.Contains("TotalShiftAmount") Then dgvReport.Columns("TotalShiftAmount").HeaderText = "إجمالي الشيفت"
        If dgvReport.Columns.Contains("DestinationAccountName") Then dgvReport.Columns("DestinationAccountName").HeaderText = "إلى"
        If dgvReport.Columns.Contains("StatusName") Then dgvReport.Columns("StatusName").HeaderText = "الحالة"

        ' The count covers rows from both sources.
        lblCount.Text = "عدد الشيفتات: " & table.Rows.Count.ToString()
    End Sub

    Private Sub OpenSelectedShiftDetails()
        If dgvReport.SelectedRows.Count = 0 Then Return
        If IsSelectedBranchShift() Then Return

        ' Val returns 0 for non-numeric text, and the following guard then exits without a
        ' message.
        Dim shiftId As Integer = CInt(Val(dgvReport.SelectedRows(0).Cells("ShiftID").Value))
        If shiftId <= 0 Then Return

        Dim summary = PosShiftHelper.GetStoredPosShiftSummary(cs, shiftId)
        Using frm As New Sales_and_Inventory_System.frmPosShiftCloseDetails(summary)
            frm.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Follows the same selection and branch checks as the details action, but shows a warning at
    ''' each failing step.
    ''' </summary>
    Private Sub PrintSelectedShift()
        If dgvReport.SelectedRows.Count = 0 Then
            MessageBox.Show("الرجاء اختيار الشيفت المطلوب طباعته أولاً.", "طباعة الشيفت", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        If IsSelectedBranchShift() Then Return

        Dim shiftId As Integer = CInt(Val(dgvReport.SelectedRows(0).Cells("ShiftID").Value))
        If shiftId <= 0 Then
            MessageBox.Show("تعذر تحديد رقم الشيفت المطلوب طباعته.", "طباعة الشيفت", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim summary = PosShiftHelper.GetStoredPosShiftSummary(cs, shiftId)
        ' A missing summary, or one with no positive ShiftID, is treated as a failed load.
        If summary Is Nothing OrElse summary.ShiftID <= 0 Then
            MessageBox.Show("تعذر تحميل بيانات الشيفت المحدد.", "طباعة الشيفت", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The recipient and notes come from the stored summary, and the printer comes from runtime
        ' settings. A False result means the receipt was not printed.
        Dim ok = PosShiftPrintHelper.PrintPosShiftReceipt(summary, summary.RecipientUserName, summary.Notes, AppRuntimeSettings.GetShiftClosePrinterName())
        If Not ok Then
            MessageBox.Show("تعذر طباعة الشيفت المحدد على الطابعة الحالية.", "طباعة الشيفت", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
End Class

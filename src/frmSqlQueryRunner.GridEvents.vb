' Handles grid and button events for the form's stock diagnostic tabs. After each data bind, the
' stock-doctor, legacy reconciliation and stock comparison grids are tinted row by row from their
' quantity and state values. Several buttons put generated SQL into txtQuery and switch to the SQL
' runner tab. Search, refresh and fix handlers hand off to the form's loader, filter and fix
' methods. ExportGridToExcel copies a grid's visible rows and columns into a new workbook through
' Excel interop, saves it, opens it with the shell, then quits Excel and releases the COM objects.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class frmSqlQueryRunner
    Inherits System.Windows.Forms.Form

#Region "Designer Controls"

#End Region

#Region "Temp Stock Doctor"

    ''' <summary>
    ''' When no product is loaded yet, LoadStockDoctor is tried once. If the id is still not
    ''' positive, the handler stops without a message.
    ''' </summary>
    Private Sub btnOpenStockDoctorQueryInSql_Click(sender As Object, e As EventArgs) Handles btnOpenStockDoctorQueryInSql.Click
        If _stockDoctorProductId <= 0 Then
            LoadStockDoctor()
            If _stockDoctorProductId <= 0 Then Exit Sub
        End If

        txtQuery.Text = BuildStockDoctorQueryForSql(_stockDoctorProductId)
        tabMain.SelectedTab = tabSqlRunner
        txtQuery.Focus()
        ' A zero start and length put the caret at the top with nothing selected, so the start of
        ' the script is shown instead of the whole text being highlighted.
        txtQuery.SelectionStart = 0
        txtQuery.SelectionLength = 0
        lblResult.Text = "تم تحميل SQL تشخيص الصنف في شاشة أوامر SQL."
    End Sub

    Private Sub txtStockDoctorLookup_KeyDown(sender As Object, e As KeyEventArgs) Handles txtStockDoctorLookup.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' SuppressKeyPress keeps the Enter key from reaching the text box, so Enter only
            ' starts the lookup.
            e.SuppressKeyPress = True
            LoadStockDoctor()
        End If
    End Sub

    ''' <summary>
    ''' Runs after every bind, so the colors follow the freshly loaded data. The checks run in
    ''' priority order: negative movement gives red, then negative difference gives orange, then
    ''' movement and temp both near zero give green, and anything else gives pale amber. For
    ''' example, movement 5 and difference -2 give orange, while movement 0.00005 and temp 0 give
    ''' green.
    ''' </summary>
    Private Sub dgwStockDoctorSummary_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgwStockDoctorSummary.DataBindingComplete
        For Each row As DataGridViewRow In dgwStockDoctorSummary.Rows
            Dim tempQty As Decimal = 0D
            Dim movementQty As Decimal = 0D
            Dim differenceQty As Decimal = 0D

            If row.DataBoundItem IsNot Nothing AndAlso TypeOf row.DataBoundItem Is DataRowView Then
                Dim rowView = DirectCast(row.DataBoundItem, DataRowView)
                ' A value is read only when its column exists and is not DBNull; otherwise it
                ' stays 0. A query that returns fewer columns still colors its rows without
                ' throwing.
                If rowView.Row.Table.Columns.Contains("TempQty") AndAlso Not IsDBNull(rowView("TempQty")) Then tempQty = Convert.ToDecimal(rowView("TempQty"))
                If rowView.Row.Table.Columns.Contains("MovementQty") AndAlso Not IsDBNull(rowView("MovementQty")) Then movementQty = Convert.ToDecimal(rowView("MovementQty"))
                If rowView.Row.Table.Columns.Contains("DifferenceQty") AndAlso Not IsDBNull(rowView("DifferenceQty")) Then differenceQty = Convert.ToDecimal(rowView("DifferenceQty"))
            End If

            If movementQty < 0D Then
                row.DefaultCellStyle.BackColor = Color.FromArgb(255, 232, 232)
            ElseIf differenceQty < 0D Then
                row.DefaultCellStyle.BackColor = Color.FromArgb(255, 244, 230)
            ElseIf Math.Abs(movementQty) <= 0.0001D AndAlso
                   Math.Abs(tempQty) <= 0.0001D Then
                ' The 0.0001 tolerance counts tiny decimal remainders as zero, so such rows still
                ' show as balanced.
                row.DefaultCellStyle.BackColor = Color.FromArgb(237, 249, 241)
            Else
                row.DefaultCellStyle.BackColor = Color.FromArgb(255, 248, 232)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A negative running balance gives red ahead of everything else, and a negative signed
    ''' quantity gives amber. Rows that match neither keep whatever style they already have.
    ''' </summary>
    Private Sub dgwStockDoctorMovements_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgwStockDoctorMovements.DataBindingComplete
        For Each row As DataGridViewRow In dgwStockDoctorMovements.Rows
            Dim runningBalance As Decimal = 0D
            Dim signedQty As Decimal = 0D

            If row.DataBoundItem IsNot Nothing AndAlso TypeOf row.DataBoundItem Is DataRowView Then
                Dim rowView = DirectCast(row.DataBoundItem, DataRowView)
                If rowView.Row.Table.Columns.Contains("RunningBalance") AndAlso Not IsDBNull(rowView("RunningBalance")) Then
                    runningBalance = Convert.ToDecimal(rowView("RunningBalance"))
                End If
                If rowView.Row.Table.Columns.Contains("SignedQty") AndAlso Not IsDBNull(rowView("SignedQty")) Then
                    signedQty = Convert.ToDecimal(rowView("SignedQty"))
                End If
            End If

            If runningBalance < 0D Then
                row.DefaultCellStyle.BackColor = Color.FromArgb(255, 232, 232)
            ElseIf signedQty < 0D Then
                row.DefaultCellStyle.BackColor = Color.FromArgb(255, 248, 232)
            End If
        Next
    End Sub

#End Region

#Region "Legacy Reconciliation"

    ''' <summary>
    ''' Cells are read by column name, so the grid must define these three columns or the lookup
    ''' throws. Rows count as done when the action result is non-empty or the state text reads "تمت
    ''' المعالجة", and they turn green. Otherwise a negative difference gives orange and every other
    ''' row gets light blue.
    ''' </summary>
    Private Sub dgwLegacyReconciliation_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs)
        For Each row As DataGridViewRow In dgwLegacyReconciliation.Rows
            ' If(...,"") turns Nothing into an empty string, and DBNull.ToString also gives an
            ' empty string, so both compare as "".
            Dim stateText As String = (If(row.Cells("colLegacyIssueStateText").Value, "")).ToString()
            Dim actionResult As String = (If(row.Cells("colLegacyActionResult").Value, "")).ToString()
            Dim differenceQty As Decimal = 0D

            If row.Cells("colLegacyDifferenceQty").Value IsNot Nothing AndAlso Not row.Cells("colLegacyDifferenceQty").Value Is DBNull.Value Then
                differenceQty = Convert.ToDecimal(row.Cells("colLegacyDifferenceQty").Value)
            End If

            If actionResult <> "" OrElse stateText = "تمت المعالجة" Then
                row.DefaultCellStyle.BackColor = Color.FromArgb(237, 249, 241)
            ElseIf differenceQty < 0D Then
                row.DefaultCellStyle.BackColor = Color.FromArgb(255, 244, 230)
            Else
                row.DefaultCellStyle.BackColor = Color.FromArgb(245, 250, 255)
            End If
        Next
    End Sub

    Private Sub txtLegacyReconciliationSearch_TextChanged(sender As Object, e As EventArgs)
        ' The filter runs again on every change to the text, keystroke by keystroke.
        ApplyLegacyReconciliationFilter()
    End Sub

    Private Sub btnClearLegacyReconciliationSearch_Click(sender As Object, e As EventArgs)
        If txtLegacyReconciliationSearch IsNot Nothing Then
            ' Clear raises TextChanged, so when that handler is attached, the cleared search also
            ' resets the filter.
            txtLegacyReconciliationSearch.Clear()
            txtLegacyReconciliationSearch.Focus()
        End If
    End Sub

    Private Sub btnRefreshLegacyReconciliation_Click(sender As Object, e As EventArgs)
        LoadLegacyReconciliationIssues()
    End Sub

    Private Sub btnFixSelectedLegacyReconciliation_Click(sender As Object, e As EventArgs)
        ' The same fix routine serves both buttons; the Boolean argument is all that separates
        ' this button from the fix-all one.
        ApplyLegacyReconciliationFix(False)
    End Sub

    Private Sub btnFixAllLegacyReconciliation_Click(sender As Object, e As EventArgs)
        ApplyLegacyReconciliationFix(True)
    End Sub

#End Region

#Region "Stock Comparison"

    Private Sub btnRefreshStockComparison_Click(sender As Object, e As EventArgs) Handles btnRefreshStockComparison.Click
        LoadStockComparison()
    End Sub

    Private Sub cboStockComparisonFilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboStockComparisonFilter.SelectedIndexChanged
        ApplyStockComparisonFilter()
    End Sub

    Private Sub btnExportStockComparison_Click(sender As Object, e As EventArgs) Handles btnExportStockComparison.Click
        ' Passes the button so it can be disabled during the export, plus the prefix for the
        ' suggested file name.
        ExportGridToExcel(dgwStockComparison, btnExportStockComparison, "StockComparison")
    End Sub

    Private Sub btnOpenComparisonQueryInSql_Click(sender As Object, e As EventArgs) Handles btnOpenComparisonQueryInSql.Click
        txtQuery.Text = BuildStockComparisonQuery()
        tabMain.SelectedTab = tabSqlRunner
        txtQuery.Focus()
        txtQuery.SelectionStart = 0
        txtQuery.SelectionLength = 0
        lblResult.Text = "تم تحميل SQL تحليل الرصيد في شاشة أوامر SQL."
    End Sub

    Private Sub btnOpenSafeSyncQueryInSql_Click(sender As Object, e As EventArgs) Handles btnOpenSafeSyncQueryInSql.Click
        ' Loads the repair SQL into the editor the same way btnsetstock0_Click does; nothing is
        ' executed here.
        txtQuery.Text = BuildMovementRepairQuery(Nothing)
        tabMain.SelectedTab = tabSqlRunner
        txtQuery.Focus()
        txtQuery.SelectionStart = 0
        txtQuery.SelectionLength = 0
        lblResult.Text = "تم تحميل SQL التصحيح للمراجعة في شاشة أوامر SQL."
    End Sub

#End Region

#Region "Excel Export"

    Private Sub btnexportexcel_Click(sender As Object, e As EventArgs) Handles btnexportexcel.Click
        ExportGridToExcel(dgwStockIssues, btnexportexcel, "StockIssues")
    End Sub
    ''' <summary>
    ''' Only rows that are visible and not the new-row placeholder are exported, so grid filtering
    ''' done through row visibility carries into the file. Hidden columns are skipped in the same
    ''' way. Cell values go into one 2D array that is written with a single Value2 assignment, which
    ''' avoids a COM round trip per cell. For example, 3 visible rows and 4 visible columns give a
    ''' header in A1:D1 and data in A2:D4.
    ''' </summary>
    Private Sub ExportGridToExcel(grid As DataGridView, exportButton As Button, defaultFileName As String)
        Dim visibleRows As New List(Of DataGridViewRow)

        For Each row As DataGridViewRow In grid.Rows
            If row.IsNewRow OrElse Not row.Visible Then Continue For
            visibleRows.Add(row)
        Next

        If visibleRows.Count = 0 Then
            MessageBox.Show("لا توجد بيانات ظاهرة في الجريد لتصديرها.", "تصدير للأكسل", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim visibleColumns As New List(Of DataGridViewColumn)
        For Each col As DataGridViewColumn In grid.Columns
            If col.Visible Then visibleColumns.Add(col)
        Next

        If visibleColumns.Count = 0 Then
            MessageBox.Show("لا توجد أعمدة ظاهرة في الجريد لتصديرها.", "تصدير للأكسل", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim fileName As String = ""

        Using sfd As New SaveFileDialog()
            sfd.Title = "حفظ ملف الأكسل"
            sfd.Filter = "Excel Workbook (*.xlsx)|*.xlsx"
            ' The suggested name is the prefix plus the current date and time in yyyyMMdd_HHmmss
            ' form, so repeated exports get different names.
            sfd.FileName = defaultFileName & "_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & ".xlsx"
            sfd.RestoreDirectory = True

            If sfd.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            fileName = sfd.FileName
        End Using

        If fileName.Trim() = "" Then Exit Sub
        ' GetExtension returns an empty string when the name has no extension; .xlsx is then added
        ' to match the format used by SaveAs.
        If String.Equals(IO.Path.GetExtension(fileName), "", StringComparison.OrdinalIgnoreCase) Then
            fileName &= ".xlsx"
        End If

        Dim xls As Excel.Application = Nothing
        Dim wb As Excel.Workbook = Nothing
        Dim ws As Excel.Worksheet = Nothing
        Dim headerRange As Excel.Range = Nothing
        Dim dataRange As Excel.Range = Nothing

        ' Disabled so a second export cannot start while Excel is busy; the Finally block turns it
        ' back on.
        exportButton.Enabled = False
        Cursor = Cursors.WaitCursor

        Try
            xls = New Excel.Application()
            ' Turning alerts off lets SaveAs overwrite an existing file without Excel opening its
            ' own prompt.
            xls.DisplayAlerts = False
            xls.Visible = False

            wb = xls.Workbooks.Add()
            ws = DirectCast(wb.Worksheets(1), Excel.Worksheet)

            For c As Integer = 0 To visibleColumns.Count - 1
                ws.Cells(1, c + 1) = visibleColumns(c).HeaderText
            Next

            ' VB array bounds are upper indexes, so subtracting one makes the dimensions equal the
            ' row and column counts.
            Dim values(visibleRows.Count - 1, visibleColumns.Count - 1) As Object
            For r As Integer = 0 To visibleRows.Count - 1
                For c As Integer = 0 To visibleColumns.Count - 1
                    ' visibleColumns(c).Index is the column's position in the grid. Hidden columns
                    ' are skipped by c but still hold their grid index.
                    Dim cellValue = visibleRows(r).Cells(visibleColumns(c).Index).Value
                    ' Nothing and DBNull become empty strings, so no null markers reach the
                    ' worksheet.
                    values(r, c) = If(cellValue Is Nothing OrElse cellValue Is DBNull.Value, "", cellValue)
                Next
            Next

            headerRange = ws.Range(ws.Cells(1, 1), ws.Cells(1, visibleColumns.Count))
            headerRange.Font.Bold = True
            headerRange.Font.Size = 12

            dataRange = ws.Range(ws.Cells(2, 1), ws.Cells(visibleRows.Count + 1, visibleColumns.Count))
            dataRange.Value2 = values

            ws.Columns.AutoFit()

            ' xlOpenXMLWorkbook is the .xlsx format, matching the dialog filter and the added
            ' extension.
            wb.SaveAs(fileName, Excel.XlFileFormat.xlOpenXMLWorkbook)
            MessageBox.Show("تم تصدير " & visibleRows.Count.ToString() & " صف إلى:" & vbCrLf & fileName, "تصدير للأكسل", MessageBoxButtons.OK, MessageBoxIcon.Information)

            System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(fileName) With {.UseShellExecute = True})

        Catch ex As Exception
            ' Any interop or save failure is shown to the user, and the Finally block still closes
            ' Excel and re-enables the button.
            MessageBox.Show(ex.Message, "تصدير للأكسل", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If wb IsNot Nothing Then
                ' Close(False) discards unsaved changes, so a failure before SaveAs does not leave
                ' Excel waiting on a save prompt.
                wb.Close(False)
            End If

            If xls IsNot Nothing Then
                xls.Quit()
            End If

            ' Release children before their parents (ranges, sheet, workbook, application), after
            ' Close and Quit have already run. Objects that are not COM wrappers are left to the GC.
            If dataRange IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(dataRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(dataRange)
            If headerRange IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(headerRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(headerRange)
            If ws IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(ws) Then Runtime.InteropServices.Marshal.ReleaseComObject(ws)
            If wb IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(wb) Then Runtime.InteropServices.Marshal.ReleaseComObject(wb)
            If xls IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(xls) Then Runtime.InteropServices.Marshal.ReleaseComObject(xls)

            exportButton.Enabled = True
            Cursor = Cursors.Default

            ' The first collection queues finalizers for any remaining runtime wrappers, the wait
            ' runs them, and the second pass reclaims what they freed. This lets the hidden Excel
            ' process exit.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub
    ''' <summary>
    ''' Does the same as btnOpenSafeSyncQueryInSql_Click: it loads the repair query for review and
    ''' switches to the SQL tab.
    ''' </summary>
    Private Sub btnsetstock0_Click(sender As Object, e As EventArgs) Handles btnsetstock0.Click
        txtQuery.Text = BuildMovementRepairQuery(Nothing)
        tabMain.SelectedTab = tabSqlRunner
        txtQuery.Focus()
        txtQuery.SelectionStart = 0
        txtQuery.SelectionLength = 0
        lblResult.Text = "تم تحميل SQL التصحيح للمراجعة في شاشة أوامر SQL."
    End Sub
#End Region

End Class

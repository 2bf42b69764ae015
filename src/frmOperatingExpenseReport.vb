' Builds the operating expense report window. The user picks an expense item, a date range, a
' summary mode and whether to filter by entry date. Searching loads the detail rows, filters them
' by item, summarizes them, shows them in the grid and puts a total in the footer. The summarized
' table and its caption are kept in fields that the Excel export and print preview read, so any
' filter change clears them and disables both buttons until the next search. Printing pages
' through a shared row cursor that each page advances and each print run resets.
Imports System.Drawing.Printing

Public Class frmOperatingExpenseReport
    Inherits Form

    Private ReadOnly fromDate As New DateTimePicker() With {.Width = 135, .Format = DateTimePickerFormat.Short}
    Private ReadOnly toDate As New DateTimePicker() With {.Width = 135, .Format = DateTimePickerFormat.Short}
    ''' <summary>
    ''' The first entry is always the all-items choice, and LoadReport rebuilds the rest of the list
    ''' from data.
    ''' </summary>
    Private ReadOnly expense As New ComboBox() With {.Width = 230, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly mode As New ComboBox() With {.Width = 150, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly entryDate As New CheckBox() With {.Text = "حسب تاريخ التسجيل", .AutoSize = True}
    Private ReadOnly grid As New DataGridView() With {
        .Dock = DockStyle.Fill,
        .ReadOnly = True,
        .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
        .MultiSelect = False
    }
    Private ReadOnly footer As New Label() With {.Dock = DockStyle.Bottom, .Height = 38, .TextAlign = ContentAlignment.MiddleCenter}
    Private ReadOnly exportButton As New Button() With {.Text = "تصدير إكسيل", .Width = 120, .Enabled = False}
    Private ReadOnly printButton As New Button() With {.Text = "طباعة", .Width = 90, .Enabled = False}

    ''' <summary>
    ''' Holds the summarized table being shown. It is Nothing whenever the filters changed after the
    ''' last successful search, and export and print check for that first.
    ''' </summary>
    Private report As DataTable
    ''' <summary>
    ''' Built on each load from the active filters, then reused as the export header and the printed
    ''' title.
    ''' </summary>
    Private reportCaption As String
    ''' <summary>
    ''' Index of the next report row to print. It persists between PrintPage calls so each page
    ''' resumes where the previous one stopped.
    ''' </summary>
    Private printRow As Integer
    Private pageNumber As Integer

    Public Sub New()
        Text = "تقرير مصروفات التشغيل"
        Size = New Size(1150, 720)
        MinimumSize = New Size(1000, 550)
        StartPosition = FormStartPosition.CenterParent
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10.0F)

        Dim heading As New Label() With {.Text = Text, .Dock = DockStyle.Top, .Height = 48, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font("Tahoma", 15.0F, FontStyle.Bold)}
        Dim filters As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 100, .Padding = New Padding(10), .WrapContents = True}
        Dim searchButton As New Button() With {.Text = "بحث", .Width = 90}

        mode.Items.AddRange({"تفصيلي", "إجمالي شهور", "إجمالي بنود"})
        mode.SelectedIndex = 0
        expense.Items.Add("الكل")
        expense.SelectedIndex = 0
        fromDate.Value = New Date(Today.Year, Today.Month, 1)
        toDate.Value = Today

        filters.Controls.AddRange({New Label() With {.Text = "بند الصرف", .AutoSize = True}, expense, New Label() With {.Text = "من", .AutoSize = True}, fromDate, New Label() With {.Text = "إلى", .AutoSize = True}, toDate, mode, entryDate, searchButton, exportButton, printButton})
        Controls.Add(grid)
        Controls.Add(footer)
        Controls.Add(filters)
        Controls.Add(heading)

        grid.BackgroundColor = Color.White
        grid.AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
        grid.RowTemplate.Height = 30

        AcceptButton = searchButton
        AddHandler searchButton.Click, Sub() LoadReport()
        AddHandler exportButton.Click, Sub() ExportReport()
        AddHandler printButton.Click, Sub() PrintReport()
        ' Any filter change discards the shown report, so the grid, export and print never present
        ' results that no longer match the filters.
        AddHandler fromDate.ValueChanged, Sub() ClearReport()
        AddHandler toDate.ValueChanged, Sub() ClearReport()
        AddHandler expense.SelectedIndexChanged, Sub() ClearReport()
        AddHandler mode.SelectedIndexChanged, Sub() ClearReport()
        AddHandler entryDate.CheckedChanged, Sub() ClearReport()
        ' The first search runs with the defaults: the first of the current month to today, all
        ' items and the first mode.
        AddHandler Me.Shown, Sub() LoadReport()
    End Sub

    Private Sub ClearReport()
        report = Nothing
        grid.DataSource = Nothing
        footer.Text = "اضغط بحث لعرض التقرير. التقرير يشمل الصرف المسجل على مصروفات تشغيل."
        exportButton.Enabled = False
        printButton.Enabled = False
    End Sub

    Private Sub LoadReport()
        Try
            ClearReport()
            ' If the schema check returns False, the method stops and leaves the report cleared.
            If Not FinanceMovementHelper.EnsureFinanceMovementSchema(cs) Then Exit Sub

            Dim detail = OperatingExpenseReportHelper.LoadOperatingExpenseReport(cs, fromDate.Value, toDate.Value, entryDate.Checked)
            ' Read before the list is rebuilt, because clearing the items loses the selection.
            Dim selectedExpense = expense.Text
            ' Merges configured expenses with names found in the loaded rows, removes duplicates
            ' and sorts the result. An item that has movements but is not configured can still be
            ' selected.
            Dim names = OperatingExpenseHelper.GetOperatingExpenses(cs).AsEnumerable().
                Select(Function(row2) CStr(row2("ExpenseName"))).
                Concat(detail.AsEnumerable().Select(Function(row2) CStr(row2("بند الصرف")))).
                Distinct().OrderBy(Function(value) value).ToArray()
            expense.Items.Clear()
            expense.Items.Add("الكل")
            expense.Items.AddRange(names)
            ' A previously chosen item found in neither source is added back so the selection
            ' survives the rebuild.
            If selectedExpense <> "الكل" AndAlso Not expense.Items.Contains(selectedExpense) Then expense.Items.Add(selectedExpense)
            expense.SelectedItem = If(String.IsNullOrEmpty(selectedExpense), "الكل", selectedExpense)

            ' Clone copies only the columns, so the filtered table starts empty with the same
            ' schema. Index 0 is the all entry, which keeps every row.
            Dim filteredDetail = detail.Clone()
            For Each row As DataRow In detail.Rows
                If expense.SelectedIndex = 0 OrElse CStr(row("بند الصرف")) = expense.Text Then filteredDetail.ImportRow(row)
            Next

            ' The mode index is passed as it is: 0, 1 and 2 follow the order of the three mode
            ' items added in the constructor.
            report = OperatingExpenseReportHelper.SummarizeOperatingExpenses(filteredDetail, mode.SelectedIndex)
            grid.DataSource = report
            ' Formats are picked by column value type, not by name, so they apply to whichever
            ' columns the summary returns.
            For Each column As DataGridViewColumn In grid.Columns
                If column.ValueType = GetType(Decimal) Then column.DefaultCellStyle.Format = "N2"
                If column.ValueType = GetType(Date) Then column.DefaultCellStyle.Format = "yyyy/MM/dd HH:mm"
            Next

            ' Total and count come from the filtered detail rows, not the summary, so the footer
            ' counts movements in every mode. For example, movements of 100, 250.5 and 49.5 give
            ' 400.00 and 3.
            Dim total = filteredDetail.AsEnumerable().Sum(Function(row) CDec(row("القيمة")))
            footer.Text = "إجمالي الصرف: " & total.ToString("N2") & "    |    عدد الحركات: " & filteredDetail.Rows.Count.ToString()
            reportCaption = Text & " | " & fromDate.Value.ToString("yyyy/MM/dd") & " - " & toDate.Value.ToString("yyyy/MM/dd") & " | " & expense.Text & " | " & mode.Text & " | " & If(entryDate.Checked, "تاريخ التسجيل", "تاريخ الحركة")
            exportButton.Enabled = report.Rows.Count > 0
            printButton.Enabled = report.Rows.Count > 0
        Catch ex As Exception
            ' On failure the report is cleared, so no partial result stays exportable or
            ' printable.
            ClearReport()
            MessageBox.Show(Me, "تعذر تحميل التقرير: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ExportReport()
        If report Is Nothing Then Exit Sub
        Using dialog As New SaveFileDialog() With {.Filter = "Excel (*.xlsx)|*.xlsx", .FileName = "مصروفات التشغيل.xlsx"}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Try
                Using wb As New ClosedXML.Excel.XLWorkbook()
                    Dim sheet = wb.Worksheets.Add("مصروفات التشغيل")
                    sheet.RightToLeft = True
                    ' Row 1 holds the caption, row 2 the table header and data starts in row 3.
                    ' With n data rows the last one is row n+2, row n+3 stays blank and the footer
                    ' goes in row n+4; for example, 5 rows put the footer in row 9.
                    sheet.Cell(1, 1).Value = reportCaption
                    sheet.Cell(2, 1).InsertTable(report)
                    sheet.Cell(report.Rows.Count + 4, 1).Value = footer.Text
                    sheet.Columns().AdjustToContents()
                    wb.SaveAs(dialog.FileName)
                End Using
            Catch ex As Exception
                MessageBox.Show(Me, "تعذر التصدير: " & ex.Message, Text)
            End Try
        End Using
    End Sub

    Private Sub PrintReport()
        If report Is Nothing Then Exit Sub
        Try
            Using document As New PrintDocument()
                document.DefaultPageSettings.Landscape = True
                ' Resetting at the start of each print run means a document rendered again from
                ' the preview starts over at row 0 and page 1.
                AddHandler document.BeginPrint, Sub()
                                                    printRow = 0
                                                    pageNumber = 0
                                                End Sub
                AddHandler document.PrintPage, AddressOf DrawReportPage
                Using preview As New PrintPreviewDialog() With {.Document = document, .Width = 1100, .Height = 750}
                    preview.ShowDialog(Me)
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(Me, "تعذرت الطباعة: " & ex.Message, Text)
        End Try
    End Sub

    Private Sub DrawReportPage(sender As Object, e As PrintPageEventArgs)
        pageNumber += 1
        Using printFont As New Font("Tahoma", 9.0F), textFormat As New StringFormat() With {.FormatFlags = StringFormatFlags.DirectionRightToLeft, .Alignment = StringAlignment.Near, .Trimming = StringTrimming.EllipsisCharacter}
            Dim area = e.MarginBounds
            e.Graphics.DrawString(reportCaption, printFont, Brushes.Black, New RectangleF(area.Left, area.Top, area.Width, 48), textFormat)
            Dim y As Single = area.Top + 52
            ' Columns share the printable width equally and are placed from the right edge, with
            ' column 0 in the rightmost slot. For example, 1000 units across 4 columns gives 250
            ' each, with column 0 spanning 750 to 1000 from the left margin.
            Dim columnWidth = CSng(area.Width) / report.Columns.Count

            For column = 0 To report.Columns.Count - 1
                Dim rect As New RectangleF(area.Right - ((column + 1) * columnWidth), y, columnWidth, 30)
                e.Graphics.FillRectangle(Brushes.LightGray, rect)
                e.Graphics.DrawString(report.Columns(column).ColumnName, printFont, Brushes.Black, rect, textFormat)
            Next
            y += 30

            While printRow < report.Rows.Count
                ' Decimals and dates use the same formats as the grid, and other values use plain
                ' string conversion.
                Dim values = report.Rows(printRow).ItemArray.Select(Function(value) If(TypeOf value Is Decimal, CDec(value).ToString("N2"), If(TypeOf value Is Date, CDate(value).ToString("yyyy/MM/dd HH:mm"), Convert.ToString(value)))).ToArray()
                ' Row height is the tallest wrapped cell plus 8 units of padding, and never less
                ' than 30.
                Dim rowHeight = Math.Max(30.0F, values.Select(Function(value) e.Graphics.MeasureString(value, printFont, CInt(columnWidth - 8), textFormat).Height).Max() + 8)
                ' The cap guarantees that one row always fits on a fresh page. Rows start 82 below
                ' the top and 45 is reserved at the bottom, so a capped row ends 58 above the
                ' bottom. Without the cap, an oversized row would never print and pages would
                ' repeat forever.
                rowHeight = Math.Min(rowHeight, area.Height - 140.0F)
                ' A row that does not fit stays at printRow and prints first on the next page.
                If y + rowHeight > area.Bottom - 45 Then Exit While

                For column = 0 To values.Length - 1
                    Dim rect As New RectangleF(area.Right - ((column + 1) * columnWidth), y, columnWidth, rowHeight)
                    e.Graphics.DrawRectangle(Pens.Gray, rect.X, rect.Y, rect.Width, rect.Height)
                    e.Graphics.DrawString(values(column), printFont, Brushes.Black, New RectangleF(rect.X + 4, y + 3, columnWidth - 8, rowHeight - 6), textFormat)
                Next
                y += rowHeight
                printRow += 1
            End While

            ' Another page is requested while rows remain. The footer with the page number is
            ' drawn in the bottom 35 units of every page.
            e.HasMorePages = printRow < report.Rows.Count
            e.Graphics.DrawString(footer.Text & " | صفحة " & pageNumber.ToString(), printFont, Brushes.Black, New RectangleF(area.Left, area.Bottom - 35, area.Width, 35), textFormat)
        End Using
    End Sub

End Class

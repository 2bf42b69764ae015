' Writes a DataTable to a new right-to-left Excel workbook with a bold title in the first cell and
' the table from row 3, formats Decimal columns with red negatives, fits the column widths,
' freezes the top rows and saves to the given path.
Imports ClosedXML.Excel

Public Module AccountingClientStartExport
    Public Sub SaveClientStartReviewWorkbook(table As DataTable, title As String, path As String)
        Using wb As New XLWorkbook()
            Dim sheet = wb.Worksheets.Add("المراجعة")
            sheet.RightToLeft = True
            sheet.Cell(1, 1).Value = title
            sheet.Cell(1, 1).Style.Font.Bold = True

            ' The header row goes on row 3, so data rows start at row 4, which is the offset the
            ' number-format range below relies on.
            sheet.Cell(3, 1).InsertTable(table, "Review", True)

            For col As Integer = 0 To table.Columns.Count - 1
                If table.Columns(col).DataType Is GetType(Decimal) AndAlso table.Rows.Count > 0 Then
                    ' Data spans rows 4 to Rows.Count + 3, so 10 rows give rows 4 to 13; the
                    ' zero-row guard prevents a range ending above its start.
                    sheet.Range(4, col + 1, table.Rows.Count + 3, col + 1).Style.NumberFormat.Format =
                        "#,##0.00;[Red]-#,##0.00"
                End If
            Next

            sheet.Columns().AdjustToContents(3, 200)
            sheet.SheetView.FreezeRows(3)
            wb.SaveAs(path)
        End Using
    End Sub
End Module

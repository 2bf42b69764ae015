' Shows a log of deleted suspended invoices: a header grid with one row per deletion and a detail
' grid with that deletion's items, filtered by employee, date range and deletion kind. When the
' form is shown, the employee list and the report are loaded. LoadReport reads the headers and the
' items of every listed deletion in one pass. After that, changing the selection in the header
' grid only filters the items in memory through ItemsFor. The same two tables feed the Excel
' export (one sheet each) and the landscape print preview, where DrawPage keeps its position in
' fields so a deletion's items can continue on the next page.
Option Strict On
Imports ClosedXML.Excel
Imports System.Data
Imports System.Drawing.Printing

''' <summary>
''' تقرير لوج حذف الفواتير المعلقة: رأس لكل حذف مع تجميع أصنافها، مع فلاتر بالتاريخ والموظف وطبيعة
''' الحذف، وتصدير إكسيل ومعاينة الطباعة بوضع أفقي.
''' </summary>
Public Class frmSuspendedSaleDeletionsReport
    Inherits Form

    Private ReadOnly fromDate As New DateTimePicker With {.Width = 135, .Format = DateTimePickerFormat.Short}
    Private ReadOnly toDate As New DateTimePicker With {.Width = 135, .Format = DateTimePickerFormat.Short}
    Private ReadOnly userFilter As New ComboBox With {.Width = 180, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly kindFilter As New ComboBox With {.Width = 110, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly headerGrid As DataGridView = CreateGrid()
    Private ReadOnly itemsGrid As DataGridView = CreateGrid()
    Private ReadOnly footer As New Label With {
        .Dock = DockStyle.Bottom, .Height = 34, .TextAlign = System.Drawing.ContentAlignment.MiddleCenter,
        .Font = New Font("Tahoma", 10, FontStyle.Bold)}
    Private ReadOnly exportButton As New Button With {.Text = "تصدير إكسيل", .Width = 120, .Height = 32, .Enabled = False}
    Private ReadOnly printButton As New Button With {.Text = "طباعة", .Width = 90, .Height = 32, .Enabled = False}

    ''' <summary>
    ''' LoadReport replaces both tables together, and allItems holds the items of every deletion in
    ''' headers. Both stay Nothing until a load succeeds, which is why ItemsFor, ExportReport and
    ''' PrintReport check for it.
    ''' </summary>
    Private headers As DataTable
    Private allItems As DataTable
    Private reportCaption As String = ""

    ' حالة الطباعة بين الصفحات
    Private printIndex As Integer
    ''' <summary>
    ''' A value of -1 means the current deletion's header block has not been drawn yet. A value of 0
    ''' or more is the next item row to print under it.
    ''' </summary>
    Private printItemIndex As Integer
    Private pageNumber As Integer
    ''' <summary>
    ''' Both combo boxes compare their selected text against this value. LoadReport sends an empty
    ''' string instead of it, so the "all" choice is never passed through as a real filter value.
    ''' </summary>
    Private Const AllText As String = "الكل"

    Public Sub New()
        Text = "تقرير الفواتير المعلقة المحذوفة"
        Size = New Size(1250, 760)
        MinimumSize = New Size(1000, 560)
        StartPosition = FormStartPosition.CenterParent
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)

        ' The title reuses the form's Text, which is also the caption for message boxes and part
        ' of reportCaption.
        Dim titleLabel = New Label With {.Text = Text, .Dock = DockStyle.Top, .Height = 46, .TextAlign = System.Drawing.ContentAlignment.MiddleCenter, .Font = New Font("Tahoma", 15, FontStyle.Bold)}
        Dim toolPanel = New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 50, .Padding = New Padding(8), .WrapContents = False}
        Dim searchButton = New Button With {.Text = "بحث", .Width = 90, .Height = 32}
        Dim closeButton = New Button With {.Text = "إغلاق", .Width = 90, .Height = 32}
        kindFilter.Items.AddRange(New Object() {AllText, "كلي", "جزئي"})
        kindFilter.SelectedIndex = 0
        userFilter.Items.Add(AllText)
        userFilter.SelectedIndex = 0
        fromDate.Value = Today.AddDays(-7)
        toDate.Value = Today
        toolPanel.Controls.AddRange(New Control() {
            Lbl("الموظف"), userFilter, Lbl("من"), fromDate, Lbl("إلى"), toDate, Lbl("طبيعة الحذف"), kindFilter,
            searchButton, exportButton, printButton, closeButton})

        Dim split As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal, .SplitterDistance = 300}
        ' The Fill grid is added before its Top band, so the band is docked first and the grid
        ' takes only the space left below it.
        split.Panel1.Controls.Add(headerGrid)
        split.Panel1.Controls.Add(Band("الفواتير"))
        split.Panel2.Controls.Add(itemsGrid)
        split.Panel2.Controls.Add(Band("أصناف الفاتورة"))

        ' The Fill split container is added first so it is docked last and gets only what the
        ' bottom footer and the two top bars leave. The title, added last, ends up above the tool
        ' panel.
        Controls.Add(split)
        Controls.Add(footer)
        Controls.Add(toolPanel)
        Controls.Add(titleLabel)
        AcceptButton = searchButton
        AddHandler searchButton.Click, Sub() LoadReport()
        AddHandler exportButton.Click, Sub() ExportReport()
        AddHandler printButton.Click, Sub() PrintReport()
        AddHandler closeButton.Click, Sub() Close()
        AddHandler headerGrid.SelectionChanged, Sub() ShowItemsForSelection()
        ' The splitter is sized on Shown because the container's real height is only known then.
        ' For a split height of 600, the header grid gets 330.
        AddHandler Shown, Sub()
                              split.SplitterDistance = CInt(split.Height * 0.55)
                              LoadUsers()
                              LoadReport()
                          End Sub
    End Sub

    ''' <summary>
    ''' Shared factory for the two read-only, single-row-select grids. Columns come from whatever
    ''' DataTable is bound later.
    ''' </summary>
    Private Shared Function CreateGrid() As DataGridView
        Dim grid = New DataGridView With {
            .Dock = DockStyle.Fill,
            .ReadOnly = True,
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = False,
            .BackgroundColor = Color.White,
            .RowHeadersWidth = 24
        }
        grid.AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
        grid.RowTemplate.Height = 28
        Return grid
    End Function

    Private Shared Function Lbl(ByVal text As String) As Label
        Return New Label With {.Text = text, .AutoSize = True, .Margin = New Padding(6, 8, 2, 0)}
    End Function

    Private Shared Function Band(ByVal text As String) As Label
        Return New Label With {
            .Text = text, .Dock = DockStyle.Top, .Height = 26, .TextAlign = System.Drawing.ContentAlignment.MiddleCenter,
            .BackColor = Color.DimGray, .ForeColor = Color.White, .Font = New Font("Tahoma", 10, FontStyle.Bold)}
    End Function

    ' تحميل قائمة الموظفين الذين نفذوا حذف فواتير معلقة، مع الحفاظ على الاختيار الحالي
    Private Sub LoadUsers()
        Try
            ' The current choice is captured before Clear so a reload keeps the same employee if
            ' that name is still returned.
            Dim current = Convert.ToString(userFilter.SelectedItem)
            userFilter.Items.Clear()
            userFilter.Items.Add(AllText)
            For Each name As String In SuspendedSaleDeletionLog.LoadSuspendedSaleDeletionUsers(cs)
                userFilter.Items.Add(name)
            Next
            userFilter.SelectedItem = If(userFilter.Items.Contains(current), current, AllText)
        Catch
            ' If the load fails after Clear, the "all" entry is already back at index 0, so this
            ' restores a valid selection.
            If userFilter.SelectedIndex < 0 Then userFilter.SelectedIndex = 0
        End Try
    End Sub

    Private Sub LoadReport()
        Try
            Cursor = Cursors.WaitCursor
            Dim userName = If(Convert.ToString(userFilter.SelectedItem) = AllText, "", Convert.ToString(userFilter.SelectedItem))
            Dim kind = If(Convert.ToString(kindFilter.SelectedItem) = AllText, "", Convert.ToString(kindFilter.SelectedItem))
            headers = SuspendedSaleDeletionLog.LoadSuspendedSaleDeletions(cs, fromDate.Value, toDate.Value, userName, kind)
            ' Items are fetched once for all deletion IDs in the result. Later selections filter
            ' allItems without another load.
            allItems = SuspendedSaleDeletionLog.LoadSuspendedSaleDeletionItems(cs, headers.AsEnumerable().[Select](Function(r) CInt(r("DeletionID"))))
            headerGrid.DataSource = Me.headers
            ' Formatting runs after binding because the grid generates its columns only when
            ' DataSource is set.
            FormatGrid(headerGrid)
            ShowItemsForSelection()

            Dim totalValue = headers.AsEnumerable().Sum(Function(r) CDec(r("القيمة المحذوفة")))
            Dim fullCount = headers.AsEnumerable().Count(Function(r) CStr(r("طبيعة الحذف")) = "كلي")
            ' Partial is derived as total minus full rather than counted. For example, 10 rows
            ' with 7 marked "كلي" give partial = 3.
            footer.Text = "عدد الحذف = " & headers.Rows.Count.ToString() & "   |   كلي = " & fullCount.ToString() & "   |   جزئي = " & (headers.Rows.Count - fullCount).ToString() & "   |   إجمالي القيمة المحذوفة = " & totalValue.ToString("N2")
            ' The caption keeps the filter values as shown, including the "all" text. It is
            ' printed at the top of each export sheet and each printed page.
            reportCaption = Text & " | " & fromDate.Value.ToString("yyyy/MM/dd") & " - " & toDate.Value.ToString("yyyy/MM/dd") & " | الموظف: " & Convert.ToString(userFilter.SelectedItem) & " | " & Convert.ToString(kindFilter.SelectedItem)
            ' Export and print stay disabled when the filter returns no rows; both methods also
            ' re-check this themselves.
            exportButton.Enabled = headers.Rows.Count > 0
            printButton.Enabled = headers.Rows.Count > 0
        Catch ex As Exception
            MessageBox.Show(Me, "تعذر تحميل التقرير: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Applies to both grids. The ID column is hidden but stays available for SelectedDeletionId.
    ''' Decimals show up to two decimals and dates include the time.
    ''' </summary>
    Private Shared Sub FormatGrid(ByVal grid As DataGridView)
        For Each column As DataGridViewColumn In grid.Columns
            If column.Name = "DeletionID" Then column.Visible = False
            If column.ValueType Is GetType(Decimal) Then
                column.DefaultCellStyle.Format = "0.##"
                column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If
            If column.ValueType Is GetType(Date) Then column.DefaultCellStyle.Format = "yyyy/MM/dd hh:mm tt"
        Next
        ' The expiry column overrides the general date format set in the loop with month/year
        ' only.
        If grid.Columns.Contains("ت.الصلاحية") Then grid.Columns("ت.الصلاحية").DefaultCellStyle.Format = "MM/yyyy"
        If grid.Columns.Contains("طبيعة الحذف") Then grid.Columns("طبيعة الحذف").DefaultCellStyle.Font = New Font("Tahoma", 10, FontStyle.Bold)
    End Sub

    Private Function SelectedDeletionId() As Integer
        ' Returns 0 when nothing is selected. ShowItemsForSelection then clears the item grid
        ' instead of filtering.
        If headerGrid.CurrentRow Is Nothing OrElse headerGrid.CurrentRow.IsNewRow Then Return 0
        Return CInt(Val(headerGrid.CurrentRow.Cells("DeletionID").Value))
    End Function

    Private Function ItemsFor(ByVal deletionId As Integer) As DataTable
        If allItems Is Nothing Then Return New DataTable
        ' The DataView filter builds a separate table with one deletion's rows. allItems itself
        ' stays complete for export and for later filtering.
        Dim view As New DataView(allItems) With {.RowFilter = "DeletionID=" & deletionId.ToString}
        Return view.ToTable()
    End Function

    Private Sub ShowItemsForSelection()
        Dim id = SelectedDeletionId()
        ' Runs on every SelectionChanged, including the rebinding done in LoadReport, so the items
        ' always match the current header row.
        itemsGrid.DataSource = If(id > 0, ItemsFor(id), Nothing)
        FormatGrid(itemsGrid)
    End Sub

    Private Sub ExportReport()
        If headers Is Nothing OrElse headers.Rows.Count = 0 Then Return
        Using dialog As New SaveFileDialog With {
            .Filter = "Excel (*.xlsx)|*.xlsx",
            .FileName = "فواتير معلقة محذوفة " & Date.Now.ToString("yyyyMMdd_HHmm") & ".xlsx"}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                Using book As New XLWorkbook()
                    AddSheet(book, "الفواتير", headers)
                    ' The items sheet gets every item of every listed deletion, not just the
                    ' selected one.
                    AddSheet(book, "الأصناف", allItems)
                    book.SaveAs(dialog.FileName)
                End Using
                MessageBox.Show(Me, "تم التصدير.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(Me, "تعذر التصدير: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Private Sub AddSheet(ByVal book As XLWorkbook, ByVal name As String, ByVal source As DataTable)
        ' Works on a copy so removing the ID column does not change the table the grids are bound
        ' to.
        Dim export = source.Copy()
        If export.Columns.Contains("DeletionID") Then export.Columns.Remove("DeletionID")
        Dim sheet = book.Worksheets.Add(name)
        sheet.RightToLeft = True
        sheet.Cell(1, 1).Value = reportCaption
        sheet.Cell(1, 1).Style.Font.Bold = True
        sheet.Cell(2, 1).InsertTable(export)
        ' The table starts at row 2 with its header row, so data fills rows 3 to n+2 and the
        ' footer text goes two rows below. For 5 rows, the footer lands in row 9.
        sheet.Cell(export.Rows.Count + 4, 1).Value = footer.Text
        sheet.Columns().AdjustToContents()
    End Sub

    Private Sub PrintReport()
        If headers Is Nothing OrElse headers.Rows.Count = 0 Then Return
        Try
            Using documentToPrint As New PrintDocument()
                documentToPrint.DefaultPageSettings.Landscape = True
                ' The counters are reset on every print run, so both the preview and an actual
                ' print from the preview start from the first deletion.
                AddHandler documentToPrint.BeginPrint, Sub()
                                                           printIndex = 0
                                                           printItemIndex = -1
                                                           pageNumber = 0
                                                       End Sub
                AddHandler documentToPrint.PrintPage, AddressOf DrawPage
                Using preview As New PrintPreviewDialog With {.Document = documentToPrint, .Width = 1150, .Height = 780}
                    preview.ShowDialog(Me)
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(Me, "تعذرت الطباعة: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Null and DBNull become empty cells. A decimal drops trailing zeros, so 12.50 prints as
    ''' "12.5" and 3.00 as "3".
    ''' </summary>
    Private Shared Function CellText(ByVal value As Object, Optional ByVal dateFormat As String = "yyyy/MM/dd hh:mm tt") As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        If TypeOf value Is Decimal Then Return CType(value, Decimal).ToString("0.##")
        If TypeOf value Is Date Then Return CType(value, Date).ToString(dateFormat)
        Return Convert.ToString(value)
    End Function

    Private Sub DrawPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        pageNumber += 1
        Dim headColumns = {"رقم", "المخزن", "العميل", "النوع", "ع الأصناف", "القيمة المحذوفة", "قيمة الفاتورة قبل",
                           "قيمة الفاتورة بعد", "ت.الإنشاء", "أنشأ الفاتورة", "حذف", "ت.الحذف", "إسم الجهاز", "طبيعة الحذف"}
        Dim itemColumns = {"الكود", "الصنف", "ت.الصلاحية", "الوحدة", "الكمية قبل", "الكمية المحذوفة", "الكمية بعد", "س.البيع", "القيمة المحذوفة"}
        Using font = New Font("Tahoma", 8), titleFont = New Font("Tahoma", 8, FontStyle.Bold)
            Using format = New StringFormat With {.FormatFlags = StringFormatFlags.DirectionRightToLeft, .Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
                Dim g = e.Graphics
                Dim bounds = e.MarginBounds
                g.DrawString(reportCaption, titleFont, Brushes.Black, New RectangleF(bounds.Left, bounds.Top, bounds.Width, 30), format)
                ' Rows start 34 units below the top margin, just under the 30-unit caption.
                Dim y = CSng(bounds.Top + 34)
                Const rowHeight As Single = 22
                ' Keeps 30 units at the bottom free for the footer line drawn at the end of each
                ' page.
                Dim bottom = CSng(bounds.Bottom - 30)
                While printIndex < headers.Rows.Count
                    ' عنوان + رؤوس الفاتورة
                    Dim row = headers.Rows(printIndex)
                    ' The header row is matched to its items by DeletionID through the same
                    ' in-memory filter used on screen.
                    Dim itemsForHeader As DataTable = ItemsFor(CInt(row("DeletionID")))
                    If printItemIndex < 0 Then
                        ' A new deletion starts only if there is room for its three heading rows
                        ' plus one item row. Otherwise it moves to the next page whole.
                        If y + rowHeight * 4 > bottom Then Exit While
                        y = DrawRow(g, bounds, y, rowHeight, headColumns, titleFont, format, Brushes.Gainsboro)
                        ' Values are read by column name, so every name in headColumns must exist
                        ' in the header table.
                        y = DrawRow(g, bounds, y, rowHeight, headColumns.[Select](Function(c) CellText(row(c))).ToArray(), font, format, Brushes.WhiteSmoke)
                        ' Item rows are indented 40 units from the right edge so they sit visibly
                        ' under their deletion.
                        y = DrawRow(g, bounds, y, rowHeight, itemColumns, titleFont, format, Brushes.LightSteelBlue, 40)
                        printItemIndex = 0
                    End If
                    ' أصناف الفاتورة (مع تكملة عبر الصفحات)
                    While printItemIndex < itemsForHeader.Rows.Count
                        ' When the page fills up mid-list, printItemIndex keeps its place and the
                        ' next page continues the same deletion without redrawing its heading.
                        If y + rowHeight > bottom Then Exit While
                        Dim line = itemsForHeader.Rows(printItemIndex)
                        ' Expiry dates print as month/year. Other dates in item rows print as the
                        ' date without a time.
                        y = DrawRow(g, bounds, y, rowHeight, itemColumns.[Select](Function(c) CellText(line(c), If(c = "ت.الصلاحية", "MM/yyyy", "yyyy/MM/dd"))).ToArray(), font, format, Nothing, 40)
                        printItemIndex += 1
                    End While
                    ' Leaves printIndex on the unfinished deletion so the next page resumes it.
                    If printItemIndex < itemsForHeader.Rows.Count Then Exit While
                    printIndex += 1
                    printItemIndex = -1
                    ' A 10-unit gap separates one deletion block from the next.
                    y += 10
                End While
                ' Another page is requested only while some deletion rows remain unprinted.
                e.HasMorePages = printIndex < headers.Rows.Count
                g.DrawString($"{footer.Text}   |   صفحة {pageNumber.ToString}",
                    font, Brushes.Black, New RectangleF(bounds.Left, bounds.Bottom - 26, bounds.Width, 24), format)
            End Using
        End Using
    End Sub

    Private Shared Function DrawRow(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal y As Single, ByVal height As Single,
                                    ByVal cells As String(), ByVal font As Font, ByVal format As StringFormat,
                                    ByVal fill As Brush, Optional ByVal indent As Single = 0) As Single
        ' Cells share the width left after the indent equally and are placed from the right edge
        ' leftwards for right-to-left reading. With a width of 1000, an indent of 40 and 9 cells,
        ' each cell is about 106.7 wide, and the last cell ends exactly at the left margin.
        Dim cellWidth = (bounds.Width - indent) / cells.Length
        For i = 0 To cells.Length - 1
            Dim r = New RectangleF(bounds.Right - indent - CSng(i + 1) * cellWidth, y, cellWidth, height)
            If fill IsNot Nothing Then g.FillRectangle(fill, r)
            g.DrawRectangle(Pens.Gray, r.X, r.Y, r.Width, r.Height)
            g.DrawString(cells(i), font, Brushes.Black, New RectangleF(r.X + 2, r.Y + 1, r.Width - 4, r.Height - 2), format)
        Next
        ' Returns the top of the next row so callers can chain rows down the page.
        Return y + height
    End Function

End Class

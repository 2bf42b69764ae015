' Builds a right-to-left form in code that shows a financial position snapshot as three summary
' cards above a read-only grid of detail lines, and can export what the grid shows to an Excel
' workbook through COM interop. The constructor creates every control before InitializeRuntimeUi
' lays them out. RefreshData runs on Load and on the refresh button; it binds the grid, styles the
' generated columns and writes the totals into the card labels. The export reads back the grid
' rows and those label texts, so it reflects the last refresh rather than fetching data again.
Imports System.IO
Imports System.Runtime.InteropServices

Public Class frmFinancialPosition

    ''' <summary>
    ''' Every control field is created here, before InitializeRuntimeUi runs, because that method
    ''' and CreateSummaryCard configure these fields and expect none of them to be Nothing.
    ''' </summary>
    Public Sub New()
        pnlHeader = New Panel()
        pnlActions = New FlowLayoutPanel()
        tblSummary = New TableLayoutPanel()
        btnRefresh = New Button()
        btnExportExcel = New Button()
        dgvPosition = New DataGridView()
        lblNotes = New Label()
        lblAssetsValue = New Label()
        lblLiabilitiesValue = New Label()
        lblNetValue = New Label()

        InitializeRuntimeUi()
    End Sub

    Private Sub InitializeRuntimeUi()
        ' Layout is suspended while controls are docked and added, then resumed with False at the
        ' end, so layout is computed once rather than after every change.
        Me.SuspendLayout()

        Text = "المركز المالي الحالي"
        StartPosition = FormStartPosition.CenterScreen
        Size = New Size(1180, 720)
        MinimumSize = New Size(980, 620)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        BackColor = Color.FromArgb(245, 247, 250)
        Font = New Font("Tajawal", 10.5F, FontStyle.Regular)

        pnlHeader.Dock = DockStyle.Top
        pnlHeader.Height = 136
        pnlHeader.Padding = New Padding(16, 14, 16, 14)
        pnlHeader.BackColor = Color.White

        ' In the mirrored right-to-left header, this panel is docked Left so the buttons sit on
        ' the side opposite the cards. Its own RightToLeft is off so the buttons flow in the order
        ' they are added.
        pnlActions.Dock = DockStyle.Left
        pnlActions.Width = 280
        pnlActions.FlowDirection = FlowDirection.LeftToRight
        pnlActions.WrapContents = False
        pnlActions.Padding = New Padding(0, 22, 12, 0)
        pnlActions.BackColor = Color.Transparent
        pnlActions.RightToLeft = RightToLeft.No

        ConfigureActionButton(btnRefresh, "تحديث", Color.FromArgb(36, 105, 185), New Size(132, 42))
        AddHandler btnRefresh.Click, AddressOf btnRefresh_Click

        ConfigureActionButton(btnExportExcel, "تصدير Excel", Color.FromArgb(39, 174, 96), New Size(148, 42))
        AddHandler btnExportExcel.Click, AddressOf btnExportExcel_Click

        pnlActions.Controls.Add(btnRefresh)
        pnlActions.Controls.Add(btnExportExcel)

        ' Fill lets the table take whatever header space the button panel leaves. The three
        ' percentages add up to 100, so each card gets a third.
        tblSummary.Dock = DockStyle.Fill
        tblSummary.ColumnCount = 3
        tblSummary.RowCount = 1
        tblSummary.BackColor = Color.Transparent
        tblSummary.RightToLeft = RightToLeft.Yes
        tblSummary.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33F))
        tblSummary.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33F))
        tblSummary.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.34F))

        ' Each card is handed one of the value label fields, so RefreshData can update the totals
        ' through those fields without looking the controls up.
        tblSummary.Controls.Add(CreateSummaryCard("إجمالي الأصول", Color.FromArgb(34, 139, 34), lblAssetsValue), 0, 0)
        tblSummary.Controls.Add(CreateSummaryCard("إجمالي الالتزامات", Color.FromArgb(178, 34, 34), lblLiabilitiesValue), 1, 0)
        tblSummary.Controls.Add(CreateSummaryCard("صافي المركز", Color.FromArgb(22, 67, 114), lblNetValue), 2, 0)

        ' Docking runs from the last control added to the first, so pnlActions takes its 280
        ' pixels before tblSummary fills the rest.
        pnlHeader.Controls.Add(tblSummary)
        pnlHeader.Controls.Add(pnlActions)

        ConfigureGrid()

        lblNotes.Dock = DockStyle.Bottom
        lblNotes.Height = 54
        lblNotes.Padding = New Padding(16, 8, 16, 8)
        lblNotes.BackColor = Color.White
        lblNotes.ForeColor = Color.DimGray
        lblNotes.TextAlign = ContentAlignment.MiddleRight
        lblNotes.Font = New Font("Tajawal", 10.0F, FontStyle.Regular)
        lblNotes.Text = "ملاحظة: التقرير يعرض الحالة الحالية بناءً على أرصدة الحسابات المالية وكشوف العملاء والموردين."

        ' The same docking rule applies here: the header and notes label, added after the grid,
        ' are docked first at top and bottom, and the Fill grid takes the space between them.
        Controls.Add(dgvPosition)
        Controls.Add(lblNotes)
        Controls.Add(pnlHeader)

        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Applies the shared flat styling to a button. The right margin of 12 spaces the buttons apart
    ''' in the left-to-right flow panel.
    ''' </summary>
    Private Sub ConfigureActionButton(target As Button, caption As String, backColor As Color, buttonSize As Size)
        target.Text = caption
        target.Size = buttonSize
        target.Margin = New Padding(0, 0, 12, 0)
        target.BackColor = backColor
        target.ForeColor = Color.White
        target.FlatStyle = FlatStyle.Flat
        target.FlatAppearance.BorderSize = 0
        target.Cursor = Cursors.Hand
        target.Font = New Font("Tajawal", 10.5F, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Builds one white card with a coloured strip and a title above the value. The caller's label
    ''' is styled and placed inside, and it shows 0.00 until RefreshData writes a total.
    ''' </summary>
    Private Function CreateSummaryCard(titleText As String, accentColor As Color, valueLabel As Label) As Panel
        Dim card As New Panel()
        Dim accentStrip As New Panel()
        Dim lblTitle As New Label()

        card.Dock = DockStyle.Fill
        card.Margin = New Padding(8, 0, 8, 0)
        card.Padding = New Padding(14, 10, 14, 12)
        card.BackColor = Color.White
        card.BorderStyle = BorderStyle.FixedSingle

        accentStrip.Dock = DockStyle.Top
        accentStrip.Height = 4
        accentStrip.BackColor = accentColor

        lblTitle.Dock = DockStyle.Top
        lblTitle.Height = 30
        lblTitle.TextAlign = ContentAlignment.MiddleCenter
        lblTitle.Font = New Font("Tajawal", 11.0F, FontStyle.Bold)
        lblTitle.ForeColor = Color.FromArgb(70, 70, 70)
        lblTitle.Text = titleText

        valueLabel.Dock = DockStyle.Fill
        valueLabel.TextAlign = ContentAlignment.MiddleCenter
        valueLabel.Font = New Font("Tajawal", 18.0F, FontStyle.Bold)
        valueLabel.ForeColor = accentColor
        valueLabel.Text = "0.00"

        ' The Fill value label is added first and the Top strip last, so the strip docks topmost,
        ' the title sits under it and the value fills what is left.
        card.Controls.Add(valueLabel)
        card.Controls.Add(lblTitle)
        card.Controls.Add(accentStrip)

        Return card
    End Function

    ''' <summary>
    ''' Sets up a read-only grid with single full-row selection, where columns share the width in
    ''' proportion to their FillWeight.
    ''' </summary>
    Private Sub ConfigureGrid()
        dgvPosition.Dock = DockStyle.Fill
        dgvPosition.BackgroundColor = Color.White
        dgvPosition.ReadOnly = True
        dgvPosition.AllowUserToAddRows = False
        dgvPosition.AllowUserToDeleteRows = False
        dgvPosition.AllowUserToResizeRows = False
        dgvPosition.MultiSelect = False
        dgvPosition.RowHeadersVisible = False
        dgvPosition.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvPosition.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        dgvPosition.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        dgvPosition.BorderStyle = BorderStyle.None
        dgvPosition.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
        dgvPosition.GridColor = Color.FromArgb(222, 229, 239)
        dgvPosition.ColumnHeadersHeight = 42
        dgvPosition.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        ' With header visual styles left on, the system theme would draw the headers and ignore
        ' the colours set below.
        dgvPosition.EnableHeadersVisualStyles = False

        dgvPosition.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvPosition.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(42, 105, 181)
        dgvPosition.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        dgvPosition.ColumnHeadersDefaultCellStyle.Font = New Font("Tajawal", 10.5F, FontStyle.Bold)
        dgvPosition.DefaultCellStyle.Font = New Font("Tajawal", 10.0F, FontStyle.Regular)
        dgvPosition.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvPosition.DefaultCellStyle.Padding = New Padding(4)
        dgvPosition.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(246, 249, 255)
        dgvPosition.DefaultCellStyle.SelectionBackColor = Color.FromArgb(224, 236, 252)
        dgvPosition.DefaultCellStyle.SelectionForeColor = Color.Black
    End Sub

    Private Sub frmFinancialPosition_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        RefreshData()
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs)
        RefreshData()
    End Sub

    Private Sub btnExportExcel_Click(sender As Object, e As EventArgs)
        ExportCurrentViewToExcel()
    End Sub

    ''' <summary>
    ''' Public so other code can reload the view. Each call fetches a new snapshot, binds its Lines
    ''' table through a sorted DataView and writes the totals with N2, e.g. 1234567.5 appears as
    ''' 1,234,567.50 in a culture that groups with commas.
    ''' </summary>
    Public Sub RefreshData()
        Dim snapshot As FinancialPositionSnapshot = AccountingFinancialPositionHelper.GetFinancialPositionSnapshot(ModCS.cs)
        ' Sorting happens in the DataView, so the snapshot's table is not reordered. The sort
        ' string needs columns SortOrder, البند and الحساب to exist, or setting Sort throws.
        Dim sortedView As New DataView(snapshot.Lines)

        sortedView.Sort = "SortOrder ASC, البند ASC, الحساب ASC"
        dgvPosition.DataSource = sortedView

        ' SortOrder only sets the row order, so it is hidden. The Contains check keeps this from
        ' failing when the table lacks that column.
        If dgvPosition.Columns.Contains("SortOrder") Then
            dgvPosition.Columns("SortOrder").Visible = False
        End If

        ConfigureGridColumns()

        lblAssetsValue.Text = snapshot.TotalAssets.ToString("N2")
        lblLiabilitiesValue.Text = snapshot.TotalLiabilities.ToString("N2")
        lblNetValue.Text = snapshot.NetPosition.ToString("N2")
    End Sub

    ''' <summary>
    ''' Styles only the columns that are present, matched by name. The fill weights are 20, 26, 28
    ''' and 16, which total 90; if only these four are visible, الحساب gets 28/90 of the width,
    ''' about 31 percent.
    ''' </summary>
    Private Sub ConfigureGridColumns()
        If dgvPosition.Columns.Contains("القسم") Then
            dgvPosition.Columns("القسم").HeaderText = "القسم"
            dgvPosition.Columns("القسم").FillWeight = 20
            dgvPosition.Columns("القسم").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End If

        If dgvPosition.Columns.Contains("البند") Then
            dgvPosition.Columns("البند").HeaderText = "البند"
            dgvPosition.Columns("البند").FillWeight = 26
            dgvPosition.Columns("البند").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End If

        If dgvPosition.Columns.Contains("الحساب") Then
            dgvPosition.Columns("الحساب").HeaderText = "الحساب"
            dgvPosition.Columns("الحساب").FillWeight = 28
            dgvPosition.Columns("الحساب").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End If

        If dgvPosition.Columns.Contains("القيمة") Then
            dgvPosition.Columns("القيمة").HeaderText = "القيمة"
            dgvPosition.Columns("القيمة").FillWeight = 16
            ' The N2 format takes effect only when the bound values are numeric. Text values are
            ' shown as they are.
            dgvPosition.Columns("القيمة").DefaultCellStyle.Format = "N2"
            dgvPosition.Columns("القيمة").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If
    End Sub

    ''' <summary>
    ''' Writes the visible rows in grid order and the visible columns in collection order, using
    ''' header texts rather than column names. The sheet gets the title on row 1, the card totals on
    ''' row 2, headers on row 4 and data from row 5.
    ''' </summary>
    Private Sub ExportCurrentViewToExcel()
        Dim visibleRows As New List(Of DataGridViewRow)()

        For Each row As DataGridViewRow In dgvPosition.Rows
            If Not row.IsNewRow AndAlso row.Visible Then
                visibleRows.Add(row)
            End If
        Next

        ' The empty checks run before the dialog opens, so an empty grid returns without starting
        ' Excel or asking for a file name.
        If visibleRows.Count = 0 Then
            MessageBox.Show("لا توجد بيانات ظاهرة في الجدول لتصديرها.", "تصدير إلى Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim visibleColumns As New List(Of DataGridViewColumn)()

        For Each col As DataGridViewColumn In dgvPosition.Columns
            If col.Visible Then
                visibleColumns.Add(col)
            End If
        Next

        If visibleColumns.Count = 0 Then
            MessageBox.Show("لا توجد أعمدة ظاهرة في الجدول لتصديرها.", "تصدير إلى Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim filePath As String = ""

        Using dialog As New SaveFileDialog()
            dialog.Title = "حفظ ملف Excel"
            dialog.Filter = "Excel Workbook (*.xlsx)|*.xlsx"
            ' The proposed name carries the current date and time down to the second, so repeated
            ' exports suggest different names.
            dialog.FileName = "FinancialPosition_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & ".xlsx"
            dialog.RestoreDirectory = True

            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            filePath = dialog.FileName
        End Using

        If filePath.Trim() = "" Then
            Return
        End If

        ' An extension is appended only when the chosen name has none. A name with a different
        ' extension is kept as typed, but SaveAs still writes xlsx content.
        If String.Equals(Path.GetExtension(filePath), "", StringComparison.OrdinalIgnoreCase) Then
            filePath &= ".xlsx"
        End If

        Dim excelApp As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim workbook As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim worksheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        Dim rangeToFormat As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim headerRange As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim tableHeaderRange As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim dataRange As Microsoft.Office.Interop.Excel.Range = Nothing

        ' The Finally block restores the button and the cursor, including after a failure.
        btnExportExcel.Enabled = False
        Cursor = Cursors.WaitCursor

        Try
            excelApp = New Microsoft.Office.Interop.Excel.Application()
            ' With alerts off, SaveAs overwrites an existing file without an Excel prompt; the
            ' save dialog is where the user confirms the overwrite.
            excelApp.DisplayAlerts = False
            excelApp.Visible = False

            workbook = excelApp.Workbooks.Add()
            worksheet = CType(workbook.Worksheets(1), Microsoft.Office.Interop.Excel.Worksheet)
            worksheet.Name = "المركز المالي"

            worksheet.Cells(1, 1) = Me.Text
            ' The merged title spans at least three columns so it covers the three totals on row 2
            ' even when fewer grid columns are visible. With 4 visible columns it spans A1:D1.
            rangeToFormat = worksheet.Range(worksheet.Cells(1, 1), worksheet.Cells(1, Math.Max(3, visibleColumns.Count)))
            rangeToFormat.Merge()
            rangeToFormat.Font.Bold = True
            rangeToFormat.Font.Size = 14
            rangeToFormat.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter

            worksheet.Cells(2, 1) = "إجمالي الأصول: " & lblAssetsValue.Text
            worksheet.Cells(2, 2) = "إجمالي الالتزامات: " & lblLiabilitiesValue.Text
            worksheet.Cells(2, 3) = "صافي المركز: " & lblNetValue.Text
            headerRange = worksheet.Range(worksheet.Cells(2, 1), worksheet.Cells(2, 3))
            headerRange.Font.Bold = True

            Dim startRow As Integer = 4
            For columnIndex As Integer = 0 To visibleColumns.Count - 1
                worksheet.Cells(startRow, columnIndex + 1) = visibleColumns(columnIndex).HeaderText
            Next

            ' Values are collected in one 2-D array and written with a single Value2 assignment
            ' instead of one COM call per cell. With 12 rows and 4 columns, the target range is
            ' A5:D16.
            Dim values(0 To visibleRows.Count - 1, 0 To visibleColumns.Count - 1) As Object
            For rowIndex As Integer = 0 To visibleRows.Count - 1
                For colIndex As Integer = 0 To visibleColumns.Count - 1
                    ' Each cell is read by its column's Index, so the array follows the visible
                    ' column list even when hidden columns sit between them. Null and DBNull
                    ' become empty strings.
                    Dim cellValue As Object = visibleRows(rowIndex).Cells(visibleColumns(colIndex).Index).Value
                    values(rowIndex, colIndex) = If(cellValue Is Nothing OrElse cellValue Is DBNull.Value, "", cellValue)
                Next
            Next

            tableHeaderRange = worksheet.Range(worksheet.Cells(startRow, 1), worksheet.Cells(startRow, visibleColumns.Count))
            tableHeaderRange.Font.Bold = True
            tableHeaderRange.Font.Size = 12
            tableHeaderRange.Interior.Color = ColorTranslator.ToOle(Color.FromArgb(42, 105, 181))
            tableHeaderRange.Font.Color = ColorTranslator.ToOle(Color.White)

            dataRange = worksheet.Range(worksheet.Cells(startRow + 1, 1), worksheet.Cells(startRow + visibleRows.Count, visibleColumns.Count))
            dataRange.Value2 = values

            ' Runs after the data is written, so the column widths fit the exported values.
            worksheet.Columns.AutoFit()

            ' xlOpenXMLWorkbook sets the file format to xlsx whatever extension the name has.
            workbook.SaveAs(filePath, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook)

            MessageBox.Show("تم تصدير " & visibleRows.Count.ToString() & " صف إلى:" & vbCrLf & filePath, "تصدير إلى Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Opens the saved file with its associated program. UseShellExecute is set so a
            ' document path, not only an executable, can be started this way.
            Process.Start(New ProcessStartInfo(filePath) With {.UseShellExecute = True})
        Catch ex As Exception
            ' Any failure, such as Excel being unavailable or the save failing, is reported by its
            ' message only.
            MessageBox.Show(ex.Message, "تصدير إلى Excel", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The workbook is closed without saving and Excel is quit before the wrappers are
            ' released, so the hidden instance does not stay open. On success, SaveAs has already
            ' written the file.
            If workbook IsNot Nothing Then
                workbook.Close(False)
            End If

            If excelApp IsNot Nothing Then
                excelApp.Quit()
            End If

            ' Wrappers are released roughly in reverse order of acquisition, from ranges
            ' through sheet and workbook to the application. Null checks cover a failure
            ' before a wrapper was assigned. Objects that are not COM wrappers are left to the GC.
            If dataRange IsNot Nothing AndAlso Marshal.IsComObject(dataRange) Then Marshal.ReleaseComObject(dataRange)
            If tableHeaderRange IsNot Nothing AndAlso Marshal.IsComObject(tableHeaderRange) Then Marshal.ReleaseComObject(tableHeaderRange)
            If headerRange IsNot Nothing AndAlso Marshal.IsComObject(headerRange) Then Marshal.ReleaseComObject(headerRange)
            If rangeToFormat IsNot Nothing AndAlso Marshal.IsComObject(rangeToFormat) Then Marshal.ReleaseComObject(rangeToFormat)
            If worksheet IsNot Nothing AndAlso Marshal.IsComObject(worksheet) Then Marshal.ReleaseComObject(worksheet)
            If workbook IsNot Nothing AndAlso Marshal.IsComObject(workbook) Then Marshal.ReleaseComObject(workbook)
            If excelApp IsNot Nothing AndAlso Marshal.IsComObject(excelApp) Then Marshal.ReleaseComObject(excelApp)

            btnExportExcel.Enabled = True
            Cursor = Cursors.Default
            ' Two collect-and-wait rounds let the finalizers run for wrappers that were never
            ' stored in variables, such as those from Cells and Font calls, so their references to
            ' Excel are dropped too.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub
End Class

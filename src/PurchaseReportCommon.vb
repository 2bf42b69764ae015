' Builds the shared pieces of the purchase report screens: filter-bar fields, a title label, a
' read-only grid and its columns, the warehouse filter combo and an optional producer-company SQL
' fragment. PrintReportGrid copies the grid's visible columns and formatted cell text into a
' GridPrintJob, then shows a preview dialog whose PrintPage handler, DrawGridPage, paints that job
' one page at a time. TotalsRowTag links the parts: MarkTotalsRow stores it in a row's Tag and
' PrintReportGrid looks for it to print that row bold. AddReportColumn's numberFormat also decides
' how the printout aligns each column, because an empty format marks a text column.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Linq
Imports System.Windows.Forms

''' <summary>
''' مساعدات مشتركة لشاشات تقارير المشتريات (موردو / مشتريات / فواتير) —
''' فلاتر الأماكن والطباعة الموحّدة (جدول مرتّب + صفّ إجماليات).
''' </summary>
Public Module PurchaseReportCommon

    ''' <summary>علامة صفّ الإجماليات داخل الجدول — تُستخدم عند الطباعة لعرضه غليظاً.</summary>
    Public Const TotalsRowTag As String = "TOTALS"

    ''' <summary>تسمية + محرّر مضافان لشريط الفلاتر بحاشية متسقة.</summary>
    Public Sub AddReportField(panel As FlowLayoutPanel, caption As String, editor As Control)
        ' Adding the caption right before its editor keeps each pair together in the flow order,
        ' and its top margin of 8 against the editor's 4 lowers the caption to line up with the
        ' editor's text.
        Dim lbl As New Label() With {
            .Text = caption, .AutoSize = True, .Margin = New Padding(10, 8, 2, 4),
            .Font = New Font("Tahoma", 9.5F, FontStyle.Bold)}
        ' Any margin the caller set on the editor is replaced here.
        editor.Margin = New Padding(2, 4, 6, 4)
        panel.Controls.Add(lbl)
        panel.Controls.Add(editor)
    End Sub

    ''' <summary>عنوان التقرير.</summary>
    Public Function NewReportTitle(text As String) As Label
        Return New Label() With {
            .Text = text, .Dock = DockStyle.Top, .Height = 44,
            .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font("Tahoma", 15.0!, FontStyle.Bold),
            .BackColor = Color.FromArgb(40, 70, 70), .ForeColor = Color.White}
    End Function

    ''' <summary>جدول التقرير للقراءة فقط بترويسة ملوّنة.</summary>
    Public Function NewReportGrid() As DataGridView
        ' FullRowSelect, MultiSelect and EnableWithoutHeaderText let users copy several whole rows
        ' without a header line; EnableHeadersVisualStyles must be False or the header colours
        ' below are ignored.
        Dim g As New DataGridView() With {
            .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False, .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = True, .BackgroundColor = Color.White, .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText,
            .EnableHeadersVisualStyles = False, .ColumnHeadersHeight = 34, .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing}
        g.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(70, 130, 180)
        g.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        g.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9.5F, FontStyle.Bold)
        g.RowTemplate.Height = 26
        Return g
    End Function

    ''' <summary>
    ''' Columns are not sortable, so rows keep the order the caller added them in. A non-empty
    ''' numberFormat (for example "N2") centres the values and makes PrintReportGrid treat the
    ''' column as numeric; an empty string leaves it as a text column.
    ''' </summary>
    Public Sub AddReportColumn(grid As DataGridView, name As String, header As String, width As Integer, numberFormat As String)
        Dim col As New DataGridViewTextBoxColumn() With {
            .Name = name, .HeaderText = header, .Width = width, .SortMode = DataGridViewColumnSortMode.NotSortable}
        If numberFormat <> "" Then
            col.DefaultCellStyle.Format = numberFormat
            col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If
        grid.Columns.Add(col)
    End Sub

    Public Sub MarkTotalsRow(row As DataGridViewRow)
        ' The Tag is what PrintReportGrid checks to bold the row on paper; the font and back
        ' colour only affect the screen.
        row.Tag = TotalsRowTag
        row.DefaultCellStyle.Font = New Font("Tahoma", 9.5F, FontStyle.Bold)
        row.DefaultCellStyle.BackColor = Color.FromArgb(255, 248, 220)
    End Sub

    ''' <summary>
    ''' يعبّئ كومبو المكان (مستودع واحد أو «كل المستودعات») ويضيف نطاق الفرع،
    ''' ويُرجع مجموعة المستودعات المسموح بها ضمن نطاق الفرع.
    ''' </summary>
    Public Function LoadReportPlaces(combo As ComboBox, connectionString As String) As HashSet(Of Integer)
        ' The selection is set only after both helpers have filled the combo, to the entry whose
        ' value is 0; the returned set comes from the branch-scope helper unchanged.
        WarehouseHelper.LoadWarehousesIntoFilterCombo(combo, connectionString, "")
        Dim allowed = BranchScopeHelper.AddBranchScopeToWarehouseCombo(combo, connectionString)
        combo.SelectedValue = 0
        Return allowed
    End Function

    ''' <summary>معرّف المستودع المختار عندما يشمل النطاق كل الفروع، وإلا فارغ.</summary>
    Public Function GetReportHqWarehouseId(combo As ComboBox, scope As BranchScopeHelper.BranchScope) As Integer?
        ' Only the head-office scope uses the combo selection; every other scope returns Nothing.
        If scope.Kind <> BranchScopeHelper.BranchScopeKind.HqOnly Then Return Nothing
        Return WarehouseHelper.GetSelectedWarehouseId(combo)
    End Function

    ''' <summary>SELECT expression للشركة المنتجة (Companies_Vendor.Name عبر Product.ProducerCompanyID)
    ''' مع تهيئة JOIN حسب وجود البنية بالفعل.</summary>
    Public Function ProducerCompanySql(cn As SqlConnection, ByRef joinSql As String) As String
        ' Cleared first so the caller gets no join whenever the structure check fails.
        joinSql = ""
        ' COL_LENGTH gives NULL when the table or column is missing, so all three columns must
        ' exist before the join is used. ExecuteScalar needs cn to be open already.
        Using chk As New SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.Companies_Vendor','ID') IS NOT NULL AND COL_LENGTH('dbo.Companies_Vendor','Name') IS NOT NULL AND COL_LENGTH('dbo.Product','ProducerCompanyID') IS NOT NULL THEN 1 ELSE 0 END", cn)
            If CInt(chk.ExecuteScalar()) = 1 Then
                ' The join and the returned expression both assume the caller's query aliases
                ' dbo.Product as p.
                joinSql = " LEFT JOIN dbo.Companies_Vendor cv ON cv.ID = p.ProducerCompanyID "
                Return "RTRIM(ISNULL(cv.Name, N''))"
            End If
        End Using
        ' An empty literal keeps the selected column in the caller's query even when the join is
        ' not available.
        Return "N''"
    End Function

    ''' <summary>
    ''' Reads the company row with the lowest ID over its own connection built from cs. Any failure
    ''' returns "", so printing goes on without a company line.
    ''' </summary>
    Public Function ReadReportCompanyName() As String
        Try
            Using con As New SqlConnection(cs)
                Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL(CompanyName,N'')) FROM dbo.Company ORDER BY ID", con)
                    con.Open()
                    Return Convert.ToString(cmd.ExecuteScalar())
                End Using
            End Using
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' A snapshot of the grid taken before printing. Headers, Widths and IsText are parallel arrays
    ''' indexed by printed column, BoldRows holds indexes into Rows, and Index and Page carry the
    ''' paging position between PrintPage calls.
    ''' </summary>
    Private Class GridPrintJob
        Public Title As String = "", SubTitle As String = "", CompanyName As String = ""
        Public Headers() As String
        Public Widths() As Single
        Public IsText() As Boolean
        Public Rows As New List(Of String())
        Public BoldRows As New HashSet(Of Integer)
        Public Index As Integer = 0, Page As Integer = 0
    End Class

    ''' <summary>
    ''' معاينة قبل الطباعة لتقارير الموردين/المشتريات/الفواتير الموحّدة. الأعمدة المرئية
    ''' فقط بعناوينها وترتيبها المرئي. الإجماليات (صفّ Tag=TOTALS) تُطبع بخط غليظ.
    ''' </summary>
    Public Sub PrintReportGrid(owner As Form, grid As DataGridView, title As String, subTitle As String)
        ' With no rows no preview is opened.
        If grid Is Nothing OrElse grid.Rows.Count = 0 Then Return
        ' Only visible columns, in their on-screen display order, so the printout matches what the
        ' user sees whatever the Columns collection order is.
        Dim cols As List(Of DataGridViewColumn) = grid.Columns.Cast(Of DataGridViewColumn)() _
            .Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
        Dim job As New GridPrintJob With {
            .Title = title, .SubTitle = subTitle, .CompanyName = ReadReportCompanyName(),
            .Headers = cols.Select(Function(c) c.HeaderText).ToArray(),
            .Widths = cols.Select(Function(c) CSng(Math.Max(30, c.Width))).ToArray(),
            .IsText = cols.Select(Function(c) String.IsNullOrEmpty(c.DefaultCellStyle.Format)).ToArray()}
        For Each row As DataGridViewRow In grid.Rows
            ' The index is taken before the add, so it equals this row's position in job.Rows.
            If TypeOf row.Tag Is String AndAlso CStr(row.Tag) = TotalsRowTag Then job.BoldRows.Add(job.Rows.Count)
            ' FormattedValue prints numbers with the column's display format; cells are read by
            ' collection Index, while cols is ordered by display order.
            job.Rows.Add(cols.Select(Function(c) Convert.ToString(row.Cells(c.Index).FormattedValue)).ToArray())
        Next
        Try
            Using doc As New Printing.PrintDocument()
                doc.DocumentName = title
                Try
                    ' Any failure while looking up the saved printer is swallowed and the default
                    ' printer stays. The saved name is used only if it is an installed printer.
                    Dim want = CompanySettingsHelper.GetPersistedReportPrinterName()
                    If want <> "" AndAlso Printing.PrinterSettings.InstalledPrinters.Cast(Of String)().Contains(want) Then
                        doc.PrinterSettings.PrinterName = want
                    End If
                Catch
                End Try
                Dim paper As Printing.PaperSize = Nothing
                Try
                    paper = doc.PrinterSettings.PaperSizes.Cast(Of Printing.PaperSize)().FirstOrDefault(Function(p) p.Kind = Printing.PaperKind.A4)
                Catch
                End Try
                ' Falls back to a custom A4 of 827 by 1169 hundredths of an inch when the printer
                ' reports no A4 size.
                doc.DefaultPageSettings.PaperSize = If(paper, New Printing.PaperSize("A4", 827, 1169))
                ' Nine or more columns switch to landscape.
                doc.DefaultPageSettings.Landscape = cols.Count > 8
                doc.DefaultPageSettings.Margins = New Printing.Margins(30, 30, 30, 30)
                AddHandler doc.BeginPrint, Sub(s, e)
                                               ' The preview renders the document, and printing
                                               ' from the preview runs it again; without this reset
                                               ' the second run would start at the last row and
                                               ' print nothing.
                                               job.Index = 0 : job.Page = 0
                                           End Sub
                AddHandler doc.PrintPage, Sub(s, e) DrawGridPage(job, e)
                Using dlg As New PrintPreviewDialog() With {
                    .Document = doc, .UseAntiAlias = True, .WindowState = FormWindowState.Maximized,
                    .Text = "معاينة الطباعة — " & title}
                    dlg.ShowDialog(owner)
                End Using
            End Using
        Catch ex As Exception
            ' Printing errors are reported to the user, not rethrown.
            MessageBox.Show("تعذرت الطباعة: " & ex.Message, title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub DrawGridPage(job As GridPrintJob, e As PrintPageEventArgs)
        job.Page += 1
        Dim bounds = e.MarginBounds
        ' Scales the column widths to fill the margin width; for example widths summing to 500 on
        ' a 767-wide page give a scale of about 1.53, so each column grows in proportion.
        Dim scale As Single = bounds.Width / job.Widths.Sum()
        Dim g = e.Graphics
        Using titleFont As New Font("Tahoma", 14.0F, FontStyle.Bold), subFont As New Font("Tahoma", 9.0F, FontStyle.Bold), smallFont As New Font("Tahoma", 7.0F),
              cellFont As New Font("Tahoma", 7.5F), boldFont As New Font("Tahoma", 7.5F, FontStyle.Bold), headerFont As New Font("Tahoma", 8.0F, FontStyle.Bold),
              format As New StringFormat() With {.FormatFlags = StringFormatFlags.DirectionRightToLeft Or StringFormatFlags.NoWrap, .Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter},
              wrapFormat As New StringFormat() With {.FormatFlags = StringFormatFlags.DirectionRightToLeft, .Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center},
              textFormat As New StringFormat() With {.FormatFlags = StringFormatFlags.DirectionRightToLeft Or StringFormatFlags.NoWrap, .Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter},
              plainLeft As New StringFormat() With {.FormatFlags = StringFormatFlags.NoWrap, .Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter},
              numberFormatC As New StringFormat() With {.FormatFlags = StringFormatFlags.NoWrap, .Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center},
              gridPen As New Pen(Color.Black, 0.6F), headerFill As New SolidBrush(Color.FromArgb(225, 225, 225)), boldFill As New SolidBrush(Color.FromArgb(245, 245, 245))

            ' The heading band takes 18 + 28 + 24 = 70 units; the company name (right-aligned,
            ' right-to-left) and the print time (left) share the first line.
            Dim y As Single = bounds.Top
            g.DrawString(job.CompanyName, subFont, Brushes.Black, New RectangleF(bounds.Left, y, bounds.Width, 18), textFormat)
            g.DrawString(DateTime.Now.ToString("yyyy/MM/dd HH:mm"), smallFont, Brushes.Black, New RectangleF(bounds.Left, y, 150, 18), plainLeft)
            y += 18
            g.DrawString(job.Title, titleFont, Brushes.Black, New RectangleF(bounds.Left, y, bounds.Width, 26), format)
            y += 28
            g.DrawString(job.SubTitle, subFont, Brushes.Black, New RectangleF(bounds.Left, y, bounds.Width, 18), format)
            y += 24

            ' The lambda moves the shared y down by each row's height. x starts at the right edge
            ' and moves left, so the first column prints on the right. Header rows are 30 high and
            ' wrap, body rows are 18.
            Dim drawRow = Sub(cells() As String, isHeader As Boolean, isBold As Boolean)
                              Dim x As Single = bounds.Right
                              Dim h As Single = If(isHeader, 30, 18)
                              For c As Integer = 0 To job.Headers.Length - 1
                                  Dim w As Single = job.Widths(c) * scale
                                  Dim cellRect As New RectangleF(x - w, y, w, h)
                                  If isHeader Then
                                      g.FillRectangle(headerFill, cellRect)
                                  ElseIf isBold Then
                                      g.FillRectangle(boldFill, cellRect)
                                  End If
                                  g.DrawRectangle(gridPen, cellRect.X, cellRect.Y, cellRect.Width, cellRect.Height)
                                  Dim inner As New RectangleF(cellRect.X + 2, cellRect.Y, cellRect.Width - 4, cellRect.Height)
                                  ' Guards against a null cell string.
                                  Dim txt = If(cells(c), "")
                                  Dim f = If(isHeader, headerFont, If(isBold, boldFont, cellFont))
                                  If isHeader Then
                                      g.DrawString(txt, f, Brushes.Black, inner, wrapFormat)
                                  ElseIf Not job.IsText(c) Then
                                      g.DrawString(txt, f, Brushes.Black, inner, numberFormatC)
                                  Else
                                      ' Text holding any character in the Arabic block U+0600 to
                                      ' U+06FF is drawn right-to-left and right-aligned; other
                                      ' text is left-aligned.
                                      Dim hasArabic As Boolean = txt.Any(Function(ch) ch >= ChrW(&H600) AndAlso ch <= ChrW(&H6FF))
                                      g.DrawString(txt, f, Brushes.Black, inner, If(hasArabic, textFormat, plainLeft))
                                  End If
                                  x -= w
                              Next
                              y += h
                          End Sub
            ' The header row is repeated at the top of every page.
            drawRow(job.Headers, True, False)

            ' Keeps 20 units for the page number. On the fallback portrait A4 the bounds run from
            ' 30 to 1139, rows start at 130 and footerTop is 1119, so 54 rows fit per page.
            Dim footerTop As Single = bounds.Bottom - 20
            While job.Index < job.Rows.Count AndAlso (y + 18) <= footerTop
                drawRow(job.Rows(job.Index), False, job.BoldRows.Contains(job.Index))
                job.Index += 1
            End While
            g.DrawString("صفحة " & job.Page.ToString(), smallFont, Brushes.Black, New RectangleF(bounds.Left, bounds.Bottom - 14, bounds.Width, 14), format)
            ' Asks for another page while rows remain; the job's Index carries on from where this
            ' page stopped.
            e.HasMorePages = job.Index < job.Rows.Count
        End Using
    End Sub

End Module

' Loads price-change lists from a paged JSON source into a grid, and reads, exports and saves a
' locally stored Aumet catalog kept in an SQLite file under AumetRoot(). The Codna browse walks
' day by day from the newest date back through the chosen period. It fetches each day page by page
' through the caller's delegate and fills Codna_rows alongside the grid by row index. The Aumet
' methods share the aumetLoading and aumetCancellation flags as a busy guard. They read control
' values on the UI thread, run the database work through Task.Run, and check IsDisposed before
' touching controls again. Paging state lives in aumetOffset, which LoadSavedAumet resets before
' BrowseAumet reads it.
Imports System.Data.SqlClient  'importing sqlclient library
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports WeifenLuo.WinFormsUI.Docking
Imports System.IO
Imports ClosedXML.Excel
Imports ClosedXML
Partial Public Class frmNewItemsAndPrices
    Inherits DockContent
    ''' <summary>
    ''' Builds a fresh 12-column string table of price changes for the selected period and hands it
    ''' to ShowCodnaTable. fetchPage receives the day as yyyy-MM-dd and a 1-based page number, and
    ''' must return an object with a data array and a total count.
    ''' </summary>
    Private Async Function BrowseCodnaChanges(fetchPage As Func(Of String, Integer, Task(Of JObject))) As Task
        Dim culture = CultureInfo.InvariantCulture
        Dim periodTo = Date.Today
        ' اختيار الفترة: لحد النهاردة | امبارح | آخر 7 أيام | آخر 30 يوم | أو تاريخ مخصّص
        Dim periodFrom As Date
        ' Indexes 0 to 3 give fixed periods ending today, except index 1, which is yesterday
        ' alone. Any other index takes the two date pickers. For index 2, today minus 6 through
        ' today is seven days inclusive.
        Select Case codnaPeriod.SelectedIndex
            Case 0 : periodFrom = Date.Today
            Case 1 : periodFrom = Date.Today.AddDays(-1) : periodTo = periodFrom
            Case 2 : periodFrom = Date.Today.AddDays(-6)
            Case 3 : periodFrom = Date.Today.AddDays(-29)
            Case Else
                periodFrom = codnaDate.Value.Date : periodTo = codnaDateTo.Value.Date
                ' A custom range is normalized: reversed picks are swapped, the end is clamped to
                ' today, and the span is capped at 62 days inclusive. For example, a 90-day pick
                ' keeps only the last 62 days ending at periodTo and writes the new start back to
                ' codnaDate.
                If periodTo < periodFrom Then
                    Dim swapTemp = periodFrom : periodFrom = periodTo : periodTo = swapTemp
                End If
                If periodTo > Date.Today Then periodTo = Date.Today
                ' If both picks lie in the future, clamping the end leaves the start after it, so
                ' the start is pulled to the end and a single day is read.
                If periodFrom > periodTo Then periodFrom = periodTo
                If (periodTo - periodFrom).TotalDays + 1 > 62 Then periodFrom = periodTo.AddDays(-61) : codnaDate.Value = periodFrom
        End Select
        Dim grid As New DataTable
        Dim columnNames = {"كود", "تاريخ التغيير", "الصنف", "التصنيف", "الكود الدولي", "الشركة", "سعر الجمهور قبل", "سعر الجمهور بعد", "التغيير %", "سعر الصيدلية قبل", "سعر الصيدلية بعد", "المخازن"}
        For Each columnName In columnNames
            grid.Columns.Add(columnName, GetType(String))
        Next
        ' The rise and fall counters span every fetched day, and hugeDay records that at least one
        ' day hit the per-day page cap.
        Dim priceRises As Integer = 0, priceFalls As Integer = 0, hugeDay As Boolean = False
        ' استرجاع يوم يوم: JSONScripts بيتعمل منه فهرس باليوم فقط، فالتواريخ الفارغة تتجاهل ولازم ننتقل لكل يوم
        Dim changeDay As Date = periodTo
        ' Walks backward from periodTo to periodFrom inclusive, so the newest changes come first
        ' in the grid.
        While changeDay >= periodFrom
            Dim sinceText = changeDay.ToString("yyyy-MM-dd", culture)
            Dim pageNumber As Integer = 1
            Do
                codnaStatus.Text = "جاري قراءة تغييرات " & changeDay.ToString("dd/MM/yyyy", culture) & " من كودنا درج... (" & grid.Rows.Count.ToString("N0") & " صنف لحد دلوقتي)"
                Dim response = Await fetchPage(sinceText, pageNumber)
                ' The form can be closed while the fetch is awaited, so this stops before any
                ' control is touched.
                If Me.IsDisposed Then Exit Function
                Dim rows = CType(response("data"), JArray)
                For Each rowToken As JObject In rows
                    Dim oldValue, newValue As Decimal
                    ' Rises and falls are counted only when both prices parse; rows with
                    ' unparsable prices are still listed.
                    If Decimal.TryParse(CodnaText(rowToken, "old_price"), NumberStyles.Any, culture, oldValue) AndAlso Decimal.TryParse(CodnaText(rowToken, "new_price"), NumberStyles.Any, culture, newValue) Then
                        If newValue > oldValue Then priceRises += 1 Else If newValue < oldValue Then priceFalls += 1
                    End If
                    ' Codna_rows is keyed by the index the row is about to get in grid, so it must
                    ' be written before Rows.Add. It keeps the product id and the two-line name
                    ' for that row.
                    Codna_rows(grid.Rows.Count) = New JObject From {{"id", CodnaText(rowToken, "product_id")}, {"name", TwoLines(CodnaText(rowToken, "name_ar"), CodnaText(rowToken, "name_en"))}}
                    grid.Rows.Add(CodnaText(rowToken, "product_id"), changeDay.ToString("dd/MM/yyyy", culture), TwoLines(CodnaText(rowToken, "name_ar"), CodnaText(rowToken, "name_en")), CodnaText(rowToken, "category"), CodnaText(rowToken, "barcode"), CodnaText(rowToken, "manufacturer"), Money(rowToken, "old_price"), Money(rowToken, "new_price"), CodnaText(rowToken, "pct"), Money(rowToken, "pharmacy_old"), Money(rowToken, "pharmacy_new"), CodnaText(rowToken, "distributors"))
                Next
                Dim matching As Integer = CInt(response("total"))
                ' Paging assumes 100 rows per page. With a total of 250, pages 1 and 2 continue
                ' (100 and 200 are below 250) and page 3 stops (300 >= 250). An empty page also
                ' stops the loop, even if the total is never reached.
                If rows.Count = 0 OrElse pageNumber * 100 >= matching Then Exit Do
                ' اليوم فيه تغييرات كتير: بنعرض أول صفحات لحد سقف معين ثم ننتقل ليوم أقدم
                If pageNumber >= CodnaMaxPagesPerDay Then hugeDay = True : Exit Do
                pageNumber += 1
            Loop
            changeDay = changeDay.AddDays(-1)
        End While
        ShowCodnaTable(grid)
        ' The whole period already sits in one table, so the tab's own paging is reset and both
        ' paging buttons are disabled.
        codnaPage = 1 : codnaPrevious.Enabled = False : codnaNext.Enabled = False
        Dim rangeText = If(periodFrom = periodTo, periodFrom.ToString("dd/MM/yyyy", culture), "من " & periodFrom.ToString("dd/MM/yyyy", culture) & " إلى " & periodTo.ToString("dd/MM/yyyy", culture))
        codnaStatus.Text = "كودنا درج | تغييرات " & rangeText & " | إجمالي " & grid.Rows.Count.ToString("N0") & " | زيادة " & priceRises.ToString("N0") & " · نقص " & priceFalls.ToString("N0") & If(hugeDay, " | يوم أو أكتر فيه تغييرات كتير واتعرض أول " & 5000.ToString("N0") & " منها بس", "") & " | دبل كليك على صنف يعرض عروض المخازن بتاعته."
    End Function
    Private Async Sub ExportAumetExcel(sender As Object, e As EventArgs)
        ' Ignored while aumetLoading is set or aumetCancellation exists, and for tabs past index
        ' 2, which BrowseAumet also refuses.
        If aumetLoading OrElse aumetCancellation IsNot Nothing OrElse aumetTabs.SelectedIndex > 2 Then Exit Sub
        ' Control values are read here on the UI thread because the export itself runs on a pool
        ' thread.
        Dim tab = aumetTabs.SelectedIndex
        Dim countryId = Convert.ToInt32(aumetCountry.Value)
        Dim search = aumetSearch.Text.Trim
        Dim databasePath = IO.Path.Combine(AumetRoot(), "aumet-catalog.sqlite")
        Using saveDialog As New SaveFileDialog
            saveDialog.Filter = "Excel Workbook|*.xlsx"
            saveDialog.FileName = "Aumet-" & countryId & ".xlsx"
            If saveDialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Dim savePath = saveDialog.FileName
            Dim displayedProducts As DataTable = Nothing
            ' For the products tab only, Clone passes the displayed table's column layout without
            ' its rows; other tabs pass Nothing.
            If tab = 0 Then displayedProducts = aumetProducts.Clone
            ' Set only after the dialog returns OK, so cancelling the dialog never enters the busy
            ' state; Finally always clears it.
            aumetLoading = True : aumetImport.Enabled = False
            Try
                aumetStatus.Text = "جاري تصدير كل نتائج البحث في التبويب..."
                Await Task.Run(Sub() ExportAumetExcelDb(databasePath, tab, countryId, search, displayedProducts, savePath))
                If Not Me.IsDisposed Then aumetStatus.Text = "تم تصدير كل نتائج البحث إلى Excel."
            Catch ex As Exception
                If Not Me.IsDisposed Then aumetStatus.Text = "تعذر التصدير: " & ex.Message
            Finally
                aumetLoading = False
                If Not Me.IsDisposed Then aumetImport.Enabled = True
            End Try
        End Using
    End Sub
    Private Async Sub LoadSavedAumet(sender As Object, e As EventArgs)
        If aumetLoading OrElse aumetCancellation IsNot Nothing Then Exit Sub
        ' A new load starts at the first page, because BrowseAumet takes aumetOffset as the start
        ' of the page it reads.
        aumetOffset = 0
        Await BrowseAumet()
    End Sub
    Private Async Function BrowseAumet() As Task
        If aumetTabs.SelectedIndex > 2 Then Exit Function
        ' Every input that could change the query is disabled until Finally. Next and Previous are
        ' re-enabled only from a successful page result, so after an error they stay off.
        aumetLoading = True : aumetImport.Enabled = False : aumetCountry.Enabled = False : aumetSearch.Enabled = False : aumetTabs.Enabled = False : aumetNext.Enabled = False : aumetPrevious.Enabled = False
        Dim countryId = Convert.ToInt32(aumetCountry.Value)
        Dim tab = aumetTabs.SelectedIndex
        Dim search = aumetSearch.Text.Trim
        Dim offset = aumetOffset
        Dim databasePath = IO.Path.Combine(AumetRoot(), "aumet-catalog.sqlite")
        Try
            aumetStatus.Text = "جاري قراءة الصفحة من SQLite..."
            Dim root As JObject = Await Task.Run(Function() BrowseAumetDb(databasePath, countryId, tab, search, offset))
            If Me.IsDisposed Then Exit Function
            ' The tables are cleared only after the read succeeds, so a failed read leaves the
            ' previous page on screen.
            For Each tableItem As DataTable In {aumetProducts, aumetOffers, aumetDistributors}
                tableItem.Clear()
            Next
            aumetRaw.Clear()
            Dim records = CType(root("records"), JArray)
            For Each item In records
                Dim data = item("data")
                Dim id = CStr(item("id"))
                ' Tab 1 hands each record to DisplayAumetPage, wrapped as a one-item data array
                ' with its observed time. Tab 0 fills product rows, and the remaining tab fills
                ' distributor rows. LoadDataRow with True accepts the row, updating a row with the
                ' same key if the table has a primary key.
                If tab = 1 Then
                    DisplayAumetPage(New JObject From {{"data", New JArray(data.DeepClone)}, {"codna_collected_at", item("observed")}})
                ElseIf tab = 0 Then
                    aumetProducts.LoadDataRow({id, AumetText(data, "label.name"), AumetText(data, "manufacturer_name")}, True)
                    FillAumetProduct(aumetProducts, id, data, TryCast(item("priceOffer"), JObject))
                    AddAllAumetFields(aumetProducts, id, data)
                Else
                    aumetDistributors.LoadDataRow({id, AumetText(data, "name")}, True)
                    AddAllAumetFields(aumetDistributors, id, data)
                End If
            Next
            aumetNext.Enabled = CBool(root("hasMore"))
            aumetPrevious.Enabled = offset > 0
            ' The page number comes from the offset: an offset of 100 with a page size of 50 gives
            ' 100 \ 50 + 1 = 3.
            aumetStatus.Text = If(tab = 1, "الأحدث حسب تحديث أوميت أولًا؛ غير المؤرخ في النهاية | ", "") & "صفحة العرض " & offset \ aumetPageSize + 1 & " | النتائج: " & records.Count & " | البحث في كل بيانات الدولة المحفوظة"
        Catch ex As Exception
            If Not Me.IsDisposed Then aumetStatus.Text = "تعذر قراءة الصفحة من SQLite: " & ex.Message
        Finally
            aumetLoading = False
            If Not Me.IsDisposed Then
                aumetImport.Enabled = True : aumetCountry.Enabled = True : aumetSearch.Enabled = True : aumetTabs.Enabled = True
            End If
        End Try
    End Function
    ''' <summary>
    ''' Reads the country on the UI thread, then runs the save off it. It adds element 0 of the
    ''' returned counts to aumetNewCount and element 1 to aumetChangedCount.
    ''' </summary>
    Private Async Function SaveAumetChanges(root As JObject, catalogMode As Boolean) As Task
        Dim databasePath = IO.Path.Combine(AumetRoot(), "aumet-catalog.sqlite")
        Dim countryId = Convert.ToInt32(aumetCountry.Value)
        Dim changeCounts = Await Task.Run(Function() SaveAumetChangesDb(root, catalogMode, databasePath, countryId))
        aumetNewCount += changeCounts(0) : aumetChangedCount += changeCounts(1)
    End Function
End Class

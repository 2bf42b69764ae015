' Loads catalogue data from the online service into this form's browse tab: a category list once,
' then one page of products, offers or other records, built into a string-only DataTable and
' passed to ShowCodnaTable. BrowseCodna blocks re-entry with codnaBusy and resolves catalogue
' access from the connection string, reconnecting once through RefreshCodnaLink if needed. It
' loads categories on first use, then reads the page through the fetcher object's FetchPageAsync.
' The "changes" kind goes to BrowseCodnaChanges instead. Codna_rows links grid row indexes to
' product id and name for product pages.
Option Strict Off

Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Net.Http
Imports ClosedXML.Excel
Imports CrystalDecisions.CrystalReports.Engine
Imports Codna.ErpTls.Runtime
Imports Newtonsoft.Json.Linq
Imports Sales_and_Inventory_System.Theme

Partial Public Class frmNewItemsAndPrices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private Async Function LoadCodnaCategories(access As FenvizoCatalogAccess) As Task
        ' The empty Catch leaves codnaCategoriesLoaded False on any failure, so the next
        ' BrowseCodna call tries loading again.
        Try
            Dim json = Await access.Fetch("categories", "", 1, "", "", "")
            ' The form may have closed while the request was awaited, so its controls are not
            ' touched after that.
            If Me.IsDisposed Then Exit Function
            codnaCategory.BeginUpdate()
            codnaCategory.Items.Clear()
            codnaCategory.Items.Add(New CodnaCategoryItem("كل التصنيفات", ""))
            For Each cat As JObject In DirectCast(json("data"), JArray)
                ' Top-level categories get a marker prefix and subcategories get leading spaces.
                ' Each entry's Value is the filter later passed to the fetcher.
                codnaCategory.Items.Add(New CodnaCategoryItem($"■ كل {CodnaText(cat, "name")} ({CodnaText(cat, "count")})", CodnaText(cat, "value")))
                For Each sub1 As JObject In DirectCast(cat("subs"), JArray)
                    codnaCategory.Items.Add(New CodnaCategoryItem($"      {CodnaText(sub1, "name")} ({CodnaText(sub1, "count")})", CodnaText(sub1, "value")))
                Next
            Next
            ' Index 0 is the entry with an empty value, so browsing starts without a category
            ' filter.
            codnaCategory.SelectedIndex = 0
            codnaCategory.EndUpdate()
            codnaCategoriesLoaded = True
        Catch
        End Try
    End Function

    ''' <summary>
    ''' page is 1-based, as the Previous button logic below shows.
    ''' </summary>
    Private Async Function BrowseCodna(page As Integer) As Task
        ' A second call made while a read is running is dropped rather than queued.
        If codnaBusy Then Exit Function
        codnaBusy = True
        codnaToolbar.Enabled = False
        Dim kind As String = CodnaKinds(codnaKind.SelectedIndex)
        Dim q As String = codnaSearch.Text.Trim()
        Dim itemQ As String = codnaProduct.Text.Trim()
        Dim distQ As String = codnaDistributor.Text.Trim()
        ' Control values and the connection string are read here, before any await. Later code
        ' works from these copies even if the user edits the toolbar meanwhile.
        Dim activeCs As String = cs
        codnaStatus.Text = "جاري القراءة من كودنا درج..."
        Try
            Dim access = Await Task.Run(Function() ModCS.ResolveCodnaCatalogAccess(activeCs))
            If access Is Nothing Then
                Dim reconnected = Await RefreshCodnaLink(False)
                ' The lookup is retried with the current cs rather than activeCs, so a connection
                ' string changed by the reconnect is used.
                If reconnected Then access = Await Task.Run(Function() ModCS.ResolveCodnaCatalogAccess(cs))
            End If
            ' The exception carries the status text, so the Catch shows that text again instead of
            ' the generic internet message.
            If access Is Nothing Then Throw New InvalidOperationException(codnaStatus.Text)
            If Not codnaCategoriesLoaded Then Await LoadCodnaCategories(access)
            ' The old row mapping is cleared first; only product pages fill it again.
            Codna_rows.Clear()
            Dim categoryValue As String = If(TryCast(codnaCategory.SelectedItem, CodnaCategoryItem)?.Value, "")
            Dim fetcher As New acc With {.jqm = New accScope With {.jqb = activeCs, .jqc = kind, .jqd = itemQ, .jqe = distQ, .jqf = Me}, .jqk = access, .jql = categoryValue}
            Dim fetchMain As Func(Of String, Integer, Task(Of JObject)) = AddressOf fetcher.FetchPageAsync
            If kind = "changes" Then
                Await BrowseCodnaChanges(fetchMain)
                Return
            End If
            ' The returned JSON must hold a "data" array and a "total" count.
            Dim json = Await fetchMain(q, page)
            If Me.IsDisposed Then Exit Function
            Dim t As New DataTable
            Dim heads As String() = If(kind = "products", {"كود", "الصنف", "التصنيف", "الكود الدولي", "سعر الجمهور", "سعر الجمهور السابق", "أقل سعر صيدلية", "عدد العروض", "الشركة", "المادة الفعالة"},
                If(kind = "offers",
                {"كود العرض", "الصنف", "الكود الدولي", "المخزن", "سعر الجمهور", "سعر الصيدلية", "الخصم %", "الكمية", "آخر رصد", "كود الصنف", "كود المخزن"},
                {"كود المخزن", "اسم المخزن", "مدينة", "عنوان", "هاتف"}))
            For Each header In heads
                t.Columns.Add(header, GetType(String))
            Next
            For Each item As JObject In DirectCast(json("data"), JArray)
                Select Case kind
                    Case "products"
                        ' The mapping key is taken before Rows.Add, so t.Rows.Count equals the new
                        ' row's index: the first product is key 0.
                        Codna_rows(t.Rows.Count) = New JObject From {{"id", CodnaText(item, "product_id")}, {"name", TwoLines(CodnaText(item, "name_ar"), CodnaText(item, "name_en"))}}
                        t.Rows.Add(CodnaText(item, "product_id"), TwoLines(CodnaText(item, "name_ar"), CodnaText(item, "name_en")), CategoryText(item), CodnaText(item, "barcode"), Money(item, "selling_price"), Money(item, "previous_selling_price"), Money(item, "min_supplier_price"), CodnaText(item, "offers_count"), CodnaText(item, "manufacturer"), CodnaText(item, "ingredients"))
                    Case "offers"
                        Dim attributes = item("attributes")
                        Dim priceDrop As String = ""
                        Dim unitDrop As Decimal, bestDrop As Decimal
                        ' The discount percentage is filled only when both prices parse,
                        ' unit_price is above zero and best_price is lower. For example, unit 30
                        ' and best 25 give 5*100/30 = 16.666…, rounded to "16.7".
                        If Decimal.TryParse(CodnaText(attributes, "unit_price"), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, unitDrop) AndAlso Decimal.TryParse(CodnaText(attributes, "best_price"), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, bestDrop) AndAlso unitDrop > 0 AndAlso bestDrop < unitDrop Then priceDrop = Math.Round(((unitDrop - bestDrop) * 100D / unitDrop), 1).ToString(System.Globalization.CultureInfo.InvariantCulture)
                        Dim seen As String = CodnaText(item, "last_seen_at")
                        Dim seenTime As DateTime
                        ' The timestamp is read as UTC and shown in local time. A value that fails
                        ' to parse is shown unchanged.
                        If DateTime.TryParse(seen, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal Or System.Globalization.DateTimeStyles.AssumeUniversal, seenTime) Then seen = seenTime.ToLocalTime().ToString("yyyy-MM-dd HH:mm")
                        t.Rows.Add(CodnaText(item, "id"), TwoLines(CodnaText(item, "name_ar"), CodnaText(item, "name_en")), CodnaText(item, "barcode"), TwoLines(CodnaText(item, "distributor_name"), ""), Money(attributes, "unit_price"), Money(attributes, "best_price"), priceDrop, CodnaText(attributes, "stock"), seen, CodnaText(item, "product_id"), CodnaText(item, "distributor_id"))
                    Case Else
                        Dim attributes = item("attributes")
                        t.Rows.Add(CodnaText(item, "id"), CodnaText(item, "name"), CodnaText(attributes, "city_name"), CodnaText(attributes, "address"), CodnaText(attributes, "phone"))
                End Select
            Next
            ShowCodnaTable(t)
            codnaPage = page
            Dim total As Integer = CInt(json("total"))
            codnaPrevious.Enabled = page > 1
            ' Pages hold 100 rows. With a total of 250, page 2 enables Next (200 < 250) and page 3
            ' does not (300). The 100L makes the product a Long.
            codnaNext.Enabled = page * 100L < total
            Dim hint As String = If(kind = "products", " | دبل كليك على صنف يعرض عروض المخازن بتاعته.", If(kind = "offers", " | سعر الصيدلية = بعد خصم المخزن.", ""))
            codnaStatus.Text = "كودنا درج | صفحة " & page & " | إجمالي " & total.ToString("N0") & hint
        Catch ex As Exception
            ' An InvalidOperationException shows its own message; any other error shows the
            ' generic connection message.
            If Not Me.IsDisposed Then codnaStatus.Text = If(TypeOf ex Is InvalidOperationException, ex.Message, "تعذر تحميل بيانات كودنا درج. تحقق من الإنترنت.")
        Finally
            ' This runs on every exit, including the early Return from the changes branch, so the
            ' toolbar is always enabled again.
            codnaBusy = False
            If Not Me.IsDisposed Then codnaToolbar.Enabled = True
        End Try
    End Function

End Class

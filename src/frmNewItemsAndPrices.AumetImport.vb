' Downloads the marketplace product catalog, or distributor prices and offers, page by page for
' the chosen country and page range, and passes each page to SaveAumetChanges. The form fields
' aumetCancellation and aumetLoading keep a second import from starting while one runs. The
' Finally block clears aumetCancellation and re-enables the controls. The two small handlers below
' move through saved results 100 at a time, and periodBusy blocks them while a load is running.
Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json.Linq

Partial Public Class frmNewItemsAndPrices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private Async Sub ImportAumet(sender As Object, e As EventArgs)
        ' A non-null cancellation source means an import is already running, so a second click
        ' returns at once.
        If aumetCancellation IsNot Nothing OrElse aumetLoading Then Return
        If CDec(aumetEnd.Value) < CDec(aumetStart.Value) Then
            aumetStatus.Text = "صفحة النهاية يجب ألا تقل عن البداية."
            Return
        End If
        ' The button that raised the event picks the mode. The catalog mode adds
        ' group_by=product_id to the request and changes the labels.
        Dim catalogOperation As Boolean = sender Is aumetCatalogButton
        Dim operationName As String = If(catalogOperation, "كتالوج الأصناف", "أسعار وخصومات الموزعين")
        Dim unitName As String = If(catalogOperation, "صنف", "عرض")
        aumetCancellation = New Threading.CancellationTokenSource()
        Dim cancellationToken = aumetCancellation.Token
        aumetImport.Enabled = False
        aumetCatalogButton.Enabled = False
        aumetCatalogButton.Text = If(catalogOperation, "جاري تحميل كتالوج الأصناف...", "تحميل / تحديث كتالوج الأصناف")
        aumetImport.Text = If(catalogOperation, "تحميل / تحديث أسعار الموزعين", "جاري تحميل أسعار الموزعين...")
        aumetStart.Enabled = False
        aumetEnd.Enabled = False
        aumetDelay.Enabled = False
        aumetCountry.Enabled = False
        ' These counters are reset here and logged after each page is saved, so the log shows the
        ' values they hold at that moment.
        aumetNewCount = 0
        aumetChangedCount = 0

        Try
            cancellationToken.ThrowIfCancellationRequested()
            Dim settings = AumetOnlineOrderService.LoadSettings()
            Dim baseUri As Uri = Nothing
            ' The base URL must be absolute, use https, point at the expected host and use the
            ' default port. Otherwise an InvalidDataException is thrown, and its message is shown
            ' as is.
            If Not (Uri.TryCreate(settings.BaseUrl, UriKind.Absolute, baseUri) AndAlso
                    baseUri.Scheme = "https" AndAlso baseUri.Host = "marketplace.aumet.com" AndAlso
                    baseUri.IsDefaultPort) Then Throw New InvalidDataException("عنوان أوميت في الإعدادات غير صالح.")
            If String.IsNullOrWhiteSpace(settings.Mobile) OrElse String.IsNullOrWhiteSpace(settings.Password) Then
                Throw New InvalidDataException("أكمل رقم الهاتف وكلمة المرور في إعدادات أوميت بجوار البرنامج.")
            End If
            aumetStatus.Text = operationName & " — جاري تسجيل الدخول..."
            Dim token As String
            ' Any login failure becomes one InvalidOperationException, so the user sees a fixed
            ' message and not the details of the failure.
            Try
                token = Await AumetOnlineOrderService.LoginAsync(settings)
            Catch
                Throw New InvalidOperationException("تعذر تسجيل الدخول. تحقق من إعدادات أوميت والاتصال.")
            End Try
            cancellationToken.ThrowIfCancellationRequested()
            Directory.CreateDirectory(AumetFolder())
            ' Redirects are not followed. A 3xx reply is not a success code, so the check after
            ' the request stops the import.
            Using handler As New HttpClientHandler With {.AllowAutoRedirect = False}
                ' A request slower than 60 seconds is cancelled and lands in the
                ' OperationCanceledException handler, which is why that message also mentions a
                ' timeout.
                Using client As New HttpClient(handler) With {.Timeout = TimeSpan.FromSeconds(60)}
                    client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", token)
                    client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                    aumetLogs.AppendText((If(catalogOperation, "تحميل كتالوج الأصناف مجمعًا حسب ProductId؛ الحفظ في جدول الأصناف فقط.", "تحميل أسعار الموزعين؛ عرض المحفوظ مرتب بآخر تحديث لدى أوميت. ترتيب الجلب من السيرفر غير مؤكد.")) & Environment.NewLine)
                    Dim endPage = Convert.ToInt32(aumetEnd.Value), startPage = Convert.ToInt32(aumetStart.Value), effectiveEnd = endPage, totalPages = 0, collectedRecords As Long = 0, previousPageTokens As String = Nothing, collectedPages = 0, progressWatch = Stopwatch.StartNew()
                    aumetProgress.Value = 0
                    aumetProgress.Style = ProgressBarStyle.Marquee
                    aumetProgressText.Text = "جاري معرفة إجمالي الصفحات من أوميت..."
                    Dim page = Convert.ToInt32(aumetStart.Value)
                    Dim delayMilliseconds = Convert.ToInt32(aumetDelay.Value)
                    ' effectiveEnd can shrink while the loop runs, either to the server's page
                    ' count or to the first empty page.
                    While page <= effectiveEnd
                        cancellationToken.ThrowIfCancellationRequested()
                        aumetStatus.Text = operationName & " — جاري استيراد صفحة " & page.ToString() & " (المطلوب 1000 " & unitName & ")"
                        Using response = Await client.GetAsync("https://marketplace.aumet.com/api/products?country_id=" & Convert.ToInt32(aumetCountry.Value).ToString(Globalization.CultureInfo.InvariantCulture) & If(catalogOperation, "&group_by=product_id", "") & "&result_per_page=1000&page=" & page.ToString(Globalization.CultureInfo.InvariantCulture), cancellationToken)
                            Dim statusCode = CInt(response.StatusCode)
                            ' 401/403 and 429 get their own messages, since retrying at once will
                            ' not help. Any other non-success code reports the raw status.
                            Select Case statusCode
                                Case 401, 403
                                    Throw New InvalidOperationException("توقف الاستيراد: الحساب غير مصرح له أو انتهت الجلسة.")
                                Case 429
                                    Throw New InvalidOperationException("توقف الاستيراد بسبب حد الطلبات. انتظر قبل إعادة المحاولة وزد الفاصل.")
                            End Select
                            If Not response.IsSuccessStatusCode Then Throw New InvalidOperationException("توقف الاستيراد: HTTP " & statusCode.ToString())
                            Dim raw = Await response.Content.ReadAsStringAsync()
                            Dim payload = JObject.Parse(raw)
                            cancellationToken.ThrowIfCancellationRequested()
                            Dim items = TryCast(payload("data"), JArray)
                            If items Is Nothing Then Throw New InvalidDataException("استجابة أوميت لا تحتوي قائمة عروض.")
                            ' The page is fingerprinted as its item ids, sorted in ordinal order
                            ' and joined with commas. If the ids match the previous page, the
                            ' server returned the same page again, and the import stops. Empty
                            ' pages are left out of this check.
                            Dim currentPageTokens = String.Join(",", items.Select(Function(item) AumetText(item, "id")).OrderBy(Function(value) value, StringComparer.Ordinal))
                            If items.Count > 0 AndAlso currentPageTokens = previousPageTokens Then Throw New InvalidOperationException("توقف الاستيراد: أوميت كرر الصفحة السابقة. المحفوظ سليم.")
                            previousPageTokens = currentPageTokens
                            ' Each saved payload is stamped with the UTC time it was collected, in
                            ' round-trip format.
                            payload("fenvizo_collected_at") = DateTime.UtcNow.ToString("o")
                            Await SaveAumetChanges(payload, catalogOperation)
                            Dim receivedCount = CType(payload("data"), JArray).Count
                            aumetStatus.Text = operationName & " — صفحة " & page.ToString() & ": رجع " & receivedCount & " " & unitName & " (المطلوب 1000)"
                            aumetLogs.AppendText(DateTime.Now.ToString("g") & " — " & operationName & " | صفحة " & page.ToString() & " | المطلوب: 1000 | المستلم: " & receivedCount & " | جديد: " & aumetNewCount & " | متغير: " & aumetChangedCount & Environment.NewLine)
                            Dim pagePerPage As Integer
                            Dim pageCount As Integer
                            ' The server's page count is used only when it reports per_page as
                            ' exactly 1000. Otherwise numPages may describe a different page size.
                            Dim pageSizeConfirmed = Integer.TryParse(AumetText(payload, "additional.pagination.per_page"), pagePerPage) AndAlso pagePerPage = 1000
                            If pageSizeConfirmed AndAlso
                               Integer.TryParse(AumetText(payload, "additional.numPages"), pageCount) AndAlso pageCount > 0 Then
                                ' For example, with a range of 1–50 and a server that reports 12
                                ' pages, the loop stops after page 12.
                                totalPages = pageCount : effectiveEnd = Math.Min(endPage, pageCount)
                            End If
                            collectedPages += 1 : collectedRecords += receivedCount
                            ' An empty page marks the end of the data. effectiveEnd is set to this
                            ' page so the progress figures add up, and the loop then exits.
                            Dim catalogPageWasEmpty = receivedCount = 0 : If catalogPageWasEmpty Then effectiveEnd = page
                            ' For example, start 3, effectiveEnd 12 and 4 pages collected give 10
                            ' estimated pages, 6 remaining and 40%.
                            Dim estimatedPages = Math.Max(1, effectiveEnd - startPage + 1), remainingPages = Math.Max(0, estimatedPages - collectedPages)
                            Dim percent = Math.Min(100D, collectedPages * 100D / estimatedPages)
                            ' The bar value is ten times the percent, so 40.0% becomes 400.
                            aumetProgress.Style = ProgressBarStyle.Continuous : aumetProgress.Value = Convert.ToInt32(percent * 10D)
                            If totalPages = 0 AndAlso Not catalogPageWasEmpty Then aumetProgress.Style = ProgressBarStyle.Marquee
                            Dim remaining = "جاري التقدير"
                            If remainingPages = 0 Then
                                remaining = "0 دقيقة"
                            ElseIf collectedPages >= 3 Then
                                ' The average time per page so far, plus one delay, is multiplied
                                ' by the pages left. For example, 90 s elapsed, a 2000 ms delay, 3
                                ' pages done and 6 left give (90+2)/3×6 ≈ 184 s, which shows as 0
                                ' hours 3 minutes.
                                Dim estimatedSeconds = (progressWatch.Elapsed.TotalSeconds + delayMilliseconds / 1000.0) / collectedPages * remainingPages
                                Dim projectedDuration = TimeSpan.FromSeconds(estimatedSeconds)
                                remaining = Math.Floor(projectedDuration.TotalHours).ToString("0") & " ساعة " & projectedDuration.Minutes & " دقيقة تقريبًا"
                            End If
                            ' Without a confirmed page count, the percent and time left mean
                            ' nothing, so the marquee style and this text replace them.
                            If totalPages = 0 AndAlso Not catalogPageWasEmpty Then remaining = "غير متاح لاختلاف بيانات الصفحات"
                            Dim knownPageCount = If(totalPages > 0, totalPages.ToString(), "غير مؤكد من أوميت")
                            aumetProgressText.Text = "إجمالي صفحات أوميت: " & knownPageCount & " | النطاق: " & startPage & "–" & effectiveEnd & " | المكتمل: " & collectedPages & "/" & estimatedPages & " (" & percent.ToString("0.0") & "%) | المتبقي: " & remaining & " | " & unitName & " مستلم: " & collectedRecords
                            If totalPages = 0 AndAlso Not catalogPageWasEmpty Then aumetProgressText.Text = "مكتمل: " & collectedPages & " صفحة | آخر صفحة: " & page & " | " & unitName & " مستلم: " & collectedRecords & " | الإجمالي والنسبة والوقت غير متاحين: بيانات ترقيم أوميت غير متوافقة مع حجم الطلب"
                            If collectedPages = 1 Then aumetLogs.AppendText(aumetProgressText.Text & Environment.NewLine)
                            If catalogPageWasEmpty Then Exit While
                        End Using
                        page += 1
                        ' The delay runs only between pages and can be cancelled. A cancellation
                        ' here goes through the OperationCanceledException path.
                        If page <= effectiveEnd Then Await Task.Delay(delayMilliseconds, cancellationToken)
                    End While
                    aumetStatus.Text = "اكتمل " & operationName & ". اضغط عرض المحفوظ لتحديث صفحة العرض."
                End Using
            End Using
        Catch ex As OperationCanceledException
            ' The form may have closed during an await, so controls are touched only if it is
            ' still alive.
            If Not IsDisposed Then aumetStatus.Text = "توقف الاستيراد أو انتهت مهلة الاتصال. الصفحات المكتملة محفوظة."
        Catch ex As Exception
            If Not IsDisposed Then
                ' Only InvalidOperationException and InvalidDataException, which carry messages
                ' made above, are shown as is. Any other exception gets a general message.
                Dim safeMessage = If(TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is InvalidDataException, ex.Message, "تعذر إكمال الاستيراد. تحقق من الاتصال وصلاحية البيانات وإمكانية حفظ الملفات.")
                aumetStatus.Text = safeMessage : aumetLogs.AppendText(safeMessage & Environment.NewLine)
            End If
        Finally
            ' Clearing the source lets the guard at the top of ImportAumet allow a new import.
            aumetCancellation.Dispose()
            aumetCancellation = Nothing
            If Not IsDisposed Then
                aumetProgress.Style = ProgressBarStyle.Continuous
                aumetCatalogButton.Enabled = True
                aumetCatalogButton.Text = "تحميل / تحديث كتالوج الأصناف"
                aumetImport.Text = "تحميل / تحديث أسعار الموزعين"
                aumetStart.Enabled = True
                aumetEnd.Enabled = True
                aumetDelay.Enabled = True
                aumetImport.Enabled = True
                aumetCountry.Enabled = True
            End If
        End Try
    End Sub

    Private Async Sub aumetBack_Click()
        ' The click is ignored while a period load is in progress.
        If periodBusy Then Return
        ' Back resets to the first block of 100 and does not step back one block.
        periodOffset = 0
        Await LoadAumetPeriod()
    End Sub

    Private Async Sub aumetNext_Click()
        If periodBusy Then Return
        ' The offset moves forward by 100 each time. No upper bound is checked here.
        periodOffset += 100
        Await LoadAumetPeriod()
    End Sub
End Class

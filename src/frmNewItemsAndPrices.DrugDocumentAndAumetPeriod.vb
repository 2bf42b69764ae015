' Tracks whether the embedded WebView2 page has loaded, and loads or exports saved price
' comparisons for a chosen date range. The two WebView2 handlers compare each event's navigation
' id with drugNavigationId, so a result from an older navigation is dropped. Both handlers update
' drugOpened and the status label. LoadAumetPeriod and ExportPeriodReport share the periodBusy and
' aumetLoading flags and will not start while either flag is set or aumetCancellation exists. Each
' one reads its inputs from the controls on the UI thread, runs the catalog work through Task.Run,
' and updates the controls after the await.
Imports System.IO
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports Newtonsoft.Json.Linq

Partial Public Class frmNewItemsAndPrices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Runs a script in the page that checks the protocol, the host, that parsing has finished and
    ''' that a visible input exists. ExecuteScriptAsync returns JSON, so a true result arrives as
    ''' the text "true". Any exception gives False.
    ''' </summary>
    Private Async Function IsDrugDocumentLoadedAsync(navigationId As ULong) As Task(Of Boolean)
        Try
            If IsDisposed OrElse drugView.CoreWebView2 Is Nothing Then Return False
            Dim status = Await drugView.ExecuteScriptAsync(
                "location.protocol === 'https:' && location.hostname === 'drugeye.pharorg.com' && " &
                "document.readyState !== 'loading' && !!document.querySelector('input:not([type=hidden])')")
            ' These checks are repeated after the await because the form may have closed, or a
            ' newer navigation may have started, while the script ran.
            Return Not IsDisposed AndAlso navigationId = drugNavigationId AndAlso status = "true"
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This handler can mark the page as opened before navigation completes. It never sets
    ''' drugOpened to False.
    ''' </summary>
    Private Async Sub DrugDocumentLoaded(sender As Object, e As CoreWebView2DOMContentLoadedEventArgs)
        If Await IsDrugDocumentLoadedAsync(e.NavigationId) Then
            drugOpened = True
            lblDrugStatus.Text = "Drug Eye"
        End If
    End Sub

    Private Async Sub DrugNavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        If IsDisposed OrElse e.NavigationId <> drugNavigationId Then Exit Sub
        Dim succeeded = e.IsSuccess
        ' A navigation reported as failed still counts as a success if the document check passes.
        If Not succeeded Then succeeded = Await IsDrugDocumentLoadedAsync(e.NavigationId)
        ' Checked again because a new navigation may have begun during the awaited script.
        If IsDisposed OrElse e.NavigationId <> drugNavigationId Then Exit Sub
        drugOpened = succeeded
        If succeeded Then
            lblDrugStatus.Text = "Drug Eye"
        ElseIf e.WebErrorStatus = CoreWebView2WebErrorStatus.CertificateCommonNameIsIncorrect OrElse
                e.WebErrorStatus = CoreWebView2WebErrorStatus.CertificateExpired OrElse
                e.WebErrorStatus = CoreWebView2WebErrorStatus.CertificateIsInvalid Then
            lblDrugStatus.Text = "تعذر فتح الموقع بسبب مشكلة في شهادة أمان الموقع."
        Else
            lblDrugStatus.Text = "تعذر تحميل Drug Eye. تحقق من الاتصال ثم اضغط إعادة تحميل."
        End If
    End Sub

    Private Async Function LoadAumetPeriod() As Task
        ' This guard stops a load from overlapping another load or an export.
        If periodBusy OrElse aumetLoading OrElse aumetCancellation IsNot Nothing Then Exit Function
        If periodUntil.Value.Date < periodFrom.Value.Date Then
            periodStatus.Text = "تاريخ النهاية يجب ألا يسبق البداية."
            Exit Function
        End If
        periodBusy = True
        aumetLoading = True
        periodToolbar.Enabled = False
        aumetCountry.Enabled = False
        Dim countryId = Convert.ToInt32(aumetCountry.Value)
        Dim fromUtc = CairoUtc(periodFrom.Value.Date)
        ' The until date is inclusive. Adding one day makes the upper bound the start of the
        ' following day, so a from date and until date on the same day give a full 24-hour span.
        Dim untilUtc = CairoUtc(periodUntil.Value.Date.AddDays(1))
        Dim query = periodSearch.Text.Trim()
        Dim changedOnly = periodChangedOnly.Checked
        ' The offset is copied so that a later change to periodOffset cannot alter the page being
        ' fetched.
        Dim pageOffset = periodOffset
        Dim catalog = Path.Combine(AumetRoot(), "aumet-catalog.sqlite")
        Try
            periodStatus.Text = "جاري مقارنة الأسعار المحفوظة..."
            Dim result = Await Task.Run(Function() LoadAumetPeriodPage(countryId, fromUtc, untilUtc, catalog, query, changedOnly, pageOffset))
            ' The table is built off the UI thread. Only the DataSource assignment and the column
            ' setup run on the form.
            Dim page = Await Task.Run(Function() AumetPeriodTable(result))
            If IsDisposed Then Exit Function
            periodGrid.DataSource = page
            For Each column As DataGridViewColumn In periodGrid.Columns
                ' The first three columns are wider, and empty cells show a dash.
                column.Width = If(column.Index < 3, 170, 140)
                column.DefaultCellStyle.NullValue = "—"
                If column.ValueType Is GetType(Decimal) Then column.DefaultCellStyle.Format = "0.##"
            Next
            periodGrid.Columns(0).Frozen = True
            ' The result must contain a hasMore entry, and that entry alone enables the next
            ' button.
            periodNext.Enabled = CBool(result("hasMore"))
            periodPrevious.Enabled = pageOffset > 0
            ' The page number assumes 100 rows per page, so an offset of 200 shows page 3.
            periodStatus.Text = If(page.Rows.Count = 0 AndAlso changedOnly, "لا توجد تغييرات سعر رقمية مسجلة في الفترة؛ ألغِ اختيار المتغير فقط لعرض المرصود. ", "") &
                "صفحة " & (pageOffset \ 100 + 1) & " | " & page.Rows.Count & " صنف | " &
                "الأفضل للمخزون الموجب فقط؛ السعر والخصم معلنان وقد يرتبطان بشروط. " &
                "المقارنة الحالية لآخر عروض محفوظة؛ التغييرات بتاريخ الرصد بالقاهرة."
        Catch ex As Exception
            If Not IsDisposed Then periodStatus.Text = "تعذر عرض الفترة: " & ex.Message
        Finally
            ' The flags are cleared even when the work fails. The controls are touched only while
            ' the form is still alive.
            periodBusy = False
            aumetLoading = False
            If Not IsDisposed Then
                periodToolbar.Enabled = True
                aumetCountry.Enabled = True
            End If
        End Try
    End Function

    Private Async Sub ExportPeriodReport(sender As Object, e As EventArgs)
        ' Uses the same guard and the same date check as LoadAumetPeriod.
        If periodBusy OrElse aumetLoading OrElse aumetCancellation IsNot Nothing Then Exit Sub
        If periodUntil.Value.Date < periodFrom.Value.Date Then
            periodStatus.Text = "تاريخ النهاية يجب ألا يسبق البداية."
            Exit Sub
        End If
        Using dialog As New SaveFileDialog With {.Filter = "Excel|*.xlsx", .FileName = "Aumet-Price-Changes.xlsx"}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Dim filePath = dialog.FileName
            Dim countryId = Convert.ToInt32(aumetCountry.Value)
            Dim fromUtc = CairoUtc(periodFrom.Value.Date)
            Dim untilUtc = CairoUtc(periodUntil.Value.Date.AddDays(1))
            Dim query = periodSearch.Text.Trim()
            Dim changedOnly = periodChangedOnly.Checked
            Dim catalog = Path.Combine(AumetRoot(), "aumet-catalog.sqlite")
            ' The busy state is set only after the dialog is accepted, so cancelling the dialog
            ' leaves everything unchanged.
            periodBusy = True
            aumetLoading = True
            periodToolbar.Enabled = False
            Try
                periodStatus.Text = "جاري تصدير كل صفحات التقرير..."
                ' The export is not given periodOffset, so it covers every result rather than only
                ' the current page.
                Await Task.Run(Sub() SaveAumetPeriodExcel(filePath, countryId, fromUtc, untilUtc, catalog, query, changedOnly))
                If Not IsDisposed Then periodStatus.Text = "تم تصدير كل نتائج التقرير إلى Excel."
            Catch ex As Exception
                If Not IsDisposed Then periodStatus.Text = "تعذر التصدير: " & ex.Message
            Finally
                periodBusy = False
                aumetLoading = False
                If Not IsDisposed Then periodToolbar.Enabled = True
            End Try
        End Using
    End Sub

End Class

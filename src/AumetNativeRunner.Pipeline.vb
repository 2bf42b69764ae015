Imports System.Threading
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class AumetNativeRunner

    ''' <summary>Match every live item: a saved link (confirmed, auto or excluded) wins, then a
    ''' decision already made in this session, then the online search.</summary>
    Private Shared Async Function MatchAllAsync(client As AumetNativeClient, ct As CancellationToken) As System.Threading.Tasks.Task
        ' The shared items are copied to a list so the loop walks a fixed sequence and can report
        ' its position out of list.Count.
        Dim list = items.Values.ToList()
        Dim saved As New Dictionary(Of Integer, AumetMatchResult)
        ' If the saved links cannot be loaded, the failure is ignored and saved stays empty, so
        ' every item falls through to the session cache or the online search.
        Try
            saved = AumetProductMapStore.Load(list.Select(Function(i) i.Product.ProductId))
        Catch
        End Try
        For index = 0 To list.Count - 1
            ct.ThrowIfCancellationRequested()
            Dim item = list(index)
            Report("مطابقة الأصناف", index, list.Count, "مطابقة: " & item.DisplayName)
            Dim key = AumetMatchEngine.ItemKey(item.DisplayName, item.Product.Barcode)
            Dim match As AumetMatchResult = Nothing
            ' A saved link is used only when it is usable or marked excluded. An excluded product
            ' therefore never reaches the online search, and links in any other state are matched
            ' again.
            If saved.TryGetValue(item.Product.ProductId, match) AndAlso (match.IsUsable OrElse match.State = "excluded") Then
                item.Match = match
            ElseIf key <> "" AndAlso matchCache.TryGetValue(key, match) Then
                item.Match = match
            Else
                item.Match = Await MatchOneAsync(client, item, ct)
                ' The result is cached whatever its state, so a second item with the same key
                ' reuses it without another search.
                If key <> "" Then matchCache(key) = item.Match
            End If
        Next
    End Function

    ''' <summary>Fetch the offers of every matched product once, plan each item's purchase, and
    ''' read the distributors' minimum orders and the cart. Prices need the pharmacy and its
    ''' coverage area, learnt from the marketplace page.</summary>
    Private Shared Async Function PriceAllAsync(client As AumetNativeClient, ct As CancellationToken) As System.Threading.Tasks.Task
        Dim s = AumetWebSession.Load()
        ' Without the pharmacy and coverage area, pricing stops here, and the matches made earlier
        ' stay on the items.
        If Not s.IsReadyForPrices Then
            Report("خطأ", 0, 0, "الأصناف اتطابقت بس مفيش أسعار: افتح أوميت من شاشة الأصناف والأسعار ودوس ""تعرّف على صيدليتي"".", False, True)
            Return
        End If
        Dim priced = items.Values.Where(Function(i) i.Match IsNot Nothing AndAlso i.Match.IsUsable).ToList()
        ' Distinct fetches each product's offers once, even when several items matched the same
        ' product.
        Dim productIds = priced.Select(Function(i) i.Match.ProductId).Distinct().ToList()
        Dim offers As New Dictionary(Of String, List(Of JObject))(StringComparer.Ordinal)
        Dim errors As New Dictionary(Of String, String)(StringComparer.Ordinal)
        For index = 0 To productIds.Count - 1
            ct.ThrowIfCancellationRequested()
            Report("جلب الأسعار", index, productIds.Count, "جلب عروض الموزعين…")
            Try
                offers(productIds(index)) = Await client.OffersAsync(productIds(index), s.PharmacyId, s.CoverageArea, ct)
            Catch ex As AumetNativeException
                errors(productIds(index)) = ex.Message
            End Try
        Next
        For Each item In priced
            ApplyOffers(item, offers, errors)
        Next
        minOrders = Await client.MinOrdersAsync(s.PharmacyId, ct)
        ' The cart is read only when a cart ID is known. The minimum orders are read either way.
        If s.CartId > 0 Then ApplyCart(Await client.CartOffersAsync(s.CartId, ct))
        ' The total counts all items, unmatched ones included, so "5 of 8" can mean that 3 items
        ' were never matched.
        Report("خلص", productIds.Count, productIds.Count,
               $"اتسعّر {priced.Where(Function(i) i.Plan IsNot Nothing AndAlso i.Plan.Lines.Count > 0).Count()} صنف من {items.Count}.", False)
    End Function

    ''' <summary>Put the priced plan lines of the given codes in the pharmacy's marketplace cart,
    ''' then re-read the cart. The per-line outcome goes to the bridge as a cart status, so the
    ''' order is recorded like one added by the browser tool.</summary>
    Public Shared Async Function AddToCartAsync(codes As List(Of String)) As System.Threading.Tasks.Task
        ' A call made while another run is in progress returns without any report.
        If IsRunning Then Return
        Dim s = AumetWebSession.Load()
        If Not s.IsReadyForPrices OrElse s.CartId <= 0 Then
            Report("خطأ", 0, 0, "مفيش كارت أوميت معروف: افتح أوميت من شاشة الأصناف والأسعار ودوس ""تعرّف على صيدليتي"".", False, True)
            Return
        End If
        ' Codes with no item or with an empty plan are dropped, and Distinct removes repeated
        ' items so no line is added twice.
        Dim list = codes.Select(Function(c) ItemFor(c)).Where(Function(i) i IsNot Nothing AndAlso i.Plan IsNot Nothing AndAlso i.Plan.Lines.Count > 0).Distinct().ToList()
        Dim status As New JArray
        ' The token source lives in the shared cts field for this run. The Finally block disposes
        ' it and sets the field back to Nothing.
        cts = New CancellationTokenSource() : Dim ct = cts.Token
        Try
            Using client = Await AumetNativeClient.ConnectAsync(ct)
                For index = 0 To list.Count - 1
                    Dim item = list(index)
                    Report("الإضافة للكارت", index, list.Count, item.DisplayName)
                    For Each ln In item.Plan.Lines
                        ' Cancellation is checked before each line. Lines already added stay in
                        ' the cart and in status.
                        ct.ThrowIfCancellationRequested()
                        Dim state = "تمت الإضافة"
                        Try
                            Await client.AddToCartAsync(s.CartId, s.PharmacyId, ln.Offer.OfferId, ln.Qty, ct)
                        Catch ex As AumetNativeException
                            state = ex.Message
                        End Try
                        status.Add(New JObject From {
                            {"code", item.Code}, {"status", state}, {"qty", ln.Qty}, {"distributor", ln.Offer.Distributor},
                            {"price", ln.Offer.Price}, {"discount", ln.Offer.Discount}})
                    Next
                Next
                ApplyCart(Await client.CartOffersAsync(s.CartId, ct))
            End Using
            ' Only lines whose status is still the success text are counted as added.
            Report("خلص", list.Count, list.Count, $"اتضاف {status.Where(Function(x) CStr(x("status")) = "تمت الإضافة").Count()} سطر لكارت أوميت. أكّد الشراء من صفحة الكارت.", False)
        Catch ex As OperationCanceledException
            Report("اتوقف", 0, 0, "اتوقفت الإضافة للكارت.", False)
        Catch ex As AumetNativeException
            Report("خطأ", 0, 0, ex.Message, False, True)
        Catch ex As Exception
            Report("خطأ", 0, 0, "حصل خطأ: " & ex.Message, False, True)
        Finally
            ' Results are published on every exit path. The cart status is sent only when at least
            ' one line was attempted, so runs cut short by cancellation or an error are still
            ' recorded.
            cts.Dispose() : cts = Nothing
            PublishResults()
            If status.Count > 0 Then FenvizoAumetBridge.PublishLocalCartStatus(New JObject From {{"items", status}})
        End Try
    End Function

End Class

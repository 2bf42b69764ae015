' Runs a batch of pharmacy products through connect, match, price and cart stages against a remote
' catalogue, keeping one run item per product code in shared static dictionaries. RunAsync
' rebuilds the items, opens a single client and awaits MatchAllAsync and then PriceAllAsync. Every
' exit path, including cancellation and errors, ends in PublishResults, which turns the items into
' a JSON array for FenvizoAumetBridge. The cancellation source also serves as the running flag:
' RunAsync and ConfirmMatchAsync return early while it is set, and each resets it in Finally.
' CandidatesFor, SearchCandidatesAsync and ConfirmMatchAsync let a user inspect and override a
' single item's match.
Imports System.Threading
Imports Newtonsoft.Json.Linq

''' <summary>
''' Orchestrates the native Aumet pipeline — no browser. Owns the live items for
''' the Aumet surface, drives connect → match → price → add-to-cart with progress
''' events, and publishes results to FenvizoAumetBridge.LocalResults so the existing
''' grid reader keeps working unchanged.
''' </summary>
Partial Public NotInheritable Class AumetNativeRunner

    ''' <summary>
    ''' Raised synchronously from Report on whatever thread calls it; handlers receive the same
    ''' instance that LastProgress returns.
    ''' </summary>
    Public Shared Event ProgressChanged(progress As AumetRunProgress)

    ''' <summary>
    ''' Set only while RunAsync or ConfirmMatchAsync has work in flight. IsRunning reads it, Cancel
    ''' signals it, and both methods dispose it and set it back to Nothing in Finally.
    ''' </summary>
    Private Shared cts As CancellationTokenSource
    ''' <summary>
    ''' Keys are trimmed on insert, and lookups trim and ignore case, so codes that differ only in
    ''' case or surrounding spaces share one item; a later product with the same code overwrites the
    ''' earlier one.
    ''' </summary>
    Private Shared ReadOnly items As New Dictionary(Of String, AumetRunItem)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Keyed by AumetMatchEngine.ItemKey of display name and barcode; ConfirmMatchAsync removes an
    ''' item's entry after a manual decision.
    ''' </summary>
    Private Shared ReadOnly matchCache As New Dictionary(Of String, AumetMatchResult)(StringComparer.Ordinal)
    ''' <summary>min-order gate by offer seller id.</summary>
    Private Shared minOrders As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)

    ''' <summary>
    ''' The constructor is private, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared ReadOnly Property IsRunning As Boolean
        Get
            Return cts IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Starts as an object with an empty message, so LastProgress is never Nothing before the first
    ''' report.
    ''' </summary>
    Private Shared lastProgressValue As New AumetRunProgress With {.Message = ""}
    Public Shared ReadOnly Property LastProgress As AumetRunProgress
        Get
            Return lastProgressValue
        End Get
    End Property

    ''' <summary>
    ''' Items that are matched but not yet priced do not count; only a non-Nothing Plan does.
    ''' </summary>
    Public Shared ReadOnly Property HasResults As Boolean
        Get
            Return items.Values.Any(Function(i) i.Plan IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for an unknown code. A Nothing code is treated as empty, and the lookup
    ''' trims it like the keys.
    ''' </summary>
    Public Shared Function ItemFor(code As String) As AumetRunItem
        Dim i As AumetRunItem = Nothing
        items.TryGetValue(If(code, "").Trim(), i)
        Return i
    End Function

    ''' <summary>
    ''' This only signals the token. IsRunning stays True until the running method's Finally resets
    ''' the source.
    ''' </summary>
    Public Shared Sub Cancel()
        If cts IsNot Nothing Then cts.Cancel()
    End Sub

    ''' <summary>
    ''' A new snapshot object is built instead of mutating the old one, so a handler holding an
    ''' earlier progress keeps its values.
    ''' </summary>
    Private Shared Sub Report(stage As String, done As Integer, total As Integer, message As String,
                              Optional running As Boolean = True, Optional isError As Boolean = False)
        lastProgressValue = New AumetRunProgress With {
            .Stage = stage, .Done = done, .Total = total, .Message = message,
            .IsRunning = running, .IsError = isError}
        RaiseEvent ProgressChanged(lastProgressValue)
    End Sub

    ''' <summary>Match one item through the online search pipeline.</summary>
    Private Shared Function MatchOneAsync(client As AumetNativeClient, item As AumetRunItem,
                                          ct As CancellationToken) As System.Threading.Tasks.Task(Of AumetMatchResult)
        ' A linked price of 0 or less is passed as Nothing, so only positive prices reach the
        ' match decision.
        Dim linkedPrice As Decimal? = If(item.Product.Price > 0, CType(item.Product.Price, Decimal?), Nothing)
        Return MatchOnlineAsync(client, item.DisplayName, If(item.Product.ProductNameAr, ""), item.Product.Barcode, linkedPrice, ct)
    End Function

    ''' <summary>Turn the fetched offers of the item's matched product into a purchase
    ''' plan, or record the fetch error for it.</summary>
    Private Shared Sub ApplyOffers(item As AumetRunItem, offers As Dictionary(Of String, List(Of JObject)),
                                   errors As Dictionary(Of String, String))
        Dim list As List(Of JObject) = Nothing
        Dim errMsg As String = Nothing
        ' The lookup uses the matched product id, so item.Match must be set first. An offers entry
        ' wins over an error entry and clears any earlier error; an item found in neither map
        ' keeps its previous plan and error text.
        If offers.TryGetValue(item.Match.ProductId, list) Then
            item.Plan = AumetMatchEngine.PlanPurchase(list, item.Product.RequiredQty, True)
            item.ErrorText = ""
        ElseIf errors.TryGetValue(item.Match.ProductId, errMsg) Then
            item.ErrorText = errMsg
        End If
    End Sub

    ''' <summary>Recompute each live item's InCart from the read cart offers. This is
    ''' the source of truth: a cart line whose offer is in this item's priced plan
    ''' contributes its qty to InCart.</summary>
    Private Shared Sub ApplyCart(byOffer As Dictionary(Of String, Decimal))
        ' Every item is reset to zero first, so an item with no plan, or whose offers are not in
        ' the cart, ends at 0. Example: a plan with offers A and B against a cart of {A: 3, B: 2,
        ' C: 5} gives InCart 5, and an offer shared by two plans counts for both items.
        For Each item In items.Values
            item.InCart = 0D
            If item.Plan Is Nothing Then Continue For
            For Each ln In item.Plan.Lines
                Dim qty As Decimal
                If byOffer.TryGetValue(ln.Offer.OfferId, qty) Then item.InCart += qty
            Next
        Next
    End Sub

    ''' <summary>Project the live items into the bridge's local-results shape so the
    ''' existing grid reader is reused unchanged.</summary>
    Private Shared Sub PublishResults()
        Dim arr As New JArray
        For Each item In items.Values
            Dim m = item.Match
            Dim plan = item.Plan
            ' The lead offer is the plan's first line and supplies the row's seller, prices, stock
            ' and minimum order; qty and total come from the whole plan.
            Dim lead = If(plan IsNot Nothing AndAlso plan.Lines.Count > 0, plan.Lines(0).Offer, Nothing)
            Dim minOrder As Decimal = 0D
            ' A minimum order is reported only when the lead seller has an entry in minOrders;
            ' otherwise the row carries null.
            Dim hasMinOrder As Boolean = lead IsNot Nothing AndAlso minOrders.TryGetValue(lead.SellerId, minOrder)

            ' state machine: Match state + Plan/InCart state, single status value

            Dim status As String = ""
            ' Precedence: error text overrides any plan, then the plan's status label applies,
            ' then a usable but unpriced match gets the not-priced label; in every other case
            ' status stays empty.
            If item.ErrorText <> "" Then
                status = "خطأ"
            ElseIf plan IsNot Nothing Then
                status = AumetMatchEngine.StatusLabel(plan.Status)
            ElseIf m IsNot Nothing AndAlso m.IsUsable Then
                status = "لم يتم التسعير"
            End If
            ' The distributor field shows the plan text when the plan spans more than one line.
            ' The cheapest price is formatted invariantly with at most two decimals, so 12.50
            ' becomes "12.5" and 12 becomes "12".
            arr.Add(New JObject From {
                {"code", item.Code},
                {"matchState", If(m Is Nothing, "pending", m.State)},
                {"matchLabel", If(m Is Nothing, "لم تُطابق", AumetMatchEngine.MatchLabel(m.State))},
                {"aumetName", If(m Is Nothing, "", m.ProductName)},
                {"aumetProductId", If(m IsNot Nothing AndAlso m.ProductId <> "", CType(m.ProductId, JToken), Nothing)},
                {"status", status},
                {"error", item.ErrorText},
                {"distributor", If(plan IsNot Nothing AndAlso plan.Lines.Count > 1, plan.Text, If(lead Is Nothing, "", lead.Distributor))},
                {"sellerId", If(lead Is Nothing, Nothing, lead.SellerId)},
                {"discount", If(lead Is Nothing, CType(Nothing, Decimal?), lead.Discount)},
                {"price", If(lead Is Nothing, CType(Nothing, Decimal?), lead.Price)},
                {"publicPrice", If(lead Is Nothing, CType(Nothing, Decimal?), lead.PublicPrice)},
                {"available", If(lead Is Nothing, CType(Nothing, Integer?), lead.Stock)},
                {"qty", If(plan Is Nothing, CType(Nothing, Integer?), plan.Allocated)},
                {"total", If(plan Is Nothing OrElse plan.Lines.Count = 0, CType(Nothing, Decimal?), plan.Total)},
                {"minOrder", If(hasMinOrder, CType(minOrder, Decimal?), Nothing)},
                {"lines", If(plan Is Nothing, 0, plan.Lines.Count)},
                {"plan", If(plan Is Nothing, "", plan.Text)},
                {"cheapest", If(plan IsNot Nothing AndAlso plan.CheapestAny IsNot Nothing,
                                plan.CheapestAny.Distributor & " · " &
                                CType(plan.CheapestAny.Price, Decimal?).GetValueOrDefault().ToString("0.##", Globalization.CultureInfo.InvariantCulture), "")},
                {"inCart", item.InCart}
            })
        Next
        ' Each call sends the full set of current items, stamped with a round-trip UTC time.
        FenvizoAumetBridge.PublishLocalResults(New JObject From {
            {"version", 1}, {"source", "native"},
            {"at", DateTime.UtcNow.ToString("o", Globalization.CultureInfo.InvariantCulture)},
            {"items", arr}})
    End Sub

    ''' <summary>Deduped candidate pool for the choose-product popup: the diagnostics
    ''' best-guess first (what the pharmacist already saw under Aumet match) then the
    ''' per-item alternatives, dropping the locked/selected one.</summary>
    Public Shared Function CandidatesFor(code As String) As List(Of AumetScoredCandidate)
        ' Returns an empty list, never Nothing, for an unknown or unmatched item. The current
        ' match goes first only when it has a product id, and alternatives with that same id are
        ' left out.
        Dim item = ItemFor(code)
        Dim list As New List(Of AumetScoredCandidate)
        If item Is Nothing OrElse item.Match Is Nothing Then Return list
        If item.Match.ProductId <> "" Then
            list.Add(New AumetScoredCandidate With {.ProductId = item.Match.ProductId,
                .Name = item.Match.ProductName, .Price = item.Match.ProductPrice, .Score = item.Match.Score})
        End If
        list.AddRange(item.Match.Alternatives.Where(Function(a) a.ProductId <> item.Match.ProductId))
        Return list
    End Function

    ''' <summary>Rebuild the batch (restart): the live items are recreated from the
    ''' given products, then matched and priced.</summary>
    Public Shared Async Function RunAsync(products As List(Of AumetBulkOrderProductInfo)) As System.Threading.Tasks.Task
        ' A call made during a run returns at once without touching the items.
        If IsRunning Then Return
        cts = New CancellationTokenSource() : Dim ct = cts.Token
        ' Clearing discards earlier matches, plans and cart counts. Products with blank codes are
        ' skipped, and a repeated code keeps the last product.
        items.Clear()
        For Each p In products
            If Not String.IsNullOrWhiteSpace(p.ProductCode) Then _
                items(p.ProductCode.Trim()) = New AumetRunItem With {.Product = p}
        Next
        ' Results are cleared before connecting, so the grid is empty until Finally publishes the
        ' rebuilt items.
        FenvizoAumetBridge.ClearLocalResults()

        Try
            Report("الدخول لأوميت", 0, 0, "جاري الدخول لأوميت بحساب الصيدلية…")
            ' Both stages share one client, which is disposed before Finally runs; matching
            ' finishes before pricing starts.
            Using client = Await AumetNativeClient.ConnectAsync(ct)
                Await MatchAllAsync(client, ct)
                Await PriceAllAsync(client, ct)
            End Using
        Catch ex As OperationCanceledException
            ' Cancellation ends with a stopped, non-error report; items finished so far are still
            ' published in Finally.
            Report("اتوقف", 0, 0, "اتوقف. النتايج اللي خلصت ظاهرة في الجدول.", False)
        Catch ex As AumetNativeException
            ' The client's own exception message is shown as is; any other exception gets a
            ' generic prefix.
            Report("خطأ", 0, 0, ex.Message, False, True)
        Catch ex As Exception
            Report("خطأ", 0, 0, "حصل خطأ: " & ex.Message, False, True)
        Finally
            ' Resetting cts here clears IsRunning on every exit path, before results are
            ' published.
            cts.Dispose() : cts = Nothing
            PublishResults()
        End Try
    End Function

    ''' <summary>Online match: barcode search first (an auto decision ends it), then
    ''' name queries (plus up to two Arabic-name queries) until a usable result.</summary>
    Public Shared Async Function MatchOnlineAsync(client As AumetNativeClient, name As String, nameAr As String,
                                                  barcodeText As String, price As Decimal?,
                                                  ct As CancellationToken) As System.Threading.Tasks.Task(Of AumetMatchResult)
        Dim pool As New List(Of AumetCandidate)
        Dim barcode = AumetMatchEngine.NormalizeBarcode(barcodeText)
        ' The barcode search runs only when the normalized barcode has at least six characters; an
        ' auto decision from those hits returns at once.
        If barcode.Length >= 6 Then
            pool = Await client.SearchAsync(barcode, ct)
            Dim byBarcode = AumetMatchEngine.DecideMatch(name, barcodeText, price, pool)
            If byBarcode.State = "auto" Then Return byBarcode
        End If
        ' Without an auto barcode decision, the barcode hits stay in the pool, so each name query
        ' adds to them and every decision weighs all hits gathered so far.
        Dim best = AumetMatchEngine.DecideMatch(name, barcodeText, price, pool)
        Dim queries = AumetMatchEngine.NameQueries(name, 80)
        nameAr = If(nameAr, "").Trim()
        ' Arabic-name queries are added only when that name is non-empty and differs from the
        ' display name, and only the first two are used.
        If nameAr <> "" AndAlso nameAr <> name Then queries.AddRange(AumetMatchEngine.NameQueries(nameAr, 80).Take(2))
        For Each q In queries
            Dim hits = Await client.SearchAsync(q, ct)
            pool.AddRange(hits)
            best = AumetMatchEngine.DecideMatch(name, barcodeText, price, pool)
            ' AndAlso binds tighter than OrElse, so the loop stops on an auto decision, or when
            ' this query returned hits and the pooled decision is not "none". Example: a query
            ' with zero hits stops the loop only if the decision is already auto.
            If best.State = "auto" OrElse hits.Count > 0 AndAlso best.State <> "none" Then Exit For
        Next
        ' When the queries run out, the last decision is returned; with no queries at all, it is
        ' the decision over the barcode pool, which may be empty.
        Return best
    End Function

    ''' <summary>Live server search for the choose-product popup: one ProductSearch
    ''' call → scored, deduped candidates — the same trust signals the auto
    ''' matcher uses.</summary>
    Public Shared Async Function SearchCandidatesAsync(code As String, text As String) As System.Threading.Tasks.Task(Of List(Of AumetScoredCandidate))
        ' This opens its own client without cancellation and does not check IsRunning, so it can
        ' run alongside a batch.
        Dim item = ItemFor(code)
        Using client = Await AumetNativeClient.ConnectAsync(CancellationToken.None)
            Dim hits = Await client.SearchAsync(text, CancellationToken.None)
            ' When the code is known, scoring compares against the item's display name rather than
            ' the typed text.
            Dim query = If(item Is Nothing, text, item.DisplayName)
            Dim linkedPrice As Decimal? = If(item IsNot Nothing AndAlso item.Product.Price > 0,
                                             CType(item.Product.Price, Decimal?), Nothing)
            ' Hits are grouped by product id. The first hit supplies name, barcode and price,
            ' while the score is the best similarity in the group; two hits for one id scoring 0.6
            ' and 0.8 give one candidate scored 0.8.
            Dim scored = From g In hits.GroupBy(Function(c) c.ProductId)
                         Let c = g.First()
                         Select New AumetScoredCandidate With {
                             .ProductId = c.ProductId, .Name = c.Name, .Barcode = c.Barcode,
                             .Price = c.Price,
                             .Score = g.Max(Function(x) AumetMatchEngine.NameSimilarity(query, x.Name)),
                             .PriceDiff = AumetMatchEngine.PriceDiff(linkedPrice, c.Price)}
            Return scored.OrderByDescending(Function(c) c.Score).ToList()
        End Using
    End Function

    ''' <summary>User picked a product for a needs_review item (or skipped if Nothing).
    ''' Confirm mode: adopt the candidate and re-price the item only (2-3 requests).</summary>
    Public Shared Async Function ConfirmMatchAsync(code As String, choice As AumetScoredCandidate) As System.Threading.Tasks.Task
        Dim item = ItemFor(code)
        ' Ignored for an unknown code, or while another operation holds the cancellation source.
        If item Is Nothing OrElse IsRunning Then Return
        ' a skip excludes the item: no offer, no repricing, no cart (RSP-022)
        If choice Is Nothing Then
            ' A skip also clears the plan and cart count, so the row shows as excluded with no
            ' offer.
            item.Match = New AumetMatchResult With {.State = "excluded", .Method = "manual"}
            item.Plan = Nothing
            item.InCart = 0D
        Else
            ' A confirmed choice gets score 1. The old plan and error text stay until new offers
            ' arrive.
            item.Match = New AumetMatchResult With {.State = "confirmed", .ProductId = choice.ProductId,
                .ProductName = choice.Name, .ProductPrice = choice.Price, .Score = 1, .Method = "manual"}
        End If
        Try
            If choice Is Nothing Then
                ' The mapping is saved under the linked product id, and a skip is stored with an
                ' empty product id. Save failures are caught and ignored, so the in-memory change
                ' still stands.
                AumetProductMapStore.Save(item.Product.ProductId,
                    New AumetMatchResult With {.State = "excluded", .ProductId = "", .Method = "manual"})
            Else
                AumetProductMapStore.Save(item.Product.ProductId, item.Match)
            End If
        Catch
        End Try
        matchCache.Remove(AumetMatchEngine.ItemKey(item.DisplayName, item.Product.Barcode))
        ' Publishing before repricing shows the new match right away, even if repricing is skipped
        ' or fails.
        PublishResults()
        If choice Is Nothing Then Return
        Dim s = AumetWebSession.Load()
        ' Without a session ready for prices, the item keeps its new match and whatever plan it
        ' already had.
        If Not s.IsReadyForPrices Then Return
        ' Setting cts makes IsRunning true and lets Cancel stop the offer request.
        cts = New CancellationTokenSource()
        Try
            Report("جلب الأسعار", 0, 1, item.DisplayName)
            Using client = Await AumetNativeClient.ConnectAsync(cts.Token)
                Dim offers = Await client.OffersAsync(choice.ProductId, s.PharmacyId, s.CoverageArea, cts.Token)
                Dim byProduct As New Dictionary(Of String, List(Of JObject))(StringComparer.Ordinal)
                ' The offers go into a one-entry map keyed by the chosen id, which equals
                ' item.Match.ProductId, so ApplyOffers finds them. With an empty error map,
                ' failures surface only through the Catch.
                byProduct(choice.ProductId) = offers
                ApplyOffers(item, byProduct, New Dictionary(Of String, String))
            End Using
            Report("خلص", 1, 1, "اتسعّر: " & item.DisplayName, False)
        Catch ex As Exception
            ' Any exception, including cancellation, is reported as an error; Finally still resets
            ' cts and republishes.
            Report("خطأ", 0, 0, ex.Message, False, True)
        Finally
            cts.Dispose() : cts = Nothing
            PublishResults()
        End Try
    End Function

End Class

' Stand-in for the drug catalogue service the program reads at https://drugs.catalog.example (an
' online service that can't be had here). It answers, over HTTPS, the calls of
' FenvizoCatalogAccess: the catalogue (paged, searched, by category), its categories, the
' distributors' offers and the distributors, the price changes of a day, and the join request and
' its status. Everything comes from a JSON data file, which it also keeps: the keys it holds (any
' other X-API-Key gets 401), the join requests, which stay pending until its own admin call
' activates one and gives it a key, and each price change as it is recorded.
'
'   dotnet DrugCatalogueStandIn.dll --data drugcatalogue.json [--address 127.0.0.4] [--port 443] [--cert-out drugcatalogue.pem]
'
' The hosts file points drugs.catalog.example at the address; the certificate for that name is made
' at start and written to --cert-out for the machine to trust. The catalogue's own staff use:
'   POST /admin/join/{request_id}/activate   [{"until":"yyyy-MM-dd"}]   gives the request its key
'   POST /admin/prices   {"product_id":"P7","selling_price":50[,"date":"yyyy-MM-dd"]}   a price change
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.Json.Nodes
Imports System.Web

Module Program
    Private Const HostName As String = "drugs.catalog.example"
    Private ReadOnly Invariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
    Private dataFile As String
    Private data As JsonObject
    Private ReadOnly gate As New Object
    Private ReadOnly Readable As New System.Text.Json.JsonSerializerOptions With {.WriteIndented = True, .Encoder = System.Text.Encodings.Web.JavaScriptEncoder.UnsafeRelaxedJsonEscaping}

    Sub Main(args As String())
        Dim address = "127.0.0.4", port = 443, certOut = "drugcatalogue.pem"
        For i = 0 To args.Length - 2
            Select Case args(i)
                Case "--data" : dataFile = args(i + 1)
                Case "--address" : address = args(i + 1)
                Case "--port" : port = Integer.Parse(args(i + 1))
                Case "--cert-out" : certOut = args(i + 1)
            End Select
        Next
        If dataFile Is Nothing Then
            Console.Error.WriteLine("usage: DrugCatalogueStandIn --data drugcatalogue.json [--address 127.0.0.4] [--port 443] [--cert-out drugcatalogue.pem]")
            Environment.Exit(2)
        End If
        data = JsonNode.Parse(File.ReadAllText(dataFile)).AsObject()
        For Each key In {"keys", "join_requests"}
            If data(key) Is Nothing Then data(key) = New JsonArray()
        Next
        Dim certificate = TlsJsonServer.MakeCertificate(HostName, certOut)
        Dim listener As New TcpListener(IPAddress.Parse(address), port)
        listener.Start()
        Console.WriteLine("Drug catalogue stand-in listening on https://" & HostName & " (" & address & ":" & port & "), certificate in " & Path.GetFullPath(certOut))
        TlsJsonServer.Serve(listener, certificate,
              Function(method, target, headers, body)
                  Dim url As New Uri("https://" & HostName & target)
                  Dim answer As Tuple(Of Integer, JsonObject)
                  SyncLock gate
                      Try
                          answer = Reply(method, url.AbsolutePath, HttpUtility.ParseQueryString(url.Query), headers, body)
                      Catch ex As Exception
                          answer = Fail(400, ex.Message)
                      End Try
                  End SyncLock
                  Return Tuple.Create(answer.Item1, answer.Item2.ToJsonString(Readable))
              End Function)
    End Sub

    Private Function Fail(status As Integer, message As String) As Tuple(Of Integer, JsonObject)
        Return Tuple.Create(status, New JsonObject From {{"error", New JsonObject From {{"message", message}}}})
    End Function

    Private Function Text(node As JsonNode) As String
        Return If(node Is Nothing, "", node.ToString())
    End Function

    Private Function Items(name As String) As IEnumerable(Of JsonObject)
        Return data(name).AsArray().OfType(Of JsonObject)()
    End Function

    ''' <summary>The reply to one call: the join calls need no key, the catalogue calls a key it
    ''' holds that has not run out, and the admin calls are its staff's.</summary>
    Private Function Reply(method As String, path As String, query As Specialized.NameValueCollection, headers As Dictionary(Of String, String), body As String) As Tuple(Of Integer, JsonObject)
        Dim parts = path.Trim("/"c).Split("/"c)
        If method = "POST" AndAlso path = "/api/v1/join" Then Return Join(JsonNode.Parse(body).AsObject())
        If method = "GET" AndAlso path = "/api/v1/join/status" Then
            Dim token = If(headers.ContainsKey("X-Join-Token"), headers("X-Join-Token"), "")
            Dim request = Items("join_requests").FirstOrDefault(Function(r) Text(r("token")) = token)
            If request Is Nothing Then Return Fail(404, "طلب الانضمام غير موجود.")
            If Text(request("status")) <> "active" Then Return Tuple.Create(200, New JsonObject From {{"status", Text(request("status"))}, {"message", "طلبك رقم " & Text(request("request_id")) & " قيد المراجعة."}})
            Dim key = Items("keys").First(Function(k) Text(k("key")) = Text(request("api_key")))
            Return Tuple.Create(200, New JsonObject From {{"status", "active"}, {"api_key", Text(key("key"))}, {"until", Text(key("until"))}, {"database_id", Text(request("database_id"))}})
        End If
        If method = "POST" AndAlso parts.Length = 4 AndAlso parts(0) = "admin" AndAlso parts(1) = "join" AndAlso parts(3) = "activate" Then
            Return Activate(parts(2), If(body = "", New JsonObject(), JsonNode.Parse(body).AsObject()))
        End If
        If method = "POST" AndAlso path = "/admin/prices" Then Return RecordPrice(JsonNode.Parse(body).AsObject())

        Dim apiKey = If(headers.ContainsKey("X-API-Key"), headers("X-API-Key"), "")
        If Not Items("keys").Any(Function(k) Text(k("key")) = apiKey AndAlso (Text(k("until")) = "" OrElse String.CompareOrdinal(Text(k("until")), Today()) >= 0)) Then
            Return Fail(401, "المفتاح غير صالح أو الاشتراك انتهى.")
        End If
        Dim q = If(query("q"), "").Trim()
        Dim cat = If(query("cat"), "")
        Dim inCategory = Function(p As JsonObject) cat = "" OrElse Text(p("category")) = cat OrElse Text(p("category")).StartsWith(cat & "/")
        Select Case path
            Case "/api/v1/catalog"
                Dim rows = Items("products").Where(Function(p) inCategory(p) AndAlso Matches(q, p("product_id"), p("name_ar"), p("name_en"), p("barcode"), p("manufacturer"), p("ingredients"))).
                    Select(Function(p) CatalogRow(p))
                Return Page(rows, query)
            Case "/api/v1/catalog/categories"
                Dim count = Function(value As String) Items("products").Count(Function(p) Text(p("category")) = value OrElse Text(p("category")).StartsWith(value & "/"))
                Return Tuple.Create(200, New JsonObject From {{"data", New JsonArray(Items("categories").Select(Function(c) CType(New JsonObject From {
                    {"name", Text(c("name"))}, {"value", Text(c("value"))}, {"count", count(Text(c("value")))},
                    {"subs", New JsonArray(c("subs").AsArray().OfType(Of JsonObject)().Select(Function(s) CType(New JsonObject From {{"name", Text(s("name"))}, {"value", Text(s("value"))}, {"count", count(Text(s("value")))}}, JsonNode)).ToArray())}}, JsonNode)).ToArray())}})
            Case "/api/v1/fenvizo/offers"
                Dim productId = If(query("product_id"), ""), distributorId = If(query("distributor_id"), "")
                Dim rows = From p In Items("products") From o In p("offers").AsArray().OfType(Of JsonObject)()
                           Let d = Distributor(Text(o("distributor_id")))
                           Where (productId = "" OrElse Text(p("product_id")) = productId) AndAlso (distributorId = "" OrElse Text(d("id")) = distributorId) AndAlso
                                 Matches(q, p("name_ar"), p("name_en"), p("barcode"), d("name"))
                           Select CType(New JsonObject From {{"id", Text(o("id"))}, {"product_id", Text(p("product_id"))}, {"distributor_id", Text(d("id"))},
                               {"name_ar", Text(p("name_ar"))}, {"name_en", Text(p("name_en"))}, {"barcode", Text(p("barcode"))}, {"distributor_name", Text(d("name"))},
                               {"last_seen_at", Text(o("last_seen_at"))},
                               {"attributes", New JsonObject From {{"unit_price", Price(p)}, {"best_price", PharmacyPrice(Price(p), o)}, {"stock", CInt(o("stock"))}}}}, JsonNode)
                Return Page(rows, query)
            Case "/api/v1/fenvizo/distributors"
                Dim rows = Items("distributors").Where(Function(d) Matches(q, d("name"), d("city_name"), d("address"))).
                    Select(Function(d) CType(New JsonObject From {{"id", Text(d("id"))}, {"name", Text(d("name"))},
                        {"attributes", New JsonObject From {{"city_name", Text(d("city_name"))}, {"address", Text(d("address"))}, {"phone", Text(d("phone"))}}}}, JsonNode))
                Return Page(rows, query)
            Case "/api/v1/price-history"
                Dim day = If(query("date"), "")
                Dim rows = From p In Items("products") Where inCategory(p)
                           From c In If(p("price_changes"), New JsonArray()).AsArray().OfType(Of JsonObject)()
                           Where Text(c("date")) = day
                           Select ChangeRow(p, c)
                Return Page(rows, query)
        End Select
        Return Fail(404, "unknown path")
    End Function

    Private Function Today() As String
        Return Date.Today.ToString("yyyy-MM-dd", Invariant)
    End Function

    Private Function Matches(q As String, ParamArray fields As JsonNode()) As Boolean
        Return q = "" OrElse fields.Any(Function(f) Text(f).IndexOf(q, StringComparison.OrdinalIgnoreCase) >= 0)
    End Function

    Private Function Page(rows As IEnumerable(Of JsonNode), query As Specialized.NameValueCollection) As Tuple(Of Integer, JsonObject)
        Dim size = Math.Max(1, Integer.Parse(If(query("per_page"), "100")))
        Dim pageNo = Math.Max(1, Integer.Parse(If(query("page"), "1")))
        Dim all = rows.ToList()
        Return Tuple.Create(200, New JsonObject From {{"data", New JsonArray(all.Skip((pageNo - 1) * size).Take(size).ToArray())}, {"total", all.Count}})
    End Function

    Private Function Distributor(id As String) As JsonObject
        Return Items("distributors").First(Function(d) Text(d("id")) = id)
    End Function

    Private Function Price(product As JsonObject) As Decimal
        Return CDec(product("selling_price").GetValue(Of Decimal)())
    End Function

    ''' <summary>What the pharmacy pays a distributor: the public price less its discount.</summary>
    Private Function PharmacyPrice(publicPrice As Decimal, offer As JsonObject) As Decimal
        Return Math.Round(publicPrice * (100D - offer("discount").GetValue(Of Decimal)()) / 100D, 2)
    End Function

    ''' <summary>The category's name and its sub-category's, from the product's "main/sub" value.</summary>
    Private Function CategoryNames(product As JsonObject) As String()
        Dim value = Text(product("category"))
        Dim main = Items("categories").FirstOrDefault(Function(c) value = Text(c("value")) OrElse value.StartsWith(Text(c("value")) & "/"))
        If main Is Nothing Then Return {"", ""}
        Dim [sub] = main("subs").AsArray().OfType(Of JsonObject)().FirstOrDefault(Function(s) Text(s("value")) = value)
        Return {Text(main("name")), If([sub] Is Nothing, "", Text([sub]("name")))}
    End Function

    Private Function Offers(product As JsonObject) As List(Of JsonObject)
        Return product("offers").AsArray().OfType(Of JsonObject)().ToList()
    End Function

    Private Function CatalogRow(p As JsonObject) As JsonNode
        Dim names = CategoryNames(p)
        Dim changes = If(p("price_changes"), New JsonArray()).AsArray()
        Dim row As New JsonObject From {{"product_id", Text(p("product_id"))}, {"name_ar", Text(p("name_ar"))}, {"name_en", Text(p("name_en"))},
            {"main_category", names(0)}, {"sub_category", names(1)}, {"barcode", Text(p("barcode"))}, {"selling_price", Price(p)},
            {"offers_count", Offers(p).Count}, {"manufacturer", Text(p("manufacturer"))}, {"ingredients", Text(p("ingredients"))}}
        If changes.Count > 0 Then row("previous_selling_price") = changes(changes.Count - 1)("old_price").GetValue(Of Decimal)()
        If Offers(p).Count > 0 Then row("min_supplier_price") = Offers(p).Min(Function(o) PharmacyPrice(Price(p), o))
        Return row
    End Function

    ''' <summary>One recorded price change, with the lowest pharmacy price before and after it.</summary>
    Private Function ChangeRow(p As JsonObject, change As JsonObject) As JsonNode
        Dim oldPrice = change("old_price").GetValue(Of Decimal)(), newPrice = change("new_price").GetValue(Of Decimal)()
        Dim names = CategoryNames(p)
        Dim row As New JsonObject From {{"product_id", Text(p("product_id"))}, {"name_ar", Text(p("name_ar"))}, {"name_en", Text(p("name_en"))},
            {"category", String.Join(" / ", names.Where(Function(n) n <> ""))}, {"barcode", Text(p("barcode"))}, {"manufacturer", Text(p("manufacturer"))},
            {"old_price", oldPrice}, {"new_price", newPrice}, {"pct", If(oldPrice > 0, Math.Round((newPrice - oldPrice) * 100D / oldPrice, 1), 0D)},
            {"distributors", String.Join("، ", Offers(p).Select(Function(o) Text(Distributor(Text(o("distributor_id")))("name"))))}}
        If Offers(p).Count > 0 Then
            row("pharmacy_old") = Offers(p).Min(Function(o) PharmacyPrice(oldPrice, o))
            row("pharmacy_new") = Offers(p).Min(Function(o) PharmacyPrice(newPrice, o))
        End If
        Return row
    End Function

    ''' <summary>A pharmacy asks to join: the request is kept pending, with the token it checks it by.</summary>
    Private Function Join(request As JsonObject) As Tuple(Of Integer, JsonObject)
        For Each field In {"pharmacy_name", "owner_name", "mobile", "database_id"}
            If Text(request(field)).Trim() = "" Then Return Fail(422, "بيانات الطلب ناقصة: " & field)
        Next
        Dim id = Items("join_requests").Select(Function(r) CInt(r("request_id"))).DefaultIfEmpty(0).Max() + 1
        Dim token = Convert.ToHexString(RandomNumberGenerator.GetBytes(16)).ToLowerInvariant()
        data("join_requests").AsArray().Add(New JsonObject From {{"request_id", id}, {"token", token}, {"status", "pending"}, {"created_at", DateTime.UtcNow.ToString("o")},
            {"pharmacy_name", Text(request("pharmacy_name"))}, {"owner_name", Text(request("owner_name"))}, {"mobile", Text(request("mobile"))}, {"email", Text(request("email"))},
            {"address", Text(request("address"))}, {"tax_id", Text(request("tax_id"))}, {"database_id", Text(request("database_id"))}, {"app_version", Text(request("app_version"))}})
        Save()
        Return Tuple.Create(200, New JsonObject From {{"token", token}, {"request_id", id}, {"message", "وصلنا طلبك رقم " & id & "."}})
    End Function

    ''' <summary>The catalogue's staff activate a pending request: a new key, held from now on.</summary>
    Private Function Activate(requestId As String, options As JsonObject) As Tuple(Of Integer, JsonObject)
        Dim request = Items("join_requests").FirstOrDefault(Function(r) Text(r("request_id")) = requestId)
        If request Is Nothing Then Return Fail(404, "طلب الانضمام غير موجود.")
        If Text(request("status")) = "active" Then Return Fail(409, "الطلب متفعّل بالفعل.")
        Dim key = Convert.ToHexString(RandomNumberGenerator.GetBytes(20)).ToLowerInvariant()
        Dim until = If(Text(options("until")) = "", Date.Today.AddMonths(1).ToString("yyyy-MM-dd", Invariant), Text(options("until")))
        data("keys").AsArray().Add(New JsonObject From {{"key", key}, {"pharmacy_name", Text(request("pharmacy_name"))}, {"database_id", Text(request("database_id"))}, {"until", until}})
        request("status") = "active"
        request("api_key") = key
        Save()
        Return Tuple.Create(200, New JsonObject From {{"request_id", CInt(request("request_id"))}, {"api_key", key}, {"until", until}})
    End Function

    ''' <summary>A new public price for a product, recorded as that day's change (today unless given).</summary>
    Private Function RecordPrice(change As JsonObject) As Tuple(Of Integer, JsonObject)
        Dim product = Items("products").FirstOrDefault(Function(p) Text(p("product_id")) = Text(change("product_id")))
        If product Is Nothing Then Return Fail(404, "الصنف غير موجود.")
        Dim newPrice = change("selling_price").GetValue(Of Decimal)()
        Dim day = If(Text(change("date")) = "", Today(), Text(change("date")))
        Dim recorded As New JsonObject From {{"date", day}, {"old_price", Price(product)}, {"new_price", newPrice}}
        If product("price_changes") Is Nothing Then product("price_changes") = New JsonArray()
        product("price_changes").AsArray().Add(recorded)
        product("selling_price") = newPrice
        Save()
        Return Tuple.Create(200, recorded.DeepClone().AsObject())
    End Function

    Private Sub Save()
        File.WriteAllText(dataFile, data.ToJsonString(Readable))
    End Sub
End Module

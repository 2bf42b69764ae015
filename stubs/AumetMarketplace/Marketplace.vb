' Stand-in for the Aumet pharmacy marketplace web API (an online service that can't be had here).
' It answers, on loopback, the calls the program makes when its [AumetOnlineOrder] BaseUrl setting
' points here: login by mobile, the pharmacy profile, the distributors, bulk orders (send, list,
' items, place), product search and offers, the cart, and the pharmacy's orders. The account,
' distributors and products come from a JSON data file; orders and carts are kept in that file.
' It answers plain HTTP on 127.0.0.1 and, given --https-address, HTTPS on that address under the
' marketplace's own name (marketplace.aumet.com, which the hosts file points there), the address
' the catalogue and pricing client insists on, with a certificate for that name made at start.
'
'   dotnet AumetMarketplaceStandIn.dll --data marketplace.json [--port 8047]
'          [--https-address 127.0.0.3 [--https-port 443] [--cert-out marketplace.pem]]
Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Web
Imports Newtonsoft.Json.Linq

Public Class Marketplace
    Private ReadOnly listener As New HttpListener()
    Private ReadOnly dataFile As String
    Private ReadOnly data As JObject
    Private ReadOnly tokens As New HashSet(Of String)
    Private ReadOnly gate As New Object

    Public ReadOnly Property BaseUrl As String

    Public Sub New(dataFile As String, port As Integer)
        Me.dataFile = dataFile
        data = JObject.Parse(File.ReadAllText(dataFile))
        For Each key In {"bulk_orders", "orders"}
            If data(key) Is Nothing Then data(key) = New JArray
        Next
        If data("carts") Is Nothing Then data("carts") = New JObject
        BaseUrl = "http://127.0.0.1:" & port
        listener.Prefixes.Add(BaseUrl & "/")
    End Sub

    Public Sub Start()
        listener.Start()
        Dim t As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub [Stop]()
        listener.Close()
    End Sub

    Private Sub Serve()
        While listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch
                Return
            End Try
            Dim request = context.Request
            Dim status = 200
            Dim bytes = Encoding.UTF8.GetBytes(Respond(request.HttpMethod, request.Url, If(request.Headers("Authorization"), ""),
                                New StreamReader(request.InputStream, Encoding.UTF8).ReadToEnd(), status))
            context.Response.StatusCode = status
            context.Response.ContentType = "application/json; charset=utf-8"
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        End While
    End Sub

    ''' <summary>The JSON reply to one call, whichever listener took it.</summary>
    Private Function Respond(method As String, url As Uri, auth As String, text As String, ByRef status As Integer) As String
        Dim body As JToken
        Try
            SyncLock gate
                body = Answer(method, url.AbsolutePath, HttpUtility.ParseQueryString(url.Query), auth,
                              If(text = "", New JObject, JToken.Parse(text)), url.GetLeftPart(UriPartial.Authority), status)
            End SyncLock
        Catch ex As Exception
            status = 400 : body = New JObject From {{"message", ex.Message}}
        End Try
        Return body.ToString(Newtonsoft.Json.Formatting.None)
    End Function

    ''' <summary>Also answers over HTTPS on the address, under hostName, with a certificate for
    ''' that name made now and written to certOut (PEM) for the machine to trust.</summary>
    Public Sub StartTls(address As IPAddress, port As Integer, hostName As String, certOut As String)
        Dim certificate = TlsJsonServer.MakeCertificate(hostName, certOut)
        Dim tls As New TcpListener(address, port)
        tls.Start()
        Dim t As New Threading.Thread(
            Sub() TlsJsonServer.Serve(tls, certificate,
                        Function(method, target, headers, body)
                            Dim status = 200
                            Dim payload = Respond(method, New Uri("https://" & hostName & target), If(headers.ContainsKey("Authorization"), headers("Authorization"), ""), body, status)
                            Return Tuple.Create(status, payload)
                        End Function)) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Function Fail(ByRef status As Integer, code As Integer, message As String) As JToken
        status = code
        Return New JObject From {{"message", message}}
    End Function

    Private Function Answer(method As String, path As String, query As NameValueCollection, auth As String, body As JToken, origin As String, ByRef status As Integer) As JToken
        Dim account = CType(data("account"), JObject)
        Dim parts = path.Trim("/"c).Split("/"c)
        If method = "POST" AndAlso path = "/api/users/login-by-mobile-number" Then
            If CStr(body("mobile")) <> CStr(account("mobile")) OrElse CStr(body("password")) <> CStr(account("password")) Then Return Fail(status, 401, "Invalid mobile or password")
            Dim token = Guid.NewGuid().ToString("N")
            tokens.Add(token)
            Return New JObject From {{"data", New JObject From {{"access_token", token}}}}
        End If
        If Not auth.StartsWith("Bearer ") OrElse Not tokens.Contains(auth.Substring(7)) Then Return Fail(status, 401, "Unauthenticated.")
        Dim pharmacyId = CInt(account("pharmacy_id"))
        Select Case True
            Case path = "/api/auth/me"
                Return New JObject From {{"data", New JObject From {{"pharmacy_name", account("pharmacy_name")}, {"name", account("owner")}, {"mobile", account("mobile")},
                    {"entity", New JObject From {{"id", pharmacyId}, {"name", account("pharmacy_name")}, {"serial", account("serial")}, {"type", "pharmacy"}}}}}}
            Case parts.Length = 4 AndAlso parts(1) = "entity" AndAlso parts(3) = "all-distributors"
                If CInt(parts(2)) <> pharmacyId Then Return Fail(status, 404, "No query results for model [App\Models\Entity] " & parts(2))
                Return Page(CType(data("distributors"), JArray), query, "per_page")
            Case method = "POST" AndAlso path = "/erp/bulk-order"
                Dim id = data("bulk_orders").Count() + 1
                data("bulk_orders").Value(Of JArray).Add(New JObject From {{"id", id}, {"pharmacy_id", body("pharmacy_id")}, {"created_at", Now.ToString("yyyy-MM-dd HH:mm:ss")},
                    {"products", body("products")}, {"distributors", If(body("distributors"), New JArray)}})
                Save()
                Return New JObject From {{"data", New JObject From {{"redirect_url", origin & "/pharmacy/bulk-order?bulk_order_id=" & id}}}}
            Case parts.Length = 4 AndAlso parts(1) = "bulk-order" AndAlso parts(3) = "list"
                Return New JObject From {{"data", New JArray(data("bulk_orders").Where(Function(b) CInt(b("pharmacy_id")) = CInt(parts(2))).Select(
                    Function(b) New JObject From {{"id", b("id")}, {"created_at", b("created_at")}, {"items_count", b("products").Count()}, {"status", If(BulkItems(b).All(Function(i) CStr(i("status")) = "placed"), "placed", "pending")}}))}}
            Case parts.Length = 4 AndAlso parts(1) = "bulk-order" AndAlso parts(2) = "items"
                Dim bulk = data("bulk_orders").FirstOrDefault(Function(b) CStr(b("id")) = parts(3))
                If bulk Is Nothing Then Return Fail(status, 404, "Bulk order not found")
                Return New JObject From {{"data", New JArray(BulkItems(bulk))}}
            Case parts.Length = 4 AndAlso parts(1) = "bulk-order" AndAlso parts(2) = "place-order" AndAlso method = "POST"
                Return PlaceOrder(CInt(parts(3)), status)
            Case path = "/api/products"
                Return Products(query)
            Case parts.Length = 5 AndAlso parts(1) = "v2" AndAlso parts(2) = "cart" AndAlso parts(4) = "items"
                Return CartItems(method, parts(3), body)
            Case path = "/api/order"
                Return New JObject From {{"data", data("orders")}}
            Case parts.Length = 3 AndAlso parts(1) = "order"
                Dim order = data("orders").FirstOrDefault(Function(o) CStr(o("id")) = parts(2))
                If order Is Nothing Then Return Fail(status, 404, "Order not found")
                Return New JObject From {{"data", order}}
        End Select
        Return Fail(status, 404, "Not found")
    End Function

    Private Shared Function Page(list As JArray, query As NameValueCollection, sizeKey As String) As JObject
        Dim size = Math.Max(1, CInt(If(query(sizeKey), "20")))
        Dim pageNo = Math.Max(1, CInt(If(query("page"), "1")))
        Return New JObject From {{"data", New JArray(list.Skip((pageNo - 1) * size).Take(size))},
            {"additional", New JObject From {{"numPages", Math.Max(1, CInt(Math.Ceiling(list.Count / size)))}, {"pagination", New JObject From {{"per_page", size}}}}}}
    End Function

    ''' <summary>A bulk order is split into one linked order per distributor that sells its products.</summary>
    Private Function BulkItems(bulk As JToken) As List(Of JObject)
        Dim chosen = bulk("distributors").Select(Function(d) CInt(d("distributor_id"))).ToList()
        Dim items As New List(Of JObject)
        For Each line In bulk("products")
            Dim product = FindProduct(line)
            Dim offer = If(product Is Nothing, Nothing, product("offers").Where(Function(o) chosen.Count = 0 OrElse chosen.Contains(CInt(o("entity_id")))).OrderBy(Function(o) CDec(o("best_price"))).FirstOrDefault())
            Dim distributor = If(offer Is Nothing, Nothing, data("distributors").FirstOrDefault(Function(d) CInt(d("id")) = CInt(offer("entity_id"))))
            Dim itemId = CInt(bulk("id")) * 1000 + items.Count + 1
            Dim placed = data("orders").Any(Function(o) CInt(o("bulk_item_id")) = itemId)
            items.Add(New JObject From {{"id", itemId}, {"product_name_ar", line("product_name_ar")}, {"product_name_en", line("product_name_en")}, {"quantity", line("quantity")},
                {"seller", New JObject From {{"id", If(distributor Is Nothing, 0, CInt(distributor("id")))}, {"name", If(distributor Is Nothing, "", CStr(distributor("name")))}}},
                {"status", If(offer Is Nothing, "unavailable", If(placed, "placed", "linked"))}, {"offer", offer}, {"item_code", line("item_code")}})
        Next
        Return items
    End Function

    Private Function FindProduct(line As JToken) As JToken
        Return data("products").FirstOrDefault(Function(p) CStr(p("barcode")) <> "" AndAlso CStr(p("barcode")) = CStr(line("Barcode")) OrElse
            String.Equals(CStr(p("name_en")), CStr(line("product_name_en")), StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function PlaceOrder(itemId As Integer, ByRef status As Integer) As JToken
        Dim item = data("bulk_orders").SelectMany(Function(b) BulkItems(b)).FirstOrDefault(Function(i) CInt(i("id")) = itemId)
        If item Is Nothing OrElse item("offer").Type = JTokenType.Null Then Return Fail(status, 422, "Item can't be ordered")
        If CStr(item("status")) = "placed" Then Return Fail(status, 422, "Already placed")
        Dim qty = CDec(item("quantity")), price = CDec(item("offer")("best_price"))
        Dim product = data("products").FirstOrDefault(Function(p) p("offers").Any(Function(o) CStr(o("id")) = CStr(item("offer")("id"))))
        Dim order As New JObject From {{"id", data("orders").Count() + 7001}, {"bulk_item_id", itemId}, {"status", "pending"}, {"created_at", Now.ToString("yyyy-MM-dd HH:mm:ss")},
            {"seller", item("seller")}, {"total", qty * price},
            {"items", New JArray(New JObject From {{"id", itemId}, {"item_code", item("item_code")}, {"product_name_ar", item("product_name_ar")}, {"product_name_en", item("product_name_en")},
                {"product_id", product("id")}, {"quantity", qty}, {"unit_price", price}, {"barcode", product("barcode")}})}}
        data("orders").Value(Of JArray).Add(order)
        Save()
        Return New JObject From {{"data", order}}
    End Function

    ''' <summary>The live offers of the catalogue, cheapest first, each with its product and
    ''' distributor nested: those of one product, or of the products whose name or barcode holds
    ''' the term ("s" or "task"); grouped by product_id, each product's cheapest offer alone.</summary>
    Private Function Products(query As NameValueCollection) As JToken
        Dim rows As New JArray
        Dim term = If(query("s"), If(query("task"), "")).Trim()
        For Each product In data("products")
            If query("product_id") IsNot Nothing AndAlso CStr(product("id")) <> query("product_id") Then Continue For
            If Not (term = "ad" OrElse term = "" OrElse CStr(product("barcode")) = term OrElse
                    (CStr(product("name_en")) & " " & CStr(product("name_ar"))).IndexOf(term, StringComparison.OrdinalIgnoreCase) >= 0) Then Continue For
            Dim offers = product("offers").Select(Function(o) Listed(product, o)).
                Where(Function(o) query("country_id") Is Nothing OrElse CStr(o("entity")("country")("id")) = query("country_id")).
                OrderBy(Function(o) CDec(o("best_price"))).ToList()
            For Each offer In If(query("group_by") = "product_id", offers.Take(1), offers)
                rows.Add(offer)
            Next
        Next
        Return Page(rows, query, "result_per_page")
    End Function

    ''' <summary>An offer as the marketplace lists it; its discount is what best_price takes off
    ''' unit_price.</summary>
    Private Function Listed(product As JToken, offer As JToken) As JObject
        Dim distributor = data("distributors").Single(Function(d) CInt(d("id")) = CInt(offer("entity_id")))
        Dim unit = CDec(offer("unit_price")), best = CDec(offer("best_price"))
        Return New JObject From {{"id", offer("id")}, {"product_id", product("id")}, {"entity_id", offer("entity_id")}, {"seller_id", offer("entity_id")}, {"status", 1},
            {"stock", offer("stock")}, {"unit_price", unit}, {"best_price", best},
            {"discounts", If(best < unit, New JArray(New JObject From {{"discount", Math.Round((unit - best) * 100D / unit, 2)}}), New JArray)},
            {"product_name_en", product("name_en")}, {"product_name_ar", product("name_ar")}, {"name", product("name_en")}, {"bar_code", product("barcode")}, {"barcode", product("barcode")},
            {"product", New JObject From {{"id", product("id")}, {"label", New JObject From {{"name", product("name_en")}}}, {"name_ar", product("name_ar")}, {"bar_code", product("barcode")}}},
            {"entity", New JObject From {{"id", distributor("id")}, {"name", distributor("name")}, {"country", New JObject From {{"id", distributor("country_id")}}}}}}
    End Function

    Private Function CartItems(method As String, cartId As String, body As JToken) As JToken
        Dim carts = CType(data("carts"), JObject)
        If carts(cartId) Is Nothing Then carts(cartId) = New JObject
        Dim cart = CType(carts(cartId), JObject)
        If method = "POST" Then
            Dim offerId = CStr(body("entity_product_id"))
            If Not data("products").SelectMany(Function(p) p("offers")).Any(Function(o) CStr(o("id")) = offerId) Then Return New JObject From {{"success", False}, {"message", "Offer not found"}}
            cart(offerId) = CDec(body("quantity"))
            Save()
            Return New JObject From {{"success", True}}
        End If
        Return New JObject From {{"data", New JObject From {{"sellers", New JArray(New JObject From {{"items", New JArray(cart.Properties().Select(
            Function(p) New JObject From {{"entityProduct", New JObject From {{"id", p.Name}}}, {"quantity", p.Value}}))}})}}}}
    End Function

    Private Sub Save()
        File.WriteAllText(dataFile, data.ToString())
    End Sub

    Public Shared Function Main(args As String()) As Integer
        Dim file = "marketplace.json", port = 8047, httpsAddress As String = Nothing, httpsPort = 443, certOut = "marketplace.pem"
        For i = 0 To args.Length - 2
            Select Case args(i)
                Case "--data" : file = args(i + 1)
                Case "--port" : port = CInt(args(i + 1))
                Case "--https-address" : httpsAddress = args(i + 1)
                Case "--https-port" : httpsPort = CInt(args(i + 1))
                Case "--cert-out" : certOut = args(i + 1)
            End Select
        Next
        Dim server As New Marketplace(file, port)
        server.Start()
        If httpsAddress IsNot Nothing Then server.StartTls(IPAddress.Parse(httpsAddress), httpsPort, "marketplace.aumet.com", certOut)
        Console.WriteLine("Aumet marketplace stand-in on " & server.BaseUrl & If(httpsAddress Is Nothing, "", " and on https://marketplace.aumet.com (" & httpsAddress & ":" & httpsPort & "), certificate in " & Path.GetFullPath(certOut)) &
                          ", data in " & Path.GetFullPath(file))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
        Return 0
    End Function
End Class

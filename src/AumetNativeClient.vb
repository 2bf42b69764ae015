' Wraps the marketplace's HTTP API for one logged-in session. ConnectAsync loads the saved
' settings, checks the login details and base address, builds the client and logs in, and disposes
' the client if login fails. Every request then goes through SendAsync, which spaces calls by at
' least DelayMs, attaches the bearer token, retries timeouts, network errors, 5xx and unparsable
' replies, and turns each failure into an AumetNativeException with a short code. The public query
' methods build fixed query strings for the products and cart endpoints and reduce the JSON
' replies to candidates, raw offer objects, per-offer cart quantities or per-distributor minimums.
' The token and the last-call time are instance state shared by all calls.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Globalization
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Threading
Imports System.Threading.Tasks
Imports Newtonsoft.Json.Linq

''' <summary>
''' Native pure-API client for Aumet marketplace.aumet.com.
'''   - Logs in with username/password from AumetOnlineOrderSettings (mobile + password)
'''   - Searches/prices via /api/products.
''' </summary>
Public NotInheritable Class AumetNativeClient
    Implements IDisposable

    ''' <summary>
    ''' Minimum gap in milliseconds that ThrottleAsync keeps between the starts of two requests from
    ''' this instance.
    ''' </summary>
    Private Const DelayMs As Integer = 300
    ''' <summary>
    ''' Number of extra attempts after the first, so SendAsync makes at most three tries per
    ''' request.
    ''' </summary>
    Private Const Retries As Integer = 2
    ''' <summary>
    ''' Upper bound on the pages OffersAsync reads, whatever page count the reply reports; at 20
    ''' results per page this caps one call at 200 offers.
    ''' </summary>
    Private Const MaxPages As Integer = 10
    ''' <summary>
    ''' Fixed value passed as country_id in every product query.
    ''' </summary>
    Private Const CountryEgypt As Integer = 32

    Private ReadOnly http As HttpClient
    Private ReadOnly baseUrl As String
    Private ReadOnly config As AumetOnlineOrderSettings
    ''' <summary>
    ''' Set only by LoginAsync; while it is empty, SendAsync sends no Authorization header.
    ''' </summary>
    Private token As String
    ''' <summary>
    ''' MinValue lets the first request go out with no wait.
    ''' </summary>
    Private lastCallUtc As DateTime = DateTime.MinValue

    Public ReadOnly Property Settings As AumetOnlineOrderSettings
        Get
            Return config
        End Get
    End Property

    Public ReadOnly Property BearerToken As String
        Get
            Return token
        End Get
    End Property

    ''' <summary>
    ''' Private, so instances come only from ConnectAsync, which logs in before handing the client
    ''' out.
    ''' </summary>
    Private Sub New(config As AumetOnlineOrderSettings, baseUrl As String)
        Me.config = config
        Me.baseUrl = baseUrl
        ' When this 45-second timeout expires, SendAsync sees a TaskCanceledException while the
        ' caller's token is still uncancelled, which is how it tells a timeout from a real
        ' cancellation.
        http = New HttpClient() With {.Timeout = TimeSpan.FromSeconds(45)}
        http.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
        http.DefaultRequestHeaders.Add("X-Requested-With", "XMLHttpRequest")
    End Sub

    Private Shared Function Shorten(text As String) As String
        text = If(text, "").Trim()
        ' Keeps error messages readable: null becomes empty, and anything over 200 characters is
        ' cut to 200 plus an ellipsis.
        Return If(text.Length > 200, text.Substring(0, 200) & "…", text)
    End Function

    Private Shared Function EscapeQueryValue(value As Object) As String
        ' Invariant culture keeps numbers such as page ids free of local digit or separator
        ' formats before escaping.
        Return Uri.EscapeDataString(Convert.ToString(value, CultureInfo.InvariantCulture))
    End Function

    Private Shared Function ScalarText(token As JToken) As String
        ' Returns empty for missing, null, object or array tokens, so callers can test one string
        ' instead of checking the token type first.
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return ""
        Dim value = TryCast(token, JValue)
        Return If(value Is Nothing, "", Convert.ToString(value.Value, CultureInfo.InvariantCulture).Trim())
    End Function

    ''' <summary>
    ''' Appends the distinct non-empty names of x from four name fields, label.name and every
    ''' labels[].name, in first-seen order. Names already in the list are skipped, so calling it
    ''' twice merges two objects without duplicates; a null x adds nothing.
    ''' </summary>
    Private Shared Sub AddNames(names As List(Of String), x As JObject)
        If x Is Nothing Then Return
        Dim rawNames As New List(Of String) From {
            ScalarText(x("name")), ScalarText(x("product_name")), ScalarText(x("name_en")), ScalarText(x("name_ar"))
        }
        Dim label = TryCast(x("label"), JObject)
        If label IsNot Nothing Then rawNames.Add(ScalarText(label("name")))
        Dim labels = TryCast(x("labels"), JArray)
        If labels IsNot Nothing Then
            For Each item As JToken In labels
                If TypeOf item Is JObject Then rawNames.Add(ScalarText(item("name")))
            Next
        End If
        For Each n As String In rawNames
            If n <> "" AndAlso Not names.Contains(n) Then names.Add(n)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        http.Dispose()
    End Sub

    Public Shared Async Function ConnectAsync(ct As CancellationToken) As Task(Of AumetNativeClient)
        Dim config = AumetOnlineOrderService.LoadSettings()
        ' Both fields are required before any network call; blank values fail with code no_login.
        If String.IsNullOrWhiteSpace(config.Mobile) OrElse String.IsNullOrWhiteSpace(config.Password) Then
            Throw New AumetNativeException("no_login", "اكتب موبايل وباسورد أوميت في إعدادات أوميت في البرنامج الأول.")
        End If
        ' Session URL guard: the live origin is baked in; the settings BaseUrl is never trusted to
        ' redirect the bearer token to a foreign host.
        Dim baseUrl As Uri = Nothing
        Dim rawBase = If(String.IsNullOrWhiteSpace(config.BaseUrl), "https://marketplace.aumet.com", config.BaseUrl.Trim())
        ' Only the scheme and host are compared, so an https address on the expected host passes
        ' even with a different port or path.
        If Not (Uri.TryCreate(rawBase, UriKind.Absolute, baseUrl) AndAlso baseUrl.Scheme = "https" AndAlso baseUrl.Host = "marketplace.aumet.com") Then
            Throw New AumetNativeException("bad_url", "عنوان أوميت في الإعدادات غير صالح.")
        End If

        Dim client As New AumetNativeClient(config, "https://marketplace.aumet.com")
        ' If login throws, the half-built client is disposed before the error is rethrown, so the
        ' caller receives either a logged-in client or an exception.
        Try
            Await client.LoginAsync(ct)
        Catch
            client.Dispose()
            Throw
        End Try
        Return client
    End Function

    Private Async Function LoginAsync(ct As CancellationToken) As Task
        ct.ThrowIfCancellationRequested()
        Try
            ' Any failure from the service login, whatever its type, is rewrapped as no_login with
            ' the original message appended.
            token = Await AumetOnlineOrderService.LoginAsync(config)
        Catch ex As Exception
            Throw New AumetNativeException("no_login", "تعذر الدخول لأوميت بالموبايل والباسورد اللي في الإعدادات: " & ex.Message)
        End Try
    End Function

    Private Async Function ThrottleAsync(ct As CancellationToken) As Task
        ' Example: if the last request started 100 ms ago, wait is 300 - 100 = 200 ms; once 300 ms
        ' or more have passed it is zero or negative and nothing waits.
        Dim wait = (lastCallUtc.AddMilliseconds(DelayMs) - DateTime.UtcNow).TotalMilliseconds
        If wait > 0 Then Await Task.Delay(CInt(wait), ct)
        ' Stamped after the wait, so the next call measures from this request's actual start.
        lastCallUtc = DateTime.UtcNow
    End Function

    ''' <summary>
    ''' Sends one request relative to baseUrl and returns the parsed JSON root, trying up to Retries
    ''' + 1 times with ThrottleAsync before each try. A non-null body is sent as UTF-8 JSON. A 401,
    ''' a 429 or any other 4xx is thrown on its first occurrence.
    ''' </summary>
    Private Async Function SendAsync(method As HttpMethod, pathAndQuery As String, body As String, ct As CancellationToken) As Task(Of JToken)
        For attempt As Integer = 0 To Retries
            ct.ThrowIfCancellationRequested()
            Await ThrottleAsync(ct)
            ' Tracks progress inside the try: 0 before sending, 1 while waiting for the response,
            ' and 2 once headers have arrived and the body is being read. The catch blocks use it
            ' to tell a connection failure from a failure while reading the reply.
            Dim mode As Integer = 0
            Dim response As HttpResponseMessage = Nothing
            Dim text = ""
            Try
                Using request As New HttpRequestMessage(method, baseUrl & pathAndQuery)
                    If Not String.IsNullOrWhiteSpace(token) Then request.Headers.Authorization = New AuthenticationHeaderValue("Bearer", token)
                    If body IsNot Nothing Then request.Content = New StringContent(body, System.Text.Encoding.UTF8, "application/json")
                    mode = 1
                    response = Await http.SendAsync(request, ct)
                    mode = 2
                    text = Await response.Content.ReadAsStringAsync()
                End Using
            Catch ex As TaskCanceledException
                ' A cancelled caller token is rethrown unchanged; otherwise the cancellation came
                ' from the HttpClient timeout and is retried.
                If ct.IsCancellationRequested Then Throw
                If attempt >= Retries Then Throw New AumetNativeException("network", "الاتصال بأوميت بطيء أو مقطوع (timeout).")
                Continue For
            Catch ex As HttpRequestException
                If attempt >= Retries Then
                    ' Mode 0 or 1 means the failure came before a reply arrived. Later failures are
                    ' reported with the start of the reply text.
                    If mode <= 1 Then Throw New AumetNativeException("network", "تعذر الوصول لأوميت - تأكد من الإنترنت.")
                    Throw New AumetNativeException("bad_json", "رد أوميت لم يُفهم بعد عدة محاولات. رأس الرد: " & Shorten(text))
                End If
                Continue For
            End Try

            If mode <= 1 Then
                If attempt >= Retries Then Throw New AumetNativeException("network", "تعذر الوصول لأوميت - تأكد من الإنترنت.")
                Continue For
            End If
            Dim code = CInt(response.StatusCode)
            ' 401 is not retried: the token is not refreshed here, so another attempt would fail
            ' the same way.
            If code = 401 Then Throw New AumetNativeException("auth", "فشل تسجيل الدخول لأوميت (موبايل/باسورد غلط أو منتهي).")
            If code = 429 Then Throw New AumetNativeException("rate", "أوميت طلبت إبطاء — حاول تاني بعد شوية.")
            ' Only statuses below 200 or from 500 up are retried. Other 4xx replies apart from 401
            ' and 429 are thrown at once as an HTTP error.
            If code < 200 OrElse code >= 500 Then
                If attempt >= Retries Then Throw New AumetNativeException("http", "خطأ غير متوقع من أوميت (HTTP " & code & ").")
                Continue For
            End If
            If code >= 400 Then Throw New AumetNativeException("http", "خطأ غير متوقع من أوميت (HTTP " & code & ").")
            Dim root As JToken
            Try
                ' Only a reply that parses as JSON is returned; a 2xx reply carrying HTML or
                ' truncated text counts as a failed attempt and is retried.
                root = JToken.Parse(text)
            Catch
                If attempt >= Retries Then Throw New AumetNativeException("bad_json", "رد أوميت لم يُفهم بعد عدة محاولات. رأس الرد: " & Shorten(text))
                Continue For
            End Try
            Return root
        Next
        Throw New AumetNativeException("http", "فشل الاتصال بأوميت.")
    End Function

    Public Async Function SearchAsync(query As String, ct As CancellationToken) As Task(Of List(Of AumetCandidate))
        ' Asks for up to five results grouped by product with spelling help on; the search text is
        ' escaped into the task parameter.
        Dim root = Await SendAsync(HttpMethod.Get, String.Format(CultureInfo.InvariantCulture, "/api/products?country_id={0}&result_per_page=5&group_by=product_id&spell=1&show_comparison=1&task={1}", CountryEgypt, EscapeQueryValue(query)), Nothing, ct)
        Dim candidates As New List(Of AumetCandidate)
        ' A reply without a data array yields an empty list rather than an exception.
        Dim dataArray = TryCast(root("data"), JArray)
        If dataArray Is Nothing Then Return candidates
        For Each item As JToken In dataArray
            Dim x = TryCast(item, JObject)
            If x Is Nothing Then Continue For
            Dim product = TryCast(x("product"), JObject)
            Dim productId = ScalarText(x("product_id"))
            ' The id, and below it the barcode, are taken from the row first and from its nested
            ' product object when the row lacks them; rows with no id at all are skipped.
            If productId = "" AndAlso product IsNot Nothing Then productId = ScalarText(product("id"))
            If productId = "" Then Continue For
            Dim barcode = ScalarText(x("bar_code"))
            If barcode = "" AndAlso product IsNot Nothing Then barcode = ScalarText(product("bar_code"))
            ' Falls back to the row's barcode spelling when bar_code is blank in both places.
            If barcode = "" Then barcode = ScalarText(x("barcode"))
            Dim names As New List(Of String)
            AddNames(names, x)
            AddNames(names, product)
            ' One candidate is produced per distinct name, all sharing id, barcode and price, and
            ' a product with no names still yields one candidate with an empty name. Example:
            ' names A and B for product 7 give two candidates, both with id 7.
            If names.Count = 0 Then names.Add("")
            Dim price = AumetMatchEngine.NumOf(x("unit_price"))
            ' Zero or negative prices are treated as unknown.
            If price.HasValue AndAlso price.Value <= 0 Then price = Nothing
            For Each nm As String In names
                candidates.Add(New AumetCandidate With {.ProductId = productId, .Name = nm, .Barcode = barcode, .Price = price})
            Next
        Next
        Return candidates
    End Function

    Public Async Function CatalogPageAsync(page As Integer, ct As CancellationToken) As Task(Of JObject)
        ' Requests one page of up to 1000 products and returns the raw object so callers can read
        ' data and any paging fields; a reply without a data array is an error, not an empty page.
        Dim root = Await SendAsync(HttpMethod.Get, String.Format(CultureInfo.InvariantCulture, "/api/products?country_id={0}&group_by=product_id&result_per_page=1000&page={1}", CountryEgypt, page), Nothing, ct)
        Dim doc = TryCast(root, JObject)
        If doc Is Nothing OrElse TryCast(doc("data"), JArray) Is Nothing Then
            Throw New AumetNativeException("bad_json", "رد كتالوج أوميت مش مفهوم.")
        End If
        Return doc
    End Function

    ''' <summary>
    ''' Collects every offer row for one product, filtered by pharmacy and coverage area and sorted
    ''' by best price ascending, reading 20 rows per page.
    ''' </summary>
    Public Async Function OffersAsync(productId As String, pharmacyId As Integer, coverageArea As String, ct As CancellationToken) As Task(Of List(Of JObject))
        Dim collected As New List(Of JObject)
        Dim totalPages = 1, page = 1
        Do
            Dim root = Await SendAsync(HttpMethod.Get, String.Format(CultureInfo.InvariantCulture, "/api/products?country_id={0}&is_published=1&entity_status=1&show_offline=0&payment_method_id=2&sort_by=bestPrice_asc&result_per_page=20&pharmacy_id={1}&coverage_area={2}&product_id={3}&page={4}", CountryEgypt, pharmacyId, EscapeQueryValue(coverageArea), EscapeQueryValue(productId), page), Nothing, ct)
            Dim dataArray = TryCast(root("data"), JArray)
            Dim apiInfo = TryCast(root("additional"), JObject)
            ' numPages is re-read from each reply and floored at 1, and a missing additional block
            ' or numPages counts as one page. Example: numPages 3 reads pages 1 to 3, while
            ' numPages 25 stops after page 10 because of MaxPages.
            totalPages = Math.Max(1, CInt(If(apiInfo Is Nothing, 1D, AumetMatchEngine.NumOf(apiInfo("numPages")).GetValueOrDefault(1D))))
            ' An empty page ends the loop early even if more pages were reported.
            If dataArray Is Nothing OrElse dataArray.Count = 0 Then Exit Do
            For Each item As JToken In dataArray
                Dim x = TryCast(item, JObject)
                If x IsNot Nothing Then collected.Add(x)
            Next
            page += 1
        Loop While page <= totalPages AndAlso page <= MaxPages
        Return collected
    End Function

    ''' <summary>
    ''' Returns the total cart quantity for each offer id (entityProduct.id), summed across all
    ''' sellers. Items without an offer id are skipped, and a missing quantity counts as 0. Example:
    ''' the same offer listed with quantities 2 and 3 maps to 5.
    ''' </summary>
    Public Async Function CartOffersAsync(cartId As Long, ct As CancellationToken) As Task(Of Dictionary(Of String, Decimal))
        Dim root = Await SendAsync(HttpMethod.Get, "/api/v2/cart/" & cartId.ToString(CultureInfo.InvariantCulture) & "/items", Nothing, ct)
        Dim inCart As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        Dim dataObject = TryCast(root("data"), JObject)
        Dim sellers = If(dataObject Is Nothing, Nothing, TryCast(dataObject("sellers"), JArray))
        If sellers Is Nothing Then Return inCart
        For Each seller As JToken In sellers
            Dim items = TryCast(seller("items"), JArray)
            If items Is Nothing Then Continue For
            For Each item As JToken In items
                Dim entityProduct = TryCast(item("entityProduct"), JObject)
                Dim offerId = If(entityProduct Is Nothing, "", ScalarText(entityProduct("id")))
                If offerId = "" Then Continue For
                Dim qty = AumetMatchEngine.NumOf(item("quantity")).GetValueOrDefault()
                ' TryGetValue leaves 0 when the key is new, so the first quantity is added to
                ' zero.
                Dim runningQty As Decimal = Nothing
                inCart.TryGetValue(offerId, runningQty)
                inCart(offerId) = runningQty + qty
            Next
        Next
        Return inCart
    End Function

    Public Async Function AddToCartAsync(cartId As Long, pharmacyId As Integer, offerId As String, quantity As Integer, ct As CancellationToken) As Task
        Dim offerLong As Long
        ' All ids and the quantity must be positive, and the offer id must parse as a Long, before
        ' anything is sent.
        If Not Long.TryParse(offerId, offerLong) OrElse offerLong <= 0 OrElse quantity <= 0 OrElse pharmacyId <= 0 OrElse cartId <= 0 Then
            Throw New AumetNativeException("bad_input", "بيانات السطر ناقصة.")
        End If
        Dim payload As New JObject From {
            {"entity_id", pharmacyId},
            {"quantity", quantity},
            {"entity_product_id", offerLong},
            {"payment_method_id", 2},
            {"withoutCartResponse", 1},
            {"with_replace", 1},
            {"source", JValue.CreateNull()}
        }
        Dim root = Await SendAsync(HttpMethod.Post, "/api/v2/cart/" & cartId.ToString(CultureInfo.InvariantCulture) & "/items", payload.ToString(Newtonsoft.Json.Formatting.None), ct)
        Dim success = root("success")
        ' Only an explicit false in success counts as a rejection; a missing or non-boolean
        ' success field is treated as accepted.
        If success IsNot Nothing AndAlso success.Type = JTokenType.Boolean AndAlso Not success.ToObject(Of Boolean)() Then
            Throw New AumetNativeException("cart_rejected", "أوميت رفض الإضافة: " & ScalarText(root("message")))
        End If
    End Function

    Public Async Function MinOrdersAsync(pharmacyId As Integer, ct As CancellationToken) As Task(Of Dictionary(Of String, Decimal))
        Dim minOrders As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        ' Delegates to the settings service with this session's token; a null result is treated as
        ' no distributors.
        Dim distributors = Await AumetOnlineOrderService.GetDistributorsWithFallbackAsync(config, pharmacyId, token, ct)
        For Each distributor As AumetDistributorInfo In If(distributors, New List(Of AumetDistributorInfo))
            ' Only distributors with a positive id and a positive minimum are kept, keyed by the
            ' id as an invariant string; a repeated id keeps the last value seen.
            If distributor.DistributorId > 0 AndAlso distributor.MinOrderValue > 0 Then
                minOrders(distributor.DistributorId.ToString(CultureInfo.InvariantCulture)) = distributor.MinOrderValue
            End If
        Next
        Return minOrders
    End Function

End Class

' Wraps the marketplace's HTTP API for online pharmacy ordering, and also keeps settings and a
' local JSON history of submitted orders. Each public async method builds its URL from
' ResolveBaseUrl, opens a short-lived HttpClient from CreateClient with the bearer token that
' LoginAsync returns, and parses the reply loosely as a JToken. Replies vary in shape, so private
' helpers try lists of property names or dotted paths in priority order and fall back to recursive
' searches of the whole tree. GetDistributorsWithFallbackAsync works out which pharmacy entity id
' the server accepts and writes it back into the settings object it was given. Submission results
' become history entries through BuildOrderTrackingEntry, which AppendOrderTrackingHistory then
' stores.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Threading
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Holds only shared members and no shared mutable fields, so every call depends only on the
''' settings object, token and arguments passed to it.
''' </summary>
Public NotInheritable Class AumetOnlineOrderService
    ''' <summary>
    ''' Used in two places: LoadSettings falls back to it when no base URL is stored, and
    ''' ResolveBaseUrl falls back to it when the settings value is blank.
    ''' </summary>
    Private Const DefaultBaseUrl As String = "https://marketplace.aumet.com"
    ''' <summary>
    ''' Bare file name; GetOrderTrackingHistoryFilePath places it in the application's base
    ''' directory, so the history belongs to that install folder.
    ''' </summary>
    Private Const OrderTrackingHistoryFileName As String = "aumet_order_tracking_history.json"

    ''' <summary>
    ''' Private so that no instance can be created; callers use the shared members directly.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each API call gets its own client, which the caller disposes in a Using block. The 60-second
    ''' timeout applies per request, so a paged loop can take much longer in total. In Visual Basic,
    ''' Nothing compares equal to "", so a null token adds no Authorization header, the same as an
    ''' empty one. LoginAsync relies on this by calling with no token.
    ''' </summary>
    Private Shared Function CreateClient(Optional bearerToken As String = "") As HttpClient
        Dim client As New HttpClient()
        client.Timeout = TimeSpan.FromSeconds(60)
        client.DefaultRequestHeaders.Accept.Clear()
        client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

        If bearerToken <> "" Then
            client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", bearerToken)
        End If

        Return client
    End Function

    ''' <summary>
    ''' Makes sure the settings file exists before any read. Every key is read from one section, and
    ''' string values are trimmed so that stray spaces never reach URLs or the login payload. The
    ''' third argument of each getter is the fallback passed in. PharmacyId falls back to 0, and
    ''' AddCandidateId later ignores 0 as a candidate.
    ''' </summary>
    Public Shared Function LoadSettings() As AumetOnlineOrderSettings
        AppRuntimeSettings.EnsureAppSettingsFile()

        Return New AumetOnlineOrderSettings With {
            .PharmacyName = AppRuntimeSettings.GetSettingValue("AumetOnlineOrder", "PharmacyName", "").Trim(),
            .PharmacySerial = AppRuntimeSettings.GetSettingValue("AumetOnlineOrder", "PharmacySerial", "").Trim(),
            .Mobile = AppRuntimeSettings.GetSettingValue("AumetOnlineOrder", "Mobile", "").Trim(),
            .PharmacyEmail = AppRuntimeSettings.GetSettingValue("AumetOnlineOrder", "PharmacyEmail", "orders@pharmacy.example").Trim(),
            .Password = AppRuntimeSettings.GetSettingValue("AumetOnlineOrder", "Password", "").Trim(),
            .BaseUrl = AppRuntimeSettings.GetSettingValue("AumetOnlineOrder", "BaseUrl", DefaultBaseUrl).Trim(),
            .CountryId = AppRuntimeSettings.GetIntegerSetting("AumetOnlineOrder", "CountryId", 32),
            .PharmacyId = AppRuntimeSettings.GetIntegerSetting("AumetOnlineOrder", "PharmacyId", 0)
        }
    End Function

    ''' <summary>
    ''' Mirrors LoadSettings key for key. Each string is replaced with a fallback before Trim is
    ''' called, so a property left as Nothing does not throw here. The integers are written as they
    ''' are, with no range check.
    ''' </summary>
    Public Shared Sub SaveSettings(settings As AumetOnlineOrderSettings)
        AppRuntimeSettings.EnsureAppSettingsFile()
        AppRuntimeSettings.SetSettingValue("AumetOnlineOrder", "PharmacyName", If(settings.PharmacyName, "").Trim())
        AppRuntimeSettings.SetSettingValue("AumetOnlineOrder", "PharmacySerial", If(settings.PharmacySerial, "").Trim())
        AppRuntimeSettings.SetSettingValue("AumetOnlineOrder", "Mobile", If(settings.Mobile, "").Trim())
        AppRuntimeSettings.SetSettingValue("AumetOnlineOrder", "PharmacyEmail", If(settings.PharmacyEmail, "orders@pharmacy.example").Trim())
        AppRuntimeSettings.SetSettingValue("AumetOnlineOrder", "Password", If(settings.Password, "").Trim())
        AppRuntimeSettings.SetSettingValue("AumetOnlineOrder", "BaseUrl", If(settings.BaseUrl, DefaultBaseUrl).Trim())
        AppRuntimeSettings.SetIntegerSetting("AumetOnlineOrder", "CountryId", settings.CountryId)
        AppRuntimeSettings.SetIntegerSetting("AumetOnlineOrder", "PharmacyId", settings.PharmacyId)
    End Sub

    ''' <summary>
    ''' Returns the history with the newest entry first. A missing file, an all-whitespace file, or
    ''' the JSON literal null each give a new empty list and not Nothing. Callers can therefore
    ''' insert into the result without a null check.
    ''' </summary>
    Public Shared Function LoadOrderTrackingHistory(Optional throwOnError As Boolean = False) As List(Of AumetOrderTrackingInfo)
        Dim historyPath = GetOrderTrackingHistoryFilePath()

        If Not File.Exists(historyPath) Then
            Return New List(Of AumetOrderTrackingInfo)()
        End If

        ' An unreadable or unparseable history file yields an empty list instead of an exception,
        ' unless throwOnError is set, so an append does not overwrite the file with a partial list.
        Try
            Dim json = File.ReadAllText(historyPath, Encoding.UTF8).Trim()
            If json = "" Then Return New List(Of AumetOrderTrackingInfo)()

            Dim items = JsonConvert.DeserializeObject(Of List(Of AumetOrderTrackingInfo))(json)
            If items Is Nothing Then Return New List(Of AumetOrderTrackingInfo)()

            ' The sort by CreatedAt descending keeps index 0 as the newest entry.
            ' AppendOrderTrackingHistory depends on this when it inserts at position 0.
            Return items.OrderByDescending(Function(item) item.CreatedAt).ToList()
        Catch When Not throwOnError
            Return New List(Of AumetOrderTrackingInfo)()
        End Try
    End Function

    ''' <summary>
    ''' Stores one entry in two places independently: the local JSON file and
    ''' PurchaseOrderHistory.SaveOnlineOrder. A failure in one does not stop the attempt on the
    ''' other. Each failure is collected with its own prefix, and all failures are reported together
    ''' in a single warning box. A null entry is ignored without any message.
    ''' </summary>
    Public Shared Sub AppendOrderTrackingHistory(entry As AumetOrderTrackingInfo)
        If entry Is Nothing Then Return

        Dim saveErrors As New List(Of String)()

        Try
            ' If loading throws, the Insert and Save calls below are skipped, so the file stays as
            ' it was. The error is recorded as a local-copy failure.
            Dim history = LoadOrderTrackingHistory(True)
            ' The whole list is written back, so every append rewrites the entire file with the
            ' new entry at the top.
            history.Insert(0, entry)
            SaveOrderTrackingHistory(history)
        Catch ex As Exception
            saveErrors.Add("النسخة المحلية: " & ex.Message)
        End Try

        Try
            ' Runs even when the local save failed, so the database copy does not depend on the
            ' file being readable.
            PurchaseOrderHistory.SaveOnlineOrder(entry)
        Catch ex As Exception
            saveErrors.Add("نسخة قاعدة البيانات: " & ex.Message)
        End Try

        ' The box appears only when at least one store failed. Its text joins the reasons with
        ' CRLF, one per line, beneath the fixed warning.
        If saveErrors.Count > 0 Then
            MessageBox.Show(
                "تم استلام نتيجة الطلب، لكن تعذر حفظ بعض نسخ السجل. لا تعِد إرسال الطلب لمجرد هذا التنبيه." & vbCrLf & String.Join(vbCrLf, saveErrors),
                "حفظ طلب أون لاين",
                MessageBoxButtons.OK,
                MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' A null result is recorded as a failed send with an empty message and empty raw JSON.
    ''' Otherwise Success picks the status text, and Message and RawJson are copied after
    ''' null-to-empty and Trim. CreatedAt is local time, which is the key the history list sorts on.
    ''' The redirect URL and bulk order id are then read from the raw reply. For example, a reply
    ''' whose data.redirect_url ends in "?bulk_order_id=57&amp;tab=a" gives BulkOrderId "57".
    ''' </summary>
    Public Shared Function BuildOrderTrackingEntry(result As AumetOperationResult, pharmacyId As Integer, productCount As Integer, distributorCount As Integer) As AumetOrderTrackingInfo
        Dim entry As New AumetOrderTrackingInfo With {
            .CreatedAt = DateTime.Now,
            .StatusText = If(result IsNot Nothing AndAlso result.Success, "تم الإرسال", "فشل الإرسال"),
            .Message = If(result IsNot Nothing, If(result.Message, "").Trim(), ""),
            .PharmacyId = pharmacyId,
            .ProductCount = productCount,
            .DistributorCount = distributorCount,
            .RawJson = If(result IsNot Nothing, If(result.RawJson, "").Trim(), "")
        }

        ' RawJson is never Nothing at this point. ExtractRedirectUrlFromResponse relies on that
        ' because it calls Trim on its argument directly.
        entry.RedirectUrl = ExtractRedirectUrlFromResponse(entry.RawJson)
        ' This works on the already extracted URL, so an empty RedirectUrl always leads to an
        ' empty BulkOrderId.
        entry.BulkOrderId = ExtractBulkOrderIdFromRedirectUrl(entry.RedirectUrl)

        Return entry
    End Function

    ''' <summary>
    ''' Builds the text of the exceptions and failed results thrown or returned by the API methods.
    ''' For example, prefix P with body {"message":"Invalid"} gives "P: Invalid". A blank body gives
    ''' just "P".
    ''' </summary>
    Private Shared Function BuildApiErrorMessage(prefix As String, responseText As String) As String
        Dim detail As String = ExtractApiErrorMessage(responseText)

        If detail = "" Then
            detail = responseText.Trim()
        End If

        ' ExtractApiErrorMessage already falls back to the trimmed body. So detail is empty here
        ' only when the body was blank, and then the prefix alone is returned with no dangling
        ' colon.
        If detail = "" Then
            Return prefix
        End If

        Return prefix & ": " & detail
    End Function

    ''' <summary>
    ''' Looks anywhere in the JSON tree for a title-like value and a message-like value. The
    ''' case-insensitive recursive search takes the first match in document order for each name, and
    ''' tries the names in the order listed. For example, {"error":"Unauthorized","message":"Token
    ''' expired"} gives "Unauthorized - Token expired". A body that is not JSON, or that has none of
    ''' the names, comes back as its trimmed raw text.
    ''' </summary>
    Private Shared Function ExtractApiErrorMessage(responseText As String) As String
        If String.IsNullOrWhiteSpace(responseText) Then
            Return ""
        End If

        Try
            Dim root As JToken = JToken.Parse(responseText)
            ' If an "error" property holds an object and not a string, the recursive lookup
            ' returns that object's JSON text, and that text becomes the title.
            Dim title As String = FindFirstNonEmptyString(root, New String() {"title", "error", "error_title"})
            Dim message As String = FindFirstNonEmptyString(root, New String() {"message", "error_description", "detail", "details"})

            If title <> "" AndAlso message <> "" Then
                Return title & " - " & message
            End If

            If message <> "" Then
                Return message
            End If

            If title <> "" Then
                Return title
            End If
        Catch
        End Try

        Return responseText.Trim()
    End Function

    ''' <summary>
    ''' Null settings and a blank value both give DefaultBaseUrl. TrimEnd removes every trailing
    ''' slash, not just one, so that paths like "/api/order" can be appended with exactly one
    ''' separator.
    ''' </summary>
    Private Shared Function ResolveBaseUrl(settings As AumetOnlineOrderSettings) As String
        Dim value As String = ""

        If settings IsNot Nothing Then
            value = If(settings.BaseUrl, "").Trim()
        End If

        If value = "" Then
            value = DefaultBaseUrl
        End If

        Return value.TrimEnd("/"c)
    End Function

    ''' <summary>
    ''' Builds a multi-line text of labelled product fields, followed by a flattened dump of every
    ''' leaf in the raw item. AddDetailLine drops blank values. The id is shown only when above 0,
    ''' and the price only when above 0, formatted with invariant culture as "0.00" (12.5 becomes
    ''' "12.50"). If productInfo is Nothing, only the flattened dump appears, under its heading.
    ''' </summary>
    Private Shared Function BuildMarketplaceProductDetailsText(productInfo As AumetMarketplaceProductInfo, item As JToken) As String
        Dim lines As New List(Of String)()

        AddDetailLine(lines, "ID", If(productInfo IsNot Nothing AndAlso productInfo.ProductId > 0, productInfo.ProductId.ToString(CultureInfo.InvariantCulture), ""))
        AddDetailLine(lines, "الكود", If(productInfo Is Nothing, "", productInfo.ProductCode))
        AddDetailLine(lines, "الاسم العربي", If(productInfo Is Nothing, "", productInfo.ProductNameAr))
        AddDetailLine(lines, "الاسم الإنجليزي", If(productInfo Is Nothing, "", productInfo.ProductNameEn))
        AddDetailLine(lines, "الباركود", If(productInfo Is Nothing, "", productInfo.Barcode))
        AddDetailLine(lines, "السعر", If(productInfo IsNot Nothing AndAlso productInfo.Price > 0D, productInfo.Price.ToString("0.00", CultureInfo.InvariantCulture), ""))
        AddDetailLine(lines, "الشركة", If(productInfo Is Nothing, "", productInfo.ManufacturerName))
        AddDetailLine(lines, "التصنيف", If(productInfo Is Nothing, "", productInfo.CategoryName))
        AddDetailLine(lines, "الشكل الدوائي", If(productInfo Is Nothing, "", productInfo.FormName))
        AddDetailLine(lines, "الاسم العلمي", If(productInfo Is Nothing, "", productInfo.ScientificName))
        AddDetailLine(lines, "الوحدة", If(productInfo Is Nothing, "", productInfo.UnitName))
        AddDetailLine(lines, "الحجم/التركيز", If(productInfo Is Nothing, "", productInfo.PackageSize))
        AddDetailLine(lines, "الوصف", If(productInfo Is Nothing, "", productInfo.DescriptionText))

        ' The dump repeats the raw values behind the labelled fields above, together with every
        ' other leaf of the item that the labels do not cover.
        Dim extraLines As List(Of String) = FlattenTokenDetails(item)

        If extraLines.Count > 0 Then
            lines.Add("")
            lines.Add("جميع التفاصيل المستخرجة:")
            lines.AddRange(extraLines)
        End If

        Return String.Join(Environment.NewLine, lines.ToArray())
    End Function

    ''' <summary>
    ''' Same layout as BuildMarketplaceProductDetailsText, with extra labelled lines for display
    ''' name, product type and concentration, and some labels reworded.
    ''' SearchMarketplaceProductsAsync fills DetailsText with this version.
    ''' </summary>
    Private Shared Function BuildMarketplaceProductDetailsTextV2(productInfo As AumetMarketplaceProductInfo, item As JToken) As String
        Dim lines As New List(Of String)()

        AddDetailLine(lines, "ID", If(productInfo IsNot Nothing AndAlso productInfo.ProductId > 0, productInfo.ProductId.ToString(CultureInfo.InvariantCulture), ""))
        AddDetailLine(lines, "الكود", If(productInfo Is Nothing, "", productInfo.ProductCode))
        AddDetailLine(lines, "اسم الصنف", If(productInfo Is Nothing, "", productInfo.DisplayName))
        AddDetailLine(lines, "الاسم العربي", If(productInfo Is Nothing, "", productInfo.ProductNameAr))
        AddDetailLine(lines, "الاسم الإنجليزي", If(productInfo Is Nothing, "", productInfo.ProductNameEn))
        AddDetailLine(lines, "الباركود", If(productInfo Is Nothing, "", productInfo.Barcode))
        AddDetailLine(lines, "السعر", If(productInfo IsNot Nothing AndAlso productInfo.Price > 0D, productInfo.Price.ToString("0.00", CultureInfo.InvariantCulture), ""))
        AddDetailLine(lines, "الشركة المنتجة", If(productInfo Is Nothing, "", productInfo.ManufacturerName))
        AddDetailLine(lines, "نوع الصنف", If(productInfo Is Nothing, "", productInfo.ProductTypeName))
        AddDetailLine(lines, "التصنيف", If(productInfo Is Nothing, "", productInfo.CategoryName))
        AddDetailLine(lines, "الشكل الدوائي", If(productInfo Is Nothing, "", productInfo.FormName))
        AddDetailLine(lines, "المادة الفعالة", If(productInfo Is Nothing, "", productInfo.ScientificName))
        AddDetailLine(lines, "التركيز", If(productInfo Is Nothing, "", productInfo.ConcentrationText))
        AddDetailLine(lines, "الوحدة", If(productInfo Is Nothing, "", productInfo.UnitName))
        AddDetailLine(lines, "الحجم/العبوة", If(productInfo Is Nothing, "", productInfo.PackageSize))
        AddDetailLine(lines, "الوصف", If(productInfo Is Nothing, "", productInfo.DescriptionText))

        ' The blank line and heading are added only when the item has at least one non-blank leaf,
        ' so an empty item leaves no trailing header.
        Dim extraLines As List(Of String) = FlattenTokenDetails(item)

        If extraLines.Count > 0 Then
            lines.Add("")
            lines.Add("جميع التفاصيل المستخرجة:")
            lines.AddRange(extraLines)
        End If

        Return String.Join(Environment.NewLine, lines.ToArray())
    End Function

    ''' <summary>
    ''' Writes "title: value" only when the trimmed value is non-blank. This is why the details text
    ''' never shows empty labels. A null list is ignored.
    ''' </summary>
    Private Shared Sub AddDetailLine(lines As List(Of String), title As String, value As String)
        If lines Is Nothing Then Return

        Dim cleanValue As String = If(value, "").Trim()
        If cleanValue = "" Then Return

        lines.Add(title & ": " & cleanValue)
    End Sub

    ''' <summary>
    ''' Turns a JSON token into "path = value" lines, one per non-blank leaf, in document order. For
    ''' example, {"a":{"b":1},"c":["x","y"]} gives "a.b = 1", "c[0] = x" and "c[1] = y". A null
    ''' token gives an empty list.
    ''' </summary>
    Private Shared Function FlattenTokenDetails(token As JToken) As List(Of String)
        Dim lines As New List(Of String)()

        AppendFlattenedToken(lines, "", token)

        Return lines
    End Function

    ''' <summary>
    ''' Recursive worker for FlattenTokenDetails. Objects extend the path with ".name" and arrays
    ''' with "[index]". Empty objects and empty arrays add nothing, and only scalar leaves produce
    ''' lines.
    ''' </summary>
    Private Shared Sub AppendFlattenedToken(lines As List(Of String), path As String, token As JToken)
        If lines Is Nothing OrElse token Is Nothing Then
            Return
        End If

        Select Case token.Type
            Case JTokenType.Object
                For Each prop As JProperty In token.Children(Of JProperty)()
                    ' At the root the path is empty, so the first property name is used without a
                    ' leading dot.
                    Dim nextPath As String = If(path = "", prop.Name, path & "." & prop.Name)
                    AppendFlattenedToken(lines, nextPath, prop.Value)
                Next

            Case JTokenType.Array
                Dim index As Integer = 0
                For Each child As JToken In token.Children()
                    ' Index notation is appended even to an empty path, so a top-level array's
                    ' elements appear as "[0]", "[1]" and so on.
                    Dim nextPath As String = String.Format(CultureInfo.InvariantCulture, "{0}[{1}]", path, index)
                    AppendFlattenedToken(lines, nextPath, child)
                    index += 1
                Next

            Case Else
                ' Leaf values whose text is blank after Trim are skipped, which keeps the dump
                ' free of empty entries.
                Dim cleanValue As String = token.ToString().Trim()
                If cleanValue <> "" Then
                    lines.Add(path & " = " & cleanValue)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Serialises the full list as indented JSON and overwrites the file in UTF-8. Callers pass the
    ''' complete history, because anything left out of the list is gone from disk.
    ''' </summary>
    Private Shared Sub SaveOrderTrackingHistory(history As List(Of AumetOrderTrackingInfo))
        Dim historyPath = GetOrderTrackingHistoryFilePath()
        Dim json = JsonConvert.SerializeObject(history, Formatting.Indented)
        File.WriteAllText(historyPath, json, Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' Resolved against the AppDomain base directory and not the current working directory, so the
    ''' location does not change with how the program was started.
    ''' </summary>
    Private Shared Function GetOrderTrackingHistoryFilePath() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, OrderTrackingHistoryFileName)
    End Function

    ''' <summary>
    ''' Tries the dotted paths in order and returns the first value that exists and is not JSON
    ''' null. A blank or non-JSON reply gives "". The argument must not be Nothing, because Trim is
    ''' called on it before the Try block.
    ''' </summary>
    Private Shared Function ExtractRedirectUrlFromResponse(rawJson As String) As String
        If rawJson.Trim() = "" Then Return ""

        Try
            Dim root As JToken = JToken.Parse(rawJson)
            Return FindValueByPath(root, New String() {"data.redirect_url", "redirect_url", "data.url", "url"})
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Parses the query string by hand. With no "?" or a "?" as the last character, the result is
    ''' "". Pairs are split on "&amp;", and the key is compared case-insensitively. The value is
    ''' percent-decoded, then trimmed. For example, "...?x=1&amp;Bulk_Order_Id=12%20" gives "12".
    ''' The first matching pair wins. A "#" fragment is not stripped, so "bulk_order_id=5#top" gives
    ''' "5#top".
    ''' </summary>
    Private Shared Function ExtractBulkOrderIdFromRedirectUrl(redirectUrl As String) As String
        Dim cleanUrl As String = If(redirectUrl, "").Trim()
        If cleanUrl = "" Then Return ""

        Dim questionIndex As Integer = cleanUrl.IndexOf("?"c)
        If questionIndex < 0 OrElse questionIndex >= cleanUrl.Length - 1 Then Return ""

        Dim queryPart As String = cleanUrl.Substring(questionIndex + 1)
        Dim parts As String() = queryPart.Split("&"c)

        For Each part In parts
            Dim separatorIndex As Integer = part.IndexOf("="c)
            ' An index of -1 (no "=") and an index of 0 (an empty key such as "=5") are both
            ' skipped.
            If separatorIndex <= 0 Then Continue For

            Dim key As String = part.Substring(0, separatorIndex).Trim()
            If Not String.Equals(key, "bulk_order_id", StringComparison.OrdinalIgnoreCase) Then Continue For

            Return Uri.UnescapeDataString(part.Substring(separatorIndex + 1)).Trim()
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Adds a positive id only once and keeps the first-seen order. The two collections must always
    ''' be updated together, because the set is the only duplicate check. Zero and negative ids are
    ''' dropped, so a missing lookup that returned 0 never becomes a candidate.
    ''' </summary>
    Private Shared Sub AddCandidateId(candidateIds As List(Of Integer), seenIds As HashSet(Of Integer), candidateId As Integer)
        If candidateId <= 0 Then Return
        If seenIds.Contains(candidateId) Then Return

        seenIds.Add(candidateId)
        candidateIds.Add(candidateId)
    End Sub

    ''' <summary>
    ''' Produces an ordered list of entity ids to try for the distributor lookup. First come named
    ''' locations in a fixed preference order, then any id-like integers found by scanning the whole
    ''' reply, up to 60 in total. Blank or invalid JSON gives an empty list. The argument must not
    ''' be Nothing, because Trim is called on it before the Try block.
    ''' </summary>
    Private Shared Function ExtractPharmacyCandidateIds(rawJson As String) As List(Of Integer)
        Dim candidateIds As New List(Of Integer)()
        Dim seenIds As New HashSet(Of Integer)()

        If rawJson.Trim() = "" Then Return candidateIds

        Try
            Dim root As JToken = JToken.Parse(rawJson)
            ' Many of these lookups can return the same id, for example the account entity id and
            ' ResolveBestPharmacyId's result. AddCandidateId removes such repeats, and missing
            ' paths come back as 0, which it drops.
            Dim directCandidates As Integer() = {
                ResolveBestPharmacyId(root),
                ExtractAccountEntityId(root),
                FindValueByPathAsInteger(root, New String() {"pharmacy.id", "data.pharmacy.id"}),
                FindValueByPathAsInteger(root, New String() {"entity.parent_entity.id", "data.entity.parent_entity.id"}),
                FindValueByPathAsInteger(root, New String() {"entity.parent.id", "data.entity.parent.id"}),
                FindValueByPathAsInteger(root, New String() {"entity.root_entity.id", "data.entity.root_entity.id"}),
                FindValueByPathAsInteger(root, New String() {"entity.main_entity.id", "data.entity.main_entity.id"}),
                FindValueByPathAsInteger(root, New String() {"entity.organization.id", "data.entity.organization.id"}),
                FindValueByPathAsInteger(root, New String() {"entity.id", "data.entity.id"}),
                FindFirstIntegerValue(root, New String() {"pharmacy_id", "pharmacyId", "parent_entity_id", "parentEntityId", "main_entity_id", "mainEntityId", "root_entity_id", "rootEntityId", "entity_id", "entityId"})
            }

            For Each candidateId As Integer In directCandidates
                AddCandidateId(candidateIds, seenIds, candidateId)
            Next

            ' The cap of 60 includes the direct candidates already added. It limits how many
            ' entity ids GetDistributorsWithFallbackAsync can end up requesting.
            CollectCandidateIdsRecursive(root, candidateIds, seenIds, 60)
        Catch
        End Try

        Return candidateIds
    End Function

    ''' <summary>
    ''' Looks for an account entity id under "data.accounts" first, then under top-level "accounts".
    ''' For each array it makes two passes. The first pass returns an entity whose type is
    ''' "pharmacy" (any case). The second returns the first positive entity id of any type. For
    ''' example, [{entity:{type:"distributor",id:4}},{entity:{type:"Pharmacy",id:9}}] gives 9, and
    ''' without the second element it gives 4. If nothing matches, the result is 0.
    ''' </summary>
    Private Shared Function ExtractAccountEntityId(root As JToken) As Integer
        If root Is Nothing Then Return 0

        For Each arrayPath As String In {"data.accounts", "accounts"}
            Dim accounts As JToken = FindTokenByPath(root, arrayPath)
            ' The path may be missing or may hold a non-array. Either way that path is skipped,
            ' and the second path is still tried.
            If TypeOf accounts IsNot JArray Then Continue For

            For Each account As JToken In CType(accounts, JArray)
                If account Is Nothing OrElse account.Type <> JTokenType.Object Then Continue For

                Dim entityToken As JToken = account("entity")
                If entityToken Is Nothing OrElse entityToken.Type <> JTokenType.Object Then Continue For

                Dim entityType As String = FindValueByPath(entityToken, New String() {"type"}).Trim()
                Dim entityId As Integer = FindValueByPathAsInteger(entityToken, New String() {"id"})

                If entityId > 0 AndAlso String.Equals(entityType, "pharmacy", StringComparison.OrdinalIgnoreCase) Then
                    Return entityId
                End If
            Next

            ' The fallback pass runs only after the whole array had no pharmacy-typed entity. A
            ' pharmacy later in the list therefore beats any earlier entity of another type.
            For Each account As JToken In CType(accounts, JArray)
                If account Is Nothing OrElse account.Type <> JTokenType.Object Then Continue For

                Dim entityToken As JToken = account("entity")
                If entityToken Is Nothing OrElse entityToken.Type <> JTokenType.Object Then Continue For

                Dim entityId As Integer = FindValueByPathAsInteger(entityToken, New String() {"id"})
                If entityId > 0 Then
                    Return entityId
                End If
            Next
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Joins every candidate id that was tried, in order. For example, an error "X" with ids 12 and
    ''' 40 gives "X | Tried Entity Ids: 12, 40". With no last error, a fixed Arabic message is used.
    ''' With no ids, the error text stands alone.
    ''' </summary>
    Private Shared Function BuildDistributorLookupFailureMessage(lastError As Exception, candidateIds As IEnumerable(Of Integer)) As String
        Dim idsText As String = String.Join(", ", candidateIds)
        Dim errorText As String = If(lastError IsNot Nothing, lastError.Message, "تعذر العثور على Entity صالح.")

        If idsText <> "" Then
            Return errorText & " | Tried Entity Ids: " & idsText
        End If

        Return errorText
    End Function

    ''' <summary>
    ''' Scans depth-first in property order. Every property whose lowercased name is "id" or ends in
    ''' "id" (so "entity_id" and "parentId" both qualify) is added when its text parses as an
    ''' integer. It still descends into that property's value. The scan stops once the list holds
    ''' maxCount ids, which counts ids added before the call.
    ''' </summary>
    Private Shared Sub CollectCandidateIdsRecursive(token As JToken, candidateIds As List(Of Integer), seenIds As HashSet(Of Integer), maxCount As Integer)
        If token Is Nothing OrElse candidateIds.Count >= maxCount Then Return

        If token.Type = JTokenType.Object Then
            For Each prop As JProperty In CType(token, JObject).Properties()
                If candidateIds.Count >= maxCount Then Exit For

                If prop.Value IsNot Nothing AndAlso prop.Value.Type <> JTokenType.Null Then
                    Dim propName As String = prop.Name.ToLowerInvariant()
                    ' The "_id" test is covered by the broader "id" suffix test. Any name ending
                    ' in those letters is treated as an id field.
                    If propName = "id" OrElse propName.EndsWith("_id", StringComparison.Ordinal) OrElse propName.EndsWith("id", StringComparison.Ordinal) Then
                        Dim idValue As Integer
                        ' Integer.TryParse rejects decimals such as "12.5", booleans and object
                        ' text, so only whole-number values are counted.
                        If Integer.TryParse(prop.Value.ToString().Trim(), idValue) Then
                            AddCandidateId(candidateIds, seenIds, idValue)
                        End If
                    End If
                End If

                CollectCandidateIdsRecursive(prop.Value, candidateIds, seenIds, maxCount)
            Next
        ElseIf token.Type = JTokenType.Array Then
            For Each child As JToken In token.Children()
                If candidateIds.Count >= maxCount Then Exit For
                CollectCandidateIdsRecursive(child, candidateIds, seenIds, maxCount)
            Next
        End If
    End Sub

    ''' <summary>
    ''' True only when the message contains both server fragments, ignoring case.
    ''' BuildApiErrorMessage keeps the server's own message text, so an entity-not-found reply from
    ''' the distributor request reaches this check. In GetDistributorsWithFallbackAsync, this is the
    ''' only failure that moves on to the next candidate id.
    ''' </summary>
    Private Shared Function IsEntityNotFoundError(message As String) As Boolean
        Dim cleanMessage As String = If(message, "").Trim()
        If cleanMessage = "" Then Return False

        Return cleanMessage.IndexOf("No query results for model", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso
               cleanMessage.IndexOf("Models\Entity", StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    ''' <summary>
    ''' Returns the first positive id found, in this priority order: an account entity id, then
    ''' pharmacy.id, then parent, root, main and organization entity ids, then the pharmacy_id-style
    ''' and parent-style names anywhere in the tree. The entity's own id and bare entity_id come
    ''' last. A reply with none of these gives 0.
    ''' </summary>
    Private Shared Function ResolveBestPharmacyId(root As JToken) As Integer
        Dim accountEntityId As Integer = ExtractAccountEntityId(root)
        If accountEntityId > 0 Then Return accountEntityId

        ' Computed up front but placed near the end of the candidates, so it is used only when no
        ' parent-like or pharmacy-specific id exists.
        Dim entityObjectId As Integer = FindValueByPathAsInteger(root, New String() {"entity.id", "data.entity.id", "pharmacy.entity.id", "data.pharmacy.entity.id"})
        Dim candidates As Integer() = {
            FindValueByPathAsInteger(root, New String() {"pharmacy.id", "data.pharmacy.id"}),
            FindValueByPathAsInteger(root, New String() {"entity.parent_entity.id", "data.entity.parent_entity.id"}),
            FindValueByPathAsInteger(root, New String() {"entity.parent.id", "data.entity.parent.id"}),
            FindValueByPathAsInteger(root, New String() {"entity.root_entity.id", "data.entity.root_entity.id"}),
            FindValueByPathAsInteger(root, New String() {"entity.main_entity.id", "data.entity.main_entity.id"}),
            FindValueByPathAsInteger(root, New String() {"entity.organization.id", "data.entity.organization.id"}),
            FindValueByPathAsInteger(root, New String() {"entity.parent_entity_id", "data.entity.parent_entity_id"}),
            FindValueByPathAsInteger(root, New String() {"entity.parent_id", "data.entity.parent_id"}),
            FindFirstIntegerValue(root, New String() {"pharmacy_id", "pharmacyId"}),
            FindFirstIntegerValue(root, New String() {"parent_entity_id", "parentEntityId", "main_entity_id", "mainEntityId", "root_entity_id", "rootEntityId"}),
            entityObjectId,
            FindFirstIntegerValue(root, New String() {"entity_id", "entityId"})
        }

        For Each candidate As Integer In candidates
            If candidate > 0 Then Return candidate
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Tries each dotted path and returns the first one that holds an array. Otherwise it returns
    ''' the first array anywhere in the tree. A root that is itself an array fails every path
    ''' lookup, and is then returned by the recursive fallback. Nothing comes back only when the
    ''' tree contains no array at all.
    ''' </summary>
    Private Shared Function FindFirstArrayByPaths(root As JToken, paths As IEnumerable(Of String)) As JArray
        If root Is Nothing Then Return Nothing

        For Each path As String In paths
            Dim token As JToken = FindTokenByPath(root, path)

            If TypeOf token Is JArray Then
                Return CType(token, JArray)
            End If
        Next

        Return FindFirstArrayRecursive(root)
    End Function

    ''' <summary>
    ''' Gives display JSON. A JToken is indented directly. Any other value is converted with
    ''' ToString and trimmed, then re-indented if it parses as JSON, or returned unchanged if not.
    ''' Nothing and blank text both give "". GetPharmacyOrderDetailsAsync relies on the raw-text
    ''' path for non-JSON bodies.
    ''' </summary>
    Private Shared Function ToPrettyJson(value As Object) As String
        If value Is Nothing Then
            Return ""
        End If

        If TypeOf value Is JToken Then
            Return CType(value, JToken).ToString(Formatting.Indented)
        End If

        Dim rawText As String = value.ToString().Trim()
        If rawText = "" Then Return ""

        Try
            Return JToken.Parse(rawText).ToString(Formatting.Indented)
        Catch
            Return rawText
        End Try
    End Function

    ''' <summary>
    ''' Accepts a top-level array directly. Otherwise it checks the common wrapper names one level
    ''' down, and then takes the first array anywhere, so a paged reply {"data":[...]} yields data.
    ''' </summary>
    Private Shared Function FindDistributorArray(root As JToken) As JArray
        If TypeOf root Is JArray Then
            Return CType(root, JArray)
        End If

        For Each pathName As String In {"data", "items", "distributors", "results", "rows"}
            Dim token As JToken = FindTokenByPath(root, pathName)
            If TypeOf token Is JArray Then
                Return CType(token, JArray)
            End If
        Next

        Return FindFirstArrayRecursive(root)
    End Function

    ''' <summary>
    ''' Returns the first positive minimum order value from three sources in turn: the direct names,
    ''' the entries of the two minimum-order arrays (limit first), and brand_page.order_limit
    ''' entries. If all fail, it returns 0. For example, {"minimum_order_value":[{"limit":"150.5"}]}
    ''' gives 150.5.
    ''' </summary>
    Private Shared Function ExtractDistributorMinOrderValue(item As JToken) As Decimal
        ' The name searches are recursive, so a matching name nested deeper also counts. When
        ' "minimum_order_value" holds an array, the lookup returns the array's JSON text, which
        ' fails to parse, so the search moves on to the next step.
        Dim directValue As Decimal = FindFirstDecimalValue(item, New String() {"min_order_value", "minOrderValue", "minimum_order_value"})
        If directValue > 0D Then Return directValue

        For Each propName As String In {"minimum_order_value", "minimum_order_value_area"}
            Dim arrayToken As JToken = item(propName)
            If TypeOf arrayToken Is JArray Then
                For Each child As JToken In CType(arrayToken, JArray)
                    directValue = FindFirstDecimalValue(child, New String() {"limit", "minimum_order_value", "min_order_value"})
                    If directValue > 0D Then
                        Return directValue
                    End If
                Next
            End If
        Next

        Dim brandPageLimit As JToken = FindTokenByPath(item, "brand_page.order_limit")
        If TypeOf brandPageLimit Is JArray Then
            For Each child As JToken In CType(brandPageLimit, JArray)
                directValue = FindFirstDecimalValue(child, New String() {"limit"})
                If directValue > 0D Then
                    Return directValue
                End If
            Next
        End If

        Return 0D
    End Function

    ''' <summary>
    ''' Unlike the minimum order value, any non-zero discount is accepted, including negative ones.
    ''' A JSON boolean in has_partner_discount becomes "True", which does not parse as a decimal, so
    ''' it counts as 0. The last source is returned even when it is 0.
    ''' </summary>
    Private Shared Function ExtractDistributorPartnerDiscount(item As JToken) As Decimal
        Dim directDiscount As Decimal = FindFirstDecimalValue(item, New String() {"partnerDiscount", "partner_discount", "discount"})
        If directDiscount <> 0D Then Return directDiscount

        directDiscount = FindFirstDecimalValue(item, New String() {"has_partner_discount"})
        If directDiscount <> 0D Then Return directDiscount

        ' Read only when the first two lookups gave 0. If the nested list object is missing, the
        ' result stays 0.
        Dim aumetListInfo As JToken = FindTokenByPath(item, "aumet_list")
        If aumetListInfo IsNot Nothing Then
            directDiscount = FindFirstDecimalValue(aumetListInfo, New String() {"pharmacy_discount"})
        End If

        Return directDiscount
    End Function

    ''' <summary>
    ''' Joins the unique city names with the Arabic comma "، ". No cities gives "".
    ''' </summary>
    Private Shared Function ExtractDistributorCityName(item As JToken) As String
        Dim cities As List(Of String) = ExtractDistributorCities(item)
        If cities.Count = 0 Then Return ""

        Return String.Join("، ", cities)
    End Function

    ''' <summary>
    ''' Collects area names from both minimum-order arrays, then from every city of every brand-page
    ''' order limit. Duplicates are removed case-insensitively, and first-appearance order is kept.
    ''' The names are joined with the Arabic comma.
    ''' </summary>
    Private Shared Function ExtractDistributorCoverageAreas(item As JToken) As String
        Dim areas As New List(Of String)()
        Dim areaSet As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        AddDistributorAreasFromArray(areas, areaSet, item("minimum_order_value_area"))
        AddDistributorAreasFromArray(areas, areaSet, item("minimum_order_value"))

        Dim brandPageLimit As JToken = FindTokenByPath(item, "brand_page.order_limit")
        If TypeOf brandPageLimit Is JArray Then
            For Each limitItem As JToken In CType(brandPageLimit, JArray)
                Dim cities As JToken = limitItem("cities")
                If TypeOf cities Is JArray Then
                    For Each cityItem As JToken In CType(cities, JArray)
                        AddDistributorAreasFromArray(areas, areaSet, cityItem("areas"))
                    Next
                End If
            Next
        End If

        Return String.Join("، ", areas)
    End Function

    ''' <summary>
    ''' Gathers city names in a fixed order: the item's own city, then the minimum_order_value
    ''' entries, then the minimum_order_value_area entries, then the brand-page cities. Repeats are
    ''' dropped case-insensitively. For plain entries the "city" path is tried before "city_name".
    ''' If "city" holds an object, its JSON text is taken as the name.
    ''' </summary>
    Private Shared Function ExtractDistributorCities(item As JToken) As List(Of String)
        Dim result As New List(Of String)()
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        AddDistributorCityValue(result, seen, FindValueByPath(item, New String() {"city", "city_name"}))

        Dim minimumOrderValue As JToken = item("minimum_order_value")
        If TypeOf minimumOrderValue Is JArray Then
            For Each child As JToken In CType(minimumOrderValue, JArray)
                AddDistributorCityValue(result, seen, FindValueByPath(child, New String() {"city", "city_name"}))
            Next
        End If

        Dim minimumOrderValueArea As JToken = item("minimum_order_value_area")
        If TypeOf minimumOrderValueArea Is JArray Then
            For Each child As JToken In CType(minimumOrderValueArea, JArray)
                AddDistributorCityValue(result, seen, FindValueByPath(child, New String() {"city", "city_name"}))
            Next
        End If

        Dim brandPageLimit As JToken = FindTokenByPath(item, "brand_page.order_limit")
        If TypeOf brandPageLimit Is JArray Then
            For Each child As JToken In CType(brandPageLimit, JArray)
                Dim cities As JToken = child("cities")
                If TypeOf cities Is JArray Then
                    For Each cityItem As JToken In CType(cities, JArray)
                        ' Brand-page cities try "city.city_name" first, so
                        ' {"city":{"city_name":"X"}} gives "X" and not the nested object's JSON
                        ' text.
                        AddDistributorCityValue(result, seen, FindValueByPath(cityItem, New String() {"city.city_name", "city_name", "city"}))
                    Next
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' A token that is not an array is ignored. Elements that are not objects, or that have a blank
    ''' area_name, add nothing.
    ''' </summary>
    Private Shared Sub AddDistributorAreasFromArray(result As List(Of String), seen As HashSet(Of String), token As JToken)
        If TypeOf token IsNot JArray Then Return

        For Each areaItem As JToken In CType(token, JArray)
            Dim areaName As String = FindValueByPath(areaItem, New String() {"area_name"})
            If areaName = "" Then Continue For

            AddDistributorCityValue(result, seen, areaName)
        Next
    End Sub

    ''' <summary>
    ''' Shared by the city and area collectors. The set's case-insensitive comparer makes "X" and
    ''' "x" count as one entry, and the spelling first seen is the one kept.
    ''' </summary>
    Private Shared Sub AddDistributorCityValue(result As List(Of String), seen As HashSet(Of String), rawValue As String)
        Dim cleanValue As String = If(rawValue, "").Trim()
        If cleanValue = "" Then Return
        If seen.Contains(cleanValue) Then Return

        seen.Add(cleanValue)
        result.Add(cleanValue)
    End Sub

    ''' <summary>
    ''' Depth-first in property order. It returns the first array met, but does not search inside
    ''' arrays for deeper ones. A scalar or null token gives Nothing.
    ''' </summary>
    Private Shared Function FindFirstArrayRecursive(token As JToken) As JArray
        If token Is Nothing Then Return Nothing

        If TypeOf token Is JArray Then
            Return CType(token, JArray)
        End If

        If TypeOf token Is JObject Then
            For Each prop As JProperty In CType(token, JObject).Properties()
                Dim found As JArray = FindFirstArrayRecursive(prop.Value)
                If found IsNot Nothing Then Return found
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' The order of the names is the priority, not their position in the document. Each name
    ''' searches the whole tree, and a later name is used only when an earlier one finds nothing. An
    ''' earlier name that matches a blank value counts as not found.
    ''' </summary>
    Private Shared Function FindFirstStringValue(root As JToken, names As IEnumerable(Of String)) As String
        For Each name As String In names
            Dim value As String = FindValueRecursive(root, name)
            If value <> "" Then Return value
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Behaves exactly like FindFirstStringValue; callers use either one.
    ''' </summary>
    Private Shared Function FindFirstNonEmptyString(root As JToken, names As IEnumerable(Of String)) As String
        Return FindFirstStringValue(root, names)
    End Function

    ''' <summary>
    ''' Each name is resolved by the first property found with that name. If that value is not
    ''' integer text, the name is skipped, even when a later property with the same name holds a
    ''' number. For example, an "id" of "abc" falls through to the next name, and "12.0" also fails
    ''' to parse.
    ''' </summary>
    Private Shared Function FindFirstIntegerValue(root As JToken, names As IEnumerable(Of String)) As Integer
        For Each name As String In names
            Dim value As String = FindValueRecursive(root, name)
            Dim number As Integer
            If Integer.TryParse(value, number) Then
                Return number
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Parses with invariant culture and NumberStyles.Any first, so "1,250.50" gives 1250.50. Only
    ''' then does it try the current culture. A name whose value parses under neither is skipped.
    ''' </summary>
    Private Shared Function FindFirstDecimalValue(root As JToken, names As IEnumerable(Of String)) As Decimal
        For Each name As String In names
            Dim value As String = FindValueRecursive(root, name)
            Dim number As Decimal

            If Decimal.TryParse(value, NumberStyles.Any, CultureInfo.InvariantCulture, number) Then
                Return number
            End If

            If Decimal.TryParse(value, number) Then
                Return number
            End If
        Next

        Return 0D
    End Function

    ''' <summary>
    ''' Returns the first path whose token exists and is not JSON null. An existing empty string
    ''' also ends the search, so a blank "seller.name" returns "" without trying the later paths.
    ''' The value's JSON text is returned when it is an object or array.
    ''' </summary>
    Private Shared Function FindValueByPath(root As JToken, paths As IEnumerable(Of String)) As String
        For Each path As String In paths
            Dim token As JToken = FindTokenByPath(root, path)
            If token IsNot Nothing AndAlso token.Type <> JTokenType.Null Then
                Return token.ToString().Trim()
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Only the first existing path is parsed. A non-numeric value there gives 0 without trying
    ''' later paths.
    ''' </summary>
    Private Shared Function FindValueByPathAsInteger(root As JToken, paths As IEnumerable(Of String)) As Integer
        Dim value As String = FindValueByPath(root, paths)
        Dim number As Integer

        If Integer.TryParse(value, number) Then
            Return number
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Follows dot-separated property names through objects only. There is no array indexing, and
    ''' reaching a non-object before the path ends gives Nothing. Each property lookup uses the
    ''' JObject indexer, which matches the exact name. The final token can be any type, including
    ''' JSON null, so callers check for null.
    ''' </summary>
    Private Shared Function FindTokenByPath(root As JToken, path As String) As JToken
        If root Is Nothing OrElse path = "" Then Return Nothing

        Dim current As JToken = root
        Dim parts As String() = path.Split("."c)

        For Each part As String In parts
            If current Is Nothing Then Return Nothing

            If current.Type = JTokenType.Object Then
                current = current(part)
            Else
                Return Nothing
            End If
        Next

        Return current
    End Function

    ''' <summary>
    ''' Searches depth-first. At each object, every property's name is checked, ignoring case,
    ''' before its value is searched. A match returns that value's text at once, even when the text
    ''' is blank. A parent treats a blank result from a child as not found and keeps looking. So
    ''' {"a":{"name":""},"name":"X"} gives "X", but {"name":"","b":{"name":"X"}} gives "".
    ''' </summary>
    Private Shared Function FindValueRecursive(token As JToken, propertyName As String) As String
        If token Is Nothing Then Return ""

        If token.Type = JTokenType.Object Then
            Dim obj As JObject = CType(token, JObject)

            For Each prop As JProperty In obj.Properties()
                If String.Equals(prop.Name, propertyName, StringComparison.OrdinalIgnoreCase) Then
                    Return prop.Value.ToString().Trim()
                End If

                Dim nested As String = FindValueRecursive(prop.Value, propertyName)
                If nested <> "" Then Return nested
            Next
        ElseIf token.Type = JTokenType.Array Then
            For Each child As JToken In token.Children()
                Dim nested As String = FindValueRecursive(child, propertyName)
                If nested <> "" Then Return nested
            Next
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Calls the current-user endpoint and throws with the server's message on a non-success
    ''' status. A success body that is not JSON makes JToken.Parse throw. The pharmacy id comes from
    ''' ResolveBestPharmacyId. Name, serial and mobile each try recursive names first, then dotted
    ''' paths. The raw body is kept so that GetDistributorsWithFallbackAsync can mine it for more
    ''' candidate ids.
    ''' </summary>
    Public Shared Async Function GetProfileAsync(settings As AumetOnlineOrderSettings, bearerToken As String) As Task(Of AumetProfileInfo)
        Dim baseApiUrl As String = ResolveBaseUrl(settings)

        Using client As HttpClient = CreateClient(bearerToken), response As HttpResponseMessage = Await client.GetAsync(baseApiUrl & "/api/auth/me")
            Dim responseText As String = Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw New Exception(BuildApiErrorMessage("فشل تحميل بيانات الصيدلية", responseText))
            End If

            Dim root As JToken = JToken.Parse(responseText)
            Dim profile As New AumetProfileInfo With {
                .RawJson = responseText,
                .PharmacyId = ResolveBestPharmacyId(root),
                .PharmacyName = FindFirstNonEmptyString(root, New String() {"pharmacy_name", "pharmacyName", "name"})
            }

            If profile.PharmacyName = "" Then
                profile.PharmacyName = FindValueByPath(root, New String() {"entity.name", "data.entity.name", "pharmacy.name"})
            End If

            profile.PharmacySerial = FindFirstNonEmptyString(root, New String() {"serial", "code", "erp_serial", "entity_code"})
            If profile.PharmacySerial = "" Then
                profile.PharmacySerial = FindValueByPath(root, New String() {"entity.serial", "entity.code", "data.entity.serial", "data.entity.code"})
            End If

            profile.Mobile = FindFirstNonEmptyString(root, New String() {"mobile", "mobile_number", "phone", "phone_number"})
            If profile.Mobile = "" Then
                profile.Mobile = FindValueByPath(root, New String() {"entity.mobile", "data.entity.mobile", "pharmacy.mobile"})
            End If
            Return profile
        End Using
    End Function

    ''' <summary>
    ''' Pages through the distributor list for one entity id. It starts at page 1 and stops at an
    ''' empty page or after the last known page. Entries with no positive id and no name are
    ''' skipped. Entries with a positive id are added only once across all pages. Entries with a
    ''' name but no id are always kept. The first non-success page throws, and earlier pages are
    ''' discarded.
    ''' </summary>
    Public Shared Async Function GetDistributorsAsync(settings As AumetOnlineOrderSettings, pharmacyId As Integer, bearerToken As String) As Task(Of List(Of AumetDistributorInfo))
        Dim result As New List(Of AumetDistributorInfo)()
        Dim baseApiUrl As String = ResolveBaseUrl(settings)

        Using client As HttpClient = CreateClient(bearerToken)
            Dim currentPage As Integer = 1
            Dim lastPage As Integer = 1
            Dim insertedIds As New HashSet(Of Integer)()

            Do
                Dim requestUrl = String.Format(
                    CultureInfo.InvariantCulture,
                    "{0}/api/entity/{1}/all-distributors?per_page=20&page={2}&with_min_order_value=1&sort_by=priorityScore_desc",
                    baseApiUrl,
                    pharmacyId,
                    currentPage)

                Using response As HttpResponseMessage = Await client.GetAsync(requestUrl)
                    Dim responseText As String = Await response.Content.ReadAsStringAsync()

                    If Not response.IsSuccessStatusCode Then
                        Throw New Exception(BuildApiErrorMessage("فشل تحميل الموزعين", responseText))
                    End If

                    Dim root As JToken = JToken.Parse(responseText)
                    Dim distributorArray As JArray = FindDistributorArray(root)

                    If distributorArray Is Nothing OrElse distributorArray.Count = 0 Then Exit Do

                    ' Math.Max lets the page count only grow. A reply without page metadata gives
                    ' 0 and leaves it unchanged. If the first page reports 3 pages, pages 1, 2 and
                    ' 3 are requested.
                    lastPage = Math.Max(lastPage, FindValueByPathAsInteger(root, New String() {"additional.numPages", "additional.pagination.last_page", "numPages", "pagination.last_page"}))

                    For Each item As JToken In distributorArray
                        If item Is Nothing OrElse item.Type <> JTokenType.Object Then Continue For

                        Dim distributor As New AumetDistributorInfo With {
                            .RawJson = item.ToString(Formatting.None),
                            .DistributorId = FindFirstIntegerValue(item, New String() {"distributor_id", "distributorId", "id", "entity_id"}),
                            .DistributorName = FindFirstNonEmptyString(item, New String() {"name", "distributor_name", "entity_name", "trade_name"}),
                            .CityName = ExtractDistributorCityName(item),
                            .CoverageAreas = ExtractDistributorCoverageAreas(item),
                            .MinOrderValue = ExtractDistributorMinOrderValue(item),
                            .AverageRate = FindFirstDecimalValue(item, New String() {"averageRate", "average_rate", "rate"}),
                            .PartnerDiscount = ExtractDistributorPartnerDiscount(item),
                            .PriorityScore = FindFirstDecimalValue(item, New String() {"priorityScore", "priority_score", "score"})
                        }

                        If distributor.DistributorId <= 0 AndAlso distributor.DistributorName = "" Then Continue For

                        If distributor.DistributorId > 0 Then
                            If insertedIds.Contains(distributor.DistributorId) Then
                                Continue For
                            End If

                            insertedIds.Add(distributor.DistributorId)
                        End If

                        result.Add(distributor)
                    Next
                End Using

                currentPage += 1
                ' With no page metadata, lastPage stays 1, so only page 1 is fetched even if more
                ' exist.
                If currentPage > lastPage Then Exit Do
            Loop While True
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Tries entity ids in order: the argument, then settings.PharmacyId, then ids mined from the
    ''' profile. A failed profile call is ignored. The first id whose distributor request succeeds
    ''' is written into settings.PharmacyId, in the object only, since SaveSettings is not called
    ''' here. Entity-not-found errors move on to the next id. Any other error, including
    ''' cancellation, is rethrown at once. If every id fails as not found, the exception lists them
    ''' all with the last error inside.
    ''' </summary>
    Public Shared Async Function GetDistributorsWithFallbackAsync(settings As AumetOnlineOrderSettings, pharmacyId As Integer, bearerToken As String, Optional cancellation As CancellationToken = Nothing) As Task(Of List(Of AumetDistributorInfo))
        Dim baseApiUrl As String = ResolveBaseUrl(settings)
        Dim candidateIds As New List(Of Integer)()
        Dim seenIds As New HashSet(Of Integer)()

        AddCandidateId(candidateIds, seenIds, pharmacyId)
        If settings IsNot Nothing Then
            AddCandidateId(candidateIds, seenIds, settings.PharmacyId)
        End If

        Try
            ' Fetched even when ids are already known. The mined ids are appended after them, so
            ' they act only as fallbacks.
            Dim profile As AumetProfileInfo = Await GetProfileAsync(settings, bearerToken)

            For Each candidateId As Integer In ExtractPharmacyCandidateIds(profile.RawJson)
                AddCandidateId(candidateIds, seenIds, candidateId)
            Next
        Catch
        End Try

        Dim lastError As Exception = Nothing

        Using client As HttpClient = CreateClient(bearerToken)
            For Each candidateId As Integer In candidateIds
                ' Checked before each attempt. Cancellation therefore stops the search between
                ' candidates as well as inside the paged requests.
                cancellation.ThrowIfCancellationRequested()

                Try
                    Dim distributors As List(Of AumetDistributorInfo) = Await LoadDistributorsByEntityIdAsync(client, baseApiUrl, candidateId, cancellation)

                    If settings IsNot Nothing Then
                        settings.PharmacyId = candidateId
                    End If

                    Return distributors
                Catch ex As Exception
                    lastError = ex
                    If IsEntityNotFoundError(ex.Message) Then
                        Continue For
                    End If

                    Throw
                End Try
            Next
        End Using

        If lastError IsNot Nothing Then
            Throw New Exception(BuildDistributorLookupFailureMessage(lastError, candidateIds), lastError)
        End If

        ' Reached only when there were no candidate ids at all: a 0 argument, a 0 setting, and
        ' nothing mined from the profile.
        Return New List(Of AumetDistributorInfo)()
    End Function

    ''' <summary>
    ''' Returns a failed result without any HTTP call when there are no products. Otherwise it
    ''' builds the order payload and posts it. A non-success status is reported in the result and
    ''' does not raise an exception. Network failures and timeouts from HttpClient still raise.
    ''' RequestJson and RawJson are kept so that BuildOrderTrackingEntry can record the exchange.
    ''' </summary>
    Public Shared Async Function SubmitBulkOrderAsync(settings As AumetOnlineOrderSettings,
                                                      products As List(Of AumetBulkOrderProductInfo),
                                                      pharmacyId As Integer,
                                                      distributorIds As List(Of Integer),
                                                      bearerToken As String) As Task(Of AumetOperationResult)
        If products Is Nothing OrElse products.Count = 0 Then
            Return New AumetOperationResult With {
                .Success = False,
                .RequestJson = "",
                .Message = "لا توجد أصناف مرسلة."
            }
        End If

        Dim baseApiUrl As String = ResolveBaseUrl(settings)
        Dim productItems As New List(Of Dictionary(Of String, Object))()

        For Each item As AumetBulkOrderProductInfo In products
            ' The keys, including the capitalised "Barcode", are sent exactly as written. A null
            ' name, code or barcode becomes an empty string, not JSON null.
            Dim lineItem As New Dictionary(Of String, Object) From {
                {"product_name_ar", If(item.ProductNameAr, "").Trim()},
                {"product_name_en", If(item.ProductNameEn, "").Trim()},
                {"item_code", If(item.ProductCode, "").Trim()},
                {"Barcode", If(item.Barcode, "").Trim()},
                {"quantity", item.RequiredQty}
            }

            ' The price key is left out entirely when the price is not above 0. For example, a
            ' line with price 0 carries only names, code, barcode and quantity.
            If item.Price > 0D Then
                lineItem("price") = item.Price
            End If

            productItems.Add(lineItem)
        Next

        Dim payload As New Dictionary(Of String, Object) From {
            {"products", productItems},
            {"pharmacy_id", pharmacyId}
        }

        ' The distributors key is sent only when ids were given, and each id is wrapped as
        ' {"distributor_id":n}. A null or empty list omits the key altogether.
        If distributorIds IsNot Nothing AndAlso distributorIds.Count > 0 Then
            Dim selectedDistributors As New List(Of Dictionary(Of String, Object))()
            For Each distributorId As Integer In distributorIds
                selectedDistributors.Add(New Dictionary(Of String, Object) From {
                    {"distributor_id", distributorId}
                })
            Next

            payload("distributors") = selectedDistributors
        End If

        Using client As HttpClient = CreateClient(bearerToken)
            Dim payloadJson As String = JsonConvert.SerializeObject(payload)

            Using content As New StringContent(payloadJson, Encoding.UTF8, "application/json"),
                response As HttpResponseMessage = Await client.PostAsync(baseApiUrl & "/erp/bulk-order", content)

                Dim responseText As String = Await response.Content.ReadAsStringAsync()

                Return New AumetOperationResult With {
                    .Success = response.IsSuccessStatusCode,
                    .Message = If(response.IsSuccessStatusCode, "تم إرسال الطلب أون لاين بنجاح.", BuildApiErrorMessage("فشل إرسال الطلب", responseText)),
                    .RequestJson = payloadJson,
                    .RawJson = responseText
                }
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Fetches only the first page of up to 25 bulk orders between the two dates. The dates are
    ''' formatted as yyyy-MM-dd with invariant culture, so any time part is ignored. Each summary is
    ''' filled from the first matching field name. BulkOrderId and ProductCount are 0 when missing
    ''' or not integer text. A non-success status throws.
    ''' </summary>
    Public Shared Async Function GetBulkOrderListAsync(settings As AumetOnlineOrderSettings,
                                                       pharmacyId As Integer,
                                                       dateFrom As Date,
                                                       dateTo As Date,
                                                       bearerToken As String) As Task(Of List(Of AumetBulkOrderSummaryInfo))
        Dim baseApiUrl As String = ResolveBaseUrl(settings)
        Dim requestUrl As String = String.Format(
            CultureInfo.InvariantCulture,
            "{0}/api/bulk-order/{1}/list?sort=true&per_page=25&page=1&date_from={2}&date_to={3}",
            baseApiUrl,
            pharmacyId,
            dateFrom.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture),
            dateTo.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))

        Using client As HttpClient = CreateClient(bearerToken),
            response As HttpResponseMessage = Await client.GetAsync(requestUrl)

            Dim responseText As String = Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw New Exception(BuildApiErrorMessage("فشل تحميل الأوردرات المرسلة", responseText))
            End If

            Dim root As JToken = JToken.Parse(responseText)
            ' Because of the recursive fallback, a reply with none of these keys still yields its
            ' first nested array, if any.
            Dim orderArray As JArray = FindFirstArrayByPaths(root, New String() {"data", "items", "orders", "results"})
            Dim result As New List(Of AumetBulkOrderSummaryInfo)()

            If orderArray Is Nothing Then
                Return result
            End If

            For Each item As JToken In orderArray
                If item Is Nothing OrElse item.Type <> JTokenType.Object Then Continue For

                result.Add(New AumetBulkOrderSummaryInfo With {
                    .BulkOrderId = FindFirstIntegerValue(item, New String() {"id", "bulk_order_id", "bulkOrderId"}),
                    .StatusText = FindFirstNonEmptyString(item, New String() {"status_text", "status", "state"}),
                    .CreatedAtText = FindFirstNonEmptyString(item, New String() {"created_at", "createdAt", "date", "updated_at"}),
                    .SellerName = FindValueByPath(item, New String() {"seller.name", "distributor.name", "distributor_name", "entity.name", "name"}),
                    .ProductCount = FindFirstIntegerValue(item, New String() {"items_count", "products_count", "count", "total_items"}),
                    .RawJson = ToPrettyJson(item)
                })
            Next

            Return result
        End Using
    End Function

    ''' <summary>
    ''' Fetches only the first page of up to 25 linked items of one bulk order, with no search text.
    ''' Each item keeps the bulk order id it was requested with. The product name comes from the
    ''' recursive name lookups, and then from the nested product object's name fields. A non-success
    ''' status throws.
    ''' </summary>
    Public Shared Async Function GetBulkOrderItemsAsync(settings As AumetOnlineOrderSettings,
                                                        pharmacyId As Integer,
                                                        bulkOrderId As Integer,
                                                        bearerToken As String) As Task(Of List(Of AumetBulkOrderItemInfo))
        Dim baseApiUrl As String = ResolveBaseUrl(settings)
        Dim requestUrl As String = String.Format(
            CultureInfo.InvariantCulture,
            "{0}/api/bulk-order/items/{1}?per_page=25&page=1&entity_id={2}&tab=linked&status_filter=all&s=",
            baseApiUrl,
            bulkOrderId,
            pharmacyId)

        Using client As HttpClient = CreateClient(bearerToken),
            response As HttpResponseMessage = Await client.GetAsync(requestUrl)

            Dim responseText As String = Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw New Exception(BuildApiErrorMessage("فشل تحميل تفاصيل الأوردر المرسل", responseText))
            End If

            Dim root As JToken = JToken.Parse(responseText)
            Dim itemArray As JArray = FindFirstArrayByPaths(root, New String() {"data", "items", "orders", "results"})
            Dim result As New List(Of AumetBulkOrderItemInfo)()

            If itemArray Is Nothing Then
                Return result
            End If

            For Each item As JToken In itemArray
                If item Is Nothing OrElse item.Type <> JTokenType.Object Then Continue For

                Dim productNameText As String = FindFirstNonEmptyString(item, New String() {"product_name_ar", "product_name_en", "item_name", "name"})
                If productNameText = "" Then
                    productNameText = FindValueByPath(item, New String() {"product.name_ar", "product.name_en", "product.name"})
                End If

                result.Add(New AumetBulkOrderItemInfo With {
                    .ItemId = FindFirstIntegerValue(item, New String() {"id", "linked_order_id", "order_id"}),
                    .BulkOrderId = bulkOrderId,
                    .ProductName = productNameText,
                    .SellerName = FindValueByPath(item, New String() {"seller.name", "distributor.name", "distributor_name", "entity.name"}),
                    .StatusText = FindFirstNonEmptyString(item, New String() {"status_text", "status", "state"}),
                    .Quantity = FindFirstDecimalValue(item, New String() {"quantity", "qty", "requested_quantity", "required_qty"}),
                    .RawJson = ToPrettyJson(item)
                })
            Next

            Return result
        End Using
    End Function

    ''' <summary>
    ''' Confirms one order line. First it posts an empty JSON body. If the server answers 404 or
    ''' 405, it retries the same URL once with GET and returns that outcome. Any other failure comes
    ''' back as an unsuccessful result with the server's message. HTTP errors do not raise
    ''' exceptions here.
    ''' </summary>
    Public Shared Async Function PlaceBulkOrderAsync(settings As AumetOnlineOrderSettings, itemId As Integer, bearerToken As String) As Task(Of AumetOperationResult)
        Dim baseApiUrl As String = ResolveBaseUrl(settings)
        Dim requestUrl As String = String.Format(CultureInfo.InvariantCulture, "{0}/api/bulk-order/place-order/{1}", baseApiUrl, itemId)

        Using client As HttpClient = CreateClient(bearerToken),
            content As New StringContent("", Encoding.UTF8, "application/json"),
            response As HttpResponseMessage = Await client.PostAsync(requestUrl, content)

            Dim responseText As String = Await response.Content.ReadAsStringAsync()

            If response.IsSuccessStatusCode Then
                Return New AumetOperationResult With {
                    .Success = True,
                    .Message = "تم تأكيد الأوردر بنجاح.",
                    .RawJson = responseText
                }
            End If

            If response.StatusCode = HttpStatusCode.NotFound OrElse response.StatusCode = HttpStatusCode.MethodNotAllowed Then
                Using getResponse As HttpResponseMessage = Await client.GetAsync(requestUrl)
                    Dim getResponseText As String = Await getResponse.Content.ReadAsStringAsync()

                    Return New AumetOperationResult With {
                        .Success = getResponse.IsSuccessStatusCode,
                        .Message = If(getResponse.IsSuccessStatusCode, "تم تأكيد الأوردر بنجاح.", BuildApiErrorMessage("فشل تأكيد الأوردر", getResponseText)),
                        .RawJson = getResponseText
                    }
                End Using
            End If

            Return New AumetOperationResult With {
                .Success = False,
                .Message = BuildApiErrorMessage("فشل تأكيد الأوردر", responseText),
                .RawJson = responseText
            }
        End Using
    End Function

    ''' <summary>
    ''' Searches the product catalogue at 100 items per page and follows every page until an empty
    ''' page or the last known page. A blank search text omits the "s" parameter, so the whole
    ''' catalogue for the country is paged. Products with a positive id appear once. Products
    ''' without an id are always kept. A non-success page throws, and earlier results are lost.
    ''' </summary>
    Public Shared Async Function SearchMarketplaceProductsAsync(settings As AumetOnlineOrderSettings,
                                                                countryId As Integer,
                                                                searchText As String,
                                                                bearerToken As String) As Task(Of List(Of AumetMarketplaceProductInfo))
        Dim baseApiUrl As String = ResolveBaseUrl(settings)
        Dim cleanSearchText As String = If(searchText, "").Trim()
        Dim result As New List(Of AumetMarketplaceProductInfo)()
        Dim seenIds As New HashSet(Of Integer)()

        Using client As HttpClient = CreateClient(bearerToken)
            Dim currentPage As Integer = 1
            Dim lastPage As Integer = 1

            Do
                Dim requestUrl As String = String.Format(
                    CultureInfo.InvariantCulture,
                    "{0}/api/products?country_id={1}&result_per_page=100&page={2}&group_by=product_id&spell=true&show_comparison=true&task=ad",
                    baseApiUrl,
                    countryId,
                    currentPage)

                If cleanSearchText <> "" Then
                    ' EscapeDataString percent-encodes spaces and "&", so text such as "a&b"
                    ' cannot split into extra query parameters.
                    requestUrl &= "&s=" & Uri.EscapeDataString(cleanSearchText)
                End If

                Using response As HttpResponseMessage = Await client.GetAsync(requestUrl)
                    Dim responseText As String = Await response.Content.ReadAsStringAsync()

                    If Not response.IsSuccessStatusCode Then
                        Throw New Exception(BuildApiErrorMessage("فشل البحث عن الأصناف", responseText))
                    End If

                    Dim root As JToken = JToken.Parse(responseText)
                    Dim productArray As JArray = FindFirstArrayByPaths(root, New String() {"data", "items", "products", "results"})
                    If productArray Is Nothing OrElse productArray.Count = 0 Then Exit Do

                    lastPage = Math.Max(lastPage, FindValueByPathAsInteger(root, New String() {
                        "additional.numPages",
                        "additional.pagination.last_page",
                        "meta.last_page",
                        "meta.pagination.last_page",
                        "numPages",
                        "pagination.last_page"
                    }))

                    For Each item As JToken In productArray
                        If item Is Nothing OrElse item.Type <> JTokenType.Object Then Continue For

                        Dim productInfo As New AumetMarketplaceProductInfo With {
                            .ProductId = FindFirstIntegerValue(item, New String() {"product_id", "id"}),
                            .ProductCode = FindFirstNonEmptyString(item, New String() {"item_code", "code", "sku"}),
                            .ProductNameAr = FindFirstNonEmptyString(item, New String() {"product_name_ar", "name_ar", "arabic_name"}),
                            .ProductNameEn = FindFirstNonEmptyString(item, New String() {"product_name_en", "name_en", "english_name", "name"}),
                            .Barcode = FindFirstNonEmptyString(item, New String() {"barcode", "Barcode"}),
                            .Price = FindFirstDecimalValue(item, New String() {"price", "unit_price", "customer_price"}),
                            .ManufacturerName = FindValueByPath(item, New String() {"manufacturer.name", "manufacturer_name", "company.name", "company_name", "brand.name", "brand_name"}),
                            .CategoryName = FindValueByPath(item, New String() {"category.name", "category_name", "main_category.name", "section.name"}),
                            .ProductTypeName = FindValueByPath(item, New String() {"product_type.name", "product_type_name", "type.name", "type_name", "classification.name", "classification_name", "category.name", "category_name"}),
                            .FormName = FindValueByPath(item, New String() {"form.name", "form_name", "dosage_form.name", "dosage_form_name"}),
                            .ScientificName = FindFirstNonEmptyString(item, New String() {"scientific_name", "generic_name", "active_ingredient", "composition"}),
                            .ConcentrationText = FindFirstNonEmptyString(item, New String() {"strength", "concentration", "concentration_text", "package_size", "pack_size", "size", "volume"}),
                            .UnitName = FindValueByPath(item, New String() {"unit.name", "unit_name", "selling_unit.name", "measurement_unit.name"}),
                            .PackageSize = FindFirstNonEmptyString(item, New String() {"package_size", "pack_size", "size", "volume", "strength"}),
                            .DescriptionText = FindFirstNonEmptyString(item, New String() {"description", "product_description", "notes"}),
                            .RawJson = ToPrettyJson(item)
                        }

                        ' Built before the duplicate check, so the text is also produced for
                        ' duplicates, which are then discarded.
                        productInfo.DetailsText = BuildMarketplaceProductDetailsTextV2(productInfo, item)

                        If productInfo.ProductId > 0 Then
                            If seenIds.Contains(productInfo.ProductId) Then
                                Continue For
                            End If
                            seenIds.Add(productInfo.ProductId)
                        End If

                        result.Add(productInfo)
                    Next
                End Using

                currentPage += 1
                If currentPage > Math.Max(lastPage, 1) Then Exit Do
            Loop While True
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Lists the pharmacy's orders with no paging or filter parameters, so the list holds whatever
    ''' the server's default page contains. Seller and warehouse use dotted paths, so a blank first
    ''' match hides later ones. A non-success status throws.
    ''' </summary>
    Public Shared Async Function GetPharmacyOrdersAsync(settings As AumetOnlineOrderSettings, bearerToken As String) As Task(Of List(Of AumetOrderSummaryInfo))
        Dim baseApiUrl As String = ResolveBaseUrl(settings)

        Using client As HttpClient = CreateClient(bearerToken),
            response As HttpResponseMessage = Await client.GetAsync(baseApiUrl & "/api/order")

            Dim responseText As String = Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw New Exception(BuildApiErrorMessage("فشل تحميل أوردرات الصيدلية", responseText))
            End If

            Dim root As JToken = JToken.Parse(responseText)
            Dim orderArray As JArray = FindFirstArrayByPaths(root, New String() {"data", "items", "orders", "results"})
            Dim result As New List(Of AumetOrderSummaryInfo)()

            If orderArray Is Nothing Then Return result

            For Each item As JToken In orderArray
                If item Is Nothing OrElse item.Type <> JTokenType.Object Then Continue For

                result.Add(New AumetOrderSummaryInfo With {
                    .OrderId = FindFirstIntegerValue(item, New String() {"id", "order_id"}),
                    .SellerName = FindValueByPath(item, New String() {"seller.name", "entity.name", "distributor.name", "distributor_name"}),
                    .WarehouseName = FindValueByPath(item, New String() {"warehouse.name", "store.name", "branch.name", "inventory.name", "seller_branch.name", "seller_store.name"}),
                    .StatusText = FindFirstNonEmptyString(item, New String() {"status_text", "status", "state"}),
                    .CreatedAtText = FindFirstNonEmptyString(item, New String() {"created_at", "createdAt", "date", "updated_at"}),
                    .TotalAmount = FindFirstDecimalValue(item, New String() {"total", "grand_total", "total_amount"}),
                    .RawJson = ToPrettyJson(item)
                })
            Next

            Return result
        End Using
    End Function

    ''' <summary>
    ''' Returns the order body as indented JSON, or as trimmed raw text if it is not JSON. A
    ''' non-success status throws.
    ''' </summary>
    Public Shared Async Function GetPharmacyOrderDetailsAsync(settings As AumetOnlineOrderSettings, orderId As Integer, bearerToken As String) As Task(Of String)
        Dim baseApiUrl As String = ResolveBaseUrl(settings)

        Using client As HttpClient = CreateClient(bearerToken),
            response As HttpResponseMessage = Await client.GetAsync(baseApiUrl & "/api/order/" & orderId.ToString(CultureInfo.InvariantCulture))

            Dim responseText As String = Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw New Exception(BuildApiErrorMessage("فشل تحميل تفاصيل الأوردر", responseText))
            End If

            Return ToPrettyJson(responseText)
        End Using
    End Function

    ''' <summary>
    ''' Reads the order from "data", or from the root when "data" is absent or JSON null, and keeps
    ''' the whole body as RawJson. Items come from the first array in that node. Only if the node
    ''' contains no array at all is the root's "items" tried. Each item without its own warehouse
    ''' takes the order's warehouse.
    ''' </summary>
    Public Shared Async Function GetPharmacyOrderDetailsInfoAsync(settings As AumetOnlineOrderSettings,
                                                                 orderId As Integer,
                                                                 bearerToken As String) As Task(Of AumetOrderDetailsInfo)
        Dim baseApiUrl As String = ResolveBaseUrl(settings)

        Using client As HttpClient = CreateClient(bearerToken),
            response As HttpResponseMessage = Await client.GetAsync(baseApiUrl & "/api/order/" & orderId.ToString(CultureInfo.InvariantCulture))

            Dim responseText As String = Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw New Exception(BuildApiErrorMessage("فشل تحميل تفاصيل الأوردر", responseText))
            End If

            Dim root As JToken = JToken.Parse(responseText)
            ' On a root that is not an object, such as a bare array, this indexer lookup throws.
            Dim dataNode As JToken = root("data")

            If dataNode Is Nothing OrElse dataNode.Type = JTokenType.Null Then
                dataNode = root
            End If

            Dim details As New AumetOrderDetailsInfo With {
                .OrderId = FindFirstIntegerValue(dataNode, New String() {"id", "order_id"}),
                .SellerName = FindValueByPath(dataNode, New String() {"seller.name", "entity.name", "distributor.name", "distributor_name"}),
                .WarehouseName = FindValueByPath(dataNode, New String() {"warehouse.name", "store.name", "branch.name", "inventory.name", "seller_branch.name", "seller_store.name"}),
                .StatusText = FindFirstNonEmptyString(dataNode, New String() {"status_text", "status", "state"}),
                .CreatedAtText = FindFirstNonEmptyString(dataNode, New String() {"created_at", "createdAt", "date", "updated_at"}),
                .TotalAmount = FindFirstDecimalValue(dataNode, New String() {"total", "grand_total", "total_amount"}),
                .RawJson = ToPrettyJson(root)
            }

            Dim itemArray As JArray = FindFirstArrayByPaths(dataNode, New String() {"items", "order_items", "details", "products", "lines"})
            If itemArray Is Nothing Then
                ' The recursive fallback in FindFirstArrayByPaths already searches the whole data
                ' node. So this line runs only when that node holds no array anywhere.
                itemArray = FindFirstArrayByPaths(root, New String() {"items"})
            End If

            If itemArray IsNot Nothing Then
                For Each item As JToken In itemArray
                    If item Is Nothing OrElse item.Type <> JTokenType.Object Then Continue For

                    Dim productName As String = FindFirstNonEmptyString(item, New String() {"product_name_ar", "product_name_en", "item_name", "product_name", "name"})
                    If productName = "" Then
                        productName = FindValueByPath(item, New String() {"product.name_ar", "product.name_en", "product.name"})
                    End If

                    Dim warehouseName As String = FindValueByPath(item, New String() {"warehouse.name", "store.name", "branch.name", "inventory.name", "seller_branch.name", "seller_store.name"})
                    If warehouseName = "" Then
                        warehouseName = details.WarehouseName
                    End If

                    Dim quantity As Decimal = FindFirstDecimalValue(item, New String() {"quantity", "qty", "ordered_quantity", "requested_quantity"})
                    Dim unitPrice As Decimal = FindFirstDecimalValue(item, New String() {"unit_price", "price", "customer_price"})
                    Dim totalPrice As Decimal = FindFirstDecimalValue(item, New String() {"total", "line_total", "sub_total", "subtotal"})

                    ' A missing or zero line total is derived from the unit price and quantity.
                    ' For example, unit_price 2.5 with quantity 4 gives 10. When either is 0, the
                    ' total stays 0.
                    If totalPrice <= 0D AndAlso unitPrice > 0D AndAlso quantity > 0D Then
                        totalPrice = unitPrice * quantity
                    End If

                    details.Items.Add(New AumetOrderItemInfo With {
                        .ItemId = FindFirstIntegerValue(item, New String() {"id", "item_id", "order_item_id"}),
                        .ProductCode = FindFirstNonEmptyString(item, New String() {"item_code", "code", "sku"}),
                        .ProductName = productName,
                        .ScientificName = FindFirstNonEmptyString(item, New String() {"scientific_name", "generic_name", "active_ingredient", "composition"}),
                        .Quantity = quantity,
                        .UnitPrice = unitPrice,
                        .TotalPrice = totalPrice,
                        .WarehouseName = warehouseName,
                        .RawJson = ToPrettyJson(item)
                    })
                Next
            End If

            Return details
        End Using
    End Function

    ''' <summary>
    ''' Uses the caller's client and pages through distributors with the same rules as
    ''' GetDistributorsAsync: skip entries with no id and no name, keep each positive id once, and
    ''' stop at an empty page or past the last page. The cancellation token is passed to each GET
    ''' and to the pause between pages. Reading the body does not take the token.
    ''' </summary>
    Private Shared Async Function LoadDistributorsByEntityIdAsync(client As HttpClient,
                                                                  baseApiUrl As String,
                                                                  pharmacyId As Integer,
                                                                  Optional cancellation As CancellationToken = Nothing) As Task(Of List(Of AumetDistributorInfo))
        Dim result As New List(Of AumetDistributorInfo)()
        Dim currentPage As Integer = 1
        Dim lastPage As Integer = 1
        Dim insertedIds As New HashSet(Of Integer)()

        Do
            Dim requestUrl = String.Format(
                CultureInfo.InvariantCulture,
                "{0}/api/entity/{1}/all-distributors?per_page=20&page={2}&with_min_order_value=1&sort_by=priorityScore_desc",
                baseApiUrl,
                pharmacyId,
                currentPage)

            Using response As HttpResponseMessage = Await client.GetAsync(requestUrl, cancellation)
                Dim responseText As String = Await response.Content.ReadAsStringAsync()

                If Not response.IsSuccessStatusCode Then
                    Throw New Exception(BuildApiErrorMessage("فشل تحميل الموزعين", responseText))
                End If

                Dim root As JToken = JToken.Parse(responseText)
                Dim distributorArray As JArray = FindDistributorArray(root)

                If distributorArray Is Nothing OrElse distributorArray.Count = 0 Then Exit Do

                lastPage = Math.Max(lastPage, FindValueByPathAsInteger(root, New String() {"additional.numPages", "additional.pagination.last_page", "numPages", "pagination.last_page"}))

                For Each item As JToken In distributorArray
                    If item Is Nothing OrElse item.Type <> JTokenType.Object Then Continue For

                    Dim distributor As New AumetDistributorInfo With {
                        .RawJson = item.ToString(Formatting.None),
                        .DistributorId = FindFirstIntegerValue(item, New String() {"distributor_id", "distributorId", "id", "entity_id"}),
                        .DistributorName = FindFirstNonEmptyString(item, New String() {"name", "distributor_name", "entity_name", "trade_name"}),
                        .CityName = ExtractDistributorCityName(item),
                        .CoverageAreas = ExtractDistributorCoverageAreas(item),
                        .MinOrderValue = ExtractDistributorMinOrderValue(item),
                        .AverageRate = FindFirstDecimalValue(item, New String() {"averageRate", "average_rate", "rate"}),
                        .PartnerDiscount = ExtractDistributorPartnerDiscount(item),
                        .PriorityScore = FindFirstDecimalValue(item, New String() {"priorityScore", "priority_score", "score"})
                    }

                    If distributor.DistributorId <= 0 AndAlso distributor.DistributorName = "" Then Continue For

                    If distributor.DistributorId > 0 Then
                        If insertedIds.Contains(distributor.DistributorId) Then
                            Continue For
                        End If

                        insertedIds.Add(distributor.DistributorId)
                    End If

                    result.Add(distributor)
                Next
            End Using

            currentPage += 1
            If currentPage > lastPage Then Exit Do

            ' Pauses two seconds between pages, but never after the last one. A three-page list
            ' therefore waits four seconds in total, and cancellation during the pause throws.
            Await Task.Delay(2000, cancellation)

        Loop While True

        Return result
    End Function

    ''' <summary>
    ''' Posts the stored password, mobile number and country id with no Authorization header. It
    ''' returns the first token found under any of the listed names, anywhere in the reply. A
    ''' non-success status, a non-JSON body or a missing token each throws. The settings object must
    ''' not be Nothing, because its fields are read directly.
    ''' </summary>
    Public Shared Async Function LoginAsync(settings As AumetOnlineOrderSettings) As Task(Of String)
        Dim baseApiUrl As String = ResolveBaseUrl(settings)

        Using client As HttpClient = CreateClient()
            Dim payload As New Dictionary(Of String, Object) From {
                {"password", If(settings.Password, "").Trim()},
                {"mobile", If(settings.Mobile, "").Trim()},
                {"country", settings.CountryId}
            }

            Dim payloadJson As String = JsonConvert.SerializeObject(payload)

            Using content As New StringContent(payloadJson, Encoding.UTF8, "application/json"),
                response As HttpResponseMessage = Await client.PostAsync(baseApiUrl & "/api/users/login-by-mobile-number", content)

                Dim responseText As String = Await response.Content.ReadAsStringAsync()

                If Not response.IsSuccessStatusCode Then
                    Throw New Exception(BuildApiErrorMessage("فشل تسجيل الدخول", responseText))
                End If

                Dim root As JToken = JToken.Parse(responseText)
                ' The names are tried in the order listed, so "access_token" wins over a plain
                ' "token" when both are present.
                Dim accessToken As String = FindFirstStringValue(root, New String() {"access_token", "accessToken", "token", "jwt", "id_token"})

                If accessToken = "" Then
                    Throw New Exception("تعذر استخراج رمز الدخول من استجابة تسجيل الدخول.")
                End If

                Return accessToken
            End Using
        End Using
    End Function
End Class

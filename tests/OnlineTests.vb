Imports System.IO
Imports Newtonsoft.Json.Linq
Imports Sales_and_Inventory_System

''' <summary>Issue 14: online ordering and drug catalogues.</summary>
Public Class OnlineTests

    Private Shared Function TempFile(name As String) As String
        Dim folder = Path.Combine(Path.GetTempPath(), "online-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return Path.Combine(folder, name)
    End Function

    ''' <summary>One marketplace offers page as the import saves it.</summary>
    Private Shared Function OffersPage(collectedAt As String, unitPrice As Decimal) As JObject
        Return JObject.Parse("{""fenvizo_collected_at"":""" & collectedAt & """,""data"":[{""id"":""501"",""product_id"":""77"",""entity_id"":""9""," &
            """unit_price"":" & unitPrice.ToString(Globalization.CultureInfo.InvariantCulture) & ",""best_price"":9,""stock"":4," &
            """updated_at"":""" & collectedAt & """,""product"":{""id"":77,""label"":{""name"":""Panadol 500mg""},""bar_code"":""6221234567890""}," &
            """entity"":{""id"":9,""name"":""Delta Pharma"",""country"":{""id"":32}}}]}")
    End Function

    <Fact>
    Public Sub CatalogStore_PriceReportShowsTheChangedOffer()
        Using store = AumetCatalogStore.OpenShared(TempFile("aumet-catalog.sqlite"), 5)
            store.SavePage(32, OffersPage("2024-03-01T08:00:00Z", 10D))
            store.SavePage(32, OffersPage("2024-03-02T08:00:00Z", 12.5D))
            Dim report = store.PriceReport(32, #2024-03-01#, #2024-03-03#, "", 0, True)
            Dim record = Assert.Single(CType(report("records"), JArray))
            Assert.Equal("77", CStr(record("id")))
            Assert.Equal("10", CStr(record("change")("before")("unit_price")))
            Assert.Equal("12.5", CStr(record("change")("after")("unit_price")))
            Assert.Equal({"unit_price"}, record("change")("fields").Select(Function(f) CStr(f)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub CatalogAccess_FetchAsksTheCatalogueWithTheStoredKey()
        Using service As New HttpsInterceptor(Function(r) Tuple.Create(200, "{""data"":[{""product_id"":""P1""}],""total"":1}"))
            Dim access As New FenvizoCatalogAccess With {.ApiKey = "key-1", .DatabaseId = "db-1"}
            Dim json = access.Fetch("products", "panadol 500", 2, "", "", "analgesics").GetAwaiter().GetResult()
            Assert.Equal("P1", CStr(json("data")(0)("product_id")))
            Dim request = Assert.Single(service.Requests)
            Assert.Equal("drugs.catalog.example:443", request.Host)
            Assert.Equal("/api/v1/catalog?per_page=100&page=2&q=panadol%20500&cat=analgesics", request.PathAndQuery)
            Assert.Equal("key-1", request.Headers("X-API-Key"))
            Assert.Equal("db-1", request.Headers("X-Fenvizo-Database-Id"))
        End Using
    End Sub

    <Fact>
    Public Sub CatalogAccess_RevokedKeyIsTheUnauthorizedError()
        Using service As New HttpsInterceptor(Function(r) Tuple.Create(401, "{}"))
            Dim access As New FenvizoCatalogAccess With {.ApiKey = "old", .DatabaseId = "db-1"}
            Dim ex = Assert.ThrowsAny(Of Exception)(Sub() access.Fetch("offers", "", 1, "P1", "D1").GetAwaiter().GetResult())
            Assert.IsType(Of FenvizoUnauthorizedException)(ex)
            Assert.Contains("product_id=P1&distributor_id=D1", Assert.Single(service.Requests).PathAndQuery)
        End Using
    End Sub

    <Fact>
    Public Sub CatalogAccess_FetchChangesWalksEveryDayAndPage()
        ' 150 changes on each day: two pages of 100 per day, newest day first.
        Using service As New HttpsInterceptor(Function(r) Tuple.Create(200, "{""data"":[{""product_id"":""" & r.PathAndQuery & """}],""total"":150}"))
            Dim access As New FenvizoCatalogAccess With {.ApiKey = "key-1", .DatabaseId = "db-1"}
            Dim rows = access.FetchChanges(#2024-05-01#, #2024-05-02#).GetAwaiter().GetResult()
            Assert.Equal({"2024-05-02&cat=|1", "2024-05-02&cat=|2", "2024-05-01&cat=|1", "2024-05-01&cat=|2"},
                         rows.Select(Function(x) CStr(x.Value("product_id")).Split({"&date="}, StringSplitOptions.None)(1) & "|" &
                                                 CStr(x.Value("product_id")).Split({"&page="}, StringSplitOptions.None)(1).Split("&"c)(0)).ToArray())
            Assert.Equal(#2024-05-02#, rows(0).Key)
        End Using
    End Sub

End Class

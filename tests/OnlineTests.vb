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

End Class

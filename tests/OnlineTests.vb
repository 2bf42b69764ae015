Imports System.Data.SqlClient
Imports System.IO
Imports Newtonsoft.Json.Linq
Imports Sales_and_Inventory_System

''' <summary>
''' The online tests' database, made by the program's own first-run setup, and the goods they
''' order: products, sales and stock put in as the program keeps them.
''' </summary>
Public Class OnlineFixture
    Implements IDisposable

    Public ReadOnly Cs As String

    Public Sub New()
        Dim server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";User ID=sa;Password=x;"
        Dim created As Boolean, err = "", dbCs = ""
        Using answers As New MessageBoxAnswers()
            If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, dbCs, created, err, "OnlineTests") Then Throw New InvalidOperationException(err)
        End Using
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", dbCs)
        Cs = ModCS.cs
        ProductUnitHelper.EnsureProductUnitSchema()
        Exec("INSERT INTO dbo.SubCategory (ID, SubCategoryName, CategoryID, Category) SELECT 1, N'عام', CategoryID, CategoryName FROM dbo.Category WHERE CategoryName=N'عام'")
    End Sub

    Public Function Scalar(sql As String, ParamArray args As Object()) As Object
        Using cn As New SqlConnection(Cs)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                For i = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i.ToString(), args(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Exec(sql As String, ParamArray args As Object())
        Scalar(sql, args)
    End Sub

    ''' <summary>A product sold by the box (one unit), with its stock put in as an opening balance.</summary>
    Public Function AddProduct(code As String, name As String, barcode As String, cost As Decimal, price As Decimal, stock As Decimal) As Integer
        Dim id = CInt(Scalar("SELECT ISNULL(MAX(PID),0)+1 FROM dbo.Product"))
        Exec("INSERT INTO dbo.Product (PID, ProductCode, ProductName, SubCategoryID, CostPrice, SellingPrice, Barcode) VALUES (@p0, @p1, @p2, 1, @p3, @p4, @p5)",
             id, code, name, cost, price, barcode)
        ProductUnitHelper.InvalidateProductUnitCaches(id)
        If stock > 0 Then StockMovementHelper.SaveOrReplaceOpeningBalance(Cs, id, stock, Date.Now, "", warehouseId:=1, referenceId:=1)
        Return id
    End Function

    ''' <summary>A sales invoice of the given quantity, dated daysAgo days back.</summary>
    Public Sub AddSale(productId As Integer, qty As Integer, daysAgo As Integer)
        Dim id = CInt(Scalar("SELECT ISNULL(MAX(Inv_ID),0)+1 FROM dbo.InvoiceInfo"))
        Exec("INSERT INTO dbo.InvoiceInfo (Inv_ID, InvoiceNo, InvoiceDate, CustomerID, GrandTotal, TotalPaid, Balance) VALUES (@p0, @p1, @p2, 1, 0, 0, 0)",
             id, "T" & id, Date.Today.AddDays(-daysAgo).AddHours(10))
        Exec("INSERT INTO dbo.Invoice_Product (InvoiceID, ProductID, CostPrice, SellingPrice, Margin, Qty, Amount, DiscountPer, Discount, VATPer, VAT, TotalAmount, UnitQty, BaseQty) " &
             "VALUES (@p0, @p1, 0, 0, 0, @p2, 0, 0, 0, 0, 0, 0, 1, @p2)", id, productId, qty)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StockFixture.CloseAll()
    End Sub
End Class

''' <summary>Issue 14: online ordering and drug catalogues, from the main menu.</summary>
Public Class OnlineTests
    Implements IClassFixture(Of OnlineFixture)

    Private ReadOnly _fx As OnlineFixture

    Public Sub New(fx As OnlineFixture)
        _fx = fx
    End Sub

    ''' <summary>The main menu as the login leaves it: the admin signed in.</summary>
    Private Shared Function OpenMainMenu() As frmMainMenu
        Dim menu = Application.OpenForms.OfType(Of frmMainMenu)().FirstOrDefault()
        If menu IsNot Nothing Then Return menu
        menu = New frmMainMenu()
        menu.lblUser.Text = "admin"
        menu.lblUserType.Text = "Admin"
        menu.Show()
        Application.DoEvents()
        Return menu
    End Function

    ''' <summary>The reorder list of the main menu, searched for one code.</summary>
    Private Shared Function SearchReorder(code As String) As frmSalesBasedReorder
        Dim screen = StockFixture.Click(Of frmSalesBasedReorder)(OpenMainMenu(), "SalesBasedReorderMenuItem")
        screen.txtSearch.Text = code
        screen.btnSearch.PerformClick()
        Return screen
    End Function

    Private Shared Function TickRow(screen As frmSalesBasedReorder, code As String) As DataGridViewRow
        Dim row = screen.dgvReorder.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("colProductCode").Value) = code)
        row.Cells("colSelect").Value = True
        Return row
    End Function

#Region "Jobs"
    ' J-D04: 60 boxes sold in the last 30 days (2 a day) against 8 in stock: 15 days' cover needs
    ' 22 more; the ticked item goes to the shortage notebook.
    <Fact>
    Public Sub ReorderBySalesListsTheShortageAndSendsItToTheNotebook()
        Dim pid = _fx.AddProduct("RO1", "Reorder item", "6220000000101", 10D, 15D, 8D)
        _fx.AddSale(pid, 40, 3)
        _fx.AddSale(pid, 20, 20)
        _fx.AddSale(pid, 50, 45)
        Using answers As New MessageBoxAnswers()
            Dim screen = SearchReorder("RO1")
            Dim row = TickRow(screen, "RO1")
            Assert.Equal("60.00", row.Cells("colSalesQty").Value)
            Assert.Equal("2.00", row.Cells("colAvgSalesRate").Value)
            Assert.Equal("22.00", row.Cells("colRequiredQty").Value)
            Assert.Equal("8.00", row.Cells("colCurrentQty").Value)
            screen.btnAddToShortage.PerformClick()
            Assert.Contains("تمت إضافة 1 صنف إلى كشكول النواقص.", answers.Texts)
        End Using
        Assert.Equal(1, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.ShortageNotebook WHERE ProductID=@p0 AND IsClosed=0", pid)))
    End Sub
#End Region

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

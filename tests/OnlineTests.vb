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

    ''' <summary>
    ''' The connection string that all of the fixture's own queries go through. It is filled once in
    ''' the constructor and never changed afterwards.
    ''' </summary>
    Public ReadOnly Cs As String

    Public Sub New()
        ' The server is named only by address and a port read from the environment. There is no
        ' Initial Catalog, so the setup helper chooses the database itself and hands back a
        ' working connection string in dbCs.
        Dim server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";User ID=sa;Password=x;"
        Dim created As Boolean, err = "", dbCs = ""
        ' MessageBoxAnswers is active only while the setup helper runs. Any message box the
        ' first-run setup raises is answered here instead of blocking the constructor.
        Using answers As New MessageBoxAnswers()
            ' A failed setup aborts the fixture by throwing with the helper's own error text.
            ' Every test in OnlineTests then fails with that text, rather than failing later on a
            ' missing database.
            If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, dbCs, created, err, "OnlineTests") Then Throw New InvalidOperationException(err)
        End Using
        ' The working connection is saved as the program's setting before anything else touches
        ' the database. The program's helpers, called later by AddProduct and the screens, then
        ' work on the database that was just created.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", dbCs)
        ' Cs is read from ModCS.cs only after the setting above is saved. The fixture's direct SQL
        ' and the program's code therefore use the connection the program holds at that point.
        Cs = ModCS.cs
        ' A fresh install has sent no online order yet.
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "aumet_order_tracking_history.json"))
        ' The constructor removes both kinds of local marketplace state, the order tracking
        ' history file and the downloaded catalogue, before any test runs.
        FreshCatalogue()
    End Sub

    ''' <summary>No marketplace catalogue downloaded on this machine yet.</summary>
    Public Sub FreshCatalogue()
        ' The whole folder that holds the catalogue store is deleted recursively, not just the
        ' database file. When the folder does not exist, nothing is done.
        If Directory.Exists(Path.GetDirectoryName(AumetCatalogStore.DefaultDatabasePath())) Then Directory.Delete(Path.GetDirectoryName(AumetCatalogStore.DefaultDatabasePath()), True)
    End Sub

    Public Function Scalar(sql As String, ParamArray args As Object()) As Object
        Return TestSql.Scalar(Cs, sql, args)
    End Function

    Public Sub Exec(sql As String, ParamArray args As Object())
        ' args is passed on as the ParamArray array itself, not wrapped in a new one-element
        ' array. @p0 therefore still binds to the first argument the caller gave.
        Scalar(sql, args)
    End Sub

    ''' <summary>A product sold by the box (one unit), with its stock put in as an opening balance.</summary>
    Public Function AddProduct(code As String, name As String, barcode As String, cost As Decimal, price As Decimal, stock As Decimal) As Integer
        ' The next id is the current maximum plus one, and an empty table gives 1. Each product
        ' added by any test gets a new PID in the shared database.
        Dim id = CInt(Scalar("SELECT ISNULL(MAX(PID),0)+1 FROM dbo.Product"))
        ' The product is always put in subcategory 1. Its barcode may be an empty string, which
        ' the linking tests rely on to leave a product without a barcode.
        Exec("INSERT INTO dbo.Product (PID, ProductCode, ProductName, SubCategoryID, CostPrice, SellingPrice, Barcode) VALUES (@p0, @p1, @p2, 1, @p3, @p4, @p5)",
             id, code, name, cost, price, barcode)
        ' The program's unit caches for this id are invalidated right after the insert, before any
        ' screen reads the product's units.
        ProductUnitHelper.InvalidateProductUnitCaches(id)
        ' Stock goes in only as an opening balance in warehouse 1, and only when it is above zero.
        ' With stock 0 the product has no stock movement at all, so a later SUM(SignedQty) counts
        ' only what a purchase adds.
        If stock > 0 Then StockMovementHelper.SaveOrReplaceOpeningBalance(Cs, id, stock, Date.Now, "", warehouseId:=1, referenceId:=1)
        Return id
    End Function

    ''' <summary>A sales invoice of the given quantity, dated daysAgo days back.</summary>
    Public Sub AddSale(productId As Integer, qty As Integer, daysAgo As Integer)
        ' Invoice ids follow the same max-plus-one rule as products. The invoice number is "T"
        ' followed by that id, which keeps it unique too.
        Dim id = CInt(Scalar("SELECT ISNULL(MAX(Inv_ID),0)+1 FROM dbo.InvoiceInfo"))
        ' The invoice is dated at 10:00 on the day daysAgo days back. For example, daysAgo 45
        ' places it well outside a 30-day sales window, while daysAgo 3 falls inside it. Totals
        ' are left at zero because only the quantities feed the reorder figures.
        Exec("INSERT INTO dbo.InvoiceInfo (Inv_ID, InvoiceNo, InvoiceDate, CustomerID, GrandTotal, TotalPaid, Balance) VALUES (@p0, @p1, @p2, 1, 0, 0, 0)",
             id, "T" & id, Date.Today.AddDays(-daysAgo).AddHours(10))
        ' @p2 fills both Qty and BaseQty with UnitQty 1, so one box counts as one base unit. With
        ' AddSale(pid, 9, 2), the line adds 9 base units to sales two days back.
        Exec("INSERT INTO dbo.Invoice_Product (InvoiceID, ProductID, CostPrice, SellingPrice, Margin, Qty, Amount, DiscountPer, Discount, VATPer, VAT, TotalAmount, UnitQty, BaseQty) " &
             "VALUES (@p0, @p1, 0, 0, 0, @p2, 0, 0, 0, 0, 0, 0, 1, @p2)", id, productId, qty)
    End Sub

    ''' <summary>The pharmacy's marketplace login, as the online order screen saves it; the address
    ''' stays the marketplace's own, which this machine points at the stand-in (tests/run-tests.sh).</summary>
    Public Function MarketSettings() As AumetOnlineOrderSettings
        ' The pharmacy id 501 matches the one PlaceMarketOrder passes to the order calls and the
        ' one the tests assert on screen.
        Dim settings As New AumetOnlineOrderSettings With {.Mobile = "01000000001", .Password = "pharmacy-pass", .PharmacyId = 501}
        ' The settings are saved the way the online order screen saves them, so screens opened
        ' later find the same login.
        AumetOnlineOrderService.SaveSettings(settings)
        Return settings
    End Function

    ''' <summary>A bulk order of one catalogue product sent to one distributor and placed there;
    ''' returns the pharmacy order it became.</summary>
    Public Function PlaceMarketOrder(nameEn As String, barcode As String, qty As Decimal, distributorId As Integer) As Integer
        Dim settings = MarketSettings()
        ' The async chain runs under Task.Run and is then blocked on with .Result. On the thread
        ' pool the awaits do not try to resume on a blocked UI thread, which would deadlock a
        ' WinForms test.
        Return Task.Run(Async Function()
                            ' One login token serves every call that follows in this order flow.
                            Dim token = Await AumetOnlineOrderService.LoginAsync(settings)
                            Dim line As New AumetBulkOrderProductInfo With {.ProductNameEn = nameEn, .ProductNameAr = nameEn, .Barcode = barcode, .RequiredQty = qty}
                            ' The bulk order carries exactly one product line and one distributor.
                            ' That is why the item lookup below can demand a single item.
                            Dim sent = Await AumetOnlineOrderService.SubmitBulkOrderAsync(settings, New List(Of AumetBulkOrderProductInfo) From {line}, 501, New List(Of Integer) From {distributorId}, token)
                            ' The bulk order id is taken from the tracking entry built for the
                            ' sent order, not from a separate query.
                            Dim bulkId = CInt(AumetOnlineOrderService.BuildOrderTrackingEntry(sent, 501, 1, 1).BulkOrderId)
                            ' Single throws unless the bulk order came back with exactly one item,
                            ' which catches a distributor that was split or missing.
                            Dim item = (Await AumetOnlineOrderService.GetBulkOrderItemsAsync(settings, 501, bulkId, token)).Single()
                            Dim placed = Await AumetOnlineOrderService.PlaceBulkOrderAsync(settings, item.ItemId, token)
                            ' The pharmacy order id is read from data.id of the raw reply to the
                            ' place call. The receiving tests look this id up in the orders grid.
                            Return CInt(JObject.Parse(placed.RawJson)("data")("id"))
                        End Function).Result
    End Function

    Public Function AddSupplier(name As String) As Integer
        ' Suppliers follow the same max-plus-one id rule, and the supplier code is "SUP" followed
        ' by that id.
        Dim id = CInt(Scalar("SELECT ISNULL(MAX(ID),0)+1 FROM dbo.Supplier"))
        ' Address is empty and the contact number is fixed. Only the name matters here, because
        ' the receiving screen matches a distributor to a supplier by name.
        Exec("INSERT INTO dbo.Supplier (ID, SupplierID, Name, Address, ContactNo) VALUES (@p0, @p1, @p2, N'', N'01000000000')", id, "SUP" & id, name)
        Return id
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' When the whole class is done, StockFixture.CloseAll is left to close whatever the tests
        ' opened.
        StockFixture.CloseAll()
    End Sub
End Class

''' <summary>Issue 14: online ordering and drug catalogues, from the main menu.</summary>
Public Class OnlineTests
    Implements IClassFixture(Of OnlineFixture)

    ''' <summary>
    ''' The shared fixture. One database and one set of helpers serve every test in this class.
    ''' </summary>
    Private ReadOnly _fx As OnlineFixture

    Public Sub New(fx As OnlineFixture)
        _fx = fx
        ' A test that failed half-way leaves no window behind for the next one.
        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) TypeOf x IsNot frmMainMenu AndAlso Not x.InvokeRequired).ToList()
            f.Close()
        Next
    End Sub

    ''' <summary>The main menu as the login leaves it: the admin signed in. The runner may move to
    ''' another thread between tests, and the program reads its screen permissions from the menu
    ''' of the calling thread, so each thread gets its own.</summary>
    Private Shared Function OpenMainMenu() As frmMainMenu
        ' A menu is reused only when it was made on the calling thread. One made on another thread
        ' would report InvokeRequired and give the wrong permissions.
        Dim menu = Application.OpenForms.OfType(Of frmMainMenu)().FirstOrDefault(Function(m) Not m.InvokeRequired)
        If menu IsNot Nothing Then Return menu
        menu = New frmMainMenu()
        ' The user labels are set before Show, because they play the part of the login that would
        ' normally fill them in.
        menu.lblUser.Text = "admin"
        menu.lblUserType.Text = "Admin"
        menu.Show()
        ' DoEvents lets the menu finish showing before any of its items are clicked.
        Application.DoEvents()
        Return menu
    End Function

    ''' <summary>The reorder list of the main menu, searched for one code.</summary>
    Private Shared Function SearchReorder(code As String) As frmSalesBasedReorder
        ' The reorder screen is opened through the menu item, as a user would open it, and the
        ' screen itself is returned.
        Dim screen = StockFixture.Click(Of frmSalesBasedReorder)(OpenMainMenu(), "SalesBasedReorderMenuItem")
        screen.txtSearch.Text = code
        ' The search runs when the button is clicked. The grid is read straight after this call,
        ' so the tests assert right away.
        screen.btnSearch.PerformClick()
        Return screen
    End Function

    ''' <summary>Acts on the dialog T that open shows, as a user would. Mono may fail to dispose a
    ''' grid whose selected rows were cleared; the dialog is gone all the same.</summary>
    Private Shared Sub WithDialog(Of T As Form)(act As Action(Of T), open As Action)
        ' The driver is created before open runs, so it is ready for the modal dialog that open
        ' shows. open then blocks until the act closes that dialog.
        Dim driver As New ModalDriver(Of T)(act)
        open()
        Try
            ' Only InvalidOperationException is swallowed here. Any other failure in disposing the
            ' driver still fails the test.
            driver.Dispose()
        Catch ex As InvalidOperationException
        End Try
    End Sub

    ''' <summary>
    ''' Searches depth-first in control order, so a button inside a container is found before the
    ''' container's later siblings. The caption must match exactly, and Nothing comes back when no
    ''' button matches.
    ''' </summary>
    Private Shared Function ButtonOf(root As Control, caption As String) As Button
        For Each c As Control In root.Controls
            If TypeOf c Is Button AndAlso c.Text = caption Then Return CType(c, Button)
            Dim inner = ButtonOf(c, caption)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>The marketplace order received from the purchase orders history: its lines with
    ''' the given expiry, converted to a purchase invoice, which is returned.</summary>
    Private Shared Function ReceiveMarketOrder(orderId As Integer, expiry As String, Optional edit As Action(Of DataGridViewRow) = Nothing) As frmPurchaseEntry
        ' The history screen is opened from its menu item, and the receiving window is opened from
        ' a button on that screen.
        Dim history = StockFixture.Click(Of frmPurchaseOrderHistory)(OpenMainMenu(), "طلباتالشراءToolStripMenuItem")
        ButtonOf(history, "استلام طلبات أوميت").PerformClick()
        ' Single demands exactly one receiving window, which relies on the constructor having
        ' closed any window left by an earlier test.
        Dim receive = Application.OpenForms.OfType(Of frmAumetOrdersReceive)().Single()
        Dim orders = StockFixture.Field(Of DataGridView)(receive, "gridOrders")
        Dim lines = StockFixture.Field(Of DataGridView)(receive, "gridLines")
        ' The orders list loads in the background, so the UI is pumped until the wanted order id
        ' shows up.
        MessageBoxAnswers.Pump(Function() orders.Rows.Cast(Of DataGridViewRow)().Any(Function(r) CInt(r.Cells("colId").Value) = orderId))
        ' Moving the current cell selects the order. That is what starts the load of its lines.
        orders.CurrentCell = orders.Rows.Cast(Of DataGridViewRow)().First(Function(r) CInt(r.Cells("colId").Value) = orderId).Cells("colSeller")
        ' Waiting for rows alone could catch the lines of an earlier pick, so the form's
        ' loadingDetails flag must also be false.
        MessageBoxAnswers.Pump(Function() lines.Rows.Count > 0 AndAlso Not StockFixture.Field(Of Boolean)(receive, "loadingDetails"))
        For Each row As DataGridViewRow In lines.Rows
            ' Every line gets the same expiry text. The edit action, when given, runs after it, so
            ' it can change the received quantity, the bonus and the reason.
            row.Cells("colExpiry").Value = expiry
            edit?.Invoke(row)
        Next
        ' Converting opens a purchase invoice and leaves it open. Both windows are closed next,
        ' and the active purchase entry is handed back for the test to read or save.
        ButtonOf(receive, "تحويل لفاتورة شراء").PerformClick()
        receive.Close()
        history.Close()
        Return PurchaseEntryManager.GetActivePurchaseEntry()
    End Function

    Private Shared Function TickRow(screen As frmSalesBasedReorder, code As String) As DataGridViewRow
        ' Single fails when the code is missing or listed twice, so the search is expected to show
        ' exactly one row for it.
        Dim row = screen.dgvReorder.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("colProductCode").Value) = code)
        ' The tick is written straight to the cell value, with no edit session.
        row.Cells("colSelect").Value = True
        Return row
    End Function

#Region "Jobs"
    ' 60 boxes sold in the last 30 days (2 a day) against 8 in stock: 15 days' cover needs
    ' 22 more; the ticked item goes to the shortage notebook.
    <Fact>
    Public Sub ReorderBySalesListsTheShortageAndSendsItToTheNotebook()
        Dim pid = _fx.AddProduct("RO1", "Reorder item", "6220000000101", 10D, 15D, 8D)
        ' Sales of 40 and 20 fall inside the 30-day window. The 50 sold 45 days back is outside
        ' it, which is why the sales column shows 60 and not 110.
        _fx.AddSale(pid, 40, 3)
        _fx.AddSale(pid, 20, 20)
        _fx.AddSale(pid, 50, 45)
        Using answers As New MessageBoxAnswers()
            Dim screen = SearchReorder("RO1")
            Dim row = TickRow(screen, "RO1")
            ' The grid shows its figures as text with two decimals, so the expected values are
            ' compared as strings.
            Assert.Equal("60.00", row.Cells("colSalesQty").Value)
            Assert.Equal("2.00", row.Cells("colAvgSalesRate").Value)
            Assert.Equal("22.00", row.Cells("colRequiredQty").Value)
            Assert.Equal("8.00", row.Cells("colCurrentQty").Value)
            screen.btnAddToShortage.PerformClick()
            ' The confirmation is read from the answered message boxes rather than from the
            ' screen.
            Assert.Contains("تمت إضافة 1 صنف إلى كشكول النواقص.", answers.Texts)
        End Using
        ' Exactly one open notebook row must exist for this product once the screen has gone
        ' through the notebook.
        Assert.Equal(1, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.ShortageNotebook WHERE ProductID=@p0 AND IsClosed=0", pid)))
    End Sub

    ' The ticked reorder item sent as a bulk order: login and profile, the pharmacy's
    ' distributors, the order to the chosen one, and its tracking row with the redirect URL.
    <Fact>
    Public Sub OnlineOrderLogsInLoadsDistributorsAndTracksTheSentOrder()
        ' The product starts with zero stock and so has no opening balance. The whole required
        ' quantity is therefore ordered.
        Dim pid = _fx.AddProduct("OO1", "Panadol 500mg 24 tab", "6221234567890", 30D, 40D, 0D)
        _fx.AddSale(pid, 9, 2)
        Dim profile = "", tracking = "", distributors As New List(Of String)
        Using answers As New MessageBoxAnswers()
            Dim screen = SearchReorder("OO1")
            TickRow(screen, "OO1")
            ' OpenAumetBulkOrder is called as the screen's event handler with a null sender. It
            ' shows the online order dialog, which the act then drives.
            WithDialog(Of frmAumetOnlineOrder)(
                Sub(dlg)
                    dlg.txtMobile.Text = "01000000001"
                    dlg.txtPassword.Text = "pharmacy-pass"
                    dlg.btnConnectApi.PerformClick()
                    ' Each marketplace call runs in the background. The test treats an enabled
                    ' Close button as the sign that the call has ended.
                    MessageBoxAnswers.Pump(Function() dlg.btnClose.Enabled)
                    profile = dlg.txtPharmacyName.Text & "|" & dlg.lblPharmacyIdValue.Text
                    dlg.tabMain.SelectedTab = dlg.tabDistributors
                    dlg.btnLoadDistributors.PerformClick()
                    MessageBoxAnswers.Pump(Function() dlg.btnClose.Enabled)
                    For Each r As DataGridViewRow In dlg.dgvDistributors.Rows
                        distributors.Add(CStr(r.Cells("colDistributorName").Value))
                        ' Only the distributor whose id is "12" is ticked. Every other row's tick
                        ' is set to False by the comparison.
                        r.Cells("colSelectDistributor").Value = CStr(r.Cells("colDistributorId").Value) = "12"
                    Next
                    dlg.tabMain.SelectedTab = dlg.tabOrderStatus
                    dlg.btnSendOrder.PerformClick()
                    MessageBoxAnswers.Pump(Function() dlg.btnClose.Enabled)
                    ' The tracking URL is read before the dialog closes, because the dialog is
                    ' gone once this act returns.
                    tracking = dlg.txtTrackingUrl.Text

                    dlg.Close()
                End Sub, Sub() StockFixture.Invoke(screen, "OpenAumetBulkOrder", Nothing, EventArgs.Empty))
            Assert.Contains("تم إرسال الطلب أون لاين بنجاح.", answers.Texts)
        End Using
        Assert.Equal("Sample Pharmacy|501", profile)
        ' Both distributors are listed in this order, although only one was ticked.
        Assert.Equal({"Delta Pharma", "Nile Drug Store"}, distributors.ToArray())
        Assert.Matches("^https://marketplace\.aumet\.com/pharmacy/bulk-order\?bulk_order_id=\d+$", tracking)
        ' First is taken to be this test's order, so the newest tracking entry is expected at the
        ' head of the history.
        Dim sent = AumetOnlineOrderService.LoadOrderTrackingHistory().First()
        Assert.Equal(tracking, sent.RedirectUrl)
        Assert.Equal("Nile Drug Store", sent.SupplierNames)
        ' 9 sold in 30 days cover 15 days with 4.5, ordered as 5 boxes at the card's cost of 30.
        Assert.Equal(150D, sent.EstimatedTotal.Value)
        Dim settings = AumetOnlineOrderService.LoadSettings()
        ' The marketplace itself is asked for the lines of the sent bulk order. This checks the
        ' quantity that actually arrived there, not just the local record.
        Dim line = Assert.Single(Task.Run(Async Function() Await AumetOnlineOrderService.GetBulkOrderItemsAsync(
            settings, 501, CInt(sent.BulkOrderId), Await AumetOnlineOrderService.LoginAsync(settings))).Result)
        Assert.Equal("Nile Drug Store", line.SellerName)
        Assert.Equal(5D, line.Quantity)
    End Sub

    ' A tick still being edited when the online order starts is ordered too.
    <Fact>
    Public Sub OnlineOrderTakesATickStillBeingEdited()
        Dim pid = _fx.AddProduct("OO2", "Reorder tick item", "6221234567891", 30D, 40D, 0D)
        _fx.AddSale(pid, 9, 2)
        Dim ordered = -1
        Using answers As New MessageBoxAnswers()
            Dim screen = SearchReorder("OO2")
            Dim grid = screen.dgvReorder
            ' The current cell is moved to the tick column first, because BeginEdit only works on
            ' the current cell.
            grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("colProductCode").Value) = "OO2").Cells("colSelect")
            grid.BeginEdit(False)
            ' The tick is set as the editing value and the cell is marked dirty, but the edit is
            ' never ended. The cell's Value is therefore still uncommitted when the dialog opens.
            CType(grid.CurrentCell, DataGridViewCheckBoxCell).EditingCellFormattedValue = True
            grid.NotifyCurrentCellDirty(True)
            WithDialog(Of frmAumetOnlineOrder)(
                Sub(dlg)
                    ' The number of product rows is recorded before closing. One row shows that
                    ' the pending tick reached the order.
                    ordered = dlg.dgvProducts.Rows.Count
                    dlg.Close()
                End Sub, Sub() StockFixture.Invoke(screen, "OpenAumetBulkOrder", Nothing, EventArgs.Empty))
        End Using
        Assert.Equal(1, ordered)
    End Sub

    ' A placed marketplace order received from the purchase orders history: the product
    ' found by its barcode, the distributor's supplier suggested by name and linked, the receipt
    ' recorded and a purchase invoice opened with the lines at the order's price.
    <Fact>
    Public Sub ReceivedMarketOrderOpensAPurchaseInvoiceForTheLinkedSupplier()
        Dim pid = _fx.AddProduct("AUG1", "Augmentin 1g", "6221000000014", 100D, 130D, 0D)
        ' The supplier gets the same name as the distributor with id 9, so the receiving screen
        ' can suggest it by name.
        Dim supplier = _fx.AddSupplier("Delta Pharma")
        ' The marketplace catalogue name differs from the local product name, so the match can
        ' only come from the barcode.
        Dim orderId = _fx.PlaceMarketOrder("Augmentin 1g 14 tab", "6221000000014", 6D, 9)
        Dim invoice As frmPurchaseEntry
        Using answers As New MessageBoxAnswers()
            ' The expiry is given as "3/2028", and the invoice is expected to show it with a
            ' zero-padded month.
            invoice = ReceiveMarketOrder(orderId, "3/2028")
            Assert.Contains(answers.Texts, Function(t) t.StartsWith("هتتفتح فاتورة شراء على ""Delta Pharma"" فيها 1 صنف."))
        End Using
        ' The grid's blank new row is excluded, and the one real line is read back through the
        ' invoice's own ReadLine.
        Dim line = invoice.ReadLine(Assert.Single(invoice.DataGridView1.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow)))
        Assert.Equal(pid, line.ProductId)
        Assert.Equal(6D, line.Qty)
        ' The price is 110, not the card cost of 100, because the invoice takes the order's price.
        Assert.Equal(110D, line.Price)
        Assert.Equal("03/2028", line.ExpiryText)
        ' The link is keyed by the distributor id with an "id:" prefix, under the platform name.
        Assert.Equal(supplier, CInt(_fx.Scalar("SELECT SupplierID FROM dbo.FenvizoSupplierPlatformLink WHERE Platform='aumet' AND ExternalKey='id:9'")))
        ' The receipt stores its lines as JSON keyed by the order id as text. That is why the id
        ' is passed as a string.
        Dim lines = JArray.Parse(CStr(_fx.Scalar("SELECT LinesJson FROM dbo.FenvizoPlatformReceipt WHERE Platform='aumet' AND OrderKey=@p0", orderId.ToString())))
        Assert.Equal(6D, CDec(lines(0)("ReceivedQty")))
    End Sub

    ' 3 of 4 ordered boxes arrived with a bonus box; the purchase invoice the receipt opens
    ' is saved on the linked supplier at the platform price, stocking 4 boxes, and the receipt
    ' keeps the shortfall and its reason.
    <Fact>
    Public Sub PlatformReceiptBecomesASavedPurchaseWithTheShortfallRecorded()
        Dim pid = _fx.AddProduct("PAN1", "Panadol 500mg", "6221234567890", 30D, 40D, 0D)
        Dim supplier = _fx.AddSupplier("Nile Drug Store")
        Dim orderId = _fx.PlaceMarketOrder("Panadol 500mg 24 tab", "6221234567890", 4D, 12)
        ' The id of the saved stock record that SaveInvoice returns.
        Dim stockId As Integer
        Using answers As New MessageBoxAnswers()
            Dim invoice = ReceiveMarketOrder(orderId, "12/2027",
                Sub(row)
                    row.Cells("colReceived").Value = "3"
                    row.Cells("colBonus").Value = "1"
                    row.Cells("colReason").Value = "ناقص من المورد"
                End Sub)
            Assert.Contains(answers.Texts, Function(t) t.Contains("1 صنف وصل أقل من المطلوب"))
            ' The invoice opens already on the linked supplier's id, with no supplier having been
            ' picked.
            Assert.Equal(supplier.ToString(), invoice.txtSup_ID.Text)
            invoice.cmbPurchaseType.SelectedItem = frmPurchaseEntry.PurchaseTypeCredit
            invoice.txtInvoiceNo.Text = "AUMET-" & orderId
            ' The purchase type and the invoice number are filled in first, then the invoice is
            ' saved. A return of 0 or less means it did not save, and the assertion then shows
            ' every message that came up.
            stockId = invoice.SaveInvoice()
            Assert.True(stockId > 0, String.Join(" | ", answers.Texts))
        End Using
        Assert.Equal(supplier, CInt(_fx.Scalar("SELECT SupplierID FROM dbo.Stock WHERE ST_ID=@p0", stockId)))
        ' The stored line total comes from the platform price and is checked on its own.
        Assert.Equal(103.5D, CDec(_fx.Scalar("SELECT TotalAmount FROM dbo.Stock_Product WHERE StockID=@p0 AND ProductID=@p1", stockId, pid)))
        ' The product started with no movements, so a sum of 4 is the 3 received plus the 1 bonus
        ' box.
        Assert.Equal(4D, CDec(_fx.Scalar("SELECT SUM(SignedQty) FROM dbo.StockMovement WHERE ProductID=@p0", pid)))
        Dim line = JArray.Parse(CStr(_fx.Scalar("SELECT LinesJson FROM dbo.FenvizoPlatformReceipt WHERE Platform='aumet' AND OrderKey=@p0", orderId.ToString())))(0)
        ' The receipt keeps ordered, received and bonus quantities apart, so the shortfall of one
        ' box can be read from it.
        Assert.Equal({4D, 3D, 1D}, {CDec(line("OrderedQty")), CDec(line("ReceivedQty")), CDec(line("BonusQty"))})
        Assert.Equal("ناقص من المورد", CStr(line("Reason")))
    End Sub

    ' A market order picked while the one picked before it is still loading shows its own
    ' lines once that load ends.
    <Fact>
    Public Sub ReceivingShowsTheOrderPickedWhileAnotherStillLoads()
        ' Both orders go to the same distributor. They differ only in their product, which is how
        ' their lines are told apart.
        Dim first = _fx.PlaceMarketOrder("Congestal 20 tab", "6221111111111", 2D, 9)
        Dim second = _fx.PlaceMarketOrder("Brufen 400 mg 30 tablets", "6222222222222", 3D, 9)
        Using answers As New MessageBoxAnswers()
            Dim history = StockFixture.Click(Of frmPurchaseOrderHistory)(OpenMainMenu(), "طلباتالشراءToolStripMenuItem")
            ButtonOf(history, "استلام طلبات أوميت").PerformClick()
            Dim receive = Application.OpenForms.OfType(Of frmAumetOrdersReceive)().Single()
            Dim orders = StockFixture.Field(Of DataGridView)(receive, "gridOrders")
            Dim lines = StockFixture.Field(Of DataGridView)(receive, "gridLines")
            ' pick selects an order the same way a user click would, by moving the current cell
            ' onto its row.
            Dim pick = Sub(id As Integer) orders.CurrentCell = orders.Rows.Cast(Of DataGridViewRow)().First(Function(r) CInt(r.Cells("colId").Value) = id).Cells("colSeller")
            ' settled needs rows and no load in progress, the same condition that
            ' ReceiveMarketOrder waits for.
            Dim settled = Function() lines.Rows.Count > 0 AndAlso Not StockFixture.Field(Of Boolean)(receive, "loadingDetails")
            ' The wait is for the second order, placed later, to appear in the list. After that,
            ' both orders are there to pick.
            MessageBoxAnswers.Pump(Function() orders.Rows.Cast(Of DataGridViewRow)().Any(Function(r) CInt(r.Cells("colId").Value) = second))
            ' The first pick is left to settle, so that a completed load is in place before the
            ' quick switch.
            pick(first)
            MessageBoxAnswers.Pump(settled)
            pick(second)
            ' Two picks are made with no pumping in between. The load started for the second is
            ' still running when the first is picked again.
            pick(first)
            MessageBoxAnswers.Pump(settled)
            ' Single and the name check together show that only the last pick's line is displayed,
            ' not the line of the load that finished in between.
            Assert.StartsWith("Congestal 20 tab", CStr(Assert.Single(lines.Rows.Cast(Of DataGridViewRow)()).Cells("colAumetName").Value))
            receive.Close()
            history.Close()
        End Using
    End Sub

    ' The marketplace catalogue downloaded into the local store, two products linked by
    ' their barcodes, and one without, close to two strengths, linked by picking its match.
    <Fact>
    Public Sub ProductLinksDownloadTheCatalogueLinkByBarcodeAndByPick()
        ' Deleting the local catalogue first makes the download below start from nothing.
        _fx.FreshCatalogue()
        Dim congestal = _fx.AddProduct("CONG1", "Congestal", "6221111111111", 20D, 30D, 0D)
        ' This product keeps a barcode and a different strength. It is linked by barcode although
        ' the name alone would be close to the one without a barcode.
        Dim brufen600 = _fx.AddProduct("BRU6", "Brufen 600", "6223333333333", 50D, 0D, 0D)
        ' This product has no barcode, so the automatic link cannot place it and leaves it for
        ' review.
        Dim brufen = _fx.AddProduct("BRU1", "Brufen 30 tab", "", 30D, 0D, 0D)
        _fx.MarketSettings()
        Using answers As New MessageBoxAnswers()
            Dim screen = StockFixture.Click(Of frmNewItemsAndPrices)(OpenMainMenu(), "NewItemsAndPricesMenuItem")
            screen.ShowAumetTab("link")
            Application.DoEvents()
            Dim panel = FindControl(Of AumetProductLinkPanel)(screen)
            Dim grid = StockFixture.Field(Of DataGridView)(panel, "grid")
            Dim progress = StockFixture.Field(Of Label)(panel, "lblProgress")
            ' Index 2 of the scope list is chosen so that the grid lists the test's products. The
            ' first wait checks this by looking for BRU1.
            StockFixture.Field(Of ComboBox)(panel, "cboScope").SelectedIndex = 2
            ButtonOf(panel, "تحميل").PerformClick()
            ' Each step runs in the background. WaitFor passes the progress label, so a step that
            ' stalls reports that label's text.
            WaitFor(Function() RowOf(grid, "BRU1") IsNot Nothing, progress)
            ButtonOf(panel, "تحميل كتالوج أوميت").PerformClick()
            WaitFor(Function() progress.Text.StartsWith("خلص تحميل الكتالوج"), progress)
            ButtonOf(panel, "ربط تلقائي للمش مربوط").PerformClick()
            WaitFor(Function() progress.Text.StartsWith("خلص:"), progress)
            Assert.Equal("مربوط تلقائي", RowOf(grid, "CONG1").Cells("colState").Value)
            ' The automatic link records the marketplace product id, shown as text in the grid.
            Assert.Equal("301", RowOf(grid, "CONG1").Cells("colAumetId").Value)
            Assert.Equal("303", RowOf(grid, "BRU6").Cells("colAumetId").Value)
            Dim brufenRow = RowOf(grid, "BRU1")
            Assert.Equal("محتاج مراجعة", brufenRow.Cells("colState").Value)
            WithDialog(Of AumetMatchPicker)(
                Sub(picker)
                    Dim candidates = StockFixture.Field(Of DataGridView)(picker, "grid")
                    ' The match with id "302" is chosen from the candidates and confirmed with the
                    ' dialog's button.
                    candidates.CurrentCell = candidates.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("colId").Value) = "302").Cells(0)
                    ButtonOf(picker, "اعتمد المحدد").PerformClick()
                End Sub, Sub() StockFixture.Invoke(panel, "OnRowDoubleClick", grid, New DataGridViewCellEventArgs(0, brufenRow.Index)))
            screen.Close()
        End Using
        ' Each product's link is read back as MatchState and the marketplace id joined by "|".
        ' Automatic links and the picked one are told apart by their state.
        Assert.Equal("auto|301", CStr(_fx.Scalar("SELECT MatchState + '|' + AumetProductID FROM dbo.FenvizoAumetProductMap WHERE ProductID=@p0", congestal)))
        Assert.Equal("auto|303", CStr(_fx.Scalar("SELECT MatchState + '|' + AumetProductID FROM dbo.FenvizoAumetProductMap WHERE ProductID=@p0", brufen600)))
        Assert.Equal("confirmed|302", CStr(_fx.Scalar("SELECT MatchState + '|' + AumetProductID FROM dbo.FenvizoAumetProductMap WHERE ProductID=@p0", brufen)))
    End Sub

    ' A distributor's link moved to another of our suppliers in the supplier links screen
    ' of the receiving window.
    <Fact>
    Public Sub SupplierPlatformLinksMoveADistributorToAnotherSupplier()
        ' Two suppliers are made with close names, so the link has a real choice to move between.
        Dim first = _fx.AddSupplier("مخزن النيل القديم"), second = _fx.AddSupplier("مخزن النيل")
        ' The link starts on the first supplier and is saved straight through the receiving code,
        ' not through the screen.
        CodnaPlatformReceiving.SaveLink("aumet", "id:12", "Nile Drug Store", first)
        _fx.MarketSettings()
        Using answers As New MessageBoxAnswers()
            Dim history = StockFixture.Click(Of frmPurchaseOrderHistory)(OpenMainMenu(), "طلباتالشراءToolStripMenuItem")
            ButtonOf(history, "استلام طلبات أوميت").PerformClick()
            Dim receive = Application.OpenForms.OfType(Of frmAumetOrdersReceive)().Single()
            WithDialog(Of frmSupplierPlatformLinks)(
                Sub(dlg)
                    Dim grid = StockFixture.Field(Of DataGridView)(dlg, "grid")
                    ' The links grid fills in the background, so the UI is pumped until it has
                    ' rows.
                    MessageBoxAnswers.Pump(Function() grid.Rows.Count > 0)
                    Dim row = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("colKey").Value) = "id:12")
                    Assert.Equal(first, CInt(row.Cells("colSupplier").Value))
                    ' The grid cell holds the supplier id, and it is set to the second supplier's
                    ' id before saving.
                    row.Cells("colSupplier").Value = second
                    ButtonOf(dlg, "حفظ").PerformClick()
                    dlg.Close()
                End Sub, Sub() ButtonOf(receive, "ربط الموردين").PerformClick())
            Assert.Contains("اتحفظ.", answers.Texts)
            receive.Close()
            history.Close()
        End Using
        ' The change is confirmed from stored data, read back through the same lookup the
        ' receiving uses.
        Assert.Equal(second, CodnaPlatformReceiving.FindLinkedSupplier("aumet", "id:12"))
    End Sub

    ' Products that came into the marketplace catalogue after its first download on this
    ' machine and are linked to nothing here are listed with their cheapest live offer, and go to
    ' Excel; a linked one is not listed.
    <Fact>
    Public Sub NewCatalogueProductsListTheUnlinkedWithTheirOffersAndExport()
        _fx.FreshCatalogue()
        ' The catalogue as it was first downloaded here, three days ago.
        Using store = AumetCatalogStore.OpenShared(AumetCatalogStore.DefaultDatabasePath(), 10)
            ' The stored page holds only product 311, collected three days ago. Products that the
            ' refresh brings in later are then new relative to it.
            store.SaveComparedPage(32, CatalogueOf(Date.UtcNow.AddDays(-3), {"311", "Congestal 10 tab", "6221111111101"}), True)
        End Using
        Dim otrivin = _fx.AddProduct("OTR1", "Otrivin spray", "", 20D, 35D, 0D)
        ' Product 313 is mapped as confirmed, so the new-products list must leave it out even
        ' though it is in the catalogue.
        AumetProductMapStore.Save(otrivin, New AumetMatchResult With {.State = "confirmed", .ProductId = "313", .ProductName = "Otrivin 0.1% spray", .Score = 1})
        _fx.MarketSettings()
        AumetWebSession.Remember(501, "cairo", 0)
        ' The export goes to a unique name in the temp folder, so an earlier run's file cannot be
        ' read by mistake.
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Dim listed As New List(Of String), zyrtec = ""
        Using answers As New MessageBoxAnswers()
            Dim screen = StockFixture.Click(Of frmNewItemsAndPrices)(OpenMainMenu(), "NewItemsAndPricesMenuItem")
            screen.ShowAumetTab("link")
            Application.DoEvents()
            Dim panel = FindControl(Of AumetProductLinkPanel)(screen)
            Dim progress = StockFixture.Field(Of Label)(panel, "lblProgress")
            StockFixture.Field(Of ComboBox)(panel, "cboScope").SelectedIndex = 2
            ButtonOf(panel, "تحميل").PerformClick()
            WaitFor(Function() RowOf(StockFixture.Field(Of DataGridView)(panel, "grid"), "OTR1") IsNot Nothing, progress)
            ' This button both refreshes the catalogue and fetches prices. The wait is for the
            ' catalogue part to finish.
            ButtonOf(panel, "تحديث كتالوج أوميت والأسعار").PerformClick()
            WaitFor(Function() progress.Text.StartsWith("خلص تحميل الكتالوج"), progress)
            Dim failure As Exception = Nothing, closed = False
            WithDialog(Of frmAumetNewProducts)(
                Sub(dlg)
                    ' A failure here closes the dialog all the same and is reported after it.
                    Try
                        Dim grid = StockFixture.Field(Of DataGridView)(dlg, "grid")
                        ' A function is used here, not a captured row, because the grid may
                        ' rebuild its rows while it loads.
                        Dim row = Function() grid.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(Function(r) CStr(r.Cells("colId").Value) = "312")
                        ' Period index 2 is chosen. The wait then needs row 312 with its
                        ' distributor filled in, because the offers arrive after the rows.
                        StockFixture.Field(Of ComboBox)(dlg, "cboPeriod").SelectedIndex = 2
                        WaitFor(Function() row() IsNot Nothing AndAlso CStr(row().Cells("colDistributor").Value) <> "", StockFixture.Field(Of Label)(dlg, "lblStatus"))
                        listed.AddRange(grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("colId").Value)))
                        ' The distributor, the net price and the discount are joined with "|" into
                        ' one string for a single assertion after the dialog has gone.
                        zyrtec = CStr(row().Cells("colDistributor").Value) & "|" & Convert.ToString(row().Cells("colNet").Value) & "|" & Convert.ToString(row().Cells("colDiscount").Value)
                        ' The save dialog handler is armed before the export click, because that
                        ' click blocks while the file dialog is open.
                        SaveNextFileAs(file)
                        ButtonOf(dlg, "تصدير إكسل").PerformClick()
                    Catch ex As Exception
                        failure = ex
                    End Try
                    dlg.Close()
                    closed = True
                End Sub,
                Sub()
                    ' The list opens once the catalogue's search index is ready.
                    ButtonOf(panel, "أصناف أوميت الجديدة").PerformClick()
                    ' The pump keeps the UI running until the act has closed the dialog. The
                    ' dialog only opens once the search index is ready.
                    MessageBoxAnswers.Pump(Function() closed, 90)
                End Sub)
            screen.Close()
            ' A failure captured inside the act is thrown only now, once the dialog and the screen
            ' are both closed.
            If failure IsNot Nothing Then Throw failure
        End Using
        Assert.Contains("312", listed)
        Assert.DoesNotContain("313", listed)
        Assert.Equal("Nile Drug Store|17.5|12.5", zyrtec)
        Using book As New ClosedXML.Excel.XLWorkbook(file)
            ' The exported sheet's row is found by the product name in column 2. Its distributor
            ' is expected in column 10.
            Dim line = book.Worksheet(1).RowsUsed().Single(Function(r) r.Cell(2).GetString() = "Zyrtec 10mg 20 tab")
            Assert.Equal("Nile Drug Store", line.Cell(10).GetString())
        End Using
    End Sub

    ' The price radar opens with the new items screen; without the Edge runtime it shows its own
    ' failure, and it stays on screen while a dialog from the main menu disables the screen.
    <Fact>
    Public Sub PriceRadarFailsOnItsOwnAndOutlastsAMenuDialog()
        Dim menu = OpenMainMenu()
        Using answers As New MessageBoxAnswers()
            Dim screen = StockFixture.Click(Of frmNewItemsAndPrices)(menu, "NewItemsAndPricesMenuItem")
            Dim status = StockFixture.Field(Of Label)(screen, "lblStatus")
            ' The screen reports its own failure in its status label. The wait ends when that text
            ' appears, so the failure does not come up as a message box.
            WaitFor(Function() status.Text.StartsWith("تعذر فتح الموقع", StringComparison.Ordinal), status)
            ' A modal dialog is opened and closed from the main menu while the screen is open. The
            ' next line checks that the screen is still among the open forms afterwards.
            WithDialog(Of frmChangeWarehouse)(Sub(dlg) dlg.Close(), Sub() StockFixture.Field(Of ToolStripMenuItem)(menu, "ChangeWarehouseToolStripMenuItem").PerformClick())
            Assert.True(Application.OpenForms.Cast(Of Form)().Contains(screen))
            screen.Close()
        End Using
    End Sub

    ' The catalogue key entered on the Codna Items tab; a search lists the catalogue's
    ' items, and a double-click lists one item's offers with each distributor's discount.
    <Fact>
    Public Sub NewItemsAndPricesSearchesTheCatalogueAndListsAnItemsOffers()
        ClearCatalogueLink()
        Dim items As New List(Of String), offers As New List(Of String)
        Using answers As New MessageBoxAnswers()
            Dim screen = StockFixture.Click(Of frmNewItemsAndPrices)(OpenMainMenu(), "NewItemsAndPricesMenuItem")
            Dim grid = StockFixture.Field(Of DataGridView)(screen, "codnaGrid")
            Dim status = StockFixture.Field(Of Label)(screen, "codnaStatus")
            screen.tabMain.SelectedTab = screen.tabOnline
            WaitFor(Function() status.Text.StartsWith("الصيدلية مش مربوطة", StringComparison.Ordinal), status)
            ' The handler is armed before the click that opens the key dialog, which is modal. The
            ' timer in OnNextForm keeps running inside that dialog's message loop.
            OnNextForm(Function(f) f.Text = "ربط البرنامج بمفتاح API - Codna Drug",
                       Sub(dlg)
                           ' The dialog has a single text box, and the catalogue key is typed into
                           ' it.
                           FinanceUi.All(dlg).OfType(Of TextBox)().Single().Text = CatalogueKey
                           ButtonOf(dlg, "حفظ وربط").PerformClick()
                       End Sub)
            ButtonOf(screen, "عندي مفتاح API").PerformClick()
            StockFixture.Field(Of TextBox)(screen, "codnaSearch").Text = "Panadol"
            ButtonOf(screen, "بحث / تحديث").PerformClick()
            ' The grid shows the search results in columns named in Arabic. The wait is for one of
            ' those columns and at least one row.
            WaitFor(Function() grid.Columns.Contains("المادة الفعالة") AndAlso grid.Rows.Count > 0, status)
            items.AddRange(grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("كود").Value) & "|" & CStr(r.Cells("التصنيف").Value) & "|" & CStr(r.Cells("سعر الجمهور").Value)))
            ' The handler is called for column 1 of the first row. This turns the grid into that
            ' item's offers, which adds the discount column.
            StockFixture.Invoke(grid, "OnCellDoubleClick", New DataGridViewCellEventArgs(1, 0))
            WaitFor(Function() grid.Columns.Contains("الخصم %") AndAlso grid.Rows.Count > 0, status)
            offers.AddRange(grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("المخزن").Value) & "|" & CStr(r.Cells("سعر الصيدلية").Value) & "|" & CStr(r.Cells("الخصم %").Value)))
            screen.Close()
        End Using
        ' Only one item is expected for the search, with its code, category and public price
        ' joined by "|".
        Assert.Equal({"P7|مسكنات / أقراص|40"}, items.ToArray())
        Assert.Equal({"Delta Pharma|35|12.5", "Nile Drug Store|36|10"}, offers.ToArray())
    End Sub

    ' The last 7 days of catalogue price changes, asked for day by day, each change on its
    ' day with its percentage. The screen's own page is a web view, which fails here.
    <Fact>
    Public Sub CodnaPriceChangesListTheWeeksChangesWithTheirPercentage()
        ClearCatalogueLink()
        ' The key is saved straight into the database here, so this test does not go through the
        ' key dialog.
        FenvizoCatalogAccess.Save(_fx.Cs, CatalogueKey)
        Dim today = Date.Today.ToString("yyyy-MM-dd"), earlier = Date.Today.AddDays(-2).ToString("yyyy-MM-dd")
        ' The fall is recorded for today and the rise for two days back. This gives two separate
        ' days for the order check.
        Dim fall = PriceChange("P8", 30D, ""), rise = PriceChange("P9", 90D, earlier)
        Dim payload As JObject
        Dim screen = StockFixture.Click(Of frmCodnaPriceChanges)(OpenMainMenu(), "CodnaPriceChangesMenuItem")
        ' The screen's private cache of answers, keyed by period, which lets the test read the
        ' week's payload without the web view.
        Dim cache = StockFixture.Field(Of Dictionary(Of String, JObject))(screen, "cache")
        ' The screen's page cannot open here. The wait is for its label saying so, before the
        ' period is asked for directly.
        WaitFor(Function() screen.Controls.OfType(Of Label)().Any(Function(l) l.Text.StartsWith("تعذر فتح الصفحة.", StringComparison.Ordinal)), screen)
        ' What the page's "آخر 7 أيام" tab asks for.
        StockFixture.Invoke(screen, "LoadPeriod", "week", False)
        ' LoadPeriod is called with "week" and False. The cache gets the "week" key once the
        ' request completes.
        MessageBoxAnswers.Pump(Function() cache.ContainsKey("week"))
        payload = cache("week")
        screen.Close()
        ' Each item becomes id|old|new|pct|day. This lines up with the "old|new|percentage" string
        ' that PriceChange returns.
        Dim listed = payload("items").Select(Function(x) CStr(x("id")) & "|" & CStr(x("old")) & "|" & CStr(x("new")) & "|" & CStr(x("pct")) & "|" & CStr(x("day"))).ToList()
        Assert.Contains("P8|" & fall & "|" & today, listed)
        Assert.Contains("P9|" & rise & "|" & earlier, listed)
        ' IndexOf gives the position in the list, so a smaller index for today's change means the
        ' newest day is listed first.
        Assert.True(listed.IndexOf("P8|" & fall & "|" & today) < listed.IndexOf("P9|" & rise & "|" & earlier), "newest day first")
    End Sub

    ' BG-14: the main menu's ticker scrolls the catalogue's price changes of the day.
    <Fact>
    Public Sub MainMenuTickerShowsTheCataloguesPriceChanges()
        ClearCatalogueLink()
        FenvizoCatalogAccess.Save(_fx.Cs, CatalogueKey)
        ' The new price is 110 plus a random amount below 10. Each run therefore records a real
        ' change against whatever the price was before.
        Dim change = CatalogueStaff("/admin/prices", "{""product_id"":""P10"",""selling_price"":" & (110 + New Random().Next(1000) / 100D).ToString(Globalization.CultureInfo.InvariantCulture) & "}")
        Dim ticker = FindControl(Of MarketPriceTicker)(OpenMainMenu())
        Dim canvas = StockFixture.Field(Of TickerCanvas)(ticker, "canvas")
        ' The first load, started when the menu opened, must finish before refresh is clicked, or
        ' the click could be ignored while loading.
        MessageBoxAnswers.Pump(Function() Not StockFixture.Field(Of Boolean)(ticker, "loading"))
        StockFixture.Field(Of Button)(ticker, "refreshButton").PerformClick()
        WaitFor(Function() Not StockFixture.Field(Of Boolean)(ticker, "loading"), canvas)
        ' The ticker's text is read from the canvas's AccessibleName. Both prices use the same
        ' "0.##" format, which drops trailing zeros, so 112.50 shows as 112.5.
        Assert.Contains("أوجمنتين 1 جم 14 قرص   |   القديم: " & CDec(change("old_price")).ToString("0.##", Globalization.CultureInfo.InvariantCulture) &
                        " ج   ←   الجديد: " & CDec(change("new_price")).ToString("0.##", Globalization.CultureInfo.InvariantCulture) & " ج", canvas.AccessibleName)
    End Sub

    ' A pharmacy with no catalogue key sends the join request from the Codna Items tab; it
    ' stays pending, with no key, until the catalogue activates it, and the key the catalogue
    ' gives is stored for this database when the pharmacy checks the request again.
    <Fact>
    Public Sub CatalogueJoinRequestIsSentAndItsKeyStoredOnActivation()
        ClearCatalogueLink()
        Dim pending = "", active = "", given As JObject
        Using answers As New MessageBoxAnswers()
            Dim screen = StockFixture.Click(Of frmNewItemsAndPrices)(OpenMainMenu(), "NewItemsAndPricesMenuItem")
            Dim banner = StockFixture.Field(Of Label)(screen, "codnaStatus")
            Dim join = StockFixture.Field(Of Button)(screen, "codnaJoin")
            screen.tabMain.SelectedTab = screen.tabOnline
            WaitFor(Function() banner.Text.StartsWith("الصيدلية مش مربوطة", StringComparison.Ordinal), banner)
            OnNextForm(Function(f) f.Text = "طلب الانضمام لكودنا درج",
                       Sub(dlg)
                           Dim boxes = FinanceUi.All(dlg).OfType(Of TextBox)().ToList()
                           boxes(0).Text = "صيدلية النور"
                           boxes(1).Text = "Mona Adel"
                           boxes(2).Text = "01012345678"
                           boxes(6).Text = "long-enough-pass"
                           boxes(7).Text = "long-enough-pass"
                           ButtonOf(dlg, "إرسال طلب الانضمام").PerformClick()
                       End Sub)
            join.PerformClick()
            ' The banner changes once the request is accepted. Its text is kept so that its
            ' request number can be checked at the end.
            WaitFor(Function() banner.Text.StartsWith("طلب الانضمام رقم", StringComparison.Ordinal), banner)
            pending = banner.Text
            ' No catalogue access can be made while the request is pending, because no key has
            ' been given yet.
            Assert.Null(FenvizoCatalogAccess.TryCreate(_fx.Cs))
            Dim request = FenvizoCatalogAccess.ReadJoin(_fx.Cs)
            Assert.Contains("وصلنا طلبك رقم " & request.RequestId & ".", answers.Texts)
            ' The catalogue side activates the request by its id. The reply carries the key and
            ' the end date that the program must then show and store.
            given = CatalogueStaff("/admin/join/" & request.RequestId & "/activate", "")
            ' Clicking join again checks the request once more. It is this second check that
            ' stores the key.
            join.PerformClick()
            WaitFor(Function() answers.Texts.Any(Function(t) t.StartsWith("تم تفعيل اشتراك كودنا درج", StringComparison.Ordinal)), banner)
            active = answers.Texts.Last(Function(t) t.StartsWith("تم تفعيل اشتراك كودنا درج", StringComparison.Ordinal))
            screen.Close()
        End Using
        Assert.StartsWith("طلب الانضمام رقم " & FenvizoCatalogAccess.ReadJoin(_fx.Cs).RequestId & " مستني تفعيل", pending, StringComparison.Ordinal)
        Assert.EndsWith("اشتراك كودنا درج شغال لحد " & CStr(given("until")) & ".", active, StringComparison.Ordinal)
        Dim stored = FenvizoCatalogAccess.Read(_fx.Cs)
        Assert.Equal(CStr(given("api_key")), stored.ApiKey)
        ' The stored access must carry the database id that the join request was made under.
        Assert.Equal(FenvizoCatalogAccess.ReadJoin(_fx.Cs).DatabaseId, stored.DatabaseId)
        Assert.Equal("active", FenvizoCatalogAccess.ReadJoin(_fx.Cs).Status)
    End Sub
#End Region

#Region "Catalogue and marketplace at their fixed addresses"
    ''' <summary>A key the drug catalogue holds (stubs/DrugCatalogue/drugcatalogue.json).</summary>
    Private Const CatalogueKey As String = "7d1f0c9a5b3e4a2f8c6d0e1b2a3c4d5e6f708192"

    ''' <summary>No catalogue key and no join request: the pharmacy as first installed.</summary>
    Private Sub ClearCatalogueLink()
        ' The guards skip tables that do not exist yet, because a DELETE on a missing table would
        ' fail.
        _fx.Exec("IF OBJECT_ID('dbo.FenvizoCatalogAccess','U') IS NOT NULL DELETE FROM dbo.FenvizoCatalogAccess")
        _fx.Exec("IF OBJECT_ID('dbo.FenvizoJoinRequest','U') IS NOT NULL DELETE FROM dbo.FenvizoJoinRequest")
    End Sub

    ''' <summary>A new public price for the product, about the given one, recorded by the catalogue's staff
    ''' on the day (today when empty); gives "old|new|percentage" as the price changes list shows them.</summary>
    Private Shared Function PriceChange(productId As String, about As Decimal, day As String) As String
        ' The price is the given figure plus a random 0 to 9.99, so each call records a price
        ' different from the last.
        Dim price = about + New Random().Next(1000) / 100D
        Dim change = CatalogueStaff("/admin/prices", "{""product_id"":""" & productId & """,""selling_price"":" & price.ToString(Globalization.CultureInfo.InvariantCulture) &
                                    If(day = "", "", ",""date"":""" & day & """") & "}")
        Dim before = CDec(change("old_price"))
        ' The percentage is (new − old) × 100 / old, rounded to one decimal. Going from 30 to
        ' 31.25 gives 1.25 × 100 / 30 = 4.166…, which shows as 4.2, and prices drop trailing zeros
        ' through "0.##".
        Return before.ToString("0.##", Globalization.CultureInfo.InvariantCulture) & "|" & price.ToString("0.##", Globalization.CultureInfo.InvariantCulture) & "|" &
               Math.Round((price - before) * 100D / before, 1).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>What the drug catalogue's own staff do at its address: activate a join request,
    ''' record a price change.</summary>
    Private Shared Function CatalogueStaff(path As String, body As String) As JObject
        Using client As New Net.Http.HttpClient(), content As New Net.Http.StringContent(body, Text.Encoding.UTF8, "application/json")
            ' The call blocks on .Result, and the base address comes from
            ' FenvizoCatalogAccess.BaseUrl.
            Dim response = client.PostAsync(FenvizoCatalogAccess.BaseUrl & path, content).Result
            ' The reply is parsed before the status check, so a failing call puts its body in the
            ' assertion message.
            Dim reply = JObject.Parse(response.Content.ReadAsStringAsync().Result)
            Assert.True(response.IsSuccessStatusCode, reply.ToString())
            Return reply
        End Using
    End Function

    ''' <summary>Acts once on the next window that fits, as a user would.</summary>
    Private Shared Sub OnNextForm(fits As Func(Of Form, Boolean), act As Action(Of Form))
        ' A 50 ms WinForms timer polls for the window. Its Tick events also run inside a modal
        ' dialog's message loop, which is what lets it reach dialogs opened by a blocking click.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' Only visible forms count, so a window that has been created
                                   ' but not yet shown is not acted on.
                                   Dim found = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso fits(f))
                                   If found Is Nothing Then Return
                                   ' The timer is disposed before act runs. This stops further
                                   ' ticks, even if act opens a dialog whose loop would keep the
                                   ' timer going.
                                   timer.Dispose()
                                   act(found)
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>One catalogue page as the download saves it: each product (id, name, barcode) on one offer.</summary>
    Private Shared Function CatalogueOf(collected As Date, ParamArray products As String()()) As JObject
        Dim data As New JArray
        For Each p In products
            ' Each offer gets the id "9" followed by the product id, from entity 9 in country 32.
            ' For example, product "311" becomes offer "9311", and country 32 matches the page
            ' number given when saving.
            data.Add(New JObject From {{"id", "9" & p(0)}, {"product_id", p(0)}, {"entity_id", "9"}, {"unit_price", 20},
                {"product", New JObject From {{"id", CInt(p(0))}, {"label", New JObject From {{"name", p(1)}}}, {"bar_code", p(2)}}},
                {"entity", New JObject From {{"id", 9}, {"name", "Delta Pharma"}, {"country", New JObject From {{"id", 32}}}}}})
        Next
        ' The collection time is written in round-trip "o" format, so the store reads back exactly
        ' when the page was collected.
        Return New JObject From {{"data", data}, {"fenvizo_collected_at", collected.ToString("o")}}
    End Function

    ''' <summary>Saves the next file dialog that opens under the given name, as a user would.</summary>
    Private Shared Sub SaveNextFileAs(file As String)
        ' The dialog is matched by its type name only. This is the file dialog form that Mono
        ' shows.
        OnNextForm(Function(f) f.GetType().Name = "DialogForm",
                   Sub(dialog)
                       ' The file name box is taken to be the first plain ComboBox whose text is
                       ' not a filter pattern containing "(*.", which leaves out the file type
                       ' list.
                       FinanceUi.All(dialog).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("(*.")).Text = file
                       ' The & signs are removed from captions before comparing, because a
                       ' mnemonic in "&Save" would otherwise stop the match.
                       FinanceUi.All(dialog).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
                   End Sub)
    End Sub

    ''' <summary>Pumps the UI until done; a screen that never gets there says why in its status.</summary>
    Private Shared Sub WaitFor(done As Func(Of Boolean), status As Control)
        Try
            MessageBoxAnswers.Pump(done)
        Catch ex As TimeoutException
            ' The timeout is rethrown with the status control's text as its message, and the
            ' original is kept as the inner exception.
            Throw New TimeoutException(status.Text, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Searches depth-first in control order and returns the first control of type T. Nothing is
    ''' returned when none is found.
    ''' </summary>
    Private Shared Function FindControl(Of T As Control)(root As Control) As T
        For Each c As Control In root.Controls
            If TypeOf c Is T Then Return CType(c, T)
            Dim inner = FindControl(Of T)(c)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Private Shared Function RowOf(grid As DataGridView, code As String) As DataGridViewRow
        ' Rows are matched on their colCode cell. Nothing is returned when the code is not listed
        ' yet, which the waits above rely on.
        Return grid.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(Function(r) CStr(r.Cells("colCode").Value) = code)
    End Function
#End Region

    Private Shared Function TempFile(name As String) As String
        ' A new folder is made for each call, so every test that uses this gets a store file of
        ' its own.
        Dim folder = Path.Combine(Path.GetTempPath(), "online-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return Path.Combine(folder, name)
    End Function

    ''' <summary>One marketplace offers page as the import saves it.</summary>
    Private Shared Function OffersPage(collectedAt As String, unitPrice As Decimal) As JObject
        ' Both calls build the same offer 501 for product 77, with the same best price and stock.
        ' Only the collection time and the unit price differ between them.
        Return JObject.Parse("{""fenvizo_collected_at"":""" & collectedAt & """,""data"":[{""id"":""501"",""product_id"":""77"",""entity_id"":""9""," &
            """unit_price"":" & unitPrice.ToString(Globalization.CultureInfo.InvariantCulture) & ",""best_price"":9,""stock"":4," &
            """updated_at"":""" & collectedAt & """,""product"":{""id"":77,""label"":{""name"":""Panadol 500mg""},""bar_code"":""6221234567890""}," &
            """entity"":{""id"":9,""name"":""Delta Pharma"",""country"":{""id"":32}}}]}")
    End Function

    <Fact>
    Public Sub CatalogStore_PriceReportShowsTheChangedOffer()
        Using store = AumetCatalogStore.OpenShared(TempFile("aumet-catalog.sqlite"), 5)
            ' The two saves are of the same offer a day apart. The only field that changes is the
            ' unit price, from 10 to 12.5.
            store.SavePage(32, OffersPage("2024-03-01T08:00:00Z", 10D))
            store.SavePage(32, OffersPage("2024-03-02T08:00:00Z", 12.5D))
            ' The report covers both collection days for country 32. It is expected to return one
            ' record for product 77, with the price before and after.
            Dim report = store.PriceReport(32, #2024-03-01#, #2024-03-03#, "", 0, True)
            Dim record = Assert.Single(CType(report("records"), JArray))
            Assert.Equal("77", CStr(record("id")))
            Assert.Equal("10", CStr(record("change")("before")("unit_price")))
            Assert.Equal("12.5", CStr(record("change")("after")("unit_price")))
            ' The list of changed fields holds only unit_price, because best price and stock are
            ' the same on both pages.
            Assert.Equal({"unit_price"}, record("change")("fields").Select(Function(f) CStr(f)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub CatalogAccess_RevokedKeyIsTheUnauthorizedError()
        Dim access As New FenvizoCatalogAccess With {.ApiKey = "revoked-key", .DatabaseId = "db-1"}
        ' ThrowsAny catches whatever the fetch throws. The next line then demands that exact
        ' exception type.
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() access.Fetch("offers", "", 1, "P7", "D9").GetAwaiter().GetResult())
        Assert.IsType(Of FenvizoUnauthorizedException)(ex)
    End Sub

    <Fact>
    Public Sub OnlineOrder_WrongPasswordIsRefusedWithTheMarketplacesReason()
        Dim settings As New AumetOnlineOrderSettings With {.Mobile = "01000000001", .Password = "wrong"}
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() AumetOnlineOrderService.LoginAsync(settings).GetAwaiter().GetResult())
        ' The whole message is compared: the program's own prefix followed by the reason the
        ' marketplace gave.
        Assert.Equal("فشل تسجيل الدخول: Invalid mobile or password", ex.Message)
    End Sub

    <Fact>
    Public Sub CatalogJoin_ShortPasswordIsRefusedBeforeAnythingIsSent()
        ClearCatalogueLink()
        Using answers As New MessageBoxAnswers(), dialog As New Form()
            ' The password "short" is given twice, as the password and as its confirmation. The
            ' rule must refuse it before any request is made.
            FenvizoCatalogAccess.SubmitRequest(_fx.Cs, dialog, "صيدلية النور", "Mona Adel", "01012345678", "", "", "", "short", "short")
            MessageBoxAnswers.Pump(Function() answers.Texts.Count > 0)
            Assert.Equal({"كلمة المرور لازم تكون 10 حروف أو أكتر."}, answers.Texts.ToArray())
            ' A refused request leaves the dialog's result untouched, so the dialog stays open.
            Assert.Equal(DialogResult.None, dialog.DialogResult)
        End Using
        ' No join request is stored, which shows that nothing was sent.
        Assert.Null(FenvizoCatalogAccess.ReadJoin(_fx.Cs))
    End Sub

    <Fact>
    Public Sub CatalogJoin_ABranchIsSentToItsMainBranch()
        ClearCatalogueLink()
        ' This database's own server is a replicated branch warehouse's address: it is that branch.
        _fx.Exec("INSERT INTO dbo.Warehouses (WarehouseName, WarehouseScope, IsActive, IsReplicationEnabled, ServerAddress) VALUES (N'فرع الدقي', N'External', 1, 1, N'127.0.0.1')")
        Try
            Using answers As New MessageBoxAnswers()
                Dim screen = StockFixture.Click(Of frmNewItemsAndPrices)(OpenMainMenu(), "NewItemsAndPricesMenuItem")
                Dim banner = StockFixture.Field(Of Label)(screen, "codnaStatus")
                screen.tabMain.SelectedTab = screen.tabOnline
                WaitFor(Function() banner.Text.StartsWith("الفرع بياخد اشتراك كودنا درج من الفرع الرئيسي", StringComparison.Ordinal), banner)
                screen.Close()
            End Using
        Finally
            ' The branch warehouse is removed in Finally, so a failed wait cannot leave later
            ' tests running as a branch.
            _fx.Exec("DELETE FROM dbo.Warehouses WHERE WarehouseName=N'فرع الدقي'")
        End Try
    End Sub

    <Fact>
    Public Sub CatalogAccess_SyncPayloadBringsTheMainBranchsKeyAndId()
        ClearCatalogueLink()
        ' An older key is stored first, so the payload has to replace it.
        FenvizoCatalogAccess.Save(_fx.Cs, "branch-old-key")
        ' The payload's database id is in upper case and its key has spaces around it.
        Assert.True(FenvizoCatalogAccess.ApplySyncPayload(_fx.Cs, "{""DatabaseId"":""ABCDEF00-0000-0000-0000-000000000001"",""ApiKey"":"" main-key ""}"))
        ' The payload built back from storage has the id in lower case and the key trimmed, which
        ' shows how values are normalised when applied.
        Assert.Equal("{""DatabaseId"":""abcdef00-0000-0000-0000-000000000001"",""ApiKey"":""main-key""}", FenvizoCatalogAccess.CreateSyncPayload(_fx.Cs))
    End Sub

    <Fact>
    Public Sub Reorder_ListsOnlyTheShortItemsAndRoundsUpWhenAsked()
        ' 9 sold in 30 days: 15 days' cover needs 4.5; 20 in stock already cover it.
        Dim shortItem = _fx.AddProduct("RQ1", "Short item", "", 10D, 15D, 0D)
        ' This product has 20 in stock, which already covers the 4.5 needed. It must therefore be
        ' left out of the list.
        Dim covered = _fx.AddProduct("RQ2", "Covered item", "", 10D, 15D, 20D)
        _fx.AddSale(shortItem, 9, 2)
        _fx.AddSale(covered, 9, 2)
        Using answers As New MessageBoxAnswers()
            ' The search "RQ" matches both codes, so the list shows which of them the screen
            ' treats as short.
            Dim screen = SearchReorder("RQ")
            Dim listed = Function() screen.dgvReorder.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("colProductCode").Value) & "|" & CStr(r.Cells("colRequiredQty").Value)).ToArray()
            ' With rounding on, which the screen starts with, 4.5 shows as 5.00.
            Assert.Equal({"RQ1|5.00"}, listed())
            ' Turning rounding off takes effect only on the next search, which is why the search
            ' is run again.
            screen.chkRoundRequiredQty.Checked = False
            screen.btnSearch.PerformClick()
            Assert.Equal({"RQ1|4.50"}, listed())
            screen.Close()
        End Using
    End Sub

End Class

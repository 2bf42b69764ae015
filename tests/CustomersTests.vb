Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Sockets
Imports ClosedXML.Excel
Imports Sales_and_Inventory_System

' Customers, customer requests, delivery, incoming calls and SMS, on the SQL Server
' stand-in, from the main menu. The pharmacy's phone is a device: the tests play its part by
' sending the HTTP requests the caller-ID listener parses, on loopback, to the port the settings
' give the listener.
Public Class CustomersFixture
    ''' <summary>
    ''' Connection string of the test database, taken from ModCS.cs only after the fixture has
    ''' stored the database setting. xUnit builds the fixture once for the class, so every test
    ''' shares this database and sees the rows left by the others; the tests keep apart by using
    ''' unique names and codes.
    ''' </summary>
    Public ReadOnly Cs As String

    Public Sub New()
        ' The server address is loopback, with the port read from the SQL_STANDIN_PORT environment
        ' variable. If that variable is unset, VB concatenation of Nothing leaves the port empty
        ' after the comma.
        Dim server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";User ID=sa;Password=x;"
        ' The three locals receive what the setup call reports: whether the database was created,
        ' the error text on failure, and the connection string of the database it made ready.
        Dim created As Boolean, err = "", dbCs = ""
        ' Any message box the database setup raises is answered while this block runs, so a prompt
        ' cannot stop the test run.
        Using New MessageBoxAnswers()
            ' A False result throws with the setup's own error text. The fixture then fails to
            ' build, and so does every test of the class.
            If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, dbCs, created, err, "CustomersTests") Then Throw New InvalidOperationException(err)
        End Using
        ' The application reads its connection from this setting, so the forms and helpers under
        ' test use the database that was just made ready.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", dbCs)
        Cs = ModCS.cs
        ' The caller-ID listener's port: a free one of this machine.
        Dim probe As New TcpListener(Net.IPAddress.Loopback, 0)
        ' Port 0 makes the operating system choose an unused loopback port when the probe starts
        ' listening.
        probe.Start()
        ' The chosen port becomes the CallerID Port setting. The listener reads it, and Phone then
        ' connects to it through CallerIdIntegration.ListeningPort.
        AppRuntimeSettings.SetIntegerSetting("CallerID", "Port", CType(probe.LocalEndpoint, Net.IPEndPoint).Port)
        ' Stopping the probe frees the port so the listener can bind it later.
        probe.Stop()
    End Sub

    ''' <summary>
    ''' Runs a statement through Scalar and throws the result away. The statement is used only for
    ''' its effect on the database.
    ''' </summary>
    Public Sub Exec(sql As String, ParamArray args As Object())
        Scalar(sql, args)
    End Sub

    ''' <summary>
    ''' First column of the first row, or Nothing when the query returns no rows. Tests rely on that
    ''' Nothing, for example with IsNot Nothing in Pump conditions and with Assert.Null when a call
    ''' was never logged.
    ''' </summary>
    Public Function Scalar(sql As String, ParamArray args As Object()) As Object
        Dim table = Rows(sql, args)
        Return If(table.Rows.Count = 0, Nothing, table.Rows(0)(0))
    End Function

    Public Function Rows(sql As String, ParamArray args As Object()) As DataTable
        Return TestSql.Rows(Cs, sql, args)
    End Function

    ''' <summary>
    ''' Takes the first row only. With no rows, indexing the empty collection throws, so callers use
    ''' it only where a row must exist.
    ''' </summary>
    Public Function Row(sql As String, ParamArray args As Object()) As DataRow
        Return Rows(sql, args).Rows(0)
    End Function
End Class

''' <summary>
''' xUnit creates a new instance for each test, so _answers starts empty every time. The fixture,
''' and therefore the database and listener port, are shared across all tests.
''' </summary>
Public Class CustomersTests
    Implements IClassFixture(Of CustomersFixture), IDisposable

    ''' <summary>
    ''' Shared fixture that xUnit injects through IClassFixture; it gives the connection string and
    ''' the query helpers.
    ''' </summary>
    Private ReadOnly _fx As CustomersFixture
    ''' <summary>Answers the message boxes (OK / Yes) and keeps what they said.</summary>
    Private ReadOnly _answers As New MessageBoxAnswers()

    ''' <summary>
    ''' Receives the class's single fixture instance from xUnit.
    ''' </summary>
    Public Sub New(fx As CustomersFixture)
        _fx = fx
    End Sub

    ''' <summary>
    ''' Runs after each test. It stops answering message boxes, then calls StockFixture.CloseAll, so
    ''' windows a test left open do not carry over into the next test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _answers.Dispose()
        StockFixture.CloseAll()
    End Sub

#Region "Data, screens and the phone"
    ''' <summary>
    ''' Appends the first six hex digits of a new GUID to the prefix. For example, "P" plus "3fa9c1"
    ''' gives "P3fa9c1". This keeps codes and names of different tests and runs apart in the shared
    ''' database.
    ''' </summary>
    Private Shared Function Unique(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 6)
    End Function

    ''' <summary>The main menu of the admin, which starts the caller-ID listener.</summary>
    Private Function OpenMenu() As frmMainMenu
        Dim menu As New frmMainMenu()
        ' The user labels are set before Show, so they are already in place when the form's load
        ' and show handlers run.
        menu.lblUser.Text = "admin"
        menu.lblUserType.Text = "Admin"
        menu.Show()
        ' Processes pending window messages so the shown menu, and whatever its handlers start,
        ' runs before the test continues.
        Application.DoEvents()
        Return menu
    End Function

    ''' <summary>A customer saved through the customer card; returns its code.</summary>
    Private Function NewCustomer(name As String, Optional phone As String = "", Optional opening As Decimal = 0D, Optional openingType As String = "مدين") As String
        ' The card is disposed on leaving the block. Only the code it returns stays in use.
        Using card As New frmCustomer()
            card.txtCustomerName.Text = name
            card.txtContactNo.Text = phone
            ' Invariant culture always writes the decimal point as a dot, so 120D becomes "120"
            ' and 12.5D becomes "12.5", whatever culture the machine uses.
            card.txtOpeningBalance.Text = opening.ToString(Globalization.CultureInfo.InvariantCulture)
            card.cmbOpeningBalanceType.SelectedItem = openingType
            ' SaveNewCustomer returns a positive number on success. On failure, Said() puts the
            ' message box texts into the assertion message.
            Assert.True(card.SaveNewCustomer() > 0, Said())
            ' Callers look the customer up by this code. SaveNewCustomer is therefore expected to
            ' leave the saved code in the box, whereas the save button moves the card on to a new
            ' code, as CustomerCardSavesTheCustomerAndTheStatementShowsItsOpening checks.
            Return card.txtCustomerID.Text
        End Using
    End Function

    Private Function NewProduct(name As String) As Tuple(Of String, Integer)
        ' The product code is unique; the barcode is the same code with a "B" in front.
        Dim code = Unique("P")
        ' The next PID is the largest one plus one, so an empty table gives 1 and a largest PID of
        ' 41 gives 42.
        Dim id = CInt(_fx.Scalar("SELECT ISNULL(MAX(PID),0)+1 FROM dbo.Product"))
        ' The product is inserted directly with subcategory 1, cost 10, selling price 15 and no
        ' expiry, skipping the product card.
        _fx.Exec("INSERT INTO dbo.Product (PID, ProductCode, ProductName, SubCategoryID, CostPrice, SellingPrice, Barcode, product_has_expire) VALUES (@p0, @p1, @p2, 1, 10, 15, @p3, 0)", id, code, name, "B" & code)
        ' The product is added behind the application's back, so its unit cache entry is dropped
        ' before any screen asks for the product's units.
        ProductUnitHelper.InvalidateProductUnitCaches(id)
        Return Tuple.Create(code, id)
    End Function

    ''' <summary>One request of the pharmacy's phone to the listener; returns the status line and the body.</summary>
    Private Shared Function Phone(target As String) As Tuple(Of String, String)
        ' Connects to the port the running listener reports. The menu must already be open, so
        ' that the listener is up, before Phone is called.
        Using client As New TcpClient("127.0.0.1", CallerIdIntegration.ListeningPort), stream = client.GetStream()
            ' A minimal HTTP/1.1 GET: request line, Host header, then a blank line that ends the
            ' headers. Query values in target must already be URL-encoded by the caller.
            Dim request = Text.Encoding.UTF8.GetBytes("GET " & target & " HTTP/1.1" & vbCrLf & "Host: pharmacy" & vbCrLf & vbCrLf)
            stream.Write(request, 0, request.Length)
            ' ReadToEnd returns only when the listener closes the connection, so each request gets
            ' exactly one response and one connection.
            Dim response = New StreamReader(stream).ReadToEnd()
            ' The status line is the text before the first CRLF. The body starts four characters
            ' after the first blank line. For "HTTP/1.1 200 OK\r\nX: y\r\n\r\n{}" this gives
            ' ("HTTP/1.1 200 OK", "{}"). With no blank line, IndexOf gives -1, and the body starts
            ' at index 3.
            Return Tuple.Create(response.Split({vbCrLf}, StringSplitOptions.None)(0), response.Substring(response.IndexOf(vbCrLf & vbCrLf) + 4))
        End Using
    End Function

    ''' <summary>Acts on the first window that shows and matches, as a user would on a modal dialog.</summary>
    Private Shared Function WhenShown(match As Func(Of Form, Boolean), act As Action(Of Form)) As IDisposable
        ' A Windows Forms timer ticks on the UI thread, and it keeps ticking inside a modal
        ' dialog's message loop. This lets the handler reach a dialog while ShowDialog is still
        ' waiting on the test's click.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' Only visible forms count, so a form that has been created but
                                   ' not yet shown is not picked.
                                   Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso match(f))
                                   If dialog Is Nothing Then Return
                                   ' The timer stops before the action, so the action runs once
                                   ' even if it opens another modal loop in which the timer would
                                   ' otherwise tick again.
                                   timer.Stop()
                                   act(dialog)
                               End Sub
        timer.Start()
        ' The timer is the IDisposable the caller ends with End Using. If no matching window ever
        ' appeared, disposing the timer ends the polling.
        Return timer
    End Function

    ''' <summary>Answers the next file dialog with the path, as a user types it and presses Open / Save.</summary>
    Private Shared Function FileDialogAnswer(path As String) As IDisposable
        ' The common file dialog is recognised by its form type name; the path entry and button
        ' captions below belong to that form.
        Return WhenShown(Function(f) f.GetType().Name = "DialogForm",
                         Sub(dialog)
                             ' The last control whose type is exactly ComboBox, not a subclass,
                             ' receives the path text.
                             dialog.Controls.OfType(Of ComboBox)().Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = path
                             ' The button captioned Save or Open confirms the dialog, so the same
                             ' helper answers both the import dialog and the export dialog.
                             dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
                         End Sub)
    End Function

    '''<summary>A held home-delivery invoice of the customer, as the sales screen leaves it.</summary>
    Private Function NewDeliveryInvoice(customerCode As String, salesmanId As Integer) As Integer
        ' The next invoice id is the largest Inv_ID plus one, and the caller receives that id.
        Dim id = CInt(_fx.Scalar("SELECT ISNULL(MAX(Inv_ID),0)+1 FROM dbo.InvoiceInfo"))
        ' INSERT…SELECT takes the customer's database ID from its code. The invoice number is "D-"
        ' plus the id, so id 57 gives "D-57". The total is 75, nothing is paid, and the
        ' delivery-suspended flag is 1. If the code matches no customer, no row is inserted, but
        ' the id is still returned. In the fleet tests, salesman 1 makes the order arrive as
        ' ready, while salesman 0 leaves it new.
        _fx.Exec("INSERT INTO dbo.InvoiceInfo (Inv_ID, InvoiceNo, InvoiceDate, CustomerID, GrandTotal, TotalPaid, Balance, SalesmanID, InvoiceStatus, IsDeliverySuspended) SELECT @p0, N'D-' + CAST(@p0 AS nvarchar(10)), GETDATE(), ID, 75, 0, 75, @p2, 0, 1 FROM dbo.Customer WHERE RTRIM(CustomerID)=@p1", id, customerCode, salesmanId)
        Return id
    End Function

    '''<summary>The fleet screen as the suspended invoices' fleet button opens it, with the invoice's order selected.</summary>
    Private Function OpenFleet(menu As frmMainMenu, invoiceId As Integer) As frmFleetManagement
        ' Opens the screen through the menu's own method, then processes messages so the screen
        ' has loaded its orders before the row is looked up.
        menu.OpenFleetManagementScreen()
        Application.DoEvents()
        ' Last takes the most recently opened fleet screen if more than one is open.
        Dim fleet = Application.OpenForms.OfType(Of frmFleetManagement)().Last()
        SelectOrder(fleet, invoiceId)
        Return fleet
    End Function

    ''' <summary>
    ''' Finds the row whose invoice id column shows this invoice and makes it the only selected row.
    ''' The index is returned so callers can read that row's other cells.
    ''' </summary>
    Private Shared Function SelectOrder(fleet As frmFleetManagement, invoiceId As Integer) As Integer
        Dim index = Rows(fleet.dgwOrders, "colInvoiceId").IndexOf(invoiceId.ToString())
        ' An index of -1 means the grid does not list the invoice, and the test fails here.
        Assert.True(index >= 0)
        fleet.dgwOrders.ClearSelection()
        fleet.dgwOrders.Rows(index).Selected = True
        Return index
    End Function

    ''' <summary>
    ''' All message box texts seen so far, joined with " | ". Assertions pass this as their failure
    ''' message.
    ''' </summary>
    Private Function Said() As String
        Return String.Join(" | ", _answers.Texts)
    End Function

    Private Shared Function Rows(grid As DataGridView, column As String) As List(Of String)
        ' Convert.ToString turns Nothing and DBNull into "". Any empty new-row line therefore
        ' shows up as "", and InvoiceFromRequests filters out empty codes for that reason.
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) Convert.ToString(r.Cells(column).Value)).ToList()
    End Function

    ''' <summary>This computer's drawer: a POS point with an open shift, as the shift start leaves it.</summary>
    Private Sub OpenDrawer()
        ' The shift tables are made sure to exist before the POS point and its shift are written.
        PosShiftHelper.EnsurePosShiftSchema(_fx.Cs)
        Dim name = Unique("درج ")
        ' Saves a POS point finance account under a unique drawer name with a zero balance and
        ' keeps its id.
        Dim posId = FinanceAccountHelper.SaveFinanceAccount(_fx.Cs, 0, FinanceAccountType.PosPoint, "", name, 0D, True, "")
        ' The runtime context names this point as the current drawer, so deposits and refunds
        ' taken on the requests screens are booked to it.
        FinanceRuntimeContext.CurrentPosPointId = posId
        FinanceRuntimeContext.CurrentPosPointName = name
        ' Opens a shift for admin on the new point, or reuses one already open. The deposit tests
        ' call OpenDrawer before any money is taken.
        PosShiftHelper.GetOrCreateOpenShiftId(_fx.Cs, "admin", DBNull.Value, "", posId, name)
    End Sub

    Private Function NewRequest(customerCode As String, customerName As String, product As Tuple(Of String, Integer), productName As String, qty As Decimal) As Integer
        ' The request is saved through the helper rather than the entry screen. Its phone is
        ' always "01011112222", which the WhatsApp test later expects on the notification. The
        ' quantity is given in base units.
        Return CustomerRequestHelper.SaveCustomerRequest(_fx.Cs, New CustomerRequestHelper.CustomerRequestInput With {
            .CustomerCode = customerCode, .CustomerName = customerName, .Phone = "01011112222", .ProductID = product.Item2, .ProductName = productName, .RequestedBaseQty = qty}, "admin")
    End Function
#End Region

#Region "Jobs"
    ' The customer list finds a customer by part of its name, with its balance; the
    ' ledger item of its menu opens the customer's statement.
    <Fact>
    Public Sub CustomerListFindsTheCustomerWithItsBalanceAndOpensItsStatement()
        ' The name is the five-character prefix plus six GUID hex digits.
        Dim name = Unique("سامي ")
        ' Opening balance 120 with the default debit type, so both the list balance and the
        ' statement should show 120.
        Dim code = NewCustomer(name, "01000000001", 120D)
        ' A second customer with another prefix, so the search must pick out the right customer
        ' rather than return whatever exists.
        NewCustomer(Unique("رامي "))
        Dim menu = OpenMenu()
        Dim list = StockFixture.Click(Of frmCustomerRecord1)(menu, "قائمةالعملاءToolStripMenuItem")
        ' Substring(5) drops the five-character prefix and keeps only the GUID digits. Searching
        ' for that part of the name can match this customer alone.
        list.txtCustomerName.Text = name.Substring(5)
        list.btbSearch.PerformClick()
        ' Waits, while pumping messages, until the search has filled the grid, and only then reads
        ' it.
        MessageBoxAnswers.Pump(Function() list.dgw.Rows.Count > 0)
        Assert.Equal({code}, Rows(list.dgw, "Column2"))
        ' The balance is shown with two decimals: opening 120 becomes "120.00".
        Assert.Equal("120.00", Rows(list.dgw, "Column13").Single())

        ' The context menu's ledger item works on the selected row, so the row is selected first.
        list.dgw.Rows(0).Selected = True
        Dim statement As DataTable = Nothing
        ' ModalDriver takes the ledger window when it opens, keeps its statement table and closes
        ' it, so the click below returns.
        Using New ModalDriver(Of frmCustomerLedger)(Sub(ledger)
                                                        statement = ledger.Statement
                                                        ledger.Close()
                                                    End Sub)
            list.cmsCustomerActions.Items("mnuCustomerLedger").PerformClick()
        End Using
        ' The last running balance equals the debit opening of 120, as the customer has no other
        ' movements.
        Assert.Equal(120D, CDec(statement.Rows.Cast(Of DataRow)().Last()("RunningBalance")))

        Dim added = Unique("سامي جديد ")
        ' The add button opens the card modally. The driver fills in a new unique name and saves
        ' the customer.
        Using New ModalDriver(Of frmCustomer)(Sub(card)
                                                  card.txtCustomerName.Text = added
                                                  card.btnSave.PerformClick()
                                              End Sub)
            list.btnAddCustomer.PerformClick()
        End Using
        ' Exactly one customer has the new name, so the save ran once.
        Assert.Equal(1, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.Customer WHERE RTRIM([Name])=@p0", added)))
    End Sub

    ' The customer card from the menu saves a customer with a credit opening balance; the
    ' statement from the menu starts with it.
    <Fact>
    Public Sub CustomerCardSavesTheCustomerAndTheStatementShowsItsOpening()
        Dim menu = OpenMenu()
        Dim card = StockFixture.Click(Of frmCustomer)(menu, "اضافةعملاءToolStripMenuItem")
        ' The code the card offers is kept before saving, because after a save the card shows a
        ' different code.
        Dim code = card.txtCustomerID.Text
        card.txtCustomerName.Text = "منى فؤاد"
        card.txtContactNo.Text = "01099998888"
        card.cmbSubType.SelectedItem = "صيدلية"
        ' This payment method is stored as code 4 (checked below).
        card.cmbPaymentMethod.SelectedItem = "آجل"
        card.numAdditionalDiscount.Value = 5D
        card.txtOpeningBalance.Text = "250"
        card.cmbOpeningBalanceType.SelectedItem = "دائن"
        card.btnSave.PerformClick()
        Assert.Contains("تم حفظ العميل.", _answers.Texts)
        ' After the save the card has moved on to a fresh code, so the saved customer is found by
        ' the code read before the save.
        Assert.NotEqual(code, card.txtCustomerID.Text)
        Dim saved = _fx.Row("SELECT * FROM dbo.Customer WHERE RTRIM(CustomerID)=@p0", code)
        ' The text columns are compared after trimming, so padding in the stored values does not
        ' count.
        Assert.Equal({"منى فؤاد", "01099998888", "صيدلية", "دائن"}, {"Name", "ContactNo", "CustomerSubType", "OpeningBalanceType"}.Select(Function(c) CStr(saved(c)).Trim()))
        ' Payment method code 4, discount 5 and opening 250 are read back as decimals.
        Assert.Equal({4D, 5D, 250D}, {"PaymentMethodCode", "AdditionalDiscountPercent", "OpeningBalance"}.Select(Function(c) CDec(saved(c))))

        Dim ledger = StockFixture.Click(Of frmCustomerLedger)(menu, "CustomerLedgerToolStripMenuItem")
        ledger.txtCode.Text = code
        ledger.btnShow.PerformClick()
        ' Single fails if the statement holds anything besides the opening row.
        Dim opening = ledger.Statement.Rows.Cast(Of DataRow)().Single()
        Assert.Equal(PartyLedgerBalanceHelper.OpeningLedgerLabel, CStr(opening("MovementType")))
        Assert.Equal(250D, CDec(opening("Credit")))
        ' A credit opening of 250 gives a running balance of −250: credit lowers the balance and
        ' debit raises it, as the 120 debit opening of the first test shows.
        Assert.Equal(-250D, CDec(opening("RunningBalance")))
    End Sub

    ' Delivery addresses entered on the card, then more from an Excel sheet through the
    ' menu: the new address is added, the repeated one and the unknown code are reported.
    <Fact>
    Public Sub DeliveryAddressesOnTheCardAndFromAnExcelSheet()
        Dim menu = OpenMenu()
        Dim card = StockFixture.Click(Of frmCustomer)(menu, "اضافةعملاءToolStripMenuItem")
        Dim code = card.txtCustomerID.Text
        card.txtCustomerName.Text = Unique("هالة ")
        Using New ModalDriver(Of frmCustomerAddresses)(Sub(addresses)
                                                           ' The addresses dialog keeps its grid in a private
                                                           ' field, so StockFixture.Field reads it by name.
                                                           Dim grid = StockFixture.Field(Of DataGridView)(addresses, "_grid")
                                                           grid.Rows.Add("البيت", "12 شارع النصر", "", False)
                                                           ' The columns are label, address, phone and default
                                                           ' flag. This second row is the default address.
                                                           grid.Rows.Add("الشغل", "5 شارع التحرير", "0222222222", True)
                                                           ' The private OK handler is called directly, as
                                                           ' pressing OK would call it.
                                                           StockFixture.Invoke(addresses, "OnOk", Nothing, EventArgs.Empty)
                                                       End Sub)
            card.btnAddresses.PerformClick()
        End Using
        ' The card's address box takes the default address, not the first one entered.
        Assert.Equal("5 شارع التحرير", card.txtAddress.Text)
        card.btnSave.PerformClick()
        Dim customerId = CInt(_fx.Scalar("SELECT ID FROM dbo.Customer WHERE RTRIM(CustomerID)=@p0", code))
        ' The customer row stores the default address.
        Assert.Equal("5 شارع التحرير", CStr(_fx.Scalar("SELECT RTRIM(Address) FROM dbo.Customer WHERE ID=@p0", customerId)))

        ' The workbook goes to the temp folder under a unique name, so separate runs never share a
        ' file.
        Dim sheet = Path.Combine(Path.GetTempPath(), Unique("addresses") & ".xlsx")
        Using book As New XLWorkbook()
            Dim ws = book.Worksheets.Add("عناوين")
            ws.Cell(1, 1).Value = "كود العميل"
            ws.Cell(1, 2).Value = "العنوان"
            ws.Cell(2, 1).Value = code
            ' The same address as the card's first one, except for a doubled space. The importer
            ' reports it as already there, so repeated spaces do not make a new address.
            ws.Cell(2, 2).Value = "12  شارع النصر"
            ws.Cell(3, 1).Value = code
            ws.Cell(3, 2).Value = "30 شارع الجمهورية"
            ' A code no customer has; the importer must list it as unknown.
            ws.Cell(4, 1).Value = "NOSUCH"
            ws.Cell(4, 2).Value = "1 شارع"
            book.SaveAs(sheet)
        End Using
        Using FileDialogAnswer(sheet)
            ' The menu item opens a file dialog, which FileDialogAnswer fills with the sheet's
            ' path.
            StockFixture.Click(Of Form)(menu, "ExelToolStripMenuItemعملاء")
        End Using
        ' One message must count 1 new address and 1 existing one, and name NOSUCH as unknown.
        Assert.Contains(_answers.Texts, Function(t) t.Contains("عناوين جديدة: 1") AndAlso t.Contains("موجودة قبل كده: 1") AndAlso t.Contains("أكواد مش موجودة: NOSUCH"))
        ' Three addresses in all: the two from the card and the one new row of the sheet.
        Assert.Equal(3, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.CustomerAddress WHERE CustomerDbID=@p0", customerId)))
        ' The import does not change the default: exactly one default remains, the card's address.
        Assert.Equal(1, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.CustomerAddress WHERE CustomerDbID=@p0 AND IsDefault=1 AND AddressText=N'5 شارع التحرير'", customerId)))
    End Sub

    ' A delivery area saved in the areas screen from the menu is offered on the card, and
    ' the customer's area is stored with its name as the customer's state.
    <Fact>
    Public Sub DeliveryAreaFromTheMenuIsTheCustomersArea()
        Dim area = Unique("مدينة نصر ")
        Dim menu = OpenMenu()
        ' The areas screen opens modally from the menu. The driver saves an area with a charge of
        ' 20 and closes the screen.
        Using New ModalDriver(Of frmDeliveryAreas)(Sub(areas)
                                                       areas.txtAreaName.Text = area
                                                       areas.txtDeliveryCharge.Text = "20"
                                                       areas.btnSave.PerformClick()
                                                       areas.Close()
                                                   End Sub)
            StockFixture.Click(Of Form)(menu, "DeliveryAreasToolStripMenuItem")
        End Using
        Assert.Equal(20D, CDec(_fx.Scalar("SELECT DeliveryCharge FROM dbo.DeliveryArea WHERE AreaName=@p0", area)))

        Dim card = StockFixture.Click(Of frmCustomer)(menu, "اضافةعملاءToolStripMenuItem")
        Dim code = card.txtCustomerID.Text
        card.txtCustomerName.Text = Unique("كريم ")
        ' The area is chosen by its AreaID, which is looked up from the unique area name.
        card.cmbDeliveryArea.SelectedValue = CInt(_fx.Scalar("SELECT AreaID FROM dbo.DeliveryArea WHERE AreaName=@p0", area))
        card.btnSave.PerformClick()
        ' The join requires both that the customer's DeliveryAreaID points to the area and that
        ' its State holds the area's name.
        Assert.Equal(area, CStr(_fx.Scalar("SELECT RTRIM(c.State) FROM dbo.Customer c JOIN dbo.DeliveryArea a ON a.AreaID=c.DeliveryAreaID WHERE RTRIM(c.CustomerID)=@p0 AND a.AreaName=@p1", code, area)))

        ' Deleting the area leaves a customer of no area without one.
        Dim other = NewCustomer(Unique("سعاد "))
        ' The second customer never had an area. After the area is deleted, that customer's State
        ' must still be empty.
        Using New ModalDriver(Of frmDeliveryAreas)(Sub(areas)
                                                       areas.dgw.ClearSelection()
                                                       ' Single fails unless exactly one grid row carries
                                                       ' the unique area name.
                                                       areas.dgw.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("colAreaName").Value) = area).Selected = True
                                                       areas.btnDelete.PerformClick()
                                                       areas.Close()
                                                   End Sub)
            StockFixture.Click(Of Form)(menu, "DeliveryAreasToolStripMenuItem")
        End Using
        ' The area row is gone from the table.
        Assert.Equal(0, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.DeliveryArea WHERE AreaName=@p0", area)))
        ' ISNULL makes a NULL State read as "", so both NULL and an empty state pass.
        Assert.Equal("", CStr(_fx.Scalar("SELECT ISNULL(RTRIM(State),N'') FROM dbo.Customer WHERE RTRIM(CustomerID)=@p0", other)))
    End Sub

    ' A customer asks for 2 of a missing item and leaves a 50 deposit: from the requests
    ' screen of the menu, the request waits and the deposit goes into the drawer.
    <Fact>
    Public Sub CustomerRequestWithDepositFromTheRequestsScreen()
        ' The deposit is booked into this computer's drawer, so a POS point with an open shift has
        ' to exist first.
        OpenDrawer()
        Dim customer = NewCustomer(Unique("نادر "), "01012340000")
        Dim product = NewProduct("شراب فيكس")
        Dim menu = OpenMenu()
        Dim requests = StockFixture.Click(Of frmCustomerRequests)(menu, "CustomerRequestsToolStripMenuItem")
        Using New ModalDriver(Of frmCustomerRequestEntry)(Sub(entry)
                                                              entry.txtCustomerCode.Text = customer
                                                              ' Picks the product by its code as a lookup would.
                                                              ' The other two values are left empty.
                                                              entry.SetSelectedLookupProduct(product.Item1, "", "")
                                                              entry.numQty.Value = 2D
                                                              entry.numDeposit.Value = 50D
                                                              ' Saving closes the entry screen, so the new
                                                              ' button's click returns.
                                                              entry.btnSave.PerformClick()
                                                          End Sub)
            requests.btnNew.PerformClick()
        End Using
        ' The customer code is unique to this test, so exactly one request matches it.
        Dim requestId = CInt(_fx.Scalar("SELECT ID FROM dbo.CustomerRequest WHERE CustomerCode=@p0", customer))
        Dim request = _fx.Row("SELECT * FROM dbo.CustomerRequest WHERE ID=@p0", requestId)
        ' Status 0 is the waiting state. The quantity of 2 and the deposit of 50 are stored as
        ' entered.
        Assert.Equal({0D, 2D, 50D}, {"Status", "RequestedBaseQty", "DepositAmount"}.Select(Function(c) CDec(request(c))))
        Assert.Equal("شراب فيكس", CStr(request("ProductName")))
        ' The deposit is its own row, keyed by the request id as OrderNo, with status 0 and amount
        ' 50.
        Assert.Equal(50D, CDec(_fx.Scalar("SELECT Amount FROM dbo.CustomerRequestDeposit WHERE OrderNo=@p0 AND Status=0", requestId)))
        ' The grid lists the request under its formatted number, not its raw id.
        Assert.Contains(CustomerRequestHelper.FormatRequestNo(requestId), Rows(requests.dgw, "RequestNo"))
    End Sub

    ' A request taken in strips, edited from the requests screen: tabbing through its
    ' product code keeps the unit, so the saved quantity stays.
    <Fact>
    Public Sub EditedRequestKeepsItsUnit()
        Dim customer = NewCustomer(Unique("هدى "), "01012342222")
        Dim product = NewProduct("أقراص زنك")
        ' The product is given a large unit and two smaller units at 3 each, so a unit lost while
        ' editing would change the base quantity.
        _fx.Exec("UPDATE dbo.Product SET LargeUnitName=N'علبة', MediumUnitName=N'شريط', SmallUnitName=N'شريط', MediumUnitQty=3, SmallUnitQty=3 WHERE PID=@p0", product.Item2)
        ' The units were changed directly in the table, so the cached units are dropped before the
        ' entry screen reads them.
        ProductUnitHelper.InvalidateProductUnitCaches(product.Item2)
        Dim requestId = NewRequest(customer, "هدى", product, "أقراص زنك", 2D)
        Dim menu = OpenMenu()
        Dim requests = StockFixture.Click(Of frmCustomerRequests)(menu, "CustomerRequestsToolStripMenuItem")
        requests.dgw.ClearSelection()
        ' Single fails unless exactly one grid row has this request's id, so the edit opens the
        ' right request.
        requests.dgw.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("ID").Value) = requestId).Selected = True
        Using New ModalDriver(Of frmCustomerRequestEntry)(Sub(entry)
                                                              ' Focusing the product code box and then the
                                                              ' quantity box makes the code box lose focus, as
                                                              ' tabbing through it would.
                                                              entry.txtProductCode.Focus()
                                                              entry.numQty.Focus()
                                                              entry.btnSave.PerformClick()
                                                          End Sub)
            requests.btnEdit.PerformClick()
        End Using
        ' The base quantity stays 2 after the save, so leaving the code box did not change the
        ' request's unit.
        Assert.Equal(2D, CDec(_fx.Scalar("SELECT RequestedBaseQty FROM dbo.CustomerRequest WHERE ID=@p0", requestId)))
    End Sub

    ' A request's history, opened from the requests screen, lists its steps.
    <Fact>
    Public Sub RequestHistoryListsTheSteps()
        Dim customer = NewCustomer(Unique("عادل "), "01012341111")
        Dim requestId = NewRequest(customer, "عادل", NewProduct("مرهم"), "مرهم", 1D)
        Dim menu = OpenMenu()
        Dim requests = StockFixture.Click(Of frmCustomerRequests)(menu, "CustomerRequestsToolStripMenuItem")
        ' Selects only this request's row, clearing any other selection first. It is called again
        ' before each button that acts on the request.
        Dim Pick = Sub()
                       requests.dgw.ClearSelection()
                       requests.dgw.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("ID").Value) = requestId).Selected = True
                   End Sub
        Pick()
        ' Marks the request as notified by hand, which adds the second step to its history.
        requests.btnNotified.PerformClick()
        Pick()
        Dim steps As List(Of String) = Nothing
        Using New ModalDriver(Of frmCustomerRequestHistory)(Sub(history)
                                                                ' The action column of the history grid, read while
                                                                ' the dialog is open; the dialog is then closed so
                                                                ' the click returns.
                                                                steps = Rows(history.dgvLog, "colAction")
                                                                history.Close()
                                                            End Sub)
            requests.btnHistory.PerformClick()
        End Using
        ' Steps whose text contains the excluded word are left out. The rest must be, in order,
        ' the registration step and the manual notification step.
        Assert.Equal({"تسجيل الطلب", "تم الإبلاغ يدويًا"}, steps.Where(Function(s) Not s.Contains("كشكول")))
    End Sub

    ' The requests screen's WhatsApp notice claims the told request with its phone and
    ' records the try (no WhatsApp linked here, so it is logged as failed); a request not yet
    ' arrived is skipped.
    <Fact>
    Public Sub WhatsAppNoticeFromTheRequestsScreenIsRecordedWithThePhone()
        Dim customer = NewCustomer(Unique("سامي "), "01012342222")
        ' This request will be marked notified by hand; the other one stays waiting.
        Dim told = NewRequest(customer, "سامي", NewProduct("قطرة"), "قطرة", 1D)
        Dim waiting = NewRequest(customer, "سامي", NewProduct("لبوس"), "لبوس", 1D)
        Dim requests = StockFixture.Click(Of frmCustomerRequests)(OpenMenu(), "CustomerRequestsToolStripMenuItem")
        Dim Pick = Sub(id As Integer)
                       requests.dgw.ClearSelection()
                       requests.dgw.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("ID").Value) = id).Selected = True
                   End Sub
        Pick(told)
        requests.btnNotified.PerformClick()
        ' Both requests go through the notify button one after the other. Only the one marked
        ' notified should produce a notice.
        For Each id In {told, waiting}
            Pick(id)
            requests.btnNotify.PerformClick()
            ' The button is disabled while a notice is being sent, so waiting for it to be enabled
            ' again means the try has ended before the next request is selected.
            MessageBoxAnswers.Pump(Function() requests.btnNotify.Enabled)
        Next
        ' No message may report a SQL "Invalid column" error.
        Assert.DoesNotContain(_answers.Texts, Function(t) t.Contains("Invalid column"))
        ' The summary message counts one request skipped as not arrived or reserved.
        Assert.Contains(_answers.Texts, Function(t) t.Contains("مش واصل/محجوز: 1"))
        ' The notification carries the phone NewRequest stored. A log row ending in the notify
        ' text must record the failed try, since no WhatsApp account is linked.
        Assert.Equal("01011112222|فشل إبلاغ العميل", CStr(_fx.Scalar("SELECT n.Phone+N'|'+l.Action FROM dbo.CustomerRequestNotification n JOIN dbo.CustomerRequestLog l ON l.RequestID=n.RequestID AND l.Action LIKE N'%إبلاغ العميل' WHERE n.RequestID=@p0", told)))
        ' The waiting request got no notification row at all.
        Assert.Equal(0, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.CustomerRequestNotification WHERE RequestID=@p0", waiting)))
    End Sub

    ' The purchase of a requested item shows a notice with the customer's name; its button
    ' opens the requests, where the request has arrived.
    <Fact>
    Public Sub PurchaseOfARequestedItemShowsTheNoticeThatOpensTheRequests()
        Dim product = NewProduct("بخاخ")
        Dim customerName = Unique("وليد ")
        ' The request has no customer code, only a unique name; the notice is found by that name.
        Dim requestId = NewRequest("", customerName, product, "بخاخ", 1D)
        ' Sets the purchase screen's product card update mode to "2" before the purchase is
        ' entered.
        AppRuntimeSettings.SetSettingValue("Purchase", "ProductCardUpdateMode", "2")
        ' The supplier status schema is made to exist before a supplier is saved through its card.
        SupplierStatusHelper.EnsureSupplierStatusSchema(_fx.Cs)
        Dim supplierId As Integer, supplierCode As String
        Using supplier As New frmSupplier()
            ' The card is reset before its code and name are filled in.
            supplier.Reset()
            supplierCode = Unique("S")
            supplier.txtSupplierID.Text = supplierCode
            supplier.txtSupplierName.Text = "مورد " & supplierCode
            ' SaveNewSupplier returns the new supplier's id, which the purchase screen takes as
            ' the selected supplier.
            supplierId = supplier.SaveNewSupplier()
        End Using
        Dim menu = OpenMenu()
        menu.PurchaseEntryToolStripMenuItem.PerformClick()
        ' The menu item opens the purchase entry, and PurchaseEntryManager hands back the active
        ' one.
        Dim purchase = PurchaseEntryManager.GetActivePurchaseEntry()
        purchase.NewInvoice()
        purchase.ApplySelectedSupplier(supplierId.ToString(), supplierCode, "مورد " & supplierCode, "", "")
        ' AddProductByCode returns True when the product was found and put in the first grid row.
        Assert.True(purchase.AddProductByCode(product.Item1))
        ' Two cells of the first row are filled with 3 and 10 as text, as a user would type them.
        purchase.DataGridView1.Rows(0).Cells("Column4").Value = "3"
        purchase.DataGridView1.Rows(0).Cells("Column5").Value = "10"
        ' A credit purchase, with a unique invoice number.
        purchase.cmbPurchaseType.SelectedItem = frmPurchaseEntry.PurchaseTypeCredit
        purchase.txtInvoiceNo.Text = Unique("INV")
        Assert.True(purchase.SaveInvoice() > 0, Said())

        ' The toast whose title holds the unique customer name. Single fails if there is none or
        ' more than one.
        Dim toast = Application.OpenForms.OfType(Of frmCustomerRequestToast)().Single(Function(t) t.lblTitle.Text.Contains(customerName))
        Assert.Contains("بخاخ", toast.lblBody.Text)
        ' The toast's button opens the requests screen. Only one such screen may then be open.
        toast.btnOpen.PerformClick()
        Dim requests = Application.OpenForms.OfType(Of frmCustomerRequests)().Single()
        Dim row = requests.dgw.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("ID").Value) = requestId)
        ' The purchase has moved the request to the arrived status, shown as its status text.
        Assert.Equal("وصل", CStr(row.Cells("StatusText").Value))
    End Sub

    ' A call from a customer's number reaches the listener: the call window names the
    ' customer and the call log of the menu lists it.
    <Fact>
    Public Sub IncomingCallIsShownWithTheCustomerAndLogged()
        Dim name = Unique("فريدة ")
        ' The number is stored with spaces, while the phone sends it in international form.
        Dim code = NewCustomer(name, "0101 777 8888")
        Dim menu = OpenMenu()
        ' %2B is an encoded "+", so the phone reports +201017778888. The call must still be
        ' matched to the customer stored as "0101 777 8888".
        Dim answer = Phone("/call?phone=%2B201017778888&simSlot=1")
        Assert.Equal("HTTP/1.1 200 OK", answer.Item1)
        ' Waits until a call window is visible, since the window appears only after the listener
        ' has handled the request.
        MessageBoxAnswers.Pump(Function() Application.OpenForms.OfType(Of IncomingCallPopup)().Any(Function(p) p.Visible))
        Dim popup = Application.OpenForms.OfType(Of IncomingCallPopup)().Single()
        ' The call window's caption is the name, " - ", then the code.
        Assert.Equal(name & " - " & code, popup.lblCustomer.Text)
        ' The log row the window refers to is ringing and carries the customer's code.
        Assert.Equal(code, CStr(_fx.Scalar("SELECT CustomerCode FROM dbo.IncomingCallLog WHERE ID=@p0 AND CallStatus=N'Ringing'", IncomingCallPopup.CurrentLogId)))

        ' The call log opens from the menu, and its private grid is read through
        ' StockFixture.Field.
        Dim log = StockFixture.Click(Of frmIncomingCallLog)(menu, "IncomingCallLogToolStripMenuItem")
        Application.DoEvents()
        Dim grid = StockFixture.Field(Of DataGridView)(log, "callsGrid")
        ' The test expects this call in the first row of the log.
        Assert.Equal(name, Rows(grid, "CustomerName").First())
        Assert.Equal("يرن", Rows(grid, "CallStatus").First())
    End Sub

    ' The calls report of the day counts the answered call, exports the calls to Excel, and
    ' sends a failed SMS again.
    <Fact>
    Public Sub CallReportExportsTheCallsAndResendsAFailedSms()
        Dim menu = OpenMenu()
        ' Random.Next(1000000, 9999999) always gives seven digits, so the number has eleven
        ' digits, such as "0102" followed by "4821937". Each run uses a different caller.
        Dim caller = "0102" & New Random().Next(1000000, 9999999).ToString()
        Phone("/call?phone=" & caller)
        ' The call has to be logged before the active and ended requests arrive, so the test waits
        ' for its row.
        MessageBoxAnswers.Pump(Function() _fx.Scalar("SELECT ID FROM dbo.IncomingCallLog WHERE CallerNumber=@p0", caller) IsNot Nothing)
        ' Going active and then ended marks the call as answered, which the report counts below.
        Phone("/call-active?phone=" & caller)
        Phone("/call-ended?phone=" & caller)
        ' QueueSms returns the id of the queued message.
        Dim smsId = SmsLocalIntegration.QueueSms("01033334444", "دواك وصل", "", "", "")
        ' The phone fetches its next message using the device id stored on the message, or an
        ' empty one.
        Phone("/sms-next?deviceId=" & CStr(_fx.Scalar("SELECT ISNULL(TargetDeviceId,N'') FROM dbo.LocalSmsOutbox WHERE ID=@p0", smsId)))
        ' The phone reports that sending failed; "%20" puts a space in the error text, giving "no
        ' signal".
        Phone("/sms-result?id=" & smsId & "&status=failed&error=no%20signal")

        Dim report = StockFixture.Click(Of frmIncomingCallReport)(menu, "IncomingCallReportToolStripMenuItem")
        report.btnShow.PerformClick()
        ' The report's columns are named in Arabic, and these are the caller and status columns.
        Assert.Contains(caller, Rows(report.dgw, "رقم المتصل"))
        Assert.Contains("تم الرد", Rows(report.dgw, "الحالة"))
        Assert.StartsWith("تم الرد عليها: ", report.lblAnswered.Text)
        ' The answered count is shown after its label and must not be zero.
        Assert.NotEqual("تم الرد عليها: 0", report.lblAnswered.Text)
        Dim book = Path.Combine(Path.GetTempPath(), Unique("calls") & ".xlsx")
        ' The export's save dialog receives the workbook path.
        Using FileDialogAnswer(book)
            report.btnExportExcel.PerformClick()
        End Using
        Using wb As New XLWorkbook(book)
            Dim sheet = wb.Worksheet(1)
            ' One sheet row for each grid row, plus the header row.
            Assert.Equal(report.dgw.Rows.Count + 1, sheet.RowsUsed().Count())
            Assert.Contains("رقم المتصل", sheet.Row(1).CellsUsed().Select(Function(c) c.GetString()))
            Assert.Contains("تم الرد", sheet.CellsUsed().Select(Function(c) c.GetString()))
        End Using

        report.tabReports.SelectedTab = report.tabSms
        ' Setting CurrentCell on the message's row makes it the current row, which the resend
        ' button acts on. The first cell holds the message id.
        report.dgwSms.CurrentCell = report.dgwSms.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells(0).Value) = smsId).Cells(1)
        ' The failed message shows the error text the phone reported.
        Assert.Equal("no signal", CStr(report.dgwSms.CurrentRow.Cells("تفاصيل الخطأ").Value))
        report.btnResendSms.PerformClick()
        ' Resending puts the message back in the queue as Pending.
        Assert.Equal("Pending", CStr(_fx.Scalar("SELECT Status FROM dbo.LocalSmsOutbox WHERE ID=@p0", smsId)))
    End Sub

    ' The phone link settings from the menu: the listener restarts on the saved port and
    ' answers the phone's ping, the phone is registered for calls and SMS, and this computer's ring
    ' is kept.
    <Fact>
    Public Sub CallerLinkSettingsRestartTheListenerAndRegisterThePhone()
        Dim menu = OpenMenu()
        ' A second free port, chosen the same way as in the fixture, so the restart can be seen as
        ' a change of port.
        Dim probe As New TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Dim deviceName = Unique("موبايل ")
        Dim qr As Drawing.Image = Nothing
        Using New ModalDriver(Of frmCallerLinkSettings)(Sub(settings)
                                                            settings.txtIp.Text = "127.0.0.1"
                                                            settings.numPort.Value = port
                                                            ' Saving the IP and port restarts the listener and
                                                            ' draws a new QR image, which is kept for the check
                                                            ' below.
                                                            settings.btnSave.PerformClick()
                                                            qr = settings.picQr.Image
                                                            settings.txtDeviceName.Text = deviceName
                                                            settings.txtSim1.Text = "01055556666"
                                                            ' Registers the phone under a unique name with its
                                                            ' first SIM number.
                                                            settings.btnSaveDevice.PerformClick()
                                                            settings.trkRingVolume.Value = 40
                                                            settings.chkRingMuted.Checked = True
                                                            ' Saves a ring volume of 40, muted, for this
                                                            ' computer.
                                                            settings.btnSaveRing.PerformClick()
                                                            ' Closing the screen ends the modal dialog, so the
                                                            ' menu click returns.
                                                            settings.btnClose.PerformClick()
                                                        End Sub)
            StockFixture.Click(Of Form)(menu, "SMSSettingToolStripMenuItem")
        End Using
        Assert.Contains("تم حفظ الإعدادات وتحديث QR.", _answers.Texts)
        Assert.NotNull(qr)
        ' The listener now runs on the saved port.
        Assert.Equal(port, CallerIdIntegration.ListeningPort)
        ' Phone connects to ListeningPort, so a 200 answer to the ping shows the restarted
        ' listener is serving.
        Assert.Equal("HTTP/1.1 200 OK", Phone("/ping").Item1)
        Dim phoneRow = _fx.Row("SELECT * FROM dbo.MobileLinkDevices WHERE DeviceName=@p0", deviceName)
        Assert.Equal("01055556666", CStr(phoneRow("PhoneSim1")))
        ' A phone registered from this screen is enabled for both calls and SMS.
        Assert.True(CBool(phoneRow("CallsEnabled")) AndAlso CBool(phoneRow("SmsEnabled")))
        ' The ring settings read back as saved: volume 40, muted.
        Assert.Equal(40, CallerRingtone.Volume())
        Assert.True(CallerRingtone.IsMuted())
    End Sub

    ' An SMS written in the send screen of the menu goes to the pharmacy's phone, which
    ' takes it, sends it and reports it sent.
    <Fact>
    Public Sub SmsFromTheSendScreenIsSentByThePhone()
        Dim device = Unique("D")
        ' Registers the pharmacy's phone. The 2 passed here is the SIM slot the job asks for
        ' below.
        MobileLinkDeviceIntegration.SaveDevice(device, "موبايل الصيدلية", "01066667777", "", "*", 2, True, True, True)
        Dim menu = OpenMenu()
        Using New ModalDriver(Of frmSendSms)(Sub(send)
                                                 send.txtPhone.Text = "01044445555"
                                                 send.txtMessage.Text = "طلبك جاهز"
                                                 ' Sending closes the send screen, so the menu click
                                                 ' returns.
                                                 send.btnSend.PerformClick()
                                             End Sub)
            StockFixture.Click(Of Form)(menu, "SendSMSToolStripMenuItem")
        End Using
        ' The newest message to this number is the one just sent.
        Dim smsId = CInt(_fx.Scalar("SELECT MAX(ID) FROM dbo.LocalSmsOutbox WHERE PhoneNumber=N'01044445555'"))
        ' The confirmation message includes the message's id.
        Assert.Contains("تم إرسال الطلب إلى موبايل الصيدلية. رقم العملية: " & smsId, _answers.Texts)

        ' The device asks for its next message and gets the job as JSON in the response body.
        Dim job = Newtonsoft.Json.Linq.JObject.Parse(Phone("/sms-next?deviceId=" & device & "&deviceName=&sim1=&sim2=").Item2)
        Assert.Equal(smsId, CInt(job("id")))
        Assert.Equal("طلبك جاهز", CStr(job("message")))
        Assert.Equal(2, CInt(job("simSlot")))
        ' The phone reports the message as sent.
        Phone("/sms-result?id=" & smsId & "&status=sent")
        Dim sent = _fx.Row("SELECT * FROM dbo.LocalSmsOutbox WHERE ID=@p0", smsId)
        Assert.Equal("Sent", CStr(sent("Status")))
        ' One hand-out counts as one attempt.
        Assert.Equal(1, CInt(sent("AttemptCount")))
        Assert.IsType(Of Date)(sent("SentAt"))
        ' The device's requests have recorded when it was last seen.
        Assert.NotNull(_fx.Scalar("SELECT LastSeenAt FROM dbo.MobileLinkDevices WHERE DeviceId=@p0", device))
    End Sub

    ' A home-delivery invoice shows in the fleet screen the suspended invoices open from the
    ' main menu; "out for delivery" with a note changes its status and adds a log row.
    <Fact>
    Public Sub FleetScreenSendsADeliveryOrderOutAndLogsIt()
        Dim name = Unique("منى ")
        ' Salesman 0, so the order arrives in the fleet screen as new rather than ready.
        Dim invoiceId = NewDeliveryInvoice(NewCustomer(name, "01011112222"), 0)
        Dim fleet = OpenFleet(OpenMenu(), invoiceId)
        ' The fleet screen shows the customer's name for the selected order.
        Assert.Equal(name, fleet.txtCustomer.Text)
        fleet.txtTrackingNote.Text = "مع المندوب أحمد"
        fleet.btnMarkOut.PerformClick()
        Dim tracking = _fx.Row("SELECT DeliveryStatus, LastNote, ClosedAt FROM dbo.DeliveryFleetTracking WHERE InvoiceID=@p0", invoiceId)
        ' The status is out for delivery, with the note that was typed.
        Assert.Equal("out_for_delivery|مع المندوب أحمد", CStr(tracking(0)) & "|" & CStr(tracking(1)))
        ' ClosedAt stays NULL because the order is still open while it is out.
        Assert.True(IsDBNull(tracking(2)), Said())
        ' Exactly one log row: from new to out for delivery, by admin.
        Assert.Equal({"new>out_for_delivery|admin"}, _fx.Rows("SELECT OldStatus + N'>' + NewStatus + N'|' + ISNULL(ActorName,N'') FROM dbo.DeliveryFleetLog WHERE InvoiceID=@p0", invoiceId).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))))
        ' SelectOrder returns the row's index again, because refreshing the grid may have moved
        ' the row; the status text is read from that row.
        Assert.Equal("خرج للتوصيل", Rows(fleet.dgwOrders, "colStatus")(SelectOrder(fleet, invoiceId)))
    End Sub
#End Region

#Region "Rules and error paths"

    ' A delivery area deleted while a customer has it: the customer is left without an area and
    ' keeps the area's name as its state.
    <Fact>
    Public Sub DeletingAUsedDeliveryAreaUnlinksItsCustomerKeepingTheName()
        Dim area = Unique("المعادي ")
        ' The area is saved through the helper with a governorate and a charge of 15, and its id
        ' is kept.
        Dim areaId = DeliveryAreaHelper.SaveDeliveryArea(_fx.Cs, New DeliveryAreaInfo With {.AreaName = area, .GovernorateName = "القاهرة", .DeliveryCharge = 15D})
        Dim menu = OpenMenu()
        Dim card = StockFixture.Click(Of frmCustomer)(menu, "اضافةعملاءToolStripMenuItem")
        Dim code = card.txtCustomerID.Text
        card.txtCustomerName.Text = Unique("سلمى ")
        card.cmbDeliveryArea.SelectedValue = areaId
        card.btnSave.PerformClick()
        ' The customer row points to the area by its id.
        Assert.Equal(areaId, CInt(_fx.Scalar("SELECT DeliveryAreaID FROM dbo.Customer WHERE RTRIM(CustomerID)=@p0", code)))
        Using edit As New frmCustomer()
            edit.LoadCustomerForEdit(code)
            ' Loading the customer for edit selects the same area on the card.
            Assert.Equal(areaId, CInt(edit.cmbDeliveryArea.SelectedValue))
        End Using
        Using New ModalDriver(Of frmDeliveryAreas)(Sub(areas)
                                                       ' The row is found by area id, and Single fails
                                                       ' unless exactly one row has it.
                                                       Dim row = areas.dgw.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("colAreaId").Value) = areaId)
                                                       areas.dgw.ClearSelection()
                                                       row.Selected = True
                                                       areas.btnDelete.PerformClick()
                                                       areas.Close()
                                                   End Sub)
            StockFixture.Click(Of Form)(menu, "DeliveryAreasToolStripMenuItem")
        End Using
        ' The delete reports success even though a customer uses the area.
        Assert.Contains("تم حذف المنطقة بنجاح.", _answers.Texts)
        Assert.Equal(0, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.DeliveryArea WHERE AreaID=@p0", areaId)))
        Dim customer = _fx.Row("SELECT DeliveryAreaID, RTRIM(State) FROM dbo.Customer WHERE RTRIM(CustomerID)=@p0", code)
        ' The customer loses its area link, which becomes NULL.
        Assert.True(IsDBNull(customer(0)))
        ' The customer's State still holds the deleted area's name.
        Assert.Equal(area, CStr(customer(1)))
    End Sub

    ' The fleet screen: an order whose invoice has a courier comes in ready, logged by the system;
    ' "failed" needs a reason, and with one closes the order.
    <Fact>
    Public Sub FleetOrderWithACourierIsReadyAndFailureNeedsAReason()
        ' Salesman 1 gives the invoice a courier, so the order comes in as ready.
        Dim invoiceId = NewDeliveryInvoice(NewCustomer(Unique("هدى ")), 1)
        Dim fleet = OpenFleet(OpenMenu(), invoiceId)
        Assert.Equal("ready", CStr(_fx.Scalar("SELECT DeliveryStatus FROM dbo.DeliveryFleetTracking WHERE InvoiceID=@p0", invoiceId)))
        ' The move from new to ready is logged with the system as the actor.
        Assert.Equal("new>ready|النظام", CStr(_fx.Scalar("SELECT OldStatus + N'>' + NewStatus + N'|' + ActorName FROM dbo.DeliveryFleetLog WHERE InvoiceID=@p0", invoiceId)))
        fleet.txtTrackingNote.Text = ""
        ' Marking the order failed with an empty note is refused with a request for a reason.
        fleet.btnMarkFailed.PerformClick()
        Assert.Contains("يرجى كتابة سبب أو ملاحظة عند تعذر التسليم.", _answers.Texts)
        ' The refusal leaves the status unchanged.
        Assert.Equal("ready", CStr(_fx.Scalar("SELECT DeliveryStatus FROM dbo.DeliveryFleetTracking WHERE InvoiceID=@p0", invoiceId)))
        ' The order is selected again before the second try.
        SelectOrder(fleet, invoiceId)
        fleet.txtTrackingNote.Text = "العنوان غلط"
        fleet.btnMarkFailed.PerformClick()
        Dim tracking = _fx.Row("SELECT DeliveryStatus, ClosedAt FROM dbo.DeliveryFleetTracking WHERE InvoiceID=@p0", invoiceId)
        Assert.Equal("failed", CStr(tracking(0)))
        ' A failed order is closed, so ClosedAt now holds a date.
        Assert.IsType(Of Date)(tracking(1))
    End Sub
    ' The card refuses a code another customer has; a new name is carried to the opening row, so
    ' the statement shows the opening once.
    <Fact>
    Public Sub CardRefusesAUsedCodeAndCarriesANewNameToTheOpening()
        ' The customer has a debit opening of 40.
        Dim code = NewCustomer(Unique("أمل "), "", 40D)
        Using card As New frmCustomer()
            ' A new card is given the same code under another name.
            card.txtCustomerID.Text = code
            card.txtCustomerName.Text = "اسم آخر"
            ' The save returns 0 and reports the code as used by another customer.
            Assert.Equal(0, card.SaveNewCustomer())
            Assert.Contains("كود العميل أو كود البحث مستخدم لعميل آخر.", _answers.Texts)
            card.LoadCustomerForEdit(code)
            card.txtCustomerName.Text = Unique("أمل محمود ")
            ' Renaming a saved customer succeeds.
            Assert.True(card.UpdateCustomer())
        End Using
        Using ledger As New frmCustomerLedger()
            ledger.PresetCustomer(code)
            ' Single fails if the rename left a second opening row, for example one under the new
            ' name next to the old one.
            Dim opening = ledger.Statement.Rows.Cast(Of DataRow)().Single()
            Assert.Equal(40D, CDec(opening("Debit")))
            ' A debit of 40 gives a running balance of 40.
            Assert.Equal(40D, CDec(opening("RunningBalance")))
        End Using
    End Sub

    ' Only a customer with no movements besides its opening balance is deleted, with its opening
    ' row; one with a sale in its ledger, and the cash customer, stay.
    <Fact>
    Public Sub DeleteTakesOnlyACustomerWithoutMovements()
        Dim clean = NewCustomer(Unique("مؤقت "), "", 15D)
        Dim busy = NewCustomer(Unique("نشط "))
        ' A sales invoice row of 100 in the ledger, keyed by the customer code as PartyID, makes
        ' this customer count as having movements.
        _fx.Exec("INSERT INTO dbo.LedgerBook([Date],[Name],LedgerNo,Label,Debit,Credit,PartyID) VALUES(GETDATE(),N'x',N'INV-1',N'فاتورة مبيعات',100,0,@p0)", busy)
        ' The cash customer is tried as well; its code comes from the helper.
        For Each code In {clean, busy, CashCustomerHelper.GetCashCustomerCode(_fx.Cs)}
            Using card As New frmCustomer()
                card.LoadCustomerForEdit(code)
                ' DeleteCustomer returns True only for the customer with no movements.
                Assert.Equal(code = clean, card.DeleteCustomer())
            End Using
        Next
        ' The customer with movements is refused with this message.
        Assert.Contains("العميل له فواتير أو حركات في كشف الحساب؛ لا يمكن حذفه.", _answers.Texts)
        ' The cash customer is refused with its own message.
        Assert.Contains("عميل النقدي لا يُحذف.", _answers.Texts)
        Assert.Equal(0, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.Customer WHERE RTRIM(CustomerID)=@p0", clean)))
        ' Deleting the clean customer also removed its opening rows from the ledger.
        Assert.Equal(0, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.LedgerBook WHERE RTRIM(PartyID)=@p0", clean)))
        Assert.Equal(1, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.Customer WHERE RTRIM(CustomerID)=@p0", busy)))
    End Sub

    ' A statement from a later day brings the earlier movements forward in one row, with the
    ' card's opening balance when the ledger has no opening row for it.
    <Fact>
    Public Sub StatementBringsEarlierMovementsAndAMissingOpeningForward()
        Dim code = Unique("M")
        ' Inserted directly with the next ID, a debit opening of 80 on the customer row and no
        ' opening row in the ledger.
        _fx.Exec("INSERT INTO dbo.Customer(ID,CustomerID,[Name],Gender,Address,City,State,ZipCode,ContactNo,EmailID,Remarks,CustomerType,OpeningBalance,OpeningBalanceType) " &
                 "SELECT ISNULL(MAX(ID),0)+1,@p0,N'عميل محول',N'',N'',N'',N'',N'',N'',N'',N'',N'Regular',80,N'مدين' FROM dbo.Customer", code)
        ' An invoice of 100 forty days ago and a receipt of 30 today.
        _fx.Exec("INSERT INTO dbo.LedgerBook([Date],[Name],LedgerNo,Label,Debit,Credit,PartyID) VALUES(@p1,N'عميل محول',N'INV-7',N'فاتورة مبيعات',100,0,@p0),(GETDATE(),N'عميل محول',N'R-7',N'سند قبض',0,30,@p0)", code, Date.Today.AddDays(-40))
        Using ledger As New frmCustomerLedger()
            ' The statement starts seven days ago, so the invoice falls before the period.
            ledger.dtpFrom.Value = Date.Today.AddDays(-7)
            ledger.PresetCustomer(code)
            Dim rows = ledger.Statement.Rows.Cast(Of DataRow)().ToList()
            ' Everything before the period is one brought-forward row, followed by today's
            ' receipt.
            Assert.Equal({PartyLedgerBalanceHelper.BroughtForwardLedgerLabel, "سند قبض"}, rows.Select(Function(r) CStr(r("MovementType"))))
            ' Brought forward: opening 80 plus invoice 100 gives 180. The receipt of 30 then
            ' leaves 150.
            Assert.Equal({180D, 150D}, rows.Select(Function(r) CDec(r("RunningBalance"))))
            ' The totals label shows the final balance with two decimals.
            Assert.Contains("الرصيد: 150.00", ledger.lblTotals.Text)
        End Using
    End Sub

    ' The listener answers 400 to a call without a number and to a test SMS without a phone; a
    ' phone whose calls are turned off raises no call; a call ended unanswered is missed.
    <Fact>
    Public Sub ListenerRefusesRequestsWithoutAPhoneAndFollowsTheDevicesCallSwitch()
        ' Opening the menu starts the listener.
        OpenMenu()
        ' A call with no query, a call with only a device id, and a test SMS with a three-digit
        ' number are all refused as having no phone.
        For Each target In {"/call", "/call?deviceId=x", "/sms-test?phone=123"}
            Dim answer = Phone(target)
            Assert.Equal("HTTP/1.1 400 Bad Request", answer.Item1)
            Assert.Contains("phone is required", answer.Item2)
        Next
        Dim quiet = Unique("Q")
        ' A phone registered with calls turned off.
        MobileLinkDeviceIntegration.SaveDevice(quiet, "موبايل المخزن", "01077778888", "", "OTHERPC", 1, False, False, True)
        ' A call reported by that phone must leave no log row.
        Phone("/call?phone=01055550001&deviceId=" & quiet)
        Phone("/call?phone=01055550002")
        ' The call has to be logged before it is ended.
        MessageBoxAnswers.Pump(Function() _fx.Scalar("SELECT ID FROM dbo.IncomingCallLog WHERE CallerNumber=N'01055550002'") IsNot Nothing)
        Phone("/call-ended?phone=01055550002")
        Assert.Null(_fx.Scalar("SELECT ID FROM dbo.IncomingCallLog WHERE CallerNumber=N'01055550001'"))
        Dim missed = _fx.Row("SELECT * FROM dbo.IncomingCallLog WHERE CallerNumber=N'01055550002'")
        ' A call ended without going active is logged as missed, with a duration of 0.
        Assert.Equal("Missed", CStr(missed("CallStatus")))
        Assert.Equal(0, CInt(missed("DurationSeconds")))
    End Sub

    ' A call taken on another computer closes the call window here, saying by whom, and its sales
    ' invoice cannot be taken a second time.
    <Fact>
    Public Sub CallTakenElsewhereClosesTheWindowAndCannotBeTakenAgain()
        Dim code = NewCustomer(Unique("بسمة "), "01033330000")
        OpenMenu()
        Phone("/call?phone=01033330000")
        ' Waits until the call window shows this number and a log id has been set.
        MessageBoxAnswers.Pump(Function() IncomingCallPopup.CurrentLogId > 0 AndAlso Application.OpenForms.OfType(Of IncomingCallPopup)().Single().lblNumber.Text = "01033330000")
        Dim logId = IncomingCallPopup.CurrentLogId
        ' The call is marked handled elsewhere by writing the handler directly into its log row.
        _fx.Exec("UPDATE dbo.IncomingCallLog SET HandledAt=GETDATE(), HandledByName=N'سارة', HandlingAction=N'SalesInvoice' WHERE ID=@p0", logId)
        Dim popup = Application.OpenForms.OfType(Of IncomingCallPopup)().Single()
        ' The call window picks up the change and names the handler.
        MessageBoxAnswers.Pump(Function() popup.lblState.Text.Contains("سارة"))
        ' The window's sales invoice button is disabled.
        Assert.False(popup.btnSalesInvoice.Enabled)
        ' Opening the invoice anyway is refused with a message naming the handler.
        CallerIdIntegration.OpenSalesInvoice(code, logId)
        Assert.Contains("تم التعامل مع المكالمة بواسطة: سارة", _answers.Texts)
        ' No sales screen was opened.
        Assert.Empty(Application.OpenForms.OfType(Of frmPOS)())
    End Sub

    ' A phone is handed only the messages meant for it or for no phone; a failure is recorded and
    ' a retry sends the message again; with SMS turned off nothing is handed out.
    <Fact>
    Public Sub SmsQueueServesEachPhoneItsMessagesAndRetriesFailures()
        Dim sender = Unique("A")
        ' A registered sender; the other device id is never registered.
        MobileLinkDeviceIntegration.SaveDevice(sender, "موبايل الكاشير", "01011110000", "", "*", 1, True, True, True)
        Dim other = Unique("B")
        OpenMenu()
        Dim smsId = SmsLocalIntegration.QueueSms("01022220000", "تذكير", "", "", "")
        ' A JSON id of 0 means there is no message for that device.
        Assert.Equal(0, CInt(Newtonsoft.Json.Linq.JObject.Parse(Phone("/sms-next?deviceId=" & other).Item2)("id")))
        ' The registered device is handed the queued message.
        Assert.Equal(smsId, CInt(Newtonsoft.Json.Linq.JObject.Parse(Phone("/sms-next?deviceId=" & sender).Item2)("id")))
        ' Uri.EscapeDataString percent-encodes the Arabic error text so it travels in the query
        ' string.
        Phone("/sms-result?id=" & smsId & "&status=failed&error=" & Uri.EscapeDataString("لا يوجد رصيد"))
        ' The message is marked failed with the reported error text.
        Assert.Equal("Failed|لا يوجد رصيد", CStr(_fx.Scalar("SELECT Status FROM dbo.LocalSmsOutbox WHERE ID=@p0", smsId)) & "|" & CStr(_fx.Scalar("SELECT ErrorText FROM dbo.LocalSmsOutbox WHERE ID=@p0", smsId)))
        SmsLocalIntegration.RetrySms(smsId)
        ' With SMS turned off, no message is handed out.
        AppRuntimeSettings.SetIntegerSetting("SMS", "Enabled", 0)
        Assert.Equal(0, CInt(Newtonsoft.Json.Linq.JObject.Parse(Phone("/sms-next?deviceId=" & sender).Item2)("id")))
        ' Turning SMS back on hands out the retried message again.
        AppRuntimeSettings.SetIntegerSetting("SMS", "Enabled", 1)
        Assert.Equal(smsId, CInt(Newtonsoft.Json.Linq.JObject.Parse(Phone("/sms-next?deviceId=" & sender).Item2)("id")))
        ' Two hand-outs count as two attempts.
        Assert.Equal(2, CInt(_fx.Scalar("SELECT AttemptCount FROM dbo.LocalSmsOutbox WHERE ID=@p0", smsId)))
    End Sub

    ' Cancelling the last open request of an order with a deposit asks for a reason and gives the
    ' deposit back from the drawer.
    <Fact>
    Public Sub CancellingAnOrderWithADepositRefundsItFromTheDrawer()
        ' The deposit needs a drawer with an open shift.
        OpenDrawer()
        Dim customer = NewCustomer(Unique("هدى "), "01012342222")
        Dim requestId = NewRequest(customer, "هدى", NewProduct("قطرة"), "قطرة", 1D)
        Dim menu = OpenMenu()
        Dim requests = StockFixture.Click(Of frmCustomerRequests)(menu, "CustomerRequestsToolStripMenuItem")
        Dim Pick = Sub()
                       requests.dgw.ClearSelection()
                       requests.dgw.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("ID").Value) = requestId).Selected = True
                   End Sub
        Pick()
        ' A deposit of 30 taken from the requests screen.
        requests.numDeposit.Value = 30D
        requests.btnDeposit.PerformClick()
        ' The deposit message carries a receipt reference beginning with "FM-".
        Assert.Contains(_answers.Texts, Function(t) t.StartsWith("اتقبض العربون — توريد FM-"))
        Pick()
        ' The reason dialog is recognised by its title; the reason is typed and the dialog
        ' confirmed.
        Using WhenShown(Function(f) f.Text = "سبب الإلغاء", Sub(reason)
                                                              reason.Controls.OfType(Of TextBox)().Single().Text = "العميل اشتراه من برا"
                                                              reason.AcceptButton.PerformClick()
                                                          End Sub)
            requests.btnCancel.PerformClick()
        End Using
        Dim request = _fx.Row("SELECT * FROM dbo.CustomerRequest WHERE ID=@p0", requestId)
        ' Status 4 is the cancelled state.
        Assert.Equal(4, CInt(request("Status")))
        Assert.Equal("العميل اشتراه من برا", CStr(request("CancelReason")))
        ' The deposit's status becomes refunded.
        Assert.Equal(CustomerRequestDepositHelper.DepositRefunded, CInt(_fx.Scalar("SELECT Status FROM dbo.CustomerRequestDeposit WHERE OrderNo=@p0", requestId)))
        ' A message reports the deposit as given back to the customer.
        Assert.Contains(_answers.Texts, Function(t) t.Contains("اترد للعميل"))
    End Sub

    ' The sales invoice of a customer's requests carries the customer and the items in stock;
    ' requests of two customers are refused.
    <Fact>
    Public Sub InvoiceFromRequestsCarriesTheCustomerAndRefusesTwoCustomers()
        Dim customer = NewCustomer(Unique("جمال "), "01012343333")
        Dim product = NewProduct("كريم")
        ' An opening stock of 5 in warehouse 1, so the product is in stock for the invoice.
        StockMovementHelper.SaveOrReplaceOpeningBalance(_fx.Cs, product.Item2, 5D, Date.Now, CStr(_fx.Scalar("SELECT WarehouseName FROM dbo.Warehouses WHERE WarehouseID=1")), warehouseId:=1, referenceId:=1)
        Dim mine = NewRequest(customer, "جمال", product, "كريم", 2D)
        ' A second request for the same product, from someone who is not this customer.
        Dim theirs = NewRequest("", Unique("غريب "), product, "كريم", 1D)
        Dim menu = OpenMenu()
        Dim requests = StockFixture.Click(Of frmCustomerRequests)(menu, "CustomerRequestsToolStripMenuItem")
        ' Selects only the rows whose ids are listed, clearing any other selection first.
        Dim Pick = Sub(ids As Integer())
                       requests.dgw.ClearSelection()
                       For Each r In requests.dgw.Rows.Cast(Of DataGridViewRow)().Where(Function(x) ids.Contains(CInt(x.Cells("ID").Value)))
                           r.Selected = True
                       Next
                   End Sub
        Pick({mine, theirs})
        requests.btnInvoice.PerformClick()
        ' Requests of more than one customer are refused with a message.
        Assert.Contains(_answers.Texts, Function(t) t.StartsWith("الطلبات المحددة لأكتر من عميل"))
        ' No sales screen was opened.
        Assert.Empty(Application.OpenForms.OfType(Of frmPOS)())
        Pick({mine})
        requests.btnInvoice.PerformClick()
        ' With only this customer's request selected, a sales screen opens.
        Dim sale = Application.OpenForms.OfType(Of frmPOS)().Single()
        ' The invoice carries the customer's code.
        Assert.Equal(customer, sale.txtCustomerID.Text)
        ' Empty codes come from blank rows, so only the requested product remains.
        Assert.Equal({product.Item1}, Rows(sale.DataGridView1, "colCode").Where(Function(c) c <> ""))
    End Sub

    ' The requests' settings from the requests screen: with 3 days before an arrived request
    ' lapses, the menu's upkeep cancels one that arrived 5 days ago, unless it has a deposit.
    <Fact>
    Public Sub UpkeepCancelsArrivedRequestsPastTheSetDaysUnlessHeldByADeposit()
        Dim product = NewProduct("مسكن")
        Dim plain = NewRequest("", Unique("زياد "), product, "مسكن", 1D)
        Dim held = NewRequest("", Unique("ليلى "), product, "مسكن", 1D)
        ' Both requests are set to arrived five days ago. The held one gets a deposit of 20, the
        ' plain one none.
        _fx.Exec("UPDATE dbo.CustomerRequest SET Status=1, ArrivedAt=DATEADD(DAY,-5,GETDATE()), DepositAmount=CASE WHEN ID=@p1 THEN 20 ELSE 0 END WHERE ID IN (@p0,@p1)", plain, held)
        Dim menu = OpenMenu()
        Dim requests = StockFixture.Click(Of frmCustomerRequests)(menu, "CustomerRequestsToolStripMenuItem")
        ' The settings dialog is recognised by its title, which is the settings button's caption.
        Using WhenShown(Function(f) f.Text = requests.btnSettings.Text,
                        Sub(settings)
                            Dim numbers = settings.Controls(0).Controls.OfType(Of NumericUpDown)().ToList()
                            ' The first number box is set to 0.
                            numbers(0).Value = 0D
                            ' The second number box is set to 3, the days before an arrived
                            ' request lapses.
                            numbers(1).Value = 3D
                            settings.AcceptButton.PerformClick()
                        End Sub)
            requests.btnSettings.PerformClick()
        End Using
        ' The helper reads back the 3 days.
        Assert.Equal(3, CustomerRequestHelper.GetCustomerRequestExpireDays(_fx.Cs))
        ' Calls the menu's private timer handler directly instead of waiting for the timer to
        ' fire.
        StockFixture.Invoke(menu, "_customerRequestsTimer_Tick", Nothing, EventArgs.Empty)
        ' Waits until the plain request is cancelled, since five days is past the three-day limit.
        MessageBoxAnswers.Pump(Function() CInt(_fx.Scalar("SELECT Status FROM dbo.CustomerRequest WHERE ID=@p0", plain)) = CustomerRequestHelper.RequestCancelled)
        ' The request held by a deposit stays arrived.
        Assert.Equal(CustomerRequestHelper.RequestArrived, CInt(_fx.Scalar("SELECT Status FROM dbo.CustomerRequest WHERE ID=@p0", held)))
    End Sub
#End Region

End Class

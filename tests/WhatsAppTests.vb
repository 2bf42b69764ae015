Imports System.Data.SqlClient
Imports System.Net
Imports System.Reflection
Imports Codna.ErpTls.Lamma
Imports Newtonsoft.Json.Linq
Imports Sales_and_Inventory_System

' WhatsApp messaging and orders, on the SQL Server stand-in and the Lamma service
' stand-in (stubs/LammaService, started here on a free port). The database is the one the
' program's first run makes, and the admin signs in as a user does: the WhatsApp jobs use the
' working connection the start leaves in the settings.
Public Class WhatsAppFixture
    Inherits StartDatabase
    Implements IDisposable

    Public ReadOnly Cs As String
    Public ReadOnly LammaUrl As String
    Public Const DashboardKey As String = "lk_tests_dashboard"
    Public Const PharmacyPhone As String = "01000000009"
    Private ReadOnly _lamma As Process

    Public Sub New()
        ' The fixture runs once for the whole test class, so everything it sets here stays in
        ' place for every test.
        Cs = ConnectionString
        ' The pharmacy's name and phone, as the company screen keeps them.
        Exec(Cs, "UPDATE dbo.Company SET CompanyName = N'صيدلية النور', ContactNo = @p0", PharmacyPhone)
        ' MessageBoxAnswers presses any box the login raises. The login opens the main menu, which
        ' is closed again, and Single fails the setup unless exactly one menu is open.
        Using answers As New MessageBoxAnswers(), login As New frmLogin()
            If Not login.Login("admin", "admin") Then Throw New InvalidOperationException("login")
            Application.OpenForms.OfType(Of frmMainMenu)().Single().Close()
        End Using

        ' Binding to port 0 lets the operating system choose a free port. The listener is stopped
        ' at once so the service can bind that port itself.
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the output folder one parent at a time until it reaches a folder that
        ' holds stubs.
        While Not IO.Directory.Exists(IO.Path.Combine(root, "stubs"))
            root = IO.Path.GetDirectoryName(root.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        Dim dll = IO.Path.Combine(root, "stubs", "LammaService", "bin", "Release", "net10.0", "LammaService.dll")
        ' The port and the dashboard key go to the service on its command line. Standard output is
        ' redirected so its first line can be read below.
        _lamma = Process.Start(New ProcessStartInfo("dotnet", """" & dll & """ --port " & port & " --key " & DashboardKey) With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        ' Blocks until the service prints its first line, so no test calls it before it is
        ' listening.
        _lamma.StandardOutput.ReadLine()
        LammaUrl = "http://127.0.0.1:" & port & "/api"
        ' Points the program's saved Lamma config at the local service. Linking is left to
        ' EnsureLinked, which tests call when they need it.
        Dim cfg = LammaClient.LoadConfig()
        cfg.BaseUrl = LammaUrl
        LammaClient.SaveConfig(cfg, "tests")
    End Sub

    Public Shared Sub Exec(cs As String, sql As String, ParamArray args As Object())
        TestSql.Exec(cs, sql, args)
    End Sub

    Public Function Scalar(sql As String, ParamArray args As Object()) As Object
        Return TestSql.Scalar(Cs, sql, args)
    End Function

    ''' <summary>A product with the given stock, put in as an opening balance of the main warehouse.</summary>
    Public Function AddProduct(code As String, name As String, price As Decimal, Optional stock As Decimal = 0D) As Integer
        ' The new PID is one past the highest, or 1 on an empty table because ISNULL turns the
        ' NULL from MAX into 0.
        Dim id = CInt(Scalar("SELECT ISNULL(MAX(PID),0)+1 FROM dbo.Product"))
        Exec(Cs, "INSERT dbo.Product (PID, ProductCode, ProductName, SellingPrice) VALUES (@p0, @p1, @p2, @p3)", id, code, name, price)
        ' With stock of zero or less no movement is written, so the product starts with no balance
        ' at all.
        If stock > 0 Then StockMovementHelper.SaveOrReplaceOpeningBalance(Cs, id, stock, Date.Now, warehouseId:=1, referenceId:=1)
        Return id
    End Function

    Public Sub AddCustomer(code As String, name As String, phone As String)
        ' The next ID is computed inside the same INSERT ... SELECT, and it starts at 1 when the
        ' table is empty.
        Exec(Cs, "INSERT dbo.Customer (ID, CustomerID, [Name], ContactNo) SELECT ISNULL(MAX(ID),0)+1, @p0, @p1, @p2 FROM dbo.Customer", code, name, phone)
    End Sub

    ''' <summary>A call to the Lamma stand-in, as the pharmacy's phone or a customer makes it (or with the pharmacy's key).</summary>
    Public Function Lamma(method As String, path As String, Optional body As JObject = Nothing, Optional key As String = "") As JToken
        Using web As New WebClient() With {.Encoding = Text.Encoding.UTF8}
            web.Headers("X-API-Key") = key
            web.Headers("Content-Type") = "application/json"
            ' GET reads with no body. Any other method sends the given body, or {} when none is
            ' given. WebClient throws on an error status, so a failed call fails the test.
            Dim text = If(method = "GET", web.DownloadString(LammaUrl & path), web.UploadString(LammaUrl & path, method, If(body, New JObject()).ToString()))
            Return JToken.Parse(text)
        End Using
    End Function

    ''' <summary>The pharmacy's number linked on Lamma and the link enabled, as the settings screen leaves it.</summary>
    Public Function EnsureLinked() As LammaClient.LammaConfig
        ' Linking is skipped when the saved config is enabled, has a key and lists its channel as
        ' connected. Tests can therefore call this again and again.
        Dim cfg = LammaClient.LoadConfig()
        Dim linked = cfg.Enabled AndAlso cfg.HasKey AndAlso
            LammaClient.GetChannelsAsync(cfg.BaseUrl, cfg.ApiKey).Result.Any(Function(c) c.Id = cfg.ChannelId AndAlso c.IsConnected)
        If Not linked Then
            ' Otherwise the dashboard key and a channel picked from its list are saved first. Then
            ' the pharmacy phone is connected, and the pairing code is posted to the device
            ' endpoint, as the phone would scan it.
            cfg.ApiKey = DashboardKey
            cfg.ChannelId = LammaClient.PickChannel(LammaClient.GetChannelsAsync(cfg.BaseUrl, cfg.ApiKey).Result, "").Id
            cfg.Enabled = True
            LammaClient.SaveConfig(cfg, "tests")
            LammaClient.ConnectAsync(cfg, PharmacyPhone).Wait()
            Lamma("POST", "/device/link", New JObject From {{"code", LammaClient.GetLinkAsync(cfg).Result.PairingCode}})
        End If
        ' Loaded again so the caller gets what the program saved, not the local copy changed
        ' above.
        Return LammaClient.LoadConfig()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' The kill is wrapped so that disposal still succeeds if the service has already
            ' exited.
            _lamma.Kill()
        Catch
        End Try
    End Sub
End Class

''' <summary>
''' Answers the program's message boxes while a screen runs: keeps each text and presses OK or Yes.
''' (Mono's MessageBox is a form of its own, holding its text in msgbox_text.)
''' </summary>
Friend Class MessageBoxAnswers
    Implements IDisposable

    ''' <summary>
    ''' Holds every box text seen while this object lives, in the order the boxes were answered, so
    ''' tests can assert on them.
    ''' </summary>
    Public ReadOnly Texts As New List(Of String)
    ''' <summary>
    ''' This is a Windows Forms timer, so it ticks only while the message loop runs. Tests keep the
    ''' loop going with Pump or with a screen's own loop.
    ''' </summary>
    Private WithEvents _timer As New Timer With {.Interval = 50}

    Public Sub New()
        _timer.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs) Handles _timer.Tick
        ' ToList copies the open forms first, because answering a box changes
        ' Application.OpenForms during the loop. Boxes are matched by type name, and their text is
        ' read from the private field through reflection.
        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            Texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
            Dim button = box.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "OK" OrElse b.Text = "Yes")
            ' A box that has neither button is simply closed.
            If button IsNot Nothing Then button.PerformClick() Else box.Close()
        Next
    End Sub

    ''' <summary>Runs the UI's message loop until the condition holds.</summary>
    Public Shared Sub Pump(done As Func(Of Boolean), Optional seconds As Integer = 30)
        ' Each pass checks the condition, then lets DoEvents deliver timer ticks and queued UI
        ' work, and sleeps 10 ms. Past the deadline it throws, so a stuck screen fails the test
        ' instead of hanging the run.
        Dim deadline = Date.Now.AddSeconds(seconds)
        While Not done()
            If Date.Now > deadline Then Throw New TimeoutException("the screen did not finish")
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        _timer.Dispose()
    End Sub
End Class

''' <summary>
''' One WhatsAppFixture is shared by every test here, so the database, the service and the saved
''' configs carry over from test to test. Tests reset the guard with SetGuard and each use their own
''' phones, codes and invoice numbers.
''' </summary>
Public Class WhatsAppTests
    Implements IClassFixture(Of WhatsAppFixture)

    Private ReadOnly _fx As WhatsAppFixture

    Public Sub New(fx As WhatsAppFixture)
        _fx = fx
    End Sub

    ''' <summary>A control or field the screen keeps private.</summary>
    Private Shared Function Inside(Of T)(screen As Object, name As String) As T
        ' Reads a private instance field by name through reflection and casts the value to T.
        Return CType(screen.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(screen), T)
    End Function

    Private Shared Sub SetGuard(Optional dailyLimit As Integer = 150, Optional quietFrom As String = "00:00", Optional quietTo As String = "00:00")
        ' Zero minimum and maximum delays let sends go at once. Called with no arguments, it puts
        ' back the settings the other tests expect.
        WhatsAppGuard.SaveGuardSettings(New WhatsAppGuard.GuardSettings With {
            .DailyLimit = dailyLimit, .MinDelaySec = 0, .MaxDelaySec = 0, .QuietFrom = quietFrom, .QuietTo = quietTo})
    End Sub

    ' In the settings screen, Lamma: a trial account, the number linked by QR, a test message.
    <Fact>
    Public Sub SettingsScreenLinksLammaAndSendsTestMessage()
        ' The guard is reset so that the limit and quiet hours set by other tests do not hold back
        ' the test message.
        SetGuard()
        Using frm As New frmWhatsAppSetting(), answers As New MessageBoxAnswers()
            frm.Show()
            Dim method = Inside(Of ComboBox)(frm, "cmbSendMethod")
            method.SelectedIndex = 2
            ' A disabled New button means an account is still set from an earlier test. It is
            ' deleted first, and the test waits until New becomes enabled again.
            If Not frm.btnNew.Enabled Then
                frm.btnDelete.PerformClick()
                MessageBoxAnswers.Pump(Function() frm.btnNew.Enabled)
            End If
            frm.btnNew.PerformClick()
            ' Waits until the status label shows the expected text, and the box text confirms the
            ' trial was started.
            MessageBoxAnswers.Pump(Function() frm.lblConnStatus.Text.Contains("انتظار"))
            Assert.Contains(answers.Texts, Function(t) t.StartsWith("تم تفعيل التجربة"))

            ' The pharmacy's phone scans the QR code shown.
            Dim cfg = LammaClient.LoadConfig()
            ' The QR value comes from the channel's link endpoint, read with the key the screen
            ' saved. It is then posted to the device endpoint with the pharmacy number and a
            ' leading 2, as the phone would scan it.
            Dim qr = CStr(_fx.Lamma("GET", "/channels/" & cfg.ChannelId & "/link", key:=cfg.ApiKey)("qr"))
            _fx.Lamma("POST", "/device/link", New JObject From {{"code", qr}, {"phone", "2" & WhatsAppFixture.PharmacyPhone}})
            MessageBoxAnswers.Pump(Function() frm.lblConnStatus.Text.Contains("متصل"))

            ' The number is typed with spaces and a leading zero. The checks below expect it to
            ' reach the service and the send log as 201012345678.
            frm.txtMobileNo.Text = "0101 234 5678"
            frm.btn_test.PerformClick()
            MessageBoxAnswers.Pump(Function() answers.Texts.Contains("تم إرسال رسالة الاختبار."))
        End Using
        Dim linked = LammaClient.LoadConfig()
        Assert.True(linked.Enabled)
        Assert.Equal("2" & WhatsAppFixture.PharmacyPhone, linked.ChannelPhone)
        Dim conversations As JArray = _fx.Lamma("GET", "/conversations", key:=linked.ApiKey)
        Dim conversation = conversations.Single(Function(c) CStr(c("phone")) = "201012345678")
        Assert.StartsWith("رسالة اختبار", CStr(conversation("preview")))
        ' The newest log row for that phone must have the result sent.
        Assert.Equal("sent", CStr(_fx.Scalar("SELECT TOP 1 Result FROM dbo.WhatsAppSendLog WHERE Phone = N'201012345678' ORDER BY ID DESC")))
    End Sub

    ' The receipt and the welcome message sent after a sale and a new customer are saved.
    <Fact>
    Public Sub SaleAndWelcomeMessagesReachTheCustomer()
        SetGuard()
        ' Linked through the fixture rather than the settings screen, so this test does not depend
        ' on the one above.
        Dim cfg = _fx.EnsureLinked()
        _fx.AddCustomer("C-SALE", "سارة", "0101 111 2222")
        ' AddProduct runs while the arguments are evaluated, before the SQL, and its PID becomes
        ' @p0 of the invoice line. The line is 2 × 80 = 160, and the invoice is 150 once the
        ' discount of 10 is taken off.
        WhatsAppFixture.Exec(_fx.Cs, "
INSERT dbo.InvoiceInfo (Inv_ID, InvoiceNo, InvoiceDate, CustomerID, GrandTotal, TotalPaid, Balance, ExtraCharges, InvoiceDiscountAmount, EmployeeSerial)
    SELECT ISNULL(MAX(Inv_ID), 0) + 1, N'INV-77', '2026-03-10 12:30', 0, 150, 150, 0, 0, 10, N'amr' FROM dbo.InvoiceInfo;
INSERT dbo.Invoice_Product (InvoiceID, ProductID, CostPrice, SellingPrice, Margin, Qty, Amount, DiscountPer, Discount, VATPer, VAT, TotalAmount, UnitQty, UnitName)
    SELECT Inv_ID, @p0, 50, 80, 30, 2, 160, 0, 0, 0, 0, 160, 1, N'علبة' FROM dbo.InvoiceInfo WHERE InvoiceNo = N'INV-77';", _fx.AddProduct("SALE1", "فيتامين سي", 80D))
        Assert.True(WhatsAppHelper.SendSaleWhatsAppAfterSave("C-SALE", "INV-77", 150D))
        ' The welcome text is read from message.txt next to the binaries. Finally deletes the file
        ' so no other test meets this template.
        Dim template = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "message.txt")
        IO.File.WriteAllText(template, "أهلا {customerName}، كود حضرتك عندنا: {customerId} في {shopName}")
        Try
            Assert.True(WhatsAppHelper.SendWelcomeWhatsAppAfterSave("C-SALE"))
        Finally
            IO.File.Delete(template)
        End Try

        Dim conversations As JArray = _fx.Lamma("GET", "/conversations", key:=cfg.ApiKey)
        Dim id = CStr(conversations.Single(Function(c) CStr(c("phone")) = "201011112222")("id"))
        Dim texts = CType(_fx.Lamma("GET", "/conversations/" & id & "/messages", key:=cfg.ApiKey), JArray).Select(Function(m) CStr(m("text"))).ToList()
        ' The phone is new in this test, so its conversation holds only these two messages, with
        ' the receipt first.
        Assert.Equal(2, texts.Count)
        Assert.Contains("*رقم الفاتورة* : INV-77", texts(0))
        Assert.Contains("*(2.00 علبة)* فيتامين سي = *160.00*", texts(0))
        Assert.Contains("*الخصم* : 10.00", texts(0))
        ' The placeholders must be filled with the customer's name and code and the company name
        ' the fixture saved.
        Assert.StartsWith("أهلا سارة، كود حضرتك عندنا: C-SALE في صيدلية النور", texts(1))
        Assert.EndsWith("_" & WhatsAppGuard.OptOutFooter & "_", texts(1))
        Dim count As Integer, last As Date?
        Assert.True(WhatsAppHelper.GetCustomerWhatsAppTracking("C-SALE", count, last))
        Assert.Equal(1, count)
    End Sub

    ' An opted-out customer gets no message after a sale; the refusal is logged, not reported as a failure.
    <Fact>
    Public Sub SaleMessageToOptedOutCustomerIsBlockedAndLogged()
        SetGuard()
        Dim cfg = _fx.EnsureLinked()
        _fx.AddCustomer("C-STOP", "كريم", "01033334444")
        ' The opt-out is entered in international form with spaces, while the customer's phone is
        ' stored in local form. Both must resolve to 201033334444 for the block to hold.
        WhatsAppGuard.AddOptOut("+20 103 333 4444", "كريم", "test", "إيقاف", "")
        ' No invoice rows exist for INV-78. The call still returns True because a refusal is not a
        ' failure, and only the log records blocked.
        Assert.True(WhatsAppHelper.SendSaleWhatsAppAfterSave("C-STOP", "INV-78", 90D))
        Dim conversations As JArray = _fx.Lamma("GET", "/conversations", key:=cfg.ApiKey)
        Assert.DoesNotContain(conversations, Function(c) CStr(c("phone")) = "201033334444")
        Assert.Equal("blocked", CStr(_fx.Scalar("SELECT TOP 1 Result FROM dbo.WhatsAppSendLog WHERE InvoiceNo = N'INV-78' ORDER BY ID DESC")))
    End Sub

    ' The WhatsApp Web window. Without the Edge runtime it shows its own failure, and a
    ' message sent by the WhatsApp Web method is logged as failed.
    <Fact>
    Public Sub WhatsAppWebWindowAndWebSendTakeTheirFailurePath()
        SetGuard()
        WebView2PaintFilter.Install()
        Using frm As New frmWhatsApp()
            frm.Show()
            Dim status = Inside(Of Label)(frm, "lblStatusValue")
            ' Waits until the status label starts with the window's own load-failure text.
            MessageBoxAnswers.Pump(Function() status.Text.StartsWith("تعذر تحميل واتساب ويب"))
        End Using
        Dim cfg = LammaClient.LoadConfig()
        ' Lamma is switched off and the settings file asks for the web method, so the send goes
        ' that way. Finally puts back the old file, or deletes it if there was none, and turns
        ' Lamma on again.
        cfg.Enabled = False
        LammaClient.SaveConfig(cfg, "tests")
        Dim ini = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WhatsAppSettings.ini")
        Dim saved = If(IO.File.Exists(ini), IO.File.ReadAllText(ini), Nothing)
        IO.File.WriteAllText(ini, "[WhatsApp]" & vbCrLf & "SendMethod=web" & vbCrLf)
        Try
            Dim send = WhatsAppHelper.SendCustomMessageAsync("01012345679", "مرحبا من الصيدلية")
            ' Result is read only after Pump sees the task complete, so the message loop keeps
            ' running while the send works.
            MessageBoxAnswers.Pump(Function() send.IsCompleted)
            Assert.False(send.Result)
        Finally
            If saved Is Nothing Then IO.File.Delete(ini) Else IO.File.WriteAllText(ini, saved)
            cfg.Enabled = True
            LammaClient.SaveConfig(cfg, "tests")
        End Try
        ' Result and method are joined with a bar so that one query checks both.
        Assert.Equal("failed|واتساب ويب", CStr(_fx.Scalar("SELECT TOP 1 Result + N'|' + Method FROM dbo.WhatsAppSendLog WHERE Phone = N'201012345679' ORDER BY ID DESC")))
    End Sub

    ' The WhatsApp work the main menu runs: a customer's order taken on WhatsApp comes into the
    ' inbox, is confirmed to Lamma with its number and raises an alert; its stage goes back later.
    <Fact>
    Public Sub MainMenuPollingPullsOrdersAndPushesStages()
        Dim cfg = _fx.EnsureLinked()
        ' There are five in stock against an order for two, so the product line counts as
        ' available. The second item carries no product ID.
        Dim pid = CStr(_fx.AddProduct("ORD1", "كونجستال", 30D, 5D))
        ' Posted to the device endpoint, as the customer's order would arrive on the channel.
        Dim lammaId = CStr(_fx.Lamma("POST", "/device/order", JObject.Parse("{""channelId"":""" & cfg.ChannelId & """,""phone"":""201066667777"",""contactName"":""هاني"",""fulfillment"":""delivery"",""address"":""شارع 5"",""items"":[{""productId"":""" & pid & """,""name"":""كونجستال"",""quantity"":2},{""name"":""مرهم مش في الكارت"",""quantity"":1}]}"))("id"))
        Using menu As New frmMainMenu()
            menu.lblUser.Text = "admin"
            ' The user label is set as a login would set it. The run is pumped until complete, and
            ' Wait then rethrows any error it hit.
            Dim run = menu.RunWhatsAppBackgroundAsync()
            MessageBoxAnswers.Pump(Function() run.IsCompleted)
            run.Wait()
            Dim orderId = CInt(_fx.Scalar("SELECT ID FROM dbo.WhatsAppOrder WHERE LammaOrderId = N'" & lammaId & "'"))
            ' Exactly one line is marked available on receipt: the one linked to the stocked
            ' product.
            Assert.Equal(1, CInt(_fx.Scalar("SELECT COUNT(1) FROM dbo.WhatsAppOrderLine WHERE OrderID = " & orderId & " AND AvailableAtReceive = 1")))
            Dim orders As JArray = _fx.Lamma("GET", "/orders", key:=cfg.ApiKey)
            Dim order = orders.Single(Function(o) CStr(o("id")) = lammaId)
            Assert.Equal("received", CStr(order("status")))
            ' The order number pushed to the service is the local order ID formatted by
            ' FormatOrderNo.
            Assert.Equal(WhatsAppOrderInbox.FormatOrderNo(orderId), CStr(order("orderNo")))
            Dim toast = Application.OpenForms.OfType(Of frmCustomerRequestToast)().Single()
            Assert.Contains("هاني", toast.lblTitle.Text)
            toast.Close()

            ' Cancelling locally does not touch the service. Only the next background run pushes
            ' the stage.
            Assert.True(WhatsAppOrderInbox.CancelOrder(_fx.Cs, orderId, "العميل لغى", "admin"))
            run = menu.RunWhatsAppBackgroundAsync()
            MessageBoxAnswers.Pump(Function() run.IsCompleted)
            orders = _fx.Lamma("GET", "/orders", key:=cfg.ApiKey)
            Assert.Equal("cancelled", CStr(orders.Single(Function(o) CStr(o("id")) = lammaId)("stage")))
        End Using
    End Sub

    ' The orders inbox as the main menu opens it: a line the assistant could not match is
    ' linked to a product from the card, the missing item becomes a customer request, and the
    ' available one is what the sales invoice is filled with.
    <Fact>
    Public Sub OrdersInboxLinksConvertsAndDraftsTheInvoice()
        Dim cfg = _fx.EnsureLinked()
        ' INBOX1 has 10 in stock and INBOX2 has none, which decides where each line goes on
        ' conversion.
        Dim pid = CStr(_fx.AddProduct("INBOX1", "أوجمنتين", 90D, 10D))
        _fx.AddProduct("INBOX2", "شراب توسيفان", 25D)
        Dim lammaId = CStr(_fx.Lamma("POST", "/device/order", JObject.Parse("{""channelId"":""" & cfg.ChannelId & """,""phone"":""201088889999"",""contactName"":""نادية"",""fulfillment"":""pickup"",""items"":[{""productId"":""" & pid & """,""name"":""أوجمنتين"",""quantity"":2},{""name"":""شراب كحة"",""quantity"":1}]}"))("id"))
        ' Pulled directly so the order is in the database before the screen opens. The free-text
        ' line is the one left with no ProductID.
        LammaOrderSync.PullAsync(_fx.Cs).Wait()
        Dim orderId = CInt(_fx.Scalar("SELECT ID FROM dbo.WhatsAppOrder WHERE LammaOrderId = N'" & lammaId & "'"))
        Dim unlinked = CInt(_fx.Scalar("SELECT ID FROM dbo.WhatsAppOrderLine WHERE OrderID = " & orderId & " AND ProductID IS NULL"))

        Using menu As New frmMainMenu(), answers As New MessageBoxAnswers()
            menu.lblUser.Text = "admin"
            menu.OpenWhatsAppOrders(orderId)
            Dim frm = Application.OpenForms.OfType(Of frmWhatsAppOrders)().Single()
            Try
                ' The product lookup hands back the card's product for the line being picked.
                GetType(frmWhatsAppOrders).GetField("_pickLineId", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, unlinked)
                frm.SetSelectedLookupProduct("INBOX2", "شراب توسيفان", "")
                ' Waits until the database shows the link. One more DoEvents then lets pending UI
                ' work run before Convert is pressed.
                MessageBoxAnswers.Pump(Function() CInt(_fx.Scalar("SELECT ISNULL(ProductID, 0) FROM dbo.WhatsAppOrderLine WHERE ID = " & unlinked)) > 0)
                Application.DoEvents()
                Inside(Of Button)(frm, "btnConvert").PerformClick()
                ' Convert turns the out-of-stock item into a customer request, and the box reports
                ' one item converted.
                Assert.Contains(answers.Texts, Function(t) t.StartsWith("اتحول 1 صنف لطلبات عملاء."))
            Finally
                frm.Close()
            End Try
        End Using
        Assert.Equal("شراب توسيفان", CStr(_fx.Scalar("SELECT cr.ProductName FROM dbo.CustomerRequest cr JOIN dbo.WhatsAppOrderLine l ON l.CustomerRequestID = cr.ID WHERE l.ID = " & unlinked)))
        Assert.Equal(WhatsAppOrderInbox.StatusConverted, CInt(_fx.Scalar("SELECT Status FROM dbo.WhatsAppOrder WHERE ID = " & orderId)))
        Dim draft = WhatsAppOrderInbox.LoadInvoiceDraft(_fx.Cs, orderId)
        ' The draft holds only the stocked line, INBOX1, with the ordered 2 as its base quantity.
        Assert.Equal(2D, draft.Items.Single().BaseQty)
        Assert.Equal("INBOX1", draft.Items.Single().ProductCode)
    End Sub

    ' A number put on the opt-out list in the protection screen is refused afterwards.
    <Fact>
    Public Sub ProtectionScreenOptOutRefusesLaterSends()
        SetGuard()
        Using frm As New frmWhatsAppProtection(), answers As New MessageBoxAnswers()
            frm.Show()
            frm.tabs.SelectedTab = frm.tabOptOut
            ' Entered with spaces and a leading zero. The grid key is expected as 1112223334.
            frm.txtAddPhone.Text = "0111 222 3334"
            frm.btnAddOptOut.PerformClick()
            ' No box text means the number was added without any warning or error.
            Assert.Empty(answers.Texts)
            Assert.Contains(frm.dgvOptOut.Rows.Cast(Of DataGridViewRow)(), Function(r) CStr(r.Cells(frm.colOptKey.Index).Value) = "1112223334")
        End Using
        ' The same number with a 20 prefix is refused outright rather than put off, unlike a
        ' quiet-hours or limit deferral.
        Dim decision = WhatsAppGuard.CheckAllowed("201112223334", WhatsAppGuard.KindManual)
        Assert.False(decision.Allowed)
        Assert.False(decision.Deferred)
    End Sub

    <Fact>
    Public Sub QuietHoursDeferAutomaticMessagesOnly()
        Dim now = Date.Now
        ' The window runs from 30 minutes before now to 30 minutes after, so it holds the current
        ' time even across midnight. A sale is deferred while a test message passes.
        SetGuard(quietFrom:=now.AddMinutes(-30).ToString("HH:mm"), quietTo:=now.AddMinutes(30).ToString("HH:mm"))
        Dim sale = WhatsAppGuard.CheckAllowed("201234567890", WhatsAppGuard.KindSale)
        Assert.False(sale.Allowed)
        Assert.True(sale.Deferred)
        Assert.True(WhatsAppGuard.CheckAllowed("201234567890", WhatsAppGuard.KindTest).Allowed)
        ' A window across midnight: 22:00-09:00 holds 23:30 and 08:59 but not 09:00.
        Dim s As New WhatsAppGuard.GuardSettings With {.QuietFrom = "22:00", .QuietTo = "09:00"}
        Assert.True(WhatsAppGuard.IsQuietNow(s, Date.Today.AddHours(23.5)))
        Assert.True(WhatsAppGuard.IsQuietNow(s, Date.Today.AddHours(8).AddMinutes(59)))
        ' The end of the window is exclusive, so 09:00 itself is outside it.
        Assert.False(WhatsAppGuard.IsQuietNow(s, Date.Today.AddHours(9)))
        ' Restored so that later tests can send freely.
        SetGuard()
    End Sub

    <Fact>
    Public Sub DailyLimitCountsSentMessagesButNotTests()
        ' The cap is set one above today's count. The test send and the failed sale are not
        ' counted, so a sale is still allowed. After the sent sale the count reaches the cap, and
        ' the welcome is deferred.
        SetGuard(dailyLimit:=WhatsAppGuard.CountSentToday() + 1)
        WhatsAppGuard.RecordSend("201234567891", WhatsAppGuard.KindTest, "لمّة", "sent", "", "اختبار")
        WhatsAppGuard.RecordSend("201234567891", WhatsAppGuard.KindSale, "لمّة", "failed", "x", "بيع")
        Assert.True(WhatsAppGuard.CheckAllowed("201234567892", WhatsAppGuard.KindSale).Allowed)
        WhatsAppGuard.RecordSend("201234567891", WhatsAppGuard.KindSale, "لمّة", "sent", "", "بيع")
        Dim decision = WhatsAppGuard.CheckAllowed("201234567892", WhatsAppGuard.KindWelcome)
        Assert.False(decision.Allowed)
        Assert.True(decision.Deferred)
        ' Manual messages are the user's own and pass the cap.
        Assert.True(WhatsAppGuard.CheckAllowed("201234567892", WhatsAppGuard.KindManual).Allowed)
        SetGuard()
    End Sub

    <Fact>
    Public Sub OptOutRepliesOnLammaJoinTheList()
        Dim cfg = _fx.EnsureLinked()
        ' One reply is the stop word on its own. The other has it inside a question and must not
        ' opt the sender out.
        For Each reply In {New With {.Phone = "201550001111", .Text = "إيقاف"}, New With {.Phone = "201550002222", .Text = "ممكن أعرف ميعاد إيقاف العرض؟"}}
            _fx.Lamma("POST", "/device/inbound", New JObject From {{"channelId", cfg.ChannelId}, {"phone", reply.Phone}, {"name", "عميل"}, {"text", reply.Text}})
        Next
        Dim added = WhatsAppGuard.ScanLammaOptOutsAsync().Result
        ' Each phone is checked in local form, and it must match the 20-prefixed number that
        ' replied.
        Assert.True(WhatsAppGuard.IsOptedOut("01550001111"))
        Assert.False(WhatsAppGuard.IsOptedOut("01550002222"))
        ' Exactly one of the returned entries names the number that opted out.
        Assert.Single(added.Where(Function(a) a.Contains("201550001111")))
    End Sub

    ' The catalogue and customer sync the main menu runs: changes only after the first run, and a
    ' stopped item is withdrawn.
    <Fact>
    Public Sub CatalogueSyncSendsChangesAndWithdrawsStoppedItems()
        Dim cfg = _fx.EnsureLinked()
        Dim id = _fx.AddProduct("SYNC1", "بانادول", 60D)
        _fx.AddCustomer("C-SYNC", "منى", "01009998887")
        ' The product gets three small units per large unit, and the customer gets a debit of 100
        ' and a credit of 30.
        WhatsAppFixture.Exec(_fx.Cs, "
UPDATE dbo.Product SET LargeUnitName = N'علبة', SmallUnitName = N'شريط', SmallUnitQty = 3 WHERE PID = @p0;
UPDATE dbo.Customer SET Address = N'شارع 9', City = N'الجيزة' WHERE CustomerID = N'C-SYNC';
INSERT dbo.LedgerBook ([Date], [Name], LedgerNo, Label, PartyID, Debit, Credit) VALUES (GETDATE(), N'منى', N'1', N'فاتورة', N'C-SYNC', 100, 30);", id)
        ' Seven in stock is 7 = 2 × 3 + 1, which the catalogue shows as 2 large and 1 small.
        StockMovementHelper.SaveOrReplaceOpeningBalance(_fx.Cs, id, 7D, Date.Now, warehouseId:=1, referenceId:=1)
        Dim pid = CStr(id)
        LammaCatalogSync.SyncAsync(_fx.Cs).Wait()
        Dim catalog As JArray = _fx.Lamma("GET", "/catalog", key:=cfg.ApiKey)
        Dim item = catalog.Single(Function(x) CStr(x("id")) = pid)
        Assert.Equal("2 علبة + 1 شريط", CStr(item("stockText")))
        ' The large unit sells at 60 and the small one at 60 / 3 = 20.
        Assert.Equal({60D, 20D}, item("units").Select(Function(u) CDec(u("price"))).ToArray())
        Dim customers As JArray = _fx.Lamma("GET", "/customers", key:=cfg.ApiKey)
        Dim customer = customers.Single(Function(x) CStr(x("id")) = "C-SYNC")
        ' The balance is debit minus credit: 100 − 30 = 70.
        Assert.Equal(70D, CDec(customer("balance")))

        ' Nothing has changed since the first sync, so nothing is sent. A price change then sends
        ' one item, and stopping the product withdraws one.
        Assert.Equal(0, LammaCatalogSync.SyncAsync(_fx.Cs).Result.Sent)
        WhatsAppFixture.Exec(_fx.Cs, "UPDATE dbo.Product SET SellingPrice = 66 WHERE ProductCode = N'SYNC1'")
        Assert.Equal(1, LammaCatalogSync.SyncAsync(_fx.Cs).Result.Sent)
        WhatsAppFixture.Exec(_fx.Cs, "UPDATE dbo.Product SET IsStopped = 1 WHERE ProductCode = N'SYNC1'")
        Assert.Equal(1, LammaCatalogSync.SyncAsync(_fx.Cs).Result.Removed)
        catalog = _fx.Lamma("GET", "/catalog", key:=cfg.ApiKey)
        Assert.DoesNotContain(catalog, Function(x) CStr(x("id")) = pid)
    End Sub

End Class

Imports System.Data.SqlClient
Imports System.Globalization
Imports Sales_and_Inventory_System

''' <summary>Issue 8: purchasing and suppliers, on the SQL Server stand-in, from the main menu.</summary>
Public Class PurchasingTests
    Implements IClassFixture(Of StartDatabase), IDisposable

    ''' <summary>
    ''' Database shared through the class fixture. Each test adds its own suppliers, products and
    ''' invoices under unique codes.
    ''' </summary>
    Private ReadOnly _db As StartDatabase
    ''' <summary>Answers every message box of a test; its texts tell what the screens said.</summary>
    Private ReadOnly _answers As New MessageBoxAnswers()

    Public Sub New(db As StartDatabase)
        _db = db
        ' Mode 2 is set before every test. The card-price test relies on mode 2 leaving the
        ' product's cost alone, and it switches back to 2 after using 3.
        AppRuntimeSettings.SetSettingValue("Purchase", "ProductCardUpdateMode", "2")
        SupplierStatusHelper.EnsureSupplierStatusSchema(_db.ConnectionString)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _answers.Dispose()
        ' Closes every screen a test opened except the main menu, which OpenMainMenu reuses so
        ' later tests skip the login. ToList copies the forms first, because closing one changes
        ' OpenForms during the loop.
        For Each screen In Application.OpenForms.Cast(Of Form)().Where(Function(f) Not TypeOf f Is frmMainMenu).ToList()
            screen.Close()
        Next
    End Sub

    Private Function Said() As String
        ' The joined texts serve as assertion messages and as the text searched by Contains
        ' checks.
        Return String.Join(" | ", _answers.Texts)
    End Function

#Region "Data and screens"
    Private Shared Function Unique(prefix As String) As String
        ' Takes the first 8 hex digits of a new GUID in upper case, so prefix "S" gives a
        ' 9-character code. This keeps codes from clashing in the shared database.
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpperInvariant()
    End Function

    Private Function Scalar(sql As String, ParamArray values As Object()) As Object
        Return TestSql.Scalar(_db.ConnectionString, sql, values)
    End Function

    Private Function Row(sql As String, ParamArray values As Object()) As DataRow
        Dim dt = TestSql.Rows(_db.ConnectionString, sql, values)
        ' Returns Nothing when no row matches; callers then fail as soon as they index the result.
        Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0))
    End Function

    ''' <summary>A supplier saved through the supplier card; returns its code and ID.</summary>
    Private Function NewSupplier(Optional opening As Decimal = 0D) As Tuple(Of String, Integer)
        Using card As New frmSupplier()
            card.Reset()
            Dim code = Unique("S")
            card.txtSupplierID.Text = code
            card.txtSupplierName.Text = "مورد " & code
            card.txtContactNo.Text = "01000000000"
            card.txtOpeningBalance.Text = opening.ToString(CultureInfo.InvariantCulture)
            ' The opening balance type is "دائن". The tests then see that opening amount as the
            ' supplier's balance, e.g. 300 less a 120 payment leaves 180.
            card.cmbOpeningBalanceType.SelectedItem = "دائن"
            Dim id = card.SaveNewSupplier()
            Assert.True(id > 0)
            Return Tuple.Create(code, id)
        End Using
    End Function

    ''' <summary>A product of boxes of smallPerBox units; cost and selling price per box.</summary>
    Private Function NewProduct(cost As Decimal, selling As Decimal, smallPerBox As Decimal, Optional hasExpiry As Boolean = False) As Tuple(Of String, Integer)
        Dim code = Unique("P")
        ' At least one subcategory must exist; the product goes under the one with the lowest ID.
        Dim subCategory = CInt(Scalar("SELECT MIN(ID) FROM dbo.SubCategory"))
        ' The insert supplies PID itself, so the next id is taken as one past the current largest.
        Dim id = CInt(Scalar("SELECT ISNULL(MAX(PID),0)+1 FROM dbo.Product"))
        ' Scalar runs the insert and its result is ignored. SmallUnitQty is set to smallPerBox and
        ' the box ('Large') is the default purchase unit, so each bought box adds smallPerBox
        ' units to stock.
        Scalar("INSERT INTO dbo.Product (PID, ProductCode, ProductName, SubCategoryID, CostPrice, SellingPrice, Barcode, SmallUnitQty, SmallUnitName, DefaultPurchaseUnit, product_has_expire) " &
               "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, N'شريط', N'Large', @p8)",
               id, code, "صنف " & code, subCategory, cost, selling, "622" & code, smallPerBox, If(hasExpiry, 1, 0))
        Return Tuple.Create(code, id)
    End Function

    ''' <summary>Acts on a window of type T once it is shown, as a user would on a modal list.</summary>
    Private Shared Sub WhenShown(Of T As Form)(act As Action(Of T))
        ' Polls instead of waiting, because the window is opened modally by a later call that does
        ' not return until the window closes. The ticks run on the modal window's message loop. If
        ' no visible T ever appears, the timer keeps ticking.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim window = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                   If window Is Nothing Then Return
                                   ' Stopping and disposing come before the action, so it runs on
                                   ' only one tick.
                                   timer.Stop()
                                   timer.Dispose()
                                   act(window)
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Picks the supplier in the supplier list with Enter, as the list hands it on.</summary>
    Private Shared Sub PickInSupplierList(code As String)
        ' Must be called before the click that opens the list. The row whose column 1 equals the
        ' code is found, and its column 2 is made current.
        WhenShown(Of frmSupplierRecord)(
            Sub(list)
                list.dgw.CurrentCell = list.dgw.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(1).Value) = code).Cells(2)
                ' The list's private KeyDown handler is called by reflection with Enter, as a
                ' keypress would, so the list hands the supplier on the same way it does for a
                ' user.
                GetType(frmSupplierRecord).GetMethod("dgw_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                    Invoke(list, New Object() {list.dgw, New KeyEventArgs(Keys.Enter)})
            End Sub)
    End Sub

    Private Shared Function OpenMainMenu() As frmMainMenu
        ' An open menu left by an earlier test is reused. Otherwise the admin login runs and must
        ' leave exactly one menu open.
        Dim menu = Application.OpenForms.OfType(Of frmMainMenu)().FirstOrDefault()
        If menu IsNot Nothing Then Return menu
        Using login As New frmLogin()
            Assert.True(login.Login("admin", "admin"))
        End Using
        Return Application.OpenForms.OfType(Of frmMainMenu)().Single()
    End Function

    Private Shared Function OpenPurchaseScreen(menu As frmMainMenu) As frmPurchaseEntry
        menu.PurchaseEntryToolStripMenuItem.PerformClick()
        ' Clicking the menu item leaves a purchase screen active. NewInvoice clears anything an
        ' earlier test left on that screen.
        Dim screen = PurchaseEntryManager.GetActivePurchaseEntry()
        Assert.NotNull(screen)
        screen.NewInvoice()
        Return screen
    End Function

    Private Shared Sub SetLine(screen As frmPurchaseEntry, index As Integer, qty As String, bonus As String, price As String, Optional discountPer As String = "0")
        Dim line = screen.DataGridView1.Rows(index)
        ' Column4 holds the quantity and Column5 the unit price, as the tests read them back.
        line.Cells("Column4").Value = qty
        line.Cells("PurchaseBonusQty").Value = bonus
        line.Cells("Column5").Value = price
        line.Cells("PurchaseDiscountPer").Value = discountPer
    End Sub

    ''' <summary>A credit purchase of boxes of the product, saved through the purchase screen.</summary>
    Private Function SavePurchase(menu As frmMainMenu, supplier As Tuple(Of String, Integer), product As Tuple(Of String, Integer),
                                  qty As String, price As String, payment As String, Optional invoiceNo As String = Nothing) As Integer
        Dim screen = OpenPurchaseScreen(menu)
        screen.ApplySelectedSupplier(supplier.Item2.ToString(), supplier.Item1, "مورد " & supplier.Item1, "", "")
        Assert.True(screen.AddProductByCode(product.Item1))
        SetLine(screen, 0, qty, "0", price)
        ' Credit purchase type, so the payment stays at whatever amount is typed.
        screen.cmbPurchaseType.SelectedItem = frmPurchaseEntry.PurchaseTypeCredit
        screen.txtTotalPayment.Text = payment
        ' A unique number is used unless one is given, since the validation test shows a repeated
        ' number for the same supplier is refused.
        screen.txtInvoiceNo.Text = If(invoiceNo, Unique("INV"))
        Dim stockId = screen.SaveInvoice()
        ' Said() is the failure message, so a refused save shows what the screen said.
        Assert.True(stockId > 0, Said())
        Return stockId
    End Function
#End Region

#Region "Jobs"
    ' A credit purchase of 3 boxes + 1 bonus box puts 40 units in stock and owes the
    ' supplier the invoice less the payment.
    <Fact>
    Public Sub PurchaseInvoiceFromTheMenuStocksTheGoodsAndOwesTheSupplier()
        Dim supplier = NewSupplier()
        Dim product = NewProduct(50D, 80D, 10D)
        Dim menu = OpenMainMenu()
        Dim screen = OpenPurchaseScreen(menu)
        ' The screen opens docked inside the main menu's DockPanel.
        Assert.Same(menu.DockPanel1, screen.DockPanel)
        ' The picker is armed before the button below opens the supplier list.
        PickInSupplierList(supplier.Item1)
        screen.btnSelectSupplier.PerformClick()
        Assert.Equal(supplier.Item1, screen.txtSupplierID.Text)
        Assert.True(screen.AddProductByCode(product.Item1))
        ' 3 boxes plus 1 bonus box at 50. The bonus is free, so the invoice total is 150, while
        ' stock receives (3 + 1) × 10 = 40 units.
        SetLine(screen, 0, "3", "1", "50")
        screen.cmbPurchaseType.SelectedItem = frmPurchaseEntry.PurchaseTypeCredit
        screen.txtTotalPayment.Text = "40"
        Dim invoiceNo = Unique("INV")
        screen.txtInvoiceNo.Text = invoiceNo
        Dim stockId = screen.SaveInvoice()
        Assert.True(stockId > 0, Said())

        Dim header = Row("SELECT * FROM dbo.Stock WHERE ST_ID=@p0", stockId)
        Assert.Equal(invoiceNo, CStr(header("InvoiceNo")).Trim())
        ' Grand total 150; the 40 paid leaves 110 due.
        Assert.Equal(150D, CDec(header("GrandTotal")))
        Assert.Equal(40D, CDec(header("TotalPayment")))
        Assert.Equal(110D, CDec(header("PaymentDue")))
        Assert.Equal(frmPurchaseEntry.PurchaseTypeCredit, CStr(header("PurchaseType")).Trim())
        Dim line = Row("SELECT * FROM dbo.Stock_Product WHERE StockID=@p0", stockId)
        Assert.Equal(40D, CDec(line("BaseQty")))
        Assert.Equal(1D, CDec(line("BonusQty")))
        Assert.Equal(150D, CDec(line("TotalAmount")))
        ' The signed stock movement quantities recorded for this purchase and product add up to
        ' the same 40 units.
        Assert.Equal(40D, CDec(Scalar("SELECT SUM(SignedQty) FROM dbo.StockMovement WHERE MovementType=3 AND ReferenceID=@p0 AND ProductID=@p1", stockId, product.Item2)))
        ' Found by invoice number, the ledger entry credits the supplier the 150 invoice and
        ' debits the 40 paid, leaving a balance of 150 - 40 = 110.
        Dim ledger = Row("SELECT * FROM dbo.SupplierLedgerBook WHERE LedgerNo=@p0 AND Label=N'فاتورة مشتريات'", invoiceNo)
        Assert.Equal(150D, CDec(ledger("Credit")))
        Assert.Equal(40D, CDec(ledger("Debit")))
        Assert.Equal(110D, PurchaseEntryManager.SupplierLedgerBalance(_db.ConnectionString, supplier.Item1))
        ' The next invoice of the supplier starts from that balance.
        Dim nextScreen = OpenPurchaseScreen(menu)
        nextScreen.ApplySelectedSupplier(supplier.Item2.ToString(), supplier.Item1, "", "", "")
        ' That 110 appears formatted to two places as the new invoice's previous due.
        Assert.Equal("110.00", nextScreen.txtPreviousDue.Text)
    End Sub

    ' The supplier list shows the ledger balance; stopping hides the supplier until
    ' "show stopped" is ticked.
    <Fact>
    Public Sub SupplierListShowsTheBalanceAndHidesStoppedSuppliers()
        Dim supplier = NewSupplier(500D)
        Dim menu = OpenMainMenu()
        ' This menu item opens the supplier list, which the Single call below expects to find
        ' exactly once.
        menu.MmmmmToolStripMenuItem.PerformClick()
        Dim list = Application.OpenForms.OfType(Of frmSupplierRecord)().Single()
        Try
            Dim findRow = Function() list.dgw.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(Function(r) CStr(r.Cells(1).Value) = supplier.Item1)
            Dim found = findRow()
            Assert.NotNull(found)
            ' Column 3 shows the ledger balance, here the 500 opening balance formatted to two
            ' places.
            Assert.Equal("500.00", CStr(found.Cells(3).Value))
            list.dgw.CurrentCell = found.Cells(2)
            ' Stopping the current supplier sets IsStopped and removes the row from the list at
            ' once.
            list.btnStopSupplier.PerformClick()
            Assert.True(CBool(Scalar("SELECT IsStopped FROM dbo.Supplier WHERE ID=@p0", supplier.Item2)))
            Assert.Null(findRow())
            list.chkShowStopped.Checked = True
            ' With stopped suppliers shown, the row comes back marked with Tag 1.
            Assert.Equal(1, CInt(findRow().Tag))
        Finally
            ' Closed in Finally so a later Single lookup does not find two lists.
            list.Close()
        End Try
    End Sub

    ' Supplier payment (supplier_payment): a cash voucher debits the supplier.
    <Fact>
    Public Sub SupplierPaymentFromTheMenuLowersTheSupplierBalance()
        Dim supplier = NewSupplier(300D)
        Dim menu = OpenMainMenu()
        menu.SupplierPaymentsToolStripMenuItem.PerformClick()
        Dim payment = Application.OpenForms.OfType(Of frmPayment)().Single()
        Try
            PickInSupplierList(supplier.Item1)
            payment.btnSelectSupplier.PerformClick()
            ' The 300 opening balance shows once the supplier is picked.
            Assert.Equal("300.00", payment.txtBalance.Text)
            payment.txtAmount.Text = "120"
            Dim paymentId = payment.SavePayment()
            Assert.True(paymentId > 0)
            Dim saved = Row("SELECT * FROM dbo.Payment WHERE T_ID=@p0", paymentId)
            Assert.Equal(120D, CDec(saved("Amount")))
            Assert.Equal(frmPayment.CashPaymentMode, CStr(saved("PaymentMode")).Trim())
            ' The ledger entry is keyed by the voucher's TransactionID. Its debit of 120 takes the
            ' balance from 300 down to 180.
            Assert.Equal(120D, CDec(Scalar("SELECT Debit FROM dbo.SupplierLedgerBook WHERE Label=N'سند دفع' AND LedgerNo=@p0", CStr(saved("TransactionID")).Trim())))
            Assert.Equal(180D, PurchaseEntryManager.SupplierLedgerBalance(_db.ConnectionString, supplier.Item1))
        Finally
            payment.Close()
        End Try
    End Sub

    ' Raising a line discount of an unpaid credit invoice lowers its total; the save asks
    ' with the new figures and commits the new total and the supplier's lower due (the screen
    ' logs the change on a second connection while its transaction is open).
    <Fact>
    Public Sub PurchaseAdjustmentRecomputesTheInvoiceFromTheNewLineDiscount()
        Dim supplier = NewSupplier()
        Dim product = NewProduct(50D, 80D, 10D)
        Dim menu = OpenMainMenu()
        Dim invoiceNo = Unique("INV")
        ' 3 boxes at 50 with nothing paid: 150 owed.
        Dim stockId = SavePurchase(menu, supplier, product, "3", "50", "0", invoiceNo)
        menu.PurchaseInvoiceAdjustmentToolStripMenuItem.PerformClick()
        Dim adjustment = Application.OpenForms.OfType(Of frmPurchaseInvoiceAdjustment)().Single()
        adjustment.txtInvoiceNoFilter.Text = invoiceNo
        adjustment.btnSearch.PerformClick()
        Assert.Equal(1, adjustment.dgvInvoices.Rows.Count)
        Assert.Equal("قابلة للتعديل", adjustment.lblInvoiceStatusValue.Text)
        Dim grid = adjustment.dgvItems
        grid.CurrentCell = grid.Rows(0).Cells("colItemDiscountPer")
        ' The value goes in through the cell's editing control and EndEdit, the same route as
        ' typing into the grid.
        grid.BeginEdit(True)
        grid.EditingControl.Text = "10"
        grid.EndEdit()
        ' 10% of 150 is a 15 discount and a 135 line. The new total reads 135.00 and the
        ' difference against 150 reads -15.00.
        Assert.Equal("15", CStr(grid.Rows(0).Cells("colItemDiscountAmount").Value))
        Assert.Equal("135", CStr(grid.Rows(0).Cells("colItemLineTotal").Value))
        Assert.Equal("135.00", adjustment.lblNewGrandTotalValue.Text)
        Assert.Equal("-15.00", adjustment.lblDifferenceValue.Text)
        adjustment.btnSaveAdjustments.PerformClick()
        ' After the success message, both the invoice total and the supplier balance are 135,
        ' since nothing was paid.
        Assert.Contains("تم حفظ التعديلات بنجاح.", Said())
        Assert.Equal(135D, CDec(Scalar("SELECT GrandTotal FROM dbo.Stock WHERE ST_ID=@p0", stockId)))
        Assert.Equal(135D, PurchaseEntryManager.SupplierLedgerBalance(_db.ConnectionString, supplier.Item1))
    End Sub

    ' A paid invoice is not open to adjustment.
    <Fact>
    Public Sub PurchaseAdjustmentRefusesAPaidInvoice()
        Dim menu = OpenMainMenu()
        Dim invoiceNo = Unique("INV")
        ' 2 at 5 makes 10, of which 4 is paid.
        SavePurchase(menu, NewSupplier(), NewProduct(5D, 8D, 1D), "2", "5", "4", invoiceNo)
        menu.PurchaseInvoiceAdjustmentToolStripMenuItem.PerformClick()
        Dim adjustment = Application.OpenForms.OfType(Of frmPurchaseInvoiceAdjustment)().Single()
        ' Unticked so the search is not narrowed to eligible invoices and the paid one is listed.
        ' Its status says a payment was recorded, and saving stays disabled.
        adjustment.chkEligibleOnly.Checked = False
        adjustment.txtInvoiceNoFilter.Text = invoiceNo
        adjustment.btnSearch.PerformClick()
        Assert.Equal("تم تسجيل دفعة على الفاتورة", adjustment.lblInvoiceStatusValue.Text)
        Assert.False(adjustment.btnSaveAdjustments.Enabled)
    End Sub

    ' A line discount percent above 100 takes the whole line, and the percent reads 100.
    <Fact>
    Public Sub PurchaseAdjustmentCapsALineDiscountAtTheWholeLine()
        Dim menu = OpenMainMenu()
        Dim invoiceNo = Unique("INV")
        SavePurchase(menu, NewSupplier(), NewProduct(50D, 80D, 10D), "3", "50", "0", invoiceNo)
        menu.PurchaseInvoiceAdjustmentToolStripMenuItem.PerformClick()
        Dim adjustment = Application.OpenForms.OfType(Of frmPurchaseInvoiceAdjustment)().Single()
        adjustment.txtInvoiceNoFilter.Text = invoiceNo
        adjustment.btnSearch.PerformClick()
        Dim grid = adjustment.dgvItems
        grid.CurrentCell = grid.Rows(0).Cells("colItemDiscountPer")
        grid.BeginEdit(True)
        ' 150% of the 150 line would be 225. The discount amount is held at the line's 150 and the
        ' percent is rewritten to 100.
        grid.EditingControl.Text = "150"
        grid.EndEdit()
        Assert.Equal("150", CStr(grid.Rows(0).Cells("colItemDiscountAmount").Value))
        Assert.Equal("100", CStr(grid.Rows(0).Cells("colItemDiscountPer").Value))
    End Sub

    ' A WhatsApp purchase order is listed with its items in the orders history.
    <Fact>
    Public Sub PurchaseOrdersHistoryListsAWhatsAppOrder()
        Dim supplierName = Unique("مورد ")
        ' The order is started and completed through the history helper. It is listed under "WA-"
        ' followed by the returned id.
        Dim orderId = PurchaseOrderHistory.BeginWhatsAppOrder(supplierName, "01000000000", 1, "*(2 علبة)* Panadol")
        PurchaseOrderHistory.CompleteWhatsAppOrder(orderId, "تم الإرسال")
        Dim menu = OpenMainMenu()
        ' The history window is opened from the menu and closed again. The checks then read the
        ' history helper directly.
        menu.طلباتالشراءToolStripMenuItem.PerformClick()
        Dim window = Application.OpenForms.OfType(Of frmPurchaseOrderHistory)().Single()
        window.Close()
        Dim order = PurchaseOrderHistory.LoadPurchaseOrders().Rows.Cast(Of DataRow)().Single(Function(r) CStr(r("Reference")) = "WA-" & orderId)
        Assert.Equal(supplierName, CStr(order("Supplier")))
        Assert.Equal("تم الإرسال", CStr(order("Status")))
        ' The details text "*(2 علبة)* Panadol" is parsed into the item name and a requested
        ' quantity of 2.
        Dim items = PurchaseOrderHistory.OrderItemsTable("", CStr(order("Details")))
        Assert.Equal("Panadol", CStr(items.Rows(0)("اسم الصنف")))
        Assert.Equal(2D, CDec(items.Rows(0)("الكمية المطلوبة")))
    End Sub

    ' The purchase lookup hands the chosen unit, quantity and bonus to the purchase screen,
    ' priced for that unit.
    <Fact>
    Public Sub PurchaseLookupHandsTheChosenUnitToThePurchaseScreen()
        Dim product = NewProduct(50D, 80D, 10D)
        Dim screen = OpenPurchaseScreen(OpenMainMenu())
        ' A product never bought has no movement, which the lookup hides unless asked to show it.
        AppRuntimeSettings.SetPurchaseLookupStockFilters(True, True, True)
        Dim lookup As New frmProductPurchaseLookup()
        lookup.Show(screen)
        lookup.txtSearch.Text = product.Item1
        lookup.btnSearch.PerformClick()
        ' Pump runs the message loop until the grid has rows, so the checks after it see the
        ' search result.
        MessageBoxAnswers.Pump(Function() lookup.dgw.Rows.Count > 0)
        Assert.Equal(1, lookup.dgw.Rows.Count)
        ' Unit 3 is the strip, as the line's unit name shows below.
        lookup.cmbSelectedUnit.SelectedValue = 3
        lookup.txtQty.Text = "5"
        lookup.TextBox1.Text = "2"
        lookup.btnOk.PerformClick()
        Dim line = screen.DataGridView1.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("Column2").Value) = product.Item1)
        Assert.Equal("شريط", CStr(line.Cells("PurchaseUnitName").Value))
        Assert.Equal("5", CStr(line.Cells("Column4").Value))
        Assert.Equal("2", CStr(line.Cells("PurchaseBonusQty").Value))
        ' Strip cost is 50 / 10 = 5 and strip selling price is 80 / 10 = 8. The base quantity is 5
        ' + 2 bonus = 7 strips.
        Assert.Equal(5D, frmPurchaseEntry.ParseAmount(CStr(line.Cells("Column5").Value)))
        Assert.Equal(8D, frmPurchaseEntry.ParseAmount(CStr(line.Cells("PurchaseUnitPrice").Value)))
        Assert.Equal(7D, screen.ReadLine(line).BaseQty)
    End Sub
#End Region

#Region "Rules"
    <Fact>
    Public Sub TotalsTakeLineAndInvoiceDiscountsTaxChargesAndThePreviousDue()
        Dim product = NewProduct(100D, 150D, 1D)
        Dim screen = OpenPurchaseScreen(OpenMainMenu())
        ' This adds a line costing 100 with selling price 150, a 10% discount and 5% tax, for 2
        ' boxes of unit 1.
        screen.AddProductRow(product.Item2.ToString(), product.Item1, "", "", 100, 150D, 10D, 5D, 2D, 1, "", 0D, -1D)
        screen.txtPreviousDue.Text = "70"
        screen.txtDiscountPer.Text = "10"
        screen.txtVATPer.Text = "10"
        screen.txtFreightCharges.Text = "5"
        screen.txtRoundOff.Text = "0.5"
        ' Line: 200 - 10% = 180, + 5% tax = 189. Invoice: 189 - 18.9 = 170.1, + 10% = 187.11, + 5.
        Dim totals = screen.CalculateTotals()
        Assert.Equal(189D, totals.SubTotal)
        Assert.Equal(18.9D, totals.Discount)
        Assert.Equal(17.01D, totals.VATAmount)
        Assert.Equal(192.11D, totals.Total)
        Assert.Equal(262.61D, totals.GrandTotal)
        ' A cash invoice pays its own net, not the previous due.
        Assert.Equal(192.61D, totals.TotalPayment)
        Assert.Equal(70D, totals.PaymentDue)
        screen.cmbPurchaseType.SelectedItem = frmPurchaseEntry.PurchaseTypeCredit
        screen.txtTotalPayment.Text = "100"
        ' On credit with 100 paid: 262.61 - 100 = 162.61 due.
        Assert.Equal(162.61D, screen.CalculateTotals().PaymentDue)
    End Sub

    <Fact>
    Public Sub SaveRefusesNoSupplierAMissingExpiryAndARepeatedInvoiceNumber()
        Dim supplier = NewSupplier()
        Dim tracked = NewProduct(10D, 15D, 1D, hasExpiry:=True)
        Dim screen = OpenPurchaseScreen(OpenMainMenu())
        ' The product tracks expiry but the line has none. Each ValidateInvoice call returns the
        ' first problem it finds, or "" when there is none.
        screen.AddProductRow(tracked.Item2.ToString(), tracked.Item1, "", "", 10, -1D, -1D, -1D, 1D, 1, "", 0D, -1D)
        screen.txtInvoiceNo.Text = Unique("INV")
        Assert.Equal("اختر المورد أولاً.", screen.ValidateInvoice())
        screen.ApplySelectedSupplier(supplier.Item2.ToString(), supplier.Item1, "", "", "")
        Assert.Contains("صلاحية", screen.ValidateInvoice())
        ' Column8 holds the expiry as month/year.
        screen.DataGridView1.Rows(0).Cells("Column8").Value = "07/2031"
        Assert.Equal("", screen.ValidateInvoice())
        ' One day further back than the allowed back-date limit.
        screen.dtpDate.Value = Date.Today.AddDays(-(AppRuntimeSettings.GetPurchaseMaxBackDateDays() + 1))
        Assert.Contains("أقدم", screen.ValidateInvoice())

        Dim product = NewProduct(10D, 15D, 1D)
        Dim invoiceNo = Unique("INV")
        SavePurchase(OpenMainMenu(), supplier, product, "1", "10", "0", invoiceNo)
        Dim again = OpenPurchaseScreen(OpenMainMenu())
        again.ApplySelectedSupplier(supplier.Item2.ToString(), supplier.Item1, "", "", "")
        again.AddProductRow(product.Item2.ToString(), product.Item1, "", "", 10, -1D, -1D, -1D, 1D, 1, "", 0D, -1D)
        again.txtInvoiceNo.Text = invoiceNo
        ' Same number, same supplier, already saved: refused.
        Assert.Contains("مسجل من قبل", again.ValidateInvoice())
    End Sub

    ' As the platform receiving path fills it: a new invoice, card prices for -1, the platform price.
    <Fact>
    Public Sub PlatformReceiptStartsANewInvoiceAtThePlatformPrice()
        Dim product = NewProduct(50D, 80D, 10D)
        Scalar("UPDATE dbo.Product SET Discount=5 WHERE PID=@p0", product.Item2)
        Dim screen = OpenPurchaseScreen(OpenMainMenu())
        ' The -1 price arguments take the product card's prices.
        screen.AddProductRow(product.Item2.ToString(), product.Item1, "", "", 50, -1D, -1D, -1D, 1D, 1, "", 0D, -1D)
        ' With True, the manager returns the screen already open and empties it, instead of
        ' opening a new one.
        Assert.Same(screen, PurchaseEntryManager.CreateAndShowPurchaseEntry("admin", "Admin", True))
        Assert.Equal(0, screen.DataGridView1.Rows.Count)
        ' Cost 47.5 for 4 boxes plus 1 bonus, with the expiry given as year-month-day. The base
        ' quantity is (4 + 1) × 10 = 50. The price becomes the platform's 46, selling price 80 and
        ' discount 5 come from the card, and the expiry shows as 03/2031.
        screen.AddProductRow(product.Item2.ToString(), product.Item1, "", "", 47.5, -1D, -1D, -1D, 4D, 1, "2031-03-31", 1D, -1D)
        screen.ApplyPlatformPurchasePrice(product.Item2, 46D)
        Dim line = screen.ReadLine(screen.DataGridView1.Rows(0))
        Assert.Equal(46D, line.Price)
        Assert.Equal(80D, line.SellingPrice)
        Assert.Equal(5D, line.DiscountPer)
        Assert.Equal("03/2031", line.ExpiryText)
        Assert.Equal(50D, line.BaseQty)
    End Sub

    <Fact>
    Public Sub SameProductUnitAndExpiryAddUpInOneLine()
        Dim product = NewProduct(10D, 15D, 4D)
        Dim screen = OpenPurchaseScreen(OpenMainMenu())
        ' 2 boxes plus 1 bonus, then 3 boxes, both with an expiry written "05/2030" and "5/2030".
        ' They merge into one line of 6 boxes × 4 = 24 units.
        screen.AddProductRow(product.Item2.ToString(), product.Item1, "", "", 10, -1D, -1D, -1D, 2D, 1, "05/2030", 1D, -1D)
        screen.AddProductRow(product.Item2.ToString(), product.Item1, "", "", 10, -1D, -1D, -1D, 3D, 1, "5/2030", 0D, -1D)
        Assert.Equal(1, screen.DataGridView1.Rows.Count)
        Assert.Equal(24D, screen.ReadLine(screen.DataGridView1.Rows(0)).BaseQty)
        screen.AddProductRow(product.Item2.ToString(), product.Item1, "", "", 10, -1D, -1D, -1D, 1D, 1, "06/2030", 0D, -1D)
        ' The same expiry bought in unit 1 and in unit 3 makes two more lines.
        screen.AddProductRow(product.Item2.ToString(), product.Item1, "", "", 10, -1D, -1D, -1D, 1D, 3, "06/2030", 0D, -1D)
        Assert.Equal(3, screen.DataGridView1.Rows.Count)
        ' The small unit is priced at a quarter of the box.
        Assert.Equal(2.5D, screen.ReadLine(screen.DataGridView1.Rows(2)).Price)
    End Sub

    <Fact>
    Public Sub ProductCardTakesThePurchasePricesOnlyWhenTheSettingSaysSo()
        Dim supplier = NewSupplier()
        Dim product = NewProduct(50D, 80D, 10D)
        ' Bought at 55 under mode 2, the card's cost stays 50.
        SavePurchase(OpenMainMenu(), supplier, product, "1", "55", "0")
        Assert.Equal(50D, CDec(Scalar("SELECT CostPrice FROM dbo.Product WHERE PID=@p0", product.Item2)))
        AppRuntimeSettings.SetSettingValue("Purchase", "ProductCardUpdateMode", "3")
        Try
            SavePurchase(OpenMainMenu(), supplier, product, "1", "60", "0")
        Finally
            ' Reset in Finally because the setting outlives this test even if the save fails.
            AppRuntimeSettings.SetSettingValue("Purchase", "ProductCardUpdateMode", "2")
        End Try
        Assert.Equal(60D, CDec(Scalar("SELECT CostPrice FROM dbo.Product WHERE PID=@p0", product.Item2)))
        ' The price change log records the cost going from 50 to 60.
        Dim log = Row("SELECT * FROM dbo.ProductPriceChangeLog WHERE ProductID=@p0", product.Item2)
        Assert.Equal(50D, CDec(log("CostPriceBefore")))
        Assert.Equal(60D, CDec(log("CostPriceAfter")))
    End Sub

    <Fact>
    Public Sub PurchaseClosesTheShortageNotebookEntryItCovers()
        Dim supplier = NewSupplier()
        Dim product = NewProduct(20D, 30D, 10D)
        Assert.True(ShortageNotebookHelper.EnsureShortageNotebookSchema(_db.ConnectionString))
        ' An open shortage entry asking for 2 of the product.
        Scalar("INSERT INTO dbo.ShortageNotebook (ProductID, ProductCode, ProductName, ReasonManual, RequestedQty) VALUES (@p0, @p1, N'صنف', 1, 2)", product.Item2, product.Item1)
        ' Buying 2 boxes closes that entry with 2 recorded as received.
        SavePurchase(OpenMainMenu(), supplier, product, "2", "20", "0")
        Dim entry = Row("SELECT * FROM dbo.ShortageNotebook WHERE ProductID=@p0", product.Item2)
        Assert.True(CBool(entry("IsClosed")))
        Assert.Equal(2D, CDec(entry("ReceivedQty")))
    End Sub

    <Fact>
    Public Sub DeletingASupplierWithPurchasesStopsItInstead()
        Dim used = NewSupplier()
        SavePurchase(OpenMainMenu(), used, NewProduct(5D, 8D, 1D), "1", "5", "0")
        Dim unused = NewSupplier()
        ' This returns True for the supplier with a purchase too, but that supplier is only
        ' stopped, and the message names its purchase invoices.
        Assert.True(SupplierStatusHelper.TryDeleteSupplierWithChecks(Nothing, _db.ConnectionString, used.Item2, used.Item1, "", "admin"))
        Assert.Contains("فواتير مشتريات", Said())
        ' The supplier with no purchases is marked deleted.
        Assert.True(SupplierStatusHelper.TryDeleteSupplierWithChecks(Nothing, _db.ConnectionString, unused.Item2, unused.Item1, "", "admin"))
        Dim usedRow = Row("SELECT IsStopped, IsDeleted FROM dbo.Supplier WHERE ID=@p0", used.Item2)
        Assert.True(CBool(usedRow("IsStopped")))
        Assert.False(CBool(usedRow("IsDeleted")))
        Assert.True(CBool(Scalar("SELECT IsDeleted FROM dbo.Supplier WHERE ID=@p0", unused.Item2)))
    End Sub

    <Fact>
    Public Sub SupplierCardRefusesARepeatedCodeAndRenamesTheLedger()
        Dim supplier = NewSupplier(100D)
        Using card As New frmSupplier()
            card.Reset()
            card.txtSupplierID.Text = supplier.Item1
            card.txtSupplierName.Text = "آخر"
            ' A repeated code returns 0 and the message says the code is in use.
            Assert.Equal(0, card.SaveNewSupplier())
            Assert.Contains("مستخدم", Said())
            ' The update path: txtID carries the id, txtSupName the name the supplier was saved
            ' under, and txtSupplierName the new name. The ledger's opening-balance entry then
            ' takes the new name.
            card.txtID.Text = supplier.Item2.ToString()
            card.txtSupName.Text = "مورد " & supplier.Item1
            card.txtSupplierName.Text = "اسم جديد " & supplier.Item1
            Assert.True(card.UpdateSupplier())
        End Using
        Assert.Equal("اسم جديد " & supplier.Item1, CStr(Scalar("SELECT Name FROM dbo.SupplierLedgerBook WHERE PartyID=@p0 AND Label=N'الرصيد الافتتاحي'", supplier.Item1)).Trim())
    End Sub

    <Fact>
    Public Sub PaymentNeedsASupplierAndAPositiveAmount()
        Using payment As New frmPayment()
            payment.Reset()
            ' On an empty screen the supplier is checked first; an amount of 0 is then refused.
            Assert.Equal("اختر المورد أولاً.", payment.ValidatePayment())
            payment.txtSup_ID.Text = "1"
            payment.txtAmount.Text = "0"
            Assert.Equal("اكتب مبلغًا أكبر من صفر.", payment.ValidatePayment())
        End Using
    End Sub
#End Region
End Class

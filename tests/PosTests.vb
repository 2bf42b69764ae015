Imports System.Data.SqlClient
Imports Sales_and_Inventory_System

' Sales invoice, sales return, quotation and service billing, on the SQL Server stand-in.
' The database is created the way the program creates a client database; the tests then save
' through the screens' own save steps, which sit behind the licence check (a sale through the
' save button is refused on this machine, as the first test shows).
Public Class PosFixture
    Implements IDisposable

    ''' <summary>
    ''' Connection string of the test database. The helpers below read it, and the screens get it
    ''' through the runtime settings set in the constructor.
    ''' </summary>
    Public ReadOnly Cs As String
    Public ReadOnly WarehouseId As Integer
    ''' <summary>
    ''' This field initializer runs before the constructor replaces the setting, so it holds the
    ''' machine's own connection string. Dispose puts that string back after the last test of the
    ''' class.
    ''' </summary>
    Private ReadOnly _savedConnection As String = AppRuntimeSettings.GetSettingValue("Database", "ConnectionString", "")

    Public Sub New()
        ' The server part has no catalog, so the setup helper can create the database by name. The
        ' port comes from an environment variable and is not checked here.
        Dim server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";User ID=sa;Password=x;"
        Cs = server & "Initial Catalog=PosTests"
        ' This is set before the database is prepared, because the screens and helpers used later
        ' take their connection from this setting rather than from the fixture.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", Cs)
        Dim dbCs = "", created As Boolean, err = ""
        ' Any message box raised during setup is answered rather than waiting for a user. A False
        ' return throws with the helper's error text, so no test runs against a database that
        ' failed to set up.
        Using New MessageBoxAnswers()
            If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, dbCs, created, err, "PosTests") Then Throw New InvalidOperationException(err)
        End Using
        frmPOS.WarmUpRuntimeSchema(Cs)
        ' .Value throws if no default sale warehouse comes back. The opening balances go into this
        ' warehouse, and every stock figure the tests read comes from it.
        WarehouseId = WarehouseHelper.GetDefaultWarehouseId(Cs, WarehouseHelper.WarehouseDefaultRoleSale, True).Value
        ' A box of 10 strips (price 50, cost 30, strip extra 1) with 20 boxes in stock, a plain
        ' item at 10 with 50 in stock, a salesman on 5% and a credit customer with a phone.
        Exec("INSERT dbo.Product(PID,ProductCode,ProductName,Barcode,CostPrice,SellingPrice,Discount,VAT,OpeningStock,ReorderPoint,SubCategoryID,Description) VALUES
 (101,N'BOX1',N'Amoxil 500',N'6220001',30,50,20,0,0,0,1,N''),(102,N'TAB1',N'Panadol',N'6220002',6,10,0,14,0,0,1,N'')")
        Exec("UPDATE dbo.Product SET LargeUnitName=N'علبة', MediumUnitName=N'شريط', SmallUnitName=N'شريط', LargeUnitQty=1, MediumUnitQty=10, SmallUnitQty=10, MediumUnitSaleExtra=1, SmallUnitSaleExtra=1, MaxSaleDiscountPercent=15 WHERE PID=101;
INSERT dbo.Salesman(SM_ID,Salesman_ID,Name,CommissionPer,Address,City,ContactNo,EmailID,Remarks,State,ZipCode) VALUES(7,N'S7',N'Karim',5,N'',N'',N'',N'',N'',N'',N'');
INSERT dbo.Customer(ID,CustomerID,Name,Gender,Address,City,State,ZipCode,ContactNo,EmailID,Remarks,CustomerType,PaymentMethodCode) VALUES(50,N'C50',N'Mona Ali',N'',N'',N'',N'',N'',N'01001234567',N'',N'',N'Regular',4);")
        ' Opening balances are in small units: 200 for product 101 (20 boxes of 10 strips) and 50
        ' for product 102. Both are dated a day back.
        For Each product In {({101, 200D}), ({102, 50D})}
            StockMovementHelper.ApplyStockChange(Cs, StockMovementHelper.UnifiedStockChangeType.OpeningBalance, CInt(product(0)), product(1), Date.Now.AddDays(-1), "", "", Nothing, "", "", "OB", Nothing, WarehouseId)
        Next
    End Sub

    Public Sub Exec(sql As String)
        TestSql.Exec(Cs, sql)
    End Sub

    Public Function Scalar(sql As String) As Object
        Return TestSql.Scalar(Cs, sql)
    End Function

    ''' <summary>
    ''' Balance of one product in the fixture's warehouse. The database is shared across tests, and
    ''' earlier tests move stock, so each test reads this before and after its action and compares
    ''' the difference.
    ''' </summary>
    Public Function Stock(productId As Integer) As Decimal
        Return StockMovementHelper.GetStockBalance(Cs, productId, Nothing, WarehouseId)
    End Function

    ''' <summary>A sales screen as the menu opens it for the admin user.</summary>
    Public Function OpenSale() As frmPOS
        ' The screen is built the way the menu would for the admin user. Only the two user labels
        ' are filled in.
        Dim sale As New frmPOS()
        sale.lblUser.Text = "admin"
        sale.lblUserType.Text = "Admin"
        ' Showing the form and pumping messages once lets the form's load handlers run before any
        ' line is added.
        sale.Show()
        Application.DoEvents()
        Return sale
    End Function

    ''' <summary>
    ''' Runs once, after every test of the class. Only the connection setting is restored; the test
    ''' database and its rows stay.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", _savedConnection)
    End Sub
End Class

''' <summary>
''' xUnit hands one PosFixture to every test here, so invoices, returns and stock movements from all
''' tests pile up in the same database.
''' </summary>
Public Class PosTests
    Implements IClassFixture(Of PosFixture)

    Private ReadOnly _fx As PosFixture

    Public Sub New(fx As PosFixture)
        _fx = fx
    End Sub

    ''' <summary>Two strips of the box item (price from the card plus the strip extra) and one panadol.</summary>
    Private Function SaleWithLines(sale As frmPOS) As frmPOS
        sale.AddSelectedSaleProductToGrid(101, "BOX1", "Amoxil 500", "6220001", 30D, 50D, 0D, "", 2D, 2, "")
        sale.AddSelectedSaleProductToGrid(102, "TAB1", "Panadol", "6220002", 6D, 10D, 0D, "", 1D, 1, "")
        Return sale
    End Function

    <Fact>
    Public Sub SaveButton_RefusedByTheLicenceWritesNoSale()
        Using answers As New MessageBoxAnswers(), sale = SaleWithLines(_fx.OpenSale())
            ' Counting invoice headers before and after the click proves the refusal wrote
            ' nothing, whatever rows earlier tests left behind.
            Dim before = Convert.ToInt32(_fx.Scalar("SELECT COUNT(*) FROM dbo.InvoiceInfo"))
            sale.btnSave.PerformClick()
            Assert.Equal(before, Convert.ToInt32(_fx.Scalar("SELECT COUNT(*) FROM dbo.InvoiceInfo")))
            ' The refusal is only visible through the captured message box texts, one of which
            ' must contain the activation word.
            Assert.Contains(answers.Texts, Function(t) t.Contains("تفعيل"))
        End Using
    End Sub

    <Fact>
    Public Sub Sale_CompletedInvoiceMovesStockLedgerAndPayment()
        Using sale = SaleWithLines(_fx.OpenSale())
            ' Stock is read before saving, so the checks below are differences from this point.
            Dim boxStock = _fx.Stock(101), tabStock = _fx.Stock(102)
            ' A strip is a tenth of the box price (5) plus the strip extra (1); panadol carries 14% VAT.
            Assert.Equal("6.00", CDec(sale.DataGridView1.Rows(0).Cells("colPrice").Value).ToString("0.00"))
            ' Two strips at 6 make 12. One unit of 102 at 10 plus 14% VAT makes 11.40. Together
            ' they give the 23.40 net.
            Assert.Equal("23.40", sale.txtNetTotal.Text)
            ' Saving goes through the screen's own save step, not the button, so the licence
            ' refusal shown in the first test is not reached. The first argument True gives a
            ' completed invoice, status 1, as the next assertion shows. The suspended test passes
            ' False.
            Dim id = sale.PersistInvoice(True, False, sale.BuildPaymentParts(1, False), 1, "admin")
            ' The query joins status, grand total, amount paid and balance into one text. A full
            ' payment with method 1 must therefore leave a balance of 0.00.
            Assert.Equal("1|23.40|23.40|0.00", Convert.ToString(_fx.Scalar("SELECT CAST(InvoiceStatus AS nvarchar(5))+N'|'+CAST(CAST(GrandTotal AS decimal(18,2)) AS nvarchar(20))+N'|'+CAST(CAST(TotalPaid AS decimal(18,2)) AS nvarchar(20))+N'|'+CAST(CAST(Balance AS decimal(18,2)) AS nvarchar(20)) FROM dbo.InvoiceInfo WHERE Inv_ID=" & id)))
            ' Two strips are 2 of the 10 small units in a box; stock is kept in small units.
            Assert.Equal(boxStock - 2D, _fx.Stock(101))
            Assert.Equal(tabStock - 1D, _fx.Stock(102))
            ' The ledger row is found by the invoice number the screen shows after saving. RTRIM
            ' is applied to the stored number so padding does not stop the match.
            Assert.Equal(23.4D, Convert.ToDecimal(_fx.Scalar("SELECT Debit FROM dbo.LedgerBook WHERE RTRIM(LedgerNo)=N'" & sale.txtInvoiceNo.Text & "'")))
            ' The payment part built for method 1 is stored with payment method code 1.
            Assert.Equal(1, Convert.ToInt32(_fx.Scalar("SELECT PaymentMethodCode FROM dbo.Invoice_Payment WHERE InvoiceID=" & id)))
            ' BaseQty of 2 for the box item means the stored line quantity is in strips, the same
            ' unit the stock is kept in.
            Assert.Equal(2D, Convert.ToDecimal(_fx.Scalar("SELECT BaseQty FROM dbo.Invoice_Product WHERE InvoiceID=" & id & " AND ProductID=101")))
        End Using
    End Sub

    <Fact>
    Public Sub Suspended_DirectEditsRecheckTheRevisionAndMoveReservedStock()
        Dim id As Integer, revision As Long
        Using sale = SaleWithLines(_fx.OpenSale())
            ' Passing False saves the invoice suspended, which shows as status 0 below. The screen
            ' is then disposed, so each later edit goes through a fresh screen that holds only the
            ' invoice id.
            id = sale.PersistInvoice(False, False, sale.BuildPaymentParts(1, False), 1, "admin")
        End Using
        Assert.Equal(0, Convert.ToInt32(_fx.Scalar("SELECT InvoiceStatus FROM dbo.InvoiceInfo WHERE Inv_ID=" & id)))
        ' The revision read here is the one the first direct edit must match.
        revision = Convert.ToInt64(_fx.Scalar("SELECT EditRevision FROM dbo.InvoiceInfo WHERE Inv_ID=" & id))
        Dim tabStock = _fx.Stock(102)
        Using editor As New frmPOS()
            editor.SetSuspendedInvoiceLineQtyDirectly(id, revision, Nothing, "admin", "Admin", "", 1, 102, 4D)
        End Using
        Assert.Equal(tabStock - 3D, _fx.Stock(102))
        ' That edit gave the invoice a new revision: an edit from the older copy is refused.
        Using editor As New frmPOS()
            ' The same old revision is passed again after the first edit changed it, so this call
            ' must throw.
            Assert.Throws(Of InvoiceRevisionConflictException)(Sub() editor.SetSuspendedInvoiceLineQtyDirectly(id, revision, Nothing, "admin", "Admin", "", 1, 102, 5D))
        End Using
        ' The second line is panadol; a call naming another product there is refused unchanged.
        Using editor As New frmPOS()
            Assert.ThrowsAny(Of InvalidOperationException)(Sub() editor.RemoveSuspendedInvoiceLineDirectly(id, Nothing, Nothing, "admin", "Admin", "", 1, 101))
        End Using
        Assert.Equal(tabStock - 3D, _fx.Stock(102))
        Using answers As New MessageBoxAnswers(), finalizer As New frmPOS()
            ' With message boxes answered, finalizing returns False. The status check below shows
            ' the invoice is still suspended.
            Assert.False(finalizer.FinalizeSuspendedInvoiceDirectly(id, Nothing, "admin", "Admin", "", Nothing, 0, 0, "", "", False, True))
        End Using
        Assert.Equal(0, Convert.ToInt32(_fx.Scalar("SELECT InvoiceStatus FROM dbo.InvoiceInfo WHERE Inv_ID=" & id)))
    End Sub

    <Fact>
    Public Sub SalesReturn_TakesBackStockOnceAndRefusesMore()
        Dim invoiceNo As String
        Using sale = SaleWithLines(_fx.OpenSale())
            sale.PersistInvoice(True, False, sale.BuildPaymentParts(1, False), 1, "admin")
            ' The invoice number is kept from the screen because the return screen loads an
            ' invoice by number, not by id.
            invoiceNo = sale.txtInvoiceNo.Text
        End Using
        Dim tabStock = _fx.Stock(102)
        Using answers As New MessageBoxAnswers(), ret As New frmSalesReturn()
            ret.Show()
            Application.DoEvents()
            ' The first refund account in the list is chosen.
            ret.cmbRefundAccount.SelectedIndex = 0
            Assert.True(ret.LoadInvoice(invoiceNo))
            ' Row 1 is product 102. Returning 1 unit gives back 10 plus 14% VAT, the 11.40 grand
            ' total checked below, and puts one unit back in stock.
            ret.dgw.Rows(1).Cells("colReturnQty").Value = 1D
            Dim returnId = ret.PersistReturn("admin")
            Assert.Equal(tabStock + 1D, _fx.Stock(102))
            Assert.Equal(11.4D, Convert.ToDecimal(_fx.Scalar("SELECT GrandTotal FROM dbo.SalesReturn WHERE SR_ID=" & returnId)))
            ' Reloading reads the invoice again. The one unit of that line is now returned, so its
            ' remaining quantity shows 0.
            Assert.True(ret.LoadInvoice(invoiceNo))
            Assert.Equal(0D, CDec(ret.dgw.Rows(1).Cells("colRemaining").Value))
            ' The grid's remaining cell is forced back to 1, past what the screen would allow. The
            ' save must still throw and stock must stay at +1, so the refusal does not depend on
            ' that cell.
            ret.dgw.Rows(1).Cells("colRemaining").Value = 1D
            ret.dgw.Rows(1).Cells("colReturnQty").Value = 1D
            Assert.ThrowsAny(Of InvalidOperationException)(Sub() ret.PersistReturn("admin"))
            Assert.Equal(tabStock + 1D, _fx.Stock(102))
        End Using
    End Sub

    <Fact>
    Public Sub Quotation_SavedLinesComeBack()
        Using quotation As New frmQuotation()
            quotation.Show()
            Application.DoEvents()
            ' The quantity is typed before the product is added; the saved line comes back with
            ' quantity 3.
            quotation.txtQty.Text = "3"
            quotation.AddSelectedQuotationProduct(102, "TAB1", "Panadol", 10D, 10D, 0D)
            Dim id = quotation.PersistQuotation()
            ' Reset clears the screen, so the total and the line checked below can only come from
            ' LoadQuotation reading the saved rows.
            quotation.Reset()
            quotation.LoadQuotation(id)
            ' Three units at 10 make 30. The grand total of 27 is that amount less a tenth.
            Assert.Equal("27.00", quotation.txtGrandTotal.Text)
            Assert.Equal(3, CInt(quotation.dgwItems.Rows(0).Cells("colQty").Value))
        End Using
    End Sub

    <Fact>
    Public Sub ServiceBill_SavesThePartsAndTakesThemFromStock()
        ' The service row is inserted directly, with a charges quote of 100, an advance deposit of
        ' 40 and the fixture's customer 50.
        _fx.Exec("INSERT dbo.Service(S_ID,ServiceCode,CustomerID,ServiceType,ServiceCreationDate,ItemDescription,ProblemDescription,ChargesQuote,AdvanceDeposit,EstimatedRepairDate,Remarks,Status) VALUES(1,N'SV1',50,N'',GETDATE(),N'Glucometer',N'No power',100,40,GETDATE(),N'',N'Open')")
        Dim tabStock = _fx.Stock(102)
        Using bill As New frmServiceBilling()
            bill.Show()
            Application.DoEvents()
            Assert.True(bill.LoadService("SV1"))
            bill.txtProductID.Text = "102" : bill.txtProductCode.Text = "TAB1" : bill.txtProductName.Text = "Panadol"
            bill.txtSellingPrice.Text = "10" : bill.txtCostPrice.Text = "6" : bill.txtVAT.Text = "0" : bill.txtQty.Text = "2"
            ' Two parts at 10 with no VAT add 20 to the bill and should take 2 from stock.
            bill.btnAdd.PerformClick()
            bill.txtServiceTaxPer.Text = "10"
            Dim id = bill.PersistServiceBill("admin")
            ' The 100 quote, plus 10% service tax on the quote (10), plus 20 of parts gives 130.
            ' If the tax were also taken on the parts the total would be 132.
            Assert.Equal(130D, Convert.ToDecimal(_fx.Scalar("SELECT GrandTotal FROM dbo.InvoiceInfo1 WHERE Inv_ID=" & id)))
            ' The balance is the grand total less the advance deposit: 130 - 40 = 90.
            Assert.Equal(90D, Convert.ToDecimal(_fx.Scalar("SELECT Balance FROM dbo.InvoiceInfo1 WHERE Inv_ID=" & id)))
            Assert.Equal(tabStock - 2D, _fx.Stock(102))
        End Using
    End Sub

    <Fact>
    Public Sub Entry_DiscountAboveTheProductLimitIsRefused()
        Using answers As New MessageBoxAnswers(), sale = _fx.OpenSale()
            ' The card allows 15% at most; the purchase discount of 20 leaves that limit in force.
            sale.LoadSelectedSaleProduct(101, "BOX1", "Amoxil 500", "6220001", 30D, 50D, 0D, "")
            sale.txtDiscountPer.Text = "20"
            ' 20% is over the card's MaxSaleDiscountPercent of 15, so it is refused with a message
            ' about the discount percent. 15% sits exactly at the limit, is accepted, and leaves
            ' one line.
            Assert.False(sale.AddEntryLine())
            sale.txtDiscountPer.Text = "15"
            Assert.True(sale.AddEntryLine())
            Assert.Contains(answers.Texts, Function(t) t.Contains("نسبة الخصم"))
            Assert.Equal(1, sale.DataGridView1.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub CashCustomer_CannotBuyOnCredit()
        Using answers As New MessageBoxAnswers(), sale = SaleWithLines(_fx.OpenSale())
            ' Code 4 is the credit method, per the mode-text test below. No customer is picked on
            ' this screen, so the save button refuses and its message mentions credit.
            sale.SetSelectedPaymentMethodCode(4)
            Dim before = Convert.ToInt32(_fx.Scalar("SELECT COUNT(*) FROM dbo.InvoiceInfo"))
            sale.btnSave.PerformClick()
            Assert.Equal(before, Convert.ToInt32(_fx.Scalar("SELECT COUNT(*) FROM dbo.InvoiceInfo")))
            Assert.Contains(answers.Texts, Function(t) t.Contains("آجل"))
        End Using
    End Sub

    <Fact>
    Public Sub WhatsAppOrder_SaveIsRefusedOnceAnotherPcHoldsIt_ClosingReleasesIt()
        ' The order and claim tables are made sure of before the order rows below are inserted.
        WhatsAppOrderInbox.EnsureWhatsAppOrderSchema(_fx.Cs)
        WhatsAppOrderClaimHelper.EnsureClaimSchema(_fx.Cs)
        _fx.Exec("INSERT dbo.WhatsAppOrder(LammaOrderId,Phone,ContactName,Fulfillment,Status) VALUES(N'L-POS1',N'01001234567',N'Mona',N'pickup',0)")
        Dim id = Convert.ToInt32(_fx.Scalar("SELECT ID FROM dbo.WhatsAppOrder WHERE LammaOrderId=N'L-POS1'"))
        ' One order line for 2 units of product 102.
        _fx.Exec("INSERT dbo.WhatsAppOrderLine(OrderID,ProductID,ProductName,Qty,BaseQty,AvailableAtReceive) VALUES(" & id & ",102,N'Panadol',2,2,1)")
        Using answers As New MessageBoxAnswers(), sale = _fx.OpenSale()
            ' Loading the draft claims the order for this machine. The update that follows writes
            ' another PC's name into OpenedOnPC, as if the claim had passed to another PC.
            Assert.True(sale.LoadWhatsAppOrderDraft(id))
            ' The claim ran out and another PC took the order: this invoice may not be saved.
            _fx.Exec("UPDATE dbo.WhatsAppOrder SET OpenedOnPC=N'OTHER-PC' WHERE ID=" & id)
            Dim before = Convert.ToInt32(_fx.Scalar("SELECT COUNT(*) FROM dbo.InvoiceInfo"))
            ' The holder is checked when saving, not only when loading, so no invoice is written
            ' and the message says another device holds the order.
            sale.btnSave.PerformClick()
            Assert.Equal(before, Convert.ToInt32(_fx.Scalar("SELECT COUNT(*) FROM dbo.InvoiceInfo")))
            Assert.Contains(answers.Texts, Function(t) t.Contains("جهاز تاني"))
            ' Held by this PC again, closing the unsaved invoice hands the order back at once.
            _fx.Exec("UPDATE dbo.WhatsAppOrder SET OpenedOnPC=N'" & Environment.MachineName & "' WHERE ID=" & id)
            sale.Close()
        End Using
        ' After closing, Status is back to 0 and OpenedOnPC is empty; a NULL is read as an empty
        ' string.
        Assert.Equal("0|", Convert.ToString(_fx.Scalar("SELECT CAST(Status AS nvarchar(5))+N'|'+ISNULL(OpenedOnPC,N'') FROM dbo.WhatsAppOrder WHERE ID=" & id)))
    End Sub

    Private Shared Sub AddLine(sale As frmPOS, productId As Integer, price As Decimal, qty As Decimal, discountPer As Decimal, vatPer As Decimal)
        ' Amount, discount and VAT are each rounded to 2 places in turn. For example, price 10,
        ' quantity 3 and 10% discount give 30, 3, 0 and a line total of 27.
        Dim amount = Math.Round(price * qty, 2)
        Dim discount = Math.Round(amount * discountPer / 100D, 2)
        Dim vat = Math.Round((amount - discount) * vatPer / 100D, 2)
        ' The line is loaded the way a saved invoice line would be, with figures computed here, so
        ' RefreshInvoiceTotals adds up these values.
        sale.LoadSavedSalesInvoiceLine("P" & productId, "Item " & productId, "", 1D, price, 0D, qty, amount, discountPer, discount, vatPer, vat, amount - discount + vat, productId, "", "علبة", 1D, price, 1)
    End Sub

    <Fact>
    Public Sub Totals_InvoiceDiscountAndChargesGiveTheNet_CreditKeepsTheDownPayment()
        ' The screen is never shown; a bare instance is enough for totals.
        Using sale As New frmPOS()
            AddLine(sale, 1, 10D, 3D, 10D, 0D)      ' 30 less 3 = 27
            AddLine(sale, 2, 20D, 1D, 0D, 14D)      ' 20 plus 2.80 = 22.80
            sale.txtInvoiceDiscountPer.Text = "10"
            sale.txtExtraCharges.Text = "5"
            ' 27 + 22.80 gives the 49.80 grand total. The 10% invoice discount is 4.98, and the 5
            ' in charges then gives a net of 49.82. The payment field takes that net by default.
            sale.RefreshInvoiceTotals()
            Assert.Equal("49.80", sale.txtGrandTotal.Text)
            Assert.Equal("4.98", sale.txtInvoiceDiscountAmount.Text)
            Assert.Equal("49.82", sale.txtNetTotal.Text)
            Assert.Equal("49.82", sale.txtTotalPayment.Text)
            ' On credit the payment is whatever is typed: 49.82 - 30 leaves 19.82 due.
            sale.SetSelectedPaymentMethodCode(4)
            sale.txtTotalPayment.Text = "30"
            sale.RefreshInvoiceTotals()
            Assert.Equal("19.82", sale.txtPaymentDue.Text)
            ' The credit sale yields a single payment part, a cash part (code 1) for the 30 down
            ' payment, with no part for the credit itself.
            Dim cash = Assert.Single(sale.BuildPaymentParts(4, interactive:=False))
            Assert.Equal(1, cash.PaymentMethodCode)
            Assert.Equal(30D, cash.Amount)
        End Using
    End Sub

    <Fact>
    Public Sub PaymentMethod_StoredModeTextsSelectTheirMethod()
        Using sale As New frmPOS()
            ' Stored payment mode texts and the method codes they must select. Codes 5 and 7 are
            ' not covered.
            For Each pair In {Tuple.Create("نقدا", 1), Tuple.Create("توصيل منزلى", 2), Tuple.Create("فيزا كارت", 3), Tuple.Create("أجل", 4), Tuple.Create("انستاباى", 6), Tuple.Create("مختلط", 8)}
                sale.ApplyPaymentMethodSelectionFromName(pair.Item1)
                Assert.Equal(pair.Item2, sale.SelectedPaymentMethodCode())
            Next
        End Using
    End Sub

End Class

Imports System.Data.SqlClient
Imports System.Reflection
Imports Sales_and_Inventory_System

' Sales, purchase and stock reports on the SQL Server stand-in. The fixture makes a
' database through the program's first-run setup and puts in today's documents through the
' program's own save steps: two purchases from the purchase screen, three sales (cash with a
' salesman, credit, suspended) saved by the sales screen behind the licence check, a return of
' one panadol and an operating expense. Each report is opened from its main-menu item.
Public Class ReportsFixture
    Implements IDisposable

    ''' <summary>
    ''' Read back from ModCS.cs after the setting changes, so the helper queries below go through
    ''' the same connection the screens use.
    ''' </summary>
    Public ReadOnly Cs As String
    Public ReadOnly Menu As frmMainMenu
    ''' <summary>
    ''' Invoice numbers are taken from the sales screen after each save. The records test looks up
    ''' the return's row by CashInvoiceNo.
    ''' </summary>
    Public ReadOnly CashInvoiceNo As String, CreditInvoiceNo As String, SuspendedInvoiceId As Integer
    Public ReturnId As Integer
    Private ReadOnly _savedConnection As String

    Public Sub New()
        Dim server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";User ID=sa;Password=x;"
        Dim created As Boolean, err = "", dbCs = ""
        Using answers As New MessageBoxAnswers()
            ' A False result throws with the error text the setup returned, which fails every test
            ' of the class before any document exists.
            If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, dbCs, created, err, "ReportsTests") Then Throw New InvalidOperationException(err)
        End Using
        _savedConnection = AppRuntimeSettings.GetSettingValue("Database", "ConnectionString", "")
        ' The previous value is captured one line earlier and put back in Dispose.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", dbCs)
        Cs = ModCS.cs
        frmPOS.WarmUpRuntimeSchema(Cs)
        ' Set before both purchases run. The price-change test expects the VTC purchase at 21 to
        ' have moved that card's cost from 20.
        AppRuntimeSettings.SetSettingValue("Purchase", "ProductCardUpdateMode", "3")
        ' All three products start with zero stock, at costs 30, 6 and 20 and prices 50, 10 and
        ' 25, so every stock figure and total in the reports comes from the documents saved below.
        ' The salesman's commission is 5. The customer's payment method is 4, which the credit
        ' sale also selects.
        Exec("INSERT dbo.Product(PID,ProductCode,ProductName,Barcode,CostPrice,SellingPrice,Discount,VAT,OpeningStock,ReorderPoint,SubCategoryID,Description,SmallUnitQty,DefaultPurchaseUnit,product_has_expire) VALUES
 (101,N'AMX',N'Amoxil',N'6220101',30,50,0,0,0,0,1,N'',1,N'Large',0),(102,N'PAN',N'Panadol',N'6220102',6,10,0,0,0,0,1,N'',1,N'Large',0),(103,N'VTC',N'Vitamin C',N'6220103',20,25,0,0,0,0,1,N'',1,N'Large',0);
INSERT dbo.Salesman(SM_ID,Salesman_ID,Name,CommissionPer,Address,City,ContactNo,EmailID,Remarks,State,ZipCode) VALUES(7,N'S7',N'Karim',5,N'',N'',N'',N'',N'',N'',N'');
INSERT dbo.Customer(ID,CustomerID,Name,Gender,Address,City,State,ZipCode,ContactNo,EmailID,Remarks,CustomerType,PaymentMethodCode) VALUES(50,N'C50',N'Mona Ali',N'',N'',N'',N'',N'',N'',N'',N'',N'Regular',4);")
        Menu = New frmMainMenu()
        Menu.lblUser.Text = "admin"
        Menu.lblUserType.Text = "Admin"
        ' The menu is shown and its messages pumped once, so its items can open child screens.
        ' Both the fixture and every report test click these items.
        Menu.Show()
        Application.DoEvents()
        Using answers As New MessageBoxAnswers()
            ' Purchases: 10 Amoxil at 30 in cash (300); 50 Panadol at 6 and 10 Vitamin C at 21 on
            ' credit (510, 100 paid). Vitamin C's card cost moves from 20 to 21.
            Dim supplier = NewSupplier()
            ' Passing Nothing as the credit payment leaves the screen's default purchase type. The
            ' totals report is expected to list this 300 under the cash payment row.
            Purchase(supplier, "PINV-A", {Tuple.Create("AMX", "10", "30")}, Nothing)
            ' The credit invoice comes to 50 × 6 + 10 × 21 = 300 + 210 = 510. With 100 paid, 410
            ' stays due, as the purchase summary test checks.
            Purchase(supplier, "PINV-B", {Tuple.Create("PAN", "50", "6"), Tuple.Create("VTC", "10", "21")}, "100")
            ' Sales: cash by Karim (2 Amoxil + 3 Panadol = 130), credit to Mona (5 Panadol = 50),
            ' a suspended one (1 Panadol = 10).
            Using sale = OpenSale()
                ' Salesman 7 is set on this invoice only, and the next two sales clear the field.
                ' The salesman reports therefore see a single invoice for him plus its return.
                sale.txtSM_ID.Text = "7"
                Lines(sale, Tuple.Create(101, 2D), Tuple.Create(102, 3D))
                ' This sale costs 2 × 30 + 3 × 6 = 78. After the return of one PAN (cost 6), the
                ' cash cost becomes 72, the figure the totals test expects.
                sale.PersistInvoice(True, False, sale.BuildPaymentParts(1, False), 1, "admin")
                CashInvoiceNo = sale.txtInvoiceNo.Text
            End Using
            Using sale = OpenSale()
                Assert.True(sale.SelectCustomerByCode("C50"))
                sale.txtSM_ID.Text = ""
                Lines(sale, Tuple.Create(102, 5D))
                ' Payment method 4 with nothing paid makes this the credit sale.
                ' RefreshInvoiceTotals runs after the payment fields change and before the save.
                sale.SetSelectedPaymentMethodCode(4)
                sale.txtTotalPayment.Text = "0"
                sale.RefreshInvoiceTotals()
                sale.PersistInvoice(True, False, sale.BuildPaymentParts(4, False), 4, "admin")
                CreditInvoiceNo = sale.txtInvoiceNo.Text
            End Using
            Using sale = OpenSale()
                sale.txtSM_ID.Text = ""
                Lines(sale, Tuple.Create(102, 1D))
                ' The returned id is the only handle on the suspended invoice. The deletion below
                ' needs it.
                SuspendedInvoiceId = sale.PersistInvoice(False, False, sale.BuildPaymentParts(1, False), 1, "admin")
            End Using
            ' The suspended sale is deleted.
            Using cn As New SqlConnection(Cs)
                cn.Open()
                ' After this, the 1 PAN (10) is expected in no sales total. The
                ' suspended-deletions report still lists it, and the line audit still counts its
                ' line.
                InvoiceLifecycle.DeletePendingInvoice(cn, SuspendedInvoiceId, "admin")
            End Using
            ' One Panadol of the cash sale comes back (10).
            Using ret As New frmSalesReturn()
                ret.Show()
                Application.DoEvents()
                ret.cmbRefundAccount.SelectedIndex = 0
                Assert.True(ret.LoadInvoice(CashInvoiceNo))
                ' Only the PID 102 row gets a return quantity, so the return is worth 1 × 10 = 10
                ' and the AMX line stays untouched.
                ret.dgw.Rows.Cast(Of DataGridViewRow)().First(Function(r) CInt(r.Cells("colPID").Value) = 102).Cells("colReturnQty").Value = 1D
                ReturnId = ret.PersistReturn("admin")
            End Using
            ' 200 for electricity paid from a safe.
            Dim safeId = FinanceAccountHelper.SaveFinanceAccount(Cs, 0, FinanceAccountType.Safe, "SAFE-R", "خزنة التقارير", 1000D, True, "")
            Dim paid = FinanceMovementHelper.SaveFinanceMovement(Cs, New FinanceMovementSaveRequest With {
                .MovementDate = Date.Now, .OperationName = "صرف", .FromTypeKey = "SAFE", .FromEntityId = safeId, .FromEntityName = "خزنة التقارير",
                .ToTypeKey = "OTHER", .ToEntityCode = "كهرباء", .ToEntityName = "كهرباء", .Reason = "مصروف تشغيل", .Amount = 200D, .UserId = "admin"})
            ' On failure the assertion shows the helper's message.
            Assert.True(paid.Success, paid.Message)
        End Using
    End Sub

    ''' <summary>
    ''' Each click opens a new sales screen, and Last takes the newest, so no earlier sale screen is
    ''' reused.
    ''' </summary>
    Private Function OpenSale() As frmPOS
        Menu.POSToolStripMenuItem.PerformClick()
        Application.DoEvents()
        Return Application.OpenForms.OfType(Of frmPOS)().Last()
    End Function

    Private Sub Lines(sale As frmPOS, ParamArray items As Tuple(Of Integer, Decimal)())
        For Each item In items
            ' Code, name, barcode, cost and price are read from the product card, so each grid
            ' line matches the seeded prices. The discount passed is zero and the quantity is
            ' item.Item2.
            Dim p = Row("SELECT ProductCode, ProductName, Barcode, CostPrice, SellingPrice FROM dbo.Product WHERE PID=@p0", item.Item1)
            sale.AddSelectedSaleProductToGrid(item.Item1, CStr(p(0)), CStr(p(1)), CStr(p(2)), CDec(p(3)), CDec(p(4)), 0D, "", item.Item2, 1, "")
        Next
    End Sub

    ''' <summary>
    ''' Returns the supplier code paired with the id SaveNewSupplier gives back. Purchase needs both
    ''' to select the supplier.
    ''' </summary>
    Private Function NewSupplier() As Tuple(Of String, Integer)
        Using card As New frmSupplier()
            card.Reset()
            card.txtSupplierID.Text = "SUP1"
            card.txtSupplierName.Text = "مورد التقارير"
            card.txtContactNo.Text = "01000000000"
            card.txtOpeningBalance.Text = "0"
            card.cmbOpeningBalanceType.SelectedItem = "دائن"
            Return Tuple.Create("SUP1", card.SaveNewSupplier())
        End Using
    End Function

    Private Sub Purchase(supplier As Tuple(Of String, Integer), invoiceNo As String, lines As Tuple(Of String, String, String)(), creditPayment As String)
        Menu.PurchaseEntryToolStripMenuItem.PerformClick()
        ' The screen is fetched from PurchaseEntryManager after the click, and NewInvoice clears
        ' it before the lines go in.
        Dim screen = PurchaseEntryManager.GetActivePurchaseEntry()
        screen.NewInvoice()
        screen.ApplySelectedSupplier(supplier.Item2.ToString(), supplier.Item1, "مورد التقارير", "", "")
        ' Row i is the row AddProductByCode just created. The quantity goes to Column4 and the
        ' price to Column5, with bonus and discount zero, so each line totals quantity × price.
        For i = 0 To lines.Length - 1
            Assert.True(screen.AddProductByCode(lines(i).Item1))
            Dim line = screen.DataGridView1.Rows(i)
            line.Cells("Column4").Value = lines(i).Item2
            line.Cells("PurchaseBonusQty").Value = "0"
            line.Cells("Column5").Value = lines(i).Item3
            line.Cells("PurchaseDiscountPer").Value = "0"
        Next
        If creditPayment IsNot Nothing Then
            ' Only the credit invoice switches type and records a partial payment.
            screen.cmbPurchaseType.SelectedItem = frmPurchaseEntry.PurchaseTypeCredit
            screen.txtTotalPayment.Text = creditPayment
        End If
        ' The invoice number is typed last, after lines and payment. Tests find the purchases by
        ' these numbers.
        screen.txtInvoiceNo.Text = invoiceNo
        ' A positive result counts as a saved invoice.
        Assert.True(screen.SaveInvoice() > 0)
    End Sub

    Public Sub Exec(sql As String, ParamArray args As Object())
        TestSql.Exec(Cs, sql, args)
    End Sub

    Public Function Row(sql As String, ParamArray args As Object()) As DataRow
        Dim dt = TestSql.Rows(Cs, sql, args)
        ' Returns Nothing when the query finds no row, otherwise the first row only.
        Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The menu is disposed before the previous connection setting is restored.
        Menu.Dispose()
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", _savedConnection)
    End Sub
End Class

''' <summary>
''' Each test reads the documents the shared fixture saved once for the class. Only the audit test
''' adds rows, and those are under its own employee name, so the other totals stay fixed.
''' </summary>
Public Class ReportsTests
    Implements IClassFixture(Of ReportsFixture), IDisposable

    Private ReadOnly _fx As ReportsFixture
    ''' <summary>
    ''' xUnit makes a new instance for each test, so this capture holds only the messages raised
    ''' during the current test.
    ''' </summary>
    Private ReadOnly _answers As New MessageBoxAnswers()

    Public Sub New(fx As ReportsFixture)
        _fx = fx
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _answers.Dispose()
        ' Disposing a form removes it from OpenForms, so the list is copied first. Owned forms
        ' sort first and lose their owner, so each owner is disposed after the forms it owns. The
        ' main menu stays for the next test.
        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) Not TypeOf x Is frmMainMenu).OrderBy(Function(x) If(x.Owner Is Nothing, 1, 0)).ToList()
            f.Owner = Nothing
            f.Dispose()
        Next
    End Sub

    ''' <summary>Clicks the main-menu item and returns the report it opened.</summary>
    Private Function Open(Of T As Form)(item As ToolStripMenuItem) As T
        ' DoEvents lets the new form finish loading. Last takes the newest form of type T, since
        ' one test may open the same report twice.
        item.PerformClick()
        Application.DoEvents()
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    ''' <summary>A control or field the report keeps private.</summary>
    Private Shared Function Inside(Of T)(target As Object, name As String) As T
        Const flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        ' Visual Basic exposes WithEvents controls as properties over a hidden field, so a
        ' property of that name is tried first. Otherwise a field of that name is read, public or
        ' not.
        Dim p = target.GetType().GetProperty(name, flags)
        If p IsNot Nothing Then Return CType(p.GetValue(target), T)
        Return CType(target.GetType().GetField(name, flags).GetValue(target), T)
    End Function

    Private Function Said() As String
        Return String.Join(" | ", _answers.Texts)
    End Function

    ''' <summary>Acts once on the first modal window that matches, while the caller's step runs.</summary>
    Private Shared Sub OnDialog(match As Func(Of Form, Boolean), act As Action(Of Form), [step] As Action)
        ' A Windows Forms timer ticks on the UI thread, inside the message loop of a modal
        ' ShowDialog too. The handler can therefore reach the dialog while step is still blocked
        ' on it.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.Modal AndAlso match(f))
                                   If dialog Is Nothing Then Return
                                   ' The timer stops before act runs, so act runs once even if it
                                   ' pumps messages. If no dialog ever matches, act never runs.
                                   timer.Stop()
                                   act(dialog)
                               End Sub
        timer.Start()
        Try
            [step]()
        Finally
            ' Disposed in Finally, so a step that throws leaves no timer ticking into later tests.
            timer.Dispose()
        End Try
    End Sub

    ''' <summary>Clicks the export button, names the file in the save dialog and reads the sheet back.</summary>
    Private Function Export(button As Button) As ClosedXML.Excel.XLWorkbook
        ' A new GUID name in the temp folder keeps exports from different tests apart, so the
        ' existence check sees only this export.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        ' The ampersand is stripped because it marks a mnemonic, so a button reading "&Save" still
        ' matches.
        Dim save = Function(f As Form) All(f).OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Save")
        OnDialog(Function(f) save(f) IsNot Nothing,
                 Sub(dialog)
                     ' The file-name box is told apart from the type filter as a plain ComboBox
                     ' whose text holds no "(*." pattern, such as the one in "Excel (*.xlsx)".
                     All(dialog).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("(*.")).Text = file
                     save(dialog).PerformClick()
                 End Sub, AddressOf button.PerformClick)
        ' If no file was written, the assertion shows the messages the screen raised.
        Assert.True(IO.File.Exists(file), Said())
        Return New ClosedXML.Excel.XLWorkbook(file)
    End Function

    Private Shared Function All(parent As Control) As IEnumerable(Of Control)
        ' Depth first: each control is followed by all of its descendants, so controls nested in
        ' panels are found too.
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(All(c)))
    End Function

    Private Shared Sub Click(target As Object, name As String)
        Inside(Of Button)(target, name).PerformClick()
        ' Lets messages posted by the click handler run before the caller inspects the report.
        Application.DoEvents()
    End Sub

    ''' <summary>The grid's row whose cell in the column reads the text.</summary>
    Private Shared Function RowOf(grid As DataGridView, column As String, text As String) As DataGridViewRow
        ' Matches on the trimmed formatted text. Single fails when no row or several rows match,
        ' so each label looked up must be unique in its column.
        Return grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) Convert.ToString(r.Cells(column).FormattedValue).Trim() = text)
    End Function

    Private Shared Function Amount(cell As DataGridViewCell) As Decimal
        ' Strips thousands separators and percent signs, then parses with the invariant culture.
        ' For example "1,234.50" gives 1234.50 and "58.82 %" gives 58.82. A blank cell throws.
        Return Decimal.Parse(Convert.ToString(cell.Value).Replace(",", "").Replace("%", "").Trim(), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The sheet's cell under the header, in the row whose cell under the key header reads the key.</summary>
    Private Shared Function SheetCell(book As ClosedXML.Excel.XLWorkbook, keyHeader As String, key As String, header As String) As ClosedXML.Excel.IXLCell
        Dim sheet = book.Worksheet(1)
        ' The header row is the first used row containing the wanted header, so any title rows
        ' above it are skipped. The key cell is then searched only in rows below it.
        Dim headerRow = sheet.RowsUsed().First(Function(r) r.CellsUsed().Any(Function(c) c.GetString() = header))
        Dim column = Function(text As String) headerRow.CellsUsed().First(Function(c) c.GetString() = text).Address.ColumnNumber
        Dim keyColumn = column(keyHeader)
        Return sheet.RowsUsed().First(Function(r) r.RowNumber() > headerRow.RowNumber() AndAlso r.Cell(keyColumn).GetString().Trim() = key).Cell(column(header))
    End Function

    Private Shared Function Exported(book As ClosedXML.Excel.XLWorkbook, grid As DataGridView, keyColumn As String, key As String, column As String) As ClosedXML.Excel.IXLCell
        ' Grid column names are turned into their header texts, because the sheet is searched by
        ' header text.
        Return SheetCell(book, grid.Columns(keyColumn).HeaderText, key, grid.Columns(column).HeaderText)
    End Function

    ' The day's totals by payment: cash 130 less the returned 10, credit 50; cost 72 and 30;
    ' purchases 300 cash and 510 credit.
    <Fact>
    Public Sub TotalsReportGivesThePeriodSalesReturnsAndPurchases()
        Dim report = Open(Of frmTotalsReport)(_fx.Menu.totalsReportMenuItem)
        Click(report, "btnSearch")
        Dim sales = Inside(Of DataGridView)(report, "dgvSales")
        Dim cash = RowOf(sales, "InvoiceType", "كاش")
        ' Cash sales: gross 2 × 50 + 3 × 10 = 130, minus the 10 returned gives net 120. Cost 2 ×
        ' 30 + 3 × 6 − 6 = 72 leaves a profit of 48.
        Assert.Equal({130D, 10D, 120D, 72D, 48D}, {Amount(cash.Cells("GrossSales")), Amount(cash.Cells("TotalReturn")), Amount(cash.Cells("NetSales")), Amount(cash.Cells("SalesCost")), Amount(cash.Cells("Profit"))})
        Assert.Equal(50D, Amount(RowOf(sales, "InvoiceType", "أجل").Cells("NetSales")))
        Dim total = RowOf(sales, "InvoiceType", "الإجمالي")
        ' Total net is 120 + 50 = 170, cost 72 + 30 = 102 and profit 68. The count is 2, because
        ' neither the deleted suspended sale nor the return counts as an invoice here.
        Assert.Equal({170D, 102D, 68D, 2D}, {Amount(total.Cells("NetSales")), Amount(total.Cells("SalesCost")), Amount(total.Cells("Profit")), Amount(total.Cells("InvoicesCount"))})
        Dim purchases = Inside(Of DataGridView)(report, "dgvPurchases")
        Assert.Equal(300D, Amount(RowOf(purchases, "PaymentType", "نقدي").Cells("PurchaseInvoices")))
        Assert.Equal(510D, Amount(RowOf(purchases, "PaymentType", "أجل").Cells("PurchaseInvoices")))
        Assert.Equal(810D, Amount(RowOf(purchases, "PaymentType", "الإجمالي").Cells("PurchaseInvoices")))
        Using book = Export(Inside(Of Button)(report, "btnExport"))
            Assert.Equal(170D, Exported(book, sales, "InvoiceType", "الإجمالي", "NetSales").GetValue(Of Decimal)())
        End Using
    End Sub

    ' Today's line: two completed invoices worth 180, 130 of it taken in cash.
    <Fact>
    Public Sub SalesByDayGivesTheDaysInvoicesAndCash()
        Dim report = Open(Of frmSalesDaysReport)(_fx.Menu.SalesDaysReportMenuItem)
        Click(report, "btnGetData")
        Dim grid = Inside(Of DataGridView)(report, "dgw")
        Dim today = grid.Rows(0)
        ' 180 = 130 + 50, without the deleted 10. Only 130 was taken in cash, since the credit
        ' sale was saved with nothing paid.
        Assert.Equal({2D, 180D, 180D, 130D}, {Amount(today.Cells("عدد الفواتير")), Amount(today.Cells("قيمة الفواتير")), Amount(today.Cells("بعد الخصم")), Amount(today.Cells("نقدية البيع"))})
        Assert.Equal("عدد الفواتير: 2", Inside(Of Label)(report, "lblInvoiceCount").Text)
        Using book = Export(Inside(Of Button)(report, "btnExportExcel"))
            ' The total row of the export is found by its label under the employee column.
            Assert.Equal(180D, SheetCell(book, "الموظف", "الإجمالي", "قيمة الفواتير").GetValue(Of Decimal)())
        End Using
    End Sub

    ' Two Amoxil sold for 100; eight Panadol sold, one back, 70 net; totals 170 and cost 102.
    <Fact>
    Public Sub ItemSalesGivesEachItemNetOfReturns()
        Dim report = Open(Of frmItemSalesReport)(_fx.Menu.itemSalesReportMenuItem)
        Click(report, "btnSearch")
        Dim grid = Inside(Of DataGridView)(report, "grid")
        ' Two rows only: VTC was bought but never sold.
        Assert.Equal(2, grid.Rows.Count)
        Dim panadol = RowOf(grid, "colCode", "PAN")
        ' PAN: 3 + 5 = 8 sold and 1 returned. Sales are 80 − 10 = 70 and cost 7 × 6 = 42.
        Assert.Equal({8D, 1D, 70D, 42D}, {Amount(panadol.Cells("colQty")), Amount(panadol.Cells("colReturned")), Amount(panadol.Cells("colSales")), Amount(panadol.Cells("colCost"))})
        Assert.Equal(100D, Amount(RowOf(grid, "colCode", "AMX").Cells("colSales")))
        Assert.Equal("170.00", Inside(Of TextBox)(report, "txtTotalSales").Text)
        Assert.Equal("102.00", Inside(Of TextBox)(report, "txtTotalCost").Text)
        Using book = Export(Inside(Of Button)(report, "btnExcel"))
            Assert.Equal(70D, Exported(book, grid, "colCode", "PAN", "colSales").GetValue(Of Decimal)())
        End Using
    End Sub

    ' The day's most sold items from the completed paid sales: three Panadol for 30 (the
    ' deleted suspended one is left out) and two Amoxil for 100.
    <Fact>
    Public Sub ProductsLedgerListsTheMostSoldItems()
        Dim report = Open(Of frmProductsLedger)(_fx.Menu.مبيعاتكلصنفToolStripMenuItem)
        report.dtpDateFrom.Value = Date.Today
        Click(report, "btnSalesLedger")
        Dim grid = report.dgw
        ' PAN is expected before AMX even though its value of 30 is below 100; its quantity of 3
        ' is above AMX's 2.
        Assert.Equal({"PAN", "AMX"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("Column2").Value)).ToArray())
        Dim panadol = grid.Rows(0)
        ' 43 = 50 bought − 8 sold + 1 returned.
        Assert.Equal({3D, 1D, 43D, 30D}, {Amount(panadol.Cells("Column4")), Amount(panadol.Cells("Column5")), Amount(panadol.Cells("Column8")), Amount(panadol.Cells("Column3"))})
        Using book = Export(report.btnExportExcel)
            Assert.Equal(100D, Exported(book, grid, "Column2", "AMX", "Column3").GetValue(Of Decimal)())
        End Using
    End Sub

    ' ABC on net sales: Amoxil 100 (58.82 %) then Panadol 70, both class A.
    <Fact>
    Public Sub AbcAnalysisRanksTheItemsByNetSales()
        Dim report = Open(Of frmAbcReport)(_fx.Menu.AbcReportMenuItem)
        Click(report, "btnSearch")
        Dim grid = Inside(Of DataGridView)(report, "grid")
        ' AMX has 100 of 170, 58.82 %, and leads. Adding PAN's 70 brings the cumulative share to
        ' 100.
        Assert.Equal({"AMX", "PAN"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("colCode").Value)).ToArray())
        Dim panadol = RowOf(grid, "colCode", "PAN")
        ' 7 = 8 sold − 1 returned, and the cost is 7 × 6 = 42.
        Assert.Equal({7D, 70D, 42D, 100D}, {Amount(panadol.Cells("colQty")), Amount(panadol.Cells("colNet")), Amount(panadol.Cells("colCost")), Amount(panadol.Cells("colCumulative"))})
        Assert.Equal("A", CStr(panadol.Cells("colClass").Value))
        Using book = Export(Inside(Of Button)(report, "btnExcel"))
            Assert.Equal(70D, Exported(book, grid, "colCode", "PAN", "colNet").GetValue(Of Decimal)())
        End Using
    End Sub

    ' Karim's 130 less the 10 returned, 5 % commission 6; the credit sale had no salesman.
    <Fact>
    Public Sub SalesmanSalesGivesEachSalesmansNetAndCommission()
        Dim report = Open(Of frmSalesmanSalesReport)(_fx.Menu.SalesmanSalesReportMenuItem)
        Click(report, "btnSearch")
        Dim grid = Inside(Of DataGridView)(report, "grid")
        Dim karim = RowOf(grid, "colName", "Karim")
        ' Net 130 − 10 = 120, and 5 % of 120 = 6.
        Assert.Equal({130D, 10D, 120D, 6D}, {Amount(karim.Cells("colSales")), Amount(karim.Cells("colReturns")), Amount(karim.Cells("colNet")), Amount(karim.Cells("colCommission"))})
        ' The credit sale, saved with no salesman, is grouped under this label.
        Assert.Equal(50D, Amount(RowOf(grid, "colName", "بدون مندوب").Cells("colNet")))
        Assert.Equal("170.00", Inside(Of TextBox)(report, "txtTotalNet").Text)
        Using book = Export(Inside(Of Button)(report, "btnExcel"))
            Assert.Equal(120D, Exported(book, grid, "colName", "Karim", "colNet").GetValue(Of Decimal)())
        End Using
    End Sub

    ' Karim's statement: the invoice, the return, 120 net and 6 commission.
    <Fact>
    Public Sub SalesmanStatementListsTheInvoiceAndTheReturn()
        Dim report = Open(Of frmSalesmanStatement)(_fx.Menu.SalesmanLedgerToolStripMenuItem)
        Click(report, "btnSearch")
        Dim grid = Inside(Of DataGridView)(report, "grid")
        Assert.Equal(130D, Amount(RowOf(grid, "colType", "فاتورة مبيعات").Cells("colSales")))
        Assert.Equal(10D, Amount(RowOf(grid, "colType", "مرتجع بيع").Cells("colReturn")))
        Assert.Equal({"130.00", "10.00", "120.00", "6.00"}, {"lblSales", "lblReturns", "lblNet", "lblCommission"}.Select(Function(n) Inside(Of Label)(report, n).Text).ToArray())
        Using book = Export(Inside(Of Button)(report, "btnExcel"))
            ' In the sheet the return row's net is −10, reducing the invoice's 130 to the 120
            ' shown on the labels.
            Assert.Equal(-10D, Exported(book, grid, "colType", "مرتجع بيع", "colNet").GetValue(Of Decimal)())
        End Using
    End Sub

    ' The sales return screen's records list the return of 10; a double click opens it back
    ' in the return screen.
    <Fact>
    Public Sub SalesReturnsRecordListsTheReturnAndOpensIt()
        Dim screen = Open(Of frmSalesReturn)(_fx.Menu.SalesReturnToolStripMenuItem)
        screen.btnRecords.PerformClick()
        Application.DoEvents()
        Dim records = Application.OpenForms.OfType(Of frmSalesReturnRecord)().Last()
        Click(records, "btnGetData")
        Assert.Equal("إجمالي المرتجع: 10.00", Inside(Of Label)(records, "lblTotalAmount").Text)
        Dim grid = Inside(Of DataGridView)(records, "dgw")
        ' The return is found by the number of the cash invoice it came from.
        Dim row = RowOf(grid, "InvoiceNo", _fx.CashInvoiceNo)
        Assert.Equal(10D, Amount(row.Cells("GrandTotal")))
        Using book = Export(Inside(Of Button)(records, "btnExportExcel"))
            Assert.Equal(10D, Exported(book, grid, "InvoiceNo", _fx.CashInvoiceNo, "GrandTotal").GetValue(Of Decimal)())
        End Using
        row.Selected = True
        ' The handler is private, so it is invoked through reflection with the chosen row selected
        ' and a left double click.
        GetType(frmSalesReturnRecord).GetMethod("dgw_MouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(records, {grid, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)})
        ' Picking a record is expected to hide the records window. If it stays visible, the
        ' assertion shows any messages raised.
        Assert.False(records.Visible, Said())
        Assert.Equal("10.00", screen.txtGrandTotal.Text)
        Assert.Equal(_fx.CashInvoiceNo, screen.txtInvoiceNo.Text)
        Assert.Equal(1D, CDec(screen.dgw.Rows.Cast(Of DataGridViewRow)().Single().Cells("colReturnQty").Value))
        ' The loaded return is expected to come back with saving disabled.
        Assert.False(screen.btnSave.Enabled)
    End Sub

    ' The two purchase invoices of the day: 300 paid in cash, 510 on credit with 410 due.
    <Fact>
    Public Sub PurchaseSummaryListsThePeriodsInvoices()
        Dim report = Open(Of frmPurchaseSummaryReport)(_fx.Menu.purchaseSummaryReportMenuItem)
        Click(report, "btnSearch")
        Dim grid = Inside(Of DataGridView)(report, "dgvInvoices")
        Dim credit = RowOf(grid, "InvoiceNo", "PINV-B")
        ' 510 − 100 paid = 410 due.
        Assert.Equal({510D, 100D, 410D}, {Amount(credit.Cells("NetTotal")), Amount(credit.Cells("PaidAmount")), Amount(credit.Cells("RemainingAmount"))})
        Assert.Equal(0D, Amount(RowOf(grid, "InvoiceNo", "PINV-A").Cells("RemainingAmount")))
        ' StartsWith is used, so text after the net total does not matter.
        Assert.StartsWith("إجمالي الفواتير: 810.00 | إجمالي المرتجع: 0.00 | الصافي: 810.00", Inside(Of Label)(report, "lblSummary").Text)
        grid.Focus()
        Using book = Export(Inside(Of Button)(report, "btnExport"))
            Assert.Equal(410D, Exported(book, grid, "InvoiceNo", "PINV-B", "RemainingAmount").GetValue(Of Decimal)())
        End Using
    End Sub

    ' The credit invoice in detail: 50 Panadol at 6 and 10 Vitamin C at 21.
    <Fact>
    Public Sub PurchaseDetailedShowsTheInvoiceLines()
        Dim report = Open(Of frmPurchaseDetailedReport)(_fx.Menu.purchaseDetailedReportMenuItem)
        Click(report, "btnSearch")
        Dim invoices = Inside(Of DataGridView)(report, "dgvInvoices")
        ' Setting CurrentCell picks the credit invoice, and DoEvents lets the details grid load
        ' its lines.
        invoices.CurrentCell = RowOf(invoices, "InvoiceNo", "PINV-B").Cells("InvoiceNo")
        Application.DoEvents()
        Dim details = Inside(Of DataGridView)(report, "dgvDetails")
        Dim vitamin = RowOf(details, "ProductCode", "VTC")
        ' VTC: 10 × 21 = 210. PAN: 50 × 6 = 300.
        Assert.Equal({10D, 21D, 210D}, {Amount(vitamin.Cells("Qty")), Amount(vitamin.Cells("PurchasePrice")), Amount(vitamin.Cells("TotalAmount"))})
        Assert.Equal(300D, Amount(RowOf(details, "ProductCode", "PAN").Cells("TotalAmount")))
        details.Focus()
        Using book = Export(Inside(Of Button)(report, "btnExport"))
            Assert.Equal(210D, Exported(book, details, "ProductCode", "VTC", "TotalAmount").GetValue(Of Decimal)())
        End Using
    End Sub

    ' The items bought in the period with their quantities and cost, 810 in all.
    <Fact>
    Public Sub ItemPurchaseMovementGivesEachItemsPurchases()
        Dim report = Open(Of frmItemPurchaseMovementReport)(_fx.Menu.ItemPurchaseMovementReportMenuItem)
        Click(report, "btnSearch")
        Dim grid = Inside(Of DataGridView)(report, "grid")
        Dim panadol = RowOf(grid, "colCode", "PAN")
        Assert.Equal({50D, 300D}, {Amount(panadol.Cells("colBuyQty")), Amount(panadol.Cells("colNetCost"))})
        ' The total row is found by its label, which carries the item count of 3. Its cost is 300
        ' + 300 + 210 = 810.
        Assert.Equal(810D, Amount(RowOf(grid, "colName", "الإجمالي (3 صنف)").Cells("colNetCost")))
        Using book = Export(Inside(Of Button)(report, "btnExcel"))
            Assert.Equal(210D, Exported(book, grid, "colCode", "VTC", "colBuyCost").GetValue(Of Decimal)())
        End Using
    End Sub

    ' The supplier's purchases this month, 810.
    <Fact>
    Public Sub SupplierPurchaseTotalsGivesTheMonthsPurchases()
        Dim report = Open(Of frmSupplierPurchaseTotalsReport)(_fx.Menu.SupplierPurchaseTotalsReportMenuItem)
        Click(report, "btnSearch")
        Dim grid = Inside(Of DataGridView)(report, "grid")
        Dim supplier = RowOf(grid, "colCode", "SUP1")
        ' The only supplier holds all 810, so its share is 100. Of the month columns checked,
        ' colM2 is 0 and colM3 holds the whole amount.
        Assert.Equal({0D, 810D, 810D, 100D}, {Amount(supplier.Cells("colM2")), Amount(supplier.Cells("colM3")), Amount(supplier.Cells("colNet")), Amount(supplier.Cells("colShare"))})
        Using book = Export(Inside(Of Button)(report, "btnExcel"))
            Assert.Equal(810D, Exported(book, grid, "colCode", "SUP1", "colPurchases").GetValue(Of Decimal)())
        End Using
    End Sub

    ' The purchase invoice moved Vitamin C's card cost from 20 to 21.
    <Fact>
    Public Sub PriceChangesListTheCardPriceThePurchaseChanged()
        Dim report = Open(Of frmProductPriceChangeReport)(_fx.Menu.ProductPriceChangeReportToolStripMenuItem)
        Click(report, "btnGetData")
        Dim grid = Inside(Of DataGridView)(report, "dgw")
        Dim vitamin = grid.Rows.Cast(Of DataGridViewRow)().Single()
        ' AMX and PAN were bought at their card costs of 30 and 6, so only VTC is expected to
        ' change. The prices show four decimals.
        Assert.Equal({"VTC", "20.0000", "21.0000", "25.0000", "فاتورة شراء"}, {"colProductCode", "colCostPriceBefore", "colCostPriceAfter", "colSellingPriceAfter", "colChangeSource"}.Select(Function(c) Convert.ToString(vitamin.Cells(c).FormattedValue)).ToArray())
        Using book = Export(Inside(Of Button)(report, "btnExportExcel"))
            Assert.Equal(21D, Exported(book, grid, "colProductCode", "VTC", "colCostPriceAfter").GetValue(Of Decimal)())
        End Using
    End Sub

    ' The deleted suspended sale, one Panadol worth 10, deleted whole by the admin.
    <Fact>
    Public Sub SuspendedDeletionsListTheDeletedSaleAndItsItem()
        Dim report = Open(Of frmSuspendedSaleDeletionsReport)(_fx.Menu.SuspendedDeletionsReportMenuItem)
        ' The accept button runs the search.
        report.AcceptButton.PerformClick()
        Dim deleted = Inside(Of DataGridView)(report, "headerGrid").Rows.Cast(Of DataGridViewRow)().Single()
        ' Cells are read by their header names. The one deleted sale is expected as a whole
        ' deletion by admin, worth 10.
        Assert.Equal({"كلي", "admin", "10"}, {"طبيعة الحذف", "حذف", "القيمة المحذوفة"}.Select(Function(c) Convert.ToString(deleted.Cells(c).FormattedValue)).ToArray())
        Assert.Equal("PAN", CStr(Inside(Of DataGridView)(report, "itemsGrid").Rows.Cast(Of DataGridViewRow)().Single().Cells("الكود").Value))
        Using book = Export(Inside(Of Button)(report, "exportButton"))
            Assert.Equal(10D, SheetCell(book, "طبيعة الحذف", "كلي", "القيمة المحذوفة").GetValue(Of Decimal)())
        End Using
    End Sub

    ' The admin's sales lines of the day, one audit row for each line added to the three
    ' invoices.
    <Fact>
    Public Sub SalesItemAuditListsTheLineActions()
        Dim report = Open(Of frmSalesItemAuditReport)(_fx.Menu.SalesItemAuditReportMenuItem)
        Inside(Of TextBox)(report, "txtEmployee").Text = "admin"
        Click(report, "btnShow")
        Dim grid = Inside(Of DataGridView)(report, "grid")
        ' 4 additions = 2 lines on the cash sale + 1 on the credit sale + 1 on the suspended sale,
        ' which still counts after being deleted.
        Assert.Equal("إجمالي الحركات: 4     مرات الإضافة: 4     مرات التعديل: 0     مرات الحذف: 0", Inside(Of Label)(report, "lblSummary").Text)
        Dim credit = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("العميل").Value) = "Mona Ali")
        ' 5 × 10 = 50 on the credit customer's line.
        Assert.Equal({5D, 50D}, {CDec(credit.Cells("الكمية").Value), CDec(credit.Cells("إجمالي السطر").Value)})
        Using book = Export(Inside(Of Button)(report, "btnExport"))
            Assert.Equal(50D, SheetCell(book, "العميل", "Mona Ali", "إجمالي السطر").GetValue(Of Decimal)())
        End Using
    End Sub

    ' This month's electricity, 200 from the safe.
    <Fact>
    Public Sub OperatingExpensesGivesThePeriodsExpenses()
        Dim report = Open(Of frmOperatingExpenseReport)(_fx.Menu.OperatingExpenseReportMenuItem)
        ' The report is read with no search click, so opening it is expected to fill the grid for
        ' its default period.
        Dim grid = Inside(Of DataGridView)(report, "grid")
        Dim row = grid.Rows.Cast(Of DataGridViewRow)().Single()
        Assert.Equal({"كهرباء", "خزنة التقارير"}, {CStr(row.Cells("بند الصرف").Value), CStr(row.Cells("الصرف من").Value)})
        Assert.Equal("إجمالي الصرف: 200.00    |    عدد الحركات: 1", Inside(Of Label)(report, "footer").Text)
        Using book = Export(Inside(Of Button)(report, "exportButton"))
            Assert.Equal(200D, SheetCell(book, "بند الصرف", "كهرباء", "القيمة").GetValue(Of Decimal)())
        End Using
    End Sub

#Region "Rules"
    ' A reversed period (or ABC's B limit not above A) is refused before any query runs.
    <Fact>
    Public Sub ReportsRefuseAReversedPeriod()
        Dim totals = Open(Of frmTotalsReport)(_fx.Menu.totalsReportMenuItem)
        ' Only the start date moves, to tomorrow, so the period runs backwards.
        Inside(Of DateTimePicker)(totals, "dtpFrom").Value = Date.Now.AddDays(1)
        Click(totals, "btnSearch")
        Assert.Equal(0, Inside(Of DataGridView)(totals, "dgvSales").Rows.Count)
        Dim items = Open(Of frmItemSalesReport)(_fx.Menu.itemSalesReportMenuItem)
        Inside(Of DateTimePicker)(items, "dtpFrom").Value = Date.Now.AddDays(1)
        Click(items, "btnSearch")
        Assert.Equal(0, Inside(Of DataGridView)(items, "grid").Rows.Count)
        Dim abc = Open(Of frmAbcReport)(_fx.Menu.AbcReportMenuItem)
        ' 80 is not above the A limit, and the expected message says B must be above A.
        Inside(Of NumericUpDown)(abc, "numB").Value = 80
        Click(abc, "btnSearch")
        Assert.Equal(0, Inside(Of DataGridView)(abc, "grid").Rows.Count)
        Dim expenses = Open(Of frmOperatingExpenseReport)(_fx.Menu.OperatingExpenseReportMenuItem)
        Inside(Of DateTimePicker)(expenses, "fromDate").Value = Date.Today.AddDays(1)
        expenses.AcceptButton.PerformClick()
        ' The expense grid has no data source at all, not merely an empty one.
        Assert.Null(Inside(Of DataGridView)(expenses, "grid").DataSource)
        ' Each of the four screens adds exactly one message, in the order they were tried.
        Assert.Equal({"تاريخ إلى يجب أن يكون أكبر من أو يساوي تاريخ من.", "تاريخ «إلى» قبل تاريخ «من».", "حد B لازم يكون أكبر من حد A.",
                      "تعذر تحميل التقرير: تاريخ البداية يجب أن يسبق تاريخ النهاية."}, _answers.Texts.ToArray())
    End Sub

    ' The purchase reports filter by the chosen warehouse only in the head-office scope; a branch
    ' or all-branches choice reads no head-office warehouse.
    <Fact>
    Public Sub PurchaseReportsUseTheChosenWarehouseOnlyForTheHeadOffice()
        Using combo As New ComboBox(), host As New Form()
            ' The combo sits on a form that is shown, so its data binding is live before
            ' SelectedIndex is set.
            host.Controls.Add(combo)
            Dim places As New DataTable()
            places.Columns.Add("WarehouseID", GetType(Integer))
            places.Columns.Add("WarehouseName", GetType(String))
            places.Rows.Add(1, "المخزن الرئيسي")
            ' The second row carries the all-branches id instead of a real warehouse id.
            places.Rows.Add(BranchScopeHelper.BranchScopeAllBranchesId, "كل الفروع")
            combo.DisplayMember = "WarehouseName"
            combo.ValueMember = "WarehouseID"
            combo.DataSource = places
            host.Show()
            combo.SelectedIndex = 0
            ' Warehouse 9 is the only branch, so warehouse 1 falls under the head office.
            Dim branches As New HashSet(Of Integer) From {9}
            Dim headOffice = BranchScopeHelper.GetBranchScopeFromWarehouseCombo(combo, branches)
            Assert.Equal(BranchScopeHelper.BranchScopeKind.HqOnly, headOffice.Kind)
            Assert.Equal(1, PurchaseReportCommon.GetReportHqWarehouseId(combo, headOffice))
            combo.SelectedIndex = 1
            Dim allBranches = BranchScopeHelper.GetBranchScopeFromWarehouseCombo(combo, branches)
            Assert.Equal(BranchScopeHelper.BranchScopeKind.BranchesOnly, allBranches.Kind)
            Assert.Null(PurchaseReportCommon.GetReportHqWarehouseId(combo, allBranches))
            ' A head-office-and-branches scope also gives no head-office warehouse, so only HqOnly
            ' filters by the combo.
            Assert.Null(PurchaseReportCommon.GetReportHqWarehouseId(combo, New BranchScopeHelper.BranchScope With {.Kind = BranchScopeHelper.BranchScopeKind.HqAndBranches}))
        End Using
    End Sub

    ' Item sales by customer and by salesman: the filter holds for the returns too, through the
    ' invoice they came from.
    <Fact>
    Public Sub ItemSalesFiltersCarryTheReturnsOfTheFilteredInvoices()
        Dim report = Open(Of frmItemSalesReport)(_fx.Menu.itemSalesReportMenuItem)
        Dim grid = Inside(Of DataGridView)(report, "grid")
        Inside(Of TextBox)(report, "txtCustomer").Text = "Mona"
        Click(report, "btnSearch")
        Dim panadol = grid.Rows.Cast(Of DataGridViewRow)().Single()
        ' Only the credit invoice matches: 5 PAN with no return, since the one return belongs to
        ' the cash invoice.
        Assert.Equal({5D, 0D, 50D}, {Amount(panadol.Cells("colQty")), Amount(panadol.Cells("colReturned")), Amount(panadol.Cells("colSales"))})
        Inside(Of TextBox)(report, "txtCustomer").Text = ""
        Dim salesmen = Inside(Of ComboBox)(report, "cmbSalesman")
        salesmen.SelectedValue = 7
        Click(report, "btnSearch")
        panadol = RowOf(grid, "colCode", "PAN")
        ' Salesman 7 sold 3 PAN and 1 came back, so net is 30 − 10 = 20. The total is 100 + 20 =
        ' 120.
        Assert.Equal({3D, 1D, 20D}, {Amount(panadol.Cells("colQty")), Amount(panadol.Cells("colReturned")), Amount(panadol.Cells("colSales"))})
        Assert.Equal("120.00", Inside(Of TextBox)(report, "txtTotalSales").Text)
    End Sub

    ' Salesman sales: hiding the unassigned row, and a salesman's invoices behind his row.
    <Fact>
    Public Sub SalesmanSalesHidesTheUnassignedRowAndListsASalesmansDocuments()
        Dim report = Open(Of frmSalesmanSalesReport)(_fx.Menu.SalesmanSalesReportMenuItem)
        Click(report, "btnSearch")
        ' Ticking the box is expected to apply at once, without another search.
        Inside(Of CheckBox)(report, "chkHideEmpty").Checked = True
        Dim grid = Inside(Of DataGridView)(report, "grid")
        Assert.Equal("Karim", CStr(grid.Rows.Cast(Of DataGridViewRow)().Single().Cells("colName").Value))
        Assert.Equal("120.00", Inside(Of TextBox)(report, "txtTotalNet").Text)
        Dim documents As Integer = -1
        ' The documents window is modal. OnDialog counts its grid rows and closes it, so the
        ' double click returns.
        OnDialog(Function(f) f.Text = "فواتير المندوب: Karim",
                 Sub(dialog)
                     documents = All(dialog).OfType(Of DataGridView)().Single().Rows.Count
                     dialog.Close()
                 End Sub,
                 Sub() GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(1, 0)}))
        ' Two documents: the cash invoice and its return.
        Assert.Equal(2, documents)
    End Sub

    ' The line audit keeps no line without a product and takes a unit factor of 0 as 1; the report
    ' filters by employee and action.
    <Fact>
    Public Sub SalesItemAuditKeepsProductLinesAndFiltersByAction()
        ' This row has product id 0. The report is expected to show none of it, since only one
        ' deletion row turns up.
        SalesItemAuditHelper.WriteSalesItemAudit(_fx.Cs, "حذف", 0, "X1", "", "", Nothing, "", 0, "", "بدون صنف", "", "", 1D, 1D, 1D, 0D, 0D, 1D, "", "", "", "auditor", "")
        ' A unit factor of 0 is expected to come back as 1, so the base quantity is 3 × 1 = 3.
        SalesItemAuditHelper.WriteSalesItemAudit(_fx.Cs, "حذف", 0, "X1", "", "", Nothing, "", 103, "VTC", "Vitamin C", "", "", 0D, 3D, 25D, 0D, 0D, 75D, "", "", "", "auditor", "")
        ' The edit row belongs to the same employee but is filtered out by the action filter.
        SalesItemAuditHelper.WriteSalesItemAudit(_fx.Cs, "تعديل", 0, "X1", "", "", Nothing, "", 103, "VTC", "Vitamin C", "", "", 2D, 1D, 25D, 0D, 0D, 25D, "", "الكمية: 2", "الكمية: 1", "auditor", "")
        Dim report = Open(Of frmSalesItemAuditReport)(_fx.Menu.SalesItemAuditReportMenuItem)
        Inside(Of TextBox)(report, "txtEmployee").Text = "auditor"
        Inside(Of ComboBox)(report, "cmbAction").SelectedItem = "حذف"
        Click(report, "btnShow")
        Dim deleted = Inside(Of DataGridView)(report, "grid").Rows.Cast(Of DataGridViewRow)().Single()
        Assert.Equal({1D, 3D}, {CDec(deleted.Cells("معامل التحويل").Value), CDec(deleted.Cells("الكمية الأساسية").Value)})
        Assert.Equal("إجمالي الحركات: 1     مرات الإضافة: 0     مرات التعديل: 0     مرات الحذف: 1", Inside(Of Label)(report, "lblSummary").Text)
    End Sub

    ' Operating expenses summed by item and by month.
    <Fact>
    Public Sub OperatingExpensesSumByItemAndByMonth()
        Dim report = Open(Of frmOperatingExpenseReport)(_fx.Menu.OperatingExpenseReportMenuItem)
        Dim mode = Inside(Of ComboBox)(report, "mode")
        Dim grid = Inside(Of DataGridView)(report, "grid")
        ' Mode index 2 is expected to sum by expense item and index 1 by month.
        mode.SelectedIndex = 2
        report.AcceptButton.PerformClick()
        ' Cells are read with the invariant culture: item, count 1 and sum 200.0000.
        Assert.Equal({"كهرباء", "1", "200.0000"}, grid.Rows.Cast(Of DataGridViewRow)().Single().Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value, Globalization.CultureInfo.InvariantCulture)).ToArray())
        mode.SelectedIndex = 1
        report.AcceptButton.PerformClick()
        ' The month key is today's month in yyyy/MM form.
        Assert.Equal({Date.Today.ToString("yyyy/MM"), "1", "200.0000"}, grid.Rows.Cast(Of DataGridViewRow)().Single().Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value, Globalization.CultureInfo.InvariantCulture)).ToArray())
    End Sub

    ' The stagnant view of the products ledger: the stocked item that did not sell.
    <Fact>
    Public Sub ProductsLedgerStagnantViewListsTheUnsoldStock()
        Dim report = Open(Of frmProductsLedger)(_fx.Menu.مبيعاتكلصنفToolStripMenuItem)
        report.dtpDateFrom.Value = Date.Today
        report.rbStagnant.Checked = True
        ' A maximum of 0 sales keeps only items that did not sell at all.
        report.nudMaxSalesCount.Value = 0
        Click(report, "btnSalesLedger")
        Dim vitamin = report.dgw.Rows.Cast(Of DataGridViewRow)().Single()
        ' VTC has 10 in stock, worth 10 × 21 = 210 at its purchase cost.
        Assert.Equal({"VTC", "10", "210.00"}, {CStr(vitamin.Cells("Column2").Value), Convert.ToString(vitamin.Cells("Column8").FormattedValue), Convert.ToString(vitamin.Cells("Column7").FormattedValue)})
    End Sub

    ' Exporting the totals before a search has nothing to write.
    <Fact>
    Public Sub TotalsExportBeforeASearchSaysThereIsNothing()
        Dim report = Open(Of frmTotalsReport)(_fx.Menu.totalsReportMenuItem)
        Click(report, "btnExport")
        ' The export shows this single message and nothing else.
        Assert.Equal("لا توجد بيانات لتصديرها.", Said())
    End Sub

    ' The products ledger ends the period with the chosen last day: yesterday holds no sales.
    <Fact>
    Public Sub ProductsLedgerEndsThePeriodWithTheChosenDay()
        Dim report = Open(Of frmProductsLedger)(_fx.Menu.مبيعاتكلصنفToolStripMenuItem)
        report.dtpDateFrom.Value = Date.Today.AddDays(-1)
        ' The end date is yesterday at the current time. No sale of today may come in, because
        ' every sale was saved today.
        report.dtpDateTo.Value = Date.Now.AddDays(-1)
        Click(report, "btnSalesLedger")
        Assert.Equal(0, report.dgw.Rows.Count)
    End Sub

    ' ABC's days of cover stay those of the searched period when the dates move before the class
    ' filter changes.
    <Fact>
    Public Sub AbcDaysOfCoverKeepTheSearchedPeriod()
        Dim report = Open(Of frmAbcReport)(_fx.Menu.AbcReportMenuItem)
        Click(report, "btnSearch")
        Dim grid = Inside(Of DataGridView)(report, "grid")
        ' The days of cover are recorded from the searched period before any filter changes.
        Dim days = Amount(RowOf(grid, "colCode", "PAN").Cells("colDays"))
        Inside(Of DateTimePicker)(report, "dtpFrom").Value = Date.Today.AddDays(-9)
        ' Changing the class filter re-filters the rows without a new search. The PAN days of
        ' cover must still match the searched period.
        Inside(Of ComboBox)(report, "cmbClass").SelectedItem = "A"
        Assert.Equal(days, Amount(RowOf(grid, "colCode", "PAN").Cells("colDays")))
    End Sub

    ' A salesman's documents are those of the searched period, though the dates moved since.
    <Fact>
    Public Sub SalesmanDocumentsFollowTheSearchedPeriod()
        Dim report = Open(Of frmSalesmanSalesReport)(_fx.Menu.SalesmanSalesReportMenuItem)
        Click(report, "btnSearch")
        ' The start date moves to tomorrow after the search, yet the dialog is expected to list
        ' the same 2 documents.
        Inside(Of DateTimePicker)(report, "dtpFrom").Value = Date.Now.AddDays(1)
        Dim grid = Inside(Of DataGridView)(report, "grid")
        Dim documents As Integer = -1
        OnDialog(Function(f) f.Text = "فواتير المندوب: Karim",
                 Sub(dialog)
                     documents = All(dialog).OfType(Of DataGridView)().Single().Rows.Count
                     dialog.Close()
                 End Sub,
                 Sub() GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(1, RowOf(grid, "colName", "Karim").Index)}))
        Assert.Equal(2, documents)
    End Sub
#End Region

End Class

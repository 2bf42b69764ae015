Imports System.Data.SqlClient
Imports System.IO
Imports Sales_and_Inventory_System

' The sales screens and dialogs on the SQL Server stand-in, opened from the main menu
' (or from the sales invoice that opens them) after the admin signs in. Saving a sale passes the
' licence check, which refuses here; the tests of what a save writes begin behind it.
Public Class SalesFixture
    Implements IDisposable

    ''' <summary>
    ''' Connection string read back from ModCS.cs once the database setup has run. All tests in the
    ''' class share it, and they share the one database behind it, so rows written by one test stay
    ''' visible to the next.
    ''' </summary>
    Public ReadOnly Cs As String
    Public ReadOnly WarehouseId As Integer
    Public ReadOnly DeliverySalesmanId As Integer
    Public ReadOnly Menu As frmMainMenu

    Public Sub New()
        ' The port comes from the SQL_STANDIN_PORT environment variable. The string ends in a
        ' semicolon so that "Initial Catalog=..." can be appended directly, both here and in the
        ' setup call below.
        Dim server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";User ID=sa;Password=x;"
        ' The settings file written into the application folder names the SalesTests catalog under
        ' a [Database] section. It is written before the setup call and before any screen opens.
        File.WriteAllText(Path.Combine(Application.StartupPath, "AppSettings.ini"), "[Database]" & vbCrLf & "ConnectionString=" & server & "Initial Catalog=SalesTests" & vbCrLf)
        Dim created As Boolean, err = "", dbCs = ""
        ' Database setup runs inside a MessageBoxAnswers scope, so any message box it raises is
        ' answered rather than blocking the test run.
        Using New MessageBoxAnswers()
            ' If setup reports failure, the fixture throws with the setup's own error text.
            ' Construction then fails, and so does every test that depends on the fixture.
            If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, dbCs, created, err, "SalesTests") Then Throw New InvalidOperationException(err)
        End Using
        Cs = ModCS.cs
        ' Called once with the fixture's connection string, before any product is seeded and
        ' before any test opens a sales invoice.
        frmPOS.WarmUpRuntimeSchema(Cs)
        ' Calling .Value on the returned nullable throws if no default sale warehouse is found.
        ' Every stock movement and balance in these tests uses this warehouse.
        WarehouseId = WarehouseHelper.GetDefaultWarehouseId(Cs, WarehouseHelper.WarehouseDefaultRoleSale, True).Value
        ' A box of 10 strips at 50 (cost 30), a plain item at 10 (cost 6), a customer with a phone
        ' and a delivery representative.
        Exec("INSERT dbo.Product(PID,ProductCode,ProductName,Barcode,CostPrice,SellingPrice,Discount,VAT,OpeningStock,ReorderPoint,SubCategoryID,Description) VALUES
 (101,N'BOX1',N'Amoxil 500',N'6220001',30,50,0,0,0,0,1,N''),(102,N'TAB1',N'Panadol',N'6220002',6,10,0,0,0,0,1,N'');
UPDATE dbo.Product SET LargeUnitName=N'علبة', MediumUnitName=N'شريط', SmallUnitName=N'شريط', LargeUnitQty=1, MediumUnitQty=10, SmallUnitQty=10 WHERE PID=101;
INSERT dbo.Customer(ID,CustomerID,Name,Gender,Address,City,State,ZipCode,ContactNo,EmailID,Remarks,CustomerType,PaymentMethodCode) VALUES(50,N'C50',N'Mona Ali',N'',N'Nasr City',N'',N'',N'',N'01001234567',N'',N'',N'Regular',1);
INSERT dbo.Employee(EmployeeCode,FullName,IsDeliveryRepresentative) VALUES(N'D1',N'Sami',1);")
        ' The inner arrays mix an Integer and a Decimal, so each becomes a Decimal array. That is
        ' why the id is passed through CInt. Product 101 opens with 200 and product 102 with 50.
        For Each product In {({101, 200D}), ({102, 50D})}
            ' Each opening balance is dated one day back and posted to the sale warehouse. Only
            ' the product id, quantity and "OB" reference differ between the two calls.
            StockMovementHelper.ApplyStockChange(Cs, StockMovementHelper.UnifiedStockChangeType.OpeningBalance, CInt(product(0)), product(1), Date.Now.AddDays(-1), "", "", Nothing, "", "", "OB", Nothing, WarehouseId)
        Next
        ' This machine sells at the seeded point of sale.
        AppRuntimeSettings.SetDefaultPosPointId(CInt(Scalar("SELECT MIN(AccountID) FROM dbo.FinanceAccount WHERE AccountType=1")))
        ' Links the employee seeded as D1 to a salesman record. The returned id is what
        ' SuspendDelivery types into the sale's salesman box.
        DeliverySalesmanId = EmployeeHelper.EnsureDeliveryEmployeeSalesmanLink(Cs, CInt(Scalar("SELECT EmployeeID FROM dbo.Employee WHERE EmployeeCode=N'D1'")))
        ' Signs in as admin inside its own MessageBoxAnswers scope. A false result throws, which
        ' fails the whole fixture.
        Using answers As New MessageBoxAnswers(), login As New frmLogin()
            If Not login.Login("admin", "admin") Then Throw New InvalidOperationException("login")
        End Using
        ' Single requires exactly one main menu to be open after the sign-in. Every test reaches
        ' its screens through this menu.
        Menu = Application.OpenForms.OfType(Of frmMainMenu)().Single()
    End Sub

    Public Sub Exec(sql As String, ParamArray args As Object())
        TestSql.Exec(Cs, sql, args)
    End Sub

    ''' <summary>
    ''' Same parameter convention as Exec, but returns the first column of the first row.
    ''' </summary>
    Public Function Scalar(sql As String, ParamArray args As Object()) As Object
        Return TestSql.Scalar(Cs, sql, args)
    End Function

    ''' <summary>
    ''' Balance of one product in the sale warehouse, with Nothing as the third argument. Tests read
    ''' it before and after an action and compare the difference.
    ''' </summary>
    Public Function Stock(productId As Integer) As Decimal
        Return StockMovementHelper.GetStockBalance(Cs, productId, Nothing, WarehouseId)
    End Function

    ''' <summary>Closes the open windows that match, owned ones first, as their close buttons do.</summary>
    Public Shared Sub CloseScreens(which As Func(Of Form, Boolean))
        ' Owned windows get sort key 0 and unowned ones 1, so a dialog closes before the screen
        ' that owns it. ToList snapshots the matches first because closing a form changes
        ' Application.OpenForms while the loop runs.
        For Each f In Application.OpenForms.Cast(Of Form)().Where(which).OrderBy(Function(x) If(x.Owner Is Nothing, 1, 0)).ToList()
            ' The owner link is dropped first, so each window in the snapshot is closed by its own
            ' Close call and not as part of its owner's.
            f.Owner = Nothing
            ' A window in the snapshot may already be disposed by an earlier close in the loop;
            ' the check skips it.
            If Not f.IsDisposed Then f.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' At the end of the class every open window closes, the main menu included.
        CloseScreens(Function(f) True)
    End Sub
End Class

Public Class SalesTests
    Implements IClassFixture(Of SalesFixture), IDisposable

    ''' <summary>
    ''' The shared fixture, handed in by xUnit. Its database, menu and seeded rows carry over from
    ''' one test to the next.
    ''' </summary>
    Private ReadOnly _fx As SalesFixture
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test gets its own
    ''' MessageBoxAnswers. Its Texts therefore hold only that test's messages.
    ''' </summary>
    Private ReadOnly _answers As New MessageBoxAnswers()

    Public Sub New(fx As SalesFixture)
        _fx = fx
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The answers are disposed before the screens close, so messages raised while closing fall
        ' outside this test's answers.
        _answers.Dispose()
        ' Everything except the main menu closes, leaving the menu for the next test.
        SalesFixture.CloseScreens(Function(f) Not TypeOf f Is frmMainMenu)
    End Sub

    ''' <summary>Clicks a main-menu item and returns the newest open screen of type T.</summary>
    Private Function Open(Of T As Form)(item As ToolStripMenuItem) As T
        ' The click opens the screen. DoEvents then lets the new form load before it is looked up.
        item.PerformClick()
        Application.DoEvents()
        ' Application.OpenForms lists forms in the order they opened, so Last is the one this
        ' click just opened.
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    ''' <summary>A new sales invoice from the menu with the customer and lines of two products.</summary>
    Private Function NewSale(boxes As Decimal, tablets As Decimal) As frmPOS
        ' The customer is seeded as C50. Each line passes cost, price, a zero discount, the
        ' quantity, 1 and a unit name. Boxes use the product's large unit name set in the fixture;
        ' tablets pass an empty unit.
        Dim sale = Open(Of frmPOS)(_fx.Menu.POSToolStripMenuItem)
        sale.SelectCustomerByCode("C50")
        ' Example: NewSale(1, 2) adds 1 × 50 + 2 × 10, a net of 70.
        If boxes > 0 Then sale.AddSelectedSaleProductToGrid(101, "BOX1", "Amoxil 500", "6220001", 30D, 50D, 0D, "", boxes, 1, "علبة")
        If tablets > 0 Then sale.AddSelectedSaleProductToGrid(102, "TAB1", "Panadol", "6220002", 6D, 10D, 0D, "", tablets, 1, "")
        Return sale
    End Function

    ''' <summary>A home-delivery sale with the delivery representative, kept suspended on save.</summary>
    Private Function SuspendDelivery(boxes As Decimal, tablets As Decimal) As Integer
        Dim sale = NewSale(boxes, tablets)
        ' Payment code 2 together with a salesman id is what this helper uses to make the sale a
        ' delivery sale that is kept suspended.
        sale.SetSelectedPaymentMethodCode(2)
        sale.txtSM_ID.Text = _fx.DeliverySalesmanId.ToString()
        sale.btnSave.PerformClick()
        ' The new invoice's id is taken as the highest Inv_ID in the table.
        Return CInt(_fx.Scalar("SELECT MAX(Inv_ID) FROM dbo.InvoiceInfo"))
    End Function

    Private Function OpenSuspended() As frmSuspendedSalesInvoices
        ' Opens the suspended sales invoices screen through its main-menu item.
        Return Open(Of frmSuspendedSalesInvoices)(_fx.Menu.فواتيربيعمعلقةToolStripMenuItem)
    End Function

    Private Shared Function ListedIds(screen As frmSuspendedSalesInvoices) As List(Of Integer)
        ' Invoice ids in grid order. The list can include suspended invoices left by earlier tests
        ' in the shared database.
        Return screen.dgwInvoices.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CInt(r.Cells("colInvID").Value)).ToList()
    End Function

    Private Shared Sub Tick(screen As frmSuspendedSalesInvoices, ids As IEnumerable(Of Integer))
        For Each row As DataGridViewRow In screen.dgwInvoices.Rows
            ' Every row is written: listed ids are ticked and all others are unticked. Invoices
            ' left by earlier tests therefore never join a bulk action.
            row.Cells("colInvoiceSelected").Value = ids.Contains(CInt(row.Cells("colInvID").Value))
        Next
    End Sub

    ''' <summary>Every control inside a window, depth first.</summary>
    Private Shared Function AllControls(parent As Control) As IEnumerable(Of Control)
        ' Pre-order walk: each child is yielded before its own descendants. Tests that pick a text
        ' box by position depend on this order.
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>Closes a screen as its close button does: it goes with no message and the menu stays.</summary>
    Private Sub CloseAsAUser(screen As Form)
        ' The message count taken before closing. An equal count afterwards proves the close
        ' showed no message box.
        Dim shown = _answers.Texts.Count
        screen.Close()
        Application.DoEvents()
        Assert.True(screen.IsDisposed)
        Assert.Equal(shown, _answers.Texts.Count)
        Assert.False(_fx.Menu.IsDisposed)
    End Sub

    Private Function InvoiceCount() As Integer
        ' Counts every invoice, suspended or not, so tests compare counts before and after an
        ' action instead of using absolute numbers.
        Return CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.InvoiceInfo"))
    End Function

    Private Function Payments(invoiceId As Integer) As String
        Using cn As New SqlConnection(_fx.Cs)
            cn.Open()
            ' Sorting by method code gives a fixed order for the comparison string.
            Using cmd As New SqlCommand("SELECT PaymentMethodCode, TotalPaid FROM dbo.Invoice_Payment WHERE InvoiceID=@p0 ORDER BY PaymentMethodCode", cn)
                cmd.Parameters.AddWithValue("@p0", invoiceId)
                Dim rows As New List(Of String)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        ' Each row becomes code:amount with two decimals. For example, cash 60 and
                        ' wallet 40 give "1:60.00 7:40.00". An invoice with no payment rows gives
                        ' an empty string.
                        rows.Add(rd.GetInt32(0).ToString() & ":" & Convert.ToDecimal(rd(1)).ToString("0.00"))
                    End While
                End Using
                Return String.Join(" ", rows)
            End Using
        End Using
    End Function

    ''' <summary>A product of boxes of ten strips with an opening balance in strips.</summary>
    Private Sub AddProduct(pid As Integer, code As String, price As Decimal, cost As Decimal, strips As Decimal)
        ' The barcode is "622" plus the id, so product 301 gets "622301". The box-to-strip ratio
        ' comes from LargeUnitQty 1, MediumUnitQty 10 and SmallUnitQty 10.
        _fx.Exec("INSERT dbo.Product(PID,ProductCode,ProductName,Barcode,CostPrice,SellingPrice,Discount,VAT,OpeningStock,ReorderPoint,SubCategoryID,Description,LargeUnitName,MediumUnitName,SmallUnitName,LargeUnitQty,MediumUnitQty,SmallUnitQty)
VALUES(@p0,@p1,@p2,@p3,@p4,@p5,0,0,0,0,1,N'',N'علبة',N'شريط',N'شريط',1,10,10)", pid, code, "Item " & code, "622" & pid, cost, price)
        ' The row goes in by SQL rather than through the application, so unit caches for this id
        ' are cleared before any screen reads the product.
        ProductUnitHelper.InvalidateProductUnitCaches(pid)
        ' A zero quantity skips the opening entry and leaves the product with no balance, which
        ' the no-stock and promotion tests rely on.
        If strips > 0 Then StockMovementHelper.ApplyStockChange(_fx.Cs, StockMovementHelper.UnifiedStockChangeType.OpeningBalance, pid, strips, Date.Now.AddDays(-1), "", "", Nothing, "", "", "OB", Nothing, _fx.WarehouseId)
    End Sub

    ' Delivery sales wait in the suspended list; two ticked and saved go through the
    ' confirmation and are refused by the licence; a deleted one leaves the list with its log row;
    ' the screen then closes.
    <Fact>
    Public Sub SuspendedInvoices_ListBulkSaveAndDelete()
        ' The first invoice nets 50 + 2 × 10 = 70 and the second 3 × 10 = 30.
        Dim first = SuspendDelivery(1D, 2D), second = SuspendDelivery(0D, 3D)
        Dim screen = OpenSuspended()
        Assert.Contains(first, ListedIds(screen))
        Assert.Contains(second, ListedIds(screen))
        Tick(screen, {first, second})
        Dim confirmation As String = Nothing
        ' The dialog handler reads the text of every label on the bulk-save dialog and then
        ' accepts it. It is set up before the click that shows the dialog.
        Using New ModalDriver(Of frmSuspendedBulkSaveDialog)(Sub(d)
                                                                  confirmation = String.Join(" ", d.Controls.OfType(Of Label)().Select(Function(l) l.Text))
                                                                  d.AcceptButton.PerformClick()
                                                              End Sub)
            screen.btnContinue.PerformClick()
        End Using
        ' The two ticked invoices are counted, even though other suspended invoices may be listed.
        Assert.Contains("عدد الفواتير: 2", confirmation)
        ' The confirmed total is 70 + 30 = 100.00.
        Assert.Contains("إجمالي القيمة: 100.00", confirmation)
        ' The result message reports none saved and both refused.
        Assert.Contains(_answers.Texts, Function(t) t.Contains("تم حفظ 0 فاتورة") AndAlso t.Contains("تعذر حفظ 2"))
        ' Both invoices still have InvoiceStatus 0, as when they were suspended.
        Assert.Equal(0L, CLng(_fx.Scalar("SELECT COUNT(*) FROM dbo.InvoiceInfo WHERE Inv_ID IN (@p0,@p1) AND InvoiceStatus<>0", first, second)))

        ' The tablet balance before the delete. The suspended invoice holds 3 tablets out of it.
        Dim tablets = _fx.Stock(102)
        ' The current cell is moved to the second invoice's row, found through its position in
        ' ListedIds.
        screen.dgwInvoices.CurrentCell = screen.dgwInvoices.Rows(ListedIds(screen).IndexOf(second)).Cells("colInvoiceNo")
        screen.btnDelete.PerformClick()
        Assert.DoesNotContain(second, ListedIds(screen))
        ' Deleting the second invoice returns its 3 tablets, so the balance rises by exactly 3.
        Assert.Equal(tablets + 3D, _fx.Stock(102))
        ' Exactly one deletion log row records the removed invoice.
        Assert.Equal(1L, CLng(_fx.Scalar("SELECT COUNT(*) FROM dbo.SuspendedSaleDeletion WHERE InvoiceID=@p0", second)))
        CloseAsAUser(screen)
    End Sub

    ' A line deleted from a suspended invoice leaves it and goes back to stock; an
    ' invoice changed at another station since it was shown refuses the edit.
    <Fact>
    Public Sub SuspendedInvoice_DeletesALineUnlessChangedElsewhere()
        Dim id = SuspendDelivery(1D, 2D)
        Dim screen = OpenSuspended()
        ' Selects the Panadol line in the item grid and runs the delete-item entry of that grid's
        ' context menu. The entry is found by its text.
        Dim deleteTablets = Sub()
                                screen.dgwItems.CurrentCell = screen.dgwItems.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("colItemName").Value) = "Panadol").Cells("colItemName")
                                screen.dgwItems.ContextMenuStrip.Items.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "حذف صنف").PerformClick()
                            End Sub
        ' Counts the invoice's lines directly in the database, not in the grid.
        Dim lines = Function() CLng(_fx.Scalar("SELECT COUNT(*) FROM dbo.Invoice_Product WHERE InvoiceID=@p0", id))
        Dim tablets = _fx.Stock(102)
        screen.dgwInvoices.CurrentCell = screen.dgwInvoices.Rows(ListedIds(screen).IndexOf(id)).Cells("colInvoiceNo")
        ' DoEvents lets the screen load the chosen invoice's lines, with its revision at that
        ' moment.
        Application.DoEvents()
        ' Raising EditRevision in the database makes the invoice differ from what the screen
        ' loaded.
        _fx.Exec("UPDATE dbo.InvoiceInfo SET EditRevision=EditRevision+1 WHERE Inv_ID=@p0", id)
        deleteTablets()
        ' The refusal message about the changed invoice is shown.
        Assert.Contains(_answers.Texts, Function(t) t.Contains("الفاتورة تغيرت"))
        ' Both lines remain, so the refused edit wrote nothing.
        Assert.Equal(2L, lines())

        ' The screen reloads the invoice after the refusal; the edit then goes through.
        deleteTablets()
        ' The second attempt works from the reloaded invoice and removes the Panadol line.
        Assert.Equal(1L, lines())
        ' The two removed tablets go back to stock.
        Assert.Equal(tablets + 2D, _fx.Stock(102))
        ' 70 − 2 × 10 = 50, the one box left on the invoice.
        Assert.Equal(50D, CDec(_fx.Scalar("SELECT GrandTotal FROM dbo.InvoiceInfo WHERE Inv_ID=@p0", id)))
    End Sub

    ' A double-clicked suspended invoice opens in a new sales invoice with its lines.
    <Fact>
    Public Sub SuspendedInvoice_OpensInTheSaleOnDoubleClick()
        Dim id = SuspendDelivery(1D, 2D)
        Dim screen = OpenSuspended()
        Dim row = ListedIds(screen).IndexOf(id)
        screen.dgwInvoices.CurrentCell = screen.dgwInvoices.Rows(row).Cells("colInvoiceNo")
        Dim before = Application.OpenForms.OfType(Of frmPOS)().ToList()
        ' OnCellDoubleClick is protected, so reflection calls it to raise CellDoubleClick for the
        ' chosen cell the way a real double-click would.
        GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(screen.dgwInvoices, {New DataGridViewCellEventArgs(screen.dgwInvoices.Columns("colInvoiceNo").Index, row)})
        ' Except(before) leaves only sales invoices opened by the double-click, and Single
        ' requires exactly one.
        Dim sale = Application.OpenForms.OfType(Of frmPOS)().Except(before).Single()
        Assert.Equal(id.ToString(), sale.txtID.Text)
        ' Both products come back as lines. They are sorted by id so the order in the grid does
        ' not matter.
        Assert.Equal({101, 102}, sale.DataGridView1.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CInt(r.Cells("colPID").Value)).OrderBy(Function(p) p))
    End Sub

    ' With the box ticked the shown list takes in a new suspended invoice by
    ' itself, and an invoice ticked before keeps its tick.
    <Fact>
    Public Sub SuspendedInvoices_AutoSearchRefreshesTheList()
        Dim first = SuspendDelivery(0D, 1D)
        Dim screen = OpenSuspended()
        ' The first invoice is ticked before auto-search starts, so the test can check that the
        ' tick survives a refresh.
        Tick(screen, {first})
        screen.chkAutoSearch.Checked = True
        Dim added = SuspendDelivery(0D, 1D)
        ' Activating the screen hands it the focus again after the sale screen opened by
        ' SuspendDelivery.
        screen.Activate()
        ' Pumps the UI until the refreshed list contains the new invoice, with 15 passed as Pump's
        ' second argument.
        MessageBoxAnswers.Pump(Function() ListedIds(screen).Contains(added), 15)
        Assert.True(CBool(screen.dgwInvoices.Rows(ListedIds(screen).IndexOf(first)).Cells("colInvoiceSelected").Value))
        ' Auto-search is switched off so the screen stops refreshing before it is closed.
        screen.chkAutoSearch.Checked = False
    End Sub

    ' Saving one suspended delivery invoice asks how it is paid; the payment changed to
    ' mixed, cash 50 and visa 30, goes to the save, which the licence refuses.
    <Fact>
    Public Sub SuspendedSave_PaymentDialogSplitsThePayment()
        Dim id = SuspendDelivery(1D, 3D)
        Dim screen = OpenSuspended()
        Tick(screen, {id})
        Dim parts As List(Of InvoicePaymentPartInfo) = Nothing
        Using New ModalDriver(Of frmSuspendedPaymentSaveDialog)(Sub(d)
                                                                     ' The current paid amount is 50 + 3 × 10 = 80.
                                                                     Assert.Equal("80", d.txtCurrentPaid.Text)
                                                                     d.chkChangePayment.Checked = True
                                                                     ' Method 8 is the mixed payment code in these tests.
                                                                     d.cmbPaymentMethod.SelectedValue = 8
                                                                     ' The grid starts with the invoice's own part, which is taken out first.
                                                                     d.dgvParts.Rows(0).Selected = True
                                                                     ' The invoice's own part is removed, so only the
                                                                     ' parts added below remain.
                                                                     d.btnRemovePart.PerformClick()
                                                                     ' Method 1 takes 50 and method 3 takes 30, which
                                                                     ' adds up to the 80 due.
                                                                     For Each part In {Tuple.Create(1, "50"), Tuple.Create(3, "30")}
                                                                         d.cmbPartMethod.SelectedValue = part.Item1
                                                                         d.txtPartAmount.Text = part.Item2
                                                                         d.btnAddPart.PerformClick()
                                                                     Next
                                                                     d.btnOk.PerformClick()
                                                                     ' The chosen parts are read after OK and kept for
                                                                     ' the assertion after the dialog closes.
                                                                     parts = d.SelectedPaymentParts
                                                                 End Sub)
            screen.btnContinue.PerformClick()
        End Using
        ' The format "0.##" drops zero decimals, so 50 reads "50" and the expected string is "1:50
        ' 3:30".
        Assert.Equal("1:50 3:30", String.Join(" ", parts.Select(Function(p) p.PaymentMethodCode & ":" & p.Amount.ToString("0.##"))))
        ' The refused save shows a message containing this word.
        Assert.Contains(_answers.Texts, Function(t) t.Contains("تفعيل"))
        ' The invoice keeps status 0, so the refused save changed nothing.
        Assert.Equal(0, CInt(_fx.Scalar("SELECT InvoiceStatus FROM dbo.InvoiceInfo WHERE Inv_ID=@p0", id)))
    End Sub

    ' A mixed payment splits the net over cash and wallet; the save is refused by the
    ' licence, and behind it the invoice keeps the two parts.
    <Fact>
    Public Sub MixedPayment_SplitsTheNetOverTheMethods()
        ' Two boxes at 50 make a net of 100.
        Dim sale = NewSale(2D, 0D)
        sale.SetSelectedPaymentMethodCode(8)
        Dim before = InvoiceCount()
        Using New ModalDriver(Of frmDirectMixedPaymentDialog)(Sub(d)
                                                                   ' The fourth text box found in the dialog, counting
                                                                   ' in AllControls order, gets 40. The dialog puts the
                                                                   ' rest of the 100 on cash.
                                                                   AllControls(d).OfType(Of TextBox)().ElementAt(3).Text = "40"
                                                                   d.AcceptButton.PerformClick()
                                                               End Sub)
            sale.btnSave.PerformClick()
        End Using
        ' The refused save leaves the invoice count unchanged.
        Assert.Equal(before, InvoiceCount())
        ' PersistInvoice is called directly to test what a save writes. As the 60/40 result shows,
        ' the non-interactive build of code 8 keeps the split entered in the dialog.
        Dim id = sale.PersistInvoice(True, False, sale.BuildPaymentParts(8, False), 8, "admin")
        ' Cash gets 100 − 40 = 60 under code 1, and the 40 is recorded under code 7.
        Assert.Equal("1:60.00 7:40.00", Payments(id))
        ' The invoice's total paid is the sum of both parts.
        Assert.Equal(100D, CDec(_fx.Scalar("SELECT TotalPaid FROM dbo.InvoiceInfo WHERE Inv_ID=@p0", id)))
    End Sub

    ' A visa sale asks for the bank and the operation number, which the payment keeps.
    <Fact>
    Public Sub VisaPaymentDetails_KeepTheBankAndReference()
        ' Creates a bank finance account and keeps its id to compare against the payment row.
        Dim bank = FinanceAccountHelper.SaveFinanceAccount(_fx.Cs, 0, FinanceAccountType.Bank, "BNK7", "Bank Misr", 0D, True, "")
        Dim sale = NewSale(0D, 4D)
        sale.SetSelectedPaymentMethodCode(3)
        Dim parts As List(Of InvoicePaymentPartInfo)
        Using New ModalDriver(Of frmInvoicePaymentDetails)(Sub(d)
                                                                d.SelectedAccountId = bank
                                                                d.PaymentReference = "TX-77"
                                                                d.AcceptButton.PerformClick()
                                                            End Sub)
            ' With interactive set, building the parts shows the payment-details dialog, which the
            ' handler fills with the bank and reference.
            parts = sale.BuildPaymentParts(3, interactive:=True)
        End Using
        Dim id = sale.PersistInvoice(True, False, parts, 3, "admin")
        ' Four tablets at 10 make a single visa part of 40.
        Assert.Equal("3:40.00", Payments(id))
        ' The payment row keeps both the bank account id and the reference.
        Assert.Equal(bank & ":TX-77", CStr(_fx.Scalar("SELECT CAST(FinanceAccountID AS nvarchar(10))+N':'+PaymentReference FROM dbo.Invoice_Payment WHERE InvoiceID=@p0", id)))
    End Sub

    ' A sale paid in dollars: the net of 100 is 2 USD at 50; 5 USD tendered leaves 150
    ' change in pounds. Behind the licence the payment and the drawer keep the dollars.
    <Fact>
    Public Sub ForeignCurrencyPayment_TakesDollarsAndGivesChange()
        ' One dollar is set to 50 and the currency is activated.
        _fx.Exec("UPDATE dbo.Currency SET Rate=50, IsActive=1 WHERE CurrencyCode=N'USD'")
        ' Creates the dollar drawer for the default point of sale. Its id is used to sum the
        ' drawer's movements.
        Dim drawer = CurrencyCashHelper.CreateCurrencyCashAccount(_fx.Cs, "USD", AppRuntimeSettings.GetDefaultPosPointId(), "درج الدولار")
        Dim sale = NewSale(2D, 0D)
        sale.SetSelectedPaymentMethodCode(9)
        Dim result As String = Nothing
        Using New ModalDriver(Of frmCurrencyPayment)(Sub(d)
                                                          ' The first text box in the currency dialog receives
                                                          ' the 5 dollars tendered.
                                                          AllControls(d).OfType(Of TextBox)().First().Text = "5"
                                                          result = String.Join(" ", AllControls(d).OfType(Of Label)().Select(Function(l) l.Text))
                                                          d.AcceptButton.PerformClick()
                                                      End Sub)
            ' Accepting the dialog makes the interactive build return parts.
            Assert.NotNull(sale.BuildPaymentParts(9, interactive:=True))
        End Using
        ' The invoice costs 100 / 50 = 2 dollars; (5 − 2) × 50 = 150 comes back in pounds.
        Assert.Contains("الباقي: 150.00 جنيه", result)
        ' Saved directly with the non-interactive build of code 9.
        Dim id = sale.PersistInvoice(True, False, sale.BuildPaymentParts(9, False), 9, "admin")
        ' The invoice takes the 2 dollars it costs; the drawer keeps the 5 received.
        Assert.Equal("USD:2.00", CStr(_fx.Scalar("SELECT CurrencyCode+N':'+CAST(CAST(ForeignAmount AS decimal(18,2)) AS nvarchar(20)) FROM dbo.Invoice_Payment WHERE InvoiceID=@p0", id)))
        ' Movements into the drawer count positive and movements out count negative. The net is
        ' the 5 dollars received.
        Assert.Equal(5D, CDec(_fx.Scalar("SELECT SUM(CASE WHEN ToAccountID=@p0 THEN ForeignAmount ELSE -ForeignAmount END) FROM dbo.CurrencyCashMovement WHERE @p0 IN (ToAccountID, FromAccountID) AND CurrencyCode=N'USD'", drawer)))
    End Sub

    ' Seven tablets (70) sold in euros at 40 in whole euros cost 2; their return
    ' refunds the 2 euros from the drawer, at the euro's step too.
    <Fact>
    Public Sub ForeignCurrencyReturn_RefundsAtTheCurrencysStep()
        ' At a rate of 40, seven tablets (70) cost 1.75 euros. With a rounding step of 1, that
        ' becomes 2.
        _fx.Exec("UPDATE dbo.Currency SET Rate=40, RoundingStep=1, IsActive=1 WHERE CurrencyCode=N'EUR'")
        CurrencyCashHelper.CreateCurrencyCashAccount(_fx.Cs, "EUR", AppRuntimeSettings.GetDefaultPosPointId(), "درج اليورو")
        Dim sale = NewSale(0D, 7D)
        sale.SetSelectedPaymentMethodCode(9)
        Using New ModalDriver(Of frmCurrencyPayment)(Sub(d)
                                                          Dim currency = AllControls(d).OfType(Of ComboBox)().First()
                                                          ' Selects the entry that starts with EUR.
                                                          currency.SelectedIndex = currency.Items.Cast(Of Object)().ToList().FindIndex(Function(i) CStr(i).StartsWith("EUR"))
                                                          ' The text box taken is the one at the same index as
                                                          ' the selected currency, so the dialog's text boxes
                                                          ' are assumed to follow the combo's order.
                                                          AllControls(d).OfType(Of TextBox)().ElementAt(currency.SelectedIndex).Text = "2"
                                                          d.AcceptButton.PerformClick()
                                                      End Sub)
            Assert.NotNull(sale.BuildPaymentParts(9, interactive:=True))
        End Using
        sale.PersistInvoice(True, False, sale.BuildPaymentParts(9, False), 9, "admin")
        Dim returnId As Integer
        ' Using disposes the return screen at the end of the block.
        Using ret As New frmSalesReturn()
            ret.Show()
            Application.DoEvents()
            ' The return screen loads the sale by its invoice number and must report success.
            Assert.True(ret.LoadInvoice(sale.txtInvoiceNo.Text))
            ' All 7 tablets are returned from the first line.
            ret.dgw.Rows(0).Cells("colReturnQty").Value = 7D
            ret.chkCurrencyRefund.Checked = True
            ' The return is written through PersistReturn, and its id is kept for the assertion.
            returnId = ret.PersistReturn("admin")
        End Using
        ' The refund uses the same rounding step, giving 2 euros back.
        Assert.Equal("EUR:2.00", CStr(_fx.Scalar("SELECT CurrencyCode+N':'+CAST(CAST(ForeignAmount AS decimal(18,2)) AS nvarchar(20)) FROM dbo.SalesReturn WHERE SR_ID=@p0", returnId)))
    End Sub

    ' The old system's invoices of the sale's customer, found by phone in
    ' LegacySalesInvoices.json, with the lines of the chosen one; the screen then closes.
    <Fact>
    Public Sub LegacyInvoices_FindTheCustomersOldInvoices()
        ' A-1's phone differs from the customer's 01001234567 only in the country code and
        ' spacing. A-2 carries another number and no lines.
        File.WriteAllText(frmLegacySalesInvoices.DataFilePath, "{""invoices"":[
 {""no"":""A-1"",""date"":""2023-05-01 10:00"",""customer"":""منى علي"",""phone"":""+20 100 123 4567"",""total"":120,""paid"":120,""payment"":""نقدي"",""status"":""مكتملة"",
  ""items"":[{""code"":""P1"",""name"":""Panadol"",""qty"":2,""price"":60,""total"":120}]},
 {""no"":""A-2"",""date"":""2023-06-01 11:30"",""customer"":""Other"",""phone"":""01111111111"",""total"":50,""items"":[]}]}")
        ' Turns the old-invoices feature on, so the sale screen can open the old invoices screen.
        AppRuntimeSettings.SetSalesLegacyInvoicesEnabled(True)
        Dim sale = NewSale(0D, 1D)
        sale.btnLegacyInvoices.PerformClick()
        Dim screen = Application.OpenForms.OfType(Of frmLegacySalesInvoices)().Single()
        ' The two grids are told apart by their column names: the invoice grid has a phone column
        ' and the item grid a barcode column.
        Dim invoices = AllControls(screen).OfType(Of DataGridView)().First(Function(g) g.Columns.Contains("phone"))
        Dim items = AllControls(screen).OfType(Of DataGridView)().First(Function(g) g.Columns.Contains("barcode"))
        ' The screen fills its grids after it opens, so the UI is pumped until invoices appear.
        MessageBoxAnswers.Pump(Function() invoices.Rows.Count > 0)
        ' Only A-1 is listed.
        Assert.Equal({"A-1"}, invoices.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("no").Value)))
        ' A-1's single line, Panadol, is shown in the item grid.
        Assert.Equal("Panadol", CStr(items.Rows(0).Cells("name").Value))
        CloseAsAUser(screen)
    End Sub

    ' The product card of a sale line: stock and sales of the period in the chosen unit.
    <Fact>
    Public Sub ProductInfo_ShowsStockAndSalesInTheUnit()
        ' The product starts with 100 strips, that is 10 boxes of 10 strips.
        AddProduct(301, "INFO1", 50D, 30D, 100D)
        Dim earlier = NewSale(0D, 0D)
        earlier.AddSelectedSaleProductToGrid(301, "INFO1", "Item INFO1", "622301", 30D, 50D, 0D, "", 2D, 1, "")
        ' The earlier sale of 2 is saved, so it counts in the sold figure.
        earlier.PersistInvoice(True, False, earlier.BuildPaymentParts(1, False), 1, "admin")
        Dim sale = NewSale(0D, 0D)
        ' The current sale holds 1 unit but is never saved.
        sale.AddSelectedSaleProductToGrid(301, "INFO1", "Item INFO1", "622301", 30D, 50D, 0D, "", 1D, 1, "")
        Dim shown As String = Nothing
        Using New ModalDriver(Of frmSalesProductInfo)(Sub(d)
                                                           shown = d.txtStock.Text & "|" & d.txtSold.Text
                                                           ' Unit index 2 switches both figures to the unit ten
                                                           ' times smaller.
                                                           d.cmbUnit.SelectedIndex = 2
                                                           shown &= "|" & d.txtStock.Text & "|" & d.txtSold.Text
                                                           d.Close()
                                                       End Sub)
            sale.btnProductInfo.PerformClick()
        End Using
        ' 100 − 2 × 10 = 80 strips, or 8 boxes. The 2 sold are 20 strips. The unsaved line of 1 is
        ' counted in neither figure.
        Assert.Equal("8|2|80|20", shown)
    End Sub

    ' The sales lookup finds a product by name and sends the chosen quantity to the sale.
    <Fact>
    Public Sub ProductLookup_SendsTheChosenItemToTheSale()
        ' Price 20, cost 12, 30 strips in stock.
        AddProduct(302, "LOOK1", 20D, 12D, 30D)
        Dim sale = NewSale(0D, 0D)
        Using New ModalDriver(Of frmProductSalesLookup)(Sub(d)
                                                             d.txtSearch.Text = "LOOK1"
                                                             d.btnSearch.PerformClick()
                                                             ' The lookup runs its search in the background, so
                                                             ' the UI is pumped until the grid has a row.
                                                             MessageBoxAnswers.Pump(Function() d.dgw.Rows.Count > 0)
                                                             d.txtQty.Text = "2"
                                                             d.btnSelect.PerformClick()
                                                         End Sub)
            ' The lookup dialog opens from the sale screen, and the handler above drives it.
            sale.btnLookup.PerformClick()
        End Using
        Dim line = sale.DataGridView1.Rows.Cast(Of DataGridViewRow)().Single()
        Assert.Equal(302, CInt(line.Cells("colPID").Value))
        Assert.Equal(2D, CDec(line.Cells("colQty").Value))
        ' 2 × 20 = 40.00 net.
        Assert.Equal("40.00", sale.txtNetTotal.Text)
    End Sub

    ' Two strips sold with no balance wait in red; once ten arrive the line turns settleable,
    ' and settling it closes the shortage.
    <Fact>
    Public Sub SaleWithoutStock_WaitsThenSettlesFromNewStock()
        ' The product is added with no opening balance.
        AddProduct(303, "NOSTK", 20D, 12D, 0D)
        Dim sale = NewSale(0D, 0D)
        ' The 2 are sold in the product's strip unit.
        sale.AddSelectedSaleProductToGrid(303, "NOSTK", "Item NOSTK", "622303", 12D, 20D, 0D, "", 2D, 1, "شريط")
        ' The sale is saved even though no stock is held.
        sale.PersistInvoice(True, False, sale.BuildPaymentParts(1, False), 1, "admin")
        Dim screen = Open(Of frmSaleWithoutStockSettlement)(_fx.Menu.SaleWithoutStockSettlementToolStripMenuItem)
        screen.txtProductCode.Text = "NOSTK"
        screen.btnSearch.PerformClick()
        ' The line shows the waiting-for-balance status.
        Assert.Equal("بانتظار رصيد", CStr(screen.dgvItems.Rows(0).Cells(screen.colStatus.Index).Value))
        ' A line with no balance cannot be chosen: select-all skips it and settling asks for a blue line.
        screen.chkSelectAll.Checked = True
        screen.btnSettle.PerformClick()
        Assert.Contains(_answers.Texts, Function(t) t.Contains("حدد سطرًا واحدًا على الأقل"))

        ' Ten strips arrive as a new opening entry dated today.
        StockMovementHelper.ApplyStockChange(_fx.Cs, StockMovementHelper.UnifiedStockChangeType.OpeningBalance, 303, 10D, Date.Now, "", "", Nothing, "", "", "OB2", Nothing, _fx.WarehouseId)
        ' Searching again reloads the line with its new status.
        screen.btnSearch.PerformClick()
        Assert.Equal("له رصيد", CStr(screen.dgvItems.Rows(0).Cells(screen.colStatus.Index).Value))
        screen.chkSelectAll.Checked = False
        ' Select-all is turned off and back on so that it selects again over the reloaded rows.
        screen.chkSelectAll.Checked = True
        screen.btnSettle.PerformClick()
        ' The message reports 2 settled in the smallest unit.
        Assert.Contains(_answers.Texts, Function(t) t.Contains("الكمية المسوّاة بالصغرى: 2"))
        ' The shortage row has Status 2 and no remaining base quantity.
        Assert.Equal("2:0", CStr(_fx.Scalar("SELECT CAST(Status AS nvarchar(5))+N':'+CAST(CAST(RemainingBaseQty AS int) AS nvarchar(10)) FROM dbo.SaleWithoutStock WHERE ProductID=303")))
        ' The settled line leaves the grid.
        Assert.Equal(0, screen.dgvItems.Rows.Count)
    End Sub

    ' A suspended delivery order goes out with the representative;
    ' a failure needs a reason, and with one the order closes. Each change leaves a log row.
    <Fact>
    Public Sub Fleet_TracksTheOrderFromOutToFailed()
        Dim id = SuspendDelivery(0D, 1D)
        Dim fleet = Open(Of frmFleetManagement)(_fx.Menu.FleetManagementToolStripMenuItem)
        ' Combines the delivery status with whether ClosedAt is set.
        Dim status = Function() CStr(_fx.Scalar("SELECT DeliveryStatus + N'|' + CASE WHEN ClosedAt IS NULL THEN N'open' ELSE N'closed' END FROM dbo.DeliveryFleetTracking WHERE InvoiceID=@p0", id))
        ' Clears the order grid's selection, selects only this invoice's row, and sets the note
        ' that the next action uses.
        Dim pick = Sub(note As String)
                       fleet.dgwOrders.ClearSelection()
                       fleet.dgwOrders.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("colInvoiceId").Value) = id).Selected = True
                       fleet.txtTrackingNote.Text = note
                   End Sub
        pick("")
        fleet.btnMarkOut.PerformClick()
        ' Marking the order out leaves tracking open.
        Assert.Equal("out_for_delivery|open", status())

        pick("")
        fleet.btnMarkFailed.PerformClick()
        ' With an empty note, the failure is refused with a request for a reason.
        Assert.Contains(_answers.Texts, Function(t) t.Contains("يرجى كتابة سبب"))
        ' The refused failure leaves the status unchanged.
        Assert.Equal("out_for_delivery|open", status())
        pick("العميل لا يرد")
        fleet.btnMarkFailed.PerformClick()
        ' With a reason given, the order fails and tracking closes.
        Assert.Equal("failed|closed", status())
        ' The newest log row records the change from out to failed.
        Assert.Equal("out_for_delivery>failed", CStr(_fx.Scalar("SELECT TOP 1 OldStatus + N'>' + NewStatus FROM dbo.DeliveryFleetLog WHERE InvoiceID=@p0 ORDER BY FleetLogID DESC", id)))
        ' One log row records the change to out for delivery, so marking the order out was logged
        ' once.
        Assert.Equal(1L, CLng(_fx.Scalar("SELECT COUNT(*) FROM dbo.DeliveryFleetLog WHERE InvoiceID=@p0 AND NewStatus=N'out_for_delivery'", id)))
    End Sub

    ''' <summary>Runs the UI until the promotions screen's message changes from what it was.</summary>
    Private Shared Function AwaitMessage(screen As frmPromotions, before As String) As String
        ' Pumps the UI until the message label changes. Tests capture the old text before each
        ' click and pass it in here.
        MessageBoxAnswers.Pump(Function() screen.message.Text <> before)
        Return screen.message.Text
    End Function

    ' A "buy 2 get 1" offer on a chosen product is saved with its product and switched off;
    ' an offer that ends before it starts is refused.
    <Fact>
    Public Sub Promotions_SaveAndToggleAnOffer()
        ' Price 30 and no stock.
        AddProduct(304, "PROMO1", 30D, 15D, 0D)
        Dim screen = Open(Of frmPromotions)(_fx.Menu.PromotionsToolStripMenuItem)
        ' Waits until the offers grid is bound.
        MessageBoxAnswers.Pump(Function() screen.offers.DataSource IsNot Nothing)
        screen.query.Text = "PROMO1"
        screen.search.PerformClick()
        ' Waits until the search button is enabled again and the grid holds one product.
        MessageBoxAnswers.Pump(Function() screen.search.Enabled AndAlso screen.products.Rows.Count = 1)
        screen.offerTitle.Text = "اشتري 2 واحصل على 1"
        screen.kind.SelectedIndex = 2
        ' Buy 2, get 1 free.
        screen.buy.Value = 2
        screen.gift.Value = 1
        Dim row = CType(screen.products.DataSource, DataTable).Rows(0)
        ' 20 equals 30 × 2 / 3: three units for the price of two.
        Assert.Equal(20D, CDec(row("بعد العرض")))
        ' The product is ticked in the bound table itself.
        row("اختيار") = True
        Dim shown = screen.message.Text
        screen.save.PerformClick()
        Assert.StartsWith("تم حفظ العرض", AwaitMessage(screen, shown))
        Dim offer = Function() CStr(_fx.Scalar("SELECT o.Kind+N'|'+CAST(o.BuyQty AS nvarchar(5))+N'|'+CAST(o.GiftQty AS nvarchar(5))+N'|'+CAST(CAST(o.IsActive AS int) AS nvarchar(1))+N'|'+CAST(pp.ProductID AS nvarchar(10)) FROM dbo.FenvizoPromotion o JOIN dbo.FenvizoPromotionProduct pp ON pp.PromotionID=o.PromotionID WHERE o.Title=@p0", "اشتري 2 واحصل على 1"))
        ' Kind, buy quantity, gift quantity, active flag and product: the new offer is active and
        ' linked to 304.
        Assert.Equal("Gift|2|1|1|304", offer())

        ' The first offer row becomes the current row, and the toggle applies to it.
        screen.offers.CurrentCell = screen.offers.Rows(0).Cells(0)
        screen.toggle.PerformClick()
        ' Pumps the UI until the offer's active flag reads 0.
        MessageBoxAnswers.Pump(Function() offer() = "Gift|2|1|0|304")

        ' The offer count before the bad save.
        Dim offers = CLng(_fx.Scalar("SELECT COUNT(*) FROM dbo.FenvizoPromotion"))
        screen.offerTitle.Text = "عرض خاطئ"
        screen.starts.Value = Date.Today
        ' The end date falls before the start date.
        screen.ends.Value = Date.Today.AddDays(-1)
        shown = screen.message.Text
        screen.save.PerformClick()
        ' The save is refused with this exact message.
        Assert.Equal("تعذر الحفظ: أدخل عنوان العرض وفترة صحيحة.", AwaitMessage(screen, shown))
        ' The refused save adds no offer.
        Assert.Equal(offers, CLng(_fx.Scalar("SELECT COUNT(*) FROM dbo.FenvizoPromotion")))
    End Sub
End Class

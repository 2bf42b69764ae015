Imports System.Data.SqlClient
Imports System.Reflection
Imports Sales_and_Inventory_System

' Double-entry accounting on the SQL Server stand-in. The databases are made by the
' program's own first-run setup; the screens open from the main menu's accounting items.
Public Class AccountingFixture
    Implements IDisposable

    ''' <summary>
    ''' Connection string of the fixture's own database, as CreateDatabase returned it; Scalar,
    ''' JournalTotals and the Sell lookups all read through it.
    ''' </summary>
    Public ReadOnly Cs As String
    ''' <summary>
    ''' Read during field initialization, before the constructor body runs CreateDatabase, so it
    ''' holds the working connection from before the fixture; Dispose puts it back.
    ''' </summary>
    Private ReadOnly _savedConnection As String = AppRuntimeSettings.GetSettingValue("Database", "ConnectionString", "")
    ''' <summary>
    ''' Assigned right after CreateDatabase has switched the setting; Use restores it, and Unstarted
    ''' swaps only its InitialCatalog to reach a restored copy.
    ''' </summary>
    Private ReadOnly _connection As String
    ''' <summary>
    ''' Backup file in the temp folder; WITH INIT on the BACKUP overwrites it on every fixture
    ''' construction.
    ''' </summary>
    Private ReadOnly _unstarted As String = IO.Path.Combine(IO.Path.GetTempPath(), "AccountingTests.bak")

    ''' <summary>
    ''' A database holding 50 tablets of Panadol (cost 6, price 10) counted before today, whose
    ''' accounting starts today through the start wizard's own steps.
    ''' </summary>
    Public Sub New()
        Cs = CreateDatabase("AccountingTests")
        _connection = AppRuntimeSettings.GetSettingValue("Database", "ConnectionString", "")
        ' The backup is taken before any start step below, so each copy restored by Unstarted has
        ' accounting not yet started; taken after the start, the wizard tests would find
        ' accounting already running.
        Exec(Cs, "BACKUP DATABASE [AccountingTests] TO DISK=N'" & _unstarted & "' WITH INIT")
        ' Reads the start state, saves a cutover plan for today, then starts from a freshly
        ' prepared draft; the client-start test repeats the first two calls on its restored copy
        ' before opening its screen.
        AccountingStartWizardHelper.ReadAccountingStartState(Cs)
        AccountingCutoverHelper.SaveAccountingCutoverPlan(Cs, Date.Today, "الفرع الرئيسي", "admin")
        AccountingStartWizardHelper.StartAccountingFromDraft(Cs, AccountingStartWizardHelper.PrepareAccountingStartDraft(Cs), "admin")
    End Sub

    ''' <summary>A new client database, made the working one, with the product, stocked unless told not.</summary>
    Friend Shared Function CreateDatabase(name As String, Optional stocked As Boolean = True) As String
        ' The port is taken only from the SQL_STANDIN_PORT environment variable; the sa login and
        ' password are fixed.
        Dim server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";User ID=sa;Password=x;"
        Dim created As Boolean, err = "", dbCs = ""
        ' The first-run setup runs inside a MessageBoxAnswers scope, which ends before the
        ' connection setting is changed.
        Using New MessageBoxAnswers()
            ' dbCs, created and err are filled through ByRef; a False result turns err into an
            ' exception, so the fixture (or the calling test) fails here.
            If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, dbCs, created, err, name) Then Throw New InvalidOperationException(err)
        End Using
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", dbCs)
        Dim cs = ModCS.cs
        ' The runtime schema is warmed up before the product row is inserted.
        frmPOS.WarmUpRuntimeSchema(cs)
        ' Product 102 with cost 6 and price 10, the same id, code, barcode and prices Sell puts
        ' into the sale grid.
        Exec(cs, "INSERT dbo.Product(PID,ProductCode,ProductName,Barcode,CostPrice,SellingPrice,Discount,VAT,OpeningStock,ReorderPoint,SubCategoryID,Description) VALUES(102,N'TAB1',N'Panadol',N'6220002',6,10,0,0,0,0,1,N'')")
        ' Without stock the database keeps the product but no opening quantity, as the no-stock
        ' wizard test needs.
        If Not stocked Then Return cs
        ' .Value throws if the helper gives back no warehouse id.
        Dim warehouse = WarehouseHelper.GetDefaultWarehouseId(cs, WarehouseHelper.WarehouseDefaultRoleSale, True).Value
        ' Opening balance of 50 dated yesterday, so it is counted before a start day of today; 50
        ' x 6 gives the 300 the wizard tests expect on account 104.
        StockMovementHelper.ApplyStockChange(cs, StockMovementHelper.UnifiedStockChangeType.OpeningBalance, 102, 50D, Date.Now.AddDays(-1), "", "", Nothing, "", "", "OB", Nothing, warehouse)
        Return cs
    End Function

    Public Shared Sub Exec(cs As String, sql As String)
        TestSql.Exec(cs, sql)
    End Sub

    ''' <summary>A copy of the database as it was before accounting started, made the working one.</summary>
    Public Function Unstarted(name As String) As String
        ' Runs on the fixture's connection; WITH REPLACE lets a name already used be restored
        ' over.
        Exec(Cs, "RESTORE DATABASE [" & name & "] FROM DISK=N'" & _unstarted & "' WITH REPLACE")
        ' Same server and login as the fixture, only the catalog changed to the restored copy.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", New SqlConnectionStringBuilder(_connection) With {.InitialCatalog = name}.ConnectionString)
        Return ModCS.cs
    End Function

    ''' <summary>Makes the fixture's database the working one again.</summary>
    Public Sub Use()
        ' Tests that switch to another database call this in Finally, so later tests on the shared
        ' fixture act on its own database again.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", _connection)
    End Sub

    Public Function Scalar(sql As String) As Object
        ' Gives the first column of the first row; a query with no rows makes Rows(0) throw, and a
        ' NULL comes back as DBNull.
        Return AccountingJournalHelper.ReadAccountingTable(Cs, sql).Rows(0)(0)
    End Function

    ''' <summary>Each journal's totals as "debit/credit", by journal id.</summary>
    Public Function JournalTotals(where As String) As List(Of String)
        ' One entry per matching journal, ordered by journal id.
        Return JournalTotals(Cs, where)
    End Function

    Public Shared Function JournalTotals(cs As String, where As String) As List(Of String)
        ' The where text is pasted into the SQL as is; the inner join drops journals without
        ' lines, and sums are cast to two decimals and formatted "0.00", e.g. a sale posting 48 on
        ' each side reads "48.00/48.00".
        Return AccountingJournalHelper.ReadAccountingTable(cs, "SELECT CAST(SUM(l.Debit) AS decimal(18,2)) D,CAST(SUM(l.Credit) AS decimal(18,2)) C FROM dbo.AccountingJournal j JOIN dbo.AccountingJournalLine l ON l.JournalID=j.JournalID WHERE " & where & " GROUP BY j.JournalID ORDER BY j.JournalID").
            Rows.Cast(Of DataRow)().Select(Function(r) CDec(r(0)).ToString("0.00") & "/" & CDec(r(1)).ToString("0.00")).ToList()
    End Function

    ''' <summary>A completed cash sale of the given tablets at the point of sale the login chose.</summary>
    Public Function Sell(qty As Decimal, ByRef invoiceNo As String) As Integer
        ' The point of sale is the finance account with the lowest AccountID among those of
        ' AccountType 1; Dispose clears it through ResetFinanceRuntimeContext.
        FinanceRuntimeContext.CurrentPosPointId = CInt(Scalar("SELECT MIN(AccountID) FROM dbo.FinanceAccount WHERE AccountType=1"))
        Using sale As New frmPOS()
            sale.lblUser.Text = "admin"
            sale.lblUserType.Text = "Admin"
            ' Showing the form and pumping messages lets its load handlers run before the product
            ' row is added.
            sale.Show()
            Application.DoEvents()
            ' qty tablets at price 10, so a sale of 3 comes to 30.
            sale.AddSelectedSaleProductToGrid(102, "TAB1", "Panadol", "6220002", 6D, 10D, 0D, "", qty, 1, "")
            Dim id = sale.PersistInvoice(True, False, sale.BuildPaymentParts(1, False), 1, "admin")
            ' The invoice number is read from the form after it persisted, for ReturnOne to load.
            invoiceNo = sale.txtInvoiceNo.Text
            Return id
        End Using
    End Function

    ''' <summary>A return of one tablet of the sale, refunded to the first refund account.</summary>
    Public Function ReturnOne(invoiceNo As String) As Integer
        Using answers As New MessageBoxAnswers(), ret As New frmSalesReturn()
            ret.Show()
            Application.DoEvents()
            ' The first refund account is chosen before the invoice is loaded.
            ret.cmbRefundAccount.SelectedIndex = 0
            ' LoadInvoice must succeed; the sale has a single line, so row 0 below is that line.
            Assert.True(ret.LoadInvoice(invoiceNo))
            ' Each call returns exactly one tablet, so two calls on a sale of 3 still leave one
            ' unreturned.
            ret.dgw.Rows(0).Cells("colReturnQty").Value = 1D
            Return ret.PersistReturn("admin")
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clears the point of sale set by Sell, then restores the connection from before the
        ' fixture.
        FinanceRuntimeContext.ResetFinanceRuntimeContext()
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", _savedConnection)
    End Sub
End Class

''' <summary>The main menu for the admin user; message boxes are answered Yes and new dialogs handed to OnDialog.</summary>
Friend NotInheritable Class AccountingUi
    Implements IDisposable

    ''' <summary>
    ''' Text of each message box the timer answered, in the order seen; tests read it after the
    ''' dialogs close.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)()
    ''' <summary>
    ''' Called once for each modal form the timer sees.
    ''' </summary>
    Public OnDialog As Action(Of Form)
    Public ReadOnly Menu As New frmMainMenu()
    Private ReadOnly _seen As New HashSet(Of Form)()
    ''' <summary>
    ''' Its ticks run on the UI thread while DoEvents or a modal loop pumps messages, which is how
    ''' dialogs opened by a click get handled.
    ''' </summary>
    Private WithEvents _timer As New Timer With {.Interval = 30}

    Public Sub New()
        Menu.lblUser.Text = "admin"
        Menu.lblUserType.Text = "Admin"
        Menu.Show()
        _timer.Start()
    End Sub

    ''' <summary>
    ''' Clicks the item, pumps once and returns the newest open form of type T; Last throws if the
    ''' click opened none.
    ''' </summary>
    Public Function Open(Of T As Form)(item As ToolStripMenuItem) As T
        item.PerformClick()
        Application.DoEvents()
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    Private Sub Answer(sender As Object, e As EventArgs) Handles _timer.Tick
        ' Open forms are copied to an array because closing a message box changes
        ' Application.OpenForms during the loop.
        For Each f In Application.OpenForms.Cast(Of Form)().ToArray()
            If f.GetType().Name = "MessageBoxForm" Then
                ' The message text is read from the message box form's private msgbox_text field
                ' by reflection; setting DialogResult to Yes then closes the box.
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.DialogResult = DialogResult.Yes
            ElseIf f.Modal AndAlso _seen.Add(f) AndAlso OnDialog IsNot Nothing Then
                Dim dialog = f
                ' BeginInvoke runs the handler after this tick returns, inside the dialog's own
                ' modal loop, so the handler's WaitFor loops do not run inside the timer event.
                f.BeginInvoke(Sub() OnDialog(dialog))
            End If
        Next
    End Sub

    ''' <summary>Pumps messages until the condition holds (30 seconds at most).</summary>
    Public Shared Sub WaitFor(condition As Func(Of Boolean))
        ' A timeout is not an error: the loop just stops after 30 seconds and the test's asserts
        ' catch an unmet condition.
        Dim until = Date.Now.AddSeconds(30)
        While Not condition() AndAlso Date.Now < until
            ' Pumping keeps the timer, background completions and dialogs moving; the 20 ms sleep
            ' keeps the loop from spinning.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Public Shared Function Field(Of T)(owner As Object, name As String) As T
        ' Reads a private instance field by name from the object's own runtime type; a wrong name
        ' makes GetField return Nothing and GetValue throw.
        Return CType(owner.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner), T)
    End Function

    ''' <summary>
    ''' Depth-first, each control before its children, so nested panels and tab pages are searched
    ''' too.
    ''' </summary>
    Public Shared Iterator Function All(root As Control) As IEnumerable(Of Control)
        For Each child As Control In root.Controls
            Yield child
            For Each inner In All(child)
                Yield inner
            Next
        Next
    End Function

    Public Shared Function Find(Of T As Control)(root As Control, text As String) As T
        ' First throws when no control of type T has exactly that text.
        Return All(root).OfType(Of T)().First(Function(c) c.Text = text)
    End Function

    ''' <summary>Types the file name into Mono's save dialog and presses Save, once its folder listing
    ''' (a worker thread that fails when the dialog closes under it) has had a second to finish.</summary>
    Public Shared Sub SaveAs(dialog As Form, file As String)
        ' The wait goes through WaitFor, so messages keep pumping during the second.
        Dim settled = Date.Now.AddSeconds(1)
        WaitFor(Function() Date.Now > settled)
        ' The file name box is a control of exactly type ComboBox, not a subclass, whose text
        ' holds no "(*.", which leaves out the file type filter.
        All(dialog).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("(*.")).Text = file
        ' The & of a mnemonic is stripped before comparing with Save.
        All(dialog).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
    End Sub

    ''' <summary>Clicks a button by its text, bringing forward the tab page it sits on.</summary>
    Public Shared Sub Click(root As Control, text As String)
        Dim button = Find(Of Button)(root, text)
        Dim c As Control = button
        While c IsNot Nothing
            ' Each tab page on the way up is selected in its parent TabControl, because
            ' PerformClick raises no Click for a button that cannot be selected, as on a hidden
            ' tab.
            If TypeOf c Is TabPage Then CType(c.Parent, TabControl).SelectedTab = CType(c, TabPage)
            c = c.Parent
        End While
        ' Pumps once so the tab switch takes effect before the click.
        Application.DoEvents()
        button.PerformClick()
    End Sub

    ''' <summary>The journal screen from the general daybook item, once its chart has loaded.</summary>
    Public Function OpenJournal() As frmAccountingJournal
        Dim journal = Open(Of frmAccountingJournal)(Menu.GeneralDaybookToolStripMenuItem)
        ' The journal screen loads its chart in the background; its controls are fetched by field
        ' name, and the test waits until the tabs are enabled and the tree has nodes.
        WaitFor(Function() Field(Of TabControl)(journal, "tabs").Enabled AndAlso Field(Of TreeView)(journal, "tree").Nodes.Count > 0)
        Return journal
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every open form is closed, the main menu included; the array copy is needed because
        ' closing changes OpenForms.
        For Each f In Application.OpenForms.Cast(Of Form)().ToArray()
            f.Close()
        Next
        _timer.Stop()
    End Sub
End Class

''' <summary>
''' One AccountingFixture is shared by all tests of the class, so sales and journals from one test
''' stay in the database the others read.
''' </summary>
Public Class AccountingTests
    Implements IClassFixture(Of AccountingFixture)

    Private ReadOnly _fx As AccountingFixture

    Public Sub New(fx As AccountingFixture)
        _fx = fx
    End Sub

    ' A sale of 3 (30 cash, cost 18), a return of one (10, cost 6) and 40 paid into the safe,
    ' posted by the automation screen's run button into balanced journals.
    <Fact>
    Public Sub Automation_PostsSaleReturnAndCashMovementIntoBalancedJournals()
        Dim invoiceNo As String = ""
        ' Three tablets sold (30), then one returned (10); the existing figures give cost 18 and
        ' 6.
        Dim saleId = _fx.Sell(3D, invoiceNo)
        Dim returnId = _fx.ReturnOne(invoiceNo)
        ' The safe is the lowest AccountID among finance accounts of AccountType 0.
        Dim safeId = CInt(_fx.Scalar("SELECT MIN(AccountID) FROM dbo.FinanceAccount WHERE AccountType=0"))
        Dim movement = FinanceMovementHelper.SaveFinanceMovement(_fx.Cs, New FinanceMovementSaveRequest With {
            .MovementDate = Date.Now, .OperationName = "توريد", .FromTypeKey = "OTHER", .FromEntityCode = "ACCOUNT-NOTIFICATION", .FromEntityName = "تسوية",
            .ToTypeKey = "SAFE", .ToEntityId = safeId, .ToEntityName = "الخزنة الرئيسية", .Reason = "توريد نقدية", .Amount = 40D, .UserId = "admin"})
        ' On failure the helper's message becomes the assert text.
        Assert.True(movement.Success, movement.Message)
        Using ui As New AccountingUi()
            ui.OnDialog = Sub(dialog)
                              ' Only the automation dialog is handled; other modals are left
                              ' alone.
                              If TypeOf dialog IsNot frmAccountingAutomation Then Return
                              Dim actions = AccountingUi.Field(Of FlowLayoutPanel)(dialog, "actions")
                              ' Runs only once the action panel is enabled, i.e. after the
                              ' screen's first load.
                              AccountingUi.WaitFor(Function() actions.Enabled)
                              AccountingUi.Click(dialog, "ترحيل وتحديث")
                              ' Three sources (sale, return, movement) give at least three grid
                              ' rows, and the panel is enabled again when the run has finished.
                              AccountingUi.WaitFor(Function() AccountingUi.Field(Of DataGridView)(dialog, "grid").Rows.Count >= 3 AndAlso actions.Enabled)
                              dialog.Close()
                          End Sub
            ' The click stays inside the automation dialog's modal loop until the handler closes
            ' it, so the attempts are read only after the run.
            AccountingUi.Click(ui.OpenJournal(), "إعداد ومتابعة الترحيل التلقائي")
        End Using
        ' All attempts are joined into one string so each source can be checked with a substring
        ' match.
        Dim attempts = String.Join(" | ", AccountingJournalHelper.ReadAccountingTable(_fx.Cs, "SELECT SourceKind+' '+CAST(SourceID AS nvarchar(10))+' '+State+' '+Message FROM dbo.AccountingAutoAttempt").Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))))
        For Each source In {"SALE " & saleId, "RETURN " & returnId, "MOVEMENT " & movement.MovementId}
            Assert.Contains(source & " POSTED", attempts)
        Next
        ' The sale's journal balances at 48 each side: 30 of cash and sales plus 18 of cost and
        ' stock.
        Assert.Equal({"48.00/48.00"}, _fx.JournalTotals("j.JournalID=(SELECT JournalID FROM dbo.AccountingSalesPosting WHERE InvoiceID=" & saleId & ")"))
        ' CurrentReturnJournalSql is used as a table expression that gives each return's current
        ' journal; 10 + 6 = 16.
        Assert.Equal({"16.00/16.00"}, _fx.JournalTotals("j.JournalID=(SELECT JournalID FROM " & AccountingJournalHelper.CurrentReturnJournalSql & " r WHERE ReturnID=" & returnId & ")"))
        ' A cash movement posts a single 40 on each side.
        Assert.Equal({"40.00/40.00"}, _fx.JournalTotals("j.JournalID=(SELECT JournalID FROM dbo.AccountingAutoPosting WHERE SourceKind='MOVEMENT' AND SourceID=" & movement.MovementId & ")"))
    End Sub

    ' A journal typed into the new-journal tab is posted as one balanced entry.
    <Fact>
    Public Sub Journal_ManualEntryIsPostedBalanced()
        Dim cash = CInt(_fx.Scalar("SELECT AccountID FROM dbo.AccountingAccount WHERE Code='101'"))
        Dim capital = CInt(_fx.Scalar("SELECT AccountID FROM dbo.AccountingAccount WHERE Code='301'"))
        Using ui As New AccountingUi()
            Dim journal = ui.OpenJournal()
            Dim lines = AccountingUi.Field(Of DataGridView)(journal, "linesGrid")
            ' Cells are filled in grid column order: account id, debit, credit, line text.
            lines.Rows.Add(cash, "250", "0", "إيداع نقدي")
            lines.Rows.Add(capital, "0", "250", "زيادة رأس المال")
            AccountingUi.Field(Of TextBox)(journal, "descriptionBox").Text = "زيادة رأس المال نقدًا"
            AccountingUi.Click(journal, "حفظ وترحيل")
            ' Checked while the UI is still open, from the messages the timer answered.
            Assert.Contains(ui.Messages, Function(m) m.StartsWith("تم ترحيل القيد رقم"))
        End Using
        ' The journal is found by the description typed above.
        Assert.Equal({"250.00/250.00"}, _fx.JournalTotals("j.Description=N'زيادة رأس المال نقدًا'"))
    End Sub

    ' Opens the start wizard from the journal screen, saves today as the start day, waits for step 4
    ' to read readyText, does beforeStart, starts accounting and gives the banner it then shows.
    Private Shared Function StartFromTheWizard(ui As AccountingUi, readyText As String, Optional beforeStart As Action(Of Form) = Nothing) As String
        ' Set inside the dialog handler before it closes the wizard; the click on the journal
        ' screen returns only after that, so the value is ready to return.
        Dim banner = ""
        ui.OnDialog = Sub(dialog)
                          If TypeOf dialog IsNot frmAccountingStartWizard Then Return
                          Dim step4 = AccountingUi.Field(Of Label)(dialog, "step4Status")
                          ' Waits for step 4 to show a status and for the wait cursor to clear
                          ' before saving the start day.
                          AccountingUi.WaitFor(Function() step4.Text <> "" AndAlso Not dialog.UseWaitCursor)
                          AccountingUi.Click(dialog, "حفظ يوم البداية")
                          ' readyText is the start of step 4's status after saving; each test
                          ' passes the status it expects.
                          AccountingUi.WaitFor(Function() step4.Text.StartsWith(readyText) AndAlso Not dialog.UseWaitCursor)
                          If beforeStart IsNot Nothing Then beforeStart(dialog)
                          AccountingUi.Click(dialog, "ابدأ الحسابات")
                          ' If the banner never reads the running text within 30 seconds, the text
                          ' it has is returned anyway and the caller's asserts judge it.
                          AccountingUi.WaitFor(Function() AccountingUi.Field(Of Label)(dialog, "banner").Text = "✓ الحسابات شغالة")
                          banner = AccountingUi.Field(Of Label)(dialog, "banner").Text
                          dialog.Close()
                      End Sub
        AccountingUi.Click(ui.OpenJournal(), "بدء الحسابات خطوة بخطوة (الأسهل)")
        Return banner
    End Function

    ' The start wizard, opened from the journal screen, starts accounting today with the
    ' stock counted before it (50 x 6) against the opening differences under review.
    <Fact>
    Public Sub StartWizard_StartsAccountingWithTheStockOnHand()
        Try
            ' Works on a restored copy from before the start, since the fixture itself has already
            ' started accounting.
            Dim cs = _fx.Unstarted("AccountingWizard")
            Using ui As New AccountingUi()
                StartFromTheWizard(ui, "جاهز")
            End Using
            Dim opening = AccountingJournalHelper.ReadAccountingTable(cs, "SELECT o.StartDate,a.Code,l.Debit,l.Credit FROM dbo.AccountingOpening o JOIN dbo.AccountingJournalLine l ON l.JournalID=o.JournalID JOIN dbo.AccountingAccount a ON a.AccountID=l.AccountID ORDER BY l.LineID")
            Assert.Equal(Date.Today, CDate(opening.Rows(0)("StartDate")))
            ' Product 102's 50 x 6 = 300 is debited to account 104 and credited to OPEN-PENDING.
            Assert.Equal({"104 300.00/0.00", "OPEN-PENDING 0.00/300.00"}, opening.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Code")) & " " & CDec(r("Debit")).ToString("0.00") & "/" & CDec(r("Credit")).ToString("0.00")))
        Finally
            ' Puts the fixture's database back even if an assert failed.
            _fx.Use()
        End Try
    End Sub

    ' Of two counted items without a cost (Aspirin 10, Zyrtec 20), the cost of 4 typed
    ' in Zyrtec's row of the list sorted by name goes to Zyrtec, whose 80 joins Panadol's 300.
    <Fact>
    Public Sub StartWizard_CostTypedInTheSortedListValuesItsOwnItem()
        Try
            Dim cs = _fx.Unstarted("AccountingWizardCosts")
            AccountingFixture.Exec(cs, "INSERT dbo.Product(PID,ProductCode,ProductName,Barcode,CostPrice,SellingPrice,Discount,VAT,OpeningStock,ReorderPoint,SubCategoryID,Description) VALUES(103,N'TAB3',N'Aspirin',N'6220003',0,5,0,0,0,0,1,N''),(104,N'TAB4',N'Zyrtec',N'6220004',0,8,0,0,0,0,1,N'')")
            Dim warehouse = WarehouseHelper.GetDefaultWarehouseId(cs, WarehouseHelper.WarehouseDefaultRoleSale, True).Value
            ' Ten of product 103 and twenty of product 104, both priced at cost 0.
            For Each item In {({103, 10D}), ({104, 20D})}
                StockMovementHelper.ApplyStockChange(cs, StockMovementHelper.UnifiedStockChangeType.OpeningBalance, CInt(item(0)), item(1), Date.Now.AddDays(-1), "", "", Nothing, "", "", "OB", Nothing, warehouse)
            Next
            Using ui As New AccountingUi()
                StartFromTheWizard(ui, "جاهز", Sub(dialog)
                                                   Dim problems = AccountingUi.Field(Of DataGridView)(dialog, "problems")
                                                   ' Sorting descending by Label moves rows away from
                                                   ' their load order, so the cost must land on the
                                                   ' row's own item and not on the one at that position
                                                   ' before.
                                                   problems.Sort(problems.Columns("Label"), System.ComponentModel.ListSortDirection.Descending)
                                                   problems.CurrentCell = problems.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("Label").Value).Contains("Zyrtec")).Cells("Cost")
                                                   problems.BeginEdit(True)
                                                   problems.EditingControl.Text = "4"
                                                   problems.EndEdit()
                                                   ' One row left means only product 103 still has no
                                                   ' cost.
                                                   AccountingUi.WaitFor(Function() problems.Rows.Count = 1)
                                               End Sub)
            End Using
            ' Product 104's 20 x 4 = 80 joins 102's 300, so OPEN-PENDING is credited 300 + 80 =
            ' 380; product 103, still without cost, adds no line.
            Assert.Equal({"104 300.00/0.00", "104 80.00/0.00", "OPEN-PENDING 0.00/380.00"}, AccountingJournalHelper.ReadAccountingTable(cs, "SELECT a.Code,l.Debit,l.Credit FROM dbo.AccountingOpening o JOIN dbo.AccountingJournalLine l ON l.JournalID=o.JournalID JOIN dbo.AccountingAccount a ON a.AccountID=l.AccountID ORDER BY l.LineID").
                Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Code")) & " " & CDec(r("Debit")).ToString("0.00") & "/" & CDec(r("Credit")).ToString("0.00")))
        Finally
            _fx.Use()
        End Try
    End Sub

    ' A pharmacy with products but no stock, started from the wizard once its warning is
    ' answered Yes, starts from zero, and the automation then posts its cash movement.
    <Fact>
    Public Sub StartWizard_StartsAPharmacyWithoutStockFromZero()
        Try
            ' Product only, no opening stock.
            Dim cs = AccountingFixture.CreateDatabase("AccountingNoStock", stocked:=False)
            Dim banner = ""
            ' Declared outside the Using so its Messages can still be read after Dispose.
            Dim ui As New AccountingUi()
            Using ui
                banner = StartFromTheWizard(ui, "مفيش بضاعة")
            End Using
            ' The no-stock warning must have been shown and answered Yes by the timer.
            Assert.Contains(ui.Messages, Function(m) m.EndsWith("متأكد إن الصيدلية مفيهاش بضاعة؟"))
            Assert.Equal("✓ الحسابات شغالة", banner)
            Dim safeId = CInt(AccountingJournalHelper.ReadAccountingTable(cs, "SELECT MIN(AccountID) FROM dbo.FinanceAccount WHERE AccountType=0").Rows(0)(0))
            Dim movement = FinanceMovementHelper.SaveFinanceMovement(cs, New FinanceMovementSaveRequest With {
                .MovementDate = Date.Now, .OperationName = "توريد", .FromTypeKey = "OTHER", .FromEntityCode = "ACCOUNT-NOTIFICATION", .FromEntityName = "تسوية",
                .ToTypeKey = "SAFE", .ToEntityId = safeId, .ToEntityName = "الخزنة الرئيسية", .Reason = "توريد نقدية", .Amount = 40D, .UserId = "admin"})
            ' Runs the automation directly instead of through its screen.
            AccountingOperationalPostingHelper.RunAutomaticAccounting(cs)
            Assert.Equal({"40.00/40.00"}, AccountingFixture.JournalTotals(cs, "j.JournalID=(SELECT JournalID FROM dbo.AccountingAutoPosting WHERE SourceKind='MOVEMENT' AND SourceID=" & movement.MovementId & ")"))
        Finally
            _fx.Use()
        End Try
    End Sub

    ' The new-client start prepares the balances carried in, values the stock, keeps them as a
    ' draft, exports the review to Excel and starts on a provisional opening.
    <Fact>
    Public Sub ClientStart_DraftIsExportedAndApprovedAsProvisionalOpening()
        ' A unique temp file name, so runs do not collide.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Try
            Dim cs = _fx.Unstarted("AccountingClientStart")
            Dim status As String = ""
            ' Same start steps the fixture ran, repeated on the restored copy before its screen
            ' opens.
            AccountingStartWizardHelper.ReadAccountingStartState(cs)
            AccountingCutoverHelper.SaveAccountingCutoverPlan(cs, Date.Today, "الفرع الرئيسي", "admin")
            Using ui As New AccountingUi()
                ui.OnDialog = Sub(dialog)
                                  ' The only other modal here is the save dialog of the export,
                                  ' answered with the temp file.
                                  If TypeOf dialog IsNot frmAccountingClientStart Then
                                      AccountingUi.SaveAs(dialog, file)
                                      Return
                                  End If
                                  Dim grid = AccountingUi.Field(Of DataGridView)(dialog, "grid")
                                  AccountingUi.Click(dialog, "تجهيز من بيانات النقل")
                                  AccountingUi.WaitFor(Function() grid.Rows.Count > 0 AndAlso grid.Enabled)
                                  ' One tablet is the cost unit of the stock rows left without one.
                                  AccountingUi.Click(dialog, "تطبيقه على المخزون المعروض الفارغ")
                                  AccountingUi.Click(dialog, "حساب قيمة المخزون والإجماليات")
                                  AccountingUi.Click(dialog, "حفظ مسودة")
                                  AccountingUi.Click(dialog, "تصدير المعروض Excel")
                                  AccountingUi.Click(dialog, "اعتماد افتتاحي مؤقت")
                                  ' Waits for the provisional opening to be recorded before
                                  ' reading the status.
                                  AccountingUi.WaitFor(Function() AccountingUi.Field(Of Label)(dialog, "status").Text.StartsWith("تم تسجيل القيد"))
                                  ' Status and all messages are joined, so a failed assert shows
                                  ' what the screen reported.
                                  status = AccountingUi.Field(Of Label)(dialog, "status").Text & " | " & String.Join(" | ", ui.Messages)
                                  dialog.Close()
                              End Sub
                AccountingUi.Click(ui.OpenJournal(), "تجهيز بداية عميل جديد")
            End Using
            Assert.StartsWith("تم تسجيل القيد", status)
            ' Saving the draft leaves exactly one draft row.
            Assert.Equal(1, CInt(AccountingJournalHelper.ReadAccountingTable(cs, "SELECT COUNT(*) FROM dbo.AccountingClientStartDraft").Rows(0)(0)))
            ' The provisional opening is opening ID 1 and balances at 300, the stock valued at 50
            ' x 6.
            Assert.Equal({"300.00/300.00"}, AccountingFixture.JournalTotals(cs, "j.JournalID=(SELECT JournalID FROM dbo.AccountingOpening WHERE ID=1)"))
            Using book As New ClosedXML.Excel.XLWorkbook(file)
                Dim sheet = book.Worksheet("المراجعة")
                Assert.StartsWith("تجهيز بداية عميل جديد", sheet.Cell(1, 1).GetString())
                Assert.Equal("مخزون", sheet.Cell(4, 1).GetString())
                ' Row 4 of the review sheet is the stock row, valued at 300 in column 6.
                Assert.Equal(300D, sheet.Cell(4, 6).GetValue(Of Decimal)())
            End Using
        Finally
            _fx.Use()
        End Try
    End Sub

    ' The trial balance from the main menu balances and goes to Excel.
    <Fact>
    Public Sub Reports_TrialBalanceBalancesAndIsExported()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Using ui As New AccountingUi()
            ' Every modal in this test is the export's save dialog.
            ui.OnDialog = Sub(dialog) AccountingUi.SaveAs(dialog, file)
            Dim reports = ui.Open(Of frmAccountingReports)(ui.Menu.TrialBalanceToolStripMenuItem)
            Dim search = AccountingUi.Field(Of Button)(reports, "search"), export = AccountingUi.Field(Of Button)(reports, "export")
            ' Search becomes enabled after the report screen loads, and export after a search has
            ' filled the grid.
            AccountingUi.WaitFor(Function() search.Enabled)
            search.PerformClick()
            AccountingUi.WaitFor(Function() export.Enabled)
            Dim grid = AccountingUi.Field(Of DataGridView)(reports, "grid")
            ' The last grid row is the total row.
            Dim total = grid.Rows(grid.Rows.Count - 1)
            Assert.Equal("الإجمالي", total.Cells("الحساب").Value)
            Assert.Equal(total.Cells("ختامي مدين").Value, total.Cells("ختامي دائن").Value)
            ' At least the 300 of opening stock sits on the debit side.
            Assert.True(CDec(total.Cells("ختامي مدين").Value) >= 300D)
            export.PerformClick()
            Assert.Contains("تم تصدير التقرير.", ui.Messages)
        End Using
        Using book As New ClosedXML.Excel.XLWorkbook(file)
            Assert.Equal("ميزان مراجعة شجرة الحسابات", book.Worksheet("التقرير").Cell(1, 1).GetString())
        End Using
    End Sub
    ' Returns of one invoice are reversed newest first, only through their own current journal, and
    ' a repeated reversal hands back the first one.
    <Fact>
    Public Sub ReturnReversal_NewestFirstThroughItsOwnJournalAndOnce()
        Dim invoiceNo As String = ""
        _fx.Sell(3D, invoiceNo)
        Dim older = _fx.ReturnOne(invoiceNo), newer = _fx.ReturnOne(invoiceNo)
        ' Posts both returns so each has a current journal to reverse.
        AccountingOperationalPostingHelper.RunAutomaticAccounting(_fx.Cs)
        Dim journalOf = Function(id As Integer) CInt(_fx.Scalar("SELECT JournalID FROM " & AccountingJournalHelper.CurrentReturnJournalSql & " p WHERE ReturnID=" & id))
        Dim olderJournal = journalOf(older), newerJournal = journalOf(newer)
        Dim reverse = Function(id As Integer, journal As Integer, reason As String) AccountingReturnReversalHelper.ReverseReviewedReturn(_fx.Cs, id, journal, Date.Today, reason, "admin")

        ' The older return cannot be reversed while a newer one of the same invoice is still in
        ' place.
        Assert.Contains("اعكس المرتجعات من الأحدث", Assert.Throws(Of ApplicationException)(Function() reverse(older, olderJournal, "خطأ إدخال")).Message)
        ' The journal given must be the return's own current journal.
        Assert.Contains("لا يطابق المرتجع", Assert.Throws(Of ApplicationException)(Function() reverse(newer, olderJournal, "خطأ إدخال")).Message)
        ' A blank reason is refused.
        Assert.Contains("سبب العكس", Assert.Throws(Of ApplicationException)(Function() reverse(newer, newerJournal, " ")).Message)
        Dim reversal = reverse(newer, newerJournal, "خطأ إدخال")
        ' A second reversal of the same return gives back the id of the first reversal instead of
        ' posting again.
        Assert.Equal(reversal, reverse(newer, newerJournal, "خطأ إدخال"))
        Assert.Equal(_fx.JournalTotals("j.JournalID=" & newerJournal), _fx.JournalTotals("j.JournalID=" & reversal))
        ' Nets are summed per account and ordered by largest absolute net; Scalar takes that first
        ' row, so 0 proves every account nets to zero across the two journals.
        Assert.Equal(0D, CDec(_fx.Scalar("SELECT SUM(Debit-Credit) FROM dbo.AccountingJournalLine l WHERE l.JournalID IN(" & newerJournal & "," & reversal & ") GROUP BY l.AccountID ORDER BY ABS(SUM(Debit-Credit)) DESC")))
        ' Once the newer return is reversed, the older one can be.
        Assert.True(reverse(older, olderJournal, "خطأ إدخال") > 0)
    End Sub

    ' A journal needs two different accounts, one positive side per line and equal sides; the
    ' opening is posted once, on the start day.
    <Fact>
    Public Sub Journal_RefusesBrokenEntriesAndASecondOpening()
        Dim cash = CInt(_fx.Scalar("SELECT AccountID FROM dbo.AccountingAccount WHERE Code='101'"))
        Dim capital = CInt(_fx.Scalar("SELECT AccountID FROM dbo.AccountingAccount WHERE Code='301'"))
        Dim line = Function(account As Integer, debit As Decimal, credit As Decimal) New AccountingJournalLine With {.AccountID = account, .Debit = debit, .Credit = credit}
        ' Each case pairs lines with the text its error must contain: 100 against 90 does not
        ' balance, the same account on both lines, one line with both sides, and a single line.
        For Each bad In {({line(cash, 100D, 0D), line(capital, 0D, 90D)}, "غير متوازن"),
                         ({line(cash, 100D, 0D), line(cash, 0D, 100D)}, "حسابين مختلفين"),
                         ({line(cash, 100D, 100D), line(capital, 0D, 0D)}, "موجبًا في المدين أو الدائن فقط"),
                         ({line(cash, 100D, 0D)}, "طرفين")}
            Assert.Contains(bad.Item2, Assert.Throws(Of ApplicationException)(Function() AccountingJournalHelper.PostJournal(_fx.Cs, Date.Today, "قيد", "admin", bad.Item1)).Message)
        Next
        Dim balanced = {line(cash, 50D, 0D), line(capital, 0D, 50D)}
        ' The final True posts the journal as an opening, refused because the fixture already
        ' started accounting.
        Assert.Contains("تم اعتماد افتتاحي بالفعل", Assert.Throws(Of ApplicationException)(Function() AccountingJournalHelper.PostJournal(_fx.Cs, Date.Today, "افتتاحي ثان", "admin", balanced, True)).Message)
        ' An opening dated tomorrow is refused because it is not the accounting start date.
        Assert.Contains("يساوي تاريخ بداية المحاسبة", Assert.Throws(Of ApplicationException)(Function() AccountingJournalHelper.PostJournal(_fx.Cs, Date.Today.AddDays(1), "افتتاحي", "admin", balanced, True)).Message)
    End Sub

End Class

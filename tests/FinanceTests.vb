Imports System.Data.SqlClient
Imports System.Reflection
Imports Sales_and_Inventory_System

' Finance accounts, cash movements, shifts and currencies, on the SQL Server stand-in.
' The database is created the way the program creates a client database; each job is then run
' from its main-menu item the way a user clicks through it.
Public Class FinanceFixture
    Implements IDisposable

    ''' <summary>
    ''' Set by EnsureInvDatabaseReady in the constructor and then read by every test through Scalar
    ''' and the helper calls. It is Shared so that the static helpers in FinanceTests can reach it
    ''' without a fixture instance.
    ''' </summary>
    Public Shared Cs As String
    ''' <summary>
    ''' Captured while the fixture is being built, before the constructor points the setting at the
    ''' test database, so that Dispose can put the previous connection back.
    ''' </summary>
    Private ReadOnly _savedConnection As String = AppRuntimeSettings.GetSettingValue("Database", "ConnectionString", "")

    Public Sub New()
        ' A server-level connection with no database named. The port comes from an environment
        ' variable; if that variable is unset, the string ends with an empty port.
        Dim server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";User ID=sa;Password=x;"
        ' err receives the setup's failure text, which the next line throws.
        Dim created As Boolean, err = ""
        Using New MessageBoxAnswers()
            ' Creates or reuses the database the way the program does for a client. The new
            ' connection string is written into Cs. A False result throws, which aborts the whole
            ' fixture, so no test in the class runs against a database that failed setup. The
            ' MessageBoxAnswers scope covers only this call.
            If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, Cs, created, err, "FinanceTests") Then Throw New InvalidOperationException(err)
        End Using
        ' Forms opened from the menu are given no connection string by the tests, so this setting
        ' is how they reach the same database that Cs names.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", Cs)
    End Sub

    ''' <summary>
    ''' A thin wrapper so that tests pass only SQL. It is used both for queries and for INSERT and
    ''' UPDATE batches whose result is ignored.
    ''' </summary>
    Public Shared Function Scalar(sql As String) As Object
        Return TestSql.Scalar(Cs, sql)
    End Function

    ''' <summary>
    ''' Restores the setting saved at construction. xUnit calls this once, after the last test of
    ''' FinanceTests.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", _savedConnection)
    End Sub
End Class

''' <summary>
''' The main menu as the admin opens it, with a timer that answers every message box (keeping its
''' text) and hands any other modal dialog to OnDialog once it shows.
''' </summary>
Friend NotInheritable Class FinanceUi
    Implements IDisposable

    ''' <summary>
    ''' The text of every message box the timer answered, in the order they were answered. It is
    ''' never cleared, so tests check it with Contains, or, in the currency test, compare its count
    ''' before and after.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)()
    ''' <summary>
    ''' Set by a test before the click that opens a dialog. A single handler must serve every modal
    ''' form that opens during that click, which is why several handlers branch on the dialog's type
    ''' or title.
    ''' </summary>
    Public OnDialog As Action(Of Form)
    ''' <summary>
    ''' A new menu for each FinanceUi, so each test gets its own menu. Dispose closes it together
    ''' with every other open form.
    ''' </summary>
    Public ReadOnly Menu As New frmMainMenu()
    ''' <summary>
    ''' Modal forms already handed to OnDialog, so a dialog that stays open across several ticks is
    ''' handled only once. Because of the AndAlso order in Answer, a modal form is recorded here
    ''' even when OnDialog is Nothing, so setting OnDialog after that dialog has appeared never
    ''' reaches it.
    ''' </summary>
    Private ReadOnly _seen As New HashSet(Of Form)()
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread whenever a message loop runs, including the
    ''' loop a modal dialog starts inside PerformClick. Answers therefore arrive while the test's
    ''' click call is still blocked.
    ''' </summary>
    Private WithEvents _timer As New Timer With {.Interval = 30}

    ''' <summary>
    ''' Fills the user labels the way an admin session has them, then shows the menu and starts
    ''' answering dialogs.
    ''' </summary>
    Public Sub New()
        Menu.lblUser.Text = "admin"
        Menu.lblUserType.Text = "Admin"
        Menu.Show()
        _timer.Start()
    End Sub

    ''' <summary>
    ''' Clicks the menu item and pumps messages once so the new form gets created and shown. It then
    ''' returns the newest open form of type T; Last throws if the click opened no such form.
    ''' </summary>
    Public Function Open(Of T As Form)(item As ToolStripMenuItem) As T
        item.PerformClick()
        Application.DoEvents()
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    ''' <summary>
    ''' Runs every 30 ms over a snapshot taken with ToArray, because answering a box closes it,
    ''' which changes OpenForms during the loop.
    ''' </summary>
    Private Sub Answer(sender As Object, e As EventArgs) Handles _timer.Tick
        For Each f In Application.OpenForms.Cast(Of Form)().ToArray()
            ' The message box is matched by its type name, and its text is read from a private
            ' field by reflection. If that field did not exist, GetField would return Nothing and
            ' the tick would throw.
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                ' Setting DialogResult on a modal form closes it. Every box gets Yes, so any
                ' question the code under test asks is answered yes.
                f.DialogResult = DialogResult.Yes
            ElseIf f.Modal AndAlso _seen.Add(f) AndAlso OnDialog IsNot Nothing Then
                ' Run outside the tick, so the dialog's own message boxes are answered too.
                Dim dialog = f
                ' The form is copied into its own local variable so that the queued lambda holds
                ' this particular dialog.
                f.BeginInvoke(Sub() OnDialog(dialog))
            End If
        Next
    End Sub

    ''' <summary>Pumps messages until the condition holds (10 seconds at most).</summary>
    Public Shared Sub WaitFor(condition As Func(Of Boolean))
        ' A deadline of ten seconds. On timeout the loop simply ends without throwing, and the
        ' assertion that follows is left to fail.
        Dim until = Date.Now.AddSeconds(10)
        While Not condition() AndAlso Date.Now < until
            ' Each pass lets queued messages, timer ticks and BeginInvoke calls run before the
            ' condition is checked again. The 20 ms sleep keeps the loop from spinning.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>A control a screen keeps in a private field.</summary>
    Public Shared Function Field(Of T)(owner As Object, name As String) As T
        ' GetField on the runtime type finds only private fields declared by that exact type. An
        ' unknown name returns Nothing, and GetValue then throws. CType fails if the field holds a
        ' value of another type.
        Return CType(owner.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner), T)
    End Function

    ''' <summary>
    ''' Walks the tree depth-first in pre-order: each control is yielded before its children, which
    ''' are found by recursion, so controls inside nested panels and group boxes are reached too.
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
        ' Matches Text exactly, including any "&" mnemonic. First throws if no control of type T
        ' matches.
        Return All(root).OfType(Of T)().First(Function(c) c.Text = text)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The timer is stopped first so that no tick answers or hands over forms that are being
        ' closed.
        _timer.Stop()
        ' Clears the POS point that OpenShiftWithCashIn and the sale test store in the shared
        ' runtime context, so it does not carry into the next test.
        FinanceRuntimeContext.ResetFinanceRuntimeContext()
        ' Works on a snapshot, because closing a form removes it from OpenForms. This closes the
        ' menu and any forms the test left open.
        For Each f In Application.OpenForms.Cast(Of Form)().ToArray()
            f.Close()
        Next
    End Sub
End Class

''' <summary>
''' xUnit builds one FinanceFixture for the whole class and shares it. All tests therefore work in
''' one database, and the rows they add accumulate. That is why lookups go by names, codes and IDs
''' each test owns, and why counts such as the supplier movement count assume no other test created
''' a matching row.
''' </summary>
Public Class FinanceTests
    Implements IClassFixture(Of FinanceFixture)

    ' Types the file name into Mono's save dialog and presses Save.
    Private Shared Sub SaveAs(dialog As Form, file As String)
        ' The exact-type check excludes combo classes derived from ComboBox. The text check skips
        ' the file-type filter box, whose entries contain "(*.", which leaves the file name box.
        FinanceUi.All(dialog).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("(*.")).Text = file
        ' Mnemonic ampersands are stripped so that "&Save" matches.
        FinanceUi.All(dialog).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
    End Sub

    ' Picks the row of an entity combo the way a user picks it from its list.
    Private Shared Sub Pick(combo As ComboBox, entityId As Integer)
        ' The combo's items are DataRowView rows with an EntityID column. An ID missing from the
        ' list makes FindIndex return -1, which clears the selection instead of failing here.
        combo.SelectedIndex = combo.Items.Cast(Of DataRowView)().ToList().FindIndex(Function(r) CInt(r("EntityID")) = entityId)
    End Sub

    ' A new POS point saved from the accounts screen is stored as account type 1.
    <Fact>
    Public Sub FinanceAccountsSavesANewPosPoint()
        Using ui As New FinanceUi()
            Dim frm = ui.Open(Of frmFinanceAccounts)(ui.Menu.البنوكالخزننقاطالبيعToolStripMenuItem1)
            ' The POS tab is selected before New; the assertion below expects the saved account to
            ' have type 1.
            frm.tabMain.SelectedTab = frm.tabPos
            frm.btnNew.PerformClick()
            frm.txtName.Text = "Drawer 2"
            frm.btnSave.PerformClick()
            ' Success is judged by the message box text the timer captured.
            Assert.Contains("تم حفظ الحساب بنجاح.", ui.Messages)
            Assert.Equal(1, CInt(FinanceFixture.Scalar("SELECT AccountType FROM dbo.FinanceAccount WHERE AccountName = N'Drawer 2'")))
        End Using
    End Sub

    ' Paying a supplier 500 from the main safe records the movement and debits the
    ' supplier's ledger.
    <Fact>
    Public Sub FinanceMovementPaysASupplierFromTheSafe()
        Using ui As New FinanceUi()
            ' A guarded insert, so the supplier row is added only once, however many times this
            ' runs against the same database.
            FinanceFixture.Scalar("IF NOT EXISTS (SELECT 1 FROM dbo.Supplier WHERE ID = 901) INSERT INTO dbo.Supplier (ID, SupplierID, Name) VALUES (901, N'S-901', N'مورد الاختبار')")
            Dim frm = ui.Open(Of frmFinanceMovement)(ui.Menu.صرفوتوريدنقديةToolStripMenuItem1)
            ' Takes the lowest-numbered account of type 0, which needs the database setup to have
            ' created at least one. With none, MIN returns NULL and CInt throws.
            Dim safeId = CInt(FinanceFixture.Scalar("SELECT MIN(AccountID) FROM dbo.FinanceAccount WHERE AccountType = 0"))
            ' A fixed starting balance makes the result predictable: 1000 - 500 = 500 after the
            ' payment.
            FinanceFixture.Scalar("UPDATE dbo.FinanceAccount SET CurrentBalance = 1000 WHERE AccountID = " & safeId)
            frm.cmbOperation.SelectedItem = "صرف"
            frm.cmbFromType.SelectedValue = "SAFE"
            Pick(frm.cmbFromAccount, safeId)
            frm.cmbToType.SelectedValue = "SUPPLIER"
            Pick(frm.cmbToAccount, 901)
            frm.cmbReason.SelectedItem = "دفعة مورد"
            frm.nudAmount.Value = 500D
            ' A single click saves the movement, posts to the supplier's ledger and debits the
            ' safe. The three assertions below check each of these in turn.
            frm.btnSaveMovement.PerformClick()
            ' Counts by type and amount rather than by ID, so it relies on the shared database
            ' holding no other 500 supplier movement.
            Assert.Equal(1, CInt(FinanceFixture.Scalar("SELECT COUNT(*) FROM dbo.FinanceMovement WHERE ToTypeKey = 'SUPPLIER' AND Amount = 500")))
            Assert.Equal(500D, CDec(FinanceFixture.Scalar("SELECT SUM(Debit) FROM dbo.SupplierLedgerBook WHERE PartyID = N'S-901'")))
            Assert.Equal(500D, CDec(FinanceFixture.Scalar("SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountID = " & safeId)))
        End Using
    End Sub

    ' The statement opened from the accounts screen shows what went out of a safe.
    <Fact>
    Public Sub AccountStatementShowsTheSafesOutgoings()
        Using ui As New FinanceUi()
            ' ID 0 asks for a new account, and the AccountID it returns is used everywhere below.
            Dim safeId = FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.Safe, "SAFE-STMT", "خزنة الكشف", 0D, True, "")
            FinanceFixture.Scalar("UPDATE dbo.FinanceAccount SET CurrentBalance = 1000 WHERE AccountID = " & safeId)
            ' Saved through the helper rather than the screen, so the statement has exactly one
            ' known outgoing of 200 from a balance of 1000.
            Dim saved = FinanceMovementHelper.SaveFinanceMovement(FinanceFixture.Cs, New FinanceMovementSaveRequest With {
                .MovementDate = Date.Now, .OperationName = "صرف", .FromTypeKey = "SAFE", .FromEntityId = safeId,
                .FromEntityName = "خزنة الكشف", .ToTypeKey = "OTHER", .ToEntityCode = "كهرباء", .ToEntityName = "كهرباء",
                .Reason = "مصروف عام", .Amount = 200D, .UserId = "admin"})
            Assert.True(saved.Success, saved.Message)

            Dim frm = ui.Open(Of frmFinanceAccounts)(ui.Menu.البنوكالخزننقاطالبيعToolStripMenuItem1)
            ' The new safe's row is made current, so the statement opens for it; the sheet title
            ' checked below names this safe.
            frm.dgvAccounts.CurrentCell = frm.dgvAccounts.Rows.Cast(Of DataGridViewRow)().First(Function(r) CInt(r.Cells("AccountID").Value) = safeId).Cells(0)
            Dim summary As String = ""
            Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
            ' One handler serves two nested dialogs. The first is the statement form. The second
            ' is the save-file dialog that its export opens while this handler is still inside
            ' export.PerformClick; the timer hands that second dialog over through BeginInvoke.
            ui.OnDialog = Sub(dialog)
                              If TypeOf dialog Is frmFinanceAccountStatement Then
                                  Dim search = FinanceUi.Field(Of Button)(dialog, "search"), export = FinanceUi.Field(Of Button)(dialog, "export")
                                  ' The statement's buttons are not usable until loading ends, so
                                  ' the handler waits for each one before pressing it.
                                  FinanceUi.WaitFor(Function() search.Enabled)
                                  search.PerformClick()
                                  FinanceUi.WaitFor(Function() export.Enabled)
                                  ' Read before exporting. It should show 200 out and 1000 - 200 =
                                  ' 800 at the end of the period.
                                  summary = FinanceUi.Field(Of Label)(dialog, "summary").Text
                                  export.PerformClick()
                                  dialog.Close()
                              Else
                                  SaveAs(dialog, file)
                              End If
                          End Sub
            ' Searches only the form's direct child controls, not nested ones.
            frm.Controls.OfType(Of Button)().First(Function(b) b.Text = "كشف حساب / إكسيل").PerformClick()
            Assert.Contains("المنصرف: 200.00", summary)
            Assert.Contains("آخر الفترة: 800.00", summary)
            Assert.Contains("تم تصدير كشف الحساب إلى إكسيل.", ui.Messages)
            Using book As New ClosedXML.Excel.XLWorkbook(file)
                Dim sheet = book.Worksheet("كشف الحساب")
                Assert.Equal("كشف حساب: SAFE-STMT - خزنة الكشف", sheet.Cell(1, 1).GetString())
                ' Column 6 of the last used row holds 200, the single outgoing.
                Assert.Equal(200D, sheet.Cell(sheet.LastRowUsed().RowNumber(), 6).GetValue(Of Decimal)())
            End Using
        End Using
    End Sub

    ' A salary paid from the safe first settles the employee's customer debt in full; the
    ' safe pays only the rest.
    <Fact>
    Public Sub SalarySettlementPaysTheNetAfterTheEmployeesDebt()
        Using ui As New FinanceUi()
            ' Creates the employee tables before the test inserts into them directly.
            EmployeeHelper.EnsureEmployeeSchema(FinanceFixture.Cs)
            FinanceFixture.Scalar("INSERT INTO dbo.Customer (ID, CustomerID, Name) VALUES (902, N'C-902', N'عميل موظف')")
            ' A sales debit of 300 on the customer the employee is linked to below.
            FinanceFixture.Scalar("INSERT INTO dbo.LedgerBook (Date, Name, LedgerNo, Label, Debit, Credit, PartyID) VALUES (GETDATE(), N'عميل موظف', N'INV-1', N'فاتورة مبيعات', 300, 0, N'C-902')")
            ' The INSERT and SCOPE_IDENTITY run in one batch, so the returned ID belongs to this
            ' employee row.
            Dim employeeId = CInt(FinanceFixture.Scalar("INSERT INTO dbo.Employee (EmployeeCode, FullName, LinkedCustomerID) VALUES (N'E-902', N'موظف الاختبار', 902); SELECT CAST(SCOPE_IDENTITY() AS INT)"))
            Dim safeId = FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.Safe, "SAFE-PAY", "خزنة المرتبات", 0D, True, "")
            FinanceFixture.Scalar("UPDATE dbo.FinanceAccount SET CurrentBalance = 5000 WHERE AccountID = " & safeId)

            Dim frm = ui.Open(Of frmFinanceMovement)(ui.Menu.صرفوتوريدنقديةToolStripMenuItem1)
            frm.cmbOperation.SelectedItem = "صرف"
            frm.cmbFromType.SelectedValue = "SAFE"
            Pick(frm.cmbFromAccount, safeId)
            frm.cmbToType.SelectedValue = "EMPLOYEE"
            Pick(frm.cmbToAccount, employeeId)
            frm.cmbReason.SelectedItem = "صرف مرتب"
            ' A salary of 2000 less the 300 debt gives the 1,700.00 net the dialog should show.
            ' The safe falls from 5000 to 5000 - 1700 = 3300, and the customer's 300 is credited
            ' back to zero.
            frm.nudAmount.Value = 2000D
            Dim net As String = ""
            ' The settlement dialog opens during btnSaveMovement.PerformClick. Its net value is
            ' read and confirmed there, and the save completes after the dialog closes.
            ui.OnDialog = Sub(dialog)
                              Dim settlement = DirectCast(dialog, frmSalarySettlement)
                              net = settlement.lblNetValue.Text
                              settlement.btnConfirm.PerformClick()
                          End Sub
            frm.btnSaveMovement.PerformClick()

            Assert.Equal("1,700.00", net)
            Assert.Contains("تم صرف المرتب وتسوية مديونية العميل بالكامل وتسجيل الحركات في الكشفين.", ui.Messages)
            Assert.Equal(3300D, CDec(FinanceFixture.Scalar("SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountID = " & safeId)))
            Assert.Equal(0D, CDec(FinanceFixture.Scalar("SELECT SUM(Debit - Credit) FROM dbo.LedgerBook WHERE PartyID = N'C-902'")))
            Assert.Equal(1700D, CDec(FinanceFixture.Scalar("SELECT NetAmount FROM dbo.EmployeePayrollSettlement WHERE EmployeeID = " & employeeId)))
        End Using
    End Sub

    ' An expense item defined from the movement screen is offered at once as an expense
    ' target.
    <Fact>
    Public Sub OperatingExpenseDefinedFromTheMovementScreenIsOffered()
        Using ui As New FinanceUi()
            Dim frm = ui.Open(Of frmFinanceMovement)(ui.Menu.صرفوتوريدنقديةToolStripMenuItem1)
            ' OTHER is chosen first so the target combo is the one the last assertion expects to
            ' list the new expense item.
            frm.cmbToType.SelectedValue = "OTHER"
            ui.OnDialog = Sub(dialog)
                              Dim grid = dialog.Controls.OfType(Of DataGridView)().First()
                              ' The definitions grid is bound only after the dialog shows, so the
                              ' handler waits for the binding before saving.
                              FinanceUi.WaitFor(Function() grid.DataSource IsNot Nothing)
                              FinanceUi.Field(Of TextBox)(dialog, "nameBox").Text = "بوفيه"
                              FinanceUi.Find(Of Button)(dialog, "حفظ").PerformClick()
                              dialog.Close()
                          End Sub
            ' The button is a private field of the form, reached by reflection.
            FinanceUi.Field(Of Button)(frm, "btnExpenseDefinitions").PerformClick()
            Assert.Equal(1, CInt(FinanceFixture.Scalar("SELECT COUNT(*) FROM dbo.OperatingExpense WHERE ExpenseName = N'بوفيه'")))
            ' The new item appears in the combo as soon as the definitions dialog closes, without
            ' reopening the screen.
            Assert.Contains("بوفيه", frm.cmbToAccount.Items.Cast(Of Object)().Select(Function(item) CStr(item)))
        End Using
    End Sub

    ' A deduction notice on a supplier is saved from the entry dialog and listed with its
    ' total.
    <Fact>
    Public Sub AccountNotificationDeductsFromASupplier()
        Using ui As New FinanceUi()
            FinanceFixture.Scalar("INSERT INTO dbo.Supplier (ID, SupplierID, Name) VALUES (906, N'S-906', N'مورد الإشعار')")
            Dim frm = ui.Open(Of frmAccountNotifications)(ui.Menu.اشعــــارخصــمدائـــنToolStripMenuItem)
            ui.OnDialog = Sub(dialog)
                              Dim entry = DirectCast(dialog, frmAccountNotificationEntry)
                              entry.cmbType.SelectedValue = "SUPPLIER"
                              ' 906 matches the supplier's ID. It is set after the type, so the
                              ' entity combo holds suppliers.
                              entry.cmbEntity.SelectedValue = 906
                              ' A deduction: the supplier's ledger gets a debit of 150, and the
                              ' screen's deduction total reads 150.00.
                              entry.rdoDeduction.Checked = True
                              entry.nudAmount.Value = 150D
                              entry.btnSave.PerformClick()
                          End Sub
            frm.btnAdd.PerformClick()
            Assert.Contains("تم حفظ الحركة بنجاح.", ui.Messages)
            Assert.Equal("150.00", frm.lblDeductionValue.Text)
            Assert.Equal(150D, CDec(FinanceFixture.Scalar("SELECT SUM(Debit) FROM dbo.SupplierLedgerBook WHERE PartyID = N'S-906'")))
        End Using
    End Sub

    ' Opens a shift on a new POS point and records a cash receipt of the given amount into it.
    Private Shared Function OpenShiftWithCashIn(pointName As String, customerId As Integer, amount As Decimal) As Integer
        ' The drawer's receiver, user cashier7 with password pw7.
        FinanceFixture.Scalar("IF NOT EXISTS (SELECT 1 FROM dbo.Registration WHERE UserID = N'cashier7') INSERT INTO dbo.Registration (UserID, UserType, Password, Name, ContactNo) VALUES (N'cashier7', N'User', N'" & ModFunc.Encrypt("pw7") & "', N'كاشير', N'0')")
        ' The shift tables are ensured before a shift is opened. The receiver's password was
        ' stored with ModFunc.Encrypt; the hand-overs later in this class succeed with the plain
        ' password, so that is the stored form the close check accepts.
        PosShiftHelper.EnsurePosShiftSchema(FinanceFixture.Cs)
        ' A new POS point on every call, so each shift test owns its own drawer.
        Dim posId = FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.PosPoint, "", pointName, 0D, True, "")
        ' The runtime context now points at this drawer. The transfer test later reads
        ' CurrentPosPointId back, and FinanceUi.Dispose clears it.
        FinanceRuntimeContext.CurrentPosPointId = posId
        FinanceRuntimeContext.CurrentPosPointName = pointName
        ' The shift is opened before any cash goes in, because a movement into a drawer with no
        ' open shift is refused (see the overdraft test).
        Dim shiftId = PosShiftHelper.GetOrCreateOpenShiftId(FinanceFixture.Cs, "admin", DBNull.Value, "", posId, pointName)
        ' Customer codes follow the ID, so 907 gives C-907.
        FinanceFixture.Scalar("INSERT INTO dbo.Customer (ID, CustomerID, Name) VALUES (" & customerId & ", N'C-" & customerId & "', N'عميل " & customerId & "')")
        ' A receipt from the customer into the drawer. Its amount is the drawer cash the shift
        ' later expects.
        Dim saved = FinanceMovementHelper.SaveFinanceMovement(FinanceFixture.Cs, New FinanceMovementSaveRequest With {
            .MovementDate = Date.Now, .OperationName = "توريد", .FromTypeKey = "CUSTOMER", .FromEntityId = customerId,
            .FromEntityCode = "C-" & customerId, .FromEntityName = "عميل " & customerId, .ToTypeKey = "POS_POINT", .ToEntityId = posId,
            .ToEntityName = pointName, .Reason = "دفعة عميل", .Amount = amount, .UserId = "admin"})
        Assert.True(saved.Success, saved.Message)
        Return shiftId
    End Function

    ' The details dialog shows 1020 expected in the drawer, counting 1000 shows -20, and
    ' saving closes the shift with that difference once the receiver's password checks.
    <Fact>
    Public Sub PosShiftCloseRecordsTheDrawerShortfall()
        Using ui As New FinanceUi()
            Dim shiftId = OpenShiftWithCashIn("درج التسليم", 907, 1020D)
            Dim frm = ui.Open(Of frmPosShiftClose)(ui.Menu.PosShiftCloseMenuItem)
            ' 1000 counted against 1020 expected gives 1000 - 1020 = -20.00, filled in as soon as
            ' the text changes.
            frm.txtActualCash.Text = "1000"
            Assert.Equal("-20.00", frm.txtDifference.Text)
            Dim expected As String = ""
            ui.OnDialog = Sub(dialog)
                              Dim lines = dialog.Controls.OfType(Of DataGridView)().First()
                              ' Reads the amount on the drawer's total line of the details grid.
                              expected = CStr(lines.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("Movement").Value) = "إجمالي نقدية الدرج").Cells("Amount").Value)
                              dialog.Close()
                          End Sub
            frm.btnDetails.PerformClick()
            Assert.Equal("1020.00", expected)
            ' The receiver and password must match the Registration row created in
            ' OpenShiftWithCashIn.
            frm.cmbReceiverUser.SelectedValue = "cashier7"
            frm.txtCurrentPassword.Text = "pw7"
            frm.btnSave.PerformClick()
            Assert.Contains("تم تسليم الشيفت وفتح شيفت جديد بنجاح.", ui.Messages)
            ' Checks that the closed shift kept the -20 difference.
            Assert.Equal(-20D, CDec(FinanceFixture.Scalar("SELECT DifferenceAmount FROM dbo.PosShift WHERE ClosedAt IS NOT NULL AND ShiftID = " & shiftId)))
        End Using
    End Sub

    ' A shift of a new POS point that took the given cash in and was handed over with the given
    ' count.
    Private Shared Function CloseShift(pointName As String, customerId As Integer, cashIn As Decimal, counted As Decimal) As Integer
        Dim shiftId = OpenShiftWithCashIn(pointName, customerId, cashIn)
        ' Closes the shift through the helper, with no screen and no transfer; the receiver's
        ' password is still checked.
        Dim closed = PosShiftHelper.ClosePosShiftAdvanced(FinanceFixture.Cs, New PosShiftHelper.PosShiftCloseRequest With {
            .ShiftID = shiftId, .ClosedByUserID = "admin", .RecipientUserID = "cashier7", .RecipientPassword = "pw7", .ActualCashAmount = counted})
        Assert.True(closed.Success, closed.Message)
        Return shiftId
    End Function

    ' The shift report lists a handed-over shift with its difference.
    <Fact>
    Public Sub ShiftReportListsTheClosedShift()
        Using ui As New FinanceUi()
            ' 480 counted against 500 received gives a difference of -20.
            Dim shiftId = CloseShift("درج التقرير", 908, 500D, 480D)
            Dim frm = ui.Open(Of frmPosShiftReport)(ui.Menu.shiftCloseReportMenuItem)
            frm.btnSearch.PerformClick()
            ' Single, so exactly one report row must carry this shift.
            Dim row = frm.dgvReport.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("ShiftID").Value) = shiftId)
            Assert.Equal("درج التقرير", CStr(row.Cells("CashPointName").Value))
            Assert.Equal(-20D, CDec(row.Cells("DifferenceAmount").Value))
        End Using
    End Sub

    ' A shift line opened from the report's details lists the movements behind it.
    <Fact>
    Public Sub ShiftDetailsListTheMovementsBehindALine()
        Using ui As New FinanceUi()
            ' The count equals the cash received, so there is no difference.
            Dim shiftId = CloseShift("درج التفاصيل", 909, 750D, 750D)
            Dim frm = ui.Open(Of frmPosShiftReport)(ui.Menu.shiftCloseReportMenuItem)
            frm.btnSearch.PerformClick()
            Dim row = frm.dgvReport.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("ShiftID").Value) = shiftId)
            ' The details button works on the selected row, so only this shift's row is selected.
            frm.dgvReport.ClearSelection()
            row.Selected = True
            Dim lines As String = "", movements As String = ""
            ' Two nested dialogs arrive here: the lines dialog, then the movement details dialog
            ' opened by the double click. The second returns early, so the grid code runs only for
            ' the first.
            ui.OnDialog = Sub(dialog)
                              If TypeOf dialog Is frmPosShiftMovementDetails Then
                                  movements = FinanceUi.Field(Of Label)(dialog, "lblSummary").Text
                                  dialog.Close()
                                  Return
                              End If
                              Dim grid = dialog.Controls.OfType(Of DataGridView)().First()
                              ' Finds the direct cash deposit line, which holds the 750 receipt.
                              Dim index = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("Movement").Value) = "حركات إيداع مباشرة نقدية").Index
                              lines = CStr(grid.Rows(index).Cells("Amount").Value)
                              ' OnCellDoubleClick is protected, so it is invoked by reflection.
                              ' This raises CellDoubleClick the way a user's double click on
                              ' column 0 of that row would.
                              GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(0, index)})
                              dialog.Close()
                          End Sub
            frm.btnDetails.PerformClick()
            Assert.Equal("750.00", lines)
            ' One record of 750 lies behind the line.
            Assert.Equal("عدد السجلات = 1  ,  إجمالي القيمة = 750.00", movements)
        End Using
    End Sub

    ' A reviewer approves a shift hand-over, and the approval is kept with the row.
    <Fact>
    Public Sub CashMovementReviewApprovesAShiftHandover()
        Using ui As New FinanceUi()
            ' 290 counted against 300 received gives a difference of -10.
            Dim shiftId = CloseShift("درج المراجعة", 910, 300D, 290D)
            Dim frm = ui.Open(Of frmCashMovementReview)(ui.Menu.CashMovementReviewToolStripMenuItem)
            frm.btnRefresh.PerformClick()
            Dim row = frm.dgvMovements.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("SourceKind").Value) = "SHIFT" AndAlso CInt(r.Cells("SourceID").Value) = shiftId)
            ' Making the row current fills txtDetails with that shift's figures.
            frm.dgvMovements.CurrentCell = row.Cells("SourceID")
            Assert.Contains("الفرق: -10.00", frm.txtDetails.Text)
            frm.txtReviewNote.Text = "العجز مسجل"
            frm.btnApprove.PerformClick()
            ' Looked up again rather than reusing row, so the check reads the grid as it stands
            ' after the approval.
            Dim reviewed = frm.dgvMovements.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("SourceKind").Value) = "SHIFT" AndAlso CInt(r.Cells("SourceID").Value) = shiftId)
            Assert.Equal("تمت المراجعة", CStr(reviewed.Cells("ReviewStatus").Value))
            Assert.Equal("العجز مسجل", CStr(reviewed.Cells("ReviewNote").Value))
        End Using
    End Sub

    ' A bank balance shows under assets in the financial position and goes into the Excel
    ' workbook the export writes.
    <Fact>
    Public Sub FinancialPositionExportsItsLinesToExcel()
        Using ui As New FinanceUi()
            ' A bank account whose balance is then set directly to 2500.
            Dim bankId = FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.Bank, "BANK-POS", "بنك المركز", 0D, True, "")
            FinanceFixture.Scalar("UPDATE dbo.FinanceAccount SET CurrentBalance = 2500 WHERE AccountID = " & bankId)
            Dim frm = ui.Open(Of frmFinancialPosition)(ui.Menu.FinancialPositionMenuItem)
            Dim grid = FinanceUi.Field(Of DataGridView)(frm, "dgvPosition")
            ' The grid's columns have Arabic names; the bank line is found by its account name.
            Dim line = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("الحساب").Value) = "بنك المركز")
            Assert.Equal("النقدية - البنوك", CStr(line.Cells("البند").Value))
            Assert.Equal(2500D, CDec(line.Cells("القيمة").Value))

            Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
            ui.OnDialog = Sub(dialog) SaveAs(dialog, file)
            Dim export = FinanceUi.Field(Of Button)(frm, "btnExportExcel")
            ' The export's save dialog is handed to SaveAs while this click is still running.
            export.PerformClick()
            ' The button is enabled again once the export has finished.
            Assert.True(export.Enabled)
            ' The message holds the number of grid rows and then, after a line break, the full
            ' path of the file.
            Assert.Contains("تم تصدير " & grid.Rows.Count & " صف إلى:" & vbCrLf & file, ui.Messages)
            Using book As New ClosedXML.Excel.XLWorkbook(file)
                Dim sheet = book.Worksheet("المركز المالي")
                ' Row 1 holds the form's title.
                Assert.Equal(frm.Text, sheet.Cell(1, 1).GetString())
                ' Column 3 holds the account name and column 4 its value.
                Dim row = sheet.RowsUsed().Single(Function(r) r.Cell(3).GetString() = "بنك المركز")
                Assert.Equal(2500D, row.Cell(4).GetValue(Of Decimal)())
            End Using
        End Using
    End Sub

    ' Two currencies added with their rates are saved and their first rates go into the rate
    ' log; the screen closed at once, while it reloads, shows nothing more.
    <Fact>
    Public Sub CurrenciesSaveARateAndLogIt()
        Using ui As New FinanceUi()
            Dim frm = ui.Open(Of frmCurrencies)(ui.Menu.CurrenciesMenuItem)
            ' Waits for the form's private _loaded flag before touching the grid.
            FinanceUi.WaitFor(Function() FinanceUi.Field(Of Boolean)(frm, "_loaded"))
            Dim grid = FinanceUi.Field(Of DataGridView)(frm, "grid")
            ' Values are given in the grid's column order. SAR has rate 13.4 and markup 0; CHF has
            ' rate 50.25 and markup 10. Both use a rounding step of 0.5.
            grid.Rows.Add("SAR", "ريال سعودي", "Saudi Riyal", "SR", "13.4", "0", "0.5", "English", True, "")
            grid.Rows.Add("CHF", "فرنك سويسري", "Swiss Franc", "Fr", "50.25", "10", "0.5", "English", True, "")
            ' Count - 2 selects CHF. The example below names CHF, so the last row is the grid's
            ' trailing new row.
            grid.CurrentCell = grid.Rows(grid.Rows.Count - 2).Cells("colRate")
            ' 100 / 50.25 is about 1.99, which rounds to 2 at step 0.5. With the 10% markup, 110 /
            ' 50.25 is about 2.19, which also rounds to 2.
            Assert.Equal("مثال: 1 CHF = 50.25 جنيه   |   صنف بـ 100 جنيه = 2 Fr   (بزيادة 10%: 2 Fr)", FinanceUi.Field(Of Label)(frm, "lblExample").Text)
            FinanceUi.Field(Of Button)(frm, "btnSave").PerformClick()
            ' The save's message is waited for, not assumed to be there when the click returns.
            FinanceUi.WaitFor(Function() ui.Messages.Contains("اتحفظت العملات والإعدادات."))
            ' Records the message count and the time at closing. The wait below ends on a new
            ' message or after 3 seconds.
            Dim shown = ui.Messages.Count, closed = Date.Now
            frm.Close()
            FinanceUi.WaitFor(Function() ui.Messages.Count > shown OrElse Date.Now > closed.AddSeconds(3))
            ' Still the save message, so closing during the reload raised no further box.
            Assert.Equal("اتحفظت العملات والإعدادات.", ui.Messages.Last())
            Assert.Equal(50.25D, CDec(FinanceFixture.Scalar("SELECT Rate FROM dbo.Currency WHERE CurrencyCode = N'CHF'")))
            ' OldRate IS NULL marks the first rate logged for a currency.
            Assert.Equal(50.25D, CDec(FinanceFixture.Scalar("SELECT NewRate FROM dbo.CurrencyRateLog WHERE CurrencyCode = N'CHF' AND OldRate IS NULL")))
            Assert.Equal(13.4D, CDec(FinanceFixture.Scalar("SELECT NewRate FROM dbo.CurrencyRateLog WHERE CurrencyCode = N'SAR' AND OldRate IS NULL")))
        End Using
    End Sub

    ' A new euro safe with an opening balance of 100 at 52 holds 100 euros costing 5,200.
    <Fact>
    Public Sub CurrencySafeTakesAnOpeningBalance()
        Using ui As New FinanceUi()
            ' EUR is made active at rate 52 so that the new safe can use it.
            FinanceFixture.Scalar("UPDATE dbo.Currency SET Rate = 52, IsActive = 1 WHERE CurrencyCode = N'EUR'")
            Dim frm = ui.Open(Of frmCurrencyCash)(ui.Menu.CurrencyCashMenuItem)
            Dim grid = FinanceUi.Field(Of DataGridView)(frm, "grid")
            FinanceUi.WaitFor(Function() grid.Columns.Count > 0)
            ' Two dialogs arrive in turn. The first is the new-safe dialog, matched by its title.
            ' The second is the opening-balance dialog, which gets 100 in its first text box. Both
            ' confirm with the same button.
            ui.OnDialog = Sub(dialog)
                              If dialog.Text = "خزنة عملة جديدة" Then
                                  Dim currency = FinanceUi.All(dialog).OfType(Of ComboBox)().First()
                                  ' The currency combo's items are strings that contain the
                                  ' currency code.
                                  currency.SelectedIndex = currency.Items.Cast(Of Object)().ToList().FindIndex(Function(item) CStr(item).Contains("EUR"))
                                  FinanceUi.All(dialog).OfType(Of TextBox)().First().Text = "خزنة اليورو"
                              Else
                                  FinanceUi.All(dialog).OfType(Of TextBox)().First().Text = "100"
                              End If
                              FinanceUi.Find(Of Button)(dialog, "موافق").PerformClick()
                          End Sub
            FinanceUi.Field(Of Button)(frm, "btnNewSafe").PerformClick()
            ' Waits until the grid shows the new safe's row.
            FinanceUi.WaitFor(Function() grid.Rows.Cast(Of DataGridViewRow)().Any(Function(r) CStr(r.Cells("colName").Value) = "خزنة اليورو"))
            grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("colName").Value) = "خزنة اليورو").Cells("colName")
            FinanceUi.Field(Of Button)(frm, "btnOpening").PerformClick()
            ' The book value 100 × 52 = 5,200.00 appears once the opening balance is posted.
            FinanceUi.WaitFor(Function() grid.Rows.Cast(Of DataGridViewRow)().Any(Function(r) CStr(r.Cells("colBook").Value) = "5,200.00"))
            Dim safe = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("colName").Value) = "خزنة اليورو")
            Assert.Equal("100.00 €", CStr(safe.Cells("colForeign").Value))
            Assert.Equal("5,200.00", CStr(safe.Cells("colBook").Value))
            ' The average cost per euro is 5200 / 100 = 52.
            Assert.Equal("52", CStr(safe.Cells("colAvg").Value))
        End Using
    End Sub

    ' The hand-over is refused while its figures do not hold, and nothing is closed meanwhile.
    <Fact>
    Public Sub ShiftCloseRefusesABadHandover()
        ' No screen is used here; the shift opens with 400 in the drawer.
        Dim shiftId = OpenShiftWithCashIn("درج الرفض", 911, 400D)
        ' The destination safe named only by the first request.
        Dim destination = FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.Safe, "", "خزنة الاستلام", 0D, True, "")
        ' Each request breaks one rule, in order: a transfer of 450 above the 400 counted; an
        ' empty password; a wrong password; a transfer of 100 with no destination.
        Dim refusals = {
            New PosShiftHelper.PosShiftCloseRequest With {.ShiftID = shiftId, .RecipientUserID = "cashier7", .RecipientPassword = "pw7", .ActualCashAmount = 400D, .TransferAmount = 450D, .DestinationAccountID = destination},
            New PosShiftHelper.PosShiftCloseRequest With {.ShiftID = shiftId, .RecipientUserID = "cashier7", .RecipientPassword = "", .ActualCashAmount = 400D},
            New PosShiftHelper.PosShiftCloseRequest With {.ShiftID = shiftId, .RecipientUserID = "cashier7", .RecipientPassword = "wrong", .ActualCashAmount = 400D},
            New PosShiftHelper.PosShiftCloseRequest With {.ShiftID = shiftId, .RecipientUserID = "cashier7", .RecipientPassword = "pw7", .ActualCashAmount = 400D, .TransferAmount = 100D}}
        ' All four requests go to the same open shift. Any success would show up as "closed" and
        ' break the expected list.
        Dim messages = refusals.Select(Function(r) PosShiftHelper.ClosePosShiftAdvanced(FinanceFixture.Cs, r)).Select(Function(r) If(r.Success, "closed", r.Message)).ToArray()
        Assert.Equal({"مبلغ التحويل لا يمكن أن يكون أكبر من النقدية الفعلية داخل الدرج.",
                      "الرجاء إدخال كلمة مرور المستخدم المستلم قبل حفظ تسليم الشيفت.",
                      "كلمة مرور المستخدم المستلم غير صحيحة.",
                      "الرجاء اختيار الخزنة أو الحساب المستلم عند وجود مبلغ تحويل."}, messages)
        ' The shift is still open after all four refusals.
        Assert.True(IsDBNull(FinanceFixture.Scalar("SELECT ClosedAt FROM dbo.PosShift WHERE ShiftID = " & shiftId)))
    End Sub

    ' A transfer at hand-over moves that cash into the chosen safe; the rest stays for the next
    ' shift of the drawer.
    <Fact>
    Public Sub ShiftCloseTransfersCashToTheSafe()
        Dim shiftId = OpenShiftWithCashIn("درج التحويل", 912, 900D)
        Dim safeId = FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.Safe, "", "خزنة التحويل", 0D, True, "")
        ' 900 counted and 700 sent to the safe, so 900 - 700 = 200 stays in the drawer.
        ' OpenNextShift starts the drawer's next shift with that 200.
        Dim closed = PosShiftHelper.ClosePosShiftAdvanced(FinanceFixture.Cs, New PosShiftHelper.PosShiftCloseRequest With {
            .ShiftID = shiftId, .ClosedByUserID = "admin", .RecipientUserID = "cashier7", .RecipientPassword = "pw7",
            .ActualCashAmount = 900D, .TransferAmount = 700D, .DestinationAccountID = safeId, .OpenNextShift = True})
        Assert.True(closed.Success, closed.Message)
        Assert.Equal(700D, CDec(FinanceFixture.Scalar("SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountID = " & safeId)))
        Assert.Equal(200D, CDec(FinanceFixture.Scalar("SELECT RemainingAmount FROM dbo.PosShift WHERE ShiftID = " & shiftId)))
        ' Finds the drawer's open shift through the point ID that OpenShiftWithCashIn placed in
        ' the runtime context.
        Dim nextShift = PosShiftHelper.GetCurrentOpenShiftId(FinanceFixture.Cs, FinanceRuntimeContext.CurrentPosPointId)
        Assert.NotEqual(shiftId, nextShift.Value)
        Assert.Equal(200D, CDec(FinanceFixture.Scalar("SELECT OpeningBalance FROM dbo.PosShift WHERE ShiftID = " & nextShift.Value)))
    End Sub

    ' Suspended invoices of the shift block the hand-over, or only warn, as the settings say.
    <Fact>
    Public Sub ShiftCloseFollowsThePendingInvoiceSetting()
        Dim shiftId = OpenShiftWithCashIn("درج المعلقات", 913, 100D)
        ' A suspended invoice of 50, tied to this shift by ShiftID.
        FinanceFixture.Scalar("INSERT INTO dbo.InvoiceInfo (Inv_ID, InvoiceNo, InvoiceDate, CustomerID, GrandTotal, TotalPaid, Balance, ShiftID, InvoiceStatus, IsDeliverySuspended) VALUES (91301, N'S-91301', GETDATE(), 913, 50, 0, 50, " & shiftId & ", 0, 1)")
        ' The same request object is sent three times; only the last call, with the warning
        ' ignored, closes the shift.
        Dim request As New PosShiftHelper.PosShiftCloseRequest With {.ShiftID = shiftId, .RecipientUserID = "cashier7", .RecipientPassword = "pw7", .ActualCashAmount = 100D}
        Try
            ' In Block mode the close is refused outright, with no option to confirm.
            AppRuntimeSettings.SetShiftCloseSuspendedInvoiceMode(ShiftClosePendingInvoiceMode.Block)
            Dim blocked = PosShiftHelper.ClosePosShiftAdvanced(FinanceFixture.Cs, request)
            Assert.False(blocked.Success)
            Assert.False(blocked.RequiresPendingInvoiceConfirmation)
            Assert.Contains("فواتير معلقة: 1", blocked.Message)

            ' In Warn mode the close is refused until the caller confirms.
            AppRuntimeSettings.SetShiftCloseSuspendedInvoiceMode(ShiftClosePendingInvoiceMode.Warn)
            Dim warned = PosShiftHelper.ClosePosShiftAdvanced(FinanceFixture.Cs, request)
            Assert.True(warned.RequiresPendingInvoiceConfirmation)
            request.IgnorePendingInvoiceWarnings = True
            Assert.True(PosShiftHelper.ClosePosShiftAdvanced(FinanceFixture.Cs, request).Success)
        Finally
            ' Set to Allow whatever the mode was before, and also when an assertion fails.
            AppRuntimeSettings.SetShiftCloseSuspendedInvoiceMode(ShiftClosePendingInvoiceMode.Allow)
        End Try
    End Sub

    ' A payment larger than the safe holds is refused, and so is a drawer movement without an
    ' open shift.
    <Fact>
    Public Sub MovementRefusesAnOverdraftAndAClosedDrawer()
        FinanceFixture.Scalar("INSERT INTO dbo.Supplier (ID, SupplierID, Name) VALUES (914, N'S-914', N'مورد الرفض')")
        Dim safeId = FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.Safe, "", "خزنة صغيرة", 0D, True, "")
        FinanceFixture.Scalar("UPDATE dbo.FinanceAccount SET CurrentBalance = 100 WHERE AccountID = " & safeId)
        ' Asks for 150 from a safe that holds 100.
        Dim overdraft = FinanceMovementHelper.SaveFinanceMovement(FinanceFixture.Cs, New FinanceMovementSaveRequest With {
            .MovementDate = Date.Now, .OperationName = "صرف", .FromTypeKey = "SAFE", .FromEntityId = safeId, .FromEntityName = "خزنة صغيرة",
            .ToTypeKey = "SUPPLIER", .ToEntityId = 914, .ToEntityCode = "S-914", .ToEntityName = "مورد الرفض", .Reason = "دفعة مورد", .Amount = 150D, .UserId = "admin"})
        Assert.False(overdraft.Success)

        PosShiftHelper.EnsurePosShiftSchema(FinanceFixture.Cs)
        ' A new point that has never had a shift opened.
        Dim posId = FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.PosPoint, "", "درج مقفول", 0D, True, "")
        Dim closedDrawer = FinanceMovementHelper.SaveFinanceMovement(FinanceFixture.Cs, New FinanceMovementSaveRequest With {
            .MovementDate = Date.Now, .OperationName = "توريد", .FromTypeKey = "OTHER", .FromEntityCode = "ACCOUNT-NOTIFICATION", .FromEntityName = "تسوية",
            .ToTypeKey = "POS_POINT", .ToEntityId = posId, .ToEntityName = "درج مقفول", .Reason = "توريد نقدية", .Amount = 50D, .UserId = "admin"})
        Assert.False(closedDrawer.Success)
        Assert.Contains("لا يوجد شيفت مفتوح لنقطة البيع «درج مقفول»", closedDrawer.Message)
        ' Neither refusal left a trace: the safe's balance is unchanged and no movement row exists
        ' for either target.
        Assert.Equal(100D, CDec(FinanceFixture.Scalar("SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountID = " & safeId)))
        Assert.Equal(0, CInt(FinanceFixture.Scalar("SELECT COUNT(*) FROM dbo.FinanceMovement WHERE ToEntityID = 914 OR ToEntityID = " & posId)))
    End Sub

    ' A salary smaller than the employee's customer debt cannot be approved: the dialog shows the
    ' shortfall and keeps its approve button off.
    <Fact>
    Public Sub SalarySettlementRefusesADebtAboveTheSalary()
        Dim preview As New EmployeePayrollPreview With {.EmployeeName = "موظف", .CustomerId = 1, .CustomerCode = "C-1", .CustomerName = "عميل", .DebtAmount = 1200D}
        Using dialog As New frmSalarySettlement(preview, 1000D)
            Assert.False(dialog.btnConfirm.Enabled)
            Assert.Equal("الفرق المطلوب سداده أولًا", dialog.lblNetCaption.Text)
            Assert.Equal("200.00", dialog.lblNetValue.Text)
            Assert.Equal("المديونية أكبر من مستحق المرتب. سدّد الفرق من حساب العميل أولًا ثم أعد مراجعة الصرف.", dialog.lblHint.Text)
        End Using
    End Sub

    ' An account that carries movements can be neither deleted nor deactivated, and the transit
    ' account's code is reserved.
    <Fact>
    Public Sub FinanceAccountInUseStaysActive()
        ' A new safe, which then receives one movement of 10.
        Dim safeId = FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.Safe, "", "خزنة مستعملة", 0D, True, "")
        Dim saved = FinanceMovementHelper.SaveFinanceMovement(FinanceFixture.Cs, New FinanceMovementSaveRequest With {
            .MovementDate = Date.Now, .OperationName = "توريد", .FromTypeKey = "OTHER", .FromEntityCode = "ACCOUNT-NOTIFICATION", .FromEntityName = "تسوية",
            .ToTypeKey = "SAFE", .ToEntityId = safeId, .ToEntityName = "خزنة مستعملة", .Reason = "توريد نقدية", .Amount = 10D, .UserId = "admin"})
        Assert.True(saved.Success, saved.Message)
        ' Deleting is refused with an ApplicationException once the account has movements.
        Assert.Equal("لا يمكن حذف الحساب لأن له حركات مالية مسجلة.", Assert.Throws(Of ApplicationException)(Sub() FinanceAccountHelper.DeleteFinanceAccount(FinanceFixture.Cs, safeId)).Message)
        ' Saving the same account with IsActive set to False is refused as well.
        Assert.Equal("لا يمكن إلغاء تنشيط الحساب لأن له حركات مالية مسجلة.", Assert.Throws(Of ApplicationException)(Sub() FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, safeId, FinanceAccountType.Safe, "", "خزنة مستعملة", 0D, False, "", False)).Message)
        ' The code SYS-CASH-TRANSIT is reserved, so a new account cannot take it.
        Assert.Throws(Of ApplicationException)(Sub() FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.Safe, "SYS-CASH-TRANSIT", "وسيط", 0D, True, ""))
    End Sub

    ' An approved movement that is edited afterwards shows as changed since its review.
    <Fact>
    Public Sub CashReviewFlagsAMovementChangedAfterApproval()
        Dim safeId = FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.Safe, "", "خزنة المراجعة", 0D, True, "")
        Dim saved = FinanceMovementHelper.SaveFinanceMovement(FinanceFixture.Cs, New FinanceMovementSaveRequest With {
            .MovementDate = Date.Now, .OperationName = "توريد", .FromTypeKey = "OTHER", .FromEntityCode = "ACCOUNT-NOTIFICATION", .FromEntityName = "تسوية",
            .ToTypeKey = "SAFE", .ToEntityId = safeId, .ToEntityName = "خزنة المراجعة", .Reason = "توريد نقدية", .Amount = 75D, .UserId = "admin"})
        Assert.True(saved.Success, saved.Message)
        ' The review tables are ensured before the list is loaded.
        CashMovementReviewHelper.EnsureCashMovementReviewSchema(FinanceFixture.Cs)
        ' Reloads today's review list on every call and returns the single row for this movement.
        Dim review = Function() CashMovementReviewHelper.LoadCashMovementReviews(FinanceFixture.Cs, Date.Today, Date.Today).Rows.Cast(Of DataRow)().Single(Function(r) CStr(r("SourceKind")) = "MOVEMENT" AndAlso CInt(r("SourceID")) = saved.MovementId)
        Dim row = review()
        ' The approval stores the hash shown in the list at that moment, together with the review
        ' ID.
        CashMovementReviewHelper.SaveCashMovementReview(FinanceFixture.Cs, "MOVEMENT", saved.MovementId, CStr(row("CurrentHash")), CLng(row("ReviewID")), "تمت المراجعة", "", "admin", "المدير")
        Assert.Equal("تمت المراجعة", CStr(review()("ReviewStatus")))
        ' Editing Notes directly changes the movement's current hash, so it no longer matches the
        ' stored one and the status changes.
        FinanceFixture.Scalar("UPDATE dbo.FinanceMovement SET Notes = N'عدلت بعد المراجعة' WHERE MovementID = " & saved.MovementId)
        Assert.Equal("تغيرت بعد المراجعة", CStr(review()("ReviewStatus")))
    End Sub

    ' Currency moves carry the average cost: a transfer takes its share of the book value, and an
    ' exchange to pounds books the difference from that cost as gain.
    <Fact>
    Public Sub CurrencyMovesCarryTheAverageCost()
        FinanceFixture.Scalar("UPDATE dbo.Currency SET Rate = 52, IsActive = 1 WHERE CurrencyCode = N'EUR'")
        CurrencyCashHelper.EnsureCurrencyCashSchema(FinanceFixture.Cs)
        ' Two EUR cash accounts, each starting empty.
        Dim first = CurrencyCashHelper.CreateCurrencyCashAccount(FinanceFixture.Cs, "EUR", 0, "يورو أ", 0)
        Dim second = CurrencyCashHelper.CreateCurrencyCashAccount(FinanceFixture.Cs, "EUR", 0, "يورو ب", 0)
        Dim egpSafe = FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.Safe, "", "خزنة التصريف", 0D, True, "")
        ' 100 EUR at 52 gives a balance of 100 EUR with a book value of 5200.
        CurrencyCashHelper.RecordCurrencyOpeningBalance(FinanceFixture.Cs, first, 100D, 52D, "")
        ' 30 EUR move at the average cost of 52. The second account holds 30 / 1560, and the first
        ' keeps 70 / 3640.
        CurrencyCashHelper.TransferCurrencyCash(FinanceFixture.Cs, first, second, 30D, "")
        ' 40 EUR are sold for 2200 pounds. The cost is 40 × 52 = 2080 and the gain is 2200 - 2080
        ' = 120. The first account keeps 30 / 1560, and the pound safe receives 2200.
        Dim exchanged = CurrencyAccountingHelper.ExchangeCurrencyToEgp(FinanceFixture.Cs, first, 40D, 2200D, egpSafe, "", "admin")
        Assert.Equal(2080D, exchanged.CostEgp)
        Assert.Equal(120D, exchanged.GainEgp)
        ' Formats the foreign and pound balances as "foreign/pounds", each with two decimals, for
        ' comparison.
        Dim balances = Function(id As Integer) CStr(FinanceFixture.Scalar("SELECT CAST(CAST(ForeignBalance AS DECIMAL(18,2)) AS NVARCHAR(30)) + N'/' + CAST(CAST(CurrentBalance AS DECIMAL(18,2)) AS NVARCHAR(30)) FROM dbo.FinanceAccount WHERE AccountID = " & id))
        Assert.Equal("30.00/1560.00", balances(second))
        Assert.Equal("30.00/1560.00", balances(first))
        Assert.Equal(2200D, CDec(FinanceFixture.Scalar("SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountID = " & egpSafe)))
        ' Asking for 31 EUR from an account holding 30 throws.
        Assert.Throws(Of InvalidOperationException)(Sub() CurrencyAccountingHelper.ExchangeCurrencyToEgp(FinanceFixture.Cs, first, 31D, 1600D, egpSafe, "", "admin"))
    End Sub

    ' Currency rows are checked before anything is saved, and prices round to the currency's step.
    <Fact>
    Public Sub CurrencyRulesHoldBeforeSaving()
        ' A factory for a fresh valid currency, so each check changes only one field.
        Dim valid = Function() New CurrencyHelper.CurrencyInfo With {.CurrencyCode = "USD", .NameAr = "دولار", .NameEn = "Dollar", .Rate = 50D, .RoundingStep = 0.5D, .IsActive = True}
        ' Applies one change and returns the validation text; an empty string means the row is
        ' accepted.
        Dim check = Function(change As Action(Of CurrencyHelper.CurrencyInfo)) As String
                        Dim c = valid()
                        change(c)
                        Return CurrencyHelper.ValidateCurrencies({c})
                    End Function
        ' A markup of 100, the top of the allowed range, passes.
        Assert.Equal("", check(Sub(c) c.MarkupPercent = 100D))
        Assert.Contains("3 حروف", check(Sub(c) c.CurrencyCode = "US1"))
        Assert.Contains("قبل ما تفعّلها", check(Sub(c) c.Rate = 0D))
        Assert.Contains("من 0 لـ 100", check(Sub(c) c.MarkupPercent = 101D))
        ' A step of 0.2 is rejected, while the 0.5 in the valid row is accepted.
        Assert.Contains("غير مسموح", check(Sub(c) c.RoundingStep = 0.2D))
        Assert.Equal("العملة USD متكررة.", CurrencyHelper.ValidateCurrencies({valid(), valid()}))
        ' 100 raised 10% gives 110; divided by 40 that is 2.75, which rounded to a step of 0.5
        ' gives the expected 3.
        Assert.Equal(3D, CurrencyHelper.RoundToStep(CurrencyHelper.EgpToForeign(CurrencyHelper.ApplyForeignMarkup(100D, 10D), 40D), 0.5D))
    End Sub

    ' A movement whose ledger rows went missing is found by the legacy check and posted again.
    <Fact>
    Public Sub MovementRepairRestoresMissingLedgerRows()
        FinanceFixture.Scalar("INSERT INTO dbo.Supplier (ID, SupplierID, Name) VALUES (915, N'S-915', N'مورد الإصلاح')")
        Dim safeId = FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.Safe, "", "خزنة الإصلاح", 0D, True, "")
        FinanceFixture.Scalar("UPDATE dbo.FinanceAccount SET CurrentBalance = 500 WHERE AccountID = " & safeId)
        Dim saved = FinanceMovementHelper.SaveFinanceMovement(FinanceFixture.Cs, New FinanceMovementSaveRequest With {
            .MovementDate = Date.Now, .OperationName = "صرف", .FromTypeKey = "SAFE", .FromEntityId = safeId, .FromEntityName = "خزنة الإصلاح",
            .ToTypeKey = "SUPPLIER", .ToEntityId = 915, .ToEntityCode = "S-915", .ToEntityName = "مورد الإصلاح", .Reason = "دفعة مورد", .Amount = 120D, .UserId = "admin"})
        Assert.True(saved.Success, saved.Message)
        ' A movement's ledger rows are numbered FM- followed by the ID padded to six digits, so ID
        ' 42 gives FM-000042.
        Dim ledgerNo = "FM-" & saved.MovementId.ToString("000000")
        ' Removes the movement's rows from both ledgers, leaving the movement and the safe balance
        ' as they were.
        FinanceFixture.Scalar("DELETE FROM dbo.LedgerBook WHERE LedgerNo = N'" & ledgerNo & "'; DELETE FROM dbo.SupplierLedgerBook WHERE LedgerNo = N'" & ledgerNo & "'")
        Dim ids = {saved.MovementId}
        ' With True, the call reports one movement needing repair. With False, it reports one
        ' repaired. A second check with True then finds none.
        Assert.Equal(1, FinanceMovementHelper.AuditAndRepairFinanceMovementLegacyEntries(FinanceFixture.Cs, ids, True).NeedsRepairCount)
        Assert.Equal(1, FinanceMovementHelper.AuditAndRepairFinanceMovementLegacyEntries(FinanceFixture.Cs, ids, False).RepairedCount)
        Assert.Equal(0, FinanceMovementHelper.AuditAndRepairFinanceMovementLegacyEntries(FinanceFixture.Cs, ids, True).NeedsRepairCount)
        Assert.Equal(120D, CDec(FinanceFixture.Scalar("SELECT SUM(Debit) FROM dbo.SupplierLedgerBook WHERE PartyID = N'S-915'")))
        ' 500 - 120 = 380, so the repair restored the ledger rows without debiting the safe a
        ' second time.
        Assert.Equal(380D, CDec(FinanceFixture.Scalar("SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountID = " & safeId)))
    End Sub

    ' A cash sale at each of two POS points; at a machine with no point chosen, a
    ' user allowed only the first point sees its sale among the indirect movements, not the other's.
    <Fact>
    Public Sub IndirectMovementsShowARestrictedUserOnlyHisPoints()
        Try
            ' Prepares the tables the POS screen uses before the product row is inserted.
            frmPOS.WarmUpRuntimeSchema(FinanceFixture.Cs)
            FinanceFixture.Scalar("INSERT dbo.Product(PID,ProductCode,ProductName,Barcode,CostPrice,SellingPrice,Discount,VAT,OpeningStock,ReorderPoint,SubCategoryID,Description) VALUES(102,N'TAB1',N'Panadol',N'6220002',6,10,0,0,0,0,1,N'')")
            ' An opening stock of 10 units, dated yesterday, in the default sale warehouse, so
            ' both one-unit sales have stock.
            StockMovementHelper.ApplyStockChange(FinanceFixture.Cs, StockMovementHelper.UnifiedStockChangeType.OpeningBalance, 102, 10D, Date.Now.AddDays(-1), "", "", Nothing, "", "", "OB", Nothing,
                                                 WarehouseHelper.GetDefaultWarehouseId(FinanceFixture.Cs, WarehouseHelper.WarehouseDefaultRoleSale, True).Value)
            Dim points As New List(Of Integer)
            ' Creates one drawer per name. The runtime context points at each drawer before its
            ' sale, so the sale is recorded against that drawer.
            For Each name In {"درج المسموح", "درج الآخر"}
                points.Add(FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.PosPoint, "", name, 0D, True, ""))
                FinanceRuntimeContext.CurrentPosPointId = points.Last()
                FinanceRuntimeContext.CurrentPosPointName = name
                Using sale As New frmPOS()
                    sale.lblUser.Text = "admin"
                    sale.lblUserType.Text = "Admin"
                    sale.Show()
                    Application.DoEvents()
                    sale.AddSelectedSaleProductToGrid(102, "TAB1", "Panadol", "6220002", 6D, 10D, 0D, "", 1D, 1, "")
                    ' Saves the cash sale at the drawer currently held in the runtime context.
                    sale.PersistInvoice(True, False, sale.BuildPaymentParts(1, False), 1, "admin")
                End Using
            Next
            ' The employee is a program user allowed only the first point, whose ID is stored as
            ' text.
            FinanceFixture.Scalar("INSERT dbo.Employee(EmployeeCode,FullName,IsProgramUser,ProgramUserID,AllowedPosPointIds) VALUES(N'E-R1',N'كاشير مقيد',1,N'cashier8',N'" & points(0) & "')")
            ' Clears the chosen point, so the movement screen runs as it would on a machine with
            ' no point chosen.
            FinanceRuntimeContext.ResetFinanceRuntimeContext()
            Using frm As New frmFinanceMovement("cashier8")
                frm.Show()
                Application.DoEvents()
                ' Switches the list to indirect movements, where the two sales are expected to
                ' appear.
                frm.rdoIndirect.Checked = True
                frm.btnLoadMovements.PerformClick()
                Dim shown = frm.dgvMovements.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("colToName").Value)).ToList()
                Assert.Contains("درج المسموح", shown)
                Assert.DoesNotContain("درج الآخر", shown)
            End Using
        Finally
            ' Runs even if an assertion fails, because no FinanceUi.Dispose resets the context in
            ' this test.
            FinanceRuntimeContext.ResetFinanceRuntimeContext()
        End Try
    End Sub
End Class

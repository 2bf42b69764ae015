Imports System.Data.SqlClient
Imports System.Reflection
Imports Sales_and_Inventory_System

' Finance accounts, cash movements, shifts and currencies (issue 11), on the SQL Server stand-in.
' The database is created the way the program creates a client database; each job is then run
' from its main-menu item the way a user clicks through it.
Public Class FinanceFixture
    Implements IDisposable

    Public Shared Cs As String
    Private ReadOnly _savedConnection As String = AppRuntimeSettings.GetSettingValue("Database", "ConnectionString", "")

    Public Sub New()
        Dim server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";User ID=sa;Password=x;"
        Dim created As Boolean, err = ""
        Using New MessageBoxAnswers()
            If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, Cs, created, err, "FinanceTests") Then Throw New InvalidOperationException(err)
        End Using
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", Cs)
    End Sub

    Public Shared Function Scalar(sql As String) As Object
        Using cn As New SqlConnection(Cs), cmd As New SqlCommand(sql, cn)
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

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

    Public ReadOnly Messages As New List(Of String)()
    Public OnDialog As Action(Of Form)
    Public ReadOnly Menu As New frmMainMenu()
    Private ReadOnly _seen As New HashSet(Of Form)()
    Private WithEvents _timer As New Timer With {.Interval = 30}

    Public Sub New()
        Menu.lblUser.Text = "admin"
        Menu.lblUserType.Text = "Admin"
        Menu.Show()
        _timer.Start()
    End Sub

    Public Function Open(Of T As Form)(item As ToolStripMenuItem) As T
        item.PerformClick()
        Application.DoEvents()
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    Private Sub Answer(sender As Object, e As EventArgs) Handles _timer.Tick
        For Each f In Application.OpenForms.Cast(Of Form)().ToArray()
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.DialogResult = DialogResult.Yes
            ElseIf f.Modal AndAlso _seen.Add(f) AndAlso OnDialog IsNot Nothing Then
                ' Run outside the tick, so the dialog's own message boxes are answered too.
                Dim dialog = f
                f.BeginInvoke(Sub() OnDialog(dialog))
            End If
        Next
    End Sub

    ''' <summary>Pumps messages until the condition holds (10 seconds at most).</summary>
    Public Shared Sub WaitFor(condition As Func(Of Boolean))
        Dim until = Date.Now.AddSeconds(10)
        While Not condition() AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>A control a screen keeps in a private field.</summary>
    Public Shared Function Field(Of T)(owner As Object, name As String) As T
        Return CType(owner.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner), T)
    End Function

    Public Shared Iterator Function All(root As Control) As IEnumerable(Of Control)
        For Each child As Control In root.Controls
            Yield child
            For Each inner In All(child)
                Yield inner
            Next
        Next
    End Function

    Public Shared Function Find(Of T As Control)(root As Control, text As String) As T
        Return All(root).OfType(Of T)().First(Function(c) c.Text = text)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        FinanceRuntimeContext.ResetFinanceRuntimeContext()
        For Each f In Application.OpenForms.Cast(Of Form)().ToArray()
            f.Close()
        Next
    End Sub
End Class

Public Class FinanceTests
    Implements IClassFixture(Of FinanceFixture)

    ' Picks the row of an entity combo the way a user picks it from its list.
    Private Shared Sub Pick(combo As ComboBox, entityId As Integer)
        combo.SelectedIndex = combo.Items.Cast(Of DataRowView)().ToList().FindIndex(Function(r) CInt(r("EntityID")) = entityId)
    End Sub

    ' J-G01: a new POS point saved from the accounts screen is stored as account type 1.
    <Fact>
    Public Sub FinanceAccountsSavesANewPosPoint()
        Using ui As New FinanceUi()
            Dim frm = ui.Open(Of frmFinanceAccounts)(ui.Menu.البنوكالخزننقاطالبيعToolStripMenuItem1)
            frm.tabMain.SelectedTab = frm.tabPos
            frm.btnNew.PerformClick()
            frm.txtName.Text = "Drawer 2"
            frm.btnSave.PerformClick()
            Assert.Contains("تم حفظ الحساب بنجاح.", ui.Messages)
            Assert.Equal(1, CInt(FinanceFixture.Scalar("SELECT AccountType FROM dbo.FinanceAccount WHERE AccountName = N'Drawer 2'")))
        End Using
    End Sub

    ' J-G03: paying a supplier 500 from the main safe records the movement and debits the
    ' supplier's ledger.
    <Fact>
    Public Sub FinanceMovementPaysASupplierFromTheSafe()
        Using ui As New FinanceUi()
            FinanceFixture.Scalar("IF NOT EXISTS (SELECT 1 FROM dbo.Supplier WHERE ID = 901) INSERT INTO dbo.Supplier (ID, SupplierID, Name) VALUES (901, N'S-901', N'مورد الاختبار')")
            Dim frm = ui.Open(Of frmFinanceMovement)(ui.Menu.صرفوتوريدنقديةToolStripMenuItem1)
            Dim safeId = CInt(FinanceFixture.Scalar("SELECT MIN(AccountID) FROM dbo.FinanceAccount WHERE AccountType = 0"))
            FinanceFixture.Scalar("UPDATE dbo.FinanceAccount SET CurrentBalance = 1000 WHERE AccountID = " & safeId)
            frm.cmbOperation.SelectedItem = "صرف"
            frm.cmbFromType.SelectedValue = "SAFE"
            Pick(frm.cmbFromAccount, safeId)
            frm.cmbToType.SelectedValue = "SUPPLIER"
            Pick(frm.cmbToAccount, 901)
            frm.cmbReason.SelectedItem = "دفعة مورد"
            frm.nudAmount.Value = 500D
            frm.btnSaveMovement.PerformClick()
            Assert.Equal(1, CInt(FinanceFixture.Scalar("SELECT COUNT(*) FROM dbo.FinanceMovement WHERE ToTypeKey = 'SUPPLIER' AND Amount = 500")))
            Assert.Equal(500D, CDec(FinanceFixture.Scalar("SELECT SUM(Debit) FROM dbo.SupplierLedgerBook WHERE PartyID = N'S-901'")))
            Assert.Equal(500D, CDec(FinanceFixture.Scalar("SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountID = " & safeId)))
        End Using
    End Sub

    ' J-G02: the statement opened from the accounts screen shows what went out of a safe.
    <Fact>
    Public Sub AccountStatementShowsTheSafesOutgoings()
        Using ui As New FinanceUi()
            Dim safeId = FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.Safe, "SAFE-STMT", "خزنة الكشف", 0D, True, "")
            FinanceFixture.Scalar("UPDATE dbo.FinanceAccount SET CurrentBalance = 1000 WHERE AccountID = " & safeId)
            Dim saved = FinanceMovementHelper.SaveFinanceMovement(FinanceFixture.Cs, New FinanceMovementSaveRequest With {
                .MovementDate = Date.Now, .OperationName = "صرف", .FromTypeKey = "SAFE", .FromEntityId = safeId,
                .FromEntityName = "خزنة الكشف", .ToTypeKey = "OTHER", .ToEntityCode = "كهرباء", .ToEntityName = "كهرباء",
                .Reason = "مصروف عام", .Amount = 200D, .UserId = "admin"})
            Assert.True(saved.Success, saved.Message)

            Dim frm = ui.Open(Of frmFinanceAccounts)(ui.Menu.البنوكالخزننقاطالبيعToolStripMenuItem1)
            frm.dgvAccounts.CurrentCell = frm.dgvAccounts.Rows.Cast(Of DataGridViewRow)().First(Function(r) CInt(r.Cells("AccountID").Value) = safeId).Cells(0)
            Dim summary As String = ""
            ui.OnDialog = Sub(dialog)
                              Dim search = FinanceUi.Field(Of Button)(dialog, "search"), export = FinanceUi.Field(Of Button)(dialog, "export")
                              FinanceUi.WaitFor(Function() search.Enabled)
                              search.PerformClick()
                              FinanceUi.WaitFor(Function() export.Enabled)
                              summary = FinanceUi.Field(Of Label)(dialog, "summary").Text
                              dialog.Close()
                          End Sub
            frm.Controls.OfType(Of Button)().First(Function(b) b.Text = "كشف حساب / إكسيل").PerformClick()
            Assert.Contains("المنصرف: 200.00", summary)
            Assert.Contains("آخر الفترة: 800.00", summary)
        End Using
    End Sub

    ' J-G04: a salary paid from the safe first settles the employee's customer debt in full; the
    ' safe pays only the rest.
    <Fact>
    Public Sub SalarySettlementPaysTheNetAfterTheEmployeesDebt()
        Using ui As New FinanceUi()
            EmployeeHelper.EnsureEmployeeSchema(FinanceFixture.Cs)
            FinanceFixture.Scalar("INSERT INTO dbo.Customer (ID, CustomerID, Name) VALUES (902, N'C-902', N'عميل موظف')")
            FinanceFixture.Scalar("INSERT INTO dbo.LedgerBook (Date, Name, LedgerNo, Label, Debit, Credit, PartyID) VALUES (GETDATE(), N'عميل موظف', N'INV-1', N'فاتورة مبيعات', 300, 0, N'C-902')")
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
            frm.nudAmount.Value = 2000D
            Dim net As String = ""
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

    ' J-G05: an expense item defined from the movement screen is offered at once as an expense
    ' target.
    <Fact>
    Public Sub OperatingExpenseDefinedFromTheMovementScreenIsOffered()
        Using ui As New FinanceUi()
            Dim frm = ui.Open(Of frmFinanceMovement)(ui.Menu.صرفوتوريدنقديةToolStripMenuItem1)
            frm.cmbToType.SelectedValue = "OTHER"
            ui.OnDialog = Sub(dialog)
                              Dim grid = dialog.Controls.OfType(Of DataGridView)().First()
                              FinanceUi.WaitFor(Function() grid.DataSource IsNot Nothing)
                              FinanceUi.Field(Of TextBox)(dialog, "nameBox").Text = "بوفيه"
                              FinanceUi.Find(Of Button)(dialog, "حفظ").PerformClick()
                              dialog.Close()
                          End Sub
            FinanceUi.Field(Of Button)(frm, "btnExpenseDefinitions").PerformClick()
            Assert.Equal(1, CInt(FinanceFixture.Scalar("SELECT COUNT(*) FROM dbo.OperatingExpense WHERE ExpenseName = N'بوفيه'")))
            Assert.Contains("بوفيه", frm.cmbToAccount.Items.Cast(Of Object)().Select(Function(item) CStr(item)))
        End Using
    End Sub

    ' J-G06: a deduction notice on a supplier is saved from the entry dialog and listed with its
    ' total.
    <Fact>
    Public Sub AccountNotificationDeductsFromASupplier()
        Using ui As New FinanceUi()
            FinanceFixture.Scalar("INSERT INTO dbo.Supplier (ID, SupplierID, Name) VALUES (906, N'S-906', N'مورد الإشعار')")
            Dim frm = ui.Open(Of frmAccountNotifications)(ui.Menu.اشعــــارخصــمدائـــنToolStripMenuItem)
            ui.OnDialog = Sub(dialog)
                              Dim entry = DirectCast(dialog, frmAccountNotificationEntry)
                              entry.cmbType.SelectedValue = "SUPPLIER"
                              entry.cmbEntity.SelectedValue = 906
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
        PosShiftHelper.EnsurePosShiftSchema(FinanceFixture.Cs)
        Dim posId = FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.PosPoint, "", pointName, 0D, True, "")
        FinanceRuntimeContext.CurrentPosPointId = posId
        FinanceRuntimeContext.CurrentPosPointName = pointName
        Dim shiftId = PosShiftHelper.GetOrCreateOpenShiftId(FinanceFixture.Cs, "admin", DBNull.Value, "", posId, pointName)
        FinanceFixture.Scalar("INSERT INTO dbo.Customer (ID, CustomerID, Name) VALUES (" & customerId & ", N'C-" & customerId & "', N'عميل " & customerId & "')")
        Dim saved = FinanceMovementHelper.SaveFinanceMovement(FinanceFixture.Cs, New FinanceMovementSaveRequest With {
            .MovementDate = Date.Now, .OperationName = "توريد", .FromTypeKey = "CUSTOMER", .FromEntityId = customerId,
            .FromEntityCode = "C-" & customerId, .FromEntityName = "عميل " & customerId, .ToTypeKey = "POS_POINT", .ToEntityId = posId,
            .ToEntityName = pointName, .Reason = "دفعة عميل", .Amount = amount, .UserId = "admin"})
        Assert.True(saved.Success, saved.Message)
        Return shiftId
    End Function

    ' J-G07: counting 1000 in a drawer that should hold 1020 shows -20, and saving closes the
    ' shift with that difference once the receiver's password checks.
    <Fact>
    Public Sub PosShiftCloseRecordsTheDrawerShortfall()
        Using ui As New FinanceUi()
            Dim shiftId = OpenShiftWithCashIn("درج التسليم", 907, 1020D)
            Dim frm = ui.Open(Of frmPosShiftClose)(ui.Menu.PosShiftCloseMenuItem)
            frm.txtActualCash.Text = "1000"
            Assert.Equal("-20.00", frm.txtDifference.Text)
            frm.cmbReceiverUser.SelectedValue = "cashier7"
            frm.txtCurrentPassword.Text = "pw7"
            frm.btnSave.PerformClick()
            Assert.Contains("تم تسليم الشيفت وفتح شيفت جديد بنجاح.", ui.Messages)
            Assert.Equal(-20D, CDec(FinanceFixture.Scalar("SELECT DifferenceAmount FROM dbo.PosShift WHERE ClosedAt IS NOT NULL AND ShiftID = " & shiftId)))
        End Using
    End Sub

    ' A shift of a new POS point that took the given cash in and was handed over with the given
    ' count.
    Private Shared Function CloseShift(pointName As String, customerId As Integer, cashIn As Decimal, counted As Decimal) As Integer
        Dim shiftId = OpenShiftWithCashIn(pointName, customerId, cashIn)
        Dim closed = PosShiftHelper.ClosePosShiftAdvanced(FinanceFixture.Cs, New PosShiftHelper.PosShiftCloseRequest With {
            .ShiftID = shiftId, .ClosedByUserID = "admin", .RecipientUserID = "cashier7", .RecipientPassword = "pw7", .ActualCashAmount = counted})
        Assert.True(closed.Success, closed.Message)
        Return shiftId
    End Function

    ' J-G08: the shift report lists a handed-over shift with its difference.
    <Fact>
    Public Sub ShiftReportListsTheClosedShift()
        Using ui As New FinanceUi()
            Dim shiftId = CloseShift("درج التقرير", 908, 500D, 480D)
            Dim frm = ui.Open(Of frmPosShiftReport)(ui.Menu.shiftCloseReportMenuItem)
            frm.btnSearch.PerformClick()
            Dim row = frm.dgvReport.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("ShiftID").Value) = shiftId)
            Assert.Equal("درج التقرير", CStr(row.Cells("CashPointName").Value))
            Assert.Equal(-20D, CDec(row.Cells("DifferenceAmount").Value))
        End Using
    End Sub

    ' J-G09: a shift line opened from the report's details lists the movements behind it.
    <Fact>
    Public Sub ShiftDetailsListTheMovementsBehindALine()
        Using ui As New FinanceUi()
            Dim shiftId = CloseShift("درج التفاصيل", 909, 750D, 750D)
            Dim frm = ui.Open(Of frmPosShiftReport)(ui.Menu.shiftCloseReportMenuItem)
            frm.btnSearch.PerformClick()
            Dim row = frm.dgvReport.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("ShiftID").Value) = shiftId)
            frm.dgvReport.ClearSelection()
            row.Selected = True
            Dim lines As String = "", movements As String = ""
            ui.OnDialog = Sub(dialog)
                              If TypeOf dialog Is frmPosShiftMovementDetails Then
                                  movements = FinanceUi.Field(Of Label)(dialog, "lblSummary").Text
                                  dialog.Close()
                                  Return
                              End If
                              Dim grid = dialog.Controls.OfType(Of DataGridView)().First()
                              Dim index = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("Movement").Value) = "حركات إيداع مباشرة نقدية").Index
                              lines = CStr(grid.Rows(index).Cells("Amount").Value)
                              GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(0, index)})
                              dialog.Close()
                          End Sub
            frm.btnDetails.PerformClick()
            Assert.Equal("750.00", lines)
            Assert.Equal("عدد السجلات = 1  ,  إجمالي القيمة = 750.00", movements)
        End Using
    End Sub

    ' J-G10: a reviewer approves a shift hand-over, and the approval is kept with the row.
    <Fact>
    Public Sub CashMovementReviewApprovesAShiftHandover()
        Using ui As New FinanceUi()
            Dim shiftId = CloseShift("درج المراجعة", 910, 300D, 290D)
            Dim frm = ui.Open(Of frmCashMovementReview)(ui.Menu.CashMovementReviewToolStripMenuItem)
            frm.btnRefresh.PerformClick()
            Dim row = frm.dgvMovements.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("SourceKind").Value) = "SHIFT" AndAlso CInt(r.Cells("SourceID").Value) = shiftId)
            frm.dgvMovements.CurrentCell = row.Cells("SourceID")
            Assert.Contains("الفرق: -10.00", frm.txtDetails.Text)
            frm.txtReviewNote.Text = "العجز مسجل"
            frm.btnApprove.PerformClick()
            Dim reviewed = frm.dgvMovements.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("SourceKind").Value) = "SHIFT" AndAlso CInt(r.Cells("SourceID").Value) = shiftId)
            Assert.Equal("تمت المراجعة", CStr(reviewed.Cells("ReviewStatus").Value))
            Assert.Equal("العجز مسجل", CStr(reviewed.Cells("ReviewNote").Value))
        End Using
    End Sub

    ' J-G11: a bank balance shows under assets in the financial position and goes into the Excel
    ' workbook the export writes.
    <Fact>
    Public Sub FinancialPositionExportsItsLinesToExcel()
        Using ui As New FinanceUi()
            Dim bankId = FinanceAccountHelper.SaveFinanceAccount(FinanceFixture.Cs, 0, FinanceAccountType.Bank, "BANK-POS", "بنك المركز", 0D, True, "")
            FinanceFixture.Scalar("UPDATE dbo.FinanceAccount SET CurrentBalance = 2500 WHERE AccountID = " & bankId)
            Dim frm = ui.Open(Of frmFinancialPosition)(ui.Menu.FinancialPositionMenuItem)
            Dim grid = FinanceUi.Field(Of DataGridView)(frm, "dgvPosition")
            Dim line = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("الحساب").Value) = "بنك المركز")
            Assert.Equal("النقدية - البنوك", CStr(line.Cells("البند").Value))
            Assert.Equal(2500D, CDec(line.Cells("القيمة").Value))

            Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
            ui.OnDialog = Sub(dialog)
                              FinanceUi.All(dialog).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("(*.")).Text = file
                              FinanceUi.All(dialog).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
                          End Sub
            ' The stand-in's objects are not COM objects, so the screen's closing
            ' Marshal.ReleaseComObject calls refuse them once the workbook is written.
            Record.Exception(Sub() FinanceUi.Field(Of Button)(frm, "btnExportExcel").PerformClick())
            Assert.Contains("تم تصدير " & grid.Rows.Count & " صف إلى:" & vbCrLf & file, ui.Messages)
            Using book As New ClosedXML.Excel.XLWorkbook(file)
                Dim sheet = book.Worksheet("المركز المالي")
                Assert.Equal(frm.Text, sheet.Cell(1, 1).GetString())
                Dim row = sheet.RowsUsed().Single(Function(r) r.Cell(3).GetString() = "بنك المركز")
                Assert.Equal(2500D, row.Cell(4).GetValue(Of Decimal)())
            End Using
        End Using
    End Sub

    ' J-H01: a currency added with its rate is saved and its first rate goes into the rate log.
    <Fact>
    Public Sub CurrenciesSaveARateAndLogIt()
        Using ui As New FinanceUi()
            Dim frm = ui.Open(Of frmCurrencies)(ui.Menu.CurrenciesMenuItem)
            FinanceUi.WaitFor(Function() FinanceUi.Field(Of Boolean)(frm, "_loaded"))
            Dim grid = FinanceUi.Field(Of DataGridView)(frm, "grid")
            grid.Rows.Add("CHF", "فرنك سويسري", "Swiss Franc", "Fr", "50.25", "10", "0.5", "English", True, "")
            grid.CurrentCell = grid.Rows(grid.Rows.Count - 2).Cells("colRate")
            Assert.Equal("مثال: 1 CHF = 50.25 جنيه   |   صنف بـ 100 جنيه = 2 Fr   (بزيادة 10%: 2 Fr)", FinanceUi.Field(Of Label)(frm, "lblExample").Text)
            FinanceUi.Field(Of Button)(frm, "btnSave").PerformClick()
            FinanceUi.WaitFor(Function() ui.Messages.Contains("اتحفظت العملات والإعدادات."))
            Assert.Contains("اتحفظت العملات والإعدادات.", ui.Messages)
            Assert.Equal(50.25D, CDec(FinanceFixture.Scalar("SELECT Rate FROM dbo.Currency WHERE CurrencyCode = N'CHF'")))
            Assert.Equal(50.25D, CDec(FinanceFixture.Scalar("SELECT NewRate FROM dbo.CurrencyRateLog WHERE CurrencyCode = N'CHF' AND OldRate IS NULL")))
        End Using
    End Sub

    ' J-H02: a new euro safe with an opening balance of 100 at 52 holds 100 euros costing 5,200.
    <Fact>
    Public Sub CurrencySafeTakesAnOpeningBalance()
        Using ui As New FinanceUi()
            FinanceFixture.Scalar("UPDATE dbo.Currency SET Rate = 52, IsActive = 1 WHERE CurrencyCode = N'EUR'")
            Dim frm = ui.Open(Of frmCurrencyCash)(ui.Menu.CurrencyCashMenuItem)
            Dim grid = FinanceUi.Field(Of DataGridView)(frm, "grid")
            FinanceUi.WaitFor(Function() grid.Columns.Count > 0)
            ui.OnDialog = Sub(dialog)
                              If dialog.Text = "خزنة عملة جديدة" Then
                                  Dim currency = FinanceUi.All(dialog).OfType(Of ComboBox)().First()
                                  currency.SelectedIndex = currency.Items.Cast(Of Object)().ToList().FindIndex(Function(item) CStr(item).Contains("EUR"))
                                  FinanceUi.All(dialog).OfType(Of TextBox)().First().Text = "خزنة اليورو"
                              Else
                                  FinanceUi.All(dialog).OfType(Of TextBox)().First().Text = "100"
                              End If
                              FinanceUi.Find(Of Button)(dialog, "موافق").PerformClick()
                          End Sub
            FinanceUi.Field(Of Button)(frm, "btnNewSafe").PerformClick()
            FinanceUi.WaitFor(Function() grid.Rows.Cast(Of DataGridViewRow)().Any(Function(r) CStr(r.Cells("colName").Value) = "خزنة اليورو"))
            grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("colName").Value) = "خزنة اليورو").Cells("colName")
            FinanceUi.Field(Of Button)(frm, "btnOpening").PerformClick()
            FinanceUi.WaitFor(Function() grid.Rows.Cast(Of DataGridViewRow)().Any(Function(r) CStr(r.Cells("colBook").Value) = "5,200.00"))
            Dim safe = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("colName").Value) = "خزنة اليورو")
            Assert.Equal("100.00 €", CStr(safe.Cells("colForeign").Value))
            Assert.Equal("5,200.00", CStr(safe.Cells("colBook").Value))
            Assert.Equal("52", CStr(safe.Cells("colAvg").Value))
        End Using
    End Sub
End Class

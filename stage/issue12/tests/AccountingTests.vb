Imports System.Data.SqlClient
Imports System.Reflection
Imports Sales_and_Inventory_System

' Double-entry accounting (issue 12) on the SQL Server stand-in. The databases are made by the
' program's own first-run setup; the screens open from the main menu's accounting items.
Public Class AccountingFixture
    Implements IDisposable

    Public ReadOnly Cs As String
    Private ReadOnly _savedConnection As String = AppRuntimeSettings.GetSettingValue("Database", "ConnectionString", "")

    ''' <summary>
    ''' A database holding 50 tablets of Panadol (cost 6, price 10) counted before today, whose
    ''' accounting starts today through the start wizard's own steps.
    ''' </summary>
    Public Sub New()
        Cs = CreateDatabase("AccountingTests")
        AccountingStartWizardHelper.ReadAccountingStartState(Cs)
        AccountingCutoverHelper.SaveAccountingCutoverPlan(Cs, Date.Today, "الفرع الرئيسي", "admin")
        AccountingStartWizardHelper.StartAccountingFromDraft(Cs, AccountingStartWizardHelper.PrepareAccountingStartDraft(Cs), "admin")
    End Sub

    ''' <summary>A new client database, made the working one, with the stocked product.</summary>
    Public Shared Function CreateDatabase(name As String) As String
        Dim server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";User ID=sa;Password=x;"
        Dim created As Boolean, err = "", dbCs = ""
        Using New MessageBoxAnswers()
            If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, dbCs, created, err, name) Then Throw New InvalidOperationException(err)
        End Using
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", dbCs)
        Dim cs = ModCS.cs
        frmPOS.WarmUpRuntimeSchema(cs)
        ProductUnitHelper.EnsureProductUnitSchema()
        Exec(cs, "INSERT dbo.Product(PID,ProductCode,ProductName,Barcode,CostPrice,SellingPrice,Discount,VAT,OpeningStock,ReorderPoint,SubCategoryID,Description) VALUES(102,N'TAB1',N'Panadol',N'6220002',6,10,0,0,0,0,1,N'')")
        Dim warehouse = WarehouseHelper.GetDefaultWarehouseId(cs, WarehouseHelper.WarehouseDefaultRoleSale, True).Value
        StockMovementHelper.ApplyStockChange(cs, StockMovementHelper.UnifiedStockChangeType.OpeningBalance, 102, 50D, Date.Now.AddDays(-1), "", "", Nothing, "", "", "OB", Nothing, warehouse)
        Return cs
    End Function

    Public Shared Sub Exec(cs As String, sql As String)
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function Scalar(sql As String) As Object
        Return AccountingJournalHelper.ReadAccountingTable(Cs, sql).Rows(0)(0)
    End Function

    ''' <summary>Each journal's totals as "debit/credit", by journal id.</summary>
    Public Function JournalTotals(where As String) As List(Of String)
        Return AccountingJournalHelper.ReadAccountingTable(Cs, "SELECT CAST(SUM(l.Debit) AS decimal(18,2)) D,CAST(SUM(l.Credit) AS decimal(18,2)) C FROM dbo.AccountingJournal j JOIN dbo.AccountingJournalLine l ON l.JournalID=j.JournalID WHERE " & where & " GROUP BY j.JournalID ORDER BY j.JournalID").
            Rows.Cast(Of DataRow)().Select(Function(r) CDec(r(0)).ToString("0.00") & "/" & CDec(r(1)).ToString("0.00")).ToList()
    End Function

    ''' <summary>A completed cash sale of the given tablets at the point of sale the login chose.</summary>
    Public Function Sell(qty As Decimal, ByRef invoiceNo As String) As Integer
        FinanceRuntimeContext.CurrentPosPointId = CInt(Scalar("SELECT MIN(AccountID) FROM dbo.FinanceAccount WHERE AccountType=1"))
        Using sale As New frmPOS()
            sale.lblUser.Text = "admin"
            sale.lblUserType.Text = "Admin"
            sale.Show()
            Application.DoEvents()
            sale.AddSelectedSaleProductToGrid(102, "TAB1", "Panadol", "6220002", 6D, 10D, 0D, "", qty, 1, "")
            Dim id = sale.PersistInvoice(True, False, sale.BuildPaymentParts(1, False), 1, "admin")
            invoiceNo = sale.txtInvoiceNo.Text
            Return id
        End Using
    End Function

    ''' <summary>A return of one tablet of the sale, refunded to the first refund account.</summary>
    Public Function ReturnOne(invoiceNo As String) As Integer
        Using answers As New MessageBoxAnswers(), ret As New frmSalesReturn()
            ret.Show()
            Application.DoEvents()
            ret.cmbRefundAccount.SelectedIndex = 0
            Assert.True(ret.LoadInvoice(invoiceNo))
            ret.dgw.Rows(0).Cells("colReturnQty").Value = 1D
            Return ret.PersistReturn("admin")
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        FinanceRuntimeContext.ResetFinanceRuntimeContext()
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", _savedConnection)
    End Sub
End Class

''' <summary>The main menu for the admin user; message boxes are answered Yes and new dialogs handed to OnDialog.</summary>
Friend NotInheritable Class AccountingUi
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
                Dim dialog = f
                f.BeginInvoke(Sub() OnDialog(dialog))
            End If
        Next
    End Sub

    ''' <summary>Pumps messages until the condition holds (30 seconds at most).</summary>
    Public Shared Sub WaitFor(condition As Func(Of Boolean))
        Dim until = Date.Now.AddSeconds(30)
        While Not condition() AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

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

    ''' <summary>Clicks a button by its text, bringing forward the tab page it sits on.</summary>
    Public Shared Sub Click(root As Control, text As String)
        Dim button = Find(Of Button)(root, text)
        Dim c As Control = button
        While c IsNot Nothing
            If TypeOf c Is TabPage Then CType(c.Parent, TabControl).SelectedTab = CType(c, TabPage)
            c = c.Parent
        End While
        Application.DoEvents()
        button.PerformClick()
    End Sub

    ''' <summary>The journal screen from the general daybook item, once its chart has loaded.</summary>
    Public Function OpenJournal() As frmAccountingJournal
        Dim journal = Open(Of frmAccountingJournal)(Menu.GeneralDaybookToolStripMenuItem)
        WaitFor(Function() Field(Of TabControl)(journal, "tabs").Enabled AndAlso Field(Of TreeView)(journal, "tree").Nodes.Count > 0)
        Return journal
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Application.OpenForms.Cast(Of Form)().ToArray()
            f.Close()
        Next
        _timer.Stop()
    End Sub
End Class

Public Class AccountingTests
    Implements IClassFixture(Of AccountingFixture)

    Private ReadOnly _fx As AccountingFixture

    Public Sub New(fx As AccountingFixture)
        _fx = fx
    End Sub

    ' J-I02: a sale of 3 (30 cash, cost 18), a return of one (10, cost 6) and 40 paid into the safe,
    ' posted by the automation screen's run button into balanced journals.
    <Fact>
    Public Sub Automation_PostsSaleReturnAndCashMovementIntoBalancedJournals()
        Dim invoiceNo As String = ""
        Dim saleId = _fx.Sell(3D, invoiceNo)
        Dim returnId = _fx.ReturnOne(invoiceNo)
        Dim safeId = CInt(_fx.Scalar("SELECT MIN(AccountID) FROM dbo.FinanceAccount WHERE AccountType=0"))
        Dim movement = FinanceMovementHelper.SaveFinanceMovement(_fx.Cs, New FinanceMovementSaveRequest With {
            .MovementDate = Date.Now, .OperationName = "توريد", .FromTypeKey = "OTHER", .FromEntityCode = "ACCOUNT-NOTIFICATION", .FromEntityName = "تسوية",
            .ToTypeKey = "SAFE", .ToEntityId = safeId, .ToEntityName = "الخزنة الرئيسية", .Reason = "توريد نقدية", .Amount = 40D, .UserId = "admin"})
        Assert.True(movement.Success, movement.Message)
        Using ui As New AccountingUi()
            ui.OnDialog = Sub(dialog)
                              If TypeOf dialog IsNot frmAccountingAutomation Then Return
                              Dim actions = AccountingUi.Field(Of FlowLayoutPanel)(dialog, "actions")
                              AccountingUi.WaitFor(Function() actions.Enabled)
                              AccountingUi.Click(dialog, "ترحيل وتحديث")
                              AccountingUi.WaitFor(Function() AccountingUi.Field(Of DataGridView)(dialog, "grid").Rows.Count >= 3 AndAlso actions.Enabled)
                              dialog.Close()
                          End Sub
            AccountingUi.Click(ui.OpenJournal(), "إعداد ومتابعة الترحيل التلقائي")
        End Using
        Dim attempts = String.Join(" | ", AccountingJournalHelper.ReadAccountingTable(_fx.Cs, "SELECT SourceKind+' '+CAST(SourceID AS nvarchar(10))+' '+State+' '+Message FROM dbo.AccountingAutoAttempt").Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))))
        For Each source In {"SALE " & saleId, "RETURN " & returnId, "MOVEMENT " & movement.MovementId}
            Assert.Contains(source & " POSTED", attempts)
        Next
        Assert.Equal({"48.00/48.00"}, _fx.JournalTotals("j.JournalID=(SELECT JournalID FROM dbo.AccountingSalesPosting WHERE InvoiceID=" & saleId & ")"))
        Assert.Equal({"16.00/16.00"}, _fx.JournalTotals("j.JournalID=(SELECT JournalID FROM " & AccountingJournalHelper.CurrentReturnJournalSql & " r WHERE ReturnID=" & returnId & ")"))
        Assert.Equal({"40.00/40.00"}, _fx.JournalTotals("j.JournalID=(SELECT JournalID FROM dbo.AccountingAutoPosting WHERE SourceKind='MOVEMENT' AND SourceID=" & movement.MovementId & ")"))
    End Sub

End Class

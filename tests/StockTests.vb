Imports System.Data.SqlClient
Imports System.Reflection
Imports Sales_and_Inventory_System

' Products, stock, warehouses and inventory counts, on the SQL Server stand-in. The
' database is made by the program's own first-run setup; the screens are opened from the main
' menu's items.
Public Class StockFixture
    Implements IDisposable

    ''' <summary>
    ''' Read from ModCS.cs after the setting is switched, so direct SQL here uses whatever
    ''' connection the program itself uses.
    ''' </summary>
    Public ReadOnly Cs As String
    ''' <summary>
    ''' The program's connection setting from before this class ran; Dispose puts it back.
    ''' </summary>
    Private ReadOnly _savedConnection As String

    Public Sub New()
        ' No catalog is named; the setup chooses the database and returns its connection string in
        ' dbCs.
        Dim server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";User ID=sa;Password=x;"
        Dim created As Boolean, err = "", dbCs = ""
        ' The setup runs inside a MessageBoxAnswers scope, as the screens below do, so no message
        ' box it shows waits for a user.
        Using answers As New MessageBoxAnswers()
            ' A failed setup throws with its message, which fails every test in the class.
            If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, dbCs, created, err, "StockTests") Then Throw New InvalidOperationException(err)
        End Using
        ' Saved before it is overwritten at the next line; the reverse order would lose the
        ' original value.
        _savedConnection = AppRuntimeSettings.GetSettingValue("Database", "ConnectionString", "")
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", dbCs)
        Cs = ModCS.cs
    End Sub

    Public Sub Exec(sql As String, ParamArray args As Object())
        TestSql.Exec(Cs, sql, args)
    End Sub

    Public Function Scalar(sql As String, ParamArray args As Object()) As Object
        Return TestSql.Scalar(Cs, sql, args)
    End Function

    ''' <summary>A product with its units (1 box = 2 strips = 20 tablets) and no stock, under the
    ''' sub-category a fresh install has.</summary>
    Public Function AddProduct(code As String, name As String, Optional cost As Decimal = 10D, Optional price As Decimal = 15D) As Integer
        ' Next free product id, or 1 on an empty table; with a highest PID of 7 the new one is 8.
        Dim id = CInt(Scalar("SELECT ISNULL(MAX(PID),0)+1 FROM dbo.Product"))
        ' INSERT ... SELECT with MIN(ID) and no GROUP BY always yields exactly one row, so exactly
        ' one product goes in under the lowest sub-category id. Its barcode is "B" plus the code,
        ' which the tests scan later (CS1 gives BCS1). With 20 tablets to a box, 200 tablets are
        ' 10 boxes.
        Exec("INSERT INTO dbo.Product (PID, ProductCode, ProductName, SubCategoryID, CostPrice, SellingPrice, Barcode, product_has_expire, MediumUnitQty, SmallUnitQty) SELECT @p0, @p1, @p2, MIN(ID), @p3, @p4, @p5, 0, 2, 20 FROM dbo.SubCategory",
             id, code, name, cost, price, "B" & code)
        ' The product row was written behind the program's back, so its cached unit data for this
        ' id is dropped before any screen reads it.
        ProductUnitHelper.InvalidateProductUnitCaches(id)
        Return id
    End Function

    ''' <summary>Stock put in through the program's own movement entry (an opening balance).</summary>
    Public Sub AddStock(productId As Integer, qtyBase As Decimal, Optional warehouseId As Integer = 1)
        ' The quantity is in base units (tablets). The warehouse id doubles as the reference id;
        ' the batch test below passes distinct reference ids for two balances in one warehouse,
        ' and warehouses 1 and 2 get separate ids the same way.
        StockMovementHelper.SaveOrReplaceOpeningBalance(Cs, productId, qtyBase, Date.Now, WarehouseName(warehouseId), warehouseId:=warehouseId, referenceId:=warehouseId)
    End Sub

    Public Function WarehouseName(warehouseId As Integer) As String
        Return CStr(Scalar("SELECT WarehouseName FROM dbo.Warehouses WHERE WarehouseID=@p0", warehouseId))
    End Function

    Public Function Balance(productId As Integer, Optional warehouseId As Integer = 1) As Decimal
        ' The balance in tablets is the sum of signed movements, and 0 when there are none. An
        ' opening balance of 200 adjusted to 8 boxes gives 200 − 40 = 160.
        Return CDec(Scalar("SELECT ISNULL(SUM(SignedQty),0) FROM dbo.StockMovement WHERE ProductID=@p0 AND WarehouseID=@p1", productId, warehouseId))
    End Function

    ''' <summary>The main menu as the login leaves it: the admin signed in.</summary>
    Public Function OpenMainMenu() As frmMainMenu
        ' Only the labels are set, which is what the screens read for the signed-in user; frmLogin
        ' is not involved.
        Dim menu As New frmMainMenu()
        menu.lblUser.Text = "admin"
        menu.lblUserType.Text = "Admin"
        menu.Show()
        ' Lets the Load and Shown handlers and any queued messages run before a test clicks menu
        ' items.
        Application.DoEvents()
        Return menu
    End Function

    ''' <summary>Clicks a main-menu item and returns the screen it opened.</summary>
    Public Shared Function Click(Of T As Form)(menu As frmMainMenu, itemName As String) As T
        ' The click runs the item's handler, which opens its screen. An unknown item name makes
        ' FindItem return Nothing, and PerformClick then fails with a null reference.
        FindItem(menu.MenuStrip1.Items, itemName).PerformClick()
        Application.DoEvents()
        ' Last() takes the most recently opened form of type T, so an older screen of the same
        ' type left open is not picked.
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    ''' <summary>
    ''' A depth-first search over the menu and its submenus that matches the designer Name, not the
    ''' shown text. Separators and other non-menu items are skipped by OfType.
    ''' </summary>
    Private Shared Function FindItem(items As ToolStripItemCollection, name As String) As ToolStripMenuItem
        For Each item In items.OfType(Of ToolStripMenuItem)()
            If item.Name = name Then Return item
            Dim inner = FindItem(item.DropDownItems, name)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ' A control or field of a screen (WithEvents controls are properties).
    Public Shared Function Field(Of T)(target As Object, name As String) As T
        ' Properties are tried first because a WithEvents control is a property wrapping a hidden
        ' field. If neither exists, GetField returns Nothing and the call fails with a null
        ' reference.
        Const flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim p = target.GetType().GetProperty(name, flags)
        If p IsNot Nothing Then Return CType(p.GetValue(target), T)
        Return CType(target.GetType().GetField(name, flags).GetValue(target), T)
    End Function

    ' Disposes every open window, owned ones first: Mono cannot finalize a form that still has an
    ' owner.
    Public Shared Sub CloseAll()
        ' The sort key is 0 for owned forms and 1 for the rest, so owned forms go first. ToList
        ' takes a snapshot because Dispose removes each form from OpenForms while the loop runs.
        For Each f In Application.OpenForms.Cast(Of Form)().OrderBy(Function(x) If(x.Owner Is Nothing, 1, 0)).ToList()
            f.Owner = Nothing
            f.Dispose()
        Next
    End Sub

    Public Shared Sub Invoke(target As Object, name As String, ParamArray args As Object())
        ' Calls private event handlers with built event arguments, such as an Enter key press. The
        ' lookup is by name only, so an overloaded method name is ambiguous and throws.
        target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(target, args)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs once after the last test in the class, putting the program's connection setting
        ' back.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", _savedConnection)
    End Sub
End Class

' Drives the first modal dialog of type T that opens while it lives (its handler runs once).
Friend Class ModalDriver(Of T As Form)
    Implements IDisposable

    Private ReadOnly _act As Action(Of T)
    ''' <summary>
    ''' A WinForms timer ticks on the UI thread through the message loop, so it still fires inside
    ''' the modal loop of ShowDialog. The driver is therefore created before the click that opens
    ''' the dialog, and that click returns once the action closes it.
    ''' </summary>
    Private WithEvents _timer As New Timer With {.Interval = 50}
    Private _dialog As T
    ''' <summary>
    ''' Set on the first match and never cleared, so at most one dialog is handled.
    ''' </summary>
    Public Done As Boolean

    Public Sub New(act As Action(Of T))
        _act = act
        _timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        ' Only visible forms count, so a dialog that is created but not yet shown is picked up on
        ' a later tick.
        Dim dlg = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
        If dlg Is Nothing OrElse Done Then Return
        ' Done is set and the timer stopped before the action runs. The action pumps messages and
        ' closes the dialog, and a tick re-entering meanwhile would otherwise act twice.
        Done = True
        _timer.Stop()
        _dialog = dlg
        ' Runs inside the dialog's modal loop; when the action closes the dialog, the screen's
        ' ShowDialog returns and the test goes on.
        _act(dlg)
    End Sub

    ' A dialog its screen leaves undisposed is disposed here: Mono cannot finalize a form that
    ' still has an owner.
    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        _timer.Dispose()
        ' Disposes only a dialog that was actually driven and is still alive.
        If _dialog IsNot Nothing AndAlso Not _dialog.IsDisposed Then _dialog.Dispose()
    End Sub
End Class

' Answers every warehouse password prompt that opens with the same password.
Friend Class RepeatingPrompt
    Implements IDisposable

    Private ReadOnly _password As String
    Private WithEvents _timer As New Timer With {.Interval = 50}
    ''' <summary>
    ''' How many prompts were answered; the lock test expects exactly 3 wrong tries before refusal.
    ''' </summary>
    Public Count As Integer

    Public Sub New(password As String)
        _password = password
        _timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        ' A snapshot, since clicking accept closes the dialog and changes OpenForms. The timer is
        ' never stopped by a match, so each later prompt is answered as well, unlike ModalDriver.
        For Each dlg In Application.OpenForms.OfType(Of WarehousePasswordPromptDialog)().Where(Function(f) f.Visible).ToList()
            Count += 1
            dlg.Password = _password
            ' AcceptButton is the form's IButtonControl, so the prompt goes through its own accept
            ' path with the password just set.
            dlg.AcceptButton.PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        _timer.Dispose()
    End Sub
End Class

' Prints a document onto bitmaps (this machine has no printer), counting the pages drawn.
Friend Class PageCounter
    Inherits System.Drawing.Printing.PrintController

    Public Pages As Integer
    Private _page As System.Drawing.Bitmap

    ''' <summary>
    ''' Each page gets a fresh bitmap of the page size and the Graphics that the PrintPage handler
    ''' draws on. Math.Max keeps both sizes at 1 or more, because a Bitmap cannot be zero wide or
    ''' high.
    ''' </summary>
    Public Overrides Function OnStartPage(document As System.Drawing.Printing.PrintDocument, e As System.Drawing.Printing.PrintPageEventArgs) As System.Drawing.Graphics
        Pages += 1
        _page = New System.Drawing.Bitmap(Math.Max(1, e.PageBounds.Width), Math.Max(1, e.PageBounds.Height))
        Return System.Drawing.Graphics.FromImage(_page)
    End Function

    Public Overrides Sub OnEndPage(document As System.Drawing.Printing.PrintDocument, e As System.Drawing.Printing.PrintPageEventArgs)
        ' The page's bitmap is dropped once the page is drawn; only the count is kept.
        _page.Dispose()
    End Sub
End Class

Public Class StockTests
    Implements IClassFixture(Of StockFixture)

    ''' <summary>
    ''' One StockFixture and one database serve every test here, so each test adds products with its
    ''' own code and finds them by that code or id.
    ''' </summary>
    Private ReadOnly _fx As StockFixture

    Public Sub New(fx As StockFixture)
        _fx = fx
    End Sub

    ' Opens the stock screen from the menu on the main warehouse, filtered to one barcode.
    Private Function OpenCurrentStock(menu As frmMainMenu, barcode As String) As frmCurrentStock
        ' The menu item is found by its designer name, which is Arabic.
        Dim screen = StockFixture.Click(Of frmCurrentStock)(menu, "حالةالمخزونToolStripMenuItem")
        ' Warehouse 1 is the main warehouse; it is picked by id and by its stored name.
        WarehouseHelper.SelectWarehouseInCombo(StockFixture.Field(Of ComboBox)(screen, "cmbWarehouse"), 1, _fx.WarehouseName(1))
        StockFixture.Field(Of TextBox)(screen, "txtBarcode").Text = barcode
        ' Lets the screen react to the new filter text before the grid is read.
        Application.DoEvents()
        Return screen
    End Function

    ' The stock screen lists the main warehouse's balance and saves an edited quantity as a
    ' stock adjustment with its movement.
    <Fact>
    Public Sub CurrentStockAdjustsAnEditedQuantity()
        Dim pid = _fx.AddProduct("CS1", "Current stock item")
        _fx.AddStock(pid, 200D)
        Dim menu = _fx.OpenMainMenu()
        Try
            Dim screen = OpenCurrentStock(menu, "CS1")
            Dim grid = StockFixture.Field(Of DataGridView)(screen, "dgw")
            Assert.Equal(1, grid.Rows.Count)
            ' 200 tablets at 20 to a box show as 10 boxes in Column7.
            Assert.Equal(10D, CDec(grid.Rows(0).Cells("Column7").Value))
            ' The new quantity is typed in boxes.
            grid.Rows(0).Cells("colNewQty").Value = 8D
            Using answers As New MessageBoxAnswers()
                StockFixture.Field(Of Button)(screen, "BtnSave").PerformClick()
            End Using
            ' 8 boxes × 20 = 160 tablets; the adjustment posted a 40-tablet decrease.
            Assert.Equal(160D, _fx.Balance(pid))
            ' The adjustment detail keeps the before and after values in boxes: 10 and 8.
            Assert.Equal(1, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.StockAdjustmentDetails WHERE ProductID=@p0 AND QtyBefore=10 AND QtyAfter=8", pid)))
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' A user whose role opens the stock screen but who lacks the inventory adjust right cannot
    ' save an edited quantity: the balance stays and the screen says why.
    <Fact>
    Public Sub CurrentStockRefusesAnAdjustmentWithoutTheAdjustRight()
        Dim pid = _fx.AddProduct("CS2", "Guarded stock item")
        _fx.AddStock(pid, 200D)
        ' The role opens only the stock_balance screen and carries no adjust right.
        Dim roleId = EmployeeHelper.SaveSecurityRole(_fx.Cs, New SecurityRoleInfo With {.RoleName = "Stock Viewer", .AllowedScreenKeys = {"stock_balance"}.ToList()})
        EmployeeHelper.SaveEmployee(_fx.Cs, New EmployeeInfo With {.EmployeeCode = "SV1", .FullName = "Stock Viewer One", .IsProgramUser = True,
            .ProgramUserID = "viewer1", .RoleID = roleId, .RoleName = "Stock Viewer", .ProgramUserType = "Stock Viewer"}, "pw-viewer1")
        ' Built like OpenMainMenu, but signed in as viewer1, so the screens check that user's
        ' rights.
        Dim menu As New frmMainMenu()
        menu.lblUser.Text = "viewer1"
        menu.lblUserType.Text = "Stock Viewer"
        menu.Show()
        Application.DoEvents()
        Try
            ' The scope spans opening and saving so the refusal message lands in answers.Texts.
            Using answers As New MessageBoxAnswers()
                Dim screen = OpenCurrentStock(menu, "CS2")
                StockFixture.Field(Of DataGridView)(screen, "dgw").Rows(0).Cells("colNewQty").Value = 8D
                StockFixture.Field(Of Button)(screen, "BtnSave").PerformClick()
                Assert.Contains("ليست لديك صلاحية جرد وتعديل الرصيد.", answers.Texts)
            End Using
            ' Still the 200 tablets of the opening balance; the refused save wrote no movement.
            Assert.Equal(200D, _fx.Balance(pid))
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' Two batches expiring on different days of one month are two rows; an edited quantity on one
    ' row changes that batch only.
    <Fact>
    Public Sub CurrentStockAdjustsOneBatchOfAnExpiryMonth()
        Dim pid = _fx.AddProduct("CS3", "Two batch item")
        ' Expiry tracking is switched on directly, so the batches below are kept apart by expiry
        ' date.
        _fx.Exec("UPDATE dbo.Product SET product_has_expire=1 WHERE PID=@p0", pid)
        ' Same month of next year, different days, so both batches are still in date.
        Dim early = New Date(Date.Today.Year + 1, 5, 10), late = New Date(Date.Today.Year + 1, 5, 20)
        StockMovementHelper.SaveOrReplaceOpeningBalance(_fx.Cs, pid, 40D, Date.Now, _fx.WarehouseName(1), expiryDate:=early, warehouseId:=1, referenceId:=1)
        ' A distinct reference id keeps this second opening balance from replacing the first.
        StockMovementHelper.SaveOrReplaceOpeningBalance(_fx.Cs, pid, 60D, Date.Now, _fx.WarehouseName(1), expiryDate:=late, warehouseId:=1, referenceId:=2)
        Dim menu = _fx.OpenMainMenu()
        Try
            Dim screen = OpenCurrentStock(menu, "CS3")
            Dim grid = StockFixture.Field(Of DataGridView)(screen, "dgw")
            ' One row per batch: batches sharing an expiry month are not merged.
            Assert.Equal(2, grid.Rows.Count)
            ' The early batch's row is found by its expiry date in Column11 and set to 1 box.
            grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CDate(r.Cells("Column11").Value) = early).Cells("colNewQty").Value = 1D
            Using answers As New MessageBoxAnswers()
                StockFixture.Field(Of Button)(screen, "BtnSave").PerformClick()
            End Using
            ' The early batch now holds 1 box, that is 20 tablets.
            Assert.Equal(20D, CDec(_fx.Scalar("SELECT ISNULL(SUM(SignedQty),0) FROM dbo.StockMovement WHERE ProductID=@p0 AND ExpiryDate=@p1", pid, early)))
            ' 20 tablets from the early batch plus the untouched 60 from the late one make 80.
            Assert.Equal(80D, _fx.Balance(pid))
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' A selling price with three decimals that the user leaves alone is not changed by saving an
    ' edited quantity, and no price change reason is asked for.
    <Fact>
    Public Sub CurrentStockKeepsAnUntouchedThreeDecimalPrice()
        ' 12.125 has three decimals, a value that would change if saving rounded the price.
        Dim pid = _fx.AddProduct("CS4", "Fine priced item", 10D, 12.125D)
        _fx.AddStock(pid, 200D)
        Dim menu = _fx.OpenMainMenu()
        Try
            Dim screen = OpenCurrentStock(menu, "CS4")
            StockFixture.Field(Of DataGridView)(screen, "dgw").Rows(0).Cells("colNewQty").Value = 8D
            ' InputBoxAnswers records each input-box prompt and answers it; an empty record proves
            ' no reason was asked.
            Using answers As New MessageBoxAnswers(), reasons As New InputBoxAnswers("x")
                StockFixture.Field(Of Button)(screen, "BtnSave").PerformClick()
                Assert.Empty(reasons.Prompts)
            End Using
            Assert.Equal(160D, _fx.Balance(pid))
            ' The stored price keeps all three decimals.
            Assert.Equal(12.125D, CDec(_fx.Scalar("SELECT SellingPrice FROM dbo.Product WHERE PID=@p0", pid)))
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' The bulk dialog sets every listed row's new quantity; saving posts it.
    <Fact>
    Public Sub BulkUpdateSetsTheListedQuantities()
        Dim pid = _fx.AddProduct("BU1", "Bulk item")
        _fx.AddStock(pid, 100D)
        Dim menu = _fx.OpenMainMenu()
        Try
            Dim screen = StockFixture.Click(Of frmCurrentStock)(menu, "حالةالمخزونToolStripMenuItem")
            WarehouseHelper.SelectWarehouseInCombo(StockFixture.Field(Of ComboBox)(screen, "cmbWarehouse"), 1, _fx.WarehouseName(1))
            StockFixture.Field(Of TextBox)(screen, "txtBarcode").Text = "BU1"
            ' Created before the bulk button is clicked, so its timer is already running when the
            ' dialog opens modally.
            Using answers As New MessageBoxAnswers(), driver As New ModalDriver(Of frmStockBulkUpdateDialog)(
                    Sub(dlg)
                        StockFixture.Field(Of CheckBox)(dlg, "chkUpdateExpiry").Checked = False
                        StockFixture.Field(Of CheckBox)(dlg, "chkUpdateQty").Checked = True
                        ' The target quantity is 3 boxes for every listed row; the expiry part is
                        ' switched off so only quantities change.
                        StockFixture.Field(Of TextBox)(dlg, "txtQtyTo").Text = "3"
                        StockFixture.Field(Of Button)(dlg, "btnOk").PerformClick()
                    End Sub)
                StockFixture.Field(Of Button)(screen, "btnBulkUpdate").PerformClick()
                ' Saved after the dialog returns; the bulk dialog only fills the grid.
                StockFixture.Field(Of Button)(screen, "BtnSave").PerformClick()
            End Using
            ' The opening balance was 100 tablets (5 boxes); 3 boxes × 20 = 60.
            Assert.Equal(60D, _fx.Balance(pid))
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' Item movement lists the product's movements with the running balance.
    <Fact>
    Public Sub ItemMovementListsMovementsWithRunningBalance()
        Dim pid = _fx.AddProduct("IM1", "Movement item")
        _fx.AddStock(pid, 40D)
        ' A settlement decrease of 10 tablets, posted straight through the movement helper.
        StockMovementHelper.ApplyStockChange(_fx.Cs, StockMovementHelper.UnifiedStockChangeType.StockSettlementDecrease, pid, 10D, Date.Now, _fx.WarehouseName(1), warehouseId:=1)
        Dim menu = _fx.OpenMainMenu()
        Try
            Dim screen = StockFixture.Click(Of frmItemMovement)(menu, "حركةصنفToolStripMenuItem")
            StockFixture.Field(Of TextBox)(screen, "txtProductCode").Text = "IM1"
            StockFixture.Field(Of Button)(screen, "btnSearch").PerformClick()
            Dim grid = StockFixture.Field(Of DataGridView)(screen, "DataGridView1")
            ' Two movements: the opening balance and the decrease. The balance text carries a unit
            ' name after a space, so only its first word is parsed, in the invariant culture.
            Assert.Equal(2, grid.Rows.Count)
            ' 40 tablets in, 10 out: 30 tablets are 1.5 boxes (20 tablets a box).
            Assert.Equal(1.5D, Decimal.Parse(StockFixture.Field(Of TextBox)(screen, "txtCurrentBalance").Text.Split(" "c)(0), Globalization.CultureInfo.InvariantCulture))
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' A scanned item counted 5 boxes against 7, and an item tracked by expiry counted 4
    ' boxes against 3 with its new expiry, are saved final; both differences are posted and the
    ' screen closes as its close button closes it.
    <Fact>
    Public Sub PeriodicInventoryFinalSavePostsTheDifference()
        Dim pid = _fx.AddProduct("PI1", "Counted item"), dated = _fx.AddProduct("PI2", "Counted dated item")
        _fx.Exec("UPDATE dbo.Product SET product_has_expire=1 WHERE PID=@p0", dated)
        ' 140 tablets are 7 boxes; the dated item's 60 tablets are 3 boxes.
        _fx.AddStock(pid, 140D)
        StockMovementHelper.SaveOrReplaceOpeningBalance(_fx.Cs, dated, 60D, Date.Now, _fx.WarehouseName(1), expiryDate:=New Date(2027, 12, 1), warehouseId:=1, referenceId:=1)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim screen = StockFixture.Click(Of frmPeriodicInventory)(menu, "جردالمخزونToolStripMenuItem")
                WarehouseHelper.SelectWarehouseInCombo(StockFixture.Field(Of ComboBox)(screen, "cmbWarehouse"), 1, _fx.WarehouseName(1))
                Dim grid = StockFixture.Field(Of DataGridView)(screen, "dgwAudit")
                ' Each counted item is given by id, scanned barcode ("B" plus its code), counted
                ' boxes as typed text and, for the dated item only, a new expiry.
                For Each counted In {(Id:=pid, Barcode:="BPI1", Boxes:="5", Expiry:=""), (Id:=dated, Barcode:="BPI2", Boxes:="4", Expiry:="0628")}
                    StockFixture.Field(Of TextBox)(screen, "txtScan").Text = counted.Barcode
                    ' The private KeyDown handler is called directly with Enter and the scan box
                    ' as sender, as a scanner ending its code with Enter would trigger.
                    StockFixture.Invoke(screen, "txtScan_KeyDown", StockFixture.Field(Of TextBox)(screen, "txtScan"), New KeyEventArgs(Keys.Enter))
                    ' Val turns a cell value that may be text or empty into a number before CInt.
                    Dim row = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CInt(Val(r.Cells("colProductID").Value)) = counted.Id)
                    ' Only the plain item's current quantity is checked: 140 tablets ÷ 20 = 7
                    ' boxes.
                    If counted.Id = pid Then Assert.Equal(7D, CDec(Val(row.Cells("colCurrentQty").Value)))
                    row.Cells("colNewQty").Value = counted.Boxes
                    If counted.Expiry <> "" Then row.Cells("colNewExpiry").Value = counted.Expiry
                Next
                ' A final save posts the differences to stock.
                StockFixture.Field(Of Button)(screen, "btnSaveFinal").PerformClick()
                CloseAsAUser(screen, menu, answers)
            End Using
            ' Counted 5 boxes = 100 tablets, down from 140.
            Assert.Equal(100D, _fx.Balance(pid))
            ' Counted 4 boxes = 80 tablets, up from 60.
            Assert.Equal(80D, _fx.Balance(dated))
            ' The newest count header is final, status 0; a suspended count has status 1, as the
            ' next test queries.
            Assert.Equal(0, CInt(_fx.Scalar("SELECT TOP 1 StatusID FROM dbo.PeriodicInventoryHeader ORDER BY AuditID DESC")))
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' Closes a screen as its close button does: it goes with no message and the menu stays.
    Private Shared Sub CloseAsAUser(screen As Form, menu As frmMainMenu, answers As MessageBoxAnswers)
        ' The messages shown so far; a close that adds any message fails the check below.
        Dim shown = answers.Texts.Count
        screen.Close()
        Application.DoEvents()
        ' A form opened with Show is disposed by Close, so a disposed screen means it really
        ' closed.
        Assert.True(screen.IsDisposed)
        Assert.False(menu.IsDisposed)
        Assert.Equal(shown, answers.Texts.Count)
    End Sub

    ' Opens the count screen from the menu, scans the item, enters the counted boxes and saves.
    Private Function Count(menu As frmMainMenu, barcode As String, countedBoxes As String, final As Boolean) As frmPeriodicInventory
        Dim screen = StockFixture.Click(Of frmPeriodicInventory)(menu, "جردالمخزونToolStripMenuItem")
        WarehouseHelper.SelectWarehouseInCombo(StockFixture.Field(Of ComboBox)(screen, "cmbWarehouse"), 1, _fx.WarehouseName(1))
        Dim scan = StockFixture.Field(Of TextBox)(screen, "txtScan")
        scan.Text = barcode
        StockFixture.Invoke(screen, "txtScan_KeyDown", scan, New KeyEventArgs(Keys.Enter))
        Dim grid = StockFixture.Field(Of DataGridView)(screen, "dgwAudit")
        ' The scanned row is found by its barcode cell, so the scan must have added a row carrying
        ' the scanned text.
        grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("colBarcode").Value) = barcode).Cells("colNewQty").Value = countedBoxes
        ' Final posts the count to stock; suspended only stores it for later.
        StockFixture.Field(Of Button)(screen, If(final, "btnSaveFinal", "btnSaveSuspended")).PerformClick()
        Return screen
    End Function

    ' A suspended count is reopened from the count records.
    <Fact>
    Public Sub SuspendedCountReopensFromTheRecords()
        Dim pid = _fx.AddProduct("PR1", "Suspended count item")
        _fx.AddStock(pid, 60D)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                ' A suspended count of 2 boxes, then its screen is closed.
                Count(menu, "BPR1", "2", False).Close()
                ' The newest suspended count, status 1.
                Dim auditId = CInt(_fx.Scalar("SELECT MAX(AuditID) FROM dbo.PeriodicInventoryHeader WHERE StatusID=1"))
                Dim screen = StockFixture.Click(Of frmPeriodicInventory)(menu, "جردالمخزونToolStripMenuItem")
                Using driver As New ModalDriver(Of frmPeriodicInventoryRecord)(
                        Sub(records)
                            Dim list = StockFixture.Field(Of DataGridView)(records, "dgw")
                            ' Setting CurrentCell on the audit id cell selects the record that the
                            ' open button loads.
                            list.CurrentCell = list.Rows.Cast(Of DataGridViewRow)().First(Function(r) CInt(r.Cells("colAuditId").Value) = auditId).Cells("colAuditId")
                            StockFixture.Field(Of Button)(records, "btnOpen").PerformClick()
                        End Sub)
                    ' Restore opens the records list modally; the driver picks the record there.
                    StockFixture.Field(Of Button)(screen, "btnRestore").PerformClick()
                End Using
                Assert.Equal(auditId.ToString(), StockFixture.Field(Of TextBox)(screen, "txtAuditId").Text)
                Dim row = StockFixture.Field(Of DataGridView)(screen, "dgwAudit").Rows.Cast(Of DataGridViewRow)().First(Function(r) CInt(Val(r.Cells("colProductID").Value)) = pid)
                ' The counted 2 boxes are restored into the row.
                Assert.Equal(2D, CDec(Val(row.Cells("colNewQty").Value)))
            End Using
            ' Unchanged: a suspended count posts nothing.
            Assert.Equal(60D, _fx.Balance(pid))
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' The count report shows the last final count of an item with its value difference.
    <Fact>
    Public Sub CountReportShowsTheCountedDifference()
        ' The cost price 20 is per box; 80 tablets are 4 boxes.
        Dim pid = _fx.AddProduct("RP1", "Reported count item", cost:=20D)
        _fx.AddStock(pid, 80D)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Count(menu, "BRP1", "3", True).Close()
                Dim report = StockFixture.Click(Of frmPeriodicInventoryReport)(menu, "PeriodicInventoryReportToolStripMenuItem")
                StockFixture.Field(Of TextBox)(report, "txtSearch").Text = "RP1"
                StockFixture.Field(Of Button)(report, "btnGetData").PerformClick()
                ' The report binds a DataTable, and its columns are read by their Arabic headers.
                Dim data = CType(StockFixture.Field(Of DataGridView)(report, "dgw").DataSource, DataTable)
                Dim line = data.Rows.Cast(Of DataRow)().Single(Function(r) CStr(r("كود الصنف")) = "RP1")
                ' 4 boxes counted as 3: one box of cost 20 lost.
                Assert.Equal(-1D, CDec(line("الفرق")))
                Assert.Equal(-20D, CDec(line("فرق القيمة")))
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' A new warehouse is saved, then locked with a password.
    <Fact>
    Public Sub WarehouseMasterSavesAndLocksAWarehouse()
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                ' Designer item names here are Arabic, some with a trailing digit.
                Dim screen = StockFixture.Click(Of frmWarehouseMaster)(menu, "ترميزمراكزالبيعToolStripMenuItem1")
                StockFixture.Field(Of TextBox)(screen, "txtWarehouseName").Text = "مخزن الاختبار"
                StockFixture.Field(Of Button)(screen, "btnSave").PerformClick()
                Dim id = CInt(_fx.Scalar("SELECT WarehouseID FROM dbo.Warehouses WHERE WarehouseName=N'مخزن الاختبار'"))
                Dim list = StockFixture.Field(Of DataGridView)(screen, "dgw")
                ' The new warehouse's row is found by its id in the first column.
                list.CurrentCell = list.Rows.Cast(Of DataGridViewRow)().First(Function(r) CInt(r.Cells(0).Value) = id).Cells(1)
                ' The grid's double-click handler is called with a left double click (clicks = 2),
                ' as a user picks the warehouse in the list.
                StockFixture.Invoke(screen, "dgw_MouseDoubleClick", list, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
                Using driver As New ModalDriver(Of WarehouseSetPasswordDialog)(
                        Sub(dlg)
                            StockFixture.Field(Of TextBox)(dlg, "txtNew").Text = "s3cret"
                            StockFixture.Field(Of TextBox)(dlg, "txtConfirm").Text = "s3cret"
                            dlg.AcceptButton.PerformClick()
                        End Sub)
                    ' Toggling the lock opens the set-password dialog modally; the driver types
                    ' the password twice and accepts.
                    StockFixture.Field(Of Button)(screen, "btnToggleLock").PerformClick()
                End Using
                Dim info = WarehouseLockHelper.GetWarehouseLockInfo(_fx.Cs, id)
                Assert.True(info.IsLocked)
                ' Only a hash is stored; the typed password must verify against it.
                Assert.True(WarehouseLockHelper.VerifyWarehousePassword("s3cret", info.PasswordHash))
                ' The lock is removed again, since this warehouse stays in the shared database.
                WarehouseLockHelper.RemoveWarehouseLock(_fx.Cs, id)
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' A locked warehouse opens to its password only: three wrong tries refuse, the right one is
    ' remembered by the screen that asked.
    <Fact>
    Public Sub LockedWarehouseAsksForItsPassword()
        Dim id = CInt(_fx.Scalar("SELECT WarehouseID FROM dbo.Warehouses WHERE WarehouseID=2"))
        ' Warehouse 2 is the sub warehouse that the transfer and balance tests use.
        WarehouseLockHelper.LockWarehouseWithPassword(_fx.Cs, id, "1234")
        Try
            ' The unlock is remembered per asking form, so one owner is used for every call.
            Using owner As New Form()
                Using wrong As New RepeatingPrompt("9999"), answers As New MessageBoxAnswers()
                    Assert.False(WarehouseLockHelper.EnsureWarehouseUnlocked(owner, id))
                    ' Three wrong passwords are tried, then the unlock is refused.
                    Assert.Equal(3, wrong.Count)
                End Using
                Using right As New RepeatingPrompt("1234")
                    Assert.True(WarehouseLockHelper.EnsureWarehouseUnlocked(owner, id))
                End Using
                ' The screen that was told the password is not asked again.
                Assert.True(WarehouseLockHelper.EnsureWarehouseUnlocked(owner, id))
                ' The helper refuses " 12 " as a new password with an ArgumentException.
                Assert.Throws(Of ArgumentException)(Sub() WarehouseLockHelper.ChangeWarehousePassword(_fx.Cs, id, " 12 "))
            End Using
        Finally
            ' Done in Finally so warehouse 2 is never left locked for the other tests.
            WarehouseLockHelper.RemoveWarehouseLock(_fx.Cs, id)
        End Try
    End Sub

    ' Issues one box of a product from the main warehouse to the sub warehouse on the transfer screen.
    Private Function Transfer(menu As frmMainMenu, pid As Integer, code As String) As String
        Dim screen = StockFixture.Click(Of frmWarehouseTransfer)(menu, "تحويلمخزنيToolStripMenuItem")
        WarehouseHelper.SelectWarehouseInCombo(StockFixture.Field(Of ComboBox)(screen, "cmbFromWarehouse"), 1, _fx.WarehouseName(1))
        WarehouseHelper.SelectWarehouseInCombo(StockFixture.Field(Of ComboBox)(screen, "cmbToWarehouse"), 2, _fx.WarehouseName(2))
        ' The product is added as a transfer line by id and code; the two further arguments are
        ' empty.
        screen.AddSelectedTransferProduct(pid, code, "", "")
        Dim lines = StockFixture.Field(Of DataGridView)(screen, "dgvDetails")
        ' One box, that is 20 tablets.
        lines.Rows(0).Cells("colTransferQty").Value = 1D
        StockFixture.Field(Of Button)(screen, "btnSave").PerformClick()
        screen.Close()
        ' ORDER BY 1 sorts by the selected column, TransferNo itself, so this returns the highest
        ' transfer number.
        Return CStr(_fx.Scalar("SELECT TOP 1 TransferNo FROM dbo.BranchStockTransfer ORDER BY 1 DESC"))
    End Function

    ' An issue voucher takes the quantity out of the source warehouse.
    <Fact>
    Public Sub WarehouseTransferIssuesTheQuantity()
        Dim pid = _fx.AddProduct("WT1", "Transferred item")
        _fx.AddStock(pid, 60D)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim transferNo = Transfer(menu, pid, "WT1")
                Assert.False(String.IsNullOrEmpty(transferNo))
            End Using
            ' The opening balance was 60 tablets; one box of 20 went out, leaving 40 in the main
            ' warehouse.
            Assert.Equal(40D, _fx.Balance(pid, 1))
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' The transfer records list today's voucher and open it on the transfer screen.
    <Fact>
    Public Sub TransferRecordsOpenAVoucher()
        Dim pid = _fx.AddProduct("WT2", "Recorded transfer item")
        _fx.AddStock(pid, 20D)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim transferNo = Transfer(menu, pid, "WT2")
                Dim screen = StockFixture.Click(Of frmWarehouseTransfer)(menu, "تحويلمخزنيToolStripMenuItem")
                Using driver As New ModalDriver(Of frmWarehouseTransferRecord)(
                        Sub(records)
                            Dim list = StockFixture.Field(Of DataGridView)(records, "dgw")
                            ' The voucher row is matched on any cell whose shown text equals the
                            ' number, whatever column holds it.
                            Dim row = list.Rows.Cast(Of DataGridViewRow)().First(Function(r) r.Cells.Cast(Of DataGridViewCell)().Any(Function(c) CStr(c.FormattedValue) = transferNo))
                            list.ClearSelection()
                            ' The selection is cleared first so that only this row is selected
                            ' when the voucher is opened.
                            row.Selected = True
                            StockFixture.Field(Of Button)(records, "btnOpenTransfer").PerformClick()
                        End Sub)
                    ' Load previous opens the transfer records modally; the driver opens the
                    ' voucher from there.
                    StockFixture.Field(Of Button)(screen, "btnLoadPrevious").PerformClick()
                End Using
                Assert.Equal(transferNo, StockFixture.Field(Of TextBox)(screen, "txtTransferNo").Text.Trim())
                ' The voucher has the one line Transfer added.
                Assert.Equal(1, StockFixture.Field(Of DataGridView)(screen, "dgvDetails").Rows.Count)
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' The transfers report lists the voucher's line, and closes.
    <Fact>
    Public Sub TransfersReportListsTheVoucherLine()
        Dim pid = _fx.AddProduct("WT3", "Reported transfer item")
        _fx.AddStock(pid, 20D)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim transferNo = Transfer(menu, pid, "WT3")
                Dim report = StockFixture.Click(Of frmStockTransfersReport)(menu, "StockTransfersReportToolStripMenuItem")
                StockFixture.Field(Of TextBox)(report, "txtItem").Text = "WT3"
                StockFixture.Field(Of Button)(report, "btnSearch").PerformClick()
                Dim grid = StockFixture.Field(Of DataGridView)(report, "grid")
                ' As in the records test, the voucher is matched on any cell's shown text.
                Assert.Contains(grid.Rows.Cast(Of DataGridViewRow)(), Function(r) r.Cells.Cast(Of DataGridViewCell)().Any(Function(c) CStr(c.FormattedValue) = transferNo))
                CloseAsAUser(report, menu, answers)
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' A unit is added to the unit master; a unit a product uses cannot be deleted.
    <Fact>
    Public Sub UnitMasterAddsAUnitAndKeepsUsedOnes()
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim screen = StockFixture.Click(Of frmUnitMaster)(menu, "UnitMasterToolStripMenuItem")
                StockFixture.Field(Of TextBox)(screen, "txtArabicName").Text = "كيس"
                StockFixture.Field(Of TextBox)(screen, "txtEnglishName").Text = "Bag"
                StockFixture.Field(Of Button)(screen, "btnSave").PerformClick()
                Dim bagId = CInt(_fx.Scalar("SELECT UnitID FROM dbo.UnitMaster WHERE EnglishName=N'Bag'"))
                ' The new unit must be in the program's list of unit definitions with its Arabic
                ' name.
                Assert.Contains(ProductUnitHelper.GetAllUnitDefinitions(), Function(u) u.UnitID = bagId AndAlso u.ArabicName = "كيس")

                ' A second unit of the same name is refused.
                StockFixture.Field(Of TextBox)(screen, "txtArabicName").Text = "كيس"
                StockFixture.Field(Of TextBox)(screen, "txtEnglishName").Text = "Sack"
                StockFixture.Field(Of Button)(screen, "btnSave").PerformClick()
                ' The second save reused the Arabic name, so no unit named Sack was saved.
                Assert.Equal(0, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.UnitMaster WHERE EnglishName=N'Sack'")))

                ' Once a product packs in it, deleting it is refused.
                Dim pid = _fx.AddProduct("UM1", "Bagged item")
                ' The product now packs in the new unit as its large unit.
                _fx.Exec("UPDATE dbo.Product SET LargeUnitID=@p0 WHERE PID=@p1", bagId, pid)
                StockFixture.Field(Of TextBox)(screen, "txtUnitID").Text = bagId.ToString()
                ' Enabled first, since PerformClick does nothing on a disabled button.
                StockFixture.Field(Of Button)(screen, "btnDelete").Enabled = True
                StockFixture.Field(Of Button)(screen, "btnDelete").PerformClick()
                ' The unit is still there: a unit in use is not deleted.
                Assert.Equal(1, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.UnitMaster WHERE UnitID=@p0", bagId)))
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' Opens the product card from the menu.
    Private Function OpenCard(menu As frmMainMenu) As frmProduct
        Return StockFixture.Click(Of frmProduct)(menu, "ProductToolStripMenuItem2")
    End Function

    ' A new product saved on the card; a price change on it is logged.
    <Fact>
    Public Sub ProductCardSavesAndLogsAPriceChange()
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim card = OpenCard(menu)
                ' A new product with a barcode, prices and 10 tablets to its small unit.
                StockFixture.Field(Of TextBox)(card, "txtProductCode").Text = "PC1"
                StockFixture.Field(Of TextBox)(card, "txtProductName").Text = "Card item"
                StockFixture.Field(Of TextBox)(card, "txtBarcode").Text = "6221000000011"
                StockFixture.Field(Of TextBox)(card, "txtCostPrice").Text = "8"
                StockFixture.Field(Of TextBox)(card, "txtSellingPrice").Text = "12"
                StockFixture.Field(Of TextBox)(card, "txtSmallQty").Text = "10"
                StockFixture.Field(Of Button)(card, "btnSave").PerformClick()
                Dim pid = CInt(_fx.Scalar("SELECT PID FROM dbo.Product WHERE ProductCode=N'PC1'"))
                Assert.Equal(12D, CDec(_fx.Scalar("SELECT SellingPrice FROM dbo.Product WHERE PID=@p0", pid)))
                ' The small-unit quantity typed on the card is what the unit helper loads.
                Assert.Equal(10D, ProductUnitHelper.LoadProductUnitInfo(pid).SmallUnitQty)
                ' The barcode typed on the card is stored in the ProductBarcode table.
                Assert.Equal(1, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.ProductBarcode WHERE ProductID=@p0 AND Barcode=N'6221000000011'", pid)))

                ' Reopened by its barcode, the price is raised and logged.
                card.Close()
                card = OpenCard(menu)
                Dim code = StockFixture.Field(Of TextBox)(card, "txtBarcode")
                code.Text = "6221000000011"
                ' The lookup handler runs on Enter in the barcode box, as a scan would, and loads
                ' the saved product.
                StockFixture.Invoke(card, "LookupBox_KeyDown", code, New KeyEventArgs(Keys.Enter))
                Assert.Equal("PC1", StockFixture.Field(Of TextBox)(card, "txtProductCode").Text)
                StockFixture.Field(Of TextBox)(card, "txtSellingPrice").Text = "14"
                StockFixture.Field(Of Button)(card, "btnSave").PerformClick()
                Assert.Equal(14D, CDec(_fx.Scalar("SELECT SellingPrice FROM dbo.Product WHERE PID=@p0", pid)))
                ' Raising the price from 12 to 14 writes exactly one log row.
                Assert.Equal(1, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.ProductPriceChangeLog WHERE ProductID=@p0", pid)))
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' A product saved on the card with no sub-category picked is found by the sales (F2), purchase
    ' and stock-count lookups and by label printing, which list only products with one.
    <Fact>
    Public Sub ProductSavedOnTheCardIsFoundByTheLookups()
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim card = OpenCard(menu)
                StockFixture.Field(Of TextBox)(card, "txtProductCode").Text = "LK1"
                StockFixture.Field(Of TextBox)(card, "txtProductName").Text = "Looked up item"
                StockFixture.Field(Of TextBox)(card, "txtBarcode").Text = "6221000000028"
                ' Expiry is turned off, so the stock added below needs no batch date.
                StockFixture.Field(Of CheckBox)(card, "chkHasExpiry").Checked = False
                StockFixture.Field(Of Button)(card, "btnSave").PerformClick()
                _fx.AddStock(CInt(_fx.Scalar("SELECT PID FROM dbo.Product WHERE ProductCode=N'LK1'")), 20D)
                For Each lookup As Form In {New frmProductSalesLookup(), New frmProductPurchaseLookup(), New frmProductAuditLookup()}
                    ' Each lookup is shown owned by the menu, so CloseAll disposes it before the
                    ' menu.
                    lookup.Show(menu)
                    StockFixture.Field(Of TextBox)(lookup, "txtSearch").Text = "LK1"
                    StockFixture.Field(Of Button)(lookup, "btnSearch").PerformClick()
                    Dim grid = StockFixture.Field(Of DataGridView)(lookup, "dgw")
                    ' Waits until the search has filled the grid.
                    MessageBoxAnswers.Pump(Function() grid.Rows.Count > 0)
                    Assert.Equal(1, grid.Rows.Count)
                Next
                Dim labels = StockFixture.Click(Of frmBarcodeLabelPrinting)(menu, "BarcodeLabelPrintingToolStripMenuItem")
                Dim scan = StockFixture.Field(Of TextBox)(labels, "txtProductCode")
                scan.Text = "6221000000028"
                StockFixture.Invoke(labels, "txtProductCode_KeyDown", scan, New KeyEventArgs(Keys.Enter))
                ' A scan of the new barcode adds one line to the label list.
                Assert.Equal(1, StockFixture.Field(Of ListView)(labels, "listView1").Items.Count)
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' With the default unit names (every unit «علبة») the sales, purchase and stock-count lookups
    ' show the stock in the tablets the user picks, not in boxes.
    <Fact>
    Public Sub LookupsShowStockInThePickedUnitWhenUnitNamesAreEqual()
        ' 20 tablets, that is one box.
        _fx.AddStock(_fx.AddProduct("LU1", "Equal names item"), 20D)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                For Each lookup As Form In {New frmProductSalesLookup(), New frmProductPurchaseLookup(), New frmProductAuditLookup()}
                    lookup.Show(menu)
                    StockFixture.Field(Of TextBox)(lookup, "txtSearch").Text = "LU1"
                    StockFixture.Field(Of Button)(lookup, "btnSearch").PerformClick()
                    MessageBoxAnswers.Pump(Function() StockFixture.Field(Of DataGridView)(lookup, "dgw").Rows.Count > 0)
                    ' The sales lookup names its unit combo txtSelectedUnit; the other two use
                    ' cmbSelectedUnit. Unit value 3 is picked in each.
                    StockFixture.Field(Of ComboBox)(lookup, If(TypeOf lookup Is frmProductSalesLookup, "txtSelectedUnit", "cmbSelectedUnit")).SelectedValue = 3
                    ' The stock shows as 20, the tablet count, not 1 box.
                    Assert.Equal("20", StockFixture.Field(Of TextBox)(lookup, "txtStock").Text)
                Next
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' The card refuses a code another product has; a product with movements is stopped rather
    ' than deleted; one never dealt with is hidden.
    <Fact>
    Public Sub ProductCardGuardsCodesAndDealtProducts()
        Dim used = _fx.AddProduct("PG1", "Dealt item")
        _fx.AddStock(used, 10D)
        Dim unused = _fx.AddProduct("PG2", "Never dealt item")
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim card = OpenCard(menu)
                ' The unused product is loaded and given the used product's code; ValidateCard's
                ' message must name the clashing code.
                card.LoadProductForEdit(unused)
                StockFixture.Field(Of TextBox)(card, "txtProductCode").Text = "PG1"
                Assert.Contains("PG1", card.ValidateCard())

                ' Loading another product drops the edited code; nothing was saved.
                card.LoadProductForEdit(used)
                StockFixture.Field(Of Button)(card, "btnDelete").PerformClick()
                ' A product with movements is marked stopped and keeps IsDeleted false.
                Assert.True(ProductDealingHelper.IsProductStopped(_fx.Cs, used))
                Assert.False(Convert.ToBoolean(_fx.Scalar("SELECT ISNULL(IsDeleted,0) FROM dbo.Product WHERE PID=@p0", used)))

                card.LoadProductForEdit(unused)
                StockFixture.Field(Of Button)(card, "btnDelete").PerformClick()
                ' A product that was never dealt with is flagged deleted instead.
                Assert.True(Convert.ToBoolean(_fx.Scalar("SELECT ISNULL(IsDeleted,0) FROM dbo.Product WHERE PID=@p0", unused)))
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' A second code added on the card's barcodes list finds the product.
    <Fact>
    Public Sub ProductBarcodesAddACode()
        Dim pid = _fx.AddProduct("PB1", "Coded item")
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim card = OpenCard(menu)
                card.LoadProductForEdit(pid)
                Using driver As New ModalDriver(Of frmProductBarcodes)(
                        Sub(dlg)
                            Dim grid = StockFixture.Field(Of DataGridView)(dlg, "grid")
                            ' Rows.Add returns the new row's index.
                            Dim added = grid.Rows(grid.Rows.Add())
                            added.Cells("colCode").Value = "EXTRA-PB1"
                            ' The cell edit is ended through the private handler, as a user
                            ' leaving the cell would commit it.
                            StockFixture.Invoke(dlg, "Grid_CellEndEdit", grid, New DataGridViewCellEventArgs(grid.Columns("colCode").Index, added.Index))
                            Application.DoEvents()
                            dlg.Close()
                        End Sub)
                    StockFixture.Field(Of Button)(card, "btnBarcodes").PerformClick()
                End Using
                ' The extra code now finds the product.
                Assert.Equal(pid, card.FindProductId("EXTRA-PB1"))
                ' The same code for a second product is refused; only the first line of the
                ' returned message is compared, after splitting on line feeds and trimming.
                Assert.Equal("الكود ده متسجل على صنف تاني:", ProductBarcodeHelper.AddProductBarcode(_fx.Cs, _fx.AddProduct("PB2", "Other"), "EXTRA-PB1").Split(ControlChars.Lf)(0).Trim())
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' Changing a product's pack size on the card re-settles its stock: the base quantity
    ' stays, now counted in the new boxes.
    <Fact>
    Public Sub UnitChangeResettlesTheStock()
        Dim pid = _fx.AddProduct("UA1", "Repacked item")
        _fx.AddStock(pid, 40D)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim card = OpenCard(menu)
                card.LoadProductForEdit(pid)
                ' The pack size changes from 20 tablets to 10.
                StockFixture.Field(Of TextBox)(card, "txtSmallQty").Text = "10"
                StockFixture.Field(Of Button)(card, "btnSave").PerformClick()
            End Using
            Assert.Equal(10D, ProductUnitHelper.LoadProductUnitInfo(pid).SmallUnitQty)
            ' The base balance stays 40 tablets: 2 boxes of 20 before, 4 boxes of 10 now.
            Assert.Equal(40D, _fx.Balance(pid))
            ' The re-settling writes two movements with UNIT-ADJ- reference numbers.
            Assert.Equal(2, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.StockMovement WHERE ProductID=@p0 AND ReferenceNo LIKE N'UNIT-ADJ-%'", pid)))
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' A scanned item's labels (one a box in stock) go to the print preview and render.
    <Fact>
    Public Sub BarcodeLabelsPrintToThePreview()
        Dim pid = _fx.AddProduct("BL1", "Labelled item")
        ' 60 tablets are 3 boxes, and one label is expected per box.
        _fx.AddStock(pid, 60D)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim screen = StockFixture.Click(Of frmBarcodeLabelPrinting)(menu, "BarcodeLabelPrintingToolStripMenuItem")
                Dim scan = StockFixture.Field(Of TextBox)(screen, "txtProductCode")
                scan.Text = "BBL1"
                StockFixture.Invoke(screen, "txtProductCode_KeyDown", scan, New KeyEventArgs(Keys.Enter))
                Dim list = StockFixture.Field(Of ListView)(screen, "listView1")
                Assert.Equal(1, list.Items.Count)
                list.Items(0).Checked = True
                Dim labels = 0, pages = 0
                Using driver As New ModalDriver(Of PrintPreviewDialog)(
                        Sub(preview)
                            ' The count is read inside the preview, from the screen's private
                            ' print list.
                            labels = StockFixture.Field(Of IList)(screen, "_barcodePrintItems").Count
                            Dim controller As New PageCounter()
                            ' Swapping the controller makes Print draw each page onto a bitmap
                            ' instead of a printer.
                            preview.Document.PrintController = controller
                            preview.Document.Print()
                            pages = controller.Pages
                            preview.Close()
                        End Sub)
                    StockFixture.Field(Of Button)(screen, "btnGenerateBarcode").PerformClick()
                End Using
                Assert.Equal(3, labels)
                ' At least one page must render; the exact number depends on the label layout.
                Assert.True(pages >= 1)
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' An item sold out lately is listed in the shortage notebook; saving its follow-up
    ' records the requested quantity.
    <Fact>
    Public Sub ShortageNotebookListsASoldOutItem()
        Dim pid = _fx.AddProduct("SN1", "Sold out item")
        _fx.AddStock(pid, 20D)
        ' The whole 20 tablets go out, leaving the item at zero.
        StockMovementHelper.ApplyStockChange(_fx.Cs, StockMovementHelper.UnifiedStockChangeType.StockSettlementDecrease, pid, 20D, Date.Now, _fx.WarehouseName(1), warehouseId:=1)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim screen = StockFixture.Click(Of frmShortageNotebook)(menu, "ShortageNotebookToolStripMenuItem")
                StockFixture.Field(Of TextBox)(screen, "txtSearch").Text = "SN1"
                StockFixture.Field(Of Button)(screen, "btnSearch").PerformClick()
                Dim grid = StockFixture.Field(Of DataGridView)(screen, "dgwShortage")
                Dim row = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("colProductID").Value) = pid)
                Assert.True(CBool(row.Cells("colIsNoStock").Value))
                grid.CurrentCell = row.Cells("colProductCode")
                ' The toggle opens the details panel where the requested quantity is typed.
                StockFixture.Field(Of Button)(screen, "btnToggleDetails").PerformClick()
                StockFixture.Field(Of TextBox)(screen, "txtRequestedQty").Text = "5"
                StockFixture.Field(Of Button)(screen, "btnSaveEntry").PerformClick()
            End Using
            ' The follow-up is stored as an open entry (IsClosed = 0) with 5 requested.
            Assert.Equal(5D, CDec(_fx.Scalar("SELECT RequestedQty FROM dbo.ShortageNotebook WHERE ProductID=@p0 AND IsClosed=0", pid)))
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' The product lookup picks an item by name into the count screen.
    <Fact>
    Public Sub ProductLookupPicksAnItemIntoTheCount()
        Dim pid = _fx.AddProduct("AL1", "Lookup pick item")
        _fx.AddStock(pid, 20D)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim screen = StockFixture.Click(Of frmPeriodicInventory)(menu, "جردالمخزونToolStripMenuItem")
                WarehouseHelper.SelectWarehouseInCombo(StockFixture.Field(Of ComboBox)(screen, "cmbWarehouse"), 1, _fx.WarehouseName(1))
                Using driver As New ModalDriver(Of frmProductAuditLookup)(
                        Sub(lookup)
                            StockFixture.Field(Of TextBox)(lookup, "txtSearch").Text = "Lookup pick"
                            StockFixture.Field(Of Button)(lookup, "btnSearch").PerformClick()
                            Dim list = StockFixture.Field(Of DataGridView)(lookup, "dgw")
                            ' The first visible row and cell are used, since setting CurrentCell
                            ' to a hidden cell throws.
                            Dim found = list.Rows.Cast(Of DataGridViewRow)().First(Function(r) r.Visible)
                            list.CurrentCell = found.Cells.Cast(Of DataGridViewCell)().First(Function(c) c.Visible)
                            StockFixture.Field(Of Button)(lookup, "btnSelect").PerformClick()
                        End Sub)
                    ' The add button opens the product lookup modally; the driver searches by name
                    ' and selects.
                    StockFixture.Field(Of Button)(screen, "btnAddProduct").PerformClick()
                End Using
                Dim grid = StockFixture.Field(Of DataGridView)(screen, "dgwAudit")
                Assert.Contains(grid.Rows.Cast(Of DataGridViewRow)(), Function(r) CInt(Val(r.Cells("colProductID").Value)) = pid)
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' The place balance lists the item's balance in each warehouse of this place.
    <Fact>
    Public Sub PlaceBalanceListsEachWarehouse()
        Dim pid = _fx.AddProduct("PP1", "Placed item")
        ' A separate opening balance in each warehouse: 40 tablets in the main one and 20 in the
        ' sub one.
        _fx.AddStock(pid, 40D, 1)
        _fx.AddStock(pid, 20D, 2)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim screen = StockFixture.Click(Of frmPlaceProductBalance)(menu, "PlaceProductBalanceToolStripMenuItem")
                StockFixture.Field(Of TextBox)(screen, "txtSearch").Text = "PP1"
                StockFixture.Field(Of Button)(screen, "btnSearch").PerformClick()
                Dim balance = StockFixture.Field(Of DataGridView)(screen, "gridBalance")
                Dim products = StockFixture.Field(Of DataGridView)(screen, "gridProducts")
                ' Waits until the search has listed the found products.
                MessageBoxAnswers.Pump(Function() products.Rows.Count > 0)
                ' The item is clicked in the found list.
                products.ClearSelection()
                ' Selecting the product row loads its balances into the other grid.
                products.Rows(0).Selected = True
                MessageBoxAnswers.Pump(Function() balance.Rows.Count > 0)
                ' The quantity of the balance row whose warehouse cell holds the given name.
                Dim qty = Function(warehouse As String) balance.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("colWarehouse").Value) = warehouse).Cells("colQty").Value
                Assert.Equal("40", qty(_fx.WarehouseName(1)))
                Assert.Equal("20", qty(_fx.WarehouseName(2)))
                ' The last row is the total: 40 + 20 = 60.
                Assert.Equal("60", balance.Rows(balance.Rows.Count - 1).Cells("colQty").Value)
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' Stock expiring next month is in the expiry report and on the main window's ticker.
    <Fact>
    Public Sub ExpiringStockShowsInTheReportAndTheTicker()
        Dim pid = _fx.AddProduct("EX1", "Expiring item")
        _fx.Exec("UPDATE dbo.Product SET product_has_expire=1 WHERE PID=@p0", pid)
        ' Always the 15th of next month; the 15th exists in every month, and AddMonths carries
        ' December into January of the next year.
        Dim expiry = New Date(Date.Today.Year, Date.Today.Month, 15).AddMonths(1)
        StockMovementHelper.SaveOrReplaceOpeningBalance(_fx.Cs, pid, 40D, Date.Now, _fx.WarehouseName(1), expiryDate:=expiry, warehouseId:=1, referenceId:=1)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim ticker = menu.Controls.OfType(Of ExpiryTicker)().Single()
                Dim count = StockFixture.Field(Of Label)(ticker, "countLabel")
                ' Waits until the ticker's count label leaves its dash placeholder.
                MessageBoxAnswers.Pump(Function() count.Text <> "—")
                ' At least 1, since other expiring stock in the shared database is counted too.
                Assert.True(CInt(count.Text) >= 1)

                Dim report = StockFixture.Click(Of frmExpiryReport)(menu, "expiryReportMenuItem")
                StockFixture.Field(Of TextBox)(report, "txtSearch").Text = "EX1"
                StockFixture.Field(Of Button)(report, "btnSearch").PerformClick()
                Dim grid = StockFixture.Field(Of DataGridView)(report, "grid")
                Assert.Equal(1, grid.Rows.Count)
                ' The report is filtered to this item, so it counts exactly one line.
                Assert.Equal("1", StockFixture.Field(Of TextBox)(report, "txtCount").Text)
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' The change-place list shows this place as current and probes the other place's
    ' server (here the same stand-in); choosing the current place is refused.
    <Fact>
    Public Sub ChangePlaceListsAndProbesPlaces()
        ' The other place is pointed at the same server, so its probe can succeed.
        Dim server = New SqlConnectionStringBuilder(_fx.Cs).DataSource
        ' An external main warehouse serving as a second place, with LocationWarehouseID set to
        ' its own id.
        _fx.Exec("INSERT INTO dbo.Warehouses (WarehouseName, IsActive, WarehouseScope, WarehouseKind, ServerAddress) VALUES (N'فرع الاختبار', 1, N'External', N'Main', @p0); UPDATE dbo.Warehouses SET LocationWarehouseID = WarehouseID WHERE WarehouseName = N'فرع الاختبار';", server)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim states As New List(Of String)
                Using driver As New ModalDriver(Of frmChangeWarehouse)(
                        Sub(dlg)
                            Dim grid = StockFixture.Field(Of DataGridView)(dlg, "grid")
                            ' Waits for both rows and for the second row's state to move past the
                            ' text shown while probing.
                            MessageBoxAnswers.Pump(Function() grid.Rows.Count = 2 AndAlso CStr(grid.Rows(1).Cells("colState").Value) <> "جاري الفحص...")
                            states.AddRange(grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("colName").Value) & ":" & CStr(r.Cells("colState").Value)))
                            grid.CurrentCell = grid.Rows(0).Cells("colName")
                            ' The current place is selected, which the dialog refuses with a
                            ' message.
                            StockFixture.Field(Of Button)(dlg, "btnSelect").PerformClick()
                            dlg.Close()
                        End Sub)
                    ' The menu item is reached through Field because it is a WithEvents property
                    ' of the menu.
                    StockFixture.Field(Of ToolStripMenuItem)(menu, "ChangeWarehouseToolStripMenuItem").PerformClick()
                End Using
                ' The first row carries the current-place mark, and the probed place's state ends
                ' empty.
                Assert.Equal({_fx.WarehouseName(1) & ":إنت عليه دلوقتي", "فرع الاختبار:"}, states)
                Assert.Contains("إنت شغال على المكان ده دلوقتي.", answers.Texts)
            End Using
        Finally
            StockFixture.CloseAll()
            ' Deleted after the windows close, so the dialog's two-row wait still holds on the
            ' next run.
            _fx.Exec("DELETE FROM dbo.Warehouses WHERE WarehouseName = N'فرع الاختبار'")
        End Try
    End Sub

    ' Stock is only written where the rules allow: a transfer cannot take more than the balance,
    ' and a final count must be whole small units.
    <Fact>
    Public Sub StockScreensRefuseWhatTheirRulesForbid()
        Dim pid = _fx.AddProduct("RR1", "Guarded item")
        _fx.AddStock(pid, 40D)
        ' Counts movements again on each call.
        Dim movements = Function() CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.StockMovement WHERE ProductID=@p0", pid))
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim transfer = StockFixture.Click(Of frmWarehouseTransfer)(menu, "تحويلمخزنيToolStripMenuItem")
                WarehouseHelper.SelectWarehouseInCombo(StockFixture.Field(Of ComboBox)(transfer, "cmbFromWarehouse"), 1, _fx.WarehouseName(1))
                WarehouseHelper.SelectWarehouseInCombo(StockFixture.Field(Of ComboBox)(transfer, "cmbToWarehouse"), 2, _fx.WarehouseName(2))
                transfer.AddSelectedTransferProduct(pid, "RR1", "", "")
                ' 3 boxes are 60 tablets, more than the 40 in stock.
                StockFixture.Field(Of DataGridView)(transfer, "dgvDetails").Rows(0).Cells("colTransferQty").Value = 3D
                StockFixture.Field(Of Button)(transfer, "btnSave").PerformClick()
                Assert.Contains(answers.Texts, Function(t) t.StartsWith("الكمية المطلوبة أكبر من الرصيد"))

                ' 1.03 boxes × 20 = 20.6 tablets, not a whole number of small units.
                Count(menu, "BRR1", "1.03", True)
                Assert.Contains(answers.Texts, Function(t) t.StartsWith("الكميات دي مش عدد صحيح من الوحدة الصغرى"))
            End Using
            ' Only the opening balance exists: neither refusal wrote a movement.
            Assert.Equal(1, movements())
            Assert.Equal(40D, _fx.Balance(pid))
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' An item sold by the tablet, whose units all carry the name a new card gives them, is
    ' counted in tablets: the count screen shows its stock in tablets.
    <Fact>
    Public Sub CountShowsTheStockInTheSalesUnit()
        Dim pid = _fx.AddProduct("SU1", "Tablet sold item")
        _fx.AddStock(pid, 140D)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim card = OpenCard(menu)
                card.LoadProductForEdit(pid)
                ' The default sales unit is set to Small, which makes the count work in tablets.
                StockFixture.Field(Of ComboBox)(card, "cmbDefaultSalesUnit").SelectedValue = "Small"
                StockFixture.Field(Of Button)(card, "btnSave").PerformClick()
                card.Close()
                Dim screen = StockFixture.Click(Of frmPeriodicInventory)(menu, "جردالمخزونToolStripMenuItem")
                WarehouseHelper.SelectWarehouseInCombo(StockFixture.Field(Of ComboBox)(screen, "cmbWarehouse"), 1, _fx.WarehouseName(1))
                Dim scan = StockFixture.Field(Of TextBox)(screen, "txtScan")
                scan.Text = "BSU1"
                StockFixture.Invoke(screen, "txtScan_KeyDown", scan, New KeyEventArgs(Keys.Enter))
                Dim row = StockFixture.Field(Of DataGridView)(screen, "dgwAudit").Rows.Cast(Of DataGridViewRow)().First(Function(r) CInt(Val(r.Cells("colProductID").Value)) = pid)
                ' 140 tablets are shown as 140, not as 7 boxes.
                Assert.Equal(140D, CDec(Val(row.Cells("colCurrentQty").Value)))
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' Loading the stock items with their full balance a second time keeps each row at its
    ' whole balance in the row's unit.
    <Fact>
    Public Sub FullBalanceLoadedAgainKeepsTheWholeBalance()
        Dim pid = _fx.AddProduct("FB1", "Fully moved item")
        _fx.AddStock(pid, 60D)
        Dim menu = _fx.OpenMainMenu()
        Try
            Using answers As New MessageBoxAnswers()
                Dim screen = StockFixture.Click(Of frmWarehouseTransfer)(menu, "تحويلمخزنيToolStripMenuItem")
                WarehouseHelper.SelectWarehouseInCombo(StockFixture.Field(Of ComboBox)(screen, "cmbFromWarehouse"), 1, _fx.WarehouseName(1))
                WarehouseHelper.SelectWarehouseInCombo(StockFixture.Field(Of ComboBox)(screen, "cmbToWarehouse"), 2, _fx.WarehouseName(2))
                ' With full balance checked, loading the stock items fills each row with its whole
                ' balance.
                StockFixture.Field(Of CheckBox)(screen, "chkTransferFullBalance").Checked = True
                Dim load = StockFixture.Field(Of Button)(screen, "btnLoadStockItems")
                load.PerformClick()
                ' A second load must neither add a second row for the item (Single checks this)
                ' nor change its quantity.
                load.PerformClick()
                Dim row = StockFixture.Field(Of DataGridView)(screen, "dgvDetails").Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(Val(r.Cells("colTransferProductID").Value)) = pid)
                ' 60 tablets, in the tablets the full-balance rows are counted in.
                Assert.Equal(60D, CDec(row.Cells("colTransferQty").Value))
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

End Class

Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports Sales_and_Inventory_System

''' <summary>
''' Builds, once for the whole test class, a head office database and a branch database restored
''' from that head office's own branch package. It then exposes small query helpers over both. Every
''' test shares this one instance, so rows and balances that one test leaves behind are still there
''' for the next. Dispose points the program's setting back at the head office.
''' </summary>
Public Class BranchFixture
    Implements IDisposable

    ''' <summary>
    ''' Read after the settings write below, so it reflects the database that EnsureInvDatabaseReady
    ''' prepared.
    ''' </summary>
    Public ReadOnly HqCs As String
    ''' <summary>
    ''' Built by the same helper the sync dispatcher uses, from HqCs and the branch address, so
    ''' tests query the branch the way the sync does.
    ''' </summary>
    Public ReadOnly BranchCs As String
    ''' <summary>
    ''' The warehouse number returned for the new branch. Tests use it as the branch's node ID in
    ''' destination lists, as its warehouse ID in balances, and as the receiving warehouse at the
    ''' branch.
    ''' </summary>
    Public ReadOnly BranchId As Integer
    ''' <summary>
    ''' Host and port joined by a comma, the SQL Server form of a data source with a port; WorkOn
    ''' and the restore both connect with it.
    ''' </summary>
    Public ReadOnly BranchAddress As String
    ''' <summary>
    ''' Always the local machine, on the same port the branch address uses.
    ''' </summary>
    Public ReadOnly HqAddress As String

    Public Sub New()
        ' One port serves both servers, so both addresses end with the same ",port" suffix.
        Dim port = Environment.GetEnvironmentVariable("SQL_STANDIN_PORT")
        HqAddress = "127.0.0.1," & port
        ' Only the branch host comes from the environment; the port is shared.
        BranchAddress = Environment.GetEnvironmentVariable("SQL_STANDIN_BRANCH_ADDRESS") & "," & port
        ' A server-level string with no catalog; EnsureInvDatabaseReady picks the database and
        ' hands back its own connection string in dbCs.
        Dim server = "Data Source=" & HqAddress & ";User ID=sa;Password=x;"
        ' created, err and dbCs are read after the call, so the helper fills them. Only dbCs and
        ' err are used afterwards.
        Dim created As Boolean, err = "", dbCs = ""
        ' Scoped to the database setup alone; later screens open their own MessageBoxAnswers.
        Using answers As New MessageBoxAnswers()
            ' A failed setup throws with the helper's message, which fails every test in the class
            ' before any of them runs.
            If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, dbCs, created, err, "BranchesTests") Then Throw New InvalidOperationException(err)
        End Using
        ' Must come before HqCs is read on the next line and before the schema warm-up, which both
        ' rely on the program's current setting.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", dbCs)
        HqCs = ModCS.cs
        ' The sales screen's columns, as the program's start adds them; the package carries them.
        frmPOS.WarmUpRuntimeSchema(HqCs)
        ' Items are made before the branch's package, so the branch has them too (1 box = 2 strips
        ' = 20 tablets).
        For i = 1 To 6
            ' Product i gets code "BT"+i, used as both ProductCode and Barcode (@p1 twice), with
            ' cost 40 and price 60. The last two numbers, 2 and 20, give 1 box = 2 strips = 20
            ' tablets. Every balance in the tests is in tablets, so 2 boxes reads as 40. Each test
            ' picks its own code from BT1 to BT6 to keep its balances apart, although BT4 and BT6
            ' are reused by more than one test.
            Scalar(HqCs, "INSERT INTO dbo.Product (PID, ProductCode, ProductName, SubCategoryID, CostPrice, SellingPrice, Barcode, product_has_expire, MediumUnitQty, SmallUnitQty) VALUES (@p0, @p1, @p2, 1, 40, 60, @p1, 0, 2, 20)",
                   i, "BT" & i.ToString(), "صنف فروع " & i.ToString())
        Next

        ' pkg and bid are filled by CreateBranchPackage.
        Dim pkg = "", bid = 0
        ' Takes the branch's display name (asserted later in listings), the branch and head office
        ' addresses, and the temp folder where the package file is written.
        Dim ok = BranchDatabaseProvisionHelper.CreateBranchPackage(HqCs, "فرع المعادي", BranchAddress, HqAddress, Path.GetTempPath(), pkg, bid, err)
        ' If no package can be built, the class cannot run at all.
        If Not ok Then Throw New InvalidOperationException(err)
        ' Kept for every later lookup of the branch by number.
        BranchId = bid
        ' Connects to master because a database cannot be restored over while a connection is
        ' using it.
        Using cn As New SqlConnection("Data Source=" & BranchAddress & ";Initial Catalog=master;User ID=sa;Password=x;")
            cn.Open()
            ' WITH REPLACE overwrites a BranchesTests database already on the branch server, so
            ' the fixture can be built again on the same server.
            Using cmd As New SqlCommand("RESTORE DATABASE [BranchesTests] FROM DISK = @p WITH REPLACE", cn)
                ' The package path is bound as a parameter rather than pasted into the RESTORE
                ' text.
                cmd.Parameters.AddWithValue("@p", pkg)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Computed after the restore so it names a database that now exists.
        BranchCs = BranchSyncDispatcherHelper.BuildTargetConnectionString(HqCs, BranchAddress)
    End Sub

    ''' <summary>The program now works on the head office's database (True) or the branch's.</summary>
    Public Sub WorkOn(hq As Boolean)
        ' Starts from HqCs and changes only the data source, so catalog and credentials stay the
        ' same and the branch connection differs only in server.
        Dim b As New SqlConnectionStringBuilder(HqCs)
        ' With hq True the string is HqCs unchanged.
        If Not hq Then b.DataSource = BranchAddress
        ' Screens read this setting when they open, which is why OpenMenu calls WorkOn before it
        ' builds the menu.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", b.ConnectionString)
    End Sub

    ''' <summary>
    ''' Always read at the head office, including for the branch's own warehouse number, since that
    ''' warehouse row exists there.
    ''' </summary>
    Public Function WarehouseName(warehouseId As Integer) As String
        Return CStr(Scalar(HqCs, "SELECT WarehouseName FROM dbo.Warehouses WHERE WarehouseID=@p0", warehouseId))
    End Function

    ''' <summary>
    ''' Looked up at the head office; the branch carries the same PIDs because the products were
    ''' inserted before its package was made.
    ''' </summary>
    Public Function ProductId(code As String) As Integer
        Return CInt(Scalar(HqCs, "SELECT PID FROM dbo.Product WHERE ProductCode=@p0", code))
    End Function

    ''' <summary>The stock of an item in a warehouse, in tablets, at the head office or the branch.</summary>
    Public Function Balance(cs As String, productId As Integer, warehouseId As Integer) As Decimal
        ' Sums every signed movement for the item in that warehouse, at whichever database cs
        ' names. ISNULL turns an item with no movements into 0 instead of NULL. Example: an
        ' opening balance of 100 followed by a 40-tablet transfer out gives 100 - 40 = 60.
        Return CDec(Scalar(cs, "SELECT ISNULL(SUM(SignedQty),0) FROM dbo.StockMovement WHERE ProductID=@p0 AND WarehouseID=@p1", productId, warehouseId))
    End Function

    ''' <summary>One pass of the main menu's branch sync at each database, in this order.</summary>
    Public Sub Sync(ParamArray databases As String())
        ' Order matters. Tests name the sending side first and the receiving side second, so the
        ' receiver's pass runs after the sender's pass has pushed its messages.
        For Each database In databases
            ' The same static cycle the main menu runs, called directly so no menu has to be open.
            frmMainMenu.RunBranchSyncCycle(database)
        Next
    End Sub

    Public Function Scalar(cs As String, sql As String, ParamArray args As Object()) As Object
        Return TestSql.Scalar(cs, sql, args)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Leaves the program's setting on the head office once the class is done.
        WorkOn(True)
    End Sub
End Class

' Answers each VB InputBox (a plain Form with a text box and OK) with the given text.
Friend Class InputBoxAnswers
    Implements IDisposable

    ''' <summary>
    ''' The same text is typed into every box found while this object lives.
    ''' </summary>
    Private ReadOnly _answer As String
    ''' <summary>
    ''' A Windows Forms timer fires on the UI thread through the message loop. It therefore keeps
    ''' ticking inside the modal loop an InputBox runs, which is when the box can be answered.
    ''' </summary>
    Private WithEvents _timer As New Timer With {.Interval = 50}
    ''' <summary>
    ''' Holds the label text of each box answered, in the order they were answered.
    ''' </summary>
    Public ReadOnly Prompts As New List(Of String)

    Public Sub New(answer As String)
        _answer = answer
        ' Starts at construction, so the object must exist before the code that shows the
        ' InputBox, as in the setup test's Using block.
        _timer.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs) Handles _timer.Tick
        ' Matches only forms whose type is exactly Form and that are visible, so the program's own
        ' screens, all subclasses, are skipped. ToList takes a snapshot because clicking OK closes
        ' the box and changes OpenForms during the loop.
        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType() Is GetType(Form) AndAlso f.Visible).ToList()
            ' Expects a label, a text box and a button with text "OK"; First throws if any of them
            ' is missing.
            Prompts.Add(box.Controls.OfType(Of Label)().First().Text)
            box.Controls.OfType(Of TextBox)().First().Text = _answer
            ' OK closes the box, so the next tick finds no match and does nothing.
            box.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopped before it is disposed so no tick runs after the answers are no longer wanted.
        _timer.Stop()
        _timer.Dispose()
    End Sub
End Class

''' <summary>
''' xUnit hands one shared BranchFixture to every test here. Each test therefore uses its own
''' product, amount or document number, so that rows left by other tests, in any order, don't change
''' its checks.
''' </summary>
Public Class BranchesTests
    Implements IClassFixture(Of BranchFixture)

    Private ReadOnly _fx As BranchFixture

    ''' <summary>
    ''' xUnit calls this once per test with the same fixture instance.
    ''' </summary>
    Public Sub New(fx As BranchFixture)
        _fx = fx
    End Sub

    ''' <summary>Opens a screen from the main menu at the head office or the branch, loaded.</summary>
    Private Function OpenScreen(Of T As Form)(hq As Boolean, itemName As String) As T
        ' Opens a fresh main menu on the chosen side and clicks the named menu item, which must
        ' open a screen of type T.
        Dim screen = StockFixture.Click(Of T)(OpenMenu(hq), itemName)
        ' The screen's status label is the sign that loading has finished.
        Dim status = StockFixture.Field(Of Label)(screen, "lblStatus")
        ' Waits until the label is non-empty and no longer shows its loading prefix. The timeout
        ' is 30 seconds.
        DPump(Function() status.Text <> "" AndAlso Not status.Text.StartsWith("جاري"))
        Return screen
    End Function

    ''' <summary>
    ''' The user picks a row. Mono raises SelectionChanged for a grid's first row before its cells
    ''' are filled, so the row is picked afresh.
    ''' </summary>
    Private Shared Sub Pick(grid As DataGridView, row As DataGridViewRow)
        ' Clearing first means setting the cell next is a real change, so selection events fire
        ' even when this row is already current.
        grid.CurrentCell = Nothing
        ' Uses the first visible cell because a grid refuses to make a hidden cell current.
        grid.CurrentCell = row.Cells.Cast(Of DataGridViewCell)().First(Function(cell) cell.Visible)
    End Sub

    ''' <summary>
    ''' Behaves like MessageBoxAnswers.Pump, but when the wait times out it prints every open form
    ''' first, so a failed run shows what was on screen.
    ''' </summary>
    Private Shared Sub DPump(done As Func(Of Boolean), Optional seconds As Integer = 30)
        Try
            MessageBoxAnswers.Pump(done, seconds)
        Catch ex As TimeoutException
            ' A snapshot, because forms can close while the dump runs.
            For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                Console.WriteLine("FORM " & f.GetType().Name & ": " & f.Text)
                Dump(f, "  ")
            Next
            ' A bare Throw rethrows the original TimeoutException with its stack intact.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Walks the control tree depth first and adds one space of indent per level. It prints only
    ''' labels with text and grids, not other controls.
    ''' </summary>
    Private Shared Sub Dump(c As Control, ind As String)
        For Each ch As Control In c.Controls
            If TypeOf ch Is Label AndAlso ch.Text <> "" Then Console.WriteLine(ind & ch.Name & " L: " & ch.Text)
            ' For a grid, prints the row count and, if there is at least one row, the formatted
            ' values of the first row joined by " | ".
            If TypeOf ch Is DataGridView Then Console.WriteLine(ind & "grid rows " & CType(ch, DataGridView).Rows.Count & If(CType(ch, DataGridView).Rows.Count > 0, " first: " & String.Join(" | ", CType(ch, DataGridView).Rows(0).Cells.Cast(Of DataGridViewCell)().Select(Function(cell) CStr(cell.FormattedValue))), ""))
            ' Recurses into every child, including panels and tab pages, so nested grids and
            ' labels are reached.
            Dump(ch, ind & " ")
        Next
    End Sub

    ''' <summary>
    ''' Switching the database first matters: the menu, and every screen opened from it, reads the
    ''' setting when it is created.
    ''' </summary>
    Private Function OpenMenu(hq As Boolean) As frmMainMenu
        _fx.WorkOn(hq)
        Dim menu As New frmMainMenu()
        ' The menu is shown with its user name and type labels set to admin.
        menu.lblUser.Text = "admin"
        menu.lblUserType.Text = "Admin"
        menu.Show()
        ' Lets the menu's load and show handlers run before the caller clicks an item.
        Application.DoEvents()
        Return menu
    End Function

    ' From the warehouses screen, the branch setup; adding a branch asks the licence server
    ' for a support confirmation, which refuses here, so nothing is added. The branch already set
    ' up gets a new data file (its package, a branch database of the same number) and a new server
    ' address.
    <Fact>
    Public Sub BranchSetupRenewsThePackageAndAddressButAddingNeedsSupport()
        ' Points the licence service at a server that cannot confirm support, so the support
        ' dialog ends with the error asserted below.
        LicenseService.SetLicenseServerUrlValue("https://127.0.0.1:9")
        ' A new folder for each run, so the Single() below finds only this run's package.
        Dim folder = Path.Combine(Path.GetTempPath(), "branch-pkg-" & Guid.NewGuid().ToString("N"))
        ' Written inside the dialog scripts and read after the Using block ends.
        Dim supportError = ""
        Dim packageText = ""
        ' The Finally puts the branch's server address back even if a dialog script fails.
        Try
            ' Opened at the head office, where the branch list lives.
            Dim menu = OpenMenu(True)
            ' The menu item is clicked by its control name, which opens the warehouses screen.
            Dim warehouses = StockFixture.Click(Of frmWarehouseMaster)(menu, "ترميزمراكزالبيعToolStripMenuItem1")
            ' Four scripted helpers live together for the whole click. Message boxes are answered,
            ' every InputBox gets the new server address, and the ModalDriver scripts run when the
            ' support dialog and the branch setup dialog open.
            Using answers As New MessageBoxAnswers(), address As New InputBoxAnswers("127.0.0.9,1433"),
                  support As New ModalDriver(Of frmSupportAuth)(
                      Sub(dlg)
                          ' The credentials are only typed in; the failure comes from the licence
                          ' server, not from them.
                          StockFixture.Field(Of TextBox)(dlg, "txtUser").Text = "support"
                          StockFixture.Field(Of TextBox)(dlg, "txtPassword").Text = "secret"
                          ' OK starts the check; the status label then shows progress until the
                          ' check ends.
                          StockFixture.Field(Of Button)(dlg, "btnOk").PerformClick()
                          Dim status = StockFixture.Field(Of Label)(dlg, "lblStatus")
                          ' Waits until the status is non-empty and past its in-progress prefix,
                          ' then keeps the final text.
                          DPump(Function() status.Text <> "" AndAlso Not status.Text.StartsWith("جاري"))
                          supportError = status.Text
                          ' Cancel closes the dialog, so control returns to the branch setup
                          ' script.
                          StockFixture.Field(Of Button)(dlg, "btnCancel").PerformClick()
                      End Sub),
                  setup As New ModalDriver(Of frmBranchSetup)(
                      Sub(dlg)
                          ' The setup screen's grid of branches.
                          Dim grid = StockFixture.Field(Of DataGridView)(dlg, "grid")
                          ' One row: the branch the fixture created.
                          DPump(Function() grid.Rows.Count = 1)
                          ' This name is checked at the end to prove that no warehouse was added.
                          StockFixture.Field(Of TextBox)(dlg, "txtName").Text = "فرع الهرم"
                          ' Creating a branch is what opens the support dialog scripted above.
                          StockFixture.Field(Of Button)(dlg, "btnCreate").PerformClick()
                          ' Selects the existing branch so that renew and edit-server act on it.
                          grid.CurrentCell = grid.Rows(0).Cells("colName")
                          ' The folder the renewed package is written to.
                          StockFixture.Field(Of TextBox)(dlg, "txtFolder").Text = folder
                          StockFixture.Field(Of Button)(dlg, "btnRenew").PerformClick()
                          Dim progress = StockFixture.Field(Of Label)(dlg, "lblProgress")
                          ' Waits up to 120 seconds, since building a package takes longer than
                          ' the default 30. It stops on either the success prefix or the failure
                          ' prefix, and the assertion below tells which one it was.
                          DPump(Function() progress.Text.StartsWith("تم.") OrElse progress.Text.StartsWith("تعذر"), 120)
                          packageText = progress.Text
                          ' Asks for the new address through an InputBox, which the
                          ' InputBoxAnswers above fills in.
                          StockFixture.Field(Of Button)(dlg, "btnEditServer").PerformClick()
                          ' The grid shows the new address only after the change is saved.
                          DPump(Function() CStr(grid.Rows(0).Cells("colServer").Value) = "127.0.0.9,1433")
                          ' Closing ends the modal dialog, so PerformClick below returns.
                          dlg.Close()
                      End Sub)
                ' The button is found anywhere in the warehouses screen's control tree; exactly
                ' one must exist.
                CType(warehouses.Controls.Find("btnBranches", True).Single(), Button).PerformClick()
                ' Both drivers report Done once their dialogs have been handled.
                Assert.True(setup.Done)
                Assert.True(support.Done)
            End Using
        Finally
            ' The address was changed to one no server answers at. Later tests sync through the
            ' branch, so the real address is put back.
            BranchDatabaseProvisionHelper.SetBranchServerAddress(_fx.HqCs, _fx.BranchId, _fx.BranchAddress)
            StockFixture.CloseAll()
        End Try
        ' The error the support dialog showed when the licence server could not be used.
        Assert.Equal("رابط سيرفر الترخيص غير صالح.", supportError)
        ' The refused support confirmation leaves no warehouse with the new name.
        Assert.Equal(0, CInt(_fx.Scalar(_fx.HqCs, "SELECT COUNT(*) FROM dbo.Warehouses WHERE WarehouseName=N'فرع الهرم'")))
        Assert.StartsWith("تم.", packageText)
        ' Single also proves that exactly one file was written.
        Dim package = Directory.GetFiles(folder).Single()
        ' The file name carries the branch's number between "Branch_" and "_".
        Assert.Contains("Branch_" & _fx.BranchId.ToString() & "_", package)
        ' Restored as the operator would on the branch's server, the file is the branch's database.
        Using cn As New SqlConnection("Data Source=" & _fx.BranchAddress & ";Initial Catalog=master;User ID=sa;Password=x;")
            cn.Open()
            ' Restored under another name so that BranchesTests, which the other tests use, stays
            ' as it is.
            Using cmd As New SqlCommand("RESTORE DATABASE [RenewedBranch] FROM DISK = @p WITH REPLACE", cn)
                cmd.Parameters.AddWithValue("@p", package)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' The renewed database, reached with the same credentials the fixture uses.
        Dim renewed = "Data Source=" & _fx.BranchAddress & ";Initial Catalog=RenewedBranch;User ID=sa;Password=x;"
        ' Its sync profile 1 is enabled and belongs to the same branch warehouse as the original
        ' package.
        Assert.Equal(_fx.BranchId, CInt(_fx.Scalar(renewed, "SELECT BranchWarehouseID FROM dbo.SyncClientProfile WHERE ProfileID=1 AND IsSyncEnabled=1")))
        ' The package carries no stock movements, even though movements may already exist at the
        ' head office from other tests.
        Assert.Equal(0, CInt(_fx.Scalar(renewed, "SELECT COUNT(*) FROM dbo.StockMovement")))
    End Sub

    ' The head office sends 2 boxes (40 tablets) of an item to the branch; the branch
    ' receives them into its warehouse and the head office's transfer closes as received.
    <Fact>
    Public Sub StockTransferLeavesTheHeadOfficeAndArrivesAtTheBranch()
        ' BT1 is used only by this test, so its balances start at zero apart from the opening
        ' balance below.
        Dim pid = _fx.ProductId("BT1")
        Dim transferNo = ""
        ' 100 tablets in warehouse 1 at the head office, written directly without a screen.
        StockMovementHelper.SaveOrReplaceOpeningBalance(_fx.HqCs, pid, 100D, Date.Now, "المخزن الرئيسي", warehouseId:=1, referenceId:=1)
        Try
            Using answers As New MessageBoxAnswers()
                ' Opened at the head office; OpenScreen waits for it to finish loading.
                Dim screen = OpenScreen(Of frmBranchStockTransfer)(True, "BranchStockTransferMenuItem")
                ' With incoming transfers waiting the screen opens on their list.
                StockFixture.Field(Of TabControl)(screen, "tabs").SelectedIndex = 0
                ' Warehouse 1 is the source the opening balance was put in.
                StockFixture.Field(Of ComboBox)(screen, "cmbFrom").SelectedValue = 1
                Dim dest = StockFixture.Field(Of ComboBox)(screen, "cmbTo")
                ' Single fails if the branch is missing from the destination list or appears
                ' twice.
                dest.SelectedItem = dest.Items.Cast(Of BranchNodeInfo)().Single(Function(n) n.NodeID = _fx.BranchId)
                Dim search = StockFixture.Field(Of TextBox)(screen, "txtSearch")
                search.Text = "BT1"
                ' Calls the screen's key handler directly with Enter, as if the user pressed it in
                ' the search box.
                StockFixture.Invoke(screen, "OnSearch", search, New KeyEventArgs(Keys.Enter))
                Dim products = StockFixture.Field(Of DataGridView)(screen, "gridProducts")
                ' Exactly one product matches "BT1".
                DPump(Function() products.Rows.Count = 1)
                Pick(products, products.Rows(0))
                Dim expiry = StockFixture.Field(Of DataGridView)(screen, "gridExpiry")
                ' Waits until the screen has taken the picked product and its stock row shows 100.
                ' Until then, adding a quantity could act on the wrong item.
                DPump(Function() StockFixture.Field(Of Integer)(screen, "_productId") = pid AndAlso CStr(expiry.Rows(0).Cells(1).Value) = "100")
                ' The quantity is typed in boxes.
                StockFixture.Field(Of TextBox)(screen, "txtQty").Text = "2"
                StockFixture.Field(Of Button)(screen, "btnAdd").PerformClick()
                ' No message box was raised, so the line passed the screen's checks.
                Assert.Empty(answers.Texts)
                ' The draft stores tablets: 2 boxes × 20 = 40.
                Assert.Equal("40", CStr(StockFixture.Field(Of DataGridView)(screen, "gridDraft").Rows(0).Cells("colQty").Value))
                StockFixture.Field(Of Button)(screen, "btnSend").PerformClick()
                Dim status = StockFixture.Field(Of Label)(screen, "lblStatus")
                ' Waits for the sent prefix of the status.
                DPump(Function() status.Text.StartsWith("اتبعت"))
                ' The number is the third space-separated word of the status, with its trailing
                ' period removed. For example, "a b 17." gives "17".
                transferNo = status.Text.Split(" "c)(2).TrimEnd("."c)
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
        ' The stock leaves at sending time, before any sync: 100 - 40 = 60.
        Assert.Equal(60D, _fx.Balance(_fx.HqCs, pid, 1))
        ' Head office first, then the branch, so the branch takes the transfer in.
        _fx.Sync(_fx.HqCs, _fx.BranchCs)
        Try
            Using answers As New MessageBoxAnswers()
                ' Opened at the branch.
                Dim screen = OpenScreen(Of frmBranchStockTransfer)(False, "BranchStockTransferMenuItem")
                Dim transfers = StockFixture.Field(Of DataGridView)(screen, "gridTransfers")
                ' Single by number, so transfers left by other tests can't be chosen.
                Pick(transfers, transfers.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("colNo").Value) = transferNo))
                Dim lines = StockFixture.Field(Of DataGridView)(screen, "gridLines")
                ' The transfer has one line.
                DPump(Function() lines.Rows.Count = 1)
                ' The branch's own warehouse receives the stock.
                StockFixture.Field(Of ComboBox)(screen, "cmbInto").SelectedValue = _fx.BranchId
                StockFixture.Field(Of Button)(screen, "btnReceiveAll").PerformClick()
                Dim status = StockFixture.Field(Of Label)(screen, "lblStatus")
                ' Waits for the received prefix of the status.
                DPump(Function() status.Text.StartsWith("اتستلم"))
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
        ' The 40 tablets arrive in the branch warehouse.
        Assert.Equal(40D, _fx.Balance(_fx.BranchCs, pid, _fx.BranchId))
        ' Branch first this time, so the receipt reaches the head office.
        _fx.Sync(_fx.BranchCs, _fx.HqCs)
        ' The transfer is found through its line, by the product only this test uses.
        Assert.Equal("RECEIVED", CStr(_fx.Scalar(_fx.HqCs, "SELECT Status FROM dbo.BranchStockTransfer t WHERE EXISTS (SELECT 1 FROM dbo.BranchStockTransferLine l WHERE l.TransferGuid=t.TransferGuid AND l.ProductID=@p0)", pid)))
        ' Receiving at the branch doesn't change the sender's stock, which stays at 60.
        Assert.Equal(60D, _fx.Balance(_fx.HqCs, pid, 1))
    End Sub

    ' At the branch, the issue voucher the head office sent (2 boxes) is received in part
    ' (1 box) with a reason; the box not received goes back into the head office's warehouse.
    <Fact>
    Public Sub IssueVoucherReceivedInPartReturnsTheRestToTheSender()
        ' BT2 belongs to this test alone.
        Dim pid = _fx.ProductId("BT2")
        StockMovementHelper.SaveOrReplaceOpeningBalance(_fx.HqCs, pid, 100D, Date.Now, "المخزن الرئيسي", warehouseId:=1, referenceId:=1)
        Dim branchNode = BranchCashTransferHelper.GetTransferDestinations(_fx.HqCs).Single(Function(n) n.NodeID = _fx.BranchId)
        ' Sent through the helper rather than the screen. 40 tablets is 2 boxes, and the call
        ' returns the transfer number used to find the voucher at the branch.
        Dim transferNo = BranchStockTransferHelper.SendStockTransfer(_fx.HqCs, 1, branchNode, New List(Of BranchStockTransferDraftLine) From {
            New BranchStockTransferDraftLine With {.ProductID = pid, .ProductCode = "BT2", .ProductName = "صنف فروع 2", .BaseQty = 40D}}, "", "admin")
        ' Head office first, so the branch takes the voucher in.
        _fx.Sync(_fx.HqCs, _fx.BranchCs)
        Try
            Using answers As New MessageBoxAnswers()
                ' Opened at the branch.
                Dim screen = OpenScreen(Of frmStockIssueReceive)(False, "StockIssueReceiveMenuItem")
                Dim vouchers = StockFixture.Field(Of DataGridView)(screen, "gridVouchers")
                ' Picked by number among the incoming vouchers.
                Pick(vouchers, vouchers.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("colNo").Value) = transferNo))
                Dim lines = StockFixture.Field(Of DataGridView)(screen, "gridLines")
                DPump(Function() lines.Rows.Count = 1)
                ' The screen shows the sent quantity in boxes: 40 / 20 = 2.
                Assert.Equal("2", CStr(lines.Rows(0).Cells("colSent").Value))
                ' Only 1 of the 2 boxes is typed as received.
                lines.Rows(0).Cells("colReceive").Value = "1"
                StockFixture.Field(Of ComboBox)(screen, "cmbInto").SelectedValue = _fx.BranchId
                ' The reason for the short receipt.
                StockFixture.Field(Of TextBox)(screen, "txtNote").Text = "علبة مكسورة"
                StockFixture.Field(Of Button)(screen, "btnReceiveTyped").PerformClick()
                Dim status = StockFixture.Field(Of Label)(screen, "lblStatus")
                ' Waits for the saved prefix of the status.
                DPump(Function() status.Text.StartsWith("اتسجل"))
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
        ' One box, 20 tablets, reaches the branch warehouse.
        Assert.Equal(20D, _fx.Balance(_fx.BranchCs, pid, _fx.BranchId))
        _fx.Sync(_fx.BranchCs, _fx.HqCs)
        ' A short receipt closes the transfer as PARTIAL rather than RECEIVED.
        Assert.Equal("PARTIAL", CStr(_fx.Scalar(_fx.HqCs, "SELECT Status FROM dbo.BranchStockTransfer t WHERE EXISTS (SELECT 1 FROM dbo.BranchStockTransferLine l WHERE l.TransferGuid=t.TransferGuid AND l.ProductID=@p0)", pid)))
        ' 100 - 40 sent + 20 returned = 80.
        Assert.Equal(80D, _fx.Balance(_fx.HqCs, pid, 1))
    End Sub

    ' The branch asks the head office for 1 box of an item; the head office approves it from
    ' its main warehouse, which sends the box to the branch as a transfer.
    <Fact>
    Public Sub BranchStockRequestIsApprovedIntoATransfer()
        ' BT3 belongs to this test alone.
        Dim pid = _fx.ProductId("BT3")
        ' Stock at the head office's warehouse 1, from which the request is approved.
        StockMovementHelper.SaveOrReplaceOpeningBalance(_fx.HqCs, pid, 100D, Date.Now, "المخزن الرئيسي", warehouseId:=1, referenceId:=1)
        Try
            Using answers As New MessageBoxAnswers()
                ' The request is made at the branch.
                Dim screen = OpenScreen(Of frmBranchStockRequest)(False, "BranchStockRequestMenuItem")
                Dim search = StockFixture.Field(Of TextBox)(screen, "txtSearch")
                search.Text = "BT3"
                ' Calls the screen's search method directly with the typed text.
                StockFixture.Invoke(screen, "SearchAsync")
                Dim products = StockFixture.Field(Of DataGridView)(screen, "gridProducts")
                DPump(Function() products.Rows.Count = 1)
                Pick(products, products.Rows(0))
                ' Waits until the screen shows the branch's own stock of the item, the sign that
                ' the pick was loaded.
                DPump(Function() StockFixture.Field(Of Label)(screen, "lblHave").Text <> "")
                ' The quantity asked for is 1 box.
                StockFixture.Field(Of TextBox)(screen, "txtQty").Text = "1"
                StockFixture.Field(Of Button)(screen, "btnAdd").PerformClick()
                Dim destination = StockFixture.Field(Of ComboBox)(screen, "cmbTo")
                ' The destination with node ID 0 is the one this test uses as the head office.
                destination.SelectedItem = destination.Items.Cast(Of BranchNodeInfo)().Single(Function(n) n.NodeID = 0)
                StockFixture.Field(Of Button)(screen, "btnSend").PerformClick()
                Dim status = StockFixture.Field(Of Label)(screen, "lblStatus")
                ' Waits for the sent prefix of the status.
                DPump(Function() status.Text.StartsWith("اتبعت الطلب"))
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
        ' Branch first, so the request reaches the head office.
        _fx.Sync(_fx.BranchCs, _fx.HqCs)
        Try
            Using answers As New MessageBoxAnswers()
                ' Approved at the head office.
                Dim screen = OpenScreen(Of frmBranchStockRequest)(True, "BranchStockRequestMenuItem")
                ' Approving from warehouse 1 takes the stock from there.
                StockFixture.Field(Of ComboBox)(screen, "cmbWarehouse").SelectedValue = 1
                Dim requests = StockFixture.Field(Of DataGridView)(screen, "gridRequests")
                ' Picks the request whose incoming flag is set.
                Pick(requests, requests.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CBool(r.Cells("colIncoming").Value)))
                Dim lines = StockFixture.Field(Of DataGridView)(screen, "gridLines")
                ' The approved quantity shows in tablets: 1 box × 20 = 20.
                DPump(Function() lines.Rows.Count = 1 AndAlso CStr(lines.Rows(0).Cells("colApproved").Value) = "20")
                StockFixture.Field(Of Button)(screen, "btnApprove").PerformClick()
                Dim status = StockFixture.Field(Of Label)(screen, "lblStatus")
                ' Waits for the approved prefix of the status.
                DPump(Function() status.Text.StartsWith("اتوافق"))
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
        ' The approval itself takes the stock out: 100 - 20 = 80.
        Assert.Equal(80D, _fx.Balance(_fx.HqCs, pid, 1))
        ' Head office first, so the approval and its transfer reach the branch.
        _fx.Sync(_fx.HqCs, _fx.BranchCs)
        ' The request at the branch is found through its line and is now APPROVED.
        Assert.Equal("APPROVED", CStr(_fx.Scalar(_fx.BranchCs, "SELECT r.Status FROM dbo.BranchStockRequest r JOIN dbo.BranchStockRequestLine l ON l.RequestGuid=r.RequestGuid WHERE l.ProductID=@p0", pid)))
        ' The branch also holds the transfer the approval created: SENT to the branch with 20
        ' tablets.
        Assert.Equal(20D, CDec(_fx.Scalar(_fx.BranchCs, "SELECT l.BaseQty FROM dbo.BranchStockTransfer t JOIN dbo.BranchStockTransferLine l ON l.TransferGuid=t.TransferGuid WHERE t.Status='SENT' AND t.ToNodeID=@p1 AND l.ProductID=@p0", pid, _fx.BranchId)))
    End Sub

    ' The side warehouse asks the main warehouse for the items the wizard finds under 2
    ' boxes, 3 boxes each; approving makes an issue voucher that takes the boxes out of the main
    ' warehouse.
    <Fact>
    Public Sub TransferRequestFromTheWizardIsApprovedIntoAnIssueVoucher()
        ' BT4, also used later at the branch, where its balance is kept apart.
        Dim pid = _fx.ProductId("BT4")
        ' 100 tablets in warehouse 1, the warehouse that supplies the request.
        StockMovementHelper.SaveOrReplaceOpeningBalance(_fx.HqCs, pid, 100D, Date.Now, "المخزن الرئيسي", warehouseId:=1, referenceId:=1)
        ' 10 tablets in warehouse 2, below the 2-box threshold of 40 tablets, so the wizard picks
        ' the item.
        StockMovementHelper.SaveOrReplaceOpeningBalance(_fx.HqCs, pid, 10D, Date.Now, "مخزن فرعي", warehouseId:=2, referenceId:=2)
        Try
            Using answers As New MessageBoxAnswers(),
                  wizard As New ModalDriver(Of frmRequestItemsWizard)(
                      Sub(dlg)
                          ' The wizard's first page asks for items under a quantity in boxes.
                          StockFixture.Field(Of RadioButton)(dlg, "rbLessThan").Checked = True
                          ' 2 boxes = 40 tablets, above the 10 that warehouse 2 holds.
                          StockFixture.Field(Of NumericUpDown)(dlg, "nudLessThan").Value = 2
                          StockFixture.Field(Of Button)(dlg, "btnNext").PerformClick()
                          ' Each chosen item is asked for in a fixed 3 boxes.
                          StockFixture.Field(Of NumericUpDown)(dlg, "nudFixed").Value = 3
                          StockFixture.Field(Of Button)(dlg, "btnNext").PerformClick()
                          ' The wizard sets its result to OK once it closes with its choice.
                          DPump(Function() dlg.DialogResult = DialogResult.OK)
                      End Sub)
                Dim screen = OpenScreen(Of frmStockTransferRequest)(True, "StockTransferRequestMenuItem")
                ' Warehouse 2 is the one making the request.
                StockFixture.Field(Of ComboBox)(screen, "cmbRequester").SelectedValue = 2
                Dim supplier = StockFixture.Field(Of ComboBox)(screen, "cmbSupplier")
                ' The supplier list holds objects compared by their display text, which must equal
                ' warehouse 1's name.
                supplier.SelectedItem = supplier.Items.Cast(Of Object)().Single(Function(p) p.ToString() = _fx.WarehouseName(1))
                ' Retrieving opens the wizard scripted above and fills the lines from its result.
                StockFixture.Field(Of Button)(screen, "btnRetrieve").PerformClick()
                Dim lines = StockFixture.Field(Of DataGridView)(screen, "gridLines")
                ' Exactly one item is listed, and it is BT4.
                Assert.Equal(1, lines.Rows.Count)
                Assert.Equal("BT4", CStr(lines.Rows(0).Cells("colCode").Value))
                StockFixture.Field(Of Button)(screen, "btnSave").PerformClick()
                Dim status = StockFixture.Field(Of Label)(screen, "lblStatus")
                ' Waits for the saved prefix of the status.
                DPump(Function() status.Text.StartsWith("اتحفظ الطلب"))
                ' The second tab holds the list of saved requests.
                StockFixture.Field(Of TabControl)(screen, "tabs").SelectedIndex = 1
                ' The list shows the new request selected, with its line.
                Dim requestLines = StockFixture.Field(Of DataGridView)(screen, "gridRequestLines")
                ' The new request's single line is shown.
                DPump(Function() requestLines.Rows.Count = 1)
                StockFixture.Field(Of Button)(screen, "btnApprove").PerformClick()
                ' The same status label reports the approval.
                DPump(Function() status.Text.StartsWith("اتوافق"))
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
        ' The issue voucher takes 3 boxes × 20 = 60 tablets: 100 - 60 = 40.
        Assert.Equal(40D, _fx.Balance(_fx.HqCs, pid, 1))
        ' The voucher is an internal transfer, SENT to warehouse 2, with 60 tablets.
        Assert.Equal(60D, CDec(_fx.Scalar(_fx.HqCs, "SELECT l.BaseQty FROM dbo.BranchStockTransfer t JOIN dbo.BranchStockTransferLine l ON l.TransferGuid=t.TransferGuid WHERE t.IsInternal=1 AND t.Status='SENT' AND t.ToWarehouseID=2 AND l.ProductID=@p0", pid)))
    End Sub

    ' The dispatcher: cash sent at the head office reaches the branch, is received into
    ' the branch's safe there, and the receipt comes back and closes the transfer at the head office.
    <Fact>
    Public Sub CashTransferGoesToTheBranchAndComesBackReceived()
        ' The head office safe starts at 1000 for this test.
        _fx.Scalar(_fx.HqCs, "UPDATE dbo.FinanceAccount SET CurrentBalance=1000 WHERE AccountCode=N'SAFE-001'")
        ' The branch safe starts at 0, so the received amount can be read straight off it.
        _fx.Scalar(_fx.BranchCs, "UPDATE dbo.FinanceAccount SET CurrentBalance=0 WHERE AccountCode=N'SAFE-001'")
        ' The transit balance before sending. Sending and then receiving should leave it where it
        ' started. ISNULL gives 0 if no such account exists.
        Dim transit = CDec(_fx.Scalar(_fx.HqCs, "SELECT ISNULL(SUM(CurrentBalance),0) FROM dbo.FinanceAccount WHERE AccountCode=N'SYS-BRANCH-TRANSIT'"))
        Try
            Using answers As New MessageBoxAnswers()
                Dim menu = OpenMenu(True)
                ' Opened from a head office menu.
                Dim screen = StockFixture.Click(Of frmBranchCashTransfer)(menu, "BranchCashTransferMenuItem")
                Dim who = StockFixture.Field(Of Label)(screen, "lblWho")
                ' The label is filled once the screen has loaded.
                DPump(Function() who.Text <> "")
                Dim source = StockFixture.Field(Of ComboBox)(screen, "cmbSource")
                ' The source list is keyed by AccountID, so the safe's ID is looked up by its
                ' code.
                source.SelectedValue = CInt(_fx.Scalar(_fx.HqCs, "SELECT AccountID FROM dbo.FinanceAccount WHERE AccountCode=N'SAFE-001'"))
                Dim dest = StockFixture.Field(Of ComboBox)(screen, "cmbDestination")
                dest.SelectedItem = dest.Items.Cast(Of BranchNodeInfo)().Single(Function(n) n.NodeID = _fx.BranchId)
                ' 250 is an amount no other test sends, so the status check at the end can find
                ' this transfer by amount.
                StockFixture.Field(Of TextBox)(screen, "txtAmount").Text = "250"
                StockFixture.Field(Of Button)(screen, "btnSend").PerformClick()
                Dim status = StockFixture.Field(Of Label)(screen, "lblStatus")
                ' Waits for the sent prefix of the status.
                DPump(Function() status.Text.StartsWith("اتبعت"))
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
        ' 1000 - 250 = 750, taken out at sending time.
        Assert.Equal(750D, CDec(_fx.Scalar(_fx.HqCs, "SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountCode=N'SAFE-001'")))
        ' Head office first, then the branch, the same order Sync would use.
        frmMainMenu.RunBranchSyncCycle(_fx.HqCs)
        frmMainMenu.RunBranchSyncCycle(_fx.BranchCs)
        Try
            Using answers As New MessageBoxAnswers()
                ' Received at the branch.
                Dim menu = OpenMenu(False)
                Dim screen = StockFixture.Click(Of frmBranchCashTransfer)(menu, "BranchCashTransferMenuItem")
                Dim who = StockFixture.Field(Of Label)(screen, "lblWho")
                DPump(Function() who.Text <> "")
                Dim grid = StockFixture.Field(Of DataGridView)(screen, "grid")
                ' The row is matched by its amount, formatted with N2 in the current culture as
                ' the grid shows it, and by its incoming flag.
                grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("colAmount").Value) = 250D.ToString("N2") AndAlso CBool(r.Cells("colIncoming").Value)).Cells("colNo")
                Dim into = StockFixture.Field(Of ComboBox)(screen, "cmbReceiveInto")
                ' Received into the branch's own safe, looked up by code at the branch.
                into.SelectedValue = CInt(_fx.Scalar(_fx.BranchCs, "SELECT AccountID FROM dbo.FinanceAccount WHERE AccountCode=N'SAFE-001'"))
                Dim receive = StockFixture.Field(Of Button)(screen, "btnReceive")
                ' The receive button is enabled once a row and an account are chosen.
                Assert.True(receive.Enabled)
                receive.PerformClick()
                ' Polls the branch database until the 250 is booked.
                DPump(Function() CDec(_fx.Scalar(_fx.BranchCs, "SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountCode=N'SAFE-001'")) = 250D)
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
        Assert.Equal(250D, CDec(_fx.Scalar(_fx.BranchCs, "SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountCode=N'SAFE-001'")))
        ' Branch first, so the receipt reaches the head office.
        frmMainMenu.RunBranchSyncCycle(_fx.BranchCs)
        frmMainMenu.RunBranchSyncCycle(_fx.HqCs)
        ' Found by amount; the other cash tests send 120 and 40, so 250 picks this transfer alone.
        Assert.Equal("RECEIVED", CStr(_fx.Scalar(_fx.HqCs, "SELECT Status FROM dbo.BranchCashTransfer WHERE Amount=250")))
        ' After sending and receiving, the transit account is back to its starting value.
        Assert.Equal(transit, CDec(_fx.Scalar(_fx.HqCs, "SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountCode=N'SYS-BRANCH-TRANSIT'")))
    End Sub

    ''' <summary>A sale of 2 boxes of an item for 120, saved at the branch today.</summary>
    Private Function BranchSale(invoiceId As Integer, code As String) As Integer
        ' Writes the invoice straight into the branch tables, skipping the sales screen. Its
        ' number is "BR-" + id, its total is 120, it is fully paid, and its date is today.
        _fx.Scalar(_fx.BranchCs, "INSERT INTO dbo.InvoiceInfo (Inv_ID, InvoiceNo, InvoiceDate, CustomerID, GrandTotal, TotalPaid, Balance, InvoiceStatus) VALUES (@p0, @p1, GETDATE(), 0, 120, 120, 0, 1)", invoiceId, "BR-" & invoiceId.ToString())
        ' One line of 2 × 60 = 120, with cost 40 and margin 20. No stock movement is written.
        _fx.Scalar(_fx.BranchCs, "INSERT INTO dbo.Invoice_Product (InvoiceID, ProductID, CostPrice, SellingPrice, Margin, Qty, Amount, DiscountPer, Discount, VATPer, VAT, TotalAmount) VALUES (@p0, @p1, 40, 60, 20, 2, 120, 0, 0, 0, 0, 120)", invoiceId, _fx.ProductId(code))
        ' Returns the id so the call can be nested inside QueueSalesRepSync.
        Return invoiceId
    End Function

    ' A sale made at the branch reaches the head office, which lists it among the branches'
    ' documents with its item line.
    <Fact>
    Public Sub BranchSaleIsListedAmongTheBranchDocumentsAtTheHeadOffice()
        ' Queues the invoice for sync before the sync pass runs; 7001 is used by no other test.
        BranchOperationalSyncHelper.QueueSalesRepSync(_fx.BranchCs, BranchSale(7001, "BT6"))
        ' Branch first, so the sale reaches the head office.
        _fx.Sync(_fx.BranchCs, _fx.HqCs)
        Try
            Dim screen = StockFixture.Click(Of frmBranchDocuments)(OpenMenu(True), "BranchDocumentsMenuItem")
            Dim totals = StockFixture.Field(Of Label)(screen, "lblTotals")
            ' The totals label is filled once loading is over.
            DPump(Function() totals.Text <> "" AndAlso Not totals.Text.StartsWith("جاري"))
            Dim docs = StockFixture.Field(Of DataGridView)(screen, "gridDocs")
            ' Single by number among all the branches' documents.
            Dim sale = docs.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("colNo").Value) = "BR-7001")
            ' The branch name is the one the fixture gave when it created the package.
            Assert.Equal("فرع المعادي", CStr(sale.Cells("colBranch").Value))
            Assert.Equal("بيع", CStr(sale.Cells("colKind").Value))
            ' 120 formatted with N2 in the current culture.
            Assert.Equal(120D.ToString("N2"), CStr(sale.Cells("colAmount").Value))
            Pick(docs, sale)
            Dim lines = StockFixture.Field(Of DataGridView)(screen, "gridLines")
            ' The sale has one item line.
            DPump(Function() lines.Rows.Count = 1)
            Assert.Equal("BT6", CStr(lines.Rows(0).Cells("colCode").Value))
            ' The quantity is shown as 2.
            Assert.Equal("2", CStr(lines.Rows(0).Cells("colQty").Value))
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' A sale and its return saved at the branch from the menu reach the head office on the
    ' next sync, with no resend.
    <Fact>
    Public Sub BranchSaleAndReturnSavedReachTheHeadOffice()
        ' BT4 again, but here at the branch, so the head office balances from the wizard test are
        ' not affected.
        Dim pid = _fx.ProductId("BT4")
        ' 100 tablets in the branch's warehouse, under the name the head office keeps for that
        ' warehouse.
        StockMovementHelper.SaveOrReplaceOpeningBalance(_fx.BranchCs, pid, 100D, Date.Now, _fx.WarehouseName(_fx.BranchId), warehouseId:=_fx.BranchId, referenceId:=1)
        Dim invoiceId, returnId As Integer, invoiceNo = ""
        Try
            Using answers As New MessageBoxAnswers()
                ' Both the sale and the return are made at the branch.
                Dim menu = OpenMenu(False)
                Dim sale = StockFixture.Click(Of frmPOS)(menu, "POSToolStripMenuItem")
                ' Puts the item into the sale grid the way a product pick would.
                sale.AddSelectedSaleProductToGrid(pid, "BT4", "صنف فروع 4", "BT4", 40D, 60D, 0D, "", 2D, 1, "")
                ' Saves the invoice and returns its ID. The payment parts are built by the screen
                ' itself.
                invoiceId = sale.PersistInvoice(True, False, sale.BuildPaymentParts(1, False), 1, "admin")
                ' The number is read after saving, then used to load the invoice into the return
                ' screen.
                invoiceNo = sale.txtInvoiceNo.Text
                Dim ret = StockFixture.Click(Of frmSalesReturn)(menu, "SalesReturnToolStripMenuItem")
                ' The first refund account is chosen so the return can be saved.
                ret.cmbRefundAccount.SelectedIndex = 0
                ' Loading must succeed, or the return has nothing to act on.
                Assert.True(ret.LoadInvoice(invoiceNo))
                ' Returns 1 of the line's quantity, so the sale's return status becomes partial.
                ret.dgw.Rows(0).Cells("colReturnQty").Value = 1D
                returnId = ret.PersistReturn("admin")
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
        ' The sale goes twice: when saved, and with its return status when the return is saved.
        DPump(Function() CInt(_fx.Scalar(_fx.BranchCs, "SELECT COUNT(*) FROM dbo.SyncOutbox WHERE (EntityType=N'SalesRep' AND EntityKey=@p0) OR (EntityType=N'BranchDocRep' AND EntityKey=@p1)", _fx.BranchId & "|" & invoiceId, _fx.BranchId & "|SalesReturn|" & returnId)) = 3)
        ' Branch first, so the queued messages reach the head office.
        _fx.Sync(_fx.BranchCs, _fx.HqCs)
        ' The head office's copy of the sale carries the partial return status, matched by branch,
        ' ID and number.
        Assert.Equal("Partial", CStr(_fx.Scalar(_fx.HqCs, "SELECT SalesReturnStatusName FROM dbo.RepSalesHeader WHERE SourceWarehouseID=@p0 AND SourceDocumentID=@p1 AND InvoiceNo=@p2", _fx.BranchId, invoiceId, invoiceNo)))
        ' The return is listed once among the branch documents at the head office.
        Assert.Equal(1, CInt(_fx.Scalar(_fx.HqCs, "SELECT COUNT(*) FROM dbo.RepBranchDocHeader WHERE SourceWarehouseID=@p0 AND DocType=N'SalesReturn' AND SourceDocumentID=@p1", _fx.BranchId, returnId)))
    End Sub

    ' At the branch, today's sale is missing at the head office; resending the period's
    ' sales and one sync make the day match.
    <Fact>
    Public Sub ReconcileFindsTheMissingDayAndResendingMatchesIt()
        ' Saved at the branch but not queued, so the head office lacks it and today differs.
        BranchSale(7002, "BT6")
        Try
            Using answers As New MessageBoxAnswers()
                ' The screen compares days as it loads, so the status is read right after
                ' OpenScreen.
                Dim screen = OpenScreen(Of frmBranchReconcile)(False, "BranchReconcileMenuItem")
                Dim status = StockFixture.Field(Of Label)(screen, "lblStatus")
                ' The status begins with the count of differing days, here 1.
                Assert.StartsWith("1 يوم فيه فرق", status.Text)
                Dim grid = StockFixture.Field(Of DataGridView)(screen, "grid")
                ' Today's row, with the day formatted year/month/day as the grid shows it.
                Dim today = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("colDay").Value) = Date.Today.ToString("yyyy/MM/dd"))
                Assert.Equal("فرق", CStr(today.Cells("colState").Value))
                ' Resending queues the period's sales at the branch.
                StockFixture.Field(Of Button)(screen, "btnResendSales").PerformClick()
                ' Waits for the status to report the prepared invoices.
                DPump(Function() status.Text.Contains("فاتورة اتجهزت"))
                ' Branch first, while the screen stays open.
                _fx.Sync(_fx.BranchCs, _fx.HqCs)
                ' Comparing again after the sync.
                StockFixture.Field(Of Button)(screen, "btnCompare").PerformClick()
                ' Waits for the status to say that every day matches.
                DPump(Function() status.Text = "كل الأيام مطابقة.")
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
        ' Resending created exactly one head office copy of the sale.
        Assert.Equal(1, CInt(_fx.Scalar(_fx.HqCs, "SELECT COUNT(*) FROM dbo.RepSalesHeader WHERE InvoiceNo=N'BR-7002' AND SourceWarehouseID=@p0", _fx.BranchId)))
    End Sub

    ' The reconcile screen works only on a branch's database: at the head office it says so and
    ' offers nothing but the queue status.
    <Fact>
    Public Sub ReconcileAtTheHeadOfficeOffersNothing()
        Try
            ' Opened at the head office, which is not a branch.
            Dim screen = StockFixture.Click(Of frmBranchReconcile)(OpenMenu(True), "BranchReconcileMenuItem")
            Dim queue = StockFixture.Field(Of Label)(screen, "lblQueue")
            ' The queue label is filled once the screen has loaded.
            DPump(Function() queue.Text <> "")
            ' The branch label states that this database is not a branch.
            Assert.StartsWith("القاعدة دي مش فرع", StockFixture.Field(Of Label)(screen, "lblBranch").Text)
            ' Neither action is offered at the head office.
            Assert.False(StockFixture.Field(Of Button)(screen, "btnResendSales").Enabled)
            Assert.False(StockFixture.Field(Of Button)(screen, "btnCompare").Enabled)
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' The branch's safe balance reaches the head office's list of branch safes.
    <Fact>
    Public Sub BranchSafeBalanceIsListedAtTheHeadOffice()
        ' Set directly at the branch so the value is known: 321.5.
        _fx.Scalar(_fx.BranchCs, "UPDATE dbo.FinanceAccount SET CurrentBalance=321.5 WHERE AccountCode=N'SAFE-001'")
        ' The safe is matched by its name at the branch, read rather than written out.
        Dim safe = CStr(_fx.Scalar(_fx.BranchCs, "SELECT AccountName FROM dbo.FinanceAccount WHERE AccountCode=N'SAFE-001'"))
        ' Branch first, so the balance reaches the head office.
        _fx.Sync(_fx.BranchCs, _fx.HqCs)
        Try
            Dim screen = OpenScreen(Of frmBranchFinanceBalances)(True, "BranchFinanceBalancesMenuItem")
            ' Matched by branch name and safe name together, so other branches' and accounts' rows
            ' are skipped.
            Dim row = StockFixture.Field(Of DataGridView)(screen, "grid").Rows.Cast(Of DataGridViewRow)().Single(
                Function(r) CStr(r.Cells("colBranch").Value) = "فرع المعادي" AndAlso CStr(r.Cells("colName").Value) = safe)
            Assert.Equal("خزنة", CStr(row.Cells("colType").Value))
            ' Shown with N2 in the current culture.
            Assert.Equal(321.5D.ToString("N2"), CStr(row.Cells("colBalance").Value))
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' What the branch owes a supplier shows at the head office in the branch's column and
    ' in the total.
    <Fact>
    Public Sub SupplierBalanceAtTheBranchShowsInAllPlaces()
        ' Supplier 901 exists only at the branch.
        _fx.Scalar(_fx.BranchCs, "INSERT INTO dbo.Supplier (ID, SupplierID, Name) VALUES (901, N'SUP-901', N'مورد الفرع')")
        ' Credit 300 on the supplier's ledger, linked to it through PartyID, so the branch owes
        ' 300.
        _fx.Scalar(_fx.BranchCs, "INSERT INTO dbo.SupplierLedgerBook (Date, Name, LedgerNo, Label, Debit, Credit, PartyID) VALUES (GETDATE(), N'مورد الفرع', N'P-1', N'فاتورة شراء', 0, 300, N'SUP-901')")
        ' Balances are staged at most once a minute per database connection; this test's pass at
        ' the branch uses a connection of its own.
        _fx.Sync(_fx.BranchCs & ";Application Name=PartyBalances", _fx.HqCs)
        Try
            ' The list is read at the head office.
            Dim screen = StockFixture.Click(Of frmPartyBranchBalances)(OpenMenu(True), "PartyBranchBalancesMenuItem")
            Dim totals = StockFixture.Field(Of Label)(screen, "lblTotals")
            ' The list first loads customers; the totals mention them once loaded.
            DPump(Function() totals.Text.Contains(" عميل"))
            ' Index 1 switches the list to suppliers.
            StockFixture.Field(Of ComboBox)(screen, "cmbType").SelectedIndex = 1
            ' Waits until the totals mention suppliers.
            DPump(Function() totals.Text.Contains(" مورد"))
            Dim row = StockFixture.Field(Of DataGridView)(screen, "grid").Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("colCode").Value) = "SUP-901")
            Assert.Equal("مورد الفرع", CStr(row.Cells("colName").Value))
            ' Each branch gets its own column, named "colB" + the branch number.
            Assert.Equal(300D.ToString("N2"), CStr(row.Cells("colB" & _fx.BranchId.ToString()).Value))
            ' The head office has no balance for this supplier, so the total equals the branch's
            ' 300.
            Assert.Equal(300D.ToString("N2"), CStr(row.Cells("colTotal").Value))
        Finally
            StockFixture.CloseAll()
        End Try
    End Sub

    ' A message that could not leave (its target had no address) shows as failed in the
    ' sync history with its attempt; once the address is known, retry sends it on the main menu's
    ' next pass.
    <Fact>
    Public Sub SyncHistoryShowsTheFailedMessageAndRetrySendsIt()
        ' BT5 belongs to this test alone.
        Dim pid = _fx.ProductId("BT5")
        StockMovementHelper.SaveOrReplaceOpeningBalance(_fx.HqCs, pid, 100D, Date.Now, "المخزن الرئيسي", warehouseId:=1, referenceId:=1)
        Dim branchNode = BranchCashTransferHelper.GetTransferDestinations(_fx.HqCs).Single(Function(n) n.NodeID = _fx.BranchId)
        ' 20 tablets = 1 box, sent through the helper; the number is checked at the branch at the
        ' end.
        Dim transferNo = BranchStockTransferHelper.SendStockTransfer(_fx.HqCs, 1, branchNode, New List(Of BranchStockTransferDraftLine) From {
            New BranchStockTransferDraftLine With {.ProductID = pid, .ProductCode = "BT5", .ProductName = "صنف فروع 5", .BaseQty = 20D}}, "", "admin")
        ' Blanks the target address of the waiting stock transfer messages, so the next head
        ' office pass can't send them. The tests treat status 0 as waiting.
        _fx.Scalar(_fx.HqCs, "UPDATE dbo.SyncOutbox SET TargetServerAddress=N'' WHERE EntityType=N'BranchStockTransfer' AND Status=0")
        ' One head office pass records the failed attempt.
        frmMainMenu.RunBranchSyncCycle(_fx.HqCs)
        Try
            Using answers As New MessageBoxAnswers()
                Dim screen = OpenScreen(Of frmSyncHistory)(True, "SyncHistoryMenuItem")
                Dim grid = StockFixture.Field(Of DataGridView)(screen, "grid")
                ' The failed message is the only row with this error text.
                Dim failed = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("colError").Value) = "Target server address is missing.")
                ' The tests treat status 3 as failed; the screen shows the name the helper gives
                ' it.
                Assert.Equal(SyncHistoryHelper.GetSyncStatusName(3, True), CStr(failed.Cells("colStatus").Value))
                Pick(grid, failed)
                Dim attempts = StockFixture.Field(Of DataGridView)(screen, "gridAttempts")
                ' One attempt so far, from the single pass above.
                DPump(Function() attempts.Rows.Count = 1)
                ' The attempt is shown as failed.
                Assert.Equal("فشلت", CStr(attempts.Rows(0).Cells("colOk").Value))
                ' The real address is put back on the failed messages before retrying.
                _fx.Scalar(_fx.HqCs, "UPDATE dbo.SyncOutbox SET TargetServerAddress=@p0 WHERE Status=3", _fx.BranchAddress)
                StockFixture.Field(Of Button)(screen, "btnRetry").PerformClick()
                Dim status = StockFixture.Field(Of Label)(screen, "lblStatus")
                ' Waits for the status to say the messages will be retried.
                DPump(Function() status.Text.StartsWith("هتتعاد"))
                ' One outgoing message is to be retried.
                Assert.Contains("صادر 1،", status.Text)
                ' The open main menu's own cycle, every 15 seconds as the screen says, sends it.
                DPump(Function() CInt(_fx.Scalar(_fx.HqCs, "SELECT COUNT(*) FROM dbo.SyncOutbox WHERE EntityType=N'BranchStockTransfer' AND Status<>2")) = 0)
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
        ' Only the branch's pass is needed: the head office already sent the message.
        _fx.Sync(_fx.BranchCs)
        ' The branch now holds the transfer, SENT.
        Assert.Equal("SENT", CStr(_fx.Scalar(_fx.BranchCs, "SELECT Status FROM dbo.BranchStockTransfer WHERE TransferNo=@p0", transferNo)))
    End Sub

    ' Cash leaves a safe only in whole piasters and within its balance; a transfer the branch
    ' rejects (with a reason, never without) goes back into the sending safe.
    <Fact>
    Public Sub CashTransferRulesAndARejectedTransferComesBack()
        ' The safe starts at 500.
        _fx.Scalar(_fx.HqCs, "UPDATE dbo.FinanceAccount SET CurrentBalance=500 WHERE AccountCode=N'SAFE-001'")
        Dim safe = CInt(_fx.Scalar(_fx.HqCs, "SELECT AccountID FROM dbo.FinanceAccount WHERE AccountCode=N'SAFE-001'"))
        Dim branchNode = BranchCashTransferHelper.GetTransferDestinations(_fx.HqCs).Single(Function(n) n.NodeID = _fx.BranchId)
        ' 600 is more than the 500 balance, so the helper refuses and nothing leaves the safe.
        Assert.Equal("رصيد الحساب مش كفاية.", Assert.Throws(Of ApplicationException)(Function() BranchCashTransferHelper.SendCashTransfer(_fx.HqCs, safe, branchNode, 600D, "", "admin")).Message)
        ' 10.005 has a third decimal place, below a whole piaster, so it is refused.
        Assert.StartsWith("المبلغ لازم", Assert.Throws(Of ApplicationException)(Function() BranchCashTransferHelper.SendCashTransfer(_fx.HqCs, safe, branchNode, 10.005D, "", "admin")).Message)
        ' 120 is within the balance and has at most two decimals.
        Dim transferNo = BranchCashTransferHelper.SendCashTransfer(_fx.HqCs, safe, branchNode, 120D, "", "admin")
        ' 500 - 120 = 380, taken out at sending time.
        Assert.Equal(380D, CDec(_fx.Scalar(_fx.HqCs, "SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountID=@p0", safe)))
        ' Head office first, so the branch has the transfer to reject.
        _fx.Sync(_fx.HqCs, _fx.BranchCs)
        ' The branch's copy is found by number; reject takes its GUID.
        Dim transfer = CType(_fx.Scalar(_fx.BranchCs, "SELECT TransferGuid FROM dbo.BranchCashTransfer WHERE TransferNo=@p0", transferNo), Guid)
        ' A reason of only a space counts as no reason.
        Assert.Equal("اكتب سبب الرفض.", Assert.Throws(Of ApplicationException)(Sub() BranchCashTransferHelper.RejectCashTransfer(_fx.BranchCs, transfer, " ", "admin")).Message)
        BranchCashTransferHelper.RejectCashTransfer(_fx.BranchCs, transfer, "المبلغ مش مطابق", "admin")
        ' Branch first, so the rejection reaches the head office.
        _fx.Sync(_fx.BranchCs, _fx.HqCs)
        Assert.Equal("REJECTED", CStr(_fx.Scalar(_fx.HqCs, "SELECT Status FROM dbo.BranchCashTransfer WHERE TransferNo=@p0", transferNo)))
        ' The rejection puts the 120 back: 380 + 120 = 500.
        Assert.Equal(500D, CDec(_fx.Scalar(_fx.HqCs, "SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountID=@p0", safe)))
    End Sub

    ' Stock leaves a warehouse only within its balance, and an incoming transfer received short
    ' needs the reason the rest goes back.
    <Fact>
    Public Sub StockTransferRules()
        Dim pid = _fx.ProductId("BT6")
        ' Only 30 tablets at the head office, so a 40-tablet send exceeds the balance.
        StockMovementHelper.SaveOrReplaceOpeningBalance(_fx.HqCs, pid, 30D, Date.Now, "المخزن الرئيسي", warehouseId:=1, referenceId:=1)
        Dim branchNode = BranchCashTransferHelper.GetTransferDestinations(_fx.HqCs).Single(Function(n) n.NodeID = _fx.BranchId)
        ' Builds a one-line draft for any quantity, in tablets.
        Dim line = Function(qty As Decimal) New List(Of BranchStockTransferDraftLine) From {
            New BranchStockTransferDraftLine With {.ProductID = pid, .ProductCode = "BT6", .ProductName = "صنف فروع 6", .BaseQty = qty}}
        ' The refusal message starts with the item's balance, named by the item.
        Assert.StartsWith("رصيد «صنف فروع 6»", Assert.Throws(Of ApplicationException)(Function() BranchStockTransferHelper.SendStockTransfer(_fx.HqCs, 1, branchNode, line(40D), "", "admin")).Message)
        ' A refused send writes no movement; the balance is still 30.
        Assert.Equal(30D, _fx.Balance(_fx.HqCs, pid, 1))
        ' 20 fits within the 30.
        Dim transferNo = BranchStockTransferHelper.SendStockTransfer(_fx.HqCs, 1, branchNode, line(20D), "", "admin")
        _fx.Sync(_fx.HqCs, _fx.BranchCs)
        ' The branch's copy is found by number; receiving takes its GUID.
        Dim transfer = CType(_fx.Scalar(_fx.BranchCs, "SELECT TransferGuid FROM dbo.BranchStockTransfer WHERE TransferNo=@p0", transferNo), Guid)
        ' Maps each line number to 10 received, half of the 20 sent.
        Dim received = BranchStockTransferHelper.LoadBranchStockTransferLines(_fx.BranchCs, transfer).AsEnumerable().ToDictionary(Function(r) CInt(r("LineNumber")), Function(r) 10D)
        ' A short receipt with an empty reason is refused.
        Assert.StartsWith("اكتب سبب", Assert.Throws(Of ApplicationException)(Sub() BranchStockTransferHelper.ReceiveStockTransfer(_fx.BranchCs, transfer, _fx.BranchId, received, "", "admin")).Message)
        ' Nothing was applied: the transfer is still SENT.
        Assert.Equal("SENT", CStr(_fx.Scalar(_fx.BranchCs, "SELECT Status FROM dbo.BranchStockTransfer WHERE TransferGuid=@p0", transfer)))
        ' Received once, a transfer can't be received again.
        Dim all = received.Keys.ToDictionary(Function(k) k, Function(k) 20D)
        ' Receiving all 20 needs no reason, so the empty note is accepted.
        BranchStockTransferHelper.ReceiveStockTransfer(_fx.BranchCs, transfer, _fx.BranchId, all, "", "admin")
        ' A second receipt of the same transfer is refused.
        Assert.Equal("التحويل اتعامل معاه قبل كده؛ حدّث الشاشة.", Assert.Throws(Of ApplicationException)(Sub() BranchStockTransferHelper.ReceiveStockTransfer(_fx.BranchCs, transfer, _fx.BranchId, all, "", "admin")).Message)
    End Sub

    ' A role added at the head office, once its sync is running, reaches the branch.
    <Fact>
    Public Sub RoleAddedAtTheHeadOfficeReachesTheBranch()
        ' One head office pass before the role exists, as the test's comment requires.
        _fx.Sync(_fx.HqCs)
        ' Saved through the helper, as the roles screen would.
        EmployeeHelper.SaveSecurityRole(_fx.HqCs, New SecurityRoleInfo With {.RoleName = "مراجع الفروع"})
        ' Head office first, so the role reaches the branch.
        _fx.Sync(_fx.HqCs, _fx.BranchCs)
        ' Exactly one role with this name at the branch.
        Assert.Equal(1, CInt(_fx.Scalar(_fx.BranchCs, "SELECT COUNT(*) FROM dbo.SecurityRole WHERE RoleName=N'مراجع الفروع'")))
    End Sub

    ' A message delivered twice (the sender lost its "sent" mark) is taken in once at the other
    ' side.
    <Fact>
    Public Sub MessageDeliveredTwiceIsTakenInOnce()
        ' 100 in the safe, enough for the 40 sent below.
        _fx.Scalar(_fx.HqCs, "UPDATE dbo.FinanceAccount SET CurrentBalance=100 WHERE AccountCode=N'SAFE-001'")
        Dim safe = CInt(_fx.Scalar(_fx.HqCs, "SELECT AccountID FROM dbo.FinanceAccount WHERE AccountCode=N'SAFE-001'"))
        Dim branchNode = BranchCashTransferHelper.GetTransferDestinations(_fx.HqCs).Single(Function(n) n.NodeID = _fx.BranchId)
        Dim transferNo = BranchCashTransferHelper.SendCashTransfer(_fx.HqCs, safe, branchNode, 40D, "", "admin")
        ' The newest cash transfer message, by OutboxID, is the one this send just queued.
        Dim message = CType(_fx.Scalar(_fx.HqCs, "SELECT TOP 1 MessageGuid FROM dbo.SyncOutbox WHERE EntityType=N'BranchCashTransfer' ORDER BY OutboxID DESC"), Guid)
        ' First delivery.
        _fx.Sync(_fx.HqCs, _fx.BranchCs)
        ' Puts the message back to waiting with no delay, as if the head office had lost the fact
        ' that it was sent.
        _fx.Scalar(_fx.HqCs, "UPDATE dbo.SyncOutbox SET Status=0, NextAttemptAt=NULL WHERE MessageGuid=@p0", message)
        ' Second delivery of the same message.
        _fx.Sync(_fx.HqCs, _fx.BranchCs)
        ' The tests treat status 2 as sent; the message ends there again.
        Assert.Equal(2, CInt(_fx.Scalar(_fx.HqCs, "SELECT Status FROM dbo.SyncOutbox WHERE MessageGuid=@p0", message)))
        ' The branch's inbox holds the message GUID once.
        Assert.Equal(1, CInt(_fx.Scalar(_fx.BranchCs, "SELECT COUNT(*) FROM dbo.SyncInbox WHERE MessageGuid=@p0", message)))
        ' The transfer was taken in once, not twice.
        Assert.Equal(1, CInt(_fx.Scalar(_fx.BranchCs, "SELECT COUNT(*) FROM dbo.BranchCashTransfer WHERE TransferNo=@p0", transferNo)))
    End Sub
End Class

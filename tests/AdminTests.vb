Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports Sales_and_Inventory_System

' Settings, company, SQL tools, SQL Server network setup, backup, data migration, the ERP cloud
' link, the Talabat stock file and the database upgrade, on the SQL Server stand-in,
' from the main menu.
Public Class AdminFixture
    Public ReadOnly Cs As String
    Public ReadOnly Server As String

    Public Sub New()
        ' The port comes from the SQL_STANDIN_PORT environment variable. The string names no
        ' database, so it reaches the server itself; EnsureInvDatabaseReady turns it into the
        ' working database's connection string in dbCs.
        Server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";User ID=sa;Password=x;"
        Dim created As Boolean, err = "", dbCs = ""
        ' The setup runs inside its own MessageBoxAnswers scope, which closes as soon as setup
        ' ends, so none of its messages land in any test's _answers.
        Using New MessageBoxAnswers()
            ' The last argument is a per-caller name. The preparation test passes a different one
            ' to get a second database on the same server. When setup fails, the fixture throws
            ' with the returned error text, and the whole class fails before any test runs.
            If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(Server, dbCs, created, err, "AdminTests") Then Throw New InvalidOperationException(err)
        End Using
        ' The working database is stored as the program's Database/ConnectionString setting.
        ' Screens opened from the menu work against that setting.
        ' DataMigrationPreparesTheReceivingDatabase swaps it briefly and then puts it back.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", dbCs)
        ' Cs is read back through ModCS.cs after the setting is written, so the tests query
        ' through the same string the program uses.
        Cs = ModCS.cs
    End Sub

    Public Function Scalar(sql As String, ParamArray args As Object()) As Object
        Return TestSql.Scalar(Cs, sql, args)
    End Function
End Class

''' <summary>
''' xUnit builds one AdminFixture for the whole class and a fresh AdminTests for each test. Every
''' test therefore shares the database, while its message answers and open windows are its own.
''' </summary>
Public Class AdminTests
    Implements IClassFixture(Of AdminFixture), IDisposable

    Private ReadOnly _fx As AdminFixture
    ''' <summary>
    ''' Collects the texts of the messages shown during one test. The tests assert on these through
    ''' Texts and also use their count to wait for a new message.
    ''' </summary>
    Private ReadOnly _answers As New MessageBoxAnswers()

    Public Sub New(fx As AdminFixture)
        _fx = fx
    End Sub

    ''' <summary>
    ''' Runs after each test. It ends the message scope first, then closes every window the test
    ''' left open through StockFixture.CloseAll.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _answers.Dispose()
        StockFixture.CloseAll()
    End Sub

#Region "Helpers"
    ''' <summary>
    ''' Fetches a control from a screen by its field name, including names like _appUpdateStatus, so
    ''' a test can fill a screen without any other way to reach it.
    ''' </summary>
    Private Shared Function F(Of T)(screen As Object, name As String) As T
        Return StockFixture.Field(Of T)(screen, name)
    End Function

    ''' <summary>Acts on the first window that shows and matches, as a user would on a modal dialog.</summary>
    Private Shared Function WhenShown(match As Func(Of Form, Boolean), act As Action(Of Form)) As IDisposable
        ' A WinForms timer ticks on the UI thread and keeps ticking while a modal dialog runs its
        ' own message loop. Polling every 50 ms therefore reaches a dialog that the code under
        ' test is blocked on.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' Only visible forms count, so a window that is built but not
                                   ' yet shown is not acted on too early.
                                   Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso match(x))
                                   If dialog Is Nothing Then Return
                                   ' The timer stops before act runs. If act opens a modal loop of
                                   ' its own, the timer cannot fire again and act a second time on
                                   ' the same dialog.
                                   timer.Stop()
                                   act(dialog)
                               End Sub
        ' The timer is returned as the IDisposable. The caller's Using stops the polling when the
        ' block ends, even if no matching window ever appeared.
        timer.Start()
        Return timer
    End Function

    ''' <summary>The ERP cloud stand-in's address, as a user types it (stubs/ErpCloud/README.md).</summary>
    Private Shared ReadOnly ErpCloudAddress As String = "https://localhost:" & Environment.GetEnvironmentVariable("ERP_CLOUD_PORT")

    ''' <summary>Brings the button's tab to the front, as a user does before pressing it.</summary>
    Private Shared Sub Press(button As Button)
        ' Walks from the button up through its parents. Each TabPage on the way is made its
        ' TabControl's selected tab, so nested tabs come forward from the inside out.
        Dim c As Control = button
        While c IsNot Nothing
            Dim page = TryCast(c, TabPage)
            If page IsNot Nothing Then CType(page.Parent, TabControl).SelectedTab = page
            c = c.Parent
        End While
        ' Lets the tab switch and its layout run before the click. PerformClick does nothing on a
        ' button that cannot be selected, such as one on a hidden tab.
        Application.DoEvents()
        button.PerformClick()
    End Sub

    ''' <summary>Types the password into the SQL tools' gate and presses OK.</summary>
    Private Shared Function PasswordAnswer(password As String) As IDisposable
        ' Matches the password dialog by its window title. The caller's Using keeps this watcher
        ' alive only around the menu click that opens the gate.
        Return WhenShown(Function(x) x.Text = "كلمة المرور",
                         Sub(dialog)
                             ' Single requires exactly one text box on the dialog. Any other count
                             ' throws inside the timer tick rather than typing into the wrong
                             ' field.
                             dialog.Controls.OfType(Of TextBox)().Single().Text = password
                             ' Presses whichever button carries DialogResult.OK instead of going
                             ' by its caption.
                             dialog.Controls.OfType(Of Button)().First(Function(b) b.DialogResult = DialogResult.OK).PerformClick()
                         End Sub)
    End Function

    ''' <summary>A one-file HTTP server on loopback: answers every GET with the body.</summary>
    Private Shared Function ServeOnce(body As String, ByRef url As String) As HttpListener
        ' Binding to port 0 makes the system choose a free port. The probe is read and stopped so
        ' that HttpListener can take that port next.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        ' HttpListener prefixes must end with a slash. Callers append paths like manifest.json,
        ' and every path under this prefix gets the same answer.
        url = "http://127.0.0.1:" & port & "/"
        Dim listener As New HttpListener()
        listener.Prefixes.Add(url)
        listener.Start()
        ' serve starts as Nothing so the lambda assigned next can call itself and re-arm after
        ' each request.
        Dim serve As Action = Nothing
        serve = Sub()
                    listener.BeginGetContext(Sub(ar)
                                                 ' Every request gets the same JSON body whatever its
                                                 ' path. After the listener is disposed,
                                                 ' EndGetContext throws, and the empty Catch ends the
                                                 ' chain of callbacks quietly.
                                                 Try
                                                     Dim ctx = listener.EndGetContext(ar)
                                                     Dim bytes = Text.Encoding.UTF8.GetBytes(body)
                                                     ctx.Response.ContentType = "application/json"
                                                     ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                                                     ctx.Response.Close()
                                                     ' Waits for the next request, so the screen can ask
                                                     ' more than once within one test.
                                                     serve()
                                                 Catch
                                                 End Try
                                             End Sub, Nothing)
                End Sub
        serve()
        ' The caller disposes the listener through Using, which stops it and ends the callback
        ' chain.
        Return listener
    End Function
#End Region

#Region "Jobs"
    ' J-L01: the settings screen from the menu saves an option to AppSettings.ini, which it shows
    ' again when reopened, the pharmacy reserves to the database, and checks the update server
    ' named in the settings.
    <Fact>
    Public Sub SettingsScreenSavesOptionsAndChecksForUpdate()
        ' The manifest carries this executable's own build time and schema version 1. The update
        ' check therefore sees no newer build and reports that the program is current, which the
        ' later StartsWith checks.
        Dim build = AppUpdateHelper.GetBuildUtc(Application.ExecutablePath)
        Dim url = "", zkStatus = ""
        Using server = ServeOnce("{""BuildUtc"":""" & build.ToString("yyyy-MM-ddTHH:mm:ssZ") & """,""SchemaVersion"":1,""InstallerUrl"":""setup.exe""}", url)
            ' Points the update check at the loopback server. The path is needed only to form a
            ' full URL, because the server answers every path.
            AppRuntimeSettings.SetSettingValue("AppUpdate", "ManifestUrl", url & "manifest.json")
            Dim status = ""
            ' The driver is created before the menu click below, and its action fills the settings
            ' screen, presses its buttons and closes it. Values the action reads are copied out
            ' into outer variables, because the form is closed afterwards.
            Using New ModalDriver(Of frmSetting)(Sub(frm)
                                                     F(Of NumericUpDown)(frm, "numPeriodicInventoryAlertDays").Value = 12
                                                     F(Of TextBox)(frm, "txtLocalReserve").Text = "3"
                                                     F(Of TextBox)(frm, "txtImportedReserve").Text = "4.5"
                                                     F(Of TextBox)(frm, "txtOtherReserve").Text = "6"
                                                     ' Press is used rather than PerformClick because
                                                     ' these buttons may sit on a tab that is not in
                                                     ' front.
                                                     Press(F(Of Button)(frm, "btnSavePharmacyPolicy"))
                                                     ' A second driver wraps the button that opens the
                                                     ' device settings from inside the settings screen.
                                                     ' The status label is read before Close, while the
                                                     ' form still exists.
                                                     Using New ModalDriver(Of frmZkDeviceSettings)(Sub(zk)
                                                                                                       zk.txtAddress.Text = "127.0.0.1"
                                                                                                       zk.numPort.Value = 4371
                                                                                                       zk.btnSave.PerformClick()
                                                                                                       zkStatus = zk.lblStatus.Text
                                                                                                       zk.Close()
                                                                                                   End Sub)
                                                         Press(F(Of Button)(frm, "btnZkSettings"))
                                                     End Using
                                                     ' The label is fetched before the check starts, and
                                                     ' its text is read only once the button is enabled
                                                     ' again.
                                                     Dim label = F(Of Label)(frm, "_appUpdateStatus")
                                                     Press(F(Of Button)(frm, "_appUpdateButton"))
                                                     ' Pumps messages until the update button is enabled
                                                     ' again, which the test takes as the end of the
                                                     ' check.
                                                     MessageBoxAnswers.Pump(Function() F(Of Button)(frm, "_appUpdateButton").Enabled)
                                                     status = label.Text
                                                     frm.Close()
                                                 End Sub)
                StockFixture.Click(Of Form)(MenuOf(), "ToolStripMenuItemSetting")
            End Using
            Assert.StartsWith("عندك آخر نسخة", status)
        End Using
        ' The saved days are checked twice: once through the settings API, and once as the
        ' RecentAuditAlertDays=12 line in AppSettings.ini beside the executable.
        Assert.Equal(12, AppRuntimeSettings.GetPeriodicInventoryRecentAuditAlertDays())
        Assert.Contains("RecentAuditAlertDays=12", File.ReadAllText(Path.Combine(Application.StartupPath, "AppSettings.ini")))
        ' Opened again, the screen shows the saved days.
        Dim shown = 0D
        Using New ModalDriver(Of frmSetting)(Sub(frm)
                                                 shown = F(Of NumericUpDown)(frm, "numPeriodicInventoryAlertDays").Value
                                                 frm.Close()
                                             End Sub)
            StockFixture.Click(Of Form)(MenuOf(), "ToolStripMenuItemSetting")
        End Using
        Assert.Equal(12D, shown)
        Assert.Contains("تم حفظ نسب الصيدلية.", _answers.Texts)
        ' The three reserves come back in the order local, imported, other, matching the three
        ' boxes filled above. The text 4.5 arrives as 4.5D.
        Assert.Equal({3D, 4.5D, 6D}, SalesPricingPolicy.LoadPharmacyReserves(_fx.Cs))
        Assert.StartsWith("تم حفظ الإعدادات.", zkStatus)
        Assert.Equal("127.0.0.1:4371", ZkAttendanceHelper.LoadZkSettings(_fx.Cs).Address & ":" & ZkAttendanceHelper.LoadZkSettings(_fx.Cs).Port)
    End Sub

    ' J-L02: the company screen from the menu saves the company's name, phone and tax numbers.
    <Fact>
    Public Sub CompanyScreenSavesTheCompany()
        Using New ModalDriver(Of frmCompany)(Sub(frm)
                                                 F(Of TextBox)(frm, "txtCompanyName").Text = "صيدلية الشفاء"
                                                 F(Of TextBox)(frm, "txtContactNo").Text = "0223456789"
                                                 F(Of TextBox)(frm, "txtTIN").Text = "123-456-789"
                                                 ' Save is pressed before Close, so the row is
                                                 ' written while the screen is still open. Its
                                                 ' confirmation message lands in _answers.
                                                 F(Of Button)(frm, "btnSave").PerformClick()
                                                 frm.Close()
                                             End Sub)
            StockFixture.Click(Of Form)(MenuOf(), "CompanyInfoToolStripMenuItem")
        End Using
        Assert.Contains("تم حفظ بيانات الشركة.", _answers.Texts)
        ' Reads the first company row by ID and joins name, phone and tax number with bars. RTRIM
        ' drops any trailing spaces a fixed-length column would pad onto the values.
        Assert.Equal("صيدلية الشفاء|0223456789|123-456-789", CStr(_fx.Scalar("SELECT TOP 1 RTRIM(CompanyName)+'|'+RTRIM(ContactNo)+'|'+RTRIM(TIN) FROM dbo.Company ORDER BY ID")))
        Assert.Equal("123-456-789", CompanySettingsHelper.GetCompanySettings(_fx.Cs).TIN)
    End Sub

    ' J-L04: the SQL tools open behind their password and run free SQL on the working database.
    <Fact>
    Public Sub SqlToolsOpenBehindThePasswordAndRunFreeSql()
        Dim tool As frmSqlQueryRunner
        ' The password watcher is live only during the menu click, because the gate is shown
        ' before the tool opens.
        Using PasswordAnswer("CHANGE_ME_ACCESS_PASSWORD")
            tool = StockFixture.Click(Of frmSqlQueryRunner)(MenuOf(), "تنفيذاستعلامSQLToolStripMenuItem")
        End Using
        ' A tool that is still open means the gate accepted the password.
        Assert.False(tool.IsDisposed)
        ' Two batches split by a GO line. The update runs first, so the select that follows it
        ' sees the new number in the result grid.
        F(Of TextBox)(tool, "txtQuery").Text = "UPDATE dbo.Registration SET ContactNo=N'0100' WHERE UserID=N'admin'" & vbCrLf & "GO" & vbCrLf & "SELECT UserID, ContactNo FROM dbo.Registration WHERE UserID=N'admin'"
        F(Of Button)(tool, "btnExecute").PerformClick()
        Dim grid = F(Of DataGridView)(tool, "dgwResult")
        ' Trim removes padding, so 0100 compares equal whatever the column width is.
        Assert.Equal("0100", CStr(CType(grid.DataSource, DataTable).Rows(0)("ContactNo")).Trim())
        Assert.StartsWith("تم تنفيذ الاستعلام بنجاح", F(Of Label)(tool, "lblResult").Text)
    End Sub

    ' J-L04, stock problems: an item sold below zero is listed with its negative balance, the
    ' stock doctor shows its movements, and the safe repair adds the settlement that brings it
    ' back to zero.
    <Fact>
    Public Sub SqlToolsListANegativeBalanceAndRepairIt()
        ' The next PID is one above the highest, or 1 on an empty table, so the new item cannot
        ' collide with an existing one.
        Dim pid = CInt(_fx.Scalar("SELECT ISNULL(MAX(PID),0)+1 FROM dbo.Product"))
        ' Makes sure subcategory 1 exists for the new item. It is copied from the category with
        ' that name, and only when that category exists.
        _fx.Scalar("IF NOT EXISTS (SELECT 1 FROM dbo.SubCategory WHERE ID=1) INSERT INTO dbo.SubCategory (ID, SubCategoryName, CategoryID, Category) SELECT 1, N'عام', CategoryID, CategoryName FROM dbo.Category WHERE CategoryName=N'عام'")
        ' The code NEG plus the PID is used as both product code and barcode (@p1 appears twice).
        ' The stock doctor looks the item up by that code below.
        _fx.Scalar("INSERT INTO dbo.Product (PID, ProductCode, ProductName, SubCategoryID, CostPrice, SellingPrice, Barcode, product_has_expire) VALUES (@p0, @p1, N'فيتامين سي', 1, 10, 15, @p1, 0)", pid, "NEG" & pid)
        ' The item has no stock, and a sale of 4 is allowed anyway. Its balance becomes -4, which
        ' the issues grid must list as a current negative balance.
        StockMovementHelper.ApplyStockChange(_fx.Cs, StockMovementHelper.UnifiedStockChangeType.Sale, pid, 4D, Date.Now, warehouseId:=1, allowSaleWithoutStock:=True)
        Dim tool As frmSqlQueryRunner
        Using PasswordAnswer("CHANGE_ME_ACCESS_PASSWORD")
            tool = StockFixture.Click(Of frmSqlQueryRunner)(MenuOf(), "تنفيذاستعلامSQLToolStripMenuItem")
        End Using
        ' On failure the message joins every text shown, so the reason the grid stayed empty is
        ' visible in the test output.
        Assert.True(tool.dgwStockIssues.DataSource IsNot Nothing, String.Join(" | ", _answers.Texts))
        Dim issues = CType(tool.dgwStockIssues.DataSource, DataTable).Select("ProductID = " & pid)
        Assert.Contains(issues, Function(r) CStr(r("IssueType")) = "رصيد حالي سالب")
        tool.txtStockDoctorLookup.Text = "NEG" & pid
        Press(tool.btnAnalyzeStockDoctor)
        ' The item has exactly one movement before the repair, which is the sale.
        Assert.Equal(1, tool.dgwStockDoctorMovements.Rows.Count)
        Press(tool.btnSafeRepairStockIssues)
        ' The repair adds one settlement movement, which makes two. The sale's -4 plus the
        ' settlement's +4 gives the zero sum checked below.
        Assert.Equal(2, tool.dgwStockDoctorMovements.Rows.Count)
        Assert.Contains(_answers.Texts, Function(t) t.StartsWith("تمت إضافة تسويات آمنة لعدد "))
        Assert.Equal(0D, CDec(_fx.Scalar("SELECT SUM(SignedQty) FROM dbo.StockMovement WHERE ProductID=@p0", pid)))
        ' The history still dipped below zero; the current balance no longer does.
        Assert.DoesNotContain(CType(tool.dgwStockIssues.DataSource, DataTable).Select("ProductID = " & pid), Function(r) CStr(r("IssueType")) = "رصيد حالي سالب")
    End Sub

    ' J-L05: the network setup finds no SQL Server in this machine's registry: it says so and
    ' leaves nothing to apply.
    <Fact>
    Public Sub NetworkSetupWithoutSqlServerHasNothingToApply()
        ' canApply starts as True, so its False later proves the button really was read as
        ' disabled.
        Dim instances = "", hint = "", port = "", canApply = True
        Using New ModalDriver(Of frmSqlNetworkSetup)(Sub(frm)
                                                         instances = frm.lblInstances.Text
                                                         canApply = frm.btnApply.Enabled
                                                         hint = frm.lblClientHint.Text
                                                         port = frm.numPort.Value.ToString()
                                                         frm.Close()
                                                     End Sub)
            StockFixture.Click(Of Form)(MenuOf(), "SQLServerSettingToolStripMenuItem")
        End Using
        Assert.StartsWith("مفيش SQL Server متثبت", instances)
        Assert.False(canApply)
        ' The client hint carries a comma and then the port shown on the screen, in the
        ' server,port form clients use.
        Assert.Contains("," & port, hint)
    End Sub

    ' J-L07: the backup screen from the menu saves the schedule and backs the database up into
    ' its folder; the restore of that file brings back the data of its time, and the backup age
    ' counts from it.
    <Fact>
    Public Sub BackupScreenBacksUpAndTheFileRestores()
        ' A fresh folder with a GUID in its name, so the single-file check below sees only this
        ' run's backup.
        Dim folder = Path.Combine(Path.GetTempPath(), "admin-backup-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Using New ModalDriver(Of frmBackup)(Sub(frm)
                                               F(Of TextBox)(frm, "txtFolder").Text = folder
                                               F(Of CheckBox)(frm, "chkEnabled").Checked = True
                                               ' With index 0 and 5 hours, the next run checked
                                               ' below must land about five hours ahead.
                                               F(Of ComboBox)(frm, "cmbMode").SelectedIndex = 0
                                               F(Of NumericUpDown)(frm, "numIntervalHours").Value = 5
                                               F(Of Button)(frm, "btnSave").PerformClick()
                                               ' The count is taken before the backup starts, so
                                               ' the pump waits for one new message. That message
                                               ' is the backup's result.
                                               Dim count = _answers.Texts.Count
                                               F(Of Button)(frm, "btnBackupNow").PerformClick()
                                               MessageBoxAnswers.Pump(Function() _answers.Texts.Count > count, 120)
                                               frm.Close()
                                           End Sub)
            StockFixture.Click(Of Form)(MenuOf(), "نسخاحتياطيToolStripMenuItem")
        End Using
        Assert.Contains("تم حفظ إعدادات النسخ الاحتياطي.", _answers.Texts)
        Assert.True(AppRuntimeSettings.GetAutoBackupEnabled())
        ' Value throws when no next run was saved. The range 4.9 to 5 hours allows for the time
        ' between saving and this check.
        Dim nextRun = AppRuntimeSettings.GetAutoBackupNextRunAt().Value
        Assert.InRange(nextRun, Date.Now.AddHours(4.9), Date.Now.AddHours(5))
        ' Single fails unless exactly one file was written. Its full path must appear in the
        ' backup message.
        Dim backup = Directory.GetFiles(folder).Single()
        Assert.Contains("تم النسخ الاحتياطي:" & vbCrLf & backup, _answers.Texts)
        Dim age = BackupAgeHelper.CheckBackupAge(_fx.Cs)
        Assert.True(age.LastBackup.HasValue)
        Assert.False(age.IsOverdue)

        ' Pooling=False makes the connection truly close once the block ends. A pooled connection
        ' would stay attached to the database and could stand in the way of the restore.
        Using cn As New SqlConnection(_fx.Cs & ";Pooling=False"), cmd As New SqlCommand("INSERT INTO dbo.Logs (UserID, Date, Operation) VALUES (N'admin', GETDATE(), N'after the backup')", cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
        ' The row inserted after the backup must be gone, which shows that the restore brought
        ' back the data as it was when the backup was taken.
        frmBackup.RestoreDatabaseFromFile(_fx.Cs, backup)
        Assert.Equal(0, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.Logs WHERE Operation=N'after the backup'")))
    End Sub

    ' J-L03: the data migration center from the menu reaches another program's database (its
    ' second program, on this SQL Server), loads its tables and moves its customers with their
    ' balances: a negative balance there is a credit here.
    <Fact>
    Public Sub DataMigrationMovesTheOtherProgramsCustomers()
        ' A random six-hex suffix gives each run its own source database on the test server.
        Dim source = "MigrationSource" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Using cn As New SqlConnection(_fx.Server)
            cn.Open()
            ' Three source customers: one with a positive balance, one with a negative balance and
            ' empty contact details, and one with no name at all.
            For Each stmt In {"CREATE DATABASE [" & source & "]",
                             "CREATE TABLE [" & source & "].dbo.Customer (customer_id INT, customer_name_ar NVARCHAR(100), mobile NVARCHAR(30), address NVARCHAR(200), customer_current_money DECIMAL(18,2))",
                             "INSERT INTO [" & source & "].dbo.Customer VALUES (501, N'هالة سمير', N'01055554444', N'المعادي', 320.5), (502, N'كريم عادل', N'', N'', -75), (503, N'', N'', N'', 0)"}
                Using cmd As New SqlCommand(stmt, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        ' The migration center opens without a modal loop, so the test fills its fields directly
        ' and presses its buttons.
        Dim center = StockFixture.Click(Of frmDataMigrationCenter)(MenuOf(), "DataMigrationToolStripMenuItem")
        center.rdoProgram2.Checked = True
        center.txtSourceServer.Text = "127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT")
        center.txtSourceDatabase.Text = source
        center.txtSourcePassword.Text = "x"
        Press(center.btnTestConnection)
        Assert.Contains("تم الاتصال بقاعدة المصدر بنجاح.", _answers.Texts)
        ' There are no item tables in this source. Schema loading still finishes, and its message
        ' says items cannot move.
        Press(center.btnLoadSchema)
        ' Without the item tables the products cannot move; the rest can.
        Assert.Contains("فحص الجداول اكتمل، لكن ما زالت هناك حقول أو جداول ناقصة لازمة لتحويل الأصناف.", _answers.Texts)
        ' Ticks only the entry whose caption matches, and unticks every other one, so customers
        ' alone move.
        For i = 0 To center.clbTargetEntities.Items.Count - 1
            center.clbTargetEntities.SetItemChecked(i, CStr(center.clbTargetEntities.Items(i)) = "العملاء")
        Next
        Press(center.btnStartMigration)
        ' Waits until the status starts with either the completion word or the failure word,
        ' whichever comes first.
        MessageBoxAnswers.Pump(Function() center.lblStatusValue.Text.StartsWith("اكتمل") OrElse center.lblStatusValue.Text.StartsWith("فشل"), 120)
        ' On failure the message joins every text shown, so the cause appears in the test output.
        Assert.True(center.lblStatusValue.Text = "اكتمل التحويل", String.Join(" | ", _answers.Texts))
        ' Joins the moved customers in CustomerID order as id:name:balance:type. CAST gives two
        ' decimals, so 320.5 reads 320.50.
        Dim moved = _fx.Scalar("SELECT STRING_AGG(RTRIM(CustomerID)+':'+RTRIM([Name])+':'+CONVERT(NVARCHAR(20),CAST(OpeningBalance AS DECIMAL(18,2)))+':'+RTRIM(OpeningBalanceType), ',') WITHIN GROUP (ORDER BY CustomerID) FROM dbo.Customer WHERE CustomerID IN (N'501', N'502', N'503')")
        ' The source's 320.5 arrives as 320.50 of one type, and its -75 as 75.00 of the credit
        ' type. Customer 503, with an empty name, does not arrive at all.
        Assert.Equal("501:هالة سمير:320.50:مدين,502:كريم عادل:75.00:دائن", CStr(moved))
    End Sub

    ' J-L06: the ERP cloud link from the menu tests the platform, previews the source, saves the
    ' binding, sends the branch's changes and stops the automatic cycles. The platform is its
    ' stand-in (stubs/ErpCloud, started by run-tests.sh), on the address typed into the screen.
    <Fact>
    Public Sub ErpCloudLinkBindsTheBranchAndSendsItsChanges()
        ' Using closes the link screen at the end, even when an assertion fails.
        Using link = StockFixture.Click(Of frmErpCloudLink)(MenuOf(), "ErpCloudLinkToolStripMenuItem")
            Dim actions = F(Of FlowLayoutPanel)(link, "actions")
            Dim status = F(Of TextBox)(link, "statusText")
            ' Clicks the action whose caption matches, then pumps until the actions panel is
            ' enabled again, which the test takes as the end of that action.
            Dim run = Sub(caption As String)
                          actions.Controls.OfType(Of Button)().First(Function(b) b.Text = caption).PerformClick()
                          MessageBoxAnswers.Pump(Function() actions.Enabled, 120)
                      End Sub
            ' Waits until the screen has finished loading: the address box is enabled and the
            ' status has some text.
            MessageBoxAnswers.Pump(Function() F(Of TextBox)(link, "address").Enabled AndAlso status.Text <> "")
            F(Of TextBox)(link, "address").Text = ErpCloudAddress
            ' A 64-character lowercase hex key, the form the transport checks below accept.
            F(Of TextBox)(link, "token").Text = "5f2b6c0e9a4d4b7f8e1c3a2d6b9e0f4a7c8d1e2f3a4b5c6d7e8f9a0b1c2d3e4f"
            F(Of CheckBox)(link, "branchOnly").Checked = True
            run("اختبار الاتصال")
            Assert.StartsWith("الاتصال ناجح", status.Text)
            Assert.Equal("الصيدلية: صيدلية النور | الفرع: الفرع الرئيسي", F(Of Label)(link, "target").Text)
            run("فحص بيانات المصدر")
            Assert.StartsWith("بيانات المصدر المتاحة:", status.Text)
            run("حفظ الربط")
            Assert.StartsWith("تم حفظ الربط.", status.Text)
            run("مزامنة الآن")
            Assert.Contains("تم تجهيز ", status.Text)
            ' The send count must be at least 1 and nothing may be left over, since the pattern
            ' needs a nonzero count followed by a remaining count of 0.
            Assert.Matches("وإرسال [1-9][0-9]*\. المتبقي: 0", status.Text)
            run("إيقاف التلقائي")
            ' After stopping, the saved settings read as disabled. The binding keeps the identity
            ' the service returned, and the outbox is empty because everything was sent.
            Assert.False(OfflineWebLink.ErpCloudSettings.Load(_fx.Cs).Enabled)
            Assert.Equal("pharmacy-17/branch-1", CStr(_fx.Scalar("SELECT SourceIdentity FROM dbo.ErpCloudBinding WHERE Id=1")))
            Assert.Equal(0, CInt(_fx.Scalar("SELECT COUNT(*) FROM dbo.ErpCloudOutbox")))
        End Using
    End Sub

    ' J-L10: the Talabat tab of the company screen saves the upload settings and sends the stock
    ' file now: the items in stock go to the "active" file on the platform's server (played by
    ' the test on loopback, over FTP, the code's other transfer).
    <Fact>
    Public Sub TalabatStockFileIsBuiltAndUploaded()
        ' A random code makes the item easy to find in the uploaded file.
        Dim code = "TAL" & Guid.NewGuid().ToString("N").Substring(0, 5)
        Dim pid = CInt(_fx.Scalar("SELECT ISNULL(MAX(PID),0)+1 FROM dbo.Product"))
        _fx.Scalar("IF NOT EXISTS (SELECT 1 FROM dbo.SubCategory WHERE ID=1) INSERT INTO dbo.SubCategory (ID, SubCategoryName, CategoryID, Category) SELECT 1, N'عام', CategoryID, CategoryName FROM dbo.Category WHERE CategoryName=N'عام'")
        _fx.Scalar("INSERT INTO dbo.Product (PID, ProductCode, ProductName, SubCategoryID, CostPrice, SellingPrice, Barcode, product_has_expire) VALUES (@p0, @p1, N'بانادول اكسترا', 1, 30, 45, @p1, 0)", pid, code)
        ' An opening balance of 12 in warehouse 1 puts the item in stock, which is what the active
        ' file lists.
        StockMovementHelper.SaveOrReplaceOpeningBalance(_fx.Cs, pid, 12D, Date.Now, CStr(_fx.Scalar("SELECT WarehouseName FROM dbo.Warehouses WHERE WarehouseID=1")), warehouseId:=1, referenceId:=1)
        Using server As New FtpServer()
            Using New ModalDriver(Of frmCompany)(Sub(frm)
                                                     ' A company name is filled in and saved only when
                                                     ' none is set yet, so a name saved by an earlier
                                                     ' test stays.
                                                     If F(Of TextBox)(frm, "txtCompanyName").Text = "" Then
                                                         F(Of TextBox)(frm, "txtCompanyName").Text = "صيدلية الشفاء"
                                                         Press(F(Of Button)(frm, "btnSave"))
                                                     End If
                                                     ' An ftp URL pointing at the loopback server, whose
                                                     ' port comes from the box below. The folder part
                                                     ' becomes the CWD target.
                                                     F(Of TextBox)(frm, "txtTalbatUrl").Text = "ftp://127.0.0.1/assortment"
                                                     F(Of NumericUpDown)(frm, "numTalbatPort").Value = server.Port
                                                     F(Of TextBox)(frm, "txtTalbatUser").Text = "pharmacy"
                                                     F(Of TextBox)(frm, "txtTalbatPassword").Text = "secret"
                                                     F(Of NumericUpDown)(frm, "numTalbatDelay").Value = 0
                                                     ' Automatic sending is off, so only the explicit
                                                     ' send uploads the file.
                                                     F(Of CheckBox)(frm, "chkTalbatAutoSync").Checked = False
                                                     Press(F(Of Button)(frm, "btnTalbatSave"))
                                                     ' The count is taken before sending, so the pump
                                                     ' waits for the send's own result message.
                                                     Dim count = _answers.Texts.Count
                                                     Press(F(Of Button)(frm, "btnTalbatSend"))
                                                     MessageBoxAnswers.Pump(Function() _answers.Texts.Count > count, 120)
                                                     frm.Close()
                                                 End Sub)
                StockFixture.Click(Of Form)(MenuOf(), "CompanyInfoToolStripMenuItem")
            End Using
            Assert.Contains("تم حفظ إعدادات طلبات.", _answers.Texts)
            ' The uploaded file is found by its full path on the server. Single requires exactly
            ' one active.csv.
            Dim active = server.Files.Single(Function(x) x.Key.EndsWith("/active.csv")).Value
            Assert.Contains(code, active)
            ' The server records the last USER and PASS pair as user:password.
            Assert.Equal("pharmacy:secret", server.Login)
        End Using
        Dim talabat = TalbatStockSyncHelper.GetTalbatStockSyncSettings(_fx.Cs)
        ' The send is recorded with a time. Its status text, used as the failure message here,
        ' must also be one of the messages shown.
        Assert.True(talabat.LastSentAt.HasValue, talabat.LastStatus)
        Assert.Contains(talabat.LastStatus, _answers.Texts)
    End Sub

    ' J-L03, items: the preview lists the second program's items, which then move with their
    ' names, prices and units; a barcode two of its items share stays with one of them only.
    <Fact>
    Public Sub DataMigrationMovesTheOtherProgramsItems()
        ' The source holds two units and two items. Both items carry the same international code,
        ' so it can land on only one target item.
        Dim source = "MigrationItems" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Using cn As New SqlConnection(_fx.Server)
            cn.Open()
            For Each stmt In {"CREATE DATABASE [" & source & "]",
                              "CREATE TABLE [" & source & "].dbo.Product_units (unit_id INT, unit_name_ar NVARCHAR(50))",
                              "INSERT INTO [" & source & "].dbo.Product_units VALUES (1, N'علبة'), (2, N'شريط')",
                              "CREATE TABLE [" & source & "].dbo.Products (product_id INT, product_code NVARCHAR(30), product_name_ar NVARCHAR(100), product_name_en NVARCHAR(100), sell_price DECIMAL(18,2), buy_price DECIMAL(18,2), product_has_expire BIT, product_unit1 INT, product_unit2 INT, product_unit1_2 DECIMAL(18,2), product_int_code NVARCHAR(50))",
                              "INSERT INTO [" & source & "].dbo.Products VALUES (1, N'MX1', N'بروفين 400', N'Brufen 400', 60, 45, 1, 1, 2, 3, N'6221000000011'), (2, N'MX2', N'كونجستال', N'Congestal', 36, 30, 1, 1, 2, 2, N'6221000000011')"}
                Using cmd As New SqlCommand(stmt, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Dim center = StockFixture.Click(Of frmDataMigrationCenter)(MenuOf(), "DataMigrationToolStripMenuItem")
        center.rdoProgram2.Checked = True
        center.txtSourceServer.Text = "127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT")
        center.txtSourceDatabase.Text = source
        center.txtSourcePassword.Text = "x"
        ' The center loads the schema straight away, without a connection test first.
        Press(center.btnLoadSchema)
        Assert.Contains("تم فحص الجداول المطلوبة وأصبحت شاشة التحويل جاهزة لمعاينة الأصناف.", _answers.Texts)
        For i = 0 To center.clbTargetEntities.Items.Count - 1
            center.clbTargetEntities.SetItemChecked(i, CStr(center.clbTargetEntities.Items(i)) = "الأصناف")
        Next
        Press(center.btnPreviewMigration)
        Assert.Equal("المعاينة جاهزة", center.lblStatusValue.Text)
        ' The preview log lists the first item with its code and both names before anything moves.
        Assert.Contains("1. MX1 | عربي: بروفين 400 | English: Brufen 400", center.txtExecutionLog.Text)
        Press(center.btnStartMigration)
        MessageBoxAnswers.Pump(Function() center.lblStatusValue.Text.StartsWith("اكتمل") OrElse center.lblStatusValue.Text.StartsWith("فشل"), 180)
        Assert.True(center.lblStatusValue.Text = "اكتمل التحويل", String.Join(" | ", _answers.Texts))
        ' The items bring their units along, which move first.
        Dim plan = _answers.Texts.First(Function(t) t.Contains("- الأصناف"))
        Assert.InRange(plan.IndexOf("- الوحدات"), 0, plan.IndexOf("- الأصناف"))
        Dim items As New DataTable()
        ' The moved items, read by code in code order, with empty barcodes read as empty strings.
        Using cn As New SqlConnection(_fx.Cs), da As New SqlDataAdapter("SELECT RTRIM(ProductCode) code, RTRIM(ProductName) name, SellingPrice, ISNULL(Barcode,'') barcode FROM dbo.Product WHERE ProductCode IN (N'MX1', N'MX2') ORDER BY ProductCode", cn)
            da.Fill(items)
        End Using
        Assert.Equal({"MX1", "MX2"}, items.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("code"))))
        ' MX1 keeps its source sell price of 60.
        Assert.Equal(60D, CDec(items.Rows(0)("SellingPrice")))
        ' Only one of the two items keeps the shared barcode.
        Assert.Equal(1, items.Rows.Cast(Of DataRow)().Count(Function(r) CStr(r("barcode")) = "6221000000011"))
    End Sub

    ' J-L03, sheets: the third program's CSV sheets from a folder; its customer balances carry
    ' the opposite sign: a positive balance there is a credit here.
    <Fact>
    Public Sub DataMigrationMovesCustomersFromTheSheetFolder()
        Dim folder = Path.Combine(Path.GetTempPath(), "rx-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' The master and units sheets have headers only, so just the customer sheet carries rows.
        File.WriteAllText(Path.Combine(folder, "RX_MASTER.csv"), "Code,Name" & vbCrLf)
        File.WriteAllText(Path.Combine(folder, "RX_UNITS.csv"), "Code,Unit" & vbCrLf)
        ' The first name is quoted because it contains a comma, so the reader must honour quotes.
        ' The second customer has no phone and a balance of -40.
        File.WriteAllText(Path.Combine(folder, "RX_CUSTOMERS.csv"), "CustomerCode,CustomerName,PhoneNumber,Balance" & vbCrLf & "701,""سعاد, حسن"",01011110000,150" & vbCrLf & "702,مصطفى كمال,,-40" & vbCrLf)
        Dim center = StockFixture.Click(Of frmDataMigrationCenter)(MenuOf(), "DataMigrationToolStripMenuItem")
        ' In this mode the source server box holds the folder of sheets, not a server name.
        center.rdoProgram3.Checked = True
        center.txtSourceServer.Text = folder
        Press(center.btnLoadSchema)
        Assert.Equal("شيتات RX جاهزة", center.lblStatusValue.Text)
        For i = 0 To center.clbTargetEntities.Items.Count - 1
            center.clbTargetEntities.SetItemChecked(i, CStr(center.clbTargetEntities.Items(i)) = "العملاء")
        Next
        Press(center.btnStartMigration)
        MessageBoxAnswers.Pump(Function() center.lblStatusValue.Text.StartsWith("اكتمل") OrElse center.lblStatusValue.Text.StartsWith("فشل"), 120)
        Assert.True(center.lblStatusValue.Text = "اكتمل التحويل", String.Join(" | ", _answers.Texts))
        Dim moved = _fx.Scalar("SELECT STRING_AGG(RTRIM(CustomerID)+':'+RTRIM([Name])+':'+CONVERT(NVARCHAR(20),CAST(OpeningBalance AS DECIMAL(18,2)))+':'+RTRIM(OpeningBalanceType), ',') WITHIN GROUP (ORDER BY CustomerID) FROM dbo.Customer WHERE CustomerID IN (N'701', N'702')")
        ' The signs are reversed compared with the second program: 150 arrives as 150.00 of the
        ' credit type and -40 as 40.00 of the debit type. The quoted name keeps its comma.
        Assert.Equal("701:سعاد, حسن:150.00:دائن,702:مصطفى كمال:40.00:مدين", CStr(moved))
    End Sub

    ' J-L03, preparing the receiving database: after a backup, its items, customers and movements
    ' are emptied (constraints off, then back on) and one admin user is left.
    <Fact>
    Public Sub DataMigrationPreparesTheReceivingDatabase()
        Dim created As Boolean, err = "", target = ""
        ' A separate database under another name, so emptying it cannot touch the working
        ' database.
        Assert.True(InitialDatabaseSetupHelper.EnsureInvDatabaseReady(_fx.Server, target, created, err, "AdminPrepTarget"), err)
        ' One old customer, P1, is inserted so the test can check afterwards that customers were
        ' emptied.
        Using cn As New SqlConnection(target), cmd As New SqlCommand("INSERT INTO dbo.Customer (ID, CustomerID, [Name], ContactNo) SELECT ISNULL(MAX(ID),0)+1, N'P1', N'عميل قديم', N'0100' FROM dbo.Customer", cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
        ' The working setting is kept so it can be restored. The start time is set one second
        ' early, so a backup file written within the same second still counts as new.
        Dim working = AppRuntimeSettings.GetConnectionStringSetting(), started = Date.Now.AddSeconds(-1)
        ' The center works against whatever database the setting names, so the setting is pointed
        ' at the target for this one action.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", target)
        Try
            Dim center = StockFixture.Click(Of frmDataMigrationCenter)(MenuOf(), "DataMigrationToolStripMenuItem")
            ' This button starts the preparation, judging by the two statuses the next line waits
            ' for.
            Press(center.btnSaveTemplate)
            MessageBoxAnswers.Pump(Function() center.lblStatusValue.Text = "القاعدة مهيأة" OrElse center.lblStatusValue.Text = "فشل التهيئة", 180)
            Assert.True(center.lblStatusValue.Text = "القاعدة مهيأة", center.txtExecutionLog.Text)
        Finally
            ' The working database is restored even when the preparation fails, so later tests do
            ' not run against the emptied target.
            AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", working)
        End Try
        ' Packs both counts into one number as P1 count times 1000 plus user count. A result of 1
        ' means P1 is gone and one user remains; had P1 survived, it would read 1001.
        Using cn As New SqlConnection(target), cmd As New SqlCommand("SELECT (SELECT COUNT(*) FROM dbo.Customer WHERE CustomerID=N'P1') * 1000 + (SELECT COUNT(*) FROM dbo.Registration)", cn)
            cn.Open()
            Assert.Equal(1, CInt(cmd.ExecuteScalar()))
        End Using
        ' The backup taken before emptying sits under DatabaseBackups/MigrationPrep beside the
        ' executable. It is named after the database and must have been written since the test
        ' began.
        Assert.Contains(Directory.GetFiles(Path.Combine(Application.StartupPath, "DatabaseBackups", "MigrationPrep"), "AdminPrepTarget_MASTER_*.bak"), Function(x) File.GetLastWriteTime(x) >= started)
    End Sub

    ' J-L03, the first program's item names: the English and Arabic name files exported from its
    ' item report fill its cat_n table, a code in one file only taking that file's name for both.
    <Fact>
    Public Sub GeniusNameFilesFillTheSourceCatalogue()
        Dim source = "GeniusSource" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Using cn As New SqlConnection(_fx.Server), cmd As New SqlCommand("CREATE DATABASE [" & source & "]", cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
        Dim folder = Path.Combine(Path.GetTempPath(), source)
        Directory.CreateDirectory(folder)
        ' Two name files. A1 is in both, A2 only in the English one, and A3 only in the Arabic
        ' one.
        Dim english = Path.Combine(folder, "en.xml"), arabic = Path.Combine(folder, "ar.xml")
        File.WriteAllText(english, "<Items><Item><itm_code>A1</itm_code><itm_name>Panadol</itm_name></Item><Item><itm_code>A2</itm_code><itm_name>Brufen</itm_name></Item></Items>")
        File.WriteAllText(arabic, "<Items><Item><itm_code>A1</itm_code><itm_name>بانادول</itm_name></Item><Item><itm_code>A3</itm_code><itm_name>كونجستال</itm_name></Item></Items>")
        Dim center = StockFixture.Click(Of frmDataMigrationCenter)(MenuOf(), "DataMigrationToolStripMenuItem")
        center.rdoProgram1.Checked = True
        center.txtSourceServer.Text = "127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT")
        center.txtSourceDatabase.Text = source
        center.txtSourceUser.Text = "sa"
        ' Paths are handed out in this order, English first and then Arabic, one for each file
        ' dialog the import shows.
        Dim files As New Queue(Of String)({english, arabic})
        Dim answer As EventHandler = Sub(sender, e)
                                         ' Looks for a visible form whose type name is DialogForm,
                                         ' the window this test answers for the import.
                                         Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso x.GetType().Name = "DialogForm")
                                         ' Does nothing until such a window shows, and stops once
                                         ' both paths have been handed out.
                                         If dialog Is Nothing OrElse files.Count = 0 Then Return
                                         ' Takes the last box whose type is exactly ComboBox,
                                         ' ignoring derived types, and types the file path into
                                         ' it.
                                         dialog.Controls.OfType(Of ComboBox)().Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = files.Dequeue()
                                         dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                                     End Sub
        ' A separate timer rather than WhenShown, because WhenShown stops after one match and this
        ' import asks for two files in a row.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, answer
        timer.Start()
        Try
            Press(center.btnImportGeniusNames)
            ' Waits until the button is enabled again and the status shows either the done text or
            ' a failure.
            MessageBoxAnswers.Pump(Function() center.btnImportGeniusNames.Enabled AndAlso (center.lblStatusValue.Text.StartsWith("تم استيراد") OrElse center.lblStatusValue.Text.StartsWith("فشل")), 60)
        Finally
            ' The timer is disposed in Finally, so it cannot answer dialogs in later tests.
            timer.Dispose()
        End Try
        Assert.True(center.lblStatusValue.Text = "تم استيراد أسماء الأصناف", String.Join(" | ", _answers.Texts))
        ' Inserts Initial Catalog before User ID to point the server string at the source
        ' database, where cat_n was filled.
        Using cn As New SqlConnection(_fx.Server.Replace(";User ID", ";Initial Catalog=" & source & ";User ID")), da As New SqlDataAdapter("SELECT code + ':' + name_ar + ':' + name_en FROM dbo.cat_n ORDER BY code", cn)
            Dim rows As New DataTable()
            da.Fill(rows)
            ' A1 gets both names. A2, which is only in the English file, and A3, which is only in
            ' the Arabic file, use their one name for both columns.
            Assert.Equal({"A1:بانادول:Panadol", "A2:Brufen:Brufen", "A3:كونجستال:كونجستال"}, rows.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))))
        End Using
    End Sub

    ' J-L03, the first program's barcodes: an item with the same code gets the source's barcodes,
    ' the newest on its empty card; lettered ones are ignored.
    <Fact>
    Public Sub GeniusBarcodesUpdateTheItemsOfTheSameCode()
        Dim source = "GeniusCodes" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim code = "GB" & Guid.NewGuid().ToString("N").Substring(0, 5)
        Using cn As New SqlConnection(_fx.Server)
            cn.Open()
            ' One source item with two all-digit barcodes and a lettered one dated after them.
            ' Only the source item's code ties it to the target item.
            For Each stmt In {"CREATE DATABASE [" & source & "]",
                              "CREATE TABLE [" & source & "].dbo.Item_Catalog (itm_id INT, itm_code NVARCHAR(30))",
                              "INSERT INTO [" & source & "].dbo.Item_Catalog VALUES (1, N'" & code & "')",
                              "CREATE TABLE [" & source & "].dbo.Item_Objects (io_id INT, io_itm_id INT, io_itm_int NVARCHAR(50), sec_insert_date DATETIME)",
                              "INSERT INTO [" & source & "].dbo.Item_Objects VALUES (1, 1, N'6221111111111', '2024-01-01'), (2, 1, N'6221111111112', '2025-01-01'), (3, 1, N'12AB', '2025-02-01')"}
                Using cmd As New SqlCommand(stmt, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Dim pid = CInt(_fx.Scalar("SELECT ISNULL(MAX(PID),0)+1 FROM dbo.Product"))
        _fx.Scalar("IF NOT EXISTS (SELECT 1 FROM dbo.SubCategory WHERE ID=1) INSERT INTO dbo.SubCategory (ID, SubCategoryName, CategoryID, Category) SELECT 1, N'عام', CategoryID, CategoryName FROM dbo.Category WHERE CategoryName=N'عام'")
        ' The target item starts with an empty barcode on its card, so the update has a place to
        ' write one.
        _fx.Scalar("INSERT INTO dbo.Product (PID, ProductCode, ProductName, SubCategoryID, CostPrice, SellingPrice, Barcode, product_has_expire) VALUES (@p0, @p1, N'أموكسيل', 1, 10, 15, N'', 0)", pid, code)
        Dim center = StockFixture.Click(Of frmDataMigrationCenter)(MenuOf(), "DataMigrationToolStripMenuItem")
        center.rdoProgram1.Checked = True
        center.txtSourceServer.Text = "127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT")
        center.txtSourceDatabase.Text = source
        center.txtSourceUser.Text = "sa"
        Press(center.btnUpdateGeniusBarcodes)
        MessageBoxAnswers.Pump(Function() center.btnUpdateGeniusBarcodes.Enabled AndAlso (center.lblStatusValue.Text.StartsWith("تم") OrElse center.lblStatusValue.Text.StartsWith("فشل")), 120)
        Assert.True(center.lblStatusValue.Text = "تم تحديث الباركودات", String.Join(" | ", _answers.Texts))
        ' The card gets the later-dated of the two all-digit barcodes. The lettered one, though
        ' dated later still, is skipped.
        Assert.Equal("6221111111112", CStr(_fx.Scalar("SELECT RTRIM(Barcode) FROM dbo.Product WHERE PID=@p0", pid)))
        ' Both all-digit barcodes are listed for the item, joined in order and split back into an
        ' array for the comparison.
        Assert.Equal({"6221111111111", "6221111111112"}, CStr(_fx.Scalar("SELECT STRING_AGG(RTRIM(Barcode), ',') WITHIN GROUP (ORDER BY Barcode) FROM dbo.ProductBarcode WHERE ProductID=@p0", pid)).Split(","c))
    End Sub

    ' J-L11: the upgrade run at the start leaves the database at the program's schema version;
    ' running it again changes nothing.
    <Fact>
    Public Sub DatabaseUpgradeLeavesTheLatestVersion()
        ' The version read at start must already be positive. A second upgrade run must succeed
        ' and leave the version unchanged.
        Dim version = DatabaseUpgradeHelper.GetDatabaseSchemaVersion(_fx.Cs)
        Assert.True(version > 0)
        Assert.True(DatabaseUpgradeHelper.EnsureClientDatabaseUpToDate(_fx.Cs))
        Assert.Equal(version, DatabaseUpgradeHelper.GetDatabaseSchemaVersion(_fx.Cs))
    End Sub
#End Region

#Region "Rules and error paths"
    ' The update check without a server address, and the tool's gate with a wrong password.
    <Fact>
    Public Sub UpdateCheckWithoutAddressAndWrongToolPasswordAreRefused()
        ' With an empty manifest address, the check throws before any request. Its message names
        ' the ManifestUrl setting.
        AppRuntimeSettings.SetSettingValue("AppUpdate", "ManifestUrl", "")
        Dim ex = Assert.Throws(Of InvalidOperationException)(Function() AppUpdateHelper.CheckForUpdate(_fx.Cs))
        Assert.Contains("ManifestUrl", ex.Message)

        Dim tool As frmSqlQueryRunner
        ' A wrong password must leave the tool closed or hidden and show the refusal message.
        Using PasswordAnswer("wrong")
            tool = StockFixture.Click(Of frmSqlQueryRunner)(MenuOf(), "تنفيذاستعلامSQLToolStripMenuItem")
        End Using
        Assert.Contains("الباسورد غير صحيح.", _answers.Texts)
        Assert.True(tool.IsDisposed OrElse Not tool.Visible)
    End Sub

    ' The cloud link saves only a key the platform has just accepted, refuses a stopped key, has
    ' no Windows service to start here, and takes a bare HTTPS origin (plain HTTP only on loopback when asked) and a 64-hex key.
    <Fact>
    Public Sub ErpCloudLinkRefusesUntestedOrStoppedKeysAndBadAddresses()
        Using link = StockFixture.Click(Of frmErpCloudLink)(MenuOf(), "ErpCloudLinkToolStripMenuItem")
            Dim actions = F(Of FlowLayoutPanel)(link, "actions")
            Dim status = F(Of TextBox)(link, "statusText")
            Dim run = Sub(caption As String)
                          actions.Controls.OfType(Of Button)().First(Function(b) b.Text = caption).PerformClick()
                          MessageBoxAnswers.Pump(Function() actions.Enabled, 120)
                      End Sub
            MessageBoxAnswers.Pump(Function() F(Of TextBox)(link, "address").Enabled AndAlso status.Text <> "")
            F(Of TextBox)(link, "address").Text = ErpCloudAddress
            ' A key that passes the format check but that the service refuses, according to the
            ' assertions below.
            F(Of TextBox)(link, "token").Text = New String("b"c, 64)
            F(Of CheckBox)(link, "branchOnly").Checked = True
            ' Saving is refused before any test of the current key has run.
            run("حفظ الربط")
            Assert.Equal("اختبر الاتصال بالمفتاح الحالي أولًا.", status.Text)
            run("اختبار الاتصال")
            Assert.StartsWith("مفتاح الربط موقوف أو غير صحيح", status.Text)
            ' The Windows service is not there to start: the screen reports the failure.
            run("تشغيل الخدمة")
            Assert.DoesNotContain("الخدمة شغالة.", status.Text)
        End Using
        ' A well-formed key for the transport checks. Each case below changes one thing.
        Dim key = New String("c"c, 64)
        ' Builds a transport from an address and key. The last flag allows plain HTTP on loopback.
        Dim build = Function(url As String, token As String, local As Boolean) New OfflineWebLink.ErpCloudTransport(New OfflineWebLink.ErpCloudSettings With {.BaseUrl = url, .Token = token}, local)
        ' Plain HTTP to a host that is not loopback is refused even with the flag. An HTTPS
        ' address with a path is refused, and loopback HTTP without the flag is refused. The same
        ' key in uppercase is refused.
        Assert.Throws(Of InvalidOperationException)(Function() build("http://erp.cloud.example", key, True))
        Assert.Throws(Of InvalidOperationException)(Function() build("https://erp.cloud.example/api", key, False))
        Assert.Throws(Of InvalidOperationException)(Function() build("http://127.0.0.1:9", key, False))
        Assert.Throws(Of InvalidOperationException)(Function() build("https://erp.cloud.example", key.ToUpperInvariant(), False))
        ' Loopback HTTP with the flag set is the one case that builds, so it is disposed at once.
        build("http://127.0.0.1:9", key, True).Dispose()
    End Sub

    ' The migration runs only for the programs it supports: the fourth is refused before any
    ' connection.
    <Fact>
    Public Sub DataMigrationRefusesTheUnsupportedProgram()
        Dim center = StockFixture.Click(Of frmDataMigrationCenter)(MenuOf(), "DataMigrationToolStripMenuItem")
        ' Program 4 is selected with no source filled in, so the refusal comes from the program
        ' choice alone.
        center.rdoProgram4.Checked = True
        Press(center.btnStartMigration)
        Assert.Equal("المصدر غير مدعوم", center.lblStatusValue.Text)
        Assert.Contains("الترحيل الحالي يدعم البرنامج 1 والبرنامج 2 والبرنامج 3 (RX). البرنامج 4 لسه غير مفعّل.", _answers.Texts)
    End Sub

    ' The daily schedule runs today at its hour or tomorrow once it passed; the backup-age
    ' warning speaks in hours under two days and in days from then on.
    <Fact>
    Public Sub BackupScheduleAndAgeWarningRules()
        ' Daily mode at 02:00. Only the time of day of the value passed here matters to the cases
        ' below.
        AppRuntimeSettings.SetAutoBackupScheduleMode(AutoBackupScheduleMode.DailyTime)
        AppRuntimeSettings.SetAutoBackupDailyTime(Date.Today.AddHours(2))
        ' At 01:59 the next run is 02:00 the same day. At 02:00 exactly it moves to the next day,
        ' so the hour itself counts as passed.
        Assert.Equal(New Date?(New Date(2026, 3, 1, 2, 0, 0)), AppRuntimeSettings.CalculateAutoBackupNextRun(New Date(2026, 3, 1, 1, 59, 0)))
        Assert.Equal(New Date?(New Date(2026, 3, 2, 2, 0, 0)), AppRuntimeSettings.CalculateAutoBackupNextRun(New Date(2026, 3, 1, 2, 0, 0)))
        ' At 47 hours the warning still speaks in hours. At 75 hours it speaks in days, and 75
        ' divided by 24 gives 3.
        Assert.StartsWith("مفيش ولا نسخة احتياطية من 47 ساعة.", BackupAgeHelper.BuildWarningText(New BackupAgeHelper.BackupAgeResult With {.HoursSince = 47}))
        Assert.StartsWith("النسخ الاحتياطي واقف من 3 أيام.", BackupAgeHelper.BuildWarningText(New BackupAgeHelper.BackupAgeResult With {.HoursSince = 75, .LastBackup = New Date(2026, 3, 1, 14, 5, 0)}))
    End Sub

    ' A backup keeps the set number of this database's backups in its folder: older ones go,
    ' another database's and other files stay.
    <Fact>
    Public Sub BackupKeepsOnlyTheSetNumberOfThisDatabasesBackups()
        Dim folder = Path.Combine(Path.GetTempPath(), "admin-keep-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' The database name from the working connection string, which is the prefix this
        ' database's backups carry.
        Dim db = New SqlConnectionStringBuilder(_fx.Cs).InitialCatalog
        ' An old backup of this database, a file with the same prefix but no time stamp after it,
        ' and another database's backup.
        Dim older = Path.Combine(folder, db & "_MASTER_20200101_000000.bak")
        Dim other = Path.Combine(folder, "OtherDb_MASTER_20200101_000000.bak")
        Dim notes = Path.Combine(folder, db & "_MASTER_notes.bak")
        For Each name In {older, other, notes}
            File.WriteAllText(name, "x")
        Next
        AppRuntimeSettings.SetAutoBackupFolder(folder)
        ' A keep count of 1 leaves only the backup about to be made, among this database's
        ' time-stamped files.
        AppRuntimeSettings.SetAutoBackupKeepCount(1)
        Dim made = "", err = ""
        Assert.True(AutoBackupSchedulerHelper.RunAutoBackupNow(made, err), err)
        ' The new backup, the notes file and the other database's file remain, while the old
        ' backup is removed. Both lists are sorted before the comparison.
        Assert.Equal({made, notes, other}.OrderBy(Function(x) x), Directory.GetFiles(folder).OrderBy(Function(x) x))
    End Sub

    ' Two SQL Servers on one port cannot both listen: the other instance's port is a conflict,
    ' the instance's own is not.
    <Fact>
    Public Sub NetworkSetupFindsThePortOfAnotherInstance()
        ' Instance A has static port 1433. B has no static port but dynamic ports 1433 and 1435,
        ' given as one comma-separated string.
        Dim a As New SqlNetworkSetupHelper.SqlInstanceInfo With {.InstanceName = "A", .InstanceId = "MSSQL.A", .TcpPort = "1433"}
        Dim b As New SqlNetworkSetupHelper.SqlInstanceInfo With {.InstanceName = "B", .InstanceId = "MSSQL.B", .TcpPort = "", .DynamicPorts = "1433, 1435"}
        ' For A, port 1435 clashes with B's dynamic list, so B is returned. For B, the same port
        ' is its own, so the result is Nothing.
        Assert.Same(b, SqlNetworkSetupHelper.FindPortConflict({a, b}, a, 1435))
        Assert.Null(SqlNetworkSetupHelper.FindPortConflict({a, b}, b, 1435))
        ' The commands for A on port 1500 must open that local port. With the browser off, no line
        ' may mention 1434, the port the SQL Server Browser listens on.
        Dim script = SqlNetworkSetupHelper.BuildCommands(a, New SqlNetworkSetupHelper.SqlNetworkOptions With {.Port = 1500, .EnableBrowser = False})
        Assert.Contains(script, Function(line) line.Contains("localport=1500"))
        Assert.DoesNotContain(script, Function(line) line.Contains("1434"))
    End Sub

    ' The next numeric code is one more than the highest all-digit code of any given column.
    <Fact>
    Public Sub NextNumericCodeSkipsCodesWithLetters()
        Using cn As New SqlConnection(_fx.Cs)
            cn.Open()
            ' Code holds CASH, 7 and 0012, and SearchCode holds 40. Letters and NULLs do not
            ' count.
            Using cmd As New SqlCommand("CREATE TABLE dbo.CodeProbe (Code NVARCHAR(20) NULL, SearchCode NVARCHAR(20) NULL); INSERT INTO dbo.CodeProbe VALUES (N'CASH', NULL), (N'7', N'40'), (N'0012', NULL)", cn)
                cmd.ExecuteNonQuery()
            End Using
            ' Across both columns the highest all-digit value is 40, so the next code is 41.
            Assert.Equal("41", CodeNumberingHelper.NextNumericCode(cn, Nothing, "CodeProbe", "Code", "SearchCode"))
            ' In Code alone, 0012 reads as 12, which is higher than 7. CASH is skipped, so the
            ' next code is 13, without leading zeros.
            Assert.Equal("13", CodeNumberingHelper.NextNumericCode(cn, Nothing, "CodeProbe", "Code"))
        End Using
    End Sub
#End Region

    Private _menu As frmMainMenu
    ''' <summary>
    ''' Makes the main menu on first use, or again once it has been disposed. The user labels are
    ''' set to admin before it shows, and DoEvents lets it finish showing before a test clicks its
    ''' items.
    ''' </summary>
    Private Function MenuOf() As frmMainMenu
        If _menu Is Nothing OrElse _menu.IsDisposed Then
            _menu = New frmMainMenu()
            _menu.lblUser.Text = "admin"
            _menu.lblUserType.Text = "Admin"
            _menu.Show()
            Application.DoEvents()
        End If
        Return _menu
    End Function
End Class

''' <summary>
''' Test-only FTP server on loopback (passive mode, uploads kept in memory): the platform's server
''' for the Talabat stock file.
''' </summary>
Friend NotInheritable Class FtpServer
    Implements IDisposable

    ''' <summary>
    ''' Uploaded files keyed by full path, with their content decoded as UTF-8. They are written on
    ''' the server thread under a lock on the dictionary.
    ''' </summary>
    Public ReadOnly Files As New Dictionary(Of String, String)
    ''' <summary>
    ''' Set from the last USER and PASS pair, as user:password.
    ''' </summary>
    Public Login As String = ""
    ''' <summary>
    ''' Port 0 lets the system choose a free port, which Port reads after Start.
    ''' </summary>
    Private ReadOnly listener As New Sockets.TcpListener(IPAddress.Loopback, 0)

    ''' <summary>
    ''' Starts listening before the thread, so a client can connect as soon as the constructor
    ''' returns. As a background thread, it does not keep the process alive.
    ''' </summary>
    Public Sub New()
        listener.Start()
        Dim t As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Private Sub Serve()
        ' Dispose stops the listener, which makes the blocking accept throw. The empty Catch then
        ' ends the server thread.
        Try
            While True
                ' Serves one client session at a time, from greeting to QUIT or disconnect, before
                ' accepting the next.
                Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                    Dim reader As New StreamReader(stream, Text.Encoding.ASCII)
                    ' ASCII with CRLF line ends, as FTP's control channel uses. AutoFlush sends
                    ' each reply at once, so the client never waits on a buffered line.
                    Dim writer As New StreamWriter(stream, Text.Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
                    ' Per-session state: the passive data listener, the current folder starting at
                    ' the root, and the user named by USER.
                    Dim data As Sockets.TcpListener = Nothing, folder = "/", user = ""
                    writer.WriteLine("220 ready")
                    Do
                        Dim line = reader.ReadLine()
                        If line Is Nothing Then Exit Do
                        ' The verb is the text before the first space, in upper case. The argument
                        ' is everything after that space, or empty when there is none.
                        Dim verb = line.Split(" "c)(0).ToUpperInvariant(), arg = If(line.Contains(" "), line.Substring(line.IndexOf(" "c) + 1), "")
                        Select Case verb
                            Case "USER" : user = arg : writer.WriteLine("331 password")
                            Case "PASS" : Login = user & ":" & arg : writer.WriteLine("230 in")
                            Case "PWD" : writer.WriteLine("257 """ & folder & """")
                            ' An absolute path replaces the folder, and a relative one is
                            ' appended. From the root, assortment becomes /assortment.
                            Case "CWD" : folder = If(arg.StartsWith("/"), arg, folder.TrimEnd("/"c) & "/" & arg) : writer.WriteLine("250 ok")
                            Case "PASV"
                                ' Each PASV opens a new data listener on a free loopback port for
                                ' the next transfer.
                                data = New Sockets.TcpListener(IPAddress.Loopback, 0)
                                data.Start()
                                Dim p = CType(data.LocalEndpoint, IPEndPoint).Port
                                ' The port is sent as two bytes, high then low. Port 50000 gives
                                ' 195 and 80, since 195 times 256 is 49920 and 80 makes up the
                                ' rest.
                                writer.WriteLine("227 Entering Passive Mode (127,0,0,1," & (p \ 256) & "," & (p Mod 256) & ")")
                            ' STOR takes the data listener from an earlier PASV in the same
                            ' session. It reads until the client closes the data connection, then
                            ' stops that listener.
                            Case "STOR"
                                writer.WriteLine("150 go")
                                Using conn = data.AcceptTcpClient(), content As New MemoryStream()
                                    conn.GetStream().CopyTo(content)
                                    ' The stored name is resolved like CWD. A relative active.csv
                                    ' under /assortment is kept as /assortment/active.csv, which
                                    ' is the path the Talabat test looks for.
                                    Dim name = If(arg.StartsWith("/"), arg, folder.TrimEnd("/"c) & "/" & arg)
                                    SyncLock Files
                                        Files(name) = Text.Encoding.UTF8.GetString(content.ToArray())
                                    End SyncLock
                                End Using
                                data.Stop()
                                writer.WriteLine("226 stored")
                            Case "QUIT" : writer.WriteLine("221 bye") : Exit Do
                            ' Any other command, such as a transfer type, is answered with 200 so
                            ' the client carries on.
                            Case Else : writer.WriteLine("200 ok")
                        End Select
                    Loop
                End Using
            End While
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Stopping the listener ends the server thread by making its accept call throw.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
    End Sub
End Class

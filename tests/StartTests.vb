Imports System.Data.SqlClient
Imports System.IO
Imports Sales_and_Inventory_System
Imports WeifenLuo.WinFormsUI.Docking

''' <summary>
''' The working database of a run here: INV_DB on the SQL Server stand-in, named in AppSettings.ini
''' beside the program and created by the program's first-run path.
''' </summary>
Public Class StartDatabase
    ''' <summary>
    ''' Passed as the second argument to EnsureInvDatabaseReady in the constructor, the only place
    ''' it can be set; the tests use it for direct SQL against the program's database.
    ''' </summary>
    Public ReadOnly ConnectionString As String

    Public Sub New()
        ' The server port comes from the environment, so each run reaches whichever SQL Server
        ' instance its environment names.
        Dim port As String = Environment.GetEnvironmentVariable("SQL_STANDIN_PORT")
        ' The setup connects through master so it can create INV_DB before that database exists;
        ' MultipleActiveResultSets lets one connection keep several readers open at once.
        Dim server As String = "Data Source=127.0.0.1," & port & ";Initial Catalog=master;User ID=sa;Password=standin;MultipleActiveResultSets=True"
        ' Written before the setup runs and before any test, so program code that reads its
        ' connection from AppSettings.ini (login, logging) reaches INV_DB. Only the catalog is
        ' swapped; the server, port and login stay the same.
        File.WriteAllText(Path.Combine(Application.StartupPath, "AppSettings.ini"),
                          "[Database]" & vbCrLf & "ConnectionString=" & server.Replace("Initial Catalog=master", "Initial Catalog=INV_DB") & vbCrLf)
        ' Whether the database was created or already existed, the fixture goes on the same way.
        Dim created As Boolean, errorMessage As String = ""
        ' A failed setup becomes an exception, so every test in the class fails with the setup's
        ' own message.
        If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, ConnectionString, created, errorMessage) Then
            Throw New InvalidOperationException(errorMessage)
        End If
    End Sub
End Class

''' <summary>Issue 4: the start, behind the licence — login, main menu, ModFunc.</summary>
Public Class StartTests
    Implements IClassFixture(Of StartDatabase)

    ''' <summary>
    ''' xUnit builds one StartDatabase for the whole class and passes that same instance to each
    ''' test, so rows one test writes, such as the inactive user or the log line, stay for the
    ''' others.
    ''' </summary>
    Private ReadOnly _db As StartDatabase

    Public Sub New(db As StartDatabase)
        _db = db
    End Sub

    <Fact>
    Public Sub AdminLogsInAndGetsTheMainMenu()
        ' Login returns True and, as a side effect, opens the main menu. The test then finds it
        ' with Single(), which fails if no menu or more than one is open, so every other test must
        ' close the menus it opens.
        Using login As New frmLogin()
            Assert.True(login.Login("admin", "admin"))
            Dim menu = Application.OpenForms.OfType(Of frmMainMenu)().Single()
            Try
                ' The login has to carry the identity everywhere it is read: the menu labels,
                ' FinanceRuntimeContext and a positive session employee id.
                Assert.Equal("admin", menu.lblUser.Text)
                Assert.Equal("Admin", menu.lblUserType.Text)
                Assert.Equal("admin", FinanceRuntimeContext.LoggedInUserId())
                Assert.True(ModCS.SessionEmployeeId > 0)
                Assert.True(menu.HasScreenPermission("item_movement"))
            Finally
                ' Closed in Finally so a failed assertion cannot leave a menu open for later
                ' Single() lookups.
                menu.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordAndInactiveUserAreRefused()
        ' CheckCredentials returns Nothing for a refused login; a wrong password for a real user
        ' must give that result.
        Assert.Null(frmLogin.CheckCredentials(_db.ConnectionString, "admin", "wrong"))
        Using cn As New SqlConnection(_db.ConnectionString)
            cn.Open()
            ' The password is stored through the program's own Encrypt, so the right password
            ' matches and only Active = 'No' is left to refuse the login.
            Using cmd As New SqlCommand("INSERT INTO dbo.Registration(UserID,UserType,Password,Name,ContactNo,EmailID,JoiningDate,Active) VALUES (N'left',N'Cashier',@P,N'موظف سابق',N'-',N'',GETDATE(),N'No')", cn)
                cmd.Parameters.AddWithValue("@P", ModFunc.Encrypt("secret"))
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Assert.Null(frmLogin.CheckCredentials(_db.ConnectionString, "left", "secret"))
    End Sub

    <Fact>
    Public Sub EncryptIsStableAndDecryptReversesIt()
        ' Encrypt has to be deterministic (same input, same output) and must not return its input.
        ' Decrypt has to reverse it, and text that never came from Encrypt makes it throw;
        ' ThrowsAny accepts any exception type.
        Dim stored As String = ModFunc.Encrypt("كلمة سر 1")
        Assert.Equal(stored, ModFunc.Encrypt("كلمة سر 1"))
        Assert.NotEqual("كلمة سر 1", stored)
        Assert.Equal("كلمة سر 1", ModFunc.Decrypt(stored))
        Assert.ThrowsAny(Of Exception)(Function() ModFunc.Decrypt("not a password"))
    End Sub

    <Fact>
    Public Sub LogFuncWritesTheOperationLog()
        ' The user id has padding while the query looks for 'admin' exactly, so LogFunc has to
        ' trim it. Exactly one row is expected, so this operation text must be logged nowhere else
        ' in the database.
        ModFunc.LogFunc(" admin ", "start test operation")
        Using cn As New SqlConnection(_db.ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.Logs WHERE UserID=N'admin' AND Operation=N'start test operation'", cn)
                Assert.Equal(1, CInt(cmd.ExecuteScalar()))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RuntimeSchemaWarmUpAddsTheSalesAndPurchaseColumns()
        ' The warm-ups are shared methods that add runtime columns. COL_LENGTH is NULL for a
        ' missing column, so the CASE gives 1 only when both columns exist.
        frmPOS.WarmUpRuntimeSchema()
        frmPurchaseEntry.WarmUpRuntimeSchema()
        Assert.True(frmPOS.RuntimeSchemaReady)
        Assert.True(frmPurchaseEntry.RuntimeSchemaReady)
        Using cn As New SqlConnection(_db.ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.Invoice_Payment','PaymentReference') IS NOT NULL AND COL_LENGTH('dbo.Stock','PurchaseSaveState') IS NOT NULL THEN 1 ELSE 0 END", cn)
                Assert.Equal(1, CInt(cmd.ExecuteScalar()))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MainMenuDocksScreensInItsPanel()
        Using menu As New frmMainMenu()
            ' Shown first so the dock panel has a handle before the theme is applied and a screen
            ' is docked into it.
            menu.Show()
            Assert.True(DockingHelper.EnsureTheme(menu.DockPanel1))
            Dim screen As New DockContent With {.Text = "screen"}
            menu.ShowScreen(screen)
            ' Assert.Same checks that the screen landed in this menu's own panel, not an equal but
            ' different one.
            Assert.Same(menu.DockPanel1, screen.DockPanel)
            menu.Close()
        End Using
    End Sub

    <Fact>
    Public Sub LicenceRefusesWithoutItsServer()
        ' Points the licence client at a loopback address where no licence server answers. This
        ' setting is not restored afterwards; recovery, refresh and the expiry check must all come
        ' out refused or expired.
        LicenseService.SetLicenseServerUrlValue("https://127.0.0.1:9")
        Assert.False(LicenseService.TryRecoverFromServer(True))
        Assert.False(LicenseService.RefreshFromServer(0, False))
        Assert.True(LicenseService.IsExpired())
    End Sub
End Class

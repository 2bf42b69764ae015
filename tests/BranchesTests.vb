Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports Sales_and_Inventory_System

Public Class BranchFixture
    Implements IDisposable

    Public ReadOnly HqCs As String
    Public ReadOnly BranchCs As String
    Public ReadOnly BranchId As Integer
    Public ReadOnly BranchAddress As String
    Public ReadOnly HqAddress As String

    Public Sub New()
        Dim port = Environment.GetEnvironmentVariable("SQL_STANDIN_PORT")
        HqAddress = "127.0.0.1," & port
        BranchAddress = Environment.GetEnvironmentVariable("SQL_STANDIN_BRANCH_ADDRESS") & "," & port
        Dim server = "Data Source=" & HqAddress & ";User ID=sa;Password=x;"
        Dim created As Boolean, err = "", dbCs = ""
        Using answers As New MessageBoxAnswers()
            If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, dbCs, created, err, "BranchesTests") Then Throw New InvalidOperationException(err)
        End Using
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", dbCs)
        HqCs = ModCS.cs
        Dim pkg = "", bid = 0
        Dim ok = BranchDatabaseProvisionHelper.CreateBranchPackage(HqCs, "فرع المعادي", BranchAddress, HqAddress, Path.GetTempPath(), pkg, bid, err)
        If Not ok Then Throw New InvalidOperationException(err)
        BranchId = bid
        Using cn As New SqlConnection("Data Source=" & BranchAddress & ";Initial Catalog=master;User ID=sa;Password=x;")
            cn.Open()
            Using cmd As New SqlCommand("RESTORE DATABASE [BranchesTests] FROM DISK = @p WITH REPLACE", cn)
                cmd.Parameters.AddWithValue("@p", pkg)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        BranchCs = BranchSyncDispatcherHelper.BuildTargetConnectionString(HqCs, BranchAddress)
    End Sub

    ''' <summary>The program now works on the head office's database (True) or the branch's.</summary>
    Public Sub WorkOn(hq As Boolean)
        Dim b As New SqlConnectionStringBuilder(HqCs)
        If Not hq Then b.DataSource = BranchAddress
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", b.ConnectionString)
    End Sub

    Public Function Scalar(cs As String, sql As String, ParamArray args As Object()) As Object
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                For i = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i.ToString(), args(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        WorkOn(True)
    End Sub
End Class

Public Class BranchesTests
    Implements IClassFixture(Of BranchFixture)

    Private ReadOnly _fx As BranchFixture

    Public Sub New(fx As BranchFixture)
        _fx = fx
    End Sub

    Private Function OpenMenu(hq As Boolean) As frmMainMenu
        _fx.WorkOn(hq)
        Dim menu As New frmMainMenu()
        menu.lblUser.Text = "admin"
        menu.lblUserType.Text = "Admin"
        menu.Show()
        Application.DoEvents()
        Return menu
    End Function

    ' J-J06 and the dispatcher: cash sent at the head office reaches the branch, is received into
    ' the branch's safe there, and the receipt comes back and closes the transfer at the head office.
    <Fact>
    Public Sub CashTransferGoesToTheBranchAndComesBackReceived()
        _fx.Scalar(_fx.HqCs, "UPDATE dbo.FinanceAccount SET CurrentBalance=1000 WHERE AccountCode=N'SAFE-001'")
        Try
            Using answers As New MessageBoxAnswers()
                Dim menu = OpenMenu(True)
                Dim screen = StockFixture.Click(Of frmBranchCashTransfer)(menu, "BranchCashTransferMenuItem")
                Dim who = StockFixture.Field(Of Label)(screen, "lblWho")
                MessageBoxAnswers.Pump(Function() who.Text <> "")
                Dim source = StockFixture.Field(Of ComboBox)(screen, "cmbSource")
                source.SelectedValue = CInt(_fx.Scalar(_fx.HqCs, "SELECT AccountID FROM dbo.FinanceAccount WHERE AccountCode=N'SAFE-001'"))
                Dim dest = StockFixture.Field(Of ComboBox)(screen, "cmbDestination")
                dest.SelectedItem = dest.Items.Cast(Of BranchNodeInfo)().Single(Function(n) n.NodeID = _fx.BranchId)
                StockFixture.Field(Of TextBox)(screen, "txtAmount").Text = "250"
                StockFixture.Field(Of Button)(screen, "btnSend").PerformClick()
                Dim status = StockFixture.Field(Of Label)(screen, "lblStatus")
                MessageBoxAnswers.Pump(Function() status.Text.StartsWith("اتبعت"))
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
        Assert.Equal(750D, CDec(_fx.Scalar(_fx.HqCs, "SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountCode=N'SAFE-001'")))
        frmMainMenu.RunBranchSyncCycle(_fx.HqCs)
        frmMainMenu.RunBranchSyncCycle(_fx.BranchCs)
        Try
            Using answers As New MessageBoxAnswers()
                Dim menu = OpenMenu(False)
                Dim screen = StockFixture.Click(Of frmBranchCashTransfer)(menu, "BranchCashTransferMenuItem")
                Dim who = StockFixture.Field(Of Label)(screen, "lblWho")
                MessageBoxAnswers.Pump(Function() who.Text <> "")
                Dim grid = StockFixture.Field(Of DataGridView)(screen, "grid")
                grid.CurrentCell = grid.Rows(0).Cells("colNo")
                Dim into = StockFixture.Field(Of ComboBox)(screen, "cmbReceiveInto")
                into.SelectedValue = CInt(_fx.Scalar(_fx.BranchCs, "SELECT AccountID FROM dbo.FinanceAccount WHERE AccountCode=N'SAFE-001'"))
                Dim receive = StockFixture.Field(Of Button)(screen, "btnReceive")
                Assert.True(receive.Enabled)
                receive.PerformClick()
                Dim status = StockFixture.Field(Of Label)(screen, "lblStatus")
                MessageBoxAnswers.Pump(Function() status.Text.StartsWith("مفيش"))
            End Using
        Finally
            StockFixture.CloseAll()
        End Try
        Assert.Equal(250D, CDec(_fx.Scalar(_fx.BranchCs, "SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountCode=N'SAFE-001'")))
        frmMainMenu.RunBranchSyncCycle(_fx.BranchCs)
        frmMainMenu.RunBranchSyncCycle(_fx.HqCs)
        Assert.Equal("RECEIVED", CStr(_fx.Scalar(_fx.HqCs, "SELECT Status FROM dbo.BranchCashTransfer")))
        Assert.Equal(0D, CDec(_fx.Scalar(_fx.HqCs, "SELECT CurrentBalance FROM dbo.FinanceAccount WHERE AccountCode=N'SYS-BRANCH-TRANSIT'")))
    End Sub
End Class

Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports Sales_and_Inventory_System

' The overall profit report on the SQL Server stand-in: frmReport gives the
' report's tables the logon of the working connection before the viewer shows it. The Crystal
' stand-in reads no .rpt, so a test hands the report the tables its report file would hold.
Public Class ReportsOverallTests
    Implements IDisposable

    ''' <summary>
    ''' Read when the test object is built, before the constructor body repoints the setting, so
    ''' Dispose can restore the connection the program had before this test.
    ''' </summary>
    Private ReadOnly _savedConnection As String = AppRuntimeSettings.GetSettingValue("Database", "ConnectionString", "")
    Private ReadOnly _cs As String

    Public Sub New()
        Dim server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";User ID=sa;Password=x;"
        ' Both statements check for existence first. A database or table left by an earlier run is
        ' reused. xUnit builds a new instance for each test, so this runs before every test.
        Exec(server & "Initial Catalog=master", "IF DB_ID('ReportsOverallTests') IS NULL CREATE DATABASE ReportsOverallTests")
        _cs = server & "Initial Catalog=ReportsOverallTests"
        Exec(_cs, "IF OBJECT_ID('dbo.InvoiceInfo') IS NULL CREATE TABLE dbo.InvoiceInfo (Inv_ID INT PRIMARY KEY, GrandTotal DECIMAL(18,2) NOT NULL)")
        ' Points the program's working connection at the test database; the report tests below
        ' expect ModCS.cs and frmReport to pick it up from here.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", _cs)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", _savedConnection)
    End Sub

    Private Shared Sub Exec(cs As String, sql As String)
        TestSql.Exec(cs, sql)
    End Sub

    ''' <summary>
    ''' Gives a table a preset location and server, like a report file saved against some other
    ''' server or database. The empty default leaves the server name blank.
    ''' </summary>
    Private Shared Function NewTable(location As String, Optional serverName As String = "") As Table
        Dim table As New Table() With {.Location = location}
        table.LogOnInfo.ConnectionInfo.ServerName = serverName
        Return table
    End Function

    <Fact>
    Public Sub ProfitsMenuItemShowsTheOverallReportInTheViewer()
        Using menu As New frmMainMenu()
            menu.lblUser.Text = "admin"
            menu.lblUserType.Text = "Admin"
            menu.الارباحToolStripMenuItem.PerformClick()
            ' Single fails the test unless exactly one frmReport is open, so a click that opened
            ' two viewers fails as surely as one that opened none.
            Dim viewer = Application.OpenForms.OfType(Of frmReport)().Single()
            Assert.True(viewer.Visible)
            Assert.IsType(Of rptOverall)(viewer.CrystalReportViewer1.ReportSource)
            viewer.Close()
        End Using
    End Sub

    <Fact>
    Public Sub EveryTableAndSubreportTableGetsTheWorkingLogonAndReadsTheDatabase()
        ' Clears and reseeds the table so the expected sum is 120.50 + 79.50 = 200, whatever an
        ' earlier test wrote.
        Exec(_cs, "DELETE FROM dbo.InvoiceInfo; INSERT INTO dbo.InvoiceInfo (Inv_ID, GrandTotal) VALUES (1, 120.50), (2, 79.50)")
        Dim report As New rptOverall()
        ' The main table names another database, an owner, brackets and another server. The
        ' subreport's table has only a bracketed name. Both are expected to end as the plain
        ' InvoiceInfo on the working logon.
        Dim sales = NewTable("OldShop.dbo.[InvoiceInfo]", "OLDSERVER")
        report.Database.Tables.Add(sales)
        Dim servicesReport As New ReportDocument()
        Dim services = NewTable("[InvoiceInfo]")
        servicesReport.Database.Tables.Add(services)
        report.Subreports.Add(servicesReport)

        ' Showing the form is what rewrites the logons. The tables are checked after the form is
        ' disposed, so the changes must live on the Table objects themselves.
        Using form As New frmReport()
            form.CrystalReportViewer1.ReportSource = report
            form.Show()
        End Using

        Dim working As New SqlConnectionStringBuilder(ModCS.cs)
        For Each table In {sales, services}
            Dim logon = table.LogOnInfo.ConnectionInfo
            Assert.Equal(working.DataSource, logon.ServerName)
            Assert.Equal("ReportsOverallTests", logon.DatabaseName)
            Assert.Equal("sa", logon.UserID)
            ' For example "OldShop.dbo.[InvoiceInfo]" is expected to lose its catalog, owner and
            ' brackets, and so is "[InvoiceInfo]".
            Assert.Equal("InvoiceInfo", table.Location)
            ' The logon the report now holds reaches the table it names.
            Dim builder As New SqlConnectionStringBuilder() With {
                .DataSource = logon.ServerName, .InitialCatalog = logon.DatabaseName, .UserID = logon.UserID, .Password = logon.Password}
            ' The query uses only the logon values the report now holds. A wrong server, database,
            ' user or password makes the open or the sum of 200 fail.
            Using cn As New SqlConnection(builder.ConnectionString), cmd As New SqlCommand("SELECT SUM(GrandTotal) FROM " & table.Location, cn)
                cn.Open()
                Assert.Equal(200D, CDec(cmd.ExecuteScalar()))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub DataSetTablesKeepTheirOwnLogonAndLocation()
        Dim report As New rptOverall()
        ' A table whose server name is a dataset schema path is expected to pass through
        ' PrepareReportDocument unchanged: the same server, no database and the same location.
        Dim local = NewTable("SD_Main", "C:\Reports\DataSet1.xsd")
        report.Database.Tables.Add(local)
        frmReport.PrepareReportDocument(report)
        Assert.Equal("C:\Reports\DataSet1.xsd", local.LogOnInfo.ConnectionInfo.ServerName)
        Assert.Equal("", local.LogOnInfo.ConnectionInfo.DatabaseName)
        Assert.Equal("SD_Main", local.Location)
    End Sub

    <Fact>
    Public Sub IntegratedSecuritySendsNoUserNameOrPassword()
        ' This connection string carries Integrated Security together with a user and password.
        ' The expected logon is integrated, with an empty user and password, so the given
        ' credentials are dropped.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", "Data Source=127.0.0.1;Initial Catalog=ReportsOverallTests;Integrated Security=True;User ID=sa;Password=x")
        Dim report As New rptOverall()
        Dim table = NewTable("dbo.InvoiceInfo")
        report.Database.Tables.Add(table)
        frmReport.PrepareReportDocument(report)
        Dim logon = table.LogOnInfo.ConnectionInfo
        Assert.True(logon.IntegratedSecurity)
        Assert.Equal("ReportsOverallTests", logon.DatabaseName)
        Assert.Equal("", logon.UserID)
        Assert.Equal("", logon.Password)
    End Sub

    <Fact>
    Public Sub WithNoWorkingConnectionTablesKeepTheLogonStoredInTheReport()
        ' The legacy DBConnectionString setting is saved as well, because ModCS.cs is expected to
        ' be empty only when both it and the Database setting are blank.
        Dim savedLegacy = Sales_and_Inventory_System.My.MySettingsProperty.Settings.DBConnectionString
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", "")
        Sales_and_Inventory_System.My.MySettingsProperty.Settings.DBConnectionString = ""
        Try
            Assert.Equal("", ModCS.cs)
            Dim report As New rptOverall()
            Dim table = NewTable("Shop.dbo.[InvoiceInfo]", "REPORTSERVER")
            report.Database.Tables.Add(table)
            ' With no working connection, PrepareReportDocument is expected to leave the stored
            ' server and the fully qualified location as the report saved them.
            frmReport.PrepareReportDocument(report)
            Assert.Equal("REPORTSERVER", table.LogOnInfo.ConnectionInfo.ServerName)
            Assert.Equal("Shop.dbo.[InvoiceInfo]", table.Location)
        Finally
            ' Restores the legacy setting even when an assertion fails. The Database setting is
            ' put back by Dispose.
            Sales_and_Inventory_System.My.MySettingsProperty.Settings.DBConnectionString = savedLegacy
        End Try
    End Sub
End Class

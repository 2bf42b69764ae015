Imports System.Data.SqlClient
Imports System.Reflection
Imports Sales_and_Inventory_System

''' <summary>
''' Issue 3: the program's first run on the SQL Server stand-in, behind the licence — the database
''' is created from nothing, upgraded, seeded and given every startup schema step.
''' </summary>
Public Class FirstRunTests

    <Fact>
    Public Sub FirstRunCreatesTheDatabaseAndPreparesEverySchemaStep()
        Dim server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";Initial Catalog=master;User ID=sa;Password=x"
        Dim cs = "", created As Boolean, err = ""
        Using New MessageBoxAnswers()
            Assert.True(InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, cs, created, err, "FirstRunTests"), err)
            Assert.True(created)
            ' The login has saved the working connection before it prepares the database.
            AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", cs)
            ' The startup preparation after the licence check, as PrepareStartup runs it when the
            ' schema stamp is not current.
            Dim prepare = GetType(StartupPreparation).GetMethod("RunFullSchemaPreparation", BindingFlags.NonPublic Or BindingFlags.Static)
            Dim steps As New List(Of Integer)()
            Dim report As Action(Of String, Integer) = Sub(text, percent) steps.Add(percent)
            Assert.True(CBool(prepare.Invoke(Nothing, New Object() {Nothing, cs, report})))
            Assert.Equal({35, 45, 55, 70, 80}, steps.ToArray())
        End Using
        ' The stamp is written only when every schema step succeeded.
        Assert.True(StartupSchemaStamp.IsStartupStampCurrent(cs))
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand("SELECT Password FROM dbo.Registration WHERE UserID=N'admin'", cn)
                Assert.Equal(ModFunc.Encrypt("admin"), CStr(cmd.ExecuteScalar()))
            End Using
            Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.Warehouses", cn)
                Assert.True(CInt(cmd.ExecuteScalar()) > 0)
            End Using
        End Using
    End Sub

End Class

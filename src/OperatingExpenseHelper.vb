' Keeps a database list of operating-expense items. It creates and seeds the table on first use,
' reads the items sorted by name, and adds or renames items. Both the read and the save run the
' schema check first, so either one works on a database that does not have the table yet. Names
' are trimmed and must be unique. The code checks this before writing, and the table's UNIQUE
' constraint enforces it as well.
Option Strict On

Imports System.Data
Imports System.Data.SqlClient

Public Module OperatingExpenseHelper

    ''' <summary>
    ''' Creates the list of "بند الصرف" items (the target of an operating-expense disbursement)
    ''' with default items when it does not exist yet.
    ''' </summary>
    Public Sub EnsureOperatingExpenseSchema(connectionString As String)
        ' Opens its own short connection. The IF OBJECT_ID guard makes the batch do nothing once
        ' the table exists, so it can run before every read or save. The default items are
        ' inserted only in the same run that creates the table.
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
IF OBJECT_ID(N'dbo.OperatingExpense', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.OperatingExpense (
        ExpenseID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        ExpenseName NVARCHAR(150) NOT NULL UNIQUE
    );
    INSERT INTO dbo.OperatingExpense(ExpenseName) VALUES
        (N'كهرباء'), (N'مياه'), (N'إيجار'), (N'تليفون وإنترنت'),
        (N'مرتبات الموظفين'), (N'إصلاح وصيانة'), (N'أدوات مكتبية'),
        (N'مواد نظافة'), (N'شحن بضاعة'), (N'دعاية وإعلان'), (N'مصروفات نثرية');
END", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function GetOperatingExpenses(connectionString As String) As DataTable
        EnsureOperatingExpenseSchema(connectionString)
        Dim dt As New DataTable()
        ' The adapter opens and closes a connection from the string itself. Rows come back ordered
        ' by name under the database collation.
        Using da As New SqlDataAdapter("SELECT ExpenseID, ExpenseName FROM dbo.OperatingExpense ORDER BY ExpenseName", connectionString)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Adds an item when expenseId is 0, else renames the item. Movements already saved keep the
    ''' name they were recorded with.
    ''' </summary>
    Public Sub SaveOperatingExpense(connectionString As String, expenseId As Integer, expenseName As String)
        ' Nothing becomes an empty string and is then trimmed, so Nothing, "" and "   " all fail
        ' here before any database work.
        Dim name As String = If(expenseName, "").Trim()
        If name = "" Then Throw New InvalidOperationException("اكتب اسم المصروف.")

        EnsureOperatingExpenseSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Excluding the item's own ID lets a rename keep the same name. For an insert the ID
            ' is 0, which no IDENTITY(1,1) row has, so every row is compared.
            Using dup As New SqlCommand("SELECT COUNT(*) FROM dbo.OperatingExpense WHERE ExpenseName = @Name AND ExpenseID <> @ID", cn)
                dup.Parameters.AddWithValue("@Name", name)
                dup.Parameters.AddWithValue("@ID", expenseId)
                If Convert.ToInt32(dup.ExecuteScalar()) > 0 Then Throw New InvalidOperationException("يوجد بند مصروف بنفس الاسم.")
            End Using

            Dim sql As String = If(expenseId = 0,
                "INSERT INTO dbo.OperatingExpense(ExpenseName) VALUES (@Name)",
                "UPDATE dbo.OperatingExpense SET ExpenseName = @Name WHERE ExpenseID = @ID")
            Using cmd As New SqlCommand(sql, cn)
                cmd.Parameters.AddWithValue("@Name", name)
                cmd.Parameters.AddWithValue("@ID", expenseId)
                ' An INSERT always affects one row, so zero rows can only mean an UPDATE whose ID
                ' matched no row.
                If cmd.ExecuteNonQuery() = 0 Then Throw New InvalidOperationException("بند المصروف غير موجود.")
            End Using
        End Using
    End Sub

End Module

' Manages an optional fixed commission per salesman: it adds the column if absent, reads a
' salesman's value, and lets a set amount replace the percentage-of-sales commission.
Imports System.Data.SqlClient

Public Module SalesmanCommissionHelper
    Public Sub EnsureSalesmanCommissionSchema(connection As SqlConnection)
        ' COL_LENGTH is NULL when the column is missing, so this can run repeatedly without error.
        Using cmd As New SqlCommand("IF COL_LENGTH('dbo.Salesman','FixedCommission') IS NULL ALTER TABLE dbo.Salesman ADD FixedCommission decimal(18,4) NULL;", connection)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function ReadSalesmanFixedCommission(connection As SqlConnection, salesmanId As Integer) As Decimal?
        Using checkCmd As New SqlCommand("SELECT COL_LENGTH('dbo.Salesman','FixedCommission')", connection)
            ' Selecting a column that does not exist would fail, so a missing column means no
            ' fixed amount.
            If IsDBNull(checkCmd.ExecuteScalar()) Then Return Nothing
        End Using

        Using cmd As New SqlCommand("SELECT FixedCommission FROM dbo.Salesman WHERE SM_ID=@id", connection)
            cmd.Parameters.AddWithValue("@id", salesmanId)
            Dim value = cmd.ExecuteScalar()
            ' No matching salesman and a NULL value both mean no fixed commission.
            If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            Return Convert.ToDecimal(value)
        End Using
    End Function

    Public Function CalculateSalesmanCommission(salesTotal As Decimal, percentage As Decimal, fixedAmount As Decimal?) As Decimal
        If fixedAmount.HasValue Then
            Return fixedAmount.Value
        End If
        ' The percentage is a whole-number percent, so 2000 sales at 5 gives 100.
        Return (salesTotal * percentage) / 100D
    End Function
End Module

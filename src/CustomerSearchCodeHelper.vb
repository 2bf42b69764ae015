Imports System.Data.SqlClient

Public Module CustomerSearchCodeHelper
    ''' <summary>
    ''' Adds Customer.CustomerSearchCode, an optional short code to find a customer by. A code,
    ''' when given, belongs to one customer only; customers without one are not constrained.
    ''' </summary>
    Public Function EnsureCustomerSearchCodeSchema(ByVal connectionString As String) As Boolean
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                For Each statement As String In {
                    "IF COL_LENGTH('dbo.Customer', 'CustomerSearchCode') IS NULL ALTER TABLE dbo.Customer ADD CustomerSearchCode NVARCHAR(50) NULL;",
                    "IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE name=N'UX_Customer_CustomerSearchCode' AND object_id=OBJECT_ID(N'dbo.Customer')) CREATE UNIQUE INDEX UX_Customer_CustomerSearchCode ON dbo.Customer(CustomerSearchCode) WHERE CustomerSearchCode IS NOT NULL;"}
                    Using cmd As New SqlCommand(statement, cn)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز كود البحث للعملاء." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
End Module

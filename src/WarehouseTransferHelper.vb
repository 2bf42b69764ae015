''' <summary>
''' Prepares and numbers warehouse transfers in a SQL Server database. One method creates a header
''' table and a detail table that references it by TransferID, if they do not exist yet. The other
''' two methods produce the next "TRF-" number from the highest numeric TransferNo already stored.
''' The connection-string overload opens its own connection and calls the connection/transaction
''' overload with no transaction.
''' </summary>
Public Module WarehouseTransferHelper
    Public Function EnsureWarehouseTransferSchema(connectionString As String) As Boolean
        Try
            Using cn As New Data.SqlClient.SqlConnection(connectionString)
                cn.Open()

                ' Each CREATE runs only when no table of that name is listed in sys.tables, so the
                ' script can run again on every start. The unique index on TransferNo rejects a
                ' duplicate number at insert time.
                Dim sql As String =
                    "IF NOT EXISTS (SELECT 1 FROM sys.tables WHERE name = 'WarehouseTransfer') " &
                    "BEGIN " &
                    "CREATE TABLE dbo.WarehouseTransfer ( " &
                    " TransferID INT IDENTITY(1,1) NOT NULL PRIMARY KEY, " &
                    " TransferNo NVARCHAR(50) NOT NULL, " &
                    " TransferDate DATETIME NOT NULL, " &
                    " FromWarehouseID INT NOT NULL, " &
                    " FromWarehouseName NVARCHAR(100) NOT NULL, " &
                    " ToWarehouseID INT NOT NULL, " &
                    " ToWarehouseName NVARCHAR(100) NOT NULL, " &
                    " Remarks NVARCHAR(500) NULL, " &
                    " ItemsCount INT NOT NULL CONSTRAINT DF_WarehouseTransfer_ItemsCount DEFAULT(0), " &
                    " CreatedBy NVARCHAR(50) NULL, " &
                    " CreatedAt DATETIME NOT NULL CONSTRAINT DF_WarehouseTransfer_CreatedAt DEFAULT(GETDATE()) " &
                    "); " &
                    "CREATE UNIQUE INDEX UX_WarehouseTransfer_TransferNo ON dbo.WarehouseTransfer(TransferNo); " &
                    "END; " &
                    "IF NOT EXISTS (SELECT 1 FROM sys.tables WHERE name = 'WarehouseTransferDetails') " &
                    "BEGIN " &
                    "CREATE TABLE dbo.WarehouseTransferDetails ( " &
                    " DetailID INT IDENTITY(1,1) NOT NULL PRIMARY KEY, " &
                    " TransferID INT NOT NULL FOREIGN KEY REFERENCES dbo.WarehouseTransfer(TransferID), " &
                    " ProductID INT NOT NULL, " &
                    " ProductCode NVARCHAR(50) NULL, " &
                    " ProductName NVARCHAR(150) NULL, " &
                    " Barcode NVARCHAR(100) NULL, " &
                    " ExpiryDate DATE NULL, " &
                    " UnitName NVARCHAR(50) NULL, " &
                    " UnitLevel INT NULL, " &
                    " UnitFactor DECIMAL(18,4) NOT NULL CONSTRAINT DF_WarehouseTransferDetails_UnitFactor DEFAULT(1), " &
                    " Qty DECIMAL(18,4) NOT NULL, " &
                    " BaseQty DECIMAL(18,4) NOT NULL " &
                    "); " &
                    "CREATE INDEX IX_WarehouseTransferDetails_TransferID ON dbo.WarehouseTransferDetails(TransferID); " &
                    "END"

                Using cmd As New Data.SqlClient.SqlCommand(sql, cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز جداول التحويل المخزني." & vbCrLf & ex.Message, "التحويل المخزني",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Public Function GetNextWarehouseTransferNumber(connectionString As String) As String
        Try
            Using cn As New Data.SqlClient.SqlConnection(connectionString)
                cn.Open()
                ' Passing Nothing leaves the query without a lock hint.
                Return GetNextWarehouseTransferNumber(cn, Nothing)
            End Using
        Catch
            ' On any failure this returns a timestamp number such as "TRF-" plus yyyyMMddHHmmss
            ' instead of a sequential one.
            Return "TRF-" & DateTime.Now.ToString("yyyyMMddHHmmss")
        End Try
    End Function

    Public Function GetNextWarehouseTransferNumber(connection As Data.SqlClient.SqlConnection,
                                                   transaction As Data.SqlClient.SqlTransaction) As String
        ' Inside a transaction, TABLOCKX with HOLDLOCK keeps an exclusive table lock until commit
        ' or rollback. Two concurrent saves therefore cannot read the same maximum.
        Dim lockHint As String = If(transaction Is Nothing, "", " WITH (TABLOCKX, HOLDLOCK)")
        ' Only suffixes of 1 to 18 digits count, which keeps CONVERT within BIGINT. For example,
        ' TRF-000041 and TRF-AB give 41 and 0, so the result is 42. An empty table gives
        ' ISNULL(NULL, 0) + 1 = 1.
        Dim sql As String =
            "SELECT ISNULL(MAX(CASE " &
            "WHEN TransferNo LIKE 'TRF-%' " &
            "AND LEN(SUBSTRING(TransferNo, 5, 50)) BETWEEN 1 AND 18 " &
            "AND SUBSTRING(TransferNo, 5, 50) NOT LIKE '%[^0-9]%' " &
            "THEN CONVERT(BIGINT, SUBSTRING(TransferNo, 5, 50)) " &
            "ELSE 0 END), 0) + 1 FROM dbo.WarehouseTransfer" & lockHint

        Using cmd As New Data.SqlClient.SqlCommand(sql, connection, transaction)
            Dim nextNum As Int64 = Convert.ToInt64(cmd.ExecuteScalar())
            ' Pads to at least six digits, so 42 becomes TRF-000042 while 1234567 stays
            ' TRF-1234567.
            Return "TRF-" & nextNum.ToString("000000", Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function
End Module

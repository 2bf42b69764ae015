Imports System.Data.SqlClient

''' <summary>
''' Creates or upgrades the periodic stock count tables and the lookup indexes they rely on.
''' </summary>
Public Module PeriodicInventoryHelper

    ''' <summary>
    ''' The result is cached per key and connection string. Only success is cached, so a failed run
    ''' is retried on the next call.
    ''' </summary>
    Public Function EnsurePeriodicInventorySchema(connectionString As String) As Boolean
        ' The same literal key is passed to IsSchemaReady and MarkSchemaReady below, so both must
        ' stay identical; if they drift apart, success is never found in the cache and every call
        ' reruns the full batch against the server.
        If SchemaReadyCache.IsSchemaReady("PeriodicInventory", connectionString) Then Return True
        ' The core run opens its own connection and catches every exception itself, so this call
        ' does not throw; a bad connection string, an unreachable server or a failing SQL
        ' statement all come back here as False.
        Dim result = EnsurePeriodicInventorySchemaCore(connectionString)
        ' A False result is not recorded, so a caller that keeps calling after a failure reruns
        ' the batch each time, and each failed attempt shows the user another error box from the
        ' core run.
        If result Then SchemaReadyCache.MarkSchemaReady("PeriodicInventory", connectionString)
        ' True means the schema was found ready in the cache or the batch just ran to the end;
        ' False means the connection or some statement in the batch failed and the user has
        ' already been told.
        Return result
    End Function

    ''' <summary>
    ''' A single batch with no transaction. Every statement is guarded, so rerunning it is harmless.
    ''' After a mid-batch failure, the steps already done stay in place and are skipped on the next
    ''' attempt.
    ''' </summary>
    Private Function EnsurePeriodicInventorySchemaCore(connectionString As String) As Boolean
        ' The Try spans opening the connection and running the batch, so an open failure, a
        ' command timeout and a SQL error all go to the same Catch and give the same False result.
        Try
            ' The Using block disposes the connection as the exception unwinds, before the Catch
            ' body runs, so the connection is already closed while the modal error box is on
            ' screen.
            Using conn As New SqlConnection(connectionString)
                ' Opening comes before any SQL is sent, so if the server cannot be reached, no
                ' step of the batch is attempted and nothing on the server has changed.
                conn.Open()
                ' The header table is created before the details table because the details foreign
                ' key references it. The existence test matches the table name in any schema.
                Dim sql = "IF NOT EXISTS (SELECT 1 FROM sys.tables WHERE name = 'PeriodicInventoryHeader') BEGIN " &
                    "    CREATE TABLE dbo.PeriodicInventoryHeader ( " &
                    "        AuditID INT IDENTITY(1,1) NOT NULL PRIMARY KEY, " &
                    "        WarehouseID INT NULL, " &
                    "        WarehouseName NVARCHAR(100) NULL, " &
                    "        AuditDate DATETIME NOT NULL, " &
                    "        StatusID INT NOT NULL CONSTRAINT DF_PeriodicInventoryHeader_StatusID DEFAULT(0), " &
                    "        UserID NVARCHAR(50) NULL, " &
                    "        DeviceName NVARCHAR(128) NULL, " &
                    "        Notes NVARCHAR(500) NULL, " &
                    "        ReferenceNo NVARCHAR(100) NULL, " &
                    "        AppliedAt DATETIME NULL, " &
                    "        CreatedAt DATETIME NOT NULL CONSTRAINT DF_PeriodicInventoryHeader_CreatedAt DEFAULT(GETDATE()), " &
                    "        UpdatedAt DATETIME NULL " &
                    "    ) " &
                    "END; " &
                    "IF NOT EXISTS (SELECT 1 FROM sys.tables WHERE name = 'PeriodicInventoryDetails') BEGIN " &
                    "    CREATE TABLE dbo.PeriodicInventoryDetails ( " &
                    "        DetailID INT IDENTITY(1,1) NOT NULL PRIMARY KEY, " &
                    "        AuditID INT NOT NULL FOREIGN KEY REFERENCES dbo.PeriodicInventoryHeader(AuditID), " &
                    "        ProductID INT NOT NULL, " &
                    "        ProductCode NVARCHAR(100) NULL, " &
                    "        Barcode NVARCHAR(100) NULL, " &
                    "        ProductName NVARCHAR(200) NULL, " &
                    "        CategoryBefore NVARCHAR(100) NULL, " &
                    "        CategoryAfter NVARCHAR(100) NULL, " &
                    "        UnitLevel INT NULL, " &
                    "        UnitName NVARCHAR(50) NULL, " &
                    "        QtyBefore DECIMAL(18,4) NULL, " &
                    "        QtyAfter DECIMAL(18,4) NULL, " &
                    "        QtyBeforeBase DECIMAL(18,4) NULL, " &
                    "        QtyAfterBase DECIMAL(18,4) NULL, " &
                    "        DifferenceQty DECIMAL(18,4) NULL, " &
                    "        CurrentExpiry DATE NULL, " &
                    "        NewExpiry DATE NULL, " &
                    "        SellingPrice DECIMAL(18,4) NULL, " &
                    "        CreatedAt DATETIME NOT NULL CONSTRAINT DF_PeriodicInventoryDetails_CreatedAt DEFAULT(GETDATE()) " &
                    "    ) " &
                    "END; " &
                    "IF COL_LENGTH('dbo.PeriodicInventoryHeader', 'ReferenceNo') IS NULL " &
                    "    ALTER TABLE dbo.PeriodicInventoryHeader ADD ReferenceNo NVARCHAR(100) NULL; " &
                    "IF COL_LENGTH('dbo.PeriodicInventoryHeader', 'AppliedAt') IS NULL " &
                    "    ALTER TABLE dbo.PeriodicInventoryHeader ADD AppliedAt DATETIME NULL; " &
                    "IF COL_LENGTH('dbo.PeriodicInventoryHeader', 'UpdatedAt') IS NULL " &
                    "    ALTER TABLE dbo.PeriodicInventoryHeader ADD UpdatedAt DATETIME NULL; " &
                    "IF COL_LENGTH('dbo.PeriodicInventoryDetails', 'CategoryBefore') IS NULL " &
                    "    ALTER TABLE dbo.PeriodicInventoryDetails ADD CategoryBefore NVARCHAR(100) NULL; " &
                    "IF COL_LENGTH('dbo.PeriodicInventoryDetails', 'CategoryAfter') IS NULL " &
                    "    ALTER TABLE dbo.PeriodicInventoryDetails ADD CategoryAfter NVARCHAR(100) NULL; " &
                    "IF COL_LENGTH('dbo.PeriodicInventoryDetails', 'UnitLevel') IS NULL " &
                    "    ALTER TABLE dbo.PeriodicInventoryDetails ADD UnitLevel INT NULL; " &
                    "IF COL_LENGTH('dbo.PeriodicInventoryDetails', 'UnitName') IS NULL " &
                    "    ALTER TABLE dbo.PeriodicInventoryDetails ADD UnitName NVARCHAR(50) NULL; " &
                    "IF COL_LENGTH('dbo.PeriodicInventoryDetails', 'QtyBeforeBase') IS NULL " &
                    "    ALTER TABLE dbo.PeriodicInventoryDetails ADD QtyBeforeBase DECIMAL(18,4) NULL; " &
                    "IF COL_LENGTH('dbo.PeriodicInventoryDetails', 'QtyAfterBase') IS NULL " &
                    "    ALTER TABLE dbo.PeriodicInventoryDetails ADD QtyAfterBase DECIMAL(18,4) NULL; " &
                    "IF COL_LENGTH('dbo.PeriodicInventoryDetails', 'DifferenceQty') IS NULL " &
                    "    ALTER TABLE dbo.PeriodicInventoryDetails ADD DifferenceQty DECIMAL(18,4) NULL; " &
                    "IF COL_LENGTH('dbo.PeriodicInventoryDetails', 'SellingPrice') IS NULL " &
                    "    ALTER TABLE dbo.PeriodicInventoryDetails ADD SellingPrice DECIMAL(18,4) NULL; " &
                    "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_PeriodicInventoryDetails_AuditID' AND object_id = OBJECT_ID('dbo.PeriodicInventoryDetails')) " &
                    "    CREATE INDEX IX_PeriodicInventoryDetails_AuditID ON dbo.PeriodicInventoryDetails(AuditID); " &
                    "IF COL_LENGTH('dbo.Product', 'ProductCode') IS NOT NULL " &
                    "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_Product_ProductCode' AND object_id = OBJECT_ID('dbo.Product')) " &
                    "    CREATE INDEX IX_Product_ProductCode ON dbo.Product(ProductCode); " &
                    "IF COL_LENGTH('dbo.Product', 'Barcode') IS NOT NULL " &
                    "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_Product_Barcode' AND object_id = OBJECT_ID('dbo.Product')) " &
                    "    CREATE INDEX IX_Product_Barcode ON dbo.Product(Barcode) WHERE Barcode IS NOT NULL; " &
                    "IF COL_LENGTH('dbo.Product', 'ShortCode') IS NOT NULL " &
                    "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_Product_ShortCode' AND object_id = OBJECT_ID('dbo.Product')) " &
                    "    CREATE INDEX IX_Product_ShortCode ON dbo.Product(ShortCode) WHERE ShortCode IS NOT NULL; " &
                    "IF COL_LENGTH('dbo.StockMovement', 'Barcode') IS NOT NULL " &
                    "   AND COL_LENGTH('dbo.StockMovement', 'ProductID') IS NOT NULL " &
                    "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_StockMovement_Barcode_ProductID' AND object_id = OBJECT_ID('dbo.StockMovement')) " &
                    "    CREATE INDEX IX_StockMovement_Barcode_ProductID ON dbo.StockMovement(Barcode, ProductID) WHERE Barcode IS NOT NULL; " &
                    "IF COL_LENGTH('dbo.StockMovement', 'ProductID') IS NOT NULL " &
                    "   AND COL_LENGTH('dbo.StockMovement', 'WarehouseID') IS NOT NULL " &
                    "   AND COL_LENGTH('dbo.StockMovement', 'ExpiryDate') IS NOT NULL " &
                    "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_StockMovement_ProductWarehouseExpiry' AND object_id = OBJECT_ID('dbo.StockMovement')) " &
                    "    CREATE INDEX IX_StockMovement_ProductWarehouseExpiry ON dbo.StockMovement(ProductID, WarehouseID, ExpiryDate) INCLUDE (SignedQty);"
                ' No CommandTimeout is set here, so the SqlCommand default applies to the whole
                ' batch, including index builds.
                Using cmd As New SqlCommand(sql, conn)
                    ' On a fresh database the CREATE TABLE steps already include every column, so
                    ' each COL_LENGTH guard finds its column and skips its ALTER; on older tables
                    ' only the missing columns are added, all as NULL, so existing rows get NULL
                    ' there. The Product and StockMovement indexes are built only when their
                    ' columns exist; COL_LENGTH also yields NULL when the table itself is absent,
                    ' so those steps are skipped on a database without those tables. The row count
                    ' returned by ExecuteNonQuery is ignored.
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            ' This is the only path that returns True, reached only after the whole batch ran
            ' without an exception, and it is what lets the caller record the schema as ready.
            Return True
        Catch ex As Exception
            ' This shows its own message with no owner window, then returns False. Callers receive
            ' False after the user has already seen the error.
            MessageBox.Show("تعذر تجهيز جداول الجرد الدوري." & vbCrLf & ex.Message, "الجرد الدوري", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' No exception leaves this method, so a caller learns of the failure only from this
            ' False and must check the return value before it uses the periodic inventory tables.
            Return False
        End Try
    End Function

End Module

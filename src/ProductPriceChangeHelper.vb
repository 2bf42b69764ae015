' Records changes to a product's selling or cost price in a SQL Server log table, and creates or
' upgrades that table when needed. LogProductPriceChange is the entry point. It drops calls where
' neither price changed after rounding to four places, and opens its own connection when none is
' passed. It then runs the schema script, reads the product's current code and name, works out the
' acting employee's name and ID from Registration, and inserts one row. Each helper takes the
' caller's connection and optional transaction, so the log row joins the caller's unit of work.
' Inside a transaction, lookup and schema errors are raised to the caller rather than ignored.
Imports System.Data.SqlClient

Public Module ProductPriceChangeHelper
    ''' <summary>
    ''' These labels are meant to be passed as changeSource. They are stored trimmed in the
    ''' ChangeSource column, which is NVARCHAR(100).
    ''' </summary>
    Public Const ProductPriceChangeSourceProductCard As String = "كارت الصنف"
    Public Const ProductPriceChangeSourcePurchaseInvoice As String = "فاتورة شراء"
    Public Const ProductPriceChangeSourcePeriodicInventory As String = "جرد دوري"
    Public Const ProductPriceChangeSourceStockAdjustment As String = "تسوية كميات"
    ''' <summary>
    ''' The SQL in this module spells the table name out literally. Changing this constant alone
    ''' does not change the table the script creates or the insert writes to.
    ''' </summary>
    Public Const ProductPriceChangeLogTableName As String = "ProductPriceChangeLog"

    ''' <summary>
    ''' Opens a short-lived connection and runs the schema script with no transaction. It returns
    ''' False and puts the exception text in errorMessage when opening or running fails. On success
    ''' errorMessage is left untouched.
    ''' </summary>
    Public Function EnsureProductPriceChangeLogSchema(connectionString As String,
                                                      Optional ByRef errorMessage As String = Nothing) As Boolean
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' The inner overload catches its own errors, so the Catch below mainly sees
                ' failures from creating or opening the connection.
                Return EnsureProductPriceChangeLogSchema(connection, Nothing, errorMessage)
            End Using
        Catch ex As Exception
            errorMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs one idempotent batch. Every create, rename, add-column and index step is guarded by an
    ''' existence check, which is why LogProductPriceChange can call this before every insert. The
    ''' EmployeeID backfill is the only part that can still update rows on a repeated run.
    ''' </summary>
    Private Function EnsureProductPriceChangeLogSchema(connection As SqlConnection,
                                                       transaction As SqlTransaction,
                                                       Optional ByRef errorMessage As String = Nothing) As Boolean
        Try
            ' If only the table under the other name exists, sp_rename keeps its rows, and the
            ' column checks then add whatever it lacks. NOT NULL columns are added with defaults,
            ' so existing rows get 0 or the current date. The backfill runs through EXEC so that a
            ' column added in this batch, or a missing Registration table, does not fail
            ' compilation of the whole batch. Numeric UserIDs are copied first (" 17 " gives 17),
            ' so the Registration join only fills rows still NULL. Inside EXEC, '''' becomes the
            ' empty literal ''.
            Using command As New SqlCommand("
IF OBJECT_ID(N'dbo.ProductPriceChangeLog', N'U') IS NULL
BEGIN
    IF OBJECT_ID(N'dbo.[اصناف اتغيرت سعرها]', N'U') IS NOT NULL
    BEGIN
        EXEC sp_rename N'dbo.[اصناف اتغيرت سعرها]', N'ProductPriceChangeLog'
    END
    ELSE
    BEGIN
        CREATE TABLE dbo.ProductPriceChangeLog
        (
            ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
            ProductID INT NOT NULL,
            ProductCode NVARCHAR(100) NULL,
            ProductName NVARCHAR(255) NULL,
            SellingPriceBefore DECIMAL(18,4) NOT NULL CONSTRAINT DF_ProductPriceChangeLog_SellingPriceBefore DEFAULT(0),
            SellingPriceAfter DECIMAL(18,4) NOT NULL CONSTRAINT DF_ProductPriceChangeLog_SellingPriceAfter DEFAULT(0),
            CostPriceBefore DECIMAL(18,4) NOT NULL CONSTRAINT DF_ProductPriceChangeLog_CostPriceBefore DEFAULT(0),
            CostPriceAfter DECIMAL(18,4) NOT NULL CONSTRAINT DF_ProductPriceChangeLog_CostPriceAfter DEFAULT(0),
            ChangeDate DATETIME NOT NULL CONSTRAINT DF_ProductPriceChangeLog_ChangeDate DEFAULT(GETDATE()),
            WarehouseID INT NULL,
            WarehouseName NVARCHAR(100) NULL,
            UserID NVARCHAR(100) NULL,
            EmployeeID INT NULL,
            EmployeeName NVARCHAR(150) NULL,
            ChangeSource NVARCHAR(100) NULL,
            ReferenceNo NVARCHAR(100) NULL,
            DeviceName NVARCHAR(100) NULL,
            Reason NVARCHAR(500) NULL
        )
    END
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'ProductID') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD ProductID INT NOT NULL CONSTRAINT DF_ProductPriceChangeLog_ProductID DEFAULT(0)
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'ProductCode') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD ProductCode NVARCHAR(100) NULL
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'ProductName') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD ProductName NVARCHAR(255) NULL
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'SellingPriceBefore') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD SellingPriceBefore DECIMAL(18,4) NOT NULL CONSTRAINT DF_ProductPriceChangeLog_SellingPriceBefore_Added DEFAULT(0)
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'SellingPriceAfter') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD SellingPriceAfter DECIMAL(18,4) NOT NULL CONSTRAINT DF_ProductPriceChangeLog_SellingPriceAfter_Added DEFAULT(0)
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'CostPriceBefore') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD CostPriceBefore DECIMAL(18,4) NOT NULL CONSTRAINT DF_ProductPriceChangeLog_CostPriceBefore_Added DEFAULT(0)
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'CostPriceAfter') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD CostPriceAfter DECIMAL(18,4) NOT NULL CONSTRAINT DF_ProductPriceChangeLog_CostPriceAfter_Added DEFAULT(0)
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'ChangeDate') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD ChangeDate DATETIME NOT NULL CONSTRAINT DF_ProductPriceChangeLog_ChangeDate_Added DEFAULT(GETDATE())
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'WarehouseID') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD WarehouseID INT NULL
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'WarehouseName') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD WarehouseName NVARCHAR(100) NULL
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'UserID') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD UserID NVARCHAR(100) NULL
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'EmployeeID') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD EmployeeID INT NULL
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'EmployeeName') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD EmployeeName NVARCHAR(150) NULL
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'ChangeSource') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD ChangeSource NVARCHAR(100) NULL
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'ReferenceNo') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD ReferenceNo NVARCHAR(100) NULL
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'DeviceName') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD DeviceName NVARCHAR(100) NULL
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'Reason') IS NULL
BEGIN
    ALTER TABLE dbo.ProductPriceChangeLog ADD Reason NVARCHAR(500) NULL
END

IF COL_LENGTH(N'dbo.ProductPriceChangeLog', N'EmployeeID') IS NOT NULL
BEGIN
    EXEC(N'
UPDATE dbo.ProductPriceChangeLog
SET EmployeeID = TRY_CONVERT(INT, LTRIM(RTRIM(UserID)))
WHERE EmployeeID IS NULL
  AND TRY_CONVERT(INT, LTRIM(RTRIM(UserID))) IS NOT NULL')

    IF EXISTS
    (
        SELECT 1
        FROM INFORMATION_SCHEMA.COLUMNS
        WHERE TABLE_SCHEMA='dbo'
          AND TABLE_NAME='Registration'
          AND COLUMN_NAME='ID'
    )
    BEGIN
        EXEC(N'
UPDATE LogTable
SET LogTable.EmployeeID = TRY_CONVERT(INT, RegistrationTable.ID)
FROM dbo.ProductPriceChangeLog AS LogTable
INNER JOIN dbo.Registration AS RegistrationTable
    ON LTRIM(RTRIM(ISNULL(RegistrationTable.UserID, ''''))) = LTRIM(RTRIM(ISNULL(LogTable.UserID, '''')))
WHERE LogTable.EmployeeID IS NULL
  AND TRY_CONVERT(INT, RegistrationTable.ID) IS NOT NULL')
    END
END

IF NOT EXISTS
(
    SELECT *
    FROM sys.indexes
    WHERE name='IX_ProductPriceChangeLog_ChangeDate'
      AND object_id=OBJECT_ID('dbo.ProductPriceChangeLog')
)
BEGIN
    CREATE INDEX IX_ProductPriceChangeLog_ChangeDate
    ON ProductPriceChangeLog(ChangeDate DESC,ID DESC)
END

IF NOT EXISTS
(
    SELECT *
    FROM sys.indexes
    WHERE name='IX_ProductPriceChangeLog_ProductID'
      AND object_id=OBJECT_ID('dbo.ProductPriceChangeLog')
)
BEGIN
    CREATE INDEX IX_ProductPriceChangeLog_ProductID
    ON ProductPriceChangeLog(ProductID)
END
", connection, transaction)
                ' Runs on the caller's connection and transaction. If that transaction rolls back,
                ' the schema changes roll back with it.
                command.ExecuteNonQuery()
            End Using

            Return True
        Catch ex As Exception
            ' Errors are reported only through the return value and message. LogProductPriceChange
            ' decides whether to throw.
            errorMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Matches the DECIMAL(18,4) columns. Midpoints round away from zero, so 2.00005 becomes
    ''' 2.0001, where banker's rounding would give 2.0000.
    ''' </summary>
    Private Function NormalizePriceValue(value As Decimal) As Decimal
        Return Math.Round(value, 4, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Compares prices only at stored precision. For example, 10.00001 and 10.00004 both become
    ''' 10.0000, so they count as unchanged.
    ''' </summary>
    Private Function HasPriceDifference(beforeValue As Decimal, afterValue As Decimal) As Boolean
        Return NormalizePriceValue(beforeValue) <> NormalizePriceValue(afterValue)
    End Function

    ''' <summary>
    ''' Returns Nothing for a non-positive ID or when no Product row matches. Without a connection
    ''' it opens one and calls itself with it. Any transaction argument is then ignored, and the
    ''' connection is disposed once the snapshot is built.
    ''' </summary>
    Public Function GetProductPriceSnapshot(connectionString As String,
                                            productId As Integer,
                                            Optional connection As SqlConnection = Nothing,
                                            Optional transaction As SqlTransaction = Nothing) As ProductPriceSnapshotInfo
        If productId <= 0 Then Return Nothing

        If connection Is Nothing Then
            Using externalConnection As New SqlConnection(connectionString)
                externalConnection.Open()
                Return GetProductPriceSnapshot(connectionString, productId, externalConnection, Nothing)
            End Using
        End If

        ' The SQL trims text and replaces NULLs with '' or 0, so the IsDBNull checks below only
        ' guard against unexpected data.
        Using command As New SqlCommand("SELECT TOP 1
        PID,
        LTRIM(RTRIM(ISNULL(ProductCode, ''))),
        LTRIM(RTRIM(ISNULL(ProductName, ''))),
        ISNULL(SellingPrice, 0),
        ISNULL(CostPrice, 0)
 FROM dbo.Product
 WHERE PID=@PID", connection, transaction)
            command.Parameters.AddWithValue("@PID", productId)
            Using reader As SqlDataReader = command.ExecuteReader()
                If Not reader.Read() Then Return Nothing

                ' Numeric columns go through Val, which parses the text form of the value with '.'
                ' as the decimal separator and returns a Double, before CInt or CDec.
                Return New ProductPriceSnapshotInfo With {
                    .ProductId = CInt(Val(reader.GetValue(0))),
                    .ProductCode = If(reader.IsDBNull(1), "", reader.GetString(1).Trim()),
                    .ProductName = If(reader.IsDBNull(2), "", reader.GetString(2).Trim()),
                    .SellingPrice = CDec(Val(reader.GetValue(3))),
                    .CostPrice = CDec(Val(reader.GetValue(4)))
                }
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The explicit name wins when it is non-blank. Otherwise the trimmed userId is matched against
    ''' Registration.UserID. If no non-blank name is found, the userId text itself is returned, and
    ''' a blank userId gives "".
    ''' </summary>
    Private Function ResolveEmployeeName(connection As SqlConnection,
                                         transaction As SqlTransaction,
                                         userId As String,
                                         employeeName As String) As String
        employeeName = If(employeeName, "").Trim()
        If employeeName <> "" Then Return employeeName

        userId = If(userId, "").Trim()
        If userId = "" Then Return ""

        Try
            Using command As New SqlCommand("SELECT TOP 1 LTRIM(RTRIM(ISNULL(Name, ''))) FROM dbo.Registration WHERE LTRIM(RTRIM(ISNULL(UserID, '')))=@UserID", connection, transaction)
                command.Parameters.AddWithValue("@UserID", userId)
                Dim value As Object = command.ExecuteScalar()
                If value IsNot Nothing AndAlso Not DBNull.Value.Equals(value) Then
                    Dim resolvedName As String = value.ToString().Trim()
                    If resolvedName <> "" Then Return resolvedName
                End If
            End Using
        Catch ex As Exception
            ' Without a transaction, a failed lookup is ignored and the fallback applies. Inside
            ' one, the error is rethrown so the caller's transaction does not carry on unaware.
            If transaction IsNot Nothing Then Throw
        End Try

        Return userId
    End Function

    ''' <summary>
    ''' Resolves in this order: an explicit ID above 0, then Registration.ID for a matching UserID,
    ''' then userId itself when it parses as a positive integer, and otherwise Nothing. For example,
    ''' explicit 0 with userId "25" and no Registration match gives 25. This runs Registration
    ''' first, which is the reverse of the schema backfill.
    ''' </summary>
    Private Function ResolveEmployeeId(connection As SqlConnection,
                                       transaction As SqlTransaction,
                                       userId As String,
                                       explicitEmployeeId As Integer?) As Integer?
        If explicitEmployeeId.HasValue AndAlso explicitEmployeeId.Value > 0 Then
            Return explicitEmployeeId.Value
        End If

        userId = If(userId, "").Trim()
        If userId = "" Then Return Nothing

        Try
            Dim hasRegistrationId As Boolean = False
            ' Checks that the ID column exists before querying it. A query on a missing column
            ' would raise an error, and inside a transaction that error would be rethrown.
            Using command As New SqlCommand("SELECT COUNT(*)
 FROM INFORMATION_SCHEMA.COLUMNS
 WHERE TABLE_SCHEMA='dbo'
   AND TABLE_NAME='Registration'
   AND COLUMN_NAME='ID'", connection, transaction)
                hasRegistrationId = Convert.ToInt32(command.ExecuteScalar()) > 0
            End Using

            If hasRegistrationId Then
                ' TRY_CONVERT yields NULL for a non-integer ID. That skips the Return below and
                ' falls through to parsing userId.
                Using command As New SqlCommand("SELECT TOP 1 TRY_CONVERT(INT, ID)
 FROM dbo.Registration
 WHERE LTRIM(RTRIM(ISNULL(UserID, '')))=@UserID", connection, transaction)
                    command.Parameters.AddWithValue("@UserID", userId)
                    Dim value As Object = command.ExecuteScalar()
                    If value IsNot Nothing AndAlso Not DBNull.Value.Equals(value) Then
                        Return Convert.ToInt32(value)
                    End If
                End Using
            End If
        Catch ex As Exception
            ' Same rule as in ResolveEmployeeName: swallowed outside a transaction, rethrown
            ' inside one.
            If transaction IsNot Nothing Then Throw
        End Try

        Dim userIdAsEmployeeId As Integer
        If Integer.TryParse(userId, userIdAsEmployeeId) AndAlso userIdAsEmployeeId > 0 Then
            Return userIdAsEmployeeId
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Writes at most one row per call. Nothing is written when productId is not positive, when
    ''' neither price pair differs, when the schema step fails outside a transaction, or when the
    ''' product row is missing.
    ''' </summary>
    Public Sub LogProductPriceChange(connectionString As String,
                                     productId As Integer,
                                     changeSource As String,
                                     userId As String,
                                     sellingPriceBefore As Decimal,
                                     sellingPriceAfter As Decimal,
                                     costPriceBefore As Decimal,
                                     costPriceAfter As Decimal,
                                     Optional employeeName As String = "",
                                     Optional employeeId As Integer? = Nothing,
                                     Optional warehouseName As String = "",
                                     Optional warehouseId As Integer? = Nothing,
                                     Optional referenceNo As String = "",
                                     Optional connection As SqlConnection = Nothing,
                                     Optional transaction As SqlTransaction = Nothing,
                                     Optional changeDate As Date? = Nothing,
                                     Optional reason As String = "")
        If productId <= 0 Then Return
        ' A row is written if either pair differs. For example, selling 5→5 with cost 3.5→3.6 is
        ' logged, and both pairs are stored.
        If Not HasPriceDifference(sellingPriceBefore, sellingPriceAfter) AndAlso
           Not HasPriceDifference(costPriceBefore, costPriceAfter) Then Return

        ' Opens a connection for the duration of the call and repeats the call on it. Any
        ' transaction argument is dropped because it belongs to no connection here.
        If connection Is Nothing Then
            Using externalConnection As New SqlConnection(connectionString)
                externalConnection.Open()
                LogProductPriceChange(connectionString, productId, changeSource, userId, sellingPriceBefore, sellingPriceAfter,
                                      costPriceBefore, costPriceAfter, employeeName, employeeId, warehouseName, warehouseId,
                                      referenceNo, externalConnection, Nothing, changeDate, reason)
            End Using
            Return
        End If

        Dim schemaErrorMessage As String = ""
        ' Throws only inside a transaction and only with a non-empty message. In every other
        ' failure case the change goes unlogged without notice.
        If Not EnsureProductPriceChangeLogSchema(connection, transaction, schemaErrorMessage) Then
            If transaction IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(schemaErrorMessage) Then
                Throw New ApplicationException("تعذر تجهيز سجل تغير أسعار الأصناف: " & schemaErrorMessage)
            End If
            Return
        End If

        ' The snapshot supplies only code and name. The prices stored are the before and after
        ' arguments, not the product's current prices.
        Dim snapshot As ProductPriceSnapshotInfo = GetProductPriceSnapshot(connectionString, productId, connection, transaction)
        If snapshot Is Nothing Then Return

        Dim resolvedEmployeeName As String = ResolveEmployeeName(connection, transaction, userId, employeeName)
        Dim resolvedEmployeeId As Integer? = ResolveEmployeeId(connection, transaction, userId, employeeId)

        Using command As New SqlCommand("INSERT INTO dbo.ProductPriceChangeLog
(
    ProductID,
    ProductCode,
    ProductName,
    SellingPriceBefore,
    SellingPriceAfter,
    CostPriceBefore,
    CostPriceAfter,
    ChangeDate,
    WarehouseID,
    WarehouseName,
    UserID,
    EmployeeID,
    EmployeeName,
    ChangeSource,
    ReferenceNo,
    DeviceName,
    Reason
)
VALUES
(
    @ProductID,
    @ProductCode,
    @ProductName,
    @SellingPriceBefore,
    @SellingPriceAfter,
    @CostPriceBefore,
    @CostPriceAfter,
    @ChangeDate,
    @WarehouseID,
    @WarehouseName,
    @UserID,
    @EmployeeID,
    @EmployeeName,
    @ChangeSource,
    @ReferenceNo,
    @DeviceName,
    @Reason
)", connection, transaction)
            ' snapshot.ProductId equals productId, since the snapshot was read by that PID.
            command.Parameters.AddWithValue("@ProductID", snapshot.ProductId)
            ' Empty text is stored as NULL rather than ''. The same blank-to-NULL rule applies to
            ' the other text columns below.
            command.Parameters.AddWithValue("@ProductCode", If(snapshot.ProductCode = "", DBNull.Value, CObj(snapshot.ProductCode)))
            command.Parameters.AddWithValue("@ProductName", If(snapshot.ProductName = "", DBNull.Value, CObj(snapshot.ProductName)))
            command.Parameters.AddWithValue("@SellingPriceBefore", NormalizePriceValue(sellingPriceBefore))
            command.Parameters.AddWithValue("@SellingPriceAfter", NormalizePriceValue(sellingPriceAfter))
            command.Parameters.AddWithValue("@CostPriceBefore", NormalizePriceValue(costPriceBefore))
            command.Parameters.AddWithValue("@CostPriceAfter", NormalizePriceValue(costPriceAfter))
            ' Without an explicit date, the client clock is used rather than the column's
            ' GETDATE() default.
            command.Parameters.AddWithValue("@ChangeDate", If(changeDate.HasValue, CObj(changeDate.Value), CObj(DateTime.Now)))
            command.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue, CObj(warehouseId.Value), DBNull.Value))
            command.Parameters.AddWithValue("@WarehouseName", If(If(warehouseName, "").Trim() = "", DBNull.Value, CObj(warehouseName.Trim())))
            ' The trimmed raw userId is kept next to the resolved employee fields, so the original
            ' login text survives even when lookup fails.
            command.Parameters.AddWithValue("@UserID", If(If(userId, "").Trim() = "", DBNull.Value, CObj(userId.Trim())))
            command.Parameters.AddWithValue("@EmployeeID", If(resolvedEmployeeId.HasValue, CObj(resolvedEmployeeId.Value), DBNull.Value))
            ' This may simply repeat userId when no Registration name was found.
            command.Parameters.AddWithValue("@EmployeeName", If(resolvedEmployeeName = "", DBNull.Value, CObj(resolvedEmployeeName)))
            command.Parameters.AddWithValue("@ChangeSource", If(If(changeSource, "").Trim() = "", DBNull.Value, CObj(changeSource.Trim())))
            command.Parameters.AddWithValue("@ReferenceNo", If(If(referenceNo, "").Trim() = "", DBNull.Value, CObj(referenceNo.Trim())))
            ' Records the name of the machine running this process.
            command.Parameters.AddWithValue("@DeviceName", If(Environment.MachineName.Trim() = "", DBNull.Value, CObj(Environment.MachineName.Trim())))
            command.Parameters.AddWithValue("@Reason", If(If(reason, "").Trim() = "", DBNull.Value, CObj(reason.Trim())))
            command.ExecuteNonQuery()
        End Using
    End Sub
End Module

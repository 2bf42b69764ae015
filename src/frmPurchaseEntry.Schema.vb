Partial Public Class frmPurchaseEntry
    ' Columns the purchase screen reads and writes that no schema step of the program adds.
    Private Shared ReadOnly RuntimeSchemaStatements As String() = {
        "IF COL_LENGTH('dbo.Stock','FinanceAccountID') IS NULL ALTER TABLE dbo.Stock ADD FinanceAccountID INT NULL;",
        "IF COL_LENGTH('dbo.Stock','FinanceMovementID') IS NULL ALTER TABLE dbo.Stock ADD FinanceMovementID INT NULL;",
        "IF COL_LENGTH('dbo.Stock','EmployeeID') IS NULL ALTER TABLE dbo.Stock ADD EmployeeID INT NULL;",
        "IF COL_LENGTH('dbo.Stock','EmployeeSerial') IS NULL ALTER TABLE dbo.Stock ADD EmployeeSerial NVARCHAR(50) NULL;",
        "IF COL_LENGTH('dbo.Stock','PurchaseSaveState') IS NULL ALTER TABLE dbo.Stock ADD PurchaseSaveState INT NULL;",
        "IF COL_LENGTH('dbo.Stock_Product','ExpiryDate') IS NULL ALTER TABLE dbo.Stock_Product ADD ExpiryDate DATETIME NULL;",
        "IF COL_LENGTH('dbo.Stock_Product','SellingPrice') IS NULL ALTER TABLE dbo.Stock_Product ADD SellingPrice DECIMAL(18,2) NULL;",
        "IF COL_LENGTH('dbo.Stock','FinanceAccountName') IS NULL ALTER TABLE dbo.Stock ADD FinanceAccountName NVARCHAR(150) NULL;",
        "IF COL_LENGTH('dbo.Stock','CashUserName') IS NULL ALTER TABLE dbo.Stock ADD CashUserName NVARCHAR(100) NULL;",
        "IF COL_LENGTH('dbo.Stock','DeviceName') IS NULL ALTER TABLE dbo.Stock ADD DeviceName NVARCHAR(100) NULL;",
        "IF COL_LENGTH('dbo.Stock','ItemsCount') IS NULL ALTER TABLE dbo.Stock ADD ItemsCount INT NULL;",
        "IF COL_LENGTH('dbo.Stock_Product','BonusQty') IS NULL ALTER TABLE dbo.Stock_Product ADD BonusQty DECIMAL(18,4) NULL;",
        "IF COL_LENGTH('dbo.Stock_Product','DiscountPer') IS NULL ALTER TABLE dbo.Stock_Product ADD DiscountPer DECIMAL(18,4) NOT NULL CONSTRAINT DF_Stock_Product_DiscountPer DEFAULT(0);",
        "IF COL_LENGTH('dbo.Stock_Product','DiscountAmount') IS NULL ALTER TABLE dbo.Stock_Product ADD DiscountAmount DECIMAL(18,2) NOT NULL CONSTRAINT DF_Stock_Product_DiscountAmount DEFAULT(0);",
        "IF COL_LENGTH('dbo.Stock_Product','VATPer') IS NULL ALTER TABLE dbo.Stock_Product ADD VATPer DECIMAL(18,4) NOT NULL CONSTRAINT DF_Stock_Product_VATPer DEFAULT(0);",
        "IF COL_LENGTH('dbo.Stock_Product','VATAmount') IS NULL ALTER TABLE dbo.Stock_Product ADD VATAmount DECIMAL(18,2) NOT NULL CONSTRAINT DF_Stock_Product_VATAmount DEFAULT(0);"
    }

    ''' <summary>
    ''' Shared by every instance of the form for the life of the process, so once it is set, later
    ''' calls skip the column checks.
    ''' </summary>
    Private Shared _runtimeSchemaReady As Boolean

    ''' <summary>
    ''' Callers read this to know whether the columns above can be assumed to exist; nothing shown
    ''' ever sets it back to False.
    ''' </summary>
    Public Shared ReadOnly Property RuntimeSchemaReady As Boolean
        Get
            Return _runtimeSchemaReady
        End Get
    End Property

    ''' <summary>
    ''' Sets the flag without touching the database, for callers that already know the columns
    ''' exist; after it, WarmUpRuntimeSchema returns at once.
    ''' </summary>
    Public Shared Sub MarkRuntimeSchemaReadyFromStamp()
        _runtimeSchemaReady = True
    End Sub

    Public Shared Sub WarmUpRuntimeSchema(Optional connectionString As String = Nothing)
        ' Each statement is guarded by COL_LENGTH ... IS NULL, so running them again adds nothing,
        ' but the flag still saves the round trips.
        If _runtimeSchemaReady Then Return
        ' A null connection string falls back to cs. If execution throws, the flag below stays
        ' False and the next call tries all statements again.
        frmPOS.ExecuteRuntimeSchemaStatements(If(connectionString, cs), RuntimeSchemaStatements)
        _runtimeSchemaReady = True
    End Sub
End Class

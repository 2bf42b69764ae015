Imports System.Data.SqlClient

Partial Public Class frmPOS
    ' Columns the sales screen reads and writes that no schema step of the program adds.
    Private Shared ReadOnly RuntimeSchemaStatements As String() = {
        "IF COL_LENGTH('dbo.InvoiceInfo','InvoiceDiscountPer') IS NULL ALTER TABLE dbo.InvoiceInfo ADD InvoiceDiscountPer DECIMAL(18,4) NULL;",
        "IF COL_LENGTH('dbo.InvoiceInfo','InvoiceDiscountAmount') IS NULL ALTER TABLE dbo.InvoiceInfo ADD InvoiceDiscountAmount DECIMAL(18,4) NULL;",
        "IF COL_LENGTH('dbo.InvoiceInfo','ExtraCharges') IS NULL ALTER TABLE dbo.InvoiceInfo ADD ExtraCharges DECIMAL(18,4) NULL;",
        "IF COL_LENGTH('dbo.InvoiceInfo','SalesReturnStatus') IS NULL ALTER TABLE dbo.InvoiceInfo ADD SalesReturnStatus INT NULL;",
        "IF COL_LENGTH('dbo.InvoiceInfo','FinanceAccountID') IS NULL ALTER TABLE dbo.InvoiceInfo ADD FinanceAccountID INT NULL;",
        "IF COL_LENGTH('dbo.InvoiceInfo','FinanceAccountName') IS NULL ALTER TABLE dbo.InvoiceInfo ADD FinanceAccountName NVARCHAR(150) NULL;",
        "IF COL_LENGTH('dbo.Invoice_Product','ExpiryDate') IS NULL ALTER TABLE dbo.Invoice_Product ADD ExpiryDate DATETIME NULL;",
        "IF COL_LENGTH('dbo.Invoice_Payment','PaymentMethodCode') IS NULL ALTER TABLE dbo.Invoice_Payment ADD PaymentMethodCode INT NULL;",
        "IF COL_LENGTH('dbo.Invoice_Payment','FinanceAccountID') IS NULL ALTER TABLE dbo.Invoice_Payment ADD FinanceAccountID INT NULL;",
        "IF COL_LENGTH('dbo.Invoice_Payment','FinanceAccountType') IS NULL ALTER TABLE dbo.Invoice_Payment ADD FinanceAccountType INT NULL;",
        "IF COL_LENGTH('dbo.Invoice_Payment','FinanceAccountName') IS NULL ALTER TABLE dbo.Invoice_Payment ADD FinanceAccountName NVARCHAR(150) NULL;",
        "IF COL_LENGTH('dbo.Invoice_Payment','PaymentReference') IS NULL ALTER TABLE dbo.Invoice_Payment ADD PaymentReference NVARCHAR(200) NULL;",
        "IF COL_LENGTH('dbo.Invoice_Payment','PaymentNotes') IS NULL ALTER TABLE dbo.Invoice_Payment ADD PaymentNotes NVARCHAR(500) NULL;"
    }

    ' Per process: set by a warm-up that ran every statement, or by a current startup stamp.
    Private Shared _runtimeSchemaReady As Boolean

    ''' <summary>
    ''' Callers read this to skip the warm-up. It stays False in a process until WarmUpRuntimeSchema
    ''' finishes or MarkRuntimeSchemaReadyFromStamp runs.
    ''' </summary>
    Public Shared ReadOnly Property RuntimeSchemaReady As Boolean
        Get
            Return _runtimeSchemaReady
        End Get
    End Property

    ''' <summary>
    ''' Marks the columns as present without running any statement. Whatever checked the stamp must
    ''' do so before calling this; nothing here looks at the stamp.
    ''' </summary>
    Public Shared Sub MarkRuntimeSchemaReadyFromStamp()
        _runtimeSchemaReady = True
    End Sub

    ''' <summary>
    ''' Adds the sales screen's columns to the working database. A failing statement throws and
    ''' leaves RuntimeSchemaReady False.
    ''' </summary>
    Public Shared Sub WarmUpRuntimeSchema(Optional connectionString As String = Nothing)
        ' Once the flag is set, later calls return at once, so a successful warm-up sends its
        ' statements to the server only once per process.
        If _runtimeSchemaReady Then Return
        ' With no connection string the program's shared cs is used. If a statement throws, the
        ' flag line below is skipped, so the next call runs the whole list again. Each statement
        ' adds its column only when COL_LENGTH returns NULL, so a rerun leaves columns that
        ' already exist as they are.
        ExecuteRuntimeSchemaStatements(If(connectionString, cs), RuntimeSchemaStatements)
        _runtimeSchemaReady = True
    End Sub

    ''' <summary>
    ''' Runs the statements in the given order on one open connection, with one command each. No
    ''' transaction wraps them, so columns added before a failing statement stay added and the
    ''' exception reaches the caller.
    ''' </summary>
    Friend Shared Sub ExecuteRuntimeSchemaStatements(connectionString As String, statements As IEnumerable(Of String))
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            For Each statement As String In statements
                Using cmd As New SqlCommand(statement, cn)
                    ' The ALTER statements return no rows, so only their side effect on the schema
                    ' matters here.
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub
End Class

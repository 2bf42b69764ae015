' Keeps a second, app-specific selling price for each product next to the regular SellingPrice.
' The upgrade routine adds the AppSellingPrice column and two tables, then seeds the column from
' SellingPrice. The reader falls back to SellingPrice when no app price is set. The saver writes a
' new price inside the caller's transaction and logs a change row only when the price differs.
' Read and save both reference AppSellingPrice, so the upgrade must have run first.
Imports System.Data.SqlClient

Public Module AppAlternativePriceHelper
    Public Const ViewAppPricePermission As String = "sale_view_app_price"

    ''' <summary>
    ''' Every DDL step checks for existence first, so rerunning the upgrade is harmless. Both
    ''' commands share one transaction, so the seeded values commit only together with the schema.
    ''' The function returns True whenever no exception escapes.
    ''' </summary>
    Public Function UpgradeAppAlternativePrice37(connectionString As String) As Boolean
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr = cn.BeginTransaction()
                Using cmd As New SqlCommand("
IF COL_LENGTH('dbo.Product','AppSellingPrice') IS NULL
    ALTER TABLE dbo.Product ADD AppSellingPrice decimal(18,4) NULL;
IF OBJECT_ID('dbo.AppPriceChangeLog','U') IS NULL
CREATE TABLE dbo.AppPriceChangeLog (
 ID int IDENTITY PRIMARY KEY, ProductID int NOT NULL,
 ProductCode nvarchar(100), ProductName nvarchar(255),
 SellingPriceBefore decimal(18,4), SellingPriceAfter decimal(18,4),
 CostPriceBefore decimal(18,4), CostPriceAfter decimal(18,4),
 ChangeDate datetime NOT NULL DEFAULT GETDATE(),
 UserID nvarchar(100), EmployeeName nvarchar(150),
 WarehouseName nvarchar(100), ChangeSource nvarchar(100),
 ReferenceNo nvarchar(100), Reason nvarchar(500));
IF OBJECT_ID('dbo.InvoiceAppPriceEdits','U') IS NULL
CREATE TABLE dbo.InvoiceAppPriceEdits(InvoiceID int NOT NULL, ProductID int NOT NULL,
 Price decimal(18,4) NOT NULL, Applied bit NOT NULL DEFAULT 0,
 PRIMARY KEY(InvoiceID,ProductID));", cn, tr)
                    cmd.ExecuteNonQuery()
                End Using
                ' This runs as its own command because a batch that references AppSellingPrice
                ' would fail to compile before the ALTER has created the column.
                Using cmd As New SqlCommand("UPDATE dbo.Product SET AppSellingPrice=ISNULL(SellingPrice,0) WHERE AppSellingPrice IS NULL", cn, tr)
                    cmd.ExecuteNonQuery()
                End Using
                tr.Commit()
            End Using
        End Using
        Return True
    End Function

    Public Function ReadAppSellingPrice(connectionString As String, productId As Integer) As Decimal
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The fallback order is app price, then SellingPrice, then 0. For example, a NULL app
            ' price with a SellingPrice of 12.5 returns 12.5. Only a missing product returns no
            ' row, which gives Nothing and the exception below.
            Using cmd As New SqlCommand("SELECT COALESCE(AppSellingPrice,SellingPrice,0) FROM dbo.Product WHERE PID=@ID", cn)
                cmd.Parameters.AddWithValue("@ID", productId)
                Dim result = cmd.ExecuteScalar()
                If result Is Nothing OrElse Convert.IsDBNull(result) Then
                    Throw New InvalidOperationException("تعذر تحميل سعر البيع البديل للصنف.")
                End If
                Return Convert.ToDecimal(result)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The caller owns the connection and transaction and must commit for the change to persist.
    ''' </summary>
    Public Sub SaveAppSellingPrice(cn As SqlConnection, tr As SqlTransaction, productId As Integer, price As Decimal,
                                   userId As String, employeeName As String, source As String, reference As String, warehouse As String)
        If price < 0D Then Throw New InvalidOperationException("سعر البيع البديل لا يمكن أن يكون سالبًا.")
        ' UPDLOCK with HOLDLOCK keeps the product row locked until the caller's transaction ends,
        ' so concurrent saves wait between the read and the update. Because COALESCE ends in 0,
        ' @Before is NULL only when no row matches, and THROW then raises a SqlException. The cost
        ' price is logged unchanged on both sides, and the UPDATE runs even when no log row is
        ' written.
        Using cmd As New SqlCommand("
DECLARE @Before decimal(18,4);
SELECT @Before=COALESCE(AppSellingPrice,SellingPrice,0) FROM dbo.Product WITH(UPDLOCK,HOLDLOCK) WHERE PID=@ID;
IF @Before IS NULL THROW 50001, 'Product not found', 1;
IF @Before<>@Price
BEGIN
 INSERT dbo.AppPriceChangeLog(ProductID,ProductCode,ProductName,SellingPriceBefore,SellingPriceAfter,
 CostPriceBefore,CostPriceAfter,UserID,EmployeeName,WarehouseName,ChangeSource,ReferenceNo,Reason)
 SELECT PID,RTRIM(ProductCode),RTRIM(ProductName),@Before,@Price,ISNULL(CostPrice,0),ISNULL(CostPrice,0),
 @User,@Employee,@Warehouse,@Source,@Reference,N'تعديل سعر البيع البديل' FROM dbo.Product WHERE PID=@ID;
END;
UPDATE dbo.Product SET AppSellingPrice=@Price WHERE PID=@ID;", cn, tr)
            cmd.Parameters.AddWithValue("@ID", productId)
            ' Rounding to the column's four decimals makes an unchanged price compare equal, so no
            ' log row is written. For example, 10.12345 becomes 10.1234 under the default to-even
            ' rounding.
            cmd.Parameters.AddWithValue("@Price", Math.Round(price, 4))
            cmd.Parameters.AddWithValue("@User", userId)
            cmd.Parameters.AddWithValue("@Employee", employeeName)
            cmd.Parameters.AddWithValue("@Warehouse", warehouse)
            cmd.Parameters.AddWithValue("@Source", source)
            cmd.Parameters.AddWithValue("@Reference", reference)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Module

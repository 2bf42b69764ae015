''' <summary>
''' Creates and upgrades the sales-pricing schema in SQL Server and reads and writes per-product
''' discount policy. The upgrade methods add the Product discount and unit-extra columns, the
''' one-row PharmacyDiscountPolicy table and Invoice_Product.SaleBasePrice, and each step is skipped
''' if its object already exists. Every read and write of reserves targets the row with ID=1, and a
''' missing row makes the read or save throw, so an upgrade must run first. LoadProductSalePolicy
''' joins a product with that row and picks a reserve by product origin. CalculateSaleDiscountLimit
''' and GetSaleUnitExtra turn that policy into usable values.
''' </summary>
Public Module SalesPricingPolicy
    ''' <summary>يضمن وجود عمود تسجيل سعر البيع الواحدة ضمن Invoice_Product.</summary>
    Public Sub EnsureInvoiceSaleBasePriceSchema(connectionString As String)
        Using con As New SqlClient.SqlConnection(connectionString)
            con.Open()
            ' THROW with error 51000 aborts when the table is missing instead of skipping it, and
            ' the COL_LENGTH check makes repeat calls do nothing.
            Using cmd As New SqlClient.SqlCommand(
"IF OBJECT_ID(N'dbo.Invoice_Product',N'U') IS NULL
    THROW 51000,N'جدول تفاصيل الفواتير غير موجود؛ تعذر استكمال ترقية الأسعار.',1;
IF COL_LENGTH(N'dbo.Invoice_Product',N'SaleBasePrice') IS NULL
    ALTER TABLE dbo.Invoice_Product ADD SaleBasePrice DECIMAL(18,4) NULL;", con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Both batches share one transaction, so the schema changes commit together or not at all;
    ''' failures surface as exceptions, so a returned value is always True.
    ''' </summary>
    Public Function UpgradeSalesPricing29(connectionString As String) As Boolean
        Using con As New SqlClient.SqlConnection(connectionString)
            con.Open()
            Using tr = con.BeginTransaction()
                ' WITH VALUES fills existing products with the defaults 100, 0 and 0. CHECK(ID=1)
                ' allows a single policy row, which is seeded with zero reserves.
                Using cmd As New SqlClient.SqlCommand(
"IF COL_LENGTH('dbo.Product','MaxSaleDiscountPercent') IS NULL
 ALTER TABLE dbo.Product ADD MaxSaleDiscountPercent DECIMAL(9,4) NOT NULL CONSTRAINT DF_Product_MaxSaleDiscount DEFAULT(100) WITH VALUES;
IF COL_LENGTH('dbo.Product','MediumUnitSaleExtra') IS NULL
 ALTER TABLE dbo.Product ADD MediumUnitSaleExtra DECIMAL(18,4) NOT NULL CONSTRAINT DF_Product_MediumSaleExtra DEFAULT(0) WITH VALUES;
IF COL_LENGTH('dbo.Product','SmallUnitSaleExtra') IS NULL
 ALTER TABLE dbo.Product ADD SmallUnitSaleExtra DECIMAL(18,4) NOT NULL CONSTRAINT DF_Product_SmallSaleExtra DEFAULT(0) WITH VALUES;
IF OBJECT_ID('dbo.PharmacyDiscountPolicy','U') IS NULL
 CREATE TABLE dbo.PharmacyDiscountPolicy(
    ID INT NOT NULL PRIMARY KEY CHECK(ID=1),
    LocalReserve DECIMAL(9,4) NOT NULL CHECK(LocalReserve BETWEEN 0 AND 100),
    ImportedReserve DECIMAL(9,4) NOT NULL CHECK(ImportedReserve BETWEEN 0 AND 100),
    OtherReserve DECIMAL(9,4) NOT NULL CHECK(OtherReserve BETWEEN 0 AND 100));
IF NOT EXISTS(SELECT 1 FROM dbo.PharmacyDiscountPolicy WHERE ID=1)
 INSERT dbo.PharmacyDiscountPolicy VALUES(1,0,0,0);", con, tr)
                    cmd.ExecuteNonQuery()
                End Using
                ' Kept as a second batch so the CHECK constraint is compiled after the first batch
                ' has added the columns it names. Unlike EnsureInvoiceSaleBasePriceSchema, a
                ' missing Invoice_Product is skipped silently here.
                Using cmd As New SqlClient.SqlCommand(
"IF OBJECT_ID('dbo.Invoice_Product','U') IS NOT NULL AND COL_LENGTH('dbo.Invoice_Product','SaleBasePrice') IS NULL
    ALTER TABLE dbo.Invoice_Product ADD SaleBasePrice DECIMAL(18,4) NULL;
IF NOT EXISTS(SELECT 1 FROM sys.check_constraints WHERE name='CK_Product_SalePolicy29')
    ALTER TABLE dbo.Product ADD CONSTRAINT CK_Product_SalePolicy29
    CHECK(MaxSaleDiscountPercent BETWEEN 0 AND 100 AND MediumUnitSaleExtra>=0 AND SmallUnitSaleExtra>=0);",
 con, tr)
                    cmd.ExecuteNonQuery()
                End Using
                tr.Commit()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>الحد الأعلى الفعلي للخصم = الخصم المتبقي بعد حجز الصيدلية داخل حد الصنف.</summary>
    Public Function CalculateSaleDiscountLimit(maximum As Decimal,
                                               purchaseDiscount As Decimal,
                                               reserve As Decimal) As Decimal
        ' Example: maximum 30, purchase 25, reserve 10 gives Min(30, 15) = 15. A reserve of 40
        ' gives -15, which is raised to 0. Maximum 150 with purchase 200 and reserve 0 is capped
        ' at 100.
        Return Math.Max(0D, Math.Min(100D, Math.Min(maximum, purchaseDiscount - reserve)))
    End Function

    Public Function LoadProductSalePolicy(connectionString As String,
                                          productId As Integer) As ProductSalePolicy
        ' Non-positive ids get a default policy without touching the database.
        If productId <= 0 Then Return New ProductSalePolicy()
        ' The key includes the connection string, so different databases never share an entry.
        Return StockMovementHelper.ScopeCached(
            "SalePolicy|" & connectionString & "|" & productId.ToString(),
            Function() LoadProductSalePolicyFromDb(connectionString, productId))
    End Function

    Private Function LoadProductSalePolicyFromDb(connectionString As String,
                                                 productId As Integer) As ProductSalePolicy
        Using con As New SqlClient.SqlConnection(connectionString)
            con.Open()
            ' The CROSS JOIN filtered to d.ID=1 yields one row per product, and no row if either
            ' the product or the policy row is missing.
            Using cmd As New SqlClient.SqlCommand(
"SELECT p.MaxSaleDiscountPercent,ISNULL(p.Discount,0),
        p.MediumUnitSaleExtra,p.SmallUnitSaleExtra,RTRIM(ISNULL(p.ProductOrigin,N'')),
        d.LocalReserve,d.ImportedReserve,d.OtherReserve,
        ISNULL(p.IsServiceProduct,0)
 FROM dbo.Product p CROSS JOIN dbo.PharmacyDiscountPolicy d
 WHERE p.PID=@ID AND d.ID=1", con)
                cmd.Parameters.AddWithValue("@ID", productId)
                Using rd = cmd.ExecuteReader()
                    ' No row means the product is missing or the upgrade has not created the
                    ' policy row.
                    If Not rd.Read() Then Throw New InvalidOperationException("تعذر قراءة حدود خصم الصنف. تحقق من ترقية قاعدة البيانات.")
                    ' The SQL already right-trims and replaces NULL with an empty string; Trim
                    ' also removes leading spaces.
                    Dim origin As String = CStr(rd(4)).Trim()
                    ' Imported products use ImportedReserve. Both local spellings and an empty
                    ' origin use LocalReserve, so an unset origin counts as local; any other text
                    ' uses OtherReserve.
                    Dim reserve As Decimal =
                        If(origin = "مستورد", CDec(rd(6)),
                        If(origin = "محلى" OrElse origin = "محلي" OrElse origin = "", CDec(rd(5)), CDec(rd(7))))
                    Return New ProductSalePolicy With {
                        .IsServiceProduct = Convert.ToBoolean(rd(8)),
                        .MaximumDiscount = CDec(rd(0)),
                        .PurchaseDiscount = CDec(rd(1)),
                        .MediumExtra = CDec(rd(2)),
                        .SmallExtra = CDec(rd(3)),
                        .PharmacyReserve = reserve}
                End Using
            End Using
        End Using
    End Function

    Public Function GetSaleUnitExtra(connectionString As String,
                                     productId As Integer,
                                     level As Integer) As Decimal
        ' Level 1 returns 0 without a load. Levels other than 2 and 3 still load the policy, then
        ' return 0.
        If productId <= 0 OrElse level = 1 Then Return 0D
        Dim policy = LoadProductSalePolicy(connectionString, productId)
        Select Case level
            Case 2 : Return policy.MediumExtra
            Case 3 : Return policy.SmallExtra
            Case Else : Return 0D
        End Select
    End Function

    Public Function LoadPharmacyReserves(connectionString As String) As Decimal()
        Using con As New SqlClient.SqlConnection(connectionString)
            con.Open()
            Using cmd As New SqlClient.SqlCommand(
"SELECT LocalReserve,ImportedReserve,OtherReserve FROM dbo.PharmacyDiscountPolicy WHERE ID=1", con)
                Using rd = cmd.ExecuteReader()
                    If Not rd.Read() Then Throw New InvalidOperationException("إعدادات الخصم غير موجودة.")
                    ' The order is local, imported, other, the same order as the
                    ' SavePharmacyReserves parameters.
                    Return New Decimal() {CDec(rd(0)), CDec(rd(1)), CDec(rd(2))}
                End Using
            End Using
        End Using
    End Function

    Public Sub SavePharmacyReserves(connectionString As String,
                                    local As Decimal,
                                    imported As Decimal,
                                    other As Decimal)
        ' All three values are checked before opening a connection, matching the table's 0 to 100
        ' CHECK.
        For Each value In {local, imported, other}
            If value < 0D OrElse value > 100D Then Throw New ArgumentException("نسبة الصيدلية من صفر إلى 100 فقط.")
        Next
        Using con As New SqlClient.SqlConnection(connectionString)
            con.Open()
            Using cmd As New SqlClient.SqlCommand(
"UPDATE dbo.PharmacyDiscountPolicy SET LocalReserve=@L,ImportedReserve=@I,OtherReserve=@O WHERE ID=1", con)
                cmd.Parameters.AddWithValue("@L", local)
                cmd.Parameters.AddWithValue("@I", imported)
                cmd.Parameters.AddWithValue("@O", other)
                ' Zero affected rows means the ID=1 row does not exist; the UPDATE never inserts
                ' it.
                If cmd.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("تعذر حفظ إعدادات الخصم.")
            End Using
        End Using
    End Sub
End Module

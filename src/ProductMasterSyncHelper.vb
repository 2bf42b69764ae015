' Copies product master records from a master database to branch databases. On the sending side,
' LoadProductMasterSyncPayload reads one product row into a ProductMasterSyncPayload, together
' with its subcategory, group and description names, its unit info and its photos. That payload is
' serialized to JSON and queued once for each external replication target through
' BranchSyncHelper, and then one master change-log entry is written. On the receiving side,
' ApplyProductMasterSyncPayload deserializes the JSON and, inside one transaction, resolves
' category, subcategory, group and description rows by ID or by trimmed name. It then inserts or
' updates the product and replaces its units, photos, barcodes and foreign-markup flag. Both sides
' run the same schema-ensure calls before they touch product tables, and operation strings are
' compared only after Trim and ToUpperInvariant.
Imports System.Data.SqlClient
Imports Newtonsoft.Json

Public Module ProductMasterSyncHelper
    ''' <summary>
    ''' Entity type written both to each queued outbox row and to the master change-log entry for
    ''' the same change.
    ''' </summary>
    Public Const ProductMasterEntityType As String = "ProductMaster"
    ''' <summary>
    ''' Operation names from callers are matched only after Trim and ToUpperInvariant, so " upsert "
    ''' and "Upsert" both select UPSERT.
    ''' </summary>
    Public Const ProductMasterOperationUpsert As String = "UPSERT"
    Public Const ProductMasterOperationDelete As String = "DELETE"

    ''' <summary>
    ''' Returns "" rather than Nothing when the ID is not positive or no product row matches;
    ''' QueueProductMasterSyncForAllBranches treats that "" as an upsert with nothing to send.
    ''' </summary>
    Public Function CreateProductMasterSyncPayload(connectionString As String, productId As Integer) As String
        Dim payload = LoadProductMasterSyncPayload(connectionString, productId)
        If payload Is Nothing Then Return ""
        Return JsonConvert.SerializeObject(payload)
    End Function

    Public Function QueueProductMasterSyncForAllBranches(connectionString As String,
                                                         productId As Integer,
                                                         operationType As String,
                                                         Optional changedBy As String = "",
                                                         Optional notes As String = "",
                                                         Optional payloadJson As String = "") As Integer
        ' The gates run in order: bad input first, then schema creation, then the master-node
        ' check. Any failure returns 0 with nothing queued, so only a database recognised as
        ' master emits product changes.
        If productId <= 0 OrElse String.IsNullOrWhiteSpace(operationType) Then Return 0
        If Not BranchSyncHelper.EnsureBranchSyncSchema(connectionString) Then Return 0
        If Not BranchSyncHelper.IsCurrentDatabaseMasterNode(connectionString) Then Return 0

        Dim normalizedOperation = operationType.Trim().ToUpperInvariant()
        ' The product ID as text, for example 42 becomes "42", is the key for both the outbox rows
        ' and the change log.
        Dim entityCode = productId.ToString()

        ' A payload the caller supplies is used as it is; only an empty one is rebuilt from the
        ' current database row, so the snapshot reflects the product at queue time.
        If payloadJson = "" AndAlso normalizedOperation = ProductMasterOperationUpsert Then
            payloadJson = CreateProductMasterSyncPayload(connectionString, productId)
        End If

        ' When the product row is not found, the rebuilt upsert payload is "". Returning 0 here
        ' keeps an empty upsert out of every branch outbox.
        If normalizedOperation = ProductMasterOperationUpsert AndAlso payloadJson = "" Then
            Return 0
        End If

        ' A delete needs only the key, so its payload is a new ProductMasterSyncPayload with just
        ' PID set; the delete path in ApplyProductMasterSyncPayload reads nothing but PID.
        ' Operation names other than UPSERT and DELETE keep an empty payload as "".
        If payloadJson = "" AndAlso normalizedOperation = ProductMasterOperationDelete Then
            payloadJson = JsonConvert.SerializeObject(New ProductMasterSyncPayload() With {.PID = productId})
        End If

        Dim queuedCount As Integer = 0
        ' Each target gets its own outbox row with the same payload plus that target's warehouse
        ' ID, name and server address; the 0 and "MASTER" arguments are identical for every
        ' target.
        For Each targetWarehouse In BranchSyncHelper.GetExternalReplicationTargets(connectionString)
            ' Targets with a non-positive warehouse ID or a blank server address are skipped and
            ' not counted; ServerAddress is trimmed only for this test.
            If targetWarehouse Is Nothing OrElse targetWarehouse.WarehouseID <= 0 OrElse targetWarehouse.ServerAddress.Trim() = "" Then
                Continue For
            End If

            Dim queueResult = BranchSyncHelper.QueueSyncOutbox(
                connectionString,
                ProductMasterEntityType,
                entityCode,
                normalizedOperation,
                payloadJson,
                0,
                "MASTER",
                targetWarehouse.WarehouseID,
                targetWarehouse.WarehouseName,
                targetWarehouse.ServerAddress)
            ' Counts the targets whose queue call returned a positive value. For example, three
            ' targets with one skipped and two queued give 2.
            If queueResult > 0 Then queuedCount += 1
        Next

        ' The change log is written once per call, not once per target, and only when at least one
        ' outbox row was queued. A delete is logged against "IsActive" and every other operation
        ' against "ProductCard".
        If queuedCount > 0 Then
            BranchSyncHelper.AddMasterChangeLog(
                connectionString,
                ProductMasterEntityType,
                entityCode,
                normalizedOperation,
                payloadJson,
                If(normalizedOperation = ProductMasterOperationDelete, "IsActive", "ProductCard"),
                changedBy,
                notes)
        End If

        ' Returns the number of queued targets; 0 covers both "nothing to do" and every early exit
        ' above.
        Return queuedCount
    End Function

    ''' <summary>
    ''' Returns False without touching data when the connection string or operation is blank, or the
    ''' JSON is empty, unreadable or carries a PID of 0 or less. Once the transaction starts, any
    ''' database or decoding error is rolled back and rethrown instead of returning False.
    ''' </summary>
    Public Function ApplyProductMasterSyncPayload(connectionString As String, payloadJson As String, operationType As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(operationType) Then Return False

        Dim normalizedOperation = operationType.Trim().ToUpperInvariant()
        Dim payload As ProductMasterSyncPayload = Nothing
        If payloadJson <> "" Then
            ' Any deserialization exception is swallowed and treated like a missing payload, so
            ' malformed JSON yields False.
            Try
                payload = JsonConvert.DeserializeObject(Of ProductMasterSyncPayload)(payloadJson)
            Catch
                payload = Nothing
            End Try
        End If
        If payload Is Nothing OrElse payload.PID <= 0 Then
            Return False
        End If

        ' The schema checks run before the connection and transaction below are opened, so the
        ' tables and columns the upsert writes exist before any statement in the transaction
        ' references them.
        DatabaseUpgradeHelper.EnsureCategoryRelationshipSchema(connectionString, True)
        DatabaseUpgradeHelper.EnsureProductMetadataSchema(connectionString, True)
        DatabaseUpgradeHelper.EnsureProductAdvancedFlagsSchema(connectionString)
        DatabaseUpgradeHelper.EnsureProductOriginSchema(connectionString, True)
        ProductUnitHelper.EnsureProductUnitSchema()

        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction()
                Try
                    ' A delete only sets IsActive to 0 and keeps the row and its links. It commits
                    ' and returns True even when no product with that PID exists in this database.
                    If normalizedOperation = ProductMasterOperationDelete Then
                        Using deactivateCommand As New SqlCommand("UPDATE dbo.Product SET IsActive=0 WHERE PID=@PID", connection, transaction)
                            deactivateCommand.Parameters.AddWithValue("@PID", payload.PID)
                            deactivateCommand.ExecuteNonQuery()
                        End Using
                        transaction.Commit()
                        Return True
                    End If

                    ' These lookups run before the product statement because the product row
                    ' stores the resolved subcategory, group and description values. They share
                    ' the transaction, so any rows they insert are rolled back if a later step
                    ' fails.
                    Dim categoryId = EnsureCategoryByName(connection, transaction, payload.CategoryName)
                    Dim subCategoryId = EnsureSubCategory(connection, transaction, payload.SubCategoryID, payload.SubCategoryName, payload.CategoryName, categoryId)
                    Dim productGroupValue = EnsureProductGroup(connection, transaction, payload.ProductGroupID, payload.ProductGroupNameAr)
                    Dim productDescriptionValue = EnsureProductDescription(connection, transaction, payload.ProductDescriptionID, payload.ProductDescriptionNameAr)

                    Dim productExists As Boolean
                    Using existingCommand As New SqlCommand("SELECT TOP 1 1 FROM dbo.Product WHERE PID=@PID", connection, transaction)
                        existingCommand.Parameters.AddWithValue("@PID", payload.PID)
                        ' ExecuteScalar returns Nothing when no row matches, so any returned value
                        ' means the PID is already present.
                        productExists = (existingCommand.ExecuteScalar() IsNot Nothing)
                    End Using

                    Dim upsertSql As String
                    ' The existence check picks UPDATE or INSERT; the INSERT writes PID
                    ' explicitly, so the branch keeps the master's product ID.
                    If productExists Then
                        ' CreatedAt is filled only when the local value is NULL, so an existing
                        ' creation time survives an update; every other listed column is
                        ' overwritten from the payload.
                        upsertSql = "UPDATE dbo.Product SET
    ProductCode=@ProductCode,
    Productname=@Productname,
    product_name_ar=@ProductNameAr,
    Category=@Category,
    SubCategoryID=@SubCategoryID,
    Description=@Description,
    CostPrice=@CostPrice,
    SellingPrice=@SellingPrice,
    Discount=@Discount,
    VAT=@VAT,
    ReorderPoint=@ReorderPoint,
    OpeningStock=@OpeningStock,
    Barcode=@Barcode,
    ShortCode=@ShortCode,
    ExpiryDate=@ExpiryDate,
    ManufacturingDate=@ManufacturingDate,
    SellingPrice2=@SellingPrice2,
    EmployeeId=@EmployeeId,
    IsActive=@IsActive,
    CreatedAt=COALESCE(CreatedAt, @CreatedAt),
    LastModifiedAt=@LastModifiedAt,
    LastModifiedByEmployeeId=@LastModifiedByEmployeeId,
    CostFinalPrice=@CostFinalPrice,
    ProductGroupID=@ProductGroupID,
    ProductDescriptionID=@ProductDescriptionID,
    IsServiceProduct=@IsServiceProduct,
    product_has_expire=@HasExpiryTracking,
    IsShortProduct=@IsShortProduct,
    IsDrugProduct=@IsDrugProduct,
    IsColdProduct=@IsColdProduct,
    ProductOrigin=@ProductOrigin
WHERE PID=@PID"
                    Else
                        upsertSql = "INSERT INTO dbo.Product
    (PID, ProductCode, Productname, product_name_ar, Category, SubCategoryID, Description, CostPrice, SellingPrice, Discount, VAT,
     ReorderPoint, OpeningStock, Barcode, ShortCode, ExpiryDate, ManufacturingDate, SellingPrice2, EmployeeId, IsActive, CreatedAt, LastModifiedAt, LastModifiedByEmployeeId,
     CostFinalPrice, ProductGroupID, ProductDescriptionID, IsServiceProduct, product_has_expire, IsShortProduct, IsDrugProduct, IsColdProduct, ProductOrigin)
VALUES
    (@PID, @ProductCode, @Productname, @ProductNameAr, @Category, @SubCategoryID, @Description, @CostPrice, @SellingPrice, @Discount, @VAT,
     @ReorderPoint, @OpeningStock, @Barcode, @ShortCode, @ExpiryDate, @ManufacturingDate, @SellingPrice2, @EmployeeId, @IsActive, @CreatedAt, @LastModifiedAt, @LastModifiedByEmployeeId,
     @CostFinalPrice, @ProductGroupID, @ProductDescriptionID, @IsServiceProduct, @HasExpiryTracking, @IsShortProduct, @IsDrugProduct, @IsColdProduct, @ProductOrigin)"
                    End If

                    Using upsertCommand As New SqlCommand(upsertSql, connection, transaction)
                        upsertCommand.Parameters.AddWithValue("@PID", payload.PID)
                        ' ProductCode and ProductName are trimmed without a null check, so the
                        ' payload must carry them. The other text columns go through
                        ' DbNullableText, which turns blank text into NULL and cuts it to the
                        ' column length; Description, passed -1, is not cut.
                        upsertCommand.Parameters.AddWithValue("@ProductCode", payload.ProductCode.Trim())
                        upsertCommand.Parameters.AddWithValue("@Productname", payload.ProductName.Trim())
                        upsertCommand.Parameters.AddWithValue("@ProductNameAr", DbNullableText(payload.ProductNameAr, 200))
                        upsertCommand.Parameters.AddWithValue("@Category", DbNullableText(payload.CategoryName, 100))
                        upsertCommand.Parameters.AddWithValue("@SubCategoryID", subCategoryId)
                        upsertCommand.Parameters.AddWithValue("@Description", DbNullableText(payload.Description, -1))
                        upsertCommand.Parameters.AddWithValue("@CostPrice", payload.CostPrice)
                        upsertCommand.Parameters.AddWithValue("@SellingPrice", payload.SellingPrice)
                        upsertCommand.Parameters.AddWithValue("@Discount", payload.Discount)
                        upsertCommand.Parameters.AddWithValue("@VAT", payload.VAT)
                        upsertCommand.Parameters.AddWithValue("@ReorderPoint", payload.ReorderPoint)
                        upsertCommand.Parameters.AddWithValue("@OpeningStock", payload.OpeningStock)
                        upsertCommand.Parameters.AddWithValue("@Barcode", DbNullableText(payload.Barcode, 100))
                        upsertCommand.Parameters.AddWithValue("@ShortCode", DbNullableText(payload.ShortCode, 100))
                        ' Only the date part of each date is kept, and a missing value is stored
                        ' as NULL.
                        upsertCommand.Parameters.AddWithValue("@ExpiryDate", If(payload.ExpiryDate.HasValue, CType(payload.ExpiryDate.Value.Date, Object), DBNull.Value))
                        upsertCommand.Parameters.AddWithValue("@ManufacturingDate", If(payload.ManufacturingDate.HasValue, CType(payload.ManufacturingDate.Value.Date, Object), DBNull.Value))
                        upsertCommand.Parameters.AddWithValue("@SellingPrice2", payload.SellingPrice2)
                        upsertCommand.Parameters.AddWithValue("@EmployeeId", If(payload.EmployeeId.HasValue, CType(payload.EmployeeId.Value, Object), DBNull.Value))
                        ' Boolean flags are written as 1 or 0.
                        upsertCommand.Parameters.AddWithValue("@IsActive", If(payload.IsActive, 1, 0))
                        ' A missing CreatedAt or LastModifiedAt falls back to this server's
                        ' current local time, while missing employee IDs become NULL.
                        upsertCommand.Parameters.AddWithValue("@CreatedAt", If(payload.CreatedAt.HasValue, CType(payload.CreatedAt.Value, Object), CType(DateTime.Now, Object)))
                        upsertCommand.Parameters.AddWithValue("@LastModifiedAt", If(payload.LastModifiedAt.HasValue, CType(payload.LastModifiedAt.Value, Object), CType(DateTime.Now, Object)))
                        upsertCommand.Parameters.AddWithValue("@LastModifiedByEmployeeId", If(payload.LastModifiedByEmployeeId.HasValue, CType(payload.LastModifiedByEmployeeId.Value, Object), DBNull.Value))
                        upsertCommand.Parameters.AddWithValue("@CostFinalPrice", payload.CostFinalPrice)
                        ' The group and description values come from the Ensure functions as
                        ' either an integer ID or DBNull, so they bind directly.
                        upsertCommand.Parameters.AddWithValue("@ProductGroupID", productGroupValue)
                        upsertCommand.Parameters.AddWithValue("@ProductDescriptionID", productDescriptionValue)
                        upsertCommand.Parameters.AddWithValue("@IsServiceProduct", If(payload.IsServiceProduct, 1, 0))
                        upsertCommand.Parameters.AddWithValue("@HasExpiryTracking", If(payload.HasExpiryTracking, 1, 0))
                        upsertCommand.Parameters.AddWithValue("@IsShortProduct", If(payload.IsShortProduct, 1, 0))
                        upsertCommand.Parameters.AddWithValue("@IsDrugProduct", If(payload.IsDrugProduct, 1, 0))
                        upsertCommand.Parameters.AddWithValue("@IsColdProduct", If(payload.IsColdProduct, 1, 0))
                        upsertCommand.Parameters.AddWithValue("@ProductOrigin", DbNullableText(payload.ProductOrigin, 50))
                        upsertCommand.ExecuteNonQuery()
                    End Using

                    ' Unit names must exist in the local unit master before their IDs can be
                    ' resolved by name, so EnsureUnitDefinitionsExist runs before
                    ' CloneUnitInfoWithResolvedIds. A payload without UnitInfo leaves the saved
                    ' units untouched.
                    If payload.UnitInfo IsNot Nothing Then
                        EnsureUnitDefinitionsExist(payload.UnitInfo)
                        Dim normalizedUnitInfo = CloneUnitInfoWithResolvedIds(payload.UnitInfo)
                        ProductUnitHelper.SaveProductUnitInfo(connectionString, payload.PID, normalizedUnitInfo, connection, transaction)
                    End If

                    ' Photos are replaced, not merged. Every existing photo row is deleted even
                    ' when PhotoItems is Nothing, so a payload without photos leaves the product
                    ' with none.
                    Using deleteOldPhotoCommand As New SqlCommand("DELETE FROM dbo.Product_Join WHERE ProductID=@ProductID", connection, transaction)
                        deleteOldPhotoCommand.Parameters.AddWithValue("@ProductID", payload.PID)
                        deleteOldPhotoCommand.ExecuteNonQuery()
                    End Using

                    If payload.PhotoItems IsNot Nothing Then
                        For Each photoData In payload.PhotoItems
                            If String.IsNullOrWhiteSpace(photoData) Then Continue For
                            ' Each non-blank entry is Base64 text like that produced by
                            ' LoadProductPhotoItems; invalid Base64 throws, which rolls back the
                            ' whole apply.
                            Dim bytes = Convert.FromBase64String(photoData)

                            Using insertPhotoCommand As New SqlCommand("INSERT INTO dbo.Product_Join(ProductID, Photo) VALUES (@ProductID, @Photo)", connection, transaction)
                                insertPhotoCommand.Parameters.AddWithValue("@ProductID", payload.PID)
                                ' The photo parameter is given the Image type explicitly so the
                                ' byte array binds as binary data.
                                insertPhotoCommand.Parameters.Add("@Photo", SqlDbType.Image).Value = bytes
                                insertPhotoCommand.ExecuteNonQuery()
                            End Using
                        Next
                    End If

                    ' Barcodes are applied on the same connection and transaction, after the
                    ' product row exists.
                    MasterDataPumpHelper.ApplyProductBarcodes(connection, transaction, payload.PID, payload.Barcodes)

                    ' A payload without a NoForeignMarkup value leaves the stored flag as it was;
                    ' LoadProductMasterSyncPayload always sets one.
                    If payload.NoForeignMarkup.HasValue Then
                        CurrencySaleHelper.SaveProductNoForeignMarkup(connection, transaction, payload.PID, payload.NoForeignMarkup.Value)
                    End If

                    transaction.Commit()
                    Return True
                Catch
                    transaction.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing for a non-positive ID or when no row matches. Otherwise it returns the
    ''' product row with its related names, its unit info and its photos.
    ''' </summary>
    Private Function LoadProductMasterSyncPayload(connectionString As String, productId As Integer) As ProductMasterSyncPayload
        If productId <= 0 Then Return Nothing

        DatabaseUpgradeHelper.EnsureCategoryRelationshipSchema(connectionString, True)
        DatabaseUpgradeHelper.EnsureProductMetadataSchema(connectionString, True)
        DatabaseUpgradeHelper.EnsureProductAdvancedFlagsSchema(connectionString)
        DatabaseUpgradeHelper.EnsureProductOriginSchema(connectionString, True)
        ProductUnitHelper.EnsureProductUnitSchema()

        Dim payload As ProductMasterSyncPayload = Nothing
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' ISNULL and RTRIM give every text column a trimmed, non-null value and every numeric
            ' column 0, except IsActive, which defaults to 1, so a NULL IsActive is sent as
            ' active. The joined names travel with the IDs so the apply side can match rows by
            ' name when IDs differ.
            Dim sql As String = "SELECT TOP 1
    p.PID,
    RTRIM(ISNULL(p.ProductCode, N'')) AS ProductCode,
    RTRIM(ISNULL(p.Productname, N'')) AS ProductName,
    RTRIM(ISNULL(p.product_name_ar, N'')) AS ProductNameAr,
    RTRIM(ISNULL(p.Category, N'')) AS CategoryName,
    ISNULL(p.SubCategoryID, 0) AS SubCategoryID,
    RTRIM(ISNULL(sc.SubCategoryName, N'')) AS SubCategoryName,
    RTRIM(ISNULL(p.Description, N'')) AS Description,
    ISNULL(p.CostPrice, 0) AS CostPrice,
    ISNULL(p.SellingPrice, 0) AS SellingPrice,
    ISNULL(p.Discount, 0) AS Discount,
    ISNULL(p.VAT, 0) AS VAT,
    ISNULL(p.ReorderPoint, 0) AS ReorderPoint,
    ISNULL(p.OpeningStock, 0) AS OpeningStock,
    RTRIM(ISNULL(p.Barcode, N'')) AS Barcode,
    RTRIM(ISNULL(p.ShortCode, N'')) AS ShortCode,
    p.ExpiryDate,
    p.ManufacturingDate,
    ISNULL(p.SellingPrice2, 0) AS SellingPrice2,
    p.EmployeeId,
    ISNULL(p.IsActive, 1) AS IsActive,
    p.CreatedAt,
    p.LastModifiedAt,
    p.LastModifiedByEmployeeId,
    ISNULL(p.CostFinalPrice, 0) AS CostFinalPrice,
    p.ProductGroupID,
    RTRIM(ISNULL(pg.GroupNameAr, N'')) AS ProductGroupNameAr,
    p.ProductDescriptionID,
    RTRIM(ISNULL(pd.ProductDescriptionNameAr, N'')) AS ProductDescriptionNameAr,
    ISNULL(p.IsServiceProduct, 0) AS IsServiceProduct,
    ISNULL(p.product_has_expire, 0) AS HasExpiryTracking,
    ISNULL(p.IsShortProduct, 0) AS IsShortProduct,
    ISNULL(p.IsDrugProduct, 0) AS IsDrugProduct,
    ISNULL(p.IsColdProduct, 0) AS IsColdProduct,
    RTRIM(ISNULL(p.ProductOrigin, N'')) AS ProductOrigin,
    CAST(ISNULL(p.NoForeignMarkup, 0) AS bit) AS NoForeignMarkup
FROM dbo.Product p
LEFT OUTER JOIN dbo.SubCategory sc ON sc.ID = p.SubCategoryID
LEFT OUTER JOIN dbo.Product_groups pg ON pg.GroupID = p.ProductGroupID
LEFT OUTER JOIN dbo.Product_description pd ON pd.ProductDescriptionID = p.ProductDescriptionID
WHERE p.PID=@ProductID"
            Using command As New SqlCommand(sql, connection)
                command.Parameters.AddWithValue("@ProductID", productId)
                Using reader As SqlDataReader = command.ExecuteReader()
                    ' Only the first row is read.
                    If reader.Read() Then
                        payload = New ProductMasterSyncPayload() With {
                            .PID = Convert.ToInt32(reader("PID")),
                            .ProductCode = reader("ProductCode").ToString().Trim(),
                            .ProductName = reader("ProductName").ToString().Trim(),
                            .ProductNameAr = reader("ProductNameAr").ToString().Trim(),
                            .CategoryName = reader("CategoryName").ToString().Trim(),
                            .SubCategoryID = Convert.ToInt32(reader("SubCategoryID")),
                            .SubCategoryName = reader("SubCategoryName").ToString().Trim(),
                            .Description = reader("Description").ToString().Trim(),
                            .CostPrice = Convert.ToDecimal(reader("CostPrice")),
                            .SellingPrice = Convert.ToDecimal(reader("SellingPrice")),
                            .Discount = Convert.ToDecimal(reader("Discount")),
                            .VAT = Convert.ToDecimal(reader("VAT")),
                            .ReorderPoint = Convert.ToDecimal(reader("ReorderPoint")),
                            .OpeningStock = Convert.ToDecimal(reader("OpeningStock")),
                            .Barcode = reader("Barcode").ToString().Trim(),
                            .ShortCode = reader("ShortCode").ToString().Trim(),
                            .SellingPrice2 = Convert.ToDecimal(reader("SellingPrice2")),
                            .IsActive = Convert.ToBoolean(reader("IsActive")),
                            .CostFinalPrice = Convert.ToDecimal(reader("CostFinalPrice")),
                            .ProductGroupNameAr = reader("ProductGroupNameAr").ToString().Trim(),
                            .ProductDescriptionNameAr = reader("ProductDescriptionNameAr").ToString().Trim(),
                            .IsServiceProduct = Convert.ToBoolean(reader("IsServiceProduct")),
                            .HasExpiryTracking = Convert.ToBoolean(reader("HasExpiryTracking")),
                            .IsShortProduct = Convert.ToBoolean(reader("IsShortProduct")),
                            .IsDrugProduct = Convert.ToBoolean(reader("IsDrugProduct")),
                            .IsColdProduct = Convert.ToBoolean(reader("IsColdProduct")),
                            .ProductOrigin = reader("ProductOrigin").ToString().Trim(),
                            .NoForeignMarkup = CType(Convert.ToBoolean(reader("NoForeignMarkup")), Nullable(Of Boolean))
                        }

                        ' EmployeeId, LastModifiedByEmployeeId, ProductGroupID and
                        ' ProductDescriptionID are set only when the column is not NULL, so NULL
                        ' reaches the payload as an unset value rather than a conversion error.
                        If reader("EmployeeId") IsNot DBNull.Value Then
                            payload.EmployeeId = Convert.ToInt32(reader("EmployeeId"))
                        End If
                        ' Date columns go through ConvertToNullableDateValue, which maps NULL to
                        ' Nothing.
                        payload.CreatedAt = ConvertToNullableDateValue(reader("CreatedAt"))
                        payload.LastModifiedAt = ConvertToNullableDateValue(reader("LastModifiedAt"))
                        If reader("LastModifiedByEmployeeId") IsNot DBNull.Value Then
                            payload.LastModifiedByEmployeeId = Convert.ToInt32(reader("LastModifiedByEmployeeId"))
                        End If
                        payload.ExpiryDate = ConvertToNullableDateValue(reader("ExpiryDate"))
                        payload.ManufacturingDate = ConvertToNullableDateValue(reader("ManufacturingDate"))

                        If reader("ProductGroupID") IsNot DBNull.Value Then
                            payload.ProductGroupID = Convert.ToInt32(reader("ProductGroupID"))
                        End If
                        If reader("ProductDescriptionID") IsNot DBNull.Value Then
                            payload.ProductDescriptionID = Convert.ToInt32(reader("ProductDescriptionID"))
                        End If
                    End If
                End Using
            End Using

            ' A missing row returns before any unit or photo work. The photo query reuses this
            ' connection, so it runs only after the product reader above has been closed.
            If payload Is Nothing Then Return Nothing
            ' Unit info is loaded by product ID through ProductUnitHelper, not through this
            ' connection.
            payload.UnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
            payload.PhotoItems = LoadProductPhotoItems(connection, productId)
        End Using

        Return payload
    End Function

    ''' <summary>
    ''' Returns an empty list, never Nothing, for a null connection, a non-positive ID or a product
    ''' with no photos. NULL photo cells are skipped, and each stored byte array becomes one Base64
    ''' string, the form ApplyProductMasterSyncPayload decodes.
    ''' </summary>
    Private Function LoadProductPhotoItems(connection As SqlConnection, productId As Integer) As List(Of String)
        Dim photos As New List(Of String)()
        If connection Is Nothing OrElse productId <= 0 Then Return photos

        Using command As New SqlCommand("SELECT Photo FROM dbo.Product_Join WHERE ProductID=@ProductID", connection)
            command.Parameters.AddWithValue("@ProductID", productId)
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    If reader("Photo") Is DBNull.Value Then Continue While
                    Dim bytes = CType(reader("Photo"), Byte())
                    photos.Add(Convert.ToBase64String(bytes))
                End While
            End Using
        End Using

        Return photos
    End Function

    ''' <summary>
    ''' Returns the ID of the first category whose trimmed name equals the trimmed input, and
    ''' creates one when none matches. A null or blank name maps to a fixed default name, so every
    ''' applied product gets a category; for example, " Drinks " matches an existing "Drinks " row.
    ''' </summary>
    Private Function EnsureCategoryByName(connection As SqlConnection,
                                          transaction As SqlTransaction,
                                          categoryName As String) As Integer
        Dim safeCategoryName = (If(categoryName, "")).Trim()
        If safeCategoryName = "" Then safeCategoryName = "عام"

        Using existingCommand As New SqlCommand("SELECT TOP 1 CategoryID FROM dbo.Category WHERE LTRIM(RTRIM(CategoryName))=@CategoryName", connection, transaction)
            existingCommand.Parameters.AddWithValue("@CategoryName", safeCategoryName)
            Dim existingValue = existingCommand.ExecuteScalar()
            If existingValue IsNot Nothing AndAlso existingValue IsNot DBNull.Value Then
                Return Convert.ToInt32(existingValue)
            End If
        End Using

        ' The new ID comes from SCOPE_IDENTITY in the same batch, so it is the identity of the row
        ' just inserted.
        Using insertCommand As New SqlCommand("INSERT INTO dbo.Category(CategoryName) VALUES (@CategoryName); SELECT CAST(SCOPE_IDENTITY() AS INT);", connection, transaction)
            insertCommand.Parameters.AddWithValue("@CategoryName", safeCategoryName)
            Return Convert.ToInt32(insertCommand.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' The name falls back from the subcategory name to the category name and then to the fixed
    ''' default. When the payload ID exists locally, that row wins: it is renamed and moved under
    ''' the resolved category, whatever its old values were.
    ''' </summary>
    Private Function EnsureSubCategory(connection As SqlConnection,
                                       transaction As SqlTransaction,
                                       subCategoryId As Integer,
                                       subCategoryName As String,
                                       categoryName As String,
                                       categoryId As Integer) As Integer
        Dim safeSubCategoryName = (If(subCategoryName, "")).Trim()
        If safeSubCategoryName = "" Then safeSubCategoryName = (If(categoryName, "")).Trim()
        If safeSubCategoryName = "" Then safeSubCategoryName = "عام"

        If subCategoryId > 0 Then
            Using existingByIdCommand As New SqlCommand("SELECT TOP 1 1 FROM dbo.SubCategory WHERE ID=@ID", connection, transaction)
                existingByIdCommand.Parameters.AddWithValue("@ID", subCategoryId)
                Dim existingById = existingByIdCommand.ExecuteScalar()
                If existingById IsNot Nothing Then
                    Using updateCommand As New SqlCommand("UPDATE dbo.SubCategory SET SubCategoryName=@SubCategoryName, Category=@CategoryName, CategoryID=@CategoryID WHERE ID=@ID", connection, transaction)
                        updateCommand.Parameters.AddWithValue("@SubCategoryName", safeSubCategoryName)
                        updateCommand.Parameters.AddWithValue("@CategoryName", (If(categoryName, "")).Trim())
                        updateCommand.Parameters.AddWithValue("@CategoryID", categoryId)
                        updateCommand.Parameters.AddWithValue("@ID", subCategoryId)
                        updateCommand.ExecuteNonQuery()
                    End Using
                    Return subCategoryId
                End If
            End Using
        End If

        ' Without an ID hit, a subcategory with the same trimmed name under the same category is
        ' reused. For example, if payload ID 7 is absent here but "Juice" exists as ID 3 under
        ' that category, the result is 3.
        Using existingByNameCommand As New SqlCommand("SELECT TOP 1 ID FROM dbo.SubCategory WHERE LTRIM(RTRIM(SubCategoryName))=@SubCategoryName AND CategoryID=@CategoryID", connection, transaction)
            existingByNameCommand.Parameters.AddWithValue("@SubCategoryName", safeSubCategoryName)
            existingByNameCommand.Parameters.AddWithValue("@CategoryID", categoryId)
            Dim existingValue = existingByNameCommand.ExecuteScalar()
            If existingValue IsNot Nothing AndAlso existingValue IsNot DBNull.Value Then
                Return Convert.ToInt32(existingValue)
            End If
        End Using

        ' SubCategory IDs are assigned in code, not by the database. A positive payload ID that is
        ' absent locally is inserted as it is, keeping the master's ID; 0 or less takes MAX(ID)+1,
        ' for example 13 when the highest is 12, or 1 for an empty table.
        If subCategoryId <= 0 Then
            Using nextIdCommand As New SqlCommand("SELECT ISNULL(MAX(ID), 0) + 1 FROM dbo.SubCategory", connection, transaction)
                subCategoryId = Convert.ToInt32(nextIdCommand.ExecuteScalar())
            End Using
        End If

        Using insertCommand As New SqlCommand("INSERT INTO dbo.SubCategory(ID, SubCategoryName, Category, CategoryID) VALUES (@ID, @SubCategoryName, @CategoryName, @CategoryID)", connection, transaction)
            insertCommand.Parameters.AddWithValue("@ID", subCategoryId)
            insertCommand.Parameters.AddWithValue("@SubCategoryName", safeSubCategoryName)
            insertCommand.Parameters.AddWithValue("@CategoryName", (If(categoryName, "")).Trim())
            insertCommand.Parameters.AddWithValue("@CategoryID", categoryId)
            insertCommand.ExecuteNonQuery()
        End Using

        Return subCategoryId
    End Function

    ''' <summary>
    ''' Returns Object so the result binds straight to a parameter: DBNull for a blank name,
    ''' otherwise an integer GroupID.
    ''' </summary>
    Private Function EnsureProductGroup(connection As SqlConnection,
                                        transaction As SqlTransaction,
                                        groupId As Integer?,
                                        groupNameAr As String) As Object
        Dim safeGroupName = (If(groupNameAr, "")).Trim()
        If safeGroupName = "" Then Return DBNull.Value

        ' An ID is accepted only when that local row already has the same trimmed name, so the
        ' update just rewrites the trimmed name. A matching ID with a different name is not reused
        ' and falls through to the name lookup.
        If groupId.HasValue AndAlso groupId.Value > 0 Then
            Using existingByIdCommand As New SqlCommand("SELECT TOP 1 1 FROM dbo.Product_groups WHERE GroupID=@GroupID AND LTRIM(RTRIM(GroupNameAr))=@GroupNameAr", connection, transaction)
                existingByIdCommand.Parameters.AddWithValue("@GroupID", groupId.Value)
                existingByIdCommand.Parameters.AddWithValue("@GroupNameAr", safeGroupName)
                If existingByIdCommand.ExecuteScalar() IsNot Nothing Then
                    Using updateCommand As New SqlCommand("UPDATE dbo.Product_groups SET GroupNameAr=@GroupNameAr WHERE GroupID=@GroupID", connection, transaction)
                        updateCommand.Parameters.AddWithValue("@GroupNameAr", safeGroupName)
                        updateCommand.Parameters.AddWithValue("@GroupID", groupId.Value)
                        updateCommand.ExecuteNonQuery()
                    End Using
                    Return groupId.Value
                End If
            End Using
        End If

        ' The name lookup ignores the payload ID. For example, if ID 5 "A" is sent while local 5
        ' is "B" and local 9 is "A", the result is 9; with no "A" at all, a new identity row is
        ' inserted and its new ID is returned.
        Using existingByNameCommand As New SqlCommand("SELECT TOP 1 GroupID FROM dbo.Product_groups WHERE LTRIM(RTRIM(GroupNameAr))=@GroupNameAr", connection, transaction)
            existingByNameCommand.Parameters.AddWithValue("@GroupNameAr", safeGroupName)
            Dim existingValue = existingByNameCommand.ExecuteScalar()
            If existingValue IsNot Nothing AndAlso existingValue IsNot DBNull.Value Then
                Return Convert.ToInt32(existingValue)
            End If
        End Using

        Using insertCommand As New SqlCommand("INSERT INTO dbo.Product_groups(GroupNameAr) VALUES (@GroupNameAr); SELECT CAST(SCOPE_IDENTITY() AS INT);", connection, transaction)
            insertCommand.Parameters.AddWithValue("@GroupNameAr", safeGroupName)
            Return Convert.ToInt32(insertCommand.ExecuteScalar())
        End Using
    End Function

    Private Function EnsureProductDescription(connection As SqlConnection,
                                              transaction As SqlTransaction,
                                              descriptionId As Integer?,
                                              descriptionNameAr As String) As Object
        Dim safeDescriptionName = (If(descriptionNameAr, "")).Trim()
        ' Same rules as product groups: blank name gives NULL, then match by ID with the same
        ' trimmed name, then by trimmed name, then insert.
        If safeDescriptionName = "" Then Return DBNull.Value

        If descriptionId.HasValue AndAlso descriptionId.Value > 0 Then
            Using existingByIdCommand As New SqlCommand("SELECT TOP 1 1 FROM dbo.Product_description WHERE ProductDescriptionID=@ProductDescriptionID AND LTRIM(RTRIM(ProductDescriptionNameAr))=@Name", connection, transaction)
                existingByIdCommand.Parameters.AddWithValue("@ProductDescriptionID", descriptionId.Value)
                existingByIdCommand.Parameters.AddWithValue("@Name", safeDescriptionName)
                If existingByIdCommand.ExecuteScalar() IsNot Nothing Then
                    Using updateCommand As New SqlCommand("UPDATE dbo.Product_description SET ProductDescriptionNameAr=@Name WHERE ProductDescriptionID=@ProductDescriptionID", connection, transaction)
                        updateCommand.Parameters.AddWithValue("@Name", safeDescriptionName)
                        updateCommand.Parameters.AddWithValue("@ProductDescriptionID", descriptionId.Value)
                        updateCommand.ExecuteNonQuery()
                    End Using
                    Return descriptionId.Value
                End If
            End Using
        End If

        Using existingByNameCommand As New SqlCommand("SELECT TOP 1 ProductDescriptionID FROM dbo.Product_description WHERE LTRIM(RTRIM(ProductDescriptionNameAr))=@Name", connection, transaction)
            existingByNameCommand.Parameters.AddWithValue("@Name", safeDescriptionName)
            Dim existingValue = existingByNameCommand.ExecuteScalar()
            If existingValue IsNot Nothing AndAlso existingValue IsNot DBNull.Value Then
                Return Convert.ToInt32(existingValue)
            End If
        End Using

        ' As with groups, a new row takes its ID from the local identity, so the branch's
        ' description ID can differ from the master's.
        Using insertCommand As New SqlCommand("INSERT INTO dbo.Product_description(ProductDescriptionNameAr) VALUES (@Name); SELECT CAST(SCOPE_IDENTITY() AS INT);", connection, transaction)
            insertCommand.Parameters.AddWithValue("@Name", safeDescriptionName)
            Return Convert.ToInt32(insertCommand.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' The unit master schema is ensured before the three lookups; blank names are ignored by
    ''' EnsureUnitDefinitionExists.
    ''' </summary>
    Private Sub EnsureUnitDefinitionsExist(info As ProductUnitHelper.ProductUnitInfo)
        If info Is Nothing Then Exit Sub
        ProductUnitHelper.EnsureUnitMasterSchema()
        EnsureUnitDefinitionExists(info.LargeUnitName)
        EnsureUnitDefinitionExists(info.MediumUnitName)
        EnsureUnitDefinitionExists(info.SmallUnitName)
    End Sub

    ''' <summary>
    ''' Adds a unit master row keyed by the trimmed Arabic name, using the same text as the English
    ''' name, when the lookup finds none.
    ''' </summary>
    Private Sub EnsureUnitDefinitionExists(arabicName As String)
        Dim safeArabic = (If(arabicName, "")).Trim()
        If safeArabic = "" Then Exit Sub
        If ProductUnitHelper.GetUnitDefinitionByArabicName(safeArabic) IsNot Nothing Then Exit Sub

        ' This insert uses its own connection outside the apply transaction, so an added unit row
        ' remains even if the product apply later rolls back. The IF NOT EXISTS guard stops a
        ' duplicate if the row appeared after the lookup above.
        Using connection As New SqlConnection(ModCS.cs)
            connection.Open()
            Using command As New SqlCommand("IF NOT EXISTS (SELECT 1 FROM dbo.UnitMaster WHERE ArabicName=@ArabicName) INSERT INTO dbo.UnitMaster(ArabicName, EnglishName) VALUES (@ArabicName, @EnglishName)", connection)
                command.Parameters.AddWithValue("@ArabicName", safeArabic)
                command.Parameters.AddWithValue("@EnglishName", safeArabic)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Builds a new ProductUnitInfo instead of changing the payload's copy. Unit IDs from the
    ''' source are not copied; they are looked up by name in the local unit master.
    ''' </summary>
    Private Function CloneUnitInfoWithResolvedIds(source As ProductUnitHelper.ProductUnitInfo) As ProductUnitHelper.ProductUnitInfo
        Dim cloned As New ProductUnitHelper.ProductUnitInfo()
        If source Is Nothing Then Return cloned

        cloned.LargeUnitName = (If(source.LargeUnitName, "")).Trim()
        cloned.MediumUnitName = (If(source.MediumUnitName, "")).Trim()
        cloned.SmallUnitName = (If(source.SmallUnitName, "")).Trim()
        cloned.LargeUnitQty = source.LargeUnitQty
        cloned.MediumUnitQty = source.MediumUnitQty
        cloned.SmallUnitQty = source.SmallUnitQty
        ' A null default sales or purchase unit becomes "Large"; quantities are copied unchanged.
        cloned.DefaultSalesUnit = If(source.DefaultSalesUnit, "Large")
        cloned.DefaultPurchaseUnit = If(source.DefaultPurchaseUnit, "Large")

        Dim largeDef = ProductUnitHelper.GetUnitDefinitionByArabicName(cloned.LargeUnitName)
        Dim mediumDef = ProductUnitHelper.GetUnitDefinitionByArabicName(cloned.MediumUnitName)
        Dim smallDef = ProductUnitHelper.GetUnitDefinitionByArabicName(cloned.SmallUnitName)
        ' A name with no local definition gets ID 0 before NormalizeUnitInfo runs on the clone.
        cloned.LargeUnitID = If(largeDef Is Nothing, 0, largeDef.UnitID)
        cloned.MediumUnitID = If(mediumDef Is Nothing, 0, mediumDef.UnitID)
        cloned.SmallUnitID = If(smallDef Is Nothing, 0, smallDef.UnitID)
        ProductUnitHelper.NormalizeUnitInfo(cloned)
        Return cloned

    End Function

    ''' <summary>
    ''' Trims the text, returns DBNull for null or blank text, and cuts it to maxLength when that is
    ''' positive. For example, "  abcdef " with 3 gives "abc", while -1 keeps the full text.
    ''' </summary>
    Private Function DbNullableText(value As String, maxLength As Integer) As Object
        Dim safeValue = (If(value, "")).Trim()
        If safeValue = "" Then Return DBNull.Value
        If maxLength > 0 AndAlso safeValue.Length > maxLength Then
            safeValue = safeValue.Substring(0, maxLength)
        End If
        Return safeValue
    End Function

    ''' <summary>
    ''' Returns a DateTime value as it is and parses any other value from its trimmed text using the
    ''' current culture. It returns Nothing for Nothing, DBNull or text that does not parse.
    ''' </summary>
    Private Function ConvertToNullableDateValue(value As Object) As DateTime?
        If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
        If TypeOf value Is DateTime Then Return CType(value, DateTime)

        Dim parsedValue As DateTime
        If DateTime.TryParse(value.ToString().Trim(), parsedValue) Then
            Return parsedValue
        End If
        Return Nothing
    End Function

End Module

' Prepares product data for migration into the target database, all on one connection and one
' transaction. The Ensure…DefinitionsForRows functions collect the distinct reference names
' (groups, descriptions, usage causes, producer companies, active ingredients) from the source
' rows, upsert them, and reload each table as a name-to-ID dictionary. BuildProductStageDataTable
' turns the source rows into a DataTable, using those dictionaries to fill the foreign-key
' columns. CreateProductMigrationStageTable must run before BulkCopyProductMigrationStage, because
' the bulk copy writes into the #MigrationProductStage temp table it creates.
' BulkCopyBarcodeMigrationStage builds and fills #MigrationBarcodeStage in the same way, and both
' temp tables are visible only on this session's connection.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports ClosedXML.Excel

Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Upserts every distinct name the rows supply for one reference table, then returns a map of
    ''' the whole table, so names that already existed are included too. The map's keys come from
    ''' NormalizeLookupKey, not from the trimmed names that were inserted.
    ''' </summary>
    Private Function EnsureSingleColumnLookupNamesForRows(connection As SqlConnection, transaction As SqlTransaction, rows As IEnumerable(Of SourceProductMigrationRow), tableName As String, idColumn As String, nameColumn As String, valueSelector As Func(Of SourceProductMigrationRow, String)) As Dictionary(Of String, Integer)
        ' The comparer is case-insensitive, so "Abc" and "ABC" from different rows are upserted
        ' only once.
        Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Names are cut to the target column's length before being added to the set. Two names
        ' that differ only past that length therefore collapse into one entry, and the insert
        ' cannot overflow the column.
        Dim maxNameLength As Integer = GetTargetCharacterColumnLength(connection, transaction, tableName, nameColumn, 200)

        If rows IsNot Nothing AndAlso valueSelector IsNot Nothing Then
            For Each sourceRow In rows
                If sourceRow Is Nothing Then
                    Continue For
                End If

                Dim normalizedName As String = TrimToLength(valueSelector(sourceRow), maxNameLength)
                ' Blank or whitespace-only selections are skipped, so no empty name is ever
                ' inserted.
                If normalizedName <> "" Then
                    names.Add(normalizedName)
                End If
            Next
        End If

        ' The upsert is skipped when no row supplied a name, but the table is still loaded, so
        ' callers always get the existing entries.
        If names.Count > 0 Then
            UpsertSimpleLookupNames(connection, transaction, tableName, idColumn, nameColumn, names)
        End If

        Return LoadSingleColumnLookup(connection, transaction, tableName, idColumn, nameColumn)
    End Function

    ''' <summary>
    ''' Builds a case-insensitive map from NormalizeLookupKey(name) to the integer ID, covering
    ''' every row of the table. If any of the three identifiers is blank, the map comes back empty
    ''' without querying.
    ''' </summary>
    Private Function LoadSingleColumnLookup(connection As SqlConnection, transaction As SqlTransaction, tableName As String, idColumn As String, nameColumn As String) As Dictionary(Of String, Integer)
        Dim lookup As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

        If tableName.Trim() = "" OrElse idColumn.Trim() = "" OrElse nameColumn.Trim() = "" Then
            Return lookup
        End If

        ' Column names are escaped, while the table name is appended after "dbo." as given. ISNULL
        ' turns NULL names into empty strings, and LTRIM/RTRIM trims them on the server.
        Using command As New SqlCommand("SELECT " & EscapeSqlIdentifier(idColumn) & ", LTRIM(RTRIM(ISNULL(" & EscapeSqlIdentifier(nameColumn) & ", N''))) AS LookupName FROM dbo." & tableName, connection, transaction)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim originalName As String = reader("LookupName").ToString().Trim()
                    Dim normalizedKey As String = NormalizeLookupKey(originalName)
                    ' Rows whose key normalizes to empty are dropped. When two names share a key,
                    ' the first one read keeps its ID, and with no ORDER BY the server decides
                    ' which one that is.
                    If normalizedKey <> "" AndAlso Not lookup.ContainsKey(normalizedKey) Then
                        ' The ID is read by position (column 0) and converted to Int32, so the ID
                        ' column must hold integer-convertible values.
                        lookup.Add(normalizedKey, Convert.ToInt32(reader(0)))
                    End If
                End While
            End Using
        End Using

        Return lookup
    End Function

    ''' <summary>
    ''' Each thin wrapper binds one reference table and its ID and name columns to the source-row
    ''' field that feeds it. A null row yields "", which the shared routine then skips.
    ''' </summary>
    Private Function EnsureProductGroupDefinitionsForRows(connection As SqlConnection, transaction As SqlTransaction, rows As IEnumerable(Of SourceProductMigrationRow)) As Dictionary(Of String, Integer)
        Return EnsureSingleColumnLookupNamesForRows(connection, transaction, rows, "Product_groups", "GroupID", "GroupNameAr", Function(row) If(row Is Nothing, "", row.ScientificGroupName))
    End Function

    Private Function EnsureProductDescriptionDefinitionsForRows(connection As SqlConnection, transaction As SqlTransaction, rows As IEnumerable(Of SourceProductMigrationRow)) As Dictionary(Of String, Integer)
        ' The description table name comes from the SourceProgram2ProductDescriptionTableName
        ' constant rather than a literal.
        Return EnsureSingleColumnLookupNamesForRows(connection, transaction, rows, SourceProgram2ProductDescriptionTableName, "ProductDescriptionID", "ProductDescriptionNameAr", Function(row) If(row Is Nothing, "", row.ProductDescriptionName))
    End Function

    Private Function EnsureUsageCauseDefinitionsForRows(connection As SqlConnection, transaction As SqlTransaction, rows As IEnumerable(Of SourceProductMigrationRow)) As Dictionary(Of String, Integer)
        Return EnsureSingleColumnLookupNamesForRows(connection, transaction, rows, "Product_usage_causes", "UsageCauseID", "UsageCauseNameAr", Function(row) If(row Is Nothing, "", row.UsageCauseName))
    End Function

    Private Function EnsureProducerCompanyDefinitionsForRows(connection As SqlConnection, transaction As SqlTransaction, rows As IEnumerable(Of SourceProductMigrationRow)) As Dictionary(Of String, Integer)
        ' If the vendor table is absent, nothing is inserted and an empty map is returned.
        If Not TableExists(connection, transaction, "Companies_Vendor") Then
            Return New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        End If

        ' The vendor table's column names are discovered at run time. The first candidate that
        ' exists wins, so the order of each candidate array sets the priority.
        Dim columns = GetTableColumns(connection, transaction, "Companies_Vendor")
        Dim idColumn As String = FindFirstExistingColumn(columns, {"ID", "Id"})
        Dim nameColumn As String = FindFirstExistingColumn(columns, {"Name", "CompanyName", "VendorName", "ProducerName"})
        ' If no ID column or no name column is found, the table is left untouched and an empty map
        ' is returned.
        If idColumn = "" OrElse nameColumn = "" Then
            Return New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        End If

        Return EnsureSingleColumnLookupNamesForRows(connection, transaction, rows, "Companies_Vendor", idColumn, nameColumn, Function(row) If(row Is Nothing, "", row.ProducerCompanyName))
    End Function

    Private Function EnsureActiveIngredientDefinitionsForRows(connection As SqlConnection, transaction As SqlTransaction, rows As IEnumerable(Of SourceProductMigrationRow)) As Dictionary(Of String, Integer)
        Return EnsureSingleColumnLookupNamesForRows(connection, transaction, rows, "Product_active_ingredients", "ActiveIngredientID", "ActiveIngredientNameAr", Function(row) If(row Is Nothing, "", row.ActiveIngredientName))
    End Function

    ''' <summary>
    ''' Builds one DataRow per non-null source row. The column names must match
    ''' #MigrationProductStage exactly, because BulkCopyProductMigrationStage maps columns by name.
    ''' StageRowID, IsExisting, TargetPID, OldBarcode and BarcodeDropped are left out on purpose so
    ''' the server fills them with their identity, default or NULL values.
    ''' </summary>
    Private Function BuildProductStageDataTable(
            rows As IEnumerable(Of SourceProductMigrationRow),
            categorySubCategoryLookup As Dictionary(Of String, Integer),
            unitIdLookup As Dictionary(Of String, Integer),
            productGroupLookup As Dictionary(Of String, Integer),
            productDescriptionLookup As Dictionary(Of String, Integer),
            usageCauseLookup As Dictionary(Of String, Integer),
            producerCompanyLookup As Dictionary(Of String, Integer),
            activeIngredientLookup As Dictionary(Of String, Integer),
            productCodeMaxLength As Integer,
            barcodeMaxLength As Integer) As DataTable

        Dim table As New DataTable()
        table.Columns.Add("ProductCodeKey", GetType(String))
        table.Columns.Add("ProductCode", GetType(String))
        table.Columns.Add("Productname", GetType(String))
        table.Columns.Add("ProductNameAr", GetType(String))
        table.Columns.Add("Category", GetType(String))
        table.Columns.Add("SubCategoryID", GetType(Integer))
        table.Columns.Add("Description", GetType(String))
        table.Columns.Add("CostPrice", GetType(Decimal))
        table.Columns.Add("SellingPrice", GetType(Decimal))
        table.Columns.Add("Discount", GetType(Decimal))
        table.Columns.Add("VAT", GetType(Decimal))
        table.Columns.Add("ReorderPoint", GetType(Decimal))
        table.Columns.Add("OpeningStock", GetType(Decimal))
        table.Columns.Add("Barcode", GetType(String))
        table.Columns.Add("ShortCode", GetType(String))
        table.Columns.Add("ExpiryDate", GetType(DateTime))
        table.Columns.Add("ManufacturingDate", GetType(DateTime))
        table.Columns.Add("SellingPrice2", GetType(Decimal))
        table.Columns.Add("EmployeeId", GetType(Integer))
        table.Columns.Add("IsActive", GetType(Boolean))
        table.Columns.Add("CreatedAt", GetType(DateTime))
        table.Columns.Add("LastModifiedAt", GetType(DateTime))
        table.Columns.Add("LastModifiedByEmployeeId", GetType(Integer))
        table.Columns.Add("CostFinalPrice", GetType(Decimal))
        table.Columns.Add("ProductGroupID", GetType(Integer))
        table.Columns.Add("ProductDescriptionID", GetType(Integer))
        table.Columns.Add("UsageCauseID", GetType(Integer))
        table.Columns.Add("ProducerCompanyID", GetType(Integer))
        table.Columns.Add("ActiveIngredientID", GetType(Integer))
        table.Columns.Add("IsServiceProduct", GetType(Boolean))
        table.Columns.Add("HasExpiryTracking", GetType(Boolean))
        table.Columns.Add("IsShortProduct", GetType(Boolean))
        table.Columns.Add("IsDrugProduct", GetType(Boolean))
        table.Columns.Add("IsColdProduct", GetType(Boolean))
        table.Columns.Add("ProductOrigin", GetType(String))
        table.Columns.Add("LargeUnitID", GetType(Integer))
        table.Columns.Add("MediumUnitID", GetType(Integer))
        table.Columns.Add("SmallUnitID", GetType(Integer))
        table.Columns.Add("LargeUnitName", GetType(String))
        table.Columns.Add("MediumUnitName", GetType(String))
        table.Columns.Add("SmallUnitName", GetType(String))
        table.Columns.Add("LargeUnitQty", GetType(Decimal))
        table.Columns.Add("MediumUnitQty", GetType(Decimal))
        table.Columns.Add("SmallUnitQty", GetType(Decimal))
        table.Columns.Add("DefaultSalesUnit", GetType(String))
        table.Columns.Add("DefaultPurchaseUnit", GetType(String))

        ' One timestamp is taken for the whole batch, so every row gets the same CreatedAt and
        ' LastModifiedAt.
        Dim createdAt As DateTime = DateTime.Now

        For Each sourceRow In rows
            If sourceRow Is Nothing Then
                Continue For
            End If

            ' Each name column falls back to the other language. With NameAr "" and NameEn "X",
            ' both Productname and ProductNameAr become "X".
            Dim productNameAr As String = TrimToLength(If(sourceRow.NameAr <> "", sourceRow.NameAr, sourceRow.NameEn), 200)
            Dim productName As String = TrimToLength(If(sourceRow.NameEn <> "", sourceRow.NameEn, sourceRow.NameAr), 200)
            ' The source's PharmPriceText becomes the cost price, with 0 as the fallback when it
            ' cannot be parsed. Discount and CostFinalPrice are then derived from this value
            ' together with the selling price and VAT.
            Dim costPrice As Decimal = ParseFlexibleDecimal(sourceRow.PharmPriceText, 0D)
            Dim unitInfo As ProductUnitHelper.ProductUnitInfo = BuildUnitInfo(sourceRow)
            Dim sellingPrice As Decimal = ParseFlexibleDecimal(sourceRow.SellPriceText, 0D)
            ' The second selling price is always a copy of the first.
            Dim sellingPrice2 As Decimal = sellingPrice
            Dim discount As Decimal = CalculateImportedDiscountPercent(sellingPrice, costPrice)
            Dim vatPercent As Decimal = ParseFlexibleDecimal(sourceRow.TaxText, 0D)
            Dim costFinalPrice As Decimal = CalculateImportedCostFinalPrice(sellingPrice, costPrice, vatPercent)
            Dim categoryName As String = GetImportedCategoryName(sourceRow)
            Dim subCategoryId As Integer = ResolveImportedSubCategoryId(categoryName, categorySubCategoryLookup)
            ' When IsProgram2Selected is true, IntCodeText is passed first and Code2Text second;
            ' otherwise the two swap places. UserCodeText is passed last in both cases.
            Dim shortCode As String = If(IsProgram2Selected,
                PickImportedShortCode(sourceRow.IntCodeText, sourceRow.Code2Text, sourceRow.UserCodeText),
                PickImportedShortCode(sourceRow.Code2Text, sourceRow.IntCodeText, sourceRow.UserCodeText))

            Dim dr As DataRow = table.NewRow()
            ' The product code is normalized with NormalizeLookupKey, the same function
            ' BulkCopyBarcodeMigrationStage applies. This keeps product stage rows and barcode
            ' stage rows joinable on ProductCodeKey.
            dr("ProductCodeKey") = NormalizeLookupKey(sourceRow.ProductCode)
            ' The code is trimmed to the caller-supplied length. The stage column is NVARCHAR(50),
            ' so a limit above 50 would make the bulk copy fail on long codes.
            dr("ProductCode") = TrimToLength(sourceRow.ProductCode, productCodeMaxLength)
            dr("Productname") = productName
            ' An empty Arabic name becomes NULL, which the nullable stage column accepts.
            ' Productname has no such branch because its stage column is NOT NULL.
            dr("ProductNameAr") = If(productNameAr <> "", CType(productNameAr, Object), DBNull.Value)
            ' The 100-character limits used here and for ShortCode match the stage column sizes.
            dr("Category") = TrimToLength(categoryName, 100)
            ' SubCategoryID can be 0 when neither the category nor the default category resolves.
            ' The stage column is NOT NULL, so 0 stands in for a missing value.
            dr("SubCategoryID") = subCategoryId
            dr("Description") = DbStringOrNull(sourceRow.NotesText, -1)
            dr("CostPrice") = costPrice
            dr("SellingPrice") = sellingPrice
            dr("Discount") = discount
            dr("VAT") = vatPercent
            dr("ReorderPoint") = ParseFlexibleDecimal(sourceRow.ReorderPointText, 0D)
            ' Imported products always start with zero opening stock and no expiry or
            ' manufacturing dates.
            dr("OpeningStock") = 0D
            ' The barcode is cleaned and trimmed to barcodeMaxLength first. The stage column is
            ' NVARCHAR(100), so that limit must not exceed 100.
            dr("Barcode") = DbStringOrNull(CleanImportedBarcode(sourceRow.BarcodeText, barcodeMaxLength), -1)
            dr("ShortCode") = DbStringOrNull(shortCode, 100)
            dr("ExpiryDate") = DBNull.Value
            dr("ManufacturingDate") = DBNull.Value
            dr("SellingPrice2") = sellingPrice2
            dr("EmployeeId") = DBNull.Value
            ' IsActive passes True as the fallback argument, while every other flag parsed here
            ' passes False.
            dr("IsActive") = ParseFlexibleBoolean(sourceRow.ActiveText, True)
            dr("CreatedAt") = createdAt
            dr("LastModifiedAt") = createdAt
            dr("LastModifiedByEmployeeId") = DBNull.Value
            dr("CostFinalPrice") = costFinalPrice
            dr("ProductGroupID") = ResolveLookupId(sourceRow.ScientificGroupName, productGroupLookup)
            dr("ProductDescriptionID") = ResolveLookupId(sourceRow.ProductDescriptionName, productDescriptionLookup)
            dr("UsageCauseID") = ResolveLookupId(sourceRow.UsageCauseName, usageCauseLookup)
            dr("ProducerCompanyID") = ResolveLookupId(sourceRow.ProducerCompanyName, producerCompanyLookup)
            dr("ActiveIngredientID") = ResolveLookupId(sourceRow.ActiveIngredientName, activeIngredientLookup)
            dr("IsServiceProduct") = ParseFlexibleBoolean(sourceRow.ServiceText, False)
            dr("HasExpiryTracking") = ParseFlexibleBoolean(sourceRow.HasExpireText, False)
            ' IsShortProduct is never taken from the source and is always False.
            dr("IsShortProduct") = False
            dr("IsDrugProduct") = ParseFlexibleBoolean(sourceRow.IsMedicineText, False)
            dr("IsColdProduct") = ParseFlexibleBoolean(sourceRow.IsColdText, False)
            dr("ProductOrigin") = DbStringOrNull(NormalizeImportedProductOrigin(sourceRow.OriginText), 50)
            ' Unit IDs are resolved from the unit names in unitInfo, so a name missing from
            ' unitIdLookup affects only the ID columns. The name, quantity and default-unit
            ' columns are still written.
            dr("LargeUnitID") = ResolveUnitId(unitInfo.LargeUnitName, unitIdLookup)
            dr("MediumUnitID") = ResolveUnitId(unitInfo.MediumUnitName, unitIdLookup)
            dr("SmallUnitID") = ResolveUnitId(unitInfo.SmallUnitName, unitIdLookup)
            ' Unit names are trimmed to 50 and the default units to 10, matching the NOT NULL
            ' NVARCHAR(50) and NVARCHAR(10) stage columns.
            dr("LargeUnitName") = TrimToLength(unitInfo.LargeUnitName, 50)
            dr("MediumUnitName") = TrimToLength(unitInfo.MediumUnitName, 50)
            dr("SmallUnitName") = TrimToLength(unitInfo.SmallUnitName, 50)
            dr("LargeUnitQty") = unitInfo.LargeUnitQty
            dr("MediumUnitQty") = unitInfo.MediumUnitQty
            dr("SmallUnitQty") = unitInfo.SmallUnitQty
            dr("DefaultSalesUnit") = TrimToLength(unitInfo.DefaultSalesUnit, 10)
            dr("DefaultPurchaseUnit") = TrimToLength(unitInfo.DefaultPurchaseUnit, 10)
            table.Rows.Add(dr)
        Next

        Return table
    End Function

    ''' <summary>
    ''' Picks one of three category names from IsMedicineText. Blank or missing text gives the
    ''' default category; text parsed as true (with False as the fallback) gives the drug category.
    ''' Any other non-blank text, including text that cannot be parsed, gives the non-drug category.
    ''' </summary>
    Private Function GetImportedCategoryName(row As SourceProductMigrationRow) As String
        ' A null row is treated the same as blank medicine text.
        Dim medicineText As String = If(row Is Nothing, Nothing, row.IsMedicineText)
        If medicineText Is Nothing Then medicineText = ""

        Dim normalizedMedicineText As String = medicineText.Trim()
        If normalizedMedicineText = "" Then
            Return DefaultImportedCategoryName
        End If

        If ParseFlexibleBoolean(normalizedMedicineText, False) Then
            Return ImportedDrugCategoryName
        End If

        Return ImportedNonDrugCategoryName
    End Function

    ''' <summary>
    ''' Tries the row's category first, then the default imported category, and finally returns 0.
    ''' For example, if the drug category is missing from the lookup, a drug row gets the default
    ''' category's sub-category ID.
    ''' </summary>
    Private Function ResolveImportedSubCategoryId(categoryName As String, categorySubCategoryLookup As Dictionary(Of String, Integer)) As Integer
        Dim normalizedKey As String = NormalizeLookupKey(categoryName)
        ' Guarding both the blank key and a null lookup lets callers pass Nothing for the
        ' dictionary without an exception.
        If normalizedKey <> "" AndAlso categorySubCategoryLookup IsNot Nothing AndAlso categorySubCategoryLookup.ContainsKey(normalizedKey) Then
            Return categorySubCategoryLookup(normalizedKey)
        End If

        normalizedKey = NormalizeLookupKey(DefaultImportedCategoryName)
        If normalizedKey <> "" AndAlso categorySubCategoryLookup IsNot Nothing AndAlso categorySubCategoryLookup.ContainsKey(normalizedKey) Then
            Return categorySubCategoryLookup(normalizedKey)
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Creates the session-local product stage table. It must run on the same connection and
    ''' transaction, and before BulkCopyProductMigrationStage. COLLATE DATABASE_DEFAULT makes the
    ''' temp-table text columns use the current database's collation rather than tempdb's, so joins
    ''' against target tables do not hit collation conflicts.
    ''' </summary>
    Private Sub CreateProductMigrationStageTable(connection As SqlConnection, transaction As SqlTransaction)
        Dim sql As String =
            "CREATE TABLE #MigrationProductStage" & vbCrLf &
            "(" & vbCrLf &
            "    StageRowID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," & vbCrLf &
            "    ProductCodeKey NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    ProductCode NVARCHAR(50) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    Productname NVARCHAR(200) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    ProductNameAr NVARCHAR(200) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    Category NVARCHAR(100) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    SubCategoryID INT NOT NULL," & vbCrLf &
            "    Description NVARCHAR(MAX) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    CostPrice DECIMAL(18,4) NOT NULL," & vbCrLf &
            "    SellingPrice DECIMAL(18,4) NOT NULL," & vbCrLf &
            "    Discount DECIMAL(18,4) NOT NULL," & vbCrLf &
            "    VAT DECIMAL(18,4) NOT NULL," & vbCrLf &
            "    ReorderPoint DECIMAL(18,4) NOT NULL," & vbCrLf &
            "    OpeningStock DECIMAL(18,4) NOT NULL," & vbCrLf &
            "    Barcode NVARCHAR(100) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    ShortCode NVARCHAR(100) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    ExpiryDate DATETIME NULL," & vbCrLf &
            "    ManufacturingDate DATETIME NULL," & vbCrLf &
            "    SellingPrice2 DECIMAL(18,4) NOT NULL," & vbCrLf &
            "    EmployeeId INT NULL," & vbCrLf &
            "    IsActive BIT NOT NULL," & vbCrLf &
            "    CreatedAt DATETIME NOT NULL," & vbCrLf &
            "    LastModifiedAt DATETIME NOT NULL," & vbCrLf &
            "    LastModifiedByEmployeeId INT NULL," & vbCrLf &
            "    CostFinalPrice DECIMAL(18,4) NOT NULL," & vbCrLf &
            "    ProductGroupID INT NULL," & vbCrLf &
            "    ProductDescriptionID INT NULL," & vbCrLf &
            "    UsageCauseID INT NULL," & vbCrLf &
            "    ProducerCompanyID INT NULL," & vbCrLf &
            "    ActiveIngredientID INT NULL," & vbCrLf &
            "    IsServiceProduct BIT NOT NULL," & vbCrLf &
            "    HasExpiryTracking BIT NOT NULL," & vbCrLf &
            "    IsShortProduct BIT NOT NULL," & vbCrLf &
            "    IsDrugProduct BIT NOT NULL," & vbCrLf &
            "    IsColdProduct BIT NOT NULL," & vbCrLf &
            "    ProductOrigin NVARCHAR(50) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    LargeUnitID INT NULL," & vbCrLf &
            "    MediumUnitID INT NULL," & vbCrLf &
            "    SmallUnitID INT NULL," & vbCrLf &
            "    LargeUnitName NVARCHAR(50) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    MediumUnitName NVARCHAR(50) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    SmallUnitName NVARCHAR(50) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    LargeUnitQty DECIMAL(18,4) NOT NULL," & vbCrLf &
            "    MediumUnitQty DECIMAL(18,4) NOT NULL," & vbCrLf &
            "    SmallUnitQty DECIMAL(18,4) NOT NULL," & vbCrLf &
            "    DefaultSalesUnit NVARCHAR(10) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    DefaultPurchaseUnit NVARCHAR(10) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    IsExisting BIT NOT NULL CONSTRAINT DF_MigrationProductStage_IsExisting DEFAULT(0)," & vbCrLf &
            "    TargetPID INT NULL," & vbCrLf &
            "    OldBarcode NVARCHAR(100) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    BarcodeDropped BIT NOT NULL CONSTRAINT DF_MigrationProductStage_BarcodeDropped DEFAULT(0)" & vbCrLf &
            ");"
        ' Running CREATE TABLE a second time on the same session fails, because
        ' #MigrationProductStage already exists until it is dropped or the session ends.
        ExecuteSqlNonQuery(connection, transaction, sql)
    End Sub

    ''' <summary>
    ''' Copies the staged DataTable into #MigrationProductStage inside the caller's transaction.
    ''' </summary>
    Private Sub BulkCopyProductMigrationStage(connection As SqlConnection, transaction As SqlTransaction, stageTable As DataTable)
        Using bulkCopy As New SqlBulkCopy(connection, SqlBulkCopyOptions.Default, transaction)
            bulkCopy.DestinationTableName = "#MigrationProductStage"
            ' The batch size is the row count capped at 2000 and floored at 1. For example, 350
            ' rows give 350, 5000 rows give 2000, and 0 rows give 1, since a batch size of 0 would
            ' mean one single batch.
            bulkCopy.BatchSize = Math.Max(1, Math.Min(stageTable.Rows.Count, 2000))
            ' A timeout of 0 removes the time limit for large imports.
            bulkCopy.BulkCopyTimeout = 0
            ' Mappings are made by name, so the DataTable's column order does not matter. However,
            ' every DataTable column must exist in the temp table, or WriteToServer fails.
            For Each column As DataColumn In stageTable.Columns
                bulkCopy.ColumnMappings.Add(column.ColumnName, column.ColumnName)
            Next
            bulkCopy.WriteToServer(stageTable)
        End Using
    End Sub

    ''' <summary>
    ''' Creates #MigrationBarcodeStage and loads one row for every barcode entry of every source
    ''' row, keyed by the same normalized product code as the product stage. The table and its index
    ''' are created even when there are no barcodes, so later statements can always refer to them.
    ''' </summary>
    Private Sub BulkCopyBarcodeMigrationStage(connection As SqlConnection, transaction As SqlTransaction, rows As IEnumerable(Of SourceProductMigrationRow))
        ExecuteSqlNonQuery(
            connection,
            transaction,
            "CREATE TABLE #MigrationBarcodeStage" & vbCrLf &
            "(" & vbCrLf &
            "    ProductCodeKey NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    Barcode NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    InsertedAt DATETIME NULL," & vbCrLf &
            "    ObjectId INT NOT NULL" & vbCrLf &
            ");")

        Dim table As New DataTable()
        table.Columns.Add("ProductCodeKey", GetType(String))
        table.Columns.Add("Barcode", GetType(String))
        table.Columns.Add("InsertedAt", GetType(DateTime))
        table.Columns.Add("ObjectId", GetType(Integer))

        If rows IsNot Nothing Then
            For Each sourceRow In rows
                ' Null rows and rows without a barcode collection add nothing.
                If sourceRow Is Nothing OrElse sourceRow.AllBarcodes Is Nothing Then
                    Continue For
                End If

                Dim productKey As String = NormalizeLookupKey(sourceRow.ProductCode)
                For Each barcodeEntry In sourceRow.AllBarcodes
                    Dim dr As DataRow = table.NewRow()
                    dr("ProductCodeKey") = productKey
                    dr("Barcode") = barcodeEntry.Barcode
                    ' A missing InsertedAt becomes NULL, which the nullable column accepts.
                    ' Barcode and ObjectId are copied as given into NOT NULL columns.
                    dr("InsertedAt") = If(barcodeEntry.InsertedAt.HasValue, CType(barcodeEntry.InsertedAt.Value, Object), DBNull.Value)
                    dr("ObjectId") = barcodeEntry.ObjectId
                    table.Rows.Add(dr)
                Next
            Next
        End If

        ' The bulk copy and its log line are skipped when there are no barcodes. The count is
        ' formatted with the invariant culture, so 12345 is logged as "12,345".
        If table.Rows.Count > 0 Then
            AppendLog("- رفع " & table.Rows.Count.ToString("N0", CultureInfo.InvariantCulture) & " باركود دولي إلى جدول مؤقت...", False)
            Using bulkCopy As New SqlBulkCopy(connection, SqlBulkCopyOptions.Default, transaction)
                bulkCopy.DestinationTableName = "#MigrationBarcodeStage"
                ' A fixed 5000 is safe here because this block only runs with at least one row.
                bulkCopy.BatchSize = 5000
                bulkCopy.BulkCopyTimeout = 0
                For Each column As DataColumn In table.Columns
                    bulkCopy.ColumnMappings.Add(column.ColumnName, column.ColumnName)
                Next
                bulkCopy.WriteToServer(table)
            End Using
        End If

        ' The index on ProductCodeKey is built after the load, not maintained during insertion. It
        ' supports later lookups by product key.
        ExecuteSqlNonQuery(connection, transaction, "CREATE INDEX IX_MigrationBarcodeStage_Key ON #MigrationBarcodeStage (ProductCodeKey);")
    End Sub

End Class

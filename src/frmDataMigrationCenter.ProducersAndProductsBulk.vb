' Moves data from a source SQL Server database into the target database: usage-cause,
' active-ingredient and producer-company lookup names, plus product master rows. Each lookup
' migration reads its source values first and returns early with a log entry when there are none.
' Otherwise it prepares the target schema through DatabaseUpgradeHelper, writes inside one
' transaction and commits, or rolls back and rethrows. The bulk product path creates categories,
' sub-categories, units and other lookups inside a single transaction. It then builds an in-memory
' staging table, bulk-copies it, runs a staged upsert, and clears the unit caches after the commit
' succeeds.
Imports System.Data.SqlClient
Imports System.Globalization
Imports ClosedXML.Excel

Partial Public Class frmDataMigrationCenter
    Inherits Form

    ''' <summary>
    ''' Reads the usage-cause names from the source lookup table, using both the Arabic and the
    ''' English name columns. If the list is empty, the method logs and returns before any schema
    ''' work or target connection happens.
    ''' </summary>
    Private Sub ExecuteUsageCausesMigration()
        Dim usageCauseNames = LoadDistinctSourceLookupNames(SourceUsageGroupsTableName, "uc_name_ar", "uc_name_en")
        If usageCauseNames.Count = 0 Then
            AppendLog("استخدامات الأصناف: لا توجد بيانات صالحة للاستيراد.", False)
            Return
        End If

        Dim targetConnectionString = GetTargetConnectionString()
        ' The target schema must be ready before the upsert runs, so a False result aborts the
        ' step with an exception instead of writing into a table that may be missing.
        If Not DatabaseUpgradeHelper.EnsureProductMetadataSchema(targetConnectionString, True) Then
            Throw New InvalidOperationException("تعذر تجهيز جدول استخدامات الأصناف قبل التحويل.")
        End If

        Using targetConnection As New SqlConnection(targetConnectionString)
            targetConnection.Open()
            Using transaction = targetConnection.BeginTransaction()
                Try
                    ' All names are written under one transaction. The log then reports the total
                    ' synced count next to the new-row count, so 10 names with 3 new ones logs 10
                    ' and 3.
                    Dim inserted = UpsertSimpleLookupNames(targetConnection, transaction, "Product_usage_causes", "UsageCauseID", "UsageCauseNameAr", usageCauseNames)
                    transaction.Commit()
                    AppendLog($"استخدامات الأصناف: تمت مزامنة {usageCauseNames.Count.ToString("N0", CultureInfo.InvariantCulture)} اسم، والجديد {inserted.ToString("N0", CultureInfo.InvariantCulture)}.", False)
                Catch
                    ' If the rollback itself throws, that error is discarded. The bare Throw then
                    ' rethrows the original exception with its stack trace intact.
                    Try
                        transaction.Rollback()
                    Catch
                    End Try

                    Throw
                End Try
            End Using
        End Using
    End Sub

    Private Sub ExecuteActiveIngredientsMigration()
        ' When IsProgram2Selected is true, this whole step is skipped and only a log line is
        ' written.
        If IsProgram2Selected Then
            AppendLog("المواد الفعالة: تم التخطي في Program2 لعدم وجود جدول/حقل مستقل واضح لها في البيانات المرسلة.", False)
            Return
        End If

        lblStatusValue.Text = "جاري تجهيز المواد الفعالة"
        AppendLog("المواد الفعالة: جاري تحميل القيم المميزة من itm_effictive...", False)
        Dim activeIngredientNames = LoadDistinctSourceTextValues(SourceItemsTableName, "itm_effictive", 200)
        If activeIngredientNames.Count = 0 Then
            AppendLog("المواد الفعالة: لا توجد بيانات صالحة للاستيراد من itm_effictive.", False)
            Return
        End If

        Dim targetConnectionString = GetTargetConnectionString()
        If Not DatabaseUpgradeHelper.EnsureProductMetadataSchema(targetConnectionString, True) Then
            Throw New InvalidOperationException("تعذر تجهيز جدول المواد الفعالة قبل التحويل.")
        End If

        Using targetConnection As New SqlConnection(targetConnectionString)
            targetConnection.Open()
            Using transaction = targetConnection.BeginTransaction()
                Try
                    ' Uses the same shared upsert as the usage causes, against
                    ' Product_active_ingredients with its own ID and name columns.
                    Dim inserted = UpsertSimpleLookupNames(targetConnection, transaction, "Product_active_ingredients", "ActiveIngredientID", "ActiveIngredientNameAr", activeIngredientNames)
                    transaction.Commit()
                    AppendLog($"المواد الفعالة: تمت مزامنة {activeIngredientNames.Count.ToString("N0", CultureInfo.InvariantCulture)} قيمة، والجديد {inserted.ToString("N0", CultureInfo.InvariantCulture)}.", False)
                Catch
                    Try
                        transaction.Rollback()
                    Catch
                    End Try

                    Throw
                End Try
            End Using
        End Using
    End Sub

    Private Sub ExecuteProducerCompaniesMigration()
        ' The source table name is resolved again inside LoadSourceProducerCompanies, so the
        ' empty-result log message names the same table that was searched.
        Dim companyNames = LoadSourceProducerCompanies()
        If companyNames.Count = 0 Then
            AppendLog($"الشركات المنتجة: لا توجد بيانات صالحة للاستيراد من جدول {GetActiveSourceProducerCompaniesTableName()}.", False)
            Return
        End If

        Dim targetConnectionString = GetTargetConnectionString()
        If Not DatabaseUpgradeHelper.EnsureProductMetadataSchema(targetConnectionString, True) Then
            Throw New InvalidOperationException("تعذر تجهيز جدول الشركات المنتجة قبل التحويل.")
        End If

        Using targetConnection As New SqlConnection(targetConnectionString)
            targetConnection.Open()
            Using transaction = targetConnection.BeginTransaction()
                Try
                    ' Uses UpsertProducerCompanies instead of the shared lookup upsert because the
                    ' Companies_Vendor name and ID columns are discovered at run time.
                    Dim inserted = UpsertProducerCompanies(targetConnection, transaction, companyNames)
                    transaction.Commit()
                    AppendLog($"الشركات المنتجة: تمت مزامنة {companyNames.Count.ToString("N0", CultureInfo.InvariantCulture)} اسم، والجديد {inserted.ToString("N0", CultureInfo.InvariantCulture)}.", False)
                Catch
                    Try
                        transaction.Rollback()
                    Catch
                    End Try

                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns distinct company names in the order the reader yields them. The list is empty when
    ''' the source table is missing or when neither name column can be found.
    ''' </summary>
    Private Function LoadSourceProducerCompanies() As List(Of String)
        Dim companyNames As New List(Of String)()
        Dim tableName = GetActiveSourceProducerCompaniesTableName()

        Using sourceConnection As New SqlConnection(BuildSourceConnectionString())
            sourceConnection.Open()
            If Not TableExists(sourceConnection, tableName) Then
                Return companyNames
            End If

            Dim columnNames = GetTableColumns(sourceConnection, tableName)
            ' Candidate column names are tried in order and the first one present wins. The
            ' candidate lists differ depending on IsProgram2Selected, and an empty string means no
            ' candidate matched.
            Dim arabicColumn = If(IsProgram2Selected,
                                  FindFirstExistingColumn(columnNames, "co_name_ar", "company_name_ar", "name_ar", "name"),
                                  FindFirstExistingColumn(columnNames, "com_name_ar", "comp_name_ar", "companyname", "company_name", "name_ar", "name"))
            Dim englishColumn = If(IsProgram2Selected,
                                   FindFirstExistingColumn(columnNames, "co_name_en", "company_name_en", "name_en"),
                                   FindFirstExistingColumn(columnNames, "com_name_en", "name_en", "company_name_en"))
            ' One usable column is enough, because each row falls back from the Arabic value to
            ' the English value.
            If arabicColumn = "" AndAlso englishColumn = "" Then
                Return companyNames
            End If

            Using command As New SqlCommand("SELECT * FROM " & tableName, sourceConnection)
                Using reader = command.ExecuteReader()
                    ' The set is case-insensitive, so "Acme" followed by "ACME" keeps only "Acme".
                    Dim seenKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    While reader.Read()
                        ' Prefers the Arabic value and falls back to the English one. The result
                        ' passes through TrimToLength with 200 before duplicate checking, so the
                        ' comparison uses the shortened value.
                        Dim companyName = TrimToLength(FirstNonEmpty(GetOptionalReaderText(reader, arabicColumn), GetOptionalReaderText(reader, englishColumn)), 200)
                        ' HashSet.Add returns False for a name already seen, so later duplicates
                        ' and empty names are both skipped.
                        If companyName = "" OrElse Not seenKeys.Add(companyName) Then
                            Continue While
                        End If

                        companyNames.Add(companyName)
                    End While
                End Using
            End Using
        End Using

        Return companyNames
    End Function

    Private Function UpsertProducerCompanies(connection As SqlConnection, transaction As SqlTransaction, companyNames As IEnumerable(Of String)) As Integer
        ' A Nothing input or a target without Companies_Vendor yields 0 inserts rather than an
        ' error.
        If companyNames Is Nothing OrElse Not TableExists(connection, transaction, "Companies_Vendor") Then
            Return 0
        End If

        Dim columns = GetTableColumns(connection, transaction, "Companies_Vendor")
        Dim nameColumn = FindFirstExistingColumn(columns, "Name", "CompanyName", "VendorName", "ProducerName")
        If nameColumn = "" Then
            AppendLog("الشركات المنتجة: تعذر تحديد عمود الاسم في الجدول الهدف Companies_Vendor.", False)
            Return 0
        End If

        ' When an ID column exists but is not an identity column, IDs must be supplied by this
        ' method. When there is no ID column or it is an identity column, only the name is
        ' inserted.
        Dim idColumn = FindFirstExistingColumn(columns, "ID", "Id")
        Dim idIsIdentity = False
        If idColumn <> "" Then
            idIsIdentity = TableColumnIsIdentity(connection, transaction, "Companies_Vendor", idColumn)
        End If

        Dim inserted As Integer = 0
        Dim nextId As Integer = 0

        If idColumn <> "" AndAlso Not idIsIdentity Then
            ' The current maximum ID is read once, before the loop. For example, a maximum of 41
            ' makes the first new company 42 and the next 43.
            nextId = ExecuteSqlScalarInt(connection, transaction, $"SELECT ISNULL(MAX({EscapeSqlIdentifier(idColumn)}), 0) FROM dbo.Companies_Vendor")
        End If

        For Each rawCompanyName In companyNames
            ' Names are trimmed again here because any IEnumerable can be passed in, not only the
            ' list built by LoadSourceProducerCompanies.
            Dim companyName = rawCompanyName.Trim()
            If companyName = "" Then
                Continue For
            End If

            ' Stored names are trimmed and NULL is treated as empty before comparison. Case
            ' sensitivity follows the database collation of the name column.
            Dim alreadyExistsSql = $"SELECT COUNT(1) FROM dbo.Companies_Vendor WHERE LTRIM(RTRIM(ISNULL({EscapeSqlIdentifier(nameColumn)}, N'')))=@Name"
            Using existsCommand As New SqlCommand(alreadyExistsSql, connection, transaction)
                existsCommand.Parameters.AddWithValue("@Name", companyName)
                Dim existsResult = Convert.ToInt32(existsCommand.ExecuteScalar())
                ' Existing names are skipped before nextId is advanced, so manual IDs are handed
                ' out only to rows that are actually inserted and stay consecutive.
                If existsResult > 0 Then
                    Continue For
                End If
            End Using

            Dim insertSql As String
            If idColumn <> "" AndAlso Not idIsIdentity Then
                nextId += 1
                insertSql = $"INSERT INTO dbo.Companies_Vendor({EscapeSqlIdentifier(idColumn)}, {EscapeSqlIdentifier(nameColumn)}) VALUES(@ID, @Name)"
            Else
                insertSql = $"INSERT INTO dbo.Companies_Vendor({EscapeSqlIdentifier(nameColumn)}) VALUES(@Name)"
            End If

            Using insertCommand As New SqlCommand(insertSql, connection, transaction)
                If idColumn <> "" AndAlso Not idIsIdentity Then
                    insertCommand.Parameters.AddWithValue("@ID", nextId)
                End If

                insertCommand.Parameters.AddWithValue("@Name", companyName)
                insertCommand.ExecuteNonQuery()
            End Using

            ' Only real inserts are counted. The callers log this count as the number of new
            ' names.
            inserted += 1
        Next

        Return inserted
    End Function

    ''' <summary>
    ''' Maps one source row to a sync payload. Arabic and English names each fall back to the other,
    ''' and unparseable prices default to 0 through ParseFlexibleDecimal.
    ''' </summary>
    Private Function BuildTargetPayload(row As SourceProductMigrationRow, targetProductId As Integer) As ProductMasterSyncPayload
        Dim arabicName = If(row.NameAr <> "", row.NameAr, row.NameEn)
        Dim englishName = If(row.NameEn <> "", row.NameEn, row.NameAr)
        Dim purchasePrice = ParseFlexibleDecimal(row.PharmPriceText, 0D)
        Dim sellingPrice = ParseFlexibleDecimal(row.SellPriceText, 0D)
        ' The second selling price is always the same as the parsed selling price.
        Dim retailSellPrice = sellingPrice
        Dim discountPercent = CalculateImportedDiscountPercent(sellingPrice, purchasePrice)
        Dim vatPercent = ParseFlexibleDecimal(row.TaxText, 0D)
        Dim finalPrice = CalculateImportedCostFinalPrice(sellingPrice, purchasePrice, vatPercent)
        ' Both branches pass the same three codes to PickImportedShortCode. Only the order of
        ' IntCodeText and Code2Text differs, depending on IsProgram2Selected.
        Dim shortCode = If(IsProgram2Selected,
            PickImportedShortCode(row.IntCodeText, row.Code2Text, row.UserCodeText),
            PickImportedShortCode(row.Code2Text, row.IntCodeText, row.UserCodeText))

        ' Opening stock is always 0 and IsShortProduct always False. CreatedAt and LastModifiedAt
        ' both take the current local time, and the unit data comes from BuildUnitInfo.
        Dim payload As New ProductMasterSyncPayload() With {
            .PID = targetProductId,
            .ProductCode = row.ProductCode,
            .ProductName = englishName,
            .ProductNameAr = arabicName,
            .CategoryName = GetImportedCategoryName(row),
            .SubCategoryName = GetImportSubCategoryName(),
            .Description = row.NotesText,
            .CostPrice = purchasePrice,
            .SellingPrice = sellingPrice,
            .Discount = discountPercent,
            .VAT = vatPercent,
            .ReorderPoint = ParseFlexibleDecimal(row.ReorderPointText, 0D),
            .OpeningStock = 0D,
            .Barcode = CleanImportedBarcode(row.BarcodeText, 100),
            .ShortCode = shortCode,
            .SellingPrice2 = retailSellPrice,
            .IsActive = ParseFlexibleBoolean(row.ActiveText, True),
            .CreatedAt = Date.Now,
            .LastModifiedAt = Date.Now,
            .CostFinalPrice = finalPrice,
            .IsServiceProduct = ParseFlexibleBoolean(row.ServiceText, False),
            .HasExpiryTracking = ParseFlexibleBoolean(row.HasExpireText, False),
            .IsShortProduct = False,
            .IsDrugProduct = ParseFlexibleBoolean(row.IsMedicineText, False),
            .IsColdProduct = ParseFlexibleBoolean(row.IsColdText, False),
            .ProductOrigin = NormalizeImportedProductOrigin(row.OriginText),
            .UnitInfo = BuildUnitInfo(row)
        }

        Return payload
    End Function

    ''' <summary>
    ''' The discount is the margin as a percentage of the selling price. Selling 100 with purchase
    ''' 80 gives (20 / 100) * 100 = 20.0000. The result is 0 when the selling price is not positive,
    ''' the purchase price is negative, or purchase is at least selling, so the discount is never
    ''' negative.
    ''' </summary>
    Private Function CalculateImportedDiscountPercent(sellingPrice As Decimal, purchasePrice As Decimal) As Decimal
        If sellingPrice <= 0D OrElse purchasePrice < 0D OrElse purchasePrice >= sellingPrice Then
            Return 0D
        End If

        Return Math.Round(((sellingPrice - purchasePrice) / sellingPrice) * 100D, 4)
    End Function

    Private Function CalculateImportedCostFinalPrice(sellingPrice As Decimal, purchasePrice As Decimal, vatPercent As Decimal) As Decimal
        ' A negative VAT is treated as 0, so it can never raise the factor above the discount-only
        ' value.
        If vatPercent < 0D Then
            vatPercent = 0D
        End If

        ' Uses > where the discount helper uses >=. A purchase price equal to the selling price
        ' therefore falls through with a 0 discount: selling 100, purchase 100, VAT 14 gives 100 *
        ' 0.86 = 86.0000. Other invalid inputs return the purchase price rounded to 4 places.
        If sellingPrice <= 0D OrElse purchasePrice < 0D OrElse purchasePrice > sellingPrice Then
            Return Math.Round(purchasePrice, 4)
        End If

        ' Discount and VAT are added and applied to the selling price. Selling 100, purchase 80
        ' and VAT 14 give a discount of 20, a total of 34, a factor of 0.66 and a result of
        ' 66.0000.
        Dim discountPercent = CalculateImportedDiscountPercent(sellingPrice, purchasePrice)
        Dim totalPercentage = discountPercent + vatPercent
        Dim factor = 1D - (totalPercentage / 100D)
        ' When the combined percentage exceeds 100, the factor is clamped to 0, so the result is 0
        ' instead of negative.
        If factor < 0D Then
            factor = 0D
        End If

        Return Math.Round(sellingPrice * factor, 4)
    End Function

    Private Function BuildUnitInfo(row As SourceProductMigrationRow) As ProductUnitHelper.ProductUnitInfo
        ' Missing unit names cascade. An empty large unit takes the fixed Arabic default, medium
        ' falls back to large, and small falls back to medium, so all three names are always
        ' non-empty.
        Dim largeUnit = FirstNonEmpty(row.Unit1Key, "علبة")
        Dim mediumUnit = FirstNonEmpty(row.Unit2Key, largeUnit)
        Dim smallUnit = FirstNonEmpty(row.Unit3Key, mediumUnit)

        ' The large unit quantity is always 1. Medium comes from Unit12FactorText. Small comes
        ' from Unit13FactorText, falling back to Unit12FactorText and then to 1. Both are floored
        ' at 1 by Math.Max.
        Dim unitInfo As New ProductUnitHelper.ProductUnitInfo() With {
            .LargeUnitName = largeUnit,
            .MediumUnitName = mediumUnit,
            .SmallUnitName = smallUnit,
            .LargeUnitQty = 1D,
            .MediumUnitQty = Math.Max(1D, ParseFlexibleDecimal(row.Unit12FactorText, 1D)),
            .SmallUnitQty = Math.Max(1D, ParseFlexibleDecimal(row.Unit13FactorText, ParseFlexibleDecimal(row.Unit12FactorText, 1D))),
            .DefaultSalesUnit = "Large",
            .DefaultPurchaseUnit = "Large"
        }

        ' Keeps the small quantity from dropping below the medium quantity. Unit12 = 10 with
        ' Unit13 = 5 gives medium 10, and small is raised from 5 to 10.
        If unitInfo.SmallUnitQty < unitInfo.MediumUnitQty Then
            unitInfo.SmallUnitQty = unitInfo.MediumUnitQty
        End If

        Return unitInfo
    End Function

    Private Function ExecuteProductsMigrationBulk(targetConnectionString As String, rows As List(Of SourceProductMigrationRow)) As ProductMigrationExecutionSummary
        Dim summary As New ProductMigrationExecutionSummary()
        ' A Nothing or empty list returns an empty summary before any schema work or connection
        ' happens.
        If rows Is Nothing OrElse rows.Count = 0 Then
            Return summary
        End If

        ' The four schema steps each throw on a False result, so no product data is written
        ' against a partly prepared schema. The unit schema step that follows returns nothing that
        ' is checked.
        If Not DatabaseUpgradeHelper.EnsureCategoryRelationshipSchema(targetConnectionString, True) Then
            Throw New InvalidOperationException("تعذر تجهيز جدول التصنيفات قبل التحويل.")
        End If

        If Not DatabaseUpgradeHelper.EnsureProductMetadataSchema(targetConnectionString, True) Then
            Throw New InvalidOperationException("تعذر تجهيز جدول بيانات الأصناف الإضافية قبل التحويل.")
        End If

        If Not DatabaseUpgradeHelper.EnsureProductAdvancedFlagsSchema(targetConnectionString) Then
            Throw New InvalidOperationException("تعذر تجهيز خصائص الأصناف المتقدمة قبل التحويل.")
        End If

        If Not DatabaseUpgradeHelper.EnsureProductOriginSchema(targetConnectionString, True) Then
            Throw New InvalidOperationException("تعذر تجهيز حقل منشأ الصنف قبل التحويل.")
        End If

        ProductUnitHelper.EnsureProductUnitSchema()

        Using connection As New SqlConnection(targetConnectionString)
            connection.Open()
            ' SQL Server then waits up to 120000 ms (two minutes) for a lock. A longer wait fails
            ' with error 1222, which the handler below turns into a readable message. The setting
            ' is made on the session before the transaction begins.
            ExecuteSqlNonQuery(connection, Nothing, "SET LOCK_TIMEOUT 120000;")

            Using transaction As SqlTransaction = connection.BeginTransaction()
                Try
                    AppendLog("- تجهيز التصنيفات...", False)
                    ' Every lookup is created or loaded before the staging table is built, because
                    ' BuildProductStageDataTable needs their IDs. Running inside the same
                    ' transaction keeps them uncommitted if any later step fails.
                    Dim categoryLookup = EnsureImportCategoryAndSubCategoryLookup(connection, transaction, rows)
                    AppendLog("- تجهيز الوحدات...", False)
                    Dim unitLookup = EnsureUnitDefinitionsForRows(connection, transaction, rows)
                    AppendLog("- تجهيز المجموعات والأشكال والاستخدامات والشركات والمواد الفعالة...", False)
                    Dim groupLookup = EnsureProductGroupDefinitionsForRows(connection, transaction, rows)
                    Dim descriptionLookup = EnsureProductDescriptionDefinitionsForRows(connection, transaction, rows)
                    Dim usageCauseLookup = EnsureUsageCauseDefinitionsForRows(connection, transaction, rows)
                    Dim producerCompanyLookup = EnsureProducerCompanyDefinitionsForRows(connection, transaction, rows)
                    Dim activeIngredientLookup = EnsureActiveIngredientDefinitionsForRows(connection, transaction, rows)
                    ' Reads the target column lengths for ProductCode and Barcode, passing 30 as
                    ' the default value, so the staging data can be sized to the target columns.
                    Dim targetProductCodeLength = GetTargetCharacterColumnLength(connection, transaction, "Product", "ProductCode", 30)
                    Dim targetBarcodeLength = GetTargetCharacterColumnLength(connection, transaction, "Product", "Barcode", 30)
                    AppendLog("- تجهيز بيانات الأصناف في الذاكرة...", False)
                    Dim stagingTable = BuildProductStageDataTable(rows, categoryLookup, unitLookup, groupLookup, descriptionLookup, usageCauseLookup, producerCompanyLookup, activeIngredientLookup, targetProductCodeLength, targetBarcodeLength)
                    AppendLog("- رفع " & stagingTable.Rows.Count.ToString("N0", CultureInfo.InvariantCulture) & " صنف إلى جدول مؤقت...", False)
                    ' The order matters: the stage table must exist before the product bulk copy.
                    ' Barcodes are copied next, and the upsert that produces the summary runs
                    ' last, all under one transaction.
                    CreateProductMigrationStageTable(connection, transaction)
                    BulkCopyProductMigrationStage(connection, transaction, stagingTable)
                    BulkCopyBarcodeMigrationStage(connection, transaction, rows)
                    AppendLog("- حفظ الأصناف في جدول الأصناف...", False)
                    summary = ExecuteProductStageUpsert(connection, transaction)
                    transaction.Commit()
                Catch exSql As SqlException When exSql.Number = 1222
                    Try
                        transaction.Rollback()
                    Catch
                    End Try
                    Throw New InvalidOperationException("قاعدة الاستقبال مشغولة بعملية أخرى (جدول مقفول أكثر من دقيقتين)." & vbCrLf & "اقفل أي شاشات مفتوحة أو أجهزة تانية شغالة على نفس القاعدة وأعد التحويل.", exSql)
                Catch
                    Try
                        transaction.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using

        ' Runs only when the commit succeeded, because every failure path above rethrows before
        ' this line is reached.
        ProductUnitHelper.InvalidateProductUnitCaches(0)

        AppendLog("تم تنفيذ رفع الأصناف دفعة واحدة على قاعدة الاستقبال.", False)
        Return summary
    End Function

    ''' <summary>
    ''' Resolves the default import category and its import sub-category as a single pair, returned
    ''' through the ByRef arguments.
    ''' </summary>
    Private Sub EnsureImportCategoryAndSubCategory(connection As SqlConnection, transaction As SqlTransaction, ByRef categoryId As Integer, ByRef subCategoryId As Integer)
        categoryId = EnsureTargetCategoryByName(connection, transaction, DefaultImportedCategoryName)
        subCategoryId = EnsureTargetSubCategory(connection, transaction, subCategoryId:=0, subCategoryName:=GetImportSubCategoryName(), categoryName:=DefaultImportedCategoryName, categoryId:=categoryId)
    End Sub

    ''' <summary>
    ''' Maps each distinct category name from the rows to the ID of the import sub-category under
    ''' that category. When no row has a category name, only the default category is used.
    ''' </summary>
    Private Function EnsureImportCategoryAndSubCategoryLookup(connection As SqlConnection, transaction As SqlTransaction, rows As IEnumerable(Of SourceProductMigrationRow)) As Dictionary(Of String, Integer)
        Dim lookup As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Dim categoryNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        If rows IsNot Nothing Then
            For Each row In rows
                Dim categoryName = GetImportedCategoryName(row)
                If categoryName <> "" Then
                    categoryNames.Add(categoryName)
                End If
            Next
        End If

        If categoryNames.Count = 0 Then
            categoryNames.Add(DefaultImportedCategoryName)
        End If

        For Each categoryName In categoryNames
            Dim categoryId = EnsureTargetCategoryByName(connection, transaction, categoryName)
            Dim subCategoryId = EnsureTargetSubCategory(connection, transaction, subCategoryId:=0, subCategoryName:=GetImportSubCategoryName(), categoryName:=categoryName, categoryId:=categoryId)
            ' Keyed by NormalizeLookupKey. If two names normalize to the same key, the later
            ' sub-category ID overwrites the earlier one.
            lookup(NormalizeLookupKey(categoryName)) = subCategoryId
        Next

        Return lookup
    End Function

    Private Function EnsureTargetCategoryByName(connection As SqlConnection, transaction As SqlTransaction, categoryName As String) As Integer
        ' The name is passed through TrimToLength with 100. An empty result becomes the fixed
        ' Arabic general name, so a category always has a name.
        Dim normalizedName = TrimToLength(categoryName, 100)
        If normalizedName = "" Then
            normalizedName = "عام"
        End If

        ' Matches against trimmed stored names with NULL treated as empty. TOP 1 picks one row
        ' when duplicates exist.
        Using command As New SqlCommand("SELECT TOP 1 CategoryID FROM dbo.Category WHERE LTRIM(RTRIM(ISNULL(CategoryName, N'')))=@CategoryName", connection, transaction)
            command.Parameters.AddWithValue("@CategoryName", normalizedName)
            Dim result = command.ExecuteScalar()
            If result IsNot Nothing AndAlso result IsNot DBNull.Value Then
                Return Convert.ToInt32(result)
            End If
        End Using

        ' SCOPE_IDENTITY gives the new CategoryID only when that column is an identity column, and
        ' the value is read in the same batch as the insert.
        Using command As New SqlCommand("INSERT INTO dbo.Category(CategoryName) VALUES(@CategoryName); SELECT CAST(SCOPE_IDENTITY() AS INT);", connection, transaction)
            command.Parameters.AddWithValue("@CategoryName", normalizedName)
            Return Convert.ToInt32(command.ExecuteScalar())
        End Using
    End Function

    Private Function EnsureTargetSubCategory(connection As SqlConnection, transaction As SqlTransaction, subCategoryId As Integer, subCategoryName As String, categoryName As String, categoryId As Integer) As Integer
        ' The sub-category name falls back first to the category name and then to the fixed
        ' general name, so it is never empty.
        Dim normalizedSubCategoryName = TrimToLength(subCategoryName, 100)
        If normalizedSubCategoryName = "" Then
            normalizedSubCategoryName = TrimToLength(categoryName, 100)
        End If
        If normalizedSubCategoryName = "" Then
            normalizedSubCategoryName = "عام"
        End If

        ' The lookup is scoped to CategoryID, so the same sub-category name under two different
        ' categories becomes two separate rows.
        Using command As New SqlCommand("SELECT TOP 1 ID FROM dbo.SubCategory WHERE LTRIM(RTRIM(ISNULL(SubCategoryName, N'')))=@SubCategoryName AND CategoryID=@CategoryID", connection, transaction)
            command.Parameters.AddWithValue("@SubCategoryName", normalizedSubCategoryName)
            command.Parameters.AddWithValue("@CategoryID", categoryId)
            Dim result = command.ExecuteScalar()
            If result IsNot Nothing AndAlso result IsNot DBNull.Value Then
                Return Convert.ToInt32(result)
            End If
        End Using

        ' Every caller in this file passes 0, so the ID is computed as MAX(ID) + 1. A current
        ' maximum of 7 gives 8.
        If subCategoryId <= 0 Then
            Using command As New SqlCommand("SELECT ISNULL(MAX(ID), 0) + 1 FROM dbo.SubCategory", connection, transaction)
                subCategoryId = Convert.ToInt32(command.ExecuteScalar())
            End Using
        End If

        Using command As New SqlCommand("INSERT INTO dbo.SubCategory(ID, SubCategoryName, Category, CategoryID) VALUES(@ID, @SubCategoryName, @CategoryName, @CategoryID)", connection, transaction)
            command.Parameters.AddWithValue("@ID", subCategoryId)
            command.Parameters.AddWithValue("@SubCategoryName", normalizedSubCategoryName)
            ' The category name is stored as text beside CategoryID, shortened the same way as the
            ' name used for lookup.
            command.Parameters.AddWithValue("@CategoryName", TrimToLength(categoryName, 100))
            command.Parameters.AddWithValue("@CategoryID", categoryId)
            command.ExecuteNonQuery()
        End Using

        Return subCategoryId
    End Function

    Private Function EnsureUnitDefinitionsForRows(connection As SqlConnection, transaction As SqlTransaction, rows As IEnumerable(Of SourceProductMigrationRow)) As Dictionary(Of String, Integer)
        Dim unitNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' Unit names are gathered through BuildUnitInfo, so the default names are registered too.
        ' Each name is cut to 50 characters, null rows are skipped, and duplicates collapse
        ' case-insensitively.
        For Each row In rows
            If row Is Nothing Then
                Continue For
            End If

            Dim unitInfo = BuildUnitInfo(row)
            For Each unitName In New String() {
                TrimToLength(unitInfo.LargeUnitName, 50),
                TrimToLength(unitInfo.MediumUnitName, 50),
                TrimToLength(unitInfo.SmallUnitName, 50)}
                If unitName <> "" Then
                    unitNames.Add(unitName)
                End If
            Next
        Next

        For Each unitName In unitNames
            ' Inserts only when no trimmed ArabicName already matches. The same text is used as
            ' both the Arabic and the English name.
            Using command As New SqlCommand("IF NOT EXISTS (SELECT 1 FROM dbo.UnitMaster WHERE LTRIM(RTRIM(ArabicName))=@ArabicName) INSERT INTO dbo.UnitMaster(ArabicName, EnglishName) VALUES (@ArabicName, @EnglishName)", connection, transaction)
                command.Parameters.AddWithValue("@ArabicName", unitName)
                command.Parameters.AddWithValue("@EnglishName", unitName)
                command.ExecuteNonQuery()
            End Using
        Next

        ' Reloads the whole UnitMaster table rather than tracking inserts, so the lookup also
        ' covers units that existed before this run.
        Return LoadUnitIdLookup(connection, transaction)
    End Function

    ''' <summary>
    ''' Keys are normalized names mapped to UnitID. Rows with an empty key are skipped.
    ''' </summary>
    Private Function LoadUnitIdLookup(connection As SqlConnection, transaction As SqlTransaction) As Dictionary(Of String, Integer)
        Dim lookup As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Using command As New SqlCommand("SELECT UnitID, LTRIM(RTRIM(ISNULL(ArabicName, N''))) AS ArabicName FROM dbo.UnitMaster", connection, transaction)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim name = reader("ArabicName").ToString().Trim()
                    Dim key = NormalizeLookupKey(name)
                    ' When several rows normalize to the same key, the first one read is kept.
                    ' With no ORDER BY, which row comes first depends on the order the server
                    ' returns them.
                    If key <> "" AndAlso Not lookup.ContainsKey(key) Then
                        lookup.Add(key, Convert.ToInt32(reader("UnitID")))
                    End If
                End While
            End Using
        End Using
        Return lookup
    End Function
End Class

' Handles the product, unit and customer stages of the migration: it reads rows from the source
' SQL Server database (or from the RX source when that is selected), cleans and de-duplicates them
' in memory, then writes them to the target database. Products are gathered by
' LoadEligibleSourceProducts, which attaches barcodes on the same open connection before
' ExecuteProductsMigration hands the list to a single bulk call. The product list is passed on to
' the unit stage, which merges it with the source units table. Units and customers are bulk-copied
' into session temp tables and merged with set-based SQL inside one transaction. Customer payment
' methods are loaded, mapped and then applied to matching target customers. All of these methods
' share the form's source-selection flags (IsRxSelected, IsProgram1Selected, IsProgram2Selected),
' its log and its grid, progress bar and status controls.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports ClosedXML.Excel
Imports Renci.SshNet

Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes a yes/no report of what the schema probe found. The RX branch reports only the items,
    ''' customers and vendors sheets. For Program2 the names line reports the direct name columns
    ''' instead of a separate names table, and the three cat_n column lines are left out.
    ''' </summary>
    Private Sub AppendSchemaSummary(info As SourceSchemaInfo)
        If IsRxSelected Then
            AppendLog("مصدر RX: " & RxFolder(), False)
            AppendLog("- شيت الأصناف: " & ToArabicYesNo(info.HasItemsTable) & " · العملاء: " & ToArabicYesNo(info.HasCustomersTable) & " · الموردين: " & ToArabicYesNo(info.HasVendorsTable), False)
        Else
            AppendLog("نتيجة فحص الجداول:", False)
            AppendLog("- " & GetActiveSourceItemsTableName() & ": " & ToArabicYesNo(info.HasItemsTable), False)
            ' For Program2 this line shows yes when either the direct Arabic or the direct English
            ' name column exists; otherwise it depends only on whether the separate names table
            ' was found.
            AppendLog("- " & If(IsProgram2Selected, "Product name columns", SourceItemNamesTableName) & ": " & ToArabicYesNo(If(IsProgram2Selected, info.HasDirectProductNameAr OrElse info.HasDirectProductNameEn, info.HasCatNamesTable)), False)
            AppendLog("- " & GetActiveSourceUnitsTableName() & ": " & ToArabicYesNo(info.HasUnitsTable), False)
            AppendLog("- " & GetActiveSourceCustomersTableName() & ": " & ToArabicYesNo(info.HasCustomersTable), False)
            AppendLog("- " & GetActiveSourceStoresTableName() & ": " & ToArabicYesNo(info.HasStoresTable), False)
            AppendLog("- " & GetActiveSourceVendorsTableName() & ": " & ToArabicYesNo(info.HasVendorsTable), False)
            AppendLog("- " & GetActiveSourceCompanyInfoTableName() & ": " & ToArabicYesNo(info.HasPharmacyInfoTable), False)
            AppendLog("- " & GetActiveSourceProducerCompaniesTableName() & ": " & ToArabicYesNo(info.HasProducerCompaniesTable), False)
            AppendLog("- Scientific_Groups: " & ToArabicYesNo(info.HasScientificGroupsTable), False)
            AppendLog("- " & GetActiveSourceProductDescriptionTableName() & ": " & ToArabicYesNo(info.HasItemFormatsTable), False)
            AppendLog("- Usage_Causes: " & ToArabicYesNo(info.HasUsageCausesTable), False)
            AppendLog("- كود الصنف: " & ToArabicYesNo(info.HasItemCode), False)
            AppendLog("- اسم عربي مباشر: " & ToArabicYesNo(info.HasDirectProductNameAr), False)
            AppendLog("- اسم إنجليزي مباشر: " & ToArabicYesNo(info.HasDirectProductNameEn), False)
            If Not IsProgram2Selected Then
                AppendLog("- cat_n.code: " & ToArabicYesNo(info.HasCatCode), False)
                AppendLog("- cat_n.name_ar: " & ToArabicYesNo(info.HasCatNameAr), False)
                AppendLog("- cat_n.name_en: " & ToArabicYesNo(info.HasCatNameEn), False)
            End If
            AppendLog("- التحويل الفعلي للأصناف: " & ToArabicYesNo(info.CanImportProducts), False)
            ' Discovery hints are added only when Program2 is selected and the probe concluded
            ' that products cannot be imported, so a successful probe keeps the log short.
            If IsProgram2Selected AndAlso Not info.CanImportProducts Then
                AppendProgram2DiscoveryHints()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Marks the grid row for one source table as ready or not ready. The row is matched on the
    ''' trimmed text in cell 1, ignoring case, and the flag is written to cell 3. Only the first
    ''' matching row changes. Nothing happens if the grid is missing or no row matches. The cell
    ''' indexes are fixed positions, so reordering the grid columns would break this method.
    ''' </summary>
    Private Sub SetMainTableReadyBySourceTable(sourceTableName As String, isReady As Boolean)
        If dgvMainTables Is Nothing Then
            Return
        End If

        For Each row As DataGridViewRow In dgvMainTables.Rows
            ' The placeholder new row has no real data behind it, so it is skipped.
            If row Is Nothing OrElse row.IsNewRow Then
                Continue For
            End If

            ' Convert.ToString returns an empty string for a null cell value, so Trim is safe here
            ' even on blank cells.
            Dim tableName As String = Convert.ToString(row.Cells(1).Value).Trim()
            If String.Equals(tableName, sourceTableName, StringComparison.OrdinalIgnoreCase) Then
                row.Cells(3).Value = isReady
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the products that can be imported. For RX the separate loader is used. Otherwise one
    ''' query built from the schema info is streamed row by row. The unit lookup is loaded first
    ''' because each kept row has its unit keys translated through it. Barcodes are attached
    ''' afterwards using the same connection.
    ''' </summary>
    Private Function LoadEligibleSourceProducts(info As SourceSchemaInfo) As List(Of SourceProductMigrationRow)
        If IsRxSelected Then Return RxLoadProducts()
        Dim result As New List(Of SourceProductMigrationRow)
        Dim uniqueProductCodes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Using connection As New SqlConnection(BuildSourceConnectionString())
            connection.Open()
            Dim unitLookup As Dictionary(Of String, String) = LoadSourceUnitLookup(connection, info)

            Dim productsSql As String = BuildSourceProductsSql(info)

            Using command As New SqlCommand(productsSql, connection)
                ' The products query is given 120 seconds, which is more than the default command
                ' timeout.
                command.CommandTimeout = 120
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        ' Most fields are kept as raw text at this point. The product code and the
                        ' three unit keys are normalized while being read, so that the
                        ' de-duplication and the unit lookup compare keys in the same form. The
                        ' origin text is normalized as well.
                        Dim rowItem As New SourceProductMigrationRow() With {
                            .ProductCode = NormalizeCode(reader("ProductCode")),
                            .NameAr = GetReaderText(reader, "NameAr"),
                            .NameEn = GetReaderText(reader, "NameEn"),
                            .NotesText = GetReaderText(reader, "NotesText"),
                            .HasExpireText = GetReaderText(reader, "HasExpireText"),
                            .IsMedicineText = GetReaderText(reader, "IsMedicineText"),
                            .ReorderPointText = GetReaderText(reader, "ReorderPointText"),
                            .SellPriceText = GetReaderText(reader, "SellPriceText"),
                            .PharmPriceText = GetReaderText(reader, "PharmPriceText"),
                            .TaxText = GetReaderText(reader, "TaxText"),
                            .SellTaxText = GetReaderText(reader, "SellTaxText"),
                            .ActiveText = GetReaderText(reader, "ActiveText"),
                            .ServiceText = GetReaderText(reader, "ServiceText"),
                            .OriginText = NormalizeImportedProductOrigin(GetReaderText(reader, "OriginText")),
                            .Code2Text = GetReaderText(reader, "Code2Text"),
                            .IntCodeText = GetReaderText(reader, "IntCodeText"),
                            .UserCodeText = GetReaderText(reader, "UserCodeText"),
                            .BarcodeText = GetReaderText(reader, "BarcodeText"),
                            .ScientificGroupName = GetReaderText(reader, "ScientificGroupName"),
                            .ProductDescriptionName = GetReaderText(reader, "ProductDescriptionName"),
                            .UsageCauseName = GetReaderText(reader, "UsageCauseName"),
                            .ProducerCompanyName = GetReaderText(reader, "ProducerCompanyName"),
                            .ActiveIngredientName = GetReaderText(reader, "ActiveIngredientName"),
                            .Unit1Key = NormalizeLookupKey(GetReaderText(reader, "Unit1Key")),
                            .Unit2Key = NormalizeLookupKey(GetReaderText(reader, "Unit2Key")),
                            .Unit3Key = NormalizeLookupKey(GetReaderText(reader, "Unit3Key")),
                            .Unit12FactorText = GetReaderText(reader, "Unit12FactorText"),
                            .Unit13FactorText = GetReaderText(reader, "Unit13FactorText")
                        }

                        ' A row with no code, or with neither an Arabic nor an English name, is
                        ' dropped. For example, code "A1" with both names blank never reaches the
                        ' result.
                        If rowItem.ProductCode = "" OrElse (rowItem.NameAr = "" AndAlso rowItem.NameEn = "") Then
                            Continue While
                        End If

                        ' The set ignores case, so codes such as "ab12" and "AB12" collide. The
                        ' first row read wins, which means the query's row order decides which
                        ' duplicate survives.
                        Dim normalizedCode As String = NormalizeLookupKey(rowItem.ProductCode)
                        If uniqueProductCodes.Contains(normalizedCode) Then
                            Continue While
                        End If

                        uniqueProductCodes.Add(normalizedCode)
                        ' Unit names are resolved only for rows that are kept, so the lookup is
                        ' not spent on rows that are discarded.
                        NormalizeSourceUnitNames(rowItem, unitLookup)

                        result.Add(rowItem)
                    End While
                End Using
            End Using

            ' This call runs after the products reader has been disposed. By default a
            ' SqlConnection allows only one open reader at a time, so running the barcode query on
            ' the same connection needs that reader closed first.
            LoadSourceItemBarcodes(connection, info, result)
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Attaches every valid source barcode to the product rows already loaded. It does nothing for
    ''' Program2, for an empty list, or when the schema lacks the objects table, the item id columns
    ''' or the barcode column.
    ''' </summary>
    Private Sub LoadSourceItemBarcodes(connection As SqlConnection, info As SourceSchemaInfo, rows As List(Of SourceProductMigrationRow))
        If IsProgram2Selected OrElse rows Is Nothing OrElse rows.Count = 0 Then
            Return
        End If

        If info Is Nothing OrElse Not (info.HasItemObjectsTable AndAlso info.HasItemId AndAlso info.HasItemObjectItemId) OrElse Not info.HasItemObjectBarcode Then
            Return
        End If

        ' The rows were already de-duplicated by normalized code, so each key here points to
        ' exactly one product row.
        Dim rowsByProductCode As New Dictionary(Of String, SourceProductMigrationRow)(StringComparer.OrdinalIgnoreCase)
        For Each rowItem As SourceProductMigrationRow In rows
            rowsByProductCode(NormalizeLookupKey(rowItem.ProductCode)) = rowItem
        Next

        ' This expression is reused in the WHERE clause, which keeps only values that are
        ' non-null, non-empty, contain only digits and are at least 6 characters long. NOT LIKE
        ' '%[^0-9]%' rejects any non-digit character. For example, "12345" is too short,
        ' "12-345678" contains a non-digit, and "6221234567890" passes.
        Dim barcodeSql As String = "LTRIM(RTRIM(CONVERT(NVARCHAR(100), io.io_itm_int)))"
        Dim itemExpression As String = "LTRIM(RTRIM(CONVERT(NVARCHAR(50), s.itm_code)))"
        ' When an optional column is missing it is replaced by a NULL or 0 constant. This keeps
        ' the result columns the same whatever the schema, so the reader code below does not have
        ' to change.
        Dim insertedExpression As String = If(info.HasItemObjectInsertDate, "io.sec_insert_date", "CAST(NULL AS DATETIME)")
        Dim objectIdExpression As String = If(info.HasItemObjectId, "io.io_id", "0")
        Dim sql As String = "SELECT " & itemExpression & " AS ProductCode, " & barcodeSql & " AS Barcode, " & insertedExpression & " AS InsertedAt, " & objectIdExpression & " AS ObjectId " &
            "FROM Item_Objects io INNER JOIN Item_Catalog s ON s.itm_id = io.io_itm_id " &
            "WHERE io.io_itm_int IS NOT NULL AND " & barcodeSql & " <> N'' AND " & barcodeSql & " NOT LIKE N'%[^0-9]%' AND LEN(" & barcodeSql & ") >= " & (6).ToString(CultureInfo.InvariantCulture)

        Dim totalBarcodeCount As Integer = 0

        Using command As New SqlCommand(sql, connection)
            ' The barcode scan covers the whole objects table joined to the catalog, so it is
            ' given 300 seconds.
            command.CommandTimeout = 300
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    Dim productKey As String = NormalizeLookupKey(GetReaderText(reader, "ProductCode"))
                    Dim rowItem As SourceProductMigrationRow = Nothing
                    ' Barcodes that belong to products not in the eligible list are ignored rather
                    ' than treated as errors.
                    If Not rowsByProductCode.TryGetValue(productKey, rowItem) Then
                        Continue While
                    End If

                    ' The barcode is cleaned again and capped at 60 characters; a value that comes
                    ' back empty is skipped.
                    Dim barcode As String = CleanImportedBarcode(GetReaderText(reader, "Barcode"), 60)
                    If barcode = "" Then
                        Continue While
                    End If

                    ' Every barcode is appended, not just one. A missing insert date becomes
                    ' Nothing and a missing object id becomes 0, so later code can still sort or
                    ' compare the entries.
                    rowItem.AllBarcodes.Add(New SourceBarcodeEntry() With {
                        .Barcode = barcode,
                        .InsertedAt = If(reader("InsertedAt") Is DBNull.Value, CType(Nothing, DateTime?), Convert.ToDateTime(reader("InsertedAt"))),
                        .ObjectId = If(reader("ObjectId") Is DBNull.Value, 0, Convert.ToInt32(reader("ObjectId")))
                    })
                    ' The count includes only barcodes actually attached to eligible products, not
                    ' every row the query returned.
                    totalBarcodeCount += 1
                End While
            End Using
        End Using

        AppendLog("الباركودات الدولية في المصدر: " & totalBarcodeCount.ToString("N0", CultureInfo.InvariantCulture) & " باركود (كلها هتتسجل للصنف، وآخر واحد على الكارت).", False)
    End Sub

    ''' <summary>
    ''' Runs the product upload as a single bulk operation. Because there is no per-row callback,
    ''' the progress bar stays at 0 during the upload and jumps to full when it ends. The inserted,
    ''' updated and failed counts come from the bulk summary. The status text and the message box
    ''' icon switch to the warning form when any row failed.
    ''' </summary>
    Private Sub ExecuteProductsMigration(rows As List(Of SourceProductMigrationRow))
        Dim targetConnectionString As String = GetTargetConnectionString()
        progressMigration.Minimum = 0
        progressMigration.Maximum = rows.Count
        progressMigration.Value = 0
        lblStatusValue.Text = "جاري رفع الأصناف"
        AppendLog("عدد الأصناف المراد تحويلها: " & rows.Count.ToString("N0", CultureInfo.InvariantCulture), False)
        AppendLog(GetProductEligibilitySummaryText(), False)
        AppendLog("طريقة التنفيذ: رفع دفعة واحدة على SQL لتسريع النقل بدلًا من الحفظ صنفًا بصنف.", False)
        AppendLog("بدء رفع الأصناف على قاعدة الاستقبال...", False)
        AppendLog("", False)

        ' The whole list goes through one call. Any exception it throws is not caught here, so it
        ' propagates to the caller.
        Dim executionSummary As ProductMigrationExecutionSummary = ExecuteProductsMigrationBulk(targetConnectionString, rows)

        progressMigration.Value = progressMigration.Maximum
        AppendLog("", False)
        AppendLog("ملخص التنفيذ:", False)
        AppendLog("- تمت الإضافة: " & executionSummary.InsertedCount.ToString("N0", CultureInfo.InvariantCulture), False)
        AppendLog("- تم التحديث: " & executionSummary.UpdatedCount.ToString("N0", CultureInfo.InvariantCulture), False)
        AppendLog("- عند إعادة التشغيل: الصنف الموجود بنفس ProductCode يتم تحديثه فقط ولا يضاف مرة ثانية.", False)
        AppendLog("- فشل: " & executionSummary.FailedCount.ToString("N0", CultureInfo.InvariantCulture), False)
        lblStatusValue.Text = If(executionSummary.FailedCount = 0, "اكتمل التحويل", "اكتمل مع أخطاء")

        MessageBox.Show("اكتمل تحويل الأصناف." & vbCrLf &
                        "إضافة: " & executionSummary.InsertedCount & vbCrLf &
                        "تحديث: " & executionSummary.UpdatedCount & vbCrLf &
                        "فشل: " & executionSummary.FailedCount,
                        "تحويل البيانات",
                        MessageBoxButtons.OK,
                        If(executionSummary.FailedCount = 0, MessageBoxIcon.Information, MessageBoxIcon.Warning))
    End Sub

    ''' <summary>
    ''' Collects the distinct unit names and merges them into the target unit table. Creating the
    ''' stage table, bulk copying into it and running the upsert all share one connection and one
    ''' transaction. A temp table exists only within its session, so splitting these steps across
    ''' connections would lose the staged rows.
    ''' </summary>
    Private Sub ExecuteUnitsMigration(info As SourceSchemaInfo, productRows As IEnumerable(Of SourceProductMigrationRow))
        Dim sourceUnits As List(Of SourceUnitMigrationRow) = LoadSourceUnits(info, productRows)
        If sourceUnits.Count = 0 Then
            AppendLog("الوحدات: لا توجد بيانات صالحة للاستيراد.", False)
            Return
        End If

        Dim targetConnectionString As String = GetTargetConnectionString()
        Using connection As New SqlConnection(targetConnectionString)
            connection.Open()

            Using transaction As SqlTransaction = connection.BeginTransaction()
                Try
                    CreateUnitMigrationStageTable(connection, transaction)
                    BulkCopyTable(connection, transaction, "#MigrationUnitStage", BuildUnitMigrationStageTable(sourceUnits))
                    ' The returned number counts only newly inserted units; the log also reports
                    ' the total number of names staged.
                    Dim insertedCount As Integer = ExecuteUnitStageUpsert(connection, transaction)
                    transaction.Commit()
                    AppendLog("الوحدات: تمت مزامنة " & sourceUnits.Count.ToString("N0", CultureInfo.InvariantCulture) & " وحدة، والجديد " & insertedCount.ToString("N0", CultureInfo.InvariantCulture) & ".", False)
                Catch
                    ' The rollback is wrapped in its own Try so that a failure while rolling back
                    ' cannot replace the original exception, which is rethrown below.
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
    ''' Builds the list of unit names from two sources. The first is the source units table, when it
    ''' exists with an Arabic name column. The second is the large, medium and small unit names
    ''' derived from each product. Every name is capped at 50 characters. One case-insensitive set
    ''' spans both sources, so a name keeps the spelling of its first occurrence, and names from the
    ''' table come before names from products.
    ''' </summary>
    Private Function LoadSourceUnits(info As SourceSchemaInfo, productRows As IEnumerable(Of SourceProductMigrationRow)) As List(Of SourceUnitMigrationRow)
        Dim result As New List(Of SourceUnitMigrationRow)
        Dim uniqueNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Dim unitsTableName As String = GetActiveSourceUnitsTableName()
        If info IsNot Nothing AndAlso info.HasUnitsTable AndAlso info.HasUnitsNameAr Then
            Using connection As New SqlConnection(BuildSourceConnectionString())
                connection.Open()

                ' The unit name column is named differently for Program2 than for the other
                ' sources.
                Dim nameExpression As String = If(IsProgram2Selected, "unit_name_ar", "u_name_ar")
                Dim sql As String = "SELECT DISTINCT LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(100), " & nameExpression & "), N''))) AS UnitName FROM " & unitsTableName & " " &
                    "WHERE LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(100), " & nameExpression & "), N''))) <> N''"

                Using command As New SqlCommand(sql, connection)
                    ' A CommandTimeout of 0 means the query waits indefinitely instead of timing
                    ' out.
                    command.CommandTimeout = 0
                    Using reader As SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            ' DISTINCT in SQL runs before this 50-character cut, so two long names
                            ' can become equal after trimming; the HashSet below absorbs those
                            ' collisions.
                            Dim unitName As String = TrimToLength(GetReaderText(reader, "UnitName"), 50)
                            If unitName = "" Then
                                Continue While
                            End If

                            If uniqueNames.Add(unitName) Then
                                result.Add(New SourceUnitMigrationRow() With {
                                    .UnitName = unitName
                                })
                            End If
                        End While
                    End Using
                End Using
            End Using
        End If

        If productRows IsNot Nothing Then
            For Each rowItem As SourceProductMigrationRow In productRows
                If rowItem Is Nothing Then
                    Continue For
                End If

                ' Each product's unit names are worked out through BuildUnitInfo, so units used by
                ' products are staged even when the units table lacks them.
                Dim unitInfo As ProductUnitHelper.ProductUnitInfo = BuildUnitInfo(rowItem)
                Dim unitNames() As String = {
                    TrimToLength(unitInfo.LargeUnitName, 50),
                    TrimToLength(unitInfo.MediumUnitName, 50),
                    TrimToLength(unitInfo.SmallUnitName, 50)
                }

                For Each unitName As String In unitNames
                    If unitName = "" Then
                        Continue For
                    End If

                    If uniqueNames.Add(unitName) Then
                        result.Add(New SourceUnitMigrationRow() With {
                            .UnitName = unitName
                        })
                    End If
                Next
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Shapes the unit names for the bulk copy into #MigrationUnitStage. The same name is written
    ''' to both the Arabic and the English column. Blank names are skipped.
    ''' </summary>
    Private Function BuildUnitMigrationStageTable(rows As IEnumerable(Of SourceUnitMigrationRow)) As DataTable
        Dim table As New DataTable()
        table.Columns.Add("ArabicName", GetType(String))
        table.Columns.Add("EnglishName", GetType(String))

        For Each rowItem As SourceUnitMigrationRow In rows
            If rowItem Is Nothing OrElse rowItem.UnitName.Trim() = "" Then
                Continue For
            End If

            Dim dataRow As DataRow = table.NewRow()
            dataRow("ArabicName") = TrimToLength(rowItem.UnitName, 50)
            dataRow("EnglishName") = TrimToLength(rowItem.UnitName, 50)
            table.Rows.Add(dataRow)
        Next

        Return table
    End Function

    ''' <summary>
    ''' Both columns use COLLATE DATABASE_DEFAULT so that they follow the target database's
    ''' collation rather than tempdb's. Without it, the join against UnitMaster could fail with a
    ''' collation conflict. The 50-character widths match the trimming done in C#.
    ''' </summary>
    Private Sub CreateUnitMigrationStageTable(connection As SqlConnection, transaction As SqlTransaction)
        ExecuteSqlNonQuery(connection, transaction,
            "CREATE TABLE #MigrationUnitStage" & vbCrLf &
            "(" & vbCrLf &
            "    ArabicName NVARCHAR(50) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    EnglishName NVARCHAR(50) COLLATE DATABASE_DEFAULT NOT NULL" & vbCrLf &
            ");")
    End Sub

    Private Function ExecuteUnitStageUpsert(connection As SqlConnection, transaction As SqlTransaction) As Integer
        Dim sql As String =
            "INSERT INTO dbo.UnitMaster(ArabicName, EnglishName)" & vbCrLf &
            "SELECT DISTINCT s.ArabicName, s.EnglishName" & vbCrLf &
            "FROM #MigrationUnitStage s" & vbCrLf &
            "LEFT OUTER JOIN dbo.UnitMaster u" & vbCrLf &
            "    ON LTRIM(RTRIM(ISNULL(u.ArabicName, N''))) = s.ArabicName" & vbCrLf &
            "WHERE LTRIM(RTRIM(ISNULL(s.ArabicName, N''))) <> N''" & vbCrLf &
            "  AND u.UnitID IS NULL;" & vbCrLf & vbCrLf &
            "SELECT @@ROWCOUNT;"

        Return ExecuteSqlScalarInt(connection, transaction, sql)
    End Function

    ''' <summary>
    ''' Logs one line per account row, reading the AccountType, AccountCode, AccountName and Balance
    ''' columns. Type 0 is shown as a cash box, 1 as a point of sale, and any other value as a bank.
    ''' The balance is shown with four decimals in invariant format.
    ''' </summary>
    Private Sub AppendFinanceMigrationPreview(rows As DataTable)
        AppendLog("مصدر الأرصدة: F_Cash_Store.fcs_current_balance. جدول Bank لتعريف البنك؛ لا يُنشأ منه رصيد إضافي.", False)

        For Each rowItem As DataRow In rows.Rows
            Dim typeText As String = If(CInt(rowItem("AccountType")) = 0, "خزنة", If(CInt(rowItem("AccountType")) = 1, "نقطة بيع", "بنك"))
            AppendLog(typeText & " | " & CStr(rowItem("AccountCode")) & " | " & CStr(rowItem("AccountName")) & " | الرصيد: " & CDec(rowItem("Balance")).ToString("N4", CultureInfo.InvariantCulture), False)
        Next

        AppendLog("يُحفظ رقم الحساب واسم البنك وعمولة الفيزا في ملاحظات الحساب. البنوك التي لا ترتبط بحساب في F_Cash_Store لا تملك رصيدًا في هذا المصدر.", False)
    End Sub

    ''' <summary>
    ''' Translates a source payment code into the target payment method code: 1→1, 2→4, 3→3, 4→2.
    ''' Text that is not numeric, or any other number, returns Nothing, and the caller counts that
    ''' row as skipped instead of guessing a default. For example, "2" gives 4 and "7" gives
    ''' Nothing.
    ''' </summary>
    Private Shared Function MapGeniusCustomerPayment(value As String) As Integer?
        Dim sourceCode As Integer
        If Not Integer.TryParse(value, sourceCode) Then Return Nothing
        Select Case sourceCode
            Case 1 : Return 1
            Case 2 : Return 4
            Case 3 : Return 3
            Case 4 : Return 2
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Loads customer payment methods from the Program1 source into a two-column table shaped for
    ''' #MigrationCustomerPayments. It refuses to run for other sources or when the code or payment
    ''' column is missing. Rows with an empty code or an unknown payment value are only counted and
    ''' skipped. An over-long or duplicate code stops the whole load, so no partial or ambiguous set
    ''' is ever applied.
    ''' </summary>
    Private Function LoadSourceCustomerPayments() As DataTable
        If Not IsProgram1Selected Then Throw New InvalidOperationException("نقل طرق الدفع فقط متاح لبرنامج 1.")
        Dim table As New DataTable()
        table.Columns.Add("CustomerCodeKey", GetType(String))
        table.Columns.Add("PaymentMethodCode", GetType(Integer))
        Dim ignored = 0
        Dim customerCodes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using connection As New SqlConnection(BuildSourceConnectionString())
            connection.Open()
            Dim columns As HashSet(Of String) = GetTableColumns(connection, GetActiveSourceCustomersTableName())
            If Not columns.Contains("cust_code") OrElse Not columns.Contains("cust_payment") Then Throw New InvalidOperationException("يلزم وجود cust_code و cust_payment في جدول Customer بالمصدر.")
            Using command As New SqlCommand("SELECT cust_code,cust_payment FROM dbo.Customer", connection)
                command.CommandTimeout = MigrationResetCommandTimeoutSeconds
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        ' The key is passed through both normalizers. It must end up in the same
                        ' form that joinSql produces from the target CustomerID; otherwise
                        ' customers will not match.
                        Dim code As String = NormalizeLookupKey(NormalizeCode(reader("cust_code")))
                        Dim paymentMethodCode As Integer? = MapGeniusCustomerPayment(GetOptionalReaderText(reader, "cust_payment"))
                        If code = "" OrElse Not paymentMethodCode.HasValue Then
                            ignored += 1
                            Continue While
                        End If
                        ' The 100-character limit matches the NVARCHAR(100) key column of the temp
                        ' table. Throwing here gives a clear message instead of a bulk-copy
                        ' failure later.
                        If code.Length > 100 Then Throw New InvalidOperationException("كود العميل أطول من الحد المسموح: " & code)
                        ' Two source rows with the same key would give conflicting payment
                        ' methods, and the temp table's primary key would reject them anyway.
                        If Not customerCodes.Add(code) Then Throw New InvalidOperationException("كود عميل مكرر بالمصدر: " & code & ". راجعه قبل نقل طرق الدفع.")
                        table.Rows.Add(code, paymentMethodCode.Value)
                    End While
                End Using
            End Using
        End Using
        AppendLog("طرق الدفع: تخطي " & ignored.ToString() & " سجل بكود فارغ أو طريقة دفع غير معروفة؛ لم يتم افتراض طريقة بديلة.", False)
        Return table
    End Function

    ''' <summary>
    ''' Applies the loaded payment methods to existing target customers. An empty table throws
    ''' instead of silently doing nothing. The schema is prepared before the transaction opens. A
    ''' Serializable transaction holds the matched customer rows steady between the duplicate check
    ''' and the update. If an exception occurs before Commit, disposing the transaction rolls it
    ''' back.
    ''' </summary>
    Private Sub ExecuteCustomerPaymentsOnlyMigration(rows As DataTable)
        If rows.Rows.Count = 0 Then Throw New InvalidOperationException("لا توجد طرق دفع صالحة للنقل.")
        Dim targetConnectionString As String = GetTargetConnectionString()
        DatabaseUpgradeHelper.EnsureCustomerContactAndPaymentSchema(targetConnectionString)
        Using connection As New SqlConnection(targetConnectionString)
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim updatedCount As Integer = UpdateCustomerPaymentsOnly(connection, transaction, rows)
                transaction.Commit()
                ' The skipped count assumes each staged key updated at most one customer, which
                ' the duplicate check in UpdateCustomerPaymentsOnly enforces.
                AppendLog("طرق الدفع فقط: تحديث " & updatedCount.ToString() & " عميل؛ تخطي " & (rows.Rows.Count - updatedCount).ToString() & " كود غير موجود بقاعدة الاستقبال.", False)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Stages the payment rows and updates matching customers. The primary key and the CHECK
    ''' constraint (1 to 4) make the bulk copy fail on duplicate keys or out-of-range codes. joinSql
    ''' builds the target key by replacing NULL with an empty string, trimming, removing spaces,
    ''' tabs, LF and CR, and upper-casing. For example, " ab 12" followed by a CR becomes "AB12".
    ''' The method returns how many customers were updated.
    ''' </summary>
    Private Function UpdateCustomerPaymentsOnly(connection As SqlConnection, transaction As SqlTransaction, rows As DataTable) As Integer
        ExecuteSqlNonQuery(connection, transaction, "CREATE TABLE #MigrationCustomerPayments(CustomerCodeKey NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL PRIMARY KEY,PaymentMethodCode INT NOT NULL CHECK(PaymentMethodCode BETWEEN 1 AND 4));")
        BulkCopyTable(connection, transaction, "#MigrationCustomerPayments", rows)
        Dim joinSql As String = "UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(c.CustomerID,N''))),N' ',N''),CHAR(9),N''),CHAR(10),N''),CHAR(13),N'')) = s.CustomerCodeKey"
        ' If any staged key matches more than one target customer, the method throws before the
        ' UPDATE runs, so no payment method is changed on an ambiguous match.
        Using check As New SqlCommand("SELECT COUNT(*) FROM (SELECT s.CustomerCodeKey FROM dbo.Customer c INNER JOIN #MigrationCustomerPayments s ON " & joinSql & " GROUP BY s.CustomerCodeKey HAVING COUNT(*)>1) d", connection, transaction)
            If Convert.ToInt32(check.ExecuteScalar()) > 0 Then Throw New InvalidOperationException("يوجد كود عميل مكرر بقاعدة الاستقبال؛ لم يتم تغيير طرق الدفع.")
        End Using
        ' @@ROWCOUNT straight after the UPDATE gives the number of customer rows changed; keys
        ' with no matching customer contribute nothing.
        Return ExecuteSqlScalarInt(connection, transaction, "UPDATE c SET PaymentMethodCode=s.PaymentMethodCode FROM dbo.Customer c INNER JOIN #MigrationCustomerPayments s ON " & joinSql & "; SELECT @@ROWCOUNT;")
    End Function

    ''' <summary>
    ''' Loads customers when no list is passed in, then merges them into the target. The schema
    ''' steps run before the transaction, so a later rollback does not undo them. Staging, the
    ''' insert/update and the opening-balance sync share one transaction, so customers and their
    ''' balances are committed together or not at all.
    ''' </summary>
    Private Sub ExecuteCustomersMigration(Optional rows As List(Of SourceCustomerMigrationRow) = Nothing)
        If rows Is Nothing Then rows = LoadSourceCustomers()
        If rows.Count = 0 Then
            AppendLog("العملاء: لا توجد بيانات صالحة للاستيراد.", False)
            Return
        End If

        Dim targetConnectionString As String = GetTargetConnectionString()
        DatabaseUpgradeHelper.EnsureCustomerContactAndPaymentSchema(targetConnectionString)
        If Not FinanceMovementHelper.EnsureSupplierLedgerBookManualReferenceSchema(targetConnectionString) Then
            Throw New InvalidOperationException("تعذر تجهيز قيود الأرصدة الافتتاحية قبل التحويل.")
        End If

        Using connection As New SqlConnection(targetConnectionString)
            connection.Open()

            Using transaction As SqlTransaction = connection.BeginTransaction()
                Try
                    CreateCustomerMigrationStageTable(connection, transaction)
                    BulkCopyTable(connection, transaction, "#MigrationCustomerStage", BuildCustomerMigrationStageTable(rows))
                    Dim counts As (Inserted As Integer, Updated As Integer) = ExecuteCustomerStageUpsert(connection, transaction)
                    ' The opening balances are synced inside the same transaction as the upsert,
                    ' so they only become permanent when the customer rows do.
                    PartyLedgerBalanceHelper.SyncMigratedOpeningBalances(connection, transaction, False)
                    transaction.Commit()
                    AppendLog("العملاء: إضافة " & counts.Inserted.ToString("N0", CultureInfo.InvariantCulture) & " وتحديث " & counts.Updated.ToString("N0", CultureInfo.InvariantCulture) & ".", False)
                    ' The cash customer cache is reset before EnsureCashCustomer runs, so the
                    ' check reads the data just committed rather than a stale cached customer; the
                    ' POS default-customer cache is then refreshed.
                    CashCustomerHelper.ResetCashCustomerCache()
                    CashCustomerHelper.EnsureCashCustomer(targetConnectionString)
                    frmPOS.RefreshDefaultCustomerSelectionCache()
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

End Class

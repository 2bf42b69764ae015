' Reads opening stock balances from a source SQL Server database in either of two schema layouts
' and prepares them for a temporary staging table. LoadSourceOpeningStockRows checks which tables
' and columns exist, then builds one aggregate query grouped by product code, warehouse name and
' expiry day. It maps each result row to a SourceOpeningStockMigrationRow.
' BuildOpeningStockMigrationStageTable turns those rows into a DataTable whose columns match
' #MigrationOpeningStockStage, which CreateOpeningStockMigrationStageTable creates on the caller's
' connection and transaction. Temporary tables only live for their session, so whatever fills the
' stage must use that same connection; the ProductID, WarehouseID, Barcode and
' ResolvedWarehouseName columns get no values from the DataTable built here.
Imports System.Data.SqlClient
Imports ClosedXML.Excel
Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

#Region "Source Reads"

    ''' <summary>
    ''' Returns an empty list instead of throwing whenever a required table or column is missing, so
    ''' callers must treat an empty result as either "no stock" or "unsupported source shape". The
    ''' program2 flag chooses between the two schema layouts, and each branch opens and disposes its
    ''' own connection.
    ''' </summary>
    Private Function LoadSourceOpeningStockRows(sourceConnectionString As String, program2 As Boolean, progress As IProgress(Of String)) As List(Of SourceOpeningStockMigrationRow)
        Dim rows As New List(Of SourceOpeningStockMigrationRow)()

        If program2 Then
            Using connection As New SqlConnection(sourceConnectionString)
                connection.Open()

                ' The balance and items tables are both mandatory for this layout, and if either
                ' is absent nothing is read.
                If Not TableExists(connection, SourceProgram2StockBalanceTableName) OrElse Not TableExists(connection, SourceProgram2ItemsTableName) Then
                    Return rows
                End If

                Dim balanceColumns = GetTableColumns(connection, SourceProgram2StockBalanceTableName)
                Dim productColumns = GetTableColumns(connection, SourceProgram2ItemsTableName)
                ' The stores table is optional; an empty case-insensitive set makes the store
                ' column lookups below come back as empty strings rather than failing.
                Dim storeColumns = If(TableExists(connection, SourceProgram2StoresTableName), GetTableColumns(connection, SourceProgram2StoresTableName), New HashSet(Of String)(StringComparer.OrdinalIgnoreCase))

                ' Each lookup tries its candidate names in order and keeps the first one present,
                ' so a table with both product_amount and qty uses product_amount.
                Dim quantityColumn = FindFirstExistingColumn(balanceColumns, "product_amount", "amount", "qty", "balance_qty", "current_amount", "itm_qty")
                Dim newAmountColumn = FindFirstExistingColumn(balanceColumns, "new_amount")
                Dim oldAmountColumn = FindFirstExistingColumn(balanceColumns, "old_amount")

                Dim productIdColumn = FindFirstExistingColumn(balanceColumns, "product_id", "itm_id")
                Dim storeIdColumn = FindFirstExistingColumn(balanceColumns, "store_id", "branch_id", "sto_id")
                Dim storeNameColumn = FindFirstExistingColumn(balanceColumns, "store_name_ar", "branch_name_ar", "warehouse_name", "store_name")
                Dim expiryColumn = FindFirstExistingColumn(balanceColumns, "exp_date", "expiry_date", "itm_expiry_date")
                ' up_date appears in both the insert and update candidate lists, so both can
                ' resolve to the same column; the movement-date logic below checks for that.
                Dim insertDateColumn = FindFirstExistingColumn(balanceColumns, "insert_date", "sec_insert_date", "up_date")
                Dim updateDateColumn = FindFirstExistingColumn(balanceColumns, "update_date", "sec_update_date", "up_date")

                Dim productCodeSourceIdColumn = FindFirstExistingColumn(productColumns, "product_id", "itm_id")
                Dim productCodeColumn = FindFirstExistingColumn(productColumns, "product_code", "itm_code")
                Dim storeCodeSourceIdColumn = FindFirstExistingColumn(storeColumns, "store_id", "branch_id", "sto_id")
                Dim storeCatalogNameColumn = FindFirstExistingColumn(storeColumns, "store_name_ar", "store_name_en", "branch_name_ar", "store_name", "name_ar", "name")
                ' The helper returns a SQL expression built from up to two unit columns, and each
                ' balance row's quantity is multiplied by it inside the SUM.
                Dim unitSql = MigrationWarehouseBindingHelper.Program2OpeningStockFactorSql(
                    FindFirstExistingColumn(productColumns, "product_unit1_2", "unit1_2", "unit12_factor"),
                    FindFirstExistingColumn(productColumns, "product_unit1_3", "unit1_3", "unit13_factor"))

                ' Without the balance-to-product key on both sides and a product code column, the
                ' join and grouping cannot be built.
                If productIdColumn = "" OrElse productCodeSourceIdColumn = "" OrElse productCodeColumn = "" Then
                    Return rows
                End If

                ' A direct quantity column wins; otherwise the net is new_amount minus old_amount
                ' with NULLs as 0, e.g. new 12 and old 5 gives 7; with neither available the
                ' method gives up.
                Dim quantitySql As String = ""
                If quantityColumn <> "" Then
                    quantitySql = "CAST(ISNULL(b." & EscapeSqlIdentifier(quantityColumn) & ", 0) AS DECIMAL(18,4))"
                ElseIf newAmountColumn <> "" AndAlso oldAmountColumn <> "" Then
                    quantitySql = "CAST(ISNULL(b." & EscapeSqlIdentifier(newAmountColumn) & ", 0) - ISNULL(b." & EscapeSqlIdentifier(oldAmountColumn) & ", 0) AS DECIMAL(18,4))"
                Else
                    Return rows
                End If

                ' DATEADD(day, DATEDIFF(day, 0, x), 0) strips the time of day, so two balances
                ' expiring on the same day at different hours fall into one group.
                Dim expirySelectSql As String = "NULL"
                If expiryColumn <> "" Then
                    expirySelectSql = "CASE WHEN b." & EscapeSqlIdentifier(expiryColumn) & " IS NULL THEN NULL ELSE DATEADD(day, DATEDIFF(day, 0, b." & EscapeSqlIdentifier(expiryColumn) & "), 0) END"
                End If

                ' Prefers the update date, then the insert date, then the server clock. When both
                ' names resolved to the same column, the ElseIf below produces the single-column
                ' form instead of COALESCE with a duplicate argument.
                Dim movementSql As String = "GETDATE()"
                If updateDateColumn <> "" AndAlso insertDateColumn <> "" AndAlso Not String.Equals(updateDateColumn, insertDateColumn, StringComparison.OrdinalIgnoreCase) Then
                    movementSql = "COALESCE(b." & EscapeSqlIdentifier(updateDateColumn) & ", b." & EscapeSqlIdentifier(insertDateColumn) & ", GETDATE())"
                ElseIf updateDateColumn <> "" Then
                    movementSql = "COALESCE(b." & EscapeSqlIdentifier(updateDateColumn) & ", GETDATE())"
                ElseIf insertDateColumn <> "" Then
                    movementSql = "COALESCE(b." & EscapeSqlIdentifier(insertDateColumn) & ", GETDATE())"
                End If

                progress.Report("أرصدة الأصناف: فحص وربط مخازن المصدر...")
                ' Item1 is the SQL expression that yields the warehouse name, and Item2 is the
                ' join text that is appended after the balance join; both are spliced into the
                ' query unchanged.
                Dim storeBinding = MigrationWarehouseBindingHelper.PrepareMigrationWarehouseSource(
                    connection,
                    SourceProgram2StockBalanceTableName,
                    SourceProgram2StoresTableName,
                    storeIdColumn,
                    storeNameColumn,
                    storeCodeSourceIdColumn,
                    storeCatalogNameColumn)
                Dim warehouseNameSourceSql = storeBinding.Item1
                Dim storeCatalogJoinSql = storeBinding.Item2

                ' Filters out products with a zero or NULL id and blank codes. The name and expiry
                ' expressions are repeated in GROUP BY because SQL Server does not allow SELECT
                ' aliases there. HAVING drops groups whose net quantity rounds to zero at four
                ' decimals, i.e. absolute values under 0.00005.
                Dim query As String =
                    "SELECT" & vbCrLf &
                    "    LTRIM(RTRIM(CONVERT(NVARCHAR(50), p." & EscapeSqlIdentifier(productCodeColumn) & "))) AS ProductCode," & vbCrLf &
                    "    " & warehouseNameSourceSql & " AS WarehouseName," & vbCrLf &
                    "    SUM((" & quantitySql & ") * " & unitSql & ") AS Qty," & vbCrLf &
                    "    " & expirySelectSql & " AS ExpiryDate," & vbCrLf &
                    "    MAX(" & movementSql & ") AS MovementDate" & vbCrLf &
                    "FROM Products p" & vbCrLf &
                    "INNER JOIN Branches_Product_Amount b" & vbCrLf &
                    "    ON b." & EscapeSqlIdentifier(productIdColumn) & " = p." & EscapeSqlIdentifier(productCodeSourceIdColumn) & vbCrLf &
                    storeCatalogJoinSql & vbCrLf &
                    "WHERE ISNULL(p." & EscapeSqlIdentifier(productCodeSourceIdColumn) & ", 0) <> 0" & vbCrLf &
                    "  AND LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(50), p." & EscapeSqlIdentifier(productCodeColumn) & "), N''))) <> N''" & vbCrLf &
                    "GROUP BY" & vbCrLf &
                    "    LTRIM(RTRIM(CONVERT(NVARCHAR(50), p." & EscapeSqlIdentifier(productCodeColumn) & ")))," & vbCrLf &
                    "    " & warehouseNameSourceSql & "," & vbCrLf &
                    "    " & expirySelectSql & vbCrLf &
                    "HAVING ABS(SUM(" & quantitySql & ")) >= 0.00005" & vbCrLf &
                    "ORDER BY ProductCode, WarehouseName, ExpiryDate"

                Using command As New SqlCommand(query, connection)
                    ' 300 seconds matches the five-minute timeout announced in the progress
                    ' message.
                    command.CommandTimeout = 300
                    progress.Report("أرصدة الأصناف: تجميع الكميات حسب الصنف والمخزن والصلاحية (مهلة الاستعلام 5 دقائق)...")
                    Using reader = command.ExecuteReader()
                        While reader.Read()
                            ' In this layout a row whose code normalizes to blank is skipped; the
                            ' other layout substitutes a label instead.
                            Dim productCode As String = NormalizeCode(reader("ProductCode"))
                            If productCode = "" Then Continue While

                            Dim row As New SourceOpeningStockMigrationRow()
                            row.ProductCode = TrimToLength(productCode, 50)
                            row.WarehouseName = TrimToLength(GetReaderText(reader, "WarehouseName"), 100)
                            row.Qty = Convert.ToDecimal(reader("Qty"), Globalization.CultureInfo.InvariantCulture)
                            ' A NULL expiry stays Nothing, and a present one is cut to its date
                            ' part to match the grouping.
                            row.ExpiryDate = If(reader("ExpiryDate") Is DBNull.Value, CType(Nothing, DateTime?), Convert.ToDateTime(reader("ExpiryDate")).Date)
                            ' A NULL movement date falls back to the local clock at read time.
                            row.MovementDate = If(reader("MovementDate") Is DBNull.Value, DateTime.Now, Convert.ToDateTime(reader("MovementDate")))
                            rows.Add(row)
                        End While
                    End Using
                End Using

                ' Used only when the balance query produced no rows and the change table exists;
                ' it rebuilds net stock by summing new_amount minus old_amount over every change
                ' row. Column names here are fixed rather than probed, apart from the store
                ' columns.
                If rows.Count = 0 AndAlso TableExists(connection, SourceProgram2FallbackStockMovementTableName) Then
                    Dim fallbackMovementColumns = GetTableColumns(connection, SourceProgram2FallbackStockMovementTableName)
                    Dim fallbackMovementStoreIdColumn = FindFirstExistingColumn(fallbackMovementColumns, "store_id", "branch_id", "sto_id")
                    Dim fallbackMovementStoreNameColumn = FindFirstExistingColumn(fallbackMovementColumns, "store_name_ar", "store_name", "warehouse_name")
                    Dim fallbackMovementBinding = MigrationWarehouseBindingHelper.PrepareMigrationWarehouseSource(connection, SourceProgram2FallbackStockMovementTableName, SourceProgram2StoresTableName, fallbackMovementStoreIdColumn, fallbackMovementStoreNameColumn, storeCodeSourceIdColumn, storeCatalogNameColumn)
                    ' The WHERE test on p.product_id drops change rows with no matching product,
                    ' so the LEFT JOIN behaves like an inner join. The quantity is cast to
                    ' DECIMAL(18,4) after the unit factor is applied.
                    Dim fallbackMovementQuery = "SELECT" & vbCrLf & "    LTRIM(RTRIM(CONVERT(NVARCHAR(50), p.product_code))) AS ProductCode," & vbCrLf & "    " & fallbackMovementBinding.Item1 & " AS WarehouseName," & vbCrLf & "    CAST(SUM((ISNULL(b.new_amount, 0) - ISNULL(b.old_amount, 0)) * " & unitSql & ") AS DECIMAL(18,4)) AS Qty," & vbCrLf & "    CASE WHEN b.exp_date IS NULL THEN NULL ELSE DATEADD(day, DATEDIFF(day, 0, b.exp_date), 0) END AS ExpiryDate," & vbCrLf & "    MAX(ISNULL(b.insert_date, GETDATE())) AS MovementDate" & vbCrLf & "FROM Product_Amount_change b" & vbCrLf & "LEFT JOIN Products p ON b.product_id = p.product_id" & vbCrLf & fallbackMovementBinding.Item2 & vbCrLf & "WHERE ISNULL(p.product_id, 0) <> 0" & vbCrLf & "  AND LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(50), p.product_code), N''))) <> N''" & vbCrLf & "GROUP BY" & vbCrLf & "    LTRIM(RTRIM(CONVERT(NVARCHAR(50), p.product_code)))," & vbCrLf & "    " & fallbackMovementBinding.Item1 & "," & vbCrLf & "    CASE WHEN b.exp_date IS NULL THEN NULL ELSE DATEADD(day, DATEDIFF(day, 0, b.exp_date), 0) END"

                    ' Uses the same near-zero threshold and ordering as the main query.
                    fallbackMovementQuery += vbCrLf & "HAVING ABS(SUM(ISNULL(b.new_amount, 0) - ISNULL(b.old_amount, 0))) >= 0.00005" & vbCrLf & "ORDER BY ProductCode, WarehouseName, ExpiryDate"


                    Using fallbackCommand As New SqlCommand(fallbackMovementQuery, connection)
                        fallbackCommand.CommandTimeout = 300
                        progress.Report("أرصدة الأصناف: تجميع الكميات حسب الصنف والمخزن والصلاحية (مهلة الاستعلام 5 دقائق)...")
                        Using fallbackReader = fallbackCommand.ExecuteReader()
                            While fallbackReader.Read()
                                Dim productCode As String = NormalizeCode(fallbackReader("ProductCode"))
                                If productCode = "" Then Continue While
                                ' Mapping mirrors the main branch: a NULL date becomes now, expiry
                                ' keeps only its date, and code and warehouse name are cut to 50
                                ' and 100 characters.
                                Dim movementDate As DateTime = If(fallbackReader("MovementDate") Is DBNull.Value, DateTime.Now, Convert.ToDateTime(fallbackReader("MovementDate")))
                                Dim expiryDate As DateTime? = If(fallbackReader("ExpiryDate") Is DBNull.Value, CType(Nothing, DateTime?), Convert.ToDateTime(fallbackReader("ExpiryDate")).Date)
                                rows.Add(New SourceOpeningStockMigrationRow With {.ProductCode = TrimToLength(productCode, 50), .WarehouseName = TrimToLength(GetReaderText(fallbackReader, "WarehouseName"), 100), .Qty = Convert.ToDecimal(fallbackReader("Qty"), Globalization.CultureInfo.InvariantCulture), .ExpiryDate = expiryDate, .MovementDate = movementDate})
                            End While
                        End Using
                    End Using
                End If
            End Using

            Return rows
        End If

        ' The second layout uses single fixed column names instead of candidate lists.
        Using connection As New SqlConnection(sourceConnectionString)
            connection.Open()

            If Not TableExists(connection, SourceStockBalanceTableName) OrElse Not TableExists(connection, SourceItemsTableName) Then
                Return rows
            End If

            Dim balanceColumns = GetTableColumns(connection, SourceStockBalanceTableName)
            Dim itemColumns = GetTableColumns(connection, SourceItemsTableName)

            Dim quantityColumn = FindFirstExistingColumn(balanceColumns, "itm_qty")
            Dim balanceItemIdColumn = FindFirstExistingColumn(balanceColumns, "itm_id")
            Dim expiryColumn = FindFirstExistingColumn(balanceColumns, "itm_expiry_date")
            Dim insertDateColumn = FindFirstExistingColumn(balanceColumns, "sec_insert_date")
            Dim updateDateColumn = FindFirstExistingColumn(balanceColumns, "sec_update_date")
            Dim catalogItemIdColumn = FindFirstExistingColumn(itemColumns, "itm_id")
            Dim itemCodeColumn = FindFirstExistingColumn(itemColumns, "itm_code")

            ' Quantity, both item id columns and the item code are required; the store and date
            ' columns are optional.
            If quantityColumn = "" OrElse balanceItemIdColumn = "" OrElse catalogItemIdColumn = "" OrElse itemCodeColumn = "" Then
                Return rows
            End If

            Dim storeColumns = If(TableExists(connection, SourceStoresTableName), GetTableColumns(connection, SourceStoresTableName), New HashSet(Of String)(StringComparer.OrdinalIgnoreCase))

            progress.Report("أرصدة الأصناف: فحص وربط مخازن المصدر...")
            ' Store columns are probed inline for both the balance table and the store catalog;
            ' missing ones come back empty and are handled by the helper.
            Dim storeBinding = MigrationWarehouseBindingHelper.PrepareMigrationWarehouseSource(
                connection,
                SourceStockBalanceTableName,
                SourceStoresTableName,
                FindFirstExistingColumn(balanceColumns, "sto_id", "store_id"),
                FindFirstExistingColumn(balanceColumns, "sto_name_ar", "sto_name", "store_name", "warehouse_name"),
                FindFirstExistingColumn(storeColumns, "sto_id", "store_id"),
                FindFirstExistingColumn(storeColumns, "sto_name_ar", "sto_name", "store_name", "name_ar", "name"))
            Dim warehouseNameSourceSql = storeBinding.Item1
            Dim storeCatalogJoinSql = storeBinding.Item2

            Dim catalogItemFilterJoinSql = ""
            If TableExists(connection, SourceItemNamesTableName) Then
                Dim itemNameColumns = GetTableColumns(connection, SourceItemNamesTableName)
                Dim itemNameIdColumn = FindFirstExistingColumn(itemNameColumns, "code")
                Dim itemNameArColumn = FindFirstExistingColumn(itemNameColumns, "name_ar")
                Dim itemNameEnColumn = FindFirstExistingColumn(itemNameColumns, "name_en")

                ' The name table setup runs only if its code column exists along with at least one
                ' name column.
                If itemNameIdColumn <> "" AndAlso (itemNameArColumn <> "" OrElse itemNameEnColumn <> "") Then
                    Dim namedItemConditions As New List(Of String)()

                    ' The Arabic and English conditions are joined with OR, so a code qualifies
                    ' when either name is non-blank.
                    If itemNameArColumn <> "" Then
                        namedItemConditions.Add("LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(255), " & EscapeSqlIdentifier(itemNameArColumn) & "), N''))) <> N''")
                    End If

                    If itemNameEnColumn <> "" Then
                        namedItemConditions.Add("LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(255), " & EscapeSqlIdentifier(itemNameEnColumn) & "), N''))) <> N''")
                    End If

                    progress.Report("أرصدة الأصناف: تجهيز وفهرسة أكواد الأصناف المؤهلة من cat_n...")
                    ' DISTINCT guarantees one row per trimmed code, which is what lets the unique
                    ' clustered index be created without a duplicate-key error. The temp table
                    ' belongs to this connection's session.
                    Dim namedItemCodesSql = "SELECT DISTINCT" & vbCrLf &
                        "        LTRIM(RTRIM(CONVERT(NVARCHAR(50), " & EscapeSqlIdentifier(itemNameIdColumn) & "))) AS code_key" & vbCrLf &
                        "    INTO #MigrationNamedItems" & vbCrLf &
                        "    FROM cat_n" & vbCrLf &
                        "    WHERE " & String.Join(" OR ", namedItemConditions) & ";" & vbCrLf &
                        "CREATE UNIQUE CLUSTERED INDEX IX_MigrationNamedItems ON #MigrationNamedItems(code_key);"
                    Using namedItemCodesCommand As New SqlCommand(namedItemCodesSql, connection)
                        namedItemCodesCommand.CommandTimeout = 300
                        namedItemCodesCommand.ExecuteNonQuery()
                    End Using

                    catalogItemFilterJoinSql = "INNER JOIN #MigrationNamedItems named_items" & vbCrLf &
                        "    ON named_items.code_key = LTRIM(RTRIM(CONVERT(NVARCHAR(50), ic." & EscapeSqlIdentifier(itemCodeColumn) & ")))"
                End If
            End If

            Dim expirySelectSql As String = "NULL"
            If expiryColumn <> "" Then
                expirySelectSql = "CASE WHEN b." & EscapeSqlIdentifier(expiryColumn) & " IS NULL THEN NULL ELSE DATEADD(day, DATEDIFF(day, 0, b." & EscapeSqlIdentifier(expiryColumn) & "), 0) END"
            End If

            Dim movementSql As String = "GETDATE()"
            ' No same-column check is needed here because the two candidate names always differ.
            If updateDateColumn <> "" AndAlso insertDateColumn <> "" Then
                movementSql = "COALESCE(b." & EscapeSqlIdentifier(updateDateColumn) & ", b." & EscapeSqlIdentifier(insertDateColumn) & ", GETDATE())"
            ElseIf updateDateColumn <> "" Then
                movementSql = "COALESCE(b." & EscapeSqlIdentifier(updateDateColumn) & ", GETDATE())"
            ElseIf insertDateColumn <> "" Then
                movementSql = "COALESCE(b." & EscapeSqlIdentifier(insertDateColumn) & ", GETDATE())"
            End If

            ' Unlike the other layout, there is no unit factor and no blank-code filter in SQL.
            ' Rows are only excluded when the balance item id is 0; blank codes are handled after
            ' reading.
            Dim query As String =
                "SELECT" & vbCrLf &
                "    LTRIM(RTRIM(CONVERT(NVARCHAR(50), ic." & EscapeSqlIdentifier(itemCodeColumn) & "))) AS ProductCode," & vbCrLf &
                "    " & warehouseNameSourceSql & " AS WarehouseName," & vbCrLf &
                "    SUM(CAST(ISNULL(b." & EscapeSqlIdentifier(quantityColumn) & ", 0) AS DECIMAL(18,4))) AS Qty," & vbCrLf &
                "    " & expirySelectSql & " AS ExpiryDate," & vbCrLf &
                "    MAX(" & movementSql & ") AS MovementDate" & vbCrLf &
                "FROM Item_Catalog ic" & vbCrLf &
                "INNER JOIN Item_Class_Store b" & vbCrLf &
                "    ON b." & EscapeSqlIdentifier(balanceItemIdColumn) & " = ic." & EscapeSqlIdentifier(catalogItemIdColumn) & vbCrLf &
                storeCatalogJoinSql & vbCrLf &
                "WHERE b." & EscapeSqlIdentifier(balanceItemIdColumn) & " <> 0" & vbCrLf &
                "GROUP BY" & vbCrLf &
                "    LTRIM(RTRIM(CONVERT(NVARCHAR(50), ic." & EscapeSqlIdentifier(itemCodeColumn) & ")))," & vbCrLf &
                "    " & warehouseNameSourceSql & "," & vbCrLf &
                "    " & expirySelectSql & vbCrLf &
                "HAVING ABS(SUM(CAST(ISNULL(b." & EscapeSqlIdentifier(quantityColumn) & ", 0) AS DECIMAL(18,4)))) >= 0.00005" & vbCrLf &
                "ORDER BY ProductCode, WarehouseName, ExpiryDate"

            Using command As New SqlCommand(query, connection)
                command.CommandTimeout = 300
                progress.Report("أرصدة الأصناف: تجميع الكميات حسب الصنف والمخزن والصلاحية (مهلة الاستعلام 5 دقائق)...")
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        Dim productCode As String = NormalizeCode(reader("ProductCode"))
                        ' A blank code is replaced by MigrationStockNoCodeLabel rather than
                        ' dropped, so its stock is still carried into the stage.
                        If productCode = "" Then
                            productCode = MigrationStockNoCodeLabel
                        End If

                        Dim row As New SourceOpeningStockMigrationRow()
                        row.ProductCode = TrimToLength(productCode, 50)
                        row.WarehouseName = TrimToLength(GetReaderText(reader, "WarehouseName"), 100)
                        row.Qty = Convert.ToDecimal(reader("Qty"), Globalization.CultureInfo.InvariantCulture)
                        row.ExpiryDate = If(reader("ExpiryDate") Is DBNull.Value, CType(Nothing, DateTime?), Convert.ToDateTime(reader("ExpiryDate")).Date)
                        row.MovementDate = If(reader("MovementDate") Is DBNull.Value, DateTime.Now, Convert.ToDateTime(reader("MovementDate")))
                        rows.Add(row)
                    End While
                End Using
            End Using
        End Using

        Return rows
    End Function

    ''' <summary>
    ''' Skips Nothing and zero-quantity rows. A row with a blank code is kept only when its quantity
    ''' is positive, and it is given MigrationStockNoCodeLabel; that assignment also changes the
    ''' caller's row object. Column order and names must match what the stage table is loaded with.
    ''' </summary>
    Private Function BuildOpeningStockMigrationStageTable(rows As IEnumerable(Of SourceOpeningStockMigrationRow)) As DataTable
        Dim table As New DataTable()
        table.Columns.Add("ProductCodeKey", GetType(String))
        table.Columns.Add("ProductCode", GetType(String))
        table.Columns.Add("WarehouseNameKey", GetType(String))
        table.Columns.Add("WarehouseName", GetType(String))
        table.Columns.Add("Qty", GetType(Decimal))
        table.Columns.Add("ExpiryDate", GetType(DateTime))
        table.Columns.Add("MovementDate", GetType(DateTime))
        For Each row In rows
            If row Is Nothing OrElse row.Qty = 0D Then Continue For
            If row.ProductCode = "" Then
                If row.Qty <= 0D Then Continue For
                row.ProductCode = MigrationStockNoCodeLabel
            End If
            Dim tableRow As DataRow = table.NewRow()
            ' The key columns hold NormalizeLookupKey forms for matching, while the display
            ' columns keep the trimmed original text.
            tableRow("ProductCodeKey") = NormalizeLookupKey(row.ProductCode)
            tableRow("ProductCode") = TrimToLength(row.ProductCode, 50)
            tableRow("WarehouseNameKey") = NormalizeLookupKey(row.WarehouseName)
            tableRow("WarehouseName") = TrimToLength(row.WarehouseName, 100)
            ' Rounded to four places to fit DECIMAL(18,4) in the stage, e.g. 1.23456 becomes
            ' 1.2346.
            tableRow("Qty") = Math.Round(row.Qty, 4)
            ' DataTable cells need DBNull.Value for a missing expiry, since a Nothing nullable is
            ' not stored as a database null.
            tableRow("ExpiryDate") = If(row.ExpiryDate.HasValue, CType(row.ExpiryDate.Value.Date, Object), DBNull.Value)
            tableRow("MovementDate") = row.MovementDate
            table.Rows.Add(tableRow)
        Next
        Return table
    End Function

    ''' <summary>
    ''' Runs inside the caller's transaction on the caller's connection, and the temp table
    ''' disappears when that session ends. COLLATE DATABASE_DEFAULT makes the text columns use the
    ''' current database's collation instead of tempdb's, which avoids collation-conflict errors
    ''' when they are compared with target tables. StageRowID is an identity key, so rows need not
    ''' be unique on code, warehouse and expiry.
    ''' </summary>
    Private Sub CreateOpeningStockMigrationStageTable(connection As SqlConnection, transaction As SqlTransaction)
        ExecuteSqlNonQuery(connection, transaction,
            "CREATE TABLE #MigrationOpeningStockStage" & vbCrLf &
            "(" & vbCrLf &
            "    StageRowID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," & vbCrLf &
            "    ProductCodeKey NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    ProductCode NVARCHAR(50) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    WarehouseNameKey NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    WarehouseName NVARCHAR(100) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    Qty DECIMAL(18,4) NOT NULL," & vbCrLf &
            "    ExpiryDate DATETIME NULL," & vbCrLf &
            "    MovementDate DATETIME NOT NULL," & vbCrLf &
            "    ProductID INT NULL," & vbCrLf &
            "    WarehouseID INT NULL," & vbCrLf &
            "    Barcode NVARCHAR(100) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    ResolvedWarehouseName NVARCHAR(100) COLLATE DATABASE_DEFAULT NULL" & vbCrLf &
            ");")
    End Sub

#End Region

End Class

' Moves staged product rows into dbo.Product and dbo.ProductBarcode, and supplies the lookup and
' text helpers the migration form uses while building those rows. ExecuteProductStageUpsert runs
' one SQL script as labelled batches on the caller's connection and transaction, then reads a
' summary row. Temp tables made by earlier batches are read by later ones, so the batches must run
' in order on one session. The unit, lookup and code helpers all pass keys through
' NormalizeLookupKey, so the dictionaries from LoadExistingTargetProducts and LoadSourceUnitLookup
' are searched with keys in the same trimmed, space-free, upper-case form. The SQL-text builders
' return expressions that always yield a string, never NULL.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Partial Public Class frmDataMigrationCenter
    Inherits Form


    ''' <summary>
    ''' Runs inside the caller's transaction, so every batch, including the trigger switch, commits
    ''' or rolls back with it. The script reads #MigrationProductStage and #MigrationBarcodeStage
    ''' without creating them, so both must already exist and be filled on this connection. The
    ''' result carries only inserted and updated counts; dropped barcodes are written to the log
    ''' instead.
    ''' </summary>
    Private Function ExecuteProductStageUpsert(connection As SqlConnection, transaction As SqlTransaction) As ProductMigrationExecutionSummary
        ' Stage one matches staged items to existing cards. Each dbo.Product code is trimmed,
        ' stripped of spaces, tabs and line breaks, and upper-cased, so a card coded ' ab 12'
        ' matches a staged key 'AB12'. When two cards reduce to the same key, the lower PID wins.
        ' Unmatched rows get new PIDs counted up from the current maximum in StageRowID order:
        ' with MAX(PID) 500 and new rows at StageRowID 4, 7 and 9, they become 501, 502 and 503.
        Dim summary As New ProductMigrationExecutionSummary()

        ' The "--#STEP" comments split the upsert into the 4 labelled stages used for progress/watchdog,
        ' and the last part into the summary query.
        Dim upsertSql As String =
            "-- Normalize the target codes once into an indexed table, so matching is a fast keyed join." & vbCrLf &
            "CREATE TABLE #MigrationTargetProductKeys" & vbCrLf &
            "(" & vbCrLf &
            "    ProductCodeKey NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    PID INT NOT NULL" & vbCrLf &
            ");" & vbCrLf &
            vbCrLf &
            "INSERT INTO #MigrationTargetProductKeys (ProductCodeKey, PID)" & vbCrLf &
            "SELECT k.ProductCodeKey, MIN(p.PID)" & vbCrLf &
            "FROM dbo.Product p" & vbCrLf &
            "CROSS APPLY (SELECT CAST(UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(p.ProductCode, N''))), N' ', N''), CHAR(9), N''), CHAR(10), N''), CHAR(13), N'')) AS NVARCHAR(100)) AS ProductCodeKey) k" & vbCrLf &
            "WHERE k.ProductCodeKey <> N''" & vbCrLf &
            "GROUP BY k.ProductCodeKey;" & vbCrLf &
            vbCrLf &
            "CREATE UNIQUE CLUSTERED INDEX IX_MigrationTargetProductKeys ON #MigrationTargetProductKeys (ProductCodeKey);" & vbCrLf &
            "CREATE INDEX IX_MigrationProductStage_Key ON #MigrationProductStage (ProductCodeKey);" & vbCrLf &
            vbCrLf &
            "UPDATE s" & vbCrLf &
            "SET s.TargetPID = t.PID," & vbCrLf &
            "    s.IsExisting = 1" & vbCrLf &
            "FROM #MigrationProductStage s" & vbCrLf &
            "INNER JOIN #MigrationTargetProductKeys t" & vbCrLf &
            "    ON t.ProductCodeKey = s.ProductCodeKey;" & vbCrLf &
            vbCrLf &
            "DECLARE @MaxPID INT = ISNULL((SELECT MAX(PID) FROM dbo.Product), 0);" & vbCrLf &
            vbCrLf &
            ";WITH NewRows AS" & vbCrLf &
            "(" & vbCrLf &
            "    SELECT StageRowID," & vbCrLf &
            "           ROW_NUMBER() OVER (ORDER BY StageRowID) AS RowNo" & vbCrLf &
            "    FROM #MigrationProductStage" & vbCrLf &
            "    WHERE IsExisting = 0" & vbCrLf &
            ")" & vbCrLf &
            "UPDATE s" & vbCrLf &
            "SET s.TargetPID = @MaxPID + n.RowNo" & vbCrLf &
            "FROM #MigrationProductStage s" & vbCrLf &
            "INNER JOIN NewRows n ON n.StageRowID = s.StageRowID;" & vbCrLf &
            vbCrLf &
            "CREATE INDEX IX_MigrationProductStage_TargetPID ON #MigrationProductStage (TargetPID);" & vbCrLf &
            vbCrLf &
            "-- Barcodes. Keep the card's current barcode (its list row goes if the import replaces it), give each barcode" & vbCrLf &
            "-- one item only, and never take a barcode that already belongs to an item outside this import (made in the new program)." & vbCrLf &
            "UPDATE s" & vbCrLf &
            "SET s.OldBarcode = NULLIF(LTRIM(RTRIM(p.Barcode)), N'')" & vbCrLf &
            "FROM #MigrationProductStage s" & vbCrLf &
            "INNER JOIN dbo.Product p ON p.PID = s.TargetPID" & vbCrLf &
            "WHERE s.IsExisting = 1;" & vbCrLf &
            vbCrLf &
            "UPDATE #MigrationProductStage SET Barcode = NULLIF(LTRIM(RTRIM(Barcode)), N'');" & vbCrLf &
            vbCrLf &
            "-- Same barcode on several items' cards: the item the source recorded it for last keeps it." & vbCrLf &
            ";WITH d AS" & vbCrLf &
            "(" & vbCrLf &
            "    SELECT s.Barcode, s.BarcodeDropped," & vbCrLf &
            "           ROW_NUMBER() OVER (PARTITION BY s.Barcode ORDER BY lr.InsertedAt DESC, lr.ObjectId DESC, s.StageRowID) AS RowNo" & vbCrLf &
            "    FROM #MigrationProductStage s" & vbCrLf &
            "    OUTER APPLY (SELECT MAX(x.InsertedAt) AS InsertedAt, MAX(x.ObjectId) AS ObjectId" & vbCrLf &
            "                 FROM #MigrationBarcodeStage x" & vbCrLf &
            "                 WHERE x.ProductCodeKey = s.ProductCodeKey AND x.Barcode = s.Barcode) lr" & vbCrLf &
            "    WHERE s.Barcode IS NOT NULL" & vbCrLf &
            ")" & vbCrLf &
            "UPDATE d SET Barcode = NULL, BarcodeDropped = 1 WHERE RowNo > 1;" & vbCrLf &
            vbCrLf &
            "SELECT DISTINCT x.Barcode" & vbCrLf &
            "INTO #MigrationOutsideBarcodes" & vbCrLf &
            "FROM" & vbCrLf &
            "(" & vbCrLf &
            "    SELECT CAST(LTRIM(RTRIM(p.Barcode)) AS NVARCHAR(100)) COLLATE DATABASE_DEFAULT AS Barcode" & vbCrLf &
            "    FROM dbo.Product p" & vbCrLf &
            "    WHERE LTRIM(RTRIM(ISNULL(p.Barcode, N''))) <> N''" & vbCrLf &
            "      AND NOT EXISTS (SELECT 1 FROM #MigrationProductStage o WHERE o.TargetPID = p.PID)" & vbCrLf &
            "    UNION ALL" & vbCrLf &
            "    SELECT CAST(b.Barcode AS NVARCHAR(100)) COLLATE DATABASE_DEFAULT" & vbCrLf &
            "    FROM dbo.ProductBarcode b" & vbCrLf &
            "    WHERE NOT EXISTS (SELECT 1 FROM #MigrationProductStage o WHERE o.TargetPID = b.ProductID)" & vbCrLf &
            ") x;" & vbCrLf &
            vbCrLf &
            "CREATE UNIQUE CLUSTERED INDEX IX_MigrationOutsideBarcodes ON #MigrationOutsideBarcodes (Barcode);" & vbCrLf &
            vbCrLf &
            "UPDATE s" & vbCrLf &
            "SET s.Barcode = NULL, s.BarcodeDropped = 1" & vbCrLf &
            "FROM #MigrationProductStage s" & vbCrLf &
            "INNER JOIN #MigrationOutsideBarcodes o ON o.Barcode = s.Barcode;" & vbCrLf &
            "--#STEP" & vbCrLf &
            "UPDATE p" & vbCrLf &
            "SET p.ProductCode = s.ProductCode," & vbCrLf &
            "    p.Productname = s.Productname," & vbCrLf &
            "    p.product_name_ar = s.ProductNameAr," & vbCrLf &
            "    p.Category = s.Category," & vbCrLf &
            "    p.SubCategoryID = s.SubCategoryID," & vbCrLf &
            "    p.Description = s.Description," & vbCrLf &
            "    p.CostPrice = s.CostPrice," & vbCrLf &
            "    p.SellingPrice = s.SellingPrice," & vbCrLf &
            "    p.Discount = s.Discount," & vbCrLf &
            "    p.VAT = s.VAT," & vbCrLf &
            "    p.ReorderPoint = s.ReorderPoint," & vbCrLf &
            "    p.OpeningStock = s.OpeningStock," & vbCrLf &
            "    p.Barcode = s.Barcode," & vbCrLf &
            "    p.ShortCode = s.ShortCode," & vbCrLf &
            "    p.ExpiryDate = s.ExpiryDate," & vbCrLf &
            "    p.ManufacturingDate = s.ManufacturingDate," & vbCrLf &
            "    p.SellingPrice2 = s.SellingPrice2," & vbCrLf &
            "    p.EmployeeId = s.EmployeeId," & vbCrLf &
            "    p.IsActive = s.IsActive," & vbCrLf &
            "    p.CreatedAt = COALESCE(p.CreatedAt, s.CreatedAt)," & vbCrLf &
            "    p.LastModifiedAt = s.LastModifiedAt," & vbCrLf &
            "    p.LastModifiedByEmployeeId = s.LastModifiedByEmployeeId," & vbCrLf &
            "    p.CostFinalPrice = s.CostFinalPrice," & vbCrLf &
            "    p.ProductGroupID = s.ProductGroupID," & vbCrLf &
            "    p.ProductDescriptionID = s.ProductDescriptionID," & vbCrLf &
            "    p.UsageCauseID = s.UsageCauseID," & vbCrLf &
            "    p.ProducerCompanyID = s.ProducerCompanyID," & vbCrLf &
            "    p.ActiveIngredientID = s.ActiveIngredientID," & vbCrLf &
            "    p.IsServiceProduct = s.IsServiceProduct," & vbCrLf &
            "    p.product_has_expire = s.HasExpiryTracking," & vbCrLf &
            "    p.IsShortProduct = s.IsShortProduct," & vbCrLf &
            "    p.IsDrugProduct = s.IsDrugProduct," & vbCrLf &
            "    p.IsColdProduct = s.IsColdProduct," & vbCrLf &
            "    p.ProductOrigin = s.ProductOrigin," & vbCrLf &
            "    p.LargeUnitID = s.LargeUnitID," & vbCrLf &
            "    p.MediumUnitID = s.MediumUnitID," & vbCrLf &
            "    p.SmallUnitID = s.SmallUnitID," & vbCrLf &
            "    p.LargeUnitName = s.LargeUnitName," & vbCrLf &
            "    p.MediumUnitName = s.MediumUnitName," & vbCrLf &
            "    p.SmallUnitName = s.SmallUnitName," & vbCrLf &
            "    p.LargeUnitQty = s.LargeUnitQty," & vbCrLf &
            "    p.MediumUnitQty = s.MediumUnitQty," & vbCrLf &
            "    p.SmallUnitQty = s.SmallUnitQty," & vbCrLf &
            "    p.DefaultSalesUnit = s.DefaultSalesUnit," & vbCrLf &
            "    p.DefaultPurchaseUnit = s.DefaultPurchaseUnit" & vbCrLf &
            "FROM dbo.Product p" & vbCrLf &
            "INNER JOIN #MigrationProductStage s ON s.TargetPID = p.PID" & vbCrLf &
            "WHERE s.IsExisting = 1;" & vbCrLf &
            "--#STEP" & vbCrLf &
            "INSERT INTO dbo.Product" & vbCrLf &
            "(" & vbCrLf &
            "    PID, ProductCode, Productname, product_name_ar, Category, SubCategoryID, Description, CostPrice, SellingPrice, Discount, VAT," & vbCrLf &
            "    ReorderPoint, OpeningStock, Barcode, ShortCode, ExpiryDate, ManufacturingDate, SellingPrice2, EmployeeId, IsActive, CreatedAt, LastModifiedAt," & vbCrLf &
            "    LastModifiedByEmployeeId, CostFinalPrice, ProductGroupID, ProductDescriptionID, UsageCauseID, ProducerCompanyID, ActiveIngredientID, IsServiceProduct, product_has_expire, IsShortProduct, IsDrugProduct," & vbCrLf &
            "    IsColdProduct, ProductOrigin, LargeUnitID, MediumUnitID, SmallUnitID, LargeUnitName, MediumUnitName, SmallUnitName, LargeUnitQty, MediumUnitQty," & vbCrLf &
            "    SmallUnitQty, DefaultSalesUnit, DefaultPurchaseUnit" & vbCrLf &
            ")" & vbCrLf &
            "SELECT" & vbCrLf &
            "    s.TargetPID, s.ProductCode, s.Productname, s.ProductNameAr, s.Category, s.SubCategoryID, s.Description, s.CostPrice, s.SellingPrice, s.Discount, s.VAT," & vbCrLf &
            "    s.ReorderPoint, s.OpeningStock, s.Barcode, s.ShortCode, s.ExpiryDate, s.ManufacturingDate, s.SellingPrice2, s.EmployeeId, s.IsActive, s.CreatedAt, s.LastModifiedAt," & vbCrLf &
            "    s.LastModifiedByEmployeeId, s.CostFinalPrice, s.ProductGroupID, s.ProductDescriptionID, s.UsageCauseID, s.ProducerCompanyID, s.ActiveIngredientID, s.IsServiceProduct, s.HasExpiryTracking, s.IsShortProduct, s.IsDrugProduct," & vbCrLf &
            "    s.IsColdProduct, s.ProductOrigin, s.LargeUnitID, s.MediumUnitID, s.SmallUnitID, s.LargeUnitName, s.MediumUnitName, s.SmallUnitName, s.LargeUnitQty, s.MediumUnitQty," & vbCrLf &
            "    s.SmallUnitQty, s.DefaultSalesUnit, s.DefaultPurchaseUnit" & vbCrLf &
            "FROM #MigrationProductStage s" & vbCrLf &
            "WHERE s.IsExisting = 0;" & vbCrLf &
            "--#STEP" & vbCrLf &
            "-- Every barcode search reads dbo.ProductBarcode, so the card's barcode must be listed there too." & vbCrLf &
            "-- On a re-import the replaced card barcode leaves the list (it was the import's, not one a user added)," & vbCrLf &
            "-- and a barcode the import moves to another imported item leaves its old holder." & vbCrLf &
            "DELETE b" & vbCrLf &
            "FROM dbo.ProductBarcode b" & vbCrLf &
            "INNER JOIN #MigrationProductStage s ON s.TargetPID = b.ProductID" & vbCrLf &
            "WHERE s.OldBarcode IS NOT NULL" & vbCrLf &
            "  AND b.Barcode = s.OldBarcode" & vbCrLf &
            "  AND s.OldBarcode <> ISNULL(s.Barcode, N'');" & vbCrLf &
            vbCrLf &
            "DELETE b" & vbCrLf &
            "FROM dbo.ProductBarcode b" & vbCrLf &
            "INNER JOIN #MigrationProductStage s ON s.Barcode = b.Barcode" & vbCrLf &
            "WHERE b.ProductID <> s.TargetPID;" & vbCrLf &
            vbCrLf &
            "INSERT INTO dbo.ProductBarcode (ProductID, Barcode)" & vbCrLf &
            "SELECT s.TargetPID, s.Barcode" & vbCrLf &
            "FROM #MigrationProductStage s" & vbCrLf &
            "WHERE s.Barcode IS NOT NULL" & vbCrLf &
            "  AND NOT EXISTS (SELECT 1 FROM dbo.ProductBarcode b WHERE b.Barcode = s.Barcode);" & vbCrLf &
            vbCrLf &
            "-- The item's other barcodes from the source as extra barcodes. A barcode the source recorded for several items" & vbCrLf &
            "-- goes to the one it was recorded for last; one that is already taken (a card above, or an item made in the new program) stays where it is." & vbCrLf &
            ";WITH c AS" & vbCrLf &
            "(" & vbCrLf &
            "    SELECT s.TargetPID, x.Barcode," & vbCrLf &
            "           ROW_NUMBER() OVER (PARTITION BY x.Barcode ORDER BY x.InsertedAt DESC, x.ObjectId DESC, s.TargetPID DESC) AS RowNo" & vbCrLf &
            "    FROM #MigrationBarcodeStage x" & vbCrLf &
            "    INNER JOIN #MigrationProductStage s ON s.ProductCodeKey = x.ProductCodeKey" & vbCrLf &
            ")" & vbCrLf &
            "INSERT INTO dbo.ProductBarcode (ProductID, Barcode)" & vbCrLf &
            "SELECT c.TargetPID, c.Barcode" & vbCrLf &
            "FROM c" & vbCrLf &
            "WHERE c.RowNo = 1" & vbCrLf &
            "  AND NOT EXISTS (SELECT 1 FROM dbo.ProductBarcode b WHERE b.Barcode = c.Barcode)" & vbCrLf &
            "  AND NOT EXISTS (SELECT 1 FROM #MigrationOutsideBarcodes o WHERE o.Barcode = c.Barcode);" & vbCrLf &
            vbCrLf &
            "-- An item whose card barcode went to another item but that kept other barcodes shows its latest one on the card." & vbCrLf &
            "DECLARE @CardBarcodeLength INT = ISNULL((SELECT CASE WHEN t.name LIKE N'n%' THEN c.max_length / 2 ELSE c.max_length END" & vbCrLf &
            "                                         FROM sys.columns c INNER JOIN sys.types t ON t.user_type_id = c.user_type_id" & vbCrLf &
            "                                         WHERE c.object_id = OBJECT_ID(N'dbo.Product') AND c.name = N'Barcode'), 30);" & vbCrLf &
            "UPDATE p" & vbCrLf &
            "SET p.Barcode = x.Barcode" & vbCrLf &
            "FROM dbo.Product p" & vbCrLf &
            "INNER JOIN #MigrationProductStage s ON s.TargetPID = p.PID" & vbCrLf &
            "CROSS APPLY (SELECT TOP 1 b.Barcode" & vbCrLf &
            "             FROM dbo.ProductBarcode b" & vbCrLf &
            "             LEFT JOIN #MigrationBarcodeStage m ON m.ProductCodeKey = s.ProductCodeKey AND m.Barcode = b.Barcode" & vbCrLf &
            "             WHERE b.ProductID = p.PID AND LEN(b.Barcode) <= @CardBarcodeLength" & vbCrLf &
            "             ORDER BY m.InsertedAt DESC, m.ObjectId DESC, b.ID DESC) x" & vbCrLf &
            "WHERE s.Barcode IS NULL" & vbCrLf &
            "  AND LTRIM(RTRIM(ISNULL(p.Barcode, N''))) = N'';" & vbCrLf &
            "--#STEP" & vbCrLf &
            "SELECT" & vbCrLf &
            "    SUM(CASE WHEN IsExisting = 0 THEN 1 ELSE 0 END) AS InsertedCount," & vbCrLf &
            "    SUM(CASE WHEN IsExisting = 1 THEN 1 ELSE 0 END) AS UpdatedCount," & vbCrLf &
            "    SUM(CASE WHEN BarcodeDropped = 1 THEN 1 ELSE 0 END) AS DroppedBarcodeCount" & vbCrLf &
            "FROM #MigrationProductStage;"

        ' Splitting on the marker yields five parts: four stage batches and the closing summary
        ' SELECT. Stage one settles barcodes before any card is touched. An existing card's
        ' current barcode is saved in OldBarcode. A barcode shared by several staged rows stays
        ' only with the row whose #MigrationBarcodeStage entry has the latest InsertedAt, then the
        ' highest ObjectId, then the lowest StageRowID. Any barcode already held by a card or list
        ' row outside the import is cleared. Every cleared row gets BarcodeDropped = 1.
        Dim steps() As String = upsertSql.Split(New String() {"--#STEP"}, StringSplitOptions.None)
        ' One label per stage batch, in script order. Adding a --#STEP marker without adding a
        ' label here makes stepLabels(si) run past the end of the array.
        Dim stepLabels() As String = {
            "  • مطابقة الأكواد الموجودة",
            "  • تحديث الأصناف الموجودة",
            "  • إضافة الأصناف الجديدة",
            "  • تسجيل الباركودات الدولية"
        }

        ' Pause the product change-audit trigger while migrating. An imported catalogue is
        ' not a user edit, so there is no reason to audit it row by row.
        Dim auditTriggerDisabled As Boolean = False
        ' Counts enabled triggers of that name on dbo.Product. An absent or already disabled
        ' trigger is left alone, and auditTriggerDisabled stays False, so it is not enabled
        ' afterwards either.
        Using triggerCheckCommand As New SqlCommand(
            "SELECT COUNT(1) FROM sys.triggers WHERE name = N'tr_Product_ChangeAudit' AND parent_id = OBJECT_ID(N'dbo.Product') AND is_disabled = 0",
            connection, transaction)
            If Convert.ToInt32(triggerCheckCommand.ExecuteScalar()) > 0 Then
                ExecuteSqlNonQuery(connection, transaction, "DISABLE TRIGGER dbo.tr_Product_ChangeAudit ON dbo.Product;")
                auditTriggerDisabled = True
                AppendLog("  • تم إيقاف سجل تعديلات الأصناف مؤقتًا أثناء التحويل لتسريع الحفظ.", False)
            End If
        End Using

        ' Runs the four stages in order on one session. #MigrationTargetProductKeys and
        ' #MigrationOutsideBarcodes, made in stage one, stay alive for later batches, and stage
        ' four reads the outside list again. Stage four does the following in turn: removes each
        ' replaced OldBarcode; removes list rows of other items that hold a staged barcode; lists
        ' each card barcode; adds extra source barcodes that are not already taken; and fills
        ' empty card barcodes from the list, skipping any longer than the Barcode column (30 when
        ' that length can't be read).
        For si As Integer = 0 To steps.Length - 2
            AppendLog(stepLabels(si) & "...", False)
            Dim stepAffected As Integer = ExecuteSqlNonQueryWithWatchdog(connection, transaction, steps(si))

            ' Only stages two to four report a count, since stage one mixes temp-table setup with
            ' stage-table updates. A negative count is shown as 0.
            If si > 0 Then
                AppendLog("    تم: " & Math.Max(0, stepAffected).ToString("N0", CultureInfo.InvariantCulture), False)
            End If
        Next

        ' Re-enable the change-audit trigger so normal in-app product edits keep being audited.
        If auditTriggerDisabled Then
            ' Issued on the same transaction as the stages, so the trigger's state follows the
            ' migration's commit or rollback.
            ExecuteSqlNonQuery(connection, transaction, "ENABLE TRIGGER dbo.tr_Product_ChangeAudit ON dbo.Product;")
        End If

        ' The part after the last marker is the summary SELECT over the stage table. For example,
        ' 3 new rows, 5 matched rows and 2 dropped barcodes give 3, 5 and 2.
        Using summaryCommand As New SqlCommand(steps(steps.Length - 1), connection, transaction)
            summaryCommand.CommandTimeout = 0 ' a small summary scan, but never let it hit the 30s default
            Using reader = summaryCommand.ExecuteReader()
                If reader.Read() Then
                    ' SUM over an empty stage table returns NULL, which is read here as 0.
                    summary.InsertedCount = Convert.ToInt32(If(reader("InsertedCount") Is DBNull.Value, 0, reader("InsertedCount")))
                    summary.UpdatedCount = Convert.ToInt32(If(reader("UpdatedCount") Is DBNull.Value, 0, reader("UpdatedCount")))
                    Dim droppedBarcodeCount As Integer = Convert.ToInt32(If(reader("DroppedBarcodeCount") Is DBNull.Value, 0, reader("DroppedBarcodeCount")))
                    ' The note is written only when at least one staged row lost its barcode to
                    ' another item.
                    If droppedBarcodeCount > 0 Then
                        AppendLog("  • " & droppedBarcodeCount.ToString("N0", CultureInfo.InvariantCulture) & " صنف من غير باركود: الباركود بتاعه متسجل لصنف تاني (في المصدر أو في البرنامج الجديد).", False)
                    End If
                End If
            End Using
        End Using

        ' This method tracks no per-row failures, so the count is set to zero explicitly.
        summary.FailedCount = 0
        Return summary
    End Function

    ''' <summary>
    ''' Maps a unit name to its target ID through NormalizeLookupKey, so case and internal
    ''' whitespace don't matter: 'kg box' finds a 'KGBOX' key. A blank name, a missing dictionary or
    ''' an unknown name gives DBNull.Value, which can be bound directly as a SQL parameter.
    ''' </summary>
    Private Function ResolveUnitId(unitName As String, unitIdLookup As Dictionary(Of String, Integer)) As Object
        Dim key As String = NormalizeLookupKey(unitName)
        If key = "" OrElse unitIdLookup Is Nothing OrElse Not unitIdLookup.ContainsKey(key) Then
            Return DBNull.Value
        End If

        Return unitIdLookup(key)
    End Function

    ''' <summary>
    ''' Resolves names the same way as ResolveUnitId, for any other name-to-ID dictionary. Because
    ''' the probe key never contains spaces, tabs or line breaks, dictionary keys that still hold
    ''' them can never match.
    ''' </summary>
    Private Function ResolveLookupId(nameValue As String, lookup As Dictionary(Of String, Integer)) As Object
        Dim key As String = NormalizeLookupKey(nameValue)
        If key = "" OrElse lookup Is Nothing OrElse Not lookup.ContainsKey(key) Then
            Return DBNull.Value
        End If

        Return lookup(key)
    End Function

    ''' <summary>
    ''' Accepts any object, so reader values and DBNull can be passed in directly. Only space, tab,
    ''' CR and LF are removed, which mirrors the SQL normalisation in stage one of the upsert.
    ''' Example: ' Box  of 10' becomes 'BOXOF10'.
    ''' </summary>
    Private Function NormalizeLookupKey(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Dim trimmed As String = value.ToString().Trim()
        If trimmed = "" Then Return ""
        ' Remove internal spaces / whitespace so that "رقم الكتالوج" and "رقمالكتالوج"
        ' resolve to the same lookup key and match regardless of typing convention.
        Dim compact As String = trimmed.Replace(" ", "").Replace(ChrW(9), "").Replace(ChrW(13), "").Replace(ChrW(10), "")
        Return compact.ToUpperInvariant()
    End Function

    ''' <summary>
    ''' Blank or whitespace-only text becomes DBNull.Value. Any other text is trimmed and cut to
    ''' maxLength; the default of -1 means no limit.
    ''' </summary>
    Private Function DbStringOrNull(value As String, Optional maxLength As Integer = -1) As Object
        Dim normalizedValue As String = TrimToLength(value, maxLength)
        If normalizedValue = "" Then
            Return DBNull.Value
        End If

        Return normalizedValue
    End Function

    ''' <summary>
    ''' Null is treated as empty, and the cut happens after trimming, so '  abcdef ' with maxLength
    ''' 4 gives 'abcd'. A maxLength of zero or below leaves the length unchanged.
    ''' </summary>
    Private Function TrimToLength(value As String, maxLength As Integer) As String
        Dim normalizedValue As String = If(value, "").Trim()
        If maxLength > 0 AndAlso normalizedValue.Length > maxLength Then
            Return normalizedValue.Substring(0, maxLength)
        End If

        Return normalizedValue
    End Function

    ''' <summary>
    ''' Opens its own connection, outside any migration transaction, and maps each non-blank product
    ''' code's normalised key to a PID. When several cards share a key, the first row returned keeps
    ''' it. The query has no ORDER BY, so which row that is follows the server's row order.
    ''' </summary>
    Private Function LoadExistingTargetProducts(targetConnectionString As String) As Dictionary(Of String, Integer)
        Dim values As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

        Using connection As New SqlConnection(targetConnectionString)
            connection.Open()

            Using command As New SqlCommand("SELECT PID, ProductCode FROM dbo.Product", connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        Dim code As String = NormalizeCode(reader("ProductCode"))
                        If code = "" Then Continue While

                        Dim key As String = NormalizeLookupKey(code)
                        If Not values.ContainsKey(key) Then
                            values.Add(key, Convert.ToInt32(reader("PID")))
                        End If
                    End While
                End Using
            End Using
        End Using

        Return values
    End Function

    ''' <summary>
    ''' Reads the highest PID on a separate connection, giving 0 when dbo.Product is empty.
    ''' </summary>
    Private Function GetMaxTargetProductId(targetConnectionString As String) As Integer
        Using connection As New SqlConnection(targetConnectionString)
            connection.Open()

            Using command As New SqlCommand("SELECT ISNULL(MAX(PID), 0) FROM dbo.Product", connection)
                Return Convert.ToInt32(command.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Maps both the source unit ID and the unit code to the unit's Arabic name, in one
    ''' case-insensitive dictionary keyed by NormalizeLookupKey. It returns an empty dictionary when
    ''' there is no connection, no schema info, no units table or no Arabic name column; the
    ''' resolvers then fall back to the raw text.
    ''' </summary>
    Private Function LoadSourceUnitLookup(connection As SqlConnection, info As SourceSchemaInfo) As Dictionary(Of String, String)
        Dim lookup As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        If connection Is Nothing OrElse info Is Nothing Then
            Return lookup
        End If

        If Not info.HasUnitsTable OrElse Not info.HasUnitsNameAr Then
            Return lookup
        End If

        ' The column names differ between the two source programs. A missing ID or code column is
        ' selected as NULL under the same alias, so the reader loop below reads the same three
        ' names either way.
        Dim idColumn As String = If(IsProgram2Selected, "unit_id", "u_id")
        Dim codeColumn As String = If(IsProgram2Selected, "unit_code", "u_code")
        Dim nameColumn As String = If(IsProgram2Selected, "unit_name_ar", "u_name_ar")
        Dim builder As New StringBuilder()
        builder.Append("SELECT ")
        builder.Append(If(info.HasUnitsId, idColumn, "NULL"))
        builder.Append(" AS u_id, ")
        builder.Append(If(info.HasUnitsCode, codeColumn, "NULL"))
        builder.Append(" AS u_code, ")
        builder.Append(nameColumn)
        builder.Append(" AS u_name_ar FROM ")
        builder.Append(GetActiveSourceUnitsTableName())

        Using command As New SqlCommand(builder.ToString(), connection)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim unitName As String = NormalizeCode(reader("u_name_ar"))
                    If unitName = "" Then Continue While

                    ' IDs and codes share one dictionary, so an ID of '3' and another unit's code
                    ' '3' collide. Whichever row is read first keeps the key.
                    Dim idKey As String = NormalizeLookupKey(GetReaderText(reader, "u_id"))
                    Dim codeKey As String = NormalizeLookupKey(GetReaderText(reader, "u_code"))
                    If idKey <> "" AndAlso Not lookup.ContainsKey(idKey) Then
                        lookup.Add(idKey, unitName)
                    End If
                    If codeKey <> "" AndAlso Not lookup.ContainsKey(codeKey) Then
                        lookup.Add(codeKey, unitName)
                    End If
                End While
            End Using
        End Using

        Return lookup
    End Function

    ''' <summary>
    ''' Resolves the three keys in order, each falling back to the resolved name above it, so
    ''' Unit1Key must be settled before it serves as unit two's fallback. If all three keys are
    ''' unknown numbers, all three get the default name. If only unit one is known, units two and
    ''' three copy its name.
    ''' </summary>
    Private Sub NormalizeSourceUnitNames(row As SourceProductMigrationRow, unitLookup As Dictionary(Of String, String))
        If row Is Nothing Then Return

        row.Unit1Key = ResolveSourceUnitName(row.Unit1Key, unitLookup, "علبة")
        row.Unit2Key = ResolveSourceUnitName(row.Unit2Key, unitLookup, row.Unit1Key)
        row.Unit3Key = ResolveSourceUnitName(row.Unit3Key, unitLookup, row.Unit2Key)
    End Sub

    ''' <summary>
    ''' Tries the lookup first. Next it keeps source text that IsNumericLike rejects, trimmed and in
    ''' its original case. Then it uses the fallback, and finally the default name. A key that looks
    ''' numeric but is not in the lookup never becomes a unit name itself.
    ''' </summary>
    Private Function ResolveSourceUnitName(sourceKey As String, unitLookup As Dictionary(Of String, String), fallbackValue As String) As String
        Dim lookupKey As String = NormalizeLookupKey(sourceKey)

        If lookupKey <> "" AndAlso unitLookup IsNot Nothing AndAlso unitLookup.ContainsKey(lookupKey) Then
            Return unitLookup(lookupKey)
        End If

        If lookupKey <> "" AndAlso Not IsNumericLike(lookupKey) Then
            Return sourceKey.Trim()
        End If

        If String.IsNullOrWhiteSpace(fallbackValue) Then
            Return "علبة"
        End If

        Return fallbackValue.Trim()
    End Function


    ''' <summary>
    ''' Builds a COALESCE that picks the first non-blank value from the international code columns,
    ''' then the fallback columns. Each column is converted to NVARCHAR(maxLength), trimmed and
    ''' turned to NULL when empty. For example, one international column plus a fallback column
    ''' 'code' gives COALESCE(&lt;international column&gt;, &lt;code column&gt;, N''), so the
    ''' international value wins whenever it is filled.
    ''' </summary>
    Private Function BuildProgram2PreferredCodeExpression(info As SourceSchemaInfo, sourceAlias As String, maxLength As Integer, ParamArray fallbackColumns() As String) As String
        Dim parts As New List(Of String)()
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        If info IsNot Nothing AndAlso info.Program2InternationalCodeColumns IsNot Nothing Then
            For Each internationalColumn As String In info.Program2InternationalCodeColumns
                Dim columnName As String = If(internationalColumn, "").Trim()
                ' The shared seen set ignores case. A column named in both lists is used only
                ' once, at its first (international) position.
                If columnName = "" OrElse Not seen.Add(columnName) Then Continue For
                parts.Add("NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(" & maxLength.ToString(CultureInfo.InvariantCulture) & "), " & sourceAlias & "." & EscapeSqlIdentifier(columnName) & "), N''))), N'')")
            Next
        End If

        If fallbackColumns IsNot Nothing Then
            For Each fallbackColumn As String In fallbackColumns
                Dim columnName As String = If(fallbackColumn, "").Trim()
                If columnName = "" OrElse Not seen.Add(columnName) Then Continue For
                parts.Add("NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(" & maxLength.ToString(CultureInfo.InvariantCulture) & "), " & sourceAlias & "." & EscapeSqlIdentifier(columnName) & "), N''))), N'')")
            Next
        End If

        ' With no usable column the expression becomes the empty-string literal, so the caller's
        ' SQL stays valid.
        If parts.Count = 0 Then
            Return "N''"
        End If

        Return "COALESCE(" & String.Join(", ", parts) & ", N'')"
    End Function

    ''' <summary>
    ''' Gives the trimmed text of one column, converted to NVARCHAR(maxLength) (default 255), with
    ''' NULL read as empty. A blank alias or column name gives N''.
    ''' </summary>
    Private Function BuildSourceTextExpressionByColumn(sourceAlias As String, columnName As String, Optional maxLength As Integer = 255) As String
        Dim alias_ As String = If(sourceAlias, "").Trim()
        Dim column_ As String = If(columnName, "").Trim()
        If alias_ = "" OrElse column_ = "" Then Return "N''"
        Return "LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(" & maxLength.ToString(CultureInfo.InvariantCulture) & "), " & alias_ & "." & EscapeSqlIdentifier(column_) & "), N'')))"
    End Function

    ''' <summary>
    ''' The message names the items table of the selected source program, or the two fixed tables of
    ''' the other program.
    ''' </summary>
    Private Function GetProductSchemaRequirementText() As String
        If IsProgram2Selected Then
            Return GetActiveSourceItemsTableName() & " مع أعمدة الكود والاسم الأساسية."
        End If

        Return "Item_Catalog + cat_n مع الحقول الأساسية."
    End Function

    ''' <summary>
    ''' Folds numeric codes and several spellings onto three origin names, and treats blank as
    ''' local. Values not listed are kept as given: '5' becomes 'اخرى', but '2' is stored as '2'.
    ''' </summary>
    Private Function NormalizeImportedProductOrigin(sourceValue As String) As String
        Dim text As String = If(sourceValue, "").Trim()
        If text = "" Then Return "محلى"

        Select Case text
            Case "0", "محلى", "مصنع محلى"
                Return "محلى"
            Case "1", "مستورد", "مستورد خاص", "مصنع مستورد", "إستثمارى", "استثمارى"
                Return "مستورد"
            Case "4", "5", "اخرى", "أخرى"
                Return "اخرى"
            Case Else
                Return text
        End Select
    End Function

End Class

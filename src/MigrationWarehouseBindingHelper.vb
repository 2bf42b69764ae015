''' <summary>
''' مطقم صغير لمنع نقل أرصدة الأصناف من برنامج Genius إلى مخزن غير مصرّح به.
''' </summary>
Public Module MigrationWarehouseBindingHelper
    ''' <summary>
    ''' حارس احتياطي لو تم تخزين SQL تالف أو معدّل يدويًا في بداية وقت التشغيل.
    ''' </summary>
    Public Const MigrationWarehouseTargetGuardSql As String =
"
DECLARE @BadWarehouse nvarchar(100);
SELECT TOP(1) @BadWarehouse=COALESCE(NULLIF(s.WarehouseName,N''),N'(بدون اسم)')
FROM #MigrationOpeningStockStage s
WHERE s.Qty<>0 AND (s.WarehouseNameKey=N'' OR
 (SELECT COUNT(*) FROM dbo.Warehouses w WITH(UPDLOCK,HOLDLOCK)
 WHERE UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(w.WarehouseName,N''))),N' ',N''),CHAR(9),N''),CHAR(10),N''),CHAR(13),N''))=s.WarehouseNameKey)<>1);
IF @BadWarehouse IS NOT NULL
BEGIN
 DECLARE @WarehouseError nvarchar(2048)=N'لم يتم نقل أرصدة الأصناف: المخزن غير موجود أو اسمه متكرر في قاعدة الاستقبال: '+@BadWarehouse+N'. انقل المخازن وطابق أسماءها أولًا.';
 THROW 50001,@WarehouseError,1;
END;
"

    ''' <summary>
    ''' SQL إضافة أرصدة أول المدة مع إلغاء الإدراج الناجح إذا وجد مخزن غير مصرّح به.
    ''' </summary>
    Public Const MigrationOpeningStockUpsertSql As String =
"
DECLARE @BadWarehouse nvarchar(100);
SELECT TOP(1) @BadWarehouse=COALESCE(NULLIF(s.WarehouseName,N''),N'(بدون اسم)')
FROM #MigrationOpeningStockStage s
WHERE s.Qty<>0 AND (s.WarehouseNameKey=N'' OR
 (SELECT COUNT(*) FROM dbo.Warehouses w WITH(UPDLOCK,HOLDLOCK)
 WHERE UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(w.WarehouseName,N''))),N' ',N''),CHAR(9),N''),CHAR(10),N''),CHAR(13),N''))=s.WarehouseNameKey)<>1);
IF @BadWarehouse IS NOT NULL
BEGIN
 DECLARE @WarehouseError nvarchar(2048)=N'لم يتم نقل أرصدة الأصناف: المخزن غير موجود أو اسمه متكرر في قاعدة الاستقبال: '+@BadWarehouse+N'. انقل المخازن وطابق أسماءها أولًا.';
 THROW 50001,@WarehouseError,1;
END;

-- Re-running the migration replaces the old opening rows with the source's balances. Once the new
-- program has recorded other movements, those balances would bring back stock that was already sold.
IF EXISTS (SELECT 1 FROM dbo.StockMovement WITH(UPDLOCK,HOLDLOCK) WHERE MovementType = @MovementType AND ISNULL(ReferenceNo, N'') = @ReferenceNo)
   AND EXISTS (SELECT 1 FROM dbo.StockMovement WITH(UPDLOCK,HOLDLOCK) WHERE MovementType <> @MovementType)
BEGIN
 THROW 50002, N'لم يتم إعادة نقل أرصدة الأصناف: البرنامج الجديد فيه حركات بيع أو شراء أو تسوية بعد التحويل السابق، وإعادة النقل هترجّع رصيد اتباع بالفعل. استخدم الجرد أو التسوية بدلًا من إعادة التحويل.', 1;
END;

DELETE FROM dbo.StockMovement
WHERE MovementType = @MovementType
  AND ISNULL(ReferenceNo, N'') = @ReferenceNo;

UPDATE s
SET s.ProductID = p.PID,
    s.Barcode = LTRIM(RTRIM(ISNULL(p.Barcode, N'')))
FROM #MigrationOpeningStockStage s
INNER JOIN dbo.Product p
    ON UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(p.ProductCode, N''))), N' ', N''), CHAR(9), N''), CHAR(10), N''), CHAR(13), N'')) = s.ProductCodeKey;

UPDATE s
SET s.WarehouseID = w.WarehouseID,
    s.ResolvedWarehouseName = LTRIM(RTRIM(w.WarehouseName))
FROM #MigrationOpeningStockStage s
INNER JOIN dbo.Warehouses w WITH(UPDLOCK,HOLDLOCK)
    ON UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(w.WarehouseName, N''))), N' ', N''), CHAR(9), N''), CHAR(10), N''), CHAR(13), N'')) = s.WarehouseNameKey;

INSERT INTO dbo.StockMovement
(
    WarehouseID,
    WarehouseName,
    ProductID,
    Barcode,
    Qty,
    SignedQty,
    ExpiryDate,
    BatchNo,
    MovementType,
    AdjustmentReason,
    MovementDate,
    ReferenceNo,
    ReferenceID,
    UserID,
    EmployeeID
)
SELECT
    s.WarehouseID,
    NULLIF(s.ResolvedWarehouseName, N''),
    s.ProductID,
    NULLIF(LTRIM(RTRIM(ISNULL(s.Barcode, N''))), N''),
    ABS(s.Qty),
    s.Qty,
    s.ExpiryDate,
    NULL,
    @MovementType,
    @AdjustmentReason,
    s.MovementDate,
    @ReferenceNo,
    NULL,
    N'Admin',
    NULL
FROM #MigrationOpeningStockStage s
WHERE s.ProductID IS NOT NULL
  AND s.Qty <> 0;

SELECT
    (SELECT COUNT(1) FROM #MigrationOpeningStockStage WHERE ProductID IS NOT NULL AND Qty <> 0) AS InsertedCount,
    (SELECT COUNT(1) FROM #MigrationOpeningStockStage WHERE ProductID IS NULL AND Qty <> 0) AS SkippedCount;"

    ' يفك التحويل المحفوظ في Product إلى "رقم الوحدة". يثبت وحدة المخزون ثم يرفع الأعلى إذا تعارضت
    ' الإعدادات المستوردة، فلا يتضاعف المشتري بعد إصلاح قاعدة Genius غير المتسقة.
    Public Function Program2OpeningStockFactorSql(unit12Column As String, unit13Column As String) As String
        ' An empty column name makes the factor 1. A NULL value also becomes 1.
        Dim unit12 As String = If(String.IsNullOrEmpty(unit12Column), "1", "ISNULL(CAST(p." & QuoteIdentifier(unit12Column) & " AS decimal(18,4)),1)")
        ' unit13 falls back to the raw unit12 expression, before the clamp on the next line is
        ' applied.
        Dim unit13 As String = If(String.IsNullOrEmpty(unit13Column), unit12, "ISNULL(CAST(p." & QuoteIdentifier(unit13Column) & " AS decimal(18,4))," & unit12 & ")")
        ' Raises any unit12 below 1 to 1.
        unit12 = "(CASE WHEN " & unit12 & "<1 THEN 1 ELSE " & unit12 & " END)"
        ' Produces the larger of unit13 and the clamped unit12. For example, unit12 = 0 with
        ' unit13 NULL gives unit13 = 0 and a clamped unit12 of 1, so the factor is 1. With unit12
        ' = 0.5 and unit13 = 12, the factor is 12.
        Return "(CASE WHEN " & unit13 & "<" & unit12 & " THEN " & unit12 & " ELSE " & unit13 & " END)"
    End Function

    ''' <summary>
    ''' يضيف مخازن المصدر فقط إن لم يكن لها أثر بنفس الاسم المطابق بعد تنظيف المسافات.
    ''' </summary>
    Public Function ImportMigrationWarehouseDefinitions(cn As System.Data.SqlClient.SqlConnection, tx As System.Data.SqlClient.SqlTransaction, scope As String, kind As String) As Integer
        ' Both sides use the same normalized key: trimmed, with spaces, tabs, LF and CR removed,
        ' and uppercased. So " main store" and "MAIN STORE" both become "MAINSTORE".
        Dim sourceKey As String = KeySql("s.WarehouseName")
        Dim targetKey As String = KeySql("w.WarehouseName")
        ' The checks run in order: empty source names, duplicate source keys, then target names
        ' matched more than once. Each THROW ends the batch before the INSERT. Only source
        ' warehouses with no matching target key are inserted, and @@ROWCOUNT returns how many.
        Dim sql As String = "IF EXISTS(SELECT 1 FROM #MigrationWarehouseStage s WHERE " & sourceKey & "=N'') THROW 50001,N'اسم مخزن المصدر فارغ.',1;
IF EXISTS(SELECT 1 FROM #MigrationWarehouseStage s GROUP BY " & sourceKey & " HAVING COUNT(*)>1) THROW 50001,N'أسماء مخازن المصدر متكررة؛ راجعها قبل النقل.',1;
IF EXISTS(SELECT 1 FROM #MigrationWarehouseStage s WHERE (SELECT COUNT(*) FROM dbo.Warehouses w WITH(UPDLOCK,HOLDLOCK) WHERE " & targetKey & "=" & sourceKey & ")>1) THROW 50001,N'اسم مخزن الاستقبال مكرر؛ راجع المطابقة قبل النقل.',1;
INSERT dbo.Warehouses(WarehouseName,WarehouseScope,WarehouseKind,ServerAddress,IsReplicationEnabled,IsActive,IsDefaultPurchase,IsDefaultSale,IsDefaultTransfer,CreatedAt)
SELECT s.WarehouseName,@scope,@kind,NULL,0,1,0,0,0,GETDATE() FROM #MigrationWarehouseStage s
WHERE NOT EXISTS(SELECT 1 FROM dbo.Warehouses w WITH(UPDLOCK,HOLDLOCK) WHERE " & targetKey & "=" & sourceKey & ");
SELECT @@ROWCOUNT;"
        ' Relies on #MigrationWarehouseStage already existing on this connection. The locks last
        ' until the caller's transaction tx ends.
        Using cmd As New System.Data.SqlClient.SqlCommand(sql, cn, tx)
            cmd.Parameters.AddWithValue("@scope", scope)
            cmd.Parameters.AddWithValue("@kind", kind)
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Doubles any closing bracket so the name stays one identifier. For example, a]b becomes
    ''' [a]]b].
    ''' </summary>
    Private Function QuoteIdentifier(value As String) As String
        Return "[" & value.Replace("]", "]]") & "]"
    End Function

    Private Function KeySql(expression As String) As String
        ' Converts to nvarchar(4000) first, so non-text columns normalize too. ISNULL makes a NULL
        ' name produce the empty key.
        Return "UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(4000)," & expression & "),N''))),N' ',N''),CHAR(9),N''),CHAR(10),N''),CHAR(13),N''))"
    End Function

    ''' <summary>
    ''' يدقق مفتاح المخزن في جدول الأرصدة وجدول المخازن بالمفتاح نفسه الذى تستخدمه الشاشة القديمة قبل JOIN.
    ''' </summary>
    Public Function PrepareMigrationWarehouseSource(cn As System.Data.SqlClient.SqlConnection, balances As String, stores As String, balanceStoreId As String, balanceStoreName As String, storeId As String, storeName As String) As (WarehouseNameSql As String, JoinSql As String)
        ' Validates the source warehouse data. It returns the name expression and join text that
        ' the caller places after a balances table aliased b. The join is empty when balances
        ' carry the name directly.
        Dim warehouseNameSql As String
        Dim joinSql As String = ""
        ' A store id on the balances table takes priority over a store name column.
        If balanceStoreId <> "" Then
            If storeId = "" OrElse storeName = "" Then Throw New System.ApplicationException("تعذر ربط معرف مخزن الرصيد بجدول المخازن في المصدر؛ لم يتم نقل الأرصدة.")
            Dim mappingKey As String = "b." & QuoteIdentifier(balanceStoreId)
            ' Reports the first distinct store id that is NULL, or that matches zero or several
            ' rows in the stores table, so every balance resolves to exactly one store.
            Using missingCmd As New System.Data.SqlClient.SqlCommand("SELECT TOP 1 CONVERT(nvarchar(100)," & mappingKey & ") FROM (SELECT DISTINCT " & QuoteIdentifier(balanceStoreId) & " FROM " & QuoteIdentifier(balances) & ") b LEFT JOIN (SELECT " & QuoteIdentifier(storeId) & ", COUNT(*) AS StoreCount FROM " & QuoteIdentifier(stores) & " GROUP BY " & QuoteIdentifier(storeId) & ") s ON s." & QuoteIdentifier(storeId) & "=" & mappingKey & " WHERE " & mappingKey & " IS NULL OR ISNULL(s.StoreCount,0)<>1", cn)
                missingCmd.CommandTimeout = 300
                Using r = missingCmd.ExecuteReader()
                    If r.Read() Then Throw New System.ApplicationException("مخزن مصدر مفقود أو مكرر للمعرف: " & System.Convert.ToString(r(0)) & ". راجع جدول المخازن قبل نقل الأرصدة.")
                End Using
            End Using
            ' Checks every store in the table, including ones no balance uses, for names that
            ' collide after normalization. It reports the smallest original name in the group.
            Using duplicateCmd As New System.Data.SqlClient.SqlCommand("SELECT TOP 1 MIN(CONVERT(nvarchar(4000),s." & QuoteIdentifier(storeName) & ")) FROM " & QuoteIdentifier(stores) & " s GROUP BY " & KeySql("s." & QuoteIdentifier(storeName)) & " HAVING COUNT(*)>1", cn)
                duplicateCmd.CommandTimeout = 300
                Using r = duplicateCmd.ExecuteReader()
                    If r.Read() Then Throw New System.ApplicationException("أسماء مخازن المصدر متكررة بعد المطابقة: " & System.Convert.ToString(r(0)) & ". يجب تمييز المخازن قبل نقل أرصدتها.")
                End Using
            End Using
            warehouseNameSql = "s." & QuoteIdentifier(storeName)
            ' A LEFT JOIN cannot drop balance rows here, because the id check above already
            ' guaranteed one match each.
            joinSql = "LEFT JOIN " & QuoteIdentifier(stores) & " s ON s." & QuoteIdentifier(storeId) & "=b." & QuoteIdentifier(balanceStoreId)
        ElseIf balanceStoreName <> "" Then
            warehouseNameSql = "b." & QuoteIdentifier(balanceStoreName)
        Else
            ' Without an id or a name, balances would have no warehouse, so the method refuses
            ' rather than choosing a default.
            Throw New System.ApplicationException("جدول الأرصدة لا يحدد المخزن؛ لن تُجمع الأرصدة أو توضع على مخزن افتراضي.")
        End If
        ' Rejects names that normalize to empty, including NULL, or that are longer than 100
        ' characters. That limit matches the nvarchar(100) used in the returned expression and in
        ' the stock guard's @BadWarehouse.
        Using validationCmd As New System.Data.SqlClient.SqlCommand("SELECT TOP 1 1 FROM " & QuoteIdentifier(balances) & " b " & joinSql & " WHERE " & KeySql(warehouseNameSql) & "=N'' OR LEN(CONVERT(nvarchar(4000)," & warehouseNameSql & "))>100", cn)
            validationCmd.CommandTimeout = 300
            If validationCmd.ExecuteScalar() IsNot Nothing Then Throw New System.ApplicationException("يوجد رصيد باسم مخزن فارغ أو أطول من الحد المدعوم؛ راجع مخزن المصدر قبل النقل.")
        End Using
        ' Thanks to the length check, this conversion to nvarchar(100) cannot cut a name short.
        Return ("LTRIM(RTRIM(CONVERT(nvarchar(100)," & warehouseNameSql & ")))", joinSql)
    End Function

End Module

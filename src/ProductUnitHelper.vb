''' <summary>
''' Keeps a three-level unit model for each product (level 1 large, 2 medium, 3 small), in which
''' MediumUnitQty and SmallUnitQty count how many medium and small units one large unit holds, and
''' converts quantities and prices between levels by way of a small-unit base.
''' EnsureProductUnitSchema and EnsureUnitMasterSchema add the needed columns and the UnitMaster
''' table on first use, guarded by flags under one lock. LoadProductUnitInfo and
''' PreloadProductUnitInfo read Product rows, run NormalizeUnitInfo and then
''' ResolveUnitNamesFromIds, and keep the result in a per-product cache that hands out clones. The
''' name, ID and level lookups turn caller input into a level from 1 to 3, and GetFactorToSmall
''' turns that level into a multiplier. SaveProductUnitInfo writes values back and then drops the
''' cached entries.
''' </summary>
Public Module ProductUnitHelper

    ''' <summary>
    ''' One UnitMaster row. GetProductUnits also reuses this shape, but there EnglishName holds a
    ''' level word instead of a UnitMaster name.
    ''' </summary>
    Public Class UnitDefinition
        Public Property UnitID As Integer
        Public Property ArabicName As String = ""
        Public Property EnglishName As String = ""
    End Class

    ''' <summary>
    ''' Unit setup for one product. An ID of 0 means no UnitMaster unit is linked. The three
    ''' quantities count units per one large unit, and after NormalizeUnitInfo the LargeUnitQty is
    ''' always 1.
    ''' </summary>
    Public Class ProductUnitInfo
        Public Property LargeUnitID As Integer
        Public Property MediumUnitID As Integer
        Public Property SmallUnitID As Integer
        Public Property LargeUnitName As String = "علبة"
        Public Property MediumUnitName As String = "علبة"
        Public Property SmallUnitName As String = "علبة"
        Public Property LargeUnitQty As Decimal = 1D
        Public Property MediumUnitQty As Decimal = 1D
        Public Property SmallUnitQty As Decimal = 1D
        ''' <summary>
        ''' Once normalized, this holds one of "Large", "Medium" or "Small", and LevelStringToInt
        ''' maps it to 1, 2 or 3.
        ''' </summary>
        Public Property DefaultSalesUnit As String = "Large"
        Public Property DefaultPurchaseUnit As String = "Large"
    End Class

    ''' <summary>
    ''' In the code shown, only PurchaseLookup changes behaviour: GetDefaultDisplayUnitLevel uses
    ''' the purchase default for it and the sales default for every other value.
    ''' </summary>
    Public Enum StockDisplayContext
        SalesLookup
        PurchaseLookup
        PeriodicInventory
        ProductLookup
    End Enum

    ''' <summary>
    ''' A stored pricing version at or above this value marks a record as already aligned, and
    ''' IsLegacyUnitPricingRecord returns False for it at once.
    ''' </summary>
    Public Const UnitPricingVersionAligned As Integer = 2
    ''' <summary>
    ''' These upper bounds are used both by NormalizeUnitInfo and by the SQL text that
    ''' BuildLargeUnitFactorSql produces. A quantity outside them is replaced rather than clamped to
    ''' the bound.
    ''' </summary>
    Private Const MaxReasonableMediumUnitsPerLarge As Decimal = 1000D
    Private Const MaxReasonableSmallUnitsPerLarge As Decimal = 10000D
    ''' <summary>
    ''' This one lock guards both schema flags and both caches. All database work runs outside it,
    ''' so a slow query never blocks cache readers.
    ''' </summary>
    Private ReadOnly _cacheSyncRoot As New Object()
    ''' <summary>
    ''' Each flag turns True only after its routine has finished without an exception, so a failed
    ''' schema step is tried again on the next call.
    ''' </summary>
    Private _unitSchemaEnsured As Boolean = False
    Private _productSchemaEnsured As Boolean = False
    ''' <summary>
    ''' Nothing means the list has not been loaded yet or was invalidated. The cache holds a private
    ''' copy that is never handed out directly.
    ''' </summary>
    Private _unitDefinitionsCache As List(Of UnitDefinition) = Nothing
    ''' <summary>
    ''' Keyed by PID. Entries are already normalized and have their names resolved.
    ''' LoadProductUnitInfo also stores default values here for a PID that has no Product row.
    ''' </summary>
    Private ReadOnly _productUnitInfoCache As New Dictionary(Of Integer, ProductUnitInfo)()

    ' Product unit schema: add all required unit columns to Product table if missing (run once per app instance)
    Public Sub EnsureProductUnitSchema()
        ' The flag is read under the lock, but the schema work below runs without it. The flag is
        ' set only at the very end, so an exception part way through leaves it False and the next
        ' call retries.
        SyncLock _cacheSyncRoot
            If _productSchemaEnsured Then Exit Sub
        End SyncLock
        ' The UnitMaster table and its seed rows are ensured first. Their own flag makes this step
        ' return at once after the first success.
        EnsureUnitMasterSchema()
        EnsureTableColumn("Product", "LargeUnitID", "INT NULL")
        EnsureTableColumn("Product", "MediumUnitID", "INT NULL")
        EnsureTableColumn("Product", "SmallUnitID", "INT NULL")
        ' The NOT NULL columns carry named DEFAULT constraints so that existing Product rows get a
        ' value when the column is added. These defaults match the initial values in
        ' ProductUnitInfo and the fallbacks in NormalizeUnitInfo.
        EnsureTableColumn("Product", "LargeUnitName", "NVARCHAR(50) NOT NULL CONSTRAINT DF_Product_LargeUnitName DEFAULT N'علبة'")
        EnsureTableColumn("Product", "MediumUnitName", "NVARCHAR(50) NOT NULL CONSTRAINT DF_Product_MediumUnitName DEFAULT N'علبة'")
        EnsureTableColumn("Product", "SmallUnitName", "NVARCHAR(50) NOT NULL CONSTRAINT DF_Product_SmallUnitName DEFAULT N'علبة'")
        EnsureTableColumn("Product", "LargeUnitQty", "DECIMAL(18,4) NOT NULL CONSTRAINT DF_Product_LargeUnitQty DEFAULT 1")
        EnsureTableColumn("Product", "MediumUnitQty", "DECIMAL(18,4) NOT NULL CONSTRAINT DF_Product_MediumUnitQty DEFAULT 1")
        EnsureTableColumn("Product", "SmallUnitQty", "DECIMAL(18,4) NOT NULL CONSTRAINT DF_Product_SmallUnitQty DEFAULT 1")
        EnsureTableColumn("Product", "DefaultSalesUnit", "NVARCHAR(10) NOT NULL CONSTRAINT DF_Product_DefaultSalesUnit DEFAULT N'Large'")
        EnsureTableColumn("Product", "DefaultPurchaseUnit", "NVARCHAR(10) NOT NULL CONSTRAINT DF_Product_DefaultPurchaseUnit DEFAULT N'Large'")
        ' The line-level columns on the invoice, stock and return tables are nullable, so rows
        ' that already exist keep NULL in them.
        EnsureTableColumn("Invoice_Product", "UnitName", "NVARCHAR(50) NULL")
        EnsureTableColumn("Invoice_Product", "UnitQty", "DECIMAL(18,4) NULL")
        EnsureTableColumn("Invoice_Product", "UnitLevel", "INT NULL")
        EnsureTableColumn("Invoice_Product", "BaseQty", "DECIMAL(18,4) NULL")
        EnsureTableColumn("Invoice_Product", "UnitPricingVersion", "INT NULL")
        EnsureTableColumn("Stock_Product", "UnitName", "NVARCHAR(50) NULL")
        EnsureTableColumn("Stock_Product", "UnitQty", "DECIMAL(18,4) NULL")
        EnsureTableColumn("Stock_Product", "BaseQty", "DECIMAL(18,4) NULL")
        EnsureTableColumn("SalesReturn_Join", "UnitPricingVersion", "INT NULL")
        SyncLock _cacheSyncRoot
            _productSchemaEnsured = True
        End SyncLock
    End Sub

    ' Grouped factor helpers operate on cached product info instead of reopening SQL per row.
    Public Function GetFactorToSmall(info As ProductUnitInfo, level As Integer) As Decimal
        ' NormalizeUnitInfo runs first so that LargeUnitQty is 1 and MediumUnitQty is no larger
        ' than SmallUnitQty. Note that it changes the caller's object in place.
        NormalizeUnitInfo(info)
        ' A boxed Decimal passes through GetSafeDecimalValue unchanged. Math.Max then lifts any
        ' fractional quantity to 1, so no divisor below can be less than 1; for example, a
        ' MediumUnitQty of 0.5 is treated as 1.
        Dim largeQty As Decimal = Math.Max(1D, GetSafeDecimalValue(info.LargeUnitQty, 1D))
        Dim mediumQty As Decimal = Math.Max(1D, GetSafeDecimalValue(info.MediumUnitQty, 1D))
        Dim smallQty As Decimal = Math.Max(1D, GetSafeDecimalValue(info.SmallUnitQty, 1D))
        ' Worked example with MediumUnitQty 10 and SmallUnitQty 100: level 1 gives 100/1 = 100
        ' small units, level 2 gives 100/10 = 10, and level 3 gives 1. With MediumUnitQty 3, level
        ' 2 rounds to 33.3333.
        Select Case level
            Case 1
                Return Math.Round(smallQty / largeQty, 4)
            Case 2
                Return Math.Round(smallQty / mediumQty, 4)
            Case 3
                Return 1D
            Case Else
                Return 1D
        End Select
    End Function

    ''' <summary>
    ''' Returns a SQL expression for the small units per large unit, built so a set-based query can
    ''' apply it. The connection must already be open. Columns are always checked on dbo.Product,
    ''' whatever alias is passed in.
    ''' </summary>
    Public Function BuildLargeUnitFactorSql(cn As SqlClient.SqlConnection, Optional productAlias As String = "Product") As String
        Dim productColumnExists As Func(Of String, Boolean) =
            Function(col As String)
                Using cmd As New SqlClient.SqlCommand("SELECT COL_LENGTH('dbo.Product', @c)", cn)
                    cmd.Parameters.AddWithValue("@c", col)
                    Return Not IsDBNull(cmd.ExecuteScalar())
                End Using
            End Function

        ' When the SmallUnitQty column does not exist, the expression is just the literal 1.0.
        If Not productColumnExists("SmallUnitQty") Then
            Return "1.0"
        End If

        Dim medChain As String = "1.0"
        If productColumnExists("MediumUnitQty") Then
            ' This fallback is used when SmallUnitQty is unusable: a MediumUnitQty from 1 to the
            ' medium bound is kept, and anything else becomes 1.0.
            medChain = "CASE WHEN ISNULL(" & productAlias & ".MediumUnitQty,0) > 0 AND " & productAlias & ".MediumUnitQty <= " & MaxReasonableMediumUnitsPerLarge.ToString(Globalization.CultureInfo.InvariantCulture) & " AND " & productAlias & ".MediumUnitQty >= 1 THEN " & productAlias & ".MediumUnitQty ELSE 1.0 END"
        End If

        ' Rules of the expression: a SmallUnitQty from 1 to 10000 is used as is; a value between 0
        ' and 1 gives 1.0; NULL, zero, negative or over-bound values fall to medChain. For
        ' example, 100 gives 100, 0.5 gives 1.0, and 20000 with MediumUnitQty 10 gives 10.
        Return "(CASE WHEN ISNULL(" & productAlias & ".SmallUnitQty,0) >= 1 AND " & productAlias & ".SmallUnitQty <= " & MaxReasonableSmallUnitsPerLarge.ToString(Globalization.CultureInfo.InvariantCulture) & " THEN " & productAlias & ".SmallUnitQty " &
               "WHEN ISNULL(" & productAlias & ".SmallUnitQty,0) > 0 AND " & productAlias & ".SmallUnitQty < 1 THEN 1.0 " &
               "ELSE " & medChain & " END)"
    End Function

    ''' <summary>
    ''' The name goes through GetLevelByUnitName, so an unknown name falls back to the product's
    ''' default sales level.
    ''' </summary>
    Public Function GetFactorToSmallByName(info As ProductUnitInfo, unitName As String) As Decimal
        Return GetFactorToSmall(info, GetLevelByUnitName(info, unitName))
    End Function

    ' Debug helper: shows the loaded unit info of a product
    Public Sub DebugUnitInfo(productId As Integer)
        ' This reads through the cached load path, so it shows the normalized values with resolved
        ' names, not the raw row.
        Dim info = LoadProductUnitInfo(productId)
        MessageBox.Show(
            $"Large: {info.LargeUnitName} (ID={info.LargeUnitID}, Qty={info.LargeUnitQty})" & vbCrLf &
            $"Medium: {info.MediumUnitName} (ID={info.MediumUnitID}, Qty={info.MediumUnitQty})" & vbCrLf &
            $"Small: {info.SmallUnitName} (ID={info.SmallUnitID}, Qty={info.SmallUnitQty})" & vbCrLf &
            $"DefaultSales: {info.DefaultSalesUnit}")
    End Sub

    ' Unit master schema and seed (run once per app instance)
    Public Sub EnsureUnitMasterSchema()
        ' Same check-then-set pattern as EnsureProductUnitSchema. The flag is set only after the
        ' table check and the seeding have both succeeded.
        SyncLock _cacheSyncRoot
            If _unitSchemaEnsured Then Exit Sub
        End SyncLock
        Using cn As New SqlClient.SqlConnection(cs)
            cn.Open()
            ' IF NOT EXISTS makes the statement safe to run more than once. The INFORMATION_SCHEMA
            ' check matches on the table name only, not the schema.
            Using cmd As New SqlClient.SqlCommand("
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME='UnitMaster')
BEGIN
    CREATE TABLE UnitMaster(
        UnitID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        ArabicName NVARCHAR(50) NOT NULL,
        EnglishName NVARCHAR(50) NOT NULL
    )
END", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Seeding runs on every call until the flag is set. The conditional insert inside
        ' SeedDefaultUnits keeps those repeated runs from adding duplicate rows.
        SeedDefaultUnits()
        SyncLock _cacheSyncRoot
            _unitSchemaEnsured = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Adds a column only when INFORMATION_SCHEMA shows it missing, so repeated calls do nothing.
    ''' The table name, column name and definition are joined straight into the ALTER text.
    ''' </summary>
    Private Sub EnsureTableColumn(tableName As String, columnName As String, definition As String)
        Using cn As New SqlClient.SqlConnection(cs)
            cn.Open()
            Using chk As New SqlClient.SqlCommand("SELECT COUNT(1) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@t AND COLUMN_NAME=@c", cn)
                chk.Parameters.AddWithValue("@t", tableName)
                chk.Parameters.AddWithValue("@c", columnName)
                ' Exit Sub from inside the Using blocks still disposes both the command and the
                ' connection.
                If Val(chk.ExecuteScalar()) > 0 Then Exit Sub
            End Using
            Using cmd As New SqlClient.SqlCommand("ALTER TABLE " & tableName & " ADD " & columnName & " " & definition, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Sub SeedDefaultUnits()
        ' Seed standard units if not present
        Dim defaults As New List(Of UnitDefinition) From {
            New UnitDefinition With {.ArabicName = "علبة", .EnglishName = "Box"},
            New UnitDefinition With {.ArabicName = "شريط", .EnglishName = "Strip"},
            New UnitDefinition With {.ArabicName = "قرص", .EnglishName = "Tablet"},
            New UnitDefinition With {.ArabicName = "وحدة", .EnglishName = "Unit"},
            New UnitDefinition With {.ArabicName = "امبول", .EnglishName = "Ampoule"},
            New UnitDefinition With {.ArabicName = "حقنة", .EnglishName = "Syringe"},
            New UnitDefinition With {.ArabicName = "لبوس", .EnglishName = "Suppository"},
            New UnitDefinition With {.ArabicName = "زجاجة", .EnglishName = "Bottle"}
        }
        Using cn As New SqlClient.SqlConnection(cs)
            cn.Open()
            For Each u In defaults
                ' A match on either name blocks the insert. So an existing row that shares only
                ' the English name, or only the Arabic name, prevents that default from being
                ' added.
                Using chk As New SqlClient.SqlCommand("IF NOT EXISTS (SELECT 1 FROM UnitMaster WHERE ArabicName=@a OR EnglishName=@e) INSERT INTO UnitMaster(ArabicName,EnglishName) VALUES(@a,@e)", cn)
                    chk.Parameters.AddWithValue("@a", u.ArabicName)
                    chk.Parameters.AddWithValue("@e", u.EnglishName)
                    chk.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Public Function GetAllUnitDefinitions() As List(Of UnitDefinition)
        EnsureUnitMasterSchema()
        SyncLock _cacheSyncRoot
            ' A clone is returned so that callers can change the items without touching the cache.
            If _unitDefinitionsCache IsNot Nothing Then
                Return CloneUnitDefinitions(_unitDefinitionsCache)
            End If
        End SyncLock
        Dim units As New List(Of UnitDefinition)
        Using cn As New SqlClient.SqlConnection(cs)
            cn.Open()
            ' Rows come back sorted by ArabicName, and every caller of GetAllUnitDefinitions sees
            ' that order.
            Using cmd As New SqlClient.SqlCommand("SELECT UnitID, ArabicName, EnglishName FROM UnitMaster ORDER BY ArabicName", cn)
                Using rd = cmd.ExecuteReader
                    While rd.Read
                        Dim unit As New UnitDefinition With {
                            .UnitID = Val(rd("UnitID")),
                            .ArabicName = rd("ArabicName").ToString.Trim,
                            .EnglishName = rd("EnglishName").ToString.Trim
                        }
                        units.Add(unit)
                    End While
                End Using
            End Using
        End Using
        SyncLock _cacheSyncRoot
            ' The cache keeps its own copy, and the caller gets a separate one on the next line.
            _unitDefinitionsCache = CloneUnitDefinitions(units)
        End SyncLock
        Return CloneUnitDefinitions(units)
    End Function

    Public Function GetUnitDefinitionById(unitId As Integer) As UnitDefinition
        ' Each call clones the whole list and scans it in order. Because UnitID is an IDENTITY
        ' starting at 1, an ID of 0 never matches and the function returns Nothing.
        For Each item In GetAllUnitDefinitions()
            If item.UnitID = unitId Then Return item
        Next
        Return Nothing
    End Function

    Public Function GetUnitDefinitionByArabicName(arabicName As String) As UnitDefinition
        ' Appending "" turns Nothing into an empty string. Stored names were trimmed when loaded,
        ' so both sides are compared in trimmed form.
        Dim searchText As String = (arabicName & "").Trim
        For Each item In GetAllUnitDefinitions()
            If String.Equals(item.ArabicName, searchText, StringComparison.OrdinalIgnoreCase) Then Return item
        Next
        Return Nothing
    End Function

    Public Function LoadProductUnitInfo(productId As Integer) As ProductUnitInfo
        Dim info As New ProductUnitInfo()
        ' A non-positive ID gets a fresh default object, with no database access and no cache
        ' entry.
        If productId <= 0 Then Return info
        SyncLock _cacheSyncRoot
            If _productUnitInfoCache.ContainsKey(productId) Then
                ' The cached entry is cloned because most helpers in this module normalize and
                ' change the object they receive.
                Return CloneProductUnitInfo(_productUnitInfoCache(productId))
            End If
        End SyncLock
        Dim loadFailed As Boolean = False
        Try
            ' Ensure Product table has all unit columns before the SELECT (runs only once per session)
            EnsureProductUnitSchema()
            Using cn As New SqlClient.SqlConnection(cs)
                cn.Open()
                Using cmd As New SqlClient.SqlCommand("SELECT LargeUnitID, MediumUnitID, SmallUnitID, LargeUnitName, MediumUnitName, SmallUnitName, LargeUnitQty, MediumUnitQty, SmallUnitQty, DefaultSalesUnit, DefaultPurchaseUnit FROM Product WHERE PID=@id", cn)
                    cmd.Parameters.AddWithValue("@id", productId)
                    Using rd = cmd.ExecuteReader()
                        If rd.Read Then
                            ' Offset 0 is used because this SELECT begins directly with
                            ' LargeUnitID.
                            ReadProductUnitInfoRow(rd, 0, info)
                        End If
                    End Using
                End Using
            End Using
        Catch
            ' schema not yet deployed
            loadFailed = True
        End Try

        ' A PID with no row still leaves defaults that are cached here; after a failed read the
        ' defaults are returned but not cached. The product then keeps default units until its
        ' cache entry is invalidated.
        NormalizeUnitInfo(info)
        ' Names are resolved after normalizing, so a UnitMaster name replaces any stored or
        ' default text whenever the ID matches.
        ResolveUnitNamesFromIds(info)
        SyncLock _cacheSyncRoot
            If Not loadFailed Then _productUnitInfoCache(productId) = CloneProductUnitInfo(info)
        End SyncLock
        Return CloneProductUnitInfo(info)
    End Function

    ''' <summary>
    ''' Expects eleven columns starting at offset, in the order LargeUnitID, MediumUnitID,
    ''' SmallUnitID, the three names, the three quantities, then the two default levels. Both
    ''' product SELECTs list them in that order.
    ''' </summary>
    Private Sub ReadProductUnitInfoRow(reader As SqlClient.SqlDataReader, offset As Integer, info As ProductUnitInfo)
        info.LargeUnitID = GetSafeInt(reader, offset + 0)
        info.MediumUnitID = GetSafeInt(reader, offset + 1)
        info.SmallUnitID = GetSafeInt(reader, offset + 2)
        info.LargeUnitName = GetSafeText(reader, offset + 3, "علبة")
        info.MediumUnitName = GetSafeText(reader, offset + 4, "علبة")
        info.SmallUnitName = GetSafeText(reader, offset + 5, "علبة")
        ' GetSafeDecimal turns NULL, zero or negative quantities into 1.
        info.LargeUnitQty = GetSafeDecimal(reader, offset + 6, 1D)
        info.MediumUnitQty = GetSafeDecimal(reader, offset + 7, 1D)
        info.SmallUnitQty = GetSafeDecimal(reader, offset + 8, 1D)
        ' Level text is normalized here, so any unrecognised stored text becomes "Large".
        info.DefaultSalesUnit = NormalizeLevel(GetSafeText(reader, offset + 9, "Large"))
        info.DefaultPurchaseUnit = NormalizeLevel(GetSafeText(reader, offset + 10, "Large"))
    End Sub

    Public Sub PreloadProductUnitInfo(productIds As IEnumerable(Of Integer))
        Dim idsToLoad As New List(Of Integer)()
        SyncLock _cacheSyncRoot
            ' Duplicates and non-positive IDs are dropped, and the list of uncached IDs is taken
            ' as a snapshot while holding the lock.
            For Each productId In productIds.Distinct()
                If productId <= 0 Then Continue For
                If Not _productUnitInfoCache.ContainsKey(productId) Then
                    idsToLoad.Add(productId)
                End If
            Next
        End SyncLock

        ' When everything is already cached, this returns before the schema check and before any
        ' connection is opened.
        If idsToLoad.Count = 0 Then Return

        ' Any failure is swallowed. Batches that finished before the error stay cached, and the
        ' remaining IDs are loaded one at a time later by LoadProductUnitInfo.
        Try
            EnsureProductUnitSchema()
            Using cn As New SqlClient.SqlConnection(cs)
                cn.Open()
                ' IDs are sent in batches of 1000. For example, 2500 IDs run at offsets 0, 1000
                ' and 2000, with 1000, 1000 and 500 IDs.
                For offset As Integer = 0 To idsToLoad.Count - 1 Step 1000
                    ' The IN list is built from Integer values formatted with the invariant
                    ' culture, so it contains only digits, minus signs and commas.
                    Dim idList As String = String.Join(",", idsToLoad.Skip(offset).Take(1000).Select(Function(i) i.ToString(Globalization.CultureInfo.InvariantCulture)))
                    Using cmd As New SqlClient.SqlCommand("SELECT PID, LargeUnitID, MediumUnitID, SmallUnitID, LargeUnitName, MediumUnitName, SmallUnitName, LargeUnitQty, MediumUnitQty, SmallUnitQty, DefaultSalesUnit, DefaultPurchaseUnit FROM Product WHERE PID IN (" & idList & ")", cn)
                        cmd.CommandTimeout = 120
                        Using rd = cmd.ExecuteReader()
                            While rd.Read
                                Dim info As New ProductUnitInfo()
                                ' Offset 1 is used because column 0 of this SELECT is PID.
                                ReadProductUnitInfoRow(rd, 1, info)
                                NormalizeUnitInfo(info)
                                ResolveUnitNamesFromIds(info)
                                SyncLock _cacheSyncRoot
                                    ' Unlike LoadProductUnitInfo, a PID with no Product row gets
                                    ' no entry here. The new object is stored without cloning
                                    ' because nothing else holds a reference to it.
                                    _productUnitInfoCache(Convert.ToInt32(rd.GetValue(0))) = info
                                End SyncLock
                            End While
                        End Using
                    End Using
                Next
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The unit-definition cache is always cleared as well. A productId of 0 or less clears every
    ''' product entry.
    ''' </summary>
    Public Sub InvalidateProductUnitCaches(Optional productId As Integer = 0)
        SyncLock _cacheSyncRoot
            _unitDefinitionsCache = Nothing
            If productId > 0 Then
                _productUnitInfoCache.Remove(productId)
            Else
                _productUnitInfoCache.Clear()
            End If
        End SyncLock
    End Sub

    Public Sub ResolveUnitNamesFromIds(info As ProductUnitInfo)
        ' A name is replaced only when its ID is found in UnitMaster. An ID of 0, or an ID that is
        ' not in the table, leaves the stored name unchanged.
        If info Is Nothing Then Exit Sub
        Dim largeUnit = GetUnitDefinitionById(info.LargeUnitID)
        Dim mediumUnit = GetUnitDefinitionById(info.MediumUnitID)
        Dim smallUnit = GetUnitDefinitionById(info.SmallUnitID)
        If largeUnit IsNot Nothing Then info.LargeUnitName = largeUnit.ArabicName
        If mediumUnit IsNot Nothing Then info.MediumUnitName = mediumUnit.ArabicName
        If smallUnit IsNot Nothing Then info.SmallUnitName = smallUnit.ArabicName
    End Sub

    Public Function CloneProductUnitInfo(source As ProductUnitInfo) As ProductUnitInfo
        ' Nothing yields a default-valued object, so callers always receive a usable instance.
        If source Is Nothing Then Return New ProductUnitInfo()
        Return New ProductUnitInfo With {
            .LargeUnitID = source.LargeUnitID,
            .MediumUnitID = source.MediumUnitID,
            .SmallUnitID = source.SmallUnitID,
            .LargeUnitName = source.LargeUnitName,
            .MediumUnitName = source.MediumUnitName,
            .SmallUnitName = source.SmallUnitName,
            .LargeUnitQty = source.LargeUnitQty,
            .MediumUnitQty = source.MediumUnitQty,
            .SmallUnitQty = source.SmallUnitQty,
            .DefaultSalesUnit = source.DefaultSalesUnit,
            .DefaultPurchaseUnit = source.DefaultPurchaseUnit
        }
    End Function

    Private Function CloneUnitDefinitions(source As IEnumerable(Of UnitDefinition)) As List(Of UnitDefinition)
        Dim result As New List(Of UnitDefinition)
        If source Is Nothing Then Return result
        For Each item In source
            If item Is Nothing Then Continue For
            result.Add(New UnitDefinition With {
                .UnitID = item.UnitID,
                .ArabicName = item.ArabicName,
                .EnglishName = item.EnglishName
            })
        Next
        Return result
    End Function

    ' Save product unit info
    Public Sub SaveProductUnitInfo(connectionString As String, productId As Integer, info As ProductUnitInfo, Optional connection As SqlClient.SqlConnection = Nothing, Optional transaction As SqlClient.SqlTransaction = Nothing)
        ' A non-positive productId returns without writing anything.
        If productId <= 0 Then Exit Sub
        ' If the caller passes a connection, it must already be open, and it is left open. Only a
        ' connection opened here is closed. connectionString is used only when no connection is
        ' supplied.
        Dim cn As SqlClient.SqlConnection = connection
        Dim shouldCloseConnection As Boolean = False
        Try
            If cn Is Nothing Then
                cn = New SqlClient.SqlConnection(connectionString)
                cn.Open()
                shouldCloseConnection = True
            End If
            ' Normalization and name resolution change the caller's info object, so after the save
            ' the caller sees the same values that were written.
            NormalizeUnitInfo(info)
            ResolveUnitNamesFromIds(info)
            Using cmd As New SqlClient.SqlCommand("UPDATE Product SET LargeUnitID=@u1, MediumUnitID=@u2, SmallUnitID=@u3, LargeUnitName=@a, MediumUnitName=@b, SmallUnitName=@c, LargeUnitQty=@d, MediumUnitQty=@e, SmallUnitQty=@f, DefaultSalesUnit=@g, DefaultPurchaseUnit=@h WHERE PID=@id", cn)
                If transaction IsNot Nothing Then cmd.Transaction = transaction
                ' An ID of 0 is written as NULL. On read, GetSafeInt turns NULL back into 0.
                cmd.Parameters.AddWithValue("@u1", If(info.LargeUnitID = 0, DBNull.Value, CType(info.LargeUnitID, Object)))
                cmd.Parameters.AddWithValue("@u2", If(info.MediumUnitID = 0, DBNull.Value, CType(info.MediumUnitID, Object)))
                cmd.Parameters.AddWithValue("@u3", If(info.SmallUnitID = 0, DBNull.Value, CType(info.SmallUnitID, Object)))
                cmd.Parameters.AddWithValue("@a", info.LargeUnitName)
                cmd.Parameters.AddWithValue("@b", info.MediumUnitName)
                cmd.Parameters.AddWithValue("@c", info.SmallUnitName)
                cmd.Parameters.AddWithValue("@d", info.LargeUnitQty)
                cmd.Parameters.AddWithValue("@e", info.MediumUnitQty)
                cmd.Parameters.AddWithValue("@f", info.SmallUnitQty)
                cmd.Parameters.AddWithValue("@g", info.DefaultSalesUnit)
                cmd.Parameters.AddWithValue("@h", info.DefaultPurchaseUnit)
                cmd.Parameters.AddWithValue("@id", productId)
                cmd.ExecuteNonQuery()
            End Using
        Finally
            ' This runs even when the UPDATE throws, so a connection created here is never left
            ' open.
            If shouldCloseConnection AndAlso cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
        ' This line is reached only if the UPDATE did not throw. It drops this product's cache
        ' entry and the unit-definition list, so the next load reads the saved row.
        InvalidateProductUnitCaches(productId)
    End Sub

    ' Normalize and validate unit info
    Public Sub NormalizeUnitInfo(info As ProductUnitInfo)
        ' Rules kept here: blank names get the default; LargeUnitQty always ends as 1;
        ' MediumUnitQty outside (0, 1000] becomes 1; SmallUnitQty outside (0, 10000] becomes at
        ' least MediumUnitQty; and MediumUnitQty never exceeds SmallUnitQty.
        If info Is Nothing Then Exit Sub
        If String.IsNullOrWhiteSpace(info.LargeUnitName) Then info.LargeUnitName = "علبة"
        If String.IsNullOrWhiteSpace(info.MediumUnitName) Then info.MediumUnitName = "علبة"
        If String.IsNullOrWhiteSpace(info.SmallUnitName) Then info.SmallUnitName = "علبة"
        If info.LargeUnitQty <= 0D OrElse info.LargeUnitQty > MaxReasonableMediumUnitsPerLarge Then info.LargeUnitQty = 1D
        If info.LargeUnitQty <> 1D Then info.LargeUnitQty = 1D
        If info.MediumUnitQty <= 0D OrElse info.MediumUnitQty > MaxReasonableMediumUnitsPerLarge Then info.MediumUnitQty = 1D
        ' A SmallUnitQty that is invalid takes the medium count, so the medium-not-above-small
        ' rule still holds. For example, Medium 10 with Small 0 gives Small 10.
        If info.SmallUnitQty <= 0D OrElse info.SmallUnitQty > MaxReasonableSmallUnitsPerLarge Then info.SmallUnitQty = Math.Max(info.MediumUnitQty, 1D)
        ' For example, Medium 20 with Small 12 gives Medium 12. A fractional medium value such as
        ' 0.5 is kept here, and GetFactorToSmall later lifts it to 1.
        If info.MediumUnitQty > info.SmallUnitQty Then info.MediumUnitQty = Math.Max(1D, info.SmallUnitQty)
        info.DefaultSalesUnit = NormalizeLevel(info.DefaultSalesUnit)
        info.DefaultPurchaseUnit = NormalizeLevel(info.DefaultPurchaseUnit)
    End Sub

    Public Function NormalizeLevel(level As String) As String
        ' Matching ignores case and surrounding spaces. English level words, the listed Arabic
        ' level words and the digits 1 to 3 are accepted; anything else, including an empty string
        ' or Nothing, becomes "Large".
        Select Case (level & "").Trim.ToLowerInvariant
            Case "large", "كبرى", "1" : Return "Large"
            Case "medium", "متوسطة", "2" : Return "Medium"
            Case "small", "صغرى", "3" : Return "Small"
            Case Else : Return "Large"
        End Select
    End Function

    Private Function NormalizeUnitKey(value As String) As String
        ' Builds a comparison key by removing whitespace anywhere in the text, along with control
        ' characters, format characters and non-spacing marks. For example, " A B " becomes "AB".
        Dim text As String = (If(value, String.Empty)).Trim()
        If text = "" Then Return ""

        Dim sb As New System.Text.StringBuilder(text.Length)
        For Each ch As Char In text
            Dim category = Char.GetUnicodeCategory(ch)
            If Char.IsWhiteSpace(ch) OrElse category = Globalization.UnicodeCategory.Control OrElse category = Globalization.UnicodeCategory.Format OrElse category = Globalization.UnicodeCategory.NonSpacingMark Then
                Continue For
            End If
            sb.Append(ch)
        Next

        Return sb.ToString()
    End Function

    Private Function GetSafeText(reader As SqlClient.SqlDataReader, ordinal As Integer, defaultValue As String) As String
        ' Text that is empty after trimming also falls back to defaultValue.
        If reader.IsDBNull(ordinal) Then Return defaultValue
        Dim value As String = reader.GetValue(ordinal).ToString.Trim()
        Return If(value = "", defaultValue, value)
    End Function

    Private Function GetSafeInt(reader As SqlClient.SqlDataReader, ordinal As Integer) As Integer
        If reader.IsDBNull(ordinal) Then Return 0
        ' Val reads the leading number of the value's text, and its Double result is converted to
        ' Integer.
        Return Val(reader.GetValue(ordinal))
    End Function

    Private Function GetSafeDecimalValue(value As Object, defaultValue As Decimal) As Decimal
        ' Parsing is tried in order: a Decimal as is, then Decimal text in the current culture,
        ' then in the invariant culture, then Double text. Any exception or unparseable text
        ' returns defaultValue.
        If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue

        Try
            If TypeOf value Is Decimal Then
                Return CDec(value)
            End If

            Dim text As String = value.ToString().Trim()
            If text = "" Then Return defaultValue

            Dim parsedDecimal As Decimal
            ' NumberStyles.Any accepts signs, thousands separators, currency symbols and
            ' exponents.
            If Decimal.TryParse(text, Globalization.NumberStyles.Any, Globalization.CultureInfo.CurrentCulture, parsedDecimal) Then
                Return parsedDecimal
            End If
            If Decimal.TryParse(text, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, parsedDecimal) Then
                Return parsedDecimal
            End If

            Dim parsedDouble As Double
            If Double.TryParse(text, Globalization.NumberStyles.Any, Globalization.CultureInfo.CurrentCulture, parsedDouble) OrElse
               Double.TryParse(text, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, parsedDouble) Then
                ' The Double fallback covers text that Decimal parsing rejects. NaN, infinity and
                ' values outside the Decimal range return defaultValue instead of throwing.
                If Double.IsNaN(parsedDouble) OrElse Double.IsInfinity(parsedDouble) Then Return defaultValue
                Dim minDecimal As Double = Convert.ToDouble(Decimal.MinValue)
                Dim maxDecimal As Double = Convert.ToDouble(Decimal.MaxValue)
                If parsedDouble > maxDecimal OrElse parsedDouble < minDecimal Then Return defaultValue
                Return Convert.ToDecimal(parsedDouble)
            End If
        Catch
        End Try

        Return defaultValue
    End Function

    Private Function GetSafeDecimal(reader As SqlClient.SqlDataReader, ordinal As Integer, defaultValue As Decimal) As Decimal
        If reader.IsDBNull(ordinal) Then Return defaultValue
        Dim val As Decimal = GetSafeDecimalValue(reader.GetValue(ordinal), defaultValue)
        ' Zero and negative values become defaultValue, because unit quantities must be positive.
        Return If(val <= 0D, defaultValue, val)
    End Function

    Private Function CanMultiplyDecimals(left As Decimal, right As Decimal) As Boolean
        Try
            ' Decimal multiplication throws OverflowException when the result is out of range. For
            ' example, Decimal.MaxValue times 2 returns False here.
            Dim product As Decimal = left * right
            Return True
        Catch
            Return False
        End Try
    End Function

    Private Function SafeMultiplyAndRound(left As Decimal, right As Decimal, decimals As Integer, Optional defaultValue As Decimal = 0D) As Decimal
        Try
            If Not CanMultiplyDecimals(left, right) Then Return defaultValue
            ' After the check succeeds, the product is computed a second time for rounding.
            ' Overflow gives defaultValue rather than an exception.
            Return Math.Round(left * right, decimals)
        Catch
            Return defaultValue
        End Try
    End Function

    Private Function SafeScaleAndRound(value As Decimal, multiplier As Decimal, divisor As Decimal, decimals As Integer, Optional defaultValue As Decimal = 0D) As Decimal
        ' A zero divisor returns defaultValue. Overflow in the division is caught by the Catch
        ' below.
        If divisor = 0D Then Return defaultValue
        Try
            If Not CanMultiplyDecimals(value, multiplier) Then Return defaultValue
            ' Multiplying before dividing keeps precision. For example, value 50, multiplier 1 and
            ' divisor 100 give 0.5.
            Return Math.Round((value * multiplier) / divisor, decimals)
        Catch
            Return defaultValue
        End Try
    End Function

    Public Function GetUnitNameByLevel(info As ProductUnitInfo, level As Integer) As String
        ' Normalizes the caller's object. A level outside 1 to 3 returns the large unit's name.
        NormalizeUnitInfo(info)
        Select Case level
            Case 1 : Return info.LargeUnitName
            Case 2 : Return info.MediumUnitName
            Case 3 : Return info.SmallUnitName
            Case Else : Return info.LargeUnitName
        End Select
    End Function

    Public Function GetUnitQtyByLevel(info As ProductUnitInfo, level As Integer) As Decimal
        NormalizeUnitInfo(info)
        Select Case level
            ' Returns the count per large unit, not the factor to small. For example, with Medium
            ' 4 and Small 100, level 2 returns 4 while GetFactorToSmall returns 25. Level 1 always
            ' returns 1 after normalization.
            Case 1 : Return Math.Max(1D, info.LargeUnitQty)
            Case 2 : Return Math.Max(1D, info.MediumUnitQty)
            Case 3 : Return Math.Max(1D, info.SmallUnitQty)
            Case Else : Return Math.Max(1D, info.LargeUnitQty)
        End Select
    End Function

    Public Function ResolveSavedSalesUnitLevel(info As ProductUnitInfo, unitName As String, unitFactor As Decimal, savedLevel As Integer) As Integer
        ' A saved level from 1 to 3 is trusted as is, without looking at the name or the factor.
        If savedLevel >= 1 AndAlso savedLevel <= 3 Then Return savedLevel
        NormalizeUnitInfo(info)

        Dim targetName As String = (unitName & "").Trim
        For level As Integer = 1 To 3
            If Not String.Equals(targetName, GetUnitNameByLevel(info, level), StringComparison.OrdinalIgnoreCase) Then Continue For
            ' The name must match and the factor must be exactly equal. For example, if all levels
            ' share one name and Medium 10, Small 100, a unitFactor of 10 skips level 1 (factor
            ' 100) and returns 2.
            If unitFactor > 0D AndAlso GetFactorToSmall(info, level) = unitFactor Then Return level
        Next

        Return GetLevelByUnitName(info, unitName)
    End Function

    ' Returns the effective level for a given unit name
    Public Function GetLevelByUnitName(info As ProductUnitInfo, unitName As String) As Integer
        NormalizeUnitInfo(info)
        Dim unitKey As String = (unitName & "").Trim
        ' An empty or Nothing name resolves to the product's default sales level.
        If unitKey = "" Then Return LevelStringToInt(info.DefaultSalesUnit)

        Dim unitId As Integer
        If Integer.TryParse(unitKey, unitId) AndAlso unitId > 0 Then
            ' The numbers 1 to 3 are taken as levels before product IDs are checked, so a
            ' UnitMaster ID from 1 to 3 is read as a level.
            If unitId >= 1 AndAlso unitId <= 3 Then Return unitId
            If unitId = info.LargeUnitID Then Return 1
            If unitId = info.MediumUnitID Then Return 2
            If unitId = info.SmallUnitID Then Return 3
        End If

        ' A display name produced by GetUnitsDataTable identifies its own level.
        For Each row As DataRow In GetUnitsDataTable(info).Rows
            If String.Equals(unitKey, row("DisplayName").ToString(), StringComparison.OrdinalIgnoreCase) Then Return CInt(row("UnitLevel"))
        Next

        ' Strip " (qty)" suffix that was added when two units share the same ArabicName
        Dim cleanKey As String = unitKey
        ' The test is greater than zero, so a key that begins with "(" is left unstripped.
        Dim parenIdx As Integer = unitKey.IndexOf("("c)
        If parenIdx > 0 Then
            cleanKey = unitKey.Substring(0, parenIdx).Trim()
        End If

        ' When levels share a name, the check order means the largest matching level wins.
        If String.Equals(cleanKey, info.LargeUnitName, StringComparison.OrdinalIgnoreCase) Then Return 1
        If String.Equals(cleanKey, info.MediumUnitName, StringComparison.OrdinalIgnoreCase) Then Return 2
        If String.Equals(cleanKey, info.SmallUnitName, StringComparison.OrdinalIgnoreCase) Then Return 3
        Return LevelStringToInt(info.DefaultSalesUnit)
    End Function

    Public Function LevelStringToInt(level As String) As Integer
        ' NormalizeLevel returns only the three level words, so any unrecognised text maps to
        ' "Large" and then to 1.
        Select Case NormalizeLevel(level)
            Case "Large" : Return 1
            Case "Medium" : Return 2
            Case Else : Return 3
        End Select
    End Function

    Public Function LevelIntToString(level As Integer) As String
        Select Case level
            Case 1 : Return "Large"
            Case 2 : Return "Medium"
            Case 3 : Return "Small"
            Case Else : Return "Large"
        End Select
    End Function

    Public Function GetUnitIdByLevel(info As ProductUnitInfo, levelStr As String) As Integer
        ' The info is not normalized here, and the result is 0 when the chosen level has no
        ' UnitMaster ID.
        Select Case NormalizeLevel(levelStr)
            Case "Large" : Return info.LargeUnitID
            Case "Medium" : Return info.MediumUnitID
            Case Else : Return info.SmallUnitID
        End Select
    End Function

    Public Function GetDefaultSalesUnitId(info As ProductUnitInfo) As Integer
        Return GetUnitIdByLevel(info, info.DefaultSalesUnit)
    End Function

    Public Function GetDefaultPurchaseUnitId(info As ProductUnitInfo) As Integer
        Return GetUnitIdByLevel(info, info.DefaultPurchaseUnit)
    End Function

    ' Central display helpers for product stock context
    Public Function GetDefaultDisplayUnitLevel(info As ProductUnitInfo, context As StockDisplayContext) As Integer
        NormalizeUnitInfo(info)

        Dim level As Integer
        ' PurchaseLookup uses the purchase default, and every other context uses the sales
        ' default.
        Select Case context
            Case StockDisplayContext.PurchaseLookup
                level = LevelStringToInt(info.DefaultPurchaseUnit)
            Case Else
                level = LevelStringToInt(info.DefaultSalesUnit)
        End Select

        If level <= 0 Then level = 1
        Return level
    End Function

    Public Function GetDefaultDisplayUnitLevel(productId As Integer, context As StockDisplayContext) As Integer
        Return GetDefaultDisplayUnitLevel(LoadProductUnitInfo(productId), context)
    End Function

    Public Function GetDefaultDisplayUnitName(info As ProductUnitInfo, context As StockDisplayContext) As String
        Dim unitName As String = GetUnitNameByLevel(info, GetDefaultDisplayUnitLevel(info, context))
        If unitName = "" Then unitName = GetUnitNameByLevel(info, 1)
        Return unitName
    End Function

    Public Function GetDefaultDisplayUnitName(productId As Integer, context As StockDisplayContext) As String
        Return GetDefaultDisplayUnitName(LoadProductUnitInfo(productId), context)
    End Function

    Public Function ConvertBaseQtyForDisplay(info As ProductUnitInfo, baseQty As Decimal, context As StockDisplayContext) As Decimal
        ' baseQty is in small units. For example, 250 small units shown as Large with SmallUnitQty
        ' 100 gives 2.5.
        Return Math.Round(ConvertSmallQtyToUnitByLevel(info, baseQty, GetDefaultDisplayUnitLevel(info, context)), 4)
    End Function

    Public Function ConvertBaseQtyForDisplay(productId As Integer, baseQty As Decimal, context As StockDisplayContext) As Decimal
        Return ConvertBaseQtyForDisplay(LoadProductUnitInfo(productId), baseQty, context)
    End Function

    Public Function GetUnitNameById(info As ProductUnitInfo, unitId As Integer) As String
        NormalizeUnitInfo(info)
        ' An ID of 0 matches any level whose ID is unset. Checks run from large to small, so the
        ' first match wins.
        If unitId = info.LargeUnitID Then Return info.LargeUnitName
        If unitId = info.MediumUnitID Then Return info.MediumUnitName
        If unitId = info.SmallUnitID Then Return info.SmallUnitName
        Return GetUnitNameByLevel(info, LevelStringToInt(info.DefaultSalesUnit))
    End Function

    Public Function GetLevelByUnitId(info As ProductUnitInfo, unitId As Integer) As Integer
        NormalizeUnitInfo(info)
        If unitId = info.LargeUnitID Then Return 1
        If unitId = info.MediumUnitID Then Return 2
        If unitId = info.SmallUnitID Then Return 3
        Return LevelStringToInt(info.DefaultSalesUnit)
    End Function

    Public Function GetUnitQtyById(info As ProductUnitInfo, unitId As Integer) As Decimal
        Return GetUnitQtyByLevel(info, GetLevelByUnitId(info, unitId))
    End Function

    Public Function ResolveUnitId(info As ProductUnitInfo, unitValue As Object, Optional fallbackLevelStr As String = "Large") As Integer
        NormalizeUnitInfo(info)
        ' Nothing, DBNull or blank input returns the ID of the fallback level, and that ID may be
        ' 0.
        If unitValue Is Nothing OrElse IsDBNull(unitValue) Then Return GetUnitIdByLevel(info, fallbackLevelStr)

        Dim text As String = unitValue.ToString.Trim
        If text = "" Then Return GetUnitIdByLevel(info, fallbackLevelStr)

        Dim numericId As Integer
        ' Product IDs are checked before the digits 1 to 3 are read as levels, which is the
        ' reverse of the order in GetLevelByUnitName.
        If Integer.TryParse(text, numericId) AndAlso numericId > 0 Then
            If numericId = info.LargeUnitID Then Return info.LargeUnitID
            If numericId = info.MediumUnitID Then Return info.MediumUnitID
            If numericId = info.SmallUnitID Then Return info.SmallUnitID
            If numericId = 1 Then Return info.LargeUnitID
            If numericId = 2 Then Return info.MediumUnitID
            If numericId = 3 Then Return info.SmallUnitID
        End If

        If String.Equals(text, info.LargeUnitName, StringComparison.OrdinalIgnoreCase) Then Return info.LargeUnitID
        If String.Equals(text, info.MediumUnitName, StringComparison.OrdinalIgnoreCase) Then Return info.MediumUnitID
        If String.Equals(text, info.SmallUnitName, StringComparison.OrdinalIgnoreCase) Then Return info.SmallUnitID

        ' A trailing suffix such as " (12)" from GetUnitsDataTable is removed before comparing
        ' names a second time.
        Dim parenIdx As Integer = text.IndexOf("("c)
        If parenIdx > 0 Then
            Dim cleanText As String = text.Substring(0, parenIdx).Trim()
            If String.Equals(cleanText, info.LargeUnitName, StringComparison.OrdinalIgnoreCase) Then Return info.LargeUnitID
            If String.Equals(cleanText, info.MediumUnitName, StringComparison.OrdinalIgnoreCase) Then Return info.MediumUnitID
            If String.Equals(cleanText, info.SmallUnitName, StringComparison.OrdinalIgnoreCase) Then Return info.SmallUnitID
        End If

        Return GetUnitIdByLevel(info, fallbackLevelStr)
    End Function

    ' Unit factor: how many base units make 1 target unit
    ' e.g. base=Box, target=Tablet -> factor = 0.01 (100 Tablets per Box)
    Public Function GetStockFactorForUnit(info As ProductUnitInfo, baseLevelInt As Integer, targetUnitName As String) As Decimal
        ' Returns the target factor divided by the base factor. For example, with base level 3 and
        ' target Large at SmallUnitQty 100, the result is 100/1 = 100.
        Dim targetLevel As Integer = GetLevelByUnitName(info, targetUnitName)
        Dim baseToSmall = GetFactorToSmall(info, baseLevelInt)
        Dim targetToSmall = GetFactorToSmall(info, targetLevel)
        If baseToSmall <= 0D Then baseToSmall = 1D
        If targetToSmall <= 0D Then targetToSmall = 1D
        ' The result is rounded to 6 decimals, and overflow returns 1.
        Return SafeScaleAndRound(1D, targetToSmall, baseToSmall, 6, 1D)
    End Function

    ' Convert user-entered qty (any unit) to base-unit qty (for stock movement recording)
    Public Function ConvertEnteredQtyToBase(info As ProductUnitInfo, qty As Decimal, unitName As String, baseLevelInt As Integer) As Decimal
        Dim factor = GetStockFactorForUnit(info, baseLevelInt, unitName)
        ' For example, 3 Medium with Medium 10, Small 100 and base level 3 uses factor 10, giving
        ' 30. Overflow returns 0.
        Return SafeMultiplyAndRound(qty, factor, 4, 0D)
    End Function

    ' Convert stored base-unit qty to any target unit (for display)
    Public Function ConvertBaseQtyToUnit(info As ProductUnitInfo, baseQty As Decimal, unitName As String, baseLevelInt As Integer) As Decimal
        Dim factor = GetStockFactorForUnit(info, baseLevelInt, unitName)
        If factor <= 0D Then factor = 1D
        ' This is the inverse of ConvertEnteredQtyToBase: the base quantity is divided by the same
        ' factor.
        Return SafeScaleAndRound(baseQty, 1D, factor, 4, 0D)
    End Function

    Public Function ConvertSmallQtyToUnit(info As ProductUnitInfo, baseQty As Decimal, unitName As String) As Decimal
        NormalizeUnitInfo(info)
        Dim targetLevel As Integer = GetLevelByUnitName(info, unitName)
        Return ConvertSmallQtyToUnitByLevel(info, baseQty, targetLevel)
    End Function

    Public Function ConvertSmallQtyToUnitByLevel(info As ProductUnitInfo, baseQty As Decimal, level As Integer) As Decimal
        NormalizeUnitInfo(info)
        Dim targetToSmall As Decimal = GetFactorToSmall(info, level)
        If targetToSmall <= 0D Then targetToSmall = 1D
        ' For example, 250 small units at level 2 with Medium 10 and Small 100 gives 250/10 = 25.
        Return SafeScaleAndRound(baseQty, 1D, targetToSmall, 4, 0D)
    End Function

    Public Sub GetUnitBreakdownValues(info As ProductUnitInfo, baseQty As Decimal, ByRef largeQty As Decimal, ByRef mediumQty As Decimal, ByRef smallQty As Decimal)
        NormalizeUnitInfo(info)

        ' The sign is dropped. FormatUnitBreakdown adds the negative marker separately, and
        ' ConvertUnitBreakdownToBaseQty takes the sign as a separate argument.
        Dim remainingQty As Decimal = Math.Round(Math.Abs(baseQty), 4)
        Dim largeToSmall As Decimal = Math.Max(1D, GetFactorToSmall(info, 1))
        Dim mediumToSmall As Decimal = Math.Max(1D, GetFactorToSmall(info, 2))

        ' Larger levels are filled greedily first. For example, 237 with factors 100 and 10 gives
        ' 2 large, then 3 medium, then 7 small.
        largeQty = Math.Floor(remainingQty / largeToSmall)
        remainingQty = Math.Round(remainingQty - (largeQty * largeToSmall), 4)

        mediumQty = Math.Floor(remainingQty / mediumToSmall)
        remainingQty = Math.Round(remainingQty - (mediumQty * mediumToSmall), 4)

        smallQty = Math.Round(remainingQty, 4)
    End Sub

    Public Function ConvertUnitBreakdownToBaseQty(info As ProductUnitInfo, largeQty As Decimal, mediumQty As Decimal, smallQty As Decimal, Optional signMultiplier As Integer = 1) As Decimal
        NormalizeUnitInfo(info)

        ' This is the inverse of GetUnitBreakdownValues. For example, 2, 3 and 7 with factors 100
        ' and 10 give 237. Each input is taken as an absolute value.
        Dim result As Decimal = (Math.Abs(largeQty) * Math.Max(1D, GetFactorToSmall(info, 1))) +
                                (Math.Abs(mediumQty) * Math.Max(1D, GetFactorToSmall(info, 2))) +
                                Math.Abs(smallQty)
        result = Math.Round(result, 4)

        If signMultiplier < 0 Then
            Return -result
        End If

        Return result
    End Function

    Public Function FormatUnitBreakdown(info As ProductUnitInfo, baseQty As Decimal) As String
        NormalizeUnitInfo(info)

        Dim largeQty As Decimal
        Dim mediumQty As Decimal
        Dim smallQty As Decimal
        GetUnitBreakdownValues(info, baseQty, largeQty, mediumQty, smallQty)

        ' All three parts are always shown, including zero counts, and "0.####" hides trailing
        ' zeros.
        Dim text As String = largeQty.ToString("0.####") & " " & GetUnitNameByLevel(info, 1) &
                             " | " & mediumQty.ToString("0.####") & " " & GetUnitNameByLevel(info, 2) &
                             " | " & smallQty.ToString("0.####") & " " & GetUnitNameByLevel(info, 3)

        ' A negative baseQty adds the fixed Arabic prefix in front of the unsigned breakdown.
        If baseQty < 0D Then
            Return "سالب " & text
        End If

        Return text
    End Function

    Public Function ConvertSmallQtyToUnitById(info As ProductUnitInfo, baseQty As Decimal, unitId As Integer) As Decimal
        Return ConvertSmallQtyToUnitByLevel(info, baseQty, GetLevelByUnitId(info, unitId))
    End Function

    Public Function ConvertUnitQtyToSmall(info As ProductUnitInfo, qty As Decimal, unitName As String) As Decimal
        NormalizeUnitInfo(info)
        Dim targetLevel As Integer = GetLevelByUnitName(info, unitName)
        Dim targetToSmall As Decimal = GetFactorToSmall(info, targetLevel)
        If targetToSmall <= 0D Then targetToSmall = 1D
        ' For example, 2 Large with SmallUnitQty 100 gives 200 small units. Overflow returns 0.
        Return SafeMultiplyAndRound(qty, targetToSmall, 4, 0D)
    End Function

    Public Function ConvertUnitQtyToSmallByLevel(info As ProductUnitInfo, qty As Decimal, level As Integer) As Decimal
        NormalizeUnitInfo(info)
        Dim targetToSmall As Decimal = GetFactorToSmall(info, level)
        If targetToSmall <= 0D Then targetToSmall = 1D
        Return SafeMultiplyAndRound(qty, targetToSmall, 4, 0D)
    End Function

    Public Function ConvertUnitQtyToSmallById(info As ProductUnitInfo, qty As Decimal, unitId As Integer) As Decimal
        Return ConvertUnitQtyToSmallByLevel(info, qty, GetLevelByUnitId(info, unitId))
    End Function

    ' Price conversion: Convert a price stored per one default unit to price per target unit
    Public Function ConvertPriceFromDefaultUnit(info As ProductUnitInfo, storedPrice As Decimal, defaultLevelStr As String, targetUnitName As String) As Decimal
        NormalizeUnitInfo(info)
        Dim defaultLevel As Integer = LevelStringToInt(defaultLevelStr)
        Dim targetLevel As Integer = GetLevelByUnitName(info, targetUnitName)
        Dim defaultToSmall As Decimal = GetFactorToSmall(info, defaultLevel)
        Dim targetToSmall As Decimal = GetFactorToSmall(info, targetLevel)
        If defaultToSmall <= 0D Then defaultToSmall = 1D
        If targetToSmall <= 0D Then targetToSmall = 1D
        ' The price is scaled by the target factor over the default factor. For example, 50 per
        ' Large (factor 100) becomes 0.5 per Small, or 5 per Medium when Medium is 10. Overflow
        ' returns storedPrice unchanged.
        Return SafeScaleAndRound(storedPrice, targetToSmall, defaultToSmall, 4, storedPrice)
    End Function

    Public Function ConvertPriceFromDefaultUnitByLevel(info As ProductUnitInfo, storedPrice As Decimal, defaultLevelStr As String, targetLevel As Integer) As Decimal
        NormalizeUnitInfo(info)
        Dim defaultLevel As Integer = LevelStringToInt(defaultLevelStr)
        ' An out-of-range target level is treated as Large.
        If targetLevel < 1 OrElse targetLevel > 3 Then targetLevel = 1
        Dim defaultToSmall As Decimal = GetFactorToSmall(info, defaultLevel)
        Dim targetToSmall As Decimal = GetFactorToSmall(info, targetLevel)
        If defaultToSmall <= 0D Then defaultToSmall = 1D
        If targetToSmall <= 0D Then targetToSmall = 1D
        Return SafeScaleAndRound(storedPrice, targetToSmall, defaultToSmall, 4, storedPrice)
    End Function

    Public Function ConvertPriceFromDefaultUnitById(info As ProductUnitInfo, storedPrice As Decimal, defaultLevelStr As String, targetUnitId As Integer) As Decimal
        NormalizeUnitInfo(info)
        Dim defaultLevel As Integer = LevelStringToInt(defaultLevelStr)
        Dim targetLevel As Integer = GetLevelByUnitId(info, targetUnitId)
        Dim defaultToSmall As Decimal = GetFactorToSmall(info, defaultLevel)
        Dim targetToSmall As Decimal = GetFactorToSmall(info, targetLevel)
        If defaultToSmall <= 0D Then defaultToSmall = 1D
        If targetToSmall <= 0D Then targetToSmall = 1D
        Return SafeScaleAndRound(storedPrice, targetToSmall, defaultToSmall, 4, storedPrice)
    End Function

    Public Function ConvertCostPriceFromDefaultPurchaseUnitByLevel(info As ProductUnitInfo, storedCostPrice As Decimal, targetLevel As Integer) As Decimal
        ' Cost prices are stored per default purchase unit, so the conversion starts from that
        ' level.
        Return ConvertPriceFromDefaultUnitByLevel(info, storedCostPrice, info.DefaultPurchaseUnit, targetLevel)
    End Function

    Public Function ResolveUnitLevel(info As ProductUnitInfo, unitName As String, unitQty As Decimal, Optional fallbackLevel As Integer = 0) As Integer
        NormalizeUnitInfo(info)

        Dim key As String = (unitName & "").Trim
        Dim numericLevel As Integer
        ' The digits 1 to 3 are taken as levels directly.
        If Integer.TryParse(key, numericLevel) AndAlso numericLevel >= 1 AndAlso numericLevel <= 3 Then
            Return numericLevel
        End If

        If key <> "" Then
            Dim matches As New List(Of Integer)
            For level As Integer = 1 To 3
                If String.Equals(GetUnitNameByLevel(info, level).Trim, key, StringComparison.OrdinalIgnoreCase) Then
                    matches.Add(level)
                End If
            Next

            ' When several levels share the name, unitQty is compared with each level's factor to
            ' small, within 0.0001. If none matches, the first match, which is the largest level,
            ' is used.
            If matches.Count = 1 Then
                Return matches(0)
            ElseIf matches.Count > 1 Then
                If unitQty > 0D Then
                    For Each level In matches
                        If Math.Abs(GetFactorToSmall(info, level) - unitQty) <= 0.0001D Then Return level
                    Next
                End If
                Return matches(0)
            End If
        End If

        ' A name that matches no level is left to GetLevelByUnitName, which covers IDs, display
        ' names and suffixed names.
        Dim resolvedLevel As Integer = GetLevelByUnitName(info, unitName)
        If resolvedLevel >= 1 AndAlso resolvedLevel <= 3 Then Return resolvedLevel

        If unitQty > 0D Then
            For levelIndex As Integer = 1 To 3
                If Math.Abs(GetFactorToSmall(info, levelIndex) - unitQty) <= 0.0001D Then Return levelIndex
            Next
        End If

        If fallbackLevel < 1 OrElse fallbackLevel > 3 Then fallbackLevel = LevelStringToInt(info.DefaultSalesUnit)
        If fallbackLevel < 1 OrElse fallbackLevel > 3 Then fallbackLevel = 3
        Return fallbackLevel
    End Function

    Public Function IsLegacyUnitPricingRecord(info As ProductUnitInfo, currentProductCostPrice As Decimal, storedCostPrice As Decimal, unitLevel As Integer, pricingVersion As Integer) As Boolean
        ' Records at or above the aligned version are never treated as legacy.
        If pricingVersion >= UnitPricingVersionAligned Then Return False

        NormalizeUnitInfo(info)
        Dim defaultPurchaseLevel As Integer = LevelStringToInt(info.DefaultPurchaseUnit)
        If defaultPurchaseLevel < 1 OrElse defaultPurchaseLevel > 3 Then defaultPurchaseLevel = 1
        ' When the unit level equals the purchase default, no conversion is involved, so the
        ' record cannot differ in the legacy way.
        If unitLevel < 1 OrElse unitLevel > 3 OrElse unitLevel = defaultPurchaseLevel Then Return False

        Dim aligned As Decimal = ConvertCostPriceFromDefaultPurchaseUnitByLevel(info, currentProductCostPrice, unitLevel)
        If aligned <= 0D Then Return False

        Dim diffLegacy As Decimal = Math.Abs(storedCostPrice - currentProductCostPrice)
        Dim diffAligned As Decimal = Math.Abs(storedCostPrice - aligned)

        ' For example, a cost of 50 per Large, SmallUnitQty 100 and level 3 give an aligned value
        ' of 0.5. A stored 50 returns True, and a stored 0.5 returns False.
        Return diffLegacy <= 0.01D AndAlso diffAligned > 0.01D
    End Function

    Public Function GetProductUnits(info As ProductUnitInfo) As List(Of UnitDefinition)
        NormalizeUnitInfo(info)
        Dim list As New List(Of UnitDefinition)
        ' This always returns three entries, even when names repeat. IDs may be 0, and EnglishName
        ' carries the level word.
        list.Add(New UnitDefinition With {.UnitID = info.LargeUnitID, .ArabicName = info.LargeUnitName, .EnglishName = "Large"})
        list.Add(New UnitDefinition With {.UnitID = info.MediumUnitID, .ArabicName = info.MediumUnitName, .EnglishName = "Medium"})
        list.Add(New UnitDefinition With {.UnitID = info.SmallUnitID, .ArabicName = info.SmallUnitName, .EnglishName = "Small"})
        Return list
    End Function

    ' Returns a DataTable containing the product's 3 possible selling units
    ' with display names (unique, with qty suffix when ArabicNames collide).
    Public Function GetUnitsDataTable(info As ProductUnitInfo) As DataTable
        NormalizeUnitInfo(info)

        Dim dt As New DataTable()
        dt.Columns.Add("UnitLevel", GetType(Integer))
        dt.Columns.Add("UnitName", GetType(String))
        dt.Columns.Add("DisplayName", GetType(String))

        ' Tracks names already used for display, ignoring case, so a repeated name gets a quantity
        ' suffix.
        Dim usedNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For level As Integer = 1 To 3
            Dim unitName As String = GetUnitNameByLevel(info, level).Trim()
            If String.IsNullOrWhiteSpace(unitName) Then Continue For

            Dim factor As Decimal = GetFactorToSmall(info, level)
            If factor <= 0D Then factor = 1D

            ' A level is dropped when an earlier row has the same name and the same factor. For
            ' example, default names with Medium 1 and Small 1 leave only the Large row.
            Dim duplicate As Boolean = False
            For Each existingRow As DataRow In dt.Rows
                Dim existingName As String = existingRow("UnitName").ToString().Trim()
                If String.Equals(existingName, unitName, StringComparison.OrdinalIgnoreCase) Then
                    Dim existingLevel As Integer = Val(existingRow("UnitLevel"))
                    Dim existingFactor As Decimal = GetFactorToSmall(info, existingLevel)
                    If existingFactor <= 0D Then existingFactor = 1D
                    If existingFactor = factor Then
                        duplicate = True
                        Exit For
                    End If
                End If
            Next
            If duplicate Then Continue For

            ' Ensure unique display name (qty suffix collision handling)
            Dim displayName As String = unitName
            ' The first row with a name keeps it plain, and later rows add GetUnitQtyByLevel. For
            ' example, large "A" and small "A" with Small 12 and Medium 3 give "A" and "A (12)".
            If Not usedNames.Add(unitName) Then
                Dim unitQty As Decimal = GetUnitQtyByLevel(info, level)
                displayName = unitName & " (" & unitQty.ToString("0.##") & ")"
            End If

            dt.Rows.Add(level, unitName, displayName)
        Next

        Return dt
    End Function

    Public Function GetUnitDisplayNames(info As ProductUnitInfo) As List(Of String)
        Dim result As New List(Of String)
        Dim dt = GetUnitsDataTable(info)
        ' Names are returned in level order, from large to small.
        For Each row As DataRow In dt.Rows
            result.Add(row("DisplayName").ToString())
        Next
        Return result
    End Function

    ' Returns True when Product table has a product_has_expire flag and it is enabled,
    ' otherwise falls back to expiry/manufacturing fields when the flag column is absent.
    Public Function ProductRequiresExpiry(productId As Integer) As Boolean
        ' A non-positive ID returns False without touching the database.
        If productId <= 0 Then Return False
        Try
            Using cn As New SqlClient.SqlConnection(cs)
                cn.Open()
                Dim hasFlagColumn As Boolean
                ' COL_LENGTH returns NULL when the column is absent, and that sets hasFlagColumn
                ' to False.
                Using chk As New SqlClient.SqlCommand("SELECT COL_LENGTH('dbo.Product', 'product_has_expire')", cn)
                    hasFlagColumn = Not IsDBNull(chk.ExecuteScalar())
                End Using
                ' A NULL flag falls back to the date test: a product with either date set counts
                ' as needing expiry.
                Dim sql As String = If(hasFlagColumn,
                    "SELECT CAST(ISNULL(product_has_expire, CASE WHEN ExpiryDate IS NULL AND ManufacturingDate IS NULL THEN 0 ELSE 1 END) AS INT) FROM Product WHERE PID=@id",
                    "SELECT CASE WHEN ExpiryDate IS NULL AND ManufacturingDate IS NULL THEN 0 ELSE 1 END FROM Product WHERE PID=@id")
                Using cmd As New SqlClient.SqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@id", productId)
                    Dim res = cmd.ExecuteScalar()
                    Return Val(res) = 1
                End Using
            End Using
        Catch
            ' Any exception, such as missing date columns, returns False.
            Return False
        End Try
    End Function
End Module

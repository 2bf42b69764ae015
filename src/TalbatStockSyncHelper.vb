Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports Renci.SshNet
Imports Renci.SshNet.Common
Imports Renci.SshNet.Sftp

Public Module TalbatStockSyncHelper
    Private Const DefaultTalbatSftpPort As Integer = 22
    Public Const TalbatDeactiveSourceGenerated As Integer = 0
    Public Const TalbatDeactiveSourceOldFile As Integer = 1
    Public Const TalbatAllCategoriesText As String = "الكل"
    Public Const TalbatMarkupNone As Integer = 0
    Public Const TalbatMarkupByCategory As Integer = 1
    Public Const TalbatMarkupByCategoryAndMinPrice As Integer = 2
    Private Const MaxRecentChanges As Integer = 5000
    Private Const DefaultTalbatActivationQtyThreshold As Decimal = 1D
    Private ReadOnly SchedulerSyncLock As New Object()
    Private ReadOnly LogFileLock As New Object()
    Private SchedulerTimer As System.Threading.Timer = Nothing
    Private SchedulerConnectionString As String = ""
    Private SchedulerIsRunning As Integer = 0

    ' Session-only change tracking; not persisted to the database.
    Private ReadOnly RecentChangesLock As New Object()
    Private ReadOnly RecentChanges As New List(Of TalbatChangeEntry)()

    Public Function GetTalbatRecentChanges() As List(Of TalbatChangeEntry)
        SyncLock RecentChangesLock
            Return New List(Of TalbatChangeEntry)(RecentChanges)
        End SyncLock
    End Function

    Public Sub ClearTalbatRecentChanges()
        SyncLock RecentChangesLock
            RecentChanges.Clear()
        End SyncLock
    End Sub

    Private Sub RecordTalbatChanges(settings As TalbatStockSyncSettings,
                                    items As List(Of TalbatStockSyncItem),
                                    lastSent As Dictionary(Of Integer, TalbatSentStateRow),
                                    sentAt As Date)
        Dim newEntries As New List(Of TalbatChangeEntry)
        For Each item In items
            Dim row = BuildTalbatSentStateRow(settings, item)
            Dim previous As TalbatSentStateRow = Nothing
            lastSent.TryGetValue(item.ProductId, previous)

            Dim parts As New List(Of String)
            If previous Is Nothing Then
                parts.Add("أول إرسال")
            ElseIf row.Active <> previous.Active Then
                parts.Add(If(row.Active, "تفعيل", "إيقاف"))
            Else
                If row.Qty <> previous.Qty Then parts.Add("رصيد")
                If row.Price <> previous.Price Then parts.Add("سعر")
            End If

            newEntries.Add(New TalbatChangeEntry With {
                .SentAt = sentAt,
                .ProductCode = item.ProductCode,
                .ProductName = item.ProductName,
                .ChangeText = String.Join(" + ", parts),
                .OldQty = If(previous Is Nothing, CType(Nothing, Integer?), CType(previous.Qty, Integer?)),
                .NewQty = row.Qty,
                .OldPrice = If(previous Is Nothing, CType(Nothing, Decimal?), CType(previous.Price, Decimal?)),
                .NewPrice = row.Price
            })
        Next

        SyncLock RecentChangesLock
            RecentChanges.InsertRange(0, newEntries)
            If RecentChanges.Count > MaxRecentChanges Then
                RecentChanges.RemoveRange(MaxRecentChanges, RecentChanges.Count - MaxRecentChanges)
            End If
        End SyncLock
    End Sub

    Public Function GetTalbatStockSyncLogPath() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TalbatStockSync.log")
    End Function

    Private Sub WriteTalbatSyncLog(message As String)
        Try
            Dim line = Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " - " & (message & "").Trim()
            SyncLock LogFileLock
                File.AppendAllText(GetTalbatStockSyncLogPath(), line & Environment.NewLine, Encoding.UTF8)
            End SyncLock
        Catch
            ' منع أي فشل في اللوج من التأثير على الإرسال.
        End Try
    End Sub

    Private Function GetTalbatActivationQtyThreshold(settings As TalbatStockSyncSettings) As Decimal
        Return If(settings Is Nothing, 0D, Math.Max(0D, settings.MinQty))
    End Function

    Private Function NormalizeTalbatCategoryName(value As String) As String
        Return (value & "").Trim()
    End Function

    Private Function NormalizeTalbatExcludedCategories(values As IEnumerable(Of String)) As List(Of String)
        Dim res As New List(Of String)()
        If values Is Nothing Then Return res
        For Each raw In values
            Dim v = NormalizeTalbatCategoryName(raw)
            If v = "" OrElse String.Equals(v, TalbatAllCategoriesText, StringComparison.OrdinalIgnoreCase) Then Continue For
            If res.Any(Function(existing) String.Equals(existing, v, StringComparison.OrdinalIgnoreCase)) Then Continue For
            res.Add(v)
        Next
        Return res
    End Function

    Private Function ParseTalbatExcludedCategories(rawValue As String) As List(Of String)
        If String.IsNullOrWhiteSpace(rawValue) Then Return New List(Of String)()
        Dim separators() As String = {"|", ",", ";", vbCrLf, vbLf, vbCr}
        Dim parts = rawValue.Split(separators, StringSplitOptions.RemoveEmptyEntries)
        Return NormalizeTalbatExcludedCategories(parts)
    End Function

    Private Function SerializeTalbatExcludedCategories(values As IEnumerable(Of String)) As String
        Dim cleaned = NormalizeTalbatExcludedCategories(values)
        If cleaned.Count = 0 Then Return ""
        Return String.Join("|", cleaned)
    End Function

    Private Function NormalizeTalbatExclusionMode(value As Integer) As TalbatExclusionMode
        If value = TalbatExclusionMode.SpecificProducts Then
            Return TalbatExclusionMode.SpecificProducts
        End If
        Return TalbatExclusionMode.Category
    End Function

    Private Function IsTalbatCategoryExcluded(settings As TalbatStockSyncSettings, productCategory As String) As Boolean
        If settings Is Nothing OrElse settings.ExcludedProductCategories Is Nothing OrElse settings.ExcludedProductCategories.Count = 0 Then Return False
        Dim currentCategory = NormalizeTalbatCategoryName(productCategory)
        If currentCategory = "" Then Return False
        Return settings.ExcludedProductCategories.Any(Function(item) String.Equals(item, currentCategory, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function GetTalbatEffectiveItemQuantity(settings As TalbatStockSyncSettings, item As TalbatStockSyncItem) As Decimal
        If item Is Nothing Then Return 0D
        If settings IsNot Nothing Then
            If settings.ExclusionMode = TalbatExclusionMode.SpecificProducts Then
                If item.HideFromOnlineCompanies Then Return 0D
            ElseIf IsTalbatCategoryExcluded(settings, item.ProductCategory) Then
                Return 0D
            End If
        End If
        Return Math.Max(0D, item.Qty)
    End Function

    Private Function IsTalbatItemActive(qtyValue As Decimal, activationThreshold As Decimal) As Boolean
        Dim broadcastQty = Math.Floor(Math.Max(0D, qtyValue))
        Return broadcastQty >= 1D AndAlso broadcastQty >= Math.Max(0D, activationThreshold)
    End Function

    Private Function GetTalbatMaximumSalesQuantity(qtyValue As Decimal, activationThreshold As Decimal) As Integer
        If Not IsTalbatItemActive(qtyValue, activationThreshold) Then Return 0
        Return CInt(Math.Min(CDec(Integer.MaxValue), Math.Floor(Math.Max(0D, qtyValue))))
    End Function

    Private Function GetTalbatLargeUnitFactor(smallUnitQty As Decimal, mediumUnitQty As Decimal) As Decimal
        Dim effectiveMediumUnitQty = mediumUnitQty
        If effectiveMediumUnitQty <= 0D OrElse effectiveMediumUnitQty > 1000D Then
            effectiveMediumUnitQty = 1D
        End If
        Dim effectiveSmallUnitQty = smallUnitQty
        If effectiveSmallUnitQty <= 0D OrElse effectiveSmallUnitQty > 10000D Then
            effectiveSmallUnitQty = Math.Max(effectiveMediumUnitQty, 1D)
        End If
        Return Math.Max(1D, effectiveSmallUnitQty)
    End Function

    Private Function GetTalbatEffectiveWarehouseId(connectionString As String, settings As TalbatStockSyncSettings) As Integer?
        If settings IsNot Nothing AndAlso settings.WarehouseId.HasValue AndAlso settings.WarehouseId.Value > 0 Then
            Return settings.WarehouseId.Value
        End If
        Try
            Return WarehouseHelper.GetDefaultWarehouseId(connectionString, "Sale", False)
        Catch ex As Exception
            WriteTalbatSyncLog("Failed to resolve default Talbat warehouse: " & ex.Message)
            Return Nothing
        End Try
    End Function

    Private Function GetTalbatCurrentDatabaseTime(connectionString As String) As Date?
        If String.IsNullOrWhiteSpace(connectionString) Then Return Nothing
        Try
            Using con As New SqlConnection(connectionString)
                con.Open()
                Using cmd As New SqlCommand("SELECT GETDATE()", con)
                    Dim value = cmd.ExecuteScalar()
                    If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
                    Return Convert.ToDateTime(value)
                End Using
            End Using
        Catch ex As Exception
            WriteTalbatSyncLog("Failed to read database time: " & ex.Message)
            Return Nothing
        End Try
    End Function

    Public Sub EnsureTalbatStockSyncSchema(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then Exit Sub
        Using con As New SqlConnection(connectionString)
            con.Open()
            Dim sql As String =
                "IF COL_LENGTH('dbo.Company', 'TalbatFtpUrl') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatFtpUrl NVARCHAR(300) NULL;" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatFtpUsername') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatFtpUsername NVARCHAR(150) NULL;" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatFtpPassword') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatFtpPassword NVARCHAR(150) NULL;" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatPort') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatPort INT NOT NULL CONSTRAINT DF_Company_TalbatPort DEFAULT(22);" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatActiveFileName') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatActiveFileName NVARCHAR(150) NULL;" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatDeactiveFileName') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatDeactiveFileName NVARCHAR(150) NULL;" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatUploadDelaySeconds') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatUploadDelaySeconds INT NOT NULL CONSTRAINT DF_Company_TalbatUploadDelaySeconds DEFAULT(40);" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatMinQty') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatMinQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_Company_TalbatMinQty DEFAULT(0.5);" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatIntervalMinutes') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatIntervalMinutes INT NOT NULL CONSTRAINT DF_Company_TalbatIntervalMinutes DEFAULT(60);" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatPriceMarkup') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatPriceMarkup DECIMAL(18,4) NOT NULL CONSTRAINT DF_Company_TalbatPriceMarkup DEFAULT(0);" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatProductCategory') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatProductCategory NVARCHAR(100) NULL;" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatExcludedCategories') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatExcludedCategories NVARCHAR(1000) NULL;" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatExclusionMode') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatExclusionMode INT NOT NULL CONSTRAINT DF_Company_TalbatExclusionMode DEFAULT(0);" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatIncludeBarcode') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatIncludeBarcode BIT NOT NULL CONSTRAINT DF_Company_TalbatIncludeBarcode DEFAULT(0);" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatAutoSyncEnabled') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatAutoSyncEnabled BIT NOT NULL CONSTRAINT DF_Company_TalbatAutoSyncEnabled DEFAULT(1);" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatDeactiveSourceMode') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatDeactiveSourceMode INT NOT NULL CONSTRAINT DF_Company_TalbatDeactiveSourceMode DEFAULT(0);" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatOldDeactiveFileName') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatOldDeactiveFileName NVARCHAR(150) NULL;" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatWarehouseID') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatWarehouseID INT NULL;" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatLastStatus') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatLastStatus NVARCHAR(500) NULL;" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatLastSentAt') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatLastSentAt DATETIME NULL;" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatMarkupIsPercent') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatMarkupIsPercent BIT NOT NULL CONSTRAINT DF_Company_TalbatMarkupIsPercent DEFAULT(0);" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatMarkupValue') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatMarkupValue DECIMAL(18,4) NOT NULL CONSTRAINT DF_Company_TalbatMarkupValue DEFAULT(0);" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatMarkupMinPrice') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatMarkupMinPrice DECIMAL(18,4) NOT NULL CONSTRAINT DF_Company_TalbatMarkupMinPrice DEFAULT(0);" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatMarkupAllCategories') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatMarkupAllCategories BIT NOT NULL CONSTRAINT DF_Company_TalbatMarkupAllCategories DEFAULT(1);" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatMarkupCategories') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatMarkupCategories NVARCHAR(2000) NULL;" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF COL_LENGTH('dbo.Company', 'TalbatMarkupMode') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    ALTER TABLE dbo.Company ADD TalbatMarkupMode INT NOT NULL CONSTRAINT DF_Company_TalbatMarkupMode DEFAULT(0);" & vbCrLf &
                "    -- الزيادة الثابتة القديمة (مبلغ على كل الأصناف) بتتحول لطريقة «زيادة على فئات» = كل الفئات بنفس المبلغ." & vbCrLf &
                "    EXEC(N'UPDATE dbo.Company SET TalbatMarkupMode = 1, TalbatMarkupIsPercent = 0, TalbatMarkupValue = TalbatPriceMarkup, TalbatMarkupAllCategories = 1 WHERE ISNULL(TalbatPriceMarkup, 0) <> 0');" & vbCrLf &
                "END;" & vbCrLf & vbCrLf &
                "IF OBJECT_ID('dbo.TalbatSentState', 'U') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    CREATE TABLE dbo.TalbatSentState (" & vbCrLf &
                "        ProductID INT NOT NULL CONSTRAINT PK_TalbatSentState PRIMARY KEY," & vbCrLf &
                "        Qty INT NOT NULL," & vbCrLf &
                "        Price DECIMAL(18,4) NOT NULL," & vbCrLf &
                "        Active BIT NOT NULL," & vbCrLf &
                "        SentAt DATETIME NOT NULL);" & vbCrLf &
                "END;"
            Using cmd As New SqlCommand(sql, con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function GetTalbatProductCategories(connectionString As String) As List(Of String)
        Dim categories As New List(Of String) From {TalbatAllCategoriesText}
        If String.IsNullOrWhiteSpace(connectionString) Then Return categories

        Try
            Using con As New SqlConnection(connectionString)
                con.Open()
                Dim sql As String =
                    "SELECT CategoryName" & vbCrLf &
                    "FROM" & vbCrLf &
                    "(" & vbCrLf &
                    "    SELECT DISTINCT LTRIM(RTRIM(ISNULL(Category, N''))) AS CategoryName" & vbCrLf &
                    "    FROM dbo.SubCategory" & vbCrLf &
                    "    WHERE LTRIM(RTRIM(ISNULL(Category, N''))) <> N''" & vbCrLf & vbCrLf &
                    "    UNION" & vbCrLf & vbCrLf &
                    "    SELECT DISTINCT LTRIM(RTRIM(ISNULL(Category, N''))) AS CategoryName" & vbCrLf &
                    "    FROM dbo.Product" & vbCrLf &
                    "    WHERE LTRIM(RTRIM(ISNULL(Category, N''))) <> N''" & vbCrLf &
                    ") CategoryData" & vbCrLf &
                    "ORDER BY CategoryName"
                Using cmd As New SqlCommand(sql, con)
                    Using dr = cmd.ExecuteReader()
                        While dr.Read()
                            Dim categoryName = dr("CategoryName").ToString().Trim()
                            If categoryName <> "" AndAlso Not categories.Contains(categoryName) Then
                                categories.Add(categoryName)
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            WriteTalbatSyncLog("Failed to load product categories: " & ex.Message)
        End Try

        Return categories
    End Function

    Public Function GetTalbatStockSyncSettings(connectionString As String, Optional companyId As Integer = 0) As TalbatStockSyncSettings
        Dim settings As New TalbatStockSyncSettings
        If String.IsNullOrWhiteSpace(connectionString) Then Return settings

        EnsureTalbatStockSyncSchema(connectionString)

        Using con As New SqlConnection(connectionString)
            con.Open()
            Dim sql As String
            If companyId > 0 Then
                sql =
                    "SELECT TOP 1 ID," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatFtpUrl), N'')," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatFtpUsername), N'')," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatFtpPassword), N'')," & vbCrLf &
                    "        ISNULL(TalbatPort, 22)," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatActiveFileName), N'')," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatDeactiveFileName), N'')," & vbCrLf &
                    "        ISNULL(TalbatUploadDelaySeconds, 40)," & vbCrLf &
                    "        ISNULL(TalbatMinQty, 0.5)," & vbCrLf &
                    "        ISNULL(TalbatIntervalMinutes, 60)," & vbCrLf &
                    "        ISNULL(TalbatPriceMarkup, 0)," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatProductCategory), N'')," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatExcludedCategories), N'')," & vbCrLf &
                    "        ISNULL(TalbatExclusionMode, 0)," & vbCrLf &
                    "        ISNULL(TalbatIncludeBarcode, 0)," & vbCrLf &
                    "        ISNULL(TalbatAutoSyncEnabled, 1)," & vbCrLf &
                    "        ISNULL(TalbatDeactiveSourceMode, 0)," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatOldDeactiveFileName), N'')," & vbCrLf &
                    "        TalbatWarehouseID," & vbCrLf &
                    "        ISNULL(TalbatLastStatus, N'')," & vbCrLf &
                    "        TalbatLastSentAt," & vbCrLf &
                    "        ISNULL(TalbatMarkupMode, 0)," & vbCrLf &
                    "        ISNULL(TalbatMarkupIsPercent, 0)," & vbCrLf &
                    "        ISNULL(TalbatMarkupValue, 0)," & vbCrLf &
                    "        ISNULL(TalbatMarkupMinPrice, 0)," & vbCrLf &
                    "        ISNULL(TalbatMarkupAllCategories, 1)," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatMarkupCategories), N'')" & vbCrLf &
                    "FROM dbo.Company" & vbCrLf &
                    "WHERE ID=@ID"
            Else
                sql =
                    "SELECT TOP 1 ID," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatFtpUrl), N'')," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatFtpUsername), N'')," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatFtpPassword), N'')," & vbCrLf &
                    "        ISNULL(TalbatPort, 22)," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatActiveFileName), N'')," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatDeactiveFileName), N'')," & vbCrLf &
                    "        ISNULL(TalbatUploadDelaySeconds, 40)," & vbCrLf &
                    "        ISNULL(TalbatMinQty, 0.5)," & vbCrLf &
                    "        ISNULL(TalbatIntervalMinutes, 60)," & vbCrLf &
                    "        ISNULL(TalbatPriceMarkup, 0)," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatProductCategory), N'')," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatExcludedCategories), N'')," & vbCrLf &
                    "        ISNULL(TalbatExclusionMode, 0)," & vbCrLf &
                    "        ISNULL(TalbatIncludeBarcode, 0)," & vbCrLf &
                    "        ISNULL(TalbatAutoSyncEnabled, 1)," & vbCrLf &
                    "        ISNULL(TalbatDeactiveSourceMode, 0)," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatOldDeactiveFileName), N'')," & vbCrLf &
                    "        TalbatWarehouseID," & vbCrLf &
                    "        ISNULL(TalbatLastStatus, N'')," & vbCrLf &
                    "        TalbatLastSentAt," & vbCrLf &
                    "        ISNULL(TalbatMarkupMode, 0)," & vbCrLf &
                    "        ISNULL(TalbatMarkupIsPercent, 0)," & vbCrLf &
                    "        ISNULL(TalbatMarkupValue, 0)," & vbCrLf &
                    "        ISNULL(TalbatMarkupMinPrice, 0)," & vbCrLf &
                    "        ISNULL(TalbatMarkupAllCategories, 1)," & vbCrLf &
                    "        ISNULL(RTRIM(TalbatMarkupCategories), N'')" & vbCrLf &
                    "FROM dbo.Company" & vbCrLf &
                    "ORDER BY CASE WHEN LTRIM(RTRIM(ISNULL(TalbatFtpUrl, N''))) <> N'' THEN 0 ELSE 1 END, ID"
            End If

            Using cmd As New SqlCommand(sql, con)
                If companyId > 0 Then
                    cmd.Parameters.AddWithValue("@ID", companyId)
                End If
                Using dr = cmd.ExecuteReader()
                    If dr.Read() Then
                        settings.CompanyId = If(dr.IsDBNull(0), 0, Convert.ToInt32(dr.GetValue(0)))
                        settings.FtpUrl = If(dr.IsDBNull(1), "", dr.GetString(1).Trim())
                        settings.FtpUsername = If(dr.IsDBNull(2), "", dr.GetString(2).Trim())
                        settings.FtpPassword = If(dr.IsDBNull(3), "", dr.GetString(3).Trim())
                        settings.Port = If(dr.IsDBNull(4), DefaultTalbatSftpPort, Convert.ToInt32(dr.GetValue(4)))
                        settings.ActiveFileName = If(dr.IsDBNull(5), "", dr.GetString(5).Trim())
                        settings.DeactiveFileName = If(dr.IsDBNull(6), "", dr.GetString(6).Trim())
                        settings.UploadDelaySeconds = If(dr.IsDBNull(7), 40, Convert.ToInt32(dr.GetValue(7)))
                        settings.MinQty = If(dr.IsDBNull(8), 0.5D, Convert.ToDecimal(dr.GetValue(8)))
                        settings.IntervalMinutes = If(dr.IsDBNull(9), 60, Convert.ToInt32(dr.GetValue(9)))
                        settings.PriceMarkup = If(dr.IsDBNull(10), 0D, Convert.ToDecimal(dr.GetValue(10)))
                        settings.ProductCategory = If(dr.IsDBNull(11), TalbatAllCategoriesText, dr.GetString(11).Trim())
                        settings.ExcludedProductCategories = ParseTalbatExcludedCategories(If(dr.IsDBNull(12), "", dr.GetString(12).Trim()))
                        settings.ExclusionMode = NormalizeTalbatExclusionMode(If(dr.IsDBNull(13), 0, Convert.ToInt32(dr.GetValue(13))))
                        settings.IncludeBarcode = Not dr.IsDBNull(14) AndAlso Convert.ToBoolean(dr.GetValue(14))
                        settings.AutoSyncEnabled = dr.IsDBNull(15) OrElse Convert.ToBoolean(dr.GetValue(15))
                        settings.DeactiveFileSourceMode = If(dr.IsDBNull(16), 0, Convert.ToInt32(dr.GetValue(16)))
                        settings.OldDeactiveFileName = If(dr.IsDBNull(17), "", dr.GetString(17).Trim())
                        If settings.ProductCategory = "" Then settings.ProductCategory = TalbatAllCategoriesText
                        If settings.DeactiveFileSourceMode <> TalbatDeactiveSourceOldFile Then
                            settings.DeactiveFileSourceMode = TalbatDeactiveSourceGenerated
                        End If
                        If settings.OldDeactiveFileName = "" Then settings.OldDeactiveFileName = "olddactive"
                        If Not dr.IsDBNull(18) Then
                            settings.WarehouseId = Convert.ToInt32(dr.GetValue(18))
                        End If
                        settings.LastStatus = If(dr.IsDBNull(19), "", dr.GetString(19).Trim())
                        If Not dr.IsDBNull(20) Then
                            settings.LastSentAt = dr.GetDateTime(20)
                        End If
                        settings.MarkupMode = NormalizeTalbatMarkupMode(Convert.ToInt32(dr.GetValue(21)))
                        settings.MarkupIsPercent = Convert.ToBoolean(dr.GetValue(22))
                        settings.MarkupValue = Convert.ToDecimal(dr.GetValue(23))
                        settings.MarkupMinPrice = Convert.ToDecimal(dr.GetValue(24))
                        settings.MarkupAllCategories = Convert.ToBoolean(dr.GetValue(25))
                        settings.MarkupCategories = ParseTalbatExcludedCategories(dr.GetString(26).Trim())
                        If settings.Port <= 0 Then settings.Port = DefaultTalbatSftpPort
                        If settings.UploadDelaySeconds < 0 Then settings.UploadDelaySeconds = 0
                        If settings.ActiveFileName = "" Then settings.ActiveFileName = "active"
                        If settings.DeactiveFileName = "" Then settings.DeactiveFileName = "deactive"
                    End If
                End Using
            End Using
        End Using

        Return settings
    End Function

    Public Sub SaveTalbatStockSyncSettings(connectionString As String, companyId As Integer, settings As TalbatStockSyncSettings)
        If String.IsNullOrWhiteSpace(connectionString) OrElse companyId <= 0 OrElse settings Is Nothing Then Exit Sub

        EnsureTalbatStockSyncSchema(connectionString)

        Using con As New SqlConnection(connectionString)
            con.Open()
            Using cmd As New SqlCommand("
UPDATE dbo.Company
SET TalbatFtpUrl=@TalbatFtpUrl,
    TalbatFtpUsername=@TalbatFtpUsername,
    TalbatFtpPassword=@TalbatFtpPassword,
    TalbatPort=@TalbatPort,
    TalbatActiveFileName=@TalbatActiveFileName,
    TalbatDeactiveFileName=@TalbatDeactiveFileName,
    TalbatUploadDelaySeconds=@TalbatUploadDelaySeconds,
    TalbatMinQty=@TalbatMinQty,
    TalbatIntervalMinutes=@TalbatIntervalMinutes,
    TalbatPriceMarkup=@TalbatPriceMarkup,
    TalbatProductCategory=@TalbatProductCategory,
    TalbatExcludedCategories=@TalbatExcludedCategories,
    TalbatExclusionMode=@TalbatExclusionMode,
    TalbatIncludeBarcode=@TalbatIncludeBarcode,
    TalbatAutoSyncEnabled=@TalbatAutoSyncEnabled,
    TalbatDeactiveSourceMode=@TalbatDeactiveSourceMode,
    TalbatOldDeactiveFileName=@TalbatOldDeactiveFileName,
    TalbatWarehouseID=@TalbatWarehouseID,
    TalbatMarkupMode=@TalbatMarkupMode,
    TalbatMarkupIsPercent=@TalbatMarkupIsPercent,
    TalbatMarkupValue=@TalbatMarkupValue,
    TalbatMarkupMinPrice=@TalbatMarkupMinPrice,
    TalbatMarkupAllCategories=@TalbatMarkupAllCategories,
    TalbatMarkupCategories=@TalbatMarkupCategories
WHERE ID=@ID", con)
                cmd.Parameters.AddWithValue("@TalbatMarkupMode", NormalizeTalbatMarkupMode(settings.MarkupMode))
                cmd.Parameters.AddWithValue("@TalbatMarkupIsPercent", settings.MarkupIsPercent)
                cmd.Parameters.AddWithValue("@TalbatMarkupValue", Math.Round(settings.MarkupValue, 4))
                cmd.Parameters.AddWithValue("@TalbatMarkupMinPrice", Math.Round(settings.MarkupMinPrice, 4))
                cmd.Parameters.AddWithValue("@TalbatMarkupAllCategories", settings.MarkupAllCategories)
                cmd.Parameters.AddWithValue("@TalbatMarkupCategories", SerializeTalbatExcludedCategories(settings.MarkupCategories))
                cmd.Parameters.AddWithValue("@TalbatFtpUrl", (settings.FtpUrl & "").Trim())
                cmd.Parameters.AddWithValue("@TalbatFtpUsername", (settings.FtpUsername & "").Trim())
                cmd.Parameters.AddWithValue("@TalbatFtpPassword", (settings.FtpPassword & "").Trim())
                cmd.Parameters.AddWithValue("@TalbatPort", Math.Max(1, settings.Port))
                cmd.Parameters.AddWithValue("@TalbatActiveFileName", NormalizeTalbatCsvFileName(settings.ActiveFileName))
                cmd.Parameters.AddWithValue("@TalbatDeactiveFileName", NormalizeTalbatCsvFileName(settings.DeactiveFileName))
                cmd.Parameters.AddWithValue("@TalbatUploadDelaySeconds", Math.Max(0, settings.UploadDelaySeconds))
                cmd.Parameters.AddWithValue("@TalbatMinQty", Math.Round(settings.MinQty, 4))
                cmd.Parameters.AddWithValue("@TalbatIntervalMinutes", Math.Max(0, settings.IntervalMinutes))
                cmd.Parameters.AddWithValue("@TalbatPriceMarkup", Math.Round(settings.PriceMarkup, 4))
                cmd.Parameters.AddWithValue("@TalbatProductCategory", If(settings.ProductCategory, TalbatAllCategoriesText).Trim())
                cmd.Parameters.AddWithValue("@TalbatExcludedCategories", SerializeTalbatExcludedCategories(settings.ExcludedProductCategories))
                cmd.Parameters.AddWithValue("@TalbatExclusionMode", CInt(settings.ExclusionMode))
                cmd.Parameters.AddWithValue("@TalbatIncludeBarcode", settings.IncludeBarcode)
                cmd.Parameters.AddWithValue("@TalbatAutoSyncEnabled", settings.AutoSyncEnabled)
                cmd.Parameters.AddWithValue("@TalbatDeactiveSourceMode", If(settings.DeactiveFileSourceMode = TalbatDeactiveSourceOldFile, TalbatDeactiveSourceOldFile, TalbatDeactiveSourceGenerated))
                cmd.Parameters.AddWithValue("@TalbatOldDeactiveFileName", NormalizeTalbatCsvFileName(settings.OldDeactiveFileName))
                cmd.Parameters.AddWithValue("@TalbatWarehouseID", If(settings.WarehouseId.HasValue AndAlso settings.WarehouseId.Value > 0, CType(settings.WarehouseId.Value, Object), DBNull.Value))
                cmd.Parameters.AddWithValue("@ID", companyId)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        WriteTalbatSyncLog("Settings saved successfully.")
    End Sub

    Public Sub StartTalbatStockSyncScheduler(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then Exit Sub
        SyncLock SchedulerSyncLock
            SchedulerConnectionString = connectionString
            If SchedulerTimer Is Nothing Then
                SchedulerTimer = New System.Threading.Timer(AddressOf TalbatStockSyncTimerTick, Nothing, TimeSpan.FromMinutes(1), TimeSpan.FromMinutes(1))
            Else
                SchedulerTimer.Change(TimeSpan.FromMinutes(1), TimeSpan.FromMinutes(1))
            End If
        End SyncLock
        WriteTalbatSyncLog("Talbat scheduler started.")
    End Sub

    Public Sub StopTalbatStockSyncScheduler()
        SyncLock SchedulerSyncLock
            If SchedulerTimer IsNot Nothing Then
                SchedulerTimer.Dispose()
                SchedulerTimer = Nothing
            End If
            SchedulerConnectionString = ""
        End SyncLock
        WriteTalbatSyncLog("Talbat scheduler stopped.")
    End Sub

    Private Sub TalbatStockSyncTimerTick(state As Object)
        If Interlocked.Exchange(SchedulerIsRunning, 1) = 1 Then Exit Sub
        Try
            WriteTalbatSyncLog("Scheduler tick started.")
            If String.IsNullOrWhiteSpace(SchedulerConnectionString) Then
                WriteTalbatSyncLog("Scheduler skipped: empty connection string.")
                Exit Sub
            End If

            Dim settings = GetTalbatStockSyncSettings(SchedulerConnectionString)
            If settings.CompanyId <= 0 OrElse Not settings.Enabled Then
                WriteTalbatSyncLog("Scheduler skipped: settings incomplete or company record missing.")
                Exit Sub
            End If
            If Not settings.AutoSyncEnabled Then
                WriteTalbatSyncLog("Scheduler skipped: automatic sync is disabled.")
                Exit Sub
            End If
            If settings.LastSentAt IsNot Nothing Then
                Dim elapsed = Date.Now - settings.LastSentAt.Value
                If elapsed.TotalMinutes < settings.IntervalMinutes Then
                    WriteTalbatSyncLog("Scheduler skipped: interval has not elapsed yet.")
                    Exit Sub
                End If
            End If

            SendTalbatStockFileNow(SchedulerConnectionString, False)
        Catch ex As Exception
            WriteTalbatSyncLog("Scheduler tick failed: " & ex.Message)
        Finally
            Interlocked.Exchange(SchedulerIsRunning, 0)
        End Try
    End Sub

    Public Function SendTalbatStockFileNow(connectionString As String, Optional forceSend As Boolean = True, Optional sendMode As TalbatSendMode = TalbatSendMode.Both) As TalbatStockSyncRunResult
        Dim result As New TalbatStockSyncRunResult
        WriteTalbatSyncLog("Send cycle started. Mode=" & sendMode.ToString())
        If String.IsNullOrWhiteSpace(connectionString) Then
            result.Message = "بيانات الاتصال بقاعدة البيانات غير متاحة."
            WriteTalbatSyncLog(result.Message)
            Return result
        End If

        EnsureTalbatStockSyncSchema(connectionString)
        StockMovementHelper.EnsureStockMovementSchema(connectionString)
        WarehouseHelper.EnsureWarehouseSchema(connectionString)
        DatabaseUpgradeHelper.EnsureProductMetadataSchema(connectionString, True)
        ProductUnitHelper.EnsureProductUnitSchema()
        WriteTalbatSyncLog("Schema ensured successfully.")

        Dim settings = GetTalbatStockSyncSettings(connectionString)
        If settings.CompanyId <= 0 Then
            result.Message = "لا توجد بيانات شركة محفوظة."
            WriteTalbatSyncLog(result.Message)
            PersistTalbatStockSyncResult(connectionString, 0, result)
            Return result
        End If
        If Not settings.Enabled Then
            result.Message = "إعدادات الإرسال غير مكتملة."
            WriteTalbatSyncLog(result.Message)
            PersistTalbatStockSyncResult(connectionString, settings.CompanyId, result)
            Return result
        End If

        If Not forceSend AndAlso settings.LastSentAt IsNot Nothing Then
            Dim elapsed = Date.Now - settings.LastSentAt.Value
            If elapsed.TotalMinutes < settings.IntervalMinutes Then
                result.Success = True
                result.Message = "لم يحن وقت الإرسال الدوري بعد."
                WriteTalbatSyncLog(result.Message)
                Return result
            End If
        End If

        Try
            ' Compare stock and price against the state last successfully sent to Talbat.
            ' Products whose state did not change are skipped entirely.
            Dim nowAt = If(GetTalbatCurrentDatabaseTime(connectionString), Date.Now)
            Dim warehouseId = GetTalbatEffectiveWarehouseId(connectionString, settings)
            WriteTalbatSyncLog("Comparing stock with the last sent state. Category=" & settings.ProductCategory &
                               ", ExclusionMode=" & settings.ExclusionMode.ToString() &
                               ", ExcludedCategories=" & SerializeTalbatExcludedCategories(settings.ExcludedProductCategories) &
                               ", WarehouseID=" & If(warehouseId.HasValue, warehouseId.Value.ToString(CultureInfo.InvariantCulture), "DEFAULT/ALL") &
                               ", ActivationQty=" & GetTalbatActivationQtyThreshold(settings).ToString(CultureInfo.InvariantCulture))
            Dim allItems = LoadTalbatStockItems(connectionString, settings.ProductCategory, warehouseId, Nothing, Nothing, True)
            Dim lastSent = LoadTalbatSentState(connectionString)
            Dim unseenInactive As New List(Of TalbatSentStateRow)()
            Dim changedItems = SelectTalbatItemsToSend(settings, allItems, lastSent, unseenInactive)
            WriteTalbatSyncLog("Products=" & allItems.Count.ToString() & ", ToSend=" & changedItems.Count.ToString())

            If changedItems.Count = 0 Then
                SaveTalbatSentState(connectionString, unseenInactive, nowAt)
                result.Success = True
                result.TotalCount = 0
                result.ActiveCount = 0
                result.DeactiveCount = 0
                result.SentAt = nowAt
                result.Message = "لا توجد أصناف تغيرت منذ آخر إرسال ناجح."
                WriteTalbatSyncLog(result.Message)
                PersistTalbatStockSyncResult(connectionString, settings.CompanyId, result)
                Return result
            End If

            Dim activeCount As Integer = 0
            Dim generatedFiles = BuildTalbatStockCsvFiles(settings, changedItems, activeCount)
            For Each generatedFile In generatedFiles
                WriteTalbatSyncLog("CSV file created: " & generatedFile.LocalFilePath & " | Remote=" & generatedFile.RemoteFileName & " | Items=" & generatedFile.ItemCount.ToString())
            Next
            Dim uploadFiles = FilterTalbatGeneratedFilesForSendMode(settings, generatedFiles, sendMode)
            If uploadFiles.Count = 0 Then
                result.Message = "لم يتم تحديد ملف صالح للإرسال."
                WriteTalbatSyncLog(result.Message)
                PersistTalbatStockSyncResult(connectionString, settings.CompanyId, result)
                Return result
            End If
            WriteTalbatSyncLog("Uploading selected file(s) to remote server. Count=" & uploadFiles.Count.ToString())
            For uploadIndex = 0 To uploadFiles.Count - 1
                Dim uploadFile = uploadFiles(uploadIndex)
                UploadTalbatStockCsv(settings, uploadFile.LocalFilePath, uploadFile.RemoteFileName)
                If uploadIndex < uploadFiles.Count - 1 AndAlso settings.UploadDelaySeconds > 0 Then
                    WriteTalbatSyncLog("Waiting " & settings.UploadDelaySeconds.ToString() & " second(s) before uploading next file.")
                    Thread.Sleep(settings.UploadDelaySeconds * 1000)
                End If
            Next
            WriteTalbatSyncLog("Upload completed successfully.")
            ' Save the sent rows state only after a successful upload so later changes
            ' are detected and a failed upload does not suppress a future retry.
            Dim statesToSave = changedItems.Select(Function(item) BuildTalbatSentStateRow(settings, item)).ToList()
            statesToSave.AddRange(unseenInactive)
            SaveTalbatSentState(connectionString, statesToSave, nowAt)
            RecordTalbatChanges(settings, changedItems, lastSent, Date.Now)
            Dim deactiveCount = Math.Max(0, changedItems.Count - activeCount)
            result.Success = True
            result.TotalCount = changedItems.Count
            result.ActiveCount = activeCount
            result.DeactiveCount = deactiveCount
            result.LocalFilePath = uploadFiles(0).LocalFilePath
            result.SentAt = nowAt
            result.Message = BuildTalbatSuccessMessage(sendMode, changedItems.Count, activeCount, deactiveCount)
            WriteTalbatSyncLog(result.Message)
        Catch ex As Exception
            result.Success = False
            result.Message = LimitTalbatStatusText(GetTalbatExceptionMessage(ex))
            WriteTalbatSyncLog("Send cycle failed: " & result.Message)
        End Try

        PersistTalbatStockSyncResult(connectionString, settings.CompanyId, result)
        WriteTalbatSyncLog("Send cycle finished.")
        Return result
    End Function

    Public Function SendTalbatManualActiveSnapshot(connectionString As String, settings As TalbatStockSyncSettings) As TalbatStockSyncRunResult
        Dim res As New TalbatStockSyncRunResult
        If settings Is Nothing Then
            res.Message = "إعدادات طلبات غير متاحة."
            Return res
        End If
        Try
            EnsureTalbatStockSyncSchema(connectionString)
            StockMovementHelper.EnsureStockMovementSchema(connectionString)
            WarehouseHelper.EnsureWarehouseSchema(connectionString)
            DatabaseUpgradeHelper.EnsureProductMetadataSchema(connectionString, True)
            ProductUnitHelper.EnsureProductUnitSchema()
            Dim warehouseId = GetTalbatEffectiveWarehouseId(connectionString, settings)
            Dim allItems = LoadTalbatStockItems(connectionString, settings.ProductCategory, warehouseId, Nothing, Nothing, True)
            Dim activationThreshold = GetTalbatActivationQtyThreshold(settings)
            Dim activeItems = allItems.Where(Function(item) IsTalbatItemActive(GetTalbatEffectiveItemQuantity(settings, item), activationThreshold)).ToList()
            Dim generatedFile = BuildTalbatManualStateFile(settings, activeItems, settings.ActiveFileName, True)
            UploadTalbatStockCsv(settings, generatedFile.LocalFilePath, generatedFile.RemoteFileName)
            SaveTalbatSentState(connectionString, activeItems.Select(Function(item) BuildTalbatSentStateRow(settings, item)).ToList(), Date.Now)
            res.Success = True
            res.TotalCount = activeItems.Count
            res.ActiveCount = activeItems.Count
            res.DeactiveCount = 0
            res.LocalFilePath = generatedFile.LocalFilePath
            res.SentAt = Date.Now
            res.Message = "تم إرسال ملف Active اليدوي بنجاح. عدد الأصناف: " & activeItems.Count.ToString()
        Catch ex As Exception
            res.Success = False
            res.Message = LimitTalbatStatusText(GetTalbatExceptionMessage(ex))
        End Try
        Return res
    End Function

    Public Function SendTalbatManualDeactiveSnapshot(connectionString As String, settings As TalbatStockSyncSettings) As TalbatStockSyncRunResult
        Dim res As New TalbatStockSyncRunResult
        If settings Is Nothing Then
            res.Message = "إعدادات طلبات غير متاحة."
            Return res
        End If
        Try
            EnsureTalbatStockSyncSchema(connectionString)
            StockMovementHelper.EnsureStockMovementSchema(connectionString)
            WarehouseHelper.EnsureWarehouseSchema(connectionString)
            DatabaseUpgradeHelper.EnsureProductMetadataSchema(connectionString, True)
            ProductUnitHelper.EnsureProductUnitSchema()
            Dim generatedFile As TalbatGeneratedFileInfo
            Dim count As Integer = 0
            Dim inactiveRows As List(Of TalbatSentStateRow) = Nothing
            If settings.DeactiveFileSourceMode = TalbatDeactiveSourceOldFile Then
                generatedFile = ResolveTalbatDeactiveUploadFile(settings, New TalbatGeneratedFileInfo() With {.RemoteFileName = NormalizeTalbatCsvFileName(settings.DeactiveFileName)})
                If generatedFile Is Nothing OrElse String.IsNullOrWhiteSpace(generatedFile.LocalFilePath) OrElse Not File.Exists(generatedFile.LocalFilePath) Then
                    Throw New FileNotFoundException("ملف Deactive الخارجي غير موجود في فولدر TalbatStockSync: " & NormalizeTalbatCsvFileName(settings.OldDeactiveFileName))
                End If
                count = generatedFile.ItemCount
            Else
                Dim warehouseId = GetTalbatEffectiveWarehouseId(connectionString, settings)
                Dim allItems = LoadTalbatStockItems(connectionString, settings.ProductCategory, warehouseId, Nothing, Nothing, True)
                Dim activationThreshold = GetTalbatActivationQtyThreshold(settings)
                Dim inactiveItems = allItems.Where(Function(item) Not IsTalbatItemActive(GetTalbatEffectiveItemQuantity(settings, item), activationThreshold)).ToList()
                generatedFile = BuildTalbatManualStateFile(settings, inactiveItems, settings.DeactiveFileName, False)
                count = inactiveItems.Count
                inactiveRows = inactiveItems.Select(Function(item) New TalbatSentStateRow() With {.ProductId = item.ProductId, .Qty = 0, .Price = TalbatItemPrice(settings, item), .Active = False}).ToList()
            End If
            UploadTalbatStockCsv(settings, generatedFile.LocalFilePath, generatedFile.RemoteFileName)
            If inactiveRows IsNot Nothing Then
                SaveTalbatSentState(connectionString, inactiveRows, Date.Now)
            End If
            res.Success = True
            res.TotalCount = count
            res.ActiveCount = 0
            res.DeactiveCount = count
            res.LocalFilePath = generatedFile.LocalFilePath
            res.SentAt = Date.Now
            res.Message = "تم إرسال ملف Deactive اليدوي بنجاح. عدد الأصناف: " & count.ToString()
        Catch ex As Exception
            res.Success = False
            res.Message = LimitTalbatStatusText(GetTalbatExceptionMessage(ex))
        End Try
        Return res
    End Function

    Private Function FilterTalbatGeneratedFilesForSendMode(settings As TalbatStockSyncSettings, generatedFiles As List(Of TalbatGeneratedFileInfo), sendMode As TalbatSendMode) As List(Of TalbatGeneratedFileInfo)
        Dim result As New List(Of TalbatGeneratedFileInfo)
        If generatedFiles Is Nothing OrElse generatedFiles.Count = 0 Then Return result

        result.AddRange(generatedFiles)
        Return result
    End Function

    Private Function BuildTalbatSuccessMessage(sendMode As TalbatSendMode, totalCount As Integer, activeCount As Integer, deactiveCount As Integer) As String
        Select Case sendMode
            Case TalbatSendMode.ActiveOnly
                Return "تم إرسال ملف Active بنجاح. إجمالي الأصناف: " & totalCount.ToString() & " - Active: " & activeCount.ToString()
            Case TalbatSendMode.DeactiveOnly
                Return "تم إرسال ملف Deactive بنجاح. إجمالي الأصناف: " & totalCount.ToString() & " - Deactive: " & deactiveCount.ToString()
            Case Else
                Return "تم إرسال ملف التحديث بنجاح. إجمالي الأصناف: " & totalCount.ToString() & " - Active: " & activeCount.ToString() & " - Deactive: " & deactiveCount.ToString()
        End Select
    End Function

    Private Function NormalizeTalbatMarkupMode(value As Integer) As Integer
        If value = TalbatMarkupByCategory OrElse value = TalbatMarkupByCategoryAndMinPrice Then
            Return value
        End If
        Return TalbatMarkupNone
    End Function

    Public Function GetTalbatMarkupAmount(settings As TalbatStockSyncSettings, productCategory As String, cardPrice As Decimal) As Decimal
        If settings Is Nothing OrElse settings.MarkupValue = 0D Then Return 0D
        Dim mode = NormalizeTalbatMarkupMode(settings.MarkupMode)
        If mode = TalbatMarkupNone Then Return 0D
        ' يحسب زيادة نوعين: زيادة على فئات محددة، وزيادة بأدنى سعر كارت (مع عزل الفئات المحددة إن وُجدت).
        If Not settings.MarkupAllCategories Then
            Dim pc = NormalizeTalbatCategoryName(productCategory)
            If pc = "" OrElse settings.MarkupCategories Is Nothing OrElse Not settings.MarkupCategories.Any(Function(c) String.Equals(c, pc, StringComparison.OrdinalIgnoreCase)) Then
                Return 0D
            End If
        End If
        If mode = TalbatMarkupByCategoryAndMinPrice AndAlso cardPrice < settings.MarkupMinPrice Then
            Return 0D
        End If
        If settings.MarkupIsPercent Then
            Return Math.Round(cardPrice * settings.MarkupValue / 100D, 4)
        End If
        Return settings.MarkupValue
    End Function

    Private Function TalbatItemPrice(settings As TalbatStockSyncSettings, item As TalbatStockSyncItem) As Decimal
        Return Math.Round(Math.Max(0D, item.SellingPrice + GetTalbatMarkupAmount(settings, item.ProductCategory, item.SellingPrice)), 2)
    End Function

    Private Class TalbatSentStateRow
        Public Property ProductId As Integer
        Public Property Qty As Integer
        Public Property Price As Decimal
        Public Property Active As Boolean
    End Class

    Private Class TalbatRemoteTarget
        Public Property Protocol As TalbatTransferProtocol
        Public Property RequestUri As Uri
        Public Property Host As String = ""
        Public Property Port As Integer
        Public Property RemoteDirectory As String = ""
        Public Property RemoteFileName As String = ""
    End Class

    Private Enum TalbatTransferProtocol
        Ftp = 0
        Sftp = 1
    End Enum

    Private Function BuildTalbatSentStateRow(settings As TalbatStockSyncSettings, item As TalbatStockSyncItem) As TalbatSentStateRow
        Dim activationThreshold = GetTalbatActivationQtyThreshold(settings)
        Dim effectiveQty = GetTalbatEffectiveItemQuantity(settings, item)
        Return New TalbatSentStateRow With {
            .ProductId = item.ProductId,
            .Qty = GetTalbatMaximumSalesQuantity(effectiveQty, activationThreshold),
            .Price = TalbatItemPrice(settings, item),
            .Active = IsTalbatItemActive(effectiveQty, activationThreshold)
        }
    End Function

    Private Function SelectTalbatItemsToSend(settings As TalbatStockSyncSettings,
                                             allItems As List(Of TalbatStockSyncItem),
                                             lastSent As Dictionary(Of Integer, TalbatSentStateRow),
                                             unseenInactive As List(Of TalbatSentStateRow)) As List(Of TalbatStockSyncItem)
        Dim changed As New List(Of TalbatStockSyncItem)()
        For Each item In allItems
            Dim row = BuildTalbatSentStateRow(settings, item)
            Dim previous As TalbatSentStateRow = Nothing
            If Not lastSent.TryGetValue(item.ProductId, previous) Then
                ' لم يتم إرساله من قبل: يُرسل إذا كان نشطاً فقط.
                If row.Active Then
                    changed.Add(item)
                Else
                    unseenInactive.Add(row)
                End If
            Else
                ' تغير الحالة ترسل دائماً.
                If row.Active <> previous.Active Then
                    changed.Add(item)
                ElseIf row.Active AndAlso (row.Price <> previous.Price OrElse row.Qty <> previous.Qty) Then
                    changed.Add(item)
                End If
            End If
        Next
        Return changed
    End Function

    Private Function LoadTalbatSentState(connectionString As String) As Dictionary(Of Integer, TalbatSentStateRow)
        Dim dic As New Dictionary(Of Integer, TalbatSentStateRow)()
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using cmd As New SqlCommand("SELECT ProductID, Qty, Price, Active FROM dbo.TalbatSentState", con)
                Using dr = cmd.ExecuteReader()
                    While dr.Read()
                        Dim row As New TalbatSentStateRow() With {
                            .ProductId = dr.GetInt32(0),
                            .Qty = dr.GetInt32(1),
                            .Price = Math.Round(dr.GetDecimal(2), 2),
                            .Active = dr.GetBoolean(3)
                        }
                        dic(row.ProductId) = row
                    End While
                End Using
            End Using
        End Using
        Return dic
    End Function

    Private Sub SaveTalbatSentState(connectionString As String, rows As List(Of TalbatSentStateRow), sentAt As Date)
        If rows Is Nothing OrElse rows.Count = 0 Then Exit Sub
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tran = con.BeginTransaction()
                Using cmd As New SqlCommand(
                    "UPDATE dbo.TalbatSentState SET Qty=@Qty, Price=@Price, Active=@Active, SentAt=@SentAt WHERE ProductID=@ProductID; " &
                    "IF @@ROWCOUNT = 0 INSERT INTO dbo.TalbatSentState (ProductID, Qty, Price, Active, SentAt) VALUES (@ProductID, @Qty, @Price, @Active, @SentAt);",
                    con, tran)
                    Dim pId = cmd.Parameters.Add("@ProductID", SqlDbType.Int)
                    Dim pQty = cmd.Parameters.Add("@Qty", SqlDbType.Int)
                    Dim pPrice = cmd.Parameters.Add("@Price", SqlDbType.Decimal)
                    pPrice.Precision = 18 : pPrice.Scale = 4
                    Dim pActive = cmd.Parameters.Add("@Active", SqlDbType.Bit)
                    cmd.Parameters.Add("@SentAt", SqlDbType.DateTime).Value = sentAt
                    For Each row In rows
                        pId.Value = row.ProductId
                        pQty.Value = row.Qty
                        pPrice.Value = row.Price
                        pActive.Value = row.Active
                        cmd.ExecuteNonQuery()
                    Next
                End Using
                tran.Commit()
            End Using
        End Using
        WriteTalbatSyncLog("Sent state saved for " & rows.Count.ToString() & " product(s).")
    End Sub

    Private Function LoadTalbatStockItems(connectionString As String,
                                          productCategory As String,
                                          warehouseId As Integer?,
                                          changedAfter As Date?,
                                          changedUntil As Date?,
                                          includeAllProducts As Boolean) As List(Of TalbatStockSyncItem)
        Dim stockItems As New List(Of TalbatStockSyncItem)
        Dim selectedCategory = If(productCategory, TalbatAllCategoriesText).Trim()
        If selectedCategory = "" Then selectedCategory = TalbatAllCategoriesText

        Using con As New SqlConnection(connectionString)
            con.Open()
            Using cmd As New SqlCommand("
SELECT
    p.PID,
    RTRIM(ISNULL(p.ProductCode, N'')) AS ProductCode,
    RTRIM(ISNULL(p.ProductName, N'')) AS ProductName,
    RTRIM(ISNULL(p.Category, ISNULL(sc.Category, N''))) AS ProductCategory,
    RTRIM(ISNULL(p.Barcode, N'')) AS Barcode,
    ISNULL(p.HideFromOnlineCompanies, 0) AS HideFromOnlineCompanies,
    CAST(ISNULL(SUM(ISNULL(sm.SignedQty, 0)), 0) AS DECIMAL(18,4)) AS Qty,
    CAST(ISNULL(p.SellingPrice, 0) AS DECIMAL(18,4)) AS SellingPrice,
    CAST(ISNULL(p.SmallUnitQty, 1) AS DECIMAL(18,4)) AS SmallUnitQty,
    CAST(ISNULL(p.MediumUnitQty, 1) AS DECIMAL(18,4)) AS MediumUnitQty
FROM dbo.Product p
LEFT OUTER JOIN dbo.StockMovement sm
    ON sm.ProductID = p.PID
   AND (@WarehouseID IS NULL OR sm.WarehouseID = @WarehouseID)
LEFT OUTER JOIN dbo.SubCategory sc
    ON sc.ID = p.SubCategoryID
WHERE
    (
        @ProductCategory = @AllCategoriesText
        OR RTRIM(ISNULL(p.Category, ISNULL(sc.Category, N''))) = @ProductCategory
    )
    AND
    (
        @IncludeAllProducts = 1
        OR EXISTS
        (
            SELECT 1
            FROM dbo.StockMovement smExists
            WHERE smExists.ProductID = p.PID
              AND (@WarehouseID IS NULL OR smExists.WarehouseID = @WarehouseID)
              AND (@ChangedAfter IS NULL OR smExists.CreatedAt > @ChangedAfter)
              AND (@ChangedUntil IS NULL OR smExists.CreatedAt <= @ChangedUntil)
        )
        OR
        (
            (@ChangedAfter IS NULL OR ISNULL(p.LastModifiedAt, p.CreatedAt) > @ChangedAfter)
            AND (@ChangedUntil IS NULL OR ISNULL(p.LastModifiedAt, p.CreatedAt) <= @ChangedUntil)
        )
    )
GROUP BY
    p.PID,
    RTRIM(ISNULL(p.ProductCode, N'')),
    RTRIM(ISNULL(p.ProductName, N'')),
    RTRIM(ISNULL(p.Category, ISNULL(sc.Category, N''))),
    RTRIM(ISNULL(p.Barcode, N'')),
    ISNULL(p.HideFromOnlineCompanies, 0),
    CAST(ISNULL(p.SellingPrice, 0) AS DECIMAL(18,4)),
    CAST(ISNULL(p.SmallUnitQty, 1) AS DECIMAL(18,4)),
    CAST(ISNULL(p.MediumUnitQty, 1) AS DECIMAL(18,4))
ORDER BY RTRIM(ISNULL(p.ProductName, N'')), RTRIM(ISNULL(p.ProductCode, N''))", con)
                cmd.Parameters.AddWithValue("@ProductCategory", selectedCategory)
                cmd.Parameters.AddWithValue("@AllCategoriesText", TalbatAllCategoriesText)
                cmd.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue AndAlso warehouseId.Value > 0, CType(warehouseId.Value, Object), DBNull.Value))
                cmd.Parameters.AddWithValue("@ChangedAfter", If(changedAfter.HasValue, CType(changedAfter.Value, Object), DBNull.Value))
                cmd.Parameters.AddWithValue("@ChangedUntil", If(changedUntil.HasValue, CType(changedUntil.Value, Object), DBNull.Value))
                cmd.Parameters.AddWithValue("@IncludeAllProducts", If(includeAllProducts, 1, 0))

                Using dr = cmd.ExecuteReader()
                    While dr.Read()
                        stockItems.Add(New TalbatStockSyncItem With {
                            .ProductId = Convert.ToInt32(dr("PID")),
                            .ProductCode = dr("ProductCode").ToString().Trim(),
                            .ProductName = dr("ProductName").ToString().Trim(),
                            .ProductCategory = dr("ProductCategory").ToString().Trim(),
                            .Barcode = dr("Barcode").ToString().Trim(),
                            .HideFromOnlineCompanies = Convert.ToBoolean(dr("HideFromOnlineCompanies")),
                            .Qty = Convert.ToDecimal(dr("Qty")) / GetTalbatLargeUnitFactor(Convert.ToDecimal(dr("SmallUnitQty")), Convert.ToDecimal(dr("MediumUnitQty"))),
                            .SellingPrice = Convert.ToDecimal(dr("SellingPrice"))
                        })
                    End While
                End Using
            End Using
        End Using

        Return stockItems
    End Function

    Private Function BuildTalbatStockCsvFiles(settings As TalbatStockSyncSettings, items As List(Of TalbatStockSyncItem), ByRef activeCount As Integer) As List(Of TalbatGeneratedFileInfo)
        Dim folderPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TalbatStockSync")
        Directory.CreateDirectory(folderPath)
        Dim activeFileName = NormalizeTalbatCsvFileName(settings.ActiveFileName)
        Dim activeFilePath = Path.Combine(folderPath, activeFileName)
        Dim utf8WithBom As New UTF8Encoding(True)
        Using writer As New StreamWriter(activeFilePath, False, utf8WithBom)
            writer.WriteLine("SKU,Barcode,maximum_sales_quantity,original_Price,active")
            activeCount = 0
            Dim activationThreshold = GetTalbatActivationQtyThreshold(settings)
            For Each item In items
                Dim effectiveQty = GetTalbatEffectiveItemQuantity(settings, item)
                Dim isActive = IsTalbatItemActive(effectiveQty, activationThreshold)
                Dim maximumSalesQty = GetTalbatMaximumSalesQuantity(effectiveQty, activationThreshold)
                Dim price = TalbatItemPrice(settings, item)
                Dim barcodeValue = If(settings IsNot Nothing AndAlso settings.IncludeBarcode, item.Barcode, "")
                Dim activeValue = If(isActive, "1", "0")
                If activeValue = "1" Then activeCount += 1
                Dim rowValue = String.Join(",",
                    EscapeTalbatCsvValue(item.ProductCode),
                    EscapeTalbatCsvValue(barcodeValue),
                    maximumSalesQty.ToString(CultureInfo.InvariantCulture),
                    price.ToString("0.00", CultureInfo.InvariantCulture),
                    activeValue)
                writer.WriteLine(rowValue)
            Next
        End Using
        Return New List(Of TalbatGeneratedFileInfo) From {
            New TalbatGeneratedFileInfo With {
                .LocalFilePath = activeFilePath,
                .RemoteFileName = activeFileName,
                .ItemCount = items.Count
            }
        }
    End Function

    Private Function BuildTalbatManualStateFile(settings As TalbatStockSyncSettings, items As List(Of TalbatStockSyncItem), remoteFileName As String, isActiveState As Boolean) As TalbatGeneratedFileInfo
        Dim folderPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TalbatStockSync")
        Directory.CreateDirectory(folderPath)
        Dim fileName = NormalizeTalbatCsvFileName(remoteFileName)
        Dim filePath = Path.Combine(folderPath, fileName)
        Dim utf8WithBom As New UTF8Encoding(True)
        Dim activeValue = If(isActiveState, "1", "0")
        Dim activationThreshold = GetTalbatActivationQtyThreshold(settings)
        Using writer As New StreamWriter(filePath, False, utf8WithBom)
            writer.WriteLine("SKU,Barcode,maximum_sales_quantity,original_Price,active")
            For Each item In items
                Dim effectiveQty = GetTalbatEffectiveItemQuantity(settings, item)
                Dim maximumSalesQty = If(isActiveState, GetTalbatMaximumSalesQuantity(effectiveQty, activationThreshold), 0)
                Dim price = TalbatItemPrice(settings, item)
                Dim barcodeValue = If(settings IsNot Nothing AndAlso settings.IncludeBarcode, item.Barcode, "")
                Dim rowValue = String.Join(",",
                    EscapeTalbatCsvValue(item.ProductCode),
                    EscapeTalbatCsvValue(barcodeValue),
                    maximumSalesQty.ToString(CultureInfo.InvariantCulture),
                    price.ToString("0.00", CultureInfo.InvariantCulture),
                    activeValue)
                writer.WriteLine(rowValue)
            Next
        End Using
        Return New TalbatGeneratedFileInfo With {
            .LocalFilePath = filePath,
            .RemoteFileName = fileName,
            .ItemCount = If(items IsNot Nothing, items.Count, 0)
        }
    End Function

    Private Function ResolveTalbatDeactiveUploadFile(settings As TalbatStockSyncSettings, generatedDeactiveFile As TalbatGeneratedFileInfo) As TalbatGeneratedFileInfo
        If settings Is Nothing OrElse generatedDeactiveFile Is Nothing Then Return generatedDeactiveFile
        If settings.DeactiveFileSourceMode <> TalbatDeactiveSourceOldFile Then Return generatedDeactiveFile

        Dim oldDeactiveFileName = NormalizeTalbatCsvFileName(settings.OldDeactiveFileName)
        Dim inactiveFolderPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TalbatStockSync")
        Directory.CreateDirectory(inactiveFolderPath)

        Dim oldDeactiveFilePath = Path.Combine(inactiveFolderPath, oldDeactiveFileName)
        If Not File.Exists(oldDeactiveFilePath) Then
            Dim rootDeactiveFilePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, oldDeactiveFileName)
            If File.Exists(rootDeactiveFilePath) Then oldDeactiveFilePath = rootDeactiveFilePath
        End If

        If File.Exists(oldDeactiveFilePath) Then
            WriteTalbatSyncLog("Using external deactive file: " & oldDeactiveFilePath)
            Return New TalbatGeneratedFileInfo() With {
                .LocalFilePath = oldDeactiveFilePath,
                .RemoteFileName = generatedDeactiveFile.RemoteFileName,
                .ItemCount = CountTalbatCsvItems(oldDeactiveFilePath)
            }
        End If

        WriteTalbatSyncLog("External deactive file was not found: " & Path.Combine(inactiveFolderPath, oldDeactiveFileName))
        Return generatedDeactiveFile
    End Function

    Private Function CountTalbatCsvItems(filePath As String) As Integer
        Try
            If Not File.Exists(filePath) Then Return 0
            Dim lineCount = 0
            Using reader As New StreamReader(filePath, Encoding.UTF8, True)
                While reader.ReadLine() IsNot Nothing
                    lineCount += 1
                End While
            End Using
            Return Math.Max(0, lineCount - 1)
        Catch ex As Exception
            WriteTalbatSyncLog("Failed to count CSV items for file '" & filePath & "': " & ex.Message)
            Return 0
        End Try
    End Function

    Private Function EscapeTalbatCsvValue(value As String) As String
        Dim clean = (value & "").Trim()
        If clean.Contains(",") OrElse clean.Contains("""") OrElse clean.Contains(vbCr) OrElse clean.Contains(vbLf) Then
            Return """" & clean.Replace("""", """""") & """"
        End If
        Return clean
    End Function

    Private Function NormalizeTalbatCsvFileName(value As String) As String
        Dim fileName = (value & "").Trim()
        If fileName = "" Then fileName = "assortment_stock"
        For Each invalidChar In Path.GetInvalidFileNameChars()
            fileName = fileName.Replace(invalidChar, "_"c)
        Next
        If Not fileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
            fileName &= ".csv"
        End If
        Return fileName
    End Function

    Private Sub UploadTalbatStockCsv(settings As TalbatStockSyncSettings, filePath As String, remoteFileName As String)
        If String.IsNullOrWhiteSpace(filePath) OrElse Not File.Exists(filePath) Then
            Throw New FileNotFoundException("لم يتم إنشاء ملف الإرسال.")
        End If

        Dim effectiveRemoteFileName = NormalizeTalbatCsvFileName(remoteFileName)
        Dim remoteTarget = BuildTalbatRemoteTarget(settings.FtpUrl, settings.Port, effectiveRemoteFileName)
        If remoteTarget.Protocol = TalbatTransferProtocol.Sftp Then
            WriteTalbatSyncLog("SFTP target: " & remoteTarget.Host & ":" & remoteTarget.Port.ToString() & BuildTalbatRemotePathForLog(remoteTarget.RemoteDirectory, remoteTarget.RemoteFileName))
            UploadTalbatStockViaSftp(settings, filePath, remoteTarget)
        Else
            WriteTalbatSyncLog("FTP target: " & remoteTarget.RequestUri.ToString())
            UploadTalbatStockViaFtp(settings, filePath, remoteTarget.RequestUri)
        End If
        ArchiveTalbatSentFile(filePath, NormalizeTalbatCsvFileName(remoteFileName))
    End Sub

    Private Sub ArchiveTalbatSentFile(filePath As String, remoteFileName As String)
        Dim rows = CountTalbatCsvItems(filePath)
        Dim sentAt = Date.Now
        Dim copyName = ""
        Try
            Dim historyFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TalbatStockSync", "History")
            Directory.CreateDirectory(historyFolder)
            copyName = Path.GetFileNameWithoutExtension(remoteFileName) & "_" & sentAt.ToString("yyyy-MM-dd_HH-mm-ss", CultureInfo.InvariantCulture) & Path.GetExtension(remoteFileName)
            File.Copy(filePath, Path.Combine(historyFolder, copyName), True)
        Catch ex As Exception
            WriteTalbatSyncLog("Could not keep a history copy of the sent file: " & ex.Message)
            copyName = ""
        End Try
        WriteTalbatSyncLog("File sent: " & remoteFileName & " | Rows=" & rows.ToString(CultureInfo.InvariantCulture) & " | " & sentAt.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & If(copyName <> "", " | Copy=History\" & copyName, ""))
    End Sub

    Private Sub UploadTalbatStockViaFtp(settings As TalbatStockSyncSettings, filePath As String, requestUri As Uri)
        Dim fileBytes = File.ReadAllBytes(filePath)

        Dim request = DirectCast(WebRequest.Create(requestUri), FtpWebRequest)
        request.Method = WebRequestMethods.Ftp.UploadFile
        request.Credentials = New NetworkCredential(settings.FtpUsername.Trim(), settings.FtpPassword)
        request.EnableSsl = (settings.FtpUrl & "").Trim().StartsWith("ftps://", StringComparison.OrdinalIgnoreCase)
        request.UseBinary = True
        request.UsePassive = True
        request.KeepAlive = False
        request.ContentLength = fileBytes.Length

        Using requestStream = request.GetRequestStream()
            requestStream.Write(fileBytes, 0, fileBytes.Length)
        End Using

        Using response = DirectCast(request.GetResponse(), FtpWebResponse)
            Dim responseText = (response.StatusDescription & "").Trim()
            If responseText <> "" Then WriteTalbatSyncLog("FTP response: " & responseText)
        End Using
    End Sub

    Private Sub UploadTalbatStockViaSftp(settings As TalbatStockSyncSettings, filePath As String, remoteTarget As TalbatRemoteTarget)
        If String.IsNullOrWhiteSpace(filePath) OrElse Not File.Exists(filePath) Then
            Throw New FileNotFoundException("ملف الرفع غير موجود.", filePath)
        End If

        Dim host = (remoteTarget.Host & "").Trim()
        Dim port = If(remoteTarget.Port > 0, remoteTarget.Port, DefaultTalbatSftpPort)
        Dim username = (settings.FtpUsername & "").Trim()
        Dim password = settings.FtpPassword & ""
        Dim remoteFileName = (remoteTarget.RemoteFileName & "").Trim()
        Dim remoteDirectory = NormalizeTalbatRemoteDirectory(remoteTarget.RemoteDirectory)
        If remoteDirectory = "" Then remoteDirectory = "assortment"

        Const MaxAttempts As Integer = 3
        Const RetryDelayMilliseconds As Integer = 5000
        Const ConnectionTimeoutSeconds As Integer = 120
        Const CommandTimeoutMinutes As Integer = 5
        Const KeepAliveSeconds As Integer = 30
        Dim lastException As Exception = Nothing
        For attempt = 1 To MaxAttempts
            Try
                WriteTalbatSyncLog("SFTP connection attempt " & attempt.ToString() & " of " & MaxAttempts.ToString() & " to " & host & ":" & port.ToString())
                Dim auth As New PasswordAuthenticationMethod(username, password)
                Dim keyboardAuth As New KeyboardInteractiveAuthenticationMethod(username)
                AddHandler keyboardAuth.AuthenticationPrompt, Sub(sender As Object, e As AuthenticationPromptEventArgs)
                    For Each prompt As AuthenticationPrompt In e.Prompts
                        prompt.Response = password
                    Next
                End Sub
                Dim sshConnectionInfo = New ConnectionInfo(host, port, username, auth, keyboardAuth)
                sshConnectionInfo.Timeout = TimeSpan.FromSeconds(ConnectionTimeoutSeconds)
                Using sftp As New SftpClient(sshConnectionInfo)
                    sftp.OperationTimeout = TimeSpan.FromMinutes(CommandTimeoutMinutes)
                    sftp.KeepAliveInterval = TimeSpan.FromSeconds(KeepAliveSeconds)
                    sftp.Connect()
                    If Not sftp.IsConnected Then
                        Throw New InvalidOperationException("Failed to connect to SFTP server.")
                    End If
                    WriteTalbatSyncLog("SFTP connected successfully. Working directory=" & sftp.WorkingDirectory)
                    ChangeToTalbatSftpDirectory(sftp, remoteDirectory)
                    WriteTalbatSyncLog("SFTP changed directory to " & sftp.WorkingDirectory)
                    Using uploadStream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                        sftp.UploadFile(uploadStream, remoteFileName, True)
                    End Using
                    WriteTalbatSyncLog("SFTP upload completed: " & BuildTalbatRemotePathForLog(remoteDirectory, remoteFileName))
                    LogTalbatSftpServerState(sftp, remoteFileName, New FileInfo(filePath).Length)
                    sftp.Disconnect()
                End Using
                Return
            Catch ex As Exception
                lastException = ex
                WriteTalbatSyncLog("SFTP attempt " & attempt.ToString() & " failed: " & ex.Message)
                If ex.InnerException IsNot Nothing Then WriteTalbatSyncLog("SFTP inner exception: " & ex.InnerException.Message)
                If attempt < MaxAttempts Then
                    WriteTalbatSyncLog("Retrying SFTP after " & (RetryDelayMilliseconds \ 1000).ToString() & " seconds.")
                    Thread.Sleep(RetryDelayMilliseconds)
                End If
            End Try
        Next
        Throw New InvalidOperationException("فشل رفع الملف على سيرفر SFTP بعد " & MaxAttempts.ToString() & " محاولات.", lastException)
    End Sub

    Private Sub LogTalbatSftpServerState(sftp As SftpClient, uploadFileName As String, localLength As Long)
        Try
            WriteTalbatSyncLog("SFTP server version: " & sftp.ConnectionInfo.ServerVersion)
            ' فحص جاهزية الملف الذي تم رفعه: هل هو موجود؟ وبكام حجمه؟
            If sftp.Exists(uploadFileName) Then
                Dim uploadedAttrs = sftp.GetAttributes(uploadFileName)
                Dim sizeCheck As String = If(uploadedAttrs.Size = localLength, "OK", "MISMATCH")
                WriteTalbatSyncLog("SFTP server file check: " & uploadFileName & " | ServerSize=" & uploadedAttrs.Size.ToString(CultureInfo.InvariantCulture) & " | LocalSize=" & localLength.ToString(CultureInfo.InvariantCulture) & " | " & sizeCheck & " | ServerTime=" & uploadedAttrs.LastWriteTime.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture))
            Else
                WriteTalbatSyncLog("SFTP server file check: " & uploadFileName & " was already removed from the folder right after upload (picked up by the server).")
            End If
            ' اعرض محتويات المجلد الحالي والمجلد الأب.
            LogTalbatSftpFolderListing(sftp, sftp.WorkingDirectory)
            Dim parentFolder = sftp.WorkingDirectory.TrimEnd("/"c)
            Dim slashIndex = parentFolder.LastIndexOf("/"c)
            If slashIndex > 0 Then LogTalbatSftpFolderListing(sftp, parentFolder.Substring(0, slashIndex))
            Dim waitSeconds As Integer = If(Thread.CurrentThread.IsBackground, 30, 10)
            Thread.Sleep(waitSeconds * 1000)
            If sftp.Exists(uploadFileName) Then
                WriteTalbatSyncLog("SFTP after " & waitSeconds.ToString() & "s: " & uploadFileName & " is still in the folder (not picked up yet).")
            Else
                WriteTalbatSyncLog("SFTP after " & waitSeconds.ToString() & "s: " & uploadFileName & " was removed from the folder (picked up by the server).")
            End If
            ' Also show whether the server replied with an error/status file.
            LogTalbatSftpFolderListing(sftp, sftp.WorkingDirectory)
        Catch ex As Exception
            WriteTalbatSyncLog("SFTP server check failed: " & ex.Message)
        End Try
    End Sub

    Private Sub LogTalbatSftpFolderListing(sftp As SftpClient, folderPath As String)
        Try
            Dim entries = sftp.ListDirectory(folderPath) _
                .Where(Function(f) f.Name <> "." AndAlso f.Name <> "..") _
                .OrderByDescending(Function(f) f.LastWriteTime) _
                .ToList()
            WriteTalbatSyncLog("SFTP folder " & folderPath & " contains " & entries.Count.ToString(CultureInfo.InvariantCulture) & " item(s):")
            For Each entry In entries.Take(20)
                WriteTalbatSyncLog("   " & If(entry.IsDirectory, "[DIR] ", "") & entry.Name & " | Size=" & entry.Length.ToString(CultureInfo.InvariantCulture) & " | Time=" & entry.LastWriteTime.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture))
            Next
            ' لو في ملف بتقول إن أي خطأ حصل فعلًا، بنطبعه عشان نعرفه ونصلحه بدل ما نظن الملف كان صح.
            For Each feedback In entries.Where(Function(f) Not f.IsDirectory AndAlso f.Length > 0 AndAlso f.Length <= 65536 AndAlso f.LastWriteTime >= Date.Now.AddDays(-1) AndAlso IsTalbatFeedbackFileName(f.Name)).Take(3)
                WriteTalbatSyncLog("SFTP server feedback file " & feedback.FullName & ":")
                For Each feedbackLine In sftp.ReadAllLines(feedback.FullName).Take(30)
                    WriteTalbatSyncLog("   > " & feedbackLine)
                Next
            Next
        Catch ex As Exception
            WriteTalbatSyncLog("SFTP could not list " & folderPath & ": " & ex.Message)
        End Try
    End Sub

    Private Function IsTalbatFeedbackFileName(fileName As String) As Boolean
        Dim name = (fileName & "").ToLowerInvariant()
        Return name.Contains("error") OrElse name.Contains("fail") OrElse name.Contains("reject") OrElse
               name.Contains("result") OrElse name.Contains("report") OrElse name.Contains("response") OrElse
               name.Contains("log") OrElse name.EndsWith(".err", StringComparison.Ordinal)
    End Function

    Private Sub ChangeToTalbatSftpDirectory(sftp As SftpClient, remoteDirectory As String)
        Dim normalizedDirectory = NormalizeTalbatRemoteDirectory(remoteDirectory)
        If normalizedDirectory = "" Then Exit Sub
        If normalizedDirectory.StartsWith("/", StringComparison.Ordinal) Then
            sftp.ChangeDirectory("/")
        End If

        For Each remoteDirectoryPart In normalizedDirectory.Split("/"c)
            Dim part = remoteDirectoryPart.Trim()
            If part = "" Then Continue For
            If Not sftp.Exists(part) Then sftp.CreateDirectory(part)
            sftp.ChangeDirectory(part)
        Next
    End Sub

    Private Function BuildTalbatRemoteTarget(baseUrl As String, port As Integer, defaultFileName As String) As TalbatRemoteTarget
        Dim raw = (baseUrl & "").Trim()
        If raw = "" Then
            Throw New InvalidOperationException("الرجاء إدخال عنوان السيرفر.")
        End If

        If Not raw.Contains("://") Then
            If raw.IndexOf("sftp", StringComparison.OrdinalIgnoreCase) >= 0 Then
                raw = "sftp://" & raw
            Else
                raw = "ftp://" & raw
            End If
        End If

        If raw.StartsWith("ftps://", StringComparison.OrdinalIgnoreCase) Then
            raw = "ftp://" & raw.Substring("ftps://".Length)
        End If

        Dim targetUri As New Uri(raw, UriKind.Absolute)
        Dim protocol = If(targetUri.Scheme.Equals("sftp", StringComparison.OrdinalIgnoreCase),
                          TalbatTransferProtocol.Sftp,
                          TalbatTransferProtocol.Ftp)

        If protocol = TalbatTransferProtocol.Sftp Then
            Dim absolutePath = (targetUri.AbsolutePath & "").Trim()
            Dim remoteDirectory = ""
            Dim remoteFileName = defaultFileName
            If absolutePath <> "" AndAlso absolutePath <> "/" Then
                Dim normalizedSftpPath = absolutePath.Replace("\"c, "/"c)
                If normalizedSftpPath.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                    Dim lastSlash = normalizedSftpPath.LastIndexOf("/"c)
                    If lastSlash >= 0 Then remoteDirectory = normalizedSftpPath.Substring(0, lastSlash)
                Else
                    remoteDirectory = normalizedSftpPath
                End If
            End If
            Return New TalbatRemoteTarget With {
                .Protocol = protocol,
                .Host = targetUri.Host,
                .Port = If(port > 0, port, If(targetUri.Port > 0, targetUri.Port, DefaultTalbatSftpPort)),
                .RemoteDirectory = NormalizeTalbatRemoteDirectory(remoteDirectory),
                .RemoteFileName = remoteFileName
            }
        End If

        Dim builder As New UriBuilder(targetUri)
        If port > 0 Then
            builder.Port = port
        End If

        Dim uriPath = (targetUri.AbsolutePath & "").Trim()
        If uriPath.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
            Dim lastSlash = builder.Path.LastIndexOf("/"c)
            If lastSlash >= 0 Then
                builder.Path = builder.Path.Substring(0, lastSlash + 1) & defaultFileName
            Else
                builder.Path = "/" & defaultFileName
            End If
            Return New TalbatRemoteTarget With {
                .Protocol = protocol,
                .RequestUri = builder.Uri
            }
        End If

        Dim existingPath = builder.Path
        If String.IsNullOrWhiteSpace(existingPath) OrElse existingPath = "/" Then
            builder.Path = "/" & defaultFileName
        Else
            builder.Path = existingPath.TrimEnd("/"c) & "/" & defaultFileName
        End If

        Return New TalbatRemoteTarget With {
            .Protocol = protocol,
            .RequestUri = builder.Uri
        }
    End Function

    Private Function NormalizeTalbatRemoteDirectory(remoteDirectory As String) As String
        Dim cleaned = (remoteDirectory & "").Trim().Replace("\"c, "/"c)
        Do While cleaned.EndsWith("/", StringComparison.Ordinal)
            cleaned = cleaned.Substring(0, cleaned.Length - 1)
        Loop
        Return cleaned
    End Function

    Private Function BuildTalbatRemotePathForLog(remoteDirectory As String, remoteFileName As String) As String
        Dim folder = NormalizeTalbatRemoteDirectory(remoteDirectory)
        Dim fileName = (remoteFileName & "").Trim()
        If fileName = "" Then fileName = "assortment_stock.csv"
        If folder = "" OrElse folder = "/" Then Return "/" & fileName
        Return folder & "/" & fileName
    End Function

    Private Sub PersistTalbatStockSyncResult(connectionString As String, companyId As Integer, result As TalbatStockSyncRunResult)
        If String.IsNullOrWhiteSpace(connectionString) OrElse companyId <= 0 OrElse result Is Nothing Then Exit Sub

        EnsureTalbatStockSyncSchema(connectionString)

        Using con As New SqlConnection(connectionString)
            con.Open()
            Using cmd As New SqlCommand("
UPDATE dbo.Company
SET TalbatLastStatus=@TalbatLastStatus,
    TalbatLastSentAt=CASE
        WHEN @TalbatLastSentAt IS NULL THEN TalbatLastSentAt
        ELSE @TalbatLastSentAt
    END
WHERE ID=@ID", con)
                cmd.Parameters.AddWithValue("@TalbatLastStatus", LimitTalbatStatusText(result.Message))
                cmd.Parameters.AddWithValue("@TalbatLastSentAt", If(result.Success AndAlso result.SentAt.HasValue, CType(result.SentAt.Value, Object), DBNull.Value))
                cmd.Parameters.AddWithValue("@ID", companyId)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        WriteTalbatSyncLog("Status persisted to company settings.")
    End Sub

    Private Function GetTalbatExceptionMessage(ex As Exception) As String
        If ex Is Nothing Then Return ""
        Dim messages As New List(Of String)
        Dim currentEx = ex
        Do While currentEx IsNot Nothing AndAlso messages.Count < 5
            Dim msg = (currentEx.Message & "").Trim()
            If msg <> "" AndAlso Not messages.Contains(msg) Then messages.Add(msg)
            currentEx = currentEx.InnerException
        Loop
        Return String.Join(" | ", messages.ToArray())
    End Function

    Private Function LimitTalbatStatusText(value As String) As String
        Dim statusText = (value & "").Trim()
        If statusText.Length <= 500 Then Return statusText
        Return statusText.Substring(0, 500).Trim()
    End Function
End Module

' Builds and applies a barcode migration for products matched to a source program, and drives the
' source-selection part of the migration form. GeniusBarcodesPrepare opens the connection,
' bulk-loads source item keys, barcode entries and raw barcodes into session temp tables, works
' out scope, ownership and new card values in SQL, and returns counts as a preview.
' GeniusBarcodesApply must then run on that same still-open connection, because it reads those
' temp tables, backs up the affected rows and rewrites barcodes in one transaction. Two shared
' helpers run batches and bulk copies. The UI handlers keep connection fields, hint labels and
' mapping templates in step with the selected source program radio button.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows.Forms

Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

    Private _rxFolderCache As String = ""
    Private _rxItemsFolder As String = ""
    Private _rxCodeWarnings As New List(Of String)()
    Private _rxCodeMax As Integer = 50
    Private _isAdjustingTargetEntitySelection As Boolean = False

    ''' <summary>
    ''' Must be given a closed connection, since it opens it. The temp tables it creates live only
    ''' as long as this connection's session, so GeniusBarcodesApply has to use the same connection
    ''' afterwards. It returns only counts and changes no permanent table.
    ''' </summary>
    Private Function GeniusBarcodesPrepare(connection As SqlConnection, source As GeniusBarcodesSource) As GeniusBarcodesSummary
        connection.Open()
        ' The temp tables use COLLATE DATABASE_DEFAULT so that joins against dbo.Product and
        ' dbo.ProductBarcode columns do not fail when the tempdb collation differs from the
        ' database's.
        GeniusBarcodesExec(connection, Nothing,
            "CREATE TABLE #GbSrcItems (CodeKey NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL);" & vbLf &
            "CREATE TABLE #GbSrc (CodeKey NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL, Barcode NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL, InsertedAt DATETIME NULL, ObjectId INT NOT NULL);" & vbLf &
            "CREATE TABLE #GbSrcRaw (Barcode NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL);")

        Dim itemKeysTable As New DataTable()
        itemKeysTable.Columns.Add("CodeKey", GetType(String))
        ' Keys longer than 100 characters are cut to fit the NVARCHAR(100) column, the same width
        ' the SQL side casts its normalized product codes to, so a 120-character key is compared
        ' on its first 100 characters only.
        For Each key As String In source.ItemKeys
            itemKeysTable.Rows.Add(If(key.Length > 100, key.Substring(0, 100), key))
        Next

        Dim entriesTable As New DataTable()
        entriesTable.Columns.Add("CodeKey", GetType(String))
        entriesTable.Columns.Add("Barcode", GetType(String))
        entriesTable.Columns.Add("InsertedAt", GetType(DateTime))
        entriesTable.Columns.Add("ObjectId", GetType(Integer))
        ' Each entry is (code key, barcode, time recorded, object id). A missing time becomes
        ' DBNull so the NULL column accepts it, and such rows sort after dated ones when ranking
        ' newest first.
        For Each entry As Tuple(Of String, String, DateTime?, Integer) In source.Entries
            entriesTable.Rows.Add(If(entry.Item1.Length > 100, entry.Item1.Substring(0, 100), entry.Item1), entry.Item2, If(entry.Item3.HasValue, CObj(entry.Item3.Value), DBNull.Value), entry.Item4)
        Next

        Dim rawTable As New DataTable()
        rawTable.Columns.Add("Barcode", GetType(String))
        For Each rawBarcode As String In source.RawBarcodes
            rawTable.Rows.Add(rawBarcode)
        Next

        ' The loads happen before the index statements in the next batch, so the tables are filled
        ' while still unindexed. An empty list is skipped by the helper and leaves its table
        ' empty; an empty key list therefore gives an empty scope and all-zero changes.
        GeniusBarcodesBulkCopy(connection, "#GbSrcItems", itemKeysTable)
        GeniusBarcodesBulkCopy(connection, "#GbSrc", entriesTable)
        GeniusBarcodesBulkCopy(connection, "#GbSrcRaw", rawTable)

        ' The batch builds these tables in order. #GbScope holds products whose ProductCode,
        ' trimmed, stripped of spaces, tabs, CR and LF and upper-cased, equals a source key, so '
        ' ab 12' matches 'AB12'. #GbOutside holds barcodes on any card or list of an out-of-scope
        ' product. #GbPair has one row per scoped product and source barcode, marked Blocked when
        ' the barcode is outside. Unblocked pairs are ranked per barcode by InsertedAt, then
        ' ObjectId, then PID, newest first. If PID 5 and PID 9 share a barcode with equal times
        ' and ObjectIds 12 and 30, PID 9's row wins. Blocked pairs keep Winner 0.
        Dim sql As String =
            "CREATE INDEX IX_GbSrc_Key ON #GbSrc (CodeKey);" & vbLf &
            "CREATE CLUSTERED INDEX IX_GbSrcItems ON #GbSrcItems (CodeKey);" & vbLf &
            "CREATE CLUSTERED INDEX IX_GbSrcRaw ON #GbSrcRaw (Barcode);" & vbLf &
            vbLf &
            "-- Items that came from the source (same code)." & vbLf &
            "CREATE TABLE #GbScope (PID INT NOT NULL PRIMARY KEY, CodeKey NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL, CurCard NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL, ShortCode NVARCHAR(200) COLLATE DATABASE_DEFAULT NULL);" & vbLf &
            "INSERT INTO #GbScope (PID, CodeKey, CurCard, ShortCode)" & vbLf &
            "SELECT p.PID, k.CodeKey, LTRIM(RTRIM(ISNULL(p.Barcode, N''))), LTRIM(RTRIM(p.ShortCode))" & vbLf &
            "FROM dbo.Product p" & vbLf &
            "CROSS APPLY (SELECT CAST(UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(p.ProductCode, N''))), N' ', N''), CHAR(9), N''), CHAR(10), N''), CHAR(13), N'')) AS NVARCHAR(100)) AS CodeKey) k" & vbLf &
            "WHERE EXISTS (SELECT 1 FROM #GbSrcItems s WHERE s.CodeKey = k.CodeKey);" & vbLf &
            "CREATE INDEX IX_GbScope_Key ON #GbScope (CodeKey);" & vbLf &
            vbLf &
            "-- Barcodes held by items made in the new program: never taken from them." & vbLf &
            "SELECT DISTINCT x.Barcode INTO #GbOutside" & vbLf &
            "FROM (SELECT CAST(LTRIM(RTRIM(p.Barcode)) AS NVARCHAR(100)) COLLATE DATABASE_DEFAULT AS Barcode FROM dbo.Product p" & vbLf &
            "      WHERE LTRIM(RTRIM(ISNULL(p.Barcode, N''))) <> N'' AND NOT EXISTS (SELECT 1 FROM #GbScope sc WHERE sc.PID = p.PID)" & vbLf &
            "      UNION ALL" & vbLf &
            "      SELECT CAST(b.Barcode AS NVARCHAR(100)) COLLATE DATABASE_DEFAULT FROM dbo.ProductBarcode b" & vbLf &
            "      WHERE NOT EXISTS (SELECT 1 FROM #GbScope sc WHERE sc.PID = b.ProductID)) x;" & vbLf &
            "CREATE UNIQUE CLUSTERED INDEX IX_GbOutside ON #GbOutside (Barcode);" & vbLf &
            vbLf &
            "-- Item + barcode from the source; a barcode recorded for several items goes to the one it was recorded for last." & vbLf &
            "SELECT sc.PID, s.Barcode, MAX(s.InsertedAt) AS InsertedAt, MAX(s.ObjectId) AS ObjectId," & vbLf &
            "       CAST(0 AS BIT) AS Winner, CAST(CASE WHEN o.Barcode IS NULL THEN 0 ELSE 1 END AS BIT) AS Blocked" & vbLf &
            "INTO #GbPair" & vbLf &
            "FROM #GbSrc s" & vbLf &
            "INNER JOIN #GbScope sc ON sc.CodeKey = s.CodeKey" & vbLf &
            "LEFT JOIN #GbOutside o ON o.Barcode = s.Barcode" & vbLf &
            "GROUP BY sc.PID, s.Barcode, o.Barcode;" & vbLf &
            ";WITH r AS (SELECT Winner, ROW_NUMBER() OVER (PARTITION BY Barcode ORDER BY InsertedAt DESC, ObjectId DESC, PID DESC) AS RowNo FROM #GbPair WHERE Blocked = 0)" & vbLf &
            "UPDATE r SET Winner = CASE WHEN RowNo = 1 THEN 1 ELSE 0 END;" & vbLf &
            "CREATE CLUSTERED INDEX IX_GbPair ON #GbPair (PID, Barcode);" & vbLf &
            vbLf &
            "-- Barcodes users added in the new program (never in the source) stay." & vbLf &
            "SELECT b.ID, b.ProductID AS PID, CAST(b.Barcode AS NVARCHAR(100)) COLLATE DATABASE_DEFAULT AS Barcode INTO #GbKeep" & vbLf &
            "FROM dbo.ProductBarcode b" & vbLf &
            "INNER JOIN #GbScope sc ON sc.PID = b.ProductID" & vbLf &
            "WHERE NOT EXISTS (SELECT 1 FROM #GbSrcRaw r WHERE r.Barcode = b.Barcode);" & vbLf &
            "CREATE UNIQUE CLUSTERED INDEX IX_GbKeep ON #GbKeep (ID);" & vbLf &
            vbLf &
            "-- Card: a barcode a user typed on the card stays; else the latest source barcode; else the latest kept one." & vbLf &
            "DECLARE @CardLength INT = ISNULL((SELECT CASE WHEN t.name LIKE N'n%' THEN c.max_length / 2 ELSE c.max_length END" & vbLf &
            "                                  FROM sys.columns c INNER JOIN sys.types t ON t.user_type_id = c.user_type_id" & vbLf &
            "                                  WHERE c.object_id = OBJECT_ID(N'dbo.Product') AND c.name = N'Barcode'), 30);" & vbLf &
            "SELECT sc.PID, sc.CurCard," & vbLf &
            "       CAST(COALESCE(" & vbLf &
            "           CASE WHEN sc.CurCard <> N''" & vbLf &
            "                 AND NOT EXISTS (SELECT 1 FROM #GbSrcRaw r WHERE r.Barcode = sc.CurCard)" & vbLf &
            "                 AND NOT EXISTS (SELECT 1 FROM #GbOutside o WHERE o.Barcode = sc.CurCard)" & vbLf &
            "                 AND NOT EXISTS (SELECT 1 FROM dbo.ProductBarcode b WHERE b.Barcode = sc.CurCard AND b.ProductID <> sc.PID)" & vbLf &
            "                THEN sc.CurCard END," & vbLf &
            "           (SELECT TOP 1 w.Barcode FROM #GbPair w WHERE w.PID = sc.PID AND w.Winner = 1 AND LEN(w.Barcode) <= @CardLength ORDER BY w.InsertedAt DESC, w.ObjectId DESC)," & vbLf &
            "           (SELECT TOP 1 k.Barcode FROM #GbKeep k WHERE k.PID = sc.PID AND LEN(k.Barcode) <= @CardLength ORDER BY k.ID DESC)," & vbLf &
            "           N'') AS NVARCHAR(100)) COLLATE DATABASE_DEFAULT AS NewCard" & vbLf &
            "INTO #GbTarget" & vbLf &
            "FROM #GbScope sc;" & vbLf &
            "CREATE UNIQUE CLUSTERED INDEX IX_GbTarget ON #GbTarget (PID);" & vbLf &
            vbLf &
            "SELECT" & vbLf &
            "    (SELECT COUNT(*) FROM dbo.Product) AS ProductsTotal," & vbLf &
            "    (SELECT COUNT(*) FROM #GbScope) AS ScopeItems," & vbLf &
            "    (SELECT COUNT(*) FROM #GbPair w WHERE w.Winner = 1 AND NOT EXISTS (SELECT 1 FROM dbo.ProductBarcode b WHERE b.ProductID = w.PID AND b.Barcode = w.Barcode))" & vbLf &
            "      + (SELECT COUNT(*) FROM #GbTarget t WHERE t.NewCard <> N'' AND NOT EXISTS (SELECT 1 FROM #GbPair w WHERE w.PID = t.PID AND w.Barcode = t.NewCard AND w.Winner = 1)" & vbLf &
            "                                          AND NOT EXISTS (SELECT 1 FROM dbo.ProductBarcode b WHERE b.ProductID = t.PID AND b.Barcode = t.NewCard)) AS RowsToAdd," & vbLf &
            "    (SELECT COUNT(*) FROM dbo.ProductBarcode b INNER JOIN #GbScope sc ON sc.PID = b.ProductID" & vbLf &
            "     WHERE NOT EXISTS (SELECT 1 FROM #GbKeep k WHERE k.ID = b.ID)" & vbLf &
            "       AND NOT EXISTS (SELECT 1 FROM #GbPair w WHERE w.PID = b.ProductID AND w.Barcode = b.Barcode AND w.Winner = 1)" & vbLf &
            "       AND NOT EXISTS (SELECT 1 FROM #GbTarget t WHERE t.PID = b.ProductID AND t.NewCard = b.Barcode)) AS RowsToDelete," & vbLf &
            "    (SELECT COUNT(*) FROM #GbTarget WHERE NewCard <> CurCard) AS CardsToChange," & vbLf &
            "    (SELECT COUNT(*) FROM #GbTarget WHERE NewCard = N'') AS ItemsWithoutBarcode," & vbLf &
            "    (SELECT COUNT(*) FROM #GbKeep) AS ManualKept," & vbLf &
            "    (SELECT COUNT(*) FROM #GbPair WHERE Blocked = 0 AND Winner = 0) AS LostToNewerItem," & vbLf &
            "    (SELECT COUNT(*) FROM #GbPair WHERE Blocked = 1) AS BlockedByNewItems," & vbLf &
            "    (SELECT COUNT(*) FROM #GbScope sc" & vbLf &
            "     WHERE LEN(sc.ShortCode) >= 8 AND sc.ShortCode NOT LIKE N'%[^0-9]%'" & vbLf &
            "       AND (EXISTS (SELECT 1 FROM #GbPair w WHERE w.Barcode = sc.ShortCode AND w.Winner = 1 AND w.PID <> sc.PID)" & vbLf &
            "            OR EXISTS (SELECT 1 FROM #GbOutside o WHERE o.Barcode = sc.ShortCode)" & vbLf &
            "            OR EXISTS (SELECT 1 FROM #GbKeep k WHERE k.Barcode = sc.ShortCode AND k.PID <> sc.PID))) AS ShortCodesToClear;"

        ' #GbKeep holds list rows of scoped products whose barcode never appears in the raw
        ' source, so user-added barcodes survive. NewCard keeps the current card when it is
        ' non-empty and is not in the raw source, not outside, and not on another product's list.
        ' Otherwise it takes the newest winning barcode, then the kept barcode with the highest
        ' ID, then ''. Candidates longer than @CardLength are skipped. That length is read from
        ' Product.Barcode and halved for n-types, whose max_length is in bytes: NVARCHAR(50) gives
        ' 100/2 = 50. It is 30 if the column is not found.
        Dim summary As New GeniusBarcodesSummary()
        Using command As New SqlCommand(sql, connection)
            command.CommandTimeout = 600
            ' Only the final SELECT of the batch yields a result set, so the loop walks every
            ' result and reads the one that has columns; if none is read, the summary keeps its
            ' defaults. RowsToAdd counts winners missing from their own product's list, plus
            ' non-empty new cards that are neither winners nor listed. RowsToDelete uses the same
            ' filter as the DELETE in GeniusBarcodesApply. ShortCodesToClear counts all-digit
            ' short codes of at least 8 characters that another product wins or keeps, or that
            ' appear in #GbOutside.
            Using reader As SqlDataReader = command.ExecuteReader()
                Do
                    If reader.FieldCount > 0 AndAlso reader.Read() Then
                        summary.ProductsTotal = Convert.ToInt32(reader("ProductsTotal"))
                        summary.ScopeItems = Convert.ToInt32(reader("ScopeItems"))
                        summary.RowsToAdd = Convert.ToInt32(reader("RowsToAdd"))
                        summary.RowsToDelete = Convert.ToInt32(reader("RowsToDelete"))
                        summary.CardsToChange = Convert.ToInt32(reader("CardsToChange"))
                        summary.ItemsWithoutBarcode = Convert.ToInt32(reader("ItemsWithoutBarcode"))
                        summary.ManualKept = Convert.ToInt32(reader("ManualKept"))
                        summary.LostToNewerItem = Convert.ToInt32(reader("LostToNewerItem"))
                        summary.BlockedByNewItems = Convert.ToInt32(reader("BlockedByNewItems"))
                        summary.ShortCodesToClear = Convert.ToInt32(reader("ShortCodesToClear"))
                    End If
                Loop While reader.NextResult()
            End Using
        End Using
        Return summary
    End Function

    ''' <summary>
    ''' Relies on the temp tables left by GeniusBarcodesPrepare on this same open connection;
    ''' calling it first, or on another connection, fails on the missing #Gb tables. All changes,
    ''' the backup tables included, sit in one transaction, so any failure rolls them back and
    ''' rethrows to the caller.
    ''' </summary>
    Private Function GeniusBarcodesApply(connection As SqlConnection, progress As IProgress(Of String)) As GeniusBarcodesApplyResult
        Dim result As New GeniusBarcodesApplyResult()
        ' The invariant culture keeps the Gregorian calendar whatever the user's culture is. The
        ' stamp, to the second, makes each run's pair of backup table names distinct, and the
        ' names are returned in the result.
        Dim stamp As String = DateTime.Now.ToString("yyyyMMdd_HHmmss", CultureInfo.InvariantCulture)
        result.BackupCardTable = "Bak_Barcodes_Card_" & stamp
        result.BackupListTable = "Bak_Barcodes_List_" & stamp
        ' Set before the transaction and kept for the session: a statement that waits more than
        ' 120000 ms, two minutes, on a lock fails instead of waiting indefinitely, and the error
        ' lands in the rollback below.
        GeniusBarcodesExec(connection, Nothing, "SET LOCK_TIMEOUT 120000;")
        Using transaction As SqlTransaction = connection.BeginTransaction()
            Try
                progress.Report("- نسخة احتياطية...")
                ' Backs up the card fields and the full list rows of every scoped product before
                ' anything changes. The generated names pass through EscapeSqlIdentifier before
                ' being joined into the SQL.
                GeniusBarcodesExec(connection, transaction, "SELECT p.PID, p.ProductCode, p.Barcode, p.ShortCode INTO dbo." & EscapeSqlIdentifier(result.BackupCardTable) & " FROM dbo.Product p WHERE p.PID IN (SELECT PID FROM #GbScope);SELECT b.* INTO dbo." & EscapeSqlIdentifier(result.BackupListTable) & " FROM dbo.ProductBarcode b WHERE b.ProductID IN (SELECT PID FROM #GbScope);")
                Dim triggerDisabled As Boolean = False
                ' The audit trigger is disabled only if it exists and is enabled. The flag ensures
                ' that only a trigger this method turned off is turned back on.
                Using command As New SqlCommand("SELECT COUNT(1) FROM sys.triggers WHERE name = N'tr_Product_ChangeAudit' AND parent_id = OBJECT_ID(N'dbo.Product') AND is_disabled = 0", connection, transaction)
                    If Convert.ToInt32(command.ExecuteScalar()) > 0 Then
                        GeniusBarcodesExec(connection, transaction, "DISABLE TRIGGER dbo.tr_Product_ChangeAudit ON dbo.Product;")
                        triggerDisabled = True
                    End If
                End Using
                progress.Report("- شيل الباركودات الغلط والقديمة...")
                ' Deletes run first so that barcodes removed here are free again for the inserts
                ' below, which skip any barcode still present anywhere in ProductBarcode. A scoped
                ' list row survives if it is kept, is a winner for its own product, or equals that
                ' product's new card.
                result.Deleted = GeniusBarcodesExec(connection, transaction,
                    "DELETE b" & vbLf &
                    "FROM dbo.ProductBarcode b" & vbLf &
                    "INNER JOIN #GbScope sc ON sc.PID = b.ProductID" & vbLf &
                    "WHERE NOT EXISTS (SELECT 1 FROM #GbKeep k WHERE k.ID = b.ID)" & vbLf &
                    "  AND NOT EXISTS (SELECT 1 FROM #GbPair w WHERE w.PID = b.ProductID AND w.Barcode = b.Barcode AND w.Winner = 1)" & vbLf &
                    "  AND NOT EXISTS (SELECT 1 FROM #GbTarget t WHERE t.PID = b.ProductID AND t.NewCard = b.Barcode);")
                progress.Report("- تسجيل الباركودات...")
                ' Winning pairs are inserted in PID, InsertedAt, ObjectId order, so within one
                ' product the older source barcodes get lower IDs. A winner already listed under
                ' any product, its own included, is skipped. The actual count can therefore be
                ' lower than the preview's RowsToAdd, which only checks the product's own list.
                result.Added = GeniusBarcodesExec(connection, transaction,
                    "INSERT INTO dbo.ProductBarcode (ProductID, Barcode)" & vbLf &
                    "SELECT w.PID, w.Barcode" & vbLf &
                    "FROM #GbPair w" & vbLf &
                    "WHERE w.Winner = 1" & vbLf &
                    "  AND NOT EXISTS (SELECT 1 FROM dbo.ProductBarcode b WHERE b.Barcode = w.Barcode)" & vbLf &
                    "ORDER BY w.PID, w.InsertedAt, w.ObjectId;")
                ' An empty new card is stored as NULL. The trimmed comparison leaves untouched any
                ' card that differs only by surrounding spaces, or by NULL versus empty, so
                ' CardsChanged counts only real changes.
                result.CardsChanged = GeniusBarcodesExec(connection, transaction,
                    "UPDATE p" & vbLf &
                    "SET p.Barcode = NULLIF(t.NewCard, N'')" & vbLf &
                    "FROM dbo.Product p" & vbLf &
                    "INNER JOIN #GbTarget t ON t.PID = p.PID" & vbLf &
                    "WHERE LTRIM(RTRIM(ISNULL(p.Barcode, N''))) <> t.NewCard;")
                ' Adds the new card to the list when no row holds that barcode yet. It runs after
                ' the winners insert, so a card that is also a winning pair is not inserted a
                ' second time.
                result.Added += GeniusBarcodesExec(connection, transaction,
                    "INSERT INTO dbo.ProductBarcode (ProductID, Barcode)" & vbLf &
                    "SELECT t.PID, t.NewCard" & vbLf &
                    "FROM #GbTarget t" & vbLf &
                    "WHERE t.NewCard <> N''" & vbLf &
                    "  AND NOT EXISTS (SELECT 1 FROM dbo.ProductBarcode b WHERE b.Barcode = t.NewCard);")
                ' Clears an all-digit short code of 8 or more characters when another product now
                ' lists it as a barcode. Unlike the preview, this checks the real ProductBarcode
                ' table after the inserts above.
                result.ShortCodesCleared = GeniusBarcodesExec(connection, transaction,
                    "UPDATE p" & vbLf &
                    "SET p.ShortCode = NULL" & vbLf &
                    "FROM dbo.Product p" & vbLf &
                    "INNER JOIN #GbScope sc ON sc.PID = p.PID" & vbLf &
                    "WHERE LEN(sc.ShortCode) >= 8 AND sc.ShortCode NOT LIKE N'%[^0-9]%'" & vbLf &
                    "  AND EXISTS (SELECT 1 FROM dbo.ProductBarcode b WHERE b.Barcode = sc.ShortCode AND b.ProductID <> p.PID);")
                ' The trigger is re-enabled inside the transaction just before commit, so the
                ' committed state has it back on.
                If triggerDisabled Then GeniusBarcodesExec(connection, transaction, "ENABLE TRIGGER dbo.tr_Product_ChangeAudit ON dbo.Product;")
                transaction.Commit()
            Catch ex As Exception
                ' A failing rollback is swallowed so that Throw rethrows the original exception
                ' with its stack trace rather than the rollback error.
                Try
                    transaction.Rollback()
                Catch
                End Try
                Throw
            End Try
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Runs a batch, with an optional transaction and a 600-second timeout, and returns
    ''' ExecuteNonQuery's affected-row count. That count is -1 for statements such as SET that
    ''' affect no rows.
    ''' </summary>
    Private Shared Function GeniusBarcodesExec(connection As SqlConnection, transaction As SqlTransaction, sql As String) As Integer
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 600
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Copies a DataTable into a table on the given open connection, mapping columns by name so
    ''' that column order need not match. An empty table returns at once. BulkCopyTimeout 0 removes
    ''' the time limit, and rows are sent in batches of 5000.
    ''' </summary>
    Private Shared Sub GeniusBarcodesBulkCopy(connection As SqlConnection, tableName As String, table As DataTable)
        If table.Rows.Count = 0 Then Return
        Using bulkCopy As New SqlBulkCopy(connection)
            bulkCopy.DestinationTableName = tableName
            bulkCopy.BatchSize = 5000
            bulkCopy.BulkCopyTimeout = 0
            For Each column As DataColumn In table.Columns
                bulkCopy.ColumnMappings.Add(column.ColumnName, column.ColumnName)
            Next
            bulkCopy.WriteToServer(table)
        End Using
    End Sub

    ''' <summary>
    ''' EnsureTargetEntityOptionsConfigured runs once here and again from ResetForm on every load.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        EnsureTargetEntityOptionsConfigured()
    End Sub

    ''' <summary>
    ''' Restores defaults. Checking rdoProgram1 raises its CheckedChanged handler only when the
    ''' value actually changes, so UpdateSourceDatabaseBySelectedProgram is also called directly to
    ''' refresh the UI when program 1 was already selected. The mapping template is loaded for
    ''' programs 1 and 2 and cleared for every other choice, as at the end of that refresh method.
    ''' </summary>
    Public Sub ResetForm()
        chkBasicDataOnly.Checked = True
        chkFullHistory.Checked = False
        rdoProgram1.Checked = True
        txtSourceNotes.Text = ""
        txtExecutionLog.Text = ""
        progressMigration.Value = 0
        btnSaveTemplate.Text = "تهيئة قاعدة الاستقبال"
        txtProgram1Name.Text = "B"
        txtProgram2Name.Text = "ES"
        txtProgram3Name.Text = "RX"
        txtProgram4Name.Text = "Oth"
        lblStatusValue.Text = "جاهز"
        UpdateSourceDatabaseBySelectedProgram()
        EnsureTargetEntityOptionsConfigured()
        ApplyTemporaryScopeSelection()
        ApplySmartTargetEntitySelectionRules()
        If IsProgram1Selected OrElse IsProgram2Selected Then
            LoadTemporaryMappingTemplate()
        Else
            ClearTemporaryMappingTemplate()
        End If
    End Sub

    Private Sub frmDataMigrationCenter_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ResetForm()
    End Sub

    ''' <summary>
    ''' Changing a radio group fires CheckedChanged for both the button being unchecked and the one
    ''' being checked, so each handler acts only for the one becoming checked. Program 1 also fills
    ''' fixed database, user and password values.
    ''' </summary>
    Private Sub rdoProgram1_CheckedChanged(sender As Object, e As EventArgs) Handles rdoProgram1.CheckedChanged
        If rdoProgram1.Checked Then
            txtSourceDatabase.Text = "genius"
            txtSourceUser.Text = "bc"
            txtSourcePassword.Text = "<PROGRAM1_PASSWORD>"
            UpdateSourceDatabaseBySelectedProgram()
        End If
    End Sub

    Private Sub rdoProgram2_CheckedChanged(sender As Object, e As EventArgs) Handles rdoProgram2.CheckedChanged
        If rdoProgram2.Checked Then
            txtSourceDatabase.Text = "stock"
            txtSourceUser.Text = "sa"
            txtSourcePassword.Text = "<PROGRAM2_PASSWORD>"
            UpdateSourceDatabaseBySelectedProgram()
        End If
    End Sub

    ''' <summary>
    ''' The program 3 and 4 handlers set no connection fields. Whether those fields are kept or
    ''' cleared depends on IsRxSelected inside UpdateSourceDatabaseBySelectedProgram.
    ''' </summary>
    Private Sub rdoProgram3_CheckedChanged(sender As Object, e As EventArgs) Handles rdoProgram3.CheckedChanged
        If rdoProgram3.Checked Then
            UpdateSourceDatabaseBySelectedProgram()
        End If
    End Sub

    Private Sub rdoProgram4_CheckedChanged(sender As Object, e As EventArgs) Handles rdoProgram4.CheckedChanged
        If rdoProgram4.Checked Then
            UpdateSourceDatabaseBySelectedProgram()
        End If
    End Sub

    ''' <summary>
    ''' Central refresh after a program change. The RX and Genius sections update their own UI
    ''' first. Then the database name is set for programs 1 and 2, connection fields are kept for
    ''' RX, and all three fields are cleared for any other choice. Label text is set only when the
    ''' labels exist.
    ''' </summary>
    Private Sub UpdateSourceDatabaseBySelectedProgram()
        RxApplySourceUi(IsRxSelected)
        GeniusNamesApplyUi()
        GeniusBarcodesApplyUi()
        If rdoProgram1.Checked Then
            txtSourceDatabase.Text = "genius"
        ElseIf rdoProgram2.Checked Then
            txtSourceDatabase.Text = "stock"
        ElseIf IsRxSelected Then
            ' RX source: connection fields stay as they are
        Else
            txtSourceDatabase.Text = ""
            txtSourceUser.Text = ""
            txtSourcePassword.Text = ""
        End If
        If lblSchemaSummary IsNot Nothing Then
            If IsProgram2Selected Then
                lblSchemaSummary.Text = "تم تثبيت جداول المصدر الحالية: Products / Product_units / Product_description / Customer / Stores / Branches_Product_Amount / Vendor / Companys / co_inf"
            ElseIf IsRxSelected Then
                lblSchemaSummary.Text = "مصدر RX: فولدر شيتات CSV (الأصناف، الوحدات، العملاء، الموردين). اختار الفولدر من زرار اختيار الفولدر."
            ElseIf IsProgram1Selected Then
                lblSchemaSummary.Text = "تم تثبيت جداول المصدر الحالية: Item_Catalog / cat_n / Units / Scientific_Groups / Item_Formats / Usage_Causes / Customer / Store / Item_Class_Store / Vendor"
            Else
                lblSchemaSummary.Text = "البرنامج 3 والبرنامج 4 ظاهرين في الشاشة، لكن التنفيذ الفعلي لهما غير مفعّل حاليًا."
            End If
        End If
        If lblRelatedTablesHint IsNot Nothing Then
            If IsProgram2Selected Then
                lblRelatedTablesHint.Text = "أسماء الأصناف ستأتي مباشرة من جدول Products وفق أعمدة الاسم المكتشفة، وسيتم أيضًا ربط الشكل الدوائي والشركة المنتجة والوحدات من جداول المصدر المعتمدة."
            ElseIf IsRxSelected Then
                lblRelatedTablesHint.Text = "RX: الوحدات من RX_UNITS (التعبئة ثم التعبئة الفرعية ثم الشكل الدوائي لو بيتعد)، والشركة والشكل الدوائي والمادة الفعالة من شيت الأصناف نفسه."
            ElseIf IsProgram1Selected Then
                lblRelatedTablesHint.Text = "أسماء الأصناف ستأتي من cat_n بالربط على code = itm_code، وسيتم أيضًا ربط المجموعة العلمية والشكل الدوائي وطريقة الاستخدام والشركة المنتجة من جداول المصدر المعتمدة."
            Else
                lblRelatedTablesHint.Text = "يمكن إبقاء أسماء البرامج 3 و4 في الواجهة، لكن الترحيل الحالي يدعم فقط البرنامج 1 والبرنامج 2."
            End If
        End If
        ' Target-entity rules and the mapping template are applied last, once the source fields
        ' and hints are settled.
        ApplySmartTargetEntitySelectionRules()
        If IsProgram1Selected OrElse IsProgram2Selected Then
            LoadTemporaryMappingTemplate()
        Else
            ClearTemporaryMappingTemplate()
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub btnTestConnection_Click(sender As Object, e As EventArgs) Handles btnTestConnection.Click
        ' In a single-line If, everything after Then runs only when the condition holds, including
        ' the Exit Sub after the colon. For RX this button therefore picks the source folder
        ' instead of testing a connection.
        If IsRxSelected Then RxChooseFolder() : Exit Sub
        If Not ValidateSourceInputs() Then
            Exit Sub
        End If
        Try
            UseWaitCursor = True
            AppendLog("بدء اختبار الاتصال بقاعدة المصدر...", True)
            ' The connection is opened only to prove it works and is closed at the end of the
            ' Using. Server, database and version are logged while it is open.
            Dim sourceConnectionString = BuildSourceConnectionString()
            Using sourceConnection As New SqlConnection(sourceConnectionString)
                sourceConnection.Open()
                AppendLog("تم الاتصال بنجاح.", False)
                AppendLog("الخادم: " & sourceConnection.DataSource, False)
                AppendLog("قاعدة البيانات: " & sourceConnection.Database, False)
                AppendLog("إصدار SQL: " & sourceConnection.ServerVersion, False)
            End Using
            lblStatusValue.Text = "الاتصال ناجح"
            MessageBox.Show("تم الاتصال بقاعدة المصدر بنجاح.", "تحويل البيانات", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            lblStatusValue.Text = "فشل الاتصال"
            AppendLog("فشل الاتصال: " & ex.Message, False)
            MessageBox.Show(ex.Message, "خطأ في الاتصال", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The wait cursor is cleared in Finally so that a failed attempt does not leave it on.
            UseWaitCursor = False
        End Try
    End Sub

    Private Sub btnLoadSchema_Click(sender As Object, e As EventArgs) Handles btnLoadSchema.Click
        ' Unsupported programs stop here, before any validation. RX sources are checked as a
        ' folder of sheets and never go through the SQL schema inspection.
        If Not EnsureSupportedSourceProgramSelected() Then
            Exit Sub
        End If
        If IsRxSelected Then
            If RxValidateSource() Then RxDescribeSource()
            Exit Sub
        End If
        If Not ValidateSourceInputs() Then
            Exit Sub
        End If
        Try
            UseWaitCursor = True
            AppendLog("جاري فحص جداول قاعدة المصدر...", True)
            AppendLog("وضع فحص المصدر: " & GetSelectedSourceSqlModeDescription(), False)
            ' CanImportProducts decides only which message is shown; the status and the log are
            ' updated either way.
            Dim schemaInfo As SourceSchemaInfo = GetSourceSchemaInfo()
            UpdateSchemaStatus(schemaInfo)
            AppendSchemaSummary(schemaInfo)
            If schemaInfo.CanImportProducts Then
                MessageBox.Show("تم فحص الجداول المطلوبة وأصبحت شاشة التحويل جاهزة لمعاينة الأصناف.", "تحويل البيانات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("فحص الجداول اكتمل، لكن ما زالت هناك حقول أو جداول ناقصة لازمة لتحويل الأصناف.", "تحويل البيانات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            lblStatusValue.Text = "خطأ في الفحص"
            AppendLog("تعذر فحص الجداول: " & ex.Message, False)
            MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            UseWaitCursor = False
        End Try
    End Sub

End Class

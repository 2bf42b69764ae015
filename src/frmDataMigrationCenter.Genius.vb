Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Xml.Linq

' Program 1 (Genius) helpers of the migration center: the item-name import into the source's
' cat_n table and the barcode package that GeniusBarcodesPrepare and GeniusBarcodesApply run.
Partial Public Class frmDataMigrationCenter

    ''' <summary>
    ''' Reads an item-report XML export. A record is any element with an itm_code field; a field
    ''' is a child element (named by its FieldName or Name attribute, or its own name, with a Value
    ''' child or its text as the value) or an attribute. The name is the first other field whose
    ''' name holds "name", else the first other non-numeric one.
    ''' </summary>
    Private Shared Function GeniusNamesReadFile(path As String) As GeniusNamesFileResult
        Dim result As New GeniusNamesFileResult()
        Dim arabicLetters As Integer = 0
        Dim allLetters As Integer = 0
        ' Every element in the document is tested as a possible record, nested ones included, so
        ' any element that carries an itm_code attribute or child counts once, wherever it sits.
        For Each record As XElement In XDocument.Load(path).Descendants()
            Dim fields As New List(Of KeyValuePair(Of String, String))()
            For Each attribute As XAttribute In record.Attributes()
                fields.Add(New KeyValuePair(Of String, String)(attribute.Name.LocalName, attribute.Value))
            Next
            For Each child As XElement In record.Elements()
                ' CStr of a missing attribute gives Nothing, so the two-argument If falls through
                ' from FieldName to Name and then to the element's own local name.
                Dim fieldName As String = If(CStr(child.Attribute("FieldName")), If(CStr(child.Attribute("Name")), child.Name.LocalName))
                Dim valueElement As XElement = child.Elements().FirstOrDefault(Function(x) x.Name.LocalName = "Value")
                If valueElement IsNot Nothing Then
                    fields.Add(New KeyValuePair(Of String, String)(fieldName, valueElement.Value))
                ElseIf Not child.HasElements Then
                    fields.Add(New KeyValuePair(Of String, String)(fieldName, child.Value))
                End If
            Next
            ' The match is a case-insensitive substring test, so keys such as "ITM_CODE" or
            ' "x_itm_code" also qualify, and the first matching field in attribute-then-child
            ' order wins.
            Dim codeIndex As Integer = fields.FindIndex(Function(f) f.Key.IndexOf("itm_code", StringComparison.OrdinalIgnoreCase) >= 0)
            ' Elements without a code field are not counted in RowCount.
            If codeIndex < 0 Then Continue For

            result.RowCount += 1
            Dim code As String = fields(codeIndex).Value.Trim()
            ' The code field is dropped by position, so another field that also holds "itm_code"
            ' in its key stays a candidate for the name.
            Dim others = fields.Where(Function(f, i) i <> codeIndex).ToList()
            Dim nameField = others.FirstOrDefault(Function(f) f.Key.IndexOf("name", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso f.Value.Trim() <> "")
            ' When no "name" field has a value, nameField is the default pair with a Nothing key.
            ' The fallback then takes the first non-empty value that does not parse as a number,
            ' so "12.50" or "1,000" is passed over and "Aspirin" is taken.
            If nameField.Key Is Nothing Then nameField = others.FirstOrDefault(Function(f) f.Value.Trim() <> "" AndAlso Not Decimal.TryParse(f.Value.Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, Nothing))
            ' The default pair has a Nothing value when no field fits, so this gives "" and the
            ' row is counted as empty.
            Dim name As String = If(nameField.Value, "").Trim()
            ' An empty code or an empty name adds nothing and is counted as empty, never as a
            ' duplicate.
            If code = "" OrElse name = "" Then
                result.EmptyNames += 1
            ElseIf result.Names.ContainsKey(code) Then
                result.DuplicateCodes += 1
            Else
                result.Names.Add(code, name)
                ' Letters are counted only in names that were accepted, so skipped and duplicate
                ' rows do not move the ratio.
                For Each ch As Char In name
                    If Char.IsLetter(ch) Then
                        allLetters += 1
                        ' U+0600 to U+06FF is the Arabic Unicode block. For example, the name "ab"
                        ' followed by two Arabic letters adds 4 letters, 2 of them Arabic.
                        If ch >= ChrW(&H600) AndAlso ch <= ChrW(&H6FF) Then arabicLetters += 1
                    End If
                Next
            End If
        Next
        ' With no letters at all the ratio is 0 rather than a division by zero. The click handler
        ' compares the two files' ratios to suggest a swap.
        result.ArabicLetterRatio = If(allLetters = 0, 0R, arabicLetters / CDbl(allLetters))
        Return result
    End Function

    ''' <summary>
    ''' One row per code found in either file (code, Arabic name, English name). A code found in one
    ''' file only takes that name for both languages.
    ''' </summary>
    Private Shared Function GeniusNamesMerge(english As GeniusNamesFileResult, arabic As GeniusNamesFileResult) As List(Of Tuple(Of String, String, String))
        Dim merged As New List(Of Tuple(Of String, String, String))()
        ' The union drops codes that differ only in case and sorts them case-insensitively, so
        ' rows go out in a stable order.
        For Each code As String In english.Names.Keys.Union(arabic.Names.Keys, StringComparer.OrdinalIgnoreCase).OrderBy(Function(c) c, StringComparer.OrdinalIgnoreCase)
            Dim nameEn As String = Nothing
            Dim nameAr As String = Nothing
            english.Names.TryGetValue(code, nameEn)
            arabic.Names.TryGetValue(code, nameAr)
            ' For example, code "A1" found only in the English file as "Aspirin" gives ("A1",
            ' "Aspirin", "Aspirin"). A code in both files gives each name in its own column.
            merged.Add(Tuple.Create(code, If(nameAr, nameEn), If(nameEn, nameAr)))
        Next
        Return merged
    End Function

    ''' <summary>Rows in the source's cat_n, or -1 when the table does not exist.</summary>
    Private Shared Function GeniusNamesCountRows(connectionString As String) As Integer
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' OBJECT_ID with type 'U' looks only for a user table. The -1 result is how the caller
            ' tells a missing table from an empty one (0).
            Using command As New SqlCommand("IF OBJECT_ID(N'dbo.cat_n', N'U') IS NULL SELECT -1 ELSE SELECT COUNT(*) FROM dbo.cat_n", connection)
                Return Convert.ToInt32(command.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Replaces the content of the source's cat_n (creating it when missing) with the merged names,
    ''' in one transaction, inserting GeniusNamesInsertBatchSize rows per statement.
    ''' </summary>
    Private Shared Function GeniusNamesSave(connectionString As String, merged As List(Of Tuple(Of String, String, String)), progress As IProgress(Of String)) As GeniusNamesSaveResult
        Dim result As New GeniusNamesSaveResult()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction()
                Try
                    ' The existence check runs inside the transaction, so creating or emptying the
                    ' table commits or rolls back together with the inserts.
                    Using command As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.cat_n', N'U') IS NULL THEN 1 ELSE 0 END", connection, transaction)
                        result.TableCreated = Convert.ToInt32(command.ExecuteScalar()) = 1
                    End Using
                    ' The created columns allow 50 characters for the code and 200 for each name.
                    ' The name values are cut to 200 below to fit.
                    Dim prepareSql As String = If(result.TableCreated,
                        "CREATE TABLE dbo.cat_n (code NVARCHAR(50) NOT NULL, name_ar NVARCHAR(200) NULL, name_en NVARCHAR(200) NULL);",
                        "DELETE FROM dbo.cat_n;")
                    Using command As New SqlCommand(prepareSql, connection, transaction)
                        Dim affected As Integer = command.ExecuteNonQuery()
                        ' For DELETE, ExecuteNonQuery returns the rows removed. The CREATE result
                        ' is not a row count, so it is ignored.
                        If Not result.TableCreated Then result.DeletedRows = affected
                    End Using
                    ' When merged is empty the loop never runs, and the commit still leaves the
                    ' table created or emptied.
                    For start As Integer = 0 To merged.Count - 1 Step GeniusNamesInsertBatchSize
                        Dim batch = merged.Skip(start).Take(GeniusNamesInsertBatchSize).ToList()
                        Using command As New SqlCommand("", connection, transaction)
                            Dim values As New List(Of String)()
                            ' Parameter names restart at 0 in each fresh command. Each row uses
                            ' three parameters, and SQL Server accepts at most 2100 parameters per
                            ' request and 1000 rows per VALUES list, so the batch size must stay
                            ' within both.
                            For i As Integer = 0 To batch.Count - 1
                                values.Add(String.Format(CultureInfo.InvariantCulture, "(@c{0}, @a{0}, @e{0})", i))
                                command.Parameters.AddWithValue("@c" & i.ToString(CultureInfo.InvariantCulture), batch(i).Item1)
                                command.Parameters.AddWithValue("@a" & i.ToString(CultureInfo.InvariantCulture), Strings.Left(batch(i).Item2, 200))
                                command.Parameters.AddWithValue("@e" & i.ToString(CultureInfo.InvariantCulture), Strings.Left(batch(i).Item3, 200))
                            Next
                            command.CommandText = "INSERT INTO dbo.cat_n (code, name_ar, name_en) VALUES " & String.Join(", ", values) & ";"
                            ' InsertedRows sums the counts reported by the server, not the batch
                            ' sizes.
                            result.InsertedRows += command.ExecuteNonQuery()
                        End Using
                        ' This reports once per batch. The caller's Progress posts the text back
                        ' to the thread that created it.
                        progress.Report("- اتحفظ " & result.InsertedRows.ToString("N0", CultureInfo.InvariantCulture) & " من " & merged.Count.ToString("N0", CultureInfo.InvariantCulture))
                    Next
                    ' Commit happens only after every batch succeeds. On failure the rollback
                    ' restores the old cat_n rows, or removes a table created in this run.
                    transaction.Commit()
                Catch
                    Try
                        ' A failed rollback is swallowed so that Throw rethrows the original
                        ' error, not the rollback error.
                        transaction.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
        Return result
    End Function

    Private Sub GeniusBarcodesApplyUi()
        If btnUpdateGeniusBarcodes Is Nothing Then Return
        ' The button is shown only while program 1 is selected and hidden otherwise.
        btnUpdateGeniusBarcodes.Visible = IsProgram1Selected
    End Sub

    Private Sub GeniusBarcodesLogSummary(summary As GeniusBarcodesSummary)
        Dim culture As CultureInfo = CultureInfo.InvariantCulture
        ' "N0" with the invariant culture gives group separators without decimals, so 12345 is
        ' shown as "12,345" whatever the machine's locale.
        AppendLog("أصناف البرنامج: " & summary.ProductsTotal.ToString("N0", culture) & "، منها بنفس كود المصدر: " & summary.ScopeItems.ToString("N0", culture) & ".", False)
        AppendLog("- هتتضاف: " & summary.RowsToAdd.ToString("N0", culture) & "، هتتشال: " & summary.RowsToDelete.ToString("N0", culture) & "، كروت هتتغير: " & summary.CardsToChange.ToString("N0", culture) & "، من غير باركود: " & summary.ItemsWithoutBarcode.ToString("N0", culture) & ".", False)
        AppendLog("- باركودات الموظفين اللي هتفضل: " & summary.ManualKept.ToString("N0", culture) & "، راحت لصنف أحدث: " & summary.LostToNewerItem.ToString("N0", culture) & "، محجوزة لأصناف جديدة: " & summary.BlockedByNewItems.ToString("N0", culture) & "، أكواد مختصرة هتتمسح: " & summary.ShortCodesToClear.ToString("N0", culture) & ".", False)
    End Sub

    Private ReadOnly Property MigrationPackage As MigrationPackageParts
        Get
            ' The parts object is created on first access and then reused, so the barcode package
            ' and the progress it stores persist for the life of the form.
            If _migrationPackage Is Nothing Then _migrationPackage = New MigrationPackageParts(Me)
            Return _migrationPackage
        End Get
    End Property

    Private _migrationPackage As MigrationPackageParts

    Private NotInheritable Class MigrationPackageParts
        Public ReadOnly GeniusBarcodes As GeniusBarcodesPackage

        Public Sub New(form As frmDataMigrationCenter)
            GeniusBarcodes = New GeniusBarcodesPackage(form)
        End Sub
    End Class

    ''' <summary>
    ''' Reads the source's barcodes and runs the form's prepare (analysis) and apply steps on one
    ''' open target connection. Apply reports to the progress given to the read.
    ''' </summary>
    Private NotInheritable Class GeniusBarcodesPackage
        Private ReadOnly _form As frmDataMigrationCenter
        ''' <summary>
        ''' Set by ReadGeniusBarcodesSource and used by ApplyGeniusBarcodes, so the read must run
        ''' first for apply to report anywhere.
        ''' </summary>
        Private _progress As IProgress(Of String)

        Public Sub New(form As frmDataMigrationCenter)
            _form = form
        End Sub

        ''' <summary>
        ''' Item codes of Item_Catalog and the barcodes of Item_Objects. Raw barcodes keep every
        ''' non-empty value; entries keep only all-digit values of MinImportedBarcodeLength or more
        ''' characters, the others count as junk.
        ''' </summary>
        Public Function ReadGeniusBarcodesSource(progName As String, sourceConnectionName As String, sourceConnectionString As String, progress As IProgress(Of String)) As GeniusBarcodesSource
            _progress = progress
            Dim source As New GeniusBarcodesSource()
            ' The application name tags the source connection with the program and connection
            ' names.
            Dim builder As New SqlConnectionStringBuilder(sourceConnectionString) With {.ApplicationName = progName & " - " & sourceConnectionName}
            Using connection As New SqlConnection(builder.ConnectionString)
                connection.Open()
                ' CONVERT to NVARCHAR lets GetString read numeric codes as text.
                Using command As New SqlCommand("SELECT CONVERT(NVARCHAR(100), itm_code) FROM Item_Catalog WHERE itm_code IS NOT NULL", connection)
                    command.CommandTimeout = 300
                    Using reader As SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim key As String = _form.NormalizeLookupKey(reader.GetString(0))
                            ' Keys that normalize to "" are dropped, and keys are cut to 100
                            ' characters to match the barcode entries below.
                            If key <> "" Then source.ItemKeys.Add(Strings.Left(key, 100))
                        End While
                    End Using
                End Using
                progress.Report("- أصناف المصدر: " & source.ItemKeys.Count.ToString("N0", CultureInfo.InvariantCulture))

                ' Missing optional columns are replaced by constants, so the query still runs on
                ' schemas that lack them. InsertedAt is then NULL and ObjectId is 0.
                Dim insertedSql As String = If(_form.ColumnExists(connection, SourceItemObjectsTableName, "sec_insert_date"), "io.sec_insert_date", "CAST(NULL AS DATETIME)")
                Dim objectIdSql As String = If(_form.ColumnExists(connection, SourceItemObjectsTableName, "io_id"), "io.io_id", "0")
                ' The inner join drops objects whose io_itm_id has no catalog item.
                Using command As New SqlCommand("SELECT CONVERT(NVARCHAR(100), ic.itm_code) AS ItemCode, LTRIM(RTRIM(CONVERT(NVARCHAR(100), io.io_itm_int))) AS Barcode, " &
                                                insertedSql & " AS InsertedAt, " & objectIdSql & " AS ObjectId " &
                                                "FROM Item_Objects io INNER JOIN Item_Catalog ic ON ic.itm_id = io.io_itm_id WHERE io.io_itm_int IS NOT NULL", connection)
                    command.CommandTimeout = 300
                    Using reader As SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim barcode As String = If(reader.IsDBNull(1), "", reader.GetString(1).Trim())
                            Dim key As String = If(reader.IsDBNull(0), "", _form.NormalizeLookupKey(reader.GetString(0)))
                            ' Rows with an empty barcode or key are skipped outright and counted
                            ' neither as raw nor as junk.
                            If barcode = "" OrElse key = "" Then Continue While
                            source.RawBarcodes.Add(barcode)
                            ' A barcode is kept only if it is all digits and between
                            ' MinImportedBarcodeLength and 100 characters long, so values like
                            ' "ABC123" or "12 34" count as junk. Junk still stays in RawBarcodes.
                            If barcode.Length < MinImportedBarcodeLength OrElse barcode.Length > 100 OrElse Not barcode.All(Function(c) c >= "0"c AndAlso c <= "9"c) Then
                                source.JunkCount += 1
                                Continue While
                            End If
                            ' Each entry is (key, barcode, insertion time or Nothing, object id or
                            ' 0).
                            source.Entries.Add(Tuple.Create(Strings.Left(key, 100), barcode,
                                                            If(reader.IsDBNull(2), CType(Nothing, Date?), Convert.ToDateTime(reader.GetValue(2))),
                                                            If(reader.IsDBNull(3), 0, Convert.ToInt32(reader.GetValue(3)))))
                        End While
                    End Using
                End Using
            End Using
            Return source
        End Function

        ''' <summary>Opens the (closed) target connection and leaves the analysis tables on it.</summary>
        Public Function AnalyzeGeniusBarcodes(connection As SqlConnection, source As GeniusBarcodesSource) As GeniusBarcodesSummary
            Return _form.GeniusBarcodesPrepare(connection, source)
        End Function

        ''' <summary>Applies on the connection the analysis ran on, or analyses first when it is closed.</summary>
        Public Function ApplyGeniusBarcodes(connection As SqlConnection, source As GeniusBarcodesSource) As GeniusBarcodesApplyResult
            ' On a closed connection the analysis is run first to leave its tables on the
            ' connection. Its summary is discarded here.
            If connection.State <> ConnectionState.Open Then _form.GeniusBarcodesPrepare(connection, source)
            ' Without an earlier read, a new Progress with no handler receives the reports and
            ' drops them.
            Return _form.GeniusBarcodesApply(connection, If(_progress, New Progress(Of String)()))
        End Function
    End Class

End Class

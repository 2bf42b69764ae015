' Copies warehouse names, the company profile and contacts, and simple name lookups from the
' source SQL Server database into the target database. Each loader opens its own source connection
' and checks that the table exists. It then takes the first existing column from candidate lists
' that change with the selected source program, and returns trimmed values with duplicates
' removed. Each writer runs on a target connection and transaction that an Execute method opens.
' That method first prepares the schema, then commits, or rolls back and rethrows on any error.
' Warehouse names go into a DataTable shaped like the #MigrationWarehouseStage temp table. A temp
' table lives only in the session of the connection that created it, so it must be created on the
' same connection that later reads it.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class frmDataMigrationCenter
    Inherits Form

    ''' <summary>
    ''' Returns one row per source warehouse, taken from every row of the active stores table; when
    ''' IsRxSelected, RxLoadWarehouses supplies the list instead. A missing table returns an empty
    ''' list without a log entry. A name column that cannot be resolved is logged and also returns
    ''' an empty list. Bad names stop the whole load with an exception rather than being skipped.
    ''' </summary>
    Private Function LoadSourceWarehouses() As List(Of SourceWarehouseMigrationRow)
        If IsRxSelected Then
            Return RxLoadWarehouses()
        End If

        Dim items As New List(Of SourceWarehouseMigrationRow)()
        Dim sourceStoresTable As String = GetActiveSourceStoresTableName()
        Using sourceConnection As New SqlConnection(BuildSourceConnectionString())
            sourceConnection.Open()
            ' The table is probed before any column lookup, so a source without a stores table
            ' simply contributes no warehouses.
            If Not TableExists(sourceConnection, sourceStoresTable) Then Return items

            Dim storeColumns As HashSet(Of String) = GetTableColumns(sourceConnection, sourceStoresTable)
            ' FindFirstExistingColumn returns the first candidate present in the table, or "" when
            ' none exist. For example, a non-Program2 table with both sto_name and name resolves
            ' to sto_name.
            Dim nameColumn As String = If(IsProgram2Selected,
                FindFirstExistingColumn(storeColumns, "store_name_ar", "store_name_en"),
                FindFirstExistingColumn(storeColumns, "sto_name_ar", "sto_name", "store_name", "name_ar", "name"))
            If nameColumn = "" Then
                AppendLog("المخازن: تعذر تحديد عمود الاسم في جدول المصدر.", False)
                Return items
            End If

            ' SELECT * is used because the value is read by the resolved column name. A
            ' CommandTimeout of 0 lets a large stores table read without the command timing out.
            Using command As New SqlCommand("SELECT * FROM " & sourceStoresTable, sourceConnection)
                command.CommandTimeout = 0
                Using reader As SqlDataReader = command.ExecuteReader()
                    ' The set holds normalized lookup keys with ordinal case-insensitive
                    ' comparison. Names that differ only after NormalizeLookupKey, or only in
                    ' letter case, count as the same warehouse.
                    Dim warehouseNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    While reader.Read()
                        Dim warehouseName As String = NormalizeCode(reader(nameColumn))
                        ' A name that is empty or longer than 100 characters throws instead of
                        ' being truncated. 100 is the width of the stage column, so truncating
                        ' could silently merge or alter warehouse names.
                        If warehouseName = "" OrElse warehouseName.Length > 100 Then
                            Throw New InvalidOperationException("اسم مخزن المصدر فارغ أو أطول من 100 حرف؛ راجع تعريف المخازن قبل النقل.")
                        End If
                        ' HashSet.Add returns False for a key already seen, so "Main" followed by
                        ' "main" stops the migration instead of folding two warehouses into one.
                        If Not warehouseNames.Add(NormalizeLookupKey(warehouseName)) Then
                            Throw New InvalidOperationException("اسم مخزن المصدر مكرر بعد المطابقة: " & warehouseName & ". لن يتم دمج مخزنين تلقائيًا.")
                        End If
                        ' The row keeps the NormalizeCode value, not the lookup key, so the key
                        ' affects only duplicate detection.
                        items.Add(New SourceWarehouseMigrationRow With {
                            .WarehouseName = warehouseName
                        })
                    End While
                End Using
            End Using
        End Using

        Return items
    End Function

    ''' <summary>
    ''' Builds a one-column DataTable with the same layout as #MigrationWarehouseStage. Null items
    ''' and empty names are skipped, and TrimToLength caps each name at the stage column's 100
    ''' characters.
    ''' </summary>
    Private Function BuildWarehouseMigrationStageTable(rows As IEnumerable(Of SourceWarehouseMigrationRow)) As DataTable
        Dim stage As New DataTable()
        stage.Columns.Add("WarehouseName", GetType(String))

        For Each item As SourceWarehouseMigrationRow In rows
            If item Is Nothing OrElse item.WarehouseName = "" Then Continue For
            Dim row As DataRow = stage.NewRow()
            row("WarehouseName") = TrimToLength(item.WarehouseName, 100)
            stage.Rows.Add(row)
        Next

        Return stage
    End Function

    ''' <summary>
    ''' COLLATE DATABASE_DEFAULT gives the temp column the target database's collation instead of
    ''' tempdb's, so comparing it with permanent table columns does not raise a collation conflict.
    ''' </summary>
    Private Sub CreateWarehouseMigrationStageTable(connection As SqlConnection, transaction As SqlTransaction)
        ExecuteSqlNonQuery(connection, transaction,
            "CREATE TABLE #MigrationWarehouseStage" & Environment.NewLine &
            "(" & Environment.NewLine &
            "    WarehouseName NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL" & Environment.NewLine &
            ");")
    End Sub

    ''' <summary>
    ''' Hands the import to MigrationWarehouseBindingHelper on the caller's connection and
    ''' transaction with the fixed arguments "Internal" and "Main", and returns the helper's integer
    ''' result unchanged.
    ''' </summary>
    Private Function ExecuteWarehouseStageUpsert(connection As SqlConnection, transaction As SqlTransaction) As Integer
        Return MigrationWarehouseBindingHelper.ImportMigrationWarehouseDefinitions(
            connection,
            transaction,
            "Internal",
            "Main")
    End Function

    ''' <summary>
    ''' Loads the source profile and writes the company row and its contact numbers in one
    ''' transaction, so both are saved or neither is. A missing profile or a blank company name is
    ''' logged and the target is left untouched. The schema helper takes only the connection string,
    ''' so it runs before the target transaction opens.
    ''' </summary>
    Private Sub ExecuteCompanyProfileMigration()
        Dim profile As SourceCompanyProfileRow = LoadSourceCompanyProfile()
        If profile Is Nothing OrElse profile.CompanyName.Trim() = "" Then
            AppendLog("بيانات الصيدلية: لا توجد بيانات صالحة للاستيراد من " & GetActiveSourceCompanyInfoTableName() & ".", False)
            Return
        End If

        Dim targetConnectionString As String = GetTargetConnectionString()
        CompanySettingsHelper.EnsureCompanySettingsSchema(targetConnectionString)
        Using targetConnection As New SqlConnection(targetConnectionString)
            targetConnection.Open()
            Using transaction As SqlTransaction = targetConnection.BeginTransaction()
                Try
                    UpsertCompanyProfile(targetConnection, transaction, profile)
                    UpsertCompanyContacts(targetConnection, transaction, profile.ContactPhones)
                    transaction.Commit()
                    AppendLog("بيانات الصيدلية: تم تحديث بيانات الشركة وجهات الاتصال.", False)
                Catch
                    ' The rollback is wrapped so that a rollback failure, such as on a broken
                    ' connection, cannot replace the original exception. The bare Throw then
                    ' rethrows that exception with its stack trace.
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
    ''' Reads the first row of the active company-info table into a profile. It returns Nothing when
    ''' the table is missing, when neither name column resolves, or when the table has no rows.
    ''' Every field is truncated to a fixed length so it can be written to the target unchanged.
    ''' </summary>
    Private Function LoadSourceCompanyProfile() As SourceCompanyProfileRow
        Using sourceConnection As New SqlConnection(BuildSourceConnectionString())
            sourceConnection.Open()

            Dim companyInfoTableName As String = GetActiveSourceCompanyInfoTableName()
            If Not TableExists(sourceConnection, companyInfoTableName) Then Return Nothing

            Dim companyInfoColumns As HashSet(Of String) = GetTableColumns(sourceConnection, companyInfoTableName)
            Dim nameArColumn As String
            Dim nameEnColumn As String
            Dim addressColumn As String
            ' These column variables start as "" because only one branch below assigns each of
            ' them. The owner and GM columns are resolved only for the non-Program2 layout, and
            ' fax and barTel only for Program2.
            Dim ownerAddressColumn As String = ""
            Dim gmAddressColumn As String = ""
            Dim contactNoColumn As String
            Dim ownerMobileColumn As String = ""
            Dim gmMobileColumn As String = ""
            Dim ownerTelColumn As String = ""
            Dim gmTelColumn As String = ""
            Dim emailColumn As String
            Dim tinColumn As String
            Dim stNoColumn As String
            Dim cinColumn As String
            Dim codeColumn As String
            Dim faxColumn As String = ""
            Dim barTelColumn As String = ""

            ' Program2 sources use one column-naming scheme; all others are matched against a
            ' longer list of ph_ names and generic fallbacks.
            If IsProgram2Selected Then
                nameArColumn = FindFirstExistingColumn(companyInfoColumns, "com_name_ar", "name_ar", "name")
                nameEnColumn = FindFirstExistingColumn(companyInfoColumns, "com_name_en", "name_en")
                addressColumn = FindFirstExistingColumn(companyInfoColumns, "address")
                contactNoColumn = FindFirstExistingColumn(companyInfoColumns, "tel", "phone")
                emailColumn = FindFirstExistingColumn(companyInfoColumns, "email", "mail")
                tinColumn = FindFirstExistingColumn(companyInfoColumns, "idl")
                stNoColumn = FindFirstExistingColumn(companyInfoColumns, "ide")
                cinColumn = FindFirstExistingColumn(companyInfoColumns, "syndicate_id", "branch_id", "master_branch_id")
                codeColumn = FindFirstExistingColumn(companyInfoColumns, "id")
                faxColumn = FindFirstExistingColumn(companyInfoColumns, "fax")
                barTelColumn = FindFirstExistingColumn(companyInfoColumns, "bar_tel", "s_co_tel")
            Else
                nameArColumn = FindFirstExistingColumn(companyInfoColumns, "ph_name_ar", "ph_name", "name_ar", "name", "company_name")
                nameEnColumn = FindFirstExistingColumn(companyInfoColumns, "ph_name_en", "name_en", "company_name_en")
                addressColumn = FindFirstExistingColumn(companyInfoColumns, "ph_loc", "ph_address", "address")
                ownerAddressColumn = FindFirstExistingColumn(companyInfoColumns, "ph_owner_address")
                gmAddressColumn = FindFirstExistingColumn(companyInfoColumns, "ph_gm_address")
                contactNoColumn = FindFirstExistingColumn(companyInfoColumns, "ph_tel", "ph_phone", "phone", "tel")
                ownerMobileColumn = FindFirstExistingColumn(companyInfoColumns, "ph_owner_mobile", "mobile")
                gmMobileColumn = FindFirstExistingColumn(companyInfoColumns, "ph_gm_mobile", "mobile2")
                ownerTelColumn = FindFirstExistingColumn(companyInfoColumns, "ph_owner_tel", "phone2", "tel2")
                gmTelColumn = FindFirstExistingColumn(companyInfoColumns, "ph_gm_tel", "phone3", "tel3")
                emailColumn = FindFirstExistingColumn(companyInfoColumns, "ph_email", "email")
                tinColumn = FindFirstExistingColumn(companyInfoColumns, "ph_taxcard_no", "tax_no", "tin", "vat_no")
                stNoColumn = FindFirstExistingColumn(companyInfoColumns, "ph_comm_no", "commercial_no", "stno", "reg_no")
                cinColumn = FindFirstExistingColumn(companyInfoColumns, "ph_license_num", "license_no", "cin")
                codeColumn = FindFirstExistingColumn(companyInfoColumns, "ph_code")
            End If

            ' Without any name column there is no company name to import, so no profile is built.
            If nameArColumn = "" AndAlso nameEnColumn = "" Then Return Nothing

            Using command As New SqlCommand("SELECT TOP 1 * FROM " & companyInfoTableName, sourceConnection)
                Using reader As SqlDataReader = command.ExecuteReader()
                    If Not reader.Read() Then Return Nothing

                    ' Each field takes the first non-empty value in the order listed. ContactNo
                    ' tries owner mobile, GM mobile, main tel, fax, bar tel, owner tel, then GM
                    ' tel. For example, with empty mobiles and tel "0123", ContactNo becomes
                    ' "0123". CIN falls back to the code column.
                    Dim profile As New SourceCompanyProfileRow() With {
                        .CompanyName = TrimToLength(FirstNonEmpty(
                            GetOptionalReaderText(reader, nameArColumn),
                            GetOptionalReaderText(reader, nameEnColumn)), 200),
                        .Address = TrimToLength(FirstNonEmpty(
                            GetOptionalReaderText(reader, addressColumn),
                            GetOptionalReaderText(reader, ownerAddressColumn),
                            GetOptionalReaderText(reader, gmAddressColumn)), 200),
                        .ContactNo = TrimToLength(FirstNonEmpty(
                            GetOptionalReaderText(reader, ownerMobileColumn),
                            GetOptionalReaderText(reader, gmMobileColumn),
                            GetOptionalReaderText(reader, contactNoColumn),
                            GetOptionalReaderText(reader, faxColumn),
                            GetOptionalReaderText(reader, barTelColumn),
                            GetOptionalReaderText(reader, ownerTelColumn),
                            GetOptionalReaderText(reader, gmTelColumn)), 50),
                        .EmailID = TrimToLength(GetOptionalReaderText(reader, emailColumn), 100),
                        .TIN = TrimToLength(GetOptionalReaderText(reader, tinColumn), 50),
                        .STNo = TrimToLength(GetOptionalReaderText(reader, stNoColumn), 50),
                        .CIN = TrimToLength(FirstNonEmpty(
                            GetOptionalReaderText(reader, cinColumn),
                            GetOptionalReaderText(reader, codeColumn)), 50)
                    }

                    ' Gathers every distinct non-empty number for the contacts table, with
                    ' ContactNo first so it stays first in ContactPhones. When the main tel equals
                    ' ContactNo, Add returns False and it is not repeated. The comparison is on
                    ' exact text, so "012 3" and "0123" are both kept.
                    Dim distinctContactNumbers As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    For Each phoneNumber As String In {
                        profile.ContactNo,
                        TrimToLength(GetOptionalReaderText(reader, contactNoColumn), 50),
                        TrimToLength(GetOptionalReaderText(reader, faxColumn), 50),
                        TrimToLength(GetOptionalReaderText(reader, barTelColumn), 50),
                        TrimToLength(GetOptionalReaderText(reader, ownerMobileColumn), 50),
                        TrimToLength(GetOptionalReaderText(reader, gmMobileColumn), 50),
                        TrimToLength(GetOptionalReaderText(reader, ownerTelColumn), 50),
                        TrimToLength(GetOptionalReaderText(reader, gmTelColumn), 50)
                    }
                        If phoneNumber <> "" AndAlso distinctContactNumbers.Add(phoneNumber) Then
                            profile.ContactPhones.Add(phoneNumber)
                        End If
                    Next phoneNumber

                    Return profile
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Keeps a single company row current: it updates the row with the lowest ID if one exists, and
    ''' otherwise inserts a new one. A blank name becomes "Pharmacy", and a blank address falls back
    ''' to the company name. All values are truncated again, because the profile fields might not
    ''' come from LoadSourceCompanyProfile.
    ''' </summary>
    Private Sub UpsertCompanyProfile(connection As SqlConnection, transaction As SqlTransaction, profile As SourceCompanyProfileRow)
        Dim companyName As String = TrimToLength(FirstNonEmpty(profile.CompanyName, "Pharmacy"), 200)
        Dim address As String = TrimToLength(FirstNonEmpty(profile.Address, companyName), 200)
        Dim contactNo As String = TrimToLength(FirstNonEmpty(profile.ContactNo), 50)
        Dim emailId As String = TrimToLength(profile.EmailID, 100)
        Dim tin As String = TrimToLength(profile.TIN, 50)
        Dim stNo As String = TrimToLength(profile.STNo, 50)
        Dim cin As String = TrimToLength(profile.CIN, 50)
        Dim existingId As Integer = 0

        ' ORDER BY ID makes each run pick the same row, the lowest ID, and leaves any other
        ' Company rows untouched.
        Using command As New SqlCommand("SELECT TOP 1 ID FROM dbo.Company ORDER BY ID", connection, transaction)
            Dim result As Object = command.ExecuteScalar()
            ' ExecuteScalar returns Nothing when the table has no rows and DBNull when the ID is
            ' NULL; both leave existingId at 0, which leads to the insert path.
            If result IsNot Nothing AndAlso Not result Is DBNull.Value Then
                existingId = Convert.ToInt32(result)
            End If
        End Using

        If existingId > 0 Then
            Using update As New SqlCommand("
UPDATE dbo.Company
SET CompanyName=@CompanyName,
    Address=@Address,
    ContactNo=@ContactNo,
    EmailID=@EmailID,
    TIN=@TIN,
    STNo=@STNo,
    CIN=@CIN
WHERE ID=@ID", connection, transaction)
                update.Parameters.AddWithValue("@ID", existingId)
                update.Parameters.AddWithValue("@CompanyName", companyName)
                update.Parameters.AddWithValue("@Address", address)
                update.Parameters.AddWithValue("@ContactNo", contactNo)
                update.Parameters.AddWithValue("@EmailID", emailId)
                update.Parameters.AddWithValue("@TIN", tin)
                update.Parameters.AddWithValue("@STNo", stNo)
                update.Parameters.AddWithValue("@CIN", cin)
                update.ExecuteNonQuery()
            End Using
        Else
            ' Only a new row gets Logo set to NULL and the fixed SalesPrintMode 1 and
            ' ElectronicReceiptMode 2. The update path never writes these columns, so settings on
            ' an existing row survive repeated migrations.
            Using insert As New SqlCommand("
INSERT INTO dbo.Company(CompanyName, Address, ContactNo, EmailID, Logo, TIN, STNo, CIN, SalesPrintMode, ElectronicReceiptMode)
VALUES(@CompanyName, @Address, @ContactNo, @EmailID, NULL, @TIN, @STNo, @CIN, @SalesPrintMode, @ElectronicReceiptMode)", connection, transaction)
                insert.Parameters.AddWithValue("@CompanyName", companyName)
                insert.Parameters.AddWithValue("@Address", address)
                insert.Parameters.AddWithValue("@ContactNo", contactNo)
                insert.Parameters.AddWithValue("@EmailID", emailId)
                insert.Parameters.AddWithValue("@TIN", tin)
                insert.Parameters.AddWithValue("@STNo", stNo)
                insert.Parameters.AddWithValue("@CIN", cin)
                insert.Parameters.AddWithValue("@SalesPrintMode", 1)
                insert.Parameters.AddWithValue("@ElectronicReceiptMode", 2)
                insert.ExecuteNonQuery()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Adds contact numbers that are not already stored and never updates or deletes existing rows.
    ''' If the Company_Contacts table is missing, it returns without error. Numbers are trimmed, cut
    ''' to 50 characters and de-duplicated within the input, and every inserted row gets the
    ''' ContactPerson "Pharmacy".
    ''' </summary>
    Private Sub UpsertCompanyContacts(connection As SqlConnection, transaction As SqlTransaction, contactPhones As IEnumerable(Of String))
        If contactPhones Is Nothing OrElse Not TableExists(connection, transaction, "Company_Contacts") Then Return

        Dim distinctPhones As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each phoneNumber As String In contactPhones
            Dim normalizedPhone As String = TrimToLength((If(phoneNumber, "")).Trim(), 50)
            If normalizedPhone = "" OrElse Not distinctPhones.Add(normalizedPhone) Then Continue For

            ' The existence check compares the trimmed stored ContactNo, so an existing " 0123 "
            ' blocks a new "0123". Case handling in that comparison follows the column's
            ' collation.
            Using insertContact As New SqlCommand("
IF NOT EXISTS (SELECT 1 FROM dbo.Company_Contacts WHERE LTRIM(RTRIM(ISNULL(ContactNo, N'')))=@ContactNo)
BEGIN
    INSERT INTO dbo.Company_Contacts(ContactPerson, ContactNo)
    VALUES(@ContactPerson, @ContactNo)
END", connection, transaction)
                insertContact.Parameters.AddWithValue("@ContactPerson", "Pharmacy")
                insertContact.Parameters.AddWithValue("@ContactNo", normalizedPhone)
                insertContact.ExecuteNonQuery()
            End Using
        Next phoneNumber
    End Sub

    ''' <summary>
    ''' Returns the distinct non-empty names from a source lookup table. The name column is the
    ''' first existing preferred column; when a row has no value there, a name_en-style column from
    ''' a fixed list is used. For example, with sg_name_ar and sg_name_en present, a row with a
    ''' blank Arabic value yields its sg_name_en value.
    ''' </summary>
    Private Function LoadDistinctSourceLookupNames(sourceTableName As String, ParamArray preferredNameColumns() As String) As List(Of String)
        Dim names As New List(Of String)()
        Using sourceConnection As New SqlConnection(BuildSourceConnectionString())
            sourceConnection.Open()
            If Not TableExists(sourceConnection, sourceTableName) Then Return names

            Dim columns As HashSet(Of String) = GetTableColumns(sourceConnection, sourceTableName)
            Dim candidateColumns As New List(Of String)()
            ' The null guard covers callers that pass Nothing for the ParamArray, which otherwise
            ' leaves candidateColumns empty and the function returns no names.
            If preferredNameColumns IsNot Nothing Then candidateColumns.AddRange(preferredNameColumns)
            Dim nameColumn As String = FindFirstExistingColumn(columns, candidateColumns.ToArray())
            If nameColumn = "" Then Return names

            Dim englishNameColumn As String = ""
            ' When the chosen column is name_en itself, no separate fallback column is looked up,
            ' because it would resolve to the same column.
            If Not String.Equals(nameColumn, "name_en", StringComparison.OrdinalIgnoreCase) Then
                englishNameColumn = FindFirstExistingColumn(
                    columns,
                    "sg_name_en",
                    "itf_name_en",
                    "uc_name_en",
                    "com_name_en",
                    "name_en")
            End If

            Using command As New SqlCommand("SELECT * FROM " & sourceTableName, sourceConnection)
                command.CommandTimeout = 0
                Using reader As SqlDataReader = command.ExecuteReader()
                    Dim exactKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    While reader.Read()
                        Dim lookupName As String = TrimToLength(
                            FirstNonEmpty(
                                GetOptionalReaderText(reader, nameColumn),
                                GetOptionalReaderText(reader, englishNameColumn)),
                            200)
                        ' Duplicates are checked after truncation to 200 characters and ignoring
                        ' case. Two long names that share their first 200 characters merge into
                        ' one, and the first spelling read is the one kept.
                        If lookupName = "" OrElse Not exactKeys.Add(lookupName) Then Continue While
                        names.Add(lookupName)
                    End While
                End Using
            End Using
        End Using

        Return names
    End Function

    ''' <summary>
    ''' Lets the server return the distinct non-blank values of one column, converted to text. It
    ''' returns an empty list when either name is blank, or when the table or column does not exist.
    ''' </summary>
    Private Function LoadDistinctSourceTextValues(sourceTableName As String,
                                                  sourceColumnName As String,
                                                  Optional maxLength As Integer = 200) As List(Of String)
        Dim values As New List(Of String)()
        Dim normalizedTableName As String = (If(sourceTableName, "")).Trim()
        Dim normalizedColumnName As String = (If(sourceColumnName, "")).Trim()
        If normalizedTableName = "" OrElse normalizedColumnName = "" Then Return values

        Using sourceConnection As New SqlConnection(BuildSourceConnectionString())
            sourceConnection.Open()
            If Not TableExists(sourceConnection, normalizedTableName) OrElse
               Not ColumnExists(sourceConnection, normalizedTableName, normalizedColumnName) Then
                Return values
            End If

            ' The CONVERT width is Math.Max(50, maxLength). For example, maxLength 30 converts to
            ' NVARCHAR(50) and each value is then cut to 30 on the client, while maxLength 200
            ' converts to NVARCHAR(200).
            Dim selectSql As String =
                "SELECT DISTINCT LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(" &
                Math.Max(50, maxLength).ToString(CultureInfo.InvariantCulture) & "), " & normalizedColumnName &
                "), N''))) AS LookupName " &
                "FROM " & normalizedTableName &
                " WHERE LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(" &
                Math.Max(50, maxLength).ToString(CultureInfo.InvariantCulture) & "), " & normalizedColumnName &
                "), N''))) <> N''"

            Using command As New SqlCommand(selectSql, sourceConnection)
                command.CommandTimeout = 0
                Using reader As SqlDataReader = command.ExecuteReader()
                    ' The server's DISTINCT follows the column collation, and truncating to
                    ' maxLength can create new equal values. A second case-insensitive ordinal
                    ' pass therefore keeps each value once, in the order read.
                    Dim exactKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    While reader.Read()
                        Dim lookupName As String = TrimToLength(GetReaderText(reader, "LookupName"), maxLength)
                        If lookupName = "" OrElse Not exactKeys.Add(lookupName) Then Continue While
                        values.Add(lookupName)
                    End While
                End Using
            End Using
        End Using

        Return values
    End Function

    ''' <summary>
    ''' Inserts lookup names that are not already in the target table and returns how many rows it
    ''' inserted. Existing names are skipped and never updated. When idColumn is given but is not an
    ''' identity column, IDs are assigned from MAX + 1; otherwise the database assigns them. Returns
    ''' 0 without writing when there is nothing to do or the table is missing.
    ''' </summary>
    Private Function UpsertSimpleLookupNames(connection As SqlConnection,
                                             transaction As SqlTransaction,
                                             tableName As String,
                                             idColumn As String,
                                             nameColumn As String,
                                             names As IEnumerable(Of String)) As Integer
        If names Is Nothing OrElse tableName.Trim() = "" OrElse nameColumn.Trim() = "" Then Return 0
        If Not TableExists(connection, transaction, tableName) Then Return 0

        Dim insertedCount As Integer = 0
        Dim hasIdentityId As Boolean = idColumn <> "" AndAlso TableColumnIsIdentity(connection, transaction, tableName, idColumn)
        Dim nextId As Integer = 0
        ' Names are cut to the real width of the target column, with 200 as the fallback. For
        ' example, an NVARCHAR(100) column truncates names to 100 characters, so the existence
        ' check and the insert use the same value.
        Dim targetNameLength As Integer = GetTargetCharacterColumnLength(
            connection,
            transaction,
            tableName,
            nameColumn,
            200)
        If idColumn <> "" AndAlso Not hasIdentityId Then
            ' MAX is read once before the loop, and nextId advances only when a row is actually
            ' inserted. For example, with MAX(GroupID) = 7 and three new names, the new rows get
            ' IDs 8, 9 and 10. This relies on the open transaction for consistency.
            nextId = ExecuteSqlScalarInt(connection, transaction, "SELECT ISNULL(MAX(" & EscapeSqlIdentifier(idColumn) & "), 0) FROM dbo." & tableName)
        End If

        For Each rawName As String In names
            Dim importName As String = TrimToLength(rawName, targetNameLength)
            If importName = "" Then Continue For

            ' The stored value is trimmed before comparison and the match follows the column's
            ' collation. A name repeated in the input is found by this check after its first
            ' insert, because both run in the same transaction.
            Dim existsSql As String = "SELECT COUNT(1) FROM dbo." & tableName & " WHERE LTRIM(RTRIM(ISNULL(" & EscapeSqlIdentifier(nameColumn) & ", N'')))=@Name"
            Using existsCommand As New SqlCommand(existsSql, connection, transaction)
                existsCommand.Parameters.AddWithValue("@Name", importName)
                If Convert.ToInt32(existsCommand.ExecuteScalar()) > 0 Then Continue For
            End Using

            Dim insertSql As String
            If idColumn <> "" AndAlso Not hasIdentityId Then
                nextId += 1
                insertSql = "INSERT INTO dbo." & tableName & "(" & EscapeSqlIdentifier(idColumn) & ", " & EscapeSqlIdentifier(nameColumn) & ") VALUES(@ID, @Name)"
            Else
                insertSql = "INSERT INTO dbo." & tableName & "(" & EscapeSqlIdentifier(nameColumn) & ") VALUES(@Name)"
            End If

            Using insertCommand As New SqlCommand(insertSql, connection, transaction)
                If idColumn <> "" AndAlso Not hasIdentityId Then insertCommand.Parameters.AddWithValue("@ID", nextId)
                insertCommand.Parameters.AddWithValue("@Name", importName)
                insertCommand.ExecuteNonQuery()
                insertedCount += 1
            End Using
        Next rawName

        Return insertedCount
    End Function

    ''' <summary>
    ''' Reads CHARACTER_MAXIMUM_LENGTH for a dbo column and returns fallbackLength when the column
    ''' is not found or is not a character type. A MAX type reports -1, which the &gt; 0 test also
    ''' turns into the fallback, so NVARCHAR(MAX) with fallback 200 gives 200.
    ''' </summary>
    Private Function GetTargetCharacterColumnLength(connection As SqlConnection,
                                                    transaction As SqlTransaction,
                                                    tableName As String,
                                                    columnName As String,
                                                    fallbackLength As Integer) As Integer
        If connection Is Nothing OrElse tableName.Trim() = "" OrElse columnName.Trim() = "" Then Return fallbackLength

        Using command As New SqlCommand(
            "SELECT TOP 1 CHARACTER_MAXIMUM_LENGTH" & Environment.NewLine &
            "FROM INFORMATION_SCHEMA.COLUMNS" & Environment.NewLine &
            "WHERE TABLE_SCHEMA = N'dbo'" & Environment.NewLine &
            "  AND TABLE_NAME = @TableName" & Environment.NewLine &
            "  AND COLUMN_NAME = @ColumnName;", connection, transaction)
            command.Parameters.AddWithValue("@TableName", tableName)
            command.Parameters.AddWithValue("@ColumnName", columnName)
            Dim result As Object = command.ExecuteScalar()
            If result Is Nothing OrElse result Is DBNull.Value Then Return fallbackLength

            Dim maxLength As Integer = Convert.ToInt32(result, CultureInfo.InvariantCulture)
            Return If(maxLength > 0, maxLength, fallbackLength)
        End Using
    End Function

    ''' <summary>
    ''' Program2 sources take distinct product_scientific_name values from the items table; other
    ''' sources read the scientific groups table, using the Arabic name with an English fallback. An
    ''' empty list is logged and the target is never opened. The names go into
    ''' Product_groups.GroupNameAr, and failing to prepare the schema throws before any transaction
    ''' starts.
    ''' </summary>
    Private Sub ExecuteScientificGroupsMigration()
        Dim groupNames As List(Of String)
        If IsProgram2Selected Then
            groupNames = LoadDistinctSourceTextValues(
                GetActiveSourceItemsTableName(),
                "product_scientific_name",
                200)
        Else
            groupNames = LoadDistinctSourceLookupNames(
                SourceScientificGroupsTableName,
                "sg_name_ar",
                "sg_name_en")
        End If
        If groupNames.Count = 0 Then
            AppendLog("المجموعات العلمية: لا توجد بيانات صالحة للاستيراد.", False)
            Return
        End If

        Dim targetConnectionString As String = GetTargetConnectionString()
        If Not DatabaseUpgradeHelper.EnsureProductMetadataSchema(targetConnectionString, True) Then
            Throw New InvalidOperationException("تعذر تجهيز جدول المجموعات العلمية قبل التحويل.")
        End If

        Using targetConnection As New SqlConnection(targetConnectionString)
            targetConnection.Open()
            Using transaction As SqlTransaction = targetConnection.BeginTransaction()
                Try
                    Dim insertedCount As Integer = UpsertSimpleLookupNames(targetConnection, transaction, "Product_groups", "GroupID", "GroupNameAr", groupNames)
                    transaction.Commit()
                    ' The log shows the total names synced and the newly inserted count, formatted
                    ' with N0 in the invariant culture, so 1234 appears as "1,234".
                    AppendLog("المجموعات العلمية: تمت مزامنة " & groupNames.Count.ToString("N0", CultureInfo.InvariantCulture) & " اسم، والجديد " & insertedCount.ToString("N0", CultureInfo.InvariantCulture) & ".", False)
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
    ''' Loads dosage-form names from the product-description table for Program2 sources or from the
    ''' item-formats table otherwise. In both cases they are written to the table named by
    ''' SourceProgram2ProductDescriptionTableName, with ProductDescriptionID and
    ''' ProductDescriptionNameAr. It follows the same empty-check, schema-preparation and
    ''' commit-or-rollback steps as the scientific groups migration.
    ''' </summary>
    Private Sub ExecuteProductDescriptionsMigration()
        Dim descriptionNames As List(Of String)
        If IsProgram2Selected Then
            descriptionNames = LoadDistinctSourceLookupNames(
                GetActiveSourceProductDescriptionTableName(),
                "pd_name_ar", "pd_name_en")
        Else
            descriptionNames = LoadDistinctSourceLookupNames(
                SourceItemFormatsTableName,
                "itf_name_ar", "itf_name_en")
        End If
        If descriptionNames.Count = 0 Then
            AppendLog("الأشكال الدوائية: لا توجد بيانات صالحة للاستيراد.", False)
            Return
        End If

        Dim targetConnectionString As String = GetTargetConnectionString()
        If Not DatabaseUpgradeHelper.EnsureProductMetadataSchema(targetConnectionString, True) Then
            Throw New InvalidOperationException("تعذر تجهيز جدول الأشكال الدوائية قبل التحويل.")
        End If

        Using targetConnection As New SqlConnection(targetConnectionString)
            targetConnection.Open()
            Using transaction As SqlTransaction = targetConnection.BeginTransaction()
                Try
                    Dim insertedCount As Integer = UpsertSimpleLookupNames(targetConnection, transaction,
                        SourceProgram2ProductDescriptionTableName, "ProductDescriptionID", "ProductDescriptionNameAr", descriptionNames)
                    transaction.Commit()
                    AppendLog("الأشكال الدوائية: تمت مزامنة " & descriptionNames.Count.ToString("N0", CultureInfo.InvariantCulture) & " اسم، والجديد " & insertedCount.ToString("N0", CultureInfo.InvariantCulture) & ".", False)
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

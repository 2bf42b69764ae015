' Reads customers and their balances from a source SQL Server database and writes them into the
' target's dbo.Customer through temporary stage tables. Source schemas differ between program
' variants, so each column is found by trying candidate names in order. The Rx selection hands
' loading to RxLoad* methods, and the program-2 selection uses other column sets. Customer rows go
' from LoadSourceCustomers to BuildCustomerMigrationStageTable, then into #MigrationCustomerStage,
' which CreateCustomerMigrationStageTable must create on the same connection and transaction, and
' then ExecuteCustomerStageUpsert matches them on a normalized code key. Current balances are
' loaded, staged and upserted in one transaction that is rolled back when any balance has no
' matching customer.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class frmDataMigrationCenter
    Inherits Form

    ''' <summary>
    ''' Drops rows whose code or name is blank, and keeps only the first row for each normalized
    ''' code key. Returns an empty list when the table is missing or the code or name column cannot
    ''' be found.
    ''' </summary>
    Private Function LoadSourceCustomers() As List(Of SourceCustomerMigrationRow)
        ' The Rx selection skips the SQL reading below.
        If IsRxSelected Then Return RxLoadCustomers()

        Dim result As New List(Of SourceCustomerMigrationRow)()
        Dim customersTableName As String = GetActiveSourceCustomersTableName()
        Using connection As New SqlConnection(BuildSourceConnectionString())
            connection.Open()
            ' A missing table returns the empty list without a log entry, unlike the
            ' unresolved-column case below.
            If Not TableExists(connection, customersTableName) Then Return result

            Dim columns As HashSet(Of String) = GetTableColumns(connection, customersTableName)
            Dim codeColumn As String
            Dim nameColumn As String
            ' Candidates are tried left to right and the first one present in the table wins. For
            ' example, customer_code is used over customer_id when both exist.
            If IsProgram2Selected Then
                codeColumn = FindFirstExistingColumn(columns, {"customer_code", "customer_id"})
                nameColumn = FindFirstExistingColumn(columns, {"customer_name_ar", "customer_name_en"})
            Else
                codeColumn = FindFirstExistingColumn(columns, {"cust_code", "customerid", "cust_id", "code"})
                nameColumn = FindFirstExistingColumn(columns, {"cust_name_ar", "cust_name", "name_ar", "name"})
            End If

            ' FindFirstExistingColumn gives "" when no candidate exists, and "" means "absent" for
            ' every column variable in this method.
            If codeColumn = "" OrElse nameColumn = "" Then
                AppendLog("العملاء: تعذر تحديد أعمدة الكود أو الاسم في جدول المصدر.", False)
                Return result
            End If

            ' For program 2, several optional columns are set to "" outright, so
            ' GetOptionalReaderText is passed an empty column name for them.
            Dim phoneColumn As String = If(IsProgram2Selected, FindFirstExistingColumn(columns, {"mobile", "tel"}), FindFirstExistingColumn(columns, {"cust_mobile", "cust_phone", "cust_tel", "mobile", "phone", "tel"}))
            ' When this stays "", ContactNo2 becomes Nothing, which is staged as NULL, and the
            ' upsert's COALESCE then keeps the customer's existing ContactNo2.
            Dim phone2Column As String = If(IsProgram2Selected, "", FindFirstExistingColumn(columns, {"cust_tel"}))
            Dim paymentColumn As String = If(IsProgram2Selected, "", FindFirstExistingColumn(columns, {"cust_payment"}))
            Dim addressColumn As String = If(IsProgram2Selected, FindFirstExistingColumn(columns, {"address"}), FindFirstExistingColumn(columns, {"cust_address", "address"}))
            Dim notesColumn As String = If(IsProgram2Selected, "", FindFirstExistingColumn(columns, {"cust_notes", "notes", "remarks"}))
            ' Program 2 keeps one signed money column, while the other sources keep separate
            ' opening debit and credit columns.
            Dim currentMoneyColumn As String = If(IsProgram2Selected, FindFirstExistingColumn(columns, {"customer_current_money", "customer_start_money"}), "")
            Dim startDebitColumn As String = If(IsProgram2Selected, "", FindFirstExistingColumn(columns, {"cust_start_debit", "start_debit", "opening_debit"}))
            Dim startCreditColumn As String = If(IsProgram2Selected, "", FindFirstExistingColumn(columns, {"cust_start_credit", "start_credit", "opening_credit"}))
            Dim localDiscountColumn As String = If(IsProgram2Selected, "", FindFirstExistingColumn(columns, {"c_local_items_disc"}))
            Dim localMadeDiscountColumn As String = If(IsProgram2Selected, "", FindFirstExistingColumn(columns, {"c_local_made_items_disc"}))
            Dim importedDiscountColumn As String = If(IsProgram2Selected, "", FindFirstExistingColumn(columns, {"c_imported_items_disc"}))
            Dim specialImportDiscountColumn As String = If(IsProgram2Selected, "", FindFirstExistingColumn(columns, {"c_special_import_items_disc"}))
            Dim investmentDiscountColumn As String = If(IsProgram2Selected, "", FindFirstExistingColumn(columns, {"c_investment_items_disc"}))
            Dim otherDiscountColumn As String = If(IsProgram2Selected, "", FindFirstExistingColumn(columns, {"c_other_items_disc"}))

            ' Reads every column and then picks values by the resolved names. The table name goes
            ' through EscapeSqlIdentifier because it cannot be passed as a parameter.
            Dim query As String = "SELECT * FROM " & EscapeSqlIdentifier(customersTableName)
            Using command As New SqlCommand(query, connection)
                ' A CommandTimeout of zero lets a large source table read without a time limit.
                command.CommandTimeout = 0
                Using reader As SqlDataReader = command.ExecuteReader()
                    ' Duplicates are found by the normalized key, ignoring case, so codes that
                    ' differ only in case or in the characters NormalizeLookupKey changes count as
                    ' one customer.
                    Dim seenKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    While reader.Read()
                        Dim customerCode As String = NormalizeCode(reader(codeColumn))
                        Dim customerName As String = NormalizeCode(reader(nameColumn))
                        If customerCode = "" OrElse customerName = "" Then Continue While

                        Dim codeKey As String = NormalizeLookupKey(customerCode)
                        ' A later row with an already-seen key is dropped silently, so the first
                        ' row read wins.
                        If Not seenKeys.Add(codeKey) Then Continue While

                        Dim balanceInfo As (Decimal, String)
                        If IsProgram2Selected Then
                            ' The sign picks the label and the magnitude is stored. For example,
                            ' -250 gives (250, دائن), while 0 or 400 gives the مدين label.
                            Dim currentMoney As Decimal = ParseFlexibleDecimal(GetOptionalReaderText(reader, currentMoneyColumn), 0D)
                            balanceInfo = (Math.Abs(currentMoney), If(currentMoney < 0D, "دائن", "مدين"))
                        Else
                            Dim startDebit As Decimal = ParseFlexibleDecimal(GetOptionalReaderText(reader, startDebitColumn), 0D)
                            Dim startCredit As Decimal = ParseFlexibleDecimal(GetOptionalReaderText(reader, startCreditColumn), 0D)
                            ' The separate start debit and credit amounts are combined by
                            ' BuildOpeningBalanceInfo into the same (amount, label) pair.
                            balanceInfo = BuildOpeningBalanceInfo(startDebit, startCredit, True)
                        End If

                        ' The code and name are cut to 50 and 200 characters, matching CustomerID
                        ' NVARCHAR(50) and CustomerName NVARCHAR(200) in the stage table. The
                        ' discount columns are folded into three groups by
                        ' ResolveMergedOriginDiscountValue.
                        result.Add(New SourceCustomerMigrationRow With {
                            .CustomerCode = TrimToLength(customerCode, 50),
                            .CustomerName = TrimToLength(customerName, 200),
                            .ContactNo = TrimToLength(GetOptionalReaderText(reader, phoneColumn), 50),
                            .ContactNo2 = If(phone2Column = "", Nothing, TrimToLength(GetOptionalReaderText(reader, phone2Column), 50)),
                            .PaymentMethodCode = MapGeniusCustomerPayment(GetOptionalReaderText(reader, paymentColumn)),
                            .Address = GetOptionalReaderText(reader, addressColumn),
                            .Remarks = GetOptionalReaderText(reader, notesColumn),
                            .OpeningBalance = balanceInfo.Item1,
                            .OpeningBalanceType = balanceInfo.Item2,
                            .LocalOriginDiscount = ResolveMergedOriginDiscountValue(GetOptionalReaderText(reader, localDiscountColumn), GetOptionalReaderText(reader, localMadeDiscountColumn)),
                            .ImportedOriginDiscount = ResolveMergedOriginDiscountValue(GetOptionalReaderText(reader, importedDiscountColumn), GetOptionalReaderText(reader, specialImportDiscountColumn), GetOptionalReaderText(reader, investmentDiscountColumn)),
                            .OtherOriginDiscount = ResolveMergedOriginDiscountValue(GetOptionalReaderText(reader, otherDiscountColumn))
                        })
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Returns the largest parsed value, limited to the range 0 to 100. For example, ("5", "12.5")
    ''' gives 12.5, ("150") gives 100, and no arguments give 0.
    ''' </summary>
    Private Function ResolveMergedOriginDiscountValue(ParamArray sourceValues As String()) As Decimal
        Dim maxValue As Decimal = 0D
        ' An explicit Nothing array returns 0 instead of failing in the loop.
        If sourceValues Is Nothing Then Return maxValue

        For Each sourceValue As String In sourceValues
            ' Text that does not parse counts as 0 because of the 0D default passed here.
            Dim parsedValue As Decimal = ParseFlexibleDecimal(sourceValue, 0D)
            If parsedValue > maxValue Then maxValue = parsedValue
        Next

        If maxValue < 0D Then Return 0D
        ' Values above 100 are capped so a merged discount never goes over 100.
        If maxValue > 100D Then Return 100D
        Return maxValue
    End Function

    ''' <summary>
    ''' Column names match #MigrationCustomerStage except StageRowID, IsExisting and TargetID, which
    ''' the server fills through the identity column, a default and the upsert.
    ''' </summary>
    Private Function BuildCustomerMigrationStageTable(rows As IEnumerable(Of SourceCustomerMigrationRow)) As DataTable
        Dim table As New DataTable()
        table.Columns.Add("CustomerCodeKey", GetType(String))
        table.Columns.Add("CustomerID", GetType(String))
        table.Columns.Add("CustomerName", GetType(String))
        table.Columns.Add("ContactNo", GetType(String))
        table.Columns.Add("ContactNo2", GetType(String))
        table.Columns.Add("PaymentMethodCode", GetType(Integer))
        table.Columns.Add("Address", GetType(String))
        table.Columns.Add("Remarks", GetType(String))
        table.Columns.Add("OpeningBalance", GetType(Decimal))
        table.Columns.Add("OpeningBalanceType", GetType(String))

        For Each row As SourceCustomerMigrationRow In rows
            ' Rows that are Nothing or have a blank code or name are skipped here as well, since
            ' this method accepts any enumerable, not only the output of LoadSourceCustomers.
            If row Is Nothing OrElse row.CustomerCode = "" OrElse row.CustomerName = "" Then Continue For

            ' The source cash customer is never staged, and the log notes any nonzero balance of
            ' its that is not carried over.
            If CashCustomerHelper.IsSourceCashCustomer(row.CustomerCode, row.CustomerName) Then
                AppendLog("العملاء: تم تخطي «" & row.CustomerName & "» (كود " & row.CustomerCode & ") لأنه عميل النقدي؛ هيتسجل على عميل النقدي كود 0." & If(row.OpeningBalance <> 0D, " رصيده في البرنامج القديم " & row.OpeningBalance.ToString("0.##", CultureInfo.InvariantCulture) & " لم يُنقل.", ""), False)
                Continue For
            End If

            Dim dataRow As DataRow = table.NewRow()
            ' This key is what the upsert compares with the target's CustomerID after the SQL side
            ' strips whitespace and upper-cases it.
            dataRow("CustomerCodeKey") = NormalizeLookupKey(row.CustomerCode)
            dataRow("CustomerID") = TrimToLength(row.CustomerCode, 50)
            dataRow("CustomerName") = TrimToLength(row.CustomerName, 200)
            ' An empty phone is staged as NULL, and for existing customers the upsert then
            ' overwrites ContactNo with NULL.
            dataRow("ContactNo") = If(row.ContactNo <> "", CObj(row.ContactNo), DBNull.Value)
            dataRow("ContactNo2") = If(row.ContactNo2 IsNot Nothing, CObj(row.ContactNo2), DBNull.Value)
            ' A NULL payment code keeps the existing value on update and becomes 1 on insert.
            dataRow("PaymentMethodCode") = If(row.PaymentMethodCode.HasValue, CObj(row.PaymentMethodCode.Value), DBNull.Value)
            dataRow("Address") = DbStringOrNull(row.Address, -1)
            dataRow("Remarks") = DbStringOrNull(row.Remarks, -1)
            dataRow("OpeningBalance") = row.OpeningBalance
            dataRow("OpeningBalanceType") = DbStringOrNull(row.OpeningBalanceType, 20)
            table.Rows.Add(dataRow)
        Next
        Return table
    End Function

    ''' <summary>
    ''' A # table exists only for the session that creates it, so it must be created on the same
    ''' connection and transaction used for the bulk copy and the upsert. COLLATE DATABASE_DEFAULT
    ''' makes its text columns use the target database's collation, so joins with dbo.Customer do
    ''' not fail on a collation conflict.
    ''' </summary>
    Private Sub CreateCustomerMigrationStageTable(connection As SqlConnection, transaction As SqlTransaction)
        ExecuteSqlNonQuery(connection, transaction,
            "CREATE TABLE #MigrationCustomerStage" & vbCrLf &
            "(" & vbCrLf &
            "    StageRowID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," & vbCrLf &
            "    CustomerCodeKey NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    CustomerID NVARCHAR(50) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    CustomerName NVARCHAR(200) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    ContactNo NVARCHAR(50) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    ContactNo2 NVARCHAR(50) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    PaymentMethodCode INT NULL," & vbCrLf &
            "    Address NVARCHAR(MAX) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    Remarks NVARCHAR(MAX) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    OpeningBalance DECIMAL(18,4) NOT NULL," & vbCrLf &
            "    OpeningBalanceType NVARCHAR(20) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    IsExisting BIT NOT NULL CONSTRAINT DF_MigrationCustomerStage_IsExisting DEFAULT(0)," & vbCrLf &
            "    TargetID INT NULL" & vbCrLf &
            ");")
    End Sub

    ''' <summary>
    ''' Runs as one batch. It marks stage rows whose key equals the target's trimmed, upper-cased
    ''' CustomerID with spaces, tabs, CR and LF removed. It gives new rows IDs after the current
    ''' maximum, updates the existing customers and inserts the rest. Returns (inserted, updated).
    ''' </summary>
    Private Function ExecuteCustomerStageUpsert(connection As SqlConnection, transaction As SqlTransaction) As (Integer, Integer)
        Dim sql As String =
            "UPDATE s" & vbCrLf &
            "SET s.TargetID = c.ID," & vbCrLf &
            "    s.IsExisting = 1" & vbCrLf &
            "FROM #MigrationCustomerStage s" & vbCrLf &
            "INNER JOIN dbo.Customer c" & vbCrLf &
            "    ON UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(c.CustomerID, N''))), N' ', N''), CHAR(9), N''), CHAR(10), N''), CHAR(13), N'')) = s.CustomerCodeKey;" & vbCrLf &
            vbCrLf &
            "DECLARE @UpdatedCount INT = (SELECT COUNT(1) FROM #MigrationCustomerStage WHERE IsExisting = 1);" & vbCrLf &
            "DECLARE @MaxID INT = ISNULL((SELECT MAX(ID) FROM dbo.Customer), 0);" & vbCrLf &
            vbCrLf &
            ";WITH NewRows AS" & vbCrLf &
            "(" & vbCrLf &
            "    SELECT StageRowID," & vbCrLf &
            "           ROW_NUMBER() OVER (ORDER BY StageRowID) AS RowNo" & vbCrLf &
            "    FROM #MigrationCustomerStage" & vbCrLf &
            "    WHERE IsExisting = 0" & vbCrLf &
            ")" & vbCrLf &
            "UPDATE s" & vbCrLf &
            "SET s.TargetID = @MaxID + n.RowNo" & vbCrLf &
            "FROM #MigrationCustomerStage s" & vbCrLf &
            "INNER JOIN NewRows n ON n.StageRowID = s.StageRowID;" & vbCrLf &
            vbCrLf &
            "UPDATE c" & vbCrLf &
            "SET c.CustomerID = s.CustomerID," & vbCrLf &
            "    c.[Name] = s.CustomerName," & vbCrLf &
            "    c.ContactNo = s.ContactNo," & vbCrLf &
            "    c.ContactNo2 = COALESCE(s.ContactNo2,c.ContactNo2)," & vbCrLf &
            "    c.PaymentMethodCode = COALESCE(s.PaymentMethodCode,c.PaymentMethodCode)," & vbCrLf &
            "    c.Address = s.Address," & vbCrLf &
            "    c.Remarks = s.Remarks," & vbCrLf &
            "    c.OpeningBalance = s.OpeningBalance," & vbCrLf &
            "    c.OpeningBalanceType = s.OpeningBalanceType," & vbCrLf &
            "    c.CustomerType = N'Regular'" & vbCrLf &
            "FROM dbo.Customer c" & vbCrLf &
            "INNER JOIN #MigrationCustomerStage s ON s.TargetID = c.ID" & vbCrLf &
            "WHERE s.IsExisting = 1;" & vbCrLf &
            vbCrLf &
            "INSERT INTO dbo.Customer" & vbCrLf &
            "(" & vbCrLf &
            "    ID, CustomerID, [Name], Gender, Address, City, ContactNo, ContactNo2, PaymentMethodCode, EmailID, Remarks, State, ZipCode, Photo, OpeningBalance, OpeningBalanceType, CustomerType, CustomerSubType" & vbCrLf &
            ")" & vbCrLf &
            "SELECT" & vbCrLf &
            "    s.TargetID, s.CustomerID, s.CustomerName, N'', s.Address, N'', s.ContactNo, s.ContactNo2, COALESCE(s.PaymentMethodCode,1), N'', s.Remarks, N'', N'', NULL, s.OpeningBalance, s.OpeningBalanceType, N'Regular', N''" & vbCrLf &
            "FROM #MigrationCustomerStage s" & vbCrLf &
            "WHERE s.IsExisting = 0;" & vbCrLf &
            vbCrLf &
            "SELECT" & vbCrLf &
            "    (SELECT COUNT(1) FROM #MigrationCustomerStage WHERE IsExisting = 0) AS InsertedCount," & vbCrLf &
            "    @UpdatedCount AS UpdatedCount;"

        ' The whole script is sent in one command, so every statement runs inside the caller's
        ' transaction.
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 0
            Using reader As SqlDataReader = command.ExecuteReader()
                If reader.Read() Then
                    ' UpdatedCount is read before the insert, and InsertedCount counts the stage
                    ' rows that stayed unmatched. For example, with a current MAX(ID) of 120 and
                    ' three new rows, the new IDs are 121 to 123 in StageRowID order, and the
                    ' result is (3, updated).
                    Return (Convert.ToInt32(reader("InsertedCount")), Convert.ToInt32(reader("UpdatedCount")))
                End If
            End Using
        End Using
        ' Reached only when the batch produces no result row.
        Return (0, 0)
    End Function

    ''' <summary>
    ''' When rows is Nothing, the balances are loaded from the source. An empty list logs and
    ''' returns before the target is touched.
    ''' </summary>
    Private Sub ExecuteCustomerCurrentBalanceMigration(Optional rows As List(Of SourceCustomerCurrentBalanceRow) = Nothing)
        If rows Is Nothing Then rows = LoadSourceCustomerCurrentBalances()
        If rows.Count = 0 Then
            AppendLog("رصيد العملاء الحالي: لا توجد بيانات صالحة للاستيراد.", False)
            Return
        End If

        Dim targetConnectionString As String = GetTargetConnectionString()
        ' Prepares the ledger schema before the transaction opens, and throws when it cannot.
        If Not FinanceMovementHelper.EnsureSupplierLedgerBookManualReferenceSchema(targetConnectionString) Then
            Throw New InvalidOperationException("تعذر تجهيز جدول القيود قبل ترحيل رصيد العملاء الحالي.")
        End If

        Using connection As New SqlConnection(targetConnectionString)
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction()
                Try
                    CreateCustomerCurrentBalanceStageTable(connection, transaction)
                    ' The stage table must exist before the bulk copy, and both use the same
                    ' transaction so the upsert can see the staged rows.
                    BulkCopyTable(connection, transaction, "#MigrationCustomerCurrentBalanceStage", BuildCustomerCurrentBalanceStageTable(rows))
                    Dim counts As (Integer, Integer, Integer) = ExecuteCustomerCurrentBalanceStageUpsert(connection, transaction)
                    ' Item2 counts balances with no matching customer code, and any such balance
                    ' aborts the whole batch, so nothing is committed.
                    If counts.Item2 > 0 Then
                        Throw New InvalidOperationException("توجد أرصدة عملاء بلا كود مطابق؛ لم تُعتمد أرصدة العملاء. صحح الربط وأعد النقل.")
                    End If
                    transaction.Commit()
                    ' The log reports Item1 as customers updated, Item2 as unmatched codes and
                    ' Item3 as opening movements created in the account statement.
                    AppendLog("رصيد العملاء الحالي: تحديث " & counts.Item1.ToString("N0", CultureInfo.InvariantCulture) & " عميل، وتخطي " & counts.Item2.ToString("N0", CultureInfo.InvariantCulture) & " لعدم العثور على كود مطابق، وإنشاء " & counts.Item3.ToString("N0", CultureInfo.InvariantCulture) & " حركة افتتاحية في كشف الحساب.", False)
                Catch ex As Exception
                    Try
                        ' An error from Rollback is swallowed, so the Throw below rethrows the
                        ' original exception with its stack trace.
                        transaction.Rollback()
                    Catch rollbackError As Exception
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' For sources other than Rx and program 2, joins the balance view to the customers table on
    ''' the customer id and sums signed balances per normalized code. Missing objects or columns are
    ''' logged and give an empty list.
    ''' </summary>
    Private Function LoadSourceCustomerCurrentBalances() As List(Of SourceCustomerCurrentBalanceRow)
        If IsRxSelected Then Return RxLoadCustomerCurrentBalances()

        Dim result As New List(Of SourceCustomerCurrentBalanceRow)()
        If IsProgram2Selected Then Return LoadProgram2CustomerCurrentBalances()

        Dim customersTableName As String = GetActiveSourceCustomersTableName()
        Using connection As New SqlConnection(BuildSourceConnectionString())
            connection.Open()
            If Not TableExists(connection, SourceCustomerCurrentBalanceViewName) Then
                AppendLog("رصيد العملاء الحالي: الكائن v_CustTransClass غير موجود في قاعدة المصدر.", False)
                Return result
            End If
            If Not TableExists(connection, customersTableName) Then
                AppendLog("رصيد العملاء الحالي: جدول العملاء " & customersTableName & " غير موجود في قاعدة المصدر.", False)
                Return result
            End If

            Dim customerColumns As HashSet(Of String) = GetTableColumns(connection, customersTableName)
            Dim viewColumns As HashSet(Of String) = GetTableColumns(connection, SourceCustomerCurrentBalanceViewName)
            Dim idColumn As String = FindFirstExistingColumn(customerColumns, {"cust_id", "customerid", "id"})
            ' cust_id is the last code candidate, so a table without any code column uses its id
            ' as the customer code.
            Dim codeColumn As String = FindFirstExistingColumn(customerColumns, {"cust_code", "customerid", "code", "cust_id"})
            Dim nameColumn As String = FindFirstExistingColumn(customerColumns, {"cust_name_ar", "cust_name", "name_ar", "name"})
            Dim viewCustomerIdColumn As String = FindFirstExistingColumn(viewColumns, {"t_cust_id", "cust_id", "customer_id"})
            Dim balanceColumn As String = FindFirstExistingColumn(viewColumns, {"t_current_credit", "current_credit", "balance", "current_balance"})

            If idColumn = "" OrElse codeColumn = "" OrElse nameColumn = "" Then
                AppendLog("رصيد العملاء الحالي: تعذر تحديد أعمدة مسلسل/كود/اسم العميل في جدول المصدر.", False)
                Return result
            End If
            If viewCustomerIdColumn = "" OrElse balanceColumn = "" Then
                AppendLog("رصيد العملاء الحالي: تعذر تحديد أعمدة مسلسل العميل أو الرصيد الحالي في v_CustTransClass.", False)
                Return result
            End If

            ' The inner join drops view rows that have no customer record.
            Dim query As String =
                "SELECT" & vbCrLf &
                "    c." & EscapeSqlIdentifier(codeColumn) & " AS CustomerCode," & vbCrLf &
                "    c." & EscapeSqlIdentifier(nameColumn) & " AS CustomerName," & vbCrLf &
                "    v." & EscapeSqlIdentifier(balanceColumn) & " AS CurrentBalance" & vbCrLf &
                "FROM " & EscapeSqlIdentifier(SourceCustomerCurrentBalanceViewName) & " v" & vbCrLf &
                "INNER JOIN " & EscapeSqlIdentifier(customersTableName) & " c" & vbCrLf &
                "    ON c." & EscapeSqlIdentifier(idColumn) & " = v." & EscapeSqlIdentifier(viewCustomerIdColumn)

            Using command As New SqlCommand(query, connection)
                command.CommandTimeout = 0
                Using reader As SqlDataReader = command.ExecuteReader()
                    Dim balancesByKey As New Dictionary(Of String, SourceCustomerCurrentBalanceRow)(StringComparer.OrdinalIgnoreCase)
                    While reader.Read()
                        Dim customerCode As String = TrimToLength(GetReaderText(reader, "CustomerCode"), 50)
                        Dim customerName As String = TrimToLength(GetReaderText(reader, "CustomerName"), 200)
                        If customerCode = "" OrElse customerName = "" Then Continue While

                        Dim currentBalance As Decimal = ParseFlexibleDecimal(GetReaderText(reader, "CurrentBalance"), 0D)
                        Dim codeKey As String = NormalizeLookupKey(customerCode)
                        ' Rows whose normalized key is empty are skipped, because they could never
                        ' match a target customer.
                        If codeKey = "" Then Continue While

                        Dim balanceInfo As (Decimal, String) = BuildCurrentCustomerBalanceInfo(currentBalance)
                        If balancesByKey.ContainsKey(codeKey) Then
                            Dim netBalance As Decimal = balancesByKey(codeKey).OpeningBalance
                            ' Credit balances are stored as positive magnitudes, so they are
                            ' turned negative before the new amount is added. For example, a
                            ' stored (50, دائن) followed by +20 gives -30, which becomes (30,
                            ' دائن).
                            If String.Equals(balancesByKey(codeKey).OpeningBalanceType, "دائن", StringComparison.OrdinalIgnoreCase) Then netBalance = -netBalance
                            netBalance = netBalance + currentBalance
                            balanceInfo = BuildCurrentCustomerBalanceInfo(netBalance)
                            balancesByKey(codeKey).OpeningBalance = balanceInfo.Item1
                            balancesByKey(codeKey).OpeningBalanceType = balanceInfo.Item2
                        Else
                            balancesByKey.Add(codeKey, New SourceCustomerCurrentBalanceRow With {
                                .CustomerCode = customerCode,
                                .CustomerName = customerName,
                                .OpeningBalance = balanceInfo.Item1,
                                .OpeningBalanceType = balanceInfo.Item2
                            })
                        End If
                    End While
                    ' Each customer code contributes one row carrying the net of all its view
                    ' rows.
                    result.AddRange(balancesByKey.Values)
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Unlike the other loaders, this one throws instead of returning empty: on a missing
    ''' customer_current_money column, on unresolved code or name columns, and on a duplicate or
    ''' too-long code.
    ''' </summary>
    Private Function LoadProgram2CustomerCurrentBalances() As List(Of SourceCustomerCurrentBalanceRow)
        Dim result As New List(Of SourceCustomerCurrentBalanceRow)()
        Using connection As New SqlConnection(BuildSourceConnectionString())
            connection.Open()
            Dim columns As HashSet(Of String) = GetTableColumns(connection, "Customer")
            If Not columns.Contains("customer_current_money") Then
                Throw New InvalidOperationException("رصيد العملاء الحالي: العمود customer_current_money غير موجود في مصدر البرنامج 2.")
            End If

            Dim codeColumn As String = FindFirstExistingColumn(columns, {"customer_code", "customer_id"})
            Dim nameColumn As String = FindFirstExistingColumn(columns, {"customer_name_ar", "customer_name_en"})
            If codeColumn = "" OrElse nameColumn = "" Then
                Throw New InvalidOperationException("رصيد العملاء الحالي: تعذر تحديد كود واسم العميل في مصدر البرنامج 2.")
            End If

            Using command As New SqlCommand("SELECT " & EscapeSqlIdentifier(codeColumn) & " AS CustomerCode, " & EscapeSqlIdentifier(nameColumn) & " AS CustomerName, customer_current_money FROM dbo.Customer", connection)
                command.CommandTimeout = 0
                Using reader As SqlDataReader = command.ExecuteReader()
                    Dim seenKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    While reader.Read()
                        Dim customerCode As String = NormalizeCode(reader("CustomerCode"))
                        Dim customerName As String = NormalizeCode(reader("CustomerName"))
                        If customerCode = "" OrElse customerName = "" Then Continue While

                        ' A code over 50 characters is rejected here, not cut, and a repeated
                        ' normalized key is also fatal, unlike the silent first-wins rule in
                        ' LoadSourceCustomers.
                        If customerCode.Length > 50 OrElse Not seenKeys.Add(NormalizeLookupKey(customerCode)) Then
                            Throw New InvalidOperationException("رصيد العملاء الحالي: كود عميل مكرر أو أطول من 50 حرفًا: " & customerCode)
                        End If

                        ' DBNull is read as 0, and the raw value goes through Convert.ToDecimal,
                        ' not ParseFlexibleDecimal.
                        Dim balanceInfo As (Decimal, String) = BuildCurrentCustomerBalanceInfo(Convert.ToDecimal(If(reader("customer_current_money") Is DBNull.Value, CObj(0D), reader("customer_current_money"))))
                        result.Add(New SourceCustomerCurrentBalanceRow With {
                            .CustomerCode = customerCode,
                            .CustomerName = TrimToLength(customerName, 200),
                            .OpeningBalance = balanceInfo.Item1,
                            .OpeningBalanceType = balanceInfo.Item2
                        })
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Splits a signed net amount into its magnitude and a label. For example, 75 gives (75, مدين),
    ''' -12.5 gives (12.5, دائن), and 0 gives (0, مدين).
    ''' </summary>
    Private Function BuildCurrentCustomerBalanceInfo(netBalanceValue As Decimal) As (Decimal, String)
        If netBalanceValue > 0D Then Return (Math.Abs(netBalanceValue), "مدين")
        If netBalanceValue < 0D Then Return (Math.Abs(netBalanceValue), "دائن")
        Return (0D, "مدين")
    End Function

    ''' <summary>
    ''' Builds a table with only the key, code, name and balance columns. Unlike the customer stage
    ''' builder, it does not skip rows with a blank name.
    ''' </summary>
    Private Function BuildCustomerCurrentBalanceStageTable(rows As IEnumerable(Of SourceCustomerCurrentBalanceRow)) As DataTable
        Dim table As New DataTable()
        table.Columns.Add("CustomerCodeKey", GetType(String))
        table.Columns.Add("CustomerID", GetType(String))
        table.Columns.Add("CustomerName", GetType(String))
        table.Columns.Add("OpeningBalance", GetType(Decimal))
        table.Columns.Add("OpeningBalanceType", GetType(String))

        For Each row As SourceCustomerCurrentBalanceRow In rows
            If row Is Nothing OrElse row.CustomerCode = "" Then Continue For

            ' Cash-customer balances are never staged, and a skip is logged only when the balance
            ' is nonzero.
            If CashCustomerHelper.IsSourceCashCustomer(row.CustomerCode, row.CustomerName) Then
                If row.OpeningBalance <> 0D Then
                    AppendLog("رصيد العملاء الحالي: تم تخطي رصيد «" & row.CustomerName & "» (كود " & row.CustomerCode & ") = " & row.OpeningBalance.ToString("0.##", CultureInfo.InvariantCulture) & " لأنه عميل النقدي.", False)
                End If
                Continue For
            End If

            Dim dataRow As DataRow = table.NewRow()
            ' The same key normalization as the customer stage, so a balance matches the customer
            ' that the customer migration created or updated.
            dataRow("CustomerCodeKey") = NormalizeLookupKey(row.CustomerCode)
            dataRow("CustomerID") = TrimToLength(row.CustomerCode, 50)
            dataRow("CustomerName") = TrimToLength(row.CustomerName, 200)
            dataRow("OpeningBalance") = row.OpeningBalance
            dataRow("OpeningBalanceType") = DbStringOrNull(row.OpeningBalanceType, 20)
            table.Rows.Add(dataRow)
        Next
        Return table
    End Function
End Class

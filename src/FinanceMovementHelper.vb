' Records and reports money movements between cash accounts (safe, POS point, bank, e-wallet) and
' parties (supplier, customer, employee, operating expenses), keeping FinanceAccount balances and
' the LedgerBook and SupplierLedgerBook tables in step with them. SaveFinanceMovement validates a
' request and resolves the open POS shift. Then, in one transaction, it inserts the
' FinanceMovement row, adjusts account balances and writes ledger rows keyed by an FM-number built
' from the new ID. Salary payments take a separate serializable, idempotent path that also settles
' a linked customer's debt. The Ensure* methods add or widen tables before use, and the audit
' methods recount and re-post ledger rows.
Imports System.Data.SqlClient

Public Module FinanceMovementHelper

    ''' <summary>
    ''' Type keys stored in FinanceMovement.FromTypeKey and ToTypeKey and compared only after
    ''' NormalizeFinanceMovementType upper-cases them. SAFE, POS_POINT, BANK and EWALLET are the
    ''' account-backed types (see IsFinancialMovementType), and only those change FinanceAccount
    ''' balances. The POS_POINT text is also written literally into the report SQL, so renaming a
    ''' value here needs matching SQL changes.
    ''' </summary>
    Public Const FinanceMovementTypeSafe As String = "SAFE"
    Public Const FinanceMovementTypePosPoint As String = "POS_POINT"
    Public Const FinanceMovementTypeBank As String = "BANK"
    Public Const FinanceMovementTypeEWallet As String = "EWALLET"
    Public Const FinanceMovementTypeSupplier As String = "SUPPLIER"
    Public Const FinanceMovementTypeCustomer As String = "CUSTOMER"
    Public Const FinanceMovementTypeEmployee As String = "EMPLOYEE"
    Public Const FinanceMovementTypeOther As String = "OTHER"

    ''' <summary>
    ''' Adds the settlement columns (payment mode, finance account ID, type and name) to SalesReturn
    ''' and PurchaseReturn when missing. It then back-fills FinanceAccountName from FinanceAccount.
    ''' Success is cached per connection string in SchemaReadyCache, so later calls return True
    ''' without touching the database. A blank connection string returns False. A database error
    ''' shows a message box and returns False without caching, so the next call tries again.
    ''' </summary>
    Public Function EnsureReturnSettlementSchema(ByVal connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        If SchemaReadyCache.IsSchemaReady("ReturnSettlement", connectionString) Then Return True

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                ' Each statement checks COL_LENGTH first, so running the list again on an upgraded
                ' database changes nothing; they are sent one command at a time over the same open
                ' connection.
                Dim columnQueries As String() = {
                    "IF COL_LENGTH('dbo.SalesReturn', 'PaymentMode') IS NULL ALTER TABLE dbo.SalesReturn ADD PaymentMode NVARCHAR(20) NULL;",
                    "IF COL_LENGTH('dbo.SalesReturn', 'FinanceAccountID') IS NULL ALTER TABLE dbo.SalesReturn ADD FinanceAccountID INT NULL;",
                    "IF COL_LENGTH('dbo.SalesReturn', 'FinanceAccountType') IS NULL ALTER TABLE dbo.SalesReturn ADD FinanceAccountType INT NULL;",
                    "IF COL_LENGTH('dbo.SalesReturn', 'FinanceAccountName') IS NULL ALTER TABLE dbo.SalesReturn ADD FinanceAccountName NVARCHAR(150) NULL;",
                    "IF COL_LENGTH('dbo.PurchaseReturn', 'PaymentMode') IS NULL ALTER TABLE dbo.PurchaseReturn ADD PaymentMode NVARCHAR(20) NULL;",
                    "IF COL_LENGTH('dbo.PurchaseReturn', 'FinanceAccountID') IS NULL ALTER TABLE dbo.PurchaseReturn ADD FinanceAccountID INT NULL;",
                    "IF COL_LENGTH('dbo.PurchaseReturn', 'FinanceAccountType') IS NULL ALTER TABLE dbo.PurchaseReturn ADD FinanceAccountType INT NULL;",
                    "IF COL_LENGTH('dbo.PurchaseReturn', 'FinanceAccountName') IS NULL ALTER TABLE dbo.PurchaseReturn ADD FinanceAccountName NVARCHAR(150) NULL;"
                }

                For Each query As String In columnQueries
                    Using cmd As New SqlCommand(query, cn)
                        cmd.ExecuteNonQuery()
                    End Using
                Next

                ' The back-fill runs after the ALTERs because it reads FinanceAccountID and
                ' FinanceAccountName, which they may have just created. Rows that already have
                ' non-blank name text are left alone, and NULL, zero or negative account IDs are
                ' skipped by the ISNULL(...,0) > 0 test.
                Using cmd As New SqlCommand("
UPDATE sr
SET sr.FinanceAccountName = fa.AccountName
FROM dbo.SalesReturn sr
INNER JOIN dbo.FinanceAccount fa ON fa.AccountID = sr.FinanceAccountID
WHERE ISNULL(sr.FinanceAccountID,0) > 0
  AND ISNULL(LTRIM(RTRIM(sr.FinanceAccountName)), N'') = N'';

UPDATE pr
SET pr.FinanceAccountName = fa.AccountName
FROM dbo.PurchaseReturn pr
INNER JOIN dbo.FinanceAccount fa ON fa.AccountID = pr.FinanceAccountID
WHERE ISNULL(pr.FinanceAccountID,0) > 0
  AND ISNULL(LTRIM(RTRIM(pr.FinanceAccountName)), N'') = N'';", cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            ' Marked ready only after both the column step and the back-fill succeed; an exception
            ' skips this line and the cache stays unset.
            SchemaReadyCache.MarkSchemaReady("ReturnSettlement", connectionString)

            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز حقول السداد في مرتجع البيع ومرتجع الشراء." & Environment.NewLine & ex.Message, "المرتجعات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps a stored FinanceAccountType value to its movement type key. Any value not listed gives
    ''' an empty string, which NormalizeFinanceMovementType and IsFinancialMovementType then treat
    ''' as no type.
    ''' </summary>
    Public Function GetFinanceMovementTypeKeyByAccountType(ByVal accountType As Integer) As String
        Select Case accountType
            Case CInt(FinanceAccountType.Safe)
                Return FinanceMovementTypeSafe
            Case CInt(FinanceAccountType.PosPoint)
                Return FinanceMovementTypePosPoint
            Case CInt(FinanceAccountType.Bank)
                Return FinanceMovementTypeBank
            Case CInt(FinanceAccountType.EWallet)
                Return FinanceMovementTypeEWallet
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Cached wrapper: the full DDL batch in EnsureFinanceMovementSchemaCore runs at most once per
    ''' connection string while the cache holds it. A failed run is not cached, so it is retried on
    ''' the next call. Most readers and writers of FinanceMovement call this first.
    ''' </summary>
    Public Function EnsureFinanceMovementSchema(ByVal connectionString As String) As Boolean
        If SchemaReadyCache.IsSchemaReady("FinanceMovement", connectionString) Then Return True
        Dim ok As Boolean = EnsureFinanceMovementSchemaCore(connectionString)
        If ok Then SchemaReadyCache.MarkSchemaReady("FinanceMovement", connectionString)
        Return ok
    End Function

    ''' <summary>
    ''' Creates FinanceMovement when absent; otherwise it upgrades an older table in place. It adds
    ''' each missing column and widens string columns shorter than the target. It fills NULL dates
    ''' and then makes MovementDate and CreatedAt NOT NULL. Finally it adds the date index. The
    ''' whole script is one batch sent as one command, and an error shows a message box and returns
    ''' False.
    ''' </summary>
    Private Function EnsureFinanceMovementSchemaCore(ByVal connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False

        ' COL_LENGTH returns bytes, and an NVARCHAR character takes two, so a test such as
        ' COL_LENGTH(...) < 60 picks columns narrower than NVARCHAR(30). A VARCHAR(30) column
        ' reports 30 and is converted; an NVARCHAR(30) reports 60 and is left alone; NVARCHAR(MAX)
        ' reports -1 and fails the > 0 test. The date fix-up runs inside EXEC so its UPDATE is
        ' compiled only when reached, after the ALTERs above have added any missing date columns.
        ' The index matches the newest-first order the reports use.
        Dim sql As String =
"IF OBJECT_ID(N'dbo.FinanceMovement', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.FinanceMovement
    (
        MovementID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        MovementDate DATETIME NOT NULL CONSTRAINT DF_FinanceMovement_MovementDate DEFAULT(GETDATE()),
        OperationName NVARCHAR(30) NOT NULL,
        FromTypeKey NVARCHAR(30) NULL,
        FromEntityID INT NULL,
        FromEntityCode NVARCHAR(50) NULL,
        FromEntityName NVARCHAR(150) NULL,
        ToTypeKey NVARCHAR(30) NULL,
        ToEntityID INT NULL,
        ToEntityCode NVARCHAR(50) NULL,
        ToEntityName NVARCHAR(150) NULL,
        Reason NVARCHAR(150) NULL,
        Amount DECIMAL(18,4) NOT NULL CONSTRAINT DF_FinanceMovement_Amount DEFAULT(0),
        Notes NVARCHAR(500) NULL,
        ShiftID INT NULL,
        DeviceName NVARCHAR(100) NULL,
        EmployeeSerial NVARCHAR(100) NULL,
        EmployeeID INT NULL,
        CreatedByUserID NVARCHAR(50) NULL,
        CreatedByUserName NVARCHAR(100) NULL,
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_FinanceMovement_CreatedAt DEFAULT(GETDATE())
    );
END;

IF OBJECT_ID(N'dbo.FinanceMovement', N'U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.FinanceMovement', 'MovementDate') IS NULL ALTER TABLE dbo.FinanceMovement ADD MovementDate DATETIME NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'OperationName') IS NULL ALTER TABLE dbo.FinanceMovement ADD OperationName NVARCHAR(30) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'FromTypeKey') IS NULL ALTER TABLE dbo.FinanceMovement ADD FromTypeKey NVARCHAR(30) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'FromEntityID') IS NULL ALTER TABLE dbo.FinanceMovement ADD FromEntityID INT NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'FromEntityCode') IS NULL ALTER TABLE dbo.FinanceMovement ADD FromEntityCode NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'FromEntityName') IS NULL ALTER TABLE dbo.FinanceMovement ADD FromEntityName NVARCHAR(150) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'ToTypeKey') IS NULL ALTER TABLE dbo.FinanceMovement ADD ToTypeKey NVARCHAR(30) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'ToEntityID') IS NULL ALTER TABLE dbo.FinanceMovement ADD ToEntityID INT NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'ToEntityCode') IS NULL ALTER TABLE dbo.FinanceMovement ADD ToEntityCode NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'ToEntityName') IS NULL ALTER TABLE dbo.FinanceMovement ADD ToEntityName NVARCHAR(150) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'Reason') IS NULL ALTER TABLE dbo.FinanceMovement ADD Reason NVARCHAR(150) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'Amount') IS NULL ALTER TABLE dbo.FinanceMovement ADD Amount DECIMAL(18,4) NOT NULL CONSTRAINT DF_FinanceMovement_Amount_Upgrade DEFAULT(0);
    IF COL_LENGTH('dbo.FinanceMovement', 'Notes') IS NULL ALTER TABLE dbo.FinanceMovement ADD Notes NVARCHAR(500) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'ShiftID') IS NULL ALTER TABLE dbo.FinanceMovement ADD ShiftID INT NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'DeviceName') IS NULL ALTER TABLE dbo.FinanceMovement ADD DeviceName NVARCHAR(100) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'EmployeeSerial') IS NULL ALTER TABLE dbo.FinanceMovement ADD EmployeeSerial NVARCHAR(100) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'EmployeeID') IS NULL ALTER TABLE dbo.FinanceMovement ADD EmployeeID INT NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'CreatedByUserID') IS NULL ALTER TABLE dbo.FinanceMovement ADD CreatedByUserID NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'CreatedByUserName') IS NULL ALTER TABLE dbo.FinanceMovement ADD CreatedByUserName NVARCHAR(100) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'CreatedAt') IS NULL ALTER TABLE dbo.FinanceMovement ADD CreatedAt DATETIME NULL;

    IF COL_LENGTH('dbo.FinanceMovement', 'OperationName') > 0 AND COL_LENGTH('dbo.FinanceMovement', 'OperationName') < 60 ALTER TABLE dbo.FinanceMovement ALTER COLUMN OperationName NVARCHAR(30) NOT NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'FromTypeKey') > 0 AND COL_LENGTH('dbo.FinanceMovement', 'FromTypeKey') < 60 ALTER TABLE dbo.FinanceMovement ALTER COLUMN FromTypeKey NVARCHAR(30) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'FromEntityCode') > 0 AND COL_LENGTH('dbo.FinanceMovement', 'FromEntityCode') < 100 ALTER TABLE dbo.FinanceMovement ALTER COLUMN FromEntityCode NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'FromEntityName') > 0 AND COL_LENGTH('dbo.FinanceMovement', 'FromEntityName') < 300 ALTER TABLE dbo.FinanceMovement ALTER COLUMN FromEntityName NVARCHAR(150) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'ToTypeKey') > 0 AND COL_LENGTH('dbo.FinanceMovement', 'ToTypeKey') < 60 ALTER TABLE dbo.FinanceMovement ALTER COLUMN ToTypeKey NVARCHAR(30) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'ToEntityCode') > 0 AND COL_LENGTH('dbo.FinanceMovement', 'ToEntityCode') < 100 ALTER TABLE dbo.FinanceMovement ALTER COLUMN ToEntityCode NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'ToEntityName') > 0 AND COL_LENGTH('dbo.FinanceMovement', 'ToEntityName') < 300 ALTER TABLE dbo.FinanceMovement ALTER COLUMN ToEntityName NVARCHAR(150) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'Reason') > 0 AND COL_LENGTH('dbo.FinanceMovement', 'Reason') < 300 ALTER TABLE dbo.FinanceMovement ALTER COLUMN Reason NVARCHAR(150) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'Notes') > 0 AND COL_LENGTH('dbo.FinanceMovement', 'Notes') < 1000 ALTER TABLE dbo.FinanceMovement ALTER COLUMN Notes NVARCHAR(500) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'DeviceName') > 0 AND COL_LENGTH('dbo.FinanceMovement', 'DeviceName') < 200 ALTER TABLE dbo.FinanceMovement ALTER COLUMN DeviceName NVARCHAR(100) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'EmployeeSerial') > 0 AND COL_LENGTH('dbo.FinanceMovement', 'EmployeeSerial') < 200 ALTER TABLE dbo.FinanceMovement ALTER COLUMN EmployeeSerial NVARCHAR(100) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'CreatedByUserID') > 0 AND COL_LENGTH('dbo.FinanceMovement', 'CreatedByUserID') < 100 ALTER TABLE dbo.FinanceMovement ALTER COLUMN CreatedByUserID NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.FinanceMovement', 'CreatedByUserName') > 0 AND COL_LENGTH('dbo.FinanceMovement', 'CreatedByUserName') < 200 ALTER TABLE dbo.FinanceMovement ALTER COLUMN CreatedByUserName NVARCHAR(100) NULL;

    EXEC(N'UPDATE dbo.FinanceMovement
    SET MovementDate = ISNULL(MovementDate, GETDATE()),
        CreatedAt = ISNULL(CreatedAt, ISNULL(MovementDate, GETDATE()))
    WHERE MovementDate IS NULL OR CreatedAt IS NULL;

    ALTER TABLE dbo.FinanceMovement ALTER COLUMN MovementDate DATETIME NOT NULL;
    ALTER TABLE dbo.FinanceMovement ALTER COLUMN CreatedAt DATETIME NOT NULL;');
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_FinanceMovement_Date' AND object_id = OBJECT_ID(N'dbo.FinanceMovement'))
BEGIN
    CREATE INDEX IX_FinanceMovement_Date ON dbo.FinanceMovement(MovementDate DESC, MovementID DESC);
END;"

        ' The batch runs on a fresh connection; any SQL error in any statement lands in the catch,
        ' and EnsureFinanceMovementSchema then leaves the cache unset.
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand(sql, cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز جدول الحركات المالية." & Environment.NewLine & ex.Message, "الحركات المالية", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Source list for movement type pickers: TypeKey holds the stored key and DisplayText the
    ''' label shown. Row order is the order shown, with OTHER placed before EMPLOYEE. The labels
    ''' must stay in step with GetFinanceMovementTypeDisplayName, which maps keys back to the same
    ''' texts.
    ''' </summary>
    Public Function GetFinanceMovementTypeOptions() As DataTable
        Dim table As New DataTable()
        table.Columns.Add("TypeKey", GetType(String))
        table.Columns.Add("DisplayText", GetType(String))

        AddMovementTypeRow(table, FinanceMovementTypeSafe, "خزينة")
        AddMovementTypeRow(table, FinanceMovementTypePosPoint, "نقطة بيع")
        AddMovementTypeRow(table, FinanceMovementTypeBank, "بنك")
        AddMovementTypeRow(table, FinanceMovementTypeEWallet, "محفظة")
        AddMovementTypeRow(table, FinanceMovementTypeSupplier, "مورد")
        AddMovementTypeRow(table, FinanceMovementTypeCustomer, "عميل")
        AddMovementTypeRow(table, FinanceMovementTypeOther, "مصروفات تشغيل")
        AddMovementTypeRow(table, FinanceMovementTypeEmployee, "موظف")

        Return table
    End Function

    ''' <summary>
    ''' Type list for account notification screens: only supplier, customer, employee, POS point and
    ''' safe, in that order. BANK, EWALLET and OTHER are left out here, though
    ''' SaveNotificationLedgerEntries can still post bank and e-wallet targets.
    ''' </summary>
    Public Function GetAccountNotificationTypeOptions() As DataTable
        Dim table As New DataTable()
        table.Columns.Add("TypeKey", GetType(String))
        table.Columns.Add("DisplayText", GetType(String))

        AddMovementTypeRow(table, FinanceMovementTypeSupplier, "مورد")
        AddMovementTypeRow(table, FinanceMovementTypeCustomer, "عميل")
        AddMovementTypeRow(table, FinanceMovementTypeEmployee, "موظف")
        AddMovementTypeRow(table, FinanceMovementTypePosPoint, "نقطة بيع")
        AddMovementTypeRow(table, FinanceMovementTypeSafe, "خزينة")

        Return table
    End Function

    ''' <summary>
    ''' Fixed reason texts for account notifications, with the catch-all choice last; a new array is
    ''' returned on each call.
    ''' </summary>
    Public Function GetAccountNotificationReasonOptions() As String()
        Return {
            "تسوية رصيد",
            "خطأ سابق",
            "فروق مراجعة",
            "تسوية عهدة",
            "إشعار يدوي",
            "أخرى"
        }
    End Function


    ''' <summary>
    ''' Shared row builder for the two option tables; the table must already have TypeKey and
    ''' DisplayText columns.
    ''' </summary>
    Private Sub AddMovementTypeRow(table As DataTable, typeKey As String, displayText As String)
        Dim row As DataRow = table.NewRow()
        row("TypeKey") = typeKey
        row("DisplayText") = displayText
        table.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Reverse of the option lists. The key is normalized first, so " bank " and "Bank" both map to
    ''' the bank label. Unknown or empty keys return an empty string, which
    ''' GetLegacyMovementEntryName and GetNotificationLedgerEntryName treat as no name.
    ''' </summary>
    Public Function GetFinanceMovementTypeDisplayName(typeKey As String) As String
        Select Case NormalizeFinanceMovementType(typeKey)
            Case FinanceMovementTypeSafe : Return "خزينة"
            Case FinanceMovementTypePosPoint : Return "نقطة بيع"
            Case FinanceMovementTypeBank : Return "بنك"
            Case FinanceMovementTypeEWallet : Return "محفظة"
            Case FinanceMovementTypeSupplier : Return "مورد"
            Case FinanceMovementTypeCustomer : Return "عميل"
            Case FinanceMovementTypeEmployee : Return "موظف"
            Case FinanceMovementTypeOther : Return "مصروفات تشغيل"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Reason choices for an operation. The receipt operation (توريد), after trimming, gets the
    ''' incoming list. Every other value, including Nothing or an empty string, gets the outgoing
    ''' list. That outgoing list holds the salary-payment reason that SaveFinanceMovement diverts to
    ''' the payroll settlement path.
    ''' </summary>
    Public Function GetFinanceMovementReasonOptions(operationName As String) As String()
        Dim normalizedOperation As String = (If(operationName, "")).Trim()

        If normalizedOperation = "توريد" Then
            Return {
                "دفعة عميل",
                "دفعة موظف",
                "توريد نقدية",
                "تحصيل",
                "أخرى"
            }
        End If

        Return {
            "دفعة مورد",
            "مصروف عام",
            "صرف مرتب",
            "صرف عمولة",
            "تحويل نقدية",
            "رد مبلغ",
            "أخرى"
        }
    End Function

    ''' <summary>
    ''' Lists the parties or accounts that can sit on one side of a movement for a type key. The
    ''' table always has EntityID, EntityCode, EntityName and DisplayText, so pickers bind the same
    ''' way for every type. A blank connection string, OTHER and unknown keys return the empty table
    ''' built here; the other cases build their own table of the same shape.
    ''' </summary>
    Public Function GetFinanceMovementEntities(connectionString As String, typeKey As String) As DataTable
        Dim result As New DataTable()
        result.Columns.Add("EntityID", GetType(Integer))
        result.Columns.Add("EntityCode", GetType(String))
        result.Columns.Add("EntityName", GetType(String))
        result.Columns.Add("DisplayText", GetType(String))

        If String.IsNullOrWhiteSpace(connectionString) Then Return result

        Dim normalizedType As String = NormalizeFinanceMovementType(typeKey)
        Select Case normalizedType
            Case FinanceMovementTypeSafe
                Return GetFinanceEntitiesFromAccounts(connectionString, FinanceAccountType.Safe)
            Case FinanceMovementTypePosPoint
                Return GetFinanceEntitiesFromAccounts(connectionString, FinanceAccountType.PosPoint)
            Case FinanceMovementTypeBank
                Return GetFinanceEntitiesFromAccounts(connectionString, FinanceAccountType.Bank)
            Case FinanceMovementTypeEWallet
                Return GetFinanceEntitiesFromAccounts(connectionString, FinanceAccountType.EWallet)
            Case FinanceMovementTypeSupplier
                Return GetSupplierMovementEntities(connectionString)
            Case FinanceMovementTypeCustomer
                Return GetCustomerMovementEntities(connectionString)
            Case FinanceMovementTypeEmployee
                Return GetEmployeeMovementEntities(connectionString)
            Case Else
                Return result
        End Select
    End Function

    ''' <summary>
    ''' Converts FinanceAccountHelper's account rows into the entity shape. A non-numeric or empty
    ''' AccountID becomes 0 through TryParse rather than failing, and code and name are trimmed
    ''' before the display text is built.
    ''' </summary>
    Private Function GetFinanceEntitiesFromAccounts(connectionString As String, accountType As FinanceAccountType) As DataTable
        Dim source As DataTable = FinanceAccountHelper.GetFinanceAccountsTable(connectionString, accountType)
        Dim result As New DataTable()
        result.Columns.Add("EntityID", GetType(Integer))
        result.Columns.Add("EntityCode", GetType(String))
        result.Columns.Add("EntityName", GetType(String))
        result.Columns.Add("DisplayText", GetType(String))

        For Each row As DataRow In source.Rows
            ' Hide system internal transit account from generic movement selectors
            If Convert.ToString(row("AccountCode")) = "SYS-CASH-TRANSIT" Then Continue For

            Dim target As DataRow = result.NewRow()
            Dim intValue As Integer = 0
            Integer.TryParse(row("AccountID").ToString(), intValue)
            target("EntityID") = intValue
            target("EntityCode") = row("AccountCode").ToString().Trim()
            target("EntityName") = row("AccountName").ToString().Trim()
            target("DisplayText") = BuildMovementDisplayText(target("EntityCode").ToString(), target("EntityName").ToString())
            result.Rows.Add(target)
        Next

        Return result
    End Function


    ''' <summary>
    ''' Reads every supplier row ordered by ID. EntityID is the table key ID, while EntityCode is
    ''' the SupplierID text; the code is what balance lookups and ledger PartyID match on. GetInt32
    ''' requires ID to be an INT column. Empty codes or names become empty strings, so DisplayText
    ''' falls back to whichever part is present.
    ''' </summary>
    Private Function GetSupplierMovementEntities(connectionString As String) As DataTable
        Dim result As New DataTable()
        result.Columns.Add("EntityID", GetType(Integer))
        result.Columns.Add("EntityCode", GetType(String))
        result.Columns.Add("EntityName", GetType(String))
        result.Columns.Add("DisplayText", GetType(String))

        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlClient.SqlCommand("
SELECT ID,
       LTRIM(RTRIM(ISNULL(SupplierID,''))) AS SupplierCode,
       LTRIM(RTRIM(ISNULL(Name,''))) AS SupplierName
FROM Supplier
ORDER BY ID", cn)
                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While reader.Read()
                        Dim row As DataRow = result.NewRow()
                        row("EntityID") = If(reader.IsDBNull(0), 0, reader.GetInt32(0))
                        row("EntityCode") = If(reader.IsDBNull(1), "", reader.GetString(1).Trim())
                        row("EntityName") = If(reader.IsDBNull(2), "", reader.GetString(2).Trim())
                        row("DisplayText") = BuildMovementDisplayText(row("EntityCode").ToString(), row("EntityName").ToString())
                        result.Rows.Add(row)
                    Loop
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Same shape as the supplier list, built from Customer: ID becomes EntityID, and the
    ''' CustomerID text becomes EntityCode, the PartyID later matched in LedgerBook.
    ''' </summary>
    Private Function GetCustomerMovementEntities(connectionString As String) As DataTable
        Dim result As New DataTable()
        result.Columns.Add("EntityID", GetType(Integer))
        result.Columns.Add("EntityCode", GetType(String))
        result.Columns.Add("EntityName", GetType(String))
        result.Columns.Add("DisplayText", GetType(String))

        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlClient.SqlCommand("
SELECT ID,
       LTRIM(RTRIM(ISNULL(CustomerID,''))) AS CustomerCode,
       LTRIM(RTRIM(ISNULL(Name,''))) AS CustomerName
FROM Customer
ORDER BY ID", cn)
                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While reader.Read()
                        Dim row As DataRow = result.NewRow()
                        row("EntityID") = If(reader.IsDBNull(0), 0, reader.GetInt32(0))
                        row("EntityCode") = If(reader.IsDBNull(1), "", reader.GetString(1).Trim())
                        row("EntityName") = If(reader.IsDBNull(2), "", reader.GetString(2).Trim())
                        row("DisplayText") = BuildMovementDisplayText(row("EntityCode").ToString(), row("EntityName").ToString())
                        result.Rows.Add(row)
                    Loop
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Lists employees whose IsDeleted is not set, ordered by trimmed name and then code.
    ''' ProgramUserID and EmployeeCode are selected, but the loop below reads only the EmployeeID
    ''' and FullName columns.
    ''' </summary>
    Private Function GetEmployeeMovementEntities(connectionString As String) As DataTable
        Dim result As New DataTable()
        result.Columns.Add("EntityID", GetType(Integer))
        result.Columns.Add("EntityCode", GetType(String))
        result.Columns.Add("EntityName", GetType(String))
        result.Columns.Add("DisplayText", GetType(String))

        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlClient.SqlCommand("
SELECT EmployeeID,
       LTRIM(RTRIM(ISNULL(EmployeeCode,''))) AS EmployeeCode,
       LTRIM(RTRIM(ISNULL(FullName,''))) AS FullName,
       LTRIM(RTRIM(ISNULL(ProgramUserID,''))) AS ProgramUserID
FROM dbo.Employee
WHERE ISNULL(IsDeleted,0)=0
ORDER BY LTRIM(RTRIM(ISNULL(FullName,''))), LTRIM(RTRIM(ISNULL(EmployeeCode,'')))", cn)
                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While reader.Read()
                        Dim row As DataRow = result.NewRow()
                        row("EntityID") = If(reader.IsDBNull(0), 0, reader.GetInt32(0))
                        ' EntityCode is filled from column 0, so it holds the EmployeeID as text
                        ' (ID 15 gives code "15"). GetFinanceMovementBalanceValue starts its
                        ' employee code list with this text. It then adds EmployeeCode and
                        ' ProgramUserID from the Employee row when an ID is given.
                        Dim employeeCodeValue As Integer = If(reader.IsDBNull(0), 0, reader.GetInt32(0))
                        row("EntityCode") = employeeCodeValue.ToString()
                        row("EntityName") = If(reader.IsDBNull(2), "", reader.GetString(2).Trim())
                        ' An employee with a blank name is listed under the code text instead, so
                        ' no entry has an empty name.
                        If row("EntityName").ToString() = String.Empty Then row("EntityName") = row("EntityCode").ToString()
                        row("DisplayText") = BuildMovementDisplayText(row("EntityCode").ToString(), row("EntityName").ToString())
                        result.Rows.Add(row)
                    Loop
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Combines code and name for pickers. ("S01", "Main") gives "S01 - Main", ("", "Main") gives
    ''' "Main", ("S01", "") gives "S01", and two blanks give an empty string. Nothing counts as
    ''' empty.
    ''' </summary>
    Private Function BuildMovementDisplayText(entityCode As String, entityName As String) As String
        Dim cleanCode As String = (If(entityCode, "")).Trim()
        Dim cleanName As String = (If(entityName, "")).Trim()

        If cleanCode = "" Then Return cleanName
        If cleanName = "" Then Return cleanCode
        Return cleanCode & " - " & cleanName
    End Function

    ''' <summary>
    ''' True only for the four types backed by a FinanceAccount row: SAFE, POS_POINT, BANK and
    ''' EWALLET. This test decides which sides get balance updates, balance checks, transit routing
    ''' and the transit-account guard.
    ''' </summary>
    Public Function IsFinancialMovementType(typeKey As String) As Boolean
        Dim normalizedType As String = NormalizeFinanceMovementType(typeKey)
        Return normalizedType = FinanceMovementTypeSafe _
            OrElse normalizedType = FinanceMovementTypePosPoint _
            OrElse normalizedType = FinanceMovementTypeBank _
            OrElse normalizedType = FinanceMovementTypeEWallet
    End Function

    ''' <summary>
    ''' Canonical form used in every type comparison here: Nothing becomes "", surrounding spaces
    ''' go, and letters are upper-cased invariantly, so " pos_point " becomes "POS_POINT".
    ''' </summary>
    Private Function NormalizeFinanceMovementType(typeKey As String) As String
        Return (If(typeKey, "")).Trim().ToUpperInvariant()
    End Function

    ''' <summary>
    ''' Current balance for one side of a movement, rounded to 2 decimals. It is 0 when the
    ''' connection string or type is blank, the needed ID or code is missing, or the type is OTHER
    ''' or unknown. Account types read FinanceAccount.CurrentBalance by ID. Customer and supplier
    ''' sum Credit minus Debit from their ledger by code, and employee nets FinanceMovement amounts.
    ''' CheckFinanceAccountCanPay passes an empty code, which the account branches do not read.
    ''' </summary>
    Public Function GetFinanceMovementBalanceValue(connectionString As String, typeKey As String, entityId As Integer?, entityCode As String) As Decimal
        Dim normalizedType As String = NormalizeFinanceMovementType(typeKey)
        If String.IsNullOrWhiteSpace(connectionString) OrElse normalizedType = "" Then Return 0D

        ' A POS point with an open shift reports the shift's expected cash instead of the stored
        ' account balance. With no open shift, or if listing shifts fails, the code falls through
        ' to CurrentBalance.
        If normalizedType = FinanceMovementTypePosPoint AndAlso entityId.HasValue AndAlso entityId.Value > 0 Then
            Dim shiftBalance As Decimal? = GetOpenPosPointShiftBalance(connectionString, entityId.Value)
            If shiftBalance.HasValue Then Return shiftBalance.Value
        End If

        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()

            Select Case normalizedType
                Case FinanceMovementTypeSafe, FinanceMovementTypePosPoint, FinanceMovementTypeBank, FinanceMovementTypeEWallet
                    If Not entityId.HasValue OrElse entityId.Value <= 0 Then Return 0D
                    Using cmd As New SqlClient.SqlCommand("SELECT TOP 1 ISNULL(CurrentBalance,0) FROM dbo.FinanceAccount WHERE AccountID=@AccountID", cn)
                        cmd.Parameters.AddWithValue("@AccountID", entityId.Value)
                        Return ConvertToDecimal(cmd.ExecuteScalar())
                    End Using

                Case FinanceMovementTypeCustomer
                    If entityCode.Trim() = "" Then Return 0D
                    ' Customer balance is Credit minus Debit over the customer's LedgerBook rows,
                    ' skipping rows labelled as purchase invoices; credits of 500 and debits of
                    ' 800 give -300. PartyID is trimmed before matching the trimmed code.
                    Using cmd As New SqlClient.SqlCommand("SELECT ISNULL(SUM(ISNULL(Credit,0)) - SUM(ISNULL(Debit,0)),0) FROM dbo.LedgerBook WHERE LTRIM(RTRIM(ISNULL(PartyID,'')))=@PartyID AND LTRIM(RTRIM(ISNULL(Label, N''))) <> N'فاتورة مشتريات'", cn)
                        cmd.Parameters.AddWithValue("@PartyID", entityCode.Trim())
                        Return ConvertToDecimal(cmd.ExecuteScalar())
                    End Using

                Case FinanceMovementTypeSupplier
                    If entityCode.Trim() = "" Then Return 0D
                    ' Supplier balance reads SupplierLedgerBook only, again Credit minus Debit;
                    ' credits of 1000 and debits of 400 give 600. GetFinanceMovementBalanceText
                    ' adds a note on what a positive supplier balance means.
                    Using cmd As New SqlClient.SqlCommand("SELECT ISNULL(SUM(ISNULL(Credit,0)) - SUM(ISNULL(Debit,0)),0) FROM dbo.SupplierLedgerBook WHERE LTRIM(RTRIM(ISNULL(PartyID,'')))=@PartyID", cn)
                        cmd.Parameters.AddWithValue("@PartyID", entityCode.Trim())
                        Return ConvertToDecimal(cmd.ExecuteScalar())
                    End Using

                Case FinanceMovementTypeEmployee
                    If entityCode.Trim() = "" Then Return 0D
                    ' The employee balance reads FinanceMovement, so the table is prepared first.
                    ' The return value is ignored here, so a failure shows up as a query error
                    ' instead.
                    EnsureFinanceMovementSchema(connectionString)
                    ' The list starts with the given code. When an ID is supplied, it gains the
                    ' employee's ProgramUserID and EmployeeCode, skipping blanks and
                    ' case-insensitive duplicates. Movements recorded under any of these codes
                    ' count toward the same employee.
                    Dim employeeCodes As New List(Of String) From {entityCode.Trim()}

                    If entityId.HasValue AndAlso entityId.Value > 0 Then
                        Using empCmd As New SqlClient.SqlCommand("SELECT LTRIM(RTRIM(ISNULL(ProgramUserID,N''))), LTRIM(RTRIM(ISNULL(EmployeeCode,N''))) FROM dbo.Employee WHERE EmployeeID=@EmployeeID", cn)
                            empCmd.Parameters.AddWithValue("@EmployeeID", entityId.Value)
                            Using empReader As SqlClient.SqlDataReader = empCmd.ExecuteReader()
                                If empReader.Read() Then
                                    ' Walks both selected columns in order, ProgramUserID then
                                    ' EmployeeCode; GetString works because the LTRIM/RTRIM
                                    ' expressions return text.
                                    For i As Integer = 0 To empReader.FieldCount - 1
                                        Dim codeValue As String = If(empReader.IsDBNull(i), "", empReader.GetString(i).Trim())
                                        If codeValue <> "" AndAlso Not employeeCodes.Contains(codeValue, StringComparer.OrdinalIgnoreCase) Then
                                            employeeCodes.Add(codeValue)
                                        End If
                                    Next
                                End If
                            End Using
                        End Using
                    End If

                    ' Sums money moved to the employee minus money moved from the employee across
                    ' the gathered codes. Payments of 1000 to the employee and a 200 return from
                    ' the employee give 800. The IN lists use parameter names @EntityCode0,
                    ' @EntityCode1 and so on, one per code, and both halves share them. Only those
                    ' names are concatenated into the SQL; the code values go in as parameters.
                    Using cmd As New SqlClient.SqlCommand("
SELECT ISNULL(
    SUM(CASE
            WHEN UPPER(LTRIM(RTRIM(ISNULL(ToTypeKey,''))))=@TypeKey
             AND LTRIM(RTRIM(ISNULL(ToEntityCode,''))) IN (" & String.Join(",", employeeCodes.Select(Function(code, index) "@EntityCode" & index.ToString())) & ")
            THEN ISNULL(Amount,0)
            ELSE 0
        END)
    -
    SUM(CASE
            WHEN UPPER(LTRIM(RTRIM(ISNULL(FromTypeKey,''))))=@TypeKey
             AND LTRIM(RTRIM(ISNULL(FromEntityCode,''))) IN (" & String.Join(",", employeeCodes.Select(Function(code, index) "@EntityCode" & index.ToString())) & ")
            THEN ISNULL(Amount,0)
            ELSE 0
        END)
,0)
FROM dbo.FinanceMovement", cn)
                        cmd.Parameters.AddWithValue("@TypeKey", FinanceMovementTypeEmployee)
                        For i As Integer = 0 To employeeCodes.Count - 1
                            cmd.Parameters.AddWithValue("@EntityCode" & i.ToString(), employeeCodes(i))
                        Next
                        Return ConvertToDecimal(cmd.ExecuteScalar())
                    End Using

                Case Else
                    Return 0D
            End Select
        End Using
    End Function


    ''' <summary>
    ''' Sums ExpectedCash from PosShiftHelper.GetPosShiftSummary over every Status 0 shift of the
    ''' cash point, rounded to 2 decimals. It returns Nothing for a blank connection string, an ID
    ''' of 0 or less, no open shift, or any database error while listing shifts. The caller then
    ''' falls back to the stored account balance. Errors raised inside GetPosShiftSummary are
    ''' outside the Try and are not caught here.
    ''' </summary>
    Private Function GetOpenPosPointShiftBalance(connectionString As String, accountId As Integer) As Decimal?
        If String.IsNullOrWhiteSpace(connectionString) OrElse accountId <= 0 Then Return Nothing

        Dim shiftIds As New List(Of Integer)()

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("SELECT ShiftID FROM dbo.PosShift WHERE Status=0 AND ISNULL(CashPointID,0)=@CashPointID", cn)
                    cmd.Parameters.AddWithValue("@CashPointID", accountId)
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            shiftIds.Add(Convert.ToInt32(reader.GetValue(0)))
                        End While
                    End Using
                End Using
            End Using
        Catch
            Return Nothing
        End Try

        If shiftIds.Count = 0 Then Return Nothing

        Dim balance As Decimal = 0D
        For Each shiftId As Integer In shiftIds
            ' The same three zero arguments go in for every shift; two open shifts with expected
            ' cash 300 and 150 give 450.
            balance += PosShiftHelper.GetPosShiftSummary(connectionString, shiftId, 0D, 0D, 0D).ExpectedCash
        Next

        Return Math.Round(balance, 2)
    End Function
    ''' <summary>
    ''' NULL or Nothing becomes 0. Other values are converted and rounded to 2 decimals with
    ''' Math.Round's default to-even rule, so 12.345 becomes 12.34 and 12.355 becomes 12.36.
    ''' </summary>
    Private Function ConvertToDecimal(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        Return Math.Round(Convert.ToDecimal(value), 2)
    End Function
    ''' <summary>
    ''' Formats a balance as prefix, colon and the value with two decimals and group separators.
    ''' Supplier, customer and employee balances get an extra note on what a positive value means,
    ''' because each reads its balance with its own sign convention.
    ''' </summary>
    Public Function GetFinanceMovementBalanceText(connectionString As String, typeKey As String, entityId As Integer?, entityCode As String, captionPrefix As String) As String
        Dim balance As Decimal = GetFinanceMovementBalanceValue(connectionString, typeKey, entityId, entityCode)
        Dim normalizedType As String = NormalizeFinanceMovementType(typeKey)
        Select Case normalizedType
            Case FinanceMovementTypeSupplier
                Return captionPrefix & ": " & balance.ToString("N2") & " (موجب = علينا له)"
            Case FinanceMovementTypeCustomer
                Return captionPrefix & ": " & balance.ToString("N2") & " (موجب = له عندنا)"
            Case FinanceMovementTypeEmployee
                Return captionPrefix & ": " & balance.ToString("N2") & " (موجب = تم الصرف له)"
            Case Else
                Return captionPrefix & ": " & balance.ToString("N2")
        End Select
    End Function

    ''' <summary>
    ''' Prepares LedgerBook and SupplierLedgerBook for movement postings. Name, LedgerNo, Label and
    ''' PartyID are widened to NVARCHAR(50) when under 100 bytes. Manual_Inv is added as
    ''' NVARCHAR(150) when missing and widened when shorter. A table that does not exist is skipped.
    ''' Unlike the FinanceMovement setup, this is not cached and shows no message: any error returns
    ''' False. SaveFinanceMovement runs it on every save.
    ''' </summary>
    Public Function EnsureSupplierLedgerBookManualReferenceSchema(ByVal connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False

        Dim sql As String = "
IF OBJECT_ID(N'dbo.SupplierLedgerBook', N'U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.SupplierLedgerBook', 'Name') > 0 AND COL_LENGTH('dbo.SupplierLedgerBook', 'Name') < 100
        ALTER TABLE dbo.SupplierLedgerBook ALTER COLUMN [Name] NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.SupplierLedgerBook', 'LedgerNo') > 0 AND COL_LENGTH('dbo.SupplierLedgerBook', 'LedgerNo') < 100
        ALTER TABLE dbo.SupplierLedgerBook ALTER COLUMN LedgerNo NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.SupplierLedgerBook', 'Label') > 0 AND COL_LENGTH('dbo.SupplierLedgerBook', 'Label') < 100
        ALTER TABLE dbo.SupplierLedgerBook ALTER COLUMN Label NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.SupplierLedgerBook', 'PartyID') > 0 AND COL_LENGTH('dbo.SupplierLedgerBook', 'PartyID') < 100
        ALTER TABLE dbo.SupplierLedgerBook ALTER COLUMN PartyID NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.SupplierLedgerBook', 'Manual_Inv') IS NULL
        ALTER TABLE dbo.SupplierLedgerBook ADD Manual_Inv NVARCHAR(150) NULL;
    IF COL_LENGTH('dbo.SupplierLedgerBook', 'Manual_Inv') > 0 AND COL_LENGTH('dbo.SupplierLedgerBook', 'Manual_Inv') < 300
        ALTER TABLE dbo.SupplierLedgerBook ALTER COLUMN Manual_Inv NVARCHAR(150) NULL;
END

IF OBJECT_ID(N'dbo.LedgerBook', N'U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.LedgerBook', 'Name') > 0 AND COL_LENGTH('dbo.LedgerBook', 'Name') < 100
        ALTER TABLE dbo.LedgerBook ALTER COLUMN [Name] NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.LedgerBook', 'LedgerNo') > 0 AND COL_LENGTH('dbo.LedgerBook', 'LedgerNo') < 100
        ALTER TABLE dbo.LedgerBook ALTER COLUMN LedgerNo NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.LedgerBook', 'Label') > 0 AND COL_LENGTH('dbo.LedgerBook', 'Label') < 100
        ALTER TABLE dbo.LedgerBook ALTER COLUMN Label NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.LedgerBook', 'PartyID') > 0 AND COL_LENGTH('dbo.LedgerBook', 'PartyID') < 100
        ALTER TABLE dbo.LedgerBook ALTER COLUMN PartyID NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.LedgerBook', 'Manual_Inv') IS NULL
        ALTER TABLE dbo.LedgerBook ADD Manual_Inv NVARCHAR(150) NULL;
    IF COL_LENGTH('dbo.LedgerBook', 'Manual_Inv') > 0 AND COL_LENGTH('dbo.LedgerBook', 'Manual_Inv') < 300
        ALTER TABLE dbo.LedgerBook ALTER COLUMN Manual_Inv NVARCHAR(150) NULL;
END"

        Try
            Using cn As New SqlClient.SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlClient.SqlCommand(sql, cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Readiness chain for payroll settlement: employee schema, FinanceMovement, ledger columns,
    ''' then the EmployeePayrollSettlement table. RequestID is the table's primary key, so one
    ''' payroll request is stored once, and CommitEmployeePayrollSettlement looks it up to turn
    ''' retries into a replay. Errors from the CREATE are not caught here and reach the caller's
    ''' handler.
    ''' </summary>
    Private Function EnsureEmployeePayrollSettlementSchema(connectionString As String) As Boolean
        If Not (EmployeeHelper.EnsureEmployeeSchema(connectionString) AndAlso EnsureFinanceMovementSchema(connectionString)) Then Return False
        If Not EnsureSupplierLedgerBookManualReferenceSchema(connectionString) Then Return False
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlClient.SqlCommand("IF OBJECT_ID(N'dbo.EmployeePayrollSettlement',N'U') IS NULL CREATE TABLE dbo.EmployeePayrollSettlement (RequestID UNIQUEIDENTIFIER NOT NULL PRIMARY KEY, EmployeeID INT NOT NULL, CustomerID INT NULL, GrossAmount DECIMAL(18,2) NOT NULL, DebtAmount DECIMAL(18,2) NOT NULL, NetAmount DECIMAL(18,2) NOT NULL, CashMovementID INT NULL, DebtMovementID INT NULL, CreatedAt DATETIME NOT NULL DEFAULT(GETDATE()), CreatedByUserID NVARCHAR(50) NULL);", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Public preview of what a salary payment will settle: the employee, the linked customer and
    ''' that customer's current debt. It runs without a transaction, so the lock hints in the
    ''' queries last only for each statement. A missing or deleted employee, or a broken customer
    ''' link, throws InvalidOperationException with a user message.
    ''' </summary>
    Public Function GetEmployeePayrollPreview(connectionString As String, employeeId As Integer) As EmployeePayrollPreview
        If Not EmployeeHelper.EnsureEmployeeSchema(connectionString) Then Throw New InvalidOperationException("تعذر تحميل بيانات الموظف.")
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            Return ReadEmployeePayrollPreview(cn, Nothing, employeeId)
        End Using
    End Function

    ''' <summary>
    ''' Shared reader for the preview and the commit. Inside the commit's serializable transaction,
    ''' the UPDLOCK/HOLDLOCK hints keep the employee, customer and matching ledger rows locked until
    ''' commit. That way the debt cannot change between this read and the postings.
    ''' </summary>
    Private Function ReadEmployeePayrollPreview(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction, employeeId As Integer) As EmployeePayrollPreview
        Dim preview As New EmployeePayrollPreview()
        Using cmd As New SqlClient.SqlCommand("SELECT e.EmployeeID,e.EmployeeCode,e.FullName,ISNULL(e.LinkedCustomerID,0),c.ID,c.CustomerID,c.[Name] FROM dbo.Employee e WITH (UPDLOCK,HOLDLOCK) LEFT JOIN dbo.Customer c WITH (UPDLOCK,HOLDLOCK) ON c.ID=e.LinkedCustomerID WHERE e.EmployeeID=@ID AND ISNULL(e.IsDeleted,0)=0", cn, tr)
            cmd.Parameters.AddWithValue("@ID", employeeId)
            Using r As SqlClient.SqlDataReader = cmd.ExecuteReader()
                If Not r.Read() Then Throw New InvalidOperationException("الموظف غير موجود أو تم حذفه.")
                ' CustomerId comes from LinkedCustomerID with NULL read as 0, so 0 means no linked
                ' customer and leaves the debt at 0.
                preview.EmployeeId = CInt(r(0)) : preview.EmployeeCode = Convert.ToString(r(1)).Trim() : preview.EmployeeName = Convert.ToString(r(2)).Trim() : preview.CustomerId = CInt(r(3))
                ' A positive link whose Customer row is missing (c.ID is NULL) stops the payment
                ' here instead of continuing with empty customer fields.
                If preview.CustomerId > 0 AndAlso r.IsDBNull(4) Then Throw New InvalidOperationException("حساب العميل المرتبط غير موجود. صحح الربط قبل صرف المرتب.")
                preview.CustomerCode = Convert.ToString(r(5)).Trim() : preview.CustomerName = Convert.ToString(r(6)).Trim()
            End Using
        End Using
        If preview.CustomerId > 0 Then
            If preview.CustomerCode = "" Then Throw New InvalidOperationException("كود العميل المرتبط غير صالح.")
            Using cmd As New SqlClient.SqlCommand("SELECT ISNULL(SUM(ISNULL(Debit,0)-ISNULL(Credit,0)),0) FROM dbo.LedgerBook WITH (UPDLOCK,HOLDLOCK) WHERE LTRIM(RTRIM(ISNULL(PartyID,N'')))=@Code AND LTRIM(RTRIM(ISNULL(Label,N'')))<>N'فاتورة مشتريات'", cn, tr)
                cmd.Parameters.AddWithValue("@Code", preview.CustomerCode)
                ' Debt is Debit minus Credit over the customer's ledger rows, except purchase
                ' invoices, and is clamped at 0. This is the opposite sign of the customer balance
                ' in GetFinanceMovementBalanceValue. Debits of 900 and credits of 400 give 500;
                ' credits above debits give 0, not a negative debt.
                preview.DebtAmount = Math.Max(0D, Math.Round(Convert.ToDecimal(cmd.ExecuteScalar()), 2))
            End Using
        End If
        Return preview
    End Function

    ''' <summary>
    ''' Returns an empty string when a salary payment may go ahead, or else the first failing
    ''' message. The rules, in order: gross above 0, no negative amounts, settlement equal to the
    ''' whole debt after rounding to 2 decimals, and debt not above gross. Gross 3000 with debt 1200
    ''' and settlement 1200 passes, leaving 1800 to pay out. Debt 3500 against gross 3000 fails, and
    ''' settling 1000 of a 1200 debt fails.
    ''' </summary>
    Public Function ValidateFullPayrollDebtSettlement(ByVal grossAmount As Decimal, ByVal debtAmount As Decimal, ByVal settlementAmount As Decimal) As String
        If grossAmount <= 0D Then Return "مستحق المرتب يجب أن يكون أكبر من صفر."
        If debtAmount < 0D OrElse settlementAmount < 0D Then Return "قيمة المديونية غير صالحة."
        If Math.Round(settlementAmount, 2) <> Math.Round(debtAmount, 2) Then Return "يجب سداد مديونية العميل كاملة عند صرف المرتب."
        If Math.Round(debtAmount, 2) > Math.Round(grossAmount, 2) Then Return "المديونية أكبر من مستحق المرتب. سدّد الفرق من حساب العميل أولًا ثم أعد مراجعة الصرف."
        Return ""
    End Function

    ''' <summary>
    ''' Payroll path for SaveFinanceMovement. It checks the request shape: pay-out operation,
    ''' account type to EMPLOYEE, both IDs positive. It requires a payroll request ID and the debt
    ''' the user reviewed, then prepares the schema and looks up the audit name and employee once.
    ''' It checks the paying account covers gross minus reviewed debt, resolves the shift and hands
    ''' over to CommitEmployeePayrollSettlement. Every failure, including ApplicationException from
    ''' the shift lookup, becomes the result message.
    ''' </summary>
    Private Function SaveEmployeePayrollSettlement(connectionString As String, request As FinanceMovementSaveRequest) As FinanceMovementSaveResult
        Dim result As New FinanceMovementSaveResult()
        Try
            If request.OperationName.Trim() <> "صرف" OrElse NormalizeFinanceMovementType(request.ToTypeKey) <> FinanceMovementTypeEmployee OrElse Not IsFinancialMovementType(request.FromTypeKey) OrElse NormalizeInt(request.ToEntityId) <= 0 OrElse NormalizeInt(request.FromEntityId) <= 0 Then Throw New InvalidOperationException("صرف المرتب يجب أن يكون من خزنة أو حساب مالي إلى موظف.")
            If request.PayrollRequestId = Guid.Empty OrElse Not request.PayrollExpectedDebt.HasValue Then Throw New InvalidOperationException("راجع مديونية الموظف قبل اعتماد صرف المرتب.")
            If Not EnsureEmployeePayrollSettlementSchema(connectionString) Then Throw New InvalidOperationException("تعذر تجهيز تسوية المرتب.")
            Dim actor As String = PosShiftHelper.GetUserDisplayName(connectionString, request.UserId)
            Dim employeeRef As Object = PosShiftHelper.GetUserEmployeeId(connectionString, request.UserId)
            Dim gross As Decimal = Math.Round(request.Amount, 2)
            Dim msg As String = ""
            ' Early check on the net cash only, because the debt part is settled through the
            ' customer's ledger and takes no cash from the account. The commit repeats this check
            ' with the debt read under lock.
            If Not CheckFinanceAccountCanPay(connectionString, request.FromTypeKey, request.FromEntityId, request.FromEntityName, gross - request.PayrollExpectedDebt.Value, msg) Then Throw New InvalidOperationException(msg)
            Dim shiftId = ResolveFinanceMovementShiftId(connectionString, request)
            result = CommitEmployeePayrollSettlement(connectionString, request, gross, shiftId, actor, employeeRef)
            ' CommitEmployeePayrollSettlement sets Success only when the request ID was already
            ' recorded, so a replay returns here with its own message and writes no log row. A
            ' fresh commit leaves Success unset and continues below, where the success message and
            ' the log entry are added.
            If result.Success Then Return result
            result.Success = True : result.Message = "تم صرف المرتب وتسوية مديونية العميل بالكامل وتسجيل الحركات في الكشفين."
            ' Logging is best-effort on its own connection after the commit. The insert is skipped
            ' when dbo.Logs does not exist, and any error is swallowed, so the committed payment
            ' still reports success.
            Try
                Using lc As New SqlClient.SqlConnection(connectionString)
                    lc.Open()
                    Using cmd As New SqlClient.SqlCommand("IF OBJECT_ID(N'dbo.Logs',N'U') IS NOT NULL INSERT INTO dbo.Logs(UserID,[Date],Operation) VALUES (@User,GETDATE(),@Operation)", lc)
                        cmd.Parameters.AddWithValue("@User", request.UserId)
                        cmd.Parameters.AddWithValue("@Operation", "صرف مرتب وتسوية مديونية العميل " & request.PayrollRequestId.ToString())
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
            Catch
            End Try
        Catch ex As Exception
            result.Message = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Posts one salary payment atomically under a serializable transaction. It checks for a replay
    ''' by RequestID, then re-reads employee and debt under locks and compares them with the
    ''' reviewed values. It locks and type-checks the paying account and rechecks its balance. It
    ''' then writes up to two movements (net cash and debt settlement), their ledger rows and the
    ''' settlement record. Any exception leaves Commit unreached, and disposing the transaction
    ''' rolls back every insert and balance change made here.
    ''' </summary>
    Private Function CommitEmployeePayrollSettlement(connectionString As String, request As FinanceMovementSaveRequest, gross As Decimal, shiftId As Integer?, auditName As String, auditEmployee As Object) As FinanceMovementSaveResult
        Dim result As New FinanceMovementSaveResult()
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            Using tr As SqlClient.SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                ' A recorded RequestID means this payment was already posted. If employee and
                ' gross match, the call succeeds with the first movement ID (cash, else debt) and
                ' posts nothing. A different employee or amount under the same ID is refused.
                Using cmd As New SqlClient.SqlCommand("SELECT EmployeeID,GrossAmount,ISNULL(CashMovementID,DebtMovementID) FROM dbo.EmployeePayrollSettlement WITH (UPDLOCK,HOLDLOCK) WHERE RequestID=@ID", cn, tr)
                    cmd.Parameters.AddWithValue("@ID", request.PayrollRequestId)
                    Using r = cmd.ExecuteReader()
                        If r.Read() Then
                            If CInt(r(0)) <> request.ToEntityId.Value OrElse CDec(r(1)) <> gross Then Throw New InvalidOperationException("تم استخدام مرجع الصرف مسبقًا ببيانات أخرى.")
                            result.Success = True
                            result.MovementId = CInt(r(2))
                            result.Message = "تم تسجيل صرف هذا المرتب بالفعل، ولم تتكرر الحركة."
                            Return result
                        End If
                    End Using
                End Using
                Dim preview = ReadEmployeePayrollPreview(cn, tr, request.ToEntityId.Value)
                ' The link and debt read under lock must equal what the user reviewed. If the
                ' customer's ledger changed since the preview, the user must review again instead
                ' of settling a different amount.
                If preview.CustomerId <> request.PayrollExpectedCustomerId OrElse preview.DebtAmount <> request.PayrollExpectedDebt.Value Then Throw New InvalidOperationException("تغير ربط العميل أو مديونيته. أعد مراجعة الصرف بالقيمة الجديدة.")
                Dim msg = ValidateFullPayrollDebtSettlement(gross, preview.DebtAmount, request.PayrollExpectedDebt.Value)
                If msg <> "" Then Throw New InvalidOperationException(msg)
                ' The stored AccountType is used as a position in this array, so AccountType 0 is
                ' paired with SAFE, 1 with POS_POINT, 2 with BANK and 3 with EWALLET. Out-of-range
                ' values, or a type that disagrees with the request's FromTypeKey, are refused.
                Dim types() As String = {FinanceMovementTypeSafe, FinanceMovementTypePosPoint, FinanceMovementTypeBank, FinanceMovementTypeEWallet}
                ' Only active accounts qualify. The row stays update-locked until commit, and the
                ' account code and name read here replace whatever the request carried.
                Using cmd As New SqlClient.SqlCommand("SELECT AccountType,AccountCode,AccountName FROM dbo.FinanceAccount WITH (UPDLOCK,HOLDLOCK) WHERE AccountID=@ID AND IsActive=1", cn, tr)
                    cmd.Parameters.AddWithValue("@ID", request.FromEntityId.Value)
                    Using r = cmd.ExecuteReader()
                        If Not r.Read() Then Throw New InvalidOperationException("حساب الصرف غير متاح.")
                        Dim accountTypeIndex As Integer = CInt(r(0))
                        If accountTypeIndex < 0 OrElse accountTypeIndex >= types.Length OrElse types(accountTypeIndex) <> NormalizeFinanceMovementType(request.FromTypeKey) Then Throw New InvalidOperationException("نوع حساب الصرف غير متطابق.")
                        request.FromEntityCode = Convert.ToString(r(1)).Trim()
                        request.FromEntityName = Convert.ToString(r(2)).Trim()
                    End Using
                End Using
                ' Net cash paid out: gross 3000 with debt 1200 gives 1800. With debt equal to
                ' gross it is 0, and no cash movement is written.
                Dim netAmount = gross - preview.DebtAmount
                ' The paying account row is locked above, so its balance is checked again here.
                If Not CheckFinanceAccountCanPay(connectionString, request.FromTypeKey, request.FromEntityId, request.FromEntityName, netAmount, msg) Then Throw New InvalidOperationException(msg)
                ' Shared reference text written into both movements' notes and into the debt
                ' posting's Manual_Inv, cut to 150 characters there. The request ID uses format N
                ' (32 hex digits, no hyphens), and amounts use two decimals, tying the cash and
                ' debt postings to one request.
                Dim reference = "مرجع المرتب " & request.PayrollRequestId.ToString("N") & " | المستحق " & gross.ToString("0.00") & " | سداد العميل " & preview.DebtAmount.ToString("0.00") & " | المستلم " & netAmount.ToString("0.00")
                Dim cashId As Integer = 0 : Dim debtId As Integer = 0
                If netAmount > 0D Then
                    Dim cash As New FinanceMovementSaveRequest() With {.MovementDate = request.MovementDate, .OperationName = "صرف", .FromTypeKey = request.FromTypeKey, .FromEntityId = request.FromEntityId, .FromEntityCode = request.FromEntityCode, .FromEntityName = request.FromEntityName, .ToTypeKey = FinanceMovementTypeEmployee, .ToEntityId = preview.EmployeeId, .ToEntityCode = preview.EmployeeCode, .ToEntityName = preview.EmployeeName, .Reason = "صرف مرتب", .Amount = netAmount, .Notes = reference & " | " & request.Notes, .UserId = request.UserId}
                    ' The cash movement gets the resolved shift. It lowers the paying account by
                    ' the net amount and writes its ledger rows under the FM-number of its own ID
                    ' (ID 42 gives FM-000042).
                    cashId = InsertFinanceMovementRecord(connectionString, cn, tr, cash, shiftId, auditName, auditEmployee)
                    ApplyFinanceAccountBalanceDelta(cn, tr, cash.FromTypeKey, cash.FromEntityId, -netAmount)
                    SaveLegacyMovementEntries(cn, tr, cash, "FM-" & cashId.ToString("000000"))
                End If
                If preview.DebtAmount > 0D Then
                    ' The debt movement runs from CUSTOMER to EMPLOYEE. Neither side is
                    ' account-backed, so no FinanceAccount balance changes and no shift is
                    ' attached. Its ledger rows credit the customer side by the debt, with the
                    ' customer code as PartyID. That lowers the customer's Debit minus Credit by
                    ' the settled amount: a 500 debt plus a 500 credit leaves 0.
                    Dim debt As New FinanceMovementSaveRequest() With {.MovementDate = request.MovementDate, .OperationName = "تسوية مرتب", .FromTypeKey = FinanceMovementTypeCustomer, .FromEntityId = preview.CustomerId, .FromEntityCode = preview.CustomerCode, .FromEntityName = preview.CustomerName, .ToTypeKey = FinanceMovementTypeEmployee, .ToEntityId = preview.EmployeeId, .ToEntityCode = preview.EmployeeCode, .ToEntityName = preview.EmployeeName, .Reason = "سداد مديونية العميل من المرتب", .Amount = preview.DebtAmount, .Notes = reference & " | " & request.Notes, .UserId = request.UserId}
                    debtId = InsertFinanceMovementRecord(connectionString, cn, tr, debt, Nothing, auditName, auditEmployee)
                    SaveLegacyMovementEntries(cn, tr, debt, "FM-" & debtId.ToString("000000"))
                    ' Stamps the reference on the debt posting's LedgerBook rows; both rows of
                    ' that FM-number get it, since the match is on LedgerNo alone.
                    Using ledger As New SqlClient.SqlCommand("UPDATE dbo.LedgerBook SET Manual_Inv=@Reference WHERE LedgerNo=@LedgerNo", cn, tr)
                        ledger.Parameters.AddWithValue("@Reference", LimitText(reference, 150))
                        ledger.Parameters.AddWithValue("@LedgerNo", "FM-" & debtId.ToString("000000"))
                        ledger.ExecuteNonQuery()
                    End Using
                End If
                ' The settlement row is written last, in the same transaction, so its RequestID
                ' exists only if every posting above commits with it. Zero movement IDs and a
                ' missing customer are stored as NULL.
                Using cmd As New SqlClient.SqlCommand("INSERT INTO dbo.EmployeePayrollSettlement(RequestID,EmployeeID,CustomerID,GrossAmount,DebtAmount,NetAmount,CashMovementID,DebtMovementID,CreatedByUserID) VALUES (@ID,@Employee,@Customer,@Gross,@Debt,@Net,@Cash,@DebtMovement,@User)", cn, tr)
                    cmd.Parameters.AddWithValue("@ID", request.PayrollRequestId)
                    cmd.Parameters.AddWithValue("@Employee", preview.EmployeeId)
                    cmd.Parameters.AddWithValue("@Customer", If(preview.CustomerId > 0, CObj(preview.CustomerId), DBNull.Value))
                    cmd.Parameters.AddWithValue("@Gross", gross)
                    cmd.Parameters.AddWithValue("@Debt", preview.DebtAmount)
                    cmd.Parameters.AddWithValue("@Net", netAmount)
                    cmd.Parameters.AddWithValue("@Cash", If(cashId > 0, CObj(cashId), DBNull.Value))
                    cmd.Parameters.AddWithValue("@DebtMovement", If(debtId > 0, CObj(debtId), DBNull.Value))
                    cmd.Parameters.AddWithValue("@User", DbValueOrText(request.UserId, 50))
                    cmd.ExecuteNonQuery()
                End Using
                ' MovementId reports the cash movement when one was written, else the debt
                ' movement. Success is not set in this method for a fresh commit;
                ' SaveEmployeePayrollSettlement sets it afterwards.
                tr.Commit() : result.MovementId = If(cashId > 0, cashId, debtId)
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Shows a supplier balance without its sign, followed by a suffix giving the direction: one
    ''' suffix for positive, one for negative and a balanced suffix for exactly zero. -250.5 gives
    ''' "250.50" plus the negative-direction suffix.
    ''' </summary>
    Public Function FormatSupplierMovementBalance(amount As Decimal) As String
        Return Math.Abs(amount).ToString("N2") & If(amount > 0, " له عندك", If(amount < 0, " عليه ليك", " — الحساب متعادل"))
    End Function

    ''' <summary>
    ''' Checks the direction of employee cash movements only. A pay-out from EMPLOYEE to an account
    ''' type, or a receipt from an account type to EMPLOYEE, returns a message pointing to the other
    ''' operation. Everything else returns an empty string, meaning no objection, including a null
    ''' request and operations other than pay-out and receipt.
    ''' </summary>
    Public Function ValidateEmployeeMovement(request As FinanceMovementSaveRequest) As String
        If request Is Nothing Then Return ""
        Dim operationName As String = (If(request.OperationName, "")).Trim()
        If operationName <> "صرف" AndAlso operationName <> "توريد" Then Return ""

        Dim fromType As String = NormalizeFinanceMovementType(request.FromTypeKey)
        Dim toType As String = NormalizeFinanceMovementType(request.ToTypeKey)
        Dim employeeToFinance As Boolean = fromType = FinanceMovementTypeEmployee AndAlso IsFinancialMovementType(toType)
        Dim financeToEmployee As Boolean = toType = FinanceMovementTypeEmployee AndAlso IsFinancialMovementType(fromType)

        If operationName = "صرف" AndAlso employeeToFinance Then
            Return "الصرف للموظف بيكون من الحساب المالي إلى الموظف. لو الموظف بيرجّع فلوس اختار «توريد» من الموظف إلى الحساب المالي."
        End If

        If operationName = "توريد" AndAlso financeToEmployee Then
            Return "التوريد من الموظف بيكون من الموظف إلى الحساب المالي. لو الموظف بياخد فلوس اختار «صرف» من الحساب المالي إلى الموظف."
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Direction check for customer and supplier movements; an empty string means valid. The third
    ''' party is CUSTOMER if either side is a customer, else SUPPLIER, and movements touching
    ''' neither pass. A pay-out must go from an account type to that party, and a receipt from that
    ''' party to an account type. Then the party's code and the account side's ID must be present:
    ''' ToEntityCode and FromEntityId for a pay-out, FromEntityCode and ToEntityId for a receipt.
    ''' </summary>
    Public Function ValidateSupplierMovement(request As FinanceMovementSaveRequest) As String
        If request Is Nothing Then Return "لا توجد بيانات حركة للحفظ."

        Dim operationName As String = request.OperationName
        If operationName <> "صرف" AndAlso operationName <> "توريد" Then Return ""

        Dim fromType As String = NormalizeFinanceMovementType(request.FromTypeKey)
        Dim toType As String = NormalizeFinanceMovementType(request.ToTypeKey)
        Dim thirdPartyType As String = If(fromType = FinanceMovementTypeCustomer OrElse toType = FinanceMovementTypeCustomer, FinanceMovementTypeCustomer, FinanceMovementTypeSupplier)
        If fromType <> thirdPartyType AndAlso toType <> thirdPartyType Then Return ""

        Dim isValidPayment As Boolean = operationName.Trim() = "صرف" AndAlso toType = thirdPartyType AndAlso IsFinancialMovementType(fromType)
        Dim isValidReceipt As Boolean = operationName.Trim() = "توريد" AndAlso fromType = thirdPartyType AndAlso IsFinancialMovementType(toType)

        If Not isValidPayment AndAlso Not isValidReceipt Then
            Return "الصرف من حساب مالي إلى العميل أو المورد، والتوريد من العميل أو المورد إلى حساب مالي. راجع من وإلى."
        End If

        Dim externalCode As String = If(isValidPayment, request.ToEntityCode, request.FromEntityCode)
        Dim externalId As Integer? = If(isValidPayment, request.FromEntityId, request.ToEntityId)
        If String.IsNullOrWhiteSpace(externalCode) OrElse Not externalId.HasValue OrElse externalId.Value <= 0 Then
            Return "الرجاء اختيار العميل أو المورد والحساب المالي بصورة صحيحة."
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Returns True with an empty message when no balance check applies: a non-account type, a
    ''' missing or non-positive account ID, or an amount of 0 or less. Otherwise the amount must not
    ''' exceed the current balance, both rounded to 2 decimals, and a POS point with an open shift
    ''' is judged on its shift's expected cash. With a balance of 500.00, an amount of 500.004
    ''' passes; 500.01 fails with a message listing account, available and required amounts.
    ''' </summary>
    Public Function CheckFinanceAccountCanPay(connectionString As String, typeKey As String, accountId As Integer?, accountName As String, amount As Decimal, ByRef message As String) As Boolean
        message = ""

        If Not IsFinancialMovementType(typeKey) OrElse Not accountId.HasValue OrElse accountId.Value <= 0 OrElse amount <= 0D Then
            Return True
        End If

        Dim currentBalance As Decimal = GetFinanceMovementBalanceValue(connectionString, typeKey, accountId, "")
        If Math.Round(amount, 2) <= Math.Round(currentBalance, 2) Then
            Return True
        End If

        message = "رصيد الحساب لا يكفي للصرف." & Environment.NewLine &
                  "الحساب: " & (If(accountName, "")).Trim() & Environment.NewLine &
                  "الرصيد المتاح: " & currentBalance.ToString("N2") & Environment.NewLine &
                  "المطلوب: " & amount.ToString("N2")
        Return False
    End Function

    ''' <summary>
    ''' Chooses the shift a movement is stamped with; a POS point on the From side wins over one on
    ''' the To side. With no POS point side, the open shift of
    ''' FinanceRuntimeContext.CurrentPosPointId is used, which may be Nothing. A POS point side with
    ''' no open shift raises ApplicationException naming the point, and SaveFinanceMovement turns
    ''' that into its message.
    ''' </summary>
    Public Function ResolveFinanceMovementShiftId(connectionString As String, request As FinanceMovementSaveRequest) As Integer?
        Dim cashPointId As Integer = 0
        Dim cashPointName As String = ""
        If NormalizeFinanceMovementType(request.FromTypeKey) = FinanceMovementTypePosPoint AndAlso NormalizeInt(request.FromEntityId) > 0 Then
            cashPointId = NormalizeInt(request.FromEntityId)
            cashPointName = request.FromEntityName
        ElseIf NormalizeFinanceMovementType(request.ToTypeKey) = FinanceMovementTypePosPoint AndAlso NormalizeInt(request.ToEntityId) > 0 Then
            cashPointId = NormalizeInt(request.ToEntityId)
            cashPointName = request.ToEntityName
        End If

        If cashPointId <= 0 Then
            Return PosShiftHelper.GetCurrentOpenShiftId(connectionString, FinanceRuntimeContext.CurrentPosPointId)
        End If

        Dim shiftId As Integer? = PosShiftHelper.GetCurrentOpenShiftId(connectionString, cashPointId)
        If Not shiftId.HasValue Then
            Throw New ApplicationException("لا يوجد شيفت مفتوح لنقطة البيع «" & (If(cashPointName, "")).Trim() & "». افتح الشيفت أولًا ثم سجّل الحركة.")
        End If
        Return shiftId
    End Function

    ''' <summary>
    ''' Main entry for saving a movement; salary payments are diverted first. Other requests pass,
    ''' in order: request checks, party direction checks, an early balance check, schema
    ''' preparation, invoice-allocation rules and shift resolution. One transaction then inserts the
    ''' movement, moves account balances and routes account-to-account cash through transit when
    ''' CashTransitHelper says so. It also writes legacy ledger rows and supplier invoice
    ''' allocations. Errors come back as the result message, and Success is set True only after
    ''' commit.
    ''' </summary>
    Public Function SaveFinanceMovement(connectionString As String, request As FinanceMovementSaveRequest) As FinanceMovementSaveResult
        ' The payroll branch is taken before the blank-field checks below, so those requests rely
        ' on the payroll path's own validation.
        If request IsNot Nothing AndAlso request.Reason.Trim() = "صرف مرتب" Then Return SaveEmployeePayrollSettlement(connectionString, request)
        Dim result As New FinanceMovementSaveResult() With {.Success = False, .Message = "تعذر حفظ الحركة."}

        If String.IsNullOrWhiteSpace(connectionString) Then
            result.Message = "الاتصال بقاعدة البيانات غير متاح."
            Return result
        End If

        If request Is Nothing Then
            result.Message = "لا توجد بيانات حركة للحفظ."
            Return result
        End If

        If request.Amount <= 0D Then
            result.Message = "المبلغ يجب أن يكون أكبر من صفر."
            Return result
        End If

        If request.OperationName.Trim() = "" Then
            result.Message = "الرجاء اختيار العملية."
            Return result
        End If

        If request.FromTypeKey.Trim() = "" OrElse request.FromEntityName.Trim() = "" Then
            result.Message = "الرجاء اختيار جهة المصدر."
            Return result
        End If

        If request.ToTypeKey.Trim() = "" OrElse request.ToEntityName.Trim() = "" Then
            result.Message = "الرجاء اختيار جهة الوجهة."
            Return result
        End If

        If request.Reason.Trim() = "" Then
            result.Message = "الرجاء اختيار السبب أو كتابته."
            Return result
        End If

        ' Same-party test: type, ID and code must all match. NULL and non-positive IDs both count
        ' as 0 through NormalizeInt, and codes are compared case-insensitively. SAFE 3 to SAFE 3
        ' is refused; SAFE 3 to SAFE 4 passes.
        If NormalizeFinanceMovementType(request.FromTypeKey) = NormalizeFinanceMovementType(request.ToTypeKey) AndAlso
           NormalizeInt(request.FromEntityId) = NormalizeInt(request.ToEntityId) AndAlso
           request.FromEntityCode.Trim().Equals(request.ToEntityCode.Trim(), StringComparison.OrdinalIgnoreCase) Then
            result.Message = "لا يمكن أن تكون جهة المصدر والوجهة هي نفسها."
            Return result
        End If

        ' Supplier and customer direction is checked first; the employee check runs only when that
        ' one returns no message, and the first message found is returned.
        Dim movementValidationMessage As String = ValidateSupplierMovement(request)
        If movementValidationMessage = "" Then movementValidationMessage = ValidateEmployeeMovement(request)
        If movementValidationMessage <> "" Then
            result.Message = movementValidationMessage
            Return result
        End If

        Dim balanceMessage As String = ""
        ' Early check outside any transaction, so a shortage is reported before any schema work.
        ' Setting BalanceAlreadyChecked skips both this and the locked recheck inside the
        ' transaction.
        If Not request.BalanceAlreadyChecked AndAlso Not CheckFinanceAccountCanPay(connectionString, request.FromTypeKey, request.FromEntityId, request.FromEntityName, request.Amount, balanceMessage) Then
            result.Message = balanceMessage
            Return result
        End If

        ' On schema failure the result keeps its initial generic message;
        ' EnsureFinanceMovementSchema has already shown its own error box.
        If Not EnsureFinanceMovementSchema(connectionString) Then Return result

        If (NormalizeFinanceMovementType(request.FromTypeKey) = FinanceMovementTypeSupplier OrElse NormalizeFinanceMovementType(request.ToTypeKey) = FinanceMovementTypeSupplier) AndAlso Not EnsureSupplierLedgerBookManualReferenceSchema(connectionString) Then
            result.Message = "تعذر تجهيز بيان الإشعارات في كشف حساب المورد."
            Return result
        End If

        If Not EnsureSupplierLedgerBookManualReferenceSchema(connectionString) Then
            result.Message = "تعذر تجهيز حقول دفتر الأستاذ للحركات والإشعارات."
            Return result
        End If

        ' Allocations count only when at least one non-null entry has a positive amount. The
        ' movement must then be a pay-out to a supplier with a positive ID, and the allocation
        ' schema is prepared before the transaction opens.
        Dim hasInvoiceAllocations As Boolean = request.InvoiceAllocations IsNot Nothing AndAlso request.InvoiceAllocations.Any(Function(a) a IsNot Nothing AndAlso a.Amount > 0D)
        If hasInvoiceAllocations Then
            If request.OperationName.Trim() <> "صرف" OrElse NormalizeFinanceMovementType(request.ToTypeKey) <> FinanceMovementTypeSupplier OrElse request.ToEntityId Is Nothing OrElse request.ToEntityId.Value <= 0 Then
                result.Message = "التوزيع على الفواتير متاح في صرف نقدية لمورد فقط."
                Return result
            End If

            If Not SupplierPaymentAllocationHelper.EnsureSupplierPaymentAllocationSchema(connectionString) Then
                Return result
            End If
        End If

        ' Prepared outside the transaction; the return value is not checked here.
        CashTransitHelper.EnsureCashTransitSchema(connectionString)

        Dim shiftId As Integer?
        Try
            ' Resolved before any connection opens, so a POS point without an open shift stops the
            ' save before anything is written.
            shiftId = ResolveFinanceMovementShiftId(connectionString, request)
        Catch ex As ApplicationException
            result.Message = ex.Message
            Return result
        End Try

        Dim ledgerNo As String = ""

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                ' Default isolation level; the paying balance is protected by
                ' LockFinanceAccountRow below, which holds the account row until commit.
                Using tr As SqlTransaction = cn.BeginTransaction()
                    Try
                        ' Guard: reject direct manual posting to transit account
                        If request.FromEntityId IsNot Nothing AndAlso IsFinancialMovementType(request.FromTypeKey) Then
                            CashTransitHelper.RejectManualTransitAccount(cn, tr, request.FromEntityId.Value)
                        End If
                        If request.ToEntityId IsNot Nothing AndAlso IsFinancialMovementType(request.ToTypeKey) Then
                            CashTransitHelper.RejectManualTransitAccount(cn, tr, request.ToEntityId.Value)
                        End If

                        ' The paying account row is locked until commit and its balance read again.
                        If Not request.BalanceAlreadyChecked AndAlso IsFinancialMovementType(request.FromTypeKey) AndAlso NormalizeInt(request.FromEntityId) > 0 Then
                            LockFinanceAccountRow(cn, tr, request.FromEntityId.Value)
                            ' CheckFinanceAccountCanPay reads on its own connection while this
                            ' transaction holds the update lock. A shortage throws, and the catch
                            ' below rolls everything back.
                            If Not CheckFinanceAccountCanPay(connectionString, request.FromTypeKey, request.FromEntityId, request.FromEntityName, request.Amount, balanceMessage) Then Throw New InvalidOperationException(balanceMessage)
                        End If

                        ' The movement row goes in first because its identity value forms the
                        ' FM-number used by every ledger row below and later by the audit methods.
                        result.MovementId = InsertFinanceMovementRecord(connectionString, cn, tr, request, shiftId)
                        ledgerNo = "FM-" & result.MovementId.ToString("000000")

                        ' Lowers the source account; for customer, supplier, employee and OTHER
                        ' sources this call changes nothing.
                        ApplyFinanceAccountBalanceDelta(cn, tr, request.FromTypeKey, request.FromEntityId, -request.Amount)

                        ' Route cash to transit if required
                        Dim postToType As String = request.ToTypeKey
                        Dim postToEntityId As Integer? = request.ToEntityId
                        ' Transit applies only when both sides are account-backed and have IDs.
                        ' RouteCashReceipt returns the account that receives the cash now. When
                        ' that differs from the requested target, the credit goes to it under type
                        ' SAFE, and the ledger rows below are redirected to it.
                        Dim needsTransit As Boolean = IsFinancialMovementType(request.FromTypeKey) AndAlso IsFinancialMovementType(request.ToTypeKey) _
                                                      AndAlso request.FromEntityId IsNot Nothing AndAlso request.ToEntityId IsNot Nothing
                        If needsTransit Then
                            postToEntityId = CashTransitHelper.RouteCashReceipt(cn, tr, "MOVEMENT", result.MovementId, request.FromEntityId.Value, request.ToEntityId.Value, request.Amount, request.UserId)
                            If postToEntityId <> request.ToEntityId Then postToType = FinanceMovementTypeSafe
                        End If

                        ' Credits the receiving account, either the requested one or the transit
                        ' one, and does nothing for non-account targets. If the account row is
                        ' missing the update throws, and the whole movement rolls back.
                        ApplyFinanceAccountBalanceDelta(cn, tr, postToType, postToEntityId, request.Amount)

                        ' Route the legacy entries to transit account name/id
                        Dim modifiedReq As FinanceMovementSaveRequest = request
                        ' The copy keeps every field except the To side, which becomes the transit
                        ' account with its fixed code and label. The ledger then shows cash
                        ' pending delivery, while the FinanceMovement row still records the
                        ' requested target.
                        If postToEntityId <> request.ToEntityId Then
                            modifiedReq = New FinanceMovementSaveRequest() With {
                                .MovementDate = request.MovementDate, .OperationName = request.OperationName,
                                .FromTypeKey = request.FromTypeKey, .FromEntityId = request.FromEntityId, .FromEntityCode = request.FromEntityCode, .FromEntityName = request.FromEntityName,
                                .ToTypeKey = FinanceMovementTypeSafe, .ToEntityId = postToEntityId, .ToEntityCode = "SYS-CASH-TRANSIT", .ToEntityName = "نقدية قيد التسليم — الحساب الوسيط",
                                .Amount = request.Amount, .Reason = request.Reason, .Notes = request.Notes, .UserId = request.UserId}
                        End If

                        SaveLegacyMovementEntries(cn, tr, modifiedReq, ledgerNo)

                        If hasInvoiceAllocations Then
                            ' Allocations are saved in the same transaction with the supplier ID
                            ' and full amount, so an allocation failure also undoes the movement
                            ' and balances.
                            SupplierPaymentAllocationHelper.SaveSupplierPaymentAllocations(cn, tr, result.MovementId, request.ToEntityId.Value, request.Amount, request.InvoiceAllocations)
                        End If

                        tr.Commit()
                    Catch
                        ' Rollback errors are ignored so that the original exception is the one
                        ' rethrown and reported.
                        Try : tr.Rollback() : Catch : End Try
                        Throw
                    End Try
                End Using
            End Using

            ' Runs after commit and outside the transaction, so the movement and its postings stay
            ' saved whatever happens during logging.
            ModFunc.LogFunc(request.UserId.Trim, "added finance movement '" & ledgerNo & "'")

            result.Success = True
            result.Message = "تم حفظ الحركة بنجاح."
            Return result
        Catch ex As Exception
            result.Message = ex.Message
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Inserts one FinanceMovement row inside the caller's transaction and returns its new ID from
    ''' SCOPE_IDENTITY. Audit name and employee are looked up from the user ID unless passed in,
    ''' which lets the payroll path reuse one lookup for two rows. Text is trimmed and cut to the
    ''' column widths set by EnsureFinanceMovementSchemaCore. Blank text and IDs of 0 or less become
    ''' NULL, and the amount is rounded to 2 decimals. MovementDate comes from the request, while
    ''' CreatedAt is server time.
    ''' </summary>
    Friend Function InsertFinanceMovementRecord(connectionString As String, cn As SqlConnection, tr As SqlTransaction, request As FinanceMovementSaveRequest, shiftId As Integer?, Optional auditName As String = Nothing, Optional auditEmployee As Object = Nothing) As Integer
        If auditName Is Nothing Then auditName = PosShiftHelper.GetUserDisplayName(connectionString, request.UserId)
        If auditEmployee Is Nothing Then auditEmployee = PosShiftHelper.GetUserEmployeeId(connectionString, request.UserId)

        Using cmd As New SqlCommand("
INSERT INTO dbo.FinanceMovement
(
    MovementDate,
    OperationName,
    FromTypeKey,
    FromEntityID,
    FromEntityCode,
    FromEntityName,
    ToTypeKey,
    ToEntityID,
    ToEntityCode,
    ToEntityName,
    Reason,
    Amount,
    Notes,
    ShiftID,
    DeviceName,
    EmployeeSerial,
    EmployeeID,
    CreatedByUserID,
    CreatedByUserName,
    CreatedAt
)
VALUES
(
    @MovementDate,
    @OperationName,
    @FromTypeKey,
    @FromEntityID,
    @FromEntityCode,
    @FromEntityName,
    @ToTypeKey,
    @ToEntityID,
    @ToEntityCode,
    @ToEntityName,
    @Reason,
    @Amount,
    @Notes,
    @ShiftID,
    @DeviceName,
    @EmployeeSerial,
    @EmployeeID,
    @CreatedByUserID,
    @CreatedByUserName,
    GETDATE()
);
SELECT CAST(SCOPE_IDENTITY() AS INT);", cn, tr)
            cmd.Parameters.AddWithValue("@MovementDate", request.MovementDate)
            ' OperationName is NOT NULL in the table, so it is only cut to length, never turned
            ' into NULL like the other texts.
            cmd.Parameters.AddWithValue("@OperationName", LimitText(request.OperationName.Trim(), 30))
            cmd.Parameters.AddWithValue("@FromTypeKey", DbValueOrText(request.FromTypeKey.Trim(), 30))
            cmd.Parameters.AddWithValue("@FromEntityID", If(request.FromEntityId.HasValue AndAlso request.FromEntityId.Value > 0, DirectCast(request.FromEntityId.Value, Object), DBNull.Value))
            cmd.Parameters.AddWithValue("@FromEntityCode", DbValueOrText(request.FromEntityCode.Trim(), 50))
            cmd.Parameters.AddWithValue("@FromEntityName", DbValueOrText(request.FromEntityName.Trim(), 150))
            cmd.Parameters.AddWithValue("@ToTypeKey", DbValueOrText(request.ToTypeKey.Trim(), 30))
            cmd.Parameters.AddWithValue("@ToEntityID", If(request.ToEntityId.HasValue AndAlso request.ToEntityId.Value > 0, DirectCast(request.ToEntityId.Value, Object), DBNull.Value))
            cmd.Parameters.AddWithValue("@ToEntityCode", DbValueOrText(request.ToEntityCode.Trim(), 50))
            cmd.Parameters.AddWithValue("@ToEntityName", DbValueOrText(request.ToEntityName.Trim(), 150))
            cmd.Parameters.AddWithValue("@Reason", DbValueOrText(request.Reason.Trim(), 150))
            cmd.Parameters.AddWithValue("@Amount", Math.Round(request.Amount, 2))
            cmd.Parameters.AddWithValue("@Notes", DbValueOrText(request.Notes.Trim(), 500))
            cmd.Parameters.AddWithValue("@ShiftID", If(shiftId.HasValue, DirectCast(shiftId.Value, Object), DBNull.Value))
            cmd.Parameters.AddWithValue("@DeviceName", DbValueOrText(PosShiftHelper.GetCurrentTerminalName(), 100))
            ' EmployeeSerial and CreatedByUserName both receive the same display name, each cut to
            ' 100 characters.
            cmd.Parameters.AddWithValue("@EmployeeSerial", DbValueOrText(auditName, 100))
            cmd.Parameters.AddWithValue("@EmployeeID", auditEmployee)
            cmd.Parameters.AddWithValue("@CreatedByUserID", DbValueOrText(request.UserId.Trim(), 50))
            cmd.Parameters.AddWithValue("@CreatedByUserName", DbValueOrText(auditName, 100))
            ' The ID is read back in the same command, so the FM-number can be built right away
            ' inside the caller's transaction.
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Loads one movement for audits and re-posting. It returns Nothing for a blank connection
    ''' string, an ID of 0 or less, or no matching row. The SQL replaces NULLs with empty strings or
    ''' 0 and trims and upper-cases type keys, so the record compares directly with the type
    ''' constants. Entity IDs stored as NULL or 0 leave the record's ID properties unset.
    ''' </summary>
    Public Function GetFinanceMovementById(connectionString As String, movementId As Integer) As FinanceMovementRecord
        If String.IsNullOrWhiteSpace(connectionString) OrElse movementId <= 0 Then Return Nothing

        EnsureFinanceMovementSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            Using cmd As New SqlCommand("
SELECT MovementID,
       MovementDate,
       ISNULL(OperationName,''),
       UPPER(LTRIM(RTRIM(ISNULL(FromTypeKey,'')))),
       ISNULL(FromEntityID,0),
       ISNULL(FromEntityCode,''),
       ISNULL(FromEntityName,''),
       UPPER(LTRIM(RTRIM(ISNULL(ToTypeKey,'')))),
       ISNULL(ToEntityID,0),
       ISNULL(ToEntityCode,''),
       ISNULL(ToEntityName,''),
       ISNULL(Reason,''),
       ISNULL(Amount,0),
       ISNULL(Notes,''),
       ISNULL(CreatedByUserID,''),
       ISNULL(CreatedByUserName,'')
FROM dbo.FinanceMovement
WHERE MovementID=@MovementID", cn)
                cmd.Parameters.AddWithValue("@MovementID", movementId)

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If Not reader.Read() Then Return Nothing

                    Dim record As New FinanceMovementRecord() With {
                        .MovementId = Convert.ToInt32(reader.GetValue(0)),
                        .MovementDate = Convert.ToDateTime(reader.GetValue(1)),
                        .OperationName = reader.GetString(2).Trim(),
                        .FromTypeKey = reader.GetString(3).Trim(),
                        .FromEntityCode = reader.GetString(5).Trim(),
                        .FromEntityName = reader.GetString(6).Trim(),
                        .ToTypeKey = reader.GetString(7).Trim(),
                        .ToEntityCode = reader.GetString(9).Trim(),
                        .ToEntityName = reader.GetString(10).Trim(),
                        .Reason = reader.GetString(11).Trim(),
                        .Amount = ConvertToDecimal(reader.GetValue(12)),
                        .Notes = reader.GetString(13).Trim(),
                        .CreatedByUserId = reader.GetString(14).Trim(),
                        .CreatedByUserName = reader.GetString(15).Trim()
                    }

                    Dim fromEntityId As Integer = Convert.ToInt32(reader.GetValue(4))
                    If fromEntityId > 0 Then record.FromEntityId = fromEntityId
                    Dim toEntityId As Integer = Convert.ToInt32(reader.GetValue(8))
                    If toEntityId > 0 Then record.ToEntityId = toEntityId

                    Return record
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Editing is refused: the result carries the movement ID and a message, and nothing is read or
    ''' written. The message points the user to a reversing movement or a new settlement instead.
    ''' </summary>
    Public Function UpdateFinanceMovement(connectionString As String, movementId As Integer, request As FinanceMovementSaveRequest) As FinanceMovementSaveResult
        Dim result As New FinanceMovementSaveResult() With {.MovementId = movementId}
        result.Message = "التعديل المباشر للحركات المالية غير مسموح. يرجى تسجيل حركة جديدة عكسية أو تسوية جديدة."
        Return result
    End Function

    ''' <summary>
    ''' Deleting is refused the same way; no movement rows, balances or ledger entries are touched.
    ''' </summary>
    Public Function DeleteFinanceMovement(connectionString As String, movementId As Integer, userId As String) As FinanceMovementSaveResult
        Dim result As New FinanceMovementSaveResult() With {.MovementId = movementId}
        result.Message = "الحذف المباشر للحركات المالية غير مسموح. يرجى تسجيل حركة عكسية أو تسوية جديدة بدلًا من الحذف."
        Return result
    End Function

    ''' <summary>
    ''' Runs the same request checks as the start of SaveFinanceMovement plus schema preparation,
    ''' reporting the first failure through message. It does not include the party direction checks
    ''' or the balance check.
    ''' </summary>
    Private Function ValidateFinanceMovementRequest(connectionString As String, request As FinanceMovementSaveRequest, ByRef message As String) As Boolean
        message = ""

        If String.IsNullOrWhiteSpace(connectionString) Then
            message = "لا توجد بيانات اتصال بقاعدة البيانات."
            Return False
        End If

        If request Is Nothing Then
            message = "لا توجد بيانات حركة للحفظ."
            Return False
        End If

        If request.Amount <= 0D Then
            message = "المبلغ يجب أن يكون أكبر من صفر."
            Return False
        End If

        If request.OperationName.Trim() = "" Then
            message = "الرجاء اختيار العملية."
            Return False
        End If

        If request.FromTypeKey.Trim() = "" OrElse request.FromEntityName.Trim() = "" Then
            message = "الرجاء اختيار جهة المصدر."
            Return False
        End If

        If request.ToTypeKey.Trim() = "" OrElse request.ToEntityName.Trim() = "" Then
            message = "الرجاء اختيار جهة الوجهة."
            Return False
        End If

        If request.Reason.Trim() = "" Then
            message = "الرجاء اختيار السبب أو كتابته."
            Return False
        End If

        If NormalizeFinanceMovementType(request.FromTypeKey) = NormalizeFinanceMovementType(request.ToTypeKey) AndAlso
           NormalizeInt(request.FromEntityId) = NormalizeInt(request.ToEntityId) AndAlso
           request.FromEntityCode.Trim().Equals(request.ToEntityCode.Trim(), StringComparison.OrdinalIgnoreCase) Then
            message = "لا يمكن أن تكون جهة المصدر والوجهة هي نفسها."
            Return False
        End If

        If Not EnsureFinanceMovementSchema(connectionString) Then
            message = "تعذر تجهيز جدول الحركات المالية."
            Return False
        End If

        If (NormalizeFinanceMovementType(request.FromTypeKey) = FinanceMovementTypeSupplier OrElse NormalizeFinanceMovementType(request.ToTypeKey) = FinanceMovementTypeSupplier) AndAlso Not EnsureSupplierLedgerBookManualReferenceSchema(connectionString) Then
            message = "تعذر تجهيز بيان الإشعارات في كشف حساب المورد."
            Return False
        End If

        If Not EnsureSupplierLedgerBookManualReferenceSchema(connectionString) Then
            message = "تعذر تجهيز حقول دفتر الأستاذ للحركات والإشعارات."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Ledger number shared by all legacy rows of a movement: "FM-" plus the ID padded to six
    ''' digits. ID 42 gives FM-000042; ID 1234567 gives FM-1234567, because the format pads but does
    ''' not cut.
    ''' </summary>
    Private Function GetFinanceMovementLedgerNo(movementId As Integer) As String
        Return "FM-" & movementId.ToString("000000")
    End Function

    ''' <summary>
    ''' Undoes a movement's postings inside the caller's transaction. It gives the amount back to
    ''' the source account, takes it from the target account and deletes both ledger tables' rows
    ''' for its FM-number. The deltas apply only to account-backed sides with IDs, and the
    ''' FinanceMovement row itself stays.
    ''' </summary>
    Private Sub ReverseFinanceMovementPosting(cn As SqlConnection, tr As SqlTransaction, movement As FinanceMovementRecord)
        If movement Is Nothing OrElse movement.MovementId <= 0 Then Return

        ApplyFinanceAccountBalanceDelta(cn, tr, movement.FromTypeKey, movement.FromEntityId, movement.Amount)
        ApplyFinanceAccountBalanceDelta(cn, tr, movement.ToTypeKey, movement.ToEntityId, -movement.Amount)
        DeleteLegacyMovementEntries(cn, tr, GetFinanceMovementLedgerNo(movement.MovementId))
    End Sub

    ''' <summary>
    ''' Deletes by trimmed LedgerNo from LedgerBook and SupplierLedgerBook. The blank check matters:
    ''' with an empty number, the WHERE clause would match every row whose LedgerNo is NULL or
    ''' blank.
    ''' </summary>
    Private Sub DeleteLegacyMovementEntries(cn As SqlConnection, tr As SqlTransaction, ledgerNo As String)
        If ledgerNo.Trim() = "" Then Return

        Using cmd As New SqlCommand("DELETE FROM dbo.LedgerBook WHERE LTRIM(RTRIM(ISNULL(LedgerNo,'')))=@LedgerNo", cn, tr)
            cmd.Parameters.AddWithValue("@LedgerNo", ledgerNo.Trim())
            cmd.ExecuteNonQuery()
        End Using

        Using cmd As New SqlCommand("DELETE FROM dbo.SupplierLedgerBook WHERE LTRIM(RTRIM(ISNULL(LedgerNo,'')))=@LedgerNo", cn, tr)
            cmd.Parameters.AddWithValue("@LedgerNo", ledgerNo.Trim())
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Collapses Nothing, 0 and negatives to 0, so missing IDs compare equal and "&gt; 0" tests
    ''' need no HasValue check.
    ''' </summary>
    Private Function NormalizeInt(value As Integer?) As Integer
        If value.HasValue AndAlso value.Value > 0 Then
            Return value.Value
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Takes an update lock on the account row and holds it until commit or rollback. Two saves
    ''' that lock the same account therefore run their balance rechecks one after the other.
    ''' </summary>
    Private Sub LockFinanceAccountRow(cn As SqlConnection, tr As SqlTransaction, accountId As Integer)
        Using cmd As New SqlCommand("SELECT 1 FROM dbo.FinanceAccount WITH (UPDLOCK,HOLDLOCK) WHERE AccountID=@AccountID", cn, tr)
            cmd.Parameters.AddWithValue("@AccountID", accountId)
            cmd.ExecuteScalar()
        End Using
    End Sub

    ''' <summary>
    ''' Returns DBNull for text that is empty after trimming and cutting, otherwise the cut text. "
    ''' " becomes NULL, and a 60-character code with limit 50 keeps its first 50 characters.
    ''' </summary>
    Private Function DbValueOrText(value As String, maxLength As Integer) As Object
        Dim safeValue As String = LimitText(value, maxLength)
        If safeValue = "" Then Return DBNull.Value
        Return safeValue
    End Function

    ''' <summary>
    ''' Treats Nothing as empty, trims, and cuts to maxLength characters; a limit of 0 or less gives
    ''' an empty string.
    ''' </summary>
    Private Function LimitText(value As String, maxLength As Integer) As String
        Dim safeValue As String = (If(value, "")).Trim()
        If maxLength <= 0 Then Return ""
        If safeValue.Length <= maxLength Then Return safeValue
        Return safeValue.Substring(0, maxLength)
    End Function

    ''' <summary>
    ''' Adds amountDelta to FinanceAccount.CurrentBalance inside the caller's transaction. It
    ''' ignores non-account types, missing or non-positive IDs and deltas within 0.0001 of zero, and
    ''' rounds the delta to 2 decimals. Exactly one row must change. Zero rows means no such
    ''' account, which throws so the caller's transaction rolls back instead of recording a movement
    ''' without its balance effect.
    ''' </summary>
    Private Sub ApplyFinanceAccountBalanceDelta(cn As SqlConnection, tr As SqlTransaction, typeKey As String, entityId As Integer?, amountDelta As Decimal)
        If Not IsFinancialMovementType(typeKey) Then Return
        If Not entityId.HasValue OrElse entityId.Value <= 0 Then Return
        If Math.Abs(amountDelta) <= 0.0001D Then Return

        Using cmd As New SqlCommand("UPDATE dbo.FinanceAccount SET CurrentBalance = ISNULL(CurrentBalance,0) + @AmountDelta WHERE AccountID=@AccountID", cn, tr)
            cmd.Parameters.AddWithValue("@AmountDelta", Math.Round(amountDelta, 2))
            cmd.Parameters.AddWithValue("@AccountID", entityId.Value)
            If cmd.ExecuteNonQuery() <> 1 Then
                Throw New InvalidOperationException("الحساب المالي غير موجود؛ لم يتم حفظ الحركة.")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Writes the LedgerBook and SupplierLedgerBook rows for a movement under one ledger number.
    ''' Addition and deduction notices (إضافة and خصم) post a target row plus a contra row; other
    ''' operations post one row per side. An empty reason falls back to the operation name. The save
    ''' paths call this, as does the audit repair after deleting the old rows.
    ''' </summary>
    Friend Sub SaveLegacyMovementEntries(cn As SqlConnection, tr As SqlTransaction, request As FinanceMovementSaveRequest, ledgerNo As String)
        Dim fromType As String = NormalizeFinanceMovementType(request.FromTypeKey)
        Dim toType As String = NormalizeFinanceMovementType(request.ToTypeKey)
        Dim reasonText As String = If(request.Reason.Trim() = "", request.OperationName.Trim(), request.Reason.Trim())

        If request.OperationName.Trim() = "إضافة" OrElse request.OperationName.Trim() = "خصم" Then
            SaveNotificationLedgerEntries(cn, tr, request, ledgerNo)
            Return
        End If

        SaveDirectMovementLedgerEntries(cn, tr, request, ledgerNo, fromType, toType, reasonText)
    End Sub

    ''' <summary>
    ''' Posts the source side as a credit and the target side as a debit of the full amount, both
    ''' under the same label and ledger number. A pay-out of 250 from a safe to a supplier writes a
    ''' safe row with Credit 250. It also writes a supplier row with Debit 250 and the supplier code
    ''' as PartyID, copied into SupplierLedgerBook.
    ''' </summary>
    Private Sub SaveDirectMovementLedgerEntries(cn As SqlConnection, tr As SqlTransaction, request As FinanceMovementSaveRequest, ledgerNo As String, fromType As String, toType As String, movementName As String)
        Dim ledgerLabel As String = GetDirectMovementLedgerLabel(request.OperationName.Trim(), fromType, toType, movementName)
        Dim fromName As String = GetLegacyMovementEntryName(request.FromEntityName.Trim(), request.FromEntityCode.Trim(), fromType, movementName)
        ' Only an OTHER target gets the reason as a fallback name, so expense movements without a
        ' named payee still produce a row; other targets fall back to their type label.
        Dim toFallback As String = If(toType = FinanceMovementTypeOther, movementName, "")
        Dim toName As String = GetLegacyMovementEntryName(request.ToEntityName.Trim(), request.ToEntityCode.Trim(), toType, toFallback)

        SaveDirectMovementLedgerSide(cn, tr, request.MovementDate, fromName, ledgerNo, ledgerLabel, 0D, request.Amount, fromType, request.FromEntityCode.Trim())
        SaveDirectMovementLedgerSide(cn, tr, request.MovementDate, toName, ledgerNo, ledgerLabel, request.Amount, 0D, toType, request.ToEntityCode.Trim())
    End Sub

    ''' <summary>
    ''' Pay-out to a supplier, receipt from a customer and pay-out to operating expenses get fixed
    ''' labels. Everything else uses the movement name cut to 50 characters, the Label column width.
    ''' </summary>
    Private Function GetDirectMovementLedgerLabel(operationName As String, fromType As String, toType As String, movementName As String) As String
        Dim normalizedOperation As String = (If(operationName, "")).Trim()
        If normalizedOperation = "صرف" AndAlso toType = FinanceMovementTypeSupplier Then Return "سند دفع"
        If normalizedOperation = "توريد" AndAlso fromType = FinanceMovementTypeCustomer Then Return "سند قبض"
        If normalizedOperation = "صرف" AndAlso toType = FinanceMovementTypeOther Then Return "مصروفات"
        Return LimitText((If(movementName, "")).Trim(), 50)
    End Function

    ''' <summary>
    ''' Picks the name on a ledger row: entity name, else code, else the fallback, else the type
    ''' label, each cut to 50 characters. An unknown type with nothing else gives an empty string,
    ''' which makes SaveDirectMovementLedgerSide skip that side.
    ''' </summary>
    Private Function GetLegacyMovementEntryName(nameValue As String, codeValue As String, typeKey As String, fallbackValue As String) As String
        Dim displayName As String = LimitText(nameValue, 50)
        If displayName <> "" Then Return displayName

        Dim codeText As String = LimitText(codeValue, 50)
        If codeText <> "" Then Return codeText

        Dim fallbackText As String = LimitText(fallbackValue, 50)
        If fallbackText <> "" Then Return fallbackText

        Return LimitText(GetFinanceMovementTypeDisplayName(typeKey), 50)
    End Function

    ''' <summary>
    ''' Writes one side's LedgerBook row and, for suppliers, a matching SupplierLedgerBook row.
    ''' PartyID is set only for customers and suppliers, whose balance queries match on it; account
    ''' and employee rows carry none. Manual_Inv stays empty for direct movements.
    ''' </summary>
    Private Sub SaveDirectMovementLedgerSide(cn As SqlConnection, tr As SqlTransaction, movementDate As DateTime, entryName As String, ledgerNo As String, ledgerLabel As String, debitValue As Decimal, creditValue As Decimal, typeKey As String, partyCode As String)
        If entryName.Trim() = "" Then Return

        Dim normalizedType As String = NormalizeFinanceMovementType(typeKey)
        Dim partyId As String = ""
        If normalizedType = FinanceMovementTypeCustomer OrElse normalizedType = FinanceMovementTypeSupplier Then
            partyId = partyCode.Trim()
        End If

        InsertLedgerBookRow(cn, tr, movementDate, entryName, ledgerNo, ledgerLabel, debitValue, creditValue, partyId, "")
        If normalizedType = FinanceMovementTypeSupplier Then
            InsertSupplierLedgerBookRow(cn, tr, movementDate, entryName, ledgerNo, ledgerLabel, debitValue, creditValue, partyId, "")
        End If
    End Sub

    ''' <summary>
    ''' Posts an addition or deduction notice. An addition targets the To side and a deduction the
    ''' From side, and the other side becomes the contra row. Customer and supplier targets need a
    ''' code, or nothing is posted, and supplier targets also get a SupplierLedgerBook row. Employee
    ''' and account targets post without a code check, and OTHER or unknown targets post nothing.
    ''' Reason, notes, user and time go into Manual_Inv.
    ''' </summary>
    Private Sub SaveNotificationLedgerEntries(cn As SqlConnection, tr As SqlTransaction, request As FinanceMovementSaveRequest, ledgerNo As String)
        Dim isAddition As Boolean = request.OperationName.Trim().Equals("إضافة", StringComparison.OrdinalIgnoreCase)
        Dim targetType As String = If(isAddition, NormalizeFinanceMovementType(request.ToTypeKey), NormalizeFinanceMovementType(request.FromTypeKey))
        Dim targetCode As String = If(isAddition, request.ToEntityCode.Trim(), request.FromEntityCode.Trim())
        Dim targetName As String = If(isAddition, request.ToEntityName.Trim(), request.FromEntityName.Trim())
        Dim contraName As String = If(isAddition, request.FromEntityName.Trim(), request.ToEntityName.Trim())
        Dim targetDebitValue As Decimal = 0D
        Dim targetCreditValue As Decimal = 0D
        Dim ledgerLabel As String = If(isAddition, "إشعار إضافة", "إشعار خصم")
        Dim manualReference As String = LimitText(BuildNotificationManualReference(request), 150)

        targetName = GetNotificationLedgerEntryName(targetName, targetCode, targetType)
        ' The contra side falls back to the code "ACCOUNT-NOTIFICATION", so its name is never
        ' empty.
        contraName = GetNotificationLedgerEntryName(contraName, "ACCOUNT-NOTIFICATION", FinanceMovementTypeOther)
        ' A target with no name, no code and no type label posts nothing.
        If targetName = "" Then Return

        ' Fills targetDebitValue and targetCreditValue through ByRef according to the target type
        ' and the notice direction.
        GetNotificationLedgerAmounts(targetType, isAddition, request.Amount, targetDebitValue, targetCreditValue)

        Select Case NormalizeFinanceMovementType(targetType)
            Case FinanceMovementTypeCustomer
                If targetCode = "" Then Return
                InsertLedgerBookRow(cn, tr, request.MovementDate, targetName, ledgerNo, ledgerLabel, targetDebitValue, targetCreditValue, targetCode, manualReference)
                InsertNotificationContraLedgerRow(cn, tr, request.MovementDate, contraName, ledgerNo, ledgerLabel, targetDebitValue, targetCreditValue, manualReference)
            Case FinanceMovementTypeSupplier
                If targetCode = "" Then Return
                InsertLedgerBookRow(cn, tr, request.MovementDate, targetName, ledgerNo, ledgerLabel, targetDebitValue, targetCreditValue, targetCode, manualReference)
                InsertNotificationContraLedgerRow(cn, tr, request.MovementDate, contraName, ledgerNo, ledgerLabel, targetDebitValue, targetCreditValue, manualReference)
                InsertSupplierLedgerBookRow(cn, tr, request.MovementDate, targetName, ledgerNo, ledgerLabel, targetDebitValue, targetCreditValue, targetCode, manualReference)
            Case FinanceMovementTypeEmployee, FinanceMovementTypeSafe, FinanceMovementTypePosPoint, FinanceMovementTypeBank, FinanceMovementTypeEWallet
                InsertLedgerBookRow(cn, tr, request.MovementDate, targetName, ledgerNo, ledgerLabel, targetDebitValue, targetCreditValue, targetCode, manualReference)
                InsertNotificationContraLedgerRow(cn, tr, request.MovementDate, contraName, ledgerNo, ledgerLabel, targetDebitValue, targetCreditValue, manualReference)
        End Select
    End Sub

    ''' <summary>
    ''' Sets debit and credit for a notice's target row. Account targets take additions as debit and
    ''' deductions as credit. Party and employee targets take additions as credit and deductions as
    ''' debit. An addition of 100 to a customer gives Credit 100 on the customer row and, through
    ''' the swapped contra row, Debit 100 on the contra side.
    ''' </summary>
    Private Sub GetNotificationLedgerAmounts(targetType As String, isAddition As Boolean, amount As Decimal, ByRef debitValue As Decimal, ByRef creditValue As Decimal)
        Dim normalizedType As String = NormalizeFinanceMovementType(targetType)
        Dim isFinancial As Boolean = IsFinancialMovementType(normalizedType)

        If isFinancial Then
            debitValue = If(isAddition, amount, 0D)
            creditValue = If(isAddition, 0D, amount)
        Else
            debitValue = If(isAddition, 0D, amount)
            creditValue = If(isAddition, amount, 0D)
        End If
    End Sub

    ''' <summary>
    ''' Like GetLegacyMovementEntryName without the extra fallback: name, then code, then the type
    ''' label, each cut to 50 characters.
    ''' </summary>
    Private Function GetNotificationLedgerEntryName(nameValue As String, codeValue As String, typeKey As String) As String
        Dim displayName As String = LimitText(nameValue, 50)
        If displayName <> "" Then Return displayName

        Dim codeText As String = LimitText(codeValue, 50)
        If codeText <> "" Then Return codeText

        Return LimitText(GetFinanceMovementTypeDisplayName(typeKey), 50)
    End Function

    ''' <summary>
    ''' Contra row of a notice: debit and credit are swapped against the target row so the pair
    ''' balances. PartyID is empty, so the row does not count in a party's balance.
    ''' </summary>
    Private Sub InsertNotificationContraLedgerRow(cn As SqlConnection, tr As SqlTransaction, movementDate As DateTime, contraName As String, ledgerNo As String, ledgerLabel As String, debitValue As Decimal, creditValue As Decimal, manualReference As String)
        InsertLedgerBookRow(cn, tr, movementDate, contraName, ledgerNo, ledgerLabel, creditValue, debitValue, "", manualReference)
    End Sub

    ''' <summary>
    ''' Builds the Manual_Inv text for notices from reason, notes, the executing user (display name,
    ''' else raw user ID) and the movement time. Parts are joined with " | ", and empty ones are
    ''' skipped. The display name is looked up with the connection string held in ModCS.cs, not one
    ''' passed in. The caller cuts the text to 150 characters, so long notes can push the time out.
    ''' </summary>
    Private Function BuildNotificationManualReference(request As FinanceMovementSaveRequest) As String
        Dim parts As New List(Of String)()

        If request.Reason.Trim() <> "" Then
            parts.Add("السبب: " & request.Reason.Trim())
        End If

        If request.Notes.Trim() <> "" Then
            parts.Add("ملاحظات: " & request.Notes.Trim())
        End If

        Dim userDisplayName As String = PosShiftHelper.GetUserDisplayName(ModCS.cs, request.UserId)
        If userDisplayName.Trim() <> "" Then
            parts.Add("المنفذ: " & userDisplayName.Trim())
        ElseIf request.UserId.Trim() <> "" Then
            parts.Add("المنفذ: " & request.UserId.Trim())
        End If

        ' Add time to reference so it appears in Manual_Inv
        parts.Add("الوقت: " & request.MovementDate.ToString("dd/MM/yyyy hh:mm:ss tt"))

        Return String.Join(" | ", parts.ToArray())
    End Function

    ''' <summary>
    ''' Checks chosen notice movements for a wrong number of legacy ledger rows and, unless
    ''' previewOnly, rebuilds them. IDs are filtered to positive, distinct values. Each is reloaded
    ''' and kept only if it is an addition or deduction notice. Expected counts from
    ''' GetExpectedNotificationPostingCounts are compared with the rows under its FM-number.
    ''' Mismatches are counted and, in repair mode, deleted and re-posted from the stored record.
    ''' </summary>
    Public Function AuditAndRepairAccountNotificationLegacyEntries(connectionString As String, movementIds As IEnumerable(Of Integer), previewOnly As Boolean) As LegacyPostingRepairResult
        Dim result As New LegacyPostingRepairResult()

        If String.IsNullOrWhiteSpace(connectionString) Then
            result.Message = "سلسلة الاتصال غير متاحة."
            Return result
        End If

        Dim validMovementIds As New List(Of Integer)()
        If movementIds IsNot Nothing Then
            For Each movementId As Integer In movementIds
                If movementId > 0 AndAlso Not validMovementIds.Contains(movementId) Then
                    validMovementIds.Add(movementId)
                End If
            Next
        End If

        If validMovementIds.Count = 0 Then
            result.Success = True
            result.Message = "لا توجد إشعارات محددة للفحص."
            Return result
        End If

        If Not EnsureFinanceMovementSchema(connectionString) Then
            result.Message = "تعذر تجهيز جدول الحركات المالية."
            Return result
        End If

        If Not EnsureSupplierLedgerBookManualReferenceSchema(connectionString) Then
            result.Message = "تعذر تجهيز جداول القيود القديمة."
            Return result
        End If

        Dim notificationRecords As New List(Of FinanceMovementRecord)()
        For Each movementId As Integer In validMovementIds
            ' Each lookup opens its own connection, before the repair transaction below begins.
            Dim movement As FinanceMovementRecord = GetFinanceMovementById(connectionString, movementId)
            If movement Is Nothing Then Continue For

            Dim operationName As String = movement.OperationName.Trim()
            If operationName <> "إضافة" AndAlso operationName <> "خصم" Then Continue For

            notificationRecords.Add(movement)
        Next

        result.ScannedCount = notificationRecords.Count
        If notificationRecords.Count = 0 Then
            result.Success = True
            result.Message = "لا توجد إشعارات بالحركات المحددة."
            Return result
        End If

        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()

            ' Preview mode opens no transaction, so the count queries run with tr Nothing on the
            ' plain connection.
            Dim tr As SqlClient.SqlTransaction = Nothing

            Try
                If Not previewOnly Then
                    tr = cn.BeginTransaction()
                End If

                For Each movement As FinanceMovementRecord In notificationRecords
                    Dim expectedLedgerCount As Integer = 0
                    Dim expectedSupplierLedgerCount As Integer = 0
                    GetExpectedNotificationPostingCounts(movement, expectedLedgerCount, expectedSupplierLedgerCount)

                    Dim ledgerNo As String = GetFinanceMovementLedgerNo(movement.MovementId)
                    Dim actualLedgerCount As Integer = GetLegacyPostingRowCount(cn, tr, True, ledgerNo)
                    Dim actualSupplierLedgerCount As Integer = GetLegacyPostingRowCount(cn, tr, False, ledgerNo)
                    Dim needsRepair As Boolean = actualLedgerCount <> expectedLedgerCount OrElse actualSupplierLedgerCount <> expectedSupplierLedgerCount

                    If Not needsRepair Then Continue For

                    result.NeedsRepairCount += 1
                    If previewOnly Then Continue For

                    DeleteLegacyMovementEntries(cn, tr, ledgerNo)
                    SaveLegacyMovementEntries(cn, tr, CreateSaveRequestFromRecord(movement), ledgerNo)
                    result.RepairedCount += 1
                Next

                ' Commit comes after every movement has been checked and repaired, so any
                ' exception rolls back all repairs of this call together.
                If tr IsNot Nothing Then tr.Commit()

                result.Success = True
                result.Message = If(previewOnly, "تم فحص الإشعارات بنجاح.", "تم إصلاح قيود الإشعارات القديمة بنجاح.")
            Catch ex As Exception
                If tr IsNot Nothing Then tr.Rollback()
                result.Success = False
                result.Message = ex.Message
            End Try
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Same audit and repair for direct movements, meaning any operation other than the two notice
    ''' types. Expected counts come from GetExpectedDirectPostingCounts, which mirrors the naming
    ''' rules of SaveDirectMovementLedgerEntries, and repairs re-post through
    ''' SaveLegacyMovementEntries. ScannedCount is the number of direct movements found,
    ''' NeedsRepairCount those with a count mismatch, and RepairedCount those rebuilt.
    ''' </summary>
    Public Function AuditAndRepairFinanceMovementLegacyEntries(connectionString As String, movementIds As IEnumerable(Of Integer), previewOnly As Boolean) As LegacyPostingRepairResult
        Dim result As New LegacyPostingRepairResult()

        If String.IsNullOrWhiteSpace(connectionString) Then
            result.Message = "سلسلة الاتصال غير متاحة."
            Return result
        End If

        Dim validMovementIds As New List(Of Integer)()
        If movementIds IsNot Nothing Then
            For Each movementId As Integer In movementIds
                If movementId > 0 AndAlso Not validMovementIds.Contains(movementId) Then
                    validMovementIds.Add(movementId)
                End If
            Next
        End If

        If validMovementIds.Count = 0 Then
            result.Success = True
            result.Message = "لا توجد حركات محددة للفحص."
            Return result
        End If

        If Not EnsureFinanceMovementSchema(connectionString) Then
            result.Message = "تعذر تجهيز جدول الحركات المالية."
            Return result
        End If

        If Not EnsureSupplierLedgerBookManualReferenceSchema(connectionString) Then
            result.Message = "تعذر تجهيز جداول القيود القديمة."
            Return result
        End If

        Dim directMovementRecords As New List(Of FinanceMovementRecord)()
        For Each movementId As Integer In validMovementIds
            Dim movement As FinanceMovementRecord = GetFinanceMovementById(connectionString, movementId)
            If movement Is Nothing Then Continue For

            Dim operationName As String = movement.OperationName.Trim()
            If operationName <> "إضافة" AndAlso operationName <> "خصم" Then
                directMovementRecords.Add(movement)
            End If
        Next

        result.ScannedCount = directMovementRecords.Count
        If directMovementRecords.Count = 0 Then
            result.Success = True
            result.Message = "لا توجد حركات مالية مباشرة ضمن المحدد."
            Return result
        End If

        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()

            Dim tr As SqlClient.SqlTransaction = Nothing

            Try
                If Not previewOnly Then
                    tr = cn.BeginTransaction()
                End If

                For Each movement As FinanceMovementRecord In directMovementRecords
                    Dim expectedLedgerCount As Integer = 0
                    Dim expectedSupplierLedgerCount As Integer = 0
                    GetExpectedDirectPostingCounts(movement, expectedLedgerCount, expectedSupplierLedgerCount)

                    Dim ledgerNo As String = GetFinanceMovementLedgerNo(movement.MovementId)
                    Dim actualLedgerCount As Integer = GetLegacyPostingRowCount(cn, tr, True, ledgerNo)
                    Dim actualSupplierLedgerCount As Integer = GetLegacyPostingRowCount(cn, tr, False, ledgerNo)
                    Dim needsRepair As Boolean = actualLedgerCount <> expectedLedgerCount OrElse actualSupplierLedgerCount <> expectedSupplierLedgerCount

                    If Not needsRepair Then Continue For

                    result.NeedsRepairCount += 1
                    If previewOnly Then Continue For

                    DeleteLegacyMovementEntries(cn, tr, ledgerNo)
                    SaveLegacyMovementEntries(cn, tr, CreateSaveRequestFromRecord(movement), ledgerNo)
                    result.RepairedCount += 1
                Next

                If tr IsNot Nothing Then tr.Commit()

                result.Success = True
                result.Message = If(previewOnly, "تم فحص الحركات المالية بنجاح.", "تم إصلاح قيود الحركات المالية القديمة بنجاح.")
            Catch ex As Exception
                If tr IsNot Nothing Then tr.Rollback()
                result.Success = False
                result.Message = ex.Message
            End Try
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Rebuilds a save request from a stored movement so the legacy posting code can run again. The
    ''' creator's user ID becomes UserId. Shift, invoice allocations and BalanceAlreadyChecked are
    ''' not set, because re-posting only writes ledger rows and does not read them.
    ''' </summary>
    Private Function CreateSaveRequestFromRecord(record As FinanceMovementRecord) As FinanceMovementSaveRequest
        Return New FinanceMovementSaveRequest() With {
            .MovementDate = record.MovementDate,
            .OperationName = record.OperationName,
            .FromTypeKey = record.FromTypeKey,
            .FromEntityId = record.FromEntityId,
            .FromEntityCode = record.FromEntityCode,
            .FromEntityName = record.FromEntityName,
            .ToTypeKey = record.ToTypeKey,
            .ToEntityId = record.ToEntityId,
            .ToEntityCode = record.ToEntityCode,
            .ToEntityName = record.ToEntityName,
            .Reason = record.Reason,
            .Amount = record.Amount,
            .Notes = record.Notes,
            .UserId = record.CreatedByUserId
        }
    End Function

    ''' <summary>
    ''' Expected notice rows: 2 LedgerBook rows (target and contra) for customer, supplier, employee
    ''' and account targets, and 0 for OTHER or unknown. Supplier targets add 1 SupplierLedgerBook
    ''' row. The target is the To side for an addition and the From side otherwise.
    ''' </summary>
    Private Sub GetExpectedNotificationPostingCounts(record As FinanceMovementRecord, ByRef expectedLedgerCount As Integer, ByRef expectedSupplierLedgerCount As Integer)
        expectedLedgerCount = 0
        expectedSupplierLedgerCount = 0

        If record Is Nothing Then Return

        Dim targetTypeKey As String = If(record.OperationName.Trim().Equals("إضافة", StringComparison.OrdinalIgnoreCase), NormalizeFinanceMovementType(record.ToTypeKey), NormalizeFinanceMovementType(record.FromTypeKey))
        Select Case targetTypeKey
            Case FinanceMovementTypeCustomer, FinanceMovementTypeSupplier, FinanceMovementTypeEmployee, FinanceMovementTypeSafe, FinanceMovementTypePosPoint, FinanceMovementTypeBank, FinanceMovementTypeEWallet
                expectedLedgerCount = 2
        End Select

        If targetTypeKey = FinanceMovementTypeSupplier Then
            expectedSupplierLedgerCount = 1
        End If
    End Sub

    ''' <summary>
    ''' Expected direct rows, computed with the same names SaveDirectMovementLedgerEntries would
    ''' use. Each side with a non-empty name adds one LedgerBook row, and supplier sides add one
    ''' SupplierLedgerBook row. A named safe-to-supplier pay-out gives 2 and 1; a target of unknown
    ''' type with no name or code gives 1 and 0.
    ''' </summary>
    Private Sub GetExpectedDirectPostingCounts(record As FinanceMovementRecord, ByRef expectedLedgerCount As Integer, ByRef expectedSupplierLedgerCount As Integer)
        expectedLedgerCount = 0
        expectedSupplierLedgerCount = 0

        If record Is Nothing Then Return

        Dim fromType As String = NormalizeFinanceMovementType(record.FromTypeKey)
        Dim toType As String = NormalizeFinanceMovementType(record.ToTypeKey)
        Dim movementName As String = If(record.Reason.Trim() = "", record.OperationName.Trim(), record.Reason.Trim())
        Dim fromName As String = GetLegacyMovementEntryName(record.FromEntityName.Trim(), record.FromEntityCode.Trim(), fromType, movementName)
        Dim toFallback As String = If(toType = FinanceMovementTypeOther, movementName, "")
        Dim toName As String = GetLegacyMovementEntryName(record.ToEntityName.Trim(), record.ToEntityCode.Trim(), toType, toFallback)

        If fromName <> "" Then
            expectedLedgerCount += 1
            If fromType = FinanceMovementTypeSupplier Then
                expectedSupplierLedgerCount += 1
            End If
        End If

        If toName <> "" Then
            expectedLedgerCount += 1
            If toType = FinanceMovementTypeSupplier Then
                expectedSupplierLedgerCount += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts rows in LedgerBook or SupplierLedgerBook for a ledger number, matching the trimmed
    ''' value the same way the delete does. The table name comes from a fixed pair, not from input.
    ''' </summary>
    Private Function GetLegacyPostingRowCount(cn As SqlConnection, tr As SqlTransaction, isLedgerBook As Boolean, ledgerNo As String) As Integer
        Dim tableName As String = If(isLedgerBook, "dbo.LedgerBook", "dbo.SupplierLedgerBook")

        Using cmd As New SqlCommand("SELECT COUNT(*) FROM " & tableName & " WHERE LTRIM(RTRIM(ISNULL(LedgerNo,'')))=@LedgerNo", cn, tr)
            cmd.Parameters.AddWithValue("@LedgerNo", ledgerNo.Trim())
            Return Convert.ToInt32(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Inserts one LedgerBook row inside the caller's transaction. Name, number, label and PartyID
    ''' are cut to 50 characters and Manual_Inv to 150, the widths set by
    ''' EnsureSupplierLedgerBookManualReferenceSchema. Blank text is stored as NULL, and amounts are
    ''' rounded to 2 decimals.
    ''' </summary>
    Private Sub InsertLedgerBookRow(cn As SqlConnection, tr As SqlTransaction, movementDate As DateTime, nameValue As String, ledgerNo As String, labelValue As String, debitValue As Decimal, creditValue As Decimal, partyId As String, manualInv As String)
        Using cmd As New SqlCommand("
INSERT INTO dbo.LedgerBook([Date], [Name], LedgerNo, Label, Debit, Credit, PartyID, Manual_Inv)
VALUES (@Date, @Name, @LedgerNo, @Label, @Debit, @Credit, @PartyID, @ManualInv)", cn, tr)
            cmd.Parameters.AddWithValue("@Date", movementDate)
            cmd.Parameters.AddWithValue("@Name", DbValueOrText(LimitText(nameValue, 50), 50))
            cmd.Parameters.AddWithValue("@LedgerNo", DbValueOrText(LimitText(ledgerNo, 50), 50))
            cmd.Parameters.AddWithValue("@Label", DbValueOrText(LimitText(labelValue, 50), 50))
            cmd.Parameters.AddWithValue("@Debit", Math.Round(debitValue, 2))
            cmd.Parameters.AddWithValue("@Credit", Math.Round(creditValue, 2))
            cmd.Parameters.AddWithValue("@PartyID", DbValueOrText(LimitText(partyId, 50), 50))
            cmd.Parameters.AddWithValue("@ManualInv", DbValueOrText(LimitText(manualInv, 150), 150))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Same columns and limits as InsertLedgerBookRow, for SupplierLedgerBook. Supplier postings
    ''' write one row here in addition to their LedgerBook row, which is what the audit counts
    ''' expect.
    ''' </summary>
    Private Sub InsertSupplierLedgerBookRow(cn As SqlConnection, tr As SqlTransaction, movementDate As DateTime, nameValue As String, ledgerNo As String, labelValue As String, debitValue As Decimal, creditValue As Decimal, partyId As String, manualInv As String)
        Using cmd As New SqlCommand("
INSERT INTO dbo.SupplierLedgerBook([Date], [Name], LedgerNo, Label, Debit, Credit, PartyID, Manual_Inv)
VALUES (@Date, @Name, @LedgerNo, @Label, @Debit, @Credit, @PartyID, @ManualInv)", cn, tr)
            cmd.Parameters.AddWithValue("@Date", movementDate)
            cmd.Parameters.AddWithValue("@Name", DbValueOrText(LimitText(nameValue, 50), 50))
            cmd.Parameters.AddWithValue("@LedgerNo", DbValueOrText(LimitText(ledgerNo, 50), 50))
            cmd.Parameters.AddWithValue("@Label", DbValueOrText(LimitText(labelValue, 50), 50))
            cmd.Parameters.AddWithValue("@Debit", Math.Round(debitValue, 2))
            cmd.Parameters.AddWithValue("@Credit", Math.Round(creditValue, 2))
            cmd.Parameters.AddWithValue("@PartyID", DbValueOrText(LimitText(partyId, 50), 50))
            cmd.Parameters.AddWithValue("@ManualInv", DbValueOrText(LimitText(manualInv, 150), 150))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function GetFinanceMovementReportTable(connectionString As String, dateFrom As DateTime, dateTo As DateTime, reportMode As FinanceMovementReportMode, Optional cashPointId As Integer = 0) As DataTable
        Dim result As DataTable = CreateFinanceMovementReportTable()
        If String.IsNullOrWhiteSpace(connectionString) Then Return result

        ' Needed because the indirect query reads PaymentMode, FinanceAccountType and
        ' FinanceAccountID on SalesReturn and PurchaseReturn.
        EnsureFinanceMovementSchema(connectionString)
        EnsureReturnSettlementSchema(connectionString)

        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()

            Dim includeIndirect As Boolean = reportMode <> FinanceMovementReportMode.DirectOnly
            Dim includeDirect As Boolean = reportMode <> FinanceMovementReportMode.IndirectOnly

            If includeIndirect Then
                ' Each union branch maps one source to the report columns with a fixed operation
                ' and reason. The sources are cash sales, sales returns, cash purchases, purchase
                ' returns, cash receipts, cash payments, vouchers and Payment_3 entries. Every
                ' branch inner-joins PosShift, so rows without a shift are left out, and
                ' @CashPointID of 0 or less means all points. Returns count only when paid in cash
                ' with no account type, or with the shift's own POS point. Cash sales sum all
                ' payment rows per invoice, and ByEmployeeID joins the grouping only when
                ' ColumnExistsForDisplay reports it.
                Using cmd As New SqlClient.SqlCommand("
SELECT MovementDate,
       OperationName,
       Reason,
       FromName,
       ToName,
       Amount,
       UserName,
       Notes
FROM
(
    SELECT CAST(ii.InvoiceDate AS DATETIME) AS MovementDate,
           N'توريد' AS OperationName,
           N'فاتورة بيع نقدي' AS Reason,
           LTRIM(RTRIM(ISNULL(c.Name, N'عميل نقدي'))) AS FromName,
           LTRIM(RTRIM(ISNULL(ps.CashPointName, N''))) AS ToName,
           SUM(ISNULL(ip.TotalPaid,0)) AS Amount,
           " & AccountingJournalHelper.DisplayEmployeeSql(cn, Nothing, "InvoiceInfo", "ii", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(ii.EmployeeSerial, N'')))") & " AS UserName,
           LTRIM(RTRIM(ISNULL(ii.InvoiceNo, N''))) AS Notes
    FROM dbo.InvoiceInfo ii
    INNER JOIN dbo.Invoice_Payment ip ON ip.InvoiceID = ii.Inv_ID
    INNER JOIN dbo.PosShift ps ON ps.ShiftID = ii.ShiftID
    LEFT JOIN dbo.Customer c ON c.ID = ii.CustomerID
    WHERE ii.InvoiceDate >= @DateFrom
      AND ii.InvoiceDate <= @DateTo
      AND (@CashPointID <= 0 OR ISNULL(ps.CashPointID,0) = @CashPointID)
      AND LTRIM(RTRIM(ISNULL(ip.PaymentMode, N''))) IN (N'نقدا', N'نقدي', N'نقدى')
    GROUP BY ii.InvoiceDate, c.Name, ps.CashPointName, ii.EmployeeSerial, ii.InvoiceNo" & If(AccountingJournalHelper.ColumnExistsForDisplay(cn, "InvoiceInfo", "ByEmployeeID"), ", ii.ByEmployeeID", "") & "

    UNION ALL

    SELECT CAST(sr.[Date] AS DATETIME) AS MovementDate,
           N'صرف' AS OperationName,
           N'مرتجع بيع' AS Reason,
           LTRIM(RTRIM(ISNULL(ps.CashPointName, N''))) AS FromName,
           LTRIM(RTRIM(ISNULL(c.Name, N''))) AS ToName,
           ISNULL(sr.GrandTotal,0) AS Amount,
           " & AccountingJournalHelper.DisplayEmployeeSql(cn, Nothing, "SalesReturn", "sr", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(sr.EmployeeSerial, N'')))") & " AS UserName,
           LTRIM(RTRIM(ISNULL(sr.SRNo, N''))) AS Notes
    FROM dbo.SalesReturn sr
    INNER JOIN dbo.PosShift ps ON ps.ShiftID = sr.ShiftID
    LEFT JOIN dbo.InvoiceInfo ii ON ii.Inv_ID = sr.SalesID
    LEFT JOIN dbo.Customer c ON c.ID = ii.CustomerID
    WHERE sr.[Date] >= @DateFrom
      AND sr.[Date] <= @DateTo
      AND (@CashPointID <= 0 OR ISNULL(ps.CashPointID,0) = @CashPointID)
      AND LTRIM(RTRIM(ISNULL(sr.PaymentMode, N''))) IN (N'', N'نقدي', N'نقدى', N'نقدا')
      AND (
            ISNULL(sr.FinanceAccountType, -1) = -1
            OR (
                ISNULL(sr.FinanceAccountType, -1) = " & CInt(FinanceAccountType.PosPoint).ToString() & "
                AND ISNULL(sr.FinanceAccountID, 0) = ISNULL(ps.CashPointID,0)
            )
          )

    UNION ALL

    SELECT CAST(st.[Date] AS DATETIME) AS MovementDate,
           N'صرف' AS OperationName,
           N'فاتورة شراء نقدي' AS Reason,
           LTRIM(RTRIM(ISNULL(ps.CashPointName, N''))) AS FromName,
           LTRIM(RTRIM(ISNULL(sup.Name, N''))) AS ToName,
           ISNULL(st.TotalPayment,0) AS Amount,
           " & AccountingJournalHelper.DisplayEmployeeSql(cn, Nothing, "Stock", "st", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(st.EmployeeSerial, N'')))") & " AS UserName,
           LTRIM(RTRIM(ISNULL(st.InvoiceNo, N''))) AS Notes
    FROM dbo.Stock st
    INNER JOIN dbo.PosShift ps ON ps.ShiftID = st.ShiftID
    LEFT JOIN dbo.Supplier sup ON sup.ID = st.SupplierID
    WHERE st.[Date] >= @DateFrom
      AND st.[Date] <= @DateTo
      AND (@CashPointID <= 0 OR ISNULL(ps.CashPointID,0) = @CashPointID)
      AND ISNULL(st.IsDeleted,0)=0
      AND ISNULL(st.IsSuspended,0)=0
      AND LTRIM(RTRIM(ISNULL(st.PurchaseType, N''))) = N'كاش'

    UNION ALL

    SELECT CAST(pr.[Date] AS DATETIME) AS MovementDate,
           N'توريد' AS OperationName,
           N'مرتجع شراء' AS Reason,
           LTRIM(RTRIM(ISNULL(sup.Name, N''))) AS FromName,
           LTRIM(RTRIM(ISNULL(ps.CashPointName, N''))) AS ToName,
           ISNULL(pr.GrandTotal,0) AS Amount,
           " & AccountingJournalHelper.DisplayEmployeeSql(cn, Nothing, "PurchaseReturn", "pr", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(pr.EmployeeSerial, N'')))") & " AS UserName,
           LTRIM(RTRIM(ISNULL(pr.PRNo, N''))) AS Notes
    FROM dbo.PurchaseReturn pr
    INNER JOIN dbo.PosShift ps ON ps.ShiftID = pr.ShiftID
    LEFT JOIN dbo.Stock st ON st.ST_ID = pr.PurchaseID
    LEFT JOIN dbo.Supplier sup ON sup.ID = st.SupplierID
    WHERE pr.[Date] >= @DateFrom
      AND pr.[Date] <= @DateTo
      AND (@CashPointID <= 0 OR ISNULL(ps.CashPointID,0) = @CashPointID)
      AND LTRIM(RTRIM(ISNULL(pr.PaymentMode, N''))) IN (N'', N'نقدي', N'نقدى', N'نقدا')
      AND (
            ISNULL(pr.FinanceAccountType, -1) = -1
            OR (
                ISNULL(pr.FinanceAccountType, -1) = " & CInt(FinanceAccountType.PosPoint).ToString() & "
                AND ISNULL(pr.FinanceAccountID, 0) = ISNULL(ps.CashPointID,0)
            )
          )

    UNION ALL

    SELECT CAST(p2.[Date] AS DATETIME) AS MovementDate,
           N'توريد' AS OperationName,
           N'سند قبض نقدي' AS Reason,
           LTRIM(RTRIM(ISNULL(c.Name, N''))) AS FromName,
           LTRIM(RTRIM(ISNULL(ps.CashPointName, N''))) AS ToName,
           ISNULL(p2.Amount,0) AS Amount,
           " & AccountingJournalHelper.DisplayEmployeeSql(cn, Nothing, "Payment_2", "p2", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(p2.EmployeeSerial, N'')))") & " AS UserName,
           LTRIM(RTRIM(ISNULL(p2.TransactionID, N''))) AS Notes
    FROM dbo.Payment_2 p2
    INNER JOIN dbo.PosShift ps ON ps.ShiftID = p2.ShiftID
    LEFT JOIN dbo.Customer c ON c.ID = p2.CustomerID
    WHERE p2.[Date] >= @DateFrom
      AND p2.[Date] <= @DateTo
      AND (@CashPointID <= 0 OR ISNULL(ps.CashPointID,0) = @CashPointID)
      AND LTRIM(RTRIM(ISNULL(p2.PaymentMode, N''))) = N'نقدا'

    UNION ALL

    SELECT CAST(p.[Date] AS DATETIME) AS MovementDate,
           N'صرف' AS OperationName,
           N'سند دفع نقدي' AS Reason,
           LTRIM(RTRIM(ISNULL(ps.CashPointName, N''))) AS FromName,
           LTRIM(RTRIM(ISNULL(sup.Name, N''))) AS ToName,
           ISNULL(p.Amount,0) AS Amount,
           " & AccountingJournalHelper.DisplayEmployeeSql(cn, Nothing, "Payment", "p", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(p.EmployeeSerial, N'')))") & " AS UserName,
           LTRIM(RTRIM(ISNULL(p.TransactionID, N''))) AS Notes
    FROM dbo.Payment p
    INNER JOIN dbo.PosShift ps ON ps.ShiftID = p.ShiftID
    LEFT JOIN dbo.Supplier sup ON sup.ID = p.SupplierID
    WHERE p.[Date] >= @DateFrom
      AND p.[Date] <= @DateTo
      AND (@CashPointID <= 0 OR ISNULL(ps.CashPointID,0) = @CashPointID)
      AND LTRIM(RTRIM(ISNULL(p.PaymentMode, N''))) = N'نقدا'

    UNION ALL

    SELECT CAST(v.[Date] AS DATETIME) AS MovementDate,
           N'صرف' AS OperationName,
           N'سند صرف' AS Reason,
           LTRIM(RTRIM(ISNULL(ps.CashPointName, N''))) AS FromName,
           LTRIM(RTRIM(ISNULL(v.Name, N''))) AS ToName,
           ISNULL(v.GrandTotal,0) AS Amount,
           " & AccountingJournalHelper.DisplayEmployeeSql(cn, Nothing, "Voucher", "v", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(v.EmployeeSerial, N'')))") & " AS UserName,
           LTRIM(RTRIM(ISNULL(v.VoucherNo, N''))) AS Notes
    FROM dbo.Voucher v
    INNER JOIN dbo.PosShift ps ON ps.ShiftID = v.ShiftID
    WHERE v.[Date] >= @DateFrom
      AND v.[Date] <= @DateTo
      AND (@CashPointID <= 0 OR ISNULL(ps.CashPointID,0) = @CashPointID)

    UNION ALL

    SELECT CAST(p3.[Date] AS DATETIME) AS MovementDate,
           N'صرف' AS OperationName,
           N'إشعار خصم' AS Reason,
           LTRIM(RTRIM(ISNULL(ps.CashPointName, N''))) AS FromName,
           LTRIM(RTRIM(ISNULL(c.Name, N''))) AS ToName,
           ISNULL(p3.Amount,0) AS Amount,
           " & AccountingJournalHelper.DisplayEmployeeSql(cn, Nothing, "Payment_3", "p3", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(p3.EmployeeSerial, N'')))") & " AS UserName,
           LTRIM(RTRIM(ISNULL(p3.TransactionID, N''))) AS Notes
    FROM dbo.Payment_3 p3
    INNER JOIN dbo.PosShift ps ON ps.ShiftID = p3.ShiftID
    LEFT JOIN dbo.Customer c ON c.ID = p3.CustomerID
    WHERE p3.[Date] >= @DateFrom
      AND p3.[Date] <= @DateTo
      AND (@CashPointID <= 0 OR ISNULL(ps.CashPointID,0) = @CashPointID)
) AS Movements
ORDER BY MovementDate DESC, Notes DESC", cn)
                    cmd.Parameters.AddWithValue("@DateFrom", dateFrom)
                    cmd.Parameters.AddWithValue("@DateTo", dateTo)
                    cmd.Parameters.AddWithValue("@CashPointID", cashPointId)

                    ' Fill appends into the predefined table, matching columns by name; indirect
                    ' rows leave MovementID, the type keys and the entity IDs as DBNull.
                    Using da As New SqlClient.SqlDataAdapter(cmd)
                        da.Fill(result)
                    End Using
                End Using
            End If

            If includeDirect Then
                ' Direct rows also carry type keys and entity IDs. With a cash point set, a
                ' movement is included when either side is that POS point, comparing the key after
                ' trimming and upper-casing.
                Using cmd As New SqlClient.SqlCommand("
SELECT MovementID,
       MovementDate,
       ISNULL(OperationName,'') AS OperationName,
       ISNULL(Reason,'') AS Reason,
       ISNULL(FromEntityName,'') AS FromName,
       ISNULL(ToEntityName,'') AS ToName,
       ISNULL(Amount,0) AS Amount,
       " & AccountingJournalHelper.DisplayEmployeeSql(cn, Nothing, "FinanceMovement", "", "ByEmployeeID", "ISNULL(CreatedByUserName,'')") & " AS UserName,
       ISNULL(Notes,'') AS Notes,
       UPPER(LTRIM(RTRIM(ISNULL(FromTypeKey,'')))) AS FromTypeKey,
       UPPER(LTRIM(RTRIM(ISNULL(ToTypeKey,'')))) AS ToTypeKey,
       ISNULL(FromEntityID,0) AS FromEntityID,
       ISNULL(ToEntityID,0) AS ToEntityID
FROM dbo.FinanceMovement
WHERE MovementDate >= @DateFrom
  AND MovementDate <= @DateTo
  AND (
        @CashPointID <= 0
        OR (
            UPPER(LTRIM(RTRIM(ISNULL(FromTypeKey,''))))='POS_POINT'
            AND ISNULL(FromEntityID,0)=@CashPointID
           )
        OR (
            UPPER(LTRIM(RTRIM(ISNULL(ToTypeKey,''))))='POS_POINT'
            AND ISNULL(ToEntityID,0)=@CashPointID
           )
      )
ORDER BY MovementDate DESC, MovementID DESC", cn)
                    cmd.Parameters.AddWithValue("@DateFrom", dateFrom)
                    cmd.Parameters.AddWithValue("@DateTo", dateTo)
                    cmd.Parameters.AddWithValue("@CashPointID", cashPointId)

                    Using da As New SqlClient.SqlDataAdapter(cmd)
                        da.Fill(result)
                    End Using
                End Using
            End If
        End Using


        ' The two sources are filled one after the other, so this final sort is what interleaves
        ' them by date.
        Return SortFinanceMovementReportTable(result)
    End Function

    ''' <summary>
    ''' Fixed report shape shared by both queries and the sort; query columns fill it by matching
    ''' these names.
    ''' </summary>
    Private Function CreateFinanceMovementReportTable() As DataTable
        Dim result As New DataTable()
        result.Columns.Add("MovementID", GetType(Integer))
        result.Columns.Add("MovementDate", GetType(DateTime))
        result.Columns.Add("OperationName", GetType(String))
        result.Columns.Add("Reason", GetType(String))
        result.Columns.Add("FromName", GetType(String))
        result.Columns.Add("ToName", GetType(String))
        result.Columns.Add("Amount", GetType(Decimal))
        result.Columns.Add("UserName", GetType(String))
        result.Columns.Add("Notes", GetType(String))
        result.Columns.Add("FromTypeKey", GetType(String))
        result.Columns.Add("ToTypeKey", GetType(String))
        result.Columns.Add("FromEntityID", GetType(Integer))
        result.Columns.Add("ToEntityID", GetType(Integer))
        Return result
    End Function

    ''' <summary>
    ''' Tables of 0 or 1 rows come back unchanged. Others are copied through a DataView sorted by
    ''' date, then MovementID, then Notes, all descending.
    ''' </summary>
    Private Function SortFinanceMovementReportTable(source As DataTable) As DataTable
        If source Is Nothing OrElse source.Rows.Count <= 1 Then Return source

        Dim view As New DataView(source)
        view.Sort = "MovementDate DESC, MovementID DESC, Notes DESC"
        Return view.ToTable()
    End Function

    ''' <summary>
    ''' Lists addition and deduction notices for whole days: MovementDate from dateFrom at midnight
    ''' up to, but not including, midnight after dateTo. dateFrom on the 1st and dateTo on the 3rd
    ''' cover the 1st through the 3rd. As in posting, the target is the To side for an addition and
    ''' the From side for a deduction. Each row adds the type's display label, and NULLs become 0,
    ''' empty strings or DateTime.MinValue.
    ''' </summary>
    Public Function GetAccountNotificationReportTable(connectionString As String, dateFrom As DateTime, dateTo As DateTime) As DataTable
        Dim result As New DataTable()
        result.Columns.Add("MovementID", GetType(Integer))
        result.Columns.Add("MovementDate", GetType(DateTime))
        result.Columns.Add("CreatedAt", GetType(DateTime))
        result.Columns.Add("OperationName", GetType(String))
        result.Columns.Add("TargetTypeKey", GetType(String))
        result.Columns.Add("TargetTypeName", GetType(String))
        result.Columns.Add("EntityID", GetType(Integer))
        result.Columns.Add("EntityCode", GetType(String))
        result.Columns.Add("EntityName", GetType(String))
        result.Columns.Add("Reason", GetType(String))
        result.Columns.Add("Amount", GetType(Decimal))
        result.Columns.Add("UserName", GetType(String))
        result.Columns.Add("Notes", GetType(String))

        If String.IsNullOrWhiteSpace(connectionString) Then Return result

        EnsureFinanceMovementSchema(connectionString)

        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()

            Using cmd As New SqlClient.SqlCommand("
SELECT
    MovementID,
    ISNULL(MovementDate, CreatedAt) AS MovementDate,
    ISNULL(CreatedAt, MovementDate) AS CreatedAt,
    LTRIM(RTRIM(ISNULL(OperationName, N''))) AS OperationName,
    CASE
        WHEN LTRIM(RTRIM(ISNULL(OperationName, N''))) = N'إضافة' THEN UPPER(LTRIM(RTRIM(ISNULL(ToTypeKey, N''))))
        ELSE UPPER(LTRIM(RTRIM(ISNULL(FromTypeKey, N''))))
    END AS TargetTypeKey,
    CASE
        WHEN LTRIM(RTRIM(ISNULL(OperationName, N''))) = N'إضافة' THEN ISNULL(ToEntityID, 0)
        ELSE ISNULL(FromEntityID, 0)
    END AS EntityID,
    CASE
        WHEN LTRIM(RTRIM(ISNULL(OperationName, N''))) = N'إضافة' THEN LTRIM(RTRIM(ISNULL(ToEntityCode, N'')))
        ELSE LTRIM(RTRIM(ISNULL(FromEntityCode, N'')))
    END AS EntityCode,
    CASE
        WHEN LTRIM(RTRIM(ISNULL(OperationName, N''))) = N'إضافة' THEN LTRIM(RTRIM(ISNULL(ToEntityName, N'')))
        ELSE LTRIM(RTRIM(ISNULL(FromEntityName, N'')))
    END AS EntityName,
    LTRIM(RTRIM(ISNULL(Reason, N''))) AS Reason,
    CAST(ISNULL(Amount, 0) AS DECIMAL(18,4)) AS Amount,
    " & AccountingJournalHelper.DisplayEmployeeSql(cn, Nothing, "FinanceMovement", "", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(CreatedByUserName, N'')))") & " AS UserName,
    LTRIM(RTRIM(ISNULL(Notes, N''))) AS Notes
FROM dbo.FinanceMovement
WHERE MovementDate >= @DateFrom
  AND MovementDate < DATEADD(DAY, 1, @DateTo)
  AND LTRIM(RTRIM(ISNULL(OperationName, N''))) IN (N'إضافة', N'خصم')
ORDER BY CreatedAt DESC, MovementID DESC", cn)
                cmd.Parameters.AddWithValue("@DateFrom", dateFrom.Date)
                cmd.Parameters.AddWithValue("@DateTo", dateTo.Date)

                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While reader.Read()
                        Dim row As DataRow = result.NewRow()
                        row("MovementID") = If(reader.IsDBNull(0), 0, Convert.ToInt32(reader.GetValue(0)))
                        row("MovementDate") = If(reader.IsDBNull(1), DateTime.MinValue, Convert.ToDateTime(reader.GetValue(1)))
                        ' CreatedAt falls back to the movement date when NULL, and to
                        ' DateTime.MinValue when both are missing.
                        row("CreatedAt") = If(reader.IsDBNull(2), If(reader.IsDBNull(1), DateTime.MinValue, Convert.ToDateTime(reader.GetValue(1))), Convert.ToDateTime(reader.GetValue(2)))
                        row("OperationName") = If(reader.IsDBNull(3), "", reader.GetString(3).Trim())
                        Dim targetTypeKey As String = If(reader.IsDBNull(4), "", reader.GetString(4).Trim())
                        row("TargetTypeKey") = targetTypeKey
                        row("TargetTypeName") = GetFinanceMovementTypeDisplayName(targetTypeKey)
                        row("EntityID") = If(reader.IsDBNull(5), 0, Convert.ToInt32(reader.GetValue(5)))
                        row("EntityCode") = If(reader.IsDBNull(6), "", reader.GetString(6).Trim())
                        row("EntityName") = If(reader.IsDBNull(7), "", reader.GetString(7).Trim())
                        row("Reason") = If(reader.IsDBNull(8), "", reader.GetString(8).Trim())
                        row("Amount") = If(reader.IsDBNull(9), 0D, ConvertToDecimal(reader.GetValue(9)))
                        row("UserName") = If(reader.IsDBNull(10), "", reader.GetString(10).Trim())
                        row("Notes") = If(reader.IsDBNull(11), "", reader.GetString(11).Trim())
                        result.Rows.Add(row)
                    Loop
                End Using
            End Using
        End Using

        Return result
    End Function
End Module

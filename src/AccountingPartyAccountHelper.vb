''' <summary>صف حساب واحد لكل مورد أو عميل أو بند مصروف، من غير ما تتكرر
''' الحسابات في الشجرة.</summary>
Public Module AccountingPartyAccountHelper

    ''' <summary>
    ''' The three party-type strings are stored in AccountingPartyAccount.PartyType and also begin
    ''' the start-draft keys, such as "SUPPLIER:37". The private helpers below map them with Select
    ''' Case. An unknown type makes PartyRole and PartyTable throw, while PartyCaption falls back to
    ''' a generic word.
    ''' </summary>
    Public Const PartySupplier As String = "SUPPLIER"
    Public Const PartyCustomer As String = "CUSTOMER"
    Public Const PartyExpense As String = "EXPENSE"
    ''' <summary>رقم بند المصروف اللي مالوش تصنيف.</summary>
    Public Const UnclassifiedExpenseId As Integer = 0
    ''' <summary>
    ''' CreatePartyAccount uses this fixed name as the account name for expense ID 0, because it
    ''' never looks up an OperatingExpense row for that ID.
    ''' </summary>
    Private Const UnclassifiedExpenseName As String = "مصروفات غير مصنفة"
    ''' <summary>طريقة دفع «الاجل» في العملاء: هي اللي بتتقيد آجل.</summary>
    Private Const CustomerPaymentMethodCredit As Integer = 4
    ''' <summary>مفاتيح أدوار الأطراف في ربط حسابات المبيعات.</summary>
    Friend ReadOnly PartyRoleKeys As String() = {"SUPPLIERS", "CUSTOMERS", PartyExpense}
    ''' <summary>نفس المفاتيح كنص SQL جاهز للاستخدام في IN(...).</summary>
    Friend Const PartyRoleKeysSql As String = "'SUPPLIERS','CUSTOMERS','EXPENSE'"

    ''' <summary>
    ''' Maps a party type to its RoleKey in AccountingSalesMap. Suppliers and customers use plural
    ''' keys, and expense reuses its own type string, which matches the entries of PartyRoleKeys and
    ''' PartyRoleKeysSql.
    ''' </summary>
    Private Function PartyRole(ByVal partyType As String) As String
        Select Case partyType
            Case PartySupplier : Return "SUPPLIERS"
            Case PartyCustomer : Return "CUSTOMERS"
            Case PartyExpense : Return PartyExpense
        End Select
        ' Reached for any value outside the three constants, including Nothing, so callers fail
        ' before any SQL is built from an unknown type.
        Throw New ArgumentException("نوع طرف غير معروف: " & partyType)
    End Function

    ''' <summary>
    ''' The table name is concatenated into SQL text, not passed as a parameter. Only these three
    ''' fixed names can come out of this function.
    ''' </summary>
    Private Function PartyTable(ByVal partyType As String) As String
        Select Case partyType
            Case PartySupplier : Return "Supplier"
            Case PartyCustomer : Return "Customer"
            Case PartyExpense : Return "OperatingExpense"
        End Select
        Throw New ArgumentException("نوع طرف غير معروف: " & partyType)
    End Function

    Private Function PartyKeyColumn(ByVal partyType As String) As String
        ' Expenses key on ExpenseID and name on ExpenseName, while suppliers and customers share
        ' ID and Name. Any type other than expense gets the supplier/customer columns.
        Return If(partyType = PartyExpense, "ExpenseID", "ID")
    End Function

    Private Function PartyNameColumn(ByVal partyType As String) As String
        Return If(partyType = PartyExpense, "ExpenseName", "Name")
    End Function

    ''' <summary>استعلام اسم الطرف؛ لو عمود الاسم مش موجود بيرجع اسم فاضي.</summary>
    Private Function PartyNameSql(ByVal partyType As String) As String
        Dim tableName As String = PartyTable(partyType)
        Dim keyColumn As String = PartyKeyColumn(partyType)
        Dim nameColumn As String = PartyNameColumn(partyType)
        ' When the name column is missing, the first branch still returns one empty-name row for
        ' an existing party. CreatePartyAccount can then tell a missing party (no row, so Nothing)
        ' from a nameless one (empty string). The second branch runs through sp_executesql so the
        ' batch compiles even without the column. Its quotes are doubled because the inner
        ' statement is itself a literal. Names are trimmed and cut to 150 characters.
        Return "IF COL_LENGTH('dbo." & tableName & "','" & nameColumn & "') IS NULL" & vbCrLf &
               "    SELECT N'' FROM dbo." & tableName & " WHERE " & keyColumn & "=@pa_id" & vbCrLf &
               "ELSE EXEC sp_executesql N'SELECT LEFT(LTRIM(RTRIM(ISNULL(" & nameColumn & ",N'''')))" &
               ",150) FROM dbo." & tableName & " WHERE " & keyColumn & "=@pa_id'" &
               ",N'@pa_id int',@pa_id=@pa_id"
    End Function

    ''' <summary>
    ''' This caption appears in error messages and fallback account names. Unknown types get the
    ''' generic word instead of an exception.
    ''' </summary>
    Private Function PartyCaption(ByVal partyType As String) As String
        Select Case partyType
            Case PartySupplier : Return "المورد"
            Case PartyCustomer : Return "العميل"
            Case PartyExpense : Return "بند المصروف"
        End Select
        Return "الطرف"
    End Function

    ''' <summary>أصغر رقم لبند مصروف بالاسم ده، أو البند غير المصنف لو مش موجود.</summary>
    Friend Function ExpenseIdByName(ByVal cmd As SqlClient.SqlCommand, ByVal name As String) As Integer
        ' Nothing and blank names both map to unclassified expense ID 0 without a query.
        name = If(name, "").Trim()
        If name = "" Then Return UnclassifiedExpenseId
        SetParam(cmd, "@pa_lookup", name)
        ' If OperatingExpense does not exist, the batch returns a typed NULL. MIN picks the
        ' smallest ExpenseID when several rows share the same trimmed name, so duplicates resolve
        ' the same way on every call.
        cmd.CommandText = "IF OBJECT_ID('dbo.OperatingExpense','U') IS NULL" & vbCrLf &
                          "SELECT CAST(NULL AS int)" & vbCrLf &
                          "ELSE SELECT MIN(ExpenseID) FROM dbo.OperatingExpense" & vbCrLf &
                          "WHERE LTRIM(RTRIM(ExpenseName))=@pa_lookup"
        Dim value As Object = cmd.ExecuteScalar()
        ' MIN over no matching rows yields NULL, so an unknown name also gives 0, the unclassified
        ' expense.
        Return If(value Is Nothing OrElse IsDBNull(value), UnclassifiedExpenseId, CInt(value))
    End Function

    ''' <summary>أصغر رقم لمورد أو عميل بالكود ده، أو صفر لو مش موجود.</summary>
    Friend Function PartyIdByCode(ByVal cmd As SqlClient.SqlCommand, ByVal partyType As String,
                                  ByVal code As String) As Integer
        code = If(code, "").Trim()
        ' A blank code returns 0 without a query, the same value as "not found" below.
        If code = "" Then Return UnclassifiedExpenseId
        SetParam(cmd, "@pa_lookup", code)
        ' Suppliers match on SupplierID and every other type on CustomerID. Both sides are
        ' trimmed, so a stored " C12 " matches the argument "C12".
        Dim codeColumn As String = If(partyType = PartySupplier, "SupplierID", "CustomerID")
        cmd.CommandText = "SELECT MIN(ID) FROM dbo." & PartyTable(partyType) &
                          " WHERE LTRIM(RTRIM(" & codeColumn & "))=@pa_lookup"
        Dim value As Object = cmd.ExecuteScalar()
        ' No match gives 0, which ValidPartyId rejects for suppliers and customers.
        Return If(value Is Nothing OrElse IsDBNull(value), UnclassifiedExpenseId, CInt(value))
    End Function

    ''' <summary>حساب الطرف الموجود بدون أي Side effect.</summary>
    Friend Function ExistingPartyAccount(ByVal cmd As SqlClient.SqlCommand, ByVal partyType As String,
                                         ByVal partyId As Integer) As Integer
        ' IDs below 1 are rejected before any query, except expense ID 0. The function returns 0
        ' instead of throwing.
        If Not ValidPartyId(partyType, partyId) Then Return 0
        ' This existence check lets the function run on databases where the mapping table was
        ' never created, returning 0 without creating anything.
        cmd.CommandText = "SELECT OBJECT_ID('dbo.AccountingPartyAccount','U')"
        If IsDBNull(cmd.ExecuteScalar()) Then Return 0
        SetParam(cmd, "@pa_type", partyType)
        SetParam(cmd, "@pa_id", partyId)
        ' The join with IsGroup=0 treats a mapping that points at a group account as no account at
        ' all. PartyAccount would then go on to create a new detail account for the party.
        cmd.CommandText =
            "SELECT p.AccountID FROM dbo.AccountingPartyAccount p" & vbCrLf &
            "JOIN dbo.AccountingAccount a ON a.AccountID=p.AccountID" & vbCrLf &
            "WHERE p.PartyType=@pa_type AND p.PartyID=@pa_id AND a.IsGroup=0"
        Dim value As Object = cmd.ExecuteScalar()
        ' No matching row makes ExecuteScalar return Nothing, which becomes 0. The caller treats 0
        ' as "no account yet".
        Return If(value Is Nothing, 0, CInt(value))
    End Function

    ''' <summary>تأكد إن جدول الربط موجود قبل أول مطابقة أو إضافة طرف.</summary>
    Public Sub EnsurePartyAccountSchema(ByVal cs As String)
        ' Each CREATE sits in TRY/CATCH. If another connection creates the same table first, the
        ' failing CREATE is swallowed because the table now exists, and any other failure is
        ' rethrown. PRIMARY KEY(PartyType,PartyID) allows one mapping per party, and UNIQUE
        ' AccountID stops two parties sharing one account. The alias table keeps one row per
        ' RoleKey, holding the pre-conversion account, its new group and an optional transfer
        ' journal.
        AccountingJournalHelper.ReadAccountingTable(cs,
            "IF OBJECT_ID('dbo.AccountingPartyAccount','U') IS NULL" & vbCrLf &
            "BEGIN TRY" & vbCrLf &
            "    CREATE TABLE dbo.AccountingPartyAccount(" & vbCrLf &
            "        PartyType varchar(20) NOT NULL," & vbCrLf &
            "        PartyID int NOT NULL," & vbCrLf &
            "        AccountID int NOT NULL UNIQUE REFERENCES dbo.AccountingAccount(AccountID)," & vbCrLf &
            "        CreatedAt datetime NOT NULL DEFAULT(GETDATE())," & vbCrLf &
            "        PRIMARY KEY(PartyType,PartyID)" & vbCrLf &
            "    );" & vbCrLf &
            "END TRY" & vbCrLf &
            "BEGIN CATCH" & vbCrLf &
            "    IF OBJECT_ID('dbo.AccountingPartyAccount','U') IS NULL THROW;" & vbCrLf &
            "END CATCH" & vbCrLf &
            "IF OBJECT_ID('dbo.AccountingPartyRoleAlias','U') IS NULL" & vbCrLf &
            "BEGIN TRY" & vbCrLf &
            "    CREATE TABLE dbo.AccountingPartyRoleAlias(" & vbCrLf &
            "        RoleKey varchar(20) NOT NULL PRIMARY KEY," & vbCrLf &
            "        OriginalAccountID int NOT NULL REFERENCES dbo.AccountingAccount(AccountID)," & vbCrLf &
            "        GroupAccountID int NOT NULL REFERENCES dbo.AccountingAccount(AccountID)," & vbCrLf &
            "        JournalID int NULL REFERENCES dbo.AccountingJournal(JournalID)," & vbCrLf &
            "        ConvertedBy nvarchar(150) NOT NULL," & vbCrLf &
            "        ConvertedAt datetime NOT NULL DEFAULT(GETDATE())" & vbCrLf &
            "    );" & vbCrLf &
            "END TRY" & vbCrLf &
            "BEGIN CATCH" & vbCrLf &
            "    IF OBJECT_ID('dbo.AccountingPartyRoleAlias','U') IS NULL THROW;" & vbCrLf &
            "END CATCH")
    End Sub

    ''' <summary>الأدوار اللي اتحولت بترجع في الربط لحسابها الأصلي.</summary>
    Friend Sub ApplyRoleAliases(ByVal cmd As SqlClient.SqlCommand, ByVal maps As DataTable)
        ' No alias table means no role has been converted, so maps is left untouched.
        cmd.CommandText = "SELECT OBJECT_ID('dbo.AccountingPartyRoleAlias','U')"
        If IsDBNull(cmd.ExecuteScalar()) Then Return
        cmd.CommandText = "SELECT RoleKey,OriginalAccountID FROM dbo.AccountingPartyRoleAlias"
        Dim aliases As DataTable = AccountingAutomationHelper.AutoRead(cmd, cmd.CommandText)
        ' For every converted role, each maps row with that RoleKey gets its AccountID replaced by
        ' the original account. maps must therefore have RoleKey and AccountID columns. Single
        ' quotes in a key are doubled so the DataTable filter expression stays valid.
        For Each aliasRow As DataRow In aliases.Rows
            For Each mapRow As DataRow In maps.Select("RoleKey='" &
                    CStr(aliasRow("RoleKey")).Replace("'", "''") & "'")
                mapRow("AccountID") = aliasRow("OriginalAccountID")
            Next
        Next
    End Sub

    ''' <summary>لما الدور يتحول، القديم بيبقى حساب تاريخي مش دور واقعي ينزل له قيد جديد.</summary>
    Friend Function IsConvertedRoleAccount(ByVal cmd As SqlClient.SqlCommand, ByVal accountId As Integer) As Boolean
        cmd.CommandText = "SELECT OBJECT_ID('dbo.AccountingPartyRoleAlias','U')"
        ' Without the alias table no account can be a converted original, so the answer is False
        ' without a second query.
        If IsDBNull(cmd.ExecuteScalar()) Then Return False
        SetParam(cmd, "@pa_account", accountId)
        ' True when the account is the OriginalAccountID of any alias row, which is the account
        ' ConvertPartyRole renamed to the -00 code and moved under the new group.
        cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingPartyRoleAlias WHERE OriginalAccountID=@pa_account"
        Return CInt(cmd.ExecuteScalar()) > 0
    End Function

    Private Function ValidPartyId(ByVal partyType As String, ByVal partyId As Integer) As Boolean
        ' Examples: (SUPPLIER, 0) is False, (EXPENSE, 0) is True, (CUSTOMER, 5) is True, and any
        ' negative ID is False for every type.
        Return partyId > 0 OrElse (partyType = PartyExpense AndAlso partyId = UnclassifiedExpenseId)
    End Function

    Private Sub SetParam(ByVal cmd As SqlClient.SqlCommand, ByVal name As String, ByVal value As Object)
        ' Most helpers here share one SqlCommand and reuse names such as @pa_id and @pa_type.
        ' Updating an existing parameter instead of adding a second one avoids a duplicate-name
        ' error. Parameters are never removed, so ones set earlier stay attached while later
        ' CommandText runs.
        If cmd.Parameters.Contains(name) Then
            cmd.Parameters(name).Value = value
        Else
            cmd.Parameters.AddWithValue(name, value)
        End If
    End Sub

    ''' <summary>حساب الجذر للدور كإجمالي؛ لو لسه تفصيلي ومفيش عليه قيود ولا ربط مالي
    ''' بيتحول لإجمالي، وإلا بيرجع Nothing.</summary>
    Private Function PartyGroup(ByVal cmd As SqlClient.SqlCommand, ByVal role As String) As Integer?
        SetParam(cmd, "@pa_role", role)
        ' UPDLOCK,HOLDLOCK keeps the root account row locked until the transaction ends. Its
        ' IsGroup and IsActive values read here therefore cannot change before the conversion
        ' below.
        cmd.CommandText =
            "SELECT a.AccountID,a.IsGroup,a.IsActive FROM dbo.AccountingSalesMap m" & vbCrLf &
            "JOIN dbo.AccountingAccount a WITH(UPDLOCK,HOLDLOCK) ON a.AccountID=m.AccountID" & vbCrLf &
            "WHERE m.RoleKey=@pa_role"
        Dim groupTable As DataTable = AccountingAutomationHelper.AutoRead(cmd, cmd.CommandText)
        ' Zero or several mapped accounts, or an inactive root, return Nothing. PartyAccount then
        ' falls back to AutoRole, and EnsurePartyAccounts skips the whole type.
        If groupTable.Rows.Count <> 1 OrElse Not CBool(groupTable.Rows(0)("IsActive")) Then Return Nothing
        Dim groupId As Integer = CInt(groupTable.Rows(0)("AccountID"))
        ' A root that is already a group is used as is, with no further checks and no update.
        If CBool(groupTable.Rows(0)("IsGroup")) Then Return groupId
        SetParam(cmd, "@pa_account", groupId)
        ' A detail root that already carries journal lines stays a detail account. Nothing is
        ' returned, so parties keep posting to it through the fallback.
        cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingJournalLine WITH(UPDLOCK,HOLDLOCK) WHERE AccountID=@pa_account"
        If CInt(cmd.ExecuteScalar()) > 0 Then Return Nothing
        ' A reference from AccountingFinanceMap also blocks the conversion. A missing finance-map
        ' table counts as zero references.
        cmd.CommandText = "IF OBJECT_ID('dbo.AccountingFinanceMap','U') IS NULL SELECT 0 ELSE SELECT COUNT(*) FROM dbo.AccountingFinanceMap WHERE AccountID=@pa_account"
        If CInt(cmd.ExecuteScalar()) > 0 Then Return Nothing
        ' The IsGroup=0 condition turns the update into a no-op if the row is already a group, and
        ' the same group ID is returned either way.
        cmd.CommandText = "UPDATE dbo.AccountingAccount SET IsGroup=1 WHERE AccountID=@pa_account AND IsGroup=0"
        cmd.ExecuteNonQuery()
        Return groupId
    End Function

    ''' <summary>تطلع أو تنشئ حساب الطرف وتفضل آمنة في المعاملات المعزولة.</summary>
    Friend Function PartyAccount(ByVal cmd As SqlClient.SqlCommand, ByVal partyType As String,
                                 ByVal partyId As Integer) As Integer
        ' PartyRole runs first, so an unknown type throws before any database work.
        Dim role As String = PartyRole(partyType)
        cmd.CommandText = "SELECT OBJECT_ID('dbo.AccountingPartyAccount','U')"
        ' Without the mapping table, every party of the role posts to the single role account that
        ' AutoRole resolves.
        If IsDBNull(cmd.ExecuteScalar()) Then Return AccountingAutomationHelper.AutoRole(cmd, role)

        Dim existing As Integer = ExistingPartyAccount(cmd, partyType, partyId)
        ' An existing detail mapping is returned at once, so repeated calls for the same party
        ' never create a second account.
        If existing > 0 Then Return existing
        Dim group As Integer? = PartyGroup(cmd, role)
        ' لو الدور لأي سبب مش سليم، يفضل على السلوك القديم بدل ما العمليات تقف.
        If Not group.HasValue Then Return AccountingAutomationHelper.AutoRole(cmd, role)
        ' The ID is validated only when a detail account would actually be created. The checks
        ' above can still return an account for an ID that fails this test.
        If Not ValidPartyId(partyType, partyId) Then _
            Throw New ApplicationException("حركة بدون " & PartyCaption(partyType) &
                                           "؛ لا يمكن تحديد حسابه.")
        Return CreatePartyAccount(cmd, partyType, partyId, group.Value)
    End Function

    Private Function CreatePartyAccount(ByVal cmd As SqlClient.SqlCommand, ByVal partyType As String,
                                        ByVal partyId As Integer, ByVal group As Integer) As Integer
        ' These parameters are set first because the name, code, lookup and insert statements
        ' below all read them from the shared command.
        SetParam(cmd, "@pa_type", partyType)
        SetParam(cmd, "@pa_id", partyId)
        SetParam(cmd, "@pa_group", group)

        Dim nameValue As Object
        ' Expense 0 has no OperatingExpense row, so the fixed unclassified name is used and no
        ' name query runs.
        If partyType = PartyExpense AndAlso partyId = UnclassifiedExpenseId Then
            nameValue = UnclassifiedExpenseName
        Else
            cmd.CommandText = PartyNameSql(partyType)
            nameValue = cmd.ExecuteScalar()
        End If
        ' Nothing here means the name query returned no row, so the ID is absent from its party
        ' table and no account is created.
        If nameValue Is Nothing Then _
            Throw New ApplicationException(PartyCaption(partyType) & " رقم " &
                                           partyId.ToString() & " غير موجود.")
        Dim partyName As String = Convert.ToString(nameValue).Trim()
        ' A blank name becomes the caption followed by the ID, for example the supplier caption
        ' plus " 37".
        If partyName = "" Then partyName = PartyCaption(partyType) & " " & partyId.ToString()

        ' الكود مشتق من كود الجذر في الشجرة؛ والهوية هي الرقم الحقيقي
        ' لذلك حتى تشابه الأسماء مايبوظش ربط طرف بحساب غلط.
        cmd.CommandText = "SELECT Code FROM dbo.AccountingAccount WHERE AccountID=@pa_group"
        ' The code is the group code, a dash and the party ID. For example, root "2101" and party
        ' 37 give "2101-37", and unclassified expense gives "2101-0". Identity therefore rests on
        ' the numeric ID, not the name.
        Dim accountCode As String = Convert.ToString(cmd.ExecuteScalar()).Trim() & "-" & partyId.ToString()
        ' The length is checked before any insert, so the error names the full generated code.
        If accountCode.Length > 30 Then
            Throw New ApplicationException("كود حساب " & PartyCaption(partyType) &
                                           " أطول من 30 حرفًا: " & accountCode)
        End If
        SetParam(cmd, "@pa_code", accountCode)
        SetParam(cmd, "@pa_name", partyName)

        Dim existing As New DataTable
        ' This reads every account already holding the code, locked for the rest of the
        ' transaction, plus a Mapped flag showing whether any party mapping points at it.
        existing = AccountingAutomationHelper.AutoRead(cmd,
            "SELECT a.AccountID,a.ParentID,a.IsGroup," &
            "CASE WHEN EXISTS(SELECT 1 FROM dbo.AccountingPartyAccount p WHERE p.AccountID=a.AccountID) THEN 1 ELSE 0 END AS Mapped" & vbCrLf &
            "FROM dbo.AccountingAccount a WITH(UPDLOCK,HOLDLOCK) WHERE a.Code=@pa_code")

        Dim accountId As Integer
        If existing.Rows.Count = 1 Then
            Dim row As DataRow = existing.Rows(0)
            ' A single existing account is adopted only if it is a detail account directly under
            ' this group and not mapped to any party. A group account, an account under another
            ' parent, or an already mapped account makes the call throw.
            If (Not IsDBNull(row("ParentID")) AndAlso CInt(row("ParentID")) = group AndAlso
                Not CBool(row("IsGroup"))) AndAlso CInt(row("Mapped")) <> 1 Then
                accountId = CInt(row("AccountID"))
            Else
                ' الكود ده اتأخذ قبل كده لحساب تاني: نوقف ونفهّم المستخدم يصلحه.
                Throw New ApplicationException("كود الحساب " & accountCode & " مستخدم لحساب تاني؛ غيّر كوده من شجرة الحسابات.")
            End If
        Else
            ' كود جديد مش مستخدم، فبنضيف الحساب تحت الجذر بنفس تصنيفه
            cmd.CommandText =
                "INSERT dbo.AccountingAccount(Code,Name,ParentID,Category,IsGroup,IsActive)" & vbCrLf &
                "SELECT @pa_code,@pa_name,AccountID,Category,0,1 FROM dbo.AccountingAccount WHERE AccountID=@pa_group; SELECT CAST(SCOPE_IDENTITY() AS int)"
            ' The INSERT…SELECT copies Category from the group row and marks the account active
            ' detail. SCOPE_IDENTITY returns the ID created by this batch only.
            accountId = CInt(cmd.ExecuteScalar())
        End If

        SetParam(cmd, "@pa_account", accountId)
        ' The mapping row is inserted last. The key and UNIQUE constraint from
        ' EnsurePartyAccountSchema reject a second mapping for the same party or the same account.
        cmd.CommandText = "INSERT dbo.AccountingPartyAccount(PartyType,PartyID,AccountID)" & vbCrLf &
                          "VALUES(@pa_type,@pa_id,@pa_account)"
        cmd.ExecuteNonQuery()
        Return accountId

    End Function

    ''' <summary>تحوّل حساب الدور لحساب رئيسي بنفس الكود والاسم، والحساب القديم يفضل تحته
    ''' بكود -00 بكل قيوده، وتنقل الافتتاحي المعتمد للأطراف لحساباتهم التفصيلية بقيد.
    ''' في وضع المعاينة بترجع القيد المتوقع والملخص من غير حفظ.</summary>
    Public Function ConvertPartyRole(ByVal cs As String, ByVal role As String, ByVal user As String,
                                     ByVal preview As Boolean) As DataTable
        Dim partyType As String
        ' Only the three role keys of PartyRoleKeys are accepted. The party type chosen here
        ' decides which draft rows are transferred.
        Select Case role
            Case "SUPPLIERS" : partyType = PartySupplier
            Case "CUSTOMERS" : partyType = PartyCustomer
            Case PartyExpense : partyType = PartyExpense
            Case Else : Throw New ArgumentException("نوع غير معروف.")
        End Select
        ' A user name is required only for a real run, because it is written to the audit and
        ' alias rows, whose column holds 150 characters.
        If Not preview AndAlso (String.IsNullOrWhiteSpace(user) OrElse user.Length > 150) Then _
            Throw New ApplicationException("اسم المستخدم غير صالح.")
        ' The schema is ensured on its own connection before the conversion transaction opens.
        EnsurePartyAccountSchema(cs)

        ' The returned table lists the expected transfer lines: account code, description, debit
        ' and credit. Summary, and JournalID after a real run, go in ExtendedProperties.
        Dim preview2 As New DataTable
        preview2.Columns.Add("الحساب")
        preview2.Columns.Add("البيان")
        preview2.Columns.Add("مدين", GetType(Decimal))
        preview2.Columns.Add("دائن", GetType(Decimal))

        Using con As New SqlClient.SqlConnection(cs)
            con.Open()
            ' The transaction is serializable. The app lock on the same resource
            ' EnsurePartyAccounts uses is owned by this transaction, so the two never run
            ' together. A lock not granted within 3 seconds raises an error and aborts the call.
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                Using cmd As New SqlClient.SqlCommand(
                    "SET LOCK_TIMEOUT 3000; DECLARE @lock int;" & vbCrLf &
                    "EXEC @lock=sp_getapplock @Resource=N'AccountingPartyAccounts',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=3000;" & vbCrLf &
                    "IF @lock<0 RAISERROR(N'تجهيز الحسابات شغال في جهاز تاني؛ أعد المحاولة.',16,1);", con, tx)
                    cmd.ExecuteNonQuery()

                    ' نتحقق إن الدور مربوط بحساب واحد ولسه مش متفصّل.
                    SetParam(cmd, "@pa_role", role)
                    ' The role's account row is read with UPDLOCK,HOLDLOCK, so its code, name and
                    ' IsGroup cannot change until commit or rollback.
                    Dim maps As DataTable = AccountingAutomationHelper.AutoRead(cmd,
                        "SELECT a.* FROM dbo.AccountingSalesMap m JOIN dbo.AccountingAccount a WITH(UPDLOCK,HOLDLOCK) ON a.AccountID=m.AccountID " &
                        "WHERE m.RoleKey=@pa_role")
                    If maps.Rows.Count <> 1 Then _
                        Throw New ApplicationException("الدور مش مربوط بحساب في «ربط حسابات المبيعات».")
                    Dim row As DataRow = maps.Rows(0)
                    ' A role whose account is already a group has been split before, so a second
                    ' conversion is refused.
                    If CBool(row("IsGroup")) Then _
                        Throw New ApplicationException("الحساب «" & CStr(row("Name")) &
                                                       "» متفصّل بالفعل؛ مفيش تحويل مطلوب.")
                    Dim accId As Integer = CInt(row("AccountID"))
                    Dim accCode As String = CStr(row("Code")).Trim()
                    Dim accName As String = CStr(row("Name")).Trim()
                    ' الحساب القديم بياخد الكود ده ويفضل بكل قيوده
                    Dim oldCode As String = accCode & "-00"
                    If oldCode.Length > 30 Then _
                        Throw New ApplicationException("كود الحساب طويل جدًا للتحويل: " & accCode)
                    SetParam(cmd, "@pa_code", oldCode)
                    cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingAccount WHERE Code=@pa_code"
                    ' The -00 code must be free, because the old account is renamed to it.
                    If CInt(cmd.ExecuteScalar()) > 0 Then _
                        Throw New ApplicationException("الكود " & oldCode & " مستخدم بالفعل؛ غيّره من شجرة الحسابات الأول.")

                    SetParam(cmd, "@pa_account", accId)
                    ' Categories 1 and 5 are summed as Debit-Credit and all others as
                    ' Credit-Debit. For example, 500 debit and 200 credit in category 1 give 300.
                    ' The balance is used only in the summary text.
                    Dim side As String = If(CInt(row("Category")) = 1 OrElse CInt(row("Category")) = 5, "Debit-Credit", "Credit-Debit")
                    cmd.CommandText = "SELECT CAST(ISNULL(SUM(" & side & "),0) AS decimal(18,2)) FROM dbo.AccountingJournalLine WHERE AccountID=@pa_account"
                    Dim parentBalance As Decimal = CDec(cmd.ExecuteScalar())

                    ' الأطراف دي بيتنقل افتتاحيهم بقيد، لو الافتتاحي على الحساب كان
                    ' مطابق للمسودة المعتمدة؛ أي رصيد تاني يظهر في «تقرير المطابقة».
                    ' المصروفات بتفضل على الجذر لحد ما محاسب يراجعها
                    Dim transfer As New List(Of KeyValuePair(Of Integer, AccountingJournalLine))
                    Dim note As String = ""
                    ' This reads the draft of opening record ID 1 and its journal. If either table
                    ' is missing, the batch returns one row of typed NULLs, which the check below
                    ' treats as "no draft".
                    cmd.CommandText = "IF OBJECT_ID('dbo.AccountingClientStartDraft','U') IS NULL OR OBJECT_ID('dbo.AccountingOpening','U') IS NULL" & vbCrLf &
                                      "SELECT CAST(NULL AS nvarchar(max)),CAST(NULL AS int)" & vbCrLf &
                                      "ELSE SELECT TOP(1) d.LinesXml,o.JournalID FROM dbo.AccountingOpening o" & vbCrLf &
                                      "JOIN dbo.AccountingClientStartDraft d ON d.JournalID=o.JournalID WHERE o.ID=1"
                    Dim draft As DataTable = AccountingAutomationHelper.AutoRead(cmd, cmd.CommandText)
                    ' الموردين والعملاء بيتحولوا هنا بس؛ بند المصروف تصنيف تشغيلي
                    ' لسه بيطلع من الوردية، فيبقى الافتتاحي بتاعه بيفضل على الجذر
                    ' (إجمالي رقمي) لحد ما محاسب يجيب رصيد كل بند بتصنيفه الحقيقي.
                    If draft.Rows.Count = 1 AndAlso Not IsDBNull(draft.Rows(0)(0)) AndAlso
                       partyType <> PartyExpense Then
                        Dim draftTable As New DataTable
                        ' بنقرا المسودة من غير DTD ولا موارد خارجية.
                        Using reader As New IO.StringReader(CStr(draft.Rows(0)(0)))
                            Dim readerSettings As New Xml.XmlReaderSettings()
                            readerSettings.DtdProcessing = Xml.DtdProcessing.Prohibit
                            readerSettings.XmlResolver = Nothing
                            readerSettings.MaxCharactersInDocument = 0
                            Using xmlSource As Xml.XmlReader = Xml.XmlReader.Create(reader, readerSettings)
                                draftTable.ReadXml(xmlSource)
                            End Using
                        End Using
                        Dim draftSide As Decimal = 0
                        For Each draftRow As DataRow In draftTable.Rows
                            ' Only draft rows of this party kind that were posted to this exact
                            ' account are taken.
                            If CStr(draftRow("Kind")) <> partyType OrElse CInt(draftRow("AccountID")) <> accId Then Continue For
                            ' A positive signed value is a debit. Rows that net to zero are
                            ' skipped and produce no transfer line.
                            Dim signed As Decimal = CDec(draftRow("Debit")) - CDec(draftRow("Credit"))
                            If signed = 0 Then Continue For
                            ' The party ID is the part after the colon of the draft key, so
                            ' "CUSTOMER:12" gives 12. A key without a colon would throw here.
                            Dim draftPartyId As Integer = CInt(CStr(draftRow("Key")).Split(":"c)(1))
                            draftSide += signed
                            ' Each transfer line keeps its side: signed 250 becomes debit 250, and
                            ' signed -80 becomes credit 80. The draft label is cut to 400
                            ' characters.
                            transfer.Add(New KeyValuePair(Of Integer, AccountingJournalLine)(draftPartyId,
                                New AccountingJournalLine With {.Debit = Math.Max(signed, 0), .Credit = Math.Max(-signed, 0),
                                                                .Description = "رصيد افتتاحي — " & Left(CStr(draftRow("Label")), 400)}))
                        Next

                        SetParam(cmd, "@pa_journal", CInt(draft.Rows(0)(1)))
                        ' The draft total is compared with the opening journal's real net on this
                        ' account. For example, a draft of -1200 against a journal net of -1150
                        ' clears every transfer line, and only the note explains why.
                        cmd.CommandText = "SELECT CAST(ISNULL(SUM(Debit-Credit),0) AS decimal(18,2))" & vbCrLf &
                                          "FROM dbo.AccountingJournalLine WHERE JournalID=@pa_journal AND AccountID=@pa_account"
                        If CDec(cmd.ExecuteScalar()) <> draftSide Then
                            transfer.Clear()
                            note = "الافتتاحي على الحساب ده مش مطابق للمسودة المعتمدة، فمش هيتوزع تلقائي؛ يفضل على " &
                                   oldCode & " للمحاسب."
                        End If
                    End If

                    Dim distributed As Decimal = 0
                    For Each item As KeyValuePair(Of Integer, AccountingJournalLine) In transfer
                        Dim signedValue As Decimal = item.Value.Debit - item.Value.Credit
                        distributed += signedValue
                        ' The preview code accCode-partyId matches the code CreatePartyAccount
                        ' later builds, because the new group takes accCode.
                        preview2.Rows.Add(accCode & "-" & item.Key.ToString(), item.Value.Description,
                                          item.Value.Debit, item.Value.Credit)
                    Next
                    ' The balancing line reverses the net. Distributed -1200 (credit balances)
                    ' gives debit 1200 on the old code, so the preview lines sum to zero.
                    If distributed <> 0 Then
                        preview2.Rows.Add(oldCode, "تحويل الافتتاحي من " & accName & " لحسابات تفصيلية",
                                          Math.Max(-distributed, 0), Math.Max(distributed, 0))
                    End If

                    ' عدد القيود التلقائية اللي على الحساب ولسه ما اتعكستش
                    cmd.CommandText = "IF OBJECT_ID('dbo.AccountingAutoPosting','U') IS NULL" & vbCrLf &
                                      "SELECT 0" & vbCrLf &
                                      "ELSE SELECT COUNT(DISTINCT p.JournalID) FROM dbo.AccountingAutoPosting p" & vbCrLf &
                                      "JOIN dbo.AccountingJournalLine l ON l.JournalID=p.JournalID" & vbCrLf &
                                      "WHERE l.AccountID=@pa_account AND p.ReversalJournalID IS NULL"
                    Dim movementCount As Integer = CInt(cmd.ExecuteScalar())
                    Dim summary As String = accCode & " " & accName & ": رصيده دلوقتي " & parentBalance.ToString("N2") & "." & vbCrLf &
                        "هيتعمل حساب رئيسي «" & accCode & " " & accName & "» والقديم يفضل باسم «" & oldCode & "» بكل قيوده." & vbCrLf &
                        If(transfer.Count > 0, "قيد التحويل هينقل افتتاحي " & transfer.Count.ToString() &
                           " طرف (" & Math.Abs(distributed).ToString("N2") & ") لحساباتهم.", "مفيش افتتاحي بالأطراف يتنقل بقيد.") & vbCrLf &
                        If(movementCount > 0, movementCount.ToString() & " قيد تلقائي هيتعاد على حسابات الأطراف في الخلفية (قيد عكس + قيد جديد لكل حركة).", "") &
                        If(note <> "", vbCrLf & note, "") & vbCrLf &
                        "أي رصيد يفضل على «" & oldCode & "» بعد كده (قيود يدوية مثلًا) هيظهر في تقرير المطابقة للمحاسب."
                    preview2.ExtendedProperties("Summary") = summary
                    ' The rollback discards nothing written so far and releases the
                    ' transaction-owned app lock and row locks, so a preview leaves the database
                    ' unchanged.
                    If preview Then
                        tx.Rollback()
                        Return preview2
                    End If

                    SetParam(cmd, "@pa_name", Left(accName & " — رصيد قبل التفصيل", 150))
                    ' The old account is renamed to the -00 code first, which frees accCode before
                    ' the group account with that code is inserted. Its name gains a suffix and is
                    ' cut to 150 characters.
                    cmd.CommandText = "UPDATE dbo.AccountingAccount SET Code=@pa_code,Name=@pa_name WHERE AccountID=@pa_account"
                    cmd.ExecuteNonQuery()
                    ' بنعمل حساب رئيسي بنفس الاسم والكود القديم؛ الموظفين والمبيعات وغيرهم
                    ' بيلاقوه تلقائي.
                    SetParam(cmd, "@pa_oldcode", accCode)
                    SetParam(cmd, "@pa_oldname", accName)
                    ' The new group gets the old account's parent and category and is inserted as
                    ' an active group. Callers that look up the old code now find the group.
                    SetParam(cmd, "@pa_parent", row("ParentID"))
                    SetParam(cmd, "@pa_category", CInt(row("Category")))
                    cmd.CommandText =
                        "INSERT dbo.AccountingAccount(Code,Name,ParentID,Category,IsGroup,IsActive)" & vbCrLf &
                        "VALUES(@pa_oldcode,@pa_oldname,@pa_parent,@pa_category,1,1); SELECT CAST(SCOPE_IDENTITY() AS int)"
                    Dim groupId As Integer = CInt(cmd.ExecuteScalar())
                    SetParam(cmd, "@pa_group", groupId)
                    SetParam(cmd, "@pa_user", user)
                    ' الدور ينتقل للحساب الرئيسي، والتحويل ده بيتدون في الأوديت.
                    cmd.CommandText =
                        "UPDATE dbo.AccountingAccount SET ParentID=@pa_group WHERE AccountID=@pa_account;" & vbCrLf &
                        "UPDATE dbo.AccountingSalesMap SET AccountID=@pa_group WHERE RoleKey=@pa_role;" & vbCrLf &
                        "INSERT dbo.AccountingSalesMapAudit(RoleKey,OldAccountID,NewAccountID,ChangedBy)" & vbCrLf &
                        "VALUES(@pa_role,@pa_account,@pa_group,@pa_user);" & vbCrLf &
                        "INSERT dbo.AccountingPartyRoleAlias(RoleKey,OriginalAccountID,GroupAccountID,ConvertedBy)" & vbCrLf &
                        "VALUES(@pa_role,@pa_account,@pa_group,@pa_user);"
                    cmd.ExecuteNonQuery()
                    If transfer.Count > 0 Then
                        Dim lines As New List(Of AccountingJournalLine)
                        ' كل طرف بيتقيد على حسابه هو، ولو ملوش حساب بيتعمل له حساب تحت الرئيسي
                        For Each item As KeyValuePair(Of Integer, AccountingJournalLine) In transfer
                            ' Each party's line goes to its existing detail account. If there is
                            ' none, one is created under the new group with code accCode-partyId.
                            Dim targetId As Integer = ExistingPartyAccount(cmd, partyType, item.Key)
                            If targetId = 0 Then targetId = CreatePartyAccount(cmd, partyType, item.Key, groupId)
                            lines.Add(New AccountingJournalLine With {.AccountID = targetId,
                                                                      .Debit = item.Value.Debit, .Credit = item.Value.Credit,
                                                                      .Description = item.Value.Description})
                        Next
                        ' The balancing line on the old account takes the opposite side of the
                        ' distributed net, so the journal balances.
                        lines.Add(New AccountingJournalLine With {.AccountID = accId,
                                                                  .Debit = Math.Max(-distributed, 0),
                                                                  .Credit = Math.Max(distributed, 0),
                                                                  .Description = "تحويل الافتتاحي من " & accName & " لحسابات تفصيلية"})
                        ' The journal is posted inside the same transaction, dated today, so a
                        ' posting failure undoes the rename and the new group as well.
                        Dim journalId As Integer = AccountingJournalHelper.PostJournalInTransaction(con, tx, Date.Today,
                            "تحويل " & accName & " لحسابات تفصيلية", user, lines, False)
                        SetParam(cmd, "@pa_journal", journalId)
                        ' The alias row records which journal moved the openings.
                        cmd.CommandText = "UPDATE dbo.AccountingPartyRoleAlias SET JournalID=@pa_journal WHERE RoleKey=@pa_role"
                        cmd.ExecuteNonQuery()
                        preview2.ExtendedProperties("JournalID") = journalId
                    End If
                    ' Nothing is committed until every step succeeds. An exception leaves the
                    ' Using block with the transaction uncommitted, and disposing it rolls back.
                    tx.Commit()
                    Return preview2
                End Using
            End Using
        End Using
    End Function

    ''' <summary>مقارنة رصيد كل مورد أو عميل في كشف حسابه برصيده في الشجرة، مع ملخص
    ''' بالإجماليات وعدد الأطراف اللي فيها فرق. المصروف معندوش كشف حساب لذلك مينفعش
    ''' يتقارن هنا.</summary>
    Public Function ReadPartyReconciliation(ByVal cs As String,
                                            ByVal partyType As String) As DataTable
        ' Reconciliation rejects expenses because they have no statement to compare.
        If partyType <> PartySupplier AndAlso partyType <> PartyCustomer Then _
            Throw New ArgumentException("المطابقة للموردين والعملاء فقط.")
        EnsurePartyAccountSchema(cs)
        Dim supplier As Boolean = (partyType = PartySupplier)
        Dim role As String = PartyRole(partyType)
        ' Balances are signed by normal side: a supplier's credit is positive and a customer's
        ' debit is positive. The same expression feeds the per-party and root chart totals.
        Dim signedBalance As String = If(supplier,
            "ISNULL(l.Credit,0)-ISNULL(l.Debit,0)",
            "ISNULL(l.Debit,0)-ISNULL(l.Credit,0)")
        Dim ledgerSql As String
        If supplier Then
            ' Supplier ledger rows match on trimmed PartyID against trimmed SupplierID. Suppliers
            ' with no rows are absent from st and count as 0.
            ledgerSql = "SELECT s.ID AS PartyID,SUM(ISNULL(lb.Credit,0))-SUM(ISNULL(lb.Debit,0)) AS Balance" & vbCrLf &
                        "FROM dbo.Supplier s JOIN dbo.SupplierLedgerBook lb" & vbCrLf &
                        "ON LTRIM(RTRIM(ISNULL(lb.PartyID,'')))=LTRIM(RTRIM(ISNULL(s.SupplierID,'')))" & vbCrLf &
                        "GROUP BY s.ID"
        Else
            ' رصيد العميل في الكشف بعكس الإشارة، ومعاه الافتتاحي اللي مش متسجل في الكشف.
            ledgerSql = "SELECT c.ID AS PartyID,-(ISNULL(led.Balance,0)+" & PartyLedgerBalanceHelper.CustomerMissingOpeningSql() & ") AS Balance" & vbCrLf &
                        "FROM dbo.Customer c LEFT JOIN" & vbCrLf &
                        "(SELECT c.ID,SUM(ISNULL(lb.Credit,0))-SUM(ISNULL(lb.Debit,0)) AS Balance" & vbCrLf &
                        "FROM dbo.Customer c JOIN dbo.LedgerBook lb" & vbCrLf &
                        "ON LTRIM(RTRIM(ISNULL(lb.PartyID,'')))=LTRIM(RTRIM(ISNULL(c.CustomerID,'')))" &
                        " AND " & PartyLedgerBalanceHelper.CustomerLedgerFilterSql() & vbCrLf &
                        "GROUP BY c.ID) led ON led.ID=c.ID"
        End If
        Dim table As String = PartyTable(partyType)
        ' The acc CTE sums the journal lines of each mapped account, with a LEFT JOIN so an
        ' account without lines gives 0. Only parties with a non-zero chart or statement balance
        ' are listed, those with a difference first, then by name. Difference is chart minus
        ' statement, for example 1000 - 950 = 50.
        Dim sql As String =
            "WITH st AS (" & ledgerSql & ")," & vbCrLf &
            "acc AS (SELECT p.PartyID,a.Code,SUM(" & signedBalance & ") AS Balance" & vbCrLf &
            "FROM dbo.AccountingPartyAccount p JOIN dbo.AccountingAccount a ON a.AccountID=p.AccountID" & vbCrLf &
            "LEFT JOIN dbo.AccountingJournalLine l ON l.AccountID=p.AccountID WHERE p.PartyType=@type" & vbCrLf &
            "GROUP BY p.PartyID,a.Code)" & vbCrLf &
            "SELECT LTRIM(RTRIM(ISNULL(x." & If(supplier, "SupplierID", "CustomerID") & ",N''))) AS [الكود]," &
            "LTRIM(RTRIM(ISNULL(x.Name,N''))) AS [الاسم],ISNULL(acc.Code,N'') AS [حساب الشجرة]," & vbCrLf &
            " CAST(ISNULL(acc.Balance,0) AS decimal(18,2)) AS [رصيد الشجرة],CAST(ISNULL(st.Balance,0) AS decimal(18,2)) AS [رصيد الكشف]," & vbCrLf &
            " CAST(ISNULL(acc.Balance,0)-ISNULL(st.Balance,0) AS decimal(18,2)) AS [الفرق]" & vbCrLf &
            "FROM dbo." & table & " x LEFT JOIN st ON st.PartyID=x.ID" & vbCrLf &
            "LEFT JOIN acc ON acc.PartyID=x.ID" & vbCrLf &
            "WHERE ISNULL(acc.Balance,0)<>0 OR ISNULL(st.Balance,0)<>0" & vbCrLf &
            "ORDER BY CASE WHEN CAST(ISNULL(acc.Balance,0)-ISNULL(st.Balance,0) AS decimal(18,2))<>0 THEN 0 ELSE 1 END,x.Name"
        Dim table2 As DataTable = AccountingJournalHelper.ReadAccountingTable(cs, sql,
            New SqlClient.SqlParameter("@type", partyType))
        ' رصيد الدور في الشجرة بيتقاس على الجذر والحسابات اللي تحته، ومعاه هل الجذر إجمالي ولا لا
        Dim tb As DataTable = AccountingJournalHelper.ReadAccountingTable(cs,
            "DECLARE @root int=(SELECT AccountID FROM dbo.AccountingSalesMap WHERE RoleKey=@role);" & vbCrLf &
            "SELECT (SELECT IsGroup FROM dbo.AccountingAccount WHERE AccountID=@root) AS IsGroup," & vbCrLf &
            " CAST(ISNULL((SELECT SUM(" & signedBalance & ") FROM dbo.AccountingJournalLine l JOIN dbo.AccountingAccount a ON a.AccountID=l.AccountID" & vbCrLf &
            "WHERE a.AccountID=@root OR a.ParentID=@root),0) AS decimal(18,2)) AS Chart",
            New SqlClient.SqlParameter("@role", role))
        ' The statement total sums only the listed rows. Parties with both balances at zero are
        ' excluded, but they add nothing anyway.
        Dim statementTotal As Decimal = 0 ' إجمالي الكشوف
        For Each row As DataRow In table2.Rows
            statementTotal += CDec(row("رصيد الكشف"))
        Next
        ' لو في حركات ترحيل تلقائي وقفت بسبب خطأ، ده ممكن يكون هو سبب الفروق اللي ظهرت
        Dim failedMovements As Integer = CInt(AccountingJournalHelper.ReadAccountingTable(cs,
            "IF OBJECT_ID('dbo.AccountingAutoAttempt','U') IS NULL" & vbCrLf &
            "SELECT 0 ELSE EXEC sp_executesql N'SELECT COUNT(*) FROM dbo.AccountingAutoAttempt WHERE State=''ERROR'''").Rows(0)(0))
        ' Chart covers the root account and its direct children only (ParentID=@root). IsGroup is
        ' NULL when the role has no mapped account.
        Dim chartTotal As DataRow = tb.Rows(0)
        ' A party is counted when its rounded difference is non-zero. The same count is exposed as
        ' DifferenceCount.
        Dim differences As Integer = table2.Select("[الفرق]<>0").Length
        Dim summary As String =
            If(supplier, "الموردين", "العملاء") & ": إجمالي الشجرة " & CDec(chartTotal("Chart")).ToString("N2") &
            " | إجمالي الكشوف " & statementTotal.ToString("N2") &
            " | الفرق " & (CDec(chartTotal("Chart")) - statementTotal).ToString("N2") &
            " | أطراف فيها فرق: " & differences.ToString()
        ' A NULL or detail root means the role was never split, so per-party chart balances are
        ' expected to be zero.
        If IsDBNull(chartTotal("IsGroup")) OrElse Not CBool(chartTotal("IsGroup")) Then
            ' القاعدة لسه على حساب واحد بس، ولسه مافيش رصيد مقسم بالأطراف تحته
            summary &= vbCrLf & "القاعدة دي لسه على حساب إجمالي واحد (قيود قديمة عليه)؛ رصيد كل طرف في الشجرة هيظهر بعد قيد التحويل."
        End If
        If failedMovements > 0 Then
            ' الحركات دي بتظهر في شاشة الترحيل التلقائي وبتتحل من هناك
            summary &= vbCrLf & "فيه " & failedMovements.ToString() &
                       " حركة مترحلتش بسبب خطأ؛ دي ممكن تكون سبب الفروق. راجع «حالة الترحيل» في شاشة الترحيل التلقائي."
        End If
        ' The caller reads the summary and difference count from ExtendedProperties instead of
        ' from extra rows.
        table2.ExtendedProperties("Summary") = summary
        table2.ExtendedProperties("DifferenceCount") = differences
        Return table2
    End Function

    Public Function LatePartyOpeningKind(ByVal partyType As String) As String
        ' Builds the revision kind, for example "OPENING-SUPPLIER". PostLatePartyOpening saves
        ' each party's late opening under this kind.
        Return "OPENING-" & partyType
    End Function

    ' كاش بمفاتيح الموردين والعملاء اللي كانوا في مسودة بداية الحسابات،
    ' مربوط بعلامة نسخة المسودة عشان يتقري تاني لو المسودة اتغيرت.
    Private _startPartiesKey As String = ""
    ''' <summary>
    ''' This cache is shared by every caller. The set compares keys case-insensitively and also
    ''' serves as the SyncLock object in StartDraftParties.
    ''' </summary>
    Private _startParties As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' This marker row is stored with each saved list so that a draft with no parties still counts
    ''' as saved. Readers skip it.
    ''' </summary>
    Private Const StartDraftPartyListMarker As String = "#"

    Private Function StartDraftParties(ByVal cs As String, ByVal cmd As SqlClient.SqlCommand) As HashSet(Of String)
        ' علامة نسخة المسودة: رقم القيد وطول الـXML، عشان مانعيدش قراءة القائمة
        ' غير لو المسودة اتغيرت من آخر مرة
        cmd.CommandText = "IF OBJECT_ID('dbo.AccountingClientStartDraft','U') IS NULL" & vbCrLf &
                          "OR OBJECT_ID('dbo.AccountingOpening','U') IS NULL" & vbCrLf &
                          "SELECT CAST(NULL AS int),CAST(NULL AS bigint)" & vbCrLf &
                          "ELSE SELECT TOP(1) o.JournalID,CAST(DATALENGTH(d.LinesXml) AS bigint)" & vbCrLf &
                          "FROM dbo.AccountingOpening o JOIN dbo.AccountingClientStartDraft d ON d.JournalID=o.JournalID" & vbCrLf &
                          "WHERE o.ID=1"
        Dim token As DataTable = AccountingAutomationHelper.AutoRead(cmd, cmd.CommandText)
        ' With no draft, an empty fresh set is returned and the cache is left untouched.
        If token.Rows.Count = 0 OrElse IsDBNull(token.Rows(0)(0)) OrElse IsDBNull(token.Rows(0)(1)) Then _
            Return New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' The key joins the journal ID and the XML byte length. For example, journal 15 with 48210
        ' bytes gives "15:48210". A change in either value forces a reload.
        Dim draftKey As String = Convert.ToString(token.Rows(0)(0)) & ":" & Convert.ToString(token.Rows(0)(1))
        ' The lock keeps concurrent callers from clearing or filling the shared set while another
        ' reads or loads it.
        SyncLock _startParties
            If draftKey <> _startPartiesKey Then
                ' القائمة المحفوظة للنسخة دي من المسودة، لو موجودة
                SetParam(cmd, "@pa_draftkey", draftKey)
                ' READCOMMITTED overrides the caller's serializable level for this read only.
                Dim storedParties As DataTable = AccountingAutomationHelper.AutoRead(cmd,
                    "IF OBJECT_ID('dbo.AccountingStartDraftParty','U') IS NULL" & vbCrLf &
                    "SELECT CAST(NULL AS nvarchar(100)) AS PartyKey WHERE 1=0" & vbCrLf &
                    "ELSE SELECT PartyKey FROM dbo.AccountingStartDraftParty WITH (READCOMMITTED)" & vbCrLf &
                    "WHERE DraftKey=@pa_draftkey")
                _startParties.Clear()
                If storedParties.Rows.Count > 0 Then
                    ' صف العلامة مش طرف، فبنتخطاه
                    For Each row As DataRow In storedParties.Rows
                        Dim key As String = Convert.ToString(row(0))
                        If key <> StartDraftPartyListMarker Then _startParties.Add(key)
                    Next
                Else
                    ' مفيش قائمة محفوظة للنسخة دي، فبنقراها من المسودة نفسها
                    cmd.CommandText = "SELECT TOP(1) d.LinesXml" & vbCrLf &
                                      "FROM dbo.AccountingOpening o JOIN dbo.AccountingClientStartDraft d ON d.JournalID=o.JournalID" & vbCrLf &
                                      "WHERE o.ID=1"
                    Dim draft As DataTable = AccountingAutomationHelper.AutoRead(cmd, cmd.CommandText)
                    ' This early return leaves the set cleared and the key unchanged, so the next
                    ' call tries to load again.
                    If draft.Rows.Count = 0 OrElse IsDBNull(draft.Rows(0)(0)) Then _
                        Return New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    Dim draftXml As String = CStr(draft.Rows(0)(0))
                    Dim table As New DataTable
                    Using reader As New IO.StringReader(draftXml)
                        Dim readerSettings As New Xml.XmlReaderSettings()
                        readerSettings.DtdProcessing = Xml.DtdProcessing.Prohibit
                        readerSettings.XmlResolver = Nothing
                        readerSettings.MaxCharactersInDocument = 0
                        Using xmlSource As Xml.XmlReader = Xml.XmlReader.Create(reader, readerSettings)
                            table.ReadXml(xmlSource)
                        End Using
                    End Using
                    If table.Columns.Contains("Kind") AndAlso table.Columns.Contains("Key") Then
                        For Each row As DataRow In table.Rows
                            Dim kind As String = Convert.ToString(row("Kind"))
                            ' Only supplier and customer keys, such as "SUPPLIER:37", are cached.
                            ' Expense rows are ignored.
                            If kind = PartySupplier OrElse kind = PartyCustomer Then _
                                _startParties.Add(Convert.ToString(row("Key")))
                        Next
                    End If
                    ' بنحفظ القائمة عشان المرات الجاية ماتحتاجش تقرا المسودة كلها
                    SaveStartDraftPartyList(cs, draftKey, _startParties)
                End If
                ' The key is recorded only after a successful load, so a failure before this point
                ' means the next call reloads.
                _startPartiesKey = draftKey
            End If
            ' بنرجع نسخة عشان أي تعديل عليها مايأثرش على الكاش
            Return New HashSet(Of String)(_startParties, StringComparer.OrdinalIgnoreCase)
        End SyncLock
    End Function

    ' بنحفظ قائمة الموردين والعملاء اللي في المسودة مع علامة نسختها.
    ' لو الحفظ فشل بنكمل عادي، والقائمة بتتقري من المسودة تاني المرة الجاية.
    Private Sub SaveStartDraftPartyList(ByVal cs As String, ByVal draftKey As String,
                                        ByVal parties As IEnumerable(Of String))
        Try
            ' Every row carries the draft key, and the marker row comes first.
            Dim rows As New DataTable
            rows.Columns.Add("DraftKey", GetType(String))
            rows.Columns.Add("PartyKey", GetType(String))
            rows.Rows.Add(draftKey, StartDraftPartyListMarker)
            For Each party As String In parties
                rows.Rows.Add(draftKey, party)
            Next
            ' صف العلامة بيضمن إن القائمة تتحسب محفوظة حتى لو مفيهاش أطراف
            Using con As New SqlClient.SqlConnection(cs)
                con.Open()
                Using tx = con.BeginTransaction()
                    ' The table is created if missing, then emptied under an exclusive table lock.
                    ' It therefore only ever holds the list of the most recently saved draft key.
                    Using cmd As New SqlClient.SqlCommand(
                        "SET LOCK_TIMEOUT 10000;" & vbCrLf &
                        "IF OBJECT_ID('dbo.AccountingStartDraftParty','U') IS NULL" & vbCrLf &
                        "    CREATE TABLE dbo.AccountingStartDraftParty(DraftKey nvarchar(60) NOT NULL," &
                        " PartyKey nvarchar(100) NOT NULL," & vbCrLf &
                        "        CONSTRAINT PK_AccountingStartDraftParty PRIMARY KEY(DraftKey, PartyKey));" & vbCrLf &
                        "DELETE FROM dbo.AccountingStartDraftParty WITH (TABLOCKX);", con, tx)
                        cmd.ExecuteNonQuery()
                    End Using
                    ' The bulk copy runs inside the same transaction as the delete, so other
                    ' readers see either the old list or the new one.
                    Using bulk As New SqlClient.SqlBulkCopy(con, SqlClient.SqlBulkCopyOptions.Default, tx)
                        bulk.DestinationTableName = "dbo.AccountingStartDraftParty"
                        bulk.BulkCopyTimeout = 300
                        bulk.ColumnMappings.Add("DraftKey", "DraftKey")
                        bulk.ColumnMappings.Add("PartyKey", "PartyKey")
                        bulk.WriteToServer(rows)
                    End Using
                    ' Any failure above lands in the empty Catch. The cache in memory is still
                    ' filled and the caller goes on.
                    tx.Commit()
                End Using
            End Using
        Catch
            ' الحفظ اختياري: القائمة بتتقري من المسودة تاني المرة الجاية.
        End Try
    End Sub

    ''' <summary>الرصيد الافتتاحي المتأخر لمورد أو عميل اتضاف بعد بداية الحسابات،
    ''' بيتسجل مرة واحدة بس، ومابيتسجلش لو الطرف كان في مسودة البداية.</summary>
    Public Function PostLatePartyOpening(ByVal cs As String, ByVal partyType As String,
                                         ByVal partyId As Integer) As Integer
        ' Only suppliers and customers have a late opening.
        If partyType <> PartySupplier AndAlso partyType <> PartyCustomer Then _
            Throw New ArgumentException("الافتتاحي المتأخر للموردين والعملاء فقط.")
        Dim table As String = PartyTable(partyType)
        Dim codeColumn As String = If(partyType = PartySupplier, "SupplierID", "CustomerID")
        Dim ledger As String = If(partyType = PartySupplier, "SupplierLedgerBook", "LedgerBook")
        Using con As New SqlClient.SqlConnection(cs)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                Using cmd As New SqlClient.SqlCommand(
                    "SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW;", con, tx)
                    cmd.ExecuteNonQuery()
                    ' Late openings are posted only after the original opening balances are
                    ' approved.
                    If Not AccountingAutomationHelper.AccountingOpeningReady(cmd) Then _
                        Throw New ApplicationException("الأرصدة الافتتاحية غير معتمدة.")
                    ' Rows(0) assumes the cutover row with ID 1 exists; otherwise this line
                    ' throws.
                    Dim startDate As Date = CDate(AccountingAutomationHelper.AutoRead(cmd,
                        "SELECT StartDate FROM dbo.AccountingCutover WHERE ID=1").Rows(0)(0))
                    SetParam(cmd, "@pa_id", partyId)
                    ' HOLDLOCK keeps the party row stable for the rest of the transaction while
                    ' its opening is read and posted.
                    Dim info As DataTable = AccountingAutomationHelper.AutoRead(cmd,
                        "SELECT ID,LTRIM(RTRIM(ISNULL(" & codeColumn & ",N''))) AS Code," &
                        "CAST(ISNULL(OpeningBalance,0) AS decimal(18,2)) AS OpeningBalance," &
                        "LTRIM(RTRIM(ISNULL(OpeningBalanceType,N''))) AS OpeningBalanceType" & vbCrLf &
                        "FROM dbo." & table & " WITH(HOLDLOCK) WHERE ID=@pa_id")
                    Dim lines As New List(Of AccountingJournalLine)
                    ' لو الطرف كان في مسودة بداية الحسابات، فرصيده داخل في الافتتاحي
                    ' الأصلي، فمينفعش يتسجل تاني هنا
                    If info.Rows.Count = 1 AndAlso CDec(info.Rows(0)("OpeningBalance")) <> 0 AndAlso
                       Not StartDraftParties(cs, cmd).Contains(partyType & ":" & partyId.ToString()) Then
                        SetParam(cmd, "@pa_code", CStr(info.Rows(0)("Code")))
                        SetParam(cmd, "@pa_start", startDate)
                        ' لو الكشف فيه حركات قبل تاريخ البداية، فرصيده اتحسب في الافتتاحي الأصلي
                        cmd.CommandText = "IF OBJECT_ID('dbo." & ledger & "','U') IS NULL" &
                                          " OR COL_LENGTH('dbo." & ledger & "','Date') IS NULL SELECT 0" & vbCrLf &
                                          "ELSE EXEC sp_executesql N'SELECT COUNT(*) FROM dbo." & ledger &
                                          " WITH (READCOMMITTED) WHERE LTRIM(RTRIM(ISNULL(PartyID,N'''')))=@c" &
                                          " AND [Date]<@s',N'@c nvarchar(100),@s datetime',@c=@pa_code,@s=@pa_start"
                        If CInt(cmd.ExecuteScalar()) = 0 Then
                            ' Only the type decides the side; the stored sign is ignored. For
                            ' example, OpeningBalance -300 with a credit type gives amount 300, a
                            ' party line of -300 (credit) and a pending line of +300 (debit).
                            Dim amount As Decimal = Math.Abs(CDec(info.Rows(0)("OpeningBalance")))
                            Dim typeText As String = CStr(info.Rows(0)("OpeningBalanceType"))
                            Dim creditSide As Boolean = (typeText = "دائن" OrElse
                                                         typeText.Equals("Credit", StringComparison.OrdinalIgnoreCase))
                            ' PartyAccount may create the party's detail account inside this same
                            ' transaction.
                            Dim partyAccount As Integer = AccountingPartyAccountHelper.PartyAccount(cmd, partyType, partyId)
                            Dim openingPending As Integer = AccountingOperationalPostingHelper.SystemAccount(
                                cmd, "OPEN-PENDING", "فروق افتتاحية مؤقتة تحت المراجعة", 3)
                            AccountingAutomationHelper.AutoLine(lines, partyAccount,
                                If(creditSide, -amount, amount),
                                "رصيد افتتاحي من كارت " & PartyCaption(partyType) & " (أضيف بعد بداية الحسابات)")
                            AccountingAutomationHelper.AutoLine(lines, openingPending,
                                If(creditSide, amount, -amount),
                                "مقابل رصيد افتتاحي لطرف أضيف بعد البداية")
                        End If
                    End If

                    ' The affected-account table is included in the snapshot together with the
                    ' party row.
                    Dim affected As New DataTable
                    affected.Columns.Add("AccountID", GetType(Integer))
                    affected.Columns.Add("Debit", GetType(Decimal))
                    affected.Columns.Add("Credit", GetType(Decimal))
                    For Each line As AccountingJournalLine In lines
                        affected.Rows.Add(line.AccountID, line.Debit, line.Credit)
                    Next
                    ' SaveAutoRevision is called even when no lines were added, for example when
                    ' the party was in the start draft.
                    Dim revisionId As Integer = AccountingAutomationHelper.SaveAutoRevision(
                        cmd, LatePartyOpeningKind(partyType), partyId, startDate, lines,
                        AccountingSalesPostingHelper.SalesSnapshot(startDate, New DataTable() {info, affected}))
                    tx.Commit()
                    Return revisionId
                End Using
            End Using
        End Using
    End Function

    ''' <summary>يصلح الحسابات المفقودة والأسماء المتغيرة بدون أي قيد جديد.</summary>
    Public Function EnsurePartyAccounts(ByVal cs As String, Optional ByVal commandTimeout As Integer = 30) As Integer
        EnsurePartyAccountSchema(cs)
        Using con As New SqlClient.SqlConnection(cs)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                ' This takes the same app lock as ConvertPartyRole. A failed lock raises an error.
                ' The final SELECT counts how many of the three core tables exist.
                Using cmd As New SqlClient.SqlCommand(
                    "SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW;" & vbCrLf &
                    "DECLARE @lock int;" & vbCrLf &
                    "EXEC @lock=sp_getapplock @Resource=N'AccountingPartyAccounts',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=3000;" & vbCrLf &
                    "IF @lock<0 RAISERROR(N'تعذر تجهيز حسابات الموردين والعملاء والمصروفات؛ أعد المحاولة.',16,1);" & vbCrLf &
                    "SELECT COUNT(*) FROM sys.tables WHERE object_id IN(OBJECT_ID('dbo.AccountingAccount'),OBJECT_ID('dbo.AccountingSalesMap'),OBJECT_ID('dbo.AccountingJournalLine'));", con, tx)
                    cmd.CommandTimeout = commandTimeout
                    ' Unless all three core tables exist, the method returns 0 without doing
                    ' anything. The uncommitted transaction is then disposed.
                    If CInt(cmd.ExecuteScalar()) <> 3 Then Return 0
                    Dim created As Integer = 0
                    ' Each type is handled on its own. A missing party table or an unusable role
                    ' root skips only that type.
                    For Each partyType As String In {PartySupplier, PartyCustomer, PartyExpense}
                        Dim table As String = PartyTable(partyType)
                        Dim keyColumn As String = PartyKeyColumn(partyType)
                        Dim nameColumn As String = PartyNameColumn(partyType)
                        cmd.CommandText = "SELECT OBJECT_ID('dbo." & table & "','U')"
                        If IsDBNull(cmd.ExecuteScalar()) Then Continue For
                        cmd.CommandText = "SELECT COL_LENGTH('dbo." & table & "','" & nameColumn & "')"
                        Dim hasNameColumn As Boolean = Not IsDBNull(cmd.ExecuteScalar())
                        Dim group As Integer? = PartyGroup(cmd, PartyRole(partyType))
                        If Not group.HasValue Then Continue For
                        ' الشرط الافتراضي: كل الأطراف
                        Dim condition As String = "1=1"
                        If partyType = PartyCustomer Then
                            ' العميل بياخد حساب تفصيلي لو آجل أو عنده افتتاحي أو رصيد في الكشف، حسب الأعمدة الموجودة
                            cmd.CommandText = "SELECT CASE WHEN COL_LENGTH('dbo.Customer','PaymentMethodCode') IS NULL" & vbCrLf &
                                              "THEN 0 ELSE 1 END + CASE WHEN COL_LENGTH('dbo.Customer','OpeningBalance') IS NULL" & vbCrLf &
                                              "THEN 0 ELSE 2 END + CASE WHEN COL_LENGTH('dbo.Customer','CustomerID') IS NULL OR OBJECT_ID('dbo.LedgerBook','U') IS NULL" & vbCrLf &
                                              "THEN 0 ELSE 4 END + CASE WHEN OBJECT_ID('dbo.AccountingCutover','U') IS NULL THEN 0 ELSE 8 END"
                            Dim flags As Integer = CInt(cmd.ExecuteScalar())
                            If (flags And 4) = 4 Then
                                ' This separate command shares the connection and transaction.
                                ' #pa_ledger is a session temp table, so later queries on cmd can
                                ' read it.
                                Using helper As New SqlClient.SqlCommand("", con, tx)
                                    helper.CommandTimeout = commandTimeout
                                    ' This collects customer codes whose ledger nets to non-zero.
                                    ' When the cutover table exists, it also collects codes whose
                                    ' net before the start date is non-zero, using 1900-01-01 when
                                    ' no cutover row is found.
                                    helper.CommandText = "IF OBJECT_ID('tempdb..#pa_ledger') IS NOT NULL DROP TABLE #pa_ledger;" & vbCrLf &
                                        "SELECT LTRIM(RTRIM(ISNULL(lb.PartyID,''))) AS Code INTO #pa_ledger FROM dbo.LedgerBook lb WITH (READCOMMITTED)" &
                                        If((flags And 8) = 8, " LEFT JOIN dbo.AccountingCutover cut ON cut.ID=1", "") &
                                        " GROUP BY LTRIM(RTRIM(ISNULL(lb.PartyID,''))) HAVING SUM(ISNULL(lb.Credit,0))-SUM(ISNULL(lb.Debit,0))<>0" &
                                        If((flags And 8) = 8, " OR SUM(CASE WHEN lb.[Date]<ISNULL(cut.StartDate,'19000101') THEN ISNULL(lb.Credit,0)-ISNULL(lb.Debit,0) ELSE 0 END)<>0", "")
                                    helper.ExecuteNonQuery()
                                End Using
                            End If
                            ' For example, flags 3 gives "(1=0 OR s.PaymentMethodCode=4 OR
                            ' ISNULL(s.OpeningBalance,0)<>0)". Flags 0 gives "(1=0)", so no
                            ' customer gets an account.
                            condition = "(1=0" &
                                        If((flags And 1) = 1, " OR s.PaymentMethodCode=" & CustomerPaymentMethodCredit.ToString(), "") &
                                        If((flags And 2) = 2, " OR ISNULL(s.OpeningBalance,0)<>0", "") &
                                        If((flags And 4) = 4, " OR LTRIM(RTRIM(ISNULL(s.CustomerID,''))) IN(SELECT Code FROM #pa_ledger)", "") & ")"
                        ElseIf partyType = PartyExpense AndAlso hasNameColumn Then
                            ' بند المرتبات مستثنى من الحسابات التفصيلية.
                            SetParam(cmd, "@pa_payroll", "مرتبات الموظفين")
                            ' The payroll expense row is excluded by its trimmed name. Without a
                            ' name column, every expense is included.
                            condition = "LTRIM(RTRIM(ISNULL(s.ExpenseName,N'')))<>@pa_payroll"
                        End If
                        SetParam(cmd, "@pa_type", partyType)
                        ' Unmapped parties are read in key order under UPDLOCK,HOLDLOCK, so
                        ' accounts are created in ID order.
                        Dim missing As DataTable = AccountingAutomationHelper.AutoRead(cmd,
                            "SELECT s." & keyColumn & " AS ID FROM dbo." & table & " s WHERE " & condition &
                            " AND NOT EXISTS(SELECT 1 FROM dbo.AccountingPartyAccount p WITH(UPDLOCK,HOLDLOCK)" &
                            " WHERE p.PartyType=@pa_type AND p.PartyID=s." & keyColumn & ") ORDER BY s." & keyColumn)
                        ' The unclassified expense account is created once if absent and counted.
                        ' It has no OperatingExpense row, so the missing-party query never returns
                        ' it.
                        If partyType = PartyExpense AndAlso ExistingPartyAccount(cmd, PartyExpense, 0) = 0 Then
                            CreatePartyAccount(cmd, PartyExpense, 0, group.Value)
                            created += 1
                        End If
                        For Each keyRow As DataRow In missing.Rows
                            CreatePartyAccount(cmd, partyType, CInt(keyRow("ID")), group.Value)
                        Next
                        created += missing.Rows.Count
                        ' Name syncing needs the name column, so types without it stop after
                        ' creating accounts.
                        If Not hasNameColumn Then Continue For
                        SetParam(cmd, "@pa_type", partyType)
                        ' This renames mapped accounts only where the party's trimmed name is
                        ' non-blank and differs from the account name after trimming and cutting
                        ' to 150 characters. No journal is touched.
                        cmd.CommandText = "UPDATE a SET Name=LEFT(LTRIM(RTRIM(s." & nameColumn & ")),150)" & vbCrLf &
                                          "FROM dbo.AccountingAccount a JOIN dbo.AccountingPartyAccount p" & vbCrLf &
                                          "ON p.AccountID=a.AccountID AND p.PartyType=@pa_type" & vbCrLf &
                                          "JOIN dbo." & table & " s ON s." & keyColumn & "=p.PartyID" & vbCrLf &
                                          "WHERE LTRIM(RTRIM(ISNULL(s." & nameColumn & ",N''))) <> N''" & vbCrLf &
                                          "AND a.Name<>LEFT(LTRIM(RTRIM(s." & nameColumn & ")),150)"
                        cmd.ExecuteNonQuery()
                    Next
                    tx.Commit()
                    ' The result counts accounts created across all types, including the
                    ' unclassified expense account.
                    Return created
                End Using
            End Using
        End Using
    End Function

End Module

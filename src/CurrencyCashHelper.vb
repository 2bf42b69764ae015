' Keeps foreign-currency cash accounts (FinanceAccount rows with AccountType 4), each holding a
' foreign amount in ForeignBalance and its EGP book value in CurrentBalance. Every balance change
' goes through PostCurrencyCashMovement inside a transaction the caller owns. The public entry
' points open a connection and transaction, run EnsureMoneyIsHere, lock rows through LockAccount,
' post one or more movements and then commit. Outgoing EGP value follows the account's average
' cost, while incoming value is supplied by the caller. A reversal points back to its original
' through ReversalOfID, and a unique filtered index allows only one reversal per movement.
Imports System.Data.SqlClient

Public Module CurrencyCashHelper

    ''' <summary>
    ''' Type codes this module writes itself. The other codes known to GetCurrencyMovementTypeName
    ''' (SALE, CHANGE, SHIFT and so on) are only labelled here, never posted.
    ''' </summary>
    Public Const CurrencyMovementOpening As String = "OPENING"
    Public Const CurrencyMovementTransfer As String = "TRANSFER"
    Public Const CurrencyMovementReversal As String = "REVERSAL"
    Public Const CurrencyMovementCountDiff As String = "COUNT_DIFF"
    Public Const CurrencyMovementPayout As String = "PAYOUT"

    ''' <summary>
    ''' ReverseCurrencyMovement accepts only these types, matched case-sensitively against the
    ''' stored MovementType. REVERSAL is absent, and reversal rows are also rejected earlier through
    ''' their ReversalOfID. EXCHANGE and PAYOUT get their own reversal paths because they also touch
    ''' EGP finance records.
    ''' </summary>
    Public ReadOnly ReversibleCurrencyMovementTypes() As String = {
        CurrencyMovementOpening, CurrencyMovementTransfer, "EXCHANGE",
        CurrencyMovementCountDiff, CurrencyMovementPayout}

    ''' <summary>
    ''' PayFromCurrency trims and upper-cases the caller's key before testing it against this list,
    ''' so "supplier " is accepted.
    ''' </summary>
    Public ReadOnly CurrencyPayoutTargetTypes() As String = {"SUPPLIER", "OTHER", "EMPLOYEE"}

    ''' <summary>
    ''' Trims and upper-cases the code before matching, so " payout " gets the PAYOUT label. Any
    ''' unknown code comes back exactly as passed, including Nothing and untrimmed text.
    ''' </summary>
    Public Function GetCurrencyMovementTypeName(ByVal movementType As String) As String
        Select Case (If(movementType, "")).Trim().ToUpperInvariant()
            Case "OPENING" : Return "رصيد افتتاحي"
            Case "TRANSFER" : Return "تحويل"
            Case "SALE" : Return "تحصيل بيع"
            Case "CHANGE" : Return "باقي للعميل"
            Case "RETURN" : Return "مرتجع"
            Case "RETURN_CANCEL" : Return "إلغاء مرتجع"
            Case "REVERSAL" : Return "إلغاء حركة"
            Case "COUNT_DIFF" : Return "فرق جرد"
            Case "PAYOUT" : Return "صرف"
            Case "EXCHANGE" : Return "تصريف عملة"
            Case "SHIFT" : Return "تسليم وردية"
            Case "SHIFT_DIFF" : Return "فرق عدّ الدرج"
            Case Else : Return movementType
        End Select
    End Function

    ''' <summary>
    ''' Snapshot of one account row read under lock. Its values stay reliable only while the locking
    ''' transaction is open.
    ''' </summary>
    Private Class CashAccountState
        Public AccountID As Integer
        Public CurrencyCode As String
        Public ForeignBalance As Decimal
        Public BookValueEgp As Decimal
        Public IsActive As Boolean
        Public OwnerWarehouseID As Integer
        Public Name As String
    End Class

    ''' <summary>
    ''' UPDLOCK with HOLDLOCK keeps the row locked until the caller's transaction ends, so the
    ''' balances read here cannot change before the posting UPDATE runs. An id that is missing, or
    ''' that belongs to another AccountType, throws. Locking the same id twice in one transaction
    ''' costs nothing, because the lock is already held. NULL book value reads as 0, NULL IsActive
    ''' as active and NULL owner as 0.
    ''' </summary>
    Private Function LockAccount(ByVal cn As SqlConnection, ByVal tr As SqlTransaction,
                                 ByVal accountId As Integer) As CashAccountState
        Using cmd As New SqlCommand(
            "SELECT AccountID, CurrencyCode, ForeignBalance, ISNULL(CurrentBalance, 0), ISNULL(IsActive, 1), ISNULL(OwnerWarehouseID, 0), AccountName
FROM dbo.FinanceAccount WITH (UPDLOCK, HOLDLOCK) WHERE AccountID = @ID AND AccountType = 4", cn, tr)
            cmd.Parameters.AddWithValue("@ID", accountId)
            Using rd = cmd.ExecuteReader()
                If Not rd.Read() Then Throw New InvalidOperationException("خزنة العملة رقم " & accountId & " مش موجودة.")
                Return New CashAccountState With {
                    .AccountID = rd.GetInt32(0), .CurrencyCode = rd.GetString(1),
                    .ForeignBalance = rd.GetDecimal(2), .BookValueEgp = rd.GetDecimal(3),
                    .IsActive = Convert.ToBoolean(rd(4)), .OwnerWarehouseID = Convert.ToInt32(rd(5)),
                    .Name = rd.GetString(6)}
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Core posting step, used by every operation in this module, that never opens or commits a
    ''' transaction. A zero fromAccountId means money only comes in, and a zero toAccountId means it
    ''' only goes out. The EGP value actually moved is returned through egpMoved. A negative
    ''' forcedOutgoingEgp (callers pass decimal.MinusOne) means the outgoing side uses average cost.
    ''' A positive reversalOfId links the new row to the movement it undoes. Returns the new
    ''' CurrencyCashMovement ID.
    ''' </summary>
    Friend Function PostCurrencyCashMovement(ByVal cn As SqlConnection, ByVal tr As SqlTransaction,
                                             ByVal movementType As String, ByVal currencyCode As String,
                                             ByVal fromAccountId As Integer, ByVal toAccountId As Integer,
                                             ByVal foreignAmount As Decimal, ByVal incomingEgpAmount As Decimal,
                                             ByVal sourceType As String, ByVal sourceId As Integer?,
                                             ByVal shiftId As Integer?, ByVal notes As String,
                                             ByRef egpMoved As Decimal,
                                             Optional ByVal forcedOutgoingEgp As Decimal = -1D,
                                             Optional ByVal reversalOfId As Long = 0) As Long
        Dim normalizedCurrency As String = (If(currencyCode, "")).Trim().ToUpperInvariant()
        ' Rounds to the 4 decimals of the decimal(18,4) columns before validating, so 0.00004
        ' becomes 0 and is rejected.
        foreignAmount = Math.Round(foreignAmount, 4)
        If foreignAmount <= 0 Then Throw New InvalidOperationException("المبلغ لازم يكون أكبر من صفر.")
        ' At least one side is required. A source that equals the destination is refused, since it
        ' would change nothing but still write a row.
        If fromAccountId <= 0 AndAlso toAccountId <= 0 Then Throw New InvalidOperationException("اختار الخزنة.")
        If fromAccountId > 0 AndAlso fromAccountId = toAccountId Then
            Throw New InvalidOperationException("الخزنة المحوّل منها هي نفس المحوّل ليها.")
        End If

        Dim accounts As New Dictionary(Of Integer, CashAccountState)()
        Dim accountId As Integer
        ' Zero ids are skipped, and the remaining accounts are locked in ascending id order. Two
        ' opposite transfers (A to B and B to A) therefore request their locks in the same order
        ' instead of deadlocking.
        For Each accountId In (New Integer() {fromAccountId, toAccountId}).Where(Function(x) x > 0).OrderBy(Function(x) x)
            accounts(accountId) = LockAccount(cn, tr, accountId)
        Next
        For Each state In accounts.Values
            ' Every touched account must hold the requested currency (case-insensitive) and be
            ' active. Money can never move between different currencies through this method.
            If Not String.Equals(state.CurrencyCode, normalizedCurrency, StringComparison.OrdinalIgnoreCase) Then
                Throw New InvalidOperationException("«" & state.Name & "» خزنة " & state.CurrencyCode & " مش " & normalizedCurrency & ".")
            End If
            If Not state.IsActive Then Throw New InvalidOperationException("«" & state.Name & "» ملغية.")
        Next

        If fromAccountId > 0 Then
            Dim fromState = accounts(fromAccountId)
            ' Only the outgoing side needs funds. Incoming-only movements have no balance check.
            If fromState.ForeignBalance < foreignAmount Then
                Throw New InvalidOperationException("رصيد «" & fromState.Name & "» " & fromState.ForeignBalance.ToString("0.##") & " " & normalizedCurrency & " ومش كفاية لـ " & foreignAmount.ToString("0.##") & ".")
            End If
            ' Example: a balance of 1000 USD with a book value of 48,500 EGP, moving 200, gives
            ' 48,500 × 200 / 1000 = 9,700. Moving the whole balance takes the exact book value, so
            ' no rounding remainder is left behind. A forced value of 0 or more overrides the
            ' calculation, and incomingEgpAmount is ignored whenever a source exists.
            egpMoved = If(forcedOutgoingEgp >= 0D,
                          Math.Round(forcedOutgoingEgp, 2, MidpointRounding.AwayFromZero),
                          If(fromState.ForeignBalance = foreignAmount,
                             fromState.BookValueEgp,
                             Math.Round(fromState.BookValueEgp * foreignAmount / fromState.ForeignBalance, 2, MidpointRounding.AwayFromZero)))
        Else
            ' Incoming-only movements take the caller's EGP value rounded to 2 places. A value of
            ' 0.004 rounds to 0 and throws, in line with the table's CHECK on amounts.
            egpMoved = Math.Round(incomingEgpAmount, 2, MidpointRounding.AwayFromZero)
            If egpMoved <= 0 Then Throw New InvalidOperationException("قيمة الحركة بالجنيه لازم تكون أكبر من صفر.")
        End If

        ' Both sides receive the same @E, so a transfer keeps total book value constant while
        ' carrying cost from one account to the other. On a one-sided movement the missing side is
        ' 0: its UPDATE targets AccountID 0, and NULLIF stores that side as NULL in the movement
        ' row.
        Using cmd As New SqlCommand("
UPDATE dbo.FinanceAccount SET ForeignBalance = ForeignBalance - @F, CurrentBalance = ISNULL(CurrentBalance, 0) - @E WHERE AccountID = @From;
UPDATE dbo.FinanceAccount SET ForeignBalance = ForeignBalance + @F, CurrentBalance = ISNULL(CurrentBalance, 0) + @E WHERE AccountID = @To;
INSERT dbo.CurrencyCashMovement(MovementType, CurrencyCode, FromAccountID, ToAccountID, ForeignAmount, EgpAmount, Rate, SourceType, SourceID, ShiftID, Notes)
VALUES (@Type, @Code, NULLIF(@From, 0), NULLIF(@To, 0), @F, @E, @Rate, @SourceType, @SourceID, @ShiftID, @Notes);
SELECT CAST(SCOPE_IDENTITY() AS bigint);", cn, tr)
            ' Precision and scale are set explicitly so the parameter matches decimal(18,4) rather
            ' than a scale inferred from the value.
            cmd.Parameters.Add("@F", SqlDbType.Decimal).Value = foreignAmount
            cmd.Parameters("@F").Precision = 18 : cmd.Parameters("@F").Scale = 4
            cmd.Parameters.Add("@E", SqlDbType.Decimal).Value = egpMoved
            cmd.Parameters("@E").Precision = 18 : cmd.Parameters("@E").Scale = 4
            ' foreignAmount is already known to be positive, so this cannot divide by zero.
            ' Example: 9,700 / 200 = 48.5.
            cmd.Parameters.Add("@Rate", SqlDbType.Decimal).Value = Math.Round(egpMoved / foreignAmount, 6)
            cmd.Parameters("@Rate").Precision = 18 : cmd.Parameters("@Rate").Scale = 6
            cmd.Parameters.AddWithValue("@From", fromAccountId)
            cmd.Parameters.AddWithValue("@To", toAccountId)
            ' The type is stored as passed, without the trimming and upper-casing applied to the
            ' currency code.
            cmd.Parameters.AddWithValue("@Type", movementType)
            cmd.Parameters.AddWithValue("@Code", normalizedCurrency)
            cmd.Parameters.AddWithValue("@SourceType", If(Not String.IsNullOrWhiteSpace(sourceType), DirectCast(sourceType, Object), DBNull.Value))
            cmd.Parameters.AddWithValue("@SourceID", If(sourceId.HasValue, DirectCast(sourceId.Value, Object), DBNull.Value))
            cmd.Parameters.AddWithValue("@ShiftID", If(shiftId.HasValue, DirectCast(shiftId.Value, Object), DBNull.Value))
            Dim noteText As String = (If(notes, "")).Trim()
            ' Notes are trimmed and cut to 500 characters to fit nvarchar(500). Empty or blank
            ' text is stored as NULL.
            cmd.Parameters.AddWithValue("@Notes", If(noteText <> "",
                DirectCast(If(noteText.Length <= 500, noteText, noteText.Substring(0, 500)), Object),
                                                     DBNull.Value))
            ' SCOPE_IDENTITY returns the ID created by the INSERT in this batch, not one created
            ' by a trigger.
            Dim id As Long = CLng(cmd.ExecuteScalar())
            ' The link is written after the insert. The unique index on ReversalOfID makes a
            ' second reversal of the same original fail here, which throws and leaves the caller's
            ' transaction uncommitted.
            If reversalOfId > 0 Then
                Using ln As New SqlCommand("UPDATE dbo.CurrencyCashMovement SET ReversalOfID = @Orig WHERE ID = @ID", cn, tr)
                    ln.Parameters.AddWithValue("@Orig", reversalOfId)
                    ln.Parameters.AddWithValue("@ID", id)
                    ln.ExecuteNonQuery()
                End Using
            End If
            Return id
        End Using
    End Function

    ''' <summary>
    ''' Builds the schema idempotently: every statement is guarded by a COL_LENGTH, OBJECT_ID or
    ''' sys.indexes check, so rerunning it changes nothing. The finance-account and currency schemas
    ''' are ensured first because this code alters FinanceAccount. Returns True or throws.
    ''' </summary>
    Public Function EnsureCurrencyCashSchema(ByVal connectionString As String) As Boolean
        FinanceAccountHelper.EnsureFinanceAccountSchema(connectionString)
        CurrencyHelper.EnsureCurrencySchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The new columns are added in a batch of their own. The next batch indexes them and
            ' compiles only after they exist.
            Using cmd As New SqlCommand("
IF COL_LENGTH('dbo.FinanceAccount', 'CurrencyCode') IS NULL
    ALTER TABLE dbo.FinanceAccount ADD CurrencyCode nvarchar(3) NULL;
IF COL_LENGTH('dbo.FinanceAccount', 'ForeignBalance') IS NULL
    ALTER TABLE dbo.FinanceAccount ADD ForeignBalance decimal(18,4) NOT NULL CONSTRAINT DF_FinanceAccount_ForeignBalance DEFAULT(0);
IF COL_LENGTH('dbo.FinanceAccount', 'LinkedPosPointID') IS NULL
    ALTER TABLE dbo.FinanceAccount ADD LinkedPosPointID int NULL;", cn)
                cmd.ExecuteNonQuery()
            End Using
            ' The filtered unique index allows at most one drawer per point of sale and currency,
            ' while safes (LinkedPosPointID NULL) are unlimited. The movement table's CHECKs
            ' require a positive foreign amount, a non-negative EGP amount and at least one
            ' account side.
            Using cmd As New SqlCommand("
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_FinanceAccount_PosCurrency' AND object_id = OBJECT_ID(N'dbo.FinanceAccount'))
    CREATE UNIQUE INDEX UX_FinanceAccount_PosCurrency ON dbo.FinanceAccount(LinkedPosPointID, CurrencyCode)
    WHERE LinkedPosPointID IS NOT NULL AND CurrencyCode IS NOT NULL;

IF OBJECT_ID(N'dbo.CurrencyCashMovement', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.CurrencyCashMovement(
        ID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_CurrencyCashMovement PRIMARY KEY,
        MovementDate datetime NOT NULL CONSTRAINT DF_CurrencyCashMovement_Date DEFAULT(GETDATE()),
        MovementType nvarchar(20) NOT NULL,
        CurrencyCode nvarchar(3) NOT NULL,
        FromAccountID int NULL,
        ToAccountID int NULL,
        ForeignAmount decimal(18,4) NOT NULL,
        EgpAmount decimal(18,4) NOT NULL,
        Rate decimal(18,6) NOT NULL,
        SourceType nvarchar(20) NULL,
        SourceID int NULL,
        ShiftID int NULL,
        Notes nvarchar(500) NULL,
        AccountingPosted bit NOT NULL CONSTRAINT DF_CurrencyCashMovement_Posted DEFAULT(0),
        CreatedAt datetime NOT NULL CONSTRAINT DF_CurrencyCashMovement_CreatedAt DEFAULT(GETDATE()),
        ByEmployeeID int NULL CONSTRAINT DF_CurrencyCashMovement_ByEmployeeID DEFAULT(" & UserTrackingHelper.ByEmployeeDefaultSql & "),
        CONSTRAINT CK_CurrencyCashMovement_Amount CHECK (ForeignAmount > 0 AND EgpAmount >= 0),
        CONSTRAINT CK_CurrencyCashMovement_Side CHECK (FromAccountID IS NOT NULL OR ToAccountID IS NOT NULL));
    CREATE INDEX IX_CurrencyCashMovement_From ON dbo.CurrencyCashMovement(FromAccountID, MovementDate);
    CREATE INDEX IX_CurrencyCashMovement_To ON dbo.CurrencyCashMovement(ToAccountID, MovementDate);
END;", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Returns every AccountType 4 account with its currency symbol, a safe/drawer label taken from
    ''' LinkedPosPointID, and the linked point-of-sale name. TodayValueEgp is ForeignBalance times
    ''' the current Currency.Rate, so it is 0 when no rate exists. Rows are sorted by currency, then
    ''' safes before drawers, then name. Passing includeInactive False keeps rows whose IsActive is
    ''' 1 or NULL.
    ''' </summary>
    Public Function LoadCurrencyCashAccounts(ByVal connectionString As String, Optional ByVal includeInactive As Boolean = True) As DataTable
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
SELECT f.AccountID, ISNULL(f.AccountCode, N'') AS AccountCode, f.AccountName, f.CurrencyCode,
       ISNULL(c.Symbol, N'') AS Symbol,
       CASE WHEN f.LinkedPosPointID IS NULL THEN N'خزنة' ELSE N'درج' END AS KindText,
       ISNULL(f.LinkedPosPointID, 0) AS LinkedPosPointID, ISNULL(p.AccountName, N'') AS PosPointName,
       f.ForeignBalance, ISNULL(f.CurrentBalance, 0) AS BookValueEgp,
       ISNULL(c.Rate, 0) AS TodayRate,
       CAST(f.ForeignBalance * ISNULL(c.Rate, 0) AS decimal(18,2)) AS TodayValueEgp,
       ISNULL(f.IsActive, 1) AS IsActive, ISNULL(f.OwnerWarehouseID, 0) AS OwnerWarehouseID
FROM dbo.FinanceAccount f
LEFT JOIN dbo.Currency c ON c.CurrencyCode = f.CurrencyCode
LEFT JOIN dbo.FinanceAccount p ON p.AccountID = f.LinkedPosPointID
WHERE f.AccountType = 4" & If(includeInactive, "", " AND ISNULL(f.IsActive, 1) = 1") & "
ORDER BY f.CurrencyCode, CASE WHEN f.LinkedPosPointID IS NULL THEN 0 ELSE 1 END, f.AccountName, f.AccountID", cn)
                Using da As New SqlDataAdapter(cmd) : da.Fill(dt) : End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Public entry: checks that master data may be edited on this database, normalizes the code,
    ''' requires a name and then runs the core in its own transaction. An exception before Commit
    ''' leaves nothing written.
    ''' </summary>
    Public Function CreateCurrencyCashAccount(ByVal connectionString As String, ByVal currencyCode As String,
                                              ByVal linkedPosPointId As Integer, ByVal accountName As String,
                                              Optional ByVal ownerWarehouseId As Integer = 0) As Integer
        BranchReadOnlyHelper.EnsureMasterDataEditableHere(connectionString, "إضافة خزن العملات")
        Dim code As String = (If(currencyCode, "")).Trim().ToUpperInvariant()
        Dim name As String = (If(accountName, "")).Trim()
        If name = "" Then Throw New InvalidOperationException("اكتب اسم الخزنة.")
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr = cn.BeginTransaction()
                Dim newId = CreateCurrencyCashAccountCore(cn, tr, code, linkedPosPointId, name, ownerWarehouseId)
                tr.Commit()
                Return newId
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs inside the caller's transaction. The currency must exist in dbo.Currency. For a drawer,
    ''' the owner warehouse is always taken from the point-of-sale row (AccountType 1), overriding
    ''' the ownerWarehouseId argument. A new drawer is also refused when one already exists for the
    ''' same point of sale and currency.
    ''' </summary>
    Private Function CreateCurrencyCashAccountCore(ByVal cn As SqlConnection, ByVal tr As SqlTransaction,
                                                   ByVal code As String, ByVal linkedPosPointId As Integer,
                                                   ByVal name As String, ByVal ownerWarehouseId As Integer) As Integer
        Using chk As New SqlCommand("SELECT COUNT(*) FROM dbo.Currency WHERE CurrencyCode = @C", cn, tr)
            chk.Parameters.AddWithValue("@C", code)
            If CInt(chk.ExecuteScalar()) = 0 Then Throw New InvalidOperationException("العملة " & code & " مش موجودة في «العملات وأسعار الصرف».")
        End Using
        If linkedPosPointId > 0 Then
            Using pos As New SqlCommand("SELECT ISNULL(OwnerWarehouseID, 0) FROM dbo.FinanceAccount WHERE AccountID = @P AND AccountType = 1", cn, tr)
                pos.Parameters.AddWithValue("@P", linkedPosPointId)
                Dim owner = pos.ExecuteScalar()
                ' ExecuteScalar returns Nothing only when no such row exists. A point of sale with
                ' a NULL owner yields 0 through ISNULL and passes.
                If owner Is Nothing Then Throw New InvalidOperationException("نقطة البيع مش موجودة.")
                ownerWarehouseId = Convert.ToInt32(owner)
            End Using
            ' The range lock from UPDLOCK with HOLDLOCK makes a concurrent creator of the same
            ' pair wait until this transaction ends, and then see this row.
            Using dup As New SqlCommand("SELECT COUNT(*) FROM dbo.FinanceAccount WITH (UPDLOCK, HOLDLOCK) WHERE AccountType = 4 AND LinkedPosPointID = @P AND CurrencyCode = @C", cn, tr)
                dup.Parameters.AddWithValue("@P", linkedPosPointId)
                dup.Parameters.AddWithValue("@C", code)
                If CInt(dup.ExecuteScalar()) > 0 Then Throw New InvalidOperationException("نقطة البيع دي عندها درج " & code & " بالفعل.")
            End Using
        End If
        ' Examples: a USD safe gets base code "FX-USD-SAFE", and a USD drawer for point of sale 7
        ' gets "FX-USD-POS-7".
        Dim baseCode As String = "FX-" & code & If(linkedPosPointId > 0, "-POS-" & linkedPosPointId.ToString(), "-SAFE")
        ' Appends -2, -3 and so on until the code is unused. If FX-USD-SAFE and FX-USD-SAFE-2
        ' already exist, the new account gets FX-USD-SAFE-3. Every new account starts active with
        ' zero foreign and EGP balances.
        Using cmd As New SqlCommand("
DECLARE @Code nvarchar(50) = @BaseCode, @n int = 1;
WHILE EXISTS (SELECT 1 FROM dbo.FinanceAccount WITH (UPDLOCK, HOLDLOCK) WHERE AccountCode = @Code)
BEGIN
    SET @n += 1;
    SET @Code = @BaseCode + N'-' + CONVERT(nvarchar(10), @n);
END;
INSERT dbo.FinanceAccount(AccountType, AccountCode, AccountName, CurrentBalance, IsActive, Notes, OwnerWarehouseID, CurrencyCode, ForeignBalance, LinkedPosPointID)
VALUES (4, @Code, @Name, 0, 1, NULL, @Owner, @Currency, 0, @Pos);
SELECT CAST(SCOPE_IDENTITY() AS int);", cn, tr)
            cmd.Parameters.AddWithValue("@BaseCode", baseCode)
            ' Names are cut to 150 characters, the same limit UpdateCurrencyCashAccount applies.
            cmd.Parameters.AddWithValue("@Name", If(name.Length > 150, name.Substring(0, 150), name))
            ' An owner of 0 is stored as NULL. LockAccount reads NULL back as 0, which
            ' EnsureMoneyIsHere treats as not branch-owned.
            cmd.Parameters.AddWithValue("@Owner", If(ownerWarehouseId > 0, DirectCast(ownerWarehouseId, Object), DBNull.Value))
            cmd.Parameters.AddWithValue("@Currency", code)
            cmd.Parameters.AddWithValue("@Pos", If(linkedPosPointId > 0, DirectCast(linkedPosPointId, Object), DBNull.Value))
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Creates every missing drawer for each active point of sale and each active currency in one
    ''' transaction, so either all of them are created or none. Three system accounts are excluded
    ''' by code. Returns the new ids, or an empty list when nothing is missing.
    ''' </summary>
    Public Function CreateMissingPosCurrencyDrawers(ByVal connectionString As String) As List(Of Integer)
        BranchReadOnlyHelper.EnsureMasterDataEditableHere(connectionString, "إضافة أدراج العملات")
        Dim created As New List(Of Integer)
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr = cn.BeginTransaction()
                Using cmd As New SqlCommand("
SELECT p.AccountID AS PosID, p.AccountName AS PosName, c.CurrencyCode, c.NameAr
FROM dbo.FinanceAccount p
CROSS JOIN dbo.Currency c
WHERE p.AccountType = 1 AND ISNULL(p.IsActive, 1) = 1 AND c.IsActive = 1
  AND ISNULL(p.AccountCode, N'') NOT IN (N'SYS-CASH-TRANSIT', N'SYS-BRANCH-TRANSIT', N'SYS-BRANCH-CURRENT')
  AND NOT EXISTS (SELECT 1 FROM dbo.FinanceAccount d WITH (UPDLOCK, HOLDLOCK)
                  WHERE d.AccountType = 4 AND d.LinkedPosPointID = p.AccountID AND d.CurrencyCode = c.CurrencyCode)
ORDER BY p.AccountID, c.SortOrder", cn, tr)
                    Using da As New SqlDataAdapter(cmd) : da.Fill(dt) : End Using
                End Using
                ' Rows arrive ordered by point of sale and then currency SortOrder, so the ids are
                ' created in that order. The core repeats the currency and duplicate checks for
                ' each row. The owner argument 0 is replaced by the point of sale's owner.
                For Each r As DataRow In dt.Rows
                    Dim name As String = "درج " & Convert.ToString(r("NameAr")).Trim() & " - " & Convert.ToString(r("PosName")).Trim()
                    created.Add(CreateCurrencyCashAccountCore(cn, tr, Convert.ToString(r("CurrencyCode")),
                                                              Convert.ToInt32(r("PosID")), name, 0))
                Next
                tr.Commit()
            End Using
        End Using
        Return created
    End Function

    ''' <summary>
    ''' Renames an account and sets its active flag. The check and the update run in one batch
    ''' without an explicit transaction. THROW 50001 reaches the caller as a SqlException when
    ''' deactivating an account whose ForeignBalance is not zero. An id that is not AccountType 4
    ''' updates nothing and raises no error.
    ''' </summary>
    Public Sub UpdateCurrencyCashAccount(ByVal connectionString As String, ByVal accountId As Integer,
                                         ByVal accountName As String, ByVal isActive As Boolean)
        BranchReadOnlyHelper.EnsureMasterDataEditableHere(connectionString, "تعديل خزن العملات")
        Dim name As String = (If(accountName, "")).Trim()
        If name = "" Then Throw New InvalidOperationException("اكتب اسم الخزنة.")
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
IF @Active = 0 AND EXISTS (SELECT 1 FROM dbo.FinanceAccount WHERE AccountID = @ID AND ForeignBalance <> 0)
    THROW 50001, N'الخزنة فيها رصيد؛ حوّله لخزنة تانية قبل ما تلغيها.', 1;
UPDATE dbo.FinanceAccount SET AccountName = @Name, IsActive = @Active WHERE AccountID = @ID AND AccountType = 4;", cn)
                cmd.Parameters.AddWithValue("@ID", accountId)
                cmd.Parameters.AddWithValue("@Name", If(name.Length > 150, name.Substring(0, 150), name))
                cmd.Parameters.AddWithValue("@Active", isActive)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Pays out foreign cash to a supplier, employee or other party. Inside one transaction it
    ''' checks branch ownership, locks the source and checks funds, then writes an EGP finance
    ''' movement with its legacy entries. It next posts a PAYOUT currency movement whose SourceID is
    ''' that finance movement, and finally records the agreed EGP value in RefEgpAmount. Returns the
    ''' currency movement ID.
    ''' </summary>
    Public Function PayFromCurrency(ByVal connectionString As String, ByVal fromAccountId As Integer,
                                    ByVal foreignAmount As Decimal, ByVal egpValue As Decimal,
                                    ByVal targetTypeKey As String, ByVal targetId As Integer?,
                                    ByVal targetCode As String, ByVal targetName As String,
                                    ByVal reason As String, ByVal notes As String, ByVal userId As String) As Long
        Dim targetKey As String = (If(targetTypeKey, "")).Trim().ToUpperInvariant()
        If Not CurrencyPayoutTargetTypes.Contains(targetKey) Then
            Throw New InvalidOperationException("الصرف بالعملة لمورد أو مصروف أو موظف بس.")
        End If
        If String.IsNullOrWhiteSpace(targetName) Then Throw New InvalidOperationException("اختار الطرف اللي هيستلم.")
        If foreignAmount <= 0 Then Throw New InvalidOperationException("اكتب المبلغ بالعملة.")
        ' The agreed EGP value is rounded to 2 places before the positivity check, so 0.004 is
        ' rejected.
        egpValue = Math.Round(egpValue, 2, MidpointRounding.AwayFromZero)
        If egpValue <= 0 Then Throw New InvalidOperationException("اكتب القيمة بالجنيه.")
        If String.IsNullOrWhiteSpace(reason) Then
            ' Default reasons: SUPPLIER and OTHER get their own text, and every other allowed key
            ' (EMPLOYEE) gets the generic one.
            reason = If(targetKey = "SUPPLIER", "دفعة مورد", If(targetKey = "OTHER", "مصروف عام", "أخرى"))
        End If

        ' Branch detection runs before the connection opens, and is passed to EnsureMoneyIsHere so
        ' branch databases skip the ownership check.
        Dim isBranch As Boolean = BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr = cn.BeginTransaction()
                EnsureMoneyIsHere(isBranch, cn, tr, fromAccountId)
                Dim fromState = LockAccount(cn, tr, fromAccountId)
                If fromState.ForeignBalance < foreignAmount Then
                    Throw New InvalidOperationException("رصيد «" & fromState.Name & "» " & fromState.ForeignBalance.ToString("0.##") & " " & fromState.CurrencyCode & " ومش كفاية.")
                End If
                Dim req As New FinanceMovementSaveRequest With {
                    .MovementDate = DateTime.Now, .OperationName = "صرف",
                    .FromTypeKey = "CURRENCY", .FromEntityId = fromAccountId,
                    .FromEntityCode = fromState.CurrencyCode, .FromEntityName = fromState.Name,
                    .ToTypeKey = targetKey, .ToEntityId = targetId,
                    .ToEntityCode = If(targetCode, ""), .ToEntityName = targetName.Trim(),
                    .Reason = reason.Trim(), .Amount = egpValue,
                    .Notes = (foreignAmount.ToString("0.##") & " " & fromState.CurrencyCode & " @ " &
                              (egpValue / foreignAmount).ToString("0.####") & " " & notes).Trim(),
                    .UserId = If(userId, "")}
                ' The new finance movement id links both records: it becomes the legacy entry
                ' reference, formatted as "FM-000123", and the currency movement's SourceID.
                Dim movementId As Integer = FinanceMovementHelper.InsertFinanceMovementRecord(connectionString, cn, tr, req, Nothing, Nothing, Nothing)
                FinanceMovementHelper.SaveLegacyMovementEntries(cn, tr, req, "FM-" & movementId.ToString("000000"))
                Dim unusedEgp As Decimal
                ' Forced EGP is decimal.MinusOne, so EgpAmount records the account's average cost,
                ' which can differ from the agreed value. The agreed value is therefore stored
                ' separately in RefEgpAmount by the next command.
                Dim cashId As Long = PostCurrencyCashMovement(cn, tr, CurrencyMovementPayout, fromState.CurrencyCode,
                    fromAccountId, 0, foreignAmount, 0D, "FINANCE_MOVEMENT", movementId, Nothing,
                    reason.Trim() & " - " & targetName.Trim(), unusedEgp, decimal.MinusOne)
                Using refCmd As New SqlCommand("UPDATE dbo.CurrencyCashMovement SET RefEgpAmount = @E WHERE ID = @ID", cn, tr)
                    refCmd.Parameters.AddWithValue("@E", egpValue)
                    refCmd.Parameters.AddWithValue("@ID", cashId)
                    refCmd.ExecuteNonQuery()
                End Using
                tr.Commit()
                Return cashId
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns counted minus book balance. Example: with a book balance of 500, a count of 480
    ''' returns -20 and posts 20 out at average cost. A count of 510 returns +10 and posts 10 in at
    ''' today's rate. A count equal to the book balance returns 0 and writes nothing.
    ''' </summary>
    Public Function RecordCurrencyCount(ByVal connectionString As String, ByVal accountId As Integer,
                                        ByVal countedAmount As Decimal, ByVal notes As String) As Decimal
        If countedAmount < 0 Then Throw New InvalidOperationException("المعدود مينفعش يبقى بالسالب.")
        Dim isBranch As Boolean = BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr = cn.BeginTransaction()
                EnsureMoneyIsHere(isBranch, cn, tr, accountId)
                Dim data = LockAccount(cn, tr, accountId)
                Dim diff As Decimal = Math.Round(countedAmount, 4) - data.ForeignBalance
                ' Committing here ends the transaction and releases the lock taken by LockAccount,
                ' even though nothing was written.
                If diff = 0 Then tr.Commit() : Return 0
                Dim note = "جرد: المعدود " & countedAmount.ToString("0.##") & " والدفتر " & data.ForeignBalance.ToString("0.##") & If(String.IsNullOrWhiteSpace(notes), "", " - " & notes.Trim())
                Dim unusedEgp As Decimal
                If diff < 0 Then
                    PostCurrencyCashMovement(cn, tr, CurrencyMovementCountDiff, data.CurrencyCode,
                        accountId, 0, -diff, 0D, Nothing, Nothing, Nothing, note, unusedEgp, decimal.MinusOne)
                Else
                    ' زيادة: دخلت بسعر اليوم.
                    Dim todayRate As Decimal
                    Using rateCmd As New SqlCommand("SELECT ISNULL(Rate, 0) FROM dbo.Currency WHERE CurrencyCode = @C", cn, tr)
                        rateCmd.Parameters.AddWithValue("@C", data.CurrencyCode)
                        todayRate = Convert.ToDecimal(rateCmd.ExecuteScalar())
                    End Using
                    ' A missing currency row gives Nothing, which Convert.ToDecimal turns into 0.
                    ' A missing row and an unset rate are therefore both rejected, because a
                    ' surplus needs a positive EGP value.
                    If todayRate <= 0 Then
                        Throw New InvalidOperationException("سعر " & data.CurrencyCode & " مش متسجل، فالزيادة مالهاش قيمة.")
                    End If
                    PostCurrencyCashMovement(cn, tr, CurrencyMovementCountDiff, data.CurrencyCode,
                        0, accountId, diff, CurrencyHelper.ForeignToEgp(diff, todayRate), Nothing, Nothing, Nothing, note, unusedEgp, decimal.MinusOne)
                End If
                tr.Commit()
                Return diff
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Adds ReversalOfID and a filtered unique index on it, so a single original can be named by at
    ''' most one reversal row. PostCurrencyCashMovement writes this column whenever reversalOfId is
    ''' positive.
    ''' </summary>
    Public Function EnsureCurrencyReversalSchema(ByVal connectionString As String) As Boolean
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("IF COL_LENGTH('dbo.CurrencyCashMovement', 'ReversalOfID') IS NULL ALTER TABLE dbo.CurrencyCashMovement ADD ReversalOfID bigint NULL;", cn)
                cmd.ExecuteNonQuery()
            End Using
            Using cmd As New SqlCommand("IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_CurrencyCashMovement_Reversal' AND object_id = OBJECT_ID(N'dbo.CurrencyCashMovement'))
    CREATE UNIQUE INDEX UX_CurrencyCashMovement_Reversal ON dbo.CurrencyCashMovement(ReversalOfID) WHERE ReversalOfID IS NOT NULL;", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Undoes one manual movement. It reads the original under lock, rejects reversal rows, already
    ''' reversed movements and document-driven types, and checks branch ownership of both sides. It
    ''' then takes one of three paths: EXCHANGE returns the EGP, PAYOUT records the inverse finance
    ''' movement, and anything else posts the same amounts in the opposite direction.
    ''' </summary>
    Public Function ReverseCurrencyMovement(ByVal connectionString As String, ByVal movementId As Long,
                                            ByVal reason As String, ByVal userId As String) As Long
        If String.IsNullOrWhiteSpace(reason) Then Throw New InvalidOperationException("اكتب سبب الإلغاء.")
        Dim isBranch As Boolean = BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr = cn.BeginTransaction()
                Dim movementType, currencyCode As String
                Dim fromAccountId, toAccountId As Integer
                Dim foreignAmount, egpAmount As Decimal
                Dim sourceId As Integer?
                ' The lock on the original row makes a concurrent reversal of the same movement
                ' wait. Once it resumes, the subquery returns 1 and the second attempt is refused.
                Using cmd As New SqlCommand("SELECT MovementType, CurrencyCode, ISNULL(FromAccountID, 0), ISNULL(ToAccountID, 0), ForeignAmount, EgpAmount, SourceID, ReversalOfID,
       (SELECT COUNT(*) FROM dbo.CurrencyCashMovement x WHERE x.ReversalOfID = m.ID)
FROM dbo.CurrencyCashMovement m WITH (UPDLOCK, HOLDLOCK) WHERE ID = @ID", cn, tr)
                    cmd.Parameters.AddWithValue("@ID", movementId)
                    Using rd = cmd.ExecuteReader()
                        If Not rd.Read() Then Throw New InvalidOperationException("الحركة مش موجودة.")
                        movementType = rd.GetString(0) : currencyCode = rd.GetString(1)
                        fromAccountId = rd.GetInt32(2) : toAccountId = rd.GetInt32(3)
                        foreignAmount = rd.GetDecimal(4) : egpAmount = rd.GetDecimal(5)
                        sourceId = If(Not rd.IsDBNull(6), New Integer?(Convert.ToInt32(rd(6))), Nothing)
                        If Not rd.IsDBNull(7) Then Throw New InvalidOperationException("دي حركة إلغاء؛ مينفعش تتلغي.")
                        If Convert.ToInt32(rd(8)) > 0 Then Throw New InvalidOperationException("الحركة دي اتلغت قبل كده.")
                    End Using
                End Using
                If Not ReversibleCurrencyMovementTypes.Contains(movementType) Then
                    Throw New InvalidOperationException("«" & GetCurrencyMovementTypeName(movementType) & "» جاية من مستند (فاتورة، مرتجع، وردية)، وبتتصلّح من المستند نفسه.")
                End If
                ' Accounts are passed in ascending order and zero sides are ignored, matching the
                ' lock order PostCurrencyCashMovement uses.
                EnsureMoneyIsHere(isBranch, cn, tr, Math.Min(fromAccountId, toAccountId), Math.Max(fromAccountId, toAccountId))
                Dim note As String = "إلغاء «" & GetCurrencyMovementTypeName(movementType) & "» رقم " & movementId & " - " & reason.Trim()
                Dim newId As Long

                ' For EXCHANGE, SourceID points to the FinanceMovement that paid EGP to some
                ' account. That EGP is taken back from the account, a finance movement records it
                ' flowing to the currency account, and the foreign amount returns to the original
                ' source with its original EGP value. A NULL SourceID looks up MovementID 0.
                If movementType = "EXCHANGE" Then
                    Dim egpFinanceId As Integer
                    Dim egpValue As Decimal
                    Dim egpFromType As String, egpFromName As String, egpFromCode As String
                    Using refCmd As New SqlCommand("SELECT ToEntityID, Amount, ToTypeKey, ToEntityName, ISNULL(ToEntityCode, N'') FROM dbo.FinanceMovement WHERE MovementID = @F", cn, tr)
                        refCmd.Parameters.AddWithValue("@F", sourceId.GetValueOrDefault())
                        Using rd = refCmd.ExecuteReader()
                            If Not rd.Read() Then Throw New InvalidOperationException("حركة الجنيه بتاعة التصريف مش موجودة.")
                            egpFinanceId = Convert.ToInt32(rd(0))
                            egpValue = Convert.ToDecimal(rd(1))
                            egpFromType = rd.GetString(2) : egpFromName = rd.GetString(3) : egpFromCode = rd.GetString(4)
                        End Using
                    End Using
                    ' The conditional WHERE means the update touches no row when the EGP account
                    ' holds less than the amount. That throws, and the transaction is disposed
                    ' without commit, so no balance goes negative.
                    Using cmd As New SqlCommand("UPDATE dbo.FinanceAccount SET CurrentBalance = CurrentBalance - @E WHERE AccountID = @A AND ISNULL(CurrentBalance, 0) >= @E", cn, tr)
                        cmd.Parameters.AddWithValue("@E", egpValue) : cmd.Parameters.AddWithValue("@A", egpFinanceId)
                        If cmd.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("«" & egpFromName & "» مفيهاش " & egpValue.ToString("N2") & " جنيه ترجع.")
                    End Using
                    Dim currencyName As String = ""
                    Using nm As New SqlCommand("SELECT AccountName FROM dbo.FinanceAccount WHERE AccountID = @A", cn, tr)
                        nm.Parameters.AddWithValue("@A", fromAccountId)
                        currencyName = Convert.ToString(nm.ExecuteScalar())
                    End Using
                    Dim backReq As New FinanceMovementSaveRequest With {
                        .MovementDate = DateTime.Now, .OperationName = "صرف",
                        .FromTypeKey = egpFromType, .FromEntityId = egpFinanceId,
                        .FromEntityCode = egpFromCode, .FromEntityName = egpFromName,
                        .ToTypeKey = "CURRENCY", .ToEntityId = fromAccountId,
                        .ToEntityCode = currencyCode, .ToEntityName = currencyName,
                        .Reason = "إلغاء تصريف عملة", .Amount = egpValue,
                        .Notes = note, .UserId = If(userId, "")}
                    Dim backId As Integer = FinanceMovementHelper.InsertFinanceMovementRecord(connectionString, cn, tr, backReq, Nothing, Nothing, Nothing)
                    Dim unusedEgp As Decimal
                    ' The currency side becomes incoming-only into the original source. Its book
                    ' value grows by the original EgpAmount, restoring the cost the exchange
                    ' removed.
                    newId = PostCurrencyCashMovement(cn, tr, CurrencyMovementReversal, currencyCode,
                        0, fromAccountId, foreignAmount, egpAmount, "FINANCE_MOVEMENT", backId, Nothing, note, unusedEgp, decimal.MinusOne, movementId)
                ElseIf movementType = CurrencyMovementPayout Then
                    ' الأصل كان صرف بالعملة لمورد أو مصروف أو موظف: نرجّعه كتوريد من نفس الطرف.
                    Dim request As FinanceMovementSaveRequest = Nothing
                    ' The inverse finance movement runs from the original payee back to the
                    ' currency account with the original EGP Amount. The original FromEntityName
                    ' becomes the receiving name, and the reason is prefixed.
                    Using refCmd As New SqlCommand("SELECT ToTypeKey, ToEntityID, ISNULL(ToEntityCode, N''), ISNULL(ToEntityName, N''), ISNULL(Reason, N''), Amount, FromEntityName
FROM dbo.FinanceMovement WHERE MovementID = @F", cn, tr)
                        refCmd.Parameters.AddWithValue("@F", sourceId.GetValueOrDefault())
                        Using rd = refCmd.ExecuteReader()
                            If Not rd.Read() Then Throw New InvalidOperationException("حركة الصرف بالجنيه مش موجودة.")
                            request = New FinanceMovementSaveRequest With {
                                .MovementDate = DateTime.Now, .OperationName = "توريد",
                                .FromTypeKey = rd.GetString(0),
                                .FromEntityId = If(Not rd.IsDBNull(1), New Integer?(Convert.ToInt32(rd(1))), Nothing),
                                .FromEntityCode = rd.GetString(2), .FromEntityName = rd.GetString(3),
                                .ToTypeKey = "CURRENCY", .ToEntityId = fromAccountId,
                                .ToEntityCode = currencyCode, .ToEntityName = Convert.ToString(rd(6)),
                                .Reason = "إلغاء " & rd.GetString(4), .Amount = Convert.ToDecimal(rd(5)),
                                .Notes = note, .UserId = If(userId, "")}
                        End Using
                    End Using
                    Dim backId As Integer = FinanceMovementHelper.InsertFinanceMovementRecord(connectionString, cn, tr, request, Nothing, Nothing, Nothing)
                    ' Legacy entries are written as in PayFromCurrency, so the reversal shows in
                    ' the same ledgers as the payout.
                    FinanceMovementHelper.SaveLegacyMovementEntries(cn, tr, request, "FM-" & backId.ToString("000000"))
                    Dim unusedEgp As Decimal
                    newId = PostCurrencyCashMovement(cn, tr, CurrencyMovementReversal, currencyCode,
                        0, fromAccountId, foreignAmount, egpAmount, "FINANCE_MOVEMENT", backId, Nothing, note, unusedEgp, decimal.MinusOne, movementId)
                Else
                    ' المعكوس بيرجّع الحركة بالعكس.
                    Dim unusedEgp As Decimal
                    ' The sides are swapped, and the original EgpAmount is forced as the outgoing
                    ' value, so each account gets back exactly the cost it gave. Example: an
                    ' OPENING of 1000 USD at 48,000 EGP into account A becomes 1000 USD and 48,000
                    ' EGP out of A. This requires A to still hold at least 1000 USD.
                    newId = PostCurrencyCashMovement(cn, tr, CurrencyMovementReversal, currencyCode,
                        toAccountId, fromAccountId, foreignAmount, egpAmount, Nothing, Nothing, Nothing, note, unusedEgp, egpAmount, movementId)
                End If
                tr.Commit()
                Return newId
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Does nothing on a branch database. Elsewhere it locks each positive id in the order given
    ''' and refuses any account owned by a warehouse (OwnerWarehouseID &gt; 0), whose money must be
    ''' moved on that branch. The locks stay held for the caller's later steps.
    ''' </summary>
    Private Sub EnsureMoneyIsHere(ByVal isBranch As Boolean, ByVal cn As SqlConnection,
                                  ByVal tr As SqlTransaction, ByVal ParamArray accountIds() As Integer)
        If isBranch Then Exit Sub
        For Each accountId In accountIds.Where(Function(x) x > 0)
            Dim state = LockAccount(cn, tr, accountId)
            If state.OwnerWarehouseID > 0 Then
                Throw New InvalidOperationException("«" & state.Name & "» تبع فرع، وفلوسها بتتحرك من الفرع نفسه.")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opening balances come in as incoming-only movements valued by CurrencyHelper.ForeignToEgp.
    ''' The rate must be positive, and PostCurrencyCashMovement validates the amount.
    ''' </summary>
    Public Function RecordCurrencyOpeningBalance(ByVal connectionString As String, ByVal accountId As Integer,
                                                 ByVal foreignAmount As Decimal, ByVal rate As Decimal,
                                                 ByVal notes As String) As Long
        If rate <= 0 Then Throw New InvalidOperationException("اكتب سعر الصرف.")
        Dim isBranch As Boolean = BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString)
        Dim currencyCode As String
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr = cn.BeginTransaction()
                EnsureMoneyIsHere(isBranch, cn, tr, accountId)
                ' On a branch database EnsureMoneyIsHere locks nothing, so this call takes the
                ' lock there. On the main database it simply reads a row already locked.
                currencyCode = LockAccount(cn, tr, accountId).CurrencyCode
                Dim unusedEgp As Decimal
                Dim id As Long = PostCurrencyCashMovement(cn, tr, CurrencyMovementOpening,
                    currencyCode, 0, accountId, foreignAmount, CurrencyHelper.ForeignToEgp(foreignAmount, rate), Nothing, Nothing, Nothing, notes, unusedEgp, decimal.MinusOne)
                tr.Commit()
                Return id
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The transfer takes its currency from the source account, and PostCurrencyCashMovement
    ''' refuses a destination holding another currency. EGP cost follows the source's average cost.
    ''' </summary>
    Public Function TransferCurrencyCash(ByVal connectionString As String, ByVal fromAccountId As Integer,
                                         ByVal toAccountId As Integer, ByVal foreignAmount As Decimal,
                                         ByVal notes As String) As Long
        Dim isBranch As Boolean = BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString)
        Dim currencyCode As String
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr = cn.BeginTransaction()
                EnsureMoneyIsHere(isBranch, cn, tr, Math.Min(fromAccountId, toAccountId), Math.Max(fromAccountId, toAccountId))
                ' When the destination has the lower id it is locked first, keeping ascending lock
                ' order even on branch databases, where EnsureMoneyIsHere takes no locks.
                If toAccountId > 0 AndAlso toAccountId < fromAccountId Then LockAccount(cn, tr, toAccountId)
                currencyCode = LockAccount(cn, tr, fromAccountId).CurrencyCode
                Dim unusedEgp As Decimal
                Dim id As Long = PostCurrencyCashMovement(cn, tr, CurrencyMovementTransfer,
                    currencyCode, fromAccountId, toAccountId, foreignAmount, 0D, Nothing, Nothing, Nothing, notes, unusedEgp, decimal.MinusOne)
                tr.Commit()
                Return id
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Running balances are summed over the account's full history before the date filter is
    ''' applied, so the first row in range already includes the balance brought forward. Deltas are
    ''' positive when the account is ToAccountID and negative otherwise, and rows on the same date
    ''' are ordered by ID. ReversedCount marks rows that already have a reversal.
    ''' </summary>
    Public Function LoadCurrencyCashStatement(ByVal connectionString As String, ByVal accountId As Integer,
                                              ByVal dateFrom As Date, ByVal dateTo As Date) As DataTable
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
;WITH m AS (
    SELECT x.ID, x.MovementDate, x.MovementType, x.Notes, x.ByEmployeeID,
           CASE WHEN x.ToAccountID = @A THEN x.ForeignAmount ELSE -x.ForeignAmount END AS ForeignDelta,
           CASE WHEN x.ToAccountID = @A THEN x.EgpAmount ELSE -x.EgpAmount END AS EgpDelta,
           x.Rate,
           CASE WHEN x.ToAccountID = @A THEN x.FromAccountID ELSE x.ToAccountID END AS OtherAccountID
    FROM dbo.CurrencyCashMovement x
    WHERE x.FromAccountID = @A OR x.ToAccountID = @A)
SELECT m.ID, m.MovementDate, m.MovementType, m.ForeignDelta, m.EgpDelta, m.Rate,
       SUM(m.ForeignDelta) OVER (ORDER BY m.MovementDate, m.ID ROWS UNBOUNDED PRECEDING) AS ForeignAfter,
       SUM(m.EgpDelta) OVER (ORDER BY m.MovementDate, m.ID ROWS UNBOUNDED PRECEDING) AS EgpAfter,
       ISNULL(o.AccountName, N'') AS OtherAccount, ISNULL(m.Notes, N'') AS Notes, ISNULL(e.FullName, N'') AS EmployeeName,
       (SELECT COUNT(*) FROM dbo.CurrencyCashMovement z WHERE z.ReversalOfID = m.ID) AS ReversedCount
INTO #s
FROM m
LEFT JOIN dbo.FinanceAccount o ON o.AccountID = m.OtherAccountID
LEFT JOIN dbo.Employee e ON e.EmployeeID = m.ByEmployeeID;
SELECT * FROM #s WHERE MovementDate >= @From AND MovementDate < @To ORDER BY MovementDate, ID;
DROP TABLE #s;", cn)
                cmd.Parameters.AddWithValue("@A", accountId)
                cmd.Parameters.AddWithValue("@From", dateFrom.Date)
                ' The upper bound is the start of the day after dateTo with a strict less-than, so
                ' every time on dateTo is included, whatever time of day is passed.
                cmd.Parameters.AddWithValue("@To", dateTo.Date.AddDays(1))
                Using da As New SqlDataAdapter(cmd) : da.Fill(dt) : End Using
            End Using
        End Using
        Return dt
    End Function

End Module

' Replicates branch finance account balances to a master server. On the branch,
' QueueChangedBranchFinanceBalances reads safe, POS point, bank and e-wallet accounts and compares
' each with the balance and active flag last recorded in BranchFinanceBalanceSent. For each
' changed or never-sent account it queues an UPSERT outbox message and records the new values, all
' in one transaction. On the master, ApplyBranchFinanceBalancePayload merges each JSON payload
' into BranchFinanceBalance, ignoring payloads older than the stored SourceChangedAt, and
' GetBranchFinanceBalances reads that table back. EnsureSchema creates both tables before any of
' these touch them, and ResetBranchFinanceBalancesSent empties the sent record so everything is
' resent.
Imports Newtonsoft.Json
Imports System.Data.SqlClient

''' <summary>
''' Branch → Master: hat apaxa la veriyo balance-ka dhaqaaleed (safes, banks,
''' wallets...) e laanta (BranchFinanceBalance). Laanta waa wax BUUXA oo la
''' xaqiijinayaa (UPSERT by BranchWarehouseID+AccountID).
''' Master Server update wuxuu hubaa SourceChangedAt-ka branch-ka — wax duug ah
''' ma aha.
''' </summary>
Public Class BranchFinanceBalancePayload
    Public Property BranchWarehouseID As Integer
    Public Property BranchWarehouseName As String = ""
    Public Property AccountID As Integer
    Public Property AccountType As Integer
    Public Property AccountCode As String = ""
    Public Property AccountName As String = ""
    Public Property IsActive As Boolean = True
    ''' <summary>
    ''' Filled from the account row's CurrentBalance column; compared by value against
    ''' LastSentBalance, so 100 and 100.0000 count as unchanged.
    ''' </summary>
    Public Property Balance As Decimal
    ''' <summary>
    ''' Stays null until the queue step stamps it with the detection time; the master's MERGE uses
    ''' it to refuse overwriting a newer row with an older message.
    ''' </summary>
    Public Property SourceChangedAt As DateTime?
End Class

''' <summary>Safafka ay ka arkayaan master-ka (halka ganacsadeed lagu soo diray).</summary>
Public Class BranchFinanceBalanceRow
    Public Property BranchWarehouseID As Integer
    Public Property BranchName As String = ""
    Public Property AccountType As Integer
    Public Property AccountCode As String = ""
    Public Property AccountName As String = ""
    Public Property IsActive As Boolean
    Public Property Balance As Decimal
    ''' <summary>
    ''' Master-side time of the last insert or accepted update, not the branch's change time.
    ''' </summary>
    Public Property UpdatedAt As DateTime?
End Class

Public Module BranchFinanceSyncHelper

    Public Const BranchFinanceBalanceEntityType As String = "BranchFinanceBalance"

    ''' <summary>
    ''' Connection strings whose tables were already checked in this process, compared
    ''' case-insensitively; shared by every public method and guarded by SyncLock.
    ''' </summary>
    Private ReadOnly _schemaReady As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Private Sub EnsureSchema(connectionString As String)
        ' The lock covers only the check, so two first callers can both run the DDL; the IF
        ' OBJECT_ID tests mean a table that exists by then is not created again.
        SyncLock _schemaReady
            If _schemaReady.Contains(connectionString) Then Exit Sub
        End SyncLock

        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' Creates missing tables only; an existing table is never altered. The sent table is
            ' keyed by AccountID alone because it lives on one branch, while the master table keys
            ' by branch and account together.
            Using cmd As New SqlCommand("
IF OBJECT_ID(N'dbo.BranchFinanceBalanceSent', N'U') IS NULL
    CREATE TABLE dbo.BranchFinanceBalanceSent
    (
        AccountID INT NOT NULL PRIMARY KEY,
        LastSentBalance DECIMAL(18,4) NOT NULL,
        LastSentActive BIT NOT NULL,
        LastSentAt DATETIME NOT NULL
    );

IF OBJECT_ID(N'dbo.BranchFinanceBalance', N'U') IS NULL
    CREATE TABLE dbo.BranchFinanceBalance
    (
        BranchWarehouseID INT NOT NULL,
        AccountID INT NOT NULL,
        BranchWarehouseName NVARCHAR(100) NULL,
        AccountType INT NOT NULL,
        AccountCode NVARCHAR(50) NULL,
        AccountName NVARCHAR(150) NULL,
        IsActive BIT NOT NULL CONSTRAINT DF_BranchFinanceBalance_IsActive DEFAULT(1),
        Balance DECIMAL(18,4) NOT NULL CONSTRAINT DF_BranchFinanceBalance_Balance DEFAULT(0),
        SourceChangedAt DATETIME NULL,
        UpdatedAt DATETIME NOT NULL CONSTRAINT DF_BranchFinanceBalance_UpdatedAt DEFAULT(GETDATE()),
        CONSTRAINT PK_BranchFinanceBalance PRIMARY KEY (BranchWarehouseID, AccountID)
    );", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' Recorded only after the DDL succeeded, so a failed attempt is retried on the next call.
        SyncLock _schemaReady
            _schemaReady.Add(connectionString)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Branch register-kaaga xisaabteenkiisa dhaqaaleed oo dhan, tirada kasta,
    ''' halkii ay isbedel ka dhacday isbeddel kasta, ku rid outbox (upsert-ka
    ''' waddada-hagaaga la galayo naktaa). Midnimo ku qor qoraal kasocotay.
    ''' </summary>
    Public Function QueueChangedBranchFinanceBalances(connectionString As String) As Integer
        Dim profile = BranchSyncHelper.GetSyncClientProfile(connectionString)
        ' Without a profile, with sync disabled or with no branch id, nothing is read or queued
        ' and the result is 0.
        If profile Is Nothing OrElse Not profile.IsSyncEnabled OrElse profile.BranchWarehouseID <= 0 Then
            Return 0
        End If

        EnsureSchema(connectionString)

        Dim payloads As New List(Of BranchFinanceBalancePayload)()
        ' Each account type is loaded separately and its enum value is stored as the payload's
        ' integer AccountType.
        For Each accountType In New FinanceAccountType() {FinanceAccountType.Safe, FinanceAccountType.PosPoint, FinanceAccountType.Bank, FinanceAccountType.EWallet}
            For Each acctRow As DataRow In FinanceAccountHelper.GetFinanceAccountsTable(connectionString, accountType).Rows
                Dim acctCode As String = Convert.ToString(acctRow("AccountCode")).Trim()
                ' These two system account codes are excluded after trimming, regardless of case.
                If String.Equals(acctCode, "SYS-CASH-TRANSIT", StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(acctCode, "SYS-BRANCH-CURRENT", StringComparison.OrdinalIgnoreCase) Then
                    Continue For
                End If
                payloads.Add(New BranchFinanceBalancePayload With {
                    .BranchWarehouseID = profile.BranchWarehouseID,
                    .BranchWarehouseName = If(profile.BranchWarehouseName, "").Trim(),
                    .AccountID = Convert.ToInt32(acctRow("AccountID")),
                    .AccountType = CInt(accountType),
                    .AccountCode = acctCode,
                    .AccountName = Convert.ToString(acctRow("AccountName")).Trim(),
                    .IsActive = Convert.ToBoolean(acctRow("IsActive")),
                    .Balance = Convert.ToDecimal(acctRow("CurrentBalance"))
                })
            Next
        Next

        Dim queued As Integer = 0
        Using conn As New SqlConnection(connectionString)
            conn.Open()

            Dim target = BranchProductBalanceHelper.ResolveMasterReplicationTarget(conn, Nothing)
            ' With no master target or a blank address nothing is queued and the sent record is
            ' left untouched, so the same changes are detected again on a later call.
            If target Is Nothing OrElse target.ServerAddress.Trim() = "" Then Return 0

            ' AccountID to the last sent balance and active flag, loaded once before the
            ' transaction.
            Dim sentMap As New Dictionary(Of Integer, Tuple(Of Decimal, Boolean))
            Using cmd As New SqlCommand("SELECT AccountID, LastSentBalance, LastSentActive FROM dbo.BranchFinanceBalanceSent", conn)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        sentMap(reader.GetInt32(0)) = Tuple.Create(reader.GetDecimal(1), reader.GetBoolean(2))
                    End While
                End Using
            End Using

            ' Every payload queued in one run carries this same timestamp.
            Dim detectedAt As DateTime = DateTime.Now

            Using tx As SqlTransaction = conn.BeginTransaction()
                Try
                    For Each payload In payloads
                        Dim prev As Tuple(Of Decimal, Boolean) = Nothing
                        ' Example: sent 100 and active, now 100 and active, so it is skipped; now
                        ' 150, or active turned off, so it is queued. Accounts missing from the
                        ' map are always queued.
                        If sentMap.TryGetValue(payload.AccountID, prev) Then
                            If prev.Item1 = payload.Balance AndAlso prev.Item2 = payload.IsActive Then Continue For
                        End If
                        payload.SourceChangedAt = detectedAt

                        ' The entity key is branch and account joined by a bar, e.g. "3|17". Only
                        ' a positive return counts as queued, but the sent record below is updated
                        ' either way.
                        If BranchProductBalanceHelper.QueueSupersedingOutbox(conn, tx, BranchFinanceBalanceEntityType,
                                payload.BranchWarehouseID.ToString() & "|" & payload.AccountID.ToString(),
                                "UPSERT", JsonConvert.SerializeObject(payload),
                                payload.BranchWarehouseID, payload.BranchWarehouseName,
                                target.WarehouseID, target.WarehouseName, target.ServerAddress) > 0 Then
                            queued += 1
                        End If

                        ' Updating the sent record inside the same transaction ties it to the
                        ' outbox row: if anything fails both roll back and the change is detected
                        ' again next run.
                        Using upd As New SqlCommand("
UPDATE dbo.BranchFinanceBalanceSent SET LastSentBalance=@B, LastSentActive=@A, LastSentAt=GETDATE() WHERE AccountID=@ID;
IF @@ROWCOUNT = 0 INSERT INTO dbo.BranchFinanceBalanceSent (AccountID, LastSentBalance, LastSentActive, LastSentAt) VALUES (@ID, @B, @A, GETDATE());", conn, tx)
                            upd.Parameters.AddWithValue("@ID", payload.AccountID)
                            upd.Parameters.AddWithValue("@B", payload.Balance)
                            upd.Parameters.AddWithValue("@A", payload.IsActive)
                            upd.ExecuteNonQuery()
                        End Using
                    Next
                    tx.Commit()
                Catch
                    Try
                        tx.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
        ' Number of outbox rows reported as queued, which can be fewer than the accounts found
        ' changed.
        Return queued
    End Function

    ''' <summary>
    ''' Diirada: master-ka waa in loo diraa safaha/xisaabaadka cusub ee bixiya.
    ''' </summary>
    Public Sub ResetBranchFinanceBalancesSent(connectionString As String)
        ' With the table emptied, the next queue call finds no previous values and queues every
        ' eligible account.
        EnsureSchema(connectionString)
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlCommand("DELETE FROM dbo.BranchFinanceBalanceSent", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Branch Master: hel softata xisaab dhaqaale oo ka timid branch kale
    ''' (UPSERT — oo wax ka xaddida SourceChangedAt-ka duug ah).
    ''' </summary>
    Public Function ApplyBranchFinanceBalancePayload(connectionString As String, payloadJson As String) As Boolean
        Dim payload As BranchFinanceBalancePayload = Nothing
        ' Malformed JSON becomes Nothing, so the caller gets False instead of an exception.
        Try
            payload = JsonConvert.DeserializeObject(Of BranchFinanceBalancePayload)(payloadJson)
        Catch
            payload = Nothing
        End Try
        ' Both ids must be positive because together they form the master table's key.
        If payload Is Nothing OrElse payload.BranchWarehouseID <= 0 OrElse payload.AccountID <= 0 Then Return False

        EnsureSchema(connectionString)
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' HOLDLOCK keeps the match check and the write together under concurrent merges on the
            ' same key. Example: stored 10:05, incoming 10:00, so the row is left as is; incoming
            ' 10:05 or later, or either side null, and the row is overwritten.
            Using cmd As New SqlCommand("
MERGE dbo.BranchFinanceBalance WITH (HOLDLOCK) AS t
USING (SELECT @W AS BranchWarehouseID, @A AS AccountID) AS s
   ON t.BranchWarehouseID = s.BranchWarehouseID AND t.AccountID = s.AccountID
WHEN MATCHED AND (t.SourceChangedAt IS NULL OR @C IS NULL OR t.SourceChangedAt <= @C) THEN
    UPDATE SET BranchWarehouseName=@WN, AccountType=@T, AccountCode=@Code, AccountName=@Name,
               IsActive=@Active, Balance=@Balance, SourceChangedAt=@C, UpdatedAt=GETDATE()
WHEN NOT MATCHED THEN
    INSERT (BranchWarehouseID, AccountID, BranchWarehouseName, AccountType, AccountCode, AccountName, IsActive, Balance, SourceChangedAt)
    VALUES (@W, @A, @WN, @T, @Code, @Name, @Active, @Balance, @C);", conn)
                cmd.Parameters.AddWithValue("@W", payload.BranchWarehouseID)
                cmd.Parameters.AddWithValue("@A", payload.AccountID)
                cmd.Parameters.AddWithValue("@WN", If(payload.BranchWarehouseName, ""))
                cmd.Parameters.AddWithValue("@T", payload.AccountType)
                cmd.Parameters.AddWithValue("@Code", If(payload.AccountCode, ""))
                cmd.Parameters.AddWithValue("@Name", If(payload.AccountName, ""))
                cmd.Parameters.AddWithValue("@Active", payload.IsActive)
                cmd.Parameters.AddWithValue("@Balance", payload.Balance)
                ' A payload without SourceChangedAt is sent as NULL, which always passes the
                ' MATCHED condition.
                cmd.Parameters.AddWithValue("@C", If(payload.SourceChangedAt.HasValue, CType(payload.SourceChangedAt.Value, Object), DBNull.Value))
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' True means the payload was valid and the MERGE ran, even when an older timestamp left
        ' the row unchanged.
        Return True
    End Function

    ''' <summary>
    ''' Master: xisaabaadka dhaqaalaha ee laga diray ganacsadeedyada (laan
    ''' buuxda) — laga muujiyo branch kasta sida safafkiisu oo kale.
    ''' </summary>
    Public Function GetBranchFinanceBalances(connectionString As String) As List(Of BranchFinanceBalanceRow)
        EnsureSchema(connectionString)
        Dim rows As New List(Of BranchFinanceBalanceRow)()
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' ISNULL turns the nullable text columns into empty strings so the GetString calls
            ' below never meet NULL; rows come grouped by branch name, then account type, then
            ' account name.
            Using cmd As New SqlCommand("
SELECT BranchWarehouseID, ISNULL(BranchWarehouseName, N''), AccountType, ISNULL(AccountCode, N''), ISNULL(AccountName, N''), IsActive, Balance, UpdatedAt
FROM dbo.BranchFinanceBalance
ORDER BY BranchWarehouseName, AccountType, AccountName", conn)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        rows.Add(New BranchFinanceBalanceRow() With {
                            .BranchWarehouseID = reader.GetInt32(0),
                            .BranchName = reader.GetString(1),
                            .AccountType = reader.GetInt32(2),
                            .AccountCode = reader.GetString(3),
                            .AccountName = reader.GetString(4),
                            .IsActive = reader.GetBoolean(5),
                            .Balance = reader.GetDecimal(6),
                            .UpdatedAt = If(reader.IsDBNull(7), CType(Nothing, DateTime?), reader.GetDateTime(7))
                        })
                    End While
                End Using
            End Using
        End Using
        Return rows
    End Function

End Module

' Keeps each branch's customer and supplier balances visible at the centre, and returns combined
' balances. On a branch, QueueChangedBranchPartyBalances sums the local ledger through
' GetLocalPartyBalances. It compares the result with the last values it recorded in
' BranchPartyBalanceSent and queues an outbox row only for differences. On the master,
' ApplyBranchPartyBalancePayload merges each snapshot into BranchPartyBalance, where the later
' SourceChangedAt wins. The read functions add those rows to local balances for grids, a
' cross-place table and tooltips. Two process-wide dictionaries, keyed by connection string and
' guarded by SyncLock, hold the schema cache and the run throttle; EnsureSchema must run before
' either table is touched.
Imports System.Data.SqlClient

''' <summary>
''' Per-branch balance of the central customers/suppliers.
'''
''' Real branches read master data from their LOCAL API (DataServiceSwitch), whose
''' CustomerList/SupplierList carry no balance: LedgerBook/SupplierLedgerBook exist only at the
''' HQ, so the balance cannot come from the API. This helper replicates it instead: every
''' customer/supplier balance change (sales, deliveries, payments – all card-transaction rows)
''' is queued on a branch outbox (BranchOutbox_<wid>, EntityType 'BranchPartyBalance') as an
''' absolute BranchWarehouseID+PartyType+PartyCode+Balance snapshot. Centre and other branches
''' apply it to the MASTER database (ApplyBranchPartyBalancePayload); the customers/suppliers
''' grids read it back (BranchPartyBalanceSqlTerm).
''' </summary>
Public Module BranchPartyBalanceHelper

    ''' <summary>
    ''' Passed as the outbox entity type, together with the key "wid|type|code" built in
    ''' QueueChangedBranchPartyBalances.
    ''' </summary>
    Public Const BranchPartyBalanceEntityType As String = "BranchPartyBalance"
    ''' <summary>
    ''' Stored in the CHAR(1) PartyType columns; ApplyBranchPartyBalancePayload rejects any value
    ''' other than this and the supplier code, and the comparison is case-sensitive.
    ''' </summary>
    Public Const PartyTypeCustomerCode As String = "C"
    Public Const PartyTypeSupplierCode As String = "S"

    ''' <summary>
    ''' Connection strings whose two tables were created or found in this process, compared
    ''' case-insensitively. An entry is added only after the DDL succeeds.
    ''' </summary>
    Private ReadOnly _schemaReady As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Start time of the last QueueChangedBranchPartyBalances run per connection string, used to
    ''' allow at most one run per 60 seconds. ResetBranchPartyBalancesSent removes the entry.
    ''' </summary>
    Private ReadOnly _lastRun As New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Runs the DDL outside the lock, so only the cache lookup and insert are serialized. The IF
    ''' OBJECT_ID guards make a repeated run create nothing.
    ''' </summary>
    Private Sub EnsureSchema(ByVal connectionString As String)
        SyncLock _schemaReady
            If _schemaReady.Contains(connectionString) Then Return
        End SyncLock
        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlClient.SqlCommand _
                ("IF OBJECT_ID(N'dbo.BranchPartyBalanceSent', N'U') IS NULL " &
                 "    CREATE TABLE dbo.BranchPartyBalanceSent " &
                 "    ( " &
                 "        PartyType CHAR(1) NOT NULL, " &
                 "        PartyCode NVARCHAR(50) NOT NULL, " &
                 "        LastSentBalance DECIMAL(18,2) NOT NULL, " &
                 "        LastSentAt DATETIME NOT NULL, " &
                 "        CONSTRAINT PK_BranchPartyBalanceSent PRIMARY KEY (PartyType, PartyCode) " &
                 "    ); " &
                 "IF OBJECT_ID(N'dbo.BranchPartyBalance', N'U') IS NULL " &
                 "    CREATE TABLE dbo.BranchPartyBalance " &
                 "    ( " &
                 "        BranchWarehouseID INT NOT NULL, " &
                 "        PartyType CHAR(1) NOT NULL, " &
                 "        PartyCode NVARCHAR(50) NOT NULL, " &
                 "        BranchWarehouseName NVARCHAR(100) NULL, " &
                 "        PartyName NVARCHAR(200) NULL, " &
                 "        Balance DECIMAL(18,2) NOT NULL CONSTRAINT DF_BranchPartyBalance_Balance DEFAULT(0), " &
                 "        SourceChangedAt DATETIME NULL, " &
                 "        UpdatedAt DATETIME NOT NULL CONSTRAINT DF_BranchPartyBalance_UpdatedAt DEFAULT(GETDATE()), " &
                 "        CONSTRAINT PK_BranchPartyBalance PRIMARY KEY (BranchWarehouseID, PartyType, PartyCode) " &
                 "    );", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Reached only if ExecuteNonQuery did not throw, so a failed creation is retried on the
        ' next call.
        SyncLock _schemaReady
            _schemaReady.Add(connectionString)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Authoritative balances of all parties on THIS database, keyed by party code:
    ''' Item1 = party name, Item2 = balance (same sign convention as GetAllCustomers/GetAllSuppliers).
    ''' </summary>
    Public Function GetLocalPartyBalances(ByVal connectionString As String,
                                          ByVal partyType As String) As Dictionary(Of String, Tuple(Of String, Decimal))
        ' Case-insensitive keys so lookups from the sent table and the grid rows match codes that
        ' differ only in case.
        Dim result As New Dictionary(Of String, Tuple(Of String, Decimal))(StringComparer.OrdinalIgnoreCase)
        Dim sql As String
        ' Any partyType other than "C" takes the supplier query.
        If partyType = PartyTypeCustomerCode Then
            ' Balance is credit minus debit over every matching ledger row, joined on trimmed IDs
            ' so padded codes still match. Customers outside the ledger filter or not 'Regular'
            ' are absent from the result; QueueChangedBranchPartyBalances zeroes such parties.
            sql = "
SELECT LTRIM(RTRIM(c.CustomerID)) AS Code, MAX(RTRIM(c.[Name])) AS Name,
       CAST(SUM(ISNULL(lb.Credit,0)) - SUM(ISNULL(lb.Debit,0)) AS DECIMAL(18,2)) AS Balance
FROM dbo.LedgerBook lb INNER JOIN dbo.Customer c ON LTRIM(RTRIM(c.CustomerID)) = LTRIM(RTRIM(lb.PartyID))
WHERE " & PartyLedgerBalanceHelper.CustomerLedgerFilterSql() & " AND c.CustomerType = 'Regular'
GROUP BY LTRIM(RTRIM(c.CustomerID))"
        Else
            ' The supplier query has no type or ledger filter. Because of the inner join, a party
            ' with no ledger rows never appears in either query.
            sql = "
SELECT LTRIM(RTRIM(s.SupplierID)) AS Code, MAX(RTRIM(s.[Name])) AS Name,
       CAST(SUM(ISNULL(lb.Credit,0)) - SUM(ISNULL(lb.Debit,0)) AS DECIMAL(18,2)) AS Balance
FROM dbo.SupplierLedgerBook lb INNER JOIN dbo.Supplier s ON LTRIM(RTRIM(s.SupplierID)) = LTRIM(RTRIM(lb.PartyID))
GROUP BY LTRIM(RTRIM(s.SupplierID))"
        End If
        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlClient.SqlCommand(sql, conn)
                ' Allows 120 seconds instead of the 30-second SqlCommand default, because the
                ' query aggregates the whole ledger.
                cmd.CommandTimeout = 120
                Using rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While rd.Read()
                        Dim code As String = If(rd.IsDBNull(0), "", rd.GetString(0))
                        ' A null or blank code is skipped so it cannot become a dictionary key.
                        If code = "" Then Continue Do
                        ' If two codes collide under the case-insensitive comparer, the row read
                        ' later overwrites the earlier one.
                        result(code) = Tuple.Create(If(rd.IsDBNull(1), "", rd.GetString(1)), rd.GetDecimal(2))
                    Loop
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' BRANCH only: recomputes the full customer + supplier balance table of this branch and queues
    ''' an absolute snapshot (BranchPartyBalance) for every party whose balance differs from the one
    ''' already queued/sent. A full diff catches every indirect change (e.g. an invoice
    ''' in a previous month pulls the set-off off account forward). Throttled to once a minute.
    ''' Non-branch database → returns 0.
    ''' </summary>
    Public Function QueueChangedBranchPartyBalances(ByVal connectionString As String) As Integer
        ' The check and the stamp happen in one lock, so of several concurrent callers only the
        ' first proceeds. Example: a run at 10:00:00 makes a call at 10:00:45 return 0, and a call
        ' at 10:01:00 runs. The stamp is written before the branch check, so non-branch or failing
        ' runs also start the window.
        SyncLock _lastRun
            Dim lastRun As Date
            If _lastRun.TryGetValue(connectionString, lastRun) AndAlso (Date.Now - lastRun).TotalSeconds < 60 Then
                Return 0
            End If
            _lastRun(connectionString) = Date.Now
        End SyncLock

        Dim profile = BranchSyncHelper.GetSyncClientProfile(connectionString)
        ' Not a sync-enabled branch: returns 0 before any table is created.
        If profile Is Nothing OrElse Not profile.IsSyncEnabled OrElse profile.BranchWarehouseID <= 0 Then
            Return 0
        End If

        EnsureSchema(connectionString)
        Dim queued As Integer = 0
        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            ' Without a master target or server address, the method returns before any diff, so
            ' the sent table is unchanged and all differences are still found on the next run.
            Dim targetInfo = BranchProductBalanceHelper.ResolveMasterReplicationTarget(conn, Nothing)
            If targetInfo Is Nothing OrElse targetInfo.ServerAddress.Trim() = "" Then Return 0

            ' Customers, then suppliers, each in its own transaction. A failure in the supplier
            ' pass leaves the customer pass committed.
            For Each partyType In New String() {PartyTypeCustomerCode, PartyTypeSupplierCode}
                Dim current = GetLocalPartyBalances(connectionString, partyType)
                Dim sent As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
                Using sentCmd As New SqlClient.SqlCommand _
                    ("SELECT PartyCode, LastSentBalance FROM dbo.BranchPartyBalanceSent WHERE PartyType = @T", conn)
                    sentCmd.Parameters.AddWithValue("@T", partyType)
                    Using rd As SqlClient.SqlDataReader = sentCmd.ExecuteReader()
                        Do While rd.Read()
                            ' Keys are stored PartyCode values read as-is. They were written from
                            ' the trimmed keys of GetLocalPartyBalances, so they compare equal.
                            sent(rd.GetString(0)) = rd.GetDecimal(1)
                        Loop
                    End Using
                End Using

                Dim payloads As New List(Of BranchPartyBalancePayload)
                For Each kvp As KeyValuePair(Of String, Tuple(Of String, Decimal)) In current
                    Dim lastBalance As Decimal
                    ' Unchanged since it was last queued: nothing to send.
                    If sent.TryGetValue(kvp.Key, lastBalance) AndAlso lastBalance = kvp.Value.Item2 Then Continue For
                    ' A party never sent whose balance is zero is skipped. Example: sent {A:100,
                    ' B:50}, current {A:100, B:70, C:0, D:20} queues B=70 and D=20 only.
                    If Not sent.ContainsKey(kvp.Key) AndAlso kvp.Value.Item2 = 0D Then Continue For
                    payloads.Add(New BranchPartyBalancePayload With {
                        .PartyCode = kvp.Key, .PartyName = kvp.Value.Item1, .Balance = kvp.Value.Item2})
                Next
                ' a party dropped by the ledger view (e.g. regular -> international customer):
                ' zero out the last queued non-zero amount where it is otherwise consumed
                For Each kvp As KeyValuePair(Of String, Decimal) In sent
                    ' A party still marked with a non-zero amount but no longer produced by the
                    ' ledger query gets a zero payload without a name. Once sent, its mark becomes
                    ' 0, so later runs skip it. Example: sent {E:30} with E absent queues E=0
                    ' once.
                    If Not current.ContainsKey(kvp.Key) AndAlso kvp.Value <> 0D Then
                        payloads.Add(New BranchPartyBalancePayload With {
                            .PartyCode = kvp.Key, .Balance = 0D})
                    End If
                Next
                ' No differences: no transaction is opened for this party type.
                If payloads.Count = 0 Then Continue For

                ' One timestamp for the whole batch; the master uses it for newer-wins ordering.
                Dim changedAt As Date = Date.Now
                Using tran As SqlClient.SqlTransaction = conn.BeginTransaction()
                    Try
                        For Each payload In payloads
                            payload.BranchWarehouseID = profile.BranchWarehouseID
                            ' A null branch name becomes an empty string.
                            payload.BranchWarehouseName = If(profile.BranchWarehouseName, "").Trim()
                            payload.PartyType = partyType
                            payload.SourceChangedAt = changedAt
                            ' The key looks like "7|C|1001" for branch 7, customer 1001. Only a
                            ' positive return counts toward queued, but the sent mark below is
                            ' written for every payload either way.
                            If BranchProductBalanceHelper.QueueSupersedingOutbox(conn, tran,
                                    BranchPartyBalanceEntityType,
                                    payload.BranchWarehouseID.ToString() & "|" & partyType & "|" & payload.PartyCode,
                                    "UPSERT", Newtonsoft.Json.JsonConvert.SerializeObject(payload),
                                    payload.BranchWarehouseID, payload.BranchWarehouseName,
                                    targetInfo.WarehouseID, targetInfo.WarehouseName,
                                    targetInfo.ServerAddress) > 0 Then
                                queued += 1
                            End If
                            ' Update-then-insert upsert of the sent mark, in the same transaction
                            ' as the outbox row. A rollback restores the old marks, so the next
                            ' run detects the same differences again.
                            Using updSent As New SqlClient.SqlCommand _
                                ("UPDATE dbo.BranchPartyBalanceSent SET LastSentBalance=@B, LastSentAt=GETDATE() " &
                                 "WHERE PartyType=@T AND PartyCode=@C; " &
                                 "IF @@ROWCOUNT = 0 INSERT INTO dbo.BranchPartyBalanceSent (PartyType, PartyCode, LastSentBalance, LastSentAt) " &
                                 "VALUES (@T, @C, @B, GETDATE());", conn, tran)
                                updSent.Parameters.AddWithValue("@T", partyType)
                                updSent.Parameters.AddWithValue("@C", payload.PartyCode)
                                updSent.Parameters.AddWithValue("@B", payload.Balance)
                                updSent.ExecuteNonQuery()
                            End Using
                        Next
                        tran.Commit()
                    Catch
                        Try
                            ' A failing rollback is ignored so that Throw rethrows the original
                            ' exception.
                            tran.Rollback()
                        Catch
                        End Try
                        Throw
                    End Try
                End Using
            Next
        End Using
        ' Total across both party types; 0 when throttled, not a branch, or nothing changed.
        Return queued
    End Function

    ''' <summary>Clears the "already queued" mark so the next check re-queues every
    ''' non-zero customer/supplier balance (branch only). Called after an OUTBOX-only reset.</summary>
    Public Sub ResetBranchPartyBalancesSent(ByVal connectionString As String)
        ' Ensures the table exists so the DELETE cannot fail on a fresh database.
        EnsureSchema(connectionString)
        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            ' With no marks, the next run treats every party as never sent: non-zero balances are
            ' queued, zeros are skipped, and parties missing from the ledger are no longer zeroed.
            Using cmd As New SqlClient.SqlCommand("DELETE FROM dbo.BranchPartyBalanceSent", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        SyncLock _lastRun
            ' Removing the throttle entry lets the next QueueChangedBranchPartyBalances call run
            ' at once.
            _lastRun.Remove(connectionString)
        End SyncLock
    End Sub

    ''' <summary>MASTER side: merge one branch's absolute balance snapshot (idempotent, newer-wins).</summary>
    Public Function ApplyBranchPartyBalancePayload(ByVal connectionString As String,
                                                   ByVal payloadJson As String) As Boolean
        Dim payload As BranchPartyBalancePayload = Nothing
        Try
            ' Malformed JSON is treated like an invalid payload and returns False.
            payload = Newtonsoft.Json.JsonConvert.DeserializeObject(Of BranchPartyBalancePayload)(payloadJson)
        Catch
            payload = Nothing
        End Try
        ' Rejects payloads that could not form a valid primary key for BranchPartyBalance.
        If payload Is Nothing OrElse payload.BranchWarehouseID <= 0 OrElse
           String.IsNullOrWhiteSpace(payload.PartyCode) OrElse
           (payload.PartyType <> PartyTypeCustomerCode AndAlso payload.PartyType <> PartyTypeSupplierCode) Then
            Return False
        End If

        EnsureSchema(connectionString)
        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            ' HOLDLOCK keeps the key range locked, so two concurrent applies for the same key
            ' cannot both insert. The update happens only if the stored or incoming time is null
            ' or the stored time is not later; equal times re-apply. An empty name keeps the
            ' previous PartyName. Example: stored 10:05, incoming 10:03, so the row is left
            ' unchanged.
            Using cmd As New SqlClient.SqlCommand _
                ("MERGE dbo.BranchPartyBalance WITH (HOLDLOCK) AS t " &
                 "USING (SELECT @W AS BranchWarehouseID, @T AS PartyType, @C AS PartyCode) AS s " &
                 "   ON t.BranchWarehouseID = s.BranchWarehouseID AND t.PartyType = s.PartyType AND t.PartyCode = s.PartyCode " &
                 "WHEN MATCHED AND (t.SourceChangedAt IS NULL OR @At IS NULL OR t.SourceChangedAt <= @At) THEN " &
                 "    UPDATE SET BranchWarehouseName=@WN, PartyName=CASE WHEN @N = N'' THEN t.PartyName ELSE @N END, " &
                 "               Balance=@B, SourceChangedAt=@At, UpdatedAt=GETDATE() " &
                 "WHEN NOT MATCHED THEN " &
                 "    INSERT (BranchWarehouseID, PartyType, PartyCode, BranchWarehouseName, PartyName, Balance, SourceChangedAt) " &
                 "    VALUES (@W, @T, @C, @WN, @N, @B, @At);", conn)
                cmd.Parameters.AddWithValue("@W", payload.BranchWarehouseID)
                cmd.Parameters.AddWithValue("@T", payload.PartyType)
                ' Trimmed so the trimmed lookups in BranchPartyBalanceSqlTerm and
                ' GetBranchBalancesForParty match.
                cmd.Parameters.AddWithValue("@C", payload.PartyCode.Trim())
                cmd.Parameters.AddWithValue("@WN", If(payload.BranchWarehouseName, ""))
                cmd.Parameters.AddWithValue("@N", If(payload.PartyName, "").Trim())
                cmd.Parameters.AddWithValue("@B", payload.Balance)
                ' A missing timestamp is sent as NULL, which the MATCHED condition lets through
                ' regardless of the stored time.
                cmd.Parameters.AddWithValue("@At", If(payload.SourceChangedAt.HasValue,
                                                       CObj(payload.SourceChangedAt.Value), DBNull.Value))
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Returns True even when the MERGE changed nothing because the stored snapshot was newer.
        Return True
    End Function

    ''' <summary>
    ''' SQL fragment for the customers/suppliers grids: the branch portion of the party
    ''' balance, read from the local BranchPartyBalance snapshot (applied from the
    ''' branches). Starts with " + ISNULL(...)" (or "" on an external branch database / if the
    ''' table does not exist yet).
    ''' codeExpression = trimmed code column, e.g. "LTRIM(RTRIM(c.CustomerID))".
    ''' </summary>
    Public Function BranchPartyBalanceSqlTerm(ByVal connectionString As String,
                                              ByVal partyType As String,
                                              ByVal codeExpression As String) As String
        ' Any failure in these checks yields "", so the caller's query still runs, with local
        ' balances only.
        Try
            If BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString) Then Return ""
            Using conn As New SqlClient.SqlConnection(connectionString)
                conn.Open()
                Using checkCmd As New SqlClient.SqlCommand(
                    "SELECT CASE WHEN OBJECT_ID(N'dbo.BranchPartyBalance', N'U') IS NULL THEN 0 ELSE 1 END", conn)
                    If Convert.ToInt32(checkCmd.ExecuteScalar()) = 0 Then Return ""
                End Using
            End Using
        Catch
            Return ""
        End Try
        ' Anything other than "S" is treated as a customer.
        Dim typeCode As String = If(partyType = PartyTypeSupplierCode, PartyTypeSupplierCode, PartyTypeCustomerCode)
        ' The term sums the balances of every branch row for the party, so it adds 0 when there
        ' are none. codeExpression is pasted into the SQL text and wrapped in LTRIM(RTRIM()), so
        ' it must be valid in the caller's query. Example: "c.CustomerID" gives " + ISNULL((SELECT
        ' SUM(bpb.Balance) ... = LTRIM(RTRIM(c.CustomerID))), 0)".
        Return " + ISNULL((SELECT SUM(bpb.Balance) FROM dbo.BranchPartyBalance bpb " &
               "WHERE bpb.PartyType = '" & typeCode & "' AND bpb.PartyCode = LTRIM(RTRIM(" &
               codeExpression & "))), 0)"
    End Function

    ''' <summary>
    ''' Balance table of all parties across all places, assembled from THIS database's
    ''' authoritative local balances (column HQ) plus the snapshot copies of the branches
    ''' (one column per branch) and their total.
    ''' </summary>
    Public Function GetPartyBalancesAllPlaces(ByVal connectionString As String,
                                              ByVal partyType As String,
                                              ByVal search As String,
                                              ByVal nonZeroOnly As Boolean) As DataTable
        ' Creates the tables if needed so the selects below cannot fail on a database that has
        ' never received a snapshot.
        EnsureSchema(connectionString)
        Dim localBalances = GetLocalPartyBalances(connectionString, partyType)
        ' Opening balances are added for customers only.
        If partyType = PartyTypeCustomerCode Then
            AddMissingCustomerOpenings(connectionString, localBalances)
        End If
        Dim branches As New List(Of Tuple(Of Integer, String))
        Dim snapshot As New List(Of Tuple(Of Integer, String, String, Decimal, Date))
        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            ' One entry per branch ID present in the snapshot table, with the name taken by MAX
            ' and the list ordered by that name. This fixes the branch columns and their order.
            Using cmd As New SqlClient.SqlCommand(
                "SELECT BranchWarehouseID, ISNULL(MAX(BranchWarehouseName), N'') " &
                "FROM dbo.BranchPartyBalance GROUP BY BranchWarehouseID ORDER BY 2", conn)
                Using rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While rd.Read()
                        branches.Add(Tuple.Create(rd.GetInt32(0), rd.GetString(1)))
                    Loop
                End Using
            End Using
            ' Reads UpdatedAt, the time the master applied the row, not the branch's
            ' SourceChangedAt.
            Using cmd As New SqlClient.SqlCommand(
                "SELECT BranchWarehouseID, PartyCode, ISNULL(PartyName, N''), Balance, UpdatedAt " &
                "FROM dbo.BranchPartyBalance WHERE PartyType = @T", conn)
                cmd.Parameters.AddWithValue("@T", partyType)
                Using rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While rd.Read()
                        snapshot.Add(Tuple.Create(rd.GetInt32(0), rd.GetString(1), rd.GetString(2),
                                                  rd.GetDecimal(3), rd.GetDateTime(4)))
                    Loop
                End Using
            End Using
        End Using
        ' Names from the master tables take precedence over ledger and snapshot names. Suppliers
        ' are not filtered by type.
        Dim masterNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            Dim sql = If(partyType = PartyTypeCustomerCode,
                "SELECT LTRIM(RTRIM(CustomerID)), RTRIM([Name]) FROM dbo.Customer WHERE CustomerType = 'Regular'",
                "SELECT LTRIM(RTRIM(SupplierID)), RTRIM([Name]) FROM dbo.Supplier")
            Using cmd As New SqlClient.SqlCommand(sql, conn)
                Using rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While rd.Read()
                        If rd.IsDBNull(0) Then Continue Do
                        masterNames(rd.GetString(0)) = If(rd.IsDBNull(1), "", rd.GetString(1))
                    Loop
                End Using
            End Using
        End Using
        Dim t As New DataTable()
        t.Columns.Add("Code", GetType(String))
        t.Columns.Add("Name", GetType(String))
        t.Columns.Add("HQ", GetType(Decimal))
        For Each b In branches
            ' Column name "B" plus the ID, for example "B7", with the branch name as its caption.
            t.Columns.Add("B" & b.Item1.ToString(), GetType(Decimal)).Caption = b.Item2
        Next
        t.Columns.Add("Total", GetType(Decimal))
        t.Columns.Add("BranchesUpdatedAt", GetType(Date))
        Dim rows As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
        ' Creates each code's row only once, matching codes case-insensitively. It sets every
        ' amount to 0 so the sums never meet DBNull, and leaves BranchesUpdatedAt as DBNull. A row
        ' joins the table only if it passes the filters below.
        Dim addRow As Func(Of String, DataRow) = Function(code As String) As DataRow
                                                     Dim row As DataRow = Nothing
                                                     If rows.TryGetValue(code, row) Then Return row
                                                     row = t.NewRow()
                                                     row("Code") = code
                                                     row("Name") = If(masterNames.ContainsKey(code), masterNames(code), "")
                                                     row("HQ") = 0D
                                                     For Each b In branches
                                                         row("B" & b.Item1.ToString()) = 0D
                                                     Next
                                                     row("Total") = 0D
                                                     rows(code) = row
                                                     Return row
                                                 End Function
        For Each kvp In localBalances
            Dim row = addRow(kvp.Key)
            row("HQ") = kvp.Value.Item2
            ' Falls back to the ledger name only when the master tables gave none.
            If Convert.ToString(row("Name")) = "" Then row("Name") = kvp.Value.Item1
        Next
        For Each s In snapshot
            Dim row = addRow(s.Item2)
            ' Each snapshot row fills its own branch column; parties known only to branches still
            ' get a row with HQ 0.
            row("B" & s.Item1.ToString()) = s.Item4
            If Convert.ToString(row("Name")) = "" Then row("Name") = s.Item3
            ' Keeps the latest UpdatedAt across all branches of the party.
            If (IsDBNull(row("BranchesUpdatedAt"))) OrElse (Convert.ToDateTime(row("BranchesUpdatedAt")) < s.Item5) Then
                row("BranchesUpdatedAt") = s.Item5
            End If
        Next
        Dim term As String = If(search, "").Trim()
        For Each row As DataRow In rows.Values
            ' Example: HQ 100, B7 -40, B9 -60 gives a total of 0.
            Dim total As Decimal = Convert.ToDecimal(row("HQ"))
            For Each b In branches
                total += Convert.ToDecimal(row("B" & b.Item1.ToString()))
            Next
            row("Total") = total
            ' With nonZeroOnly, a zero total still shows if any part is non-zero, so the example
            ' above is kept. A row is dropped only when every amount is zero.
            If nonZeroOnly AndAlso total = 0D Then
                Dim anyNonZero As Boolean = Convert.ToDecimal(row("HQ")) <> 0D OrElse
                    branches.Any(Function(b) Convert.ToDecimal(row("B" & b.Item1.ToString())) <> 0D)
                If Not anyNonZero Then Continue For
            End If
            ' Case-insensitive substring match on code or name; a blank search keeps every row.
            If term <> "" AndAlso
               Convert.ToString(row("Code")).IndexOf(term, StringComparison.OrdinalIgnoreCase) < 0 AndAlso
               Convert.ToString(row("Name")).IndexOf(term, StringComparison.OrdinalIgnoreCase) < 0 Then
                Continue For
            End If
            t.Rows.Add(row)
        Next
        t.DefaultView.Sort = "Name"
        ' The returned table is a new copy in name order, not t itself.
        Return t.DefaultView.ToTable()
    End Function

    ''' <summary>The non-zero branch splits of one customer/supplier (for a tooltip).</summary>
    Public Function GetBranchBalancesForParty(ByVal connectionString As String,
                                              ByVal partyType As String,
                                              ByVal code As String) As List(Of Tuple(Of String, Decimal))
        Dim result As New List(Of Tuple(Of String, Decimal))
        ' A blank code or an external branch database returns an empty list without opening a
        ' connection.
        If String.IsNullOrWhiteSpace(code) OrElse
           BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString) Then Return result
        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            ' Without the table, the batch returns no rows. Zero balances are excluded and results
            ' are ordered by branch name.
            Using cmd As New SqlClient.SqlCommand(
                "IF OBJECT_ID(N'dbo.BranchPartyBalance', N'U') IS NOT NULL " &
                "SELECT ISNULL(BranchWarehouseName, N''), Balance FROM dbo.BranchPartyBalance " &
                "WHERE PartyType = @T AND PartyCode = @C AND Balance <> 0 ORDER BY BranchWarehouseName", conn)
                cmd.Parameters.AddWithValue("@T", partyType)
                ' Trimmed to match the trimmed codes stored by ApplyBranchPartyBalancePayload.
                cmd.Parameters.AddWithValue("@C", code.Trim())
                Using rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While rd.Read()
                        result.Add(Tuple.Create(rd.GetString(0), rd.GetDecimal(1)))
                    Loop
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Adds regular customers with a non-zero CUSTOMERS-form opening balance that have no ledger
    ''' row yet. These customers exist only in the Customer table and a branch cannot read the
    ''' central's ledger records (all under the central's warehouse code), yet the operator
    ''' expects them in the total of all places; on the central the opening COUNTS in its branch
    ''' share (the HQ sale/receipt rows of a central customer belong to the central).
    ''' </summary>
    Private Sub AddMissingCustomerOpenings(ByVal connectionString As String,
                                           ByVal balances As Dictionary(Of String, Tuple(Of String, Decimal)))
        ' Changes the caller's dictionary in place, so GetPartyBalancesAllPlaces's HQ column
        ' includes these amounts.
        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlClient.SqlCommand(
                "SELECT LTRIM(RTRIM(c.CustomerID)), RTRIM(c.[Name]), " &
                PartyLedgerBalanceHelper.CustomerMissingOpeningSql() &
                " FROM dbo.Customer c WHERE c.CustomerType = 'Regular' AND ISNULL(c.OpeningBalance, 0) <> 0", conn)
                Using rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While rd.Read()
                        If rd.IsDBNull(0) Then Continue Do
                        ' The third column is the amount built by CustomerMissingOpeningSql; a row
                        ' whose amount is 0 adds nothing.
                        Dim opening As Decimal = Convert.ToDecimal(rd(2))
                        If opening = 0D Then Continue Do
                        Dim code As String = rd.GetString(0)
                        Dim existing As Tuple(Of String, Decimal) = Nothing
                        ' Example: a ledger balance of 200 plus an opening of 50 gives 250,
                        ' keeping the ledger name. A customer with no ledger entry gets an entry
                        ' with its own name and the opening alone.
                        If balances.TryGetValue(code, existing) Then
                            balances(code) = Tuple.Create(existing.Item1, existing.Item2 + opening)
                        Else
                            balances(code) = Tuple.Create(If(rd.IsDBNull(1), "", rd.GetString(1)), opening)
                        End If
                    Loop
                End Using
            End Using
        End Using
    End Sub

End Module

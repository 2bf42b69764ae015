' Copies finance-account master records from a master database to branch databases, and applies
' them on the branch side. On the master, an account row is read into a
' FinanceAccountMasterSyncPayload, serialized to JSON, and queued in the sync outbox only for
' replication targets whose warehouse owns the account. A master change-log entry is added once at
' least one queue call succeeds. On the receiving side, the JSON is deserialized and matched to a
' local row by id, then by type plus code, then by type plus name. The matched row is then deleted
' or updated, or, if nothing matches, a new row is inserted under the master's id. Currency fields
' are written by a separate update after the main save or insert.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Sales_and_Inventory_System.FinanceAccountHelper

''' <summary>
''' JSON shape exchanged between master and branches. Newtonsoft uses the property names as JSON
''' keys, so renaming one breaks payloads that are already queued.
''' </summary>
Public Class FinanceAccountMasterSyncPayload
    Public Property AccountID As Integer
    Public Property AccountType As Integer
    ''' <summary>
    ''' The text properties default to empty strings, so a payload built with only AccountID still
    ''' serializes them as "" rather than null.
    ''' </summary>
    Public Property AccountCode As String = ""
    Public Property AccountName As String = ""
    ''' <summary>
    ''' The sender always sets this to zero, so the stored balance never travels.
    ''' </summary>
    Public Property CurrentBalance As Decimal
    Public Property IsActive As Boolean = True
    Public Property Notes As String = ""
    Public Property OwnerWarehouseID As Integer
    ''' <summary>
    ''' Has no default; it stays Nothing when the source column is NULL, and ApplyCurrencyFields
    ''' skips blank codes.
    ''' </summary>
    Public Property CurrencyCode As String
    ''' <summary>
    ''' Zero means no link; ApplyCurrencyFields stores it as NULL through NULLIF.
    ''' </summary>
    Public Property LinkedPosPointID As Integer
End Class

Public Module FinanceAccountMasterSyncHelper
    ''' <summary>
    ''' Written into every outbox row and change-log row this module creates.
    ''' </summary>
    Public Const FinanceAccountMasterEntityType As String = "FinanceAccountMaster"
    Public Const FinanceAccountMasterOperationUpsert As String = "UPSERT"
    Public Const FinanceAccountMasterOperationDelete As String = "DELETE"

    ''' <summary>
    ''' Returns "" when the account is not found or the loaded id is not positive; otherwise it
    ''' returns the serialized payload.
    ''' </summary>
    Public Function CreateFinanceAccountMasterSyncPayload(connectionString As String, accountId As Integer) As String
        Dim payload = LoadFinanceAccountMasterSyncPayload(connectionString, accountId)
        If payload Is Nothing OrElse payload.AccountID <= 0 Then Return ""
        Return JsonConvert.SerializeObject(payload)
    End Function

    ''' <summary>
    ''' Returns the number of outbox rows queued. Every early exit returns 0: a bad id or operation,
    ''' a failed schema check, a non-master database, or an unresolved owner.
    ''' </summary>
    Public Function QueueFinanceAccountMasterSyncForAllBranches(connectionString As String, accountId As Integer, operationType As String, Optional changedBy As String = "", Optional notes As String = "", Optional payloadJson As String = "", Optional targetWarehouseId As Integer = 0, Optional forceInactive As Boolean = False) As Integer
        If accountId <= 0 OrElse String.IsNullOrWhiteSpace(operationType) Then Return 0
        If Not BranchSyncHelper.EnsureBranchSyncSchema(connectionString) Then Return 0
        ' Only a master database queues anything; on a branch this call does nothing.
        If Not BranchSyncHelper.IsCurrentDatabaseMasterNode(connectionString) Then Return 0

        Dim normalizedOperation = operationType.Trim().ToUpperInvariant()
        ' A positive targetWarehouseId takes precedence over the stored owner. For example, 0 with
        ' a stored owner of 3 routes to warehouse 3, while 5 routes to warehouse 5 whatever the
        ' stored owner is.
        Dim ownerWarehouseId = If(targetWarehouseId > 0, targetWarehouseId, FinanceAccountHelper.GetFinanceAccountOwner(connectionString, accountId))
        If ownerWarehouseId <= 0 Then Return 0

        ' Only an UPSERT with no supplied JSON loads the row here. Caller-supplied JSON is queued
        ' unchanged, and forceInactive has effect only on this auto-loaded payload.
        If payloadJson = "" AndAlso normalizedOperation = FinanceAccountMasterOperationUpsert Then
            Dim fetchedPayload = LoadFinanceAccountMasterSyncPayload(connectionString, accountId)
            If fetchedPayload IsNot Nothing Then
                If forceInactive Then fetchedPayload.IsActive = False
                payloadJson = JsonConvert.SerializeObject(fetchedPayload)
            End If
        End If

        ' An UPSERT for an account that cannot be loaded queues nothing. A DELETE queued without a
        ' payload carries only the account id.
        If normalizedOperation = FinanceAccountMasterOperationUpsert AndAlso payloadJson = "" Then Return 0
        ' The minimal payload serializes an empty code and name, so the receiver can match it only
        ' by id.
        If normalizedOperation = FinanceAccountMasterOperationDelete AndAlso payloadJson = "" Then
            payloadJson = JsonConvert.SerializeObject(New FinanceAccountMasterSyncPayload() With {.AccountID = accountId})
        End If

        ' The master's account id, as text, identifies the row in both the outbox and the change
        ' log.
        Dim rowIdentifier = accountId.ToString()
        Dim statusQueued As Integer = 0
        For Each target In BranchSyncHelper.GetExternalReplicationTargets(connectionString)
            ' Skips incomplete targets: null entries, non-positive warehouse ids, or blank server
            ' addresses.
            If target Is Nothing OrElse target.WarehouseID <= 0 OrElse target.ServerAddress.Trim() = "" Then
                Continue For
            End If

            ' Only the owner's warehouse receives the change; several targets sharing that
            ' warehouse id each get their own row.
            If target.WarehouseID <> ownerWarehouseId Then
                Continue For
            End If

            Dim queued = BranchSyncHelper.QueueSyncOutbox(connectionString,
                                                          FinanceAccountMasterEntityType,
                                                          rowIdentifier,
                                                          normalizedOperation,
                                                          payloadJson,
                                                          0,
                                                          "MASTER",
                                                          target.WarehouseID,
                                                          target.WarehouseName,
                                                          target.ServerAddress)
            ' Counts only calls that report a positive result, so a failed queue does not raise
            ' the return value.
            If queued > 0 Then statusQueued += 1
        Next

        ' The change log gets one entry per call, however many targets were queued, and none when
        ' nothing was queued.
        If statusQueued > 0 Then
            BranchSyncHelper.AddMasterChangeLog(connectionString,
                                                FinanceAccountMasterEntityType,
                                                rowIdentifier,
                                                normalizedOperation,
                                                payloadJson,
                                                "FinanceAccount",
                                                changedBy,
                                                notes)
        End If

        Return statusQueued
    End Function

    ''' <summary>
    ''' Returns False only for a blank connection string or operation, or a payload that cannot be
    ''' parsed. Any operation other than DELETE is handled as an upsert.
    ''' </summary>
    Public Function ApplyFinanceAccountMasterSyncPayload(connectionString As String, payloadJson As String, operationType As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(operationType) Then Return False

        ' Ensures the FinanceAccount schema exists before any of the queries below run against it.
        FinanceAccountHelper.EnsureFinanceAccountSchema(connectionString)

        Dim payload As FinanceAccountMasterSyncPayload = Nothing
        Try
            ' Malformed JSON is caught and treated like a null result; an empty string also
            ' deserializes to Nothing, and both return False.
            payload = JsonConvert.DeserializeObject(Of FinanceAccountMasterSyncPayload)(payloadJson)
        Catch
            payload = Nothing
        End Try
        If payload Is Nothing Then Return False

        ' The local id is resolved before branching, so DELETE and upsert use the same id, code
        ' and name matching.
        Dim localAccountId = ResolveLocalFinanceAccountId(connectionString, payload)
        Dim normalizedOperation = operationType.Trim().ToUpperInvariant()

        ' A DELETE with no local match still returns True, so it counts as applied.
        If normalizedOperation = FinanceAccountMasterOperationDelete Then
            If localAccountId > 0 Then
                FinanceAccountHelper.DeleteFinanceAccount(connectionString, localAccountId)
            End If
            Return True
        End If

        ' A matched row is updated in place under its local id, with the balance argument fixed at
        ' zero.
        If localAccountId > 0 Then
            FinanceAccountHelper.SaveFinanceAccount(connectionString,
                                                    localAccountId,
                                                    CType(payload.AccountType, FinanceAccountType),
                                                    payload.AccountCode,
                                                    payload.AccountName,
                                                    0D,
                                                    payload.IsActive,
                                                    payload.Notes,
                                                    False)
            ' Currency columns are written after the save, through a separate connection.
            ApplyCurrencyFields(connectionString, localAccountId, payload)
            Return True
        End If

        ' With no match, the row is inserted under the master's AccountID, so later syncs for this
        ' account find it by id.
        Using cnLocal As New SqlConnection(connectionString)
            cnLocal.Open()
            ' IDENTITY_INSERT is switched on and off in the same batch on the same connection,
            ' because the setting applies per session and is needed to insert an explicit identity
            ' value.
            Using cmdInsert As New SqlCommand("
SET IDENTITY_INSERT dbo.FinanceAccount ON;
INSERT INTO dbo.FinanceAccount(AccountID, AccountType, AccountCode, AccountName, CurrentBalance, IsActive, Notes)
VALUES(@AccountID, @AccountType, @AccountCode, @AccountName, @CurrentBalance, @IsActive, @Notes);
SET IDENTITY_INSERT dbo.FinanceAccount OFF;", cnLocal)
                cmdInsert.Parameters.AddWithValue("@AccountID", payload.AccountID)
                cmdInsert.Parameters.AddWithValue("@AccountType", payload.AccountType)
                ' The code is trimmed, cut to 50 characters, and stored as NULL when blank.
                cmdInsert.Parameters.AddWithValue("@AccountCode", DbNullableText(payload.AccountCode, 50))
                ' The name is trimmed only; it is neither truncated nor converted to NULL.
                cmdInsert.Parameters.AddWithValue("@AccountName", payload.AccountName.Trim())
                cmdInsert.Parameters.AddWithValue("@CurrentBalance", 0D)
                cmdInsert.Parameters.AddWithValue("@IsActive", If(payload.IsActive, 1, 0))
                cmdInsert.Parameters.AddWithValue("@Notes", DbNullableText(payload.Notes, 500))
                cmdInsert.ExecuteNonQuery()
            End Using
        End Using

        ' Uses payload.AccountID because the insert kept the master's id.
        ApplyCurrencyFields(connectionString, payload.AccountID, payload)
        Return True
    End Function

    ''' <summary>
    ''' Runs only when AccountType equals 4 and a non-blank currency code is present; otherwise the
    ''' currency columns are left as they are.
    ''' </summary>
    Private Sub ApplyCurrencyFields(connectionString As String, accountId As Integer, payload As FinanceAccountMasterSyncPayload)
        If payload.AccountType <> 4 OrElse String.IsNullOrWhiteSpace(payload.CurrencyCode) Then Return
        CurrencyCashHelper.EnsureCurrencyCashSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("UPDATE dbo.FinanceAccount SET CurrencyCode=@C, LinkedPosPointID=NULLIF(@P,0) WHERE AccountID=@ID", cn)
                ' The code is normalized before storing, so " eur " is saved as "EUR".
                cmd.Parameters.AddWithValue("@C", payload.CurrencyCode.Trim.ToUpperInvariant)
                cmd.Parameters.AddWithValue("@P", payload.LinkedPosPointID)
                cmd.Parameters.AddWithValue("@ID", accountId)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns Nothing for a non-positive id or a missing row. The SQL ISNULL calls turn NULL
    ''' columns into empty text, zero, or active.
    ''' </summary>
    Private Function LoadFinanceAccountMasterSyncPayload(connectionString As String, accountId As Integer) As FinanceAccountMasterSyncPayload
        If accountId <= 0 Then Return Nothing

        FinanceAccountHelper.EnsureFinanceAccountSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
SELECT TOP 1 AccountID, AccountType, RTRIM(ISNULL(AccountCode,N'')) AS AccountCode,
       RTRIM(ISNULL(AccountName,N'')) AS AccountName, ISNULL(CurrentBalance,0) AS CurrentBalance,
       ISNULL(IsActive,1) AS IsActive, RTRIM(ISNULL(Notes,N'')) AS Notes,
       ISNULL(OwnerWarehouseID,0) AS OwnerWarehouseID,
       CurrencyCode, ISNULL(LinkedPosPointID,0) AS LinkedPosPointID
FROM dbo.FinanceAccount
WHERE AccountID=@AccountID", cn)
                cmd.Parameters.AddWithValue("@AccountID", accountId)
                Using reader = cmd.ExecuteReader()
                    ' When no row is read, control falls through to Return Nothing.
                    If reader.Read() Then
                        Return New FinanceAccountMasterSyncPayload() With {
                            .AccountID = Convert.ToInt32(reader("AccountID")),
                            .AccountType = Convert.ToInt32(reader("AccountType")),
                            .AccountCode = reader("AccountCode").ToString().Trim(),
                            .AccountName = reader("AccountName").ToString().Trim(),
                            .CurrentBalance = 0D,
                            .IsActive = Convert.ToInt32(reader("IsActive")) <> 0,
                            .Notes = reader("Notes").ToString().Trim(),
                            .OwnerWarehouseID = Convert.ToInt32(reader("OwnerWarehouseID")),
                            .CurrencyCode = If(IsDBNull(reader("CurrencyCode")), Nothing, reader("CurrencyCode").ToString()),
                            .LinkedPosPointID = Convert.ToInt32(reader("LinkedPosPointID"))
                        }
                    End If
                End Using
            End Using
        End Using

        Return Nothing
    End Function

    ''' <summary>
    ''' Tries the id first, then type plus trimmed code, then type plus trimmed name, and returns
    ''' the first hit or 0. Ties in the code and name lookups go to the lowest AccountID through
    ''' ORDER BY.
    ''' </summary>
    Private Function ResolveLocalFinanceAccountId(connectionString As String, payload As FinanceAccountMasterSyncPayload) As Integer
        If payload Is Nothing Then Return 0

        FinanceAccountHelper.EnsureFinanceAccountSchema(connectionString)
        Using cnLocal As New SqlConnection(connectionString)
            cnLocal.Open()
            If payload.AccountID > 0 Then
                Using cmdById As New SqlCommand("SELECT TOP 1 AccountID FROM dbo.FinanceAccount WHERE AccountID=@AccountID", cnLocal)
                    cmdById.Parameters.AddWithValue("@AccountID", payload.AccountID)
                    Dim existingId = cmdById.ExecuteScalar()
                    ' Val parses the scalar's text; a non-null result ends the search at once.
                    If existingId IsNot Nothing AndAlso existingId IsNot DBNull.Value Then Return CInt(Val(existingId.ToString()))
                End Using
            End If

            ' Matches only within the same AccountType. For example, code "C1" of type 2 matches a
            ' stored " C1 " of type 2, but not a row of type 3.
            If payload.AccountCode.Trim() <> "" Then
                Using cmdByCode As New SqlCommand("
SELECT TOP 1 AccountID
FROM dbo.FinanceAccount
WHERE AccountType=@AccountType
  AND LTRIM(RTRIM(ISNULL(AccountCode,N'')))=@AccountCode
ORDER BY AccountID", cnLocal)
                    cmdByCode.Parameters.AddWithValue("@AccountType", payload.AccountType)
                    cmdByCode.Parameters.AddWithValue("@AccountCode", payload.AccountCode.Trim())
                    Dim existingId = cmdByCode.ExecuteScalar()
                    If existingId IsNot Nothing AndAlso existingId IsNot DBNull.Value Then Return CInt(Val(existingId.ToString()))
                End Using
            End If

            ' The name is a last resort, reached only when both the id and code lookups find
            ' nothing.
            If payload.AccountName.Trim() <> "" Then
                Using cmdByName As New SqlCommand("
SELECT TOP 1 AccountID
FROM dbo.FinanceAccount
WHERE AccountType=@AccountType
  AND LTRIM(RTRIM(ISNULL(AccountName,N'')))=@AccountName
ORDER BY AccountID", cnLocal)
                    cmdByName.Parameters.AddWithValue("@AccountType", payload.AccountType)
                    cmdByName.Parameters.AddWithValue("@AccountName", payload.AccountName.Trim())
                    Dim existingId = cmdByName.ExecuteScalar()
                    If existingId IsNot Nothing AndAlso existingId IsNot DBNull.Value Then Return CInt(Val(existingId.ToString()))
                End Using
            End If
        End Using

        Return 0
    End Function

    ''' <summary>
    ''' Turns null or whitespace-only text into DBNull and otherwise returns it trimmed. For
    ''' example, a 60-character value with maxLength 50 keeps its first 50 characters, and a
    ''' maxLength of 0 or less disables truncation.
    ''' </summary>
    Private Function DbNullableText(value As String, maxLength As Integer) As Object
        Dim cleaned = If(value, "").Trim()
        If cleaned = "" Then Return DBNull.Value
        If maxLength > 0 AndAlso cleaned.Length > maxLength Then
            cleaned = cleaned.Substring(0, maxLength)
        End If
        Return cleaned
    End Function
End Module

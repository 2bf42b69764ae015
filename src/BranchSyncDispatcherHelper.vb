' Moves branch sync messages between SQL Server databases in two passes. First, due outbox rows on
' this database are copied into the SyncInbox of the server named on each row. Then pending inbox
' rows here are applied through a handler chosen by entity type. Both passes read a bounded,
' oldest-first batch, record each row's outcome through BranchSyncHelper, and catch per-row
' exceptions so one bad message does not stop the batch. On the master, an applied stock balance
' is queued back into the outbox for the other branches, so it leaves on a later dispatch pass.
Imports System.Data.SqlClient
Imports Newtonsoft.Json

Public Module BranchSyncDispatcherHelper
    ' Per-build marker: messages of an entity type this build does not know
    ' yet (produced by a newer build) are parked with this in
    ' SyncInbox.LastError instead of failing them, so a newer build can still
    ' apply them. The marker is derived from the module version id (a
    ' per-compile GUID that no other build shares), so each build skips only
    ' the rows it parked itself and re-tries rows parked by any other build
    ' like any pending row.
    Private ReadOnly _deferredInboxMarker As String = CreateDeferredInboxMarker()

    ' Every entity type whose apply handler this build carries. A pending
    ' message of any other type was produced by a newer build: defer it
    ' (retryable) instead of failing it as an unknown message type.
    Private ReadOnly _knownInboxEntityTypes As New HashSet(Of String)(New String() {
        "BranchProductBalance", "ProductMaster", "CustomerMaster", "SupplierMaster",
        "SecurityRole", "EmployeeMaster", "FinanceAccountMaster", "CategoryMaster",
        "SubCategoryMaster", "UnitMaster", "WarehouseMaster", "CurrencySet",
        "SalesRep", "PurchaseRep", "PosShiftRep", "BranchDocRep",
        "BranchFinanceBalance", "BranchCashTransfer", "BranchStockTransfer",
        "BranchPartyBalance", "BranchStockRequest", "FenvizoCatalogAccess"
    }, StringComparer.Ordinal)

    ''' <summary>
    ''' Returns 0 without touching either queue when BranchSyncHelper reports no configured branch
    ''' sync warehouse. Otherwise it returns the sum of dispatched outbox rows and applied inbox
    ''' rows; for example, 3 dispatched plus 5 applied returns 8. Failed, skipped and deferred rows
    ''' are not counted, and each limit bounds only its own pass.
    ''' </summary>
    Public Function ProcessPendingBranchSync(connectionString As String, Optional maxOutboxItems As Integer = 20, Optional maxInboxItems As Integer = 20) As Integer
        If Not BranchSyncHelper.HasConfiguredBranchSyncWarehouse(connectionString) Then Return 0

        Dim totalProcessed As Integer = 0
        totalProcessed += DispatchPendingOutboxMessages(connectionString, maxOutboxItems)
        totalProcessed += ProcessPendingInboxMessages(connectionString, maxInboxItems)
        Return totalProcessed
    End Function

    ''' <summary>
    ''' Returns the number of outbox rows the target database accepted. The local sync schema must
    ''' be ensured first, so a blank connection string or a failed schema check returns 0 before any
    ''' outbox row is read.
    ''' </summary>
    Public Function DispatchPendingOutboxMessages(connectionString As String, Optional maxItems As Integer = 20) As Integer
        If String.IsNullOrWhiteSpace(connectionString) OrElse Not BranchSyncHelper.EnsureBranchSyncSchema(connectionString) Then
            Return 0
        End If

        Dim pendingItems As List(Of BranchSyncOutboxItem) = LoadPendingOutboxItems(connectionString, maxItems)
        Dim dispatchedCount As Integer = 0
        ' Keyed by the trimmed server address, ignoring case, so each distinct target gets its
        ' schema checks once per call. A target that fails is remembered as not ready for the rest
        ' of the batch. For example, five rows for the same failing server run the checks only
        ' once.
        Dim targetReadyCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

        For Each item As BranchSyncOutboxItem In pendingItems
            Dim targetServerAddress As String = If(item.TargetServerAddress, "").Trim()
            ' A missing address is recorded as a failed dispatch straight away, without building a
            ' connection string or contacting anything.
            If targetServerAddress = "" Then
                BranchSyncHelper.MarkSyncOutboxDispatchResult(connectionString, item.OutboxID, item.TargetWarehouseID, item.TargetWarehouseName, targetServerAddress, False, "Target server address is missing.")
                Continue For
            End If

            Dim targetConnectionString As String = BuildTargetConnectionString(connectionString, targetServerAddress)
            If Not targetReadyCache.ContainsKey(targetServerAddress) Then
                targetReadyCache(targetServerAddress) = Not String.IsNullOrWhiteSpace(targetConnectionString) AndAlso
                    BranchSyncHelper.EnsureBranchSyncSchema(targetConnectionString) AndAlso
                    BranchOperationalSyncHelper.EnsureBranchOperationalSyncSchema(targetConnectionString, False)
            End If

            ' Rows for a target that is not ready are skipped with no result written, so their
            ' status and NextAttemptAt stay unchanged. They are selected again on the next call
            ' and are not counted as dispatched.
            If Not targetReadyCache(targetServerAddress) Then
                Continue For
            End If

            Try
                ' The sending server is taken from the Data Source of the local connection string,
                ' so the target inbox row records where the message came from. An unparseable
                ' local string yields an empty address rather than an exception.
                Dim sourceServerAddress As String = GetConnectionServerAddress(connectionString)
                Dim inboxId As Integer = BranchSyncHelper.RegisterSyncInboxMessage(
                    targetConnectionString,
                    item.MessageGuid,
                    sourceServerAddress,
                    item.SourceWarehouseID,
                    item.SourceWarehouseName,
                    item.EntityType,
                    item.EntityKey,
                    item.OperationType,
                    item.Payload)

                ' A non-positive inbox id is turned into an exception so it follows the same
                ' failure path as a connection error, with the error text stored on the outbox
                ' row.
                If inboxId <= 0 Then
                    Throw New InvalidOperationException("The sync message was not accepted by the target database.")
                End If

                BranchSyncHelper.MarkSyncOutboxDispatchResult(connectionString, item.OutboxID, item.TargetWarehouseID, item.TargetWarehouseName, targetServerAddress, True, "")
                dispatchedCount += 1
            Catch ex As Exception
                BranchSyncHelper.MarkSyncOutboxDispatchResult(connectionString, item.OutboxID, item.TargetWarehouseID, item.TargetWarehouseName, targetServerAddress, False, ex.Message)
            End Try
        Next

        Return dispatchedCount
    End Function

    Public Function ProcessPendingInboxMessages(connectionString As String, Optional maxItems As Integer = 20) As Integer
        If String.IsNullOrWhiteSpace(connectionString) OrElse Not BranchSyncHelper.EnsureBranchSyncSchema(connectionString) Then
            Return 0
        End If

        Dim pendingItems As List(Of BranchSyncInboxItem) = LoadPendingInboxItems(connectionString, maxItems)
        Dim processedCount As Integer = 0
        ' The role is resolved once for the whole batch and passed to every handler call, rather
        ' than read again for each message.
        Dim currentIsMaster As Boolean = Not IsCurrentDatabaseExternalBranch(connectionString)

        For Each item As BranchSyncInboxItem In pendingItems
            ' A message of a type this build cannot handle was produced by a
            ' newer build: park it with this build's per-compile marker for a
            ' retry by a newer build, and do nothing else.
            If Not IsKnownInboxEntityType(item.EntityType) Then
                ' The deferred row stays pending and counts as neither processed nor failed.
                ' LoadPendingInboxItems filters it out for this build from then on.
                DeferSyncInboxMessage(connectionString, item.InboxID)
                Continue For
            End If

            Try
                Dim applied As Boolean = ApplyInboxMessage(connectionString, item, currentIsMaster)
                ' A handler that returns False is recorded as failed with a fixed text. An
                ' exception records its own message instead, and only successful applies raise the
                ' count.
                If applied Then
                    BranchSyncHelper.MarkSyncInboxProcessed(connectionString, item.InboxID, True, "")
                    processedCount += 1
                Else
                    BranchSyncHelper.MarkSyncInboxProcessed(connectionString, item.InboxID, False, "Unsupported message payload.")
                End If
            Catch ex As Exception
                BranchSyncHelper.MarkSyncInboxProcessed(connectionString, item.InboxID, False, ex.Message)
            End Try
        Next

        Return processedCount
    End Function

    ''' <summary>
    ''' Appends the module version id, formatted as 32 hex digits without hyphens, to a fixed text,
    ''' so the marker differs between compiled builds. The exact string compare in
    ''' LoadPendingInboxItems then matches only rows this build parked. Any exception while reading
    ''' the id is swallowed, so building the marker during module initialization cannot fail.
    ''' </summary>
    Private Function CreateDeferredInboxMarker() As String
        Dim buildId As String = ""

        Try
            buildId = Reflection.Assembly.GetExecutingAssembly().ManifestModule.ModuleVersionId.ToString("N")
        Catch
        End Try

        Return "DEFERRED (unknown message type for this program version) " & buildId
    End Function

    ''' <summary>
    ''' Trims the name and treats null as empty, then compares it case-sensitively. For example, "
    ''' ProductMaster " is known, but "productmaster" is not and gets deferred. This set must stay
    ''' in step with the Case labels in ApplyInboxMessage, because a name listed here without a Case
    ''' falls through to Return False and is failed instead of deferred.
    ''' </summary>
    Private Function IsKnownInboxEntityType(entityType As String) As Boolean
        Return _knownInboxEntityTypes.Contains(If(entityType, "").Trim())
    End Function

    ' Marks a pending inbox message with this build's marker so this build
    ' stops re-trying it while it stays pending for a newer build.
    Private Sub DeferSyncInboxMessage(connectionString As String, inboxId As Integer)
        Using connection As New SqlConnection(connectionString)
            connection.Open()

            ' The Status condition makes the update touch nothing if the row stopped being pending
            ' between loading and parking. Any earlier LastError text is overwritten by the
            ' marker.
            Using cmd As New SqlCommand("UPDATE dbo.SyncInbox SET LastError=@Marker WHERE InboxID=@InboxID AND Status=@PendingStatus", connection)
                cmd.Parameters.AddWithValue("@Marker", _deferredInboxMarker)
                cmd.Parameters.AddWithValue("@InboxID", inboxId)
                cmd.Parameters.AddWithValue("@PendingStatus", 0)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Routes on the same trimmed entity type that IsKnownInboxEntityType checks and returns the
    ''' handler's result; an unmatched type returns False. Only the stock balance handler receives
    ''' the entity key and source warehouse name. The master-data handlers also receive
    ''' OperationType, and the remaining handlers get only the payload.
    ''' </summary>
    Private Function ApplyInboxMessage(connectionString As String, item As BranchSyncInboxItem, currentIsMaster As Boolean) As Boolean
        Select Case If(item.EntityType, "").Trim()
            Case "BranchProductBalance"
                Dim applied As Boolean = BranchProductBalanceHelper.ApplyBranchProductBalancePayload(
                    connectionString,
                    item.Payload,
                    "SYNC",
                    item.EntityKey,
                    item.SourceWarehouseName)

                ' Server-side fan-out: the master relays the balance to every
                ' other branch. Only the master does this, so relayed copies
                ' that land on branch databases never fan out again.
                If applied AndAlso currentIsMaster Then
                    ' Fan-out runs only after the balance has been applied to this database, and
                    ' it works from the same raw payload the handler just accepted.
                    QueueBranchBalanceFanOut(connectionString, item)
                End If

                Return applied
            Case "ProductMaster"
                Return ProductMasterSyncHelper.ApplyProductMasterSyncPayload(connectionString, item.Payload, item.OperationType)
            Case "CustomerMaster"
                Return CustomerMasterSyncHelper.ApplyCustomerMasterSyncPayload(connectionString, item.Payload, item.OperationType)
            Case "SupplierMaster"
                Return SupplierMasterSyncHelper.ApplySupplierMasterSyncPayload(connectionString, item.Payload, item.OperationType)
            Case "SecurityRole"
                Return EmployeeMasterSyncHelper.ApplySecurityRoleSyncPayload(connectionString, item.Payload, item.OperationType)
            Case "EmployeeMaster"
                Return EmployeeMasterSyncHelper.ApplyEmployeeMasterSyncPayload(connectionString, item.Payload, item.OperationType)
            Case "FinanceAccountMaster"
                Return FinanceAccountMasterSyncHelper.ApplyFinanceAccountMasterSyncPayload(connectionString, item.Payload, item.OperationType)
            Case "CategoryMaster"
                Return ProductReferenceSyncHelper.ApplyCategorySyncPayload(connectionString, item.Payload, item.OperationType)
            Case "SubCategoryMaster"
                Return ProductReferenceSyncHelper.ApplySubCategorySyncPayload(connectionString, item.Payload, item.OperationType)
            Case "UnitMaster"
                Return ProductReferenceSyncHelper.ApplyUnitMasterSyncPayload(connectionString, item.Payload, item.OperationType)
            Case "WarehouseMaster"
                Return WarehouseLocationHelper.ApplyWarehouseMasterPayload(connectionString, item.Payload, item.OperationType)
            Case "CurrencySet"
                ' A relayed currency set is never applied back to the master
                ' itself, so fan-out cannot turn into a loop.
                If currentIsMaster Then Return True
                ' Reached only on a branch database, where the relayed set is applied locally.
                Return CurrencyHelper.ApplyCurrencySyncPayload(connectionString, item.Payload)
            Case "FenvizoCatalogAccess"
                ' A relayed grant set is never applied back to the master
                ' itself, so fan-out cannot loop.
                If currentIsMaster Then Return True
                ' Reached only on a branch database, where the relayed payload is applied locally.
                Return FenvizoCatalogAccess.ApplySyncPayload(connectionString, item.Payload)

            ' Branch -> master operational report sync
            Case "SalesRep"
                Return BranchOperationalSyncHelper.ApplySalesRepSyncPayload(connectionString, item.Payload)
            Case "PurchaseRep"
                Return BranchOperationalSyncHelper.ApplyPurchaseRepSyncPayload(connectionString, item.Payload)
            Case "PosShiftRep"
                Return BranchOperationalSyncHelper.ApplyPosShiftRepSyncPayload(connectionString, item.Payload)
            Case "BranchDocRep"
                Return BranchDocumentRepHelper.ApplyBranchDocRepPayload(connectionString, item.Payload)
            Case "BranchFinanceBalance"
                Return BranchFinanceSyncHelper.ApplyBranchFinanceBalancePayload(connectionString, item.Payload)
            Case "BranchCashTransfer"
                Return BranchCashTransferHelper.ApplyBranchCashTransferPayload(connectionString, item.Payload)
            Case "BranchStockTransfer"
                Return BranchStockTransferHelper.ApplyBranchStockTransferPayload(connectionString, item.Payload)

            Case "BranchPartyBalance"
                Return BranchPartyBalanceHelper.ApplyBranchPartyBalancePayload(connectionString, item.Payload)

            ' Warehouse request hub (branch -> master -> source branch)
            Case "BranchStockRequest"
                Return BranchStockRequestHelper.ApplyBranchStockRequestPayload(connectionString, item.Payload)
        End Select

        Return False
    End Function

    ' Relays a branch-originated stock balance from the master to every other
    ' external warehouse branch, queued as a superseding outbox message.
    Private Sub QueueBranchBalanceFanOut(connectionString As String, item As BranchSyncInboxItem)
        ' Malformed JSON is swallowed and treated as an absent payload, so fan-out is skipped
        ' while the earlier apply result still stands.
        Dim payload As BranchProductBalancePayload = Nothing
        Try
            payload = JsonConvert.DeserializeObject(Of BranchProductBalancePayload)(item.Payload)
        Catch
            payload = Nothing
        End Try

        ' Without a positive branch warehouse id there is no origin to exclude, so nothing is
        ' queued.
        If payload Is Nothing OrElse payload.BranchWarehouseID <= 0 Then Return

        ' One connection is opened and shared by every queued row, and Nothing is passed as the
        ' transaction. The target list itself is read through BranchSyncHelper with the connection
        ' string, not with this connection.
        Using connection As New SqlConnection(connectionString)
            connection.Open()

            For Each target As ExternalWarehouseSyncTarget In BranchSyncHelper.GetExternalReplicationTargets(connectionString)
                ' The originating branch is skipped so its own balance is not echoed back. For
                ' example, a balance from warehouse 7 with targets 5, 7 and 9 is queued for 5 and
                ' 9 only. The payload is forwarded unchanged, and the source id and name come from
                ' the payload, not from the inbox row.
                If target.WarehouseID = payload.BranchWarehouseID Then Continue For

                BranchProductBalanceHelper.QueueSupersedingOutbox(
                    connection,
                    Nothing,
                    "BranchProductBalance",
                    If(item.EntityKey, "").Trim(),
                    "UPSERT",
                    item.Payload,
                    payload.BranchWarehouseID,
                    payload.BranchWarehouseName,
                    target.WarehouseID,
                    target.WarehouseName,
                    target.ServerAddress)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Picks pending rows and failed rows whose NextAttemptAt is empty or has passed, so failed
    ''' dispatches are retried on a schedule. Rows are taken oldest first by CreatedAt, with
    ''' OutboxID breaking ties. ISNULL turns missing text into empty strings and missing ids into 0,
    ''' so the conversions below never meet DBNull; MessageGuid is read unwrapped.
    ''' </summary>
    Private Function LoadPendingOutboxItems(connectionString As String, maxItems As Integer) As List(Of BranchSyncOutboxItem)
        Dim pendingItems As New List(Of BranchSyncOutboxItem)()

        Using connection As New SqlConnection(connectionString)
            connection.Open()

            Dim query As String =
"
SELECT TOP (@MaxItems)
    OutboxID,
    MessageGuid,
    ISNULL(EntityType, N'') AS EntityType,
    ISNULL(EntityKey, N'') AS EntityKey,
    ISNULL(OperationType, N'') AS OperationType,
    ISNULL(Payload, N'') AS Payload,
    ISNULL(SourceWarehouseID, 0) AS SourceWarehouseID,
    ISNULL(SourceWarehouseName, N'') AS SourceWarehouseName,
    ISNULL(TargetWarehouseID, 0) AS TargetWarehouseID,
    ISNULL(TargetWarehouseName, N'') AS TargetWarehouseName,
    ISNULL(TargetServerAddress, N'') AS TargetServerAddress
FROM dbo.SyncOutbox
WHERE Status IN (@PendingStatus, @FailedStatus)
  AND (NextAttemptAt IS NULL OR NextAttemptAt <= GETDATE())
ORDER BY CreatedAt, OutboxID"

            Using cmd As New SqlCommand(query, connection)
                ' Math.Max keeps TOP at least 1, so a limit of 0 or below still loads one row.
                cmd.Parameters.AddWithValue("@MaxItems", Math.Max(1, maxItems))
                cmd.Parameters.AddWithValue("@PendingStatus", 0)
                cmd.Parameters.AddWithValue("@FailedStatus", 3)

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        pendingItems.Add(New BranchSyncOutboxItem() With {
                            .OutboxID = Convert.ToInt32(reader("OutboxID")),
                            .MessageGuid = CType(reader("MessageGuid"), Guid),
                            .EntityType = reader("EntityType").ToString().Trim(),
                            .EntityKey = reader("EntityKey").ToString().Trim(),
                            .OperationType = reader("OperationType").ToString().Trim(),
                            .Payload = reader("Payload").ToString(),
                            .SourceWarehouseID = Convert.ToInt32(reader("SourceWarehouseID")),
                            .SourceWarehouseName = reader("SourceWarehouseName").ToString().Trim(),
                            .TargetWarehouseID = Convert.ToInt32(reader("TargetWarehouseID")),
                            .TargetWarehouseName = reader("TargetWarehouseName").ToString().Trim(),
                            .TargetServerAddress = reader("TargetServerAddress").ToString().Trim()
                        })
                    End While
                End Using
            End Using
        End Using

        Return pendingItems
    End Function

    ''' <summary>
    ''' Only rows with the pending status are read, so a failed inbox row is not retried here,
    ''' unlike a failed outbox row. Rows parked by this build match the marker and are excluded,
    ''' while rows parked by another build carry a different marker and load like any pending row.
    ''' Rows are taken oldest first by CreatedAt, then InboxID.
    ''' </summary>
    Private Function LoadPendingInboxItems(connectionString As String, maxItems As Integer) As List(Of BranchSyncInboxItem)
        Dim pendingItems As New List(Of BranchSyncInboxItem)()

        Using connection As New SqlConnection(connectionString)
            connection.Open()

            Dim query As String =
"
SELECT TOP (@MaxItems)
    InboxID,
    MessageGuid,
    ISNULL(SourceServerAddress, N'') AS SourceServerAddress,
    ISNULL(SourceWarehouseID, 0) AS SourceWarehouseID,
    ISNULL(SourceWarehouseName, N'') AS SourceWarehouseName,
    ISNULL(EntityType, N'') AS EntityType,
    ISNULL(EntityKey, N'') AS EntityKey,
    ISNULL(OperationType, N'') AS OperationType,
    ISNULL(Payload, N'') AS Payload
FROM dbo.SyncInbox
WHERE Status = @PendingStatus
  AND ISNULL(LastError, N'') <> @DeferredMarker
ORDER BY CreatedAt, InboxID"

            Using cmd As New SqlCommand(query, connection)
                ' The same floor of one row applies as in the outbox query.
                cmd.Parameters.AddWithValue("@MaxItems", Math.Max(1, maxItems))
                cmd.Parameters.AddWithValue("@PendingStatus", 0)
                cmd.Parameters.AddWithValue("@DeferredMarker", _deferredInboxMarker)

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        pendingItems.Add(New BranchSyncInboxItem() With {
                            .InboxID = Convert.ToInt32(reader("InboxID")),
                            .MessageGuid = CType(reader("MessageGuid"), Guid),
                            .SourceServerAddress = reader("SourceServerAddress").ToString().Trim(),
                            .SourceWarehouseID = Convert.ToInt32(reader("SourceWarehouseID")),
                            .SourceWarehouseName = reader("SourceWarehouseName").ToString().Trim(),
                            .EntityType = reader("EntityType").ToString().Trim(),
                            .EntityKey = reader("EntityKey").ToString().Trim(),
                            .OperationType = reader("OperationType").ToString().Trim(),
                            .Payload = reader("Payload").ToString()
                        })
                    End While
                End Using
            End Using
        End Using

        Return pendingItems
    End Function

    ''' <summary>
    ''' The database counts as an external branch only when a profile exists, sync is enabled and
    ''' the branch warehouse id is positive; in every other case it is treated as the master. For
    ''' example, a profile with sync enabled and BranchWarehouseID 0 makes this database the master.
    ''' </summary>
    Private Function IsCurrentDatabaseExternalBranch(connectionString As String) As Boolean
        Dim profile As BranchSyncClientProfile = BranchSyncHelper.GetSyncClientProfile(connectionString)
        Return profile IsNot Nothing AndAlso profile.IsSyncEnabled AndAlso profile.BranchWarehouseID > 0
    End Function

    ''' <summary>
    ''' Keeps every setting of the normalized base string, such as credentials and database, and
    ''' replaces only Data Source with the trimmed target address. It also enables multiple active
    ''' result sets and sets a 5-second connect timeout, so an unreachable branch fails fast. Either
    ''' input being blank returns an empty string, which the dispatcher treats as a target that is
    ''' not ready.
    ''' </summary>
    Friend Function BuildTargetConnectionString(baseConnectionString As String, targetServerAddress As String) As String
        Dim normalized As String = AppRuntimeSettings.NormalizeConnectionStringSetting(baseConnectionString)
        If String.IsNullOrWhiteSpace(normalized) OrElse String.IsNullOrWhiteSpace(targetServerAddress) Then
            Return ""
        End If

        Dim builder As New SqlConnectionStringBuilder(normalized)
        builder.DataSource = targetServerAddress.Trim()
        builder.MultipleActiveResultSets = True
        builder.ConnectTimeout = 5
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' Yields the trimmed Data Source, or an empty string instead of an exception when the input is
    ''' blank or cannot be parsed by SqlConnectionStringBuilder.
    ''' </summary>
    Private Function GetConnectionServerAddress(connectionString As String) As String
        Dim normalized As String = AppRuntimeSettings.NormalizeConnectionStringSetting(connectionString)
        If String.IsNullOrWhiteSpace(normalized) Then Return ""

        Try
            Dim builder As New SqlConnectionStringBuilder(normalized)
            Return If(builder.DataSource, "").Trim()
        Catch
            Return ""
        End Try
    End Function

    Private Function NormalizeFanOutServerIdentity(serverName As String) As String
        Dim normalized As String = If(serverName, "").Trim()
        If normalized = "" Then Return ""

        If normalized.StartsWith("tcp:", StringComparison.OrdinalIgnoreCase) Then
            normalized = normalized.Substring(4).Trim()
        End If

        Dim slashIndex As Integer = normalized.IndexOf("/"c)
        If slashIndex >= 0 Then normalized = normalized.Substring(0, slashIndex).Trim()

        Dim commaIndex As Integer = normalized.IndexOf(","c)
        If commaIndex >= 0 Then normalized = normalized.Substring(0, commaIndex).Trim()

        Return normalized.ToUpperInvariant()
    End Function

End Module

''' <summary>
''' One replication target returned by BranchSyncHelper.GetExternalReplicationTargets. Fan-out
''' compares WarehouseID against the originating branch and passes ServerAddress on as the outbox
''' row's target server.
''' </summary>
Public Class ExternalWarehouseSyncTarget
    Public Property WarehouseID As Integer
    Public Property WarehouseName As String = ""
    Public Property ServerAddress As String = ""
End Class

''' <summary>
''' Sync settings read through BranchSyncHelper.GetSyncClientProfile. Here only IsSyncEnabled and
''' BranchWarehouseID decide whether this database acts as a branch or as the master.
''' </summary>
Public Class BranchSyncClientProfile
    Public Property BranchWarehouseID As Integer
    Public Property BranchWarehouseName As String = ""
    Public Property MasterServerAddress As String = ""
    Public Property IsSyncEnabled As Boolean
End Class

' Moves stock between branches, or between two warehouses of the same node, as a two-step
' transfer: the goods leave the source warehouse on send and enter the target warehouse on
' receive. Sending takes the stock out and stores a header with its lines. For a cross-branch
' transfer it also queues a SENT message carrying those lines. Receiving books what arrived and
' closes the header. An internal voucher returns the shortfall at once; a cross-branch transfer
' queues a RESOLVED message, and ApplyBranchStockTransferPayload applies it on the source to
' return the shortfall and balance the CONFIRM/RETURN postings. Every step runs in one
' serializable transaction with the header row locked.
Imports System.Data.SqlClient
Imports Newtonsoft.Json

''' <summary>
''' Stock transfers between branches -
''' the goods move physically and stay valued until they arrive (the handling
''' cost carrier, with the capitalisation store as the loading account).
''' </summary>
''' <remarks>
''' One table per transfer (BranchStockTransfer) + its item lines, the operations
''' postings (BranchStockTransferPosting - dispatch out / receive + any remainder
''' transfer in / confirm+return back into stock), and a small event queue for the
''' live workload counter. The lines ride along with the message so the receiver
''' inserts them locally instead of round-tripping to a table. SENT and RESOLVED
''' ride entity "BranchStockTransfer" (idempotency "guid|EVENT"); a RESOLVED
''' message always carries every line back (per received-by-received entry) so
''' the sender always applies the return and the cost difference goes back to
''' stock.
''' </remarks>
Public Module BranchStockTransferHelper

    ''' <summary>
    ''' Entity type for every queued outbox row of this module; the outbox key is added as
    ''' "guid|EVENT" so SENT and RESOLVED for one transfer stay separate entries.
    ''' </summary>
    Public Const BranchStockTransferEntityType As String = "BranchStockTransfer"

    ''' <summary>
    ''' These four values are the only ones the Status CHECK constraint accepts. SENT is the only
    ''' open state; the other three are the closed results of receiving.
    ''' </summary>
    Public Const StockTransferSent As String = "SENT"
    Public Const StockTransferReceived As String = "RECEIVED"
    Public Const StockTransferPartial As String = "PARTIAL"
    Public Const StockTransferRejected As String = "REJECTED"

    ' Event names are both the queued message's event and the Status the
    ' transfer gets on each node; closing is its own status/event so the
    ' header's Status stays the whereabouts indicator (SENT means "in transit on
    ' the roads"), exactly as before for everything except the close reason.
    Private Const EventSent As String = "SENT"
    Private Const EventResolved As String = "RESOLVED"

    ''' <summary>
    ''' Posting kinds allowed by the EventKind CHECK constraint. The unique (TransferGuid,
    ''' EventKind) constraint together with AddPosting's existence test allows at most one posting
    ''' of each kind per transfer.
    ''' </summary>
    Public Const StockPostingDispatch As String = "DISPATCH"
    Public Const StockPostingReceive As String = "RECEIVE"
    Public Const StockPostingConfirm As String = "CONFIRM"
    Public Const StockPostingReturn As String = "RETURN"

    ''' <summary>
    ''' Connection strings whose schema has already been ensured in this process. Compared
    ''' case-insensitively, so strings that differ only in letter case share one entry.
    ''' </summary>
    Private ReadOnly _schemaReady As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' The lock covers only the cache test and the add. Two threads can therefore both run the DDL,
    ''' which is harmless because every statement in the batch is guarded by an existence check.
    ''' </summary>
    Public Sub EnsureBranchStockTransferSchema(connectionString As String)
        SyncLock _schemaReady
            If _schemaReady.Contains(connectionString) Then Return
        End SyncLock

        ' The stock movement and cash transfer schemas are ensured first, because later calls rely
        ' on their tables.
        StockMovementHelper.EnsureStockMovementSchema(connectionString)
        BranchCashTransferHelper.EnsureBranchCashTransferSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
IF OBJECT_ID(N'dbo.BranchStockTransfer', N'U') IS NULL
    CREATE TABLE dbo.BranchStockTransfer
    (
        TransferGuid UNIQUEIDENTIFIER NOT NULL PRIMARY KEY,
        LocalID INT IDENTITY(1,1) NOT NULL,
        TransferNo NVARCHAR(40) NOT NULL,
        FromNodeID INT NOT NULL,
        FromName NVARCHAR(100) NULL,
        FromWarehouseID INT NULL,              -- only on the sending node
        FromWarehouseName NVARCHAR(100) NULL,
        ToNodeID INT NOT NULL,
        ToName NVARCHAR(100) NULL,
        ToWarehouseID INT NULL,                -- only on the receiving node
        ToWarehouseName NVARCHAR(100) NULL,
        Status VARCHAR(10) NOT NULL CHECK (Status IN ('SENT','RECEIVED','PARTIAL','REJECTED')),
        TotalCost DECIMAL(18,2) NOT NULL,
        ReceivedCost DECIMAL(18,2) NULL,
        Notes NVARCHAR(500) NULL,
        SentBy NVARCHAR(100) NULL,
        SentAt DATETIME NOT NULL,
        ResolvedBy NVARCHAR(100) NULL,
        ResolvedAt DATETIME NULL,
        ResolveNote NVARCHAR(500) NULL,
        UpdatedAt DATETIME NOT NULL CONSTRAINT DF_BranchStockTransfer_UpdatedAt DEFAULT(GETDATE())
    );

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_BranchStockTransfer_LocalID' AND object_id = OBJECT_ID(N'dbo.BranchStockTransfer'))
    CREATE UNIQUE INDEX UX_BranchStockTransfer_LocalID ON dbo.BranchStockTransfer(LocalID);
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_BranchStockTransfer_Status' AND object_id = OBJECT_ID(N'dbo.BranchStockTransfer'))
    CREATE INDEX IX_BranchStockTransfer_Status ON dbo.BranchStockTransfer(Status, ToNodeID, SentAt);

IF OBJECT_ID(N'dbo.BranchStockTransferLine', N'U') IS NULL
    CREATE TABLE dbo.BranchStockTransferLine
    (
        TransferGuid UNIQUEIDENTIFIER NOT NULL,
        LineNumber INT NOT NULL,
        ProductID INT NOT NULL,
        ProductCode NVARCHAR(50) NULL,
        ProductName NVARCHAR(200) NULL,
        ExpiryDate DATETIME NULL,
        BaseQty DECIMAL(18,4) NOT NULL CHECK (BaseQty > 0),
        BaseUnitCost DECIMAL(18,6) NOT NULL,
        LineCost DECIMAL(18,2) NOT NULL,
        ReceivedBaseQty DECIMAL(18,4) NULL,
        CONSTRAINT PK_BranchStockTransferLine PRIMARY KEY (TransferGuid, LineNumber)
    );

IF OBJECT_ID(N'dbo.BranchStockTransferPosting', N'U') IS NULL
    CREATE TABLE dbo.BranchStockTransferPosting
    (
        PostingID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        TransferGuid UNIQUEIDENTIFIER NOT NULL,
        TransferNo NVARCHAR(40) NOT NULL,
        EventKind VARCHAR(10) NOT NULL CHECK (EventKind IN ('DISPATCH','RECEIVE','CONFIRM','RETURN')),
        Amount DECIMAL(18,2) NOT NULL CHECK (Amount > 0),
        PostedAt DATETIME NOT NULL,
        CONSTRAINT UX_BranchStockTransferPosting UNIQUE (TransferGuid, EventKind)
    );

-- Section 23: an issue voucher between two warehouses of the same place (no sync messages).
IF COL_LENGTH('dbo.BranchStockTransfer', 'IsInternal') IS NULL
    ALTER TABLE dbo.BranchStockTransfer ADD IsInternal BIT NOT NULL CONSTRAINT DF_BranchStockTransfer_IsInternal DEFAULT(0);", cn)
                ' The batch is idempotent: tables, indexes and the IsInternal column are created
                ' only when missing. The ALTER gives IsInternal a default of 0, so rows that
                ' existed before it read as cross-branch transfers.
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' The string is cached only after the batch succeeds, so a failed run is retried on the
        ' next call.
        SyncLock _schemaReady
            _schemaReady.Add(connectionString)
        End SyncLock
    End Sub

    ' ----- building the transfer -----

    ''' <summary>This node's warehouses - the picker for source/target.</summary>
    Public Function GetMyStockWarehouses(connectionString As String) As DataTable
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(
                "SELECT WarehouseID, RTRIM(WarehouseName) AS WarehouseName FROM dbo.Warehouses WHERE IsActive = 1 AND WarehouseScope = @Internal ORDER BY WarehouseID", cn)
                ' Only active warehouses whose scope is the literal "Internal" are listed.
                ' ReadWarehouseName applies the same filter when validating a chosen warehouse.
                cmd.Parameters.AddWithValue("@Internal", "Internal")
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>Available buckets of one product in one warehouse - the FEFO picker list.</summary>
    Public Function GetWarehouseExpiryBalances(connectionString As String, productId As Integer, warehouseId As Integer) As DataTable
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Runs the unlocked form of the bucket query, so the list is only a snapshot; the send
            ' re-checks the balances under locks.
            Using cmd As New SqlCommand(ExpiryBalanceSql(False), cn)
                cmd.Parameters.AddWithValue("@P", productId)
                cmd.Parameters.AddWithValue("@W", warehouseId)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Groups stock movements into one bucket per expiry month. The DATEADD/DATEDIFF pair maps any
    ''' date to the first day of its month at midnight. A bucket is kept only if its summed quantity
    ''' exceeds 0.00005, which drops empty buckets and rounding residue. Rows are ordered with
    ''' NULL-expiry buckets last and otherwise by the first column ascending, so the earliest month
    ''' comes first. With locked = True, UPDLOCK/HOLDLOCK hold the read rows and ranges until the
    ''' caller's transaction ends.
    ''' </summary>
    Private Function ExpiryBalanceSql(locked As Boolean) As String
        Return "SELECT DATEADD(month, DATEDIFF(month, 0, ExpiryDate), 0) AS ExpiryDate, " &
            "CAST(SUM(SignedQty) AS DECIMAL(18,4)) AS Qty " &
            "FROM dbo.StockMovement" & If(locked, " WITH (UPDLOCK, HOLDLOCK)", "") &
            " WHERE ProductID = @P AND WarehouseID = @W " &
            "GROUP BY DATEADD(month, DATEDIFF(month, 0, ExpiryDate), 0) HAVING SUM(SignedQty) > 0.00005 " &
            "ORDER BY CASE WHEN DATEADD(month, DATEDIFF(month, 0, ExpiryDate), 0) IS NULL THEN 1 ELSE 0 END, 1"
    End Function

    ''' <summary>The product's current base cost (smallest unit) - inventory valuation and price, same rate as the intercompany sync so both branches' statements agree.</summary>
    Public Function GetProductBaseCost(connectionString As String, productId As Integer) As Decimal
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Return ReadBaseCost(cn, Nothing, productId)
        End Using
    End Function

    ''' <summary>
    ''' Cost per smallest unit: CostFinalPrice if it is non-zero, else CostPrice, divided by a
    ''' factor taken from DefaultPurchaseUnit. The factor is 1 for 'Small',
    ''' SmallUnitQty/MediumUnitQty for 'Medium', SmallUnitQty/LargeUnitQty for 'Large', and 1
    ''' otherwise. For example, CostPrice 12 with 'Medium', SmallUnitQty 24 and MediumUnitQty 2
    ''' gives a factor of 12, so the cost is 1.000000. A zero quantity or factor becomes NULL
    ''' through NULLIF, and ISNULL turns that into 0.
    ''' </summary>
    Private Function ReadBaseCost(cn As SqlConnection, tr As SqlTransaction, productId As Integer) As Decimal
        Using cmd As New SqlCommand("
SELECT CAST(ISNULL(COALESCE(NULLIF(CostFinalPrice,0),CostPrice) / NULLIF(CASE DefaultPurchaseUnit WHEN 'Small' THEN 1.0 WHEN 'Medium' THEN SmallUnitQty/NULLIF(MediumUnitQty,0) WHEN 'Large' THEN SmallUnitQty/NULLIF(LargeUnitQty,0) ELSE 1.0 END,0), 0) AS DECIMAL(18,6))
FROM dbo.Product WHERE PID=@P", cn, tr)
            cmd.Parameters.AddWithValue("@P", productId)
            Dim v = cmd.ExecuteScalar()
            ' A missing product row gives 0. A negative stored cost is clamped to 0, so line costs
            ' are never negative.
            If v Is Nothing OrElse IsDBNull(v) Then Return 0D
            Return Math.Max(0D, Convert.ToDecimal(v))
        End Using
    End Function

    ' ----- the two lists (tabs) -----

    ''' <summary>Every transfer this node is involved in - sent or received - with my-side warehouse names joined in. Sent first, then by date.</summary>
    Public Function LoadBranchStockTransfers(connectionString As String) As DataTable
        EnsureBranchStockTransferSchema(connectionString)
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Returns at most 500 rows from the local table, in both directions, with in-transit
            ' (SENT) transfers first and then the newest. LineCount is counted per header by the
            ' correlated subquery.
            Using cmd As New SqlCommand("
SELECT TOP (500) t.TransferGuid, t.TransferNo, t.FromNodeID, t.FromName, t.FromWarehouseName, t.ToNodeID, t.ToName, t.ToWarehouseName,
       t.Status, t.TotalCost, t.ReceivedCost, t.Notes, t.SentBy, t.SentAt, t.ResolvedBy, t.ResolvedAt, t.ResolveNote,
       (SELECT COUNT(*) FROM dbo.BranchStockTransferLine l WHERE l.TransferGuid = t.TransferGuid) AS LineCount
FROM dbo.BranchStockTransfer t
ORDER BY CASE WHEN t.Status = 'SENT' THEN 0 ELSE 1 END, t.SentAt DESC", cn)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    Public Function LoadBranchStockTransferLines(connectionString As String, transferGuid As Guid) As DataTable
        EnsureBranchStockTransferSchema(connectionString)
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
SELECT LineNumber, ProductID, ProductCode, ProductName, ExpiryDate, BaseQty, BaseUnitCost, LineCost, ReceivedBaseQty
FROM dbo.BranchStockTransferLine WHERE TransferGuid = @G ORDER BY LineNumber", cn)
                cmd.Parameters.AddWithValue("@G", transferGuid)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Lists open transfers addressed to this node that were sent within the date range.
    ''' </summary>
    Public Function LoadIncomingIssueVouchers(connectionString As String, warehouseId As Integer, fromDate As Date, toDate As Date) As DataTable
        EnsureBranchStockTransferSchema(connectionString)
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The warehouse filter is off when @W <= 0. When it is on, cross-branch transfers
            ' always pass, because they have no destination warehouse until received; internal
            ' vouchers pass only if their ToWarehouseID equals @W. ISNULL covers rows that hold
            ' NULL in IsInternal.
            Using cmd As New SqlCommand("
SELECT t.TransferGuid, t.TransferNo, t.SentAt, t.FromName, t.FromWarehouseName, t.ToWarehouseID, t.ToWarehouseName,
       CAST(ISNULL(t.IsInternal, 0) AS BIT) AS IsInternal, t.TotalCost, t.Notes, t.SentBy,
       (SELECT COUNT(*) FROM dbo.BranchStockTransferLine l WHERE l.TransferGuid = t.TransferGuid) AS LineCount
FROM dbo.BranchStockTransfer t
WHERE t.Status = 'SENT' AND t.ToNodeID = @Me
  AND t.SentAt >= @From AND t.SentAt < @To
  AND (@W <= 0 OR ISNULL(t.IsInternal, 0) = 0 OR t.ToWarehouseID = @W)
ORDER BY t.SentAt", cn)
                cmd.Parameters.AddWithValue("@Me", BranchCashTransferHelper.GetMyNodeId(connectionString))
                cmd.Parameters.AddWithValue("@From", fromDate.Date)
                ' The upper bound is the day after toDate, used with "<", so the whole last day is
                ' included whatever the time part. For example, a toDate of the 10th gives "< the
                ' 11th at 00:00".
                cmd.Parameters.AddWithValue("@To", toDate.Date.AddDays(1))
                cmd.Parameters.AddWithValue("@W", warehouseId)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>Live-counter feed: transfers in flight toward this node.</summary>
    Public Function CountIncomingStockTransfers(connectionString As String) As Integer
        EnsureBranchStockTransferSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(
                "SELECT COUNT(*) FROM dbo.BranchStockTransfer WHERE Status = 'SENT' AND ToNodeID = @Me", cn)
                cmd.Parameters.AddWithValue("@Me", BranchCashTransferHelper.GetMyNodeId(connectionString))
                Return Convert.ToInt32(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ' ----- sending -----

    ''' <summary>
    ''' Sends items from one warehouse to a target branch: after validation, for
    ''' every item the goods leave in the smallest unit with their handling cost
    ''' (at cost, under the capitalisation store as the loading account), the
    ''' transfer is recorded, and the event is queued for the partner contact -
    ''' the goods leave entirely and the arrival destination is settled when it
    ''' is received, with the mismatch section for what did not arrive.
    ''' </summary>
    Public Function SendStockTransfer(connectionString As String, fromWarehouseId As Integer, toNode As BranchNodeInfo,
                                      lines As List(Of BranchStockTransferDraftLine), notes As String, user As String) As String
        EnsureBranchStockTransferSchema(connectionString)
        ' Input checks run before any connection is opened: a target is required, there must be 1
        ' to 500 lines, and every line needs a positive product ID and quantity. Any failure
        ' throws an ApplicationException, and nothing is written.
        If toNode Is Nothing Then Throw New ApplicationException("اختار المكان اللي هيستلم.")
        If lines Is Nothing OrElse lines.Count = 0 Then Throw New ApplicationException("ضيف أصناف للتحويل.")
        If lines.Count > 500 Then Throw New ApplicationException("أقصى عدد سطور في التحويل الواحد 500.")
        For Each l In lines
            If l.ProductID <= 0 OrElse l.BaseQty <= 0D Then Throw New ApplicationException("كمية غير صالحة للصنف " & l.ProductName & ".")
        Next

        Dim myNode As Integer = BranchCashTransferHelper.GetMyNodeId(connectionString)
        ' Sending to one's own node is refused. Same-node moves go through
        ' SendInternalStockTransfer instead.
        If toNode.NodeID = myNode Then Throw New ApplicationException("مينفعش تحوّل لنفس المكان.")
        Dim myName As String = BranchCashTransferHelper.GetMyNodeName(connectionString)

        ' The display name and employee ID are read on their own connections before the
        ' transaction starts. ToNullableInt turns a missing or non-positive employee ID into
        ' Nothing.
        Dim auditName As String = PosShiftHelper.GetUserDisplayName(connectionString, user)
        Dim employeeId As Integer? = ToNullableInt(PosShiftHelper.GetUserEmployeeId(connectionString, user))

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Serializable isolation keeps the balance checks, the number allocation, the stock
            ' movements and the queued message in one atomic unit. Any exception rolls all of it
            ' back and is rethrown unchanged.
            Using tr As SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Dim num As String = SendStockTransferCore(connectionString, cn, tr, fromWarehouseId, toNode, lines, notes,
                                                              user, auditName, employeeId, myNode, myName, 0)
                    tr.Commit()
                    Return num
                Catch
                    tr.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' An issue voucher between two of my own warehouses - the goods
    ''' move and report internally only, never travel, never queue a sync message.
    ''' </summary>
    Public Function SendInternalStockTransfer(connectionString As String, fromWarehouseId As Integer, toWarehouseId As Integer,
                                              lines As List(Of BranchStockTransferDraftLine), notes As String, user As String) As String
        EnsureBranchStockTransferSchema(connectionString)
        ' An internal voucher needs a positive target warehouse that differs from the source.
        ' Whether both warehouses belong to this node is checked later in the core by
        ' ReadWarehouseName.
        If toWarehouseId <= 0 OrElse toWarehouseId = fromWarehouseId Then Throw New ApplicationException("اختار مخزن استلام غير مخزن الصرف.")
        If lines Is Nothing OrElse lines.Count = 0 Then Throw New ApplicationException("ضيف أصناف للتحويل.")
        If lines.Count > 500 Then Throw New ApplicationException("أقصى عدد سطور في الإذن الواحد 500.")
        For Each l In lines
            If l.ProductID <= 0 OrElse l.BaseQty <= 0D Then Throw New ApplicationException("كمية غير صالحة للصنف " & l.ProductName & ".")
        Next

        Dim myNode As Integer = BranchCashTransferHelper.GetMyNodeId(connectionString)
        Dim myName As String = BranchCashTransferHelper.GetMyNodeName(connectionString)
        Dim auditName As String = PosShiftHelper.GetUserDisplayName(connectionString, user)
        Dim employeeId As Integer? = ToNullableInt(PosShiftHelper.GetUserEmployeeId(connectionString, user))

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr As SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' toNode is passed as Nothing. In the core, every use of toNode sits behind
                    ' the internal test, and a positive internalToWarehouseId makes that test
                    ' true.
                    Dim num As String = SendStockTransferCore(connectionString, cn, tr, fromWarehouseId, Nothing, lines, notes,
                                                              user, auditName, employeeId, myNode, myName, toWarehouseId)
                    tr.Commit()
                    Return num
                Catch
                    tr.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>toNode is Nothing for an internal (single-place) issue - the destination is another warehouse of the same place, and no contact or sync message is involved.</summary>
    Friend Function SendStockTransferCore(connectionString As String, cn As SqlConnection, tr As SqlTransaction,
                                          fromWarehouseId As Integer, toNode As BranchNodeInfo,
                                          lines As List(Of BranchStockTransferDraftLine), notes As String, user As String,
                                          auditName As String, employeeId As Integer?, myNode As Integer, myName As String,
                                          Optional internalToWarehouseId As Integer = 0) As String
        ' Internal versus cross-branch is decided only by whether internalToWarehouseId is
        ' positive. The self-target check is repeated here because Friend callers can reach the
        ' core without going through SendStockTransfer.
        Dim internal As Boolean = internalToWarehouseId > 0
        If Not internal AndAlso toNode.NodeID = myNode Then Throw New ApplicationException("مينفعش تحوّل لنفس المكان.")
        ' Both warehouse names are read with mustBeMine = True. An inactive warehouse, or one
        ' outside the "Internal" scope, throws before any stock moves.
        Dim fromWarehouseName As String = ReadWarehouseName(cn, tr, fromWarehouseId, True)
        Dim toWarehouseName As String = If(internal, ReadWarehouseName(cn, tr, internalToWarehouseId, True), "")
        ' An internal voucher targets this node itself. For a partner node, a fixed prefix is
        ' removed from the node name before it is stored.
        Dim toNodeId As Integer = If(internal, myNode, toNode.NodeID)
        Dim toNodeName As String = If(internal, myName, toNode.Name.Replace("فرع: ", ""))
        ' Resolve the contact target up front so a missing connection (central
        ' server / the branch itself) fails before anything leaves the shelf.
        Dim target As ExternalWarehouseSyncTarget = Nothing
        If Not internal Then
            ' Passes the partner node ID only when this node's ID is 0, and 0 otherwise. If no
            ' target comes back, the send is refused, so nothing is written without a route for
            ' its message.
            target = BranchCashTransferHelper.ResolveMessageTarget(connectionString, cn, tr,
                If(myNode = 0, toNode.NodeID, 0))
            If target Is Nothing Then Throw New ApplicationException("مفيش اتصال متعرّف بالمكان ده (سيرفر الإدارة أو الفرع).")
        End If

        ' Lines of the same product and expiry month are merged so each bucket
        ' is checked and moved once with its full quantity.
        Dim merged As List(Of BranchStockTransferDraftLine) = lines.
            GroupBy(Function(l) New With {Key .ProductID = l.ProductID, Key .Expiry = MonthStart(l.ExpiryDate)}).
            Select(Function(g) New BranchStockTransferDraftLine() With {
                .ProductID = g.Key.ProductID, .ExpiryDate = g.Key.Expiry,
                .ProductCode = g.First().ProductCode, .ProductName = g.First().ProductName,
                .BaseQty = Math.Round(g.Sum(Function(x) x.BaseQty), 4)}).
            ToList()

        ' Every bucket is locked and checked before anything is written, so a shortage throws with
        ' no partial movements. The 0.0001 tolerance lets a balance that is short only by rounding
        ' still pass.
        For Each l In merged
            Dim stock As Decimal = LockedBucketBalance(cn, tr, l.ProductID, fromWarehouseId, l.ExpiryDate)
            If stock + 0.0001D < l.BaseQty Then Throw New ApplicationException("رصيد «" & l.ProductName & "»" & _
                If(l.ExpiryDate.HasValue, " صلاحية " & l.ExpiryDate.Value.ToString("MM/yyyy"), "") & _
                " في «" & fromWarehouseName & "» = " & stock.ToString("0.####") & " (صغرى)، أقل من المطلوب " & l.BaseQty.ToString("0.####") & ".")
        Next

        Dim transferGuid As Guid = Guid.NewGuid()
        ' The number is taken after the checks and inside the same transaction, because
        ' NextStockTransferNo counts existing headers under a lock.
        Dim transferNo As String = NextStockTransferNo(cn, tr, myNode)

        Dim total As Decimal = 0
        Dim lineNumber As Integer = 0
        Dim messageLines As New List(Of BranchStockTransferLineMessage)()
        For Each l In merged
            lineNumber += 1
            ' The unit cost is re-read inside the transaction and stored per line. Example: 5.5
            ' units at 1.234567 is 6.7901185, which rounds to 6.79. The header total is the sum of
            ' these rounded line costs, so it always equals the sum of LineCost.
            Dim unitCost As Decimal = ReadBaseCost(cn, tr, l.ProductID)
            Dim lineCost As Decimal = Math.Round(l.BaseQty * unitCost, 2, MidpointRounding.AwayFromZero)
            total += lineCost
            messageLines.Add(New BranchStockTransferLineMessage() With {
                .LineNo = lineNumber, .ProductID = l.ProductID, .ProductCode = l.ProductCode,
                .ProductName = l.ProductName, .ExpiryDate = l.ExpiryDate, .BaseQty = l.BaseQty,
                .BaseUnitCost = unitCost, .LineCost = lineCost})
        Next

        Dim newLocalId As Integer
        ' The header starts as SENT with the current server time. The trailing SELECT returns the
        ' identity LocalID, which is used as the reference on the stock movements.
        Using cmd As New SqlCommand("
INSERT INTO dbo.BranchStockTransfer (TransferGuid, TransferNo, FromNodeID, FromName, FromWarehouseID, FromWarehouseName, ToNodeID, ToName, ToWarehouseID, ToWarehouseName, IsInternal, Status, TotalCost, Notes, SentBy, SentAt)
VALUES (@G, @No, @From, @FromName, @FromW, @FromWName, @To, @ToName, @ToW, @ToWName, @Internal, 'SENT', @Total, @Notes, @By, GETDATE());
SELECT LocalID FROM dbo.BranchStockTransfer WHERE TransferGuid = @G;", cn, tr)
            cmd.Parameters.AddWithValue("@G", transferGuid)
            cmd.Parameters.AddWithValue("@No", transferNo)
            cmd.Parameters.AddWithValue("@From", myNode)
            cmd.Parameters.AddWithValue("@FromName", myName)
            cmd.Parameters.AddWithValue("@FromW", fromWarehouseId)
            cmd.Parameters.AddWithValue("@FromWName", fromWarehouseName)
            cmd.Parameters.AddWithValue("@To", toNodeId)
            cmd.Parameters.AddWithValue("@ToName", toNodeName)
            cmd.Parameters.AddWithValue("@ToW", If(internal, CType(internalToWarehouseId, Object), DBNull.Value))
            cmd.Parameters.AddWithValue("@ToWName", If(internal, CType(toWarehouseName, Object), DBNull.Value))
            cmd.Parameters.AddWithValue("@Internal", internal)
            cmd.Parameters.AddWithValue("@Total", total)
            cmd.Parameters.AddWithValue("@Notes", Limit(notes, 500))
            cmd.Parameters.AddWithValue("@By", Limit(auditName, 100))
            newLocalId = Convert.ToInt32(cmd.ExecuteScalar())

            ' Lines are written without received quantities (withReceived = False), so
            ' ReceivedBaseQty stays NULL until the transfer is resolved.
            InsertLines(cn, tr, transferGuid, messageLines, False)

            ' The goods leave the source warehouse (smallest unit, at cost,
            ' under the capitalisation store as the loading account); the
            ' settlement section books the total so the inventory value leaves
            ' the warehouse account whole.
            For Each ml In messageLines
                ' One outbound movement per merged line is booked against the source warehouse and
                ' its expiry bucket, with the transfer number and LocalID as references.
                StockMovementHelper.SaveStockMovement(cn, tr, StockMovementHelper.StockMovementType.BranchTransferOut,
                    ml.ProductID, ml.BaseQty, Date.Now, fromWarehouseName, "", If(ml.ExpiryDate.HasValue, CType(ml.ExpiryDate.Value, Object), DBNull.Value),
                    "", "تحويل إلى " & If(internal, toWarehouseName, toNodeName), transferNo, newLocalId, fromWarehouseId, user, employeeId, True, False, True)
            Next
            ' Runs after all outbound movements, over the products involved, as a final guard
            ' against the stock balance going below zero.
            StockMovementHelper.EnsureNoNegativeStock(cn, tr, messageLines.Select(Function(x) x.ProductID), "تحويل الكمية دي")
        End Using

        ' The DISPATCH posting is the full book value that left. It is skipped when the total is
        ' zero, because AddPosting ignores amounts that are not positive.
        AddPosting(cn, tr, transferGuid, transferNo, StockPostingDispatch, total)
        ' Queuing comes last because QueueStockTransferMessage reads the header and lines back
        ' from the database. Internal vouchers queue nothing.
        If Not internal Then QueueStockTransferMessage(cn, tr, transferGuid, EventSent, auditName, "", target, myNode, myName)
        Return transferNo
    End Function

    ''' <summary>
    ''' FEFO allocation: first to last the warehouse's expiry buckets drain
    ''' (unknown expiry last). All within the caller's locked transaction.
    ''' </summary>
    Friend Function AllocateFefo(cn As SqlConnection, tr As SqlTransaction, productId As Integer, productCode As String,
                                 productName As String, warehouseId As Integer, baseQty As Decimal) As List(Of BranchStockTransferDraftLine)
        Dim allocated As New List(Of BranchStockTransferDraftLine)()
        Dim buckets As New DataTable()
        ' Uses the locked bucket query, so the allocation holds until the caller commits.
        Using cmd As New SqlCommand(ExpiryBalanceSql(True), cn, tr)
            cmd.Parameters.AddWithValue("@P", productId)
            cmd.Parameters.AddWithValue("@W", warehouseId)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(buckets)
            End Using
        End Using

        ' Buckets are drained in query order: the earliest month first, the undated bucket last.
        ' Example: buckets of 4 and 10 and a request for 6 give two lines, 4 from the first bucket
        ' and 2 from the second.
        Dim remaining As Decimal = baseQty
        For Each row As DataRow In buckets.Rows
            If remaining <= 0D Then Exit For
            Dim take As Decimal = Math.Min(remaining, Convert.ToDecimal(row("Qty")))
            If take <= 0D Then Continue For
            allocated.Add(New BranchStockTransferDraftLine() With {
                .ProductID = productId, .ProductCode = productCode, .ProductName = productName,
                .ExpiryDate = If(IsDBNull(row("ExpiryDate")), CType(Nothing, Date?), Convert.ToDateTime(row("ExpiryDate"))),
                .BaseQty = take})
            remaining -= take
        Next
        ' A shortfall above the 0.0001 tolerance throws, and nothing allocated so far is returned.
        If remaining > 0.0001D Then Throw New ApplicationException("رصيد «" & productName & "» مش كفاية: ناقص " & remaining.ToString("0.####") & " (صغرى).")
        Return allocated
    End Function

    ''' <summary>
    ''' Sums every expiry bucket of the product in the warehouse without locking. The result is only
    ''' a display value.
    ''' </summary>
    Public Function GetWarehouseBalance(connectionString As String, productId As Integer, warehouseId As Integer) As Decimal
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(
                "SELECT CAST(ISNULL(SUM(SignedQty),0) AS DECIMAL(18,4)) FROM dbo.StockMovement WHERE ProductID=@P AND WarehouseID=@W", cn)
                cmd.Parameters.AddWithValue("@P", productId)
                cmd.Parameters.AddWithValue("@W", warehouseId)
                Return Convert.ToDecimal(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ' ----- receiving -----

    ''' <summary>
    ''' Books the goods that arrived - received lines go into the receive
    ''' warehouse under the original expiry (a rejected transfer is all
    ''' mismatch, recorded in the transfer record). An internal voucher returns
    ''' the rest to the issuing warehouse at once; otherwise the source branch
    ''' gets a queued RESOLVED event so its stock closes out and both statements
    ''' reconcile.
    ''' </summary>
    Public Sub ReceiveStockTransfer(connectionString As String, transferGuid As Guid, intoWarehouseId As Integer,
                                    receivedByLine As Dictionary(Of Integer, Decimal), note As String, user As String)
        EnsureBranchStockTransferSchema(connectionString)
        Dim myNode As Integer = BranchCashTransferHelper.GetMyNodeId(connectionString)
        Dim myName As String = BranchCashTransferHelper.GetMyNodeName(connectionString)
        Dim auditName As String = PosShiftHelper.GetUserDisplayName(connectionString, user)
        Dim employeeId As Integer? = ToNullableInt(PosShiftHelper.GetUserEmployeeId(connectionString, user))

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr As SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' The header row lock makes this receive wait on any concurrent receive or
                    ' payload apply for the same transfer, so exactly one of them sees SENT.
                    Dim header As DataRow = LockTransfer(cn, tr, transferGuid)
                    If header Is Nothing Then Throw New ApplicationException("التحويل غير موجود.")
                    If Convert.ToString(header("Status")) <> StockTransferSent Then Throw New ApplicationException("التحويل اتعامل معاه قبل كده؛ حدّث الشاشة.")
                    ' Only the node the transfer is addressed to may receive it. For internal
                    ' vouchers that node is the sender itself.
                    If Convert.ToInt32(header("ToNodeID")) <> myNode Then Throw New ApplicationException("التحويل ده مش رايح للمكان ده.")

                    ' Resolve the received amount per line (and the return amount
                    ' = what did not arrive - every mismatch is recorded).
                    Dim transferLines As List(Of BranchStockTransferLineMessage) = ReadLines(cn, tr, transferGuid)
                    Dim anyReceived As Boolean = False
                    Dim allReceived As Boolean = True
                    For Each tl In transferLines
                        Dim received As Decimal = 0D
                        ' A line missing from the dictionary counts as 0 received. Values are
                        ' rounded to 4 decimals, matching the column scale, before the range
                        ' check.
                        If receivedByLine IsNot Nothing AndAlso receivedByLine.ContainsKey(tl.LineNo) Then received = Math.Round(receivedByLine(tl.LineNo), 4)
                        If received < 0D OrElse received > tl.BaseQty Then Throw New ApplicationException("الكمية المستلمة من «" & tl.ProductName & "» لازم تبقى بين صفر و" & tl.BaseQty.ToString("0.####") & ".")
                        tl.ReceivedBaseQty = received
                        If received > 0D Then anyReceived = True
                        If received < tl.BaseQty Then allReceived = False
                    Next
                    ' Any shortfall, including a full rejection, requires a note, which is stored
                    ' as ResolveNote and sent with the RESOLVED event.
                    If Not allReceived AndAlso String.IsNullOrWhiteSpace(note) Then Throw New ApplicationException("اكتب سبب عدم استلام الكمية كلها (هترجع للمرسل).")

                    ' Columns.Contains and the DBNull test make a header without the IsInternal
                    ' column, or with NULL in it, count as cross-branch.
                    Dim isInternal As Boolean = header.Table.Columns.Contains("IsInternal") AndAlso Not IsDBNull(header("IsInternal")) AndAlso Convert.ToBoolean(header("IsInternal"))
                    ' For an internal voucher, the warehouse chosen at send time overrides the
                    ' caller's intoWarehouseId.
                    If isInternal AndAlso Not IsDBNull(header("ToWarehouseID")) Then intoWarehouseId = Convert.ToInt32(header("ToWarehouseID"))
                    Dim fromNodeId As Integer = Convert.ToInt32(header("FromNodeID"))
                    Dim contact As ExternalWarehouseSyncTarget = Nothing
                    If Not isInternal Then
                        ' The route back to the sender is resolved before any stock moves, so a
                        ' missing route aborts the receive cleanly.
                        contact = BranchCashTransferHelper.ResolveMessageTarget(connectionString, cn, tr,
                            If(myNode = 0, fromNodeId, 0))
                        If contact Is Nothing Then Throw New ApplicationException("مفيش اتصال متعرّف بالمكان اللي بعت.")
                    End If

                    Dim transferNo As String = Convert.ToString(header("TransferNo"))
                    Dim newLocalId As Integer = Convert.ToInt32(header("LocalID"))
                    Dim into As String = ""
                    ' Computed once from the checked quantities. It feeds the RECEIVE posting, the
                    ' header's ReceivedCost and, for internal vouchers, the CONFIRM/RETURN split.
                    Dim receivedCost As Decimal = ReceivedCostOf(transferLines)

                    If anyReceived Then
                        ' The receive warehouse is validated only when something arrives. A full
                        ' rejection needs no warehouse and stores NULL for it.
                        into = ReadWarehouseName(cn, tr, intoWarehouseId, True)
                        ' Only lines with a positive received quantity must exist in the local
                        ' Product table. Products not yet synced block the receive with their
                        ' names listed.
                        Dim missing As String = MissingProducts(cn, tr, transferLines.Where(Function(x) x.ReceivedBaseQty.Value > 0D))
                        If missing <> "" Then Throw New ApplicationException("أصناف مش موجودة عندك لسه (مستنية مزامنة الأصناف من الإدارة): " & missing)

                        For Each tl In transferLines
                            If tl.ReceivedBaseQty.Value <= 0D Then Continue For
                            ' Each received quantity enters the receive warehouse under the expiry
                            ' month it left with.
                            StockMovementHelper.SaveStockMovement(cn, tr, StockMovementHelper.StockMovementType.BranchTransferIn,
                                tl.ProductID, tl.ReceivedBaseQty.Value, Date.Now, into, "", If(tl.ExpiryDate.HasValue, CType(tl.ExpiryDate.Value, Object), DBNull.Value),
                                "", "استلام من " & Convert.ToString(header("FromName")), transferNo, newLocalId, intoWarehouseId, user, employeeId, True, False, True)
                        Next
                        AddPosting(cn, tr, transferGuid, transferNo, StockPostingReceive, receivedCost)
                    End If

                    ' Example: lines of 10 and 5 received as 10 and 0 give PARTIAL; 10 and 5 give
                    ' RECEIVED; 0 and 0 give REJECTED.
                    Dim resolvedStatus As String = If(allReceived, StockTransferReceived, If(anyReceived, StockTransferPartial, StockTransferRejected))
                    ' The received quantities are written to the lines before the message is
                    ' queued, so the RESOLVED message carries them.
                    UpdateReceivedLines(cn, tr, transferGuid, transferLines)
                    ' The Status='SENT' condition together with the row-count test stops a second
                    ' resolution that got past the lock. The exception rolls back the movements
                    ' already booked.
                    Using cmd As New SqlCommand("
UPDATE dbo.BranchStockTransfer
SET Status=@S, ToWarehouseID=@W, ToWarehouseName=@WName, ReceivedCost=@RC, ResolvedBy=@By, ResolvedAt=GETDATE(), ResolveNote=@Note, UpdatedAt=GETDATE()
WHERE TransferGuid=@G AND Status='SENT'", cn, tr)
                        cmd.Parameters.AddWithValue("@S", resolvedStatus)
                        cmd.Parameters.AddWithValue("@W", If(anyReceived, CType(intoWarehouseId, Object), DBNull.Value))
                        cmd.Parameters.AddWithValue("@WName", If(anyReceived, CType(into, Object), DBNull.Value))
                        cmd.Parameters.AddWithValue("@RC", receivedCost)
                        cmd.Parameters.AddWithValue("@By", Limit(auditName, 100))
                        cmd.Parameters.AddWithValue("@Note", Limit(note, 500))
                        cmd.Parameters.AddWithValue("@G", transferGuid)
                        If cmd.ExecuteNonQuery() <> 1 Then Throw New ApplicationException("التحويل اتعامل معاه من جهاز تاني.")
                    End Using

                    If isInternal Then
                        ' The whole settlement is internal: the returning goods go
                        ' back to the issuing warehouse, balanced books, no
                        ' partner messages.
                        Dim fromWarehouseId As Integer = Convert.ToInt32(header("FromWarehouseID"))
                        Dim fromWarehouseName As String = Convert.ToString(header("FromWarehouseName"))
                        For Each tl In transferLines
                            Dim notReceived As Decimal = tl.BaseQty - tl.ReceivedBaseQty.Value
                            If notReceived <= 0D Then Continue For
                            StockMovementHelper.SaveStockMovement(cn, tr, StockMovementHelper.StockMovementType.BranchTransferReturnBack,
                                tl.ProductID, notReceived, Date.Now, fromWarehouseName, "", If(tl.ExpiryDate.HasValue, CType(tl.ExpiryDate.Value, Object), DBNull.Value),
                                "", "رجع من إذن صرف لم يُستلم في " & Convert.ToString(header("ToWarehouseName")), transferNo, newLocalId, fromWarehouseId, user, employeeId, True, False, True)
                        Next
                        ' CONFIRM gets the received value and RETURN gets TotalCost minus that
                        ' value. Because AddPosting skips non-positive amounts, a full receipt
                        ' books no RETURN and a rejection books no CONFIRM.
                        AddPosting(cn, tr, transferGuid, transferNo, StockPostingConfirm, receivedCost)
                        ' Keep the books balanced (the settlement section rule):
                        ' the voucher's book value is recognised whole - the
                        ' mismatch costs go back to stock as RETURN here too.
                        AddPosting(cn, tr, transferGuid, transferNo, StockPostingReturn, Convert.ToDecimal(header("TotalCost")) - receivedCost)
                    Else
                        ' The source closes on the event: it carries the full
                        ' per-line result so the source posts no more than what
                        ' the destination actually received.
                        QueueStockTransferMessage(cn, tr, transferGuid, EventResolved, auditName, note, contact, myNode, myName)
                    End If
                    tr.Commit()
                Catch
                    tr.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ' ----- applying an incoming message (or a stale redelivery) -----

    ''' <summary>
    ''' Applies a SENT/RESOLVED message. A transfer not known yet is created
    ''' from the header and lines carried by the message. RESOLVED closes a
    ''' transfer still in transit: on the source branch the unreceived part comes
    ''' back into stock and the CONFIRM/RETURN postings are booked, then the
    ''' header takes the partner's actual result. On the central server the
    ''' message is relayed on to the other branch.
    ''' </summary>
    Public Function ApplyBranchStockTransferPayload(connectionString As String, payloadJson As String) As Boolean
        ' Returns False without touching the database for unparsable JSON, an empty guid or a
        ' message with no lines. Every message, SENT or RESOLVED, must carry the lines.
        Dim msg As BranchStockTransferMessage = Nothing
        Try
            msg = JsonConvert.DeserializeObject(Of BranchStockTransferMessage)(payloadJson)
        Catch
            msg = Nothing
        End Try
        If msg Is Nothing OrElse msg.TransferGuid = Guid.Empty OrElse msg.Lines Is Nothing OrElse msg.Lines.Count = 0 Then Return False

        EnsureBranchStockTransferSchema(connectionString)
        Dim myNode As Integer = BranchCashTransferHelper.GetMyNodeId(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr As SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' The header row stays locked until commit, so redeliveries of the same guid,
                    ' and a concurrent local receive, apply one at a time.
                    Dim header As DataRow = LockTransfer(cn, tr, msg.TransferGuid)

                    ' On the destination the header is created from the lines
                    ' carried by the message; on the source it already exists.
                    If header Is Nothing Then
                        ' A header created from a message always starts as SENT and never gets
                        ' FromWarehouseID or ToWarehouseID. This is true even when the RESOLVED
                        ' event arrives first, in which case the resolve block below closes it in
                        ' the same transaction.
                        Using cmd As New SqlCommand("
INSERT INTO dbo.BranchStockTransfer (TransferGuid, TransferNo, FromNodeID, FromName, FromWarehouseName, ToNodeID, ToName, Status, TotalCost, Notes, SentBy, SentAt)
VALUES (@G, @No, @From, @FromName, @FromWName, @To, @ToName, 'SENT', @Total, @Notes, @By, @At)", cn, tr)
                            cmd.Parameters.AddWithValue("@G", msg.TransferGuid)
                            ' A blank transfer number is stored as "?" because the column is NOT
                            ' NULL.
                            cmd.Parameters.AddWithValue("@No", If(String.IsNullOrWhiteSpace(msg.TransferNo), "?", msg.TransferNo.Trim()))
                            cmd.Parameters.AddWithValue("@From", msg.FromNodeID)
                            cmd.Parameters.AddWithValue("@FromName", Limit(msg.FromName, 100))
                            cmd.Parameters.AddWithValue("@FromWName", Limit(msg.FromWarehouseName, 100))
                            cmd.Parameters.AddWithValue("@To", msg.ToNodeID)
                            cmd.Parameters.AddWithValue("@ToName", Limit(msg.ToName, 100))
                            cmd.Parameters.AddWithValue("@Total", msg.TotalCost)
                            cmd.Parameters.AddWithValue("@Notes", Limit(msg.Notes, 500))
                            cmd.Parameters.AddWithValue("@By", Limit(msg.SentBy, 100))
                            cmd.Parameters.AddWithValue("@At", msg.SentAt)
                            cmd.ExecuteNonQuery()
                        End Using
                        Dim messageLines As List(Of BranchStockTransferLineMessage) =
                            (From l In msg.Lines Select New BranchStockTransferLineMessage() With {
                                .LineNo = l.LineNo, .ProductID = l.ProductID, .ProductCode = l.ProductCode,
                                .ProductName = l.ProductName, .ExpiryDate = l.ExpiryDate, .BaseQty = l.BaseQty,
                                .BaseUnitCost = l.BaseUnitCost, .LineCost = l.LineCost}).ToList
                        ' Lines are copied without received quantities, so the stored lines always
                        ' start in the dispatched state.
                        InsertLines(cn, tr, msg.TransferGuid, messageLines, False)
                        ' Re-read under lock so the rest of the method works on the row just
                        ' inserted.
                        header = LockTransfer(cn, tr, msg.TransferGuid)
                    End If

                    ' Resolves only when all of the following hold: the event is RESOLVED, this
                    ' node still holds the transfer as SENT (so a redelivery after closing does
                    ' nothing), the message reports a closed status, and this node is not the
                    ' receiver. The receiver closed its own copy in ReceiveStockTransfer.
                    If msg.EventName = EventResolved AndAlso Convert.ToString(header("Status")) = StockTransferSent AndAlso msg.Status <> StockTransferSent AndAlso msg.ToNodeID <> myNode Then
                        Dim transferLines As List(Of BranchStockTransferLineMessage) = ReadLines(cn, tr, msg.TransferGuid)
                        ' Take the per-line result carried by the message; a line
                        ' without a result counts as nothing received, and each is
                        ' capped by the dispatched amount.
                        For Each tl In transferLines
                            ' Results are matched by line number. Example: dispatched 5 with a
                            ' reported 7 becomes 5, a negative report becomes 0, and a missing
                            ' line becomes 0.
                            Dim result As BranchStockTransferLineMessage = msg.Lines.FirstOrDefault(Function(x) x.LineNo = tl.LineNo)
                            Dim confirmed As Decimal = If(result IsNot Nothing AndAlso result.ReceivedBaseQty.HasValue, result.ReceivedBaseQty.Value, 0D)
                            tl.ReceivedBaseQty = Math.Max(0D, Math.Min(tl.BaseQty, confirmed))
                        Next
                        Dim receivedCost As Decimal = ReceivedCostOf(transferLines)
                        Dim totalCost As Decimal = Convert.ToDecimal(header("TotalCost"))
                        ' Stock and postings move only on the sending node, which is the only one
                        ' holding FromWarehouseID. Other nodes, such as the relay, only update
                        ' their header copy.
                        If msg.FromNodeID = myNode AndAlso Not IsDBNull(header("FromWarehouseID")) Then
                            Dim fromWarehouseId As Integer = Convert.ToInt32(header("FromWarehouseID"))
                            Dim fromWarehouseName As String = Convert.ToString(header("FromWarehouseName"))
                            Dim transferNo As String = Convert.ToString(header("TransferNo"))
                            Dim newLocalId As Integer = Convert.ToInt32(header("LocalID"))
                            For Each tl In transferLines
                                Dim notReceived As Decimal = tl.BaseQty - tl.ReceivedBaseQty.Value
                                If notReceived <= 0D Then Continue For
                                ' The shortfall returns to the original source warehouse. With no
                                ' user context, the movement is booked as "SYNC" and no employee.
                                StockMovementHelper.SaveStockMovement(cn, tr, StockMovementHelper.StockMovementType.BranchTransferReturnBack,
                                    tl.ProductID, notReceived, Date.Now, fromWarehouseName, "", If(tl.ExpiryDate.HasValue, CType(tl.ExpiryDate.Value, Object), DBNull.Value),
                                    "", "رجع من تحويل لم يُستلم في " & msg.ToName, transferNo, newLocalId, fromWarehouseId, "SYNC", Nothing, True, False, True)
                            Next
                            ' Same rule as for internal vouchers: received value to CONFIRM,
                            ' remainder to RETURN, and AddPosting drops zero amounts and any
                            ' repeat of an existing kind.
                            AddPosting(cn, tr, msg.TransferGuid, transferNo, StockPostingConfirm, receivedCost)
                            ' Keep the books balanced (the settlement section rule).
                            AddPosting(cn, tr, msg.TransferGuid, transferNo, StockPostingReturn, totalCost - receivedCost)
                        End If
                        UpdateReceivedLines(cn, tr, msg.TransferGuid, transferLines)
                        Using cmd As New SqlCommand("
UPDATE dbo.BranchStockTransfer
SET Status=@S, ToWarehouseName=@WName, ReceivedCost=@RC, ResolvedBy=@By, ResolvedAt=@At, ResolveNote=@Note, UpdatedAt=GETDATE()
WHERE TransferGuid=@G AND Status='SENT'", cn, tr)
                            ' The header takes the partner's reported status, its by/at/note and
                            ' warehouse name, with ReceivedCost recomputed from the capped lines.
                            cmd.Parameters.AddWithValue("@S", msg.Status)
                            cmd.Parameters.AddWithValue("@WName", Limit(msg.ToWarehouseName, 100))
                            cmd.Parameters.AddWithValue("@RC", receivedCost)
                            cmd.Parameters.AddWithValue("@By", Limit(msg.EventBy, 100))
                            cmd.Parameters.AddWithValue("@At", msg.EventAt)
                            cmd.Parameters.AddWithValue("@Note", Limit(msg.EventNote, 500))
                            cmd.Parameters.AddWithValue("@G", msg.TransferGuid)
                            cmd.ExecuteNonQuery()
                        End Using
                    End If

                    ' A relay hop: an external node's event goes on to my own branch.
                    If myNode = 0 Then
                        ' Node 0 forwards the event: a SENT message goes on to the destination
                        ' node, a RESOLVED message goes back to the source.
                        Dim destNode As Integer = If(msg.EventName = EventSent, msg.ToNodeID, msg.FromNodeID)
                        If destNode > 0 Then
                            Dim daughterTarget As ExternalWarehouseSyncTarget = BranchCashTransferHelper.ResolveMessageTarget(connectionString, cn, tr, destNode)
                            If daughterTarget IsNot Nothing Then
                                ' The original payload is forwarded unchanged with the same
                                ' "guid|EVENT" key. If no target resolves, nothing is queued but
                                ' the local apply still commits and returns True.
                                BranchSyncHelper.QueueSyncOutbox(cn, tr, BranchStockTransferEntityType, msg.TransferGuid.ToString() & "|" & msg.EventName,
                                    "UPSERT", payloadJson, 0, "الإدارة", daughterTarget.WarehouseID, daughterTarget.WarehouseName, daughterTarget.ServerAddress)
                            End If
                        End If
                    End If
                    tr.Commit()
                    Return True
                Catch
                    tr.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ' ----- internals -----

    ''' <summary>
    ''' Queues the lightweight event message (guid|EVENT dedupe key so both a
    ''' SENT and a RESOLVED can ride the same entity). Every event carries the
    ''' per-line result so far: SENT the dispatched quantities, RESOLVED the
    ''' received quantities - each event can ride alone and still settle.
    ''' </summary>
    Private Sub QueueStockTransferMessage(cn As SqlConnection, tr As SqlTransaction, transferGuid As Guid,
                                          eventName As String, eventBy As String, eventNote As String,
                                          target As ExternalWarehouseSyncTarget, myNode As Integer, myName As String)
        ' Reads the header again under the lock the caller already holds. The message therefore
        ' reflects everything written earlier in this transaction, including the current Status.
        Dim header As DataRow = LockTransfer(cn, tr, transferGuid)
        ' Lines come from ReadLines, so a SENT message carries NULL received quantities and a
        ' RESOLVED message carries those written by UpdateReceivedLines.
        Dim msg As New BranchStockTransferMessage() With {
            .TransferGuid = transferGuid, .TransferNo = Convert.ToString(header("TransferNo")),
            .FromNodeID = Convert.ToInt32(header("FromNodeID")), .FromName = Text(header("FromName")),
            .FromWarehouseName = Text(header("FromWarehouseName")),
            .ToNodeID = Convert.ToInt32(header("ToNodeID")), .ToName = Text(header("ToName")),
            .ToWarehouseName = Text(header("ToWarehouseName")),
            .TotalCost = Convert.ToDecimal(header("TotalCost")), .Notes = Text(header("Notes")),
            .SentBy = Text(header("SentBy")), .SentAt = Convert.ToDateTime(header("SentAt")),
            .EventName = eventName, .Status = Convert.ToString(header("Status")),
            .EventBy = If(eventBy, ""), .EventAt = Date.Now, .EventNote = If(eventNote, ""),
            .Lines = ReadLines(cn, tr, transferGuid)}
        ' Idempotency key "guid|EVENT", so re-queuing the same event for a transfer targets the
        ' same outbox entry, while the other event gets its own.
        BranchSyncHelper.QueueSyncOutbox(cn, tr, BranchStockTransferEntityType, transferGuid.ToString() & "|" & eventName,
            "UPSERT", JsonConvert.SerializeObject(msg), myNode, myName, target.WarehouseID, target.WarehouseName, target.ServerAddress)
    End Sub

    ''' <summary>
    ''' A fully received line contributes its stored LineCost exactly, so a full receipt totals
    ''' TotalCost. A partial line is revalued at its unit cost. Example: BaseQty 10 at 1.234567 has
    ''' LineCost 12.35; receiving 10 adds 12.35, receiving 4 adds 4.94 (4.938268 rounded), and
    ''' receiving 0 adds nothing.
    ''' </summary>
    Private Function ReceivedCostOf(lines As IEnumerable(Of BranchStockTransferLineMessage)) As Decimal
        Dim total As Decimal = 0D
        For Each l As BranchStockTransferLineMessage In lines
            Dim received As Decimal = If(l.ReceivedBaseQty.HasValue, l.ReceivedBaseQty.Value, 0D)
            If received >= l.BaseQty Then
                total += l.LineCost
            ElseIf received > 0D Then
                total += Math.Round(received * l.BaseUnitCost, 2, MidpointRounding.AwayFromZero)
            End If
        Next
        Return total
    End Function

    Private Sub AddPosting(cn As SqlConnection, tr As SqlTransaction, transferGuid As Guid, transferNo As String,
                           kind As String, amount As Decimal)
        ' Zero or negative amounts are skipped, which matches the Amount > 0 CHECK constraint.
        If amount <= 0D Then Return
        ' The existence test makes each posting kind idempotent per transfer, so redelivered
        ' messages do not book twice.
        Using cmd As New SqlCommand("
IF NOT EXISTS (SELECT 1 FROM dbo.BranchStockTransferPosting WHERE TransferGuid=@G AND EventKind=@K)
    INSERT INTO dbo.BranchStockTransferPosting (TransferGuid, TransferNo, EventKind, Amount, PostedAt) VALUES (@G, @No, @K, @A, GETDATE())", cn, tr)
            cmd.Parameters.AddWithValue("@G", transferGuid)
            cmd.Parameters.AddWithValue("@No", transferNo)
            cmd.Parameters.AddWithValue("@K", kind)
            cmd.Parameters.AddWithValue("@A", amount)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub InsertLines(cn As SqlConnection, tr As SqlTransaction, transferGuid As Guid,
                            lines As IEnumerable(Of BranchStockTransferLineMessage), withReceived As Boolean)
        For Each l In lines
            Using cmd As New SqlCommand("
INSERT INTO dbo.BranchStockTransferLine (TransferGuid, LineNumber, ProductID, ProductCode, ProductName, ExpiryDate, BaseQty, BaseUnitCost, LineCost, ReceivedBaseQty)
VALUES (@G, @L, @P, @Code, @Name, @Exp, @Q, @UC, @LC, @R)", cn, tr)
                cmd.Parameters.AddWithValue("@G", transferGuid)
                cmd.Parameters.AddWithValue("@L", l.LineNo)
                cmd.Parameters.AddWithValue("@P", l.ProductID)
                cmd.Parameters.AddWithValue("@Code", Limit(l.ProductCode, 50))
                cmd.Parameters.AddWithValue("@Name", Limit(l.ProductName, 200))
                cmd.Parameters.AddWithValue("@Exp", If(l.ExpiryDate.HasValue, CType(l.ExpiryDate.Value, Object), DBNull.Value))
                cmd.Parameters.AddWithValue("@Q", l.BaseQty)
                cmd.Parameters.AddWithValue("@UC", l.BaseUnitCost)
                cmd.Parameters.AddWithValue("@LC", l.LineCost)
                ' With withReceived False, which both callers in this module pass, ReceivedBaseQty
                ' is stored as NULL.
                cmd.Parameters.AddWithValue("@R", If(withReceived AndAlso l.ReceivedBaseQty.HasValue, CType(l.ReceivedBaseQty.Value, Object), DBNull.Value))
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    Private Sub UpdateReceivedLines(cn As SqlConnection, tr As SqlTransaction, transferGuid As Guid,
                                    lines As IEnumerable(Of BranchStockTransferLineMessage))
        For Each l In lines
            Using cmd As New SqlCommand("UPDATE dbo.BranchStockTransferLine SET ReceivedBaseQty=@R WHERE TransferGuid=@G AND LineNumber=@L", cn, tr)
                ' A NULL received quantity is stored as 0.
                cmd.Parameters.AddWithValue("@R", If(l.ReceivedBaseQty.HasValue, l.ReceivedBaseQty.Value, 0D))
                cmd.Parameters.AddWithValue("@G", transferGuid)
                cmd.Parameters.AddWithValue("@L", l.LineNo)
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    Private Function ReadLines(cn As SqlConnection, tr As SqlTransaction, transferGuid As Guid) As List(Of BranchStockTransferLineMessage)
        Dim result As New List(Of BranchStockTransferLineMessage)()
        ' Returns lines in LineNumber order. NULL code or name become "" and a NULL expiry or
        ' received quantity stays Nothing.
        Using cmd As New SqlCommand("SELECT LineNumber, ProductID, ProductCode, ProductName, ExpiryDate, BaseQty, BaseUnitCost, LineCost, ReceivedBaseQty FROM dbo.BranchStockTransferLine WHERE TransferGuid=@G ORDER BY LineNumber", cn, tr)
            cmd.Parameters.AddWithValue("@G", transferGuid)
            Using rdr As SqlDataReader = cmd.ExecuteReader()
                While rdr.Read()
                    result.Add(New BranchStockTransferLineMessage() With {
                        .LineNo = rdr.GetInt32(0), .ProductID = rdr.GetInt32(1),
                        .ProductCode = If(rdr.IsDBNull(2), "", rdr.GetString(2)),
                        .ProductName = If(rdr.IsDBNull(3), "", rdr.GetString(3)),
                        .ExpiryDate = If(rdr.IsDBNull(4), CType(Nothing, Date?), rdr.GetDateTime(4)),
                        .BaseQty = rdr.GetDecimal(5), .BaseUnitCost = rdr.GetDecimal(6), .LineCost = rdr.GetDecimal(7),
                        .ReceivedBaseQty = If(rdr.IsDBNull(8), CType(Nothing, Decimal?), rdr.GetDecimal(8))})
                End While
            End Using
        End Using
        Return result
    End Function

    Private Function LockTransfer(cn As SqlConnection, tr As SqlTransaction, transferGuid As Guid) As DataRow
        ' UPDLOCK+HOLDLOCK on the header row so a receive and a late SENT
        ' redelivery serialise.
        Using cmd As New SqlCommand("SELECT * FROM dbo.BranchStockTransfer WITH (UPDLOCK, HOLDLOCK) WHERE TransferGuid=@G", cn, tr)
            cmd.Parameters.AddWithValue("@G", transferGuid)
            Dim tbl As New DataTable()
            Using da As New SqlDataAdapter(cmd)
                da.Fill(tbl)
            End Using
            ' TransferGuid is the primary key, so the result is one row or Nothing when the
            ' transfer is not stored locally.
            Return If(tbl.Rows.Count = 1, tbl.Rows(0), Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Balance of a single expiry month, or of the undated bucket when expiry is Nothing. The sum
    ''' is locked until the caller's transaction ends, so no other send can drain the same bucket in
    ''' between.
    ''' </summary>
    Private Function LockedBucketBalance(cn As SqlConnection, tr As SqlTransaction, productId As Integer,
                                         warehouseId As Integer, expiry As Date?) As Decimal
        Using cmd As New SqlCommand("
SELECT CAST(ISNULL(SUM(SignedQty), 0) AS DECIMAL(18,4)) FROM dbo.StockMovement WITH (UPDLOCK, HOLDLOCK)
WHERE ProductID=@P AND WarehouseID=@W AND ((@E IS NULL AND ExpiryDate IS NULL) OR DATEADD(month, DATEDIFF(month, 0, ExpiryDate), 0) = @E)", cn, tr)
            cmd.Parameters.AddWithValue("@P", productId)
            cmd.Parameters.AddWithValue("@W", warehouseId)
            ' The parameter is given an explicit DateTime type, so the "@E IS NULL" branch works
            ' when no expiry is passed. Matching compares month starts, so rows from any day of
            ' that month add up.
            cmd.Parameters.Add("@E", SqlDbType.DateTime).Value = If(expiry.HasValue, CType(expiry.Value, Object), DBNull.Value)
            Return Convert.ToDecimal(cmd.ExecuteScalar())
        End Using
    End Function

    Private Function ReadWarehouseName(cn As SqlConnection, tr As SqlTransaction, warehouseId As Integer, mustBeMine As Boolean) As String
        ' With mustBeMine = True, only active warehouses whose scope is "Internal" are accepted.
        ' Anything else throws the same ApplicationException.
        Using cmd As New SqlCommand("SELECT RTRIM(WarehouseName) FROM dbo.Warehouses WHERE WarehouseID=@W AND IsActive=1" & If(mustBeMine, " AND WarehouseScope=@Internal", ""), cn, tr)
            cmd.Parameters.AddWithValue("@W", warehouseId)
            cmd.Parameters.AddWithValue("@Internal", "Internal")
            Dim v = cmd.ExecuteScalar()
            If v Is Nothing OrElse IsDBNull(v) Then Throw New ApplicationException("اختار مخزن من مخازن المكان ده.")
            Return Convert.ToString(v)
        End Using
    End Function

    Private Function MissingProducts(cn As SqlConnection, tr As SqlTransaction, lines As IEnumerable(Of BranchStockTransferLineMessage)) As String
        Dim missing As New List(Of String)()
        For Each l As BranchStockTransferLineMessage In lines
            Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.Product WHERE PID=@P", cn, tr)
                cmd.Parameters.AddWithValue("@P", l.ProductID)
                If Convert.ToInt32(cmd.ExecuteScalar()) = 0 Then missing.Add(l.ProductName)
            End Using
        Next
        ' Names are de-duplicated and joined. The result is an empty string when every product
        ' exists, which is the value the caller tests for.
        Return String.Join("، ", missing.Distinct())
    End Function

    Private Function NextStockTransferNo(cn As SqlConnection, tr As SqlTransaction, myNode As Integer) As String
        ' The next number is one more than the count of headers sent from this node, taken under a
        ' range lock inside the sending transaction. Example: node 3 with 41 earlier transfers
        ' gets "ST-3-00042"; the format pads to at least five digits.
        Using cmd As New SqlCommand("SELECT COUNT(*) + 1 FROM dbo.BranchStockTransfer WITH (UPDLOCK, HOLDLOCK) WHERE FromNodeID=@Me", cn, tr)
            cmd.Parameters.AddWithValue("@Me", myNode)
            Return "ST-" & myNode.ToString() & "-" & Convert.ToInt32(cmd.ExecuteScalar()).ToString("00000")
        End Using
    End Function

    Private Function MonthStart(value As Date?) As Date?
        If Not value.HasValue Then Return Nothing
        ' Drops the day and the time of day, so any date in a month maps to the same key used by
        ' the bucket SQL.
        Return New Date(value.Value.Year, value.Value.Month, 1)
    End Function

    Private Function ToNullableInt(value As Object) As Integer?
        If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
        Dim n As Integer
        ' Non-numeric, zero or negative values all become Nothing.
        If Integer.TryParse(Convert.ToString(value), n) AndAlso n > 0 Then Return n
        Return Nothing
    End Function

    Private Function Text(value As Object) As String
        Return If(value IsNot Nothing AndAlso Not IsDBNull(value), Convert.ToString(value), "")
    End Function

    ''' <summary>
    ''' Returns Object so an empty value can be passed straight to a parameter as DBNull. Text is
    ''' trimmed first and then cut to maxLength characters.
    ''' </summary>
    Private Function Limit(value As String, maxLength As Integer) As Object
        Dim trimmed As String = If(value, "").Trim()
        If trimmed = "" Then Return DBNull.Value
        Return If(trimmed.Length > maxLength, trimmed.Substring(0, maxLength), trimmed)
    End Function

End Module

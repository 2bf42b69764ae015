' Handles stock requests in which one place asks another place, or one warehouse asks another
' warehouse of the same place, for products, keeping a header row and numbered line rows per
' request. Sending, approving, rejecting and cancelling each run in one serializable transaction.
' Each of them locks the request row with LockRequest and moves the status away from SENT only
' through SetDecision's conditional update. Unless the request is internal, each also queues a
' sync outbox message built by QueueRequestMessage from the stored rows. An approval turns the
' approved quantities into FEFO-allocated transfer lines and creates the stock transfer on the
' same connection and transaction. ApplyBranchStockRequestPayload is the receiving side: it
' creates the request from the first message it sees, applies DECIDED or CANCELLED under status
' conditions, and on node 0 forwards the payload onward.
Imports System.Data.SqlClient
Imports Newtonsoft.Json

''' <summary>
''' طلب أصناف من الفرع — فرع يطلب مخزون من فرع تاني بدل ما يبعت
''' رسالة على الواتساب. الطلب بيُرسل لسيرفر الإدارة ويتنقل بين السيرفرات. الفكرة المهمة:
''' كمية الموافقة بـ FEFO وحركة التحويل بتاعت الاعتماد واحدة — وده محصول من
''' <see cref="BranchStockTransferHelper.AllocateFefo"/> و<see cref="BranchStockTransferHelper.SendStockTransferCore"/>
''' اللي بيستخدم موافقة الطلب كأنها تحويل جاهز.
'''
''' Sync: الطلب نفسه بيرحل كرسايل متوقّعة؛ حالة الاعتماد بترحل بـ EventName منفصل،
''' وكل انتقال بيتعمل بشرط على الحالة القديمة.
''' </summary>
Public Module BranchStockRequestHelper

    ''' <summary>
    ''' Entity type written to the sync outbox; every outbox key built here is
    ''' "&lt;RequestGuid&gt;|&lt;EventName&gt;", so each event of a request gets its own key.
    ''' </summary>
    Public Const BranchStockRequestEntityType As String = "BranchStockRequest"

    ''' <summary>
    ''' Status values stored in BranchStockRequest.Status and kept in step with its CHECK
    ''' constraint; the waiting state is stored as "SENT", the same text as EventSent, but one is a
    ''' status and the other an event name.
    ''' </summary>
    Public Const StockRequestWaiting As String = "SENT"
    Public Const StockRequestApproved As String = "APPROVED"
    Public Const StockRequestRejected As String = "REJECTED"
    Public Const StockRequestCancelled As String = "CANCELLED"

    ''' <summary>
    ''' Event names carried in the message's EventName; on the receiver only DECIDED and CANCELLED
    ''' change the status, while SENT only causes the row to be created.
    ''' </summary>
    Private Const EventSent As String = "SENT"
    Private Const EventDecided As String = "DECIDED"
    Private Const EventCancelled As String = "CANCELLED"

    ''' <summary>
    ''' Connection strings whose schema has already been ensured in this process, compared
    ''' case-insensitively; it is shared by every caller, so each access is wrapped in SyncLock.
    ''' </summary>
    Private ReadOnly _schemaReady As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Every DDL statement in the batch checks for existence first, so running it again changes
    ''' nothing; the transfer schema is ensured first because approval writes through
    ''' BranchStockTransferHelper.
    ''' </summary>
    Public Sub EnsureBranchStockRequestSchema(connectionString As String)
        ' The lock covers only the lookup, so two threads can both run the DDL at once; the IF
        ' guards in the batch make the second run a no-op.
        SyncLock _schemaReady
            If _schemaReady.Contains(connectionString) Then Return
        End SyncLock

        BranchStockTransferHelper.EnsureBranchStockTransferSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Creates the header and line tables, the status index used to list pending requests,
            ' and the line primary key (RequestGuid, LineNumber); later columns are added by
            ' COL_LENGTH checks, so older databases gain them in place.
            Using cmd As New SqlCommand("
IF OBJECT_ID(N'dbo.BranchStockRequest', N'U') IS NULL
    CREATE TABLE dbo.BranchStockRequest
    (
        RequestGuid UNIQUEIDENTIFIER NOT NULL PRIMARY KEY,
        RequestNo NVARCHAR(40) NOT NULL,
        FromNodeID INT NOT NULL,
        FromName NVARCHAR(100) NULL,
        ToNodeID INT NOT NULL,
        ToName NVARCHAR(100) NULL,
        Status VARCHAR(10) NOT NULL CHECK (Status IN ('SENT','APPROVED','REJECTED','CANCELLED')),
        Notes NVARCHAR(500) NULL,
        RequestedBy NVARCHAR(100) NULL,
        RequestedAt DATETIME NOT NULL,
        DecidedBy NVARCHAR(100) NULL,
        DecidedAt DATETIME NULL,
        DecisionNote NVARCHAR(500) NULL,
        TransferNo NVARCHAR(40) NULL,
        UpdatedAt DATETIME NOT NULL CONSTRAINT DF_BranchStockRequest_UpdatedAt DEFAULT(GETDATE())
    );

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_BranchStockRequest_Status' AND object_id = OBJECT_ID(N'dbo.BranchStockRequest'))
    CREATE INDEX IX_BranchStockRequest_Status ON dbo.BranchStockRequest(Status, ToNodeID, RequestedAt);

IF OBJECT_ID(N'dbo.BranchStockRequestLine', N'U') IS NULL
    CREATE TABLE dbo.BranchStockRequestLine
    (
        RequestGuid UNIQUEIDENTIFIER NOT NULL,
        LineNumber INT NOT NULL,
        ProductID INT NOT NULL,
        ProductCode NVARCHAR(50) NULL,
        ProductName NVARCHAR(200) NULL,
        RequestedBaseQty DECIMAL(18,4) NOT NULL CHECK (RequestedBaseQty > 0),
        RequesterBaseQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_BranchStockRequestLine_Requester DEFAULT(0),
        ApprovedBaseQty DECIMAL(18,4) NULL,
        CONSTRAINT PK_BranchStockRequestLine PRIMARY KEY (RequestGuid, LineNumber)
    );

-- Section 23 (T3): the requesting / supplying warehouse, and requests between two warehouses of
-- the same place (IsInternal, no sync messages; approving issues an internal voucher).
IF COL_LENGTH('dbo.BranchStockRequest', 'IsInternal') IS NULL
    ALTER TABLE dbo.BranchStockRequest ADD IsInternal BIT NOT NULL CONSTRAINT DF_BranchStockRequest_IsInternal DEFAULT(0);
IF COL_LENGTH('dbo.BranchStockRequest', 'FromWarehouseID') IS NULL
    ALTER TABLE dbo.BranchStockRequest ADD FromWarehouseID INT NULL, FromWarehouseName NVARCHAR(100) NULL,
                                           ToWarehouseID INT NULL, ToWarehouseName NVARCHAR(100) NULL;", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' The string is recorded only after the batch succeeded; if the DDL throws it stays out of
        ' the set and the next call tries again.
        SyncLock _schemaReady
            _schemaReady.Add(connectionString)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns at most 500 requests, all SENT ones first and each group newest first, with a
    ''' per-request LineCount from a subquery; IsInternal is cast so a NULL reads as false.
    ''' </summary>
    Public Function LoadBranchStockRequests(connectionString As String) As DataTable
        EnsureBranchStockRequestSchema(connectionString)
        Dim tbl As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
SELECT TOP (500) r.RequestGuid, r.RequestNo, r.FromNodeID, r.FromName, r.ToNodeID, r.ToName, r.Status, r.Notes, r.RequestedBy, r.RequestedAt,
       r.DecidedBy, r.DecidedAt, r.DecisionNote, r.TransferNo,
       CAST(ISNULL(r.IsInternal, 0) AS BIT) AS IsInternal, r.FromWarehouseID, r.FromWarehouseName, r.ToWarehouseID, r.ToWarehouseName,
       (SELECT COUNT(*) FROM dbo.BranchStockRequestLine l WHERE l.RequestGuid = r.RequestGuid) AS LineCount
FROM dbo.BranchStockRequest r
ORDER BY CASE WHEN r.Status = 'SENT' THEN 0 ELSE 1 END, r.RequestedAt DESC", cn)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(tbl)
                End Using
            End Using
        End Using
        Return tbl
    End Function

    ''' <summary>
    ''' Lines come back in LineNumber order; ApprovedBaseQty stays NULL until a decision writes it.
    ''' </summary>
    Public Function LoadBranchStockRequestLines(connectionString As String, requestGuid As Guid) As DataTable
        EnsureBranchStockRequestSchema(connectionString)
        Dim tbl As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
SELECT LineNumber, ProductID, ProductCode, ProductName, RequestedBaseQty, RequesterBaseQty, ApprovedBaseQty
FROM dbo.BranchStockRequestLine WHERE RequestGuid = @G ORDER BY LineNumber", cn)
                cmd.Parameters.AddWithValue("@G", requestGuid)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(tbl)
                End Using
            End Using
        End Using
        Return tbl
    End Function

    ''' <summary>رصيد الصنف الحالي في كل مخازن المكان — بيظهر للطالب وقت
    ''' الطلب عشان يحدّد الكمية عارف الوضع.</summary>
    Public Function GetMyPlaceBalance(connectionString As String, productId As Integer) As Decimal
        ' Uses its own connection and no transaction, and skips the schema step because it only
        ' reads StockMovement and Warehouses.
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Return MyPlaceBalance(cn, Nothing, productId)
        End Using
    End Function

    ''' <summary>
    ''' Sums signed movement quantities of the product over every warehouse whose scope is
    ''' "Internal"; ISNULL makes a product with no movements return 0, e.g. +10 in one internal
    ''' warehouse and -3 in another gives 7. tr is Nothing when called from GetMyPlaceBalance.
    ''' </summary>
    Private Function MyPlaceBalance(cn As SqlConnection, tr As SqlTransaction, productId As Integer) As Decimal
        Using cmd As New SqlCommand("
SELECT CAST(ISNULL(SUM(sm.SignedQty),0) AS DECIMAL(18,4)) FROM dbo.StockMovement sm
JOIN dbo.Warehouses w ON w.WarehouseID = sm.WarehouseID AND w.WarehouseScope = @Internal
WHERE sm.ProductID = @P", cn, tr)
            cmd.Parameters.AddWithValue("@P", productId)
            cmd.Parameters.AddWithValue("@Internal", "Internal")
            Return Convert.ToDecimal(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>رصيد الصنف في مخزن معين (للطلب internal المحدّد بالمخزن).</summary>
    Private Function WarehouseBalance(cn As SqlConnection, tr As SqlTransaction, productId As Integer, warehouseId As Integer) As Decimal
        ' Same signed sum, but for one warehouse only and without a scope filter.
        Using cmd As New SqlCommand("SELECT CAST(ISNULL(SUM(SignedQty),0) AS DECIMAL(18,4)) FROM dbo.StockMovement WHERE ProductID=@P AND WarehouseID=@W", cn, tr)
            cmd.Parameters.AddWithValue("@P", productId)
            cmd.Parameters.AddWithValue("@W", warehouseId)
            Return Convert.ToDecimal(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>Name of my warehouse; proves it belongs to my place so we never
    ''' take a foreign branch-local warehouse as a source or destination (cross-database reference).</summary>
    Private Function MyWarehouseName(cn As SqlConnection, tr As SqlTransaction, warehouseId As Integer) As String
        ' A name comes back only for an active warehouse with scope "Internal" in this database;
        ' any other id yields no row, and the method throws instead of returning an empty name.
        Using cmd As New SqlCommand("SELECT RTRIM(WarehouseName) FROM dbo.Warehouses WHERE WarehouseID=@W AND IsActive=1 AND WarehouseScope=@Internal", cn, tr)
            cmd.Parameters.AddWithValue("@W", warehouseId)
            cmd.Parameters.AddWithValue("@Internal", "Internal")
            Dim value As Object = cmd.ExecuteScalar()
            If value Is Nothing OrElse IsDBNull(value) Then
                Throw New ApplicationException("اختار مخزن من مخازن المكان ده.")
            End If
            Return Convert.ToString(value)
        End Using
    End Function

    ''' <summary>A request between two warehouses of the same place. No remote node
    ''' involved (IsInternal, no sync messages); the place has a single stock, so the request only
    ''' carries warehouse provenance and approving it issues an internal voucher.</summary>
    Public Function SendWarehouseStockRequest(connectionString As String, requestingWarehouseId As Integer, supplyingWarehouseId As Integer,
                                              toNode As BranchNodeInfo, lines As List(Of BranchStockRequestDraftLine),
                                              notes As String, user As String) As String
        ' Passing a supplying warehouse id makes the core treat the request as internal and
        ' replace toNode with this node.
        Return SendStockRequestCore(connectionString, toNode, lines, notes, user, requestingWarehouseId, supplyingWarehouseId)
    End Function

    Public Function SendStockRequest(connectionString As String, toNode As BranchNodeInfo, lines As List(Of BranchStockRequestDraftLine),
                                     notes As String, user As String) As String
        ' Zero warehouse ids mean no warehouse provenance and a request to another node.
        Return SendStockRequestCore(connectionString, toNode, lines, notes, user, 0, 0)
    End Function

    Private Function SendStockRequestCore(connectionString As String, toNode As BranchNodeInfo, lines As List(Of BranchStockRequestDraftLine),
                                          notes As String, user As String, requestingWarehouseId As Integer, supplyingWarehouseId As Integer) As String
        ' Whether a request is internal depends only on the supplying warehouse id being positive.
        Dim internal = supplyingWarehouseId > 0
        If internal Then
            ' An internal request needs a requesting warehouse that differs from the supplying
            ' one.
            If requestingWarehouseId <= 0 OrElse requestingWarehouseId = supplyingWarehouseId Then
                Throw New ApplicationException("اختار مخزن تطلب منه غير المخزن الطالب.")
            End If
            ' Same place: prove from MY OWN data (never a foreign branch-local warehouse).
            toNode = New BranchNodeInfo With {
                .NodeID = BranchCashTransferHelper.GetMyNodeId(connectionString),
                .Name = BranchCashTransferHelper.GetMyNodeName(connectionString)}
        End If

        EnsureBranchStockRequestSchema(connectionString)

        ' Every check runs before the connection is opened, so a rejected draft writes nothing.
        If toNode Is Nothing Then
            Throw New ApplicationException("اختار المكان اللي هتطلب منه.")
        End If

        If lines Is Nothing OrElse lines.Count = 0 Then
            Throw New ApplicationException("ضيف أصناف للطلب.")
        End If

        ' The 500 limit is checked on the raw draft lines, before duplicates are merged.
        If lines.Count > 500 Then
            Throw New ApplicationException("أقصى عدد سطور في الطلب الواحد 500.")
        End If

        ' Each draft line needs a positive product id and quantity; after merging, this keeps
        ' every stored RequestedBaseQty above 0, as the table's CHECK requires.
        For Each line In lines
            If line.ProductID <= 0 OrElse line.BaseQty <= 0 Then
                Throw New ApplicationException("كمية غير صالحة للصنف " & line.ProductName & ".")
            End If
        Next

        Dim myNodeId As Integer = BranchCashTransferHelper.GetMyNodeId(connectionString)
        If Not internal AndAlso toNode.NodeID = myNodeId Then
            Throw New ApplicationException("مينفعش تطلب من نفس المكان.")
        End If

        Dim myNodeName As String = BranchCashTransferHelper.GetMyNodeName(connectionString)
        Dim requestedBy As String = PosShiftHelper.GetUserDisplayName(connectionString, user)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Serializable isolation keeps the count behind the request number and the balances
            ' read below stable until commit.
            Using tr As SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' تحضير مسبق للهدف (internal: مفيش رسائل على الإطلاق).
                    Dim target As ExternalWarehouseSyncTarget = Nothing
                    If Not internal Then
                        ' When this node is 0 the target is looked up for the destination node;
                        ' any other node passes 0, which per the module summary routes through the
                        ' admin server. It is resolved before any insert, so a missing connection
                        ' aborts with nothing written.
                        target = BranchCashTransferHelper.ResolveMessageTarget(connectionString, cn, tr, If(myNodeId = 0, toNode.NodeID, 0))
                        If target Is Nothing Then
                            Throw New ApplicationException("مفيش اتصال متعرّف بالمكان ده (سيرفر الإدارة أو الفرع).")
                        End If
                    End If

                    ' Both names go through MyWarehouseName, so a warehouse id that is not an
                    ' active internal warehouse here aborts the send.
                    Dim fromWarehouseName As String = If(requestingWarehouseId > 0, MyWarehouseName(cn, tr, requestingWarehouseId), "")
                    Dim toWarehouseName As String = If(internal, MyWarehouseName(cn, tr, supplyingWarehouseId), "")
                    Dim requestGuid As Guid = Guid.NewGuid()
                    Dim requestNo As String
                    ' Number = count of this node's existing requests + 1, read under
                    ' UPDLOCK/HOLDLOCK so concurrent senders queue up; e.g. node 3 with 41 rows
                    ' gets "RQ-3-00042".
                    Using seqCmd As New SqlCommand("SELECT COUNT(*) + 1 FROM dbo.BranchStockRequest WITH (UPDLOCK, HOLDLOCK) WHERE FromNodeID=@Me", cn, tr)
                        seqCmd.Parameters.AddWithValue("@Me", myNodeId)
                        requestNo = "RQ-" & myNodeId.ToString() & "-" & Convert.ToInt32(seqCmd.ExecuteScalar()).ToString("00000")
                    End Using

                    Using cmd As New SqlCommand("
INSERT INTO dbo.BranchStockRequest (RequestGuid, RequestNo, FromNodeID, FromName, ToNodeID, ToName, Status, Notes, RequestedBy, RequestedAt,
                                    IsInternal, FromWarehouseID, FromWarehouseName, ToWarehouseID, ToWarehouseName)
VALUES (@G, @No, @From, @FromName, @To, @ToName, 'SENT', @Notes, @By, GETDATE(), @Internal, @FromW, @FromWName, @ToW, @ToWName)", cn, tr)
                        cmd.Parameters.AddWithValue("@G", requestGuid)
                        cmd.Parameters.AddWithValue("@No", requestNo)
                        cmd.Parameters.AddWithValue("@From", myNodeId)
                        cmd.Parameters.AddWithValue("@FromName", myNodeName)
                        cmd.Parameters.AddWithValue("@To", toNode.NodeID)
                        ' Removes the "فرع: " prefix from the display name before storing it.
                        cmd.Parameters.AddWithValue("@ToName", toNode.Name.Replace("فرع: ", ""))
                        cmd.Parameters.AddWithValue("@Internal", internal)
                        ' Warehouse columns are NULL when the matching id is not used.
                        cmd.Parameters.AddWithValue("@FromW", If(requestingWarehouseId > 0, CObj(requestingWarehouseId), DBNull.Value))
                        cmd.Parameters.AddWithValue("@FromWName", If(requestingWarehouseId > 0, CObj(fromWarehouseName), DBNull.Value))
                        cmd.Parameters.AddWithValue("@ToW", If(internal, CObj(supplyingWarehouseId), DBNull.Value))
                        cmd.Parameters.AddWithValue("@ToWName", If(internal, CObj(toWarehouseName), DBNull.Value))
                        ' Limit trims and truncates text and stores an empty value as NULL.
                        cmd.Parameters.AddWithValue("@Notes", Limit(notes, 500))
                        cmd.Parameters.AddWithValue("@By", Limit(requestedBy, 100))
                        cmd.ExecuteNonQuery()
                    End Using

                    ' سطر لكل صنف (تجميع لو اتكررت عشان PK الجدول) — ومعاه الرصيد الحالي
                    ' عند الطالب وقت الطلب.
                    Dim lineEntities As List(Of BranchStockRequestLineMessage) =
                        lines.GroupBy(Function(l) l.ProductID).
                              Select(Function(g) New BranchStockRequestLineMessage With {
                                  .ProductID = g.Key,
                                  .ProductCode = g.First().ProductCode,
                                  .ProductName = g.First().ProductName,
                                  .RequestedBaseQty = Decimal.Round(g.Sum(Function(x) x.BaseQty), 4)}).ToList()
                    ' Lines are numbered from 1 in the order each product first appeared, and the
                    ' receiver matches decisions back by this number.
                    Dim ln As Integer = 0
                    For Each item In lineEntities
                        ln += 1
                        ' Requester balance is the chosen warehouse's balance when a requesting
                        ' warehouse is given, otherwise the sum over all internal warehouses.
                        item.LineNumber = ln
                        ' Requesting place/warehouse: its own available balance at request time
                        item.RequesterBaseQty = If(requestingWarehouseId > 0,
                                                     WarehouseBalance(cn, tr, item.ProductID, requestingWarehouseId),
                                                     MyPlaceBalance(cn, tr, item.ProductID))
                    Next
                    ' Lines are inserted in the same transaction as the header, so a failure
                    ' leaves neither.
                    InsertLines(cn, tr, requestGuid, lineEntities)

                    ' No sync message for internal requests.
                    If Not internal Then
                        ' QueueRequestMessage re-reads the stored header and lines, so the payload
                        ' carries the final RequestNo, line numbers and requester balances.
                        QueueRequestMessage(cn, tr, requestGuid, EventSent, requestedBy, "", target, myNodeId, myNodeName)
                    End If

                    ' The number is returned only after commit; any exception above rolls back the
                    ' header, lines and outbox row together.
                    tr.Commit()
                    Return requestNo
                Catch
                    tr.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>الموافقة على الطلب من المكان المطلوب منه: تحجز الكمية بـ FEFO وتعمل تحويل
    ''' مخزون للطالب بنفس مسار تحويل المخزون. الموافقة الجزئية (كمية أقل من المطلوب) مقبولة
    ''' لو فيه سبب مكتوب.</summary>
    Public Function ApproveStockRequest(connectionString As String, requestGuid As Guid, fromWarehouseId As Integer,
                                        approvedByLine As Dictionary(Of Integer, Decimal), note As String, user As String) As String
        ' approvedByLine is keyed by LineNumber; a line missing from it, or a Nothing dictionary,
        ' counts as approving 0.
        EnsureBranchStockRequestSchema(connectionString)

        Dim myNodeId As Integer = BranchCashTransferHelper.GetMyNodeId(connectionString)
        Dim myNodeName As String = BranchCashTransferHelper.GetMyNodeName(connectionString)
        Dim decidedBy As String = PosShiftHelper.GetUserDisplayName(connectionString, user)
        ' The employee id becomes Nothing unless the lookup yields a positive integer.
        Dim employeeId As Integer? = ToNullableInt(PosShiftHelper.GetUserEmployeeId(connectionString, user))

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr As SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' The update lock lasts until commit, so a second device approving at the same
                    ' time waits here and then fails in CheckDecidable, since the status is no
                    ' longer SENT.
                    Dim request As DataRow = LockRequest(cn, tr, requestGuid)
                    CheckDecidable(request, myNodeId)

                    ' For internal (same-place) requests, stock comes from the
                    ' warehouse the user chose on the requesting side.
                    Dim internal = IsInternalRequest(request)
                    ' For internal requests the supplying warehouse stored on the request replaces
                    ' the fromWarehouseId argument.
                    If internal AndAlso Not IsDBNull(request("ToWarehouseID")) Then
                        fromWarehouseId = Convert.ToInt32(request("ToWarehouseID"))
                    End If

                    Dim lines As List(Of BranchStockRequestLineMessage) = ReadLines(cn, tr, requestGuid)
                    Dim fullyApproved As Boolean = True
                    Dim draft As New List(Of BranchStockTransferDraftLine)()

                    For Each line In lines
                        Dim approvedQty As Decimal = 0D
                        ' Approved quantities are rounded to 4 places; e.g. 10 requested with 6
                        ' approved clears fullyApproved, which makes a note required further down.
                        If approvedByLine IsNot Nothing AndAlso approvedByLine.ContainsKey(line.LineNumber) Then
                            approvedQty = Decimal.Round(approvedByLine(line.LineNumber), 4)
                        End If

                        If approvedQty < 0 Then
                            Throw New ApplicationException("كمية سالبة للصنف «" & line.ProductName & "».")
                        End If

                        ' Zero approvals are also recorded on the line, so the stored line shows 0
                        ' instead of NULL.
                        line.ApprovedBaseQty = approvedQty

                        If approvedQty < line.RequestedBaseQty Then
                            fullyApproved = False
                        End If

                        ' الحجز بـ FEFO من المخزن اللي هيصرف.
                        If approvedQty > 0 Then
                            ' Each product with a positive approval is allocated FEFO from the
                            ' issuing warehouse, and all resulting draft lines go into one
                            ' transfer.
                            draft.AddRange(BranchStockTransferHelper.AllocateFefo(
                                cn, tr, line.ProductID, line.ProductCode, line.ProductName, fromWarehouseId, approvedQty))
                        End If
                    Next

                    ' If every line is approved at 0 there is nothing to transfer, and the user
                    ' must reject instead.
                    If draft.Count = 0 Then
                        Throw New ApplicationException("مفيش كمية موافق عليها؛ لو مش هتبعت حاجة استخدم «رفض».")
                    End If

                    ' A note is required only when at least one line gets less than requested; a
                    ' full approval may leave it empty.
                    If Not fullyApproved AndAlso String.IsNullOrWhiteSpace(note) Then
                        Throw New ApplicationException("اكتب سبب الموافقة على كمية أقل من المطلوب.")
                    End If

                    ' التحويل بيروح للمكان اللي طلب؛ في الطلب الداخلي بيروح لمخزن الطالب
                    ' في نفس المكان كإذن داخلي.
                    Dim transferTargetNode As New BranchNodeInfo() With {
                        .NodeID = Convert.ToInt32(request("FromNodeID")),
                        .Name = Convert.ToString(request("FromName"))}

                    Dim requestNo As String = Convert.ToString(request("RequestNo"))
                    ' Non-zero only for internal requests with a stored requesting warehouse;
                    ' SendStockTransferCore receives it to issue the internal voucher to that
                    ' warehouse.
                    Dim internalToWarehouseId As Integer = If(internal AndAlso Not IsDBNull(request("FromWarehouseID")),
                                                               Convert.ToInt32(request("FromWarehouseID")), 0)
                    ' The transfer runs on this connection and transaction, so a failure in it, or
                    ' later in this method, rolls the approval back with it. Its note is "طلب
                    ' <RequestNo>", plus " — <note>" when a note is given.
                    Dim transferNo As String = BranchStockTransferHelper.SendStockTransferCore(
                        connectionString, cn, tr, fromWarehouseId, transferTargetNode, draft,
                        "طلب " & requestNo & If(String.IsNullOrWhiteSpace(note), "", " — " & note.Trim()),
                        user, decidedBy, employeeId, myNodeId, myNodeName, internalToWarehouseId)

                    ' Approved quantities are saved before the status change; SetDecision then
                    ' requires the status still be SENT.
                    UpdateApprovedLines(cn, tr, requestGuid, lines)
                    ' The transfer number is stored on the request so both sides can link the
                    ' request to its transfer.
                    SetDecision(cn, tr, requestGuid, StockRequestApproved, decidedBy, DateTime.Now, note, transferNo, StockRequestWaiting)

                    ' No DECIDED message when internal (no external side).
                    If Not internal Then
                        ' The requester's target is resolved after the transfer was created; if
                        ' there is none, the exception undoes the transfer as well.
                        Dim requesterTarget As ExternalWarehouseSyncTarget = BranchCashTransferHelper.ResolveMessageTarget(connectionString, cn, tr, If(myNodeId = 0, transferTargetNode.NodeID, 0))
                        If requesterTarget Is Nothing Then
                            Throw New ApplicationException("مفيش اتصال متعرّف بالمكان اللي طلب.")
                        End If
                        ' Queued after SetDecision, so the payload carries Status APPROVED, the
                        ' TransferNo and each line's ApprovedBaseQty.
                        QueueRequestMessage(cn, tr, requestGuid, EventDecided, decidedBy, note, requesterTarget, myNodeId, myNodeName)
                    End If

                    tr.Commit()
                    Return transferNo
                Catch
                    tr.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>رفض الطلب: القرار موجود بس مفيش حركة مخزون — بس لازم يتكتب سبب.</summary>
    Public Sub RejectStockRequest(connectionString As String, requestGuid As Guid, reason As String, user As String)
        ' The reason is checked before any database work.
        If String.IsNullOrWhiteSpace(reason) Then Throw New ApplicationException("اكتب سبب الرفض.")
        EnsureBranchStockRequestSchema(connectionString)

        Dim myNodeId As Integer = BranchCashTransferHelper.GetMyNodeId(connectionString)
        Dim myNodeName As String = BranchCashTransferHelper.GetMyNodeName(connectionString)
        Dim decidedBy As String = PosShiftHelper.GetUserDisplayName(connectionString, user)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr As SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Dim request As DataRow = LockRequest(cn, tr, requestGuid)
                    CheckDecidable(request, myNodeId)

                    ' Every line gets an approved quantity of 0, so a rejected request shows zeros
                    ' rather than NULLs.
                    Dim lines As List(Of BranchStockRequestLineMessage) = ReadLines(cn, tr, requestGuid)
                    For Each line In lines
                        line.ApprovedBaseQty = 0D
                    Next
                    UpdateApprovedLines(cn, tr, requestGuid, lines)

                    ' The reason is stored as DecisionNote; the empty transfer number is stored as
                    ' NULL by Limit.
                    SetDecision(cn, tr, requestGuid, StockRequestRejected, decidedBy, DateTime.Now, reason, "", StockRequestWaiting)

                    ' No DECIDED message when internal.
                    If Not IsInternalRequest(request) Then
                        Dim requesterTarget As ExternalWarehouseSyncTarget = BranchCashTransferHelper.ResolveMessageTarget(connectionString, cn, tr, If(myNodeId = 0, Convert.ToInt32(request("FromNodeID")), 0))
                        If requesterTarget Is Nothing Then
                            Throw New ApplicationException("مفيش اتصال متعرّف بالمكان اللي طلب.")
                        End If
                        QueueRequestMessage(cn, tr, requestGuid, EventDecided, decidedBy, reason, requesterTarget, myNodeId, myNodeName)
                    End If

                    tr.Commit()
                Catch
                    tr.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>الطالب يلغي طلبه وهو لسه مطلوب (SENT). لو المطلوب منه قرّر قبل ما الإلغاء
    ''' يوصله، القرار هو اللي بيثبت عند الطالب لما الرسالة توصل.</summary>
    Public Sub CancelStockRequest(connectionString As String, requestGuid As Guid, user As String)
        ' Only the requesting node may cancel, and only while the status is SENT.
        EnsureBranchStockRequestSchema(connectionString)

        Dim myNodeId As Integer = BranchCashTransferHelper.GetMyNodeId(connectionString)
        Dim myNodeName As String = BranchCashTransferHelper.GetMyNodeName(connectionString)
        Dim cancelledBy As String = PosShiftHelper.GetUserDisplayName(connectionString, user)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr As SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Dim request As DataRow = LockRequest(cn, tr, requestGuid)
                    If request Is Nothing Then Throw New ApplicationException("الطلب غير موجود.")
                    ' Checks FromNodeID, whereas CheckDecidable for approve and reject checks
                    ' ToNodeID.
                    If Convert.ToInt32(request("FromNodeID")) <> myNodeId Then Throw New ApplicationException("الطلب ده مش طالع من المكان ده.")
                    If Convert.ToString(request("Status")) <> StockRequestWaiting Then
                        Throw New ApplicationException("الطلب اتعامل معاه قبل كده؛ حدّث الشاشة.")
                    End If

                    ' Cancelling goes through SetDecision as well, so DecidedBy and DecidedAt hold
                    ' who cancelled and when, with a fixed note text.
                    SetDecision(cn, tr, requestGuid, StockRequestCancelled, cancelledBy, DateTime.Now, "ألغاه الطالب", "", StockRequestWaiting)

                    ' No CANCELLED message when internal.
                    If Not IsInternalRequest(request) Then
                        ' The cancel message is routed toward the supplying node, ToNodeID.
                        Dim supplierTarget As ExternalWarehouseSyncTarget = BranchCashTransferHelper.ResolveMessageTarget(connectionString, cn, tr, If(myNodeId = 0, Convert.ToInt32(request("ToNodeID")), 0))
                        If supplierTarget Is Nothing Then
                            Throw New ApplicationException("مفيش اتصال متعرّف بالمكان المطلوب منه.")
                        End If
                        QueueRequestMessage(cn, tr, requestGuid, EventCancelled, cancelledBy, "", supplierTarget, myNodeId, myNodeName)
                    End If

                    tr.Commit()
                Catch
                    tr.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>تطبيق رسالة طلب واصلة من مكان تاني (إرسال/قرار/إلغاء)، ولو إحنا سيرفر الإدارة
    ''' بنرحّلها للطرف التاني.</summary>
    Public Function ApplyBranchStockRequestPayload(connectionString As String, payloadJson As String) As Boolean
        ' Unparsable JSON, an empty RequestGuid or a message without lines returns False with
        ' nothing written; errors after this point are rethrown.
        Dim message As BranchStockRequestMessage = Nothing
        Try
            message = JsonConvert.DeserializeObject(Of BranchStockRequestMessage)(payloadJson)
        Catch
            message = Nothing
        End Try
        If message Is Nothing OrElse message.RequestGuid = Guid.Empty OrElse message.Lines Is Nothing OrElse message.Lines.Count = 0 Then Return False

        EnsureBranchStockRequestSchema(connectionString)
        Dim myNodeId As Integer = BranchCashTransferHelper.GetMyNodeId(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr As SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' The row may not exist yet if this is the first message about the request to
                    ' reach this database.
                    Dim request As DataRow = LockRequest(cn, tr, message.RequestGuid)

                    ' لو الطلب مش موجود هنا (أول رسالة عنه) بنسجّله بحالة SENT مع سطوره،
                    ' وبعدين نطبّق الحدث.
                    If request Is Nothing Then
                        ' Any event seen first creates the row as SENT. IsInternal and the
                        ' warehouse columns keep their defaults, and a missing RequestNo is stored
                        ' as "?".
                        Using cmd As New SqlCommand("
INSERT INTO dbo.BranchStockRequest (RequestGuid, RequestNo, FromNodeID, FromName, ToNodeID, ToName, Status, Notes, RequestedBy, RequestedAt)
VALUES (@G, @No, @From, @FromName, @To, @ToName, 'SENT', @Notes, @By, @At)", cn, tr)
                            cmd.Parameters.AddWithValue("@G", message.RequestGuid)
                            cmd.Parameters.AddWithValue("@No", If(String.IsNullOrWhiteSpace(message.RequestNo), "?", message.RequestNo.Trim()))
                            cmd.Parameters.AddWithValue("@From", message.FromNodeID)
                            cmd.Parameters.AddWithValue("@FromName", Limit(message.FromName, 100))
                            cmd.Parameters.AddWithValue("@To", message.ToNodeID)
                            cmd.Parameters.AddWithValue("@ToName", Limit(message.ToName, 100))
                            cmd.Parameters.AddWithValue("@Notes", Limit(message.Notes, 500))
                            cmd.Parameters.AddWithValue("@By", Limit(message.RequestedBy, 100))
                            cmd.Parameters.AddWithValue("@At", message.RequestedAt)
                            cmd.ExecuteNonQuery()
                        End Using
                        ' Lines are copied without ApprovedBaseQty; a DECIDED event sets those
                        ' just below.
                        InsertLines(cn, tr, message.RequestGuid,
                                    (From l In message.Lines Select New BranchStockRequestLineMessage With {
                                        .LineNumber = l.LineNumber, .ProductID = l.ProductID, .ProductCode = l.ProductCode,
                                        .ProductName = l.ProductName, .RequestedBaseQty = l.RequestedBaseQty,
                                        .RequesterBaseQty = l.RequesterBaseQty}).ToList())
                        ' Re-read so the status check below works on the stored row in both paths.
                        request = LockRequest(cn, tr, message.RequestGuid)
                    End If

                    Dim currentStatus As String = Convert.ToString(request("Status"))

                    ' القرار والإلغاء بيتنقلوا كأحداث منفصلة (EventName)، وكل انتقال بيتعمل
                    ' بشرط على الحالة الحالية.
                    Select Case message.EventName
                        Case EventDecided
                            ' A decision is applied from SENT or CANCELLED, and currentStatus is
                            ' passed as the expected status so SetDecision's condition matches. A
                            ' request already APPROVED or REJECTED ignores it, so a repeated
                            ' delivery changes nothing.
                            If currentStatus = StockRequestWaiting OrElse currentStatus = StockRequestCancelled Then
                                ' Decisions stick: an approve/reject arrives even if the
                                ' local requester had cancelled meanwhile (it cancelled OFFLINE,
                                ' unaware of the decision).
                                Dim existingLines As List(Of BranchStockRequestLineMessage) = ReadLines(cn, tr, message.RequestGuid)
                                For Each existing In existingLines
                                    ' Incoming lines are matched by LineNumber; a missing line or
                                    ' a null approved quantity stores 0.
                                    Dim incoming = message.Lines.FirstOrDefault(Function(x) x.LineNumber = existing.LineNumber)
                                    existing.ApprovedBaseQty = If(incoming IsNot Nothing AndAlso incoming.ApprovedBaseQty.HasValue,
                                                                  incoming.ApprovedBaseQty.Value, 0D)
                                Next
                                UpdateApprovedLines(cn, tr, message.RequestGuid, existingLines)
                                ' The new status comes from the message, so the receiver takes
                                ' whatever status the deciding side stored.
                                SetDecision(cn, tr, message.RequestGuid, message.Status, message.EventBy, message.EventAt, message.EventNote, message.TransferNo, currentStatus)
                            End If
                        Case EventCancelled
                            ' A cancel applies only while SENT; if a decision arrived first, the
                            ' cancel is ignored and the decision stands.
                            If currentStatus = StockRequestWaiting Then
                                SetDecision(cn, tr, message.RequestGuid, StockRequestCancelled, message.EventBy, message.EventAt, "ألغاه الطالب", "", StockRequestWaiting)
                            End If
                    End Select

                    ' سيرفر الإدارة (myNodeId = 0) بيرحّل الرسالة للطرف التاني: القرار للطالب،
                    ' وغيره للمطلوب منه.
                    If myNodeId = 0 Then
                        Dim lastForwardAddress As Integer = If(message.EventName = EventDecided, message.FromNodeID, message.ToNodeID)
                        If lastForwardAddress > 0 Then
                            Dim forwardTarget As ExternalWarehouseSyncTarget = BranchCashTransferHelper.ResolveMessageTarget(connectionString, cn, tr, lastForwardAddress)
                            If forwardTarget IsNot Nothing Then
                                ' Uses the same "<guid>|<event>" key as the sender, with origin
                                ' node 0.
                                BranchSyncHelper.QueueSyncOutbox(cn, tr, BranchStockRequestEntityType, message.RequestGuid.ToString() & "|" & message.EventName,
                                                                "UPSERT", payloadJson, 0, "الإدارة",
                                                                forwardTarget.WarehouseID, forwardTarget.WarehouseName, forwardTarget.ServerAddress)
                            End If
                        End If
                    End If

                    tr.Commit()
                    ' True only after the local changes and any forward are committed.
                    Return True
                Catch
                    tr.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Rows without the IsInternal column or with NULL there count as not internal.
    ''' </summary>
    Private Function IsInternalRequest(request As DataRow) As Boolean
        Return request IsNot Nothing AndAlso request.Table.Columns.Contains("IsInternal") AndAlso
               Not IsDBNull(request("IsInternal")) AndAlso Convert.ToBoolean(request("IsInternal"))
    End Function

    ''' <summary>
    ''' Only the supplying node may decide, and only from SENT; a cancelled request gets its own
    ''' message so the user knows the requester withdrew it.
    ''' </summary>
    Private Sub CheckDecidable(request As DataRow, myNode As Integer)
        If request Is Nothing Then Throw New ApplicationException("الطلب غير موجود.")
        If Convert.ToInt32(request("ToNodeID")) <> myNode Then Throw New ApplicationException("الطلب ده مش مطلوب من المكان ده.")

        Select Case Convert.ToString(request("Status"))
            Case StockRequestWaiting
                Return
            Case StockRequestCancelled
                Throw New ApplicationException("الطالب ألغى الطلب ده.")
            Case Else
                Throw New ApplicationException("الطلب اتعامل معاه قبل كده؛ حدّث الشاشة.")
        End Select
    End Sub

    ''' <summary>
    ''' The update applies only when the stored status equals expectedStatus. E.g. an approval
    ''' expects SENT; if another device already set APPROVED, 0 rows change and the throw rolls back
    ''' the caller's whole transaction.
    ''' </summary>
    Private Sub SetDecision(cn As SqlConnection, tr As SqlTransaction, requestGuid As Guid,
                            status As String, decidedBy As String, decidedAt As DateTime, note As String, transferNo As String,
                            expectedStatus As String)
        Using cmd As New SqlCommand("
UPDATE dbo.BranchStockRequest
SET Status=@S, DecidedBy=@By, DecidedAt=@At, DecisionNote=@Note, TransferNo=@T, UpdatedAt=GETDATE()
WHERE RequestGuid=@G AND Status=@Expected", cn, tr)
            cmd.Parameters.AddWithValue("@S", status)
            cmd.Parameters.AddWithValue("@By", Limit(decidedBy, 100))
            cmd.Parameters.AddWithValue("@At", decidedAt)
            cmd.Parameters.AddWithValue("@Note", Limit(note, 500))
            cmd.Parameters.AddWithValue("@T", Limit(transferNo, 40))
            cmd.Parameters.AddWithValue("@G", requestGuid)
            cmd.Parameters.AddWithValue("@Expected", expectedStatus)
            If cmd.ExecuteNonQuery() <> 1 Then
                Throw New ApplicationException("الطلب اتعامل معاه من جهاز تاني.")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Rebuilds the full message from the stored rows inside the caller's transaction, so the
    ''' payload shows the state being committed; EventAt is this machine's current time.
    ''' </summary>
    Private Sub QueueRequestMessage(cn As SqlConnection, tr As SqlTransaction, requestGuid As Guid,
                                    eventName As String, eventBy As String, eventNote As String,
                                    target As ExternalWarehouseSyncTarget, myNode As Integer, myName As String)
        Dim request As DataRow = LockRequest(cn, tr, requestGuid)
        Dim message As New BranchStockRequestMessage With {
            .RequestGuid = requestGuid,
            .RequestNo = Convert.ToString(request("RequestNo")),
            .FromNodeID = Convert.ToInt32(request("FromNodeID")),
            .FromName = Txt(request("FromName")),
            .ToNodeID = Convert.ToInt32(request("ToNodeID")),
            .ToName = Txt(request("ToName")),
            .Notes = Txt(request("Notes")),
            .RequestedBy = Txt(request("RequestedBy")),
            .RequestedAt = Convert.ToDateTime(request("RequestedAt")),
            .EventName = eventName,
            .Status = Convert.ToString(request("Status")),
            .EventBy = If(eventBy, ""),
            .EventAt = DateTime.Now,
            .EventNote = If(eventNote, ""),
            .TransferNo = Txt(request("TransferNo")),
            .Lines = ReadLines(cn, tr, requestGuid)}

        ' Queued in the same transaction, so the message exists only if the state change commits.
        BranchSyncHelper.QueueSyncOutbox(cn, tr, BranchStockRequestEntityType, requestGuid.ToString() & "|" & eventName,
                                        "UPSERT", JsonConvert.SerializeObject(message), myNode, myName,
                                        target.WarehouseID, target.WarehouseName, target.ServerAddress)
    End Sub

    ''' <summary>
    ''' One INSERT per line; ApprovedBaseQty is left NULL for UpdateApprovedLines to fill.
    ''' </summary>
    Private Sub InsertLines(cn As SqlConnection, tr As SqlTransaction, requestGuid As Guid, lines As IEnumerable(Of BranchStockRequestLineMessage))
        For Each line In lines
            Using cmd As New SqlCommand("
INSERT INTO dbo.BranchStockRequestLine (RequestGuid, LineNumber, ProductID, ProductCode, ProductName, RequestedBaseQty, RequesterBaseQty)
VALUES (@G, @L, @P, @Code, @Name, @Q, @Have)", cn, tr)
                cmd.Parameters.AddWithValue("@G", requestGuid)
                cmd.Parameters.AddWithValue("@L", line.LineNumber)
                cmd.Parameters.AddWithValue("@P", line.ProductID)
                cmd.Parameters.AddWithValue("@Code", Limit(line.ProductCode, 50))
                cmd.Parameters.AddWithValue("@Name", Limit(line.ProductName, 200))
                cmd.Parameters.AddWithValue("@Q", line.RequestedBaseQty)
                ' Requesting place/warehouse available balance
                cmd.Parameters.AddWithValue("@Have", line.RequesterBaseQty)
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' A line whose approved quantity is Nothing is written as 0.
    ''' </summary>
    Private Sub UpdateApprovedLines(cn As SqlConnection, tr As SqlTransaction, requestGuid As Guid, lines As IEnumerable(Of BranchStockRequestLineMessage))
        For Each line In lines
            Using cmd As New SqlCommand("UPDATE dbo.BranchStockRequestLine SET ApprovedBaseQty=@A WHERE RequestGuid=@G AND LineNumber=@L", cn, tr)
                cmd.Parameters.AddWithValue("@A", If(line.ApprovedBaseQty.HasValue, CObj(line.ApprovedBaseQty.Value), 0D))
                cmd.Parameters.AddWithValue("@G", requestGuid)
                cmd.Parameters.AddWithValue("@L", line.LineNumber)
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' NULL code or name read as ""; a NULL approved quantity stays Nothing.
    ''' </summary>
    Private Function ReadLines(cn As SqlConnection, tr As SqlTransaction, requestGuid As Guid) As List(Of BranchStockRequestLineMessage)
        Dim result As New List(Of BranchStockRequestLineMessage)()
        Using cmd As New SqlCommand("SELECT LineNumber, ProductID, ProductCode, ProductName, RequestedBaseQty, RequesterBaseQty, ApprovedBaseQty FROM dbo.BranchStockRequestLine WHERE RequestGuid=@G ORDER BY LineNumber", cn, tr)
            cmd.Parameters.AddWithValue("@G", requestGuid)
            Using reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    result.Add(New BranchStockRequestLineMessage With {
                        .LineNumber = reader.GetInt32(0),
                        .ProductID = reader.GetInt32(1),
                        .ProductCode = If(reader.IsDBNull(2), "", reader.GetString(2)),
                        .ProductName = If(reader.IsDBNull(3), "", reader.GetString(3)),
                        .RequestedBaseQty = reader.GetDecimal(4),
                        .RequesterBaseQty = reader.GetDecimal(5),
                        .ApprovedBaseQty = If(reader.IsDBNull(6), CType(Nothing, Decimal?), reader.GetDecimal(6))})
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>lock في الداتابيز مش التطبيق بس — عشان لو جهازين بيردّوا على نفس الطلب في نفس
    ''' اللحظة (UPDLOCK, HOLDLOCK).</summary>
    Private Function LockRequest(cn As SqlConnection, tr As SqlTransaction, requestGuid As Guid) As DataRow
        ' UPDLOCK with HOLDLOCK keeps the row locked until the transaction ends; Nothing comes
        ' back when no row matches.
        Using cmd As New SqlCommand("SELECT * FROM dbo.BranchStockRequest WITH (UPDLOCK, HOLDLOCK) WHERE RequestGuid=@G", cn, tr)
            cmd.Parameters.AddWithValue("@G", requestGuid)
            Dim tbl As New DataTable()
            Using da As New SqlDataAdapter(cmd)
                da.Fill(tbl)
            End Using
            Return If(tbl.Rows.Count = 1, tbl.Rows(0), Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Only a positive integer survives; "0", negatives, non-numeric text and NULL give Nothing.
    ''' </summary>
    Private Function ToNullableInt(value As Object) As Integer?
        If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
        Dim id As Integer
        If Integer.TryParse(Convert.ToString(value), id) AndAlso id > 0 Then Return id
        Return Nothing
    End Function

    ''' <summary>
    ''' NULL or Nothing becomes "", anything else its string form.
    ''' </summary>
    Private Function Txt(value As Object) As String
        Return If(value Is Nothing OrElse IsDBNull(value), "", Convert.ToString(value))
    End Function

    ''' <summary>
    ''' Returns Object so an empty value can be DBNull: "  abc  " with max 2 gives "ab", and blank
    ''' or Nothing gives DBNull.Value.
    ''' </summary>
    Private Function Limit(value As String, maxLength As Integer) As Object
        Dim s As String = If(value, "").Trim()
        If s = "" Then Return DBNull.Value
        Return If(s.Length > maxLength, s.Substring(0, maxLength), s)
    End Function

End Module

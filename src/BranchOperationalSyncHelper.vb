' Turns sales invoices, purchase documents and POS shifts on an external branch database into JSON
' payloads. It queues those payloads for a master server, and on the receiving side applies
' incoming payloads into replica header and detail tables. When sending, TryQueueBranchDocument
' starts a background task that calls a Queue*RepSync function; that function ensures the schema,
' loads the document, stamps its change time and source warehouse, then writes one outbox row for
' the single resolved master target. When receiving, each Apply*RepSyncPayload function
' deserializes, skips older versions under a lock, upserts the header, stamps SourceChangedAt and
' rebuilds the detail rows inside one transaction.
Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.VisualBasic
Imports Newtonsoft.Json

''' <summary>
''' The module's only mutable shared state is the log lock; every other member works from the
''' connection string it is given and opens its own connections.
''' </summary>
Public Module BranchOperationalSyncHelper

    ''' <summary>
    ''' Kinds of branch documents that can be queued; Sale, Purchase and PosShift are handled in
    ''' this module, and every other kind is handed to BranchDocumentRepHelper through
    ''' GetDocTypeFor.
    ''' </summary>
    Public Enum BranchDocumentKind
        Sale = 1
        [Purchase] = 2
        PosShift = 3
        PurchaseReturn = 4
        Expense = 5
        SupplierPayment = 6
        CustomerReceipt = 7
        SalesReturn = 8
    End Enum

    ''' <summary>
    ''' Entity type strings written into each outbox row, one per replicated document family, so the
    ''' receiving side can tell which Apply function a payload belongs to.
    ''' </summary>
    Public Const SalesRepEntityType As String = "SalesRep"
    Public Const PurchaseRepEntityType As String = "PurchaseRep"
    Public Const PosShiftRepEntityType As String = "PosShiftRep"
    ''' <summary>
    ''' Every queue path sends this single operation, including a purchase that disappeared at the
    ''' source, which travels as an UPSERT whose payload has IsDeleted set.
    ''' </summary>
    Public Const OperationalRepOperationUpsert As String = "UPSERT"

    ''' <summary>
    ''' Serializes appends to BranchSync.log, because several background queue tasks can fail at the
    ''' same time and would otherwise write to the file concurrently.
    ''' </summary>
    Private ReadOnly _branchDocumentLogLock As New Object()

    ''' <summary> نقطة دخول إلى طابور مستودع الاستضافة من فورم الشيفت أو البيع/الشراء. </summary>
    Public Sub TryQueueBranchDocument(connectionString As String, kind As BranchDocumentKind, documentId As Integer)
        ' A non-positive document ID or a blank connection string is dropped silently, before any
        ' background work starts, so the caller never waits and gets no error.
        If documentId <= 0 OrElse String.IsNullOrWhiteSpace(connectionString) Then Return
        ' The timestamp is captured on the calling thread before the task is scheduled, so the
        ' SourceChangedAt sent to the master reflects when the document was saved, not when the
        ' thread pool happened to run the task.
        Dim validationTime = DateTime.Now
        ' Fire-and-forget: the caller gets control back at once and never learns the outcome;
        ' failures only reach the log file.
        Task.Run(Sub()
                     Try
                         ' Only databases that BranchSyncHelper reports as an external branch
                         ' queue anything; on other databases the task ends without touching the
                         ' outbox.
                         If Not BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString) Then Return
                         Select Case kind
                             Case BranchDocumentKind.Sale
                                 QueueSalesRepSync(connectionString, documentId, validationTime)
                             Case BranchDocumentKind.Purchase
                                 QueuePurchaseRepSync(connectionString, documentId, validationTime)
                             Case BranchDocumentKind.PosShift
                                 QueuePosShiftRepSync(connectionString, documentId, validationTime)
                             Case Else
                                 ' Expenses, payments, receipts and returns are not replicated by
                                 ' this module; their kind is mapped to a document type and
                                 ' delegated with the same captured timestamp.
                                 BranchDocumentRepHelper.QueueBranchDocRepSync(connectionString, BranchDocumentRepHelper.GetDocTypeFor(kind), documentId, validationTime)
                         End Select
                     Catch ex As Exception
                         ' Exceptions are caught here because nothing awaits the task; the log
                         ' line keeps the kind and document ID, for example "Purchase #120: ...",
                         ' so a failed document can be found again.
                         WriteBranchDocumentLog(kind.ToString() & " #" & documentId.ToString() & ": " & ex.Message)
                     End Try
                 End Sub)
    End Sub

    ''' <summary>
    ''' Appends one timestamped line to Logs\BranchSync.log under the application folder and
    ''' swallows every error, so logging can never throw out of the background task that called it.
    ''' </summary>
    Private Sub WriteBranchDocumentLog(message As String)
        Try
            ' The folder is created on each call; Directory.CreateDirectory does nothing when it
            ' already exists, so a deleted Logs folder comes back on the next failure.
            Dim logsFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")
            Directory.CreateDirectory(logsFolder)
            ' The lock covers only the append, not the folder creation, because creating an
            ' existing directory twice is harmless while two interleaved appends are not.
            SyncLock _branchDocumentLogLock
                File.AppendAllText(Path.Combine(logsFolder, "BranchSync.log"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "  " & message & Environment.NewLine)
            End SyncLock
        Catch
        End Try
    End Sub

    ''' <summary> يجهز جداول مستودع الاستضافة لمستندات الفرع. </summary>
    Public Function EnsureBranchOperationalSyncSchema(connectionString As String, Optional showErrors As Boolean = True) As Boolean
        ' A blank connection string fails fast with False, without showing a message or writing a
        ' log line.
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        ' The shared branch sync schema step has to succeed first; if it reports failure, this
        ' function returns False without running its own script.
        If Not BranchSyncHelper.EnsureBranchSyncSchema(connectionString) Then Return False

        ' The script below checks for every table, index and column before creating it, so running
        ' it on each queue and apply call is repeatable and leaves an up-to-date database
        ' unchanged.
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' One batch creates the Rep* tables, their indexes and the later added columns,
                ' including ItemsCount on dbo.InvoiceInfo, which LoadSalesRepPayload reads.
                Using command As New SqlCommand(GetBranchOperationalSchemaSql(), connection)
                    command.ExecuteNonQuery()
                End Using
            End Using

            ' True means the whole script ran; callers treat False as "do nothing" and return 0 or
            ' False themselves.
            Return True
        Catch ex As Exception
            ' A dialog is shown only when errors are wanted and the current thread runs a message
            ' loop; a background thread, or a caller passing False, gets a log line instead.
            If showErrors AndAlso Application.MessageLoop Then
                MessageBox.Show("تعذر تجهيز جداول مزامنة البيع والشراء والشيفت." & vbCrLf & ex.Message, "المزامنة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                WriteBranchDocumentLog("Schema: " & ex.Message)
            End If
            ' Failure is reported by the return value, not by an exception, so callers must check
            ' it.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Queues one outbox row per master target for a sales invoice and returns how many rows were
    ''' queued; because GetOperationalSyncTargets yields at most one target, the result is 0 or 1.
    ''' </summary>
    Public Function QueueSalesRepSync(connectionString As String, invoiceId As Integer, Optional changedAt As DateTime? = Nothing) As Integer
        If invoiceId <= 0 Then Return 0
        ' The schema must exist before loading, because the header query reads
        ' InvoiceInfo.ItemsCount, which the schema script adds when missing.
        If Not EnsureBranchOperationalSyncSchema(connectionString, False) Then Return 0

        Dim payload = LoadSalesRepPayload(connectionString, invoiceId)
        ' A missing invoice queues nothing; unlike purchases, sales send no delete payload, so a
        ' replica of a removed invoice stays as it was.
        If payload Is Nothing Then Return 0

        ' An explicit change time from the caller wins; without one the current time is used, and
        ' the receiver compares this value to skip older versions.
        payload.SourceChangedAt = If(changedAt, DateTime.Now)
        ' The source warehouse comes from the sync profile when it is enabled, otherwise from the
        ' invoice's own store, and it becomes part of the entity key and the replica's unique
        ' index.
        Dim sourceContext = BuildCurrentSourceContext(connectionString, payload.StoreID, payload.StoreName)
        payload.SourceWarehouseID = sourceContext.SourceWarehouseID
        payload.SourceWarehouseName = sourceContext.SourceWarehouseName
        payload.SourceServerAddress = sourceContext.SourceServerAddress

        ' An empty list, for a non-branch database or with no reachable master, leaves the loop
        ' below idle and returns 0.
        Dim targets = GetOperationalSyncTargets(connectionString)
        Dim queuedCount = 0
        ' The key joins warehouse and invoice IDs, so warehouse 3 and invoice 120 give "3|120",
        ' and equal invoice numbers from different branches stay apart.
        Dim entityKey = BuildOperationalEntityKey(payload.SourceWarehouseID, payload.InvoiceID)
        ' Serialized once, after every Source* field has been set, so each target receives the
        ' same JSON, including the stamped change time.
        Dim payloadJson = JsonConvert.SerializeObject(payload)

        For Each target In targets
            ' QueueSyncOutbox's result counts as success only when it is greater than zero; any
            ' other result leaves queuedCount unchanged for that target.
            If BranchSyncHelper.QueueSyncOutbox(connectionString,
                                                SalesRepEntityType,
                                                entityKey,
                                                OperationalRepOperationUpsert,
                                                payloadJson,
                                                payload.SourceWarehouseID,
                                                payload.SourceWarehouseName,
                                                target.WarehouseID,
                                                target.WarehouseName,
                                                target.ServerAddress) > 0 Then
                queuedCount += 1
            End If
        Next

        Return queuedCount
    End Function

    ''' <summary>
    ''' Same flow as QueueSalesRepSync for a purchase document. A document that cannot be loaded is
    ''' sent as a delete payload instead of being skipped, so the master can mark its copy.
    ''' </summary>
    Public Function QueuePurchaseRepSync(connectionString As String, stockId As Integer, Optional changedAt As DateTime? = Nothing) As Integer
        ' Non-positive IDs return 0 before any database work.
        If stockId <= 0 Then Return 0
        If Not EnsureBranchOperationalSyncSchema(connectionString, False) Then Return 0

        Dim payload = LoadPurchaseRepPayload(connectionString, stockId)
        ' إذا تعذّر تحميل حركة الشراء (محذوفة أو معلقة) نبعث حمولة تعريفية لحذف النسخة عند المستضاف
        If payload Is Nothing Then payload = New PurchaseRepPayload With {.StockID = stockId, .IsDeleted = True}
        ' The delete payload gets a change time too, so the receiver's staleness check also orders
        ' deletes against later edits.
        payload.SourceChangedAt = If(changedAt, DateTime.Now)
        ' A delete payload carries no store, so its source warehouse comes from the sync profile
        ' when that is enabled, or else stays 0 with the name "MAIN".
        Dim sourceContext = BuildCurrentSourceContext(connectionString, payload.StoreID, payload.StoreName)
        payload.SourceWarehouseID = sourceContext.SourceWarehouseID
        payload.SourceWarehouseName = sourceContext.SourceWarehouseName
        payload.SourceServerAddress = sourceContext.SourceServerAddress

        Dim targets = GetOperationalSyncTargets(connectionString)
        Dim queuedCount = 0
        ' Built from the same warehouse and stock IDs used for the replica key,
        ' "warehouse|document", as for sales.
        Dim entityKey = BuildOperationalEntityKey(payload.SourceWarehouseID, payload.StockID)
        Dim payloadJson = JsonConvert.SerializeObject(payload)

        For Each target In targets
            If BranchSyncHelper.QueueSyncOutbox(connectionString,
                                                PurchaseRepEntityType,
                                                entityKey,
                                                OperationalRepOperationUpsert,
                                                payloadJson,
                                                payload.SourceWarehouseID,
                                                payload.SourceWarehouseName,
                                                target.WarehouseID,
                                                target.WarehouseName,
                                                target.ServerAddress) > 0 Then
                queuedCount += 1
            End If
        Next

        Return queuedCount
    End Function

    ''' <summary>
    ''' Same flow as QueueSalesRepSync for a POS shift summary; a shift with no stored summary
    ''' queues nothing and returns 0.
    ''' </summary>
    Public Function QueuePosShiftRepSync(connectionString As String, shiftId As Integer, Optional changedAt As DateTime? = Nothing) As Integer
        If shiftId <= 0 Then Return 0
        If Not EnsureBranchOperationalSyncSchema(connectionString, False) Then Return 0

        Dim payload = LoadPosShiftRepPayload(connectionString, shiftId)
        ' Nothing comes back when PosShiftHelper has no summary or its ShiftID is not positive.
        If payload Is Nothing Then Return 0

        payload.SourceChangedAt = If(changedAt, DateTime.Now)
        Dim sourceContext = BuildCurrentSourceContext(connectionString, payload.StoreID, payload.StoreName)
        payload.SourceWarehouseID = sourceContext.SourceWarehouseID
        payload.SourceWarehouseName = sourceContext.SourceWarehouseName
        payload.SourceServerAddress = sourceContext.SourceServerAddress

        Dim targets = GetOperationalSyncTargets(connectionString)
        Dim queuedCount = 0
        ' The shift ID plays the part of the document ID in the key and later in SourceDocumentID.
        Dim entityKey = BuildOperationalEntityKey(payload.SourceWarehouseID, payload.ShiftID)
        Dim payloadJson = JsonConvert.SerializeObject(payload)

        For Each target In targets
            If BranchSyncHelper.QueueSyncOutbox(connectionString,
                                                PosShiftRepEntityType,
                                                entityKey,
                                                OperationalRepOperationUpsert,
                                                payloadJson,
                                                payload.SourceWarehouseID,
                                                payload.SourceWarehouseName,
                                                target.WarehouseID,
                                                target.WarehouseName,
                                                target.ServerAddress) > 0 Then
                queuedCount += 1
            End If
        Next

        Return queuedCount
    End Function

    ''' <summary>
    ''' Applies one sales payload on the receiving database. It returns False for unreadable JSON, a
    ''' non-positive invoice ID or a failed schema step, True when the payload was written or
    ''' skipped as older, and it rethrows database errors after rolling back.
    ''' </summary>
    Public Function ApplySalesRepSyncPayload(connectionString As String, payloadJson As String) As Boolean
        Dim payload As SalesRepPayload = Nothing
        Try
            ' Any deserialization error is turned into a Nothing payload, so malformed JSON
            ' produces False rather than an exception.
            payload = JsonConvert.DeserializeObject(Of SalesRepPayload)(payloadJson)
        Catch
            payload = Nothing
        End Try

        If payload Is Nothing OrElse payload.InvoiceID <= 0 Then Return False
        ' showErrors keeps its default of True here, so a schema failure on a UI thread shows a
        ' dialog before returning False.
        If Not EnsureBranchOperationalSyncSchema(connectionString) Then Return False

        Using connection As New SqlConnection(connectionString)
            connection.Open()

            ' Staleness check, header upsert, stamp and detail rebuild share one transaction, so a
            ' failure in any step leaves the previous replica intact.
            Using transaction = connection.BeginTransaction()
                Try
                    ' The check takes update and range locks that last until commit, so two
                    ' concurrent applies for the same document run one after the other between
                    ' this check and the upsert.
                    If IsIncomingRepStale(connection, transaction, "dbo.RepSalesHeader", payload.SourceWarehouseID, payload.InvoiceID, payload.SourceChangedAt) Then
                        ' An older payload is committed as a no-op and reported as True, so the
                        ' caller treats it as handled rather than retrying it.
                        transaction.Commit()
                        Return True
                    End If

                    Dim repSalesId = UpsertSalesRepHeader(connection, transaction, payload, Nothing)
                    ' The upsert SQL does not set SourceChangedAt, so it is written here in a
                    ' separate statement; without it the next staleness check would find NULL and
                    ' accept anything.
                    StampRepSourceChangedAt(connection, transaction, "dbo.RepSalesHeader", "RepSalesID", repSalesId, payload.SourceChangedAt)

                    ' Details are replaced, not merged: all old lines are deleted and the
                    ' payload's lines inserted, so a line removed at the source disappears from
                    ' the replica too.
                    Using deleteDetailCommand As New SqlCommand("DELETE FROM dbo.RepSalesDetail WHERE RepSalesID=@RepSalesID", connection, transaction)
                        deleteDetailCommand.Parameters.AddWithValue("@RepSalesID", repSalesId)
                        deleteDetailCommand.ExecuteNonQuery()
                    End Using

                    ' An empty Details list leaves the header with no lines.
                    For Each detail In payload.Details
                        Using insertDetailCommand As New SqlCommand("
INSERT INTO dbo.RepSalesDetail
    (RepSalesID, [LineNo], ProductID, ProductCode, ProductName, Barcode, Qty, ReturnedQty, NetQty, CostPrice, SellingPrice, Amount, DiscountPer, DiscountAmount, VatPer, VatAmount, LineTotal, UnitLevel)
VALUES
    (@RepSalesID, @LineNo, @ProductID, @ProductCode, @ProductName, @Barcode, @Qty, @ReturnedQty, @NetQty, @CostPrice, @SellingPrice, @Amount, @DiscountPer, @DiscountAmount, @VatPer, @VatAmount, @LineTotal, @UnitLevel)", connection, transaction)
                            insertDetailCommand.Parameters.AddWithValue("@RepSalesID", repSalesId)
                            ' Only unit levels 1 to 3 are stored; the source sends 0 for a missing
                            ' level, and that or any other value is written as NULL.
                            insertDetailCommand.Parameters.AddWithValue("@UnitLevel", If((detail.UnitLevel >= 1 AndAlso detail.UnitLevel <= 3), CType(detail.UnitLevel, Object), DBNull.Value))
                            insertDetailCommand.Parameters.AddWithValue("@LineNo", detail.LineNo)
                            insertDetailCommand.Parameters.AddWithValue("@ProductID", detail.ProductID)
                            ' Text values are trimmed and cut to the column widths from the schema
                            ' script, and empty text becomes NULL.
                            insertDetailCommand.Parameters.AddWithValue("@ProductCode", DbNullableTextOperational(detail.ProductCode, 100))
                            insertDetailCommand.Parameters.AddWithValue("@ProductName", DbNullableTextOperational(detail.ProductName, 200))
                            insertDetailCommand.Parameters.AddWithValue("@Barcode", DbNullableTextOperational(detail.Barcode, 100))
                            insertDetailCommand.Parameters.AddWithValue("@Qty", detail.Qty)
                            insertDetailCommand.Parameters.AddWithValue("@ReturnedQty", detail.ReturnedQty)
                            insertDetailCommand.Parameters.AddWithValue("@NetQty", detail.NetQty)
                            insertDetailCommand.Parameters.AddWithValue("@CostPrice", detail.CostPrice)
                            insertDetailCommand.Parameters.AddWithValue("@SellingPrice", detail.SellingPrice)
                            insertDetailCommand.Parameters.AddWithValue("@Amount", detail.Amount)
                            insertDetailCommand.Parameters.AddWithValue("@DiscountPer", detail.DiscountPer)
                            insertDetailCommand.Parameters.AddWithValue("@DiscountAmount", detail.DiscountAmount)
                            insertDetailCommand.Parameters.AddWithValue("@VatPer", detail.VatPer)
                            insertDetailCommand.Parameters.AddWithValue("@VatAmount", detail.VatAmount)
                            insertDetailCommand.Parameters.AddWithValue("@LineTotal", detail.LineTotal)
                            insertDetailCommand.ExecuteNonQuery()
                        End Using
                    Next

                    ' Commit comes only after every detail line is inserted, so readers never see
                    ' a header with a partial set of lines.
                    transaction.Commit()
                    Return True
                Catch
                    ' Rollback and rethrow, so the caller sees the original database error instead
                    ' of False.
                    transaction.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Applies one purchase payload. It follows ApplySalesRepSyncPayload, with one extra branch: a
    ''' payload flagged IsDeleted marks the existing replica as deleted instead of rewriting it.
    ''' </summary>
    Public Function ApplyPurchaseRepSyncPayload(connectionString As String, payloadJson As String) As Boolean
        Dim payload As PurchaseRepPayload = Nothing
        Try
            payload = JsonConvert.DeserializeObject(Of PurchaseRepPayload)(payloadJson)
        Catch
            payload = Nothing
        End Try

        ' A delete payload still carries its StockID, so it passes this check.
        If payload Is Nothing OrElse payload.StockID <= 0 Then Return False
        If Not EnsureBranchOperationalSyncSchema(connectionString) Then Return False

        Using connection As New SqlConnection(connectionString)
            connection.Open()

            Using transaction = connection.BeginTransaction()
                Try
                    ' نسخة أقدم من نسخة موجودة بالفعل: تجاهل
                    If IsIncomingRepStale(connection, transaction, "dbo.RepPurchaseHeader", payload.SourceWarehouseID, payload.StockID, payload.SourceChangedAt) Then
                        transaction.Commit()
                        Return True
                    End If

                    ' حمولة الحذف: الحركة محذوفة/معلقة في المصدر
                    If payload.IsDeleted Then
                        ' The delete branch looks up the replica by source warehouse and stock ID
                        ' and leaves details and other columns untouched; only the flag, UpdatedAt
                        ' and SourceChangedAt change.
                        Dim existingDeletedId = GetExistingRepHeaderId(connection, transaction, "dbo.RepPurchaseHeader", "RepPurchaseID", payload.SourceWarehouseID, payload.StockID)
                        ' With no replica to mark, nothing is written, and the result is still
                        ' True because there is nothing left to delete.
                        If existingDeletedId > 0 Then
                            Using markDeleted As New SqlCommand("UPDATE dbo.RepPurchaseHeader SET IsDeleted=1, UpdatedAt=GETDATE() WHERE RepPurchaseID=@ID", connection, transaction)
                                markDeleted.Parameters.AddWithValue("@ID", existingDeletedId)
                                markDeleted.ExecuteNonQuery()
                            End Using
                            ' Stamping the delete's change time means an older edit that arrives
                            ' later is rejected by the staleness check instead of reviving the
                            ' row.
                            StampRepSourceChangedAt(connection, transaction, "dbo.RepPurchaseHeader", "RepPurchaseID", existingDeletedId, payload.SourceChangedAt)
                        End If
                        ' The delete branch ends here, so none of the upsert steps below run for a
                        ' deleted document.
                        transaction.Commit()
                        Return True
                    End If

                    ' A later non-deleted payload reuses the same header row, found by source key,
                    ' rather than inserting a second one, which the unique index would reject.
                    Dim repPurchaseId = UpsertPurchaseRepHeader(connection, transaction, payload, Nothing)
                    StampRepSourceChangedAt(connection, transaction, "dbo.RepPurchaseHeader", "RepPurchaseID", repPurchaseId, payload.SourceChangedAt)

                    ' استعادة النسخة إن كانت مؤشَّرة كمحذوفة سابقاً
                    Using restoreCmd As New SqlCommand("UPDATE dbo.RepPurchaseHeader SET IsDeleted=0 WHERE RepPurchaseID=@ID AND IsDeleted=1", connection, transaction)
                        ' Clears the deleted flag set by an earlier delete payload, so a purchase
                        ' that was suspended and later approved becomes visible again.
                        restoreCmd.Parameters.AddWithValue("@ID", repPurchaseId)
                        restoreCmd.ExecuteNonQuery()
                    End Using

                    ' As with sales, the old detail lines are removed and the payload's lines
                    ' inserted inside the same transaction.
                    Using deleteDetailCommand As New SqlCommand("DELETE FROM dbo.RepPurchaseDetail WHERE RepPurchaseID=@RepPurchaseID", connection, transaction)
                        deleteDetailCommand.Parameters.AddWithValue("@RepPurchaseID", repPurchaseId)
                        deleteDetailCommand.ExecuteNonQuery()
                    End Using

                    For Each detail In payload.Details
                        Using insertDetailCommand As New SqlCommand("
INSERT INTO dbo.RepPurchaseDetail
    (RepPurchaseID, [LineNo], ProductID, ProductCode, ProductName, Barcode, Qty, Price, SellingPrice, LineTotal)
VALUES
    (@RepPurchaseID, @LineNo, @ProductID, @ProductCode, @ProductName, @Barcode, @Qty, @Price, @SellingPrice, @LineTotal)", connection, transaction)
                            insertDetailCommand.Parameters.AddWithValue("@RepPurchaseID", repPurchaseId)
                            insertDetailCommand.Parameters.AddWithValue("@LineNo", detail.LineNo)
                            insertDetailCommand.Parameters.AddWithValue("@ProductID", detail.ProductID)
                            insertDetailCommand.Parameters.AddWithValue("@ProductCode", DbNullableTextOperational(detail.ProductCode, 100))
                            insertDetailCommand.Parameters.AddWithValue("@ProductName", DbNullableTextOperational(detail.ProductName, 200))
                            insertDetailCommand.Parameters.AddWithValue("@Barcode", DbNullableTextOperational(detail.Barcode, 100))
                            insertDetailCommand.Parameters.AddWithValue("@Qty", detail.Qty)
                            insertDetailCommand.Parameters.AddWithValue("@Price", detail.Price)
                            insertDetailCommand.Parameters.AddWithValue("@SellingPrice", detail.SellingPrice)
                            insertDetailCommand.Parameters.AddWithValue("@LineTotal", detail.LineTotal)
                            insertDetailCommand.ExecuteNonQuery()
                        End Using
                    Next

                    ' Commit covers the header update, restore and all detail lines together.
                    transaction.Commit()
                    Return True
                Catch
                    transaction.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Applies one POS shift payload with the same lock, upsert, stamp and replace order as sales,
    ''' storing the breakdown rows as detail lines.
    ''' </summary>
    Public Function ApplyPosShiftRepSyncPayload(connectionString As String, payloadJson As String) As Boolean
        Dim payload As PosShiftRepPayload = Nothing
        Try
            payload = JsonConvert.DeserializeObject(Of PosShiftRepPayload)(payloadJson)
        Catch
            payload = Nothing
        End Try

        ' Payloads without a positive ShiftID are refused with False before the schema step runs.
        If payload Is Nothing OrElse payload.ShiftID <= 0 Then Return False
        If Not EnsureBranchOperationalSyncSchema(connectionString) Then Return False

        Using connection As New SqlConnection(connectionString)
            connection.Open()

            Using transaction = connection.BeginTransaction()
                Try
                    If IsIncomingRepStale(connection, transaction, "dbo.RepPosShiftHeader", payload.SourceWarehouseID, payload.ShiftID, payload.SourceChangedAt) Then
                        transaction.Commit()
                        Return True
                    End If

                    ' The header upsert is keyed on source warehouse and shift ID, so re-sending
                    ' an open shift after it closes updates the same row.
                    Dim repPosShiftId = UpsertPosShiftRepHeader(connection, transaction, payload, Nothing)
                    StampRepSourceChangedAt(connection, transaction, "dbo.RepPosShiftHeader", "RepPosShiftID", repPosShiftId, payload.SourceChangedAt)

                    ' Breakdown rows are replaced wholesale, so a shift whose breakdown shrinks
                    ' leaves no leftover lines.
                    Using deleteDetailCommand As New SqlCommand("DELETE FROM dbo.RepPosShiftDetail WHERE RepPosShiftID=@RepPosShiftID", connection, transaction)
                        deleteDetailCommand.Parameters.AddWithValue("@RepPosShiftID", repPosShiftId)
                        deleteDetailCommand.ExecuteNonQuery()
                    End Using

                    ' Each breakdown entry is a label and a text amount, stored as text as they
                    ' came from the shift summary.
                    For Each breakdownRow In payload.Breakdown
                        Using insertDetailCommand As New SqlCommand("
INSERT INTO dbo.RepPosShiftDetail
    (RepPosShiftID, [LineNo], MovementName, AmountText)
VALUES
    (@RepPosShiftID, @LineNo, @MovementName, @AmountText)", connection, transaction)
                            insertDetailCommand.Parameters.AddWithValue("@RepPosShiftID", repPosShiftId)
                            insertDetailCommand.Parameters.AddWithValue("@LineNo", breakdownRow.LineNo)
                            ' Empty movement names or amounts become NULL; longer ones are cut to
                            ' 200 and 100 characters.
                            insertDetailCommand.Parameters.AddWithValue("@MovementName", DbNullableTextOperational(breakdownRow.MovementName, 200))
                            insertDetailCommand.Parameters.AddWithValue("@AmountText", DbNullableTextOperational(breakdownRow.AmountText, 100))
                            insertDetailCommand.ExecuteNonQuery()
                        End Using
                    Next

                    transaction.Commit()
                    Return True
                Catch
                    transaction.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reads one sales invoice header and its product lines from the source database into a
    ''' payload, or returns Nothing when the invoice does not exist; both queries share one
    ''' connection.
    ''' </summary>
    Private Function LoadSalesRepPayload(connectionString As String, invoiceId As Integer) As SalesRepPayload
        Dim payload As SalesRepPayload = Nothing

        Using connection As New SqlConnection(connectionString)
            connection.Open()

            ' ISNULL defaults keep every column non-null, so the Convert calls below cannot fail
            ' on DBNull. The payment method name comes from a single Invoice_Payment row of the
            ' invoice, and ItemsTotal sums the line amounts.
            Using headerCommand As New SqlCommand("
SELECT TOP 1
    ii.Inv_ID,
    RTRIM(ISNULL(ii.InvoiceNo, N'')) AS InvoiceNo,
    ISNULL(ii.InvoiceDate, GETDATE()) AS InvoiceDate,
    ISNULL(ii.CustomerID, 0) AS CustomerDbID,
    RTRIM(ISNULL(c.CustomerID, N'')) AS CustomerCode,
    RTRIM(ISNULL(c.Name, N'')) AS CustomerName,
    ISNULL(ii.PaymentMethodCode, 0) AS PaymentMethodCode,
    ISNULL((SELECT TOP 1 RTRIM(ISNULL(ip.PaymentMode, N'')) FROM dbo.Invoice_Payment ip WHERE ip.InvoiceID = ii.Inv_ID), N'') AS PaymentMethodName,
    ISNULL(ii.ShiftID, 0) AS ShiftID,
    ISNULL(ii.StoreID, 0) AS StoreID,
    RTRIM(ISNULL(ii.StoreName, N'')) AS StoreName,
    ISNULL(ii.ItemsCount, 0) AS ItemsCount,
    ISNULL((SELECT SUM(ISNULL(ip2.Amount,0)) FROM dbo.Invoice_Product ip2 WHERE ip2.InvoiceID = ii.Inv_ID), 0) AS ItemsTotal,
    ISNULL(ii.InvoiceDiscountPer, 0) AS InvoiceDiscountPer,
    ISNULL(ii.InvoiceDiscountAmount, 0) AS InvoiceDiscountAmount,
    ISNULL(ii.ExtraCharges, 0) AS ExtraCharges,
    ISNULL(ii.GrandTotal, 0) AS GrandTotal,
    ISNULL(ii.TotalPaid, 0) AS TotalPaid,
    ISNULL(ii.Balance, 0) AS Balance,
    ISNULL(ii.FinanceAccountID, 0) AS FinanceAccountID,
    RTRIM(ISNULL(ii.FinanceAccountName, N'')) AS FinanceAccountName,
    ISNULL(ii.EmployeeID, 0) AS EmployeeID,
    RTRIM(ISNULL(ii.EmployeeSerial, N'')) AS EmployeeSerial,
    ISNULL(ii.InvoiceStatus, 0) AS InvoiceStatus,
    ISNULL(ii.SalesReturnStatus, 0) AS SalesReturnStatus
FROM dbo.InvoiceInfo ii
LEFT OUTER JOIN dbo.Customer c ON c.ID = ii.CustomerID
WHERE ii.Inv_ID=@InvoiceID", connection)
                ' The same invoice ID is bound to both queries, the header here and the details
                ' further down.
                headerCommand.Parameters.AddWithValue("@InvoiceID", invoiceId)

                Using reader = headerCommand.ExecuteReader()
                    ' Only the first row is read; the WHERE on Inv_ID with TOP 1 yields at most
                    ' one.
                    If reader.Read() Then
                        payload = New SalesRepPayload With {
                            .InvoiceID = Convert.ToInt32(reader("Inv_ID")),
                            .InvoiceNo = reader("InvoiceNo").ToString().Trim(),
                            .InvoiceDate = Convert.ToDateTime(reader("InvoiceDate")),
                            .CustomerDbID = Convert.ToInt32(reader("CustomerDbID")),
                            .CustomerCode = reader("CustomerCode").ToString().Trim(),
                            .CustomerName = reader("CustomerName").ToString().Trim(),
                            .PaymentMethodCode = Convert.ToInt32(reader("PaymentMethodCode")),
                            .PaymentMethodName = reader("PaymentMethodName").ToString().Trim(),
                            .ShiftID = Convert.ToInt32(reader("ShiftID")),
                            .StoreID = Convert.ToInt32(reader("StoreID")),
                            .StoreName = reader("StoreName").ToString().Trim(),
                            .ItemsCount = Convert.ToInt32(reader("ItemsCount")),
                            .ItemsTotal = Convert.ToDecimal(reader("ItemsTotal")),
                            .InvoiceDiscountPer = Convert.ToDecimal(reader("InvoiceDiscountPer")),
                            .InvoiceDiscountAmount = Convert.ToDecimal(reader("InvoiceDiscountAmount")),
                            .ExtraCharges = Convert.ToDecimal(reader("ExtraCharges")),
                            .GrandTotal = Convert.ToDecimal(reader("GrandTotal")),
                            .TotalPaid = Convert.ToDecimal(reader("TotalPaid")),
                            .Balance = Convert.ToDecimal(reader("Balance")),
                            .FinanceAccountID = Convert.ToInt32(reader("FinanceAccountID")),
                            .FinanceAccountName = reader("FinanceAccountName").ToString().Trim(),
                            .EmployeeID = Convert.ToInt32(reader("EmployeeID")),
                            .EmployeeSerial = reader("EmployeeSerial").ToString().Trim(),
                            .InvoiceStatus = Convert.ToInt32(reader("InvoiceStatus")),
                            .SalesReturnStatus = Convert.ToInt32(reader("SalesReturnStatus"))
                        }
                    End If
                End Using
            End Using

            ' A missing header stops before the detail query runs.
            If payload Is Nothing Then Return Nothing
            ' The status name is derived on the sending side, so the replica stores both the code
            ' and its label, for example 1 as "Partial".
            payload.SalesReturnStatusName = GetSalesReturnStatusName(payload.SalesReturnStatus)

            ' LineNo is produced by ROW_NUMBER ordered by product, barcode and descending total,
            ' so the same lines get the same numbers on every load. Returned quantities are summed
            ' per product and barcode over all sales returns of this invoice, using BaseReturnQty
            ' when present and ReturnQty otherwise.
            Using detailCommand As New SqlCommand("
SELECT
    ROW_NUMBER() OVER (ORDER BY ISNULL(ip.ProductID,0), ISNULL(RTRIM(ip.Barcode),N''), ISNULL(ip.TotalAmount,0) DESC) AS [LineNo],
    ISNULL(ip.ProductID,0) AS ProductID,
    RTRIM(ISNULL(p.ProductCode,N'')) AS ProductCode,
    RTRIM(ISNULL(p.ProductName,N'')) AS ProductName,
    RTRIM(ISNULL(ip.Barcode,N'')) AS Barcode,
    CAST(ISNULL(ip.Qty,0) AS DECIMAL(18,4)) AS Qty,
    CAST(ISNULL(ip.CostPrice,0) AS DECIMAL(18,4)) AS CostPrice,
    CAST(ISNULL(ip.SellingPrice,0) AS DECIMAL(18,4)) AS SellingPrice,
    CAST(ISNULL(ip.Amount,0) AS DECIMAL(18,4)) AS Amount,
    CAST(ISNULL(ip.DiscountPer,0) AS DECIMAL(18,4)) AS DiscountPer,
    CAST(ISNULL(ip.Discount,0) AS DECIMAL(18,4)) AS DiscountAmount,
    CAST(ISNULL(ip.VATPer,0) AS DECIMAL(18,4)) AS VatPer,
    CAST(ISNULL(ip.VAT,0) AS DECIMAL(18,4)) AS VatAmount,
    CAST(ISNULL(ip.TotalAmount,0) AS DECIMAL(18,4)) AS LineTotal,
    CAST(ISNULL(ReturnedData.ReturnedQty,0) AS DECIMAL(18,4)) AS ReturnedQty,
    ISNULL(ip.UnitLevel,0) AS UnitLevel
FROM dbo.Invoice_Product ip
LEFT OUTER JOIN dbo.Product p ON p.PID = ip.ProductID
LEFT OUTER JOIN
(
    SELECT srj.ProductID,
           ISNULL(srj.Barcode, N'') AS Barcode,
           SUM(ISNULL(srj.BaseReturnQty, ISNULL(srj.ReturnQty, 0))) AS ReturnedQty,
           sr.SalesID
    FROM dbo.SalesReturn sr
    INNER JOIN dbo.SalesReturn_Join srj ON srj.SalesReturnID = sr.SR_ID
    WHERE sr.SalesID = @InvoiceID
    GROUP BY sr.SalesID, srj.ProductID, ISNULL(srj.Barcode, N'')
) ReturnedData ON ReturnedData.SalesID = ip.InvoiceID
              AND ReturnedData.ProductID = ip.ProductID
              AND ReturnedData.Barcode = ISNULL(ip.Barcode, N'')
WHERE ip.InvoiceID=@InvoiceID", connection)
                ' The parameter is used twice in the query, in the returns subquery and the outer
                ' filter.
                detailCommand.Parameters.AddWithValue("@InvoiceID", invoiceId)

                Using detailReader = detailCommand.ExecuteReader()
                    While detailReader.Read()
                        ' Quantities are cast to DECIMAL(18,4) in SQL, so Convert.ToDecimal here
                        ' keeps four decimal places.
                        Dim qty = Convert.ToDecimal(detailReader("Qty"))
                        Dim returnedQty = Convert.ToDecimal(detailReader("ReturnedQty"))
                        ' NetQty is computed here, not in SQL: a line of 5 with two returns of 1
                        ' each gives ReturnedQty 2 and NetQty 3; an over-return gives a negative
                        ' NetQty unchanged.
                        payload.Details.Add(New SalesRepDetailPayload With {
                            .LineNo = Convert.ToInt32(detailReader("LineNo")),
                            .ProductID = Convert.ToInt32(detailReader("ProductID")),
                            .ProductCode = detailReader("ProductCode").ToString().Trim(),
                            .ProductName = detailReader("ProductName").ToString().Trim(),
                            .Barcode = detailReader("Barcode").ToString().Trim(),
                            .Qty = qty,
                            .ReturnedQty = returnedQty,
                            .NetQty = qty - returnedQty,
                            .CostPrice = Convert.ToDecimal(detailReader("CostPrice")),
                            .SellingPrice = Convert.ToDecimal(detailReader("SellingPrice")),
                            .Amount = Convert.ToDecimal(detailReader("Amount")),
                            .DiscountPer = Convert.ToDecimal(detailReader("DiscountPer")),
                            .DiscountAmount = Convert.ToDecimal(detailReader("DiscountAmount")),
                            .VatPer = Convert.ToDecimal(detailReader("VatPer")),
                            .VatAmount = Convert.ToDecimal(detailReader("VatAmount")),
                            .LineTotal = Convert.ToDecimal(detailReader("LineTotal")),
                            .UnitLevel = Convert.ToInt32(detailReader("UnitLevel"))
                        })
                    End While
                End Using
            End Using
        End Using

        Return payload
    End Function

    ''' <summary>
    ''' Reads one purchase document and its lines into a payload, returning Nothing when the
    ''' document is missing, deleted or suspended; QueuePurchaseRepSync turns that Nothing into a
    ''' delete payload.
    ''' </summary>
    Private Function LoadPurchaseRepPayload(connectionString As String, stockId As Integer) As PurchaseRepPayload
        Dim payload As PurchaseRepPayload = Nothing

        Using connection As New SqlConnection(connectionString)
            connection.Open()

            ' استعلام موحّد: يحمّل حمولة قابلة للمزامنة فقط من فواتير الشراء المعتمدة (ليست محذوفة ولا معلّقة)
            Using headerCommand As New SqlCommand("
SELECT TOP 1
    s.ST_ID,
    RTRIM(ISNULL(s.InvoiceNo, N'')) AS InvoiceNo,
    ISNULL(s.[Date], GETDATE()) AS PurchaseDate,
    ISNULL(s.SupplierID, 0) AS SupplierDbID,
    RTRIM(ISNULL(sp.SupplierID, N'')) AS SupplierCode,
    RTRIM(ISNULL(sp.Name, N'')) AS SupplierName,
    RTRIM(ISNULL(s.PurchaseType, N'')) AS PurchaseType,
    ISNULL(s.ShiftID, 0) AS ShiftID,
    ISNULL(s.StoreID, 0) AS StoreID,
    RTRIM(ISNULL(s.StoreName, N'')) AS StoreName,
    ISNULL(s.ItemsCount, 0) AS ItemsCount,
    ISNULL(s.SubTotal, 0) AS SubTotal,
    ISNULL(s.DiscountPer, 0) AS DiscountPer,
    ISNULL(s.Discount, 0) AS DiscountAmount,
    ISNULL(s.PreviousDue, 0) AS PreviousDue,
    ISNULL(s.FreightCharges, 0) AS FreightCharges,
    ISNULL(s.OtherCharges, 0) AS OtherCharges,
    ISNULL(s.VATPer, 0) AS VatPer,
    ISNULL(s.VATAmt, 0) AS VatAmount,
    ISNULL(s.GrandTotal, 0) AS GrandTotal,
    ISNULL(s.TotalPayment, 0) AS TotalPayment,
    ISNULL(s.PaymentDue, 0) AS PaymentDue,
    ISNULL(s.EmployeeID, 0) AS EmployeeID,
    RTRIM(ISNULL(s.EmployeeSerial, N'')) AS EmployeeSerial,
    RTRIM(ISNULL(s.Remarks, N'')) AS Remarks
FROM dbo.Stock s
LEFT OUTER JOIN dbo.Supplier sp ON sp.ID = s.SupplierID
WHERE s.ST_ID=@StockID
  AND ISNULL(s.IsDeleted,0)=0
  AND ISNULL(s.IsSuspended,0)=0", connection)
                ' Both the header and the product query filter on this stock ID.
                headerCommand.Parameters.AddWithValue("@StockID", stockId)

                Using reader = headerCommand.ExecuteReader()
                    ' All values are ISNULL-defaulted in SQL, so every Convert call sees a value.
                    If reader.Read() Then
                        payload = New PurchaseRepPayload With {
                            .StockID = Convert.ToInt32(reader("ST_ID")),
                            .InvoiceNo = reader("InvoiceNo").ToString().Trim(),
                            .PurchaseDate = Convert.ToDateTime(reader("PurchaseDate")),
                            .SupplierDbID = Convert.ToInt32(reader("SupplierDbID")),
                            .SupplierCode = reader("SupplierCode").ToString().Trim(),
                            .SupplierName = reader("SupplierName").ToString().Trim(),
                            .PurchaseType = reader("PurchaseType").ToString().Trim(),
                            .ShiftID = Convert.ToInt32(reader("ShiftID")),
                            .StoreID = Convert.ToInt32(reader("StoreID")),
                            .StoreName = reader("StoreName").ToString().Trim(),
                            .ItemsCount = Convert.ToInt32(reader("ItemsCount")),
                            .SubTotal = Convert.ToDecimal(reader("SubTotal")),
                            .DiscountPer = Convert.ToDecimal(reader("DiscountPer")),
                            .DiscountAmount = Convert.ToDecimal(reader("DiscountAmount")),
                            .PreviousDue = Convert.ToDecimal(reader("PreviousDue")),
                            .FreightCharges = Convert.ToDecimal(reader("FreightCharges")),
                            .OtherCharges = Convert.ToDecimal(reader("OtherCharges")),
                            .VatPer = Convert.ToDecimal(reader("VatPer")),
                            .VatAmount = Convert.ToDecimal(reader("VatAmount")),
                            .GrandTotal = Convert.ToDecimal(reader("GrandTotal")),
                            .TotalPayment = Convert.ToDecimal(reader("TotalPayment")),
                            .PaymentDue = Convert.ToDecimal(reader("PaymentDue")),
                            .EmployeeID = Convert.ToInt32(reader("EmployeeID")),
                            .EmployeeSerial = reader("EmployeeSerial").ToString().Trim(),
                            .Remarks = reader("Remarks").ToString().Trim()
                        }
                    End If
                End Using
            End Using

            ' The detail query runs only when the header passed the deleted and suspended filters.
            If payload Is Nothing Then Return Nothing

            ' Line numbering follows the same product, barcode and descending total ordering as
            ' the sales details, keeping LineNo stable between loads.
            Using productCommand As New SqlCommand("
SELECT
    ROW_NUMBER() OVER (ORDER BY ISNULL(sp.ProductID,0), ISNULL(RTRIM(sp.Barcode),N''), ISNULL(sp.TotalAmount,0) DESC) AS [LineNo],
    ISNULL(sp.ProductID,0) AS ProductID,
    RTRIM(ISNULL(p.ProductCode,N'')) AS ProductCode,
    RTRIM(ISNULL(p.ProductName,N'')) AS ProductName,
    RTRIM(ISNULL(sp.Barcode,N'')) AS Barcode,
    CAST(ISNULL(sp.Qty,0) AS DECIMAL(18,4)) AS Qty,
    CAST(ISNULL(sp.Price,0) AS DECIMAL(18,4)) AS Price,
    CAST(ISNULL(sp.SellingPrice,0) AS DECIMAL(18,4)) AS SellingPrice,
    CAST(ISNULL(sp.TotalAmount,0) AS DECIMAL(18,4)) AS LineTotal
FROM dbo.Stock_Product sp
LEFT OUTER JOIN dbo.Product p ON p.PID = sp.ProductID
WHERE sp.StockID=@StockID", connection)
                productCommand.Parameters.AddWithValue("@StockID", stockId)

                Using productReader = productCommand.ExecuteReader()
                    While productReader.Read()
                        ' Each row becomes one detail line; an empty result leaves Details empty.
                        payload.Details.Add(New PurchaseRepDetailPayload With {
                            .LineNo = Convert.ToInt32(productReader("LineNo")),
                            .ProductID = Convert.ToInt32(productReader("ProductID")),
                            .ProductCode = productReader("ProductCode").ToString().Trim(),
                            .ProductName = productReader("ProductName").ToString().Trim(),
                            .Barcode = productReader("Barcode").ToString().Trim(),
                            .Qty = Convert.ToDecimal(productReader("Qty")),
                            .Price = Convert.ToDecimal(productReader("Price")),
                            .SellingPrice = Convert.ToDecimal(productReader("SellingPrice")),
                            .LineTotal = Convert.ToDecimal(productReader("LineTotal"))
                        })
                    End While
                End Using
            End Using
        End Using

        Return payload
    End Function

    ''' <summary>
    ''' Builds the shift payload from the stored summary kept by PosShiftHelper instead of querying
    ''' shift tables directly, so the replica carries the same totals as that summary.
    ''' </summary>
    Private Function LoadPosShiftRepPayload(connectionString As String, shiftId As Integer) As PosShiftRepPayload
        Dim summary = PosShiftHelper.GetStoredPosShiftSummary(connectionString, shiftId)
        ' Returns Nothing when no summary exists or its ShiftID is not positive; the caller then
        ' queues nothing.
        If summary Is Nothing OrElse summary.ShiftID <= 0 Then Return Nothing

        ' Nullable store, cash point and destination account IDs become 0, which
        ' FillPosShiftRepHeaderParameters later stores as NULL. Status is 1 and "Closed" when
        ' ClosedAt has a value, otherwise 0 and "Open".
        Dim payload As New PosShiftRepPayload With {
            .ShiftID = summary.ShiftID,
            .TerminalName = summary.TerminalName,
            .StoreID = If(summary.StoreID.HasValue, summary.StoreID.Value, 0),
            .StoreName = summary.StoreName,
            .CashPointID = If(summary.CashPointID.HasValue, summary.CashPointID.Value, 0),
            .CashPointName = summary.CashPointName,
            .OpenedByUserID = summary.OpenedByUserID,
            .OpenedByUserName = summary.OpenedByUserName,
            .ClosedByUserID = summary.ClosedByUserID,
            .ClosedByUserName = summary.ClosedByUserName,
            .RecipientUserID = summary.RecipientUserID,
            .RecipientUserName = summary.RecipientUserName,
            .OpenedAt = summary.OpenedAt,
            .ClosedAt = summary.ClosedAt,
            .OpeningBalance = summary.OpeningBalance,
            .CashSales = summary.CashSales,
            .HomeDeliveryCashSales = summary.HomeDeliveryCashSales,
            .CardSales = summary.CardSales,
            .InstaPaySales = summary.InstaPaySales,
            .WalletSales = summary.WalletSales,
            .CreditSales = summary.CreditSales,
            .ContractSales = summary.ContractSales,
            .SalesReturns = summary.SalesReturns,
            .CashPurchases = summary.CashPurchases,
            .PurchaseReturns = summary.PurchaseReturns,
            .CustomerReceipts = summary.CustomerReceipts,
            .SupplierPayments = summary.SupplierPayments,
            .ExpenseVouchers = summary.ExpenseVouchers,
            .DiscountNotices = summary.DiscountNotices,
            .DirectCashIn = summary.DirectCashIn,
            .DirectCashOut = summary.DirectCashOut,
            .DrawerFeedAmount = summary.DrawerFeedAmount,
            .ExpectedCash = summary.ExpectedCash,
            .ActualCash = summary.ActualCash,
            .TransferAmount = summary.TransferAmount,
            .DestinationAccountID = If(summary.DestinationAccountID.HasValue, summary.DestinationAccountID.Value, 0),
            .DestinationAccountName = summary.DestinationAccountName,
            .TotalShiftAmount = summary.TotalShiftAmount,
            .RemainingAmount = summary.RemainingAmount,
            .DifferenceAmount = summary.DifferenceAmount,
            .Notes = summary.Notes,
            .StatusValue = If(summary.ClosedAt.HasValue, 1, 0),
            .StatusName = If(summary.ClosedAt.HasValue, "Closed", "Open")
        }

        ' The breakdown is derived from the summary object itself, so it matches the totals copied
        ' above.
        Dim breakdownTable = PosShiftHelper.GetPosShiftBreakdownRows(summary)
        ' Line numbers start at 1 and follow the table's row order, since the table supplies no
        ' number of its own.
        Dim lineNo = 1
        For Each breakdownRow As DataRow In breakdownTable.Rows
            ' A DBNull cell is not Nothing, so If keeps it, but its ToString is empty; that empty
            ' text is stored as NULL later.
            payload.Breakdown.Add(New PosShiftBreakdownPayload With {
                .LineNo = lineNo,
                .MovementName = If(breakdownRow("Movement"), "").ToString().Trim(),
                .AmountText = If(breakdownRow("Amount"), "").ToString().Trim()
            })
            lineNo += 1
        Next

        Return payload
    End Function

    ''' <summary>
    ''' Updates the existing replica header for this source warehouse and invoice, or inserts one,
    ''' and returns the RepSalesID either way. The caller then uses that ID for the stamp and the
    ''' detail rows.
    ''' </summary>
    Private Function UpsertSalesRepHeader(connection As SqlConnection, transaction As SqlTransaction, payload As SalesRepPayload, payloadJson As String) As Integer
        ' 0 means no row yet; the unique index on SourceWarehouseID and SourceDocumentID allows at
        ' most one match.
        Dim existingRepId = GetExistingRepHeaderId(connection, transaction, "dbo.RepSalesHeader", "RepSalesID", payload.SourceWarehouseID, payload.InvoiceID)

        ' The update leaves SourceWarehouseID, SourceDocumentID and CreatedAt as they are and
        ' refreshes every other column and UpdatedAt.
        If existingRepId > 0 Then
            Using updateCommand As New SqlCommand("
UPDATE dbo.RepSalesHeader
SET SourceWarehouseName=@SourceWarehouseName,
    SourceServerAddress=@SourceServerAddress,
    InvoiceNo=@InvoiceNo,
    InvoiceDate=@InvoiceDate,
    CustomerDbID=@CustomerDbID,
    CustomerCode=@CustomerCode,
    CustomerName=@CustomerName,
    PaymentMethodCode=@PaymentMethodCode,
    PaymentMethodName=@PaymentMethodName,
    ShiftID=@ShiftID,
    StoreID=@StoreID,
    StoreName=@StoreName,
    ItemsCount=@ItemsCount,
    ItemsTotal=@ItemsTotal,
    InvoiceDiscountPer=@InvoiceDiscountPer,
    InvoiceDiscountAmount=@InvoiceDiscountAmount,
    ExtraCharges=@ExtraCharges,
    GrandTotal=@GrandTotal,
    TotalPaid=@TotalPaid,
    Balance=@Balance,
    FinanceAccountID=@FinanceAccountID,
    FinanceAccountName=@FinanceAccountName,
    EmployeeID=@EmployeeID,
    EmployeeSerial=@EmployeeSerial,
    InvoiceStatus=@InvoiceStatus,
    SalesReturnStatus=@SalesReturnStatus,
    SalesReturnStatusName=@SalesReturnStatusName,
    RawPayload=@RawPayload,
    UpdatedAt=GETDATE()
WHERE RepSalesID=@RepSalesID", connection, transaction)
                ' Passing the existing ID adds the @RepSalesID parameter that the WHERE clause
                ' needs.
                FillSalesRepHeaderParameters(updateCommand, payload, payloadJson, existingRepId)
                updateCommand.ExecuteNonQuery()
            End Using

            Return existingRepId
        End If

        ' The insert returns the new identity through SCOPE_IDENTITY in the same batch, cast to
        ' INT.
        Using insertHeaderCommand As New SqlCommand("
INSERT INTO dbo.RepSalesHeader
    (SourceWarehouseID, SourceWarehouseName, SourceServerAddress, SourceDocumentID, InvoiceNo, InvoiceDate, CustomerDbID, CustomerCode, CustomerName, PaymentMethodCode, PaymentMethodName, ShiftID, StoreID, StoreName, ItemsCount, ItemsTotal, InvoiceDiscountPer, InvoiceDiscountAmount, ExtraCharges, GrandTotal, TotalPaid, Balance, FinanceAccountID, FinanceAccountName, EmployeeID, EmployeeSerial, InvoiceStatus, SalesReturnStatus, SalesReturnStatusName, RawPayload, CreatedAt, UpdatedAt)
VALUES
    (@SourceWarehouseID, @SourceWarehouseName, @SourceServerAddress, @SourceDocumentID, @InvoiceNo, @InvoiceDate, @CustomerDbID, @CustomerCode, @CustomerName, @PaymentMethodCode, @PaymentMethodName, @ShiftID, @StoreID, @StoreName, @ItemsCount, @ItemsTotal, @InvoiceDiscountPer, @InvoiceDiscountAmount, @ExtraCharges, @GrandTotal, @TotalPaid, @Balance, @FinanceAccountID, @FinanceAccountName, @EmployeeID, @EmployeeSerial, @InvoiceStatus, @SalesReturnStatus, @SalesReturnStatusName, @RawPayload, GETDATE(), GETDATE());
SELECT CAST(SCOPE_IDENTITY() AS INT);", connection, transaction)
            ' Passing 0 leaves out @RepSalesID, which the insert statement does not reference.
            FillSalesRepHeaderParameters(insertHeaderCommand, payload, payloadJson, 0)
            Return Convert.ToInt32(insertHeaderCommand.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Purchase version of the header upsert; it does not touch IsDeleted, which the caller
    ''' restores in a separate statement.
    ''' </summary>
    Private Function UpsertPurchaseRepHeader(connection As SqlConnection, transaction As SqlTransaction, payload As PurchaseRepPayload, payloadJson As String) As Integer
        Dim existingRepId = GetExistingRepHeaderId(connection, transaction, "dbo.RepPurchaseHeader", "RepPurchaseID", payload.SourceWarehouseID, payload.StockID)

        If existingRepId > 0 Then
            Using updateCommand As New SqlCommand("
UPDATE dbo.RepPurchaseHeader
SET SourceWarehouseName=@SourceWarehouseName,
    SourceServerAddress=@SourceServerAddress,
    InvoiceNo=@InvoiceNo,
    PurchaseDate=@PurchaseDate,
    SupplierDbID=@SupplierDbID,
    SupplierCode=@SupplierCode,
    SupplierName=@SupplierName,
    PurchaseType=@PurchaseType,
    ShiftID=@ShiftID,
    StoreID=@StoreID,
    StoreName=@StoreName,
    ItemsCount=@ItemsCount,
    SubTotal=@SubTotal,
    DiscountPer=@DiscountPer,
    DiscountAmount=@DiscountAmount,
    PreviousDue=@PreviousDue,
    FreightCharges=@FreightCharges,
    OtherCharges=@OtherCharges,
    VatPer=@VatPer,
    VatAmount=@VatAmount,
    GrandTotal=@GrandTotal,
    TotalPayment=@TotalPayment,
    PaymentDue=@PaymentDue,
    EmployeeID=@EmployeeID,
    EmployeeSerial=@EmployeeSerial,
    Remarks=@Remarks,
    RawPayload=@RawPayload,
    UpdatedAt=GETDATE()
WHERE RepPurchaseID=@RepPurchaseID", connection, transaction)
                FillPurchaseRepHeaderParameters(updateCommand, payload, payloadJson, existingRepId)
                updateCommand.ExecuteNonQuery()
            End Using

            Return existingRepId
        End If

        Using insertHeaderCommand As New SqlCommand("
INSERT INTO dbo.RepPurchaseHeader
    (SourceWarehouseID, SourceWarehouseName, SourceServerAddress, SourceDocumentID, InvoiceNo, PurchaseDate, SupplierDbID, SupplierCode, SupplierName, PurchaseType, ShiftID, StoreID, StoreName, ItemsCount, SubTotal, DiscountPer, DiscountAmount, PreviousDue, FreightCharges, OtherCharges, VatPer, VatAmount, GrandTotal, TotalPayment, PaymentDue, EmployeeID, EmployeeSerial, Remarks, RawPayload, CreatedAt, UpdatedAt)
VALUES
    (@SourceWarehouseID, @SourceWarehouseName, @SourceServerAddress, @SourceDocumentID, @InvoiceNo, @PurchaseDate, @SupplierDbID, @SupplierCode, @SupplierName, @PurchaseType, @ShiftID, @StoreID, @StoreName, @ItemsCount, @SubTotal, @DiscountPer, @DiscountAmount, @PreviousDue, @FreightCharges, @OtherCharges, @VatPer, @VatAmount, @GrandTotal, @TotalPayment, @PaymentDue, @EmployeeID, @EmployeeSerial, @Remarks, @RawPayload, GETDATE(), GETDATE());
SELECT CAST(SCOPE_IDENTITY() AS INT);", connection, transaction)
            FillPurchaseRepHeaderParameters(insertHeaderCommand, payload, payloadJson, 0)
            Return Convert.ToInt32(insertHeaderCommand.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Shift version of the header upsert, keyed on source warehouse and ShiftID, returning
    ''' RepPosShiftID.
    ''' </summary>
    Private Function UpsertPosShiftRepHeader(connection As SqlConnection, transaction As SqlTransaction, payload As PosShiftRepPayload, payloadJson As String) As Integer
        Dim existingRepId = GetExistingRepHeaderId(connection, transaction, "dbo.RepPosShiftHeader", "RepPosShiftID", payload.SourceWarehouseID, payload.ShiftID)

        If existingRepId > 0 Then
            Using updateCommand As New SqlCommand("
UPDATE dbo.RepPosShiftHeader
SET SourceWarehouseName=@SourceWarehouseName,
    SourceServerAddress=@SourceServerAddress,
    TerminalName=@TerminalName,
    StoreID=@StoreID,
    StoreName=@StoreName,
    CashPointID=@CashPointID,
    CashPointName=@CashPointName,
    OpenedByUserID=@OpenedByUserID,
    OpenedByUserName=@OpenedByUserName,
    ClosedByUserID=@ClosedByUserID,
    ClosedByUserName=@ClosedByUserName,
    RecipientUserID=@RecipientUserID,
    RecipientUserName=@RecipientUserName,
    OpenedAt=@OpenedAt,
    ClosedAt=@ClosedAt,
    OpeningBalance=@OpeningBalance,
    CashSales=@CashSales,
    HomeDeliveryCashSales=@HomeDeliveryCashSales,
    CardSales=@CardSales,
    InstaPaySales=@InstaPaySales,
    WalletSales=@WalletSales,
    CreditSales=@CreditSales,
    ContractSales=@ContractSales,
    SalesReturns=@SalesReturns,
    CashPurchases=@CashPurchases,
    PurchaseReturns=@PurchaseReturns,
    CustomerReceipts=@CustomerReceipts,
    SupplierPayments=@SupplierPayments,
    ExpenseVouchers=@ExpenseVouchers,
    DiscountNotices=@DiscountNotices,
    DirectCashIn=@DirectCashIn,
    DirectCashOut=@DirectCashOut,
    DrawerFeedAmount=@DrawerFeedAmount,
    ExpectedCash=@ExpectedCash,
    ActualCash=@ActualCash,
    TransferAmount=@TransferAmount,
    DestinationAccountID=@DestinationAccountID,
    DestinationAccountName=@DestinationAccountName,
    TotalShiftAmount=@TotalShiftAmount,
    RemainingAmount=@RemainingAmount,
    DifferenceAmount=@DifferenceAmount,
    Notes=@Notes,
    StatusValue=@StatusValue,
    StatusName=@StatusName,
    RawPayload=@RawPayload,
    UpdatedAt=GETDATE()
WHERE RepPosShiftID=@RepPosShiftID", connection, transaction)
                FillPosShiftRepHeaderParameters(updateCommand, payload, payloadJson, existingRepId)
                updateCommand.ExecuteNonQuery()
            End Using

            Return existingRepId
        End If

        Using insertHeaderCommand As New SqlCommand("
INSERT INTO dbo.RepPosShiftHeader
    (SourceWarehouseID, SourceWarehouseName, SourceServerAddress, SourceDocumentID, TerminalName, StoreID, StoreName, CashPointID, CashPointName, OpenedByUserID, OpenedByUserName, ClosedByUserID, ClosedByUserName, RecipientUserID, RecipientUserName, OpenedAt, ClosedAt, OpeningBalance, CashSales, HomeDeliveryCashSales, CardSales, InstaPaySales, WalletSales, CreditSales, ContractSales, SalesReturns, CashPurchases, PurchaseReturns, CustomerReceipts, SupplierPayments, ExpenseVouchers, DiscountNotices, DirectCashIn, DirectCashOut, DrawerFeedAmount, ExpectedCash, ActualCash, TransferAmount, DestinationAccountID, DestinationAccountName, TotalShiftAmount, RemainingAmount, DifferenceAmount, Notes, StatusValue, StatusName, RawPayload, CreatedAt, UpdatedAt)
VALUES
    (@SourceWarehouseID, @SourceWarehouseName, @SourceServerAddress, @SourceDocumentID, @TerminalName, @StoreID, @StoreName, @CashPointID, @CashPointName, @OpenedByUserID, @OpenedByUserName, @ClosedByUserID, @ClosedByUserName, @RecipientUserID, @RecipientUserName, @OpenedAt, @ClosedAt, @OpeningBalance, @CashSales, @HomeDeliveryCashSales, @CardSales, @InstaPaySales, @WalletSales, @CreditSales, @ContractSales, @SalesReturns, @CashPurchases, @PurchaseReturns, @CustomerReceipts, @SupplierPayments, @ExpenseVouchers, @DiscountNotices, @DirectCashIn, @DirectCashOut, @DrawerFeedAmount, @ExpectedCash, @ActualCash, @TransferAmount, @DestinationAccountID, @DestinationAccountName, @TotalShiftAmount, @RemainingAmount, @DifferenceAmount, @Notes, @StatusValue, @StatusName, @RawPayload, GETDATE(), GETDATE());
SELECT CAST(SCOPE_IDENTITY() AS INT);", connection, transaction)
            FillPosShiftRepHeaderParameters(insertHeaderCommand, payload, payloadJson, 0)
            Return Convert.ToInt32(insertHeaderCommand.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Binds every header parameter shared by the sales insert and update. IDs of 0 or less become
    ''' NULL, text is trimmed and cut to its column width, and empty text becomes NULL.
    ''' </summary>
    Private Sub FillSalesRepHeaderParameters(cmd As SqlCommand, payload As SalesRepPayload, payloadJson As String, repId As Integer)
        ' The key parameter is added only for updates; the insert statement has no @RepSalesID.
        If repId > 0 Then cmd.Parameters.AddWithValue("@RepSalesID", repId)
        cmd.Parameters.AddWithValue("@SourceWarehouseID", payload.SourceWarehouseID)
        cmd.Parameters.AddWithValue("@SourceWarehouseName", DbNullableTextOperational(payload.SourceWarehouseName, 100))
        cmd.Parameters.AddWithValue("@SourceServerAddress", DbNullableTextOperational(payload.SourceServerAddress, 150))
        cmd.Parameters.AddWithValue("@SourceDocumentID", payload.InvoiceID)
        cmd.Parameters.AddWithValue("@InvoiceNo", DbNullableTextOperational(payload.InvoiceNo, 100))
        cmd.Parameters.AddWithValue("@InvoiceDate", payload.InvoiceDate)
        ' Without a customer the source reports 0, which is stored as NULL rather than as a
        ' customer ID of 0.
        cmd.Parameters.AddWithValue("@CustomerDbID", If(payload.CustomerDbID > 0, CType(payload.CustomerDbID, Object), DBNull.Value))
        cmd.Parameters.AddWithValue("@CustomerCode", DbNullableTextOperational(payload.CustomerCode, 50))
        cmd.Parameters.AddWithValue("@CustomerName", DbNullableTextOperational(payload.CustomerName, 200))
        cmd.Parameters.AddWithValue("@PaymentMethodCode", payload.PaymentMethodCode)
        cmd.Parameters.AddWithValue("@PaymentMethodName", DbNullableTextOperational(payload.PaymentMethodName, 100))
        cmd.Parameters.AddWithValue("@ShiftID", If(payload.ShiftID > 0, CType(payload.ShiftID, Object), DBNull.Value))
        cmd.Parameters.AddWithValue("@StoreID", If(payload.StoreID > 0, CType(payload.StoreID, Object), DBNull.Value))
        cmd.Parameters.AddWithValue("@StoreName", DbNullableTextOperational(payload.StoreName, 100))
        cmd.Parameters.AddWithValue("@ItemsCount", payload.ItemsCount)
        cmd.Parameters.AddWithValue("@ItemsTotal", payload.ItemsTotal)
        cmd.Parameters.AddWithValue("@InvoiceDiscountPer", payload.InvoiceDiscountPer)
        cmd.Parameters.AddWithValue("@InvoiceDiscountAmount", payload.InvoiceDiscountAmount)
        cmd.Parameters.AddWithValue("@ExtraCharges", payload.ExtraCharges)
        cmd.Parameters.AddWithValue("@GrandTotal", payload.GrandTotal)
        cmd.Parameters.AddWithValue("@TotalPaid", payload.TotalPaid)
        cmd.Parameters.AddWithValue("@Balance", payload.Balance)
        cmd.Parameters.AddWithValue("@FinanceAccountID", If(payload.FinanceAccountID > 0, CType(payload.FinanceAccountID, Object), DBNull.Value))
        cmd.Parameters.AddWithValue("@FinanceAccountName", DbNullableTextOperational(payload.FinanceAccountName, 150))
        cmd.Parameters.AddWithValue("@EmployeeID", If(payload.EmployeeID > 0, CType(payload.EmployeeID, Object), DBNull.Value))
        cmd.Parameters.AddWithValue("@EmployeeSerial", DbNullableTextOperational(payload.EmployeeSerial, 100))
        cmd.Parameters.AddWithValue("@InvoiceStatus", payload.InvoiceStatus)
        cmd.Parameters.AddWithValue("@SalesReturnStatus", payload.SalesReturnStatus)
        cmd.Parameters.AddWithValue("@SalesReturnStatusName", DbNullableTextOperational(payload.SalesReturnStatusName, 50))
        ' RawPayload has no length limit (-1); an empty or Nothing payloadJson is stored as NULL.
        cmd.Parameters.AddWithValue("@RawPayload", DbNullableTextOperational(payloadJson, -1))
    End Sub

    ''' <summary>
    ''' Binds the purchase header parameters with the same rules as the sales version; Remarks is
    ''' cut to 1000 characters to match its column.
    ''' </summary>
    Private Sub FillPurchaseRepHeaderParameters(cmd As SqlCommand, payload As PurchaseRepPayload, payloadJson As String, repId As Integer)
        If repId > 0 Then cmd.Parameters.AddWithValue("@RepPurchaseID", repId)
        cmd.Parameters.AddWithValue("@SourceWarehouseID", payload.SourceWarehouseID)
        cmd.Parameters.AddWithValue("@SourceWarehouseName", DbNullableTextOperational(payload.SourceWarehouseName, 100))
        cmd.Parameters.AddWithValue("@SourceServerAddress", DbNullableTextOperational(payload.SourceServerAddress, 150))
        cmd.Parameters.AddWithValue("@SourceDocumentID", payload.StockID)
        cmd.Parameters.AddWithValue("@InvoiceNo", DbNullableTextOperational(payload.InvoiceNo, 100))
        cmd.Parameters.AddWithValue("@PurchaseDate", payload.PurchaseDate)
        cmd.Parameters.AddWithValue("@SupplierDbID", If(payload.SupplierDbID > 0, CType(payload.SupplierDbID, Object), DBNull.Value))
        cmd.Parameters.AddWithValue("@SupplierCode", DbNullableTextOperational(payload.SupplierCode, 50))
        cmd.Parameters.AddWithValue("@SupplierName", DbNullableTextOperational(payload.SupplierName, 200))
        cmd.Parameters.AddWithValue("@PurchaseType", DbNullableTextOperational(payload.PurchaseType, 50))
        cmd.Parameters.AddWithValue("@ShiftID", If(payload.ShiftID > 0, CType(payload.ShiftID, Object), DBNull.Value))
        cmd.Parameters.AddWithValue("@StoreID", If(payload.StoreID > 0, CType(payload.StoreID, Object), DBNull.Value))
        cmd.Parameters.AddWithValue("@StoreName", DbNullableTextOperational(payload.StoreName, 100))
        cmd.Parameters.AddWithValue("@ItemsCount", payload.ItemsCount)
        cmd.Parameters.AddWithValue("@SubTotal", payload.SubTotal)
        cmd.Parameters.AddWithValue("@DiscountPer", payload.DiscountPer)
        cmd.Parameters.AddWithValue("@DiscountAmount", payload.DiscountAmount)
        cmd.Parameters.AddWithValue("@PreviousDue", payload.PreviousDue)
        cmd.Parameters.AddWithValue("@FreightCharges", payload.FreightCharges)
        cmd.Parameters.AddWithValue("@OtherCharges", payload.OtherCharges)
        cmd.Parameters.AddWithValue("@VatPer", payload.VatPer)
        cmd.Parameters.AddWithValue("@VatAmount", payload.VatAmount)
        cmd.Parameters.AddWithValue("@GrandTotal", payload.GrandTotal)
        cmd.Parameters.AddWithValue("@TotalPayment", payload.TotalPayment)
        cmd.Parameters.AddWithValue("@PaymentDue", payload.PaymentDue)
        cmd.Parameters.AddWithValue("@EmployeeID", If(payload.EmployeeID > 0, CType(payload.EmployeeID, Object), DBNull.Value))
        cmd.Parameters.AddWithValue("@EmployeeSerial", DbNullableTextOperational(payload.EmployeeSerial, 100))
        ' Remarks longer than 1000 characters are truncated to fit NVARCHAR(1000).
        cmd.Parameters.AddWithValue("@Remarks", DbNullableTextOperational(payload.Remarks, 1000))
        cmd.Parameters.AddWithValue("@RawPayload", DbNullableTextOperational(payloadJson, -1))
    End Sub

    ''' <summary>
    ''' Binds the shift header parameters; user identifiers are text columns here, so they go
    ''' through the text normalizer rather than the positive-ID rule.
    ''' </summary>
    Private Sub FillPosShiftRepHeaderParameters(cmd As SqlCommand, payload As PosShiftRepPayload, payloadJson As String, repId As Integer)
        If repId > 0 Then cmd.Parameters.AddWithValue("@RepPosShiftID", repId)
        cmd.Parameters.AddWithValue("@SourceWarehouseID", payload.SourceWarehouseID)
        cmd.Parameters.AddWithValue("@SourceWarehouseName", DbNullableTextOperational(payload.SourceWarehouseName, 100))
        cmd.Parameters.AddWithValue("@SourceServerAddress", DbNullableTextOperational(payload.SourceServerAddress, 150))
        cmd.Parameters.AddWithValue("@SourceDocumentID", payload.ShiftID)
        cmd.Parameters.AddWithValue("@TerminalName", DbNullableTextOperational(payload.TerminalName, 100))
        cmd.Parameters.AddWithValue("@StoreID", If(payload.StoreID > 0, CType(payload.StoreID, Object), DBNull.Value))
        cmd.Parameters.AddWithValue("@StoreName", DbNullableTextOperational(payload.StoreName, 100))
        cmd.Parameters.AddWithValue("@CashPointID", If(payload.CashPointID > 0, CType(payload.CashPointID, Object), DBNull.Value))
        cmd.Parameters.AddWithValue("@CashPointName", DbNullableTextOperational(payload.CashPointName, 150))
        ' User IDs are trimmed and cut to 50 characters, and empty ones become NULL.
        cmd.Parameters.AddWithValue("@OpenedByUserID", DbNullableTextOperational(payload.OpenedByUserID, 50))
        cmd.Parameters.AddWithValue("@OpenedByUserName", DbNullableTextOperational(payload.OpenedByUserName, 100))
        cmd.Parameters.AddWithValue("@ClosedByUserID", DbNullableTextOperational(payload.ClosedByUserID, 50))
        cmd.Parameters.AddWithValue("@ClosedByUserName", DbNullableTextOperational(payload.ClosedByUserName, 100))
        cmd.Parameters.AddWithValue("@RecipientUserID", DbNullableTextOperational(payload.RecipientUserID, 50))
        cmd.Parameters.AddWithValue("@RecipientUserName", DbNullableTextOperational(payload.RecipientUserName, 100))
        cmd.Parameters.AddWithValue("@OpenedAt", payload.OpenedAt)
        ' A shift still open has no ClosedAt, which is stored as NULL.
        cmd.Parameters.AddWithValue("@ClosedAt", If(payload.ClosedAt.HasValue, CType(payload.ClosedAt.Value, Object), DBNull.Value))
        cmd.Parameters.AddWithValue("@OpeningBalance", payload.OpeningBalance)
        cmd.Parameters.AddWithValue("@CashSales", payload.CashSales)
        cmd.Parameters.AddWithValue("@HomeDeliveryCashSales", payload.HomeDeliveryCashSales)
        cmd.Parameters.AddWithValue("@CardSales", payload.CardSales)
        cmd.Parameters.AddWithValue("@InstaPaySales", payload.InstaPaySales)
        cmd.Parameters.AddWithValue("@WalletSales", payload.WalletSales)
        cmd.Parameters.AddWithValue("@CreditSales", payload.CreditSales)
        cmd.Parameters.AddWithValue("@ContractSales", payload.ContractSales)
        cmd.Parameters.AddWithValue("@SalesReturns", payload.SalesReturns)
        cmd.Parameters.AddWithValue("@CashPurchases", payload.CashPurchases)
        cmd.Parameters.AddWithValue("@PurchaseReturns", payload.PurchaseReturns)
        cmd.Parameters.AddWithValue("@CustomerReceipts", payload.CustomerReceipts)
        cmd.Parameters.AddWithValue("@SupplierPayments", payload.SupplierPayments)
        cmd.Parameters.AddWithValue("@ExpenseVouchers", payload.ExpenseVouchers)
        cmd.Parameters.AddWithValue("@DiscountNotices", payload.DiscountNotices)
        cmd.Parameters.AddWithValue("@DirectCashIn", payload.DirectCashIn)
        cmd.Parameters.AddWithValue("@DirectCashOut", payload.DirectCashOut)
        cmd.Parameters.AddWithValue("@DrawerFeedAmount", payload.DrawerFeedAmount)
        cmd.Parameters.AddWithValue("@ExpectedCash", payload.ExpectedCash)
        cmd.Parameters.AddWithValue("@ActualCash", payload.ActualCash)
        cmd.Parameters.AddWithValue("@TransferAmount", payload.TransferAmount)
        cmd.Parameters.AddWithValue("@DestinationAccountID", If(payload.DestinationAccountID > 0, CType(payload.DestinationAccountID, Object), DBNull.Value))
        cmd.Parameters.AddWithValue("@DestinationAccountName", DbNullableTextOperational(payload.DestinationAccountName, 150))
        cmd.Parameters.AddWithValue("@TotalShiftAmount", payload.TotalShiftAmount)
        cmd.Parameters.AddWithValue("@RemainingAmount", payload.RemainingAmount)
        cmd.Parameters.AddWithValue("@DifferenceAmount", payload.DifferenceAmount)
        cmd.Parameters.AddWithValue("@Notes", DbNullableTextOperational(payload.Notes, 1000))
        cmd.Parameters.AddWithValue("@StatusValue", payload.StatusValue)
        cmd.Parameters.AddWithValue("@StatusName", DbNullableTextOperational(payload.StatusName, 50))
        cmd.Parameters.AddWithValue("@RawPayload", DbNullableTextOperational(payloadJson, -1))
    End Sub

    ''' <summary> يرفض حمولة قديمة إذا كانت نسخة أجدد موجودة فعلياً (مقارنة SourceChangedAt المخزّن مباشرة). </summary>
    Private Function IsIncomingRepStale(connection As SqlConnection, transaction As SqlTransaction, tableName As String, sourceWarehouseId As Integer, sourceDocumentId As Integer, incomingChangedAt As DateTime?) As Boolean
        ' Without an incoming change time nothing counts as stale, so such a payload always
        ' overwrites the replica.
        If Not incomingChangedAt.HasValue Then Return False
        ' UPDLOCK with HOLDLOCK keeps the row, or the empty key range, locked until the
        ' transaction ends, so a second apply for the same document waits instead of reading the
        ' same old value.
        Using cmd As New SqlCommand("SELECT TOP 1 SourceChangedAt FROM " & tableName & " WITH (UPDLOCK, HOLDLOCK) WHERE SourceWarehouseID=@SourceWarehouseID AND SourceDocumentID=@SourceDocumentID", connection, transaction)
            cmd.Parameters.AddWithValue("@SourceWarehouseID", sourceWarehouseId)
            cmd.Parameters.AddWithValue("@SourceDocumentID", sourceDocumentId)
            Dim result = cmd.ExecuteScalar()
            ' No replica yet, or one never stamped, accepts the payload.
            If result Is Nothing OrElse result Is DBNull.Value Then Return False
            ' Strictly greater: a stored 10:05 rejects an incoming 10:00, while an incoming 10:05
            ' equal to the stored one is applied again.
            Return Convert.ToDateTime(result) > incomingChangedAt.Value
        End Using
    End Function

    ''' <summary>
    ''' Writes the source change time onto a replica header after its upsert; the table and key
    ''' column are chosen by the caller.
    ''' </summary>
    Private Sub StampRepSourceChangedAt(connection As SqlConnection, transaction As SqlTransaction, tableName As String, keyColumn As String, repId As Integer, changedAt As DateTime?)
        ' A missing ID or change time leaves the stored value as it was.
        If repId <= 0 OrElse Not changedAt.HasValue Then Return
        Using cmd As New SqlCommand("UPDATE " & tableName & " SET SourceChangedAt=@SourceChangedAt WHERE " & keyColumn & "=@ID", connection, transaction)
            cmd.Parameters.AddWithValue("@SourceChangedAt", changedAt.Value)
            cmd.Parameters.AddWithValue("@ID", repId)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Finds the replica header ID for a source warehouse and document, returning 0 when there is
    ''' none.
    ''' </summary>
    Private Function GetExistingRepHeaderId(connection As SqlConnection, transaction As SqlTransaction, tableName As String, keyColumn As String, sourceWarehouseId As Integer, sourceDocumentId As Integer) As Integer
        Using lookupCommand As New SqlCommand("SELECT TOP 1 " & keyColumn & " FROM " & tableName & " WHERE SourceWarehouseID=@SourceWarehouseID AND SourceDocumentID=@SourceDocumentID", connection, transaction)
            lookupCommand.Parameters.AddWithValue("@SourceWarehouseID", sourceWarehouseId)
            lookupCommand.Parameters.AddWithValue("@SourceDocumentID", sourceDocumentId)
            Dim result = lookupCommand.ExecuteScalar()
            ' 0 is the "insert" signal for the upsert functions and "nothing to mark" for the
            ' purchase delete branch.
            If result Is Nothing OrElse result Is DBNull.Value Then Return 0
            Return Convert.ToInt32(result)
        End Using
    End Function

    ''' <summary>
    ''' Decides which warehouse ID and name identify this branch in payloads and entity keys, and
    ''' records the server from the current connection string.
    ''' </summary>
    Private Function BuildCurrentSourceContext(connectionString As String, fallbackStoreId As Integer, fallbackStoreName As String) As BranchOperationalSourceContext
        ' Starts with warehouse 0 and the document's own store name; the steps below replace these
        ' values.
        Dim sourceContext As New BranchOperationalSourceContext With {
            .SourceWarehouseID = 0,
            .SourceWarehouseName = (fallbackStoreName & "").Trim(),
            .SourceServerAddress = GetOperationalConnectionServerAddress(connectionString)
        }

        ' The sync profile takes precedence when it is enabled and names a positive branch
        ' warehouse.
        Dim profile = BranchSyncHelper.GetSyncClientProfile(connectionString)
        If profile IsNot Nothing AndAlso profile.IsSyncEnabled AndAlso profile.BranchWarehouseID > 0 Then
            sourceContext.SourceWarehouseID = profile.BranchWarehouseID
            ' Along this path a blank profile name stays blank; the "MAIN" fallback below applies
            ' only without a profile warehouse.
            sourceContext.SourceWarehouseName = (profile.BranchWarehouseName & "").Trim()
            Return sourceContext
        End If

        ' Without a usable profile the document's store ID is used when positive; otherwise the ID
        ' stays 0.
        If fallbackStoreId > 0 Then
            sourceContext.SourceWarehouseID = fallbackStoreId
        End If

        ' Example: no profile, store 4 with an empty name gives warehouse 4 named "MAIN".
        If sourceContext.SourceWarehouseName = "" Then
            sourceContext.SourceWarehouseName = "MAIN"
        End If

        Return sourceContext
    End Function

    ''' <summary>
    ''' Returns the list of servers to queue for, which holds at most the one resolved master.
    ''' </summary>
    Private Function GetOperationalSyncTargets(connectionString As String) As List(Of ExternalWarehouseSyncTarget)
        Dim targets As New List(Of ExternalWarehouseSyncTarget)()
        ' The current server's normalized name is passed on so the master search can skip rows
        ' that point back at this same server.
        Dim currentServerIdentity = NormalizeOperationalServerIdentity(GetOperationalConnectionServerAddress(connectionString))

        ' Only an external branch database sends to a master; other databases get an empty list.
        If BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString) Then
            Dim masterTarget = ResolveMasterOperationalTarget(connectionString, currentServerIdentity)
            ' A target with a blank address is dropped, leaving the list empty.
            If masterTarget IsNot Nothing AndAlso masterTarget.ServerAddress.Trim() <> "" Then
                targets.Add(masterTarget)
            End If

            Return targets
        End If

        Return targets
    End Function

    ''' <summary>
    ''' Picks the master server to receive this branch's documents from active, replication-enabled
    ''' External warehouses, falling back to the profile's master address when no row qualifies.
    ''' </summary>
    Private Function ResolveMasterOperationalTarget(connectionString As String, currentServerIdentity As String) As ExternalWarehouseSyncTarget
        ' The profile's master address, if any, is the preferred match among the warehouse rows.
        Dim profile = BranchSyncHelper.GetSyncClientProfile(connectionString)
        Dim preferredServerAddress = ""
        If profile IsNot Nothing Then
            preferredServerAddress = (profile.MasterServerAddress & "").Trim()
        End If

        ' Remembers the first usable row, to be returned when no row matches the preferred address
        ' or is of kind Main.
        Dim fallbackTarget As ExternalWarehouseSyncTarget = Nothing

        Using connection As New SqlConnection(connectionString)
            connection.Open()

            ' Rows with kind Main, or no kind at all, sort first, then by WarehouseID; rows with a
            ' blank server address are excluded.
            Using command As New SqlCommand("
SELECT WarehouseID,
       ISNULL(WarehouseName, N'') AS WarehouseName,
       ISNULL(ServerAddress, N'') AS ServerAddress,
       ISNULL(WarehouseKind, @DefaultKind) AS WarehouseKind
FROM dbo.Warehouses
WHERE ISNULL(IsActive,1)=1
  AND ISNULL(IsReplicationEnabled,0)=1
  AND ISNULL(WarehouseScope, @Scope)=@Scope
  AND ISNULL(LTRIM(RTRIM(ServerAddress)), N'') <> N''
ORDER BY CASE WHEN ISNULL(WarehouseKind, @DefaultKind)=@MainKind THEN 0 ELSE 1 END, WarehouseID", connection)
                ' The same literals are passed as parameters, and the scope filter treats a NULL
                ' WarehouseScope as External.
                command.Parameters.AddWithValue("@Scope", "External")
                command.Parameters.AddWithValue("@DefaultKind", "Main")
                command.Parameters.AddWithValue("@MainKind", "Main")

                Using reader = command.ExecuteReader()
                    While reader.Read()
                        Dim serverAddress = reader("ServerAddress").ToString().Trim()
                        ' Blank addresses are also skipped here, after trimming.
                        If serverAddress = "" Then Continue While

                        Dim normalizedServerAddress = NormalizeOperationalServerIdentity(serverAddress)
                        ' A row whose server normalizes to this database's own server is skipped,
                        ' so a branch never targets itself.
                        If normalizedServerAddress = currentServerIdentity Then Continue While

                        Dim target As New ExternalWarehouseSyncTarget With {
                            .WarehouseID = Convert.ToInt32(reader("WarehouseID")),
                            .WarehouseName = reader("WarehouseName").ToString().Trim(),
                            .ServerAddress = serverAddress
                        }

                        ' The first row that survives the skips becomes the fallback.
                        If fallbackTarget Is Nothing Then
                            fallbackTarget = target
                        End If

                        ' The preferred address is compared after normalization, so
                        ' "tcp:name,1433" matches "name".
                        If preferredServerAddress <> "" AndAlso normalizedServerAddress = NormalizeOperationalServerIdentity(preferredServerAddress) Then
                            Return target
                        End If

                        ' Because Main rows sort first, the first non-local Main row is returned
                        ' as soon as it is read, unless it is itself the preferred one.
                        If String.Equals(reader("WarehouseKind").ToString().Trim(), "Main", StringComparison.OrdinalIgnoreCase) Then
                            Return target
                        End If
                    End While
                End Using
            End Using
        End Using

        ' No Main row and no preferred match: the first non-local row is used.
        If fallbackTarget IsNot Nothing Then
            Return fallbackTarget
        End If

        ' With no qualifying rows, a preferred address still yields a synthetic target with ID 0
        ' named "MAIN".
        If preferredServerAddress <> "" Then
            Return New ExternalWarehouseSyncTarget With {
                .WarehouseID = 0,
                .WarehouseName = "MAIN",
                .ServerAddress = preferredServerAddress
            }
        End If

        ' Nothing means no master target, so the queue functions write no outbox rows and return
        ' 0.
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the T-SQL batch that builds the replica tables, their indexes and the added columns.
    ''' </summary>
    Private Function GetBranchOperationalSchemaSql() As String
        ' Each header gets a unique index on SourceWarehouseID and SourceDocumentID, which backs
        ' the one-row-per-document lookup, and each detail table is indexed by header ID and
        ' LineNo. The ALTER statements at the end add columns to databases whose tables already
        ' existed, including SourceChangedAt, IsDeleted and UnitLevel, plus ItemsCount on the
        ' source InvoiceInfo table.
        Return "
IF OBJECT_ID(N'dbo.RepSalesHeader', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.RepSalesHeader
    (
        RepSalesID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        SourceWarehouseID INT NOT NULL CONSTRAINT DF_RepSalesHeader_SourceWarehouseID DEFAULT(0),
        SourceWarehouseName NVARCHAR(100) NULL,
        SourceServerAddress NVARCHAR(150) NULL,
        SourceDocumentID INT NOT NULL,
        InvoiceNo NVARCHAR(100) NULL,
        InvoiceDate DATETIME NULL,
        CustomerDbID INT NULL,
        CustomerCode NVARCHAR(50) NULL,
        CustomerName NVARCHAR(200) NULL,
        PaymentMethodCode INT NULL,
        PaymentMethodName NVARCHAR(100) NULL,
        ShiftID INT NULL,
        StoreID INT NULL,
        StoreName NVARCHAR(100) NULL,
        ItemsCount INT NOT NULL CONSTRAINT DF_RepSalesHeader_ItemsCount DEFAULT(0),
        ItemsTotal DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesHeader_ItemsTotal DEFAULT(0),
        InvoiceDiscountPer DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesHeader_InvoiceDiscountPer DEFAULT(0),
        InvoiceDiscountAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesHeader_InvoiceDiscountAmount DEFAULT(0),
        ExtraCharges DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesHeader_ExtraCharges DEFAULT(0),
        GrandTotal DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesHeader_GrandTotal DEFAULT(0),
        TotalPaid DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesHeader_TotalPaid DEFAULT(0),
        Balance DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesHeader_Balance DEFAULT(0),
        FinanceAccountID INT NULL,
        FinanceAccountName NVARCHAR(150) NULL,
        EmployeeID INT NULL,
        EmployeeSerial NVARCHAR(100) NULL,
        InvoiceStatus INT NOT NULL CONSTRAINT DF_RepSalesHeader_InvoiceStatus DEFAULT(0),
        SalesReturnStatus INT NOT NULL CONSTRAINT DF_RepSalesHeader_SalesReturnStatus DEFAULT(0),
        SalesReturnStatusName NVARCHAR(50) NULL,
        RawPayload NVARCHAR(MAX) NULL,
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_RepSalesHeader_CreatedAt DEFAULT(GETDATE()),
        UpdatedAt DATETIME NOT NULL CONSTRAINT DF_RepSalesHeader_UpdatedAt DEFAULT(GETDATE())
    );
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_RepSalesHeader_SourceDoc' AND object_id = OBJECT_ID(N'dbo.RepSalesHeader'))
BEGIN
    CREATE UNIQUE INDEX UX_RepSalesHeader_SourceDoc ON dbo.RepSalesHeader(SourceWarehouseID, SourceDocumentID);
END;

IF OBJECT_ID(N'dbo.RepSalesDetail', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.RepSalesDetail
    (
        RepSalesDetailID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        RepSalesID INT NOT NULL,
        [LineNo] INT NOT NULL CONSTRAINT DF_RepSalesDetail_LineNo DEFAULT(0),
        ProductID INT NULL,
        ProductCode NVARCHAR(100) NULL,
        ProductName NVARCHAR(200) NULL,
        Barcode NVARCHAR(100) NULL,
        Qty DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesDetail_Qty DEFAULT(0),
        ReturnedQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesDetail_ReturnedQty DEFAULT(0),
        NetQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesDetail_NetQty DEFAULT(0),
        CostPrice DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesDetail_CostPrice DEFAULT(0),
        SellingPrice DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesDetail_SellingPrice DEFAULT(0),
        Amount DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesDetail_Amount DEFAULT(0),
        DiscountPer DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesDetail_DiscountPer DEFAULT(0),
        DiscountAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesDetail_DiscountAmount DEFAULT(0),
        VatPer DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesDetail_VatPer DEFAULT(0),
        VatAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesDetail_VatAmount DEFAULT(0),
        LineTotal DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepSalesDetail_LineTotal DEFAULT(0)
    );
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_RepSalesDetail_RepSalesID' AND object_id = OBJECT_ID(N'dbo.RepSalesDetail'))
BEGIN
    CREATE INDEX IX_RepSalesDetail_RepSalesID ON dbo.RepSalesDetail(RepSalesID, [LineNo]);
END;

IF OBJECT_ID(N'dbo.RepPurchaseHeader', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.RepPurchaseHeader
    (
        RepPurchaseID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        SourceWarehouseID INT NOT NULL CONSTRAINT DF_RepPurchaseHeader_SourceWarehouseID DEFAULT(0),
        SourceWarehouseName NVARCHAR(100) NULL,
        SourceServerAddress NVARCHAR(150) NULL,
        SourceDocumentID INT NOT NULL,
        InvoiceNo NVARCHAR(100) NULL,
        PurchaseDate DATETIME NULL,
        SupplierDbID INT NULL,
        SupplierCode NVARCHAR(50) NULL,
        SupplierName NVARCHAR(200) NULL,
        PurchaseType NVARCHAR(50) NULL,
        ShiftID INT NULL,
        StoreID INT NULL,
        StoreName NVARCHAR(100) NULL,
        ItemsCount INT NOT NULL CONSTRAINT DF_RepPurchaseHeader_ItemsCount DEFAULT(0),
        SubTotal DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPurchaseHeader_SubTotal DEFAULT(0),
        DiscountPer DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPurchaseHeader_DiscountPer DEFAULT(0),
        DiscountAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPurchaseHeader_DiscountAmount DEFAULT(0),
        PreviousDue DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPurchaseHeader_PreviousDue DEFAULT(0),
        FreightCharges DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPurchaseHeader_FreightCharges DEFAULT(0),
        OtherCharges DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPurchaseHeader_OtherCharges DEFAULT(0),
        VatPer DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPurchaseHeader_VatPer DEFAULT(0),
        VatAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPurchaseHeader_VatAmount DEFAULT(0),
        GrandTotal DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPurchaseHeader_GrandTotal DEFAULT(0),
        TotalPayment DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPurchaseHeader_TotalPayment DEFAULT(0),
        PaymentDue DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPurchaseHeader_PaymentDue DEFAULT(0),
        EmployeeID INT NULL,
        EmployeeSerial NVARCHAR(100) NULL,
        Remarks NVARCHAR(1000) NULL,
        RawPayload NVARCHAR(MAX) NULL,
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_RepPurchaseHeader_CreatedAt DEFAULT(GETDATE()),
        UpdatedAt DATETIME NOT NULL CONSTRAINT DF_RepPurchaseHeader_UpdatedAt DEFAULT(GETDATE())
    );
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_RepPurchaseHeader_SourceDoc' AND object_id = OBJECT_ID(N'dbo.RepPurchaseHeader'))
BEGIN
    CREATE UNIQUE INDEX UX_RepPurchaseHeader_SourceDoc ON dbo.RepPurchaseHeader(SourceWarehouseID, SourceDocumentID);
END;

IF OBJECT_ID(N'dbo.RepPurchaseDetail', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.RepPurchaseDetail
    (
        RepPurchaseDetailID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        RepPurchaseID INT NOT NULL,
        [LineNo] INT NOT NULL CONSTRAINT DF_RepPurchaseDetail_LineNo DEFAULT(0),
        ProductID INT NULL,
        ProductCode NVARCHAR(100) NULL,
        ProductName NVARCHAR(200) NULL,
        Barcode NVARCHAR(100) NULL,
        Qty DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPurchaseDetail_Qty DEFAULT(0),
        Price DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPurchaseDetail_Price DEFAULT(0),
        SellingPrice DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPurchaseDetail_SellingPrice DEFAULT(0),
        LineTotal DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPurchaseDetail_LineTotal DEFAULT(0)
    );
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_RepPurchaseDetail_RepPurchaseID' AND object_id = OBJECT_ID(N'dbo.RepPurchaseDetail'))
BEGIN
    CREATE INDEX IX_RepPurchaseDetail_RepPurchaseID ON dbo.RepPurchaseDetail(RepPurchaseID, [LineNo]);
END;

IF OBJECT_ID(N'dbo.RepPosShiftHeader', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.RepPosShiftHeader
    (
        RepPosShiftID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        SourceWarehouseID INT NOT NULL CONSTRAINT DF_RepPosShiftHeader_SourceWarehouseID DEFAULT(0),
        SourceWarehouseName NVARCHAR(100) NULL,
        SourceServerAddress NVARCHAR(150) NULL,
        SourceDocumentID INT NOT NULL,
        TerminalName NVARCHAR(100) NULL,
        StoreID INT NULL,
        StoreName NVARCHAR(100) NULL,
        CashPointID INT NULL,
        CashPointName NVARCHAR(150) NULL,
        OpenedByUserID NVARCHAR(50) NULL,
        OpenedByUserName NVARCHAR(100) NULL,
        ClosedByUserID NVARCHAR(50) NULL,
        ClosedByUserName NVARCHAR(100) NULL,
        RecipientUserID NVARCHAR(50) NULL,
        RecipientUserName NVARCHAR(100) NULL,
        OpenedAt DATETIME NULL,
        ClosedAt DATETIME NULL,
        OpeningBalance DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_OpeningBalance DEFAULT(0),
        CashSales DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_CashSales DEFAULT(0),
        HomeDeliveryCashSales DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_HomeDeliveryCashSales DEFAULT(0),
        CardSales DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_CardSales DEFAULT(0),
        InstaPaySales DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_InstaPaySales DEFAULT(0),
        WalletSales DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_WalletSales DEFAULT(0),
        CreditSales DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_CreditSales DEFAULT(0),
        ContractSales DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_ContractSales DEFAULT(0),
        SalesReturns DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_SalesReturns DEFAULT(0),
        CashPurchases DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_CashPurchases DEFAULT(0),
        PurchaseReturns DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_PurchaseReturns DEFAULT(0),
        CustomerReceipts DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_CustomerReceipts DEFAULT(0),
        SupplierPayments DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_SupplierPayments DEFAULT(0),
        ExpenseVouchers DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_ExpenseVouchers DEFAULT(0),
        DiscountNotices DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_DiscountNotices DEFAULT(0),
        DirectCashIn DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_DirectCashIn DEFAULT(0),
        DirectCashOut DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_DirectCashOut DEFAULT(0),
        DrawerFeedAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_DrawerFeedAmount DEFAULT(0),
        ExpectedCash DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_ExpectedCash DEFAULT(0),
        ActualCash DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_ActualCash DEFAULT(0),
        TransferAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_TransferAmount DEFAULT(0),
        DestinationAccountID INT NULL,
        DestinationAccountName NVARCHAR(150) NULL,
        TotalShiftAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_TotalShiftAmount DEFAULT(0),
        RemainingAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_RemainingAmount DEFAULT(0),
        DifferenceAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepPosShiftHeader_DifferenceAmount DEFAULT(0),
        Notes NVARCHAR(1000) NULL,
        StatusValue INT NOT NULL CONSTRAINT DF_RepPosShiftHeader_StatusValue DEFAULT(0),
        StatusName NVARCHAR(50) NULL,
        RawPayload NVARCHAR(MAX) NULL,
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_RepPosShiftHeader_CreatedAt DEFAULT(GETDATE()),
        UpdatedAt DATETIME NOT NULL CONSTRAINT DF_RepPosShiftHeader_UpdatedAt DEFAULT(GETDATE())
    );
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_RepPosShiftHeader_SourceDoc' AND object_id = OBJECT_ID(N'dbo.RepPosShiftHeader'))
BEGIN
    CREATE UNIQUE INDEX UX_RepPosShiftHeader_SourceDoc ON dbo.RepPosShiftHeader(SourceWarehouseID, SourceDocumentID);
END;

IF OBJECT_ID(N'dbo.RepPosShiftDetail', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.RepPosShiftDetail
    (
        RepPosShiftDetailID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        RepPosShiftID INT NOT NULL,
        [LineNo] INT NOT NULL CONSTRAINT DF_RepPosShiftDetail_LineNo DEFAULT(0),
        MovementName NVARCHAR(200) NULL,
        AmountText NVARCHAR(100) NULL
    );
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_RepPosShiftDetail_RepPosShiftID' AND object_id = OBJECT_ID(N'dbo.RepPosShiftDetail'))
BEGIN
    CREATE INDEX IX_RepPosShiftDetail_RepPosShiftID ON dbo.RepPosShiftDetail(RepPosShiftID, [LineNo]);
END;

IF COL_LENGTH('dbo.RepSalesHeader', 'SourceChangedAt') IS NULL
    ALTER TABLE dbo.RepSalesHeader ADD SourceChangedAt DATETIME NULL;

IF COL_LENGTH('dbo.RepPurchaseHeader', 'SourceChangedAt') IS NULL
    ALTER TABLE dbo.RepPurchaseHeader ADD SourceChangedAt DATETIME NULL;

IF COL_LENGTH('dbo.RepSalesDetail', 'UnitLevel') IS NULL
    ALTER TABLE dbo.RepSalesDetail ADD UnitLevel INT NULL;
IF COL_LENGTH('dbo.InvoiceInfo', 'ItemsCount') IS NULL
    ALTER TABLE dbo.InvoiceInfo ADD ItemsCount INT NULL;

IF COL_LENGTH('dbo.RepPurchaseHeader', 'IsDeleted') IS NULL
    ALTER TABLE dbo.RepPurchaseHeader ADD IsDeleted BIT NOT NULL CONSTRAINT DF_RepPurchaseHeader_IsDeleted DEFAULT(0);

IF COL_LENGTH('dbo.RepPosShiftHeader', 'SourceChangedAt') IS NULL
    ALTER TABLE dbo.RepPosShiftHeader ADD SourceChangedAt DATETIME NULL;"
    End Function

    ''' <summary>
    ''' Maps the return status code to the label stored with the sales replica: 2 is "Full", 1 is
    ''' "Partial", and any other value, including 0 or negatives, is "None".
    ''' </summary>
    Private Function GetSalesReturnStatusName(statusValue As Integer) As String
        Select Case statusValue
            Case 2 : Return "Full"
            Case 1 : Return "Partial"
            Case Else : Return "None"
        End Select
    End Function

    ''' <summary>
    ''' Joins the two IDs with a pipe, for example 3 and 120 give "3|120"; neither part can contain
    ''' a pipe, since both are integers.
    ''' </summary>
    Private Function BuildOperationalEntityKey(sourceWarehouseId As Integer, documentId As Integer) As String
        Return sourceWarehouseId.ToString() & "|" & documentId.ToString()
    End Function

    ''' <summary>
    ''' Returns the server part (Data Source) of a connection string, or an empty string when the
    ''' setting normalizes to empty or cannot be parsed.
    ''' </summary>
    Private Function GetOperationalConnectionServerAddress(connectionString As String) As String
        ' The setting is normalized by AppRuntimeSettings before parsing, and an empty result
        ' short-circuits to "".
        Dim normalized = AppRuntimeSettings.NormalizeConnectionStringSetting(connectionString)
        If normalized = "" Then Return ""

        Try
            ' A string SqlConnectionStringBuilder cannot parse throws, and the catch below turns
            ' that into "".
            Dim builder As New SqlConnectionStringBuilder(normalized)
            Return (builder.DataSource & "").Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reduces a server name to a comparable form by dropping a "tcp:" prefix, anything from the
    ''' first slash and anything from the first comma, then upper-casing. "tcp:name,1433" and "NAME"
    ''' compare equal.
    ''' </summary>
    Private Function NormalizeOperationalServerIdentity(serverName As String) As String
        Dim normalized = (serverName & "").Trim()
        If normalized = "" Then Return ""

        ' The prefix check ignores case, so "TCP:" is removed as well.
        If normalized.StartsWith("tcp:", StringComparison.OrdinalIgnoreCase) Then
            normalized = normalized.Substring(4).Trim()
        End If

        ' Text from the first forward slash onward is removed; a backslash is kept, so an instance
        ' name such as name\inst stays part of the identity.
        Dim slashIndex = normalized.IndexOf("/"c)
        If slashIndex >= 0 Then
            normalized = normalized.Substring(0, slashIndex).Trim()
        End If

        ' A port after a comma is dropped, so the same host with and without a port compares
        ' equal.
        Dim commaIndex = normalized.IndexOf(","c)
        If commaIndex >= 0 Then
            normalized = normalized.Substring(0, commaIndex).Trim()
        End If

        ' Invariant upper-casing makes the comparison independent of the current culture.
        Return normalized.ToUpperInvariant()
    End Function

    ''' <summary>
    ''' Normalizes text for SQL parameters: trims it, turns an empty or Nothing value into DBNull,
    ''' and cuts it to maxLength when that is positive. " abcdef " with 3 gives "abc", and a value
    ''' with -1 is never cut.
    ''' </summary>
    Private Function DbNullableTextOperational(value As String, maxLength As Integer) As Object
        Dim normalized = (value & "").Trim()
        ' Whitespace-only text becomes DBNull, so the replica stores NULL instead of empty
        ' strings.
        If normalized = "" Then Return DBNull.Value

        ' A maxLength of 0 or less turns truncation off, which the RawPayload columns use with -1.
        If maxLength > 0 AndAlso normalized.Length > maxLength Then
            normalized = normalized.Substring(0, maxLength)
        End If

        Return normalized
    End Function

End Module

' Records the results of cart-add commands as purchase orders in SQL Server, and later works out
' how much of each ordered line has been received from stock movements. Publish or Track stores a
' snapshot of the products being ordered and the user, and clears any queued commands.
' QueueAddToCart remembers which codes each bridge command covered. When FenvizoAumetBridge raises
' CartStatusReceived, SaveBatch merges the reply with that snapshot and writes one history header
' plus one FenvizoAumetOrderItems row per product in a single transaction, then OrderRecorded is
' raised. LoadLines reads the rows back and fills ReceivedQty, and CloseLines, ReopenLines and
' PrepareReorder manage follow-up lines.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public NotInheritable Class FenvizoAumetOrders
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Written into the SourceName column of each history header that SaveBatch inserts.
    ''' </summary>
    Public Const ToolSourceName As String = "أوميت (الأداة)"
    Public Const ReferencePrefix As String = "AT-"

    Private Const ItemsTable As String = "dbo.FenvizoAumetOrderItems"
    ''' <summary>
    ''' A reply item counts toward the added quantity only when its status is exactly one of these
    ''' two strings; any other status leaves the quantity at zero.
    ''' </summary>
    Private Shared ReadOnly OkStatuses As String() = {"تمت الإضافة", "موجود بالفعل"}

    Private Shared ReadOnly SyncRoot As New Object
    Private Shared handlerAttached As Boolean = False
    ''' <summary>
    ''' Set once the items table and its indexes exist. OpenConnection skips the purchase-order
    ''' schema check after that.
    ''' </summary>
    Private Shared schemaReady As Boolean = False
    ''' <summary>
    ''' Keyed by trimmed ProductCode, case-insensitive. Track swaps in a new dictionary rather than
    ''' editing this one, so a reference that SaveBatch took under the lock stays unchanged while it
    ''' runs.
    ''' </summary>
    Private Shared publishedProducts As Dictionary(Of String, AumetBulkOrderProductInfo) =
        New Dictionary(Of String, AumetBulkOrderProductInfo)(StringComparer.OrdinalIgnoreCase)
    Private Shared publishedUser As String = ""
    ''' <summary>
    ''' Maps a product code to the LineID of an earlier line that a new order replaces. SaveBatch
    ''' closes that line once the new order actually adds quantity for the code.
    ''' </summary>
    Private Shared replacesLines As Dictionary(Of String, Integer) =
        New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Command id to the codes sent with it. SaveBatch uses these to record codes that got no reply
    ''' item. Track empties it, so replies to older commands lose this fallback.
    ''' </summary>
    Private Shared ReadOnly queuedCommands As New Dictionary(Of String, List(Of String))(StringComparer.Ordinal)

    ''' <summary>
    ''' Raised from OnCartStatus on the bridge's calling thread, including when saving failed
    ''' (Success False with the exception message).
    ''' </summary>
    Public Shared Event OrderRecorded(result As FenvizoAumetOrderResult)

    ''' <summary>
    ''' Invariant culture, up to two decimals with trailing zeros dropped: 2.50 gives "2.5", 3 gives
    ''' "3".
    ''' </summary>
    Public Shared Function FormatQty(value As Decimal) As String
        Return value.ToString("0.##", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Stores the snapshot before handing the products to the bridge, so a reply that arrives
    ''' quickly already finds them tracked.
    ''' </summary>
    Public Shared Sub Publish(products As List(Of AumetBulkOrderProductInfo), Optional replaces As Dictionary(Of String, Integer) = Nothing)
        Track(products, replaces)
        FenvizoAumetBridge.Publish(products)
    End Sub

    Public Shared Sub Track(products As List(Of AumetBulkOrderProductInfo), Optional replaces As Dictionary(Of String, Integer) = Nothing)

        ' The handler is attached before the snapshot is stored, so no status reply is missed for
        ' these products.
        EnsureHandler()

        SyncLock SyncRoot
            publishedProducts = New Dictionary(Of String, AumetBulkOrderProductInfo)(StringComparer.OrdinalIgnoreCase)
            For Each p In products
                If Not String.IsNullOrWhiteSpace(p.ProductCode) Then
                    publishedProducts(p.ProductCode.Trim()) = p
                End If
            Next

            ' A Nothing argument becomes an empty map, so SaveBatch can call TryGetValue without a
            ' null check.
            replacesLines = If(replaces, New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase))
            publishedUser = PurchaseOrderHistory.CurrentOrderUser()
            ' A new snapshot invalidates the codes remembered for earlier commands.
            queuedCommands.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' The bridge issues the command id first. A copy of the list is kept so later edits by the
    ''' caller do not change what SaveBatch treats as sent.
    ''' </summary>
    Public Shared Function QueueAddToCart(codes As List(Of String)) As String
        Dim commandId = FenvizoAumetBridge.QueueAddToCart(codes)
        SyncLock SyncRoot
            queuedCommands(commandId) = New List(Of String)(codes)
        End SyncLock
        Return commandId
    End Function

    ''' <summary>
    ''' The flag is claimed under the lock, but AddHandler runs outside it. Only the first caller
    ''' attaches OnCartStatus, so replies are never handled twice.
    ''' </summary>
    Private Shared Sub EnsureHandler()
        SyncLock SyncRoot
            If handlerAttached Then Exit Sub
            handlerAttached = True
        End SyncLock

        AddHandler FenvizoAumetBridge.CartStatusReceived, AddressOf OnCartStatus
    End Sub

    ''' <summary>
    ''' Any exception from SaveBatch becomes a failed result for listeners. A Nothing result means
    ''' there was nothing to record, and then no event is raised.
    ''' </summary>
    Private Shared Sub OnCartStatus(json As JObject)
        Dim result As FenvizoAumetOrderResult
        Try
            result = SaveBatch(json)
        Catch ex As Exception
            result = New FenvizoAumetOrderResult With {.Success = False, .ErrorMessage = ex.Message}
        End Try
        If result IsNot Nothing Then
            RaiseEvent OrderRecorded(result)
        End If
    End Sub

    ''' <summary>
    ''' Each statement is guarded by an existence check, so running it again is harmless. The static
    ''' flag makes later calls return at once.
    ''' </summary>
    Public Shared Sub EnsureSchema(connection As SqlConnection)
        If schemaReady Then Exit Sub

        Dim statements() As String = {
            "IF OBJECT_ID(N'dbo.FenvizoAumetOrderItems',N'U') IS NULL CREATE TABLE dbo.FenvizoAumetOrderItems ( LineID INT IDENTITY(1,1) NOT NULL PRIMARY KEY, OrderID INT NOT NULL, BatchKey NVARCHAR(100) NOT NULL, CreatedAt DATETIME NOT NULL CONSTRAINT DF_FenvizoAumetOrderItems_CreatedAt DEFAULT(GETDATE()), ProductID INT NOT NULL, ProductCode NVARCHAR(50) NOT NULL, ProductName NVARCHAR(250) NOT NULL, ProductNameAr NVARCHAR(250) NULL, Barcode NVARCHAR(100) NULL, UnitName NVARCHAR(50) NULL, SellingPrice DECIMAL(18,4) NULL, RequestedQty DECIMAL(18,4) NOT NULL, AddedQty DECIMAL(18,4) NOT NULL, Distributor NVARCHAR(500) NULL, UnitPrice DECIMAL(18,4) NULL, Discount DECIMAL(18,4) NULL, LineTotal DECIMAL(18,4) NULL, CartStatus NVARCHAR(250) NULL, AumetName NVARCHAR(250) NULL, ClosedAt DATETIME NULL, CloseNote NVARCHAR(250) NULL);",
            "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_FenvizoAumetOrderItems_Order' AND object_id=OBJECT_ID(N'dbo.FenvizoAumetOrderItems')) CREATE INDEX IX_FenvizoAumetOrderItems_Order ON dbo.FenvizoAumetOrderItems(OrderID);",
            "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_FenvizoAumetOrderItems_Product' AND object_id=OBJECT_ID(N'dbo.FenvizoAumetOrderItems')) CREATE INDEX IX_FenvizoAumetOrderItems_Product ON dbo.FenvizoAumetOrderItems(ProductID, CreatedAt);",
            "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_FenvizoAumetOrderItems_Batch' AND object_id=OBJECT_ID(N'dbo.FenvizoAumetOrderItems')) CREATE INDEX IX_FenvizoAumetOrderItems_Batch ON dbo.FenvizoAumetOrderItems(BatchKey);"}

        For Each sql As String In statements
            Using cmd As New SqlCommand(sql, connection)
                cmd.ExecuteNonQuery()
            End Using
        Next

        schemaReady = True
    End Sub

    ''' <summary>
    ''' The purchase-order schema is ensured first because SaveBatch and LoadLines use
    ''' dbo.WhatsAppPurchaseOrderHistory alongside the items table. The caller owns and disposes the
    ''' returned open connection.
    ''' </summary>
    Private Shared Function OpenConnection() As SqlConnection
        If Not schemaReady AndAlso Not PurchaseOrderHistory.EnsurePurchaseOrderSchema(ModCS.cs) Then
            Throw New InvalidOperationException("تعذر تجهيز سجل طلبات الشراء.")
        End If

        Dim connection As New SqlConnection(ModCS.cs)
        connection.Open()
        EnsureSchema(connection)
        Return connection
    End Function

    ''' <summary>
    ''' Per-code totals built from one cart reply. Added stays 0 unless an OK status was seen. The
    ''' nullable money fields stay empty until some source supplies a value.
    ''' </summary>
    Private Class BatchLine
        Public Code As String = ""
        Public Added As Decimal
        Public Distributors As New List(Of String)
        Public Status As String = ""
        Public UnitPrice As Decimal?
        Public Discount As Decimal?
        Public Total As Decimal?
    End Class

    ''' <summary>
    ''' Returns Nothing when the reply has no items, nothing is tracked, or no item matches a
    ''' tracked code. Returns a success with AddedCount 0 when nothing was added, without touching
    ''' the database. Otherwise it writes a new order, or returns the existing order id with
    ''' Duplicate set when this batch key was already saved.
    ''' </summary>
    Private Shared Function SaveBatch(json As JObject) As FenvizoAumetOrderResult
        Dim items = TryCast(json("items"), JArray)
        If items Is Nothing OrElse items.Count = 0 Then Return Nothing

        Dim products As Dictionary(Of String, AumetBulkOrderProductInfo)
        Dim user As String
        Dim linesMap As Dictionary(Of String, Integer)
        Dim queuedCodes As List(Of String) = Nothing
        Dim commandId = json.Value(Of String)("commandId")
        ' Takes the three shared references and the queued codes in one lock, so the whole batch
        ' sees one consistent snapshot.
        SyncLock SyncRoot
            products = publishedProducts
            user = publishedUser
            linesMap = replacesLines
            If Not String.IsNullOrEmpty(commandId) Then
                queuedCommands.TryGetValue(commandId, queuedCodes)
            End If
        End SyncLock

        If products.Count = 0 Then Return Nothing

        ' Read outside the lock. Used only to fill in price, discount, distributor and name that
        ' the reply itself did not give.
        Dim lastByCode = LastResultsByCode()

        Dim batch As New Dictionary(Of String, BatchLine)(StringComparer.OrdinalIgnoreCase)

        For Each token In items
            Dim item = TryCast(token, JObject)
            If item Is Nothing Then Continue For

            Dim code = If(item.Value(Of String)("code"), "").Trim()
            ' Codes are trimmed and matched case-insensitively, like the keys Track stored. Items
            ' for products that are not tracked are ignored.
            If code = "" OrElse Not products.ContainsKey(code) Then Continue For

            Dim line As BatchLine = Nothing
            If Not batch.TryGetValue(code, line) Then
                line = New BatchLine With {.Code = code}
                batch(code) = line
            End If

            Dim status = If(item.Value(Of String)("status"), "")
            ' A missing qty counts as 0.
            Dim qty = item.Value(Of Decimal?)("qty").GetValueOrDefault()

            Dim ok = OkStatuses.Contains(status)
            If ok Then
                line.Added += qty

                Dim dist = If(item.Value(Of String)("distributor"), "")
                If dist <> "" AndAlso Not line.Distributors.Contains(dist) Then
                    line.Distributors.Add(dist)
                End If

                Dim price = item.Value(Of Decimal?)("price")
                If price.HasValue Then
                    ' Total adds up price × qty for each OK item. For example, 3 at 2.00 plus 2 at
                    ' 2.50 gives Added 5 and Total 11.00, while UnitPrice keeps the first price,
                    ' 2.00.
                    line.Total = line.Total.GetValueOrDefault() + price.Value * qty
                    If Not line.UnitPrice.HasValue Then line.UnitPrice = price
                End If

                Dim discount = item.Value(Of Decimal?)("discount")
                If discount.HasValue AndAlso Not line.Discount.HasValue Then
                    line.Discount = discount
                End If
            End If

            ' The first status seen is kept unless a later item has a non-OK status. So a single
            ' failure shows on the line even if other distributors succeeded.
            If line.Status = "" OrElse Not ok Then
                line.Status = status
            End If
        Next

        ' Codes sent with this command that got no reply item are still recorded, with Added 0 and
        ' a fixed status, so they count as lines that were not obtained.
        If queuedCodes IsNot Nothing Then
            For Each code In queuedCodes
                If products.ContainsKey(code) AndAlso Not batch.ContainsKey(code) Then
                    batch(code) = New BatchLine With {.Code = code, .Status = "مالوش عرض متاح"}
                End If
            Next
        End If

        If batch.Count = 0 Then Return Nothing

        For Each line In batch.Values
            Dim item As JObject = Nothing
            If lastByCode.TryGetValue(line.Code, item) Then
                If Not line.UnitPrice.HasValue Then line.UnitPrice = item.Value(Of Decimal?)("price")
                If Not line.Discount.HasValue Then line.Discount = item.Value(Of Decimal?)("discount")
                ' The fallback total is computed only when something was added. For example,
                ' UnitPrice 4.00 from the last results and Added 3 gives Total 12.00.
                If Not line.Total.HasValue AndAlso line.UnitPrice.HasValue AndAlso line.Added > 0D Then
                    line.Total = line.UnitPrice.Value * line.Added
                End If
                If line.Distributors.Count = 0 AndAlso line.Added > 0D Then
                    Dim rawDist = item.Value(Of String)("distributor")
                    If Not String.IsNullOrEmpty(rawDist) Then line.Distributors.Add(rawDist)
                End If
            End If
        Next

        ' Nothing went into the cart, so no order is stored. Callers still learn how many lines
        ' were attempted.
        If batch.Values.All(Function(x) x.Added <= 0D) Then
            Return New FenvizoAumetOrderResult With {
                .Success = True,
                .LineCount = batch.Count,
                .AddedCount = 0
            }
        End If

        ' The command id doubles as the idempotency key. Without one, a tick-based key makes each
        ' reply a separate order.
        Dim batchKey = If(String.IsNullOrEmpty(commandId), "tool-" & DateTime.Now.Ticks.ToString(CultureInfo.InvariantCulture), commandId)

        Dim result As New FenvizoAumetOrderResult With {
            .Success = True,
            .LineCount = batch.Count
        }

        Dim snapshots As New List(Of PurchaseOrderItemSnapshot)
        Dim preview As New StringBuilder
        Dim distributorList As New List(Of String)

        For Each add In batch.Values
            Dim prod = products(add.Code)

            If add.Added > 0D Then result.AddedCount += 1
            ' A line is short when less was added than RequiredQty, including lines where nothing
            ' was added.
            If add.Added < prod.RequiredQty Then result.ShortCount += 1
            result.EstimatedTotal += add.Total.GetValueOrDefault()

            For Each d In add.Distributors
                If Not distributorList.Contains(d) Then distributorList.Add(d)
            Next

            ' The header's item snapshot stores the requested quantity, not the quantity added.
            snapshots.Add(New PurchaseOrderItemSnapshot With {
                .code = prod.ProductCode,
                .name = DisplayName(prod),
                .quantity = prod.RequiredQty,
                .unit = If(prod.OrderItem IsNot Nothing, prod.OrderItem.unit, ""),
                .selling_price = prod.Price,
                .barcode = prod.Barcode
            })

            preview.AppendLine($"{FormatQty(add.Added)} × {DisplayName(prod)} ← {String.Join(" + ", add.Distributors)} ({add.Status})")
        Next

        Using con = OpenConnection()
            Using tx = con.BeginTransaction()

                ' UPDLOCK with HOLDLOCK keeps the range locked until commit. Two concurrent
                ' replies with the same command id therefore cannot both pass this check and
                ' insert.
                Using chk As New SqlCommand("SELECT TOP 1 OrderID FROM dbo.FenvizoAumetOrderItems WITH (UPDLOCK,HOLDLOCK) WHERE BatchKey=@k", con, tx)
                    chk.Parameters.AddWithValue("@k", batchKey)
                    Dim existing = chk.ExecuteScalar()
                    If existing IsNot Nothing AndAlso Not IsDBNull(existing) Then
                        tx.Rollback()
                        result.OrderId = CInt(existing)
                        result.Duplicate = True
                        Return result
                    End If
                End Using

                Dim msg = If(result.AddedCount = 0, "لم يتم إضافة أي صنف للكارت", "في كارت أوميت · أكّد الشراء من صفحة الكارت")

                ' OUTPUT INSERTED.OrderID returns the new header id in the same round trip. Every
                ' line row below, and result.Reference, depend on it.
                Using head As New SqlCommand("INSERT INTO dbo.WhatsAppPurchaseOrderHistory (SupplierName,Mobile,ItemCount,StatusText,MessageText,UserName,SourceName,EstimatedTotal,ItemsJson) OUTPUT INSERTED.OrderID VALUES (@supplier,N'',@count,@status,@message,@user,@source,@total,@items)", con, tx)
                    head.Parameters.AddWithValue("@supplier", Truncate(If(distributorList.Count = 0, "أوميت", String.Join(" · ", distributorList)), 250))
                    head.Parameters.AddWithValue("@count", batch.Count)
                    head.Parameters.AddWithValue("@status", msg)
                    head.Parameters.AddWithValue("@message", preview.ToString())
                    head.Parameters.AddWithValue("@user", If(user, ""))
                    head.Parameters.AddWithValue("@source", ToolSourceName)
                    ' A zero or negative estimated total is stored as NULL rather than 0.
                    ' Otherwise it is rounded to two decimals.
                    head.Parameters.AddWithValue("@total", If(result.EstimatedTotal > 0D, CObj(Math.Round(result.EstimatedTotal, 2)), DBNull.Value))
                    head.Parameters.AddWithValue("@items", JsonConvert.SerializeObject(snapshots))
                    result.OrderId = CInt(head.ExecuteScalar())
                End Using

                For Each add In batch.Values
                    Dim prod = products(add.Code)
                    Dim aumetName = ""
                    Dim lr As JObject = Nothing
                    If lastByCode.TryGetValue(add.Code, lr) Then aumetName = If(lr.Value(Of String)("aumetName"), "")

                    Dim replacesNo As Integer
                    Using ln As New SqlCommand("INSERT INTO dbo.FenvizoAumetOrderItems (OrderID,BatchKey,ProductID,ProductCode,ProductName,ProductNameAr,Barcode,UnitName,SellingPrice,RequestedQty,AddedQty,Distributor,UnitPrice,Discount,LineTotal,CartStatus,AumetName) VALUES (@o,@k,@pid,@code,@name,@nameAr,@barcode,@unit,@sell,@req,@added,@dist,@price,@disc,@total,@status,@aumet)", con, tx)
                        ln.Parameters.AddWithValue("@o", result.OrderId)
                        ln.Parameters.AddWithValue("@k", batchKey)
                        ln.Parameters.AddWithValue("@pid", prod.ProductId)
                        ln.Parameters.AddWithValue("@code", Truncate(prod.ProductCode, 50))
                        ' The English name is used when it is present, otherwise the Arabic one,
                        ' to fill the NOT NULL ProductName column.
                        ln.Parameters.AddWithValue("@name", Truncate(If(String.IsNullOrWhiteSpace(prod.ProductNameEn), prod.ProductNameAr, prod.ProductNameEn), 250))
                        ln.Parameters.AddWithValue("@nameAr", Truncate(If(prod.ProductNameAr, ""), 250))
                        ln.Parameters.AddWithValue("@barcode", Truncate(If(prod.Barcode, ""), 100))
                        ln.Parameters.AddWithValue("@unit", Truncate(If(prod.OrderItem IsNot Nothing, prod.OrderItem.unit, ""), 50))
                        ln.Parameters.AddWithValue("@sell", prod.Price)
                        ln.Parameters.AddWithValue("@req", prod.RequiredQty)
                        ln.Parameters.AddWithValue("@added", add.Added)
                        ln.Parameters.AddWithValue("@dist", Truncate(String.Join(" + ", add.Distributors), 500))
                        ln.Parameters.AddWithValue("@price", NullIfMissing(add.UnitPrice))
                        ln.Parameters.AddWithValue("@disc", NullIfMissing(add.Discount))
                        ln.Parameters.AddWithValue("@total", NullIfMissing(add.Total))
                        ln.Parameters.AddWithValue("@status", Truncate(add.Status, 250))
                        ln.Parameters.AddWithValue("@aumet", Truncate(aumetName, 250))
                        ln.ExecuteNonQuery()
                    End Using

                    ' The earlier line is closed only when this order actually added quantity for
                    ' that code, and only if it is still open. Its note carries the new order's
                    ' reference.
                    If linesMap.TryGetValue(add.Code, replacesNo) AndAlso add.Added > 0D Then
                        Using cl As New SqlCommand("UPDATE dbo.FenvizoAumetOrderItems SET ClosedAt=GETDATE(), CloseNote=@note WHERE LineID=@id AND ClosedAt IS NULL", con, tx)
                            cl.Parameters.AddWithValue("@note", "اتطلب تاني في " & result.Reference)
                            cl.Parameters.AddWithValue("@id", replacesNo)
                            cl.ExecuteNonQuery()
                        End Using
                    End If
                Next

                tx.Commit()
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Indexes the bridge's last results by trimmed code. If a code appears more than once, the
    ''' later item wins.
    ''' </summary>
    Private Shared Function LastResultsByCode() As Dictionary(Of String, JObject)
        Dim map As New Dictionary(Of String, JObject)(StringComparer.OrdinalIgnoreCase)
        Dim results = FenvizoAumetBridge.LastResults
        Dim arr = If(results Is Nothing, Nothing, TryCast(results("items"), JArray))
        If arr IsNot Nothing Then
            For Each token In arr
                Dim item = TryCast(token, JObject)
                If item IsNot Nothing AndAlso item.Value(Of String)("code") IsNot Nothing Then
                    map(item.Value(Of String)("code").Trim()) = item
                End If
            Next
        End If
        Return map
    End Function

    ''' <summary>
    ''' Prefers the English name. Falls back to the Arabic one, or an empty string.
    ''' </summary>
    Private Shared Function DisplayName(p As AumetBulkOrderProductInfo) As String
        If Not String.IsNullOrWhiteSpace(p.ProductNameEn) Then Return p.ProductNameEn.Trim()
        Return If(p.ProductNameAr, "").Trim()
    End Function

    ''' <summary>
    ''' Cuts values to the column widths so inserts do not fail on long text. Nothing becomes an
    ''' empty string.
    ''' </summary>
    Private Shared Function Truncate(value As String, max As Integer) As String
        value = If(value, "")
        Return If(value.Length > max, value.Substring(0, max), value)
    End Function

    ''' <summary>
    ''' Maps a missing Decimal? to DBNull for ADO.NET parameters.
    ''' </summary>
    Private Shared Function NullIfMissing(value As Decimal?) As Object
        Return If(value.HasValue, CObj(value.Value), DBNull.Value)
    End Function

    ''' <summary>
    ''' Returns tracked lines whose order header was created on or after fromDate. With orderId &gt;
    ''' 0, that order's lines are loaded even when they are older, and only those are returned.
    ''' Receipts are still allocated across every loaded line first, so earlier lines of the same
    ''' product take stock before this order's lines.
    ''' </summary>
    Public Shared Function LoadLines(fromDate As Date, Optional orderId As Integer = 0) As List(Of FenvizoTrackedLine)

        Dim lines As New List(Of FenvizoTrackedLine)

        Using con = OpenConnection()
            ' Sorting by order time, then LineID, gives the chronological order that
            ' LatestByProduct and AllocateReceived rely on.
            Using cmd As New SqlCommand("SELECT i.*, h.CreatedAt AS OrderCreatedAt FROM dbo.FenvizoAumetOrderItems i INNER JOIN dbo.WhatsAppPurchaseOrderHistory h ON h.OrderID=i.OrderID WHERE h.CreatedAt >= @from OR i.OrderID=@order ORDER BY h.CreatedAt, i.LineID", con)
                cmd.Parameters.AddWithValue("@from", fromDate)
                cmd.Parameters.AddWithValue("@order", orderId)

                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        lines.Add(New FenvizoTrackedLine With {
                            .LineId = CInt(rdr("LineID")),
                            .OrderId = CInt(rdr("OrderID")),
                            .CreatedAt = CDate(rdr("OrderCreatedAt")),
                            .ProductId = CInt(rdr("ProductID")),
                            .ProductCode = Convert.ToString(rdr("ProductCode")).Trim(),
                            .ProductName = Convert.ToString(rdr("ProductName")).Trim(),
                            .ProductNameAr = Convert.ToString(rdr("ProductNameAr")).Trim(),
                            .Barcode = Convert.ToString(rdr("Barcode")).Trim(),
                            .UnitName = Convert.ToString(rdr("UnitName")).Trim(),
                            .SellingPrice = DecOrNull(rdr("SellingPrice")),
                            .RequestedQty = CDec(rdr("RequestedQty")),
                            .AddedQty = CDec(rdr("AddedQty")),
                            .Distributor = Convert.ToString(rdr("Distributor")),
                            .UnitPrice = DecOrNull(rdr("UnitPrice")),
                            .Discount = DecOrNull(rdr("Discount")),
                            .LineTotal = DecOrNull(rdr("LineTotal")),
                            .CartStatus = Convert.ToString(rdr("CartStatus")),
                            .AumetName = Convert.ToString(rdr("AumetName")),
                            .ClosedAt = If(IsDBNull(rdr("ClosedAt")), CType(Nothing, Date?), CDate(rdr("ClosedAt"))),
                            .CloseNote = Convert.ToString(rdr("CloseNote"))
                        })
                    End While
                End Using
            End Using

            ' Runs on the same open connection after the reader is closed, because the next query
            ' needs the connection free.
            AllocateReceived(con, lines)
        End Using

        If orderId > 0 Then
            Return lines.Where(Function(l) l.OrderId = orderId).ToList()
        End If
        Return lines
    End Function

    ''' <summary>
    ''' Lines arrive sorted by order time, so the last assignment for each ProductId leaves the most
    ''' recent line.
    ''' </summary>
    Public Shared Function LatestByProduct(fromDate As Date) As Dictionary(Of Integer, FenvizoTrackedLine)
        Dim map As New Dictionary(Of Integer, FenvizoTrackedLine)
        For Each line In LoadLines(fromDate, 0)
            map(line.ProductId) = line
        Next
        Return map
    End Function

    ''' <summary>
    ''' Hands out received stock movements to lines first-in-first-out per product, raising
    ''' ReceivedQty up to RequestedQty. The lines are changed in place.
    ''' </summary>
    Private Shared Sub AllocateReceived(connection As SqlConnection, lines As List(Of FenvizoTrackedLine))
        If lines.Count = 0 Then Exit Sub

        ' Only movements on or after the oldest line's order time are read.
        Dim from = lines.Min(Function(l) l.CreatedAt)
        Dim productIds = lines.Select(Function(l) l.ProductId).Where(Function(id) id > 0).Distinct().ToList()
        ' Each product's lines are ordered oldest first, with ties broken by LineID, so older
        ' lines are filled first.
        Dim byProduct = lines.GroupBy(Function(l) l.ProductId).ToDictionary(Function(g) g.Key, Function(g) g.OrderBy(Function(l) l.CreatedAt).ThenBy(Function(l) l.LineId).ToList())

        ' Product ids are queried in groups of 400 to keep each IN list bounded. The ids are
        ' integers formatted in invariant culture.
        For i = 0 To productIds.Count - 1 Step 400
            Dim chunk = String.Join(",", productIds.Skip(i).Take(400).Select(Function(id) id.ToString(CultureInfo.InvariantCulture)))

            ' Only MovementType 3 rows with a positive quantity are counted as receipts, processed
            ' in time order.
            Dim sql = "SELECT ProductID, CreatedAt, SignedQty FROM dbo.StockMovement WHERE MovementType=@type AND SignedQty>0 AND CreatedAt>=@from AND ProductID IN (" & chunk & ") ORDER BY CreatedAt, MovementID"
            Dim rows As New List(Of Tuple(Of Integer, Date, Decimal))
            Using cmd As New SqlCommand(sql, connection)
                cmd.Parameters.AddWithValue("@type", 3)
                cmd.Parameters.AddWithValue("@from", from)
                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        rows.Add(Tuple.Create(CInt(rdr(0)), CDate(rdr(1)), CDec(rdr(2))))
                    End While
                End Using
            End Using

            For Each row In rows
                Dim group As List(Of FenvizoTrackedLine) = Nothing
                If Not byProduct.TryGetValue(row.Item1, group) Then Continue For

                ' The movement is converted to the unit level that RequestedQty uses. For example,
                ' lines requesting 10 (day 1) and 5 (day 2) and a receipt of 12 on day 3 end with
                ' 10 and 2 received.
                Dim remaining = ToLargeUnit(row.Item1, row.Item3)
                For Each ln In group
                    If remaining <= 0D Then Exit For
                    ' Lines are in time order, so the first line ordered after this receipt ends
                    ' the loop. Later lines are never credited with earlier stock, and any rest of
                    ' the receipt is dropped.
                    If ln.CreatedAt > row.Item2 Then Exit For
                    ' A line closed before the receipt arrived takes nothing from it. A line
                    ' closed afterwards can still be filled.
                    If ln.ClosedAt.HasValue AndAlso ln.ClosedAt.Value < row.Item2 Then Continue For

                    Dim need = ln.RequestedQty - ln.ReceivedQty
                    If need <= 0D Then Continue For

                    Dim allocate = Math.Min(need, remaining)
                    ln.ReceivedQty += allocate
                    remaining -= allocate
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Rounded to two decimals. If the unit lookup or conversion throws, the base quantity is used
    ''' unchanged.
    ''' </summary>
    Private Shared Function ToLargeUnit(productId As Integer, baseQty As Decimal) As Decimal
        Try
            Return Math.Round(ProductUnitHelper.ConvertSmallQtyToUnitByLevel(ProductUnitHelper.LoadProductUnitInfo(productId), baseQty, 1), 2)
        Catch
            Return baseQty
        End Try
    End Function

    Private Shared Function DecOrNull(value As Object) As Decimal?
        If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
        Return CDec(value)
    End Function

    ''' <summary>
    ''' Duplicate ids are removed, and an empty set does no work. Lines that are already closed keep
    ''' their original time and note.
    ''' </summary>
    Public Shared Sub CloseLines(lineIds As IEnumerable(Of Integer), note As String)
        Dim ids = lineIds.Distinct().ToList()
        If ids.Count = 0 Then Exit Sub

        Using con = OpenConnection()
            Using cmd As New SqlCommand("UPDATE dbo.FenvizoAumetOrderItems SET ClosedAt=GETDATE(), CloseNote=@note WHERE ClosedAt IS NULL AND LineID IN (" & String.Join(",", ids.Select(Function(id) id.ToString(CultureInfo.InvariantCulture))) & ")", con)
                cmd.Parameters.AddWithValue("@note", Truncate(note, 250))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Clears the close time and note on the given lines whether or not they were closed.
    ''' </summary>
    Public Shared Sub ReopenLines(lineIds As IEnumerable(Of Integer))
        Dim ids = lineIds.Distinct().ToList()
        If ids.Count = 0 Then Exit Sub

        Using con = OpenConnection()
            Using cmd As New SqlCommand("UPDATE dbo.FenvizoAumetOrderItems SET ClosedAt=NULL, CloseNote=NULL WHERE LineID IN (" & String.Join(",", ids.Select(Function(id) id.ToString(CultureInfo.InvariantCulture))) & ")", con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Builds a new order, one entry per product code, for lines still missing quantity. It then
    ''' tracks it so the next saved batch closes each replaced line. It only calls Track, so nothing
    ''' is sent to the bridge here.
    ''' </summary>
    Public Shared Function PrepareReorder(lines As IEnumerable(Of FenvizoTrackedLine)) As List(Of AumetBulkOrderProductInfo)
        Dim list As New List(Of AumetBulkOrderProductInfo)
        Dim replaces As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

        For Each line In lines
            If line.RemainingQty <= 0D Then Continue For
            ' Only the first line for a product code is reordered. Later lines with the same code
            ' are skipped.
            If replaces.ContainsKey(line.ProductCode) Then Continue For

            ' Rounds the shortfall up to whole units. For example, 2.5 remaining becomes 3.
            Dim qty = Math.Ceiling(line.RemainingQty)
            list.Add(New AumetBulkOrderProductInfo With {
                .ProductId = line.ProductId,
                .ProductCode = line.ProductCode,
                .ProductNameEn = line.ProductName,
                .ProductNameAr = line.ProductNameAr,
                .Barcode = line.Barcode,
                .RequiredQty = qty,
                .Price = line.SellingPrice.GetValueOrDefault(),
                .EstimatedUnitCost = line.UnitPrice,
                .OrderItem = New PurchaseOrderItemSnapshot With {
                    .code = line.ProductCode,
                    .name = line.ProductName,
                    .quantity = qty,
                    .unit = line.UnitName,
                    .selling_price = line.SellingPrice,
                    .barcode = line.Barcode
                }
            })
            replaces(line.ProductCode) = line.LineId
        Next

        If list.Count > 0 Then
            Track(list, replaces)
        End If

        Return list
    End Function

End Class

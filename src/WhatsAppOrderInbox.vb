' Stores incoming orders, received as JSON, in dbo.WhatsAppOrder and dbo.WhatsAppOrderLine, and
' moves each order through the integer statuses declared below. EnsureWhatsAppOrderSchema creates
' the tables. RecordOrder matches each item to dbo.Product and the current stock, then inserts the
' header and its lines in one transaction. LoadOrders, LoadOrderDetails and LoadInvoiceDraft read
' that data back for screens and invoicing. ConvertLinesToRequests turns lines into customer
' requests by first claiming each line with a -1 marker in CustomerRequestID, while the Mark
' procedures and CancelOrder change an order only while it is below the delivered status. Most
' functions open their own connection from a connection string; IsInboxReady, FindOrderByLammaId,
' RecordOrder, FindRegisteredCustomer and LoadPendingStages use an open connection supplied by the
' caller.
Imports System.Data.SqlClient

Public Module WhatsAppOrderInbox

    ''' <summary>
    ''' Guards elsewhere rely on this numeric order: "Status &lt; StatusDelivered" means the order
    ''' is still open, and Converted (2) is the highest status LinkLineToProduct still edits.
    ''' LoadOrders and LoadPendingStages repeat the literals 0 to 4 inside their SQL, so renumbering
    ''' here must be copied there.
    ''' </summary>
    Public Const StatusNew As Integer = 0
    Public Const StatusOpened As Integer = 1
    Public Const StatusConverted As Integer = 2
    Public Const StatusDelivered As Integer = 3
    Public Const StatusCancelled As Integer = 4

    ''' <summary>
    ''' Stored as the Source of every customer request that ConvertLinesToRequests creates, so those
    ''' requests can be told apart from requests entered elsewhere.
    ''' </summary>
    Public Const SourceWhatsAppOrdersScreen As String = "شاشة أوردرات واتساب"
    Public Const WhatsAppOrdersScreenKey As String = "whatsapp_orders"

    ''' <summary>
    ''' Pads the ID to at least five digits: 42 gives "W-00042", while 123456 gives "W-123456" with
    ''' nothing cut off. LoadOrders reverses this when searching by removing "W-" and the leading
    ''' zeros.
    ''' </summary>
    Public Function FormatOrderNo(ByVal id As Integer) As String
        Return "W-" & id.ToString("00000")
    End Function

    Public Function OrderPhoneKey(ByVal phone As String) As String
        ' Keeps only digit characters, so null or a number with no digits gives "".
        Dim digits As String = New String(If(phone, "").Where(Function(c) Char.IsDigit(c)).ToArray())
        ' Keeps the last ten digits, so numbers with and without a country prefix give the same
        ' key: "+20 100-123-4567" becomes digits "201001234567", and the key is "1001234567". The
        ' result fits the NVARCHAR(15) PhoneKey column and matches the RIGHT(...,10) comparison in
        ' FindRegisteredCustomer.
        Return If(digits.Length > 10, digits.Substring(digits.Length - 10), digits)
    End Function

    ''' <summary>
    ''' Runs one T-SQL batch in which every table and index is guarded by an existence check, so
    ''' calling it again on an upgraded database does nothing. Existing tables are never altered.
    ''' LoadOrders reads the OpenedOnPC and OpenedHeartbeatAt columns, which this batch does not
    ''' create, and it calls WhatsAppOrderClaimHelper.EnsureClaimSchema before running its query.
    ''' </summary>
    Public Function EnsureWhatsAppOrderSchema(ByVal connectionString As String) As Boolean
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' The unique index on LammaOrderId makes a second insert of the same remote order
                ' fail inside RecordOrder's transaction. LammaOrderStage keeps one row per remote
                ' order holding the stage last pushed, which LoadPendingStages compares against.
                Using cmd As New SqlCommand("
IF OBJECT_ID('dbo.WhatsAppOrder','U') IS NULL
CREATE TABLE dbo.WhatsAppOrder (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    LammaOrderId NVARCHAR(40) NOT NULL,
    ReceivedAt DATETIME NOT NULL CONSTRAINT DF_WhatsAppOrder_ReceivedAt DEFAULT(GETDATE()),
    Phone NVARCHAR(30) NULL,
    PhoneKey NVARCHAR(15) NULL,
    ContactName NVARCHAR(150) NULL,
    LammaCustomerCode NVARCHAR(50) NULL,
    Fulfillment NVARCHAR(20) NULL,
    Address NVARCHAR(250) NULL,
    Note NVARCHAR(500) NULL,
    Status INT NOT NULL CONSTRAINT DF_WhatsAppOrder_Status DEFAULT(0),
    CustomerCode NVARCHAR(50) NULL,
    InvoiceNo NVARCHAR(50) NULL,
    OutForDeliveryAt DATETIME NULL,
    HandledBy NVARCHAR(100) NULL,
    HandledAt DATETIME NULL,
    CancelReason NVARCHAR(300) NULL,
    RawJson NVARCHAR(MAX) NULL);
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'UX_WhatsAppOrder_LammaOrderId')
    CREATE UNIQUE INDEX UX_WhatsAppOrder_LammaOrderId ON dbo.WhatsAppOrder(LammaOrderId);
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_WhatsAppOrder_Status')
    CREATE INDEX IX_WhatsAppOrder_Status ON dbo.WhatsAppOrder(Status, ReceivedAt);
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_WhatsAppOrder_PhoneKey')
    CREATE INDEX IX_WhatsAppOrder_PhoneKey ON dbo.WhatsAppOrder(PhoneKey);
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_WhatsAppOrder_InvoiceNo')
    CREATE INDEX IX_WhatsAppOrder_InvoiceNo ON dbo.WhatsAppOrder(InvoiceNo);
IF OBJECT_ID('dbo.WhatsAppOrderLine','U') IS NULL
CREATE TABLE dbo.WhatsAppOrderLine (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    OrderID INT NOT NULL,
    ProductID INT NULL,
    ProductName NVARCHAR(250) NOT NULL,
    Qty DECIMAL(18,4) NOT NULL,
    UnitName NVARCHAR(50) NULL,
    UnitLevel INT NULL,
    BaseQty DECIMAL(18,4) NOT NULL,
    AvailableAtReceive BIT NOT NULL CONSTRAINT DF_WhatsAppOrderLine_Available DEFAULT(0),
    CustomerRequestID INT NULL);
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_WhatsAppOrderLine_Order')
    CREATE INDEX IX_WhatsAppOrderLine_Order ON dbo.WhatsAppOrderLine(OrderID);
IF OBJECT_ID('dbo.LammaOrderStage','U') IS NULL
CREATE TABLE dbo.LammaOrderStage (
    LammaOrderId NVARCHAR(40) NOT NULL PRIMARY KEY,
    Stage NVARCHAR(30) NOT NULL,
    PushedAt DATETIME NOT NULL CONSTRAINT DF_LammaOrderStage_PushedAt DEFAULT(GETDATE()));", cn)
                    ' The statements run in batch order, so each table exists before the indexes
                    ' that are built on it.
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            ' Any failure is shown to the user and turned into a False result instead of being
            ' rethrown.
            MessageBox.Show("تعذر تجهيز جداول أوردرات واتساب." & vbCrLf & ex.Message, "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Needs an already open connection. It is true only when both tables exist, so readers can
    ''' return empty results on a database that has not been upgraded instead of throwing on the
    ''' missing objects.
    ''' </summary>
    Public Function IsInboxReady(ByVal cn As SqlConnection) As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID('dbo.WhatsAppOrder','U') IS NOT NULL AND OBJECT_ID('dbo.WhatsAppOrderLine','U') IS NOT NULL THEN 1 ELSE 0 END", cn)
            Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
        End Using
    End Function

    Public Function FindOrderByLammaId(ByVal cn As SqlConnection, ByVal lammaId As String) As Integer
        Using cmd As New SqlCommand("SELECT ID FROM dbo.WhatsAppOrder WHERE LammaOrderId=@L", cn)
            cmd.Parameters.AddWithValue("@L", lammaId)
            Dim o = cmd.ExecuteScalar()
            ' IDs come from IDENTITY(1,1), so 0 can safely mean "not recorded yet".
            Return If(o Is Nothing OrElse o Is DBNull.Value, 0, Convert.ToInt32(o))
        End Using
    End Function

    ''' <summary>
    ''' One parsed order item before it is inserted. ProductID and UnitLevel stay Nothing when the
    ''' item matches no product and are written as NULL. BaseQty is in the product's smallest unit,
    ''' and it equals Qty when there is no match.
    ''' </summary>
    Private Class LineDraft
        Public ProductID As Integer?
        Public ProductName As String = ""
        Public Qty As Decimal
        Public UnitName As String = ""
        Public UnitLevel As Integer?
        Public BaseQty As Decimal
        Public Available As Boolean
    End Class

    ''' <summary>
    ''' Expects an open connection with no transaction in progress. It returns Nothing, and writes
    ''' nothing, when the order has no usable items. The customer and product lookups run before the
    ''' transaction, and only the inserts are inside it. Any insert failure, such as a duplicate
    ''' LammaOrderId, is rethrown after the rollback.
    ''' </summary>
    Public Function RecordOrder(ByVal cn As SqlConnection, ByVal o As Newtonsoft.Json.Linq.JObject) As LammaOrderSync.PulledOrder
        Dim lammaId As String = o.Value(Of String)("id")
        Dim phone As String = LammaOrderSync.ToLocalPhone(o.Value(Of String)("phone"))
        ' The "& """ step turns a missing JSON value (Nothing) into "" so that Trim cannot fail.
        Dim contactName As String = Cut((o.Value(Of String)("contactName") & "").Trim(), 150)
        Dim lammaCode As String = Cut((o.Value(Of String)("customerCode") & "").Trim(), 50)
        ' Any value other than "delivery" (case-insensitive), including a missing value, is later
        ' stored as "pickup".
        Dim delivery As Boolean = String.Equals(o.Value(Of String)("fulfillment"), "delivery", StringComparison.OrdinalIgnoreCase)
        Dim address As String = Cut((o.Value(Of String)("address") & "").Trim(), 250)
        Dim note As String = Cut((o.Value(Of String)("note") & "").Trim(), 500)

        'Get the customer name.
        Dim custName As String = contactName
        ' A name found in dbo.Customer under the supplied customer code replaces the contact name,
        ' but only when that name is not blank.
        If lammaCode <> "" Then
            Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL([Name],N'')) FROM dbo.Customer WHERE CustomerID=@C", cn)
                cmd.Parameters.AddWithValue("@C", lammaCode)
                Dim n = cmd.ExecuteScalar()
                If n IsNot Nothing AndAlso n IsNot DBNull.Value AndAlso Convert.ToString(n).Trim() <> "" Then custName = Convert.ToString(n).Trim()
            End Using
        End If
        ' Used only when neither the customer table nor the contact name gave a name, so every
        ' recorded order has a non-empty ContactName.
        If custName = "" Then custName = "عميل واتساب " & phone

        Dim items As Newtonsoft.Json.Linq.JArray = TryCast(o("items"), Newtonsoft.Json.Linq.JArray)
        ' A missing "items" key, a value that is not an array, or an empty array all end the call
        ' before any write.
        If items Is Nothing OrElse items.Count = 0 Then Return Nothing

        'Prepare items.
        Dim drafts As New List(Of LineDraft)()
        ' OfType skips array entries that are not JSON objects instead of failing the cast.
        For Each it As Newtonsoft.Json.Linq.JObject In items.OfType(Of Newtonsoft.Json.Linq.JObject)()
            Dim d As New LineDraft With {.ProductName = (it.Value(Of String)("name") & "").Trim(),
                                         .UnitName = Cut((it.Value(Of String)("unit") & "").Trim(), 50),
                                         .Qty = Math.Max(1D, it.Value(Of Decimal?)("quantity").GetValueOrDefault(1D))}
            d.BaseQty = d.Qty
            Dim pid As Integer = 0
            ' A missing or non-integer productId leaves pid at 0, so the line is kept as free text
            ' under the name that was sent.
            Integer.TryParse((it.Value(Of String)("productId") & ""), pid)
            If pid > 0 Then
                Dim pName As String = ""
                Dim bal As Decimal = 0D
                ' Returns the catalog name together with the live stock balance, which is the sum
                ' of all signed movements. No row comes back for an unknown PID, so pName stays ""
                ' and the item stays unmatched.
                Using cmd As New SqlCommand("SELECT RTRIM(ISNULL(ProductName,N'')), (SELECT ISNULL(SUM(SignedQty),0) FROM dbo.StockMovement WHERE ProductID=@P) FROM dbo.Product WHERE PID=@P", cn)
                    cmd.Parameters.AddWithValue("@P", pid)
                    Using r = cmd.ExecuteReader()
                        If r.Read() Then
                            pName = r.GetString(0)
                            bal = Convert.ToDecimal(r(1))
                        End If
                    End Using
                End Using
                ' Unit level is chosen in order: the sent unit name matched to level 1-3, then the
                ' product's default sales unit, then level 1. The factor converts that unit to the
                ' smallest unit, and a non-positive factor is treated as 1. Example: Qty 2 in a
                ' unit with factor 10 gives BaseQty 20, and the line is available only when the
                ' balance is at least 20.
                If pName <> "" Then
                    Dim pu = ProductUnitHelper.LoadProductUnitInfo(pid)
                    Dim lvl As Integer = If(d.UnitName <> "", ProductUnitHelper.GetLevelByUnitName(pu, d.UnitName), 0)
                    If lvl < 1 OrElse lvl > 3 Then lvl = ProductUnitHelper.LevelStringToInt(pu.DefaultSalesUnit)
                    If lvl < 1 OrElse lvl > 3 Then lvl = 1
                    Dim factor As Decimal = ProductUnitHelper.GetFactorToSmall(pu, lvl)
                    d.ProductID = pid
                    ' For matched items, the catalog name replaces the name that was sent.
                    d.ProductName = pName
                    d.UnitLevel = lvl
                    d.BaseQty = d.Qty * If(factor > 0, factor, 1D)
                    ' This is a snapshot taken at receipt time and stored in AvailableAtReceive.
                    ' LoadInvoiceDraft and LoadOrderDetails recompute the live balance instead of
                    ' trusting it.
                    d.Available = (bal >= d.BaseQty)
                End If
            End If
            ' Only unmatched items can reach this line with an empty name, and they are dropped.
            If d.ProductName = "" Then Continue For
            d.ProductName = Cut(d.ProductName, 250)
            drafts.Add(d)
        Next
        If drafts.Count = 0 Then Return Nothing

        Dim orderId As Integer
        ' Header and lines are committed together, so no order can exist without its lines after a
        ' failure partway through.
        Using tx = cn.BeginTransaction()
            Try
                ' SCOPE_IDENTITY in the same batch returns the ID generated by this insert, which
                ' the lines then reference.
                Using cmd As New SqlCommand("INSERT dbo.WhatsAppOrder(LammaOrderId, Phone, PhoneKey, ContactName, LammaCustomerCode, Fulfillment, Address, Note, RawJson) VALUES (@L, @Phone, @Key, @Name, @Code, @F, @A, @N, @Raw); SELECT CAST(SCOPE_IDENTITY() AS INT);", cn, tx)
                    cmd.Parameters.AddWithValue("@L", lammaId)
                    cmd.Parameters.AddWithValue("@Phone", Cut(phone, 30))
                    cmd.Parameters.AddWithValue("@Key", OrderPhoneKey(phone))
                    cmd.Parameters.AddWithValue("@Name", custName)
                    cmd.Parameters.AddWithValue("@Code", DbText(lammaCode))
                    cmd.Parameters.AddWithValue("@F", If(delivery, "delivery", "pickup"))
                    cmd.Parameters.AddWithValue("@A", DbText(address))
                    cmd.Parameters.AddWithValue("@N", DbText(note))
                    ' The whole incoming object is kept compactly in RawJson so the full payload
                    ' stays available after parsing.
                    cmd.Parameters.AddWithValue("@Raw", o.ToString(Newtonsoft.Json.Formatting.None))
                    orderId = Convert.ToInt32(cmd.ExecuteScalar())
                End Using
                For Each d In drafts
                    Using cmd As New SqlCommand("INSERT dbo.WhatsAppOrderLine(OrderID, ProductID, ProductName, Qty, UnitName, UnitLevel, BaseQty, AvailableAtReceive) VALUES (@O, @P, @Name, @Qty, @Unit, @Level, @Base, @Av)", cn, tx)
                        cmd.Parameters.AddWithValue("@O", orderId)
                        cmd.Parameters.AddWithValue("@P", If(d.ProductID.HasValue, CType(d.ProductID.Value, Object), DBNull.Value))
                        cmd.Parameters.AddWithValue("@Name", d.ProductName)
                        ' Precision 18 and scale 4 match the DECIMAL(18,4) Qty and BaseQty
                        ' columns.
                        cmd.Parameters.Add("@Qty", SqlDbType.Decimal).Value = d.Qty
                        cmd.Parameters("@Qty").Precision = 18 : cmd.Parameters("@Qty").Scale = 4
                        cmd.Parameters.AddWithValue("@Unit", DbText(d.UnitName))
                        cmd.Parameters.AddWithValue("@Level", If(d.UnitLevel.HasValue, CType(d.UnitLevel.Value, Object), DBNull.Value))
                        cmd.Parameters.Add("@Base", SqlDbType.Decimal).Value = d.BaseQty
                        cmd.Parameters("@Base").Precision = 18 : cmd.Parameters("@Base").Scale = 4
                        cmd.Parameters.AddWithValue("@Av", d.Available)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
                tx.Commit()
            Catch
                ' A failure inside Rollback is swallowed so that Throw rethrows the original
                ' insert error with its stack.
                Try : tx.Rollback() : Catch : End Try
                Throw
            End Try
        End Using

        ' OrderNo is simply the database ID here, the same value as OrderId.
        Dim res As New LammaOrderSync.PulledOrder With {.LammaId = lammaId, .OrderId = orderId, .OrderNo = orderId, .CustomerName = custName, .Delivery = delivery}
        ' Every draft is counted exactly once, so AvailableCount plus MissingCount equals the
        ' number of inserted lines.
        res.AvailableCount = drafts.Where(Function(l) l.Available).Count()
        res.MissingCount = drafts.Where(Function(l) Not l.Available).Count()
        For Each d In drafts
            ' Builds one summary row per line: a bullet, the name, the quantity with up to two
            ' decimals (3 shows as "3", 2.5 as "2.5"), the unit if any, and an availability tag.
            res.Lines.Add("• " & d.ProductName & " × " & d.Qty.ToString("0.##") & If(d.UnitName <> "", " " & d.UnitName, "") & If(d.Available, "  (متوفر)", "  (ناقص)"))
        Next
        ' The address row is added only for delivery orders that have a non-blank address.
        If delivery AndAlso address <> "" Then res.Lines.Add("🛵 توصيل: " & address)
        Return res
    End Function

    ''' <summary>
    ''' Result of LoadInvoiceDraft. Items holds the lines that can go onto an invoice, each limited
    ''' to the stock on hand. Problems holds readable messages about lines that were skipped or
    ''' shortened, and about the whole order when it cannot be invoiced.
    ''' </summary>
    Public Class WhatsAppInvoiceDraft
        Public Property OrderId As Integer
        Public Property CustomerCode As String = ""
        Public Property CustomerName As String = ""
        Public Property Phone As String = ""
        Public Property Address As String = ""
        Public Property Delivery As Boolean
        Public Property Items As New List(Of CustomerRequestHelper.RequestInvoiceItem)()
        Public Property Problems As New List(Of String)()
    End Class

    ''' <summary>
    ''' Opens its own connection. A missing, delivered or cancelled order returns at once with one
    ''' problem and no items. New, Opened and Converted orders go on to resolve the customer and
    ''' build the items from live stock.
    ''' </summary>
    Public Function LoadInvoiceDraft(ByVal connectionString As String, ByVal orderId As Integer) As WhatsAppInvoiceDraft
        Dim dr As New WhatsAppInvoiceDraft With {.OrderId = orderId}
        Using cn As New SqlConnection(connectionString)
            cn.Open()

            'Get Order Status.
            Dim lammaCode As String = ""
            Dim status As Integer = -1
            Using cmd As New SqlCommand("SELECT ISNULL(ContactName,N''), ISNULL(Phone,N''), ISNULL(Address,N''), ISNULL(Fulfillment,N''), ISNULL(LammaCustomerCode,N''), Status FROM dbo.WhatsAppOrder WHERE ID=@ID", cn)
                cmd.Parameters.AddWithValue("@ID", orderId)
                Using r = cmd.ExecuteReader()
                    ' Exits from inside the Using blocks, which still dispose the reader, command
                    ' and connection.
                    If Not r.Read() Then dr.Problems.Add("الأوردر مش موجود") : Return dr
                    dr.CustomerName = r.GetString(0).Trim()
                    dr.Phone = r.GetString(1).Trim()
                    dr.Address = r.GetString(2).Trim()
                    dr.Delivery = String.Equals(r.GetString(3), "delivery", StringComparison.OrdinalIgnoreCase)
                    lammaCode = r.GetString(4).Trim()
                    status = r.GetInt32(5)
                End Using
            End Using
            If status = StatusDelivered OrElse status = StatusCancelled Then dr.Problems.Add("الأوردر " & FormatOrderNo(orderId) & " " & If(status = StatusDelivered, "اتسلّم قبل كده", "اتلغى")) : Return dr

            'Get Customer Code.
            dr.CustomerCode = FindRegisteredCustomer(cn, lammaCode, dr.Phone)
            If dr.CustomerCode <> "" Then
                Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL([Name],N'')) FROM dbo.Customer WHERE CustomerID=@C", cn)
                    cmd.Parameters.AddWithValue("@C", dr.CustomerCode)
                    Dim nm = cmd.ExecuteScalar()
                    If nm IsNot Nothing AndAlso nm IsNot DBNull.Value AndAlso Convert.ToString(nm).Trim() <> "" Then dr.CustomerName = Convert.ToString(nm).Trim()
                End Using
            End If

            'Get items
            Using cmd As New SqlCommand("
SELECT l.ProductName, l.ProductID, RTRIM(ISNULL(p.ProductCode,N'')) AS ProductCode, l.BaseQty,
       CASE WHEN l.ProductID IS NULL THEN 0 ELSE (SELECT ISNULL(SUM(m.SignedQty),0) FROM dbo.StockMovement m WHERE m.ProductID = l.ProductID) END AS Balance,
       l.CustomerRequestID
FROM dbo.WhatsAppOrderLine l LEFT JOIN dbo.Product p ON p.PID = l.ProductID
WHERE l.OrderID=@ID ORDER BY l.ID", cn)
                cmd.Parameters.AddWithValue("@ID", orderId)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        Dim name As String = Convert.ToString(rd("ProductName"))
                        ' Any non-NULL CustomerRequestID is skipped, including the -1 claim
                        ' marker, so lines being converted by ConvertLinesToRequests never reach
                        ' an invoice at the same time.
                        If rd("CustomerRequestID") IsNot DBNull.Value Then dr.Problems.Add(name & ": اتحول لطلب عميل") : Continue While
                        If rd("ProductID") Is DBNull.Value Then dr.Problems.Add(name & ": مش متسجل في كارت الأصناف") : Continue While
                        Dim baseQty As Decimal = Convert.ToDecimal(rd("BaseQty"))
                        Dim bal As Decimal = Convert.ToDecimal(rd("Balance"))
                        If bal <= 0 Then dr.Problems.Add(name & ": مفيش رصيد") : Continue While
                        ' An item is capped at the stock on hand. Example: BaseQty 20 with balance
                        ' 12 adds an item of 12 and a problem message stating 12 of 20.
                        Dim take As Decimal = Math.Min(baseQty, bal)
                        dr.Items.Add(New CustomerRequestHelper.RequestInvoiceItem With {
                            .RequestID = 0, .ProductID = Convert.ToInt32(rd("ProductID")),
                            .ProductCode = Convert.ToString(rd("ProductCode")), .ProductName = name,
                            .BaseQty = take, .Balance = bal})
                        If bal < baseQty Then dr.Problems.Add(name & ": الرصيد " & bal.ToString("0.##") & " بس من " & baseQty.ToString("0.##"))
                    End While
                End Using
            End Using
        End Using
        Return dr
    End Function

    ''' <summary>
    ''' Returns the first CustomerID that equals the trimmed code. Failing that, it matches on
    ''' phone, and it returns "" when nothing matches. The SQL strips only spaces, '-' and '+' from
    ''' the stored numbers before taking their last ten digits, whereas OrderPhoneKey keeps only
    ''' digits, so stored numbers with other characters will not match.
    ''' </summary>
    Public Function FindRegisteredCustomer(ByVal cn As SqlConnection, ByVal lammaCode As String, ByVal phone As String) As String
        If Not String.IsNullOrWhiteSpace(lammaCode) Then
            Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(CustomerID) FROM dbo.Customer WHERE CustomerID=@C", cn)
                cmd.Parameters.AddWithValue("@C", lammaCode.Trim())
                Dim v = cmd.ExecuteScalar()
                If v IsNot Nothing AndAlso v IsNot DBNull.Value Then Return Convert.ToString(v).Trim()
            End Using
        End If
        Dim key As String = OrderPhoneKey(phone)
        ' Keys shorter than eight digits, such as "1234", are not matched at all, so a short
        ' number cannot pick an arbitrary customer.
        If key.Length < 8 Then Return ""
        ' Cash customer codes are excluded. A match on ContactNo ranks before a match on
        ' ContactNo2, and ties go to the lowest Customer ID.
        Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(CustomerID) FROM dbo.Customer WHERE RTRIM(CustomerID) NOT IN (" & CashCustomerHelper.CashCustomerCodesSqlList() & ") AND (RIGHT(REPLACE(REPLACE(REPLACE(ISNULL(ContactNo,N''),N' ',N''),N'-',N''),N'+',N''),10) = @Key OR RIGHT(REPLACE(REPLACE(REPLACE(ISNULL(ContactNo2,N''),N' ',N''),N'-',N''),N'+',N''),10) = @Key) ORDER BY CASE WHEN RIGHT(REPLACE(REPLACE(REPLACE(ISNULL(ContactNo,N''),N' ',N''),N'-',N''),N'+',N''),10) = @Key THEN 0 ELSE 1 END, ID", cn)
            cmd.Parameters.AddWithValue("@Key", key)
            Dim v = cmd.ExecuteScalar()
            Return If(v Is Nothing OrElse v Is DBNull.Value, "", Convert.ToString(v).Trim())
        End Using
    End Function

    ''' <summary>
    ''' Moves an order only from New to Opened; any other status is left as it is. IDs of 0 or less
    ''' are ignored, and every database error is swallowed, so callers get no feedback.
    ''' </summary>
    Public Sub MarkOpened(ByVal connectionString As String, ByVal orderId As Integer, ByVal actor As String)
        If orderId <= 0 Then Return
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("UPDATE dbo.WhatsAppOrder SET Status=@S, HandledBy=@By, HandledAt=GETDATE() WHERE ID=@ID AND Status=@New", cn)
                    cmd.Parameters.AddWithValue("@S", StatusOpened)
                    cmd.Parameters.AddWithValue("@New", StatusNew)
                    cmd.Parameters.AddWithValue("@By", DbText(actor))
                    cmd.Parameters.AddWithValue("@ID", orderId)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Records the invoice, the customer and the handler without changing Status. ISNULL keeps the
    ''' first OutForDeliveryAt when the call is repeated. Delivered and cancelled orders (status 3
    ''' and above) are not touched, and errors are swallowed.
    ''' </summary>
    Public Sub MarkOutForDelivery(ByVal connectionString As String, ByVal orderId As Integer, ByVal invoiceNo As String, ByVal customerCode As String, ByVal actor As String)
        If orderId <= 0 Then Return
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("UPDATE dbo.WhatsAppOrder SET OutForDeliveryAt=ISNULL(OutForDeliveryAt, GETDATE()), InvoiceNo=@Inv, CustomerCode=@C, HandledBy=@By, HandledAt=GETDATE() WHERE ID=@ID AND Status < @Done", cn)
                    cmd.Parameters.AddWithValue("@Inv", DbText(invoiceNo))
                    cmd.Parameters.AddWithValue("@C", DbText(customerCode))
                    cmd.Parameters.AddWithValue("@By", DbText(actor))
                    cmd.Parameters.AddWithValue("@ID", orderId)
                    cmd.Parameters.AddWithValue("@Done", StatusDelivered)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Marks orders delivered either by ID or by invoice number, and it returns early only when
    ''' both are missing. Example: orderId 0 with invoice "123" marks every undelivered, uncancelled
    ''' order whose InvoiceNo is "123" and that already has OutForDeliveryAt set. A blank invoice or
    ''' customer code leaves the stored value in place through ISNULL.
    ''' </summary>
    Public Sub MarkDelivered(ByVal connectionString As String, ByVal orderId As Integer, ByVal invoiceNo As String, ByVal customerCode As String, ByVal actor As String)
        If orderId <= 0 AndAlso String.IsNullOrWhiteSpace(invoiceNo) Then Return
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("UPDATE dbo.WhatsAppOrder SET Status=@Done, InvoiceNo=ISNULL(@Inv, InvoiceNo), CustomerCode=ISNULL(@C, CustomerCode), HandledBy=@By, HandledAt=GETDATE() WHERE Status < @Done AND (ID=@ID OR (@Inv IS NOT NULL AND InvoiceNo=@Inv AND OutForDeliveryAt IS NOT NULL))", cn)
                    cmd.Parameters.AddWithValue("@Done", StatusDelivered)
                    ' Both parameters are typed as NVarChar(50), matching the InvoiceNo and
                    ' CustomerCode columns, because DbText may pass DBNull.
                    cmd.Parameters.Add("@Inv", SqlDbType.NVarChar, 50).Value = DbText(invoiceNo)
                    cmd.Parameters.Add("@C", SqlDbType.NVarChar, 50).Value = DbText(customerCode)
                    cmd.Parameters.AddWithValue("@By", DbText(actor))
                    cmd.Parameters.AddWithValue("@ID", orderId)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns (LammaOrderId, stage, invoice number) for orders received in the last 30 days whose
    ''' computed stage differs from the stage recorded in LammaOrderStage. It writes nothing, so the
    ''' same rows come back until something updates LammaOrderStage. The inner join on lines leaves
    ''' out orders that have no lines.
    ''' </summary>
    Public Function LoadPendingStages(ByVal cn As SqlConnection) As List(Of Tuple(Of String, String, String))
        Dim res As New List(Of Tuple(Of String, String, String))()
        If Not IsInboxReady(cn) Then Return res
        ' Per order, r counts lines that are unconverted (NULL or the -1 claim marker), linked
        ' requests with status 0-2 (open) or 3 (delivered), and whether any open request is out
        ' for delivery. Stage is cancelled for status 4, and delivered for status 3 with no open
        ' requests. For status 2 with every line converted and none open, it is delivered if any
        ' request was delivered and cancelled otherwise. Otherwise it is out_for_delivery when the
        ' order or a request is out, and NULL (not reported) in all other cases.
        Using cmd As New SqlCommand("
WITH r AS (
    SELECT o.ID,
           SUM(CASE WHEN l.CustomerRequestID IS NULL OR l.CustomerRequestID < 0 THEN 1 ELSE 0 END) AS Unconverted,
           SUM(CASE WHEN cr.Status IN (0,1,2) THEN 1 ELSE 0 END) AS OpenRequests,
           SUM(CASE WHEN cr.Status = 3 THEN 1 ELSE 0 END) AS DeliveredRequests,
           MAX(CASE WHEN cr.Status IN (0,1,2) AND cr.OutForDeliveryAt IS NOT NULL THEN 1 ELSE 0 END) AS AnyRequestOut,
           MAX(ISNULL(cr.OutInvoiceNo, N'')) AS RequestInvoiceNo
    FROM dbo.WhatsAppOrder o
    JOIN dbo.WhatsAppOrderLine l ON l.OrderID = o.ID
    LEFT JOIN dbo.CustomerRequest cr ON cr.ID = l.CustomerRequestID
    WHERE o.ReceivedAt >= DATEADD(day, -30, GETDATE())
    GROUP BY o.ID),
s AS (
    SELECT o.LammaOrderId, CASE WHEN ISNULL(o.InvoiceNo, N'') <> N'' THEN o.InvoiceNo ELSE r.RequestInvoiceNo END AS InvoiceNo,
           CASE WHEN o.Status = 4 THEN N'cancelled'
                WHEN o.Status = 3 AND r.OpenRequests = 0 THEN N'delivered'
                WHEN o.Status = 2 AND r.Unconverted = 0 AND r.OpenRequests = 0 THEN
                     CASE WHEN r.DeliveredRequests > 0 THEN N'delivered' ELSE N'cancelled' END
                WHEN o.OutForDeliveryAt IS NOT NULL OR r.AnyRequestOut = 1 THEN N'out_for_delivery' END AS Stage
    FROM dbo.WhatsAppOrder o JOIN r ON r.ID = o.ID)
SELECT s.LammaOrderId, s.Stage, s.InvoiceNo FROM s LEFT JOIN dbo.LammaOrderStage p ON p.LammaOrderId = s.LammaOrderId
WHERE s.Stage IS NOT NULL AND (p.Stage IS NULL OR p.Stage <> s.Stage)", cn)
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    ' The invoice column is never NULL here, because the query falls back to the
                    ' request invoice number, which ISNULL already turned into '' at worst.
                    res.Add(Tuple.Create(rd.GetString(0), rd.GetString(1), rd.GetString(2)))
                End While
            End Using
        End Using
        Return res
    End Function

    ''' <summary>
    ''' Values outside 0-4 are shown as their plain number instead of failing.
    ''' </summary>
    Public Function StatusText(ByVal status As Integer) As String
        Select Case status
            Case StatusNew : Return "جديد"
            Case StatusOpened : Return "اتفتح في فاتورة"
            Case StatusConverted : Return "اتحول طلبات"
            Case StatusDelivered : Return "اتسلّم"
            Case StatusCancelled : Return "اتلغى"
            Case Else : Return status.ToString()
        End Select
    End Function

    ''' <summary>
    ''' statusFilter -2 returns every order, -1 returns the open ones (0-2), and any other value
    ''' matches exactly. days 0 means no date limit; otherwise the range starts at midnight that
    ''' many days back. The first connection only checks readiness, so an upgraded database is
    ''' required before the claim helper runs.
    ''' </summary>
    Public Function LoadOrders(ByVal connectionString As String, ByVal statusFilter As Integer, ByVal search As String, ByVal days As Integer) As DataTable
        Dim table As New DataTable()
        ' This default is replaced by the configured value before it is used.
        Dim claimMinutes As Integer = 5
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            If Not IsInboxReady(cn) Then Return table
        End Using
        WhatsAppOrderClaimHelper.EnsureClaimSchema(connectionString)
        claimMinutes = WhatsAppOrderClaimHelper.GetClaimMinutes(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Open orders are listed first, newest first inside each group. HeldNow is 1 only when
            ' a PC name is set and its heartbeat is newer than claimMinutes. MissingCount counts
            ' lines that were unavailable at receipt and not yet turned into requests.
            Using cmd As New SqlCommand("
SELECT ISNULL(o.OpenedOnPC, N'') AS OpenedOnPC, DATEDIFF(minute, o.HandledAt, GETDATE()) AS OpenMinutes,
       CASE WHEN o.OpenedOnPC IS NOT NULL AND o.OpenedHeartbeatAt >= DATEADD(minute, -" & claimMinutes.ToString() & ", GETDATE()) THEN 1 ELSE 0 END AS HeldNow,
       o.ID, o.ReceivedAt, ISNULL(o.ContactName,N'') AS ContactName, ISNULL(o.Phone,N'') AS Phone,
       ISNULL(o.CustomerCode, ISNULL(o.LammaCustomerCode, N'')) AS CustomerCode,
       ISNULL(o.Fulfillment,N'') AS Fulfillment, ISNULL(o.Address,N'') AS Address, o.Status,
       ISNULL(o.InvoiceNo,N'') AS InvoiceNo, ISNULL(o.HandledBy,N'') AS HandledBy, ISNULL(o.CancelReason,N'') AS CancelReason,
       (SELECT COUNT(1) FROM dbo.WhatsAppOrderLine l WHERE l.OrderID = o.ID) AS LineCount,
       (SELECT COUNT(1) FROM dbo.WhatsAppOrderLine l WHERE l.OrderID = o.ID AND l.AvailableAtReceive = 0 AND l.CustomerRequestID IS NULL) AS MissingCount
FROM dbo.WhatsAppOrder o
WHERE (@Status = -2 OR (@Status = -1 AND o.Status IN (0,1,2)) OR o.Status = @Status)
  AND (@Days = 0 OR o.ReceivedAt >= DATEADD(day, -@Days, CAST(GETDATE() AS DATE)))
  AND (@Search = N'' OR o.ContactName LIKE N'%' + @Search + N'%' OR o.Phone LIKE N'%' + @Search + N'%'
       OR o.PhoneKey = @SearchKey OR CAST(o.ID AS NVARCHAR(20)) = @SearchNo
       OR ISNULL(o.CustomerCode,N'') = @Search OR ISNULL(o.InvoiceNo,N'') = @Search)
ORDER BY CASE WHEN o.Status IN (0,1,2) THEN 0 ELSE 1 END, o.ID DESC", cn)
                Dim q As String = (If(search, "")).Trim()
                ' Turns an order-number search into the bare ID: "w-0042" becomes "W-0042", then
                ' "0042", then "42", which matches CAST(o.ID) for ID 42.
                Dim qNo As String = q.ToUpperInvariant().Replace("W-", "").TrimStart("0"c)
                cmd.Parameters.AddWithValue("@Status", statusFilter)
                cmd.Parameters.AddWithValue("@Days", Math.Max(0, days))
                cmd.Parameters.AddWithValue("@Search", q)
                ' "#" acts as a value that never matches: PhoneKey holds only digits and a cast ID
                ' never contains "#", so a short or empty search disables these two conditions.
                cmd.Parameters.AddWithValue("@SearchKey", If(OrderPhoneKey(q).Length >= 8, OrderPhoneKey(q), "#"))
                cmd.Parameters.AddWithValue("@SearchNo", If(qNo = "", "#", qNo))
                Using rd = cmd.ExecuteReader()
                    table.Load(rd)
                End Using
            End Using
        End Using
        Return table
    End Function

    ''' <summary>
    ''' Lines holds the ID, ProductName, Qty, UnitName, BaseQty, AvailableAtReceive, ProductID,
    ''' Balance (NULL for unmatched lines) and CustomerRequestID columns, which
    ''' ConvertLinesToRequests reads by name.
    ''' </summary>
    Public Class OrderDetails
        Public Property OrderId As Integer
        Public Property Status As Integer
        Public Property ContactName As String = ""
        Public Property Phone As String = ""
        Public Property Address As String = ""
        Public Property Note As String = ""
        Public Property Delivery As Boolean
        Public Property InvoiceNo As String = ""
        Public Property RegisteredCode As String = ""
        Public Property RegisteredName As String = ""
        Public Property Lines As New DataTable()
    End Class

    ''' <summary>
    ''' Returns Nothing for an unknown ID. The code used to find the registered customer prefers
    ''' CustomerCode, written by MarkOutForDelivery or MarkDelivered, over the code that arrived
    ''' with the order.
    ''' </summary>
    Public Function LoadOrderDetails(ByVal connectionString As String, ByVal orderId As Integer) As OrderDetails
        Dim d As New OrderDetails With {.OrderId = orderId}
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim lammaCode As String = ""
            Using cmd As New SqlCommand("SELECT Status, ISNULL(ContactName,N''), ISNULL(Phone,N''), ISNULL(Address,N''), ISNULL(Note,N''), ISNULL(Fulfillment,N''), ISNULL(InvoiceNo,N''), ISNULL(CustomerCode, ISNULL(LammaCustomerCode,N'')) FROM dbo.WhatsAppOrder WHERE ID=@ID", cn)
                cmd.Parameters.AddWithValue("@ID", orderId)
                Using rd = cmd.ExecuteReader()
                    If Not rd.Read() Then Return Nothing
                    d.Status = rd.GetInt32(0)
                    d.ContactName = rd.GetString(1)
                    d.Phone = rd.GetString(2)
                    d.Address = rd.GetString(3)
                    d.Note = rd.GetString(4)
                    d.Delivery = String.Equals(rd.GetString(5), "delivery", StringComparison.OrdinalIgnoreCase)
                    d.InvoiceNo = rd.GetString(6)
                    lammaCode = rd.GetString(7)
                End Using
            End Using
            d.RegisteredCode = FindRegisteredCustomer(cn, lammaCode, d.Phone)
            If d.RegisteredCode <> "" Then
                Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL([Name],N'')) FROM dbo.Customer WHERE CustomerID=@C", cn)
                    cmd.Parameters.AddWithValue("@C", d.RegisteredCode)
                    ' Convert.ToString turns a missing value into "", so RegisteredName is never
                    ' Nothing.
                    d.RegisteredName = Convert.ToString(cmd.ExecuteScalar())
                End Using
            End If
            Using cmd As New SqlCommand("
SELECT l.ID, l.ProductName, l.Qty, ISNULL(l.UnitName,N'') AS UnitName, l.BaseQty, l.AvailableAtReceive, l.ProductID,
       CASE WHEN l.ProductID IS NULL THEN NULL ELSE (SELECT ISNULL(SUM(m.SignedQty),0) FROM dbo.StockMovement m WHERE m.ProductID = l.ProductID) END AS Balance,
       l.CustomerRequestID
FROM dbo.WhatsAppOrderLine l WHERE l.OrderID=@ID ORDER BY l.ID", cn)
                cmd.Parameters.AddWithValue("@ID", orderId)
                Using rd = cmd.ExecuteReader()
                    d.Lines.Load(rd)
                End Using
            End Using
        End Using
        Return d
    End Function

    ''' <summary>
    ''' Returns how many lines became customer requests, plus readable problems for the lines that
    ''' did not. Each selected line is claimed in the database before its request is saved, so two
    ''' machines cannot convert the same line. The order moves up to Converted only when at least
    ''' one line succeeded.
    ''' </summary>
    Public Function ConvertLinesToRequests(ByVal connectionString As String, ByVal orderId As Integer, ByVal lineIds As IEnumerable(Of Integer), ByVal actor As String) As Tuple(Of Integer, List(Of String))
        Dim problems As New List(Of String)()
        Dim done As Integer = 0
        Dim det = LoadOrderDetails(connectionString, orderId)
        If det Is Nothing Then problems.Add("الأوردر مش موجود") : Return Tuple.Create(0, problems)
        If det.Status = StatusDelivered OrElse det.Status = StatusCancelled Then problems.Add("الأوردر " & StatusText(det.Status)) : Return Tuple.Create(0, problems)

        ' The loop walks this order's own lines, so IDs that belong to other orders are silently
        ' ignored.
        Dim ids As New HashSet(Of Integer)(lineIds)
        Dim note As String = "من أوردر واتساب " & FormatOrderNo(orderId) & " — " & If(det.Delivery, "توصيل" & If(det.Address <> "", ": " & det.Address, ""), "استلام من الصيدلية") & If(det.Note <> "", " — " & det.Note, "")
        ' The note is cut to 500 characters, and the same note is attached to every request
        ' created in this call.
        If note.Length > 500 Then note = note.Substring(0, 500)
        Dim createdOrderNo As Integer? = Nothing

        ' These rows are a snapshot taken when the details were loaded. ClaimLine checks
        ' CustomerRequestID again in the database before anything is saved.
        For Each dr As DataRow In det.Lines.Rows
            Dim lineId As Integer = Convert.ToInt32(dr("ID"))
            If Not ids.Contains(lineId) Then Continue For
            Dim name As String = Convert.ToString(dr("ProductName"))
            If dr("CustomerRequestID") IsNot DBNull.Value Then problems.Add(name & ": اتحول قبل كده") : Continue For
            ' The claim fails when another process set CustomerRequestID after the snapshot was
            ' taken.
            If Not ClaimLine(connectionString, lineId) Then problems.Add(name & ": جهاز تاني حوّله دلوقتي") : Continue For
            Try
                Dim reqId As Integer = CustomerRequestHelper.SaveCustomerRequest(connectionString, New CustomerRequestHelper.CustomerRequestInput With {
                    .OrderNo = createdOrderNo,
                    .Source = SourceWhatsAppOrdersScreen,
                    .CustomerCode = If(det.RegisteredCode, ""),
                    .CustomerName = If(det.RegisteredName <> "", det.RegisteredName, det.ContactName),
                    .Phone = det.Phone,
                    .ProductID = If(dr("ProductID") IsNot DBNull.Value, CType(Convert.ToInt32(dr("ProductID")), Integer?), Nothing),
                    .ProductName = name,
                    .RequestedBaseQty = Convert.ToDecimal(dr("BaseQty")),
                    .Notes = note,
                    .SkipShortageNotebook = (dr("Balance") IsNot DBNull.Value AndAlso Convert.ToDecimal(dr("Balance")) >= Convert.ToDecimal(dr("BaseQty")))}, actor)
                ' A non-positive ID is turned into an exception so that the Catch block below
                ' releases the claim.
                If reqId <= 0 Then Throw New InvalidOperationException("ما اتسجلش")
                ' The first saved request's ID becomes the OrderNo of the later requests in this
                ' call. Example: requests 501 and 502 are created, and the second one gets OrderNo
                ' 501.
                If Not createdOrderNo.HasValue Then createdOrderNo = reqId
                SetLineRequest(connectionString, lineId, reqId)
                done += 1
            Catch ex As Exception
                ' Puts the line back to NULL after a failed save or link, which frees the claim so
                ' the line can be converted again later.
                Try
                    SetLineRequest(connectionString, lineId, Nothing)
                Catch relEx As Exception
                    problems.Add(name & ": " & relEx.Message)
                End Try
                problems.Add(name & ": " & ex.Message)
            End Try
        Next

        ' "Status < @S" moves only New or Opened orders up to Converted; it never moves an order
        ' down.
        If done > 0 Then
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("UPDATE dbo.WhatsAppOrder SET Status=@S, HandledBy=@By, HandledAt=GETDATE() WHERE ID=@ID AND Status < @S", cn)
                    cmd.Parameters.AddWithValue("@S", StatusConverted)
                    cmd.Parameters.AddWithValue("@By", DbText(actor))
                    cmd.Parameters.AddWithValue("@ID", orderId)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End If
        Return Tuple.Create(done, problems)
    End Function

    ''' <summary>
    ''' Returns "" on success, or a readable message. A product code match wins over a barcode
    ''' match, and blank inputs are excluded by the "&lt;&gt; N''" tests. Linking is refused for
    ''' delivered or cancelled orders and for lines already turned into requests. BaseQty is
    ''' recomputed with the same unit rules as RecordOrder, while AvailableAtReceive keeps its value
    ''' from receipt time.
    ''' </summary>
    Public Function LinkLineToProduct(ByVal connectionString As String, ByVal lineId As Integer, ByVal productCode As String, ByVal barcode As String) As String
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim pid As Integer = 0
            Dim pName As String = ""
            Using cmd As New SqlCommand("SELECT TOP 1 PID, RTRIM(ISNULL(ProductName,N'')) FROM dbo.Product WHERE (@C <> N'' AND RTRIM(ProductCode)=@C) OR (@B <> N'' AND RTRIM(ISNULL(Barcode,N''))=@B) ORDER BY CASE WHEN RTRIM(ProductCode)=@C THEN 0 ELSE 1 END", cn)
                cmd.Parameters.AddWithValue("@C", (If(productCode, "")).Trim())
                cmd.Parameters.AddWithValue("@B", (If(barcode, "")).Trim())
                Using rd = cmd.ExecuteReader()
                    ' Only the first row is read, which is the code match when there is one.
                    If rd.Read() Then pid = rd.GetInt32(0) : pName = rd.GetString(1)
                End Using
            End Using
            If pid <= 0 Then Return "الصنف مش موجود في الكارت."
            Dim qty As Decimal = 1D
            Dim unitName As String = ""
            Using cmd As New SqlCommand("SELECT l.Qty, ISNULL(l.UnitName,N''), o.Status, l.CustomerRequestID FROM dbo.WhatsAppOrderLine l JOIN dbo.WhatsAppOrder o ON o.ID = l.OrderID WHERE l.ID=@ID", cn)
                cmd.Parameters.AddWithValue("@ID", lineId)
                Using rd = cmd.ExecuteReader()
                    If Not rd.Read() Then Return "السطر مش موجود."
                    If rd.GetInt32(2) > StatusConverted Then Return "الأوردر " & StatusText(rd.GetInt32(2)) & "."
                    If Not rd.IsDBNull(3) Then Return "السطر ده اتحول لطلب عميل — عدّل الطلب من شاشة طلبات العملاء."
                    qty = rd.GetDecimal(0)
                    unitName = rd.GetString(1)
                End Using
            End Using
            Dim pu = ProductUnitHelper.LoadProductUnitInfo(pid)
            Dim lvl As Integer = If(unitName <> "", ProductUnitHelper.GetLevelByUnitName(pu, unitName), 0)
            If lvl < 1 OrElse lvl > 3 Then lvl = ProductUnitHelper.LevelStringToInt(pu.DefaultSalesUnit)
            If lvl < 1 OrElse lvl > 3 Then lvl = 1
            Dim factor As Decimal = ProductUnitHelper.GetFactorToSmall(pu, lvl)
            Dim baseQty As Decimal = qty * If(factor > 0, factor, 1D)
            ' "CustomerRequestID IS NULL" makes the update lose to a conversion that claimed the
            ' line after the check above, and that case returns the message below.
            Using cmd As New SqlCommand("UPDATE dbo.WhatsAppOrderLine SET ProductID=@P, ProductName=@N, UnitLevel=@L, BaseQty=@B WHERE ID=@ID AND CustomerRequestID IS NULL", cn)
                cmd.Parameters.AddWithValue("@P", pid)
                cmd.Parameters.AddWithValue("@N", Cut(pName, 250))
                cmd.Parameters.AddWithValue("@L", lvl)
                cmd.Parameters.Add("@B", SqlDbType.Decimal).Value = baseQty
                cmd.Parameters("@B").Precision = 18 : cmd.Parameters("@B").Scale = 4
                cmd.Parameters.AddWithValue("@ID", lineId)
                If cmd.ExecuteNonQuery() <> 1 Then Return "السطر اتحول لطلب عميل من جهاز تاني."
            End Using
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Marks the line with -1 only when it is still NULL, so exactly one caller gets True.
    ''' LoadInvoiceDraft skips the -1 marker as already converted, while LoadPendingStages still
    ''' counts it as unconverted.
    ''' </summary>
    Private Function ClaimLine(ByVal connectionString As String, ByVal lineId As Integer) As Boolean
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("UPDATE dbo.WhatsAppOrderLine SET CustomerRequestID=-1 WHERE ID=@ID AND CustomerRequestID IS NULL", cn)
                cmd.Parameters.AddWithValue("@ID", lineId)
                Return cmd.ExecuteNonQuery() = 1
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Writes the value unconditionally: a request ID links the line, and Nothing writes NULL,
    ''' which releases a claim. Errors reach the caller.
    ''' </summary>
    Private Sub SetLineRequest(ByVal connectionString As String, ByVal lineId As Integer, ByVal requestId As Integer?)
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("UPDATE dbo.WhatsAppOrderLine SET CustomerRequestID=@R WHERE ID=@ID", cn)
                    cmd.Parameters.AddWithValue("@R", If(requestId.HasValue, CType(requestId.Value, Object), DBNull.Value))
                    cmd.Parameters.AddWithValue("@ID", lineId)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' True only when exactly one row changed, so an unknown ID or an order already delivered or
    ''' cancelled gives False. The reason is cut to 300 characters, and a blank one is stored as
    ''' NULL. Unlike the Mark procedures, database errors are not caught here. Requests already
    ''' created from the order's lines are left as they are.
    ''' </summary>
    Public Function CancelOrder(ByVal connectionString As String, ByVal orderId As Integer, ByVal reason As String, ByVal actor As String) As Boolean
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("UPDATE dbo.WhatsAppOrder SET Status=@S, CancelReason=@R, HandledBy=@By, HandledAt=GETDATE() WHERE ID=@ID AND Status < @Done", cn)
                cmd.Parameters.AddWithValue("@S", StatusCancelled)
                cmd.Parameters.AddWithValue("@R", DbText(Cut(If(reason, ""), 300)))
                cmd.Parameters.AddWithValue("@By", DbText(actor))
                cmd.Parameters.AddWithValue("@ID", orderId)
                cmd.Parameters.AddWithValue("@Done", StatusDelivered)
                Return cmd.ExecuteNonQuery() = 1
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Blank or null text becomes DBNull, so empty inputs are stored as NULL; other text is stored
    ''' trimmed.
    ''' </summary>
    Private Function DbText(ByVal value As String) As Object
        If String.IsNullOrWhiteSpace(value) Then Return DBNull.Value
        Return value.Trim()
    End Function

    ''' <summary>
    ''' Null becomes "". Longer text keeps only its first characters, so Cut("abcdef", 4) gives
    ''' "abcd".
    ''' </summary>
    Private Function Cut(ByVal value As String, ByVal length As Integer) As String
        If value Is Nothing Then Return ""
        Return If(value.Length > length, value.Substring(0, length), value)
    End Function

End Module

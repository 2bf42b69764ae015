' Keeps the purchase-order history in SQL Server and turns it into DataTables for display.
' WhatsApp and other messaged orders are stored as rows in WhatsAppPurchaseOrderHistory:
' BeginWhatsAppOrder inserts a row and returns its id, and CompleteWhatsAppOrder later overwrites
' its status. Online orders are stored as JSON payloads in OnlinePurchaseOrderHistory,
' deduplicated by a hash key. EnsureHistory is idempotent and is run before most reads and writes,
' so both tables and their later-added columns exist first. LoadPurchaseOrders syncs the online
' tracking history, then merges both tables into one grid table.
Imports Newtonsoft.Json
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Public Module PurchaseOrderHistory
    ''' <summary>
    ''' Reads the column list of dbo.Companies_Vendor first, so the query adapts to whichever name
    ''' column the table has. On any mismatch it returns the empty two-column table rather than
    ''' throwing.
    ''' </summary>
    Public Function LoadOrderProducerCompanies() As DataTable
        Dim table As New DataTable()
        table.Columns.Add("LookupID", GetType(String))
        table.Columns.Add("LookupName", GetType(String))
        Using con As New SqlClient.SqlConnection(cs)
            con.Open()
            Dim columns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Using cmd As New SqlClient.SqlCommand("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA='dbo' AND TABLE_NAME='Companies_Vendor'", con)
                Using reader = cmd.ExecuteReader()
                    Do While reader.Read()
                        columns.Add(reader.GetString(0))
                    Loop
                End Using
            End Using
            ' With no ID column there is nothing to key lookups on, so the caller gets zero rows.
            If Not columns.Contains("ID") Then Return table
            Dim nameColumn = ""
            ' Candidates are tried in this order, and the first one present wins. A table with
            ' both Name and VendorName uses Name.
            For Each candidate In {"Name", "CompanyName", "VendorName", "ProducerName"}
                If columns.Contains(candidate) Then
                    nameColumn = candidate
                    Exit For
                End If
            Next
            If nameColumn = "" Then Return table
            ' The bracketed column name can only be one of the fixed candidates above, never
            ' caller input.
            Using cmd As New SqlClient.SqlCommand("SELECT ID,[" & nameColumn & "] FROM dbo.Companies_Vendor", con)
                Using reader = cmd.ExecuteReader()
                    Do While reader.Read()
                        table.Rows.Add(Convert.ToString(reader(0)), Convert.ToString(reader(1)))
                    Loop
                End Using
            End Using
        End Using
        Return table
    End Function

    ''' <summary>
    ''' Prefers the structured JSON item list and falls back to parsing the legacy message text only
    ''' when the JSON is blank, null or an empty array.
    ''' </summary>
    Public Function OrderItemsTable(json As String, legacyText As String) As DataTable
        Dim table As New DataTable()
        For Each column In {"الكود الداخلي", "اسم الصنف", "الكمية المطلوبة", "الوحدة", "سعر البيع", "نوع الصنف", "الكود الدولي", "الشركة المنتجة"}
            ' Only the quantity and selling-price columns are Decimal; every other caption holds
            ' text.
            table.Columns.Add(column, If(column = "الكمية المطلوبة" OrElse column = "سعر البيع", GetType(Decimal), GetType(String)))
        Next
        Dim items As List(Of PurchaseOrderItemSnapshot) = Nothing
        If Not String.IsNullOrWhiteSpace(json) Then items = JsonConvert.DeserializeObject(Of List(Of PurchaseOrderItemSnapshot))(json)
        If items Is Nothing OrElse items.Count = 0 Then
            items = New List(Of PurchaseOrderItemSnapshot)()
            ' Both Windows and Unix line endings are split on, and blank lines are dropped before
            ' matching.
            For Each rawLine In legacyText.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim line = rawLine.Trim()
                ' The first pattern reads lines like "*(3 box)* Item A", giving qty 3, unit "box"
                ' and name "Item A"; the lazy unit group stops at the first ")*".
                Dim match = System.Text.RegularExpressions.Regex.Match(line, "^\*\((?<qty>[\d.,]+)\s*(?<unit>.*?)\)\*\s*(?<name>.+)$")
                ' The second pattern reads "5 × Item B", giving qty 5 and name "Item B". It has no
                ' unit group, so Groups("unit").Value is an empty string. Lines matching neither
                ' pattern are skipped.
                If Not match.Success Then match = System.Text.RegularExpressions.Regex.Match(line, "^(?<qty>[\d.,]+)\s*×\s*(?<name>.+)$")
                ' Decimal.Parse uses the current culture, so how "," and "." in the quantity are
                ' read depends on that culture. A quantity that fails to parse throws. Legacy
                ' items carry only name, unit and quantity, so their other columns stay empty.
                If match.Success Then items.Add(New PurchaseOrderItemSnapshot() With {.name = match.Groups("name").Value, .unit = match.Groups("unit").Value, .quantity = Decimal.Parse(match.Groups("qty").Value)})
            Next
        End If
        For Each item In items
            ' A missing selling price becomes DBNull because the Decimal column cannot hold
            ' Nothing.
            table.Rows.Add(item.code, item.name, item.quantity, item.unit, If(item.selling_price.HasValue, CType(item.selling_price.Value, Object), DBNull.Value), item.product_type, item.barcode, item.manufacturer)
        Next
        Return table
    End Function

    ''' <summary>
    ''' Shows any schema error to the user and returns False instead of propagating it, so callers
    ''' can just test the result.
    ''' </summary>
    Public Function EnsurePurchaseOrderSchema(connectionString As String) As Boolean
        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                EnsureHistory(connection)
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز سجل طلبات الشراء." & vbCrLf & ex.Message, "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Every statement is guarded by OBJECT_ID or COL_LENGTH, so repeated calls change nothing.
    ''' Tables are created before the ALTERs, which need them to exist.
    ''' </summary>
    Private Sub EnsureHistory(connection As SqlClient.SqlConnection)
        Using command As New SqlClient.SqlCommand("IF OBJECT_ID(N'dbo.OnlinePurchaseOrderHistory',N'U') IS NULL CREATE TABLE dbo.OnlinePurchaseOrderHistory (HistoryKey VARCHAR(64) NOT NULL PRIMARY KEY, CreatedAt DATETIME2 NOT NULL, Payload NVARCHAR(MAX) NOT NULL);", connection)
            command.ExecuteNonQuery()
        End Using
        Using command As New SqlClient.SqlCommand("IF OBJECT_ID(N'dbo.WhatsAppPurchaseOrderHistory', N'U') IS NULL CREATE TABLE dbo.WhatsAppPurchaseOrderHistory (OrderID INT IDENTITY(1,1) PRIMARY KEY, CreatedAt DATETIME NOT NULL DEFAULT(GETDATE()), SupplierName NVARCHAR(250) NOT NULL, Mobile NVARCHAR(100) NOT NULL, ItemCount INT NOT NULL, StatusText NVARCHAR(250) NOT NULL, MessageText NVARCHAR(MAX) NOT NULL, UserName NVARCHAR(150) NOT NULL);", connection)
            command.ExecuteNonQuery()
        End Using
        ' SourceName is NOT NULL, so it is added with a named default; rows that existed before
        ' the column get the default source label.
        For Each sql As String In {"IF COL_LENGTH('dbo.WhatsAppPurchaseOrderHistory','SourceName') IS NULL ALTER TABLE dbo.WhatsAppPurchaseOrderHistory ADD SourceName NVARCHAR(50) NOT NULL CONSTRAINT DF_WhatsAppPurchaseOrder_Source DEFAULT(N'واتس اب');",
                         "IF COL_LENGTH('dbo.WhatsAppPurchaseOrderHistory','EstimatedTotal') IS NULL ALTER TABLE dbo.WhatsAppPurchaseOrderHistory ADD EstimatedTotal DECIMAL(18,2) NULL;"}
            Using command As New SqlClient.SqlCommand(sql, connection)
                command.ExecuteNonQuery()
            End Using
        Next
        Using command As New SqlClient.SqlCommand("IF COL_LENGTH('dbo.WhatsAppPurchaseOrderHistory','ItemsJson') IS NULL ALTER TABLE dbo.WhatsAppPurchaseOrderHistory ADD ItemsJson NVARCHAR(MAX) NULL;", connection)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' CreatedAt is left to the column's GETDATE() default, and OUTPUT INSERTED.OrderID returns the
    ''' new identity in the same round trip. The default status marks the send as started but
    ''' unconfirmed until CompleteWhatsAppOrder replaces it.
    ''' </summary>
    Public Function BeginWhatsAppOrder(supplier As String, mobile As String, count As Integer, message As String, Optional estimatedTotal As Decimal? = Nothing, Optional sourceName As String = "واتس اب", Optional status As String = "بدأ الإرسال - النتيجة غير مؤكدة", Optional items As List(Of PurchaseOrderItemSnapshot) = Nothing) As Integer
        Using connection As New SqlClient.SqlConnection(cs)
            connection.Open()
            EnsureHistory(connection)
            Using command As New SqlClient.SqlCommand("INSERT INTO dbo.WhatsAppPurchaseOrderHistory (SupplierName,Mobile,ItemCount,StatusText,MessageText,UserName,SourceName,EstimatedTotal,ItemsJson) OUTPUT INSERTED.OrderID VALUES (@supplier,@mobile,@count,@status,@message,@user,@source,@total,@items)", connection)
                ' Items are stored as a JSON list only when given; otherwise ItemsJson is NULL.
                ' Parameters are named, so the order they are added in does not matter.
                command.Parameters.AddWithValue("@items", If(items Is Nothing, CType(DBNull.Value, Object), CType(JsonConvert.SerializeObject(items), Object)))
                command.Parameters.AddWithValue("@source", sourceName)
                command.Parameters.AddWithValue("@status", status)
                command.Parameters.AddWithValue("@total", If(estimatedTotal.HasValue, CType(estimatedTotal.Value, Object), DBNull.Value))
                command.Parameters.AddWithValue("@supplier", supplier)
                command.Parameters.AddWithValue("@mobile", mobile)
                command.Parameters.AddWithValue("@count", count)
                command.Parameters.AddWithValue("@message", message)
                command.Parameters.AddWithValue("@user", CurrentOrderUser())
                Return CInt(command.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Does not call EnsureHistory and relies on the table already existing from
    ''' BeginWhatsAppOrder. An unknown id updates zero rows without error.
    ''' </summary>
    Public Sub CompleteWhatsAppOrder(id As Integer, status As String)
        Using connection As New SqlClient.SqlConnection(cs)
            connection.Open()
            Using command As New SqlClient.SqlCommand("UPDATE dbo.WhatsAppPurchaseOrderHistory SET StatusText=@status WHERE OrderID=@id", connection)
                command.Parameters.AddWithValue("@status", status)
                command.Parameters.AddWithValue("@id", id)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub SaveOnlineOrder(entry As AumetOrderTrackingInfo)
        ' The key covers the timestamp in round-trip "O" format, the pharmacy, the bulk order and
        ' the raw JSON. Re-saving an identical entry reproduces the key, while any change in
        ' RawJson yields a new row.
        Dim rawKey = entry.CreatedAt.ToString("O", CultureInfo.InvariantCulture) & "|" & entry.PharmacyId.ToString() & "|" & entry.BulkOrderId & "|" & entry.RawJson
        Dim key As String
        Using sha As SHA256 = SHA256.Create()
            ' A SHA-256 digest is 32 bytes. The hyphen-stripped hex is 64 characters, exactly the
            ' VARCHAR(64) size of HistoryKey.
            key = BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(rawKey))).Replace("-", "")
        End Using
        Using connection As New SqlClient.SqlConnection(cs)
            connection.Open()
            EnsureHistory(connection)
            ' UPDLOCK,HOLDLOCK keep the existence check and the insert atomic, so two concurrent
            ' saves of the same entry insert one row and neither hits the primary-key violation.
            Using command As New SqlClient.SqlCommand("INSERT INTO dbo.OnlinePurchaseOrderHistory (HistoryKey,CreatedAt,Payload) SELECT @key,@date,@payload WHERE NOT EXISTS (SELECT 1 FROM dbo.OnlinePurchaseOrderHistory WITH (UPDLOCK,HOLDLOCK) WHERE HistoryKey=@key);", connection)
                command.Parameters.AddWithValue("@key", key)
                command.Parameters.AddWithValue("@date", entry.CreatedAt)
                command.Parameters.AddWithValue("@payload", JsonConvert.SerializeObject(entry))
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns the trimmed user label of the first open frmMainMenu, or an empty string when no
    ''' such form is open.
    ''' </summary>
    Public Function CurrentOrderUser() As String
        For Each form As Form In Application.OpenForms
            Dim main = TryCast(form, frmMainMenu)
            If main IsNot Nothing Then Return main.lblUser.Text.Trim()
        Next
        Return ""
    End Function

    Public Function LoadPurchaseOrders() As DataTable
        ' Every load first copies the service's tracking history into the database. Earlier
        ' entries stay stored even if the service stops returning them.
        For Each item In AumetOnlineOrderService.LoadOrderTrackingHistory()
            SaveOnlineOrder(item)
        Next
        Dim table As New DataTable()
        table.Columns.Add("Reference", GetType(String))
        table.Columns.Add("CreatedAt", GetType(Date))
        table.Columns.Add("Source", GetType(String))
        table.Columns.Add("Supplier", GetType(String))
        table.Columns.Add("Mobile", GetType(String))
        table.Columns.Add("ItemCount", GetType(Integer))
        table.Columns.Add("Status", GetType(String))
        table.Columns.Add("UserName", GetType(String))
        table.Columns.Add("Details", GetType(String))
        table.Columns.Add("EstimatedTotal", GetType(Decimal))
        table.Columns.Add("ItemsJson", GetType(String))

        Using connection As New SqlClient.SqlConnection(cs)
            connection.Open()
            EnsureHistory(connection)
            Using command As New SqlClient.SqlCommand("SELECT * FROM dbo.WhatsAppPurchaseOrderHistory ORDER BY CreatedAt DESC, OrderID DESC", connection)
                Using reader = command.ExecuteReader()
                    Do While reader.Read()
                        ' The reference prefix follows SourceName: two specific source labels map
                        ' to "IS-" and "AT-", and anything else gets "WA-". OrderID 17 with the
                        ' default source becomes "WA-17". MessageText fills Details, and NULL
                        ' totals or items pass through as DBNull.
                        table.Rows.Add( _
                        If(reader("SourceName").ToString() = "ابن سينا", "IS-", If(reader("SourceName").ToString() = "أوميت (الأداة)", "AT-", "WA-")) & reader("OrderID").ToString(), reader("CreatedAt"), reader("SourceName"),
                            reader("SupplierName"), reader("Mobile"), reader("ItemCount"), reader("StatusText"),
                            reader("UserName"), reader("MessageText"), reader("EstimatedTotal"),
                            reader("ItemsJson"))
                    Loop
                End Using
            End Using
        End Using

        ' Payloads are read into a list first and rows are added afterwards. Online rows are
        ' therefore appended after all message rows, and each block is sorted newest-first only
        ' within itself.
        Dim onlineItems As New List(Of AumetOrderTrackingInfo)()
        Using connection As New SqlClient.SqlConnection(cs)
            connection.Open()
            Using command As New SqlClient.SqlCommand("SELECT Payload FROM dbo.OnlinePurchaseOrderHistory ORDER BY CreatedAt DESC", connection)
                Using reader = command.ExecuteReader()
                    Do While reader.Read()
                        Dim item = JsonConvert.DeserializeObject(Of AumetOrderTrackingInfo)(reader.GetString(0))
                        ' Payloads that deserialize to Nothing are skipped.
                        If item IsNot Nothing Then onlineItems.Add(item)
                    Loop
                End Using
            End Using
        End Using
        For Each item In onlineItems
            ' Online orders have no mobile number. Details joins the items text, message and
            ' redirect URL with line breaks, and the item list is re-serialized so both row kinds
            ' expose ItemsJson the same way.
            table.Rows.Add(item.BulkOrderId, item.CreatedAt, "أون لاين", If(item.SupplierNames, ""), "", item.ProductCount, item.StatusText, If(item.UserName, ""), item.ItemsText & vbCrLf & item.Message & vbCrLf & item.RedirectUrl, If(item.EstimatedTotal.HasValue, CType(item.EstimatedTotal.Value, Object), DBNull.Value), JsonConvert.SerializeObject(item.Items))
        Next
        For Each row As DataRow In table.Rows
            ' Blank user names, or ones equal to a fixed placeholder value, are shown as the
            ' current user. This changes only the returned table, not the stored rows.
            If String.IsNullOrWhiteSpace(Convert.ToString(row("UserName"))) OrElse Convert.ToString(row("UserName")).Trim() = "اسم المستخدم" Then row("UserName") = CurrentOrderUser()
        Next
        Return table
    End Function
End Module

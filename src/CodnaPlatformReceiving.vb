' Stores goods received from external platforms in SQL Server and passes them into the regular
' purchase-entry screen. Each method that queries the database gets its connection from Open,
' which creates the link and receipt tables and their index on first use in the process. A
' platform's external supplier key is matched to a system supplier through a stored link or a
' name-similarity suggestion. A platform product is matched to a system product through a mapping
' table, an exact barcode or a manual search. Receipts are stored with their lines as JSON, and
' OpenPurchaseInvoice fills a new purchase form with the chosen supplier and lines.
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Linq
Imports Newtonsoft.Json

''' <summary>استلام أصناف المنصات ضمن فاتورة مشتريات عادية — كالموردين السابقين.</summary>
Public NotInheritable Class CodnaPlatformReceiving

    Public Const PlatformAumet As String = "aumet"
    Const LinkTable As String = "dbo.FenvizoSupplierPlatformLink"
    Const ReceiptTable As String = "dbo.FenvizoPlatformReceipt"
    ''' <summary>
    ''' Shared across the process. It is set only after every schema statement succeeds, so later
    ''' Open calls skip them; after a failure it stays False and the next Open tries again.
    ''' </summary>
    Private Shared schemaReady As Boolean = False

    ''' <summary>أسباب الخصم/الفرق التي تظهر للمستخدم في التسوية.</summary>
    Public Shared ReadOnly DiscrepancyReasons As String() = {
        "", "ناقص من المورد", "تالف", "صلاحية قريبة", "مرتجع للمورد",
        "صنف غلط", "سعر مختلف", "بونص مختلف"}

    ''' <summary>
    ''' The private constructor prevents instances; the class exposes only shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns an already opened connection that the caller owns and must dispose; every caller
    ''' here wraps it in Using.
    ''' </summary>
    Private Shared Function Open() As SqlConnection
        Dim cn As New SqlConnection(ModCS.cs) : cn.Open()
        If Not schemaReady Then
            Try
            ' Each statement is guarded by an existence check, so running them against a database
            ' that already has the tables and index changes nothing.
            For Each s As String In {
"IF OBJECT_ID(N'dbo.FenvizoSupplierPlatformLink',N'U') IS NULL CREATE TABLE dbo.FenvizoSupplierPlatformLink (Platform NVARCHAR(30) NOT NULL, ExternalKey NVARCHAR(100) NOT NULL, ExternalName NVARCHAR(250) NULL, SupplierID INT NOT NULL, UpdatedAt DATETIME NOT NULL CONSTRAINT DF_CodnaSupplierPlatformLink_UpdatedAt DEFAULT(GETDATE()), CONSTRAINT PK_CodnaSupplierPlatformLink PRIMARY KEY (Platform, ExternalKey));",
"IF OBJECT_ID(N'dbo.FenvizoPlatformReceipt',N'U') IS NULL CREATE TABLE dbo.FenvizoPlatformReceipt (ReceiptID INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Platform NVARCHAR(30) NOT NULL, OrderKey NVARCHAR(100) NOT NULL, SupplierID INT NULL, CreatedAt DATETIME NOT NULL CONSTRAINT DF_CodnaPlatformReceipt_CreatedAt DEFAULT(GETDATE()), UserName NVARCHAR(150) NULL, Status NVARCHAR(100) NOT NULL, LinesJson NVARCHAR(MAX) NOT NULL);",
"IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_CodnaPlatformReceipt_Order' AND object_id=OBJECT_ID(N'dbo.FenvizoPlatformReceipt')) CREATE INDEX IX_CodnaPlatformReceipt_Order ON dbo.FenvizoPlatformReceipt(Platform, OrderKey);"}
                Using c As New SqlCommand(s, cn) : c.ExecuteNonQuery() : End Using
            Next
            schemaReady = True
            Catch
                ' The connection is disposed before rethrowing because the caller never receives
                ' it and so cannot dispose it.
                cn.Dispose()
                Throw
            End Try
        End If
        Return cn
    End Function

    ''' <summary>كل موردي النظام (نفس قائمة واجهة استلام الموردين).</summary>
    Public Shared Function LoadSuppliers() As List(Of PlatformSupplier)
        Dim list As New List(Of PlatformSupplier)
        ' RTRIM and ISNULL turn NULL text columns into empty strings, so the GetString calls below
        ' never meet DBNull.
        Using cn = Open(), c As New SqlCommand("SELECT ID, RTRIM(ISNULL(SupplierID,'')), RTRIM(ISNULL(Name,'')), RTRIM(ISNULL(Address,'')), RTRIM(ISNULL(ContactNo,'')) FROM dbo.Supplier ORDER BY Name", cn)
            Using dr = c.ExecuteReader()
                While dr.Read()
                    list.Add(New PlatformSupplier() With {.Id = CInt(dr(0)), .Code = dr.GetString(1), .Name = dr.GetString(2), .Address = dr.GetString(3), .ContactNo = dr.GetString(4)})
                End While
            End Using
        End Using
        Return list
    End Function

    Public Shared Function FindLinkedSupplier(platform As String, externalKey As String) As Integer
        ' A blank key returns 0 without touching the database; 0 is also the result when no link
        ' row exists, so 0 means "not linked".
        If String.IsNullOrWhiteSpace(externalKey) Then Return 0
        Using cn = Open(), c As New SqlCommand("SELECT SupplierID FROM dbo.FenvizoSupplierPlatformLink WHERE Platform=@p AND ExternalKey=@k", cn)
            ' The key is trimmed here the same way SaveLink trims it before storing, so lookups
            ' match saved rows.
            c.Parameters.AddWithValue("@p", platform) : c.Parameters.AddWithValue("@k", externalKey.Trim())
            Dim v = c.ExecuteScalar()
            Return If(v Is Nothing OrElse IsDBNull(v), 0, CInt(v))
        End Using
    End Function

    Public Shared Sub SaveLink(platform As String, externalKey As String, externalName As String, supplierId As Integer)
        ' Does nothing for a blank key or a supplier id of 0 or less, so a link can never point to
        ' "no supplier".
        If String.IsNullOrWhiteSpace(externalKey) OrElse supplierId <= 0 Then Return
        ' Because the MERGE is keyed on the (Platform, ExternalKey) primary key, saving is an
        ' upsert. An existing link is repointed and its UpdatedAt refreshed; otherwise a new row
        ' is inserted. A Nothing name is stored as an empty string.
        Using cn = Open(), c As New SqlCommand("MERGE dbo.FenvizoSupplierPlatformLink AS t USING (SELECT @p AS Platform, @k AS ExternalKey) AS s ON t.Platform=s.Platform AND t.ExternalKey=s.ExternalKey WHEN MATCHED THEN UPDATE SET ExternalName=@n, SupplierID=@s, UpdatedAt=GETDATE() WHEN NOT MATCHED THEN INSERT (Platform, ExternalKey, ExternalName, SupplierID) VALUES (@p, @k, @n, @s);", cn)
            c.Parameters.AddWithValue("@p", platform) : c.Parameters.AddWithValue("@k", externalKey.Trim())
            c.Parameters.AddWithValue("@n", If(externalName, "")) : c.Parameters.AddWithValue("@s", supplierId)
            c.ExecuteNonQuery()
        End Using
    End Sub

    Public Shared Sub DeleteLink(platform As String, externalKey As String)
        Using cn = Open(), c As New SqlCommand("DELETE FROM dbo.FenvizoSupplierPlatformLink WHERE Platform=@p AND ExternalKey=@k", cn)
            c.Parameters.AddWithValue("@p", platform) : c.Parameters.AddWithValue("@k", externalKey) : c.ExecuteNonQuery()
        End Using
    End Sub

    Public Shared Function LoadLinks() As DataTable
        Dim dt As New DataTable()
        Using cn = Open(),
              da As New SqlDataAdapter("SELECT l.Platform, l.ExternalKey, l.ExternalName, l.SupplierID, RTRIM(ISNULL(s.Name,'')) AS SupplierName, l.UpdatedAt FROM dbo.FenvizoSupplierPlatformLink l LEFT JOIN dbo.Supplier s ON s.ID=l.SupplierID ORDER BY l.Platform, l.ExternalName", cn)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>اقتراح مورد بالتشابه (يتجاهل المورد "بدون").</summary>
    Public Shared Function SuggestSupplier(externalName As String, suppliers As IEnumerable(Of PlatformSupplier)) As PlatformSupplier
        ' Because bestScore starts at 0, a supplier can become best only with a positive score.
        ' The strict comparison keeps the earlier supplier on a tie.
        Dim best As PlatformSupplier = Nothing, bestScore As Double = 0
        For Each s In suppliers
            ' Suppliers whose name contains this marker text are never suggested, whatever their
            ' score.
            If s.Name.Contains("بدون") Then Continue For
            Dim sc = AumetMatchEngine.NameSimilarity(externalName, s.Name)
            If sc > bestScore Then bestScore = sc : best = s
        Next
        ' Only a score of at least 0.6 is returned: a best score of 0.55 yields Nothing, while 0.6
        ' returns that supplier.
        Return If(bestScore >= 0.6, best, Nothing)
    End Function

    Public Shared Function LoadReceipts(platform As String) As Dictionary(Of String, PlatformReceiptInfo)
        ' With the ordinal comparer, order keys that differ only in letter case are kept as
        ' separate entries.
        Dim map As New Dictionary(Of String, PlatformReceiptInfo)(StringComparer.Ordinal)
        Using cn = Open(), c As New SqlCommand("SELECT ReceiptID, OrderKey, CreatedAt, Status, ISNULL(SupplierID,0) FROM dbo.FenvizoPlatformReceipt WHERE Platform=@p ORDER BY ReceiptID", cn)
            c.Parameters.AddWithValue("@p", platform)
            Using dr = c.ExecuteReader()
                While dr.Read()
                    ' Rows arrive in ascending ReceiptID, and each one overwrites the entry for
                    ' its OrderKey. With receipts 4 and 9 for the same order, the map keeps 9. A
                    ' NULL SupplierID is read as 0.
                    map(dr.GetString(1)) = New PlatformReceiptInfo() With {.ReceiptId = dr.GetInt32(0), .CreatedAt = dr.GetDateTime(2), .Status = dr.GetString(3), .SupplierId = CInt(dr(4))}
                End While
            End Using
        End Using
        Return map
    End Function

    Public Shared Function SaveReceipt(platform As String, orderKey As String, supplierId As Integer, status As String, lines As List(Of PlatformReceiptLine)) As Integer
        Using cn = Open(), c As New SqlCommand("INSERT INTO dbo.FenvizoPlatformReceipt (Platform, OrderKey, SupplierID, UserName, Status, LinesJson) OUTPUT INSERTED.ReceiptID VALUES (@p, @k, @s, @u, @st, @j)", cn)
            c.Parameters.AddWithValue("@p", platform) : c.Parameters.AddWithValue("@k", orderKey)
            ' A supplier id of 0 or less is stored as NULL; LoadReceipts reads it back as 0.
            c.Parameters.AddWithValue("@s", If(supplierId > 0, CType(supplierId, Object), DBNull.Value))
            c.Parameters.AddWithValue("@u", PurchaseOrderHistory.CurrentOrderUser()) : c.Parameters.AddWithValue("@st", status)
            ' The whole line list is serialized with Json.NET default settings into LinesJson.
            c.Parameters.AddWithValue("@j", JsonConvert.SerializeObject(lines))
            ' OUTPUT INSERTED returns the new identity value as the scalar result, which becomes
            ' the receipt id.
            Return CInt(c.ExecuteScalar())
        End Using
    End Function

    ''' <summary>بيانات صنف في النظام.</summary>
    Public Class ProductRef
        Public Property Id As Integer
        Public Property Code As String = ""
        Public Property Name As String = ""
        Public Property Barcode As String = ""
        Public Property SellingPrice As Decimal
    End Class

    Public Shared Function LoadProduct(productId As Integer) As ProductRef
        ' An id of 0 or less returns Nothing without running a query.
        If productId <= 0 Then Return Nothing
        Dim r = QueryProducts("p.PID=@id", Sub(c) c.Parameters.AddWithValue("@id", productId), 1)
        Return r.FirstOrDefault()
    End Function

    ''' <summary>بحث عن صنف بالباركود بالضبط.</summary>
    Public Shared Function FindProductByBarcode(barcode As String) As ProductRef
        Dim b = AumetMatchEngine.NormalizeBarcode(barcode)
        ' After normalization, anything shorter than 6 characters is rejected without a query; for
        ' example, "12345" returns Nothing.
        If b.Length < 6 Then Return Nothing
        ' The column is trimmed on both sides, so stored padding does not prevent an exact match.
        Return QueryProducts("LTRIM(RTRIM(p.Barcode))=@b", Sub(c) c.Parameters.AddWithValue("@b", b), 1).FirstOrDefault()
    End Function

    ''' <summary>بحث في أصناف النظام بالاسم/الكود/الباركود لاختيار الصنف المقابل يدويًا.</summary>
    Public Shared Function SearchProducts(text As String) As List(Of ProductRef)
        Dim t = If(text, "").Trim()
        ' A Nothing or blank text returns an empty list without querying.
        If t = "" Then Return New List(Of ProductRef)()
        ' Wrapping the text in % makes this a substring match on any of the four columns, capped
        ' at 60 rows sorted by name.
        Return QueryProducts("(p.ProductName LIKE @t OR p.ProductNameAr LIKE @t OR p.ProductCode LIKE @t OR p.Barcode LIKE @t)", Sub(c) c.Parameters.AddWithValue("@t", "%" & t & "%"), 60)
    End Function

    Private Shared Function QueryProducts(where As String, bind As Action(Of SqlCommand), top As Integer) As List(Of ProductRef)
        Dim list As New List(Of ProductRef)
        ' The TOP count is formatted with the invariant culture so the SQL gets plain digits. Rows
        ' with IsDeleted set are excluded, and a NULL IsDeleted counts as not deleted. The
        ' caller's condition is appended after AND, and bind supplies its parameters. ISNULL and
        ' CAST keep the reader calls below away from DBNull and make column 4 a decimal for
        ' GetDecimal.
        Using cn = Open(), c As New SqlCommand("SELECT TOP " & top.ToString(Globalization.CultureInfo.InvariantCulture) & " p.PID, RTRIM(ISNULL(p.ProductCode,'')), RTRIM(ISNULL(p.ProductName,'')), RTRIM(ISNULL(p.Barcode,'')), CAST(ISNULL(p.SellingPrice,0) AS DECIMAL(18,4)) FROM dbo.Product p WHERE ISNULL(p.IsDeleted,0)=0 AND " & where & " ORDER BY p.ProductName", cn)
            bind(c)
            Using dr = c.ExecuteReader()
                While dr.Read()
                    list.Add(New ProductRef() With {.Id = dr.GetInt32(0), .Code = dr.GetString(1), .Name = dr.GetString(2), .Barcode = dr.GetString(3), .SellingPrice = dr.GetDecimal(4)})
                End While
            End Using
        End Using
        Return list
    End Function

    ''' <summary>الصنف المقابل لمنتج عميت من جدول التطابق المُؤكَّد/التلقائي.</summary>
    Public Shared Function ProductIdForAumetProduct(aumetProductId As String) As Integer
        If String.IsNullOrWhiteSpace(aumetProductId) Then Return 0
        Try
            ' When the mapping table is absent, the IF produces no result set, ExecuteScalar
            ' returns Nothing and the result is 0. Otherwise 'confirmed' rows rank ahead of 'auto'
            ' rows, then the newest UpdatedAt wins.
            Using cn = Open(), c As New SqlCommand("IF OBJECT_ID(N'dbo.FenvizoAumetProductMap',N'U') IS NOT NULL SELECT TOP 1 ProductID FROM dbo.FenvizoAumetProductMap WHERE AumetProductID=@a AND MatchState IN ('confirmed','auto') ORDER BY CASE MatchState WHEN 'confirmed' THEN 0 ELSE 1 END, UpdatedAt DESC", cn)
                c.Parameters.AddWithValue("@a", aumetProductId.Trim())
                Dim v = c.ExecuteScalar()
                Return If(v Is Nothing OrElse IsDBNull(v), 0, CInt(v))
            End Using
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>يفتح شاشة المشتريات الأصلية ويملؤها بمورد محدد وأصناف محددة — كما في الموردين السابقين.</summary>
    Public Shared Function OpenPurchaseInvoice(supplier As PlatformSupplier, lines As IEnumerable(Of PlatformReceiptLine)) As frmPurchaseEntry
        Dim userId As String = "", userType As String = ""
        ' The user id and type are read from the first open main-menu form; if none is open, both
        ' stay empty strings.
        For Each f As Form In Application.OpenForms
            Dim mm As frmMainMenu = TryCast(f, frmMainMenu)
            If mm IsNot Nothing Then userId = mm.lblUser.Text.Trim() : userType = mm.lblUserType.Text.Trim() : Exit For
        Next
        Dim pe = PurchaseEntryManager.CreateAndShowPurchaseEntry(userId, userType, True)
        pe.ApplySelectedSupplier(supplier.Id.ToString(Globalization.CultureInfo.InvariantCulture), supplier.Code, supplier.Name, supplier.Address, supplier.ContactNo)
        For Each ln In lines
            ' A line is skipped if it has no product or has neither a received nor a bonus
            ' quantity. Received 0 with bonus 2 is kept; received 0 with bonus 0 is dropped.
            If ln.ProductId <= 0 OrElse (ln.ReceivedQty <= 0 AndAlso ln.BonusQty <= 0) Then Continue For
            pe.AddProductRow(ln.ProductId.ToString(Globalization.CultureInfo.InvariantCulture), ln.ProductCode, ln.ProductName, ln.Barcode, CDbl(ln.UnitPrice), -1, -1, -1, ln.ReceivedQty, 1, ln.Expiry, ln.BonusQty, -1)
            ' The platform purchase price is applied only when it is positive; with a zero price
            ' the row keeps what AddProductRow set.
            If ln.UnitPrice > 0 Then pe.ApplyPlatformPurchasePrice(ln.ProductId, ln.UnitPrice)
        Next
        ' The filled form is returned to the caller.
        Return pe
    End Function

End Class

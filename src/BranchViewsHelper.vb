' Serves a branch-view screen with four things: the list of places, a product lookup, per-place
' stock balances, and the documents that branches have replicated into the local database.
' GetAllPlaces builds the PlaceInfo list that the other methods consume. For each place,
' GetPlaceProductBalance either reads the local database or connects to that place's server. When
' a place cannot be reached, the balance falls back to the last copy stored locally.
' GetBranchDocuments returns a Kind and RepID for each row, and GetBranchDocumentLines uses that
' pair to pick which detail table to read.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient

Public Module BranchViewsHelper

    ''' <summary>
    ''' A place is an active warehouse row whose LocationWarehouseID equals its own WarehouseID.
    ''' IsSelf marks the place served by the local database. ServerAddress is the data source used
    ''' to reach each other place.
    ''' </summary>
    Public Class PlaceInfo
        Public Property WarehouseID As Integer
        Public Property Name As String = ""
        Public Property ServerAddress As String = ""
        Public Property IsSelf As Boolean
    End Class

    Public Class PlaceBalanceRow
        Public Property PlaceName As String = ""
        Public Property WarehouseName As String = ""
        Public Property Qty As Decimal
        Public Property IsTotal As Boolean
    End Class

    Public Class PlaceBalanceResult
        Public Property Place As PlaceInfo
        Public Property Online As Boolean
        ''' <summary>
        ''' FromCopy and CopyAt are set only by the stored-copy fallback, never by a successful live
        ''' read.
        ''' </summary>
        Public Property FromCopy As Boolean
        Public Property CopyAt As Date?
        Public Property ErrorText As String = ""
        Public Property Rows As New List(Of PlaceBalanceRow)()
        ''' <summary>
        ''' Rows flagged IsTotal are skipped so a summary row is not counted twice; rows of 3, 4.5
        ''' and a total row of 7.5 give 7.5.
        ''' </summary>
        Public ReadOnly Property Total As Decimal
            Get
                Return Rows.Where(Function(r) Not r.IsTotal).Sum(Function(r) r.Qty)
            End Get
        End Property
    End Class

    Public Function GetAllPlaces(connectionString As String) As List(Of PlaceInfo)
        ' The location columns are ensured first because both queries below read
        ' LocationWarehouseID.
        WarehouseLocationHelper.EnsureWarehouseLocations(connectionString)
        Dim list As New List(Of PlaceInfo)()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim selfId As Integer
            ' selfId is the lowest location id among active internal warehouses, using a
            ' warehouse's own id where it has no location. It is 0 when none exist, and then no
            ' place is marked IsSelf.
            Using cmd As New SqlCommand("SELECT ISNULL(MIN(ISNULL(LocationWarehouseID, WarehouseID)), 0) FROM dbo.Warehouses WHERE IsActive = 1 AND WarehouseScope = @Internal", cn)
                cmd.Parameters.AddWithValue("@Internal", "Internal")
                selfId = Convert.ToInt32(cmd.ExecuteScalar())
            End Using
            ' Only location roots are read, with the head office first and then ascending id.
            Using cmd As New SqlCommand("SELECT WarehouseID, RTRIM(WarehouseName), ISNULL(ServerAddress, N'') FROM dbo.Warehouses WHERE IsActive = 1 AND LocationWarehouseID = WarehouseID ORDER BY IsHeadOffice DESC, WarehouseID", cn)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        list.Add(New PlaceInfo() With {
                            .WarehouseID = r.GetInt32(0),
                            .Name = r.GetString(1),
                            .ServerAddress = r.GetString(2).Trim(),
                            .IsSelf = (r.GetInt32(0) = selfId)
                        })
                    End While
                End Using
            End Using
        End Using
        ' OrderByDescending is a stable sort, so the local place moves to the front while the
        ' others keep the head-office-then-id order.
        Return list.OrderByDescending(Function(p) p.IsSelf).ToList()
    End Function

    ''' <summary>
    ''' The local place reuses the given string unchanged. For any other place, the string is copied
    ''' with only the server replaced by ServerAddress, so the database name and credentials carry
    ''' over. The 5-second connect timeout makes an unreachable branch fail fast.
    ''' </summary>
    Private Function PlaceConnectionString(connectionString As String, place As PlaceInfo) As String
        If place.IsSelf Then Return connectionString
        Dim base = AppRuntimeSettings.NormalizeConnectionStringSetting(connectionString)
        Dim builder As New SqlConnectionStringBuilder(base)
        builder.DataSource = place.ServerAddress
        builder.ConnectTimeout = 5
        builder.TrustServerCertificate = True
        Return builder.ConnectionString
    End Function

    Public Function FindProductsForBalance(connectionString As String, text As String) As DataTable
        Dim dt As New DataTable()
        text = If(text, "").Trim()
        ' Blank or Nothing text returns an empty table with no columns, without opening a
        ' connection.
        If text = "" Then Return dt
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Returns at most 100 products. Exact code or barcode matches sort ahead of name
            ' matches, and ties are ordered by name.
            Using cmd As New SqlCommand("
SELECT TOP 100 p.PID, RTRIM(ISNULL(p.ProductCode, N'')) AS ProductCode, RTRIM(ISNULL(p.ProductName, N'')) AS ProductName
FROM dbo.Product p
WHERE RTRIM(ISNULL(p.ProductCode, N'')) = @Text
   OR RTRIM(ISNULL(p.Barcode, N'')) = @Text
   OR (OBJECT_ID(N'dbo.ProductBarcode', N'U') IS NOT NULL AND EXISTS (SELECT 1 FROM dbo.ProductBarcode b WHERE b.ProductID = p.PID AND b.Barcode = @Text))
   OR p.ProductName LIKE @Like
   OR ISNULL(p.ProductNameAr, N'') LIKE @Like
ORDER BY CASE WHEN RTRIM(ISNULL(p.ProductCode, N'')) = @Text OR RTRIM(ISNULL(p.Barcode, N'')) = @Text THEN 0 ELSE 1 END, p.ProductName", cn)
                cmd.Parameters.AddWithValue("@Text", text)
                ' Escapes LIKE wildcards so the text matches literally; "5%_a" becomes
                ' "%5[%][_]a%". The bracket must be replaced first, or the brackets added for %
                ' and _ would be escaped again.
                cmd.Parameters.AddWithValue("@Like", "%" & text.Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]") & "%")
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Failures never escape this method. A live read sets Online, while any exception records its
    ''' message and tries the stored copy instead.
    ''' </summary>
    Public Function GetPlaceProductBalance(connectionString As String, place As PlaceInfo, productId As Integer) As PlaceBalanceResult
        Dim result As New PlaceBalanceResult() With {.Place = place}
        Try
            ' A remote place with no address is thrown into the same catch path as an unreachable
            ' server.
            If Not place.IsSelf AndAlso place.ServerAddress = "" Then Throw New InvalidOperationException("عنوان السيرفر مش متسجل")
            Using cn As New SqlConnection(PlaceConnectionString(connectionString, place))
                cn.Open()
                ' The LEFT JOIN lists every active internal warehouse, showing 0 where there is no
                ' movement. An inactive warehouse appears only when it has movements for the
                ' product.
                Using cmd As New SqlCommand("
SELECT RTRIM(w.WarehouseName), CAST(ISNULL(SUM(sm.SignedQty), 0) AS DECIMAL(18,4))
FROM dbo.Warehouses w
LEFT OUTER JOIN dbo.StockMovement sm ON sm.WarehouseID = w.WarehouseID AND sm.ProductID = @P
WHERE w.WarehouseScope = @Internal AND (w.IsActive = 1 OR sm.MovementID IS NOT NULL)
GROUP BY w.WarehouseID, RTRIM(w.WarehouseName)
ORDER BY w.WarehouseID", cn)
                    cmd.CommandTimeout = 15
                    cmd.Parameters.AddWithValue("@P", productId)
                    cmd.Parameters.AddWithValue("@Internal", "Internal")
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            result.Rows.Add(New PlaceBalanceRow() With {
                                .PlaceName = place.Name,
                                .WarehouseName = r.GetString(0),
                                .Qty = r.GetDecimal(1)
                            })
                        End While
                    End Using
                End Using
            End Using
            ' Online becomes True only after every row has been read.
            result.Online = True
        Catch ex As Exception
            result.Online = False
            result.ErrorText = ex.Message
            ' Rows read before a mid-query failure are cleared so they never mix with the stored
            ' copy.
            result.Rows.Clear()
            TryLoadLastSentBalance(connectionString, place, productId, result)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Reads through the local connection string, not the place's. When a copy exists, it adds one
    ''' row holding the sum of all stored rows for the branch and product. If the table is missing,
    ''' no rows exist, or any error occurs, the result is left offline and empty, keeping the
    ''' original ErrorText.
    ''' </summary>
    Private Sub TryLoadLastSentBalance(connectionString As String, place As PlaceInfo, productId As Integer, result As PlaceBalanceResult)
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("
IF OBJECT_ID(N'dbo.BranchProductBalance', N'U') IS NOT NULL
SELECT CAST(ISNULL(SUM(Qty), 0) AS DECIMAL(18,4)), MAX(LastSyncAt), COUNT(*)
FROM dbo.BranchProductBalance WHERE BranchWarehouseID = @B AND ProductID = @P", cn)
                    cmd.Parameters.AddWithValue("@B", place.WarehouseID)
                    cmd.Parameters.AddWithValue("@P", productId)
                    Using r = cmd.ExecuteReader()
                        ' COUNT(*) separates "no copy stored" from a copy whose quantities sum to
                        ' zero.
                        If r.Read() AndAlso r.GetInt32(2) > 0 Then
                            result.FromCopy = True
                            ' CopyAt is the latest LastSyncAt across the summed rows, or Nothing
                            ' when every value is NULL.
                            result.CopyAt = If(r.IsDBNull(1), CType(Nothing, Date?), r.GetDateTime(1))
                            result.Rows.Add(New PlaceBalanceRow() With {
                                .PlaceName = place.Name,
                                .WarehouseName = "(آخر رصيد بعته الفرع)",
                                .Qty = r.GetDecimal(0)
                            })
                        End If
                    End Using
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' GetBranchDocumentLines matches these two kinds to their own detail tables; every other kind
    ''' string reads RepBranchDocLine.
    ''' </summary>
    Public Const BranchKindSale As String = "Sale"
    Public Const BranchKindPurchase As String = "Purchase"

    Public Function GetBranchDocumentKinds() As List(Of KeyValuePair(Of String, String))
        ' Keys match the Kind column of GetBranchDocuments, and the empty key means all kinds,
        ' matching the @Kind = N'' filter. A new list is built on each call.
        Return New List(Of KeyValuePair(Of String, String))() From {
            New KeyValuePair(Of String, String)("", "الكل"),
            New KeyValuePair(Of String, String)(BranchKindSale, "بيع"),
            New KeyValuePair(Of String, String)(BranchKindPurchase, "شراء"),
            New KeyValuePair(Of String, String)("SalesReturn", "مرتجع بيع"),
            New KeyValuePair(Of String, String)("PurchaseReturn", "مرتجع شراء"),
            New KeyValuePair(Of String, String)("Expense", "مصروف"),
            New KeyValuePair(Of String, String)("SupplierPayment", "دفع لمورد"),
            New KeyValuePair(Of String, String)("CustomerReceipt", "تحصيل من عميل")
        }
    End Function

    Public Function GetBranchDocumentKindName(kind As String) As String
        For Each item In GetBranchDocumentKinds()
            If item.Key = kind Then Return item.Value
        Next
        ' Unknown kinds come back unchanged. Because VB string equality treats Nothing as "", a
        ' Nothing kind returns the all-kinds label.
        Return kind
    End Function

    Public Function GetBranchDocuments(connectionString As String, branchId As Integer, kind As String, fromDate As Date, toDate As Date) As DataTable
        ' Both replication schemas are ensured before querying, since the union reads tables from
        ' each.
        BranchOperationalSyncHelper.EnsureBranchOperationalSyncSchema(connectionString, False)
        BranchDocumentRepHelper.EnsureBranchDocRepSchema(connectionString)
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Sales count only with InvoiceStatus 1 and purchases only when not deleted. Other
            ' documents use their own DocType as Kind and report zero paid and remaining. Rows are
            ' sorted newest first, with RepID breaking ties on the same date.
            Using cmd As New SqlCommand("
SELECT * FROM (
    SELECT N'Sale' AS Kind, h.RepSalesID AS RepID, h.SourceWarehouseID AS BranchID, ISNULL(h.SourceWarehouseName, N'') AS Branch,
           ISNULL(h.InvoiceNo, N'') AS DocNo, h.InvoiceDate AS DocDate, ISNULL(h.CustomerName, N'') AS Party,
           h.GrandTotal AS Amount, h.TotalPaid AS Paid, h.Balance AS Remaining,
           ISNULL(h.PaymentMethodName, N'') + CASE WHEN ISNULL(h.SalesReturnStatusName, N'') = N'' THEN N'' ELSE N' — ' + h.SalesReturnStatusName END AS Notes,
           h.UpdatedAt AS ReceivedAt
    FROM dbo.RepSalesHeader h
    WHERE h.InvoiceStatus = 1
    UNION ALL
    SELECT N'Purchase', h.RepPurchaseID, h.SourceWarehouseID, ISNULL(h.SourceWarehouseName, N''),
           ISNULL(h.InvoiceNo, N''), h.PurchaseDate, ISNULL(h.SupplierName, N''),
           h.GrandTotal, h.TotalPayment, h.PaymentDue, ISNULL(h.PurchaseType, N''), h.UpdatedAt
    FROM dbo.RepPurchaseHeader h
    WHERE h.IsDeleted = 0
    UNION ALL
    SELECT d.DocType, d.RepDocID, d.SourceWarehouseID, ISNULL(d.SourceWarehouseName, N''),
           ISNULL(d.DocNo, N''), d.DocDate, ISNULL(d.PartyName, N''),
           d.Amount, CAST(0 AS DECIMAL(18,4)), CAST(0 AS DECIMAL(18,4)),
           LTRIM(ISNULL(d.PaymentMode, N'') + N' ' + ISNULL(d.AccountName, N'') + N' ' + ISNULL(d.Notes, N'')), d.UpdatedAt
    FROM dbo.RepBranchDocHeader d
    WHERE d.IsDeleted = 0
) x
WHERE x.DocDate >= @From AND x.DocDate < @To
  AND (@Branch = 0 OR x.BranchID = @Branch)
  AND (@Kind = N'' OR x.Kind = @Kind)
ORDER BY x.DocDate DESC, x.RepID DESC", cn)
                cmd.CommandTimeout = 60
                cmd.Parameters.AddWithValue("@From", fromDate.Date)
                ' The upper bound is exclusive at midnight after toDate, so the whole last day is
                ' included. A toDate at 15:30 on day D becomes "before 00:00 on D+1".
                cmd.Parameters.AddWithValue("@To", toDate.Date.AddDays(1))
                ' A branchId of 0 means every branch. A Nothing kind is sent as "", which means
                ' every kind.
                cmd.Parameters.AddWithValue("@Branch", branchId)
                cmd.Parameters.AddWithValue("@Kind", If(kind, ""))
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    Public Function GetBranchDocumentLines(connectionString As String, kind As String, repId As Integer) As DataTable
        Dim sql As String
        ' Every branch yields the same seven columns so one grid can show any kind. Purchase and
        ' other documents supply zero for ReturnedQty and DiscountAmount. Other documents fall
        ' back to Description when ProductName is empty.
        Select Case kind
            Case BranchKindSale
                sql = "SELECT ISNULL(ProductCode, N'') AS ProductCode, ISNULL(ProductName, N'') AS ProductName, Qty, ReturnedQty, SellingPrice AS Price, DiscountAmount, LineTotal
FROM dbo.RepSalesDetail WHERE RepSalesID = @ID ORDER BY [LineNo]"
            Case BranchKindPurchase
                sql = "SELECT ISNULL(ProductCode, N'') AS ProductCode, ISNULL(ProductName, N'') AS ProductName, Qty, CAST(0 AS DECIMAL(18,4)) AS ReturnedQty, Price, CAST(0 AS DECIMAL(18,4)) AS DiscountAmount, LineTotal
FROM dbo.RepPurchaseDetail WHERE RepPurchaseID = @ID ORDER BY [LineNo]"
            Case Else
                sql = "SELECT ISNULL(ProductCode, N'') AS ProductCode, CASE WHEN ISNULL(ProductName, N'') = N'' THEN ISNULL(Description, N'') ELSE ProductName END AS ProductName,
       Qty, CAST(0 AS DECIMAL(18,4)) AS ReturnedQty, Price, CAST(0 AS DECIMAL(18,4)) AS DiscountAmount, LineTotal
FROM dbo.RepBranchDocLine WHERE RepDocID = @ID ORDER BY [LineNo]"
        End Select
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                ' repId is the RepID of a row from GetBranchDocuments, read together with that
                ' row's Kind.
                cmd.Parameters.AddWithValue("@ID", repId)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    Public Function GetBranchPlaces(connectionString As String) As List(Of PlaceInfo)
        ' Returns every place except the local one, in the order GetAllPlaces produced.
        Return GetAllPlaces(connectionString).Where(Function(p) Not p.IsSelf).ToList()
    End Function

End Module

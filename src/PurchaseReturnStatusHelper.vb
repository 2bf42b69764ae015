' Works out how much of each purchase has been sent back to the supplier and stores the answer on
' dbo.Stock as PurchaseReturnStatus: 0 means nothing returned, 1 means partly returned and 2 means
' fully returned. GetPurchaseReturnStatus sums purchased quantities from Stock_Product and
' returned quantities from PurchaseReturn_Join, both in base units. It matches the two sides by a
' product/barcode/expiry key and compares them. UpdatePurchaseReturnStatus writes that result.
' RefreshPurchaseReturnStatuses first makes sure the column exists, then either updates one
' purchase or starts a background pass over all affected purchases.
Imports System.Data.SqlClient

Public Module PurchaseReturnStatusHelper

    Public Const PurchaseReturnStatusNone As Integer = 0
    Public Const PurchaseReturnStatusPartial As Integer = 1
    Public Const PurchaseReturnStatusFull As Integer = 2

    ''' <summary>
    ''' Adds the nullable INT column only when COL_LENGTH reports it absent, so running it again
    ''' does nothing. The cache key is recorded only after a successful run, so a failed attempt is
    ''' retried on the next call. On error it shows a message box and returns False.
    ''' </summary>
    Public Function EnsurePurchaseReturnStatusSchema(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        Try
            If SchemaReadyCache.IsSchemaReady("PurchaseReturnStatus", connectionString) Then
                Return True
            End If

            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("IF COL_LENGTH('dbo.Stock', 'PurchaseReturnStatus') IS NULL ALTER TABLE dbo.Stock ADD PurchaseReturnStatus INT NULL;", cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            SchemaReadyCache.MarkSchemaReady("PurchaseReturnStatus", connectionString)
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز حالة مرتجع الشراء." & vbCrLf & ex.Message, "مرتجع الشراء", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Any value other than 1 or 2, including 0, NULL-derived defaults and unknown codes, gets the
    ''' "no return" label.
    ''' </summary>
    Public Function GetPurchaseReturnStatusText(status As Integer) As String
        Select Case status
            Case PurchaseReturnStatusFull
                Return "مرتجع كلي"
            Case PurchaseReturnStatusPartial
                Return "مرتجع جزئي"
            Case Else
                Return "بدون مرتجع"
        End Select
    End Function

    ''' <summary>
    ''' Matches on TABLE_NAME alone, without a schema filter. It runs inside the caller's
    ''' transaction when one is given, because SqlClient rejects a command without Transaction on a
    ''' connection that has a pending transaction.
    ''' </summary>
    Private Function TableHasColumn(cn As SqlConnection,
                                    tr As SqlTransaction,
                                    tableName As String,
                                    columnName As String) As Boolean
        Using cmd As New SqlCommand("SELECT COUNT(1) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@t AND COLUMN_NAME=@c", cn)
            If tr IsNot Nothing Then cmd.Transaction = tr
            cmd.Parameters.AddWithValue("@t", tableName)
            cmd.Parameters.AddWithValue("@c", columnName)
            Return CInt(Val(cmd.ExecuteScalar())) > 0
        End Using
    End Function

    ''' <summary>
    ''' Dates become yyyy-MM-dd, so time parts are dropped and equal days from both tables give
    ''' equal keys. A value that cannot be converted to a date falls back to its trimmed text, and
    ''' NULL or DBNull becomes an empty segment.
    ''' </summary>
    Private Function NormalizePurchaseReturnStatusExpiryKey(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return ""
        End If

        Try
            Return Convert.ToDateTime(value).ToString("yyyy-MM-dd")
        Catch
            Return value.ToString().Trim()
        End Try
    End Function

    ''' <summary>
    ''' For example, product 12, barcode " ab1 " and a NULL expiry give "12|AB1|". Trimming and
    ''' upper-casing let barcodes differing only in spaces or case meet in the same key.
    ''' </summary>
    Private Function BuildPurchaseReturnStatusKey(productId As Integer,
                                                  barcode As String,
                                                  expiryValue As Object) As String
        Return productId.ToString() & "|" &
               If(barcode, "").Trim().ToUpperInvariant() & "|" &
               NormalizePurchaseReturnStatusExpiryKey(expiryValue)
    End Function

    ''' <summary>
    ''' Builds a SQL expression, picked by which columns exist, that converts a line to base units.
    ''' A stored BaseQty wins. Otherwise Qty is multiplied by UnitQty when UnitQty is positive, so
    ''' Qty 3 with UnitQty 12 gives 36. Any other case falls back to Qty, and NULLs count as 0.
    ''' </summary>
    Private Function GetStockProductBaseQtySql(cn As SqlConnection,
                                               tr As SqlTransaction) As String
        Dim hasBaseQty As Boolean = TableHasColumn(cn, tr, "Stock_Product", "BaseQty")
        Dim hasUnitQty As Boolean = TableHasColumn(cn, tr, "Stock_Product", "UnitQty")

        If hasBaseQty AndAlso hasUnitQty Then
            Return "ISNULL(sp.BaseQty, CASE WHEN ISNULL(sp.UnitQty,0) > 0 " &
                   "THEN ISNULL(sp.Qty,0) * ISNULL(sp.UnitQty,1) " &
                   "ELSE ISNULL(sp.Qty,0) END)"
        ElseIf hasBaseQty Then
            Return "ISNULL(sp.BaseQty, ISNULL(sp.Qty,0))"
        ElseIf hasUnitQty Then
            Return "CASE WHEN ISNULL(sp.UnitQty,0) > 0 " &
                   "THEN ISNULL(sp.Qty,0) * ISNULL(sp.UnitQty,1) " &
                   "ELSE ISNULL(sp.Qty,0) END"
        End If

        Return "ISNULL(sp.Qty,0)"
    End Function

    ''' <summary>
    ''' Same column-dependent rule as the stock expression, applied to return lines: BaseReturnQty
    ''' if stored, otherwise ReturnQty times a positive UnitQty, otherwise ReturnQty alone.
    ''' </summary>
    Private Function GetPurchaseReturnBaseQtySql(cn As SqlConnection,
                                                 tr As SqlTransaction) As String
        Dim hasBaseReturnQty As Boolean = TableHasColumn(cn, tr, "PurchaseReturn_Join", "BaseReturnQty")
        Dim hasUnitQty As Boolean = TableHasColumn(cn, tr, "PurchaseReturn_Join", "UnitQty")

        If hasBaseReturnQty AndAlso hasUnitQty Then
            Return "ISNULL(prj.BaseReturnQty, CASE WHEN ISNULL(prj.UnitQty,0) > 0 " &
                   "THEN ISNULL(prj.ReturnQty,0) * ISNULL(prj.UnitQty,1) " &
                   "ELSE ISNULL(prj.ReturnQty,0) END)"
        ElseIf hasBaseReturnQty Then
            Return "ISNULL(prj.BaseReturnQty, ISNULL(prj.ReturnQty,0))"
        ElseIf hasUnitQty Then
            Return "CASE WHEN ISNULL(prj.UnitQty,0) > 0 " &
                   "THEN ISNULL(prj.ReturnQty,0) * ISNULL(prj.UnitQty,1) " &
                   "ELSE ISNULL(prj.ReturnQty,0) END"
        End If

        Return "ISNULL(prj.ReturnQty,0)"
    End Function

    Private Function GetStockProductExpirySql(cn As SqlConnection,
                                              tr As SqlTransaction) As String
        If TableHasColumn(cn, tr, "Stock_Product", "ExpiryDate") Then
            Return "sp.ExpiryDate"
        End If

        Return "CAST(NULL AS date)"
    End Function

    Private Function GetPurchaseReturnExpirySql(cn As SqlConnection,
                                                tr As SqlTransaction) As String
        If TableHasColumn(cn, tr, "PurchaseReturn_Join", "ExpiryDate") Then
            Return "prj.ExpiryDate"
        End If

        Return "CAST(NULL AS date)"
    End Function

    ''' <summary>
    ''' A non-positive id or a missing connection short-circuits to "none" without touching the
    ''' database.
    ''' </summary>
    Public Function GetPurchaseReturnStatus(purchaseId As Integer,
                                            cn As SqlConnection,
                                            Optional tr As SqlTransaction = Nothing) As Integer
        If purchaseId <= 0 OrElse cn Is Nothing Then
            Return PurchaseReturnStatusNone
        End If

        Dim purchasedQtyByKey As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
        Dim returnedQtyByKey As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
        Dim hasReturns As Boolean = False
        ' Expiry is part of the select and the GROUP BY only where the column exists. Without it,
        ' every row carries a NULL expiry and rows group by product and barcode alone, so keys
        ' stay consistent on each side.
        Dim hasExpiryInStock As Boolean = TableHasColumn(cn, tr, "Stock_Product", "ExpiryDate")
        Dim hasExpiryInReturn As Boolean = TableHasColumn(cn, tr, "PurchaseReturn_Join", "ExpiryDate")
        Dim stockExpirySelect As String = If(hasExpiryInStock, "sp.ExpiryDate", "CAST(NULL AS date)")
        Dim returnExpirySelect As String = If(hasExpiryInReturn, "prj.ExpiryDate", "CAST(NULL AS date)")
        Dim stockGroupedExpiryCol As String = If(hasExpiryInStock, ", sp.ExpiryDate", "")
        Dim returnGroupedExpiryCol As String = If(hasExpiryInReturn, ", prj.ExpiryDate", "")

        ' The barcode is trimmed in SQL as well, so the grouping already merges barcodes that
        ' differ only in surrounding spaces.
        Dim stockSql As String =
            "SELECT" & vbCrLf &
            "    sp.ProductID," & vbCrLf &
            "    LTRIM(RTRIM(ISNULL(sp.Barcode, N''))) AS Barcode," & vbCrLf &
            "    " & stockExpirySelect & " AS ExpiryDate," & vbCrLf &
            "    SUM(" & GetStockProductBaseQtySql(cn, tr) & ") AS PurchasedQty" & vbCrLf &
            "FROM dbo.Stock_Product sp" & vbCrLf &
            "WHERE sp.StockID=@PurchaseID" & vbCrLf &
            "GROUP BY sp.ProductID, LTRIM(RTRIM(ISNULL(sp.Barcode, N'')))" & stockGroupedExpiryCol

        Using cmd As New SqlCommand(stockSql, cn)
            If tr IsNot Nothing Then cmd.Transaction = tr
            cmd.Parameters.AddWithValue("@PurchaseID", purchaseId)
            Using dr As SqlDataReader = cmd.ExecuteReader()
                ' Each grouped row gives one key. If two groups normalize to the same key, for
                ' example two barcodes differing only in case, the later row overwrites the
                ' earlier one rather than adding to it.
                While dr.Read()
                    Dim pKey As String = BuildPurchaseReturnStatusKey(
                        CInt(Val(dr("ProductID"))),
                        If(dr("Barcode"), "").ToString(),
                        If(dr("ExpiryDate"), DBNull.Value))
                    purchasedQtyByKey(pKey) = CDec(Val(dr("PurchasedQty")))
                End While
            End Using
        End Using

        Dim returnedSql As String =
            "SELECT" & vbCrLf &
            "    prj.ProductID," & vbCrLf &
            "    LTRIM(RTRIM(ISNULL(prj.Barcode, N''))) AS Barcode," & vbCrLf &
            "    " & returnExpirySelect & " AS ExpiryDate," & vbCrLf &
            "    SUM(" & GetPurchaseReturnBaseQtySql(cn, tr) & ") AS ReturnedQty" & vbCrLf &
            "FROM dbo.PurchaseReturn pr" & vbCrLf &
            "INNER JOIN dbo.PurchaseReturn_Join prj ON prj.PurchaseReturnID = pr.PR_ID" & vbCrLf &
            "WHERE pr.PurchaseID=@PurchaseID" & vbCrLf &
            "GROUP BY prj.ProductID, LTRIM(RTRIM(ISNULL(prj.Barcode, N'')))" & returnGroupedExpiryCol

        Using cmd As New SqlCommand(returnedSql, cn)
            If tr IsNot Nothing Then cmd.Transaction = tr
            cmd.Parameters.AddWithValue("@PurchaseID", purchaseId)
            Using dr As SqlDataReader = cmd.ExecuteReader()
                While dr.Read()
                    ' Only a positive grouped sum marks the purchase as having returns. Rows
                    ' summing to zero or less are still stored but cannot on their own move the
                    ' status off "none".
                    Dim returnedValue As Decimal = CDec(Val(dr("ReturnedQty")))
                    If returnedValue > 0D Then hasReturns = True

                    Dim itemKey As String = BuildPurchaseReturnStatusKey(
                        CInt(Val(dr("ProductID"))),
                        If(dr("Barcode"), "").ToString(),
                        If(dr("ExpiryDate"), DBNull.Value))
                    returnedQtyByKey(itemKey) = returnedValue
                End While
            End Using
        End Using

        ' When no return line adds up to more than zero, the status is "none" whatever the
        ' purchased quantities are.
        If Not hasReturns Then
            Return PurchaseReturnStatusNone
        End If

        ' Every purchased key must be covered by its returned sum, and a key with no returns
        ' counts as 0. Returned keys with no purchased counterpart are ignored, and an empty
        ' purchased set falls through to "full".
        For Each kvp As KeyValuePair(Of String, Decimal) In purchasedQtyByKey
            Dim returnedQty As Decimal = 0D
            If returnedQtyByKey.ContainsKey(kvp.Key) Then returnedQty = returnedQtyByKey(kvp.Key)
            ' The 0.0001 tolerance absorbs rounding from unit conversion. Purchased 10 with
            ' returned 9.99995 counts as covered, while returned 9.5 gives "partial".
            If returnedQty + 0.0001D < kvp.Value Then
                Return PurchaseReturnStatusPartial
            End If
        Next

        Return PurchaseReturnStatusFull
    End Function

    ''' <summary>
    ''' Recomputes the status and overwrites the Stock row whose ST_ID equals the purchase id. When
    ''' a transaction is passed, both the reads and the write run inside it, so uncommitted return
    ''' lines in that transaction are counted.
    ''' </summary>
    Public Sub UpdatePurchaseReturnStatus(purchaseId As Integer,
                                          cn As SqlConnection,
                                          Optional tr As SqlTransaction = Nothing)
        If purchaseId <= 0 OrElse cn Is Nothing Then Exit Sub

        Dim status As Integer = GetPurchaseReturnStatus(purchaseId, cn, tr)
        Using cmd As New SqlCommand("UPDATE dbo.Stock SET PurchaseReturnStatus=@Status WHERE ST_ID=@PurchaseID", cn)
            If tr IsNot Nothing Then cmd.Transaction = tr
            cmd.Parameters.AddWithValue("@Status", status)
            cmd.Parameters.AddWithValue("@PurchaseID", purchaseId)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function RefreshPurchaseReturnStatuses(connectionString As String,
                                                  Optional purchaseId As Integer? = Nothing) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        If Not EnsurePurchaseReturnStatusSchema(connectionString) Then Return False

        ' With no specific purchase, the full refresh is started at most once per connection
        ' string, as tracked by the refresh cache key. It runs on a thread-pool task, so True
        ' means "started", not "finished".
        If Not purchaseId.HasValue OrElse purchaseId.Value <= 0 Then
            If SchemaReadyCache.IsSchemaReady("PurchaseReturnStatusRefresh", connectionString) Then
                Return True
            End If

            ' The key is marked before the task starts, so a later call does not launch a second
            ' pass even if the first one fails.
            SchemaReadyCache.MarkSchemaReady("PurchaseReturnStatusRefresh", connectionString)
            Task.Run(Sub() RefreshAllPurchaseReturnStatusesCore(connectionString))
            Return True
        End If

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                Dim ids As New List(Of Integer)()
                Dim sql As String
                If purchaseId.HasValue AndAlso purchaseId.Value > 0 Then
                    ' Echoing the parameter gives a one-row id list, so the single-purchase path
                    ' can share the collect-then-update loop.
                    sql = "SELECT @PurchaseID"
                Else
                    sql = "SELECT DISTINCT s.ST_ID" & vbCrLf &
                          "FROM dbo.Stock s" & vbCrLf &
                          "WHERE ISNULL(s.PurchaseReturnStatus, -1) = -1" & vbCrLf &
                          "   OR EXISTS (SELECT 1 FROM dbo.PurchaseReturn pr WHERE pr.PurchaseID = s.ST_ID)"
                End If

                Using cmd As New SqlCommand(sql, cn)
                    If purchaseId.HasValue AndAlso purchaseId.Value > 0 Then
                        cmd.Parameters.AddWithValue("@PurchaseID", purchaseId.Value)
                    End If
                    ' Ids are read fully and the reader closed before any update runs, because a
                    ' plain SqlConnection cannot run another command while a reader is still open
                    ' on it.
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            ids.Add(CInt(Val(dr(0))))
                        End While
                    End Using
                End Using

                ' Updates run without a transaction, so each purchase's status is saved on its own
                ' as the loop proceeds.
                For Each id As Integer In ids
                    UpdatePurchaseReturnStatus(id, cn)
                Next
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تحديث حالات مرتجع الشراء." & vbCrLf & ex.Message, "مرتجع الشراء", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Selects purchases whose status is NULL or -1, plus any purchase that has at least one return
    ''' header, and recomputes each one. Purchases already marked with no returns are skipped.
    ''' Exceptions are caught here, so the background task shows no dialog.
    ''' </summary>
    Private Sub RefreshAllPurchaseReturnStatusesCore(connectionString As String)
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                Dim ids As New List(Of Integer)()
                Using cmd As New SqlCommand("SELECT DISTINCT s.ST_ID" & vbCrLf &
                                            "FROM dbo.Stock s" & vbCrLf &
                                            "WHERE ISNULL(s.PurchaseReturnStatus, -1) = -1" & vbCrLf &
                                            "   OR EXISTS (SELECT 1 FROM dbo.PurchaseReturn pr WHERE pr.PurchaseID = s.ST_ID)",
                                            cn)
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            ids.Add(CInt(Val(dr(0))))
                        End While
                    End Using
                End Using

                ' The same rule applies here: the reader is closed before the per-id updates share
                ' the connection.
                For Each id As Integer In ids
                    UpdatePurchaseReturnStatus(id, cn)
                Next
            End Using
        Catch
        End Try
    End Sub

End Module

' Previews and applies a change to a product's unit definitions by re-posting its stock under the
' new definitions. LoadProductUnitAdjustmentPreview and ApplyProductUnitAdjustment both rely on
' LoadPreviewRows, which sums StockMovement rows into one non-zero balance per warehouse, barcode,
' expiry and batch, and turns each into a ProductUnitAdjustmentPreviewRow through BuildPreviewRow.
' Applying runs in one SQL transaction in a set order: a settlement decrease for every balance,
' then saving the new unit info, then a settlement increase per balance, then rebuilding temp
' stock and clearing the unit caches. All movements of one run share a single batch number and a
' reason built from the old and new unit definitions.
Imports System.Data.SqlClient
Imports System.Globalization

Public Module ProductUnitAdjustmentHelper

    ''' <summary>
    ''' Read-only: the rows come from a plain connection with no transaction, so nothing is written
    ''' here apart from whatever the two schema-ensure calls do.
    ''' </summary>
    Public Function LoadProductUnitAdjustmentPreview(connectionString As String,
                                                     productId As Integer,
                                                     currentInfo As ProductUnitHelper.ProductUnitInfo,
                                                     newInfo As ProductUnitHelper.ProductUnitInfo) As List(Of ProductUnitAdjustmentPreviewRow)
        Dim rows As New List(Of ProductUnitAdjustmentPreviewRow)()
        ' A non-positive id returns an empty list before any schema or database work.
        If productId <= 0 Then Return rows

        ProductUnitHelper.EnsureProductUnitSchema()
        ' The return value is ignored here, whereas ApplyProductUnitAdjustment throws when the
        ' same call returns False.
        StockMovementHelper.EnsureStockMovementSchema(connectionString)

        Using connection As New SqlConnection(connectionString)
            connection.Open()
            rows = LoadPreviewRows(connection, Nothing, productId, currentInfo, newInfo)
        End Using

        Return rows
    End Function

    ''' <summary>
    ''' adjustmentRows lets a caller pass the rows it previewed, possibly with edited quantities, so
    ''' the applied balances are exactly those rows. When it is Nothing, the rows are reloaded
    ''' inside the transaction.
    ''' </summary>
    Public Sub ApplyProductUnitAdjustment(connectionString As String,
                                          productId As Integer,
                                          currentInfo As ProductUnitHelper.ProductUnitInfo,
                                          newInfo As ProductUnitHelper.ProductUnitInfo,
                                          userId As String,
                                          employeeId As Integer?,
                                          Optional adjustmentRows As List(Of ProductUnitAdjustmentPreviewRow) = Nothing)
        If productId <= 0 Then Return

        ProductUnitHelper.EnsureProductUnitSchema()
        ' This check runs before any connection is opened, so a failed schema setup leaves the
        ' data untouched.
        If Not StockMovementHelper.EnsureStockMovementSchema(connectionString) Then
            Throw New ApplicationException("تعذر تجهيز جدول حركات المخزون قبل تعديل معاملات الوحدات.")
        End If

        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Every movement, the unit save and the temp-stock rebuild pass this connection and
            ' transaction, so one failure rolls back the whole adjustment.
            Using transaction As SqlTransaction = connection.BeginTransaction()
                Try
                    Dim previewRows As List(Of ProductUnitAdjustmentPreviewRow)
                    If adjustmentRows IsNot Nothing Then
                        previewRows = adjustmentRows
                    Else
                        previewRows = LoadPreviewRows(connection, transaction, productId, currentInfo, newInfo)
                    End If

                    ' Every movement in one run shares this batch number. For product 42 it is
                    ' "UNIT-ADJ-42-" followed by a 14-digit invariant-culture timestamp, so later
                    ' runs get a different number.
                    Dim batchNo As String = "UNIT-ADJ-" & productId.ToString() & "-" & Date.Now.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture)
                    Dim summary As String = BuildAdjustmentSummary(currentInfo, newInfo, userId)

                    ' First pass: each balance is taken out with a settlement decrease while the
                    ' old unit info is still the stored one. BaseQty keeps its sign, so a negative
                    ' balance is posted with a negative quantity.
                    For Each row In previewRows
                        ' Balances within 0.0001 of zero are skipped. LoadPreviewRows already
                        ' drops these, so this only filters rows supplied by the caller.
                        If Math.Abs(row.BaseQty) <= 0.0001D Then Continue For

                        StockMovementHelper.ApplyStockChange(connectionString,
                                                            StockMovementHelper.UnifiedStockChangeType.StockSettlementDecrease,
                                                            productId,
                                                            row.BaseQty,
                                                            Date.Now,
                                                            row.WarehouseName,
                                                            row.Barcode,
                                                            NormalizeDbValue(row.ExpiryDate),
                                                            row.BatchNo,
                                                            TruncateMovementReason("تعديل معاملات الوحدات - تسوية بالمعاملات القديمة - " & summary),
                                                            batchNo,
                                                            productId,
                                                            row.WarehouseID,
                                                            userId,
                                                            employeeId,
                                                            connection,
                                                            transaction,
                                                            False,
                                                            False,
                                                            False,
                                                            False)
                    Next

                    ' The new unit info is saved between the two passes, so every decrease is
                    ' posted before it and every increase after it.
                    ProductUnitHelper.SaveProductUnitInfo(connectionString, productId, newInfo, connection, transaction)

                    ' Second pass: each balance is put back with a settlement increase. Rows built
                    ' by BuildPreviewRow carry AdjustedBaseQty equal to BaseQty, so by default the
                    ' same base quantity is re-posted under the new unit info.
                    For Each row In previewRows
                        Dim adjustedBaseQty As Decimal = ResolveAdjustedBaseQty(newInfo, row)
                        ' A null row or a zero adjusted quantity posts nothing. For such a row,
                        ' the decrease from the first pass is left without a matching increase.
                        If Math.Abs(adjustedBaseQty) <= 0.0001D Then Continue For

                        StockMovementHelper.ApplyStockChange(connectionString,
                                                            StockMovementHelper.UnifiedStockChangeType.StockSettlementIncrease,
                                                            productId,
                                                            adjustedBaseQty,
                                                            Date.Now,
                                                            row.WarehouseName,
                                                            row.Barcode,
                                                            NormalizeDbValue(row.ExpiryDate),
                                                            row.BatchNo,
                                                            TruncateMovementReason("تعديل معاملات الوحدات - تسوية بالمعاملات الجديدة - " & summary),
                                                            batchNo,
                                                            productId,
                                                            row.WarehouseID,
                                                            userId,
                                                            employeeId,
                                                            connection,
                                                            transaction,
                                                            False,
                                                            False,
                                                            False,
                                                            False)
                    Next

                    ' Temp stock is rebuilt and the unit caches are cleared before the commit. Any
                    ' exception before the commit lands in the Catch, which rolls back and
                    ' rethrows.
                    StockMovementHelper.RebuildTempStockForProduct(connectionString, productId, connection, transaction)
                    ProductUnitHelper.InvalidateProductUnitCaches(productId)

                    transaction.Commit()
                Catch
                    transaction.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' transaction may be Nothing for the preview. When it is given, the command joins it, so the
    ''' read sees the transaction's own earlier work.
    ''' </summary>
    Private Function LoadPreviewRows(connection As SqlConnection,
                                     transaction As SqlTransaction,
                                     productId As Integer,
                                     currentInfo As ProductUnitHelper.ProductUnitInfo,
                                     newInfo As ProductUnitHelper.ProductUnitInfo) As List(Of ProductUnitAdjustmentPreviewRow)
        Dim rows As New List(Of ProductUnitAdjustmentPreviewRow)()
        ' One row per warehouse, trimmed barcode, expiry date and trimmed batch, with the summed
        ' SignedQty as the base balance cast to four decimals. Groups whose sum is within 0.0001
        ' of zero are dropped. The warehouse name prefers the Warehouses table and falls back to
        ' the name stored on the movement, with empty strings counted as missing. Rows are ordered
        ' by that name, then expiry, barcode and batch.
        Dim sql As String =
            "SELECT" & vbLf &
            "    sm.WarehouseID," & vbLf &
            "    RTRIM(ISNULL(MAX(NULLIF(w.WarehouseName, N'')), MAX(NULLIF(sm.WarehouseName, N'')))) AS WarehouseName," & vbLf &
            "    RTRIM(ISNULL(sm.Barcode, '')) AS Barcode," & vbLf &
            "    sm.ExpiryDate," & vbLf &
            "    RTRIM(ISNULL(sm.BatchNo, '')) AS BatchNo," & vbLf &
            "    CAST(SUM(sm.SignedQty) AS DECIMAL(18,4)) AS BaseQty" & vbLf &
            "FROM dbo.StockMovement sm" & vbLf &
            "LEFT OUTER JOIN dbo.Warehouses w ON w.WarehouseID = sm.WarehouseID" & vbLf &
            "WHERE sm.ProductID=@ProductID" & vbLf &
            "GROUP BY sm.WarehouseID, RTRIM(ISNULL(sm.Barcode, '')), sm.ExpiryDate, RTRIM(ISNULL(sm.BatchNo, ''))" & vbLf &
            "HAVING ABS(SUM(sm.SignedQty)) > 0.0001" & vbLf &
            "ORDER BY RTRIM(ISNULL(MAX(NULLIF(w.WarehouseName, N'')), MAX(NULLIF(sm.WarehouseName, N'')))), sm.ExpiryDate, RTRIM(ISNULL(sm.Barcode, '')), RTRIM(ISNULL(sm.BatchNo, ''))"

        Using cmd As New SqlCommand(sql, connection)
            If transaction IsNot Nothing Then cmd.Transaction = transaction
            cmd.Parameters.AddWithValue("@ProductID", productId)
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    ' Val reads the decimal column through its string form and yields 0 for text
                    ' it cannot parse.
                    Dim baseQty As Decimal = CDec(Val(reader("BaseQty")))
                    rows.Add(BuildPreviewRow(
                        If(reader.IsDBNull(reader.GetOrdinal("WarehouseID")), CType(Nothing, Integer?), Convert.ToInt32(reader("WarehouseID"))),
                        reader("WarehouseName").ToString().Trim(),
                        reader("Barcode").ToString().Trim(),
                        If(reader.IsDBNull(reader.GetOrdinal("ExpiryDate")), DBNull.Value, reader("ExpiryDate")),
                        reader("BatchNo").ToString().Trim(),
                        baseQty,
                        currentInfo,
                        newInfo))
                End While
            End Using
        End Using

        If rows.Count > 0 Then Return rows

        Return rows
    End Function

    ''' <summary>
    ''' Each row is shown in the large unit only. The medium and small fields are fixed at zero, the
    ''' large quantities are absolute values rounded to four places, and the sign is kept separately
    ''' in SignMultiplier.
    ''' </summary>
    Private Function BuildPreviewRow(warehouseId As Integer?,
                                     warehouseName As String,
                                     barcode As String,
                                     expiryDate As Object,
                                     batchNo As String,
                                     baseQty As Decimal,
                                     currentInfo As ProductUnitHelper.ProductUnitInfo,
                                     newInfo As ProductUnitHelper.ProductUnitInfo) As ProductUnitAdjustmentPreviewRow
        Dim currentLargeQty As Decimal = Math.Round(Math.Abs(ProductUnitHelper.ConvertSmallQtyToUnit(currentInfo, baseQty, currentInfo.LargeUnitName)), 4)
        Dim newLargeQty As Decimal = Math.Round(Math.Abs(ProductUnitHelper.ConvertSmallQtyToUnit(newInfo, baseQty, newInfo.LargeUnitName)), 4)

        Return New ProductUnitAdjustmentPreviewRow() With {
            .WarehouseID = warehouseId,
            .WarehouseName = If(warehouseName, "").Trim(),
            .Barcode = If(barcode, "").Trim(),
            .ExpiryDate = expiryDate,
            .BatchNo = If(batchNo, "").Trim(),
            .BaseQty = baseQty,
            .SignMultiplier = If(baseQty < 0D, -1, 1),
            .CurrentLargeQty = currentLargeQty,
            .CurrentMediumQty = 0D,
            .CurrentSmallQty = 0D,
            .NewLargeQty = newLargeQty,
            .NewMediumQty = 0D,
            .NewSmallQty = 0D,
            .CurrentBalanceText = FormatLargeUnitBalance(currentInfo, baseQty),
            .NewBalanceText = FormatLargeUnitBalance(newInfo, baseQty),
            .AdjustedBaseQty = baseQty
        }
    End Function

    ''' <summary>
    ''' The result is the absolute quantity in the large unit plus the unit name. For example, a
    ''' converted value of 2.50000 prints as "2.5 " followed by the name, because "0.####" drops
    ''' trailing zeros and keeps at most four decimals.
    ''' </summary>
    Private Function FormatLargeUnitBalance(info As ProductUnitHelper.ProductUnitInfo,
                                            baseQty As Decimal) As String
        ProductUnitHelper.NormalizeUnitInfo(info)
        Dim largeUnitName As String = If(info.LargeUnitName, "").Trim()
        ' A blank large-unit name falls back to the level-1 unit name from ProductUnitHelper. That
        ' name is then used both for the conversion and for the label.
        If largeUnitName = "" Then largeUnitName = ProductUnitHelper.GetUnitNameByLevel(info, 1)
        Dim qtyInLargeUnit As Decimal = Math.Round(Math.Abs(ProductUnitHelper.ConvertSmallQtyToUnit(info, baseQty, largeUnitName)), 4)
        Return qtyInLargeUnit.ToString("0.####") & " " & largeUnitName
    End Function

    ''' <summary>
    ''' Produces old[...] new[...] user[...]. Each part lists name=factor for the large, medium and
    ''' small units. Factors use "0.####", so 12 prints "12" and 0.33333 prints "0.3333".
    ''' </summary>
    Private Function BuildAdjustmentSummary(currentInfo As ProductUnitHelper.ProductUnitInfo,
                                            newInfo As ProductUnitHelper.ProductUnitInfo,
                                            userId As String) As String
        Dim oldSummary As String =
            currentInfo.LargeUnitName & "=" & currentInfo.LargeUnitQty.ToString("0.####") & "," &
            currentInfo.MediumUnitName & "=" & currentInfo.MediumUnitQty.ToString("0.####") & "," &
            currentInfo.SmallUnitName & "=" & currentInfo.SmallUnitQty.ToString("0.####")
        Dim newSummary As String =
            newInfo.LargeUnitName & "=" & newInfo.LargeUnitQty.ToString("0.####") & "," &
            newInfo.MediumUnitName & "=" & newInfo.MediumUnitQty.ToString("0.####") & "," &
            newInfo.SmallUnitName & "=" & newInfo.SmallUnitQty.ToString("0.####")
        Return "old[" & oldSummary & "] new[" & newSummary & "] user[" & If(userId, "").Trim() & "]"
    End Function

    ''' <summary>
    ''' Trims the reason and keeps at most its first 250 characters. A 300-character reason becomes
    ''' its first 250, and Nothing becomes an empty string.
    ''' </summary>
    Private Function TruncateMovementReason(value As String) As String
        Dim v As String = If(value, "").Trim()
        If v.Length <= 250 Then Return v
        Return v.Substring(0, 250)
    End Function

    ''' <summary>
    ''' Uses AdjustedBaseQty rounded to four places when it is set. Otherwise it rebuilds a base
    ''' quantity from the new large, medium and small amounts and SignMultiplier under the new unit
    ''' info.
    ''' </summary>
    Private Function ResolveAdjustedBaseQty(newInfo As ProductUnitHelper.ProductUnitInfo,
                                            row As ProductUnitAdjustmentPreviewRow) As Decimal
        If row Is Nothing Then Return 0D
        If row.AdjustedBaseQty.HasValue Then Return Math.Round(row.AdjustedBaseQty.Value, 4)
        Return ProductUnitHelper.ConvertUnitBreakdownToBaseQty(newInfo,
                                                              row.NewLargeQty,
                                                              row.NewMediumQty,
                                                              row.NewSmallQty,
                                                              row.SignMultiplier)
    End Function

    Private Function TableHasColumnLocal(connection As SqlConnection,
                                         transaction As SqlTransaction,
                                         tableName As String,
                                         columnName As String) As Boolean
        Using cmd As New SqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@TableName AND COLUMN_NAME=@ColumnName", connection)
            If transaction IsNot Nothing Then cmd.Transaction = transaction
            cmd.Parameters.AddWithValue("@TableName", tableName)
            cmd.Parameters.AddWithValue("@ColumnName", columnName)
            Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>
    ''' Both Nothing and DBNull become DBNull.Value, so a missing expiry date always reaches
    ''' ApplyStockChange as DBNull.
    ''' </summary>
    Private Function NormalizeDbValue(value As Object) As Object
        If value Is Nothing OrElse DBNull.Value.Equals(value) Then Return DBNull.Value
        Return value
    End Function

    ''' <summary>
    ''' Carries one grouped stock balance from the preview through to both posting passes of the
    ''' apply step.
    ''' </summary>
    Public Class ProductUnitAdjustmentPreviewRow
        ''' <summary>
        ''' Empty when the grouped movements had no warehouse id.
        ''' </summary>
        Public Property WarehouseID As Integer?
        Public Property WarehouseName As String = ""
        Public Property Barcode As String = ""
        ''' <summary>
        ''' Holds either the expiry value read from the database or DBNull.Value, never Nothing when
        ''' built by BuildPreviewRow.
        ''' </summary>
        Public Property ExpiryDate As Object = DBNull.Value
        Public Property BatchNo As String = ""
        ''' <summary>
        ''' The signed balance in the base quantity that the movements were summed in. The first
        ''' pass posts it as the decrease.
        ''' </summary>
        Public Property BaseQty As Decimal
        ''' <summary>
        ''' Only used by ResolveAdjustedBaseQty when AdjustedBaseQty is empty.
        ''' </summary>
        Public Property SignMultiplier As Integer = 1
        ''' <summary>
        ''' The large-unit amounts are stored as absolute values, so any sign lives only in
        ''' SignMultiplier and BaseQty.
        ''' </summary>
        Public Property CurrentLargeQty As Decimal
        Public Property CurrentMediumQty As Decimal
        Public Property CurrentSmallQty As Decimal
        Public Property NewLargeQty As Decimal
        Public Property NewMediumQty As Decimal
        Public Property NewSmallQty As Decimal
        ''' <summary>
        ''' When it has a value, it is the quantity posted back in the second pass. When it is
        ''' empty, the quantity is computed from the New*Qty fields.
        ''' </summary>
        Public Property AdjustedBaseQty As Decimal?
        ''' <summary>
        ''' Display strings in the form "quantity unit-name" from FormatLargeUnitBalance, built
        ''' under the current and the new unit info.
        ''' </summary>
        Public Property CurrentBalanceText As String = ""
        Public Property NewBalanceText As String = ""
    End Class

End Module

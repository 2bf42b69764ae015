' Stores a journal's sales data as XML that carries its own schema, reads it back, and recomputes
' how one sales return splits across the sold lots. SaveSalesReturnBasis writes the snapshot.
' ReadSalesReturnBasis restores it and checks it. AllocateReturnFromBasis takes that DataSet plus
' every return row for the same sale. Allocation first groups the sold items into
' product-and-expiry lots and spreads the invoice discount and rounded cost over those lots. It
' then walks all returns in ReturnID order, so each return's share depends on the quantity that
' earlier returns already used up.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Xml

Public Module AccountingReturnAllocationHelper

    ''' <summary>
    ''' Packs the four tables under the fixed names Header, Items, Maps and Journal, so
    ''' ReadSalesReturnBasis and AllocateReturnFromBasis can look them up by name.
    ''' </summary>
    Friend Sub SaveSalesReturnBasis(cmd As SqlCommand, journalId As Integer, header As DataTable, items As DataTable, maps As DataTable, preview As DataTable)
        Dim ds As New DataSet("SalesBasis")
        For Each item In {New KeyValuePair(Of String, DataTable)("Header", header), New KeyValuePair(Of String, DataTable)("Items", items), New KeyValuePair(Of String, DataTable)("Maps", maps), New KeyValuePair(Of String, DataTable)("Journal", preview)}
            ' Copy is needed because a DataTable can belong to only one DataSet, and renaming the
            ' table must not touch the caller's tables. Clearing ExtendedProperties keeps them out
            ' of the written schema.
            Dim table As DataTable = item.Value.Copy()
            table.TableName = item.Key
            table.ExtendedProperties.Clear()
            ds.Tables.Add(table)
        Next
        Using writer As New System.IO.StringWriter(CultureInfo.InvariantCulture)
            ' WriteSchema stores the column types inside the XML, so ReadXml with ReadSchema
            ' restores typed columns instead of inferring them.
            ds.WriteXml(writer, XmlWriteMode.WriteSchema)
            cmd.Parameters.Add("@basisXml", SqlDbType.NVarChar, -1).Value = writer.ToString()
            cmd.CommandText = "INSERT dbo.AccountingSalesBasis(JournalID,BasisXml) VALUES(@journal,@basisXml)"
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Friend Function ReadSalesReturnBasis(cmd As SqlCommand, journalId As Integer) As DataSet
        cmd.Parameters.AddWithValue("@basisJournal", journalId)
        cmd.CommandText = "SELECT BasisXml FROM dbo.AccountingSalesBasis WHERE JournalID=@basisJournal"
        ' When no row exists, ExecuteScalar returns Nothing. That raises an error rather than
        ' falling back to the current invoice data.
        Dim xml = cmd.ExecuteScalar()
        If xml Is Nothing Then
            Throw New ApplicationException("القيد السابق لا يحتوي تفاصيل توزيع محفوظة وقت اعتماده؛ يحتاج مراجعة، ولن تُستبدل ببيانات الفاتورة الحالية.")
        End If
        Dim ds As New DataSet()
        ' DTD processing is prohibited and no resolver is set, so the stored XML cannot pull in
        ' external content. The character cap limits how large a document gets parsed.
        Dim readerSettings As New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing, .MaxCharactersInDocument = 32000000}
        Using reader As New System.IO.StringReader(CStr(xml))
            Using xmlInput = XmlReader.Create(reader, readerSettings)
                ds.ReadXml(xmlInput, XmlReadMode.ReadSchema)
            End Using
        End Using
        ' Only Header, with exactly one row, and Items are required, since those are what
        ' allocation reads. Maps and Journal are not checked.
        If Not (ds.Tables.Contains("Header") AndAlso ds.Tables("Header").Rows.Count = 1 AndAlso ds.Tables.Contains("Items")) Then
            Throw New ApplicationException("تفاصيل القيد المحفوظة غير مكتملة.")
        End If
        Return ds
    End Function

    ''' <summary>
    ''' Every numeric read goes through here, so a missing column or DBNull stops allocation with
    ''' the column name in the message instead of quietly becoming zero.
    ''' </summary>
    Private Function Value(row As DataRow, column As String) As Decimal
        If Not row.Table.Columns.Contains(column) OrElse IsDBNull(row(column)) Then Throw New ApplicationException("بيانات توزيع ناقصة: " & column)
        Return Convert.ToDecimal(row(column))
    End Function

    ''' <summary>
    ''' A lot is identified by product plus exact expiry ticks, or NULL when there is no expiry. For
    ''' example, product 15 with no expiry gives "15:NULL". Sold items and return rows must produce
    ''' identical keys to match.
    ''' </summary>
    Private Function LotKey(row As DataRow) As String
        If Not row.Table.Columns.Contains("ExpiryDate") Then
            Throw New ApplicationException("الصلاحية غير محفوظة في تفاصيل القيد؛ تحتاج مراجعة.")
        End If
        Return Value(row, "ProductID").ToString(CultureInfo.InvariantCulture) & ":" & If(IsDBNull(row("ExpiryDate")), "NULL", CDate(row("ExpiryDate")).Ticks.ToString(CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Holds per-lot totals from the sold items, the unit rates used to check that lines agree, the
    ''' lot's share of invoice discount and cost, and Returned, the running quantity used by returns
    ''' processed so far.
    ''' </summary>
    Private Class LotBasis
        Public Product As Integer, Expiry As Object
        Public Quantity, Gross, Discount, Tax, RawCost, Total As Decimal
        Public AllocatedCost As Decimal
        Public Returned As Decimal
        Public UnitGross, UnitDiscount, UnitTax, UnitCost As Decimal
    End Class

    Private Function Money(amount As Decimal) As Decimal
        Return Decimal.Round(amount, 2, MidpointRounding.AwayFromZero)
    End Function

    Public Function AllocateReturnFromBasis(basis As DataSet, allReturns As DataTable, targetReturnId As Integer) As DataTable
        ' Ordinal sorting fixes the order in which lots receive rounding remainders, so repeated
        ' runs allocate identically.
        Dim sold As New SortedDictionary(Of String, LotBasis)(StringComparer.Ordinal)
        Dim header = basis.Tables("Header").Rows(0), items = basis.Tables("Items")
        Dim gross As Decimal = 0D, prevDiscount As Decimal = 0D, rawCost As Decimal = 0D, prevCost As Decimal = 0D
        For Each row As DataRow In items.Rows
            Dim key = LotKey(row), baseQty = Value(row, "BaseQty"), unitQty = Value(row, "UnitQty")
            If baseQty <= 0 OrElse unitQty <= 0 OrElse Value(row, "UnitPricingVersion") <> 2D Then Throw New ApplicationException("وحدات البيع المعتمد غير صالحة للتوزيع.")
            If Not row.Table.Columns.Contains("CurrentIsService") OrElse IsDBNull(row("CurrentIsService")) OrElse CBool(row("CurrentIsService")) = True Then Throw New ApplicationException("توزيع مرتجعات الخدمات يحتاج مراجعة مستقلة.")
            Dim amount = Value(row, "Amount"), discount = Value(row, "Discount"), tax = Value(row, "VAT"), total = Value(row, "TotalAmount"), unitCost = Value(row, "CostPrice") / unitQty
            ' Each line must balance: amount minus discount plus tax equals total, for example 100
            ' - 10 + 14 = 104.
            If amount < 0 OrElse discount < 0 OrElse tax < 0 OrElse total < 0 OrElse unitCost <= 0 OrElse (amount - discount + tax) <> total Then Throw New ApplicationException("مبالغ البيع المعتمد غير صالحة للتوزيع.")
            If Not sold.ContainsKey(key) Then sold.Add(key, New LotBasis With {.Product = CInt(Value(row, "ProductID")), .Expiry = row("ExpiryDate"), .UnitGross = amount / baseQty, .UnitDiscount = discount / baseQty, .UnitTax = tax / baseQty, .UnitCost = unitCost})
            Dim basisLot = sold(key)
            ' Several lines may share a lot only if their per-base-unit gross, discount, tax and
            ' cost agree exactly. Otherwise one set of unit rates could not price a return for
            ' that lot.
            If basisLot.UnitGross <> amount / baseQty OrElse basisLot.UnitDiscount <> discount / baseQty OrElse basisLot.UnitTax <> tax / baseQty OrElse basisLot.UnitCost <> unitCost Then Throw New ApplicationException("نفس الصنف والصلاحية لهما أسعار أو تكاليف مختلفة في القيد المعتمد؛ يلزم تحديد سطر البيع المرتجع.")
            sold(key).Quantity += baseQty
            sold(key).Gross += amount
            sold(key).Discount += discount
            sold(key).Tax += tax
            sold(key).RawCost += unitCost * baseQty
            sold(key).Total += total
            ' gross adds up net line totals, not Amount, and serves as the weight for spreading
            ' the invoice discount.
            gross += total
        Next
        If sold.Count = 0 OrElse gross <= 0 Then Throw New ApplicationException("لا توجد قيمة بيع موجبة صالحة للتوزيع.")
        Dim invoiceDiscount As Decimal = Value(header, "InvoiceDiscountAmount")
        If invoiceDiscount < 0 OrElse invoiceDiscount > gross Then Throw New ApplicationException("خصم الفاتورة المعتمد غير صالح.")
        Dim prevAmount As Decimal = 0D
        ' Uses cumulative rounding: each lot gets the rounded running figure minus the previous
        ' rounded figure, so the shares add up to the rounded whole. A discount of 10 over three
        ' lots with equal totals gives 3.33, 3.34 and 3.33. Raw costs of 1.005 and 1.005 round
        ' cumulatively to 1.01 and then 2.01, allocating 1.01 and 1.00.
        For Each lot In sold.Values
            prevAmount += lot.Total
            rawCost += lot.RawCost
            Dim currentDiscount = Money(invoiceDiscount * prevAmount / gross), currentCost = Money(rawCost)
            ' The invoice share is added on top of the line discounts, so lot.Discount becomes the
            ' lot's full discount.
            lot.Discount += currentDiscount - prevDiscount
            lot.AllocatedCost = currentCost - prevCost
            prevDiscount = currentDiscount : prevCost = currentCost
        Next

        ' Keyed by ReturnID, then by lot, each entry holds {base quantity, saved total}.
        ' rowsByReturn holds the current row's ReturnID.
        Dim previous As New SortedDictionary(Of Integer, SortedDictionary(Of String, Decimal())), rowsByReturn As Integer
        For Each row As DataRow In allReturns.Rows
            rowsByReturn = CInt(Value(row, "ReturnID"))
            Dim lot = LotKey(row), qty = Value(row, "BaseReturnQty"), returned = Value(row, "TotalAmount")
            If rowsByReturn <= 0 OrElse qty <= 0 OrElse returned < 0 OrElse Not sold.ContainsKey(lot) Then Throw New ApplicationException("مرتجع خارج أصناف البيع المعتمد أو بكمية غير صالحة.")
            Dim unitQty As Decimal = Value(row, "UnitQty")
            ' The return's cost per base unit must equal the sold lot's cost exactly, or the
            ' recovered cost would not match.
            If unitQty <= 0 OrElse Value(row, "UnitPricingVersion") <> 2D OrElse (Value(row, "CostPrice") / unitQty) <> sold(lot).UnitCost Then Throw New ApplicationException("تكلفة المرتجع لا تطابق تكلفة البيع المعتمد.")
            If Not previous.ContainsKey(rowsByReturn) Then previous.Add(rowsByReturn, New SortedDictionary(Of String, Decimal())(StringComparer.Ordinal))
            If Not previous(rowsByReturn).ContainsKey(lot) Then previous(rowsByReturn).Add(lot, New Decimal(1) {})
            previous(rowsByReturn)(lot)(0) += qty : previous(rowsByReturn)(lot)(1) += returned
        Next
        If Not previous.ContainsKey(targetReturnId) Then Throw New ApplicationException("لا توجد تفاصيل للمرتجع المطلوب.")
        Dim preview As New DataTable()
        preview.Columns.Add("الصنف", GetType(Integer)) : preview.Columns.Add("الصلاحية", GetType(Date))
        For Each col In {"الكمية بالصغرى", "مبيعات قبل الخصم", "خصم مردود", "ضريبة مردودة", "صافي موزع", "صافي محفوظ", "تكلفة مستردة"}
            preview.Columns.Add(col, GetType(Decimal))
        Next
        preview.Columns.Add("الحالة")
        ' Every return is replayed in ascending ReturnID order, not just the target. Each return's
        ' share depends on how much of the lot earlier returns took, and later returns still count
        ' toward the over-quantity check.
        For Each returnEntry In previous
            For Each item In returnEntry.Value
                Dim lot = sold(item.Key), qty = item.Value(0), savedValue = item.Value(1), returnedBefore = lot.Returned
                lot.Returned += qty
                If lot.Returned > lot.Quantity Then Throw New ApplicationException("مجموع المرتجعات يتجاوز كمية البيع المعتمد للصنف " & lot.Product.ToString())
                ' Each amount is the rounded cumulative value after this return minus the rounded
                ' value before it, so a lot returned in full yields exactly its rounded total. For
                ' example, Gross 100 with Quantity 3, returned as 1 and then 2, gives 33.33 and
                ' 66.67.
                Dim proratedGross = Money(lot.Gross * lot.Returned / lot.Quantity) - Money(lot.Gross * returnedBefore / lot.Quantity)
                Dim proratedDiscount = Money(lot.Discount * lot.Returned / lot.Quantity) - Money(lot.Discount * returnedBefore / lot.Quantity)
                Dim proratedTax = Money(lot.Tax * lot.Returned / lot.Quantity) - Money(lot.Tax * returnedBefore / lot.Quantity)
                Dim proratedCost = Money(lot.AllocatedCost * lot.Returned / lot.Quantity) - Money(lot.AllocatedCost * returnedBefore / lot.Quantity)
                Dim netReturn = proratedGross - proratedDiscount + proratedTax
                ' Only the target return's rows are output. The status shows a match when the
                ' recomputed net equals the saved total and is not negative.
                If returnEntry.Key = targetReturnId Then preview.Rows.Add(lot.Product, lot.Expiry, qty, proratedGross, proratedDiscount, proratedTax, netReturn, savedValue, proratedCost, If(netReturn = savedValue AndAlso netReturn >= 0, "مطابق", "فرق يحتاج مراجعة"))
            Next
        Next
        Return preview
    End Function

End Module

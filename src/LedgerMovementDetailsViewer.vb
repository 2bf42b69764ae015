' Builds a read-only detail dialog for one statement movement of a supplier, customer or employee.
' The public entry points collect base captions from the caller's data, open one connection, and
' use the movement number and type to pick a loader. That loader adds header fields from the
' matching voucher or invoice row and may return a line-items table. All loaders append to a
' shared list of caption/value pairs where the first value for a caption wins, so the order of
' calls decides which source is shown. Schema probes adapt several queries to columns that may be
' absent, and ShowDetailsForm lays out the pairs two per row above an optional items grid.
Imports System.Data.SqlClient

''' <summary>
''' مودول مركزي موحّد لعرض "تفاصيل الحركة" (كل البيانات المدخلة + الأصناف + الملاحظات)
''' لحركات الموردين والعملاء والموظفين في كشوف الحسابات.
''' يعرض:
'''   - الفواتير (أعمدة الفاتورة + طرق الدفع + نقطة البيع + الموظف والجهاز).
'''   - مرتجعات المشتريات والمبيعات (بيانات المرتجع + أصنافه).
'''   - سندات الدفع والقبض وحركات الخزينة.
''' </summary>
Public Module LedgerMovementDetailsViewer
#Region "نقطة الاستدعاء الموحّدة (Sub واحد يجمع كل شيء)"

    ''' <summary>
    ''' يفتح نافذة تفاصيل موحّدة لأي حركة موجودة في الكشف (فاتورة/مرتجع/سند)
    ''' ويعرض كل القيم المدخلة + الأصناف + ملاحظات الحركة.
    ''' </summary>
    ''' <param name="owner">النافذة الأم (يتم عرض النافذة كنافذة تابعة لها).</param>
    ''' <param name="isSupplier">True = كشف مورد، False = كشف عميل. تحدد مصادر الجداول.</param>
    ''' <param name="row">صف الكشف الذي تم اختياره (يجب أن يحتوي على الأعمدة
    ''' MovementType, LedgerNo, Debit, Credit, MovementDateValue...).</param>
    ''' <param name="codeColumn">اسم عمود كود المورد/العميل في الصف.</param>
    ''' <param name="nameColumn">اسم عمود اسم المورد/العميل في الصف.</param>
    Public Sub ShowLedgerMovementDetails(owner As IWin32Window, isSupplier As Boolean,
                                         row As DataRow, codeColumn As String, nameColumn As String)

        ' ReadText yields "" for missing or null columns, so an absent MovementType or LedgerNo
        ' reaches the empty checks below instead of throwing.
        Dim mvType As String = ReadText(row, "MovementType")
        Dim ledgerNo As String = ReadText(row, "LedgerNo")
        Dim partyCode As String = ReadText(row, codeColumn)
        Dim partyName As String = ReadText(row, nameColumn)

        Dim fields As New List(Of DetailField)
        Dim itemsTable As DataTable = Nothing

        AddField(fields, "نوع الحركة", mvType)
        AddField(fields, "رقم الحركة", ledgerNo)
        ' The party code is appended in parentheses only when present; for example, name "X" with
        ' code "S12" gives "X  (S12)".
        AddField(fields, If(isSupplier, "المورد", "العميل"), partyName & If(partyCode <> "", "  (" & partyCode & ")", ""))
        ' These three columns are indexed directly, so the row must contain MovementDateValue,
        ' Debit and Credit; otherwise the indexer throws here, outside the Try, before any dialog
        ' opens.
        AddField(fields, "التاريخ", FormatValue(row("MovementDateValue")))
        AddField(fields, "مدين", FormatValue(row("Debit")))
        AddField(fields, "دائن", FormatValue(row("Credit")))
        AddField(fields, "البيان", ReadText(row, "ManualReference"))

        ' Loaders fill note ByRef when the source record is not found; a load exception overwrites
        ' it with the error text.
        Dim note As String = ""
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                ' Any number with the FM- prefix is read from the finance movement table whatever
                ' the party kind, and yields no items table.
                If ledgerNo.StartsWith("FM-", StringComparison.OrdinalIgnoreCase) Then
                    LoadFinanceMovement(cn, ledgerNo, fields)
                ElseIf isSupplier Then
                    itemsTable = LoadSupplierMovement(cn, mvType, ledgerNo, partyCode, fields, note)
                Else
                    itemsTable = LoadCustomerMovement(cn, mvType, ledgerNo, fields, note)
                End If
            End Using
        Catch ex As Exception
            ' Fields added before the failure are kept, so the dialog still opens with partial
            ' data plus this note.
            note = "تعذر تحميل كل التفاصيل: " & ex.Message
        End Try

        ' Added last so it appears after every loaded field.
        If note <> "" Then AddField(fields, "ملاحظة", note)

        ShowDetailsForm(owner, "تفاصيل الحركة — " & If(mvType = "", "حركة", mvType), fields, itemsTable)
    End Sub

    ''' <summary>
    ''' نسخة مخصصة لكشف الموظف: لا توجد أصناف، فقط بيانات الحركة المالية.
    ''' </summary>
    Public Sub ShowEmployeeMovementDetails(owner As IWin32Window, movementId As Integer,
                                           employeeName As String, movementType As String,
                                           movementDate As Object, debit As Object, credit As Object)
        ' Turns the id into an FM- number so LoadFinanceMovement can parse it back; for example,
        ' 57 becomes "FM-57" and then 57 again. The row-based captions here win over any same
        ' caption the loader adds.
        Dim fields As New List(Of DetailField)
        AddField(fields, "نوع الحركة", movementType)
        AddField(fields, "رقم الحركة", "FM-" & movementId.ToString)
        AddField(fields, "الموظف", employeeName)
        AddField(fields, "التاريخ", FormatValue(movementDate))
        AddField(fields, "مدين (عليه)", FormatValue(debit))
        AddField(fields, "دائن (له)", FormatValue(credit))

        Dim note As String = ""
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                LoadFinanceMovement(cn, "FM-" & movementId.ToString, fields)
            End Using
        Catch ex As Exception
            note = "تعذر تحميل كل التفاصيل: " & ex.Message
        End Try
        If note <> "" Then AddField(fields, "ملاحظة", note)

        ShowDetailsForm(owner, "تفاصيل الحركة — " & If(movementType = "", "حركة", movementType), fields, Nothing)
    End Sub

#End Region

#Region "قراءة حركات الموردين"

    ''' <summary>
    ''' Chooses the lookup from the Arabic type text. Each case reads a header row through
    ''' ReadHeader, which adds its columns as fields and returns the [__key] value that then selects
    ''' the line items. Types not listed return Nothing with no note.
    ''' </summary>
    Private Function LoadSupplierMovement(cn As SqlConnection, movementType As String,
                                          ledgerNo As String, partyCode As String,
                                          fields As List(Of DetailField), ByRef note As String) As DataTable
        ' An empty number cannot match any record, so nothing is queried and no note is set.
        If ledgerNo = "" Then Return Nothing

        Select Case movementType
            Case "فاتورة مشتريات"
                ' Narrows the invoice to rows whose supplier code, trimmed, equals the party code,
                ' so a number shared by several suppliers resolves to this party first.
                Dim supplierFilter As String =
                    " AND st.SupplierID IN (SELECT ID FROM dbo.Supplier WHERE LTRIM(RTRIM(SupplierID))=@Party)"
                ' The net invoice excludes the balance carried in PreviousDue, and the remaining
                ' amount is clipped at zero. For example, GrandTotal 1500, PreviousDue 500 and
                ' TotalPayment 700 give net 1000 and remaining 300, while a payment of 1200 gives
                ' remaining 0.
                Dim invoiceSql As String =
                    "SELECT TOP 1 st.ST_ID AS [__key], st.[Date] AS [تاريخ الفاتورة], st.PurchaseType AS [نوع الفاتورة], st.StoreName AS [المخزن]," & vbCrLf &
                    "       st.SubTotal AS [الإجمالي قبل الخصم], st.Discount AS [الخصم], st.VATAmt AS [الضريبة], st.FreightCharges AS [مصاريف شحن], st.OtherCharges AS [مصاريف أخرى]," & vbCrLf &
                    "       (ISNULL(st.GrandTotal,0)-ISNULL(st.PreviousDue,0)) AS [صافي الفاتورة], st.TotalPayment AS [المدفوع]," & vbCrLf &
                    "       CASE WHEN (ISNULL(st.GrandTotal,0)-ISNULL(st.PreviousDue,0))-ISNULL(st.TotalPayment,0) > 0 THEN (ISNULL(st.GrandTotal,0)-ISNULL(st.PreviousDue,0))-ISNULL(st.TotalPayment,0) ELSE 0 END AS [المتبقي من الفاتورة]," & vbCrLf &
                    "       st.PreviousDue AS [رصيد المورد قبل الفاتورة], st.PaymentDue AS [رصيد المورد بعد الفاتورة], st.FinanceAccountName AS [دُفعت من]," & vbCrLf &
                    "       " & EmployeeDisplaySql(cn, "Stock", "st", "st.EmployeeSerial") & " AS [أنشأها الموظف], st.CashUserName AS [مستخدم الدفع], st.DeviceName AS [الجهاز (PC)], st.ItemsCount AS [عدد الأصناف], st.Remarks AS [ملاحظات]" & vbCrLf &
                    "FROM dbo.Stock st WHERE LTRIM(RTRIM(ISNULL(st.InvoiceNo,'')))=@No AND ISNULL(st.IsDeleted,0)=0"
                ' The newest matching invoice of this supplier is tried first; ReadHeader adds no
                ' fields on a miss, so the unfiltered retry cannot duplicate captions.
                Dim key As Object = ReadHeader(cn, invoiceSql & supplierFilter & " ORDER BY st.ST_ID DESC", ledgerNo, partyCode, fields)
                If key Is Nothing Then key = ReadHeader(cn, invoiceSql & " ORDER BY st.ST_ID DESC", ledgerNo, partyCode, fields)
                If key Is Nothing Then note = "لم يتم العثور على فاتورة الشراء." : Return Nothing
                ' Unit and expiry columns are spliced into the item query only when the table has
                ' them, so the same code runs against schemas with or without those columns.
                Dim hasSpUnit As Boolean = HasColumn(cn, "Stock_Product", "UnitName")
                Dim hasSpExp As Boolean = HasColumn(cn, "Stock_Product", "ExpiryDate")
                ' Item SQL must start with "SELECT " and carry no ORDER BY, because ReadItems
                ' strips that prefix and appends its own ordering.
                Return ReadItems(cn,
                    "SELECT p.ProductName AS [الصنف], " & If(hasSpUnit, "sp.UnitName AS [الوحدة], ", "") & "sp.Qty AS [الكمية], ISNULL(sp.BonusQty,0) AS [بونص], sp.Price AS [سعر الشراء], ISNULL(sp.DiscountPer,0) AS [خصم %], sp.TotalAmount AS [الإجمالي]" & If(hasSpExp, ", sp.ExpiryDate AS [الصلاحية]", "") & " FROM dbo.Stock_Product sp LEFT JOIN dbo.Product p ON p.PID=sp.ProductID WHERE sp.StockID=@Key",
                    key, "Stock_Product", "sp")

            ' Return headers are matched by return number only; the party code is passed along but
            ' this query does not filter on it.
            Case "مردودات مشتريات"
                Dim key As Object = ReadHeader(cn,
                    "SELECT TOP 1 pr.PR_ID AS [__key], pr.[Date] AS [تاريخ المرتجع], st.InvoiceNo AS [فاتورة الشراء الأصلية], pr.Total AS [الإجمالي], pr.Discount AS [الخصم]," & vbCrLf &
                    "       pr.GrandTotal AS [صافي المرتجع], pr.PaymentMode AS [طريقة الاسترداد], pr.FinanceAccountName AS [الحساب], " & EmployeeDisplaySql(cn, "PurchaseReturn", "pr", "pr.EmployeeSerial") & " AS [الموظف], pr.DeviceName AS [الجهاز (PC)]" & vbCrLf &
                    "FROM dbo.PurchaseReturn pr LEFT JOIN dbo.Stock st ON st.ST_ID=pr.PurchaseID" & vbCrLf &
                    "WHERE LTRIM(RTRIM(ISNULL(pr.PRNo,'')))=@No ORDER BY pr.PR_ID DESC", ledgerNo, partyCode, fields)
                If key Is Nothing Then note = "لم يتم العثور على المرتجع." : Return Nothing
                Return ReadItems(cn,
                    "SELECT p.ProductName AS [الصنف], j.UnitName AS [الوحدة], j.ReturnQty AS [الكمية المرتجعة], j.Price AS [السعر], j.TotalAmount AS [الإجمالي], j.ExpiryDate AS [الصلاحية] FROM dbo.PurchaseReturn_Join j LEFT JOIN dbo.Product p ON p.PID=j.ProductID WHERE j.PurchaseReturnID=@Key",
                    key, "PurchaseReturn_Join", "j")

            Case "سند دفع"
                ' The ORDER BY puts vouchers of the matching supplier first and then the newest,
                ' so a shared transaction number still prefers this party's voucher.
                Dim key As Object = ReadHeader(cn,
                    "SELECT TOP 1 pay.T_ID AS [__key], pay.[Date] AS [تاريخ السند], pay.PaymentMode AS [طريقة الدفع], pay.Amount AS [المبلغ], pay.Remarks AS [ملاحظات], " & EmployeeDisplaySql(cn, "Payment", "pay", "pay.EmployeeSerial") & " AS [الموظف], pay.DeviceName AS [الجهاز (PC)]" & vbCrLf &
                    "FROM dbo.Payment pay" & vbCrLf &
                    "WHERE LTRIM(RTRIM(ISNULL(pay.TransactionID,'')))=@No" & vbCrLf &
                    "ORDER BY CASE WHEN pay.SupplierID IN (SELECT ID FROM dbo.Supplier WHERE LTRIM(RTRIM(SupplierID))=@Party) THEN 0 ELSE 1 END, pay.T_ID DESC", ledgerNo, partyCode, fields)
                ' Payment vouchers have no line items, so Nothing is returned whether or not the
                ' header was found.
                If key Is Nothing Then note = "لم يتم العثور على سند الدفع."
                Return Nothing
        End Select
        Return Nothing
    End Function

#End Region

#Region "قراءة حركات العملاء"

    ''' <summary>
    ''' Takes no party code, so every lookup matches on the movement number alone; the invoice and
    ''' return lookups pick the highest id among matches.
    ''' </summary>
    Private Function LoadCustomerMovement(cn As SqlConnection, movementType As String,
                                          ledgerNo As String, fields As List(Of DetailField), ByRef note As String) As DataTable
        If ledgerNo = "" Then Return Nothing

        Select Case movementType
            Case "فاتورة مبيعات", "فاتورة مبيعات على المنصة"
                ' Sales invoices are read with SELECT * and mapped through the label table in
                ' ReadAllColumns, so only recognised columns become fields and the Inv_ID value
                ' comes back as the key.
                Dim key As Object = ReadAllColumns(cn, "SELECT TOP 1 * FROM dbo.InvoiceInfo WHERE LTRIM(RTRIM(ISNULL(InvoiceNo,'')))=@No ORDER BY Inv_ID DESC", ledgerNo, "Inv_ID", fields)
                If key Is Nothing Then note = "لم يتم العثور على فاتورة البيع." : Return Nothing
                ' Runs after the header so it can drop the generic employee field and add payment,
                ' drawer, creator, finaliser and device details for the same invoice id.
                LoadSalesInvoiceAudit(cn, key, fields)
                Dim hasInvUnit As Boolean = HasColumn(cn, "Invoice_Product", "UnitName")
                Dim hasInvExp As Boolean = HasColumn(cn, "Invoice_Product", "ExpiryDate")
                Return ReadItems(cn,
                    "SELECT p.ProductName AS [الصنف], " & If(hasInvUnit, "ip.UnitName AS [الوحدة], ", "") & "ip.Qty AS [الكمية], ip.SellingPrice AS [السعر], ISNULL(ip.Discount,0) AS [الخصم], ip.TotalAmount AS [الإجمالي]" & If(hasInvExp, ", ip.ExpiryDate AS [الصلاحية]", "") & " FROM dbo.Invoice_Product ip LEFT JOIN dbo.Product p ON p.PID=ip.ProductID WHERE ip.InvoiceID=@Key",
                    key, "Invoice_Product", "ip")

            Case "مردودات مبيعات", "مرتجع بيع"
                ' Both type texts share this lookup, matched on the return number only.
                Dim key As Object = ReadHeader(cn,
                    "SELECT TOP 1 sr.SR_ID AS [__key], sr.[Date] AS [تاريخ المرتجع], ii.InvoiceNo AS [فاتورة البيع الأصلية], sr.GrandTotal AS [صافي المرتجع]," & vbCrLf &
                    "       sr.PaymentMode AS [طريقة الاسترداد], sr.FinanceAccountName AS [الحساب], ps.CashPointName AS [نقطة البيع (الدرج)], " & EmployeeDisplaySql(cn, "SalesReturn", "sr", "sr.EmployeeSerial") & " AS [الموظف], sr.DeviceName AS [الجهاز (PC)]" & vbCrLf &
                    "FROM dbo.SalesReturn sr LEFT JOIN dbo.InvoiceInfo ii ON ii.Inv_ID=sr.SalesID LEFT JOIN dbo.PosShift ps ON ps.ShiftID=sr.ShiftID" & vbCrLf &
                    "WHERE LTRIM(RTRIM(ISNULL(sr.SRNo,'')))=@No ORDER BY sr.SR_ID DESC", ledgerNo, "", fields)
                If key Is Nothing Then note = "لم يتم العثور على المرتجع." : Return Nothing
                Dim hasSrUnitS As Boolean = HasColumn(cn, "SalesReturn_Join", "UnitName")
                Return ReadItems(cn,
                    "SELECT p.ProductName AS [الصنف], " & If(hasSrUnitS, "j.UnitName AS [الوحدة], ", "") & "j.ReturnQty AS [الكمية المرتجعة], j.Price AS [السعر], j.TotalAmount AS [الإجمالي] FROM dbo.SalesReturn_Join j LEFT JOIN dbo.Product p ON p.PID=j.ProductID WHERE j.SalesReturnID=@Key",
                    key, "SalesReturn_Join", "j")

            Case "سند قبض"
                ' Receipts are read only when Payment_2 has a TransactionID column; otherwise
                ' nothing is queried and no note is set.
                If HasColumn(cn, "Payment_2", "TransactionID") Then
                    ' An empty key column makes ReadAllColumns return True on a hit, so only the
                    ' not-found test matters and no items are loaded.
                    Dim key As Object = ReadAllColumns(cn, "SELECT TOP 1 * FROM dbo.Payment_2 WHERE LTRIM(RTRIM(ISNULL(TransactionID,'')))=@No", ledgerNo, "", fields)
                    If key Is Nothing Then note = "لم يتم العثور على سند القبض."
                End If
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads one finance movement row by its numeric id and adds each non-zero column as a field;
    ''' unlike the other loaders it sets no not-found note.
    ''' </summary>
    Private Sub LoadFinanceMovement(cn As SqlConnection, ledgerNo As String, fields As List(Of DetailField))
        Dim mId As Integer
        ' Substring(3) drops the three-character "FM-" prefix; a non-numeric remainder such as
        ' "FM-ABC" exits silently, leaving only the caller's fields.
        If Not Integer.TryParse(ledgerNo.Substring(3), mId) Then Exit Sub
        Using cmd As New SqlCommand(
            "SELECT TOP 1 MovementDate AS [تاريخ الحركة], OperationName AS [العملية], FromEntityName AS [من], ToEntityName AS [إلى]," & vbCrLf &
            "       Reason AS [السبب], Amount AS [المبلغ], Notes AS [ملاحظات], " & EmployeeDisplaySql(cn, "FinanceMovement", "", "EmployeeSerial") & " AS [الموظف], DeviceName AS [الجهاز (PC)]" & vbCrLf &
            "FROM dbo.FinanceMovement WHERE MovementID=@ID", cn)
            cmd.Parameters.AddWithValue("@ID", mId)
            Using dr As SqlDataReader = cmd.ExecuteReader()
                If dr.Read() Then AddReaderFields(dr, fields)
            End Using
        End Using
    End Sub

#End Region

#Region "قراءة الجداول (الهيدر / البنود / كل الأعمدة)"

    ''' <summary>
    ''' Runs a header query whose first column is aliased [__key]. On a hit, every other column is
    ''' added as a field under its alias and the key is returned; on a miss, nothing is added and
    ''' Nothing is returned.
    ''' </summary>
    Private Function ReadHeader(cn As SqlConnection, sql As String, ledgerNo As String,
                                partyCode As String, fields As List(Of DetailField)) As Object
        Using cmd As New SqlCommand(sql, cn)
            ' Both parameters are always supplied even when the query uses only @No; the number is
            ' trimmed to match the LTRIM(RTRIM()) comparisons in the SQL.
            cmd.Parameters.AddWithValue("@No", ledgerNo.Trim())
            cmd.Parameters.AddWithValue("@Party", If(partyCode, "").Trim())
            Using dr As SqlDataReader = cmd.ExecuteReader()
                If Not dr.Read() Then Return Nothing
                AddReaderFields(dr, fields)
                ' The key is read before the Using blocks dispose the reader, which frees the
                ' connection for the item query that follows.
                Return dr("__key")
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Maps a SELECT * row to fields through a fixed column-to-caption table and ignores unlisted
    ''' columns. It returns the key column's value, True when no key column is named, or Nothing
    ''' when no row matches.
    ''' </summary>
    Private Function ReadAllColumns(cn As SqlConnection, sql As String, ledgerNo As String,
                                    keyColumn As String, fields As List(Of DetailField)) As Object
        ' Lookups ignore case and several columns share one caption, such as PaymentMode and
        ' PaymentType, so whichever schema variant exists fills the same field.
        Dim labels As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"InvoiceDate", "تاريخ الفاتورة"}, {"Date", "التاريخ"}, {"PaymentMode", "طريقة الدفع"},
            {"PaymentType", "طريقة الدفع"}, {"SubTotal", "الإجمالي قبل الخصم"},
            {"GrandTotal", "صافي الفاتورة"}, {"Discount", "الخصم"}, {"DiscountAmount", "الخصم"},
            {"VATAmount", "الضريبة"}, {"VATAmt", "الضريبة"}, {"HomeDeliveryCharges", "خدمة التوصيل"},
            {"DeliveryCharge", "خدمة التوصيل"}, {"TotalPaid", "المدفوع"}, {"TotalPayment", "المدفوع"},
            {"Balance", "المتبقي"}, {"PaymentDue", "المتبقي"}, {"Amount", "المبلغ"}, {"FinanceAccountName", "الحساب"}, {"StoreName", "المخزن"},
            {"SalesmanName", "المندوب"}, {"AppOrderSource", "مصدر الطلب"}, {"PlatformCustomerName", "عميل المنصة"},
            {"EmployeeSerial", "الموظف"}, {"DeviceName", "الجهاز (PC)"}, {"Remarks", "ملاحظات"}}
        Using cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@No", ledgerNo.Trim())
            Using dr As SqlDataReader = cmd.ExecuteReader()
                If Not dr.Read() Then Return Nothing
                ' Tracks captions already filled from this row so that, for example, a non-empty
                ' Discount stops a later DiscountAmount from adding a second value.
                Dim used As New HashSet(Of String)
                For i As Integer = 0 To dr.FieldCount - 1
                    Dim caption As String = Nothing
                    If Not labels.TryGetValue(dr.GetName(i), caption) Then Continue For
                    If used.Contains(caption) Then Continue For
                    Dim v As String = FormatValue(dr.GetValue(i))
                    ' An empty value is skipped before its caption is marked used, so a later
                    ' alias column can still supply it; AddField also drops captions already
                    ' present from earlier sources.
                    If v = "" Then Continue For
                    used.Add(caption)
                    AddField(fields, caption, v)
                Next
                ' True lets a caller with no key column still test the result against Nothing.
                If keyColumn = "" Then Return True
                Return dr(keyColumn)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Adds each reader column as a field named by its alias, so the SQL aliases are the visible
    ''' captions.
    ''' </summary>
    Private Sub AddReaderFields(reader As SqlDataReader, fields As List(Of DetailField))
        For i As Integer = 0 To reader.FieldCount - 1
            Dim name As String = reader.GetName(i)
            ' Names beginning with two underscores, such as [__key], carry values for the caller
            ' and are never shown.
            If name.StartsWith("__") Then Continue For
            Dim v As String = FormatValue(reader.GetValue(i))
            ' Zero amounts, which FormatValue renders as "0.00", are hidden; integer zeros render
            ' as "0" and are kept.
            If v = "0.00" Then Continue For
            AddField(fields, name, v)
        Next
    End Sub

    ''' <summary>
    ''' Loads the line items for a header key and prefixes a row-number column [م] ordered by the
    ''' items table's identity column.
    ''' </summary>
    Private Function ReadItems(cn As SqlConnection, sql As String, key As Object,
                               tableName As String, tableAlias As String) As DataTable
        ' This is the fallback when the table has no identity column; ordering by a constant
        ' leaves both the numbering and the row order to the server.
        Dim orderCol As String = "(SELECT NULL)"
        ' A table without an identity column yields no row here, so ExecuteScalar returns Nothing
        ' and the fallback stays.
        Using cmd As New SqlCommand("SELECT TOP 1 name FROM sys.identity_columns WHERE object_id=OBJECT_ID(@T)", cn)
            cmd.Parameters.AddWithValue("@T", "dbo." & tableName)
            Dim res = cmd.ExecuteScalar()
            If res IsNot Nothing AndAlso res IsNot DBNull.Value Then
                orderCol = tableAlias & ".[" & Convert.ToString(res) & "]"
            End If
        End Using

        ' Rewrites the caller's query by dropping its leading "SELECT ". For example, "SELECT
        ' p.ProductName ... WHERE sp.StockID=@Key" becomes "SELECT ROW_NUMBER() OVER (ORDER BY
        ' sp.[<identity column>]) AS [م], p.ProductName ... WHERE sp.StockID=@Key ORDER BY
        ' sp.[<identity column>]".
        sql = "SELECT ROW_NUMBER() OVER (ORDER BY " & orderCol & ") AS [م], " &
              sql.Substring("SELECT ".Length) & " ORDER BY " & orderCol
        Dim dt As New DataTable()
        Using cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@Key", key)
            Using da As New SqlDataAdapter(cmd)
                ' Fill leaves the table empty, not Nothing, when the key has no items;
                ' ShowDetailsForm treats zero rows as no items.
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Passes the table, its alias, the column name ByEmployeeID and a fallback expression to
    ''' AccountingJournalHelper, and returns the SQL text it builds for splicing into a select list;
    ''' an empty alias is passed for unaliased queries.
    ''' </summary>
    Private Function EmployeeDisplaySql(cn As SqlConnection, tableName As String, tableAlias As String, fallback As String) As String
        Return AccountingJournalHelper.DisplayEmployeeSql(cn, Nothing, tableName, tableAlias, "ByEmployeeID", fallback)
    End Function

    ''' <summary>
    ''' COL_LENGTH returns NULL when either the table or the column is missing, so both cases report
    ''' False.
    ''' </summary>
    Private Function HasColumn(cn As SqlConnection, tableName As String, columnName As String) As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(@T,@C) IS NULL THEN 0 ELSE 1 END", cn)
            cmd.Parameters.AddWithValue("@T", "dbo." & tableName)
            cmd.Parameters.AddWithValue("@C", columnName)
            Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
        End Using
    End Function

    ''' <summary>
    ''' Because AddField keeps the first value per caption, captions already filled by
    ''' ReadAllColumns, such as a payment mode or device name, are not replaced by what this method
    ''' adds.
    ''' </summary>
    Private Sub LoadSalesInvoiceAudit(cn As SqlConnection, invoiceId As Object, fields As List(Of DetailField))
        ' Removes the employee field that ReadAllColumns derived from EmployeeSerial, so the
        ' creator and finaliser shown below take its place.
        fields.RemoveAll(Function(f) f.Caption = "الموظف")

        Dim paymentParts As New List(Of String)
        Dim usedCash As Boolean = False
        ' Split payments are summed per trimmed mode and modes netting to zero are dropped. For
        ' example, cash rows of 100 and 50 plus a card row of 200 give two parts, 150.00 and
        ' 200.00, in the order the server returns them.
        If HasTable(cn, "Invoice_Payment") Then
            Using c As New SqlCommand(
                "SELECT LTRIM(RTRIM(ISNULL(PaymentMode,N''))), SUM(ISNULL(TotalPaid,0)) " &
                "FROM dbo.Invoice_Payment WHERE InvoiceID=@ID " &
                "GROUP BY LTRIM(RTRIM(ISNULL(PaymentMode,N''))) HAVING SUM(ISNULL(TotalPaid,0))<>0", cn)
                c.Parameters.AddWithValue("@ID", invoiceId)
                Using dr As SqlDataReader = c.ExecuteReader()
                    While dr.Read()
                        Dim mode As String = dr.GetString(0)
                        ' Any of the three cash spellings marks the drawer as having received
                        ' cash, which only changes the caption of the drawer field below.
                        If mode = "نقدا" OrElse mode = "نقدي" OrElse mode = "نقدى" Then usedCash = True
                        ' A blank mode is shown under a placeholder caption rather than dropped.
                        paymentParts.Add((If(mode = "", "غير محدد", mode)) & ": " & Convert.ToDecimal(dr.GetValue(1)).ToString("N2"))
                    End While
                End Using
            End Using
        End If
        If paymentParts.Count > 0 Then AddField(fields, "طريقة الدفع", String.Join("  |  ", paymentParts))

        ' Missing invoice columns become the SQL literal NULL, so the select below stays valid on
        ' schemas without them and ISNULL turns the value into an empty string.
        Dim finalizeEmpExpr As String = If(HasColumn(cn, "InvoiceInfo", "FinalizedByEmployeeSerial"),
            "ii.FinalizedByEmployeeSerial", "NULL")
        Dim createEmpExpr As String = If(HasColumn(cn, "InvoiceInfo", "EmployeeSerial"),
            "ii.EmployeeSerial", "NULL")
        createEmpExpr = EmployeeDisplaySql(cn, "InvoiceInfo", "ii", createEmpExpr)
        finalizeEmpExpr = AccountingJournalHelper.DisplayEmployeeSql(cn, Nothing, "InvoiceInfo", "ii", "FinalizedByEmployeeID", finalizeEmpExpr)
        Dim deviceExpr As String = If(HasColumn(cn, "InvoiceInfo", "DeviceName"),
            "ii.DeviceName", "NULL")

        ' Every column is wrapped in ISNULL(...,N'') so GetString never meets DBNull; the LEFT
        ' JOIN keeps the invoice when it has no shift.
        Using c As New SqlCommand(
            "SELECT TOP 1 LTRIM(RTRIM(ISNULL(ps.CashPointName,N''))), LTRIM(RTRIM(ISNULL(" & createEmpExpr & ",N'')))," & vbCrLf &
            "       LTRIM(RTRIM(ISNULL(" & finalizeEmpExpr & ",N''))), LTRIM(RTRIM(ISNULL(" & deviceExpr & ",N'')))" & vbCrLf &
            "FROM dbo.InvoiceInfo ii LEFT JOIN dbo.PosShift ps ON ps.ShiftID=ii.ShiftID WHERE ii.Inv_ID=@ID", cn)
            c.Parameters.AddWithValue("@ID", invoiceId)
            Using dr As SqlDataReader = c.ExecuteReader()
                If dr.Read() Then
                    Dim cashPoint As String = dr.GetString(0)
                    AddField(fields, If(usedCash, "نقطة البيع (استلمت الكاش)", "نقطة البيع (الدرج)"), cashPoint)
                    AddField(fields, "أنشأ الفاتورة", dr.GetString(1))
                    ' The finaliser appears only when it differs from the creator, ignoring case;
                    ' empty names are discarded by AddField.
                    If Not dr.GetString(2).Equals(dr.GetString(1), StringComparison.OrdinalIgnoreCase) Then
                        AddField(fields, "أنهى الفاتورة", dr.GetString(2))
                    End If
                    AddField(fields, "الجهاز (PC)", dr.GetString(3))
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The N'U' type limits the check to user tables, so a view with the same name reports False.
    ''' </summary>
    Private Function HasTable(cn As SqlConnection, tableName As String) As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(@T,N'U') IS NULL THEN 0 ELSE 1 END", cn)
            cmd.Parameters.AddWithValue("@T", "dbo." & tableName)
            Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
        End Using
    End Function

#End Region

#Region "حاوية البيانات + تنسيق القيم + عرض الفورم الموحّد"

    ''' <summary>
    ''' Holds one caption/value pair; list order is display order, filled two pairs per grid row.
    ''' </summary>
    Private Class DetailField
        Public Caption As String
        Public Value As String
    End Class

    ''' <summary>
    ''' Blank values are dropped, a caption already present keeps its first value, and stored values
    ''' are trimmed.
    ''' </summary>
    Private Sub AddField(fields As List(Of DetailField), caption As String, value As String)
        If String.IsNullOrWhiteSpace(value) Then Exit Sub
        If fields.Exists(Function(f) f.Caption = caption) Then Exit Sub
        fields.Add(New DetailField With {.Caption = caption, .Value = value.Trim()})
    End Sub

    ''' <summary>
    ''' Returns "" for a null row, a missing column or a DB null, so callers never handle Nothing.
    ''' </summary>
    Private Function ReadText(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return ""
        Return Convert.ToString(row(columnName)).Trim()
    End Function

    ''' <summary>
    ''' Null or DBNull becomes "", which AddField then drops, so absent database values never
    ''' produce empty fields.
    ''' </summary>
    Private Function FormatValue(value As Object) As String
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return ""
        If TypeOf value Is DateTime Then
            Dim d As DateTime = CDate(value)
            ' Midnight values show only year/month/day; any other time adds a 12-hour clock with
            ' an AM/PM marker.
            Return If(d.TimeOfDay = TimeSpan.Zero, d.ToString("yyyy/MM/dd"), d.ToString("yyyy/MM/dd hh:mm tt"))
        ElseIf TypeOf value Is Decimal OrElse TypeOf value Is Double OrElse TypeOf value Is Single Then
            ' Decimal and floating values get two decimals with group separators under the current
            ' culture; for example, 1234.5 becomes "1,234.50" where comma grouping applies.
            ' Integers fall through to plain ToString.
            Return Convert.ToDecimal(value).ToString("N2")
        ElseIf TypeOf value Is Boolean Then
            Return If(CBool(value), "نعم", "لا")
        End If
        Return Convert.ToString(value).Trim()
    End Function

    ''' <summary>
    ''' يعرض نافذة موحّدة بنفس التنسيق لكل الشاشات (بيانات بحقلين في كل سطر + شبكة الأصناف).
    ''' </summary>
    Private Sub ShowDetailsForm(owner As IWin32Window, title As String,
                                fields As List(Of DetailField), items As DataTable)
        Dim primary As Color = Color.FromArgb(38, 70, 83)
        Dim hasItems As Boolean = (items IsNot Nothing AndAlso items.Rows.Count > 0)

        Using dlg As New Form()
            dlg.Text = title
            dlg.RightToLeft = RightToLeft.Yes
            dlg.RightToLeftLayout = True
            dlg.StartPosition = FormStartPosition.CenterParent
            ' Two fields per row, rounded up: 7 fields give 4 rows, the last with its second pair
            ' blank.
            Dim rows As Integer = (fields.Count + 1) \ 2
            ' Without items the height grows 32 px per row up to 560; for example, 4 rows give 160
            ' + 128 = 288. With items the height is fixed at 680.
            dlg.Size = New Size(980, If(hasItems, 680, Math.Min(560, 160 + rows * 32)))
            dlg.MinimizeBox = False
            dlg.ShowInTaskbar = False
            dlg.KeyPreview = True
            dlg.BackColor = Color.White
            dlg.Font = New Font("Segoe UI", 10.0F)
            ' KeyPreview routes Escape to the form before the focused grid sees it; the close
            ' button's Cancel result also closes the modal.
            AddHandler dlg.KeyDown, Sub(s, e) If e.KeyCode = Keys.Escape Then dlg.Close()

            Dim lblTitle As New Label() With {.Dock = DockStyle.Top, .Height = 46, .Text = title,
                .BackColor = primary, .ForeColor = Color.White, .Font = New Font("Segoe UI", 13.0F, FontStyle.Bold),
                .TextAlign = ContentAlignment.MiddleCenter}

            Dim grid As DataGridView = NewDetailsGrid(primary)
            grid.Columns.Add("Caption1", "البيان")
            grid.Columns.Add("Value1", "القيمة")
            grid.Columns.Add("Caption2", "البيان")
            grid.Columns.Add("Value2", "القيمة")
            For Each c As Integer In {0, 2}
                grid.Columns(c).Width = 175
                grid.Columns(c).DefaultCellStyle.Font = New Font("Segoe UI", 10.0F, FontStyle.Bold)
                grid.Columns(c).DefaultCellStyle.ForeColor = primary
                grid.Columns(c + 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Next
            grid.Columns(1).DividerWidth = 3
            ' Steps by two so each grid row shows fields i and i+1; an odd count leaves the final
            ' pair of cells empty.
            For i As Integer = 0 To fields.Count - 1 Step 2
                If i + 1 < fields.Count Then
                    grid.Rows.Add(fields(i).Caption, fields(i).Value, fields(i + 1).Caption, fields(i + 1).Value)
                Else
                    grid.Rows.Add(fields(i).Caption, fields(i).Value, "", "")
                End If
            Next

            Dim pnlFooter As New Panel() With {.Dock = DockStyle.Bottom, .Height = 52,
                .BackColor = Color.FromArgb(245, 247, 248)}
            Dim btnClose As New Button() With {.Text = "إغلاق", .Size = New Size(120, 36),
                .Location = New Point(12, 8), .FlatStyle = FlatStyle.Flat, .BackColor = primary,
                .ForeColor = Color.White, .Font = New Font("Segoe UI", 10.5F, FontStyle.Bold),
                .DialogResult = DialogResult.Cancel}
            btnClose.FlatAppearance.BorderSize = 0
            pnlFooter.Controls.Add(btnClose)
            dlg.CancelButton = btnClose

            If hasItems Then
                grid.Dock = DockStyle.Top
                ' The header grid height tracks its rows up to 330; for example, 4 rows give 42 +
                ' 120 = 162, leaving the rest for the items grid.
                grid.Height = Math.Min(330, 42 + rows * 30)
                Dim lblItems As New Label() With {.Dock = DockStyle.Top, .Height = 34,
                    .Text = "الأصناف (" & items.Rows.Count.ToString() & ")",
                    .BackColor = Color.FromArgb(236, 241, 243), .ForeColor = primary,
                    .Font = New Font("Segoe UI", 11.0F, FontStyle.Bold),
                    .TextAlign = ContentAlignment.MiddleRight, .Padding = New Padding(0, 0, 10, 0)}
                Dim gridItems As DataGridView = NewDetailsGrid(primary)
                gridItems.Dock = DockStyle.Fill
                gridItems.DataSource = items
                ' Column types are known only after binding, so formatting is applied here. Dates
                ' show as year/month/day, numbers with grouping and up to two decimals, the
                ' row-number column is narrow and centred, and the item name column fills spare
                ' width.
                AddHandler gridItems.DataBindingComplete,
                     Sub()
                         For Each col As DataGridViewColumn In gridItems.Columns
                             col.SortMode = DataGridViewColumnSortMode.Automatic
                             If col.ValueType Is GetType(Date) Then col.DefaultCellStyle.Format = "yyyy/MM/dd"
                             If col.ValueType Is GetType(Decimal) OrElse col.ValueType Is GetType(Double) Then _
                                 col.DefaultCellStyle.Format = "#,##0.##"
                             If col.HeaderText = "م" Then
                                 col.Width = 50
                                 col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                             ElseIf col.HeaderText = "الصنف" Then
                                 col.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                             Else
                                 col.Width = 115
                             End If
                         Next
                     End Sub
                Dim lblItemsTotal As New Label() With {.AutoSize = False, .Size = New Size(360, 36),
                    .Location = New Point(150, 8), .Font = New Font("Segoe UI", 11.0F, FontStyle.Bold),
                    .ForeColor = primary, .TextAlign = ContentAlignment.MiddleLeft}
                ' Sums the item total column, skipping nulls; for example, rows of 100, null and
                ' 50.25 give 150.25. Item queries without that column leave the label empty.
                If items.Columns.Contains("الإجمالي") Then
                    Dim grand As Decimal = 0D
                    For Each r As DataRow In items.Rows
                        If Not r.IsNull("الإجمالي") Then grand += Convert.ToDecimal(r("الإجمالي"))
                    Next
                    lblItemsTotal.Text = "إجمالي الأصناف: " & grand.ToString("N2")
                End If
                pnlFooter.Controls.Add(lblItemsTotal)
                ' Docked controls are laid out in reverse order of adding, so the fill grid goes
                ' in first and takes whatever the later top-docked header grid and caption leave.
                dlg.Controls.Add(gridItems)
                dlg.Controls.Add(lblItems)
                dlg.Controls.Add(grid)
            Else
                grid.Dock = DockStyle.Fill
                dlg.Controls.Add(grid)
            End If

            ' Added last so the title and footer claim the top and bottom edges before the grids;
            ' reordering these adds reorders the stacked panels.
            dlg.Controls.Add(lblTitle)
            dlg.Controls.Add(pnlFooter)
            FocusCloseButtonWhenShown(dlg, btnClose)
            dlg.ShowDialog(owner)
        End Using
    End Sub

    ''' <summary>
    ''' Focus is deferred to the Shown event because a control on a form that is not yet visible
    ''' cannot take focus; this gives the button, not the grid, the initial keyboard focus.
    ''' </summary>
    Private Sub FocusCloseButtonWhenShown(dlg As Form, closeButton As Button)
        AddHandler dlg.Shown, Sub() closeButton.Focus()
    End Sub

    ''' <summary>
    ''' Builds the shared read-only styling for both grids; header visual styles are turned off so
    ''' the custom header colours take effect.
    ''' </summary>
    Private Function NewDetailsGrid(primary As Color) As DataGridView
        Dim dgv As New DataGridView() With {
            .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False, .RowHeadersVisible = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
            .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None,
            .EnableHeadersVisualStyles = False, .CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal,
            .GridColor = Color.FromArgb(225, 230, 232), .ColumnHeadersHeight = 36,
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing,
            .RightToLeft = RightToLeft.Yes}
        dgv.RowTemplate.Height = 30
        dgv.ColumnHeadersDefaultCellStyle.BackColor = primary
        dgv.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        ' The header selection colour matches its background so headers do not change colour when
        ' selected.
        dgv.ColumnHeadersDefaultCellStyle.SelectionBackColor = primary
        dgv.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 10.0F, FontStyle.Bold)
        dgv.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv.DefaultCellStyle.SelectionBackColor = Color.FromArgb(178, 223, 219)
        dgv.DefaultCellStyle.SelectionForeColor = Color.FromArgb(33, 33, 33)
        dgv.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(244, 248, 249)
        Return dgv
    End Function

#End Region

End Module

' Builds a snapshot of the local SQL Server database as one flat list of ErpCloudRow records, each
' holding an entity name, an id and a JSON object of text fields. Read first requires a fixed set
' of dbo tables to exist. It then probes optional columns with HasColumn so each SQL statement
' fits the schema it finds, and streams every query through ReadRows, whose callbacks append to
' one shared list. The optional readers run next, and ValidateUniqueRows rejects any repeated key.
' Only then do EnrichAnalytics and EnrichDiscountValues add fields to sales and purchase rows that
' are already in the list, so they must come last. Every value passes through LimitedText,
' DecimalText, DateText or Stamp, which throw InvalidOperationException on text that is too long
' or numbers out of range; ReadRows rewraps such errors with the source table and the row's
' identifying columns.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq
Imports System.Text.RegularExpressions
Namespace OfflineWebLink
Public Class ErpCloudSnapshot
    ''' <summary>
    ''' historyFrom bounds only the dated sources (documents, shifts, attendance, orders), and
    ''' ReadRows binds only its date part. Stock, customers and suppliers are read in full.
    ''' itemSalesVersion 1 adds daily item sales per product; 2 or more switches to the detailed
    ''' breakdown and adds card columns to reorder rows. Any exception ends the call without a
    ''' result, so a partly built list is never returned.
    ''' </summary>
    Public Shared Function Read(cn As SqlConnection, historyFrom As DateTime, Optional includeAnalytics As Boolean = False, Optional includeExtraFields As Boolean = False, Optional progress As Action(Of String, Integer) = Nothing, Optional includeReturns As Boolean = False, Optional includeReorder As Boolean = False, Optional itemSalesVersion As Integer = 0) As List(Of ErpCloudRow)
        ' A null progress callback becomes a no-op, so the many calls below need no null checks;
        ' every call in this file passes -1 as the percent.
        If progress Is Nothing Then
            progress = Sub(message, percent)
                       End Sub
        End If
        progress("جارٍ فحص جداول المصدر", -1)
        ' The one list that every reader and callback appends to; the progress messages report its
        ' running count.
        Dim rows As New List(Of ErpCloudRow)
        ' أي جدول مفقود يوقف التصدير
        For Each tableName In {"Product", "StockMovement", "Customer", "LedgerBook", "Supplier", "SupplierLedgerBook", "InvoiceInfo", "Stock", "SalesReturn", "PurchaseReturn", "PosShift", "EmployeeAttendance"}
            ' OBJECT_ID with type 'U' yields NULL unless a user table with that dbo name exists.
            ' The check is parameterised and runs before any data query.
            Using cc As New SqlCommand("SELECT OBJECT_ID(@name,'U')", cn)
                cc.Parameters.AddWithValue("@name", "dbo." & tableName)
                If cc.ExecuteScalar() Is DBNull.Value Then Throw New InvalidOperationException("جدول " & tableName & " غير موجود. حدّث قاعدة البرنامج قبل الربط؛ لم تُحذف أي بيانات من الويب.")
            End Using
        Next
        ' A NULL InvoiceStatus counts as 1, so on schemas with the column only status-1 or NULL
        ' invoices are read. Without the column no filter is added.
        Dim invoiceStatusFilter = If(HasColumn(cn, "InvoiceInfo", "InvoiceStatus"), " AND ISNULL(i.InvoiceStatus,1)=1", "")
        ' Deleted purchases are excluded. PurchaseSaveState is preferred; IsSuspended is used only
        ' when PurchaseSaveState is absent, so at most one of the two filters applies.
        Dim stockExclusions = If(HasColumn(cn, "Stock", "IsDeleted"), " AND ISNULL(i.IsDeleted,0)=0", "") & If(HasColumn(cn, "Stock", "PurchaseSaveState"), " AND ISNULL(i.PurchaseSaveState,0)=0", If(HasColumn(cn, "Stock", "IsSuspended"), " AND ISNULL(i.IsSuspended,0)=0", ""))
        ' Subtracted from GrandTotal in the purchases query. For example, GrandTotal 1500 with
        ' PreviousDue 300 gives a total of 1200; without the column the full GrandTotal is used.
        Dim duePrevious = If(HasColumn(cn, "Stock", "PreviousDue"), "ISNULL(i.PreviousDue,0)", "0")
        ' Divisor that turns base quantities into large units; a zero or NULL SmallUnitQty falls
        ' back to 1 so SQL never divides by zero. For example, a SignedQty sum of 36 with
        ' SmallUnitQty 12 gives 3.
        Dim quantityUnit = If(HasColumn(cn, "Product", "SmallUnitQty"), "CASE WHEN ISNULL(p.SmallUnitQty,0)>0 THEN p.SmallUnitQty ELSE 1 END", "1")
        ' Barcode is not in the GROUP BY, so it is read through MAX, which yields one value per
        ' group.
        Dim barcodeExpr = If(HasColumn(cn, "Product", "Barcode"), "MAX(p.Barcode)", "CAST(NULL AS nvarchar(100))")
        progress("جارٍ قراءة الأصناف والأرصدة؛ تمت قراءة " & rows.Count & " سجل حتى الآن", -1)
        ' One row per product, warehouse, batch and expiry day, summing SignedQty over all
        ' movements; this query has no @from filter. The quantityUnit expression is repeated in
        ' GROUP BY because it reads p.SmallUnitQty, which is not otherwise grouped. The Barcode
        ' column is a constant empty string, so it adds nothing to the key.
        ReadRows(cn, "SELECT " & barcodeExpr & " primary_barcode,p.PID,p.ProductCode,p.ProductName,p.CostPrice,p.SellingPrice,sm.WarehouseID,ISNULL(sm.WarehouseName,N'') WarehouseName,CAST(N'' AS nvarchar(100)) Barcode,ISNULL(sm.BatchNo,N'') BatchNo,CONVERT(date,sm.ExpiryDate) ExpiryDate,CAST(SUM(sm.SignedQty)/" & quantityUnit & " AS decimal(18,4)) quantity FROM dbo.StockMovement sm JOIN dbo.Product p ON p.PID=sm.ProductID GROUP BY p.PID,p.ProductCode,p.ProductName,p.CostPrice,p.SellingPrice,sm.WarehouseID,ISNULL(sm.WarehouseName,N''),ISNULL(sm.BatchNo,N''),CONVERT(date,sm.ExpiryDate)," & quantityUnit, historyFrom, Sub(r)
            ' The id is built by hashing a compact JSON array of the grouping fields, with expiry
            ' normalised to yyyy-MM-dd. The same field values give the same input to Hash, and a
            ' change in any field gives a different input.
            Dim key = ErpCloudSettings.Hash(New JArray(r("PID").ToString(), r("WarehouseID").ToString(), r("WarehouseName").ToString(), r("Barcode").ToString(), r("BatchNo").ToString(), DateText(r("ExpiryDate"))).ToString(Newtonsoft.Json.Formatting.None))
            Dim data = New JObject From {
                {"code", LimitedText(r("ProductCode"), 100)},
                {"name", LimitedText(r("ProductName"))},
                {"warehouse", LimitedText(r("WarehouseName"))},
                {"quantity", DecimalText(r("quantity"), "quantity")},
                {"cost_value", DecimalText(If(r("quantity") Is DBNull.Value, 0D, Convert.ToDecimal(r("quantity"))) * If(r("CostPrice") Is DBNull.Value, 0D, Convert.ToDecimal(r("CostPrice"))), "cost_value (quantity * CostPrice)")},
                {"selling_price", DecimalText(r("SellingPrice"), "SellingPrice")},
                {"expiry_date", DateText(r("ExpiryDate"))}
            }
            ' Added only on request; a blank barcode becomes null instead of the placeholder text.
            If includeExtraFields Then data("primary_barcode") = LimitedText(r("primary_barcode"), 100, True)
            rows.Add(New ErpCloudRow With {.Entity = "stock", .Id = key, .Data = data})
        End Sub)
        progress("جارٍ قراءة العملاء؛ تمت قراءة " & rows.Count & " سجل حتى الآن", -1)
        ' Balance is debits minus credits from LedgerBook, matched on trimmed PartyID against
        ' trimmed CustomerID. Customers with no ledger lines get 0 through COALESCE. The row id is
        ' the internal ID, while code carries CustomerID.
        ReadRows(cn, "SELECT c.ID,c.CustomerID,c.Name,c.ContactNo,c.Address,COALESCE(b.balance,0) balance FROM dbo.Customer c LEFT JOIN (SELECT LTRIM(RTRIM(PartyID)) code,SUM(Debit-Credit) balance FROM dbo.LedgerBook GROUP BY LTRIM(RTRIM(PartyID))) b ON b.code=LTRIM(RTRIM(c.CustomerID))", historyFrom,
        Sub(r) rows.Add(New ErpCloudRow With {.Entity = "customers", .Id = r("ID").ToString(), .Data = New JObject From {{"code", LimitedText(r("CustomerID"), 100)}, {"name", LimitedText(r("Name"))}, {"phone", LimitedText(r("ContactNo"), 200, True)}, {"address", LimitedText(r("Address"), 200, True)}, {"balance", DecimalText(r("balance"), "balance")}}}))
        progress("جارٍ قراءة الموردين؛ تمت قراءة " & rows.Count & " سجل حتى الآن", -1)
        ' The sign is reversed relative to customers (credit minus debit). For example, credits of
        ' 500 and debits of 200 give a balance of 300.
        ReadRows(cn, "SELECT c.ID,c.SupplierID,c.Name,c.ContactNo,COALESCE(b.balance,0) balance FROM dbo.Supplier c LEFT JOIN (SELECT LTRIM(RTRIM(PartyID)) code,SUM(Credit-Debit) balance FROM dbo.SupplierLedgerBook GROUP BY LTRIM(RTRIM(PartyID))) b ON b.code=LTRIM(RTRIM(c.SupplierID))", historyFrom,
        Sub(r) rows.Add(New ErpCloudRow With {.Entity = "suppliers", .Id = r("ID").ToString(), .Data = New JObject From {{"code", LimitedText(r("SupplierID"), 100)}, {"name", LimitedText(r("Name"))}, {"phone", LimitedText(r("ContactNo"), 200, True)}, {"balance", DecimalText(r("balance"), "balance")}}}))
        progress("جارٍ قراءة المبيعات؛ تمت قراءة " & rows.Count & " سجل حتى الآن", -1)
        ' The column aliases id, code, date, party, total, paid and balance are the names
        ' AddDocument reads.
        ReadRows(cn, "SELECT i.Inv_ID id,i.InvoiceNo code,i.InvoiceDate date,c.Name party,i.GrandTotal total,i.TotalPaid paid,i.Balance balance FROM dbo.InvoiceInfo i LEFT JOIN dbo.Customer c ON c.ID=i.CustomerID WHERE i.InvoiceDate>=@from" & invoiceStatusFilter, historyFrom, Sub(r) AddDocument(rows, "sales", r, False))
        progress("جارٍ قراءة المشتريات؛ تمت قراءة " & rows.Count & " سجل حتى الآن", -1)
        ' Total is net of the previous due when that column exists, and the stock exclusions built
        ' above apply.
        ReadRows(cn, "SELECT i.ST_ID id,i.InvoiceNo code,i.[Date] date,c.Name party,ISNULL(i.GrandTotal,0)-" & duePrevious & " total,i.TotalPayment paid,i.PaymentDue balance FROM dbo.Stock i LEFT JOIN dbo.Supplier c ON c.ID=i.SupplierID WHERE i.[Date]>=@from" & stockExclusions, historyFrom, Sub(r) AddDocument(rows, "purchases", r, False))
        progress("جارٍ قراءة مرتجعات البيع؛ تمت قراءة " & rows.Count & " سجل حتى الآن", -1)
        ' -ABS makes every return total negative whatever its stored sign: 250 and -250 both
        ' become -250. The customer comes through the original invoice. These rows join the
        ' "sales" entity with a return- id prefix.
        ReadRows(cn, "SELECT r.SR_ID id,r.SRNo code,r.[Date] date,c.Name party,-ABS(ISNULL(r.GrandTotal,0)) total FROM dbo.SalesReturn r LEFT JOIN dbo.InvoiceInfo i ON i.Inv_ID=r.SalesID LEFT JOIN dbo.Customer c ON c.ID=i.CustomerID WHERE r.[Date]>=@from", historyFrom, Sub(r) AddDocument(rows, "sales", r, True))
        progress("جارٍ قراءة مرتجعات الشراء؛ تمت قراءة " & rows.Count & " سجل حتى الآن", -1)
        ' Same shape as sales returns. The supplier is taken from the original purchase, and the
        ' total is forced negative.
        ReadRows(cn, "SELECT r.PR_ID id,r.PRNo code,r.[Date] date,c.Name party,-ABS(ISNULL(r.GrandTotal,0)) total FROM dbo.PurchaseReturn r LEFT JOIN dbo.Stock i ON i.ST_ID=r.PurchaseID LEFT JOIN dbo.Supplier c ON c.ID=i.SupplierID WHERE r.[Date]>=@from", historyFrom, Sub(r) AddDocument(rows, "purchases", r, True))
        progress("جارٍ قراءة تسليم الشيفت؛ تمت قراءة " & rows.Count & " سجل حتى الآن", -1)
        ' Only shifts with Status 1 that were closed on or after the start date are read.
        ReadRows(cn, "SELECT ShiftID,CashPointName,OpenedByUserName,ClosedByUserName,RecipientUserName,OpenedAt,ClosedAt,OpeningBalance,ExpectedCashAmount,ActualCashAmount,DifferenceAmount,TransferAmount,RemainingAmount,Notes FROM dbo.PosShift WHERE Status=1 AND ClosedAt>=@from", historyFrom,
        Sub(r)
            ' ShiftID serves as both the id and the code.
            rows.Add(New ErpCloudRow With {.Entity = "shifts", .Id = r("ShiftID").ToString(),
            .Data = New JObject From {
                {"code", r("ShiftID").ToString()}, {"date", DateText(r("ClosedAt"))},
                {"cash_point", LimitedText(r("CashPointName"))}, {"opened_by", LimitedText(r("OpenedByUserName"))},
                {"closed_by", LimitedText(r("ClosedByUserName"), 200, True)}, {"recipient", LimitedText(r("RecipientUserName"))},
                {"opened_at", Stamp(r("OpenedAt"))}, {"closed_at", Stamp(r("ClosedAt"))},
                {"opening_balance", DecimalText(r("OpeningBalance"), "OpeningBalance")},
                {"expected_cash", DecimalText(r("ExpectedCashAmount"), "ExpectedCashAmount")},
                {"actual_cash", DecimalText(r("ActualCashAmount"), "ActualCashAmount")},
                {"difference", DecimalText(r("DifferenceAmount"), "DifferenceAmount")},
                {"transfer", DecimalText(r("TransferAmount"), "TransferAmount")},
                {"remaining", DecimalText(r("RemainingAmount"), "RemainingAmount")},
                {"notes", LimitedText(r("Notes"), 1000, True)}}})
        End Sub)
        progress("جارٍ قراءة الحضور والانصراف؛ تمت قراءة " & rows.Count & " سجل حتى الآن", -1)
        ' The date filter uses CheckInTime, so a shift counts toward the day it started.
        ReadRows(cn, "SELECT AttendanceID,EmployeeCode,FullName,WorkDate,CheckInTime,CheckOutTime FROM dbo.EmployeeAttendance WHERE CheckInTime>=@from", historyFrom,
        Sub(r)
            Dim hours As Decimal = 0
            ' Hours stay 0 while there is no check-out time. For example, 09:00 to 17:30 gives
            ' 8.5; DecimalText later rounds the double-derived value to four places.
            If r("CheckOutTime") IsNot DBNull.Value Then hours = CDec((CDate(r("CheckOutTime")) - CDate(r("CheckInTime"))).TotalHours)
            rows.Add(New ErpCloudRow With {.Entity = "attendance", .Id = r("AttendanceID").ToString(),
            .Data = New JObject From {
                {"code", LimitedText(r("EmployeeCode"), 100)}, {"name", LimitedText(r("FullName"))},
                {"date", DateText(If(r("WorkDate") Is DBNull.Value, r("CheckInTime"), r("WorkDate")))},
                {"check_in", Stamp(r("CheckInTime"))}, {"check_out", Stamp(r("CheckOutTime"))},
                {"hours", DecimalText(hours, "hours")}}})
        End Sub)
        ' Always called; the method decides from column probes which order sources exist.
        ReadPurchaseOrders(cn, rows, historyFrom)
        If includeReturns Then
            progress("جارٍ قراءة تفاصيل مرتجعات البيع؛ السجلات " & rows.Count, -1)
            ReadSalesReturns(cn, rows, historyFrom)
        End If
        If includeReorder Then
            progress("جارٍ حساب أصناف حد الطلب حسب البيع؛ السجلات " & rows.Count, -1)
            ' Card columns (producer, flags, unit breakdown) are added only when itemSalesVersion
            ' is 2 or more.
            ReadReorderItems(cn, rows, historyFrom, itemSalesVersion >= 2)
        End If
        If itemSalesVersion >= 1 Then
            progress("جارٍ تجميع مبيعات الأصناف يوم بيوم؛ السجلات " & rows.Count, -1)
            ' The detailed breakdown is chosen by the same threshold as the card columns above.
            ReadItemSales(cn, rows, historyFrom, itemSalesVersion >= 2)
        End If
        ' Runs before enrichment because both enrich methods build dictionaries with ToDictionary
        ' on Key. This check covers every entity and reports the duplicate in a readable message
        ' instead of a generic dictionary error.
        ValidateUniqueRows(rows)
        ' This message is posted even when neither enrichment flag is set.
        progress("جارٍ تجهيز تحليلات الفواتير والخصومات؛ السجلات " & rows.Count, -1)
        ' The enrich steps change Data on rows that already exist and add no rows, so the
        ' uniqueness check above stays valid.
        If includeAnalytics Then EnrichAnalytics(cn, rows, historyFrom)
        If includeExtraFields Then EnrichDiscountValues(cn, rows, historyFrom)
        Return rows
    End Function
    ''' <summary>
    ''' Reads two optional order-history tables into "purchase_orders" rows. Their ids start with
    ''' local- and online-, so rows from the two sources cannot share an id.
    ''' </summary>
    Private Shared Sub ReadPurchaseOrders(cn As SqlConnection, rows As List(Of ErpCloudRow), historyFrom As DateTime)
        ' The first source is read only when both probe columns exist. The callback reads OrderID,
        ' CreatedAt, SupplierName, Mobile, StatusText, UserName, ItemCount and MessageText by name
        ' from SELECT *, so those columns must be present as well.
        If HasColumn(cn, "WhatsAppPurchaseOrderHistory", "SourceName") AndAlso HasColumn(cn, "WhatsAppPurchaseOrderHistory", "EstimatedTotal") Then
            ' Probed once before the reader opens, because the connection is busy while the
            ' callback runs.
            Dim hasJson = HasColumn(cn, "WhatsAppPurchaseOrderHistory", "ItemsJson")
            ReadRows(cn, "SELECT * FROM dbo.WhatsAppPurchaseOrderHistory WHERE CreatedAt>=@from", historyFrom,
            Sub(r)
                ' The prefix depends on an exact match of the trimmed source name to one fixed
                ' label; every other source, including a blank one (which LimitedText turns into
                ' placeholder text), gets WA-.
                Dim code = If(LimitedText(r("SourceName")) = "ابن سينا", "IS-", "WA-") & r("OrderID").ToString()
                rows.Add(New ErpCloudRow With {.Entity = "purchase_orders", .Id = "local-" & r("OrderID").ToString(),
                .Data = New JObject From {
                    {"code", code}, {"date", DateText(r("CreatedAt"))}, {"occurred_at", Stamp(r("CreatedAt"))},
                    {"supplier", LimitedText(r("SupplierName"), 200, True)}, {"phone", LimitedText(r("Mobile"), 200, True)},
                    {"order_source", LimitedText(r("SourceName"))}, {"order_status", LimitedText(r("StatusText"))},
                    {"order_user", LimitedText(r("UserName"), 200, True)}, {"item_count", DecimalText(r("ItemCount"), "ItemCount")},
                    {"estimated_total", If(r("EstimatedTotal") Is DBNull.Value, Nothing, DecimalText(r("EstimatedTotal"), "EstimatedTotal"))},
                    {"order_items", LimitedText(r("MessageText"), 64000, True)}}})
                ' Writes to the last list item, which is the row added just above in the same
                ' callback.
                If hasJson AndAlso Not r("ItemsJson") Is DBNull.Value Then rows(rows.Count - 1).Data("order_items_json") = LimitedText(r("ItemsJson"), 240000, True)
            End Sub)
        End If
        ' The second source stores each order as a JSON payload in one column.
        If HasColumn(cn, "OnlinePurchaseOrderHistory", "Payload") Then
            ReadRows(cn, "SELECT HistoryKey,CreatedAt,Payload FROM dbo.OnlinePurchaseOrderHistory WHERE CreatedAt>=@from", historyFrom,
            Sub(r)
                ' A parse failure raises a JSON exception rather than InvalidOperationException,
                ' so ReadRows passes it on without adding table and row details.
                Dim p = JObject.Parse(CStr(r("Payload")))
                Dim batchId = p.Value(Of String)("BulkOrderId")
                ' With no bulk order id, the code becomes "ON-" plus the first 12 characters of
                ' HistoryKey; Substring needs the key to be at least 12 characters long.
                If String.IsNullOrWhiteSpace(batchId) Then batchId = "ON-" & CStr(r("HistoryKey")).Substring(0, 12)
                ' A missing property and an explicit JSON null both leave estimated_total null.
                Dim totalToken = p("EstimatedTotal")
                rows.Add(New ErpCloudRow With {.Entity = "purchase_orders", .Id = "online-" & CStr(r("HistoryKey")),
                .Data = New JObject From {
                    {"code", batchId}, {"date", DateText(r("CreatedAt"))}, {"occurred_at", Stamp(r("CreatedAt"))},
                    {"supplier", LimitedText(p.Value(Of String)("SupplierNames"), 64000, True, "SupplierNames; HistoryKey=" & CStr(r("HistoryKey")))}, {"phone", Nothing},
                    {"order_source", "أون لاين"}, {"order_status", LimitedText(p.Value(Of String)("StatusText"), 200, False, "StatusText; HistoryKey=" & CStr(r("HistoryKey")))},
                    {"order_user", LimitedText(p.Value(Of String)("UserName"), 200, True, "UserName; HistoryKey=" & CStr(r("HistoryKey")))},
                    {"item_count", DecimalText(p.Value(Of Integer)("ProductCount"), "ProductCount")},
                    {"estimated_total", If(totalToken IsNot Nothing AndAlso totalToken.Type <> JTokenType.Null, DecimalText(totalToken.Value(Of Decimal)(), "EstimatedTotal"), Nothing)},
                    {"order_items", LimitedText(p.Value(Of String)("ItemsText"), 64000, True, "ItemsText; HistoryKey=" & CStr(r("HistoryKey")))}}})
                ' Item details are attached only when Items is a JSON array, serialised compactly
                ' under the same 240000-character cap as the local source.
                If TypeOf p("Items") Is JArray Then
                    rows(rows.Count - 1).Data("order_items_json") = LimitedText(p("Items").ToString(Newtonsoft.Json.Formatting.None), 240000, True)
                End If
            End Sub)
        End If
    End Sub
    ''' <summary>
    ''' Works in two passes. The first groups return lines by return id into JSON arrays; the second
    ''' emits one row per return header and attaches its array. A header with no nonzero lines gets
    ''' item_count "0" and null items_json.
    ''' </summary>
    Private Shared Sub ReadSalesReturns(cn As SqlConnection, rows As List(Of ErpCloudRow), historyFrom As DateTime)
        ' Keys are the id converted to text, matching the ToString conversion used on SR_ID in the
        ' second pass.
        Dim items As New Dictionary(Of String, JArray)(StringComparer.Ordinal)
        ' Lines with zero or NULL ReturnQty are dropped. The LEFT JOIN to Product keeps lines
        ' whose product is gone, and their code and name become null.
        ReadRows(cn, "SELECT j.SalesReturnID,p.ProductCode,p.ProductName," & If(HasColumn(cn, "SalesReturn_Join", "UnitName"), "j.UnitName", "CAST(NULL AS nvarchar(50))") & " UnitName,j.ReturnQty,j.Price,j.TotalAmount FROM dbo.SalesReturn_Join j JOIN dbo.SalesReturn r ON r.SR_ID=j.SalesReturnID LEFT JOIN dbo.Product p ON p.PID=j.ProductID WHERE r.[Date]>=@from AND ISNULL(j.ReturnQty,0)<>0 ORDER BY j.SalesReturnID", historyFrom, Sub(r)
            Dim saleReturnId = r("SalesReturnID").ToString()
            If Not items.ContainsKey(saleReturnId) Then items(saleReturnId) = New JArray()
            items(saleReturnId).Add(New JObject From {{"code", LimitedText(r("ProductCode"), 200, True)}, {"name", LimitedText(r("ProductName"), 200, True)}, {"unit", LimitedText(r("UnitName"), 200, True)}, {"qty", DecimalText(r("ReturnQty"), "quantity")}, {"price", DecimalText(r("Price"), "price")}, {"total", DecimalText(r("TotalAmount"), "total")}})
        End Sub)
        ' Returns "r.<column>" when the column exists, otherwise a typed NULL. Either way the
        ' alias is present, so the callback can read it by name.
        Dim optionalReturnColumn As Func(Of String, String, String) = Function(name, fallback) If(HasColumn(cn, "SalesReturn", name), "r." & name, fallback)
        ReadRows(cn, "SELECT r.SR_ID,r.SRNo,r.[Date],r.GrandTotal,i.InvoiceNo,c.Name CustomerName," & optionalReturnColumn("PaymentMode", "CAST(NULL AS nvarchar(50))") & " PaymentMode," & optionalReturnColumn("FinanceAccountName", "CAST(NULL AS nvarchar(150))") & " FinanceAccountName," & optionalReturnColumn("FinanceAccountType", "CAST(NULL AS int)") & " FinanceAccountType," & optionalReturnColumn("EmployeeSerial", "CAST(NULL AS nvarchar(100))") & " EmployeeSerial," & optionalReturnColumn("DeviceName", "CAST(NULL AS nvarchar(100))") & " DeviceName," & optionalReturnColumn("ShiftID", "CAST(NULL AS int)") & " ShiftID FROM dbo.SalesReturn r LEFT JOIN dbo.InvoiceInfo i ON i.Inv_ID=r.SalesID LEFT JOIN dbo.Customer c ON c.ID=i.CustomerID WHERE r.[Date]>=@from", historyFrom, Sub(r)
            Dim sourceCode = r("SR_ID").ToString()
            Dim itemArray As JArray = Nothing
            items.TryGetValue(sourceCode, itemArray)
            ' A NULL payment mode becomes an empty string, which is passed on as null through
            ' LimitedText.
            Dim refundPaymentMode = If(r("PaymentMode") Is DBNull.Value, "", Convert.ToString(r("PaymentMode")).Trim())
            Dim refundSource As String
            ' A NULL account type becomes -1. A type matching one of the four listed members gets
            ' a fixed label for that kind of account. Anything else falls to the payment mode:
            ' either spelling of the deferred mode, or the contract mode, maps to the
            ' customer-account label, and every other mode maps to the point-of-sale label.
            Select Case If(r("FinanceAccountType") Is DBNull.Value, -1, Convert.ToInt32(r("FinanceAccountType")))
                Case CInt(FinanceAccountType.PosPoint)
                    refundSource = "نقطة بيع"
                Case CInt(FinanceAccountType.Safe)
                    refundSource = "خزينة"
                Case CInt(FinanceAccountType.Bank)
                    refundSource = "بنك"
                Case CInt(FinanceAccountType.EWallet)
                    refundSource = "محفظة"
                Case Else
                    refundSource = If(refundPaymentMode = "أجل" OrElse refundPaymentMode = "اجل" OrElse refundPaymentMode = "تعاقد", "حساب العميل", "نقطة بيع")
            End Select
            ' The sr- prefix and the separate entity keep these rows apart from the return- rows
            ' of the "sales" entity.
            rows.Add(New ErpCloudRow With {.Entity = "sales_returns", .Id = "sr-" & sourceCode,
            .Data = New JObject From {
                {"code", LimitedText(r("SRNo"), 100)}, {"date", DateText(r("Date"))}, {"invoice_no", LimitedText(r("InvoiceNo"), 200, True)},
                {"customer", LimitedText(r("CustomerName"), 200, True)}, {"refund_source", refundSource},
                {"finance_account", LimitedText(r("FinanceAccountName"), 200, True)},
                {"payment_mode", LimitedText(refundPaymentMode, 200, True)},
                {"employee", LimitedText(r("EmployeeSerial"), 200, True)}, {"device", LimitedText(r("DeviceName"), 200, True)},
                {"shift", If(r("ShiftID") Is DBNull.Value, Nothing, r("ShiftID").ToString())},
                {"item_count", If(itemArray Is Nothing, "0", itemArray.Count.ToString(System.Globalization.CultureInfo.InvariantCulture))},
                {"total", DecimalText(Math.Abs(Convert.ToDecimal(If(r("GrandTotal") Is DBNull.Value, 0D, r("GrandTotal")))), "total")},
                {"items_json", If(itemArray Is Nothing, Nothing, LimitedText(itemArray.ToString(Newtonsoft.Json.Formatting.None), 240000, True, "items_json; SR_ID=" & sourceCode))}}})
        End Sub)
    End Sub
    ''' <summary>
    ''' Emits one "reorder" row per product with nonzero stock or any sales in the last 90 days.
    ''' With card columns enabled, products with any invoice line or return line since the start
    ''' date are also included.
    ''' </summary>
    Private Shared Sub ReadReorderItems(cn As SqlConnection, rows As List(Of ErpCloudRow), historyFrom As DateTime, withCard As Boolean)
        Dim quantityUnit = If(HasColumn(cn, "Product", "SmallUnitQty"), "CASE WHEN ISNULL(p.SmallUnitQty,0)>0 THEN p.SmallUnitQty ELSE 1 END", "1")
        Dim salesQty As String
        ' Base quantity is preferred when it is not NULL, then Qty times a positive UnitQty, then
        ' plain Qty. For example, Qty 2 with UnitQty 10 and no BaseQty gives 20.
        If HasColumn(cn, "Invoice_Product", "BaseQty") AndAlso HasColumn(cn, "Invoice_Product", "UnitQty") Then
            salesQty = "CASE WHEN ip.BaseQty IS NOT NULL THEN ISNULL(ip.BaseQty,0) WHEN ISNULL(ip.UnitQty,0)>0 THEN ISNULL(ip.Qty,0)*ip.UnitQty ELSE ISNULL(ip.Qty,0) END"
        ElseIf HasColumn(cn, "Invoice_Product", "UnitQty") Then
            salesQty = "CASE WHEN ISNULL(ip.UnitQty,0)>0 THEN ISNULL(ip.Qty,0)*ip.UnitQty ELSE ISNULL(ip.Qty,0) END"
        Else
            salesQty = "ISNULL(ip.Qty,0)"
        End If
        Dim activeInvoice = If(HasColumn(cn, "InvoiceInfo", "InvoiceStatus"), " AND ISNULL(ii.InvoiceStatus,1)=1", "")
        Dim barcodeExpr = If(HasColumn(cn, "Product", "Barcode"), "p.Barcode", "CAST(NULL AS nvarchar(100))")
        Dim unitNameExpr = If(HasColumn(cn, "Product", "LargeUnitName"), "p.LargeUnitName", "CAST(NULL AS nvarchar(50))")
        ' The reorder point is divided by the same unit divisor as stock and sales, so all three
        ' are in large units.
        Dim reorderExpr = If(HasColumn(cn, "Product", "ReorderPoint"), "ISNULL(p.ReorderPoint,0)", "0")
        ' Category names need all three columns; the same flag decides both the select expression
        ' and the joins.
        Dim hasCategory = HasColumn(cn, "Product", "SubCategoryID") AndAlso HasColumn(cn, "SubCategory", "CategoryID") AndAlso HasColumn(cn, "Category", "CategoryName")
        ' Builds one windowed sum. The window starts at today plus (1 - days), so 7 covers today
        ' and the six days before it. The alias is s plus the day count, e.g. s7.
        Dim salesColumn As Func(Of Integer, String) = _
            Function(days) "SUM(CASE WHEN x.InvoiceDate>=DATEADD(DAY," & (1 - days).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",CAST(GETDATE() AS date)) THEN x.q ELSE 0 END) s" & days.ToString(System.Globalization.CultureInfo.InvariantCulture)
        ' sb totals every stock movement per product. sales limits invoices to today-89 through
        ' the end of today using the server's GETDATE, so s90 covers all of them and historyFrom
        ' plays no part. ls keeps each product's latest supplier by purchase date, with the higher
        ' ST_ID breaking ties.
        Dim sql = _
            "WITH sb AS (SELECT ProductID, SUM(ISNULL(SignedQty,0)) qty FROM dbo.StockMovement GROUP BY ProductID)," & _
            " sales AS (SELECT x.ProductID," & salesColumn(7) & "," & salesColumn(15) & "," & salesColumn(30) & "," & salesColumn(60) & "," & salesColumn(90) & _
            " FROM (SELECT ip.ProductID, ii.InvoiceDate, " & salesQty & " q " & _
            "FROM dbo.Invoice_Product ip JOIN dbo.InvoiceInfo ii ON ii.Inv_ID=ip.InvoiceID " & _
            "WHERE ii.InvoiceDate>=DATEADD(DAY,-89,CAST(GETDATE() AS date)) AND ii.InvoiceDate<DATEADD(DAY,1,CAST(GETDATE() AS date))" & activeInvoice & ") x GROUP BY x.ProductID)," & _
            " ls AS (SELECT ProductID, SupplierName FROM (SELECT sp.ProductID, RTRIM(ISNULL(s.Name,'')) SupplierName, " & _
            "ROW_NUMBER() OVER (PARTITION BY sp.ProductID ORDER BY st.[Date] DESC, st.ST_ID DESC) rn " & _
            "FROM dbo.Stock_Product sp JOIN dbo.Stock st ON st.ST_ID=sp.StockID LEFT JOIN dbo.Supplier s ON s.ID=st.SupplierID) z WHERE rn=1)" & _
            " SELECT p.PID,p.ProductCode,p.ProductName," & barcodeExpr & " Barcode," & unitNameExpr & " UnitName," & _
            If(hasCategory, "c.CategoryName", "CAST(NULL AS nvarchar(100))") & " CompanyName,ls.SupplierName,p.CostPrice,p.SellingPrice," & _
            reorderExpr & "/" & quantityUnit & " ReorderPoint,ISNULL(sb.qty,0)/" & quantityUnit & " qty,ISNULL(s.s7,0)/" & quantityUnit & " s7,ISNULL(s.s15,0)/" & quantityUnit & " s15,ISNULL(s.s30,0)/" & quantityUnit & " s30,ISNULL(s.s60,0)/" & quantityUnit & " s60,ISNULL(s.s90,0)/" & quantityUnit & " s90" & _
            If(withCard, CardColumns(cn), "") & _
            " FROM dbo.Product p LEFT JOIN sb ON sb.ProductID=p.PID LEFT JOIN sales s ON s.ProductID=p.PID LEFT JOIN ls ON ls.ProductID=p.PID " & _
            If(hasCategory, "LEFT JOIN dbo.SubCategory sc ON sc.ID=p.SubCategoryID LEFT JOIN dbo.Category c ON c.CategoryID=sc.CategoryID ", "") & _
            If(withCard AndAlso HasColumn(cn, "Product", "ProducerCompanyID") AndAlso HasColumn(cn, "Companies_Vendor", "Name"), "LEFT JOIN dbo.Companies_Vendor cv ON cv.ID=p.ProducerCompanyID ", "") & _
            "WHERE ISNULL(sb.qty,0)<>0 OR ISNULL(s.s90,0)<>0" & _
            If(withCard, " OR EXISTS(SELECT 1 FROM dbo.Invoice_Product d JOIN dbo.InvoiceInfo h ON h.Inv_ID=d.InvoiceID WHERE d.ProductID=p.PID AND h.InvoiceDate>=@from) OR EXISTS(SELECT 1 FROM dbo.SalesReturn_Join j JOIN dbo.SalesReturn sr ON sr.SR_ID=j.SalesReturnID WHERE j.ProductID=p.PID AND sr.[Date]>=@from)", "")
        ' Card columns come from CardColumns and use the aliases p, c, sc and cv; the joins above
        ' add c, sc and cv under the same column checks.
        ReadRows(cn, sql, historyFrom, Sub(r)
            Dim data = New JObject From {
                {"code", LimitedText(r("ProductCode"), 100)}, {"name", LimitedText(r("ProductName"))},
                {"primary_barcode", LimitedText(r("Barcode"), 100, True)}, {"company", LimitedText(r("CompanyName"), 200, True)},
                {"supplier", LimitedText(r("SupplierName"), 200, True)}, {"unit", LimitedText(r("UnitName"), 200, True)},
                {"quantity", DecimalText(r("qty"), "quantity")}, {"reorder_point", DecimalText(r("ReorderPoint"), "reorder_point")},
                {"cost_price", DecimalText(r("CostPrice"), "cost_price")}, {"selling_price", DecimalText(r("SellingPrice"), "selling_price")},
                {"sales_7", DecimalText(r("s7"), "sales_7")}, {"sales_15", DecimalText(r("s15"), "sales_15")},
                {"sales_30", DecimalText(r("s30"), "sales_30")}, {"sales_60", DecimalText(r("s60"), "sales_60")},
                {"sales_90", DecimalText(r("s90"), "sales_90")}}
            If withCard Then
                Dim flags As New List(Of String)
                ' Each f_ column is 1 or 0. The names whose flag is 1 are joined with commas, e.g.
                ' "cold,shortage", and no flags gives null.
                For Each flag In {"service", "scheduled", "cold", "short", "shortage"}
                    If Convert.ToInt32(r("f_" & flag)) = 1 Then flags.Add(flag)
                Next
                data("producer") = LimitedText(r("Producer"), 200, True)
                data("category") = LimitedText(r("Category"), 200, True)
                data("product_flags") = If(flags.Count = 0, Nothing, String.Join(",", flags))
                data("medium_unit") = LimitedText(r("MediumUnitName"), 200, True)
                data("small_unit") = LimitedText(r("SmallUnitName"), 200, True)
                data("medium_per_large") = DecimalText(r("MediumPerLarge"), "medium_per_large")
                data("small_per_large") = DecimalText(r("SmallPerLarge"), "small_per_large")
            End If
            ' One id per PID. A product that appears twice would be caught by ValidateUniqueRows.
            rows.Add(New ErpCloudRow With {.Entity = "reorder", .Id = "reorder-" & r("PID").ToString(), .Data = data})
        End Sub)
    End Sub
    ''' <summary>
    ''' Returns a SQL fragment that starts with a comma and is appended after s90. Its aliases are
    ''' the names the reorder callback reads, and a missing source column becomes a constant so
    ''' every alias still exists.
    ''' </summary>
    Private Shared Function CardColumns(cn As SqlConnection) As String
        ' A column value of 1 becomes 1, and anything else, NULL included, becomes 0. A missing
        ' column gives the constant 0.
        Dim flag As Func(Of String, String, String) = _
            Function(column, name) "," & If(HasColumn(cn, "Product", column), _
                "CASE WHEN ISNULL(p." & column & ",0)=1 THEN 1 ELSE 0 END", "0") & " f_" & name
        ' Prefers Category.CategoryName, then the SubCategory.Category text when that column
        ' exists, then an empty string, trimmed on both sides.
        Dim categoryName = If(HasColumn(cn, "Product", "SubCategoryID") AndAlso HasColumn(cn, "SubCategory", "CategoryID") _
                              AndAlso HasColumn(cn, "Category", "CategoryName"), _
                              "LTRIM(RTRIM(ISNULL(c.CategoryName," & If(HasColumn(cn, "SubCategory", "Category"), "ISNULL(sc.Category,N'')", "N''") & ")))", "N''")
        Dim producer = If(HasColumn(cn, "Product", "ProducerCompanyID") AndAlso HasColumn(cn, "Companies_Vendor", "Name"), _
                          "LTRIM(RTRIM(ISNULL(cv.Name,N'')))", "N''")
        Dim text As Func(Of String, String) = Function(column) If(HasColumn(cn, "Product", column), "LTRIM(RTRIM(ISNULL(p." & column & ",N'')))", "N''")
        ' Any value below 1, including NULL, 0 and fractions, becomes 1. For example, 0.5 gives 1
        ' and 12 gives 12. This is stricter than the quantityUnit divisor, which accepts any
        ' positive value.
        Dim quantityNumber As Func(Of String, String) = _
            Function(column) If(HasColumn(cn, "Product", column), "CAST(CASE WHEN ISNULL(p." & column & ",0)>=1 THEN p." & column & " ELSE 1 END AS decimal(18,4))", "CAST(1 AS decimal(18,4))")
        ' 1 when the product has at least one shortage entry with IsClosed = 0.
        Dim shortage = If(HasColumn(cn, "ShortageNotebook", "IsClosed"), "CASE WHEN EXISTS(SELECT 1 FROM dbo.ShortageNotebook sn WHERE sn.ProductID=p.PID AND sn.IsClosed=0) THEN 1 ELSE 0 END", "0")
        Return "," & producer & " Producer," & categoryName & " Category" &
            flag("IsServiceProduct", "service") & flag("IsDrugProduct", "scheduled") & flag("IsColdProduct", "cold") & flag("IsShortProduct", "short") &
            "," & shortage & " f_shortage," & text("MediumUnitName") & " MediumUnitName," & text("SmallUnitName") & " SmallUnitName," &
            quantityNumber("MediumUnitQty") & " MediumPerLarge," & quantityNumber("SmallUnitQty") & " SmallPerLarge"
    End Function
    ''' <summary>
    ''' The detailed variant replaces this one entirely; otherwise this emits one "item_sales" row
    ''' per product per day.
    ''' </summary>
    Private Shared Sub ReadItemSales(cn As SqlConnection, rows As List(Of ErpCloudRow), historyFrom As DateTime, detailed As Boolean)
        If detailed Then
            ReadItemSalesDetailed(cn, rows, historyFrom)
            Return
        End If
        Dim quantityUnit = If(HasColumn(cn, "Product", "SmallUnitQty"), "CASE WHEN ISNULL(p.SmallUnitQty,0)>0 THEN p.SmallUnitQty ELSE 1 END", "1")
        Dim hasUnit = HasColumn(cn, "Invoice_Product", "UnitQty")
        Dim hasBase = HasColumn(cn, "Invoice_Product", "BaseQty")
        Dim soldQty As String
        If hasBase AndAlso hasUnit Then
            ' Same order of preference as in the reorder query: base quantity, then Qty times a
            ' positive UnitQty, then Qty.
            soldQty = "CASE WHEN d.BaseQty IS NOT NULL THEN ISNULL(d.BaseQty,0) WHEN ISNULL(d.UnitQty,0)>0 THEN ISNULL(d.Qty,0)*d.UnitQty ELSE ISNULL(d.Qty,0) END"
        ElseIf hasUnit Then
            soldQty = "CASE WHEN ISNULL(d.UnitQty,0)>0 THEN ISNULL(d.Qty,0)*d.UnitQty ELSE ISNULL(d.Qty,0) END"
        Else
            soldQty = "ISNULL(d.Qty,0)"
        End If
        ' Line cost is CostPrice times Qty divided by a positive UnitQty. For example, CostPrice
        ' 60, Qty 3 and UnitQty 12 give 15; without a UnitQty column it is CostPrice times Qty.
        Dim soldCost = If(HasColumn(cn, "Invoice_Product", "CostPrice"), "ISNULL(d.CostPrice,0)*ISNULL(d.Qty,0)" & If(hasUnit, "/CASE WHEN ISNULL(d.UnitQty,0)>0 THEN d.UnitQty ELSE 1 END", ""), "0")
        ' Gives either ISNULL(BaseReturnQty, ReturnQty*unit) or (ReturnQty*unit), with balanced
        ' parentheses in both forms. For example, ReturnQty 2, UnitQty 5 and no base quantity give
        ' 10.
        Dim returnBase = If(HasColumn(cn, "SalesReturn_Join", "BaseReturnQty"), "ISNULL(r.BaseReturnQty,", "(") & "ISNULL(r.ReturnQty,0)" & If(HasColumn(cn, "SalesReturn_Join", "UnitQty"), "*CASE WHEN ISNULL(r.UnitQty,0)>0 THEN r.UnitQty ELSE 1 END", "") & ")"
        Dim returnCost = If(HasColumn(cn, "SalesReturn_Join", "CostPrice"), "ISNULL(r.CostPrice,0)*ISNULL(r.ReturnQty,0)", "0")
        Dim activeInvoice = If(HasColumn(cn, "InvoiceInfo", "InvoiceStatus"), " AND ISNULL(h.InvoiceStatus,1)=1", "")
        Dim barcodeExpr = If(HasColumn(cn, "Product", "Barcode"), "p.Barcode", "CAST(NULL AS nvarchar(100))")
        Dim unitNameExpr = If(HasColumn(cn, "Product", "LargeUnitName"), "p.LargeUnitName", "CAST(NULL AS nvarchar(50))")
        Dim hasCategory = HasColumn(cn, "Product", "SubCategoryID") AndAlso HasColumn(cn, "SubCategory", "CategoryID") AndAlso HasColumn(cn, "Category", "CategoryName")
        ' x unions invoice lines (sold quantity, positive amount, lines=1) with return lines
        ' (returned quantity, negated amount and cost, lines=0). g sums them per product and day.
        ' Returns are dated by the return and are not filtered by invoice status. Product-days
        ' where sold, returned and amount are all zero are dropped.
        Dim sql = _
            "WITH x AS (" & _
            "SELECT d.ProductID,CONVERT(date,h.InvoiceDate) day," & soldQty & " sold,0 ret,ISNULL(d.TotalAmount,0) amount," & soldCost & " cost,1 lines " & _
            "FROM dbo.Invoice_Product d JOIN dbo.InvoiceInfo h ON h.Inv_ID=d.InvoiceID WHERE h.InvoiceDate>=@from" & activeInvoice & " " & _
            "UNION ALL " & _
            "SELECT r.ProductID,CONVERT(date,sr.[Date]),0," & returnBase & ",-ISNULL(r.TotalAmount,0),-(" & returnCost & "),0 " & _
            "FROM dbo.SalesReturn_Join r JOIN dbo.SalesReturn sr ON sr.SR_ID=r.SalesReturnID WHERE sr.[Date]>=@from), " & _
            "g AS (SELECT ProductID,day,SUM(sold) sold,SUM(ret) ret,SUM(amount) amount,SUM(cost) cost,SUM(lines) lines FROM x GROUP BY ProductID,day) " & _
            "SELECT g.ProductID PID,g.day,p.ProductCode,p.ProductName," & barcodeExpr & " Barcode," & unitNameExpr & " UnitName," & _
            If(hasCategory, "c.CategoryName", "CAST(NULL AS nvarchar(100))") & " CompanyName,CAST(g.sold/" & quantityUnit & " AS decimal(18,4)) sold,CAST(g.ret/" & quantityUnit & " AS decimal(18,4)) ret,CAST(g.amount AS decimal(18,4)) amount,CAST(g.cost AS decimal(18,4)) cost,g.lines " & _
            "FROM g JOIN dbo.Product p ON p.PID=g.ProductID " & _
            If(hasCategory, "LEFT JOIN dbo.SubCategory sc ON sc.ID=p.SubCategoryID LEFT JOIN dbo.Category c ON c.CategoryID=sc.CategoryID ", "") & _
            "WHERE g.sold<>0 OR g.ret<>0 OR g.amount<>0"
        ReadRows(cn, sql, historyFrom, Sub(r)
            Dim sold = Convert.ToDecimal(r("sold"))
            Dim ret = Convert.ToDecimal(r("ret"))
            ' The id is is-, the PID and the day as yyyyMMdd. It is unique because g groups by
            ' exactly product and day.
            rows.Add(New ErpCloudRow With {.Entity = "item_sales", .Id = "is-" & r("PID").ToString() & "-" & Convert.ToDateTime(r("day")).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture),
            .Data = New JObject From {
                {"code", LimitedText(r("ProductCode"), 100)}, {"name", LimitedText(r("ProductName"))}, {"date", DateText(r("day"))},
                {"primary_barcode", LimitedText(r("Barcode"), 100, True)}, {"company", LimitedText(r("CompanyName"), 200, True)},
                {"unit", LimitedText(r("UnitName"), 200, True)},
                {"quantity", DecimalText(sold - ret, "quantity")},
                {"sold_qty", DecimalText(sold, "sold_qty")}, {"returned_qty", DecimalText(ret, "returned_qty")},
                {"total", DecimalText(r("amount"), "total")}, {"cost", DecimalText(r("cost"), "cost")},
                {"lines", DecimalText(r("lines"), "lines")}}})
        End Sub)
    End Sub
    ''' <summary>
    ''' Splits each product-day further by store, seller, delegate, platform, customer and pending
    ''' state. One product-day can therefore give several rows, and a hash of those six values goes
    ''' into the id.
    ''' </summary>
    Private Shared Sub ReadItemSalesDetailed(cn As SqlConnection, rows As List(Of ErpCloudRow), historyFrom As DateTime)
        Dim quantityUnit = If(HasColumn(cn, "Product", "SmallUnitQty"), "CASE WHEN ISNULL(p.SmallUnitQty,0)>0 THEN p.SmallUnitQty ELSE 1 END", "1")
        Dim hasUnit = HasColumn(cn, "Invoice_Product", "UnitQty")
        Dim hasBase = HasColumn(cn, "Invoice_Product", "BaseQty")
        Dim soldQty As String
        If hasBase AndAlso hasUnit Then
            soldQty = "CASE WHEN d.BaseQty IS NOT NULL THEN ISNULL(d.BaseQty,0) WHEN ISNULL(d.UnitQty,0)>0 THEN ISNULL(d.Qty,0)*d.UnitQty ELSE ISNULL(d.Qty,0) END"
        ElseIf hasUnit Then
            soldQty = "CASE WHEN ISNULL(d.UnitQty,0)>0 THEN ISNULL(d.Qty,0)*d.UnitQty ELSE ISNULL(d.Qty,0) END"
        Else
            soldQty = "ISNULL(d.Qty,0)"
        End If
        Dim soldCost = If(HasColumn(cn, "Invoice_Product", "CostPrice"), "ISNULL(d.CostPrice,0)*ISNULL(d.Qty,0)" & If(hasUnit, "/CASE WHEN ISNULL(d.UnitQty,0)>0 THEN d.UnitQty ELSE 1 END", ""), "0")
        ' Gross uses Amount when the column exists, otherwise TotalAmount, which makes gross equal
        ' to the net amount.
        Dim soldGross = If(HasColumn(cn, "Invoice_Product", "Amount"), "ISNULL(d.Amount,0)", "ISNULL(d.TotalAmount,0)")
        Dim returnBase = If(HasColumn(cn, "SalesReturn_Join", "BaseReturnQty"), "ISNULL(r.BaseReturnQty,", "(") & "ISNULL(r.ReturnQty,0)" & If(HasColumn(cn, "SalesReturn_Join", "UnitQty"), "*CASE WHEN ISNULL(r.UnitQty,0)>0 THEN r.UnitQty ELSE 1 END", "") & ")"
        Dim returnCost = If(HasColumn(cn, "SalesReturn_Join", "CostPrice"), "ISNULL(r.CostPrice,0)*ISNULL(r.ReturnQty,0)", "0")
        ' Return gross is Price times ReturnQty when Price exists, otherwise the line TotalAmount;
        ' it is negated in the union.
        Dim returnGross = If(HasColumn(cn, "SalesReturn_Join", "Price"), "ISNULL(r.Price,0)*ISNULL(r.ReturnQty,0)", "ISNULL(r.TotalAmount,0)")
        ' With a status column, invoices in status 1 (or NULL) and status 3 are included, and
        ' status 3 marks the line as pending.
        Dim hasStatus = HasColumn(cn, "InvoiceInfo", "InvoiceStatus")
        ' Gives ISNULL(alias.column, fallback) when the column exists, otherwise just the
        ' fallback. The grouping keys are never NULL, so a missing value groups with 0.
        Dim contextColumn As Func(Of String, String, String, String, String) = _
            Function(table, name, tableAlias, fallback) If(HasColumn(cn, table, name), "ISNULL(" & tableAlias & "." & name & "," & fallback & ")", fallback)
        ' For app orders, the source text is right-trimmed, stripped of spaces and has one
        ' spelling replaced by another, so variants group together. Non-app rows, and returns
        ' without an invoice, get an empty string.
        Dim invoicePlatform As Func(Of String, String) = _
            Function(tableAlias) If(HasColumn(cn, "InvoiceInfo", "AppOrderSource") AndAlso HasColumn(cn, "InvoiceInfo", "AppOrderEnabled"), _
                    "CASE WHEN ISNULL(" & tableAlias & ".AppOrderEnabled,0)=1 THEN REPLACE(REPLACE(RTRIM(ISNULL(" & tableAlias & ".AppOrderSource,N'')),N' ',N''),N'واتسآب',N'واتساب') ELSE N'' END", "N''")
        ' Names are looked up with TOP 1 subqueries on the grouped ids, so repeated ids in the
        ' lookup tables cannot multiply rows.
        Dim warehouseName = If(HasColumn(cn, "Warehouses", "WarehouseName"), _
            "(SELECT TOP 1 w.WarehouseName FROM dbo.Warehouses w WHERE w.WarehouseID=g.wh)", "CAST(NULL AS nvarchar(100))")
        Dim employeeName = If(HasColumn(cn, "Employee", "FullName"), "(SELECT TOP 1 e.FullName FROM dbo.Employee e WHERE e.EmployeeID=g.emp)", "CAST(NULL AS nvarchar(100))")
        Dim salesmanName = If(HasColumn(cn, "Salesman", "Name"), "(SELECT TOP 1 s.[Name] FROM dbo.Salesman s WHERE s.SM_ID=g.sm)", "CAST(NULL AS nvarchar(100))")
        ' 1 when a sale-without-stock record exists for the same product and warehouse on that day
        ' (a NULL warehouse counts as 0), otherwise 0.
        Dim noStock = If(HasColumn(cn, "SaleWithoutStock", "SaleDate") AndAlso HasColumn(cn, "SaleWithoutStock", "WarehouseID"), "CASE WHEN EXISTS(SELECT 1 FROM dbo.SaleWithoutStock ws WHERE ws.ProductID=g.ProductID AND ws.SaleDate>=g.day AND ws.SaleDate<DATEADD(DAY,1,g.day) AND ISNULL(ws.WarehouseID,0)=g.wh) THEN 1 ELSE 0 END", "0")
        Dim barcodeExpr = If(HasColumn(cn, "Product", "Barcode"), "p.Barcode", "CAST(NULL AS nvarchar(100))")
        Dim unitNameExpr = If(HasColumn(cn, "Product", "LargeUnitName"), "p.LargeUnitName", "CAST(NULL AS nvarchar(50))")
        Dim hasCategory = HasColumn(cn, "Product", "SubCategoryID") AndAlso HasColumn(cn, "SubCategory", "CategoryID") AndAlso HasColumn(cn, "Category", "CategoryName")
        ' In the return branch, store and employee come from the return header, while delegate,
        ' platform and customer come from the LEFT-joined original invoice, so they fall back to 0
        ' or an empty string without one. Pending is 0 for every return line.
        Dim sql = _
            "WITH x AS (SELECT d.ProductID,CONVERT(date,h.InvoiceDate) day," & contextColumn("InvoiceInfo", "StoreID", "h", "0") & " wh," & contextColumn("InvoiceInfo", "EmployeeID", "h", "0") & " emp," & contextColumn("InvoiceInfo", "SalesmanID", "h", "0") & " sm," & invoicePlatform("h") & " plat,ISNULL(h.CustomerID,0) cust," & If(hasStatus, "CASE WHEN h.InvoiceStatus=3 THEN 1 ELSE 0 END", "0") & " pend," & soldQty & " sold,0 ret,ISNULL(d.TotalAmount,0) amount," & soldGross & " gross," & soldCost & " cost,1 lines FROM dbo.Invoice_Product d JOIN dbo.InvoiceInfo h ON h.Inv_ID=d.InvoiceID WHERE h.InvoiceDate>=@from" & If(hasStatus, " AND ISNULL(h.InvoiceStatus,1) IN (1,3)", "") & _
            " UNION ALL SELECT r.ProductID,CONVERT(date,sr.[Date])," & contextColumn("SalesReturn", "StoreID", "sr", "0") & "," & contextColumn("SalesReturn", "EmployeeID", "sr", "0") & "," & contextColumn("InvoiceInfo", "SalesmanID", "h", "0") & "," & invoicePlatform("h") & ",ISNULL(h.CustomerID,0),0,0," & returnBase & ",-ISNULL(r.TotalAmount,0),-(" & returnGross & "),-(" & returnCost & "),0 FROM dbo.SalesReturn_Join r JOIN dbo.SalesReturn sr ON sr.SR_ID=r.SalesReturnID LEFT JOIN dbo.InvoiceInfo h ON h.Inv_ID=sr.SalesID WHERE sr.[Date]>=@from), " & _
            "g AS (SELECT ProductID,day,wh,emp,sm,plat,cust,pend,SUM(sold) sold,SUM(ret) ret,SUM(amount) amount,SUM(gross) gross,SUM(cost) cost,SUM(lines) lines FROM x GROUP BY ProductID,day,wh,emp,sm,plat,cust,pend) " & _
            "SELECT g.ProductID PID,g.day,g.wh,g.emp,g.sm,g.plat,g.cust,g.pend,p.ProductCode,p.ProductName," & barcodeExpr & " Barcode," & unitNameExpr & " UnitName," & If(hasCategory, "c.CategoryName", "CAST(NULL AS nvarchar(100))") & " CompanyName," & warehouseName & " WarehouseName," & employeeName & " EmployeeName," & salesmanName & " SalesmanName,cu.CustomerID CustomerCode,cu.[Name] CustomerName," & noStock & " NoStock," & "CAST(g.sold/" & quantityUnit & " AS decimal(18,4)) sold,CAST(g.ret/" & quantityUnit & " AS decimal(18,4)) ret,CAST(g.amount AS decimal(18,4)) amount,CAST(g.gross AS decimal(18,4)) gross,CAST(g.cost AS decimal(18,4)) cost,g.lines " & _
            "FROM g JOIN dbo.Product p ON p.PID=g.ProductID LEFT JOIN dbo.Customer cu ON cu.ID=g.cust " & _
            If(hasCategory, "LEFT JOIN dbo.SubCategory sc ON sc.ID=p.SubCategoryID LEFT JOIN dbo.Category c ON c.CategoryID=sc.CategoryID ", "") & _
            "WHERE g.sold<>0 OR g.ret<>0 OR g.amount<>0"
        ReadRows(cn, sql, historyFrom, Sub(r)
            Dim sold = Convert.ToDecimal(r("sold"))
            Dim ret = Convert.ToDecimal(r("ret"))
            Dim day = Convert.ToDateTime(r("day")).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
            ' The first 16 characters of a hash over the six context values. g groups by exactly
            ' these values, and ValidateUniqueRows would reject any repeated id.
            Dim stateHash = ErpCloudSettings.Hash(New JArray(r("wh").ToString(), r("emp").ToString(), r("sm").ToString(), r("plat").ToString(), r("cust").ToString(), r("pend").ToString()).ToString(Newtonsoft.Json.Formatting.None)).Substring(0, 16)
            Dim data = New JObject From {
                {"code", LimitedText(r("ProductCode"), 100)}, {"name", LimitedText(r("ProductName"))}, {"date", DateText(r("day"))},
                {"primary_barcode", LimitedText(r("Barcode"), 100, True)}, {"company", LimitedText(r("CompanyName"), 200, True)},
                {"unit", LimitedText(r("UnitName"), 200, True)},
                {"quantity", DecimalText(sold - ret, "quantity")},
                {"sold_qty", DecimalText(sold, "sold_qty")}, {"returned_qty", DecimalText(ret, "returned_qty")},
                {"total", DecimalText(r("amount"), "total")}, {"cost", DecimalText(r("cost"), "cost")},
                {"lines", DecimalText(r("lines"), "lines")}, {"gross", DecimalText(r("gross"), "gross")},
                {"store_id", r("wh").ToString()}, {"store", LimitedText(r("WarehouseName"), 200, True)},
                {"seller_id", r("emp").ToString()}, {"seller", LimitedText(r("EmployeeName"), 200, True)},
                {"delegate_id", r("sm").ToString()}, {"delegate", LimitedText(r("SalesmanName"), 200, True)},
                {"platform", LimitedText(r("plat"), 200, True)},
                {"client_code", LimitedText(r("CustomerCode"), 100, True)}, {"client", LimitedText(r("CustomerName"), 200, True)},
                {"pending", r("pend").ToString()}, {"no_stock", r("NoStock").ToString()}}
            rows.Add(New ErpCloudRow With {.Entity = "item_sales", .Id = "is-" & r("PID").ToString() & "-" & day & "-" & stateHash, .Data = data})
        End Sub)
    End Sub
    ''' <summary>
    ''' Uses an ordinal set of Key values and throws on the first repeat, naming its entity and id;
    ''' no row is dropped silently. An empty list passes.
    ''' </summary>
    Public Shared Sub ValidateUniqueRows(rows As List(Of ErpCloudRow))
        Dim identifiers As New HashSet(Of String)(StringComparer.Ordinal)
        For Each row In rows
            If Not identifiers.Add(row.Key) Then Throw New InvalidOperationException("معرف سجل مكرر في بيانات المصدر: النوع=" & row.Entity & "، المعرف=" & row.Id & ". لم يتم تجهيز الدفعة أو إسقاط أي سجل. راجع تكرار المعرف في جدول المصدر.")
        Next
    End Sub
    ''' <summary>
    ''' Reads the aliases id, code, date, party, total, paid and balance. The party lands under
    ''' customer for "sales" and supplier for any other entity. The invoice- and return- prefixes
    ''' keep an invoice and a return with the same numeric id apart.
    ''' </summary>
    Private Shared Sub AddDocument(rows As List(Of ErpCloudRow), entity As String, r As SqlDataReader, isReturn As Boolean)
        Dim data = New JObject From {{"code", LimitedText(r("code"), 100)}, {"date", DateText(r("date"))}, {If(entity = "sales", "customer", "supplier"), LimitedText(r("party"), 200, True)}, {"total", DecimalText(r("total"), "total")}, {"document_type", If(isReturn, "return", "invoice")}}
        ' The return queries select no paid or balance columns, so those fields are read only for
        ' invoices.
        If Not isReturn Then
            data("paid") = DecimalText(r("paid"), "paid")
            data("balance") = DecimalText(r("balance"), "balance")
        End If
        rows.Add(New ErpCloudRow With {.Entity = entity, .Id = If(isReturn, "return-", "invoice-") & r("id").ToString(), .Data = data})
    End Sub
    ''' <summary>
    ''' Runs one query and calls the action once per row while the reader is open. Every callback
    ''' here only reads the current row, and all HasColumn probes run before the reader opens,
    ''' because the connection is busy until the reader closes.
    ''' </summary>
    Private Shared Sub ReadRows(cn As SqlConnection, sql As String, historyFrom As DateTime, action As Action(Of SqlDataReader))
        Using cc As New SqlCommand(sql, cn)
            cc.CommandTimeout = 120
            ' Always bound, even for queries that never use @from. Only the date part is sent, so
            ' the bound is midnight of the start day.
            cc.Parameters.Add("@from", SqlDbType.DateTime).Value = historyFrom.Date
            Using r = cc.ExecuteReader()
                While r.Read()
                    Try
                        action(r)
                    Catch ex As InvalidOperationException
                        ' Only InvalidOperationException is rewrapped; other exception types pass
                        ' through unchanged. The table is the first "FROM dbo.X" in the SQL text,
                        ' which for the CTE queries is the first table inside the CTE.
                        Dim tableName = Regex.Match(sql, "(?i)FROM\s+dbo\.(\w+)").Groups(1).Value
                        Dim id As New List(Of String)
                        For i = 0 To r.FieldCount - 1
                            ' Columns are matched by exact, case-sensitive name, which is why both
                            ' ID and id are listed. A stock row, for example, reports PID,
                            ' ProductCode, WarehouseID, WarehouseName, Barcode and BatchNo.
                            If {"PID", "ProductCode", "WarehouseID", "WarehouseName", "Barcode", "BatchNo", "ID", "id", "code", "ShiftID", "AttendanceID"}.Contains(r.GetName(i)) Then id.Add(r.GetName(i) & "=" & Convert.ToString(r.GetValue(i), System.Globalization.CultureInfo.InvariantCulture).Trim())
                        Next
                        Throw New InvalidOperationException("تعذر تجهيز سجل من " & tableName & ": " & String.Join(" | ", id) & vbCrLf &
                                    ex.Message & vbCrLf &
                                    "لم يتم تعديل بيانات المصدر أو إسقاط السجل. راجع القيمة والوحدة في البرنامج.", ex)
                    End Try
                End While
            End Using
        End Using
    End Sub
    Private Shared Sub EnrichDiscountValues(cn As SqlConnection, rows As List(Of ErpCloudRow), historyFrom As DateTime)
        ' Only documents already in the list are enriched, so invoices left out by the status
        ' filter get nothing even though these queries do not filter by status.
        Dim documents = rows.Where(Function(r) r.Entity = "sales" OrElse r.Entity = "purchases").ToDictionary(Function(r) r.Key, StringComparer.Ordinal)
        If HasColumn(cn, "InvoiceInfo", "InvoiceDiscountAmount") AndAlso HasColumn(cn, "Invoice_Product", "Discount") Then
            ' The discount is the header discount plus the sum of line discounts. For example, a
            ' header discount of 10 with line discounts 2 and 3 gives 15.
            ReadRows(cn, "SELECT i.Inv_ID id,ISNULL(i.InvoiceDiscountAmount,0)+COALESCE(d.amount,0) amount FROM dbo.InvoiceInfo i LEFT JOIN (SELECT InvoiceID,SUM(ISNULL(Discount,0)) amount FROM dbo.Invoice_Product GROUP BY InvoiceID) d ON d.InvoiceID=i.Inv_ID WHERE i.InvoiceDate>=@from", historyFrom,
            Sub(r)
                Dim row As ErpCloudRow = Nothing
                If documents.TryGetValue("sales:invoice-" & r("id").ToString(), row) Then row.Data("discount_value") = DecimalText(r("amount"), "discount_value")
            End Sub)
        End If
        If HasColumn(cn, "Stock_Product", "DiscountAmount") Then
            ' SUM skips NULLs, so missing counts NULL discounts separately. The inner JOIN means
            ' purchases without lines are not enriched.
            ReadRows(cn, "SELECT i.ST_ID id,SUM(CASE WHEN d.DiscountAmount IS NULL THEN 1 ELSE 0 END) missing,SUM(d.DiscountAmount) amount,COUNT(d.StockID) item_count FROM dbo.Stock i JOIN dbo.Stock_Product d ON d.StockID=i.ST_ID WHERE i.[Date]>=@from GROUP BY i.ST_ID", historyFrom,
            Sub(r)
                Dim row As ErpCloudRow = Nothing
                If documents.TryGetValue("purchases:invoice-" & r("id").ToString(), row) Then
                    ' لا تُرسل القيمة إذا كان خصم أي صنف غير مسجل
                    If Convert.ToInt32(r("missing")) > 0 Then Return
                    row.Data("item_discount_value") = DecimalText(r("amount"), "item_discount_value")
                    ' item_count is the number of lines with a non-NULL StockID, formatted through
                    ' DecimalText.
                    row.Data("item_count") = DecimalText(r("item_count"), "item_count")
                End If
            End Sub)
        End If
    End Sub
    ''' <summary>
    ''' Adds party, employee, time, discount rate, sale type, channel and category totals to the
    ''' "sales" and "purchases" rows by key. Source rows with no matching document are skipped.
    ''' </summary>
    Private Shared Sub EnrichAnalytics(cn As SqlConnection, rows As List(Of ErpCloudRow), historyFrom As DateTime)
        Dim documents = rows.Where(Function(r) r.Entity = "sales" OrElse r.Entity = "purchases").ToDictionary(Function(r) r.Key, StringComparer.Ordinal)
        Dim paymentMethodCode = If(HasColumn(cn, "InvoiceInfo", "PaymentMethodCode"), "i.PaymentMethodCode", "NULL")
        Dim employeeIdExpr = If(HasColumn(cn, "InvoiceInfo", "EmployeeID"), "i.EmployeeID", "NULL")
        ' The finalizing employee wins over the invoice employee when both columns exist.
        If HasColumn(cn, "InvoiceInfo", "FinalizedByEmployeeID") Then employeeIdExpr = "COALESCE(i.FinalizedByEmployeeID," & employeeIdExpr & ")"
        Dim employeeJoin As String = ""
        Dim employeeNameExpr = "CAST(NULL AS nvarchar(200))"
        ' The employee join is added only when both lookup columns exist; otherwise employee names
        ' stay null.
        If HasColumn(cn, "Employee", "FullName") AndAlso HasColumn(cn, "Employee", "EmployeeID") Then
            employeeJoin = " LEFT JOIN dbo.Employee e ON e.EmployeeID=" & employeeIdExpr
            employeeNameExpr = "e.FullName"
        End If
        Dim invoiceDiscountPerExpr = If(HasColumn(cn, "InvoiceInfo", "InvoiceDiscountPer"), "i.InvoiceDiscountPer", "NULL")
        Dim appOrderEnabledExpr = If(HasColumn(cn, "InvoiceInfo", "AppOrderEnabled"), "i.AppOrderEnabled", "NULL")
        Dim appOrderSourceExpr = If(HasColumn(cn, "InvoiceInfo", "AppOrderSource"), "i.AppOrderSource", "NULL")
        ' Shared by the invoice and return queries. For returns, i is the LEFT-joined original
        ' invoice, so party, employee and payment come from the sale.
        Dim analyticsContext = ",i.CustomerID party_id," & employeeIdExpr & " employee_id," & employeeNameExpr & " employee," & paymentMethodCode & " payment," & appOrderEnabledExpr & " app," & appOrderSourceExpr & " app_source"
        Dim addInvoiceAnalytics As Action(Of SqlDataReader, Boolean) = Sub(r, isReturn)
                                                                          Dim row As ErpCloudRow = Nothing
                                                                          If Not documents.TryGetValue("sales:" & If(isReturn, "return-", "invoice-") & r("id").ToString(), row) Then Return
                                                                          row.Data("party_id") = LimitedText(r("party_id"), 100, True)
                                                                          row.Data("employee_id") = LimitedText(r("employee_id"), 100, True)
                                                                          row.Data("employee") = LimitedText(r("employee"), 200, True)
                                                                          row.Data("occurred_at") = Stamp(r("occurred_at"))
                                                                          ' Only invoices carry a discount rate, and only when
                                                                          ' it is between 0 and 100.
                                                                          If Not isReturn AndAlso ValidRate(r("discount_rate")) Then
                                                                              row.Data("discount_rate") = DecimalText(r("discount_rate"), "discount_rate")
                                                                          End If
                                                                          If r("payment") IsNot DBNull.Value Then
                                                                              ' Payment codes 1 to 8 index this label table; any
                                                                              ' other code, 0 included, gets the first label.
                                                                              Dim names As String() = {"غير محدد", "نقدي", "توصيل منزلي", "فيزا", "آجل", "تعاقد", "انستاباي", "محفظة", "مختلط"}
                                                                              Dim codeValue = Convert.ToInt32(r("payment"))
                                                                              row.Data("sale_type") = If(codeValue >= 1 AndAlso codeValue <= 8, names(codeValue), "غير محدد")
                                                                              If r("app") IsNot DBNull.Value Then
                                                                                  ' With the app flag set, the channel is an app label
                                                                                  ' plus the source, or a placeholder when the source
                                                                                  ' is blank, since LimitedText returns null and If
                                                                                  ' picks the fallback. With the flag clear, code 2
                                                                                  ' gives the delivery label, other codes 1 to 8 give
                                                                                  ' the in-store label, and anything else gives the
                                                                                  ' placeholder.
                                                                                  row.Data("sale_channel") = If(Convert.ToBoolean(r("app")), "تطبيق: " & If(LimitedText(r("app_source"), 150, True), "غير محدد"), If(codeValue = 2, "توصيل منزلي", If(codeValue >= 1 AndAlso codeValue <= 8, "داخل الصيدلية", "غير محدد")))
                                                                              ElseIf codeValue = 2 Then
                                                                                  row.Data("sale_channel") = "توصيل منزلي"
                                                                              End If
                                                                          ElseIf r("app") IsNot DBNull.Value AndAlso Convert.ToBoolean(r("app")) Then
                                                                              row.Data("sale_channel") = "تطبيق: " & If(LimitedText(r("app_source"), 150, True), "غير محدد")
                                                                          End If
                                                                      End Sub
        ' The invoice analytics query has no status filter; invoices missing from the list are
        ' skipped in the callback.
        ReadRows(cn, "SELECT i.Inv_ID id,i.InvoiceDate occurred_at," & invoiceDiscountPerExpr & " discount_rate" & analyticsContext & " FROM dbo.InvoiceInfo i" & employeeJoin & " WHERE i.InvoiceDate>=@from", historyFrom, Sub(r) addInvoiceAnalytics(r, False))
        ' A NULL discount_rate column keeps the column set the same as the invoice query.
        ReadRows(cn, "SELECT r.SR_ID id,r.[Date] occurred_at,NULL discount_rate" & analyticsContext & " FROM dbo.SalesReturn r LEFT JOIN dbo.InvoiceInfo i ON i.Inv_ID=r.SalesID" & employeeJoin & " WHERE r.[Date]>=@from", historyFrom, Sub(r) addInvoiceAnalytics(r, True))
        Dim stockDiscountPerExpr = If(HasColumn(cn, "Stock", "DiscountPer"), "i.DiscountPer", "NULL")
        ' Purchase invoices get the supplier id and a discount rate from 0 to 100 when the
        ' DiscountPer column exists.
        ReadRows(cn, "SELECT i.ST_ID id,i.SupplierID party_id," & stockDiscountPerExpr & " discount_rate FROM dbo.Stock i WHERE i.[Date]>=@from", historyFrom,
        Sub(r)
            Dim row As ErpCloudRow = Nothing
            If Not documents.TryGetValue("purchases:invoice-" & r("id").ToString(), row) Then Return
            row.Data("party_id") = LimitedText(r("party_id"), 100, True)
            If ValidRate(r("discount_rate")) Then row.Data("discount_rate") = DecimalText(r("discount_rate"), "discount_rate")
        End Sub)
        ' Purchase returns take the supplier from the original purchase through the LEFT JOIN.
        ReadRows(cn, "SELECT r.PR_ID id,i.SupplierID party_id FROM dbo.PurchaseReturn r LEFT JOIN dbo.Stock i ON i.ST_ID=r.PurchaseID WHERE r.[Date]>=@from", historyFrom,
        Sub(r)
            Dim row As ErpCloudRow = Nothing
            If documents.TryGetValue("purchases:return-" & r("id").ToString(), row) Then row.Data("party_id") = LimitedText(r("party_id"), 100, True)
        End Sub)
        ' ProductClassName is tried first, blank counting as NULL, then Product.Category, then a
        ' fixed label for uncategorised items.
        Dim categoryName = If(HasColumn(cn, "Product", "ProductClassName"), "NULLIF(LTRIM(RTRIM(p.ProductClassName)),N'')", "NULL")
        If HasColumn(cn, "Product", "Category") Then categoryName = "COALESCE(" & categoryName & ",NULLIF(LTRIM(RTRIM(p.Category)),N''))"
        categoryName = "COALESCE(" & categoryName & ",N'غير مصنف')"
        ' The first pass handles invoice lines, the second return lines; a table without
        ' TotalAmount is skipped.
        For Each isReturn In {False, True}
            Dim table = If(isReturn, "SalesReturn_Join", "Invoice_Product")
            If Not HasColumn(cn, table, "TotalAmount") Then Continue For
            ' Return lines match products by comparing PID as text with the trimmed ProductID. The
            ' category expression is repeated in GROUP BY because SQL Server cannot group by a
            ' select alias. Amounts are absolute values summed per document and category.
            Dim sql = If(isReturn, "SELECT h.SR_ID id,", "SELECT h.Inv_ID id,") & categoryName & " category,SUM(ABS(ISNULL(l.TotalAmount,0))) amount FROM dbo." & table & " l " &
                      If(isReturn, "JOIN dbo.SalesReturn h ON h.SR_ID=l.SalesReturnID LEFT JOIN dbo.Product p ON CONVERT(nvarchar(20),p.PID)=LTRIM(RTRIM(l.ProductID)) WHERE h.[Date]>=@from GROUP BY h.SR_ID,", "JOIN dbo.InvoiceInfo h ON h.Inv_ID=l.InvoiceID LEFT JOIN dbo.Product p ON p.PID=l.ProductID WHERE h.InvoiceDate>=@from GROUP BY h.Inv_ID,") &
                     categoryName & " ORDER BY id,category"
            Dim totals As New Dictionary(Of String, JArray)(StringComparer.Ordinal)
            ReadRows(cn, sql, historyFrom,
            Sub(r)
                Dim key = "sales:" & If(isReturn, "return-", "invoice-") & r("id").ToString()
                If Not documents.ContainsKey(key) Then Return
                ' Lines are collected per document key; the ORDER BY makes categories appear in
                ' name order within each array.
                If Not totals.ContainsKey(key) Then totals.Add(key, New JArray())
                totals(key).Add(New JObject From {{"name", LimitedText(r("category"))}, {"value", DecimalText(r("amount"), "category_amount")}})
            End Sub)
            For Each pair In totals
                ' A document with more than 100 categories stops the export. The array is stored
                ' as a compact JSON string, not as a nested object.
                If pair.Value.Count > 100 Then Throw New InvalidOperationException("عدد تصنيفات الفاتورة يتجاوز حد التحليلات: " & pair.Key)
                documents(pair.Key).Data("category_totals") = pair.Value.ToString(Newtonsoft.Json.Formatting.None)
            Next
        Next
    End Sub
    ''' <summary>
    ''' COL_LENGTH returns NULL when either the table or the column is missing, so this also reports
    ''' false for absent tables. Each call is a separate round trip.
    ''' </summary>
    Private Shared Function HasColumn(cn As SqlConnection, table As String, column As String) As Boolean
        Using cc As New SqlCommand("SELECT COL_LENGTH(@t,@c)", cn)
            cc.Parameters.AddWithValue("@t", "dbo." & table)
            cc.Parameters.AddWithValue("@c", column)
            Return Not cc.ExecuteScalar() Is DBNull.Value
        End Using
    End Function
    ''' <summary>
    ''' DBNull becomes "", and the text is trimmed before its length is checked. Text over the
    ''' maximum throws instead of being cut: 201 characters against the default 200 fails. Empty
    ''' text gives null when allowEmpty is set, otherwise a placeholder meaning "not recorded". The
    ''' field argument appears only in the error message.
    ''' </summary>
    Private Shared Function LimitedText(value As Object, Optional maximum As Integer = 200, Optional allowEmpty As Boolean = False, Optional [field] As String = "") As String
        Dim text = If(value Is DBNull.Value, "", Convert.ToString(value)).Trim()
        If text.Length > maximum Then Throw New InvalidOperationException("الحقل: " & [field] & "؛ طول النص: " & text.Length & " حرف. يوجد نص أطول من الحد المسموح للويب (" & maximum & "). لم يكتمل تجهيز الدفعة؛ راجع أطوال بيانات المصدر.")
        Return If(text = "", If(allowEmpty, Nothing, "غير مسجل"), text)
    End Function
    Private Shared Function ValidRate(value As Object) As Boolean
        ' NULL and DBNull are not valid rates, so the caller leaves the field unset.
        If value Is Nothing OrElse value Is DBNull.Value Then Return False
        Dim x = Convert.ToDecimal(value, System.Globalization.CultureInfo.InvariantCulture)
        ' The bounds are inclusive: 0 and 100 pass, 12.5 passes, 150 fails.
        Return x >= 0 AndAlso x <= 100
    End Function
    ''' <summary>
    ''' DBNull becomes 0. The value is rounded to four places away from zero, so 2.00005 gives
    ''' 2.0001. The limit is 1e14 when the label is exactly "quantity" and 1e12 for every other
    ''' label. The "0.####" format drops trailing zeros, so 3.5000 gives "3.5" and 0 gives "0".
    ''' </summary>
    Public Shared Function DecimalText(value As Object, Optional [field] As String = "value") As String
        Dim amount = If(value Is DBNull.Value, 0D, Convert.ToDecimal(value, System.Globalization.CultureInfo.InvariantCulture))
        amount = Decimal.Round(amount, 4, MidpointRounding.AwayFromZero)
        Dim hardLimit As Decimal = If([field] = "quantity", 100000000000000D, 1000000000000D)
        ' The message states the largest allowed value, the limit minus 0.0001, e.g.
        ' 999999999999.9999 for the general limit.
        If Math.Abs(amount) >= hardLimit Then Throw New InvalidOperationException("الحقل " & [field] & " قيمته " & amount.ToString("0.####", System.Globalization.CultureInfo.InvariantCulture) & " وتتجاوز حد الويب: " & (hardLimit - 0.0001D).ToString("0.####", System.Globalization.CultureInfo.InvariantCulture) & " بالقيمة المطلقة.")
        Return amount.ToString("0.####", System.Globalization.CultureInfo.InvariantCulture)
    End Function
    Private Shared Function DateText(value As Object) As String
        ' Date only, in invariant yyyy-MM-dd; DBNull gives null, and the time of day is discarded.
        Return If(value Is DBNull.Value, Nothing, Convert.ToDateTime(value).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture))
    End Function
    Private Shared Function Stamp(value As Object) As String
        ' 24-hour time with seconds and no time zone, taken as stored; DBNull gives null.
        Return If(value Is DBNull.Value, Nothing, Convert.ToDateTime(value).ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
    End Function
End Class
End Namespace

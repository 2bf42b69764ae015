' Imports an external system's CSV exports into the target SQL Server database and previews them
' in the log, and also holds small helpers for the separate XML name-import screen.
' RxLoadCustomerAddresses reads the address sheet into per-customer lists, and
' RxImportCustomerAddresses resolves customer codes to database IDs and saves every list inside
' one transaction. RxLoadSuppliers turns vendor rows into supplier migration rows with a signed
' opening balance. RxAppendPreview only reads and logs statistics and samples for items, customers
' and suppliers, writing nothing to the database.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Keeps only the digits, so null and empty both give "". A 10-digit number starting with 1
    ''' gets a leading zero: "123-456-7890" becomes "01234567890". Fewer than 7 digits, a single
    ''' repeated digit, or a single repeated digit after leading zeros ("0111111111" trims to
    ''' "111111111") returns "".
    ''' </summary>
    Private Shared Function RxPhone(value As String) As String
        Dim digits As String = New String((If(value, "")).Where(AddressOf Char.IsDigit).ToArray())
        If digits.Length = 10 AndAlso digits.StartsWith("1", StringComparison.Ordinal) Then digits = "0" & digits
        If digits.Length < 7 OrElse digits.Distinct().Count() = 1 OrElse digits.TrimStart("0"c).Distinct().Count() = 1 Then Return ""
        Return digits
    End Function

    ''' <summary>
    ''' Groups addresses by customer code, case-insensitively. A list is created only for a row that
    ''' passes the code and placeholder checks, so every key ends up with at least one address.
    ''' </summary>
    Private Function RxLoadCustomerAddresses() As Dictionary(Of String, List(Of CustomerAddressItem))
        Dim result As New Dictionary(Of String, List(Of CustomerAddressItem))(StringComparer.OrdinalIgnoreCase)
        For Each row As Dictionary(Of String, String) In RxReadCsv(RxAddressesFile())
            Dim customerCode As String = RxText(row, "CustomerCode")
            Dim addressText As String = FirstNonEmpty(RxText(row, "Address"), RxText(row, "Street"))
            ' Rows with no code, or whose Address/Street text is a placeholder, are dropped before
            ' any list is created.
            If customerCode = "" OrElse CustomerAddressImport.IsPlaceholderAddress(addressText) Then Continue For

            Dim addresses As List(Of CustomerAddressItem) = Nothing
            If Not result.TryGetValue(customerCode, addresses) Then
                addresses = New List(Of CustomerAddressItem)()
                result(customerCode) = addresses
            End If
            ' The same address text repeated for one customer, ignoring case, is kept only once;
            ' the first row's label, phone and default flag win.
            If addresses.Any(Function(item) item.AddressText.Equals(addressText, StringComparison.OrdinalIgnoreCase)) Then Continue For

            Dim label As String = RxText(row, "AddressName")
            ' A label identical to the customer name adds nothing and is cleared.
            If String.Equals(label, RxText(row, "CustomerName"), StringComparison.OrdinalIgnoreCase) Then label = ""
            Dim phone As String = RxPhone(RxText(row, "Mobile"))
            ' Both columns are normalised the same way, so the mobile value is kept only when it
            ' differs from the Phone column after normalisation.
            If phone = RxPhone(RxText(row, "Phone")) Then phone = ""
            addresses.Add(New CustomerAddressItem() With {
                .Label = label,
                .AddressText = addressText,
                .Phone = phone,
                .IsDefault = RxNumber(row, "IsDefault") <> 0D})
        Next
        Return result
    End Function

    ''' <summary>
    ''' Needs the address file to exist; the schema check must succeed before any data is written.
    ''' </summary>
    Private Sub RxImportCustomerAddresses()
        If RxAddressesFile() = "" Then
            AppendLog("عناوين العملاء: مفيش شيت عناوين (اسمه فيه ADDRESS) في الفولدر.", False)
            Return
        End If

        Dim addressesByCode As Dictionary(Of String, List(Of CustomerAddressItem)) = RxLoadCustomerAddresses()
        Dim connectionString As String = GetTargetConnectionString()
        ' A schema failure aborts the import with an exception instead of logging and continuing.
        If Not CustomerAddressHelper.EnsureCustomerAddressSchema(connectionString) Then Throw New InvalidOperationException("تعذر تجهيز جدول عناوين العملاء.")

        Dim customersWithAddresses As Integer = 0
        Dim addressesImported As Integer = 0
        Dim missingCustomers As Integer = 0
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim customerIds As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            ' Loads every customer once into a trimmed-code-to-ID map, so matching does not depend
            ' on padding or case. Null codes are skipped, and a repeated code keeps the last ID
            ' read.
            Using cmd As New SqlCommand("SELECT LTRIM(RTRIM(CustomerID)), ID FROM dbo.Customer", cn)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        If Not rd.IsDBNull(0) Then customerIds(rd.GetString(0)) = rd.GetInt32(1)
                    End While
                End Using
            End Using

            ' All customers are saved in one transaction. If any save throws, the transaction is
            ' disposed without Commit and the whole import rolls back.
            Using tx As SqlTransaction = cn.BeginTransaction()
                For Each pair In addressesByCode
                    Dim customerId As Integer
                    ' Codes in the sheet with no matching customer are counted and skipped, not
                    ' treated as errors.
                    If Not customerIds.TryGetValue(pair.Key, customerId) Then
                        missingCustomers += 1
                        Continue For
                    End If
                    CustomerAddressHelper.SaveCustomerAddresses(cn, tx, customerId, pair.Value)
                    customersWithAddresses += 1
                    addressesImported += pair.Value.Count
                Next
                tx.Commit()
            End Using
        End Using

        Dim cultureInfo As CultureInfo = CultureInfo.InvariantCulture
        ' The multi-address count is taken over all loaded codes, including those later skipped as
        ' missing.
        AppendLog(String.Format(cultureInfo, "عناوين العملاء: {0:N0} عنوان لـ {1:N0} عميل ({2:N0} عميل ليهم أكتر من عنوان).", addressesImported, customersWithAddresses, addressesByCode.Values.AsEnumerable().Count(Function(list) list.Count > 1)), False)
        If missingCustomers > 0 Then AppendLog(String.Format(cultureInfo, "- {0:N0} كود في شيت العناوين مش موجود في العملاء، اتساب.", missingCustomers), False)
    End Sub

    ''' <summary>
    ''' Supplier codes must be unique after NormalizeLookupKey. One duplicate throws and stops the
    ''' whole load, so the sheet must be corrected first.
    ''' </summary>
    Private Function RxLoadSuppliers() As List(Of frmDataMigrationCenter.SourceSupplierMigrationRow)
        Dim suppliers As New List(Of frmDataMigrationCenter.SourceSupplierMigrationRow)()
        Dim codes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As Dictionary(Of String, String) In RxReadCsv(RxVendorsFile())
            ' When a TenantID column exists, rows with an empty tenant are ignored. Without that
            ' column, every row is considered.
            If RxHasColumn(row, "TenantID") AndAlso RxText(row, "TenantID") = "" Then Continue For
            Dim code As String = RxText(row, "VendorCode")
            Dim name As String = RxText(row, "VendorName")
            If code = "" OrElse name = "" Then Continue For
            If Not codes.Add(NormalizeLookupKey(code)) Then Throw New InvalidOperationException("كود مورد متكرر في شيت RX: " & code & ". صححه في الشيت قبل النقل.")

            ' WalletBalance is preferred when the column exists; otherwise Balance is used.
            Dim balance As Decimal = RxNumber(row, If(RxHasColumn(row, "WalletBalance"), "WalletBalance", "Balance"))
            Dim contact As String = RxText(row, "Phone")
            ' The balance is stored unsigned, with its sign moved into the type. 120 becomes 120
            ' with the debit label, while -250 becomes 250 and zero stays 0, both with the credit
            ' label. A contact of "0" is blanked.
            suppliers.Add(New frmDataMigrationCenter.SourceSupplierMigrationRow() With {
                .SupplierCode = TrimToLength(code, 50),
                .SupplierName = TrimToLength(name, 200),
                .ContactNo = TrimToLength(If(contact = "0", "", contact), 50),
                .Address = RxText(row, "Address"),
                .Remarks = If(RxText(row, "Status") = "Inactive", "موقوف في RX", ""),
                .OpeningBalance = Math.Abs(balance),
                .OpeningBalanceType = If(balance > 0D, "مدين", "دائن")})
        Next
        Return suppliers
    End Function

    Private Sub RxAppendPreview()
        Dim items As List(Of RxItem) = RxLoadItems()
        Dim cultureInfo As CultureInfo = CultureInfo.InvariantCulture
        AppendLog("", False)
        AppendLog("===== معاينة RX =====", False)
        ' Each figure is a separate pass over the loaded items. Prices that fail to parse count as
        ' zero and so as missing.
        AppendLog(String.Format(cultureInfo, "الأصناف: {0:N0} · لها رصيد: {1:N0} · بدون سعر بيع: {2:N0} · بدون سعر شراء: {3:N0} · لها صلاحية: {4:N0}", items.Count, items.AsEnumerable().Count(Function(i) i.StockLarge > 0D), items.AsEnumerable().Count(Function(i) ParseFlexibleDecimal(i.Row.SellPriceText, 0D) <= 0D), items.AsEnumerable().Count(Function(i) ParseFlexibleDecimal(i.Row.PharmPriceText, 0D) <= 0D), items.AsEnumerable().Count(Function(i) i.HasExpiry)), False)
        Dim noPrice As Integer = items.AsEnumerable().Count(Function(i) i.EstimatedCost)
        If noPrice > 0 Then AppendLog(String.Format(cultureInfo, "- {0:N0} صنف من غير سعر شراء خدوا تكلفة تقديرية = {1:0}% من سعر البيع (مكتوب في وصف الصنف).", noPrice, 77.00D), False)
        ' Selects items with positive stock and a zero or unparseable PharmPriceText; at most 20
        ' are listed.
        Dim missingBoth As List(Of RxItem) = items.Where(Function(i) i.StockLarge > 0D AndAlso ParseFlexibleDecimal(i.Row.PharmPriceText, 0D) <= 0D).ToList()
        If missingBoth.Count > 0 Then
            AppendLog(String.Format(cultureInfo, "- تنبيه: {0:N0} صنف ليهم رصيد ومن غير سعر بيع ولا شراء؛ المحاسبة المؤقتة مش هتبدأ غير لما تكتب تكلفتهم في الشيت أو في شاشة الافتتاحي:", missingBoth.Count), False)
            For Each item As RxItem In missingBoth.Take(20)
                AppendLog("    " & item.Row.ProductCode & " · " & SafePreviewText(If(item.Row.NameEn <> "", item.Row.NameEn, item.Row.NameAr)), False)
            Next
        End If
        Dim negativeStock As Integer = items.AsEnumerable().Count(Function(i) i.StockLarge < 0D)
        If negativeStock > 0 Then AppendLog(String.Format(cultureInfo, "- {0:N0} صنف رصيده بالسالب، مش هيتنقل له رصيد.", negativeStock), False)
        AppendLog("- الأصناف اللي ليها صلاحية بتنزل برصيد صلاحيته " & RxDefaultExpiry.ToString("dd/MM/yyyy", cultureInfo) & "، والباقي من غير تاريخ.", False)
        ' _rxCodeMax and _rxCodeWarnings are read here as already filled, so RxLoadItems must run
        ' first, as it does at the top of this method.
        AppendLog(String.Format(cultureInfo, "- كود الصنف = SKU. أقصى طول لكود الصنف في القاعدة: {0} حرف.", _rxCodeMax), False)
        If _rxCodeWarnings.Count > 0 Then
            AppendLog(String.Format(cultureInfo, "- {0:N0} صنف من غير SKU أو SKU متكرر أو أطول من {1} حرف، أخدوا كود RX-رقم السطر (والـ SKU الأصلي في الكود المختصر):", _rxCodeWarnings.Count, _rxCodeMax), False)
            For Each warn As String In _rxCodeWarnings.Take(15)
                AppendLog("    " & warn, False)
            Next
        End If
        AppendLog("أمثلة من الوحدات (كبيرة ← وسطى ← صغيرة):", False)
        ' Shows up to six items that have a third unit and then up to three that do not, giving
        ' samples of both unit layouts.
        For Each item As RxItem In items.Where(Function(i) i.Row.Unit3Key <> "").Take(6).Concat(items.Where(Function(i) i.Row.Unit3Key = "").Take(3))
            Dim unitInfo As ProductUnitHelper.ProductUnitInfo = BuildUnitInfo(item.Row)
            ' Stock is held in large units and converted by SmallUnitQty. For 2.5 large units with
            ' SmallUnitQty 20, the line shows 50 small units.
            AppendLog(String.Format(cultureInfo, "    {0}: {1} ← {2} {3} ← {4} {5} · رصيد {6} {1} = {7} {5}",
                SafePreviewText(If(item.Row.NameEn <> "", item.Row.NameEn, item.Row.NameAr)),
                unitInfo.LargeUnitName, unitInfo.MediumUnitQty, unitInfo.MediumUnitName,
                unitInfo.SmallUnitQty, unitInfo.SmallUnitName,
                item.StockLarge, Math.Round(item.StockLarge * unitInfo.SmallUnitQty, 2)), False)
        Next

        ' Customer and supplier sections are each skipped with a log note when their sheet is
        ' absent, so either can be previewed alone.
        If RxCustomersFile() <> "" Then
            Dim customers As List(Of SourceCustomerMigrationRow) = RxLoadCustomers()
            Dim customersWithBalance As List(Of SourceCustomerMigrationRow) = customers.Where(Function(c) c.OpeningBalance > 0D).ToList()
            AppendLog(String.Format(cultureInfo, "العملاء: {0:N0} · عليهم رصيد: {1:N0}", customers.Count, customersWithBalance.Count), False)
            For Each customer As SourceCustomerMigrationRow In customersWithBalance.Take(10)
                AppendLog(String.Format(cultureInfo, "    {0}: {1:N2} {2}", customer.CustomerName, customer.OpeningBalance, customer.OpeningBalanceType), False)
            Next
        Else
            AppendLog("العملاء: مفيش شيت عملاء في الفولدر.", False)
        End If

        If RxVendorsFile() <> "" Then
            Dim suppliers As List(Of SourceSupplierMigrationRow) = RxLoadSuppliers()
            ' Only suppliers with a positive balance are kept, sorted largest first, so the ten
            ' listed are the biggest balances.
            Dim suppliersWithBalance As List(Of SourceSupplierMigrationRow) = (From s In suppliers Where s.OpeningBalance > 0D Order By s.OpeningBalance Descending).ToList()
            ' The total sums only credit-type balances, which come from zero or negative source
            ' balances.
            AppendLog(String.Format(cultureInfo, "الموردين (قايمة الصيدلية): {0:N0} · ليهم رصيد: {1:N0} · إجمالي المستحق لهم: {2:N2}", suppliers.Count, suppliersWithBalance.Count, suppliersWithBalance.Where(Function(s) s.OpeningBalanceType = "دائن").Sum(Function(s) s.OpeningBalance)), False)
            For Each supplier As SourceSupplierMigrationRow In suppliersWithBalance.Take(10)
                AppendLog(String.Format(cultureInfo, "    {0}: {1:N2} {2}", supplier.SupplierName, supplier.OpeningBalance, supplier.OpeningBalanceType), False)
            Next
        Else
            AppendLog("الموردين: مفيش شيت موردين في الفولدر.", False)
        End If
    End Sub

    Private Sub GeniusNamesApplyUi()
        ' The button may not exist yet when this runs, so a missing control is ignored.
        If btnImportGeniusNames Is Nothing Then Return
        btnImportGeniusNames.Visible = IsProgram1Selected
    End Sub

    Private Function GeniusNamesPickFile(title As String) As String
        Using dlg As New OpenFileDialog()
            dlg.Title = title
            dlg.Filter = "ملفات XML (*.xml)|*.xml|كل الملفات (*.*)|*.*"
            dlg.CheckFileExists = True
            dlg.Multiselect = False
            ' Cancelling returns "", which callers must treat as no file chosen.
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return ""
            Return dlg.FileName
        End Using
    End Function

    ''' <summary>
    ''' Builds one log line for a parsed file. The duplicate and empty counts are added only when
    ''' non-zero, so a clean file logs just its item count.
    ''' </summary>
    Private Sub GeniusNamesLogFile(label As String, result As GeniusNamesFileResult)
        Dim cultureInfo As CultureInfo = CultureInfo.InvariantCulture
        Dim message As String = "الملف " & label & ": " & result.Names.Count.ToString("N0", cultureInfo) & " صنف"
        If result.DuplicateCodes > 0 Then message &= "، أكواد متكررة: " & result.DuplicateCodes.ToString("N0", cultureInfo) & " (اتاخد أول اسم)"
        If result.EmptyNames > 0 Then message &= "، أسطر من غير اسم أو كود: " & result.EmptyNames.ToString("N0", cultureInfo) & " (اتشالت)"
        AppendLog(message & ".", False)
    End Sub
End Class

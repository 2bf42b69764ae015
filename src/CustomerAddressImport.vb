' Reads a customer address sheet from an Excel workbook or a delimited text file into rows keyed
' by header. It then stages new addresses under customers that already exist, without writing
' anything yet. BuildPlan checks the headers, ensures the address schema, and maps each row's code
' to a Customer ID. It loads each touched customer's saved addresses once, skips blank,
' placeholder, duplicate and unknown-code rows, and records counts plus the set of changed
' customer IDs. ApplyPlan must get that plan afterwards; it saves only the changed customers' full
' address lists inside one transaction.
Imports System.Data.SqlClient
Imports System.Text
Imports ClosedXML.Excel

''' <summary>
''' استيراد شيت عناوين العملاء: بنقرأ (Excel/CSV) ونحط العناوين تحت العملاء
''' الموجودين. ما بنكريتش عملاء — لو الكود مش موجود بيتسجل في MissingCodes.
''' </summary>
Public Module CustomerAddressImport

    ''' <summary>
    ''' Alternative header names for each field. Pick tries them in array order, so when a sheet has
    ''' two of them filled, the earlier name wins.
    ''' </summary>
    Private ReadOnly CodeHeaders() As String = {"كود العميل", "CustomerCode", "كود", "Code", "رقم العميل"}
    Private ReadOnly NameHeaders() As String = {"اسم العميل", "CustomerName", "الاسم", "Name"}
    Private ReadOnly AddressHeaders() As String = {"العنوان", "Address", "عنوان"}
    Private ReadOnly StreetHeaders() As String = {"Street", "الشارع"}
    Private ReadOnly LabelHeaders() As String = {"اسم العنوان", "AddressName", "AddressLabel"}
    Private ReadOnly AddressPhoneHeaders() As String = {"تليفون تاني للعنوان", "تليفون العنوان", "Mobile", "AddressPhone"}
    Private ReadOnly CustomerPhoneHeaders() As String = {"التليفون", "Phone", "رقم الهاتف", "الموبايل"}
    Private ReadOnly DefaultHeaders() As String = {"افتراضي", "IsDefault", "Default"}

    ''' <summary>
    ''' بيقرأ الشيت (Excel/CSV) ويرجع الصفوف كقاموس عمود -> قيمة.
    ''' </summary>
    Public Function ReadSheet(path As String) As List(Of Dictionary(Of String, String))
        ' Only .xlsx and .xlsm go to the Excel reader; any other extension is parsed as delimited
        ' text.
        Dim ext As String = IO.Path.GetExtension(path).ToLowerInvariant()
        If ext = ".xlsx" OrElse ext = ".xlsm" Then Return ReadExcel(path)
        Return ReadCsv(path)
    End Function

    Private Function ReadExcel(path As String) As List(Of Dictionary(Of String, String))
        Dim result As New List(Of Dictionary(Of String, String))()

        Using fs As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            Using wb As New XLWorkbook(fs)
                ' Only the first worksheet is read, and its headers come from the first row of the
                ' used range, which need not be row 1.
                Dim ws As IXLWorksheet = wb.Worksheets.First()
                Dim used As IXLRange = ws.RangeUsed()
                ' RangeUsed gives Nothing for an empty sheet, so the result is an empty list and
                ' BuildPlan then throws.
                If used Is Nothing Then Return result

                Dim firstRow As Integer = used.FirstRow().RowNumber()
                Dim lastRow As Integer = used.LastRow().RowNumber()
                Dim firstCol As Integer = used.FirstColumn().ColumnNumber()
                Dim lastCol As Integer = used.LastColumn().ColumnNumber()

                ' اسماء الاعمدة من اول سطر في المنطقة المستخدمة
                Dim headers As New List(Of String)()
                For c As Integer = firstCol To lastCol
                    headers.Add(ws.Cell(firstRow, c).GetFormattedString().Trim())
                Next

                For r As Integer = firstRow + 1 To lastRow
                    Dim row As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    For c As Integer = firstCol To lastCol
                        ' The headers list starts at index 0, so the column number is offset by
                        ' firstCol because the used range may start after column A.
                        Dim header As String = headers(c - firstCol)
                        ' Blank headers are dropped. When a header repeats, ignoring case, only
                        ' its leftmost column is kept.
                        If header = "" OrElse row.ContainsKey(header) Then Continue For
                        Dim cell As IXLCell = ws.Cell(r, c)
                        Dim val As String
                        ' الخلية الرقمية بنرجعها بقيمتها المخزنة من غير تنسيق العرض
                        If cell.DataType = XLDataType.Number Then
                            ' A numeric cell is written without exponent or grouping, whatever its
                            ' display format. For example, 1234567 becomes "1234567" and 0.5
                            ' becomes "0.5".
                            val = cell.GetDouble().ToString("0.##########", System.Globalization.CultureInfo.InvariantCulture)
                        Else
                            val = cell.GetFormattedString()
                        End If
                        row(header) = val
                    Next
                    ' Every data row is added even if all its cells are empty; BuildPlan counts
                    ' such rows as EmptyRows.
                    result.Add(row)
                Next
            End Using
        End Using

        Return result
    End Function

    Private Function ReadCsv(path As String) As List(Of Dictionary(Of String, String))
        Dim result As New List(Of Dictionary(Of String, String))()

        ' قراءة النص بـ UTF8 مع إزالة BOM
        Dim text As String
        Using fs As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            Using sr As New IO.StreamReader(fs, System.Text.Encoding.UTF8, True)
                text = sr.ReadToEnd()
            End Using
        End Using

        ' تحديد الفاصل من أول سطر
        Dim firstLine As String = text.Split({vbLf(0)}, 2)(0)
        ' A file whose first line is blank gives no rows at all, even if later lines hold data.
        If firstLine.Trim() = "" Then Return result

        ' Tab is chosen only when the first line has a tab and no comma. For example,
        ' "Code<tab>Address" uses tab, while "Code,Address<tab>X" uses comma.
        Dim delimiter As String = If(firstLine.Contains(vbTab) AndAlso Not firstLine.Contains(","), vbTab, ",")

        Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(New IO.StringReader(text))
            parser.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
            parser.SetDelimiters(delimiter)
            parser.HasFieldsEnclosedInQuotes = True

            Dim headers() As String = parser.ReadFields()
            ' Any byte-order mark character left on a header is removed, so the first header can
            ' still match a name such as "Code".
            headers = headers.Select(Function(h) h.Trim().TrimStart(ChrW(&HFEFF))).ToArray()

            Do While Not parser.EndOfData
                Dim fields() As String = parser.ReadFields()
                ' Records for which ReadFields gives Nothing are skipped.
                If fields Is Nothing Then Continue Do

                Dim row As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For i As Integer = 0 To headers.Length - 1
                    If headers(i) = "" OrElse row.ContainsKey(headers(i)) Then Continue For
                    ' Short records get empty strings for missing trailing fields, and fields
                    ' beyond the header count are ignored.
                    row(headers(i)) = If(i < fields.Length, fields(i), "")
                Next
                result.Add(row)
            Loop
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Returns the first candidate value that is non-empty after HTML-decoding, turning tabs into
    ''' spaces and trimming; for example, "&amp;amp;" becomes "&amp;". Returns "" rather than
    ''' Nothing, so callers can compare directly.
    ''' </summary>
    Private Function Pick(row As Dictionary(Of String, String), names() As String) As String
        For Each n As String In names
            Dim v As String = Nothing
            If row.TryGetValue(n, v) AndAlso v IsNot Nothing Then
                Dim clean As String = System.Net.WebUtility.HtmlDecode(v).Replace(vbTab, " ").Trim()
                If clean <> "" Then Return clean
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Checks only that a key is present, so a column counts even if all its values are empty;
    ''' every row carries all non-blank headers as keys.
    ''' </summary>
    Private Function HasAny(row As Dictionary(Of String, String), names() As String) As Boolean
        Return names.Any(Function(n) row.ContainsKey(n))
    End Function

    ''' <summary>
    ''' تليفون "نضيف": أرقام بس.
    ''' بيشيل المسافات والشرطات والنقط وأي علامات، من غير ما يغير الرقم نفسه —
    ''' لو الناتج أقل من ٧ أرقام أو كله نفس الرقم (زي 0000000) بيرجع فاضي
    ''' عشان متتحطش تليفونات عشوائية في النظام.
    ''' </summary>
    Public Function CleanPhone(value As String) As String
        If value Is Nothing Then value = ""
        ' Char.IsDigit accepts any Unicode decimal digit, so such digits are kept exactly as
        ' written.
        Dim digits As String = New String(value.Where(Function(c) Char.IsDigit(c)).ToArray())

        ' رقم مصري بيتكتب غالباً من غير الصفر اللي في الاول (10xxxxxxxx):
        ' بنحطله الصفر اللي ناقص.
        If digits.Length = 10 AndAlso digits.StartsWith("1", StringComparison.Ordinal) Then digits = "0" & digits

        ' For example, "012-345" leaves six digits and is rejected.
        If digits.Length < 7 Then Return ""
        ' Leading zeros are removed before the sameness test. So "0000000" leaves nothing and
        ' "01111111111" leaves only 1s; both are rejected, while "0123456789" is kept.
        If digits.TrimStart("0"c).Distinct().Count() <= 1 Then Return ""
        Return digits
    End Function

    ''' <summary>
    ''' عنوان فاضي أو حرف واحد أو مكون من أصفار ونقط وشرط ومسافات بس
    ''' بيتعتبر مش عنوان حقيقي.
    ''' </summary>
    Public Function IsPlaceholderAddress(text As String) As Boolean
        ' Nothing counts as empty, and therefore as a placeholder.
        Dim t As String = If(text, "").Trim()
        If t.Length <= 1 Then Return True
        ' Trim works only at the ends. So "0-0 ." becomes empty and is a placeholder, but "10"
        ' becomes "1" and counts as real.
        Return t.Trim("0"c, "."c, "-"c, " "c) = ""
    End Function

    ' مقارنة عنوانين من غير فرق في المسافات وحالة الحروف
    Private Function SameAddress(a As String, b As String) As Boolean
        ' Splits on spaces and tabs, drops empty pieces and rejoins with single spaces. So "12
        ' Main<tab>St" matches "12 main st", and Nothing matches "".
        Dim norm = Function(s As String) String.Join(" ", (If(s, "")).Split({" "c, vbTab(0)}, StringSplitOptions.RemoveEmptyEntries)).Trim()
        Return String.Equals(norm(a), norm(b), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Holds the in-memory result of BuildPlan, which ApplyPlan consumes.
    ''' </summary>
    Public Class ImportPlan
        ''' <summary>
        ''' Keyed by customer ID, each list holds every address a looked-up customer has: the ones
        ''' loaded from the database plus the ones staged from the sheet.
        ''' </summary>
        Public Property ByCustomer As New Dictionary(Of Integer, List(Of CustomerAddressItem))
        Public Property CustomerNames As New Dictionary(Of Integer, String)
        Public Property NewAddresses As Integer
        Public Property AlreadyThere As Integer
        Public Property EmptyRows As Integer
        ''' <summary>
        ''' Distinct unknown codes, in the order they were first met.
        ''' </summary>
        Public Property MissingCodes As New List(Of String)
        ''' <summary>
        ''' Only IDs that received at least one new address; ApplyPlan writes just these.
        ''' </summary>
        Public Property Changed As New HashSet(Of Integer)
    End Class

    ''' <summary>
    ''' بيعدي على الصفوف ويحط العناوين في قوايمها في الذاكرة (من غير ما يكتب
    ''' حاجة في القاعدة). اللي كوده مش موجود بتتسجل في MissingCodes.
    ''' </summary>
    Public Function BuildPlan(connectionString As String, path As String) As ImportPlan
        Dim rows = ReadSheet(path)
        ' A sheet that has headers but no data rows also ends up here.
        If rows.Count = 0 Then Throw New InvalidOperationException("الشيت فاضي.")
        ' Needs a code column and either an address or a street column, judged from the first
        ' row's keys.
        If Not HasAny(rows(0), CodeHeaders) OrElse (Not HasAny(rows(0), AddressHeaders) AndAlso Not HasAny(rows(0), StreetHeaders)) Then
            Throw New InvalidOperationException("الشيت لازم يكون فيه عمود ""كود العميل"" (CustomerCode) وعمود ""العنوان"" (Address) في أول سطر.")
        End If

        If Not CustomerAddressHelper.EnsureCustomerAddressSchema(connectionString) Then
            Throw New InvalidOperationException("تعذر تجهيز جدول عناوين العملاء.")
        End If

        ' خريطة كود العميل -> Id واسمه
        Dim customers As New Dictionary(Of String, Tuple(Of Integer, String))(StringComparer.OrdinalIgnoreCase)
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' Codes are trimmed and the dictionary ignores case. If two customers share a trimmed
            ' code, the one read last wins.
            Using cmd As New SqlCommand("SELECT LTRIM(RTRIM(CustomerID)), ID, LTRIM(RTRIM(ISNULL([Name],N''))) FROM dbo.Customer WHERE CustomerID IS NOT NULL", conn)
                Using dr = cmd.ExecuteReader()
                    Do While dr.Read()
                        customers(dr.GetString(0)) = Tuple.Create(dr.GetInt32(1), dr.GetString(2))
                    Loop
                End Using
            End Using
        End Using

        Dim plan As New ImportPlan()
        ' Keeps each unknown code to one entry in MissingCodes, however many rows use it.
        Dim warnedMissing As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For Each r In rows
            Dim code As String = Pick(r, CodeHeaders)
            Dim addrText As String = Pick(r, AddressHeaders)
            ' The street column is used only when the address column is empty for that row.
            If addrText = "" Then addrText = Pick(r, StreetHeaders)

            ' These rows are counted before the code lookup, so an unknown code on such a row is
            ' not reported.
            If code = "" OrElse IsPlaceholderAddress(addrText) Then
                plan.EmptyRows += 1
                Continue For
            End If

            Dim cust As Tuple(Of Integer, String) = Nothing
            If Not customers.TryGetValue(code, cust) Then
                ' كود غلط/مش موجود: بنسجله في قايمة الخطأ ونكمل
                If warnedMissing.Add(code) Then plan.MissingCodes.Add(code)
                Continue For
            End If

            Dim custId As Integer = cust.Item1
            Dim existing As List(Of CustomerAddressItem) = Nothing
            ' Addresses are loaded once per customer. Later rows compare against the list that
            ' already includes addresses staged from earlier rows, so an address repeated in the
            ' sheet counts as AlreadyThere.
            If Not plan.ByCustomer.TryGetValue(custId, existing) Then
                existing = CustomerAddressHelper.LoadCustomerAddresses(connectionString, custId)
                plan.ByCustomer(custId) = existing
                plan.CustomerNames(custId) = cust.Item2
            End If

            ' موجود قبل كده (تكرار) = زي ما هو من غير أي تعديل ومن غير الحقول الإضافية
            If existing.Any(Function(a) SameAddress(a.AddressText, addrText)) Then
                plan.AlreadyThere += 1
                Continue For
            End If

            ' اسم العنوان: لو نفس اسم العميل بنسيبه فاضي
            Dim label As String = Pick(r, LabelHeaders)
            ' The label is cleared when it matches the row's name column or the stored customer
            ' name, ignoring case and spacing.
            If SameAddress(label, Pick(r, NameHeaders)) OrElse SameAddress(label, cust.Item2) Then label = ""

            ' تليفون العنوان: نفس تليفون العميل مش لازم يتكرر في العنوان
            Dim ph As String = CleanPhone(Pick(r, AddressPhoneHeaders))
            ' For example, an address phone "010 1234 5678" is dropped when the customer phone
            ' column cleans to the same "01012345678".
            If ph <> "" AndAlso ph = CleanPhone(Pick(r, CustomerPhoneHeaders)) Then ph = ""

            ' افتراضي — لو العميل ما عندوش افتراضي من قبل بس
            Dim flag As String = Pick(r, DefaultHeaders)
            ' Accepts "1", "true" in any case, or the Arabic yes word. The default is granted only
            ' when no address in the list, staged ones included, is already default with non-empty
            ' text.
            Dim wantDefault As Boolean = (flag = "1" OrElse flag.Equals("true", StringComparison.OrdinalIgnoreCase) OrElse flag = "نعم") AndAlso
                                        Not existing.Any(Function(a) a.IsDefault AndAlso a.AddressText <> "")
            If wantDefault Then
                ' Clears any default flag left on empty-text addresses, so the new address is the
                ' only one flagged.
                For Each a In existing
                    a.IsDefault = False
                Next
            End If

            ' The new item goes into the same list object that is stored in ByCustomer, which is
            ' where ApplyPlan reads it.
            existing.Add(New CustomerAddressItem() With {
                .Label = label,
                .AddressText = addrText,
                .Phone = ph,
                .IsDefault = wantDefault
            })
            plan.NewAddresses += 1
            ' Because Changed is a set, a customer with many new rows is saved only once.
            plan.Changed.Add(custId)
        Next

        Return plan
    End Function

    ''' <summary>
    ''' بيكتب العناوين المضافة للقاعدة داخل ترانزكشن واحدة. بيرجع عدد العملاء اللي اتحدثوا.
    ''' </summary>
    Public Function ApplyPlan(connectionString As String, plan As ImportPlan) As Integer
        Dim done As Integer = 0
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using tx As SqlTransaction = conn.BeginTransaction()
                ' Each changed customer's whole list is passed to SaveCustomerAddresses. BuildPlan
                ' puts every Changed ID into ByCustomer, so the lookup always succeeds.
                For Each cid In plan.Changed
                    CustomerAddressHelper.SaveCustomerAddresses(conn, tx, cid, plan.ByCustomer(cid))
                    done += 1
                Next
                ' Commit comes only after every save. If any save throws, Commit is skipped,
                ' disposing the transaction rolls it back, and nothing is saved.
                tx.Commit()
            End Using
        End Using
        ' On success this equals plan.Changed.Count.
        Return done
    End Function

End Module

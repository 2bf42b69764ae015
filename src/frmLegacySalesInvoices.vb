' Shows a read-only archive of past sales invoices, read from a JSON file beside the executable,
' with a filter strip, an invoice grid and a line-item grid. When the form is first shown, the
' file is parsed off the UI thread through a shared cache keyed on the file's last write time. The
' result is optionally narrowed to one customer's invoice numbers, then used to fill the payment
' and status combos before ResetFilters widens the date range and runs ApplyFilter. ApplyFilter
' rebuilds the invoice grid and summary and tags each row with its JObject, so ShowItems, driven
' by selection changes, can list that invoice's lines. FindCustomerInvoices shares the same lock
' and cache to build a phone and name index, letting callers gather the invoice numbers that the
' filtering constructor takes.
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>
''' فواتير البيع السابقة — أرشيف للعرض فقط (من ملف LegacySalesInvoices.json بجوار البرنامج).
''' البيانات لا تُحفظ في قاعدة البيانات ولا تُحسب في المبيعات/المخزون أبداً.
''' </summary>
Public Class frmLegacySalesInvoices
    Inherits Form

    ''' <summary>اسم ملف البيانات بجوار البرنامج.</summary>
    Public Const DataFileName As String = "LegacySalesInvoices.json"

    Private Shared ReadOnly Primary As Color = Color.FromArgb(38, 70, 83)
    Private Shared ReadOnly Soft As Color = Color.FromArgb(236, 241, 243)

    Private ReadOnly dtpFrom As New DateTimePicker With {.Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd", .Width = 130}
    Private ReadOnly dtpTo As New DateTimePicker With {.Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd", .Width = 130}
    Private ReadOnly txtInvoice As New TextBox With {.Width = 110}
    Private ReadOnly txtCustomer As New TextBox With {.Width = 160}
    Private ReadOnly txtItem As New TextBox With {.Width = 190}
    Private ReadOnly cmbPayment As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120}
    Private ReadOnly cmbStatus As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120}
    ''' <summary>
    ''' Both grids come from NewGrid, so they share read-only, single full-row selection and
    ''' styling; their columns are added later in BuildLayout.
    ''' </summary>
    Private ReadOnly dgvInvoices As DataGridView = NewGrid()
    Private ReadOnly dgvItems As DataGridView = NewGrid()
    Private ReadOnly lblSummary As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleRight, .Font = New Font("Segoe UI", 10.5F, FontStyle.Bold), .ForeColor = Primary}
    Private ReadOnly lblItemsTitle As New Label With {.Dock = DockStyle.Top, .Height = 32, .Text = "أصناف الفاتورة", .TextAlign = ContentAlignment.MiddleRight, .Font = New Font("Segoe UI", 10.5F, FontStyle.Bold), .ForeColor = Primary, .BackColor = Soft, .Padding = New Padding(0, 0, 10, 0)}

    ''' <summary>
    ''' _invoices holds the invoices left after the optional customer restriction and feeds the
    ''' filters and date bounds; _shown is the filtered, newest-first subset currently in the grid.
    ''' </summary>
    Private _invoices As New List(Of JObject)
    Private _shown As New List(Of JObject)

    ''' <summary>أرقام فواتير بيع خاصة بعميل بعينه (عند فتحها من كارت العميل). Null/فارغة = عرض كل الفواتير.</summary>
    Private ReadOnly _customerInvoiceNos As HashSet(Of String)

    ''' <summary>عنوان العميل لإظهاره في شريط الملخص.</summary>
    Private ReadOnly _customerTitle As String = ""

    ''' <summary>نموذج عام بدون ترشيح عميل (فتح مباشر من التقارير).</summary>
    Public Sub New()
        Text = "فواتير البيع السابقة"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterScreen
        Size = New Size(1300, 760)
        MinimumSize = New Size(980, 600)
        BackColor = Color.White
        Font = New Font("Segoe UI", 10.0F)
        KeyPreview = True

        BuildLayout()

        AddHandler Me.Shown, AddressOf OnFormShown
        ' Escape closes the form; Enter runs the filter from any control except the invoice grid,
        ' and SuppressKeyPress keeps the key from reaching the focused text box or combo.
        AddHandler Me.KeyDown, Sub(s, e)
                                   If e.KeyCode = Keys.Escape Then Close()
                                   If e.KeyCode = Keys.Return AndAlso Not dgvInvoices.Focused Then
                                       e.SuppressKeyPress = True
                                       ApplyFilter()
                                   End If
                               End Sub
    End Sub

    ''' <summary>نموذج مرشّح على فواتير عميل محدد (يُفتح من كارت العميل).</summary>
    Public Sub New(customerTitle As String, invoiceNos As IEnumerable(Of String))
        ' Chaining to the parameterless constructor builds the layout and hooks Shown first;
        ' setting the invoice-number set afterwards still works because OnFormShown only reads it
        ' once the form is shown.
        Me.New()
        _customerTitle = If(customerTitle, "").Trim()
        ' A Nothing or empty invoiceNos gives an empty set rather than Nothing, so with this
        ' constructor such a call lets no invoice through in OnFormShown; matching is ordinal, so
        ' "A12" and "a12" differ.
        _customerInvoiceNos = New HashSet(Of String)(If(invoiceNos, Enumerable.Empty(Of String)()), StringComparer.Ordinal)
        Text = "فواتير البيع السابقة — " & _customerTitle
    End Sub

    ''' <summary>مسار ملف البيانات المتوقع بجوار البرنامج.</summary>
    Public Shared ReadOnly Property DataFilePath As String
        Get
            ' Built from the executable's folder on each read, so the loader, the index and the
            ' missing-file checks all use the same path.
            Return Path.Combine(Application.StartupPath, DataFileName)
        End Get
    End Property

#Region "واجهة المستخدم"

    Private Sub BuildLayout()
        Dim title As New Label With {
            .Dock = DockStyle.Top, .Height = 48,
            .Text = "فواتير البيع السابقة (أرشيف للعرض فقط)",
            .BackColor = Primary, .ForeColor = Color.White,
            .Font = New Font("Segoe UI", 14.0F, FontStyle.Bold),
            .TextAlign = ContentAlignment.MiddleCenter
        }

        Dim filterHost As New FlowLayoutPanel With {
            .Dock = DockStyle.Top, .Height = 96,
            .Padding = New Padding(8, 8, 8, 4),
            .BackColor = Color.FromArgb(245, 247, 248),
            .WrapContents = True
        }
        AddFilter(filterHost, "من", dtpFrom)
        AddFilter(filterHost, "إلى", dtpTo)
        AddFilter(filterHost, "رقم الفاتورة", txtInvoice)
        AddFilter(filterHost, "العميل / الهاتف", txtCustomer)
        AddFilter(filterHost, "الصنف (اسم/كود/باركود)", txtItem)
        AddFilter(filterHost, "طريقة الدفع", cmbPayment)
        AddFilter(filterHost, "حالة الفاتورة", cmbStatus)
        ' Each button wraps a lambda through NewButton; Export receives the grid itself, so it
        ' works on whatever rows that grid currently holds.
        filterHost.Controls.Add(NewButton("بحث", Primary, Color.White, Sub() ApplyFilter()))
        filterHost.Controls.Add(NewButton("إعادة تعيين", Soft, Primary, Sub() ResetFilters()))
        filterHost.Controls.Add(NewButton("تصدير الفواتير", Color.FromArgb(33, 115, 70), Color.White, Sub() Export(dgvInvoices)))
        filterHost.Controls.Add(NewButton("تصدير الأصناف", Color.FromArgb(33, 115, 70), Color.White, Sub() Export(dgvItems)))

        AddColumn(dgvInvoices, "no", "رقم الفاتورة", 90)
        AddColumn(dgvInvoices, "date", "التاريخ", 140)
        AddColumn(dgvInvoices, "customer", "العميل", 180, fill:=True)
        AddColumn(dgvInvoices, "phone", "الهاتف", 110)
        AddColumn(dgvInvoices, "count", "عدد الأصناف", 85)
        ' The positional True marks a numeric column, which gets Decimal type so automatic sorting
        ' orders by value rather than by text.
        AddColumn(dgvInvoices, "subtotal", "الإجمالي", 95, True)
        AddColumn(dgvInvoices, "discount", "الخصم", 80)
        AddColumn(dgvInvoices, "total", "الصافي", 95, True)
        AddColumn(dgvInvoices, "paid", "المدفوع", 95, True)
        AddColumn(dgvInvoices, "payment", "طريقة الدفع", 90)
        AddColumn(dgvInvoices, "status", "الحالة", 90)
        AddColumn(dgvInvoices, "delivery", "توصيل", 110)
        AddColumn(dgvInvoices, "source", "مصدر الطلب", 90)
        AddColumn(dgvInvoices, "notes", "ملاحظات", 140)
        ' Mono raises SelectionChanged while the closed screen is disposed, after the items grid is gone.
        AddHandler dgvInvoices.SelectionChanged, Sub() If Not Disposing Then ShowItems()

        AddColumn(dgvItems, "n", "م", 45)
        AddColumn(dgvItems, "code", "كود الصنف", 90)
        AddColumn(dgvItems, "barcode", "الباركود الدولي", 125)
        AddColumn(dgvItems, "name", "اسم الصنف", 260, fill:=True)
        AddColumn(dgvItems, "name_ar", "الاسم العربي", 220)
        AddColumn(dgvItems, "unit", "الوحدة", 80)
        AddColumn(dgvItems, "qty", "الكمية", 70, True)
        AddColumn(dgvItems, "price", "السعر", 85, True)
        AddColumn(dgvItems, "discount", "الخصم", 80)
        AddColumn(dgvItems, "total", "الإجمالي", 95, True)

        Dim split As New SplitContainer With {
            .Dock = DockStyle.Fill,
            .Orientation = Orientation.Horizontal,
            .SplitterWidth = 6,
            .BackColor = Soft
        }
        dgvInvoices.Dock = DockStyle.Fill
        split.Panel1.Controls.Add(dgvInvoices)
        dgvItems.Dock = DockStyle.Fill
        split.Panel2.Controls.Add(dgvItems)
        ' The grid is added before the title label; the later-added top-docked label is laid out
        ' first and takes the top strip, while the Fill grid takes the rest.
        split.Panel2.Controls.Add(lblItemsTitle)
        ' Runs on Shown, once the form has its real size, giving the invoice grid 58% of the split
        ' height but never less than 200 pixels; a 600-pixel split gives 348. It is hooked inside
        ' BuildLayout, before OnFormShown, so it runs first.
        AddHandler Me.Shown, Sub() split.SplitterDistance = Math.Max(200, CInt(split.Height * 0.58))

        Dim footer As New Panel With {
            .Dock = DockStyle.Bottom, .Height = 40,
            .BackColor = Soft, .Padding = New Padding(10, 0, 10, 0)
        }
        footer.Controls.Add(lblSummary)

        ' The same docking order applies here: the Fill split is added first so it takes what
        ' remains, and the title, added last, is docked first and sits above the filter strip.
        Controls.Add(split)
        Controls.Add(filterHost)
        Controls.Add(footer)
        Controls.Add(title)
    End Sub

    Private Shared Sub AddFilter(host As FlowLayoutPanel, caption As String, editor As Control)
        Dim holder As New FlowLayoutPanel With {
            .FlowDirection = FlowDirection.TopDown,
            .AutoSize = True, .WrapContents = False,
            .Margin = New Padding(6, 0, 6, 4)
        }
        holder.Controls.Add(New Label With {
            .Text = caption, .AutoSize = True, .ForeColor = Primary,
            .Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        })
        holder.Controls.Add(editor)
        host.Controls.Add(holder)
    End Sub

    ''' <summary>
    ''' Buttons have a fixed 115×34 size and a 22-pixel top margin so they line up with the editors
    ''' under the captions in AddFilter holders; the click handler ignores its arguments and just
    ''' invokes the action.
    ''' </summary>
    Private Shared Function NewButton(text As String, back As Color, fore As Color, action As Action) As Button
        Dim b As New Button With {
            .Text = text, .AutoSize = False, .Size = New Size(115, 34),
            .Margin = New Padding(6, 22, 6, 4),
            .FlatStyle = FlatStyle.Flat, .BackColor = back, .ForeColor = fore,
            .Font = New Font("Segoe UI", 10.0F, FontStyle.Bold), .Cursor = Cursors.Hand
        }
        b.FlatAppearance.BorderSize = 0
        AddHandler b.Click, Sub(s, e) action()
        Return b
    End Function

    Private Shared Function NewGrid() As DataGridView
        Dim g As New DataGridView With {
            .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False, .RowHeadersVisible = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
            .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None,
            .EnableHeadersVisualStyles = False, .CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal,
            .GridColor = Color.FromArgb(225, 230, 232), .ColumnHeadersHeight = 38,
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing,
            .RightToLeft = RightToLeft.Yes, .AutoGenerateColumns = False
        }
        g.RowTemplate.Height = 30
        g.ColumnHeadersDefaultCellStyle.BackColor = Primary
        g.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        g.ColumnHeadersDefaultCellStyle.SelectionBackColor = Primary
        g.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 10.0F, FontStyle.Bold)
        g.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        g.DefaultCellStyle.SelectionBackColor = Color.FromArgb(178, 223, 219)
        g.DefaultCellStyle.SelectionForeColor = Color.FromArgb(33, 33, 33)
        g.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(244, 248, 249)
        Return g
    End Function

    ''' <summary>
    ''' Fill columns share the leftover width but never shrink below their stated width; numeric
    ''' columns use "#,##0.##", so 1234.5 shows as "1,234.5" and 10 as "10".
    ''' </summary>
    Private Shared Sub AddColumn(grid As DataGridView, name As String, header As String,
                                 width As Integer, Optional numeric As Boolean = False,
                                 Optional fill As Boolean = False)
        Dim col As New DataGridViewTextBoxColumn With {
            .Name = name, .HeaderText = header, .Width = width,
            .SortMode = DataGridViewColumnSortMode.Automatic
        }
        If numeric Then
            col.ValueType = GetType(Decimal)
            col.DefaultCellStyle.Format = "#,##0.##"
        End If
        If fill Then
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            col.MinimumWidth = width
        End If
        grid.Columns.Add(col)
    End Sub

#End Region

#Region "تحميل البيانات"

    ''' <summary>تخزين مؤقت للمحتوى حسب آخر تعديل للملف.</summary>
    Private Shared _cache As JArray
    ''' <summary>
    ''' Each stamp records the UTC write time its cached object was built from; stamps are compared
    ''' for equality, so any change in write time invalidates the cache.
    ''' </summary>
    Private Shared _cacheStamp As DateTime
    Private Shared ReadOnly _indexLock As New Object
    Private Shared _customerIndex As Dictionary(Of String, List(Of JObject))
    Private Shared _customerIndexStamp As DateTime

    ''' <summary>يقرأ ملف الأرشيف ويرجع قائمة الفواتير (مفهرسة مؤقتاً).</summary>
    Private Shared Function LoadInvoices() As JArray
        ' One lock guards both the invoice cache and the customer index; FindCustomerInvoices
        ' calls this function while already holding the lock, which works because SyncLock is
        ' re-entrant on the same thread.
        SyncLock _indexLock
            Dim stamp = File.GetLastWriteTimeUtc(DataFilePath)
            ' The cache is reused only while the file's write time is unchanged, and any save
            ' forces a full re-parse; every caller gets the same JArray instance, so changes made
            ' through it are seen by all.
            If _cache IsNot Nothing AndAlso stamp = _cacheStamp Then Return _cache
            Dim root = JObject.Parse(File.ReadAllText(DataFilePath, Encoding.UTF8))
            Dim arr = TryCast(root("invoices"), JArray)
            ' A root with no "invoices" array throws here and leaves the previous cache in place;
            ' OnFormShown catches the exception and reports it.
            If arr Is Nothing Then Throw New InvalidDataException("الملف لا يحتوي على قائمة invoices.")
            _cache = arr
            _cacheStamp = stamp
            Return arr
        End SyncLock
    End Function

    ''' <summary>
    ''' Index 0 is always the "all" entry, which ApplyFilter treats as no restriction; blank values
    ''' are dropped and the rest appear once each, sorted.
    ''' </summary>
    Private Shared Sub FillCombo(combo As ComboBox, values As IEnumerable(Of String))
        combo.Items.Clear()
        combo.Items.Add("الكل")
        For Each v In values.Where(Function(x) x <> "").Distinct().OrderBy(Function(x) x)
            combo.Items.Add(v)
        Next
        combo.SelectedIndex = 0
    End Sub

#End Region

#Region "الترشيح"

    Private Sub ResetFilters()
        ' The pickers widen to the earliest and latest parseable invoice dates; if no invoice has
        ' a readable date, they keep their current values.
        Dim dates = _invoices _
            .Select(Function(i) InvoiceDate(i)) _
            .Where(Function(d) d.HasValue) _
            .Select(Function(d) d.Value).ToList()
        If dates.Count > 0 Then
            dtpFrom.Value = dates.Min().Date
            dtpTo.Value = dates.Max().Date
        End If
        txtInvoice.Clear()
        txtCustomer.Clear()
        txtItem.Clear()
        If cmbPayment.Items.Count > 0 Then cmbPayment.SelectedIndex = 0
        If cmbStatus.Items.Count > 0 Then cmbStatus.SelectedIndex = 0
        ApplyFilter()
    End Sub

    Private Sub ApplyFilter()
        Dim fromDate As Date = dtpFrom.Value.Date
        ' The upper bound is the day after the chosen end date and is exclusive, so an end date of
        ' 2024/03/10 still includes an invoice at "2024-03-10 23:45".
        Dim toDate As Date = dtpTo.Value.Date.AddDays(1)
        Dim invoiceNo = txtInvoice.Text.Trim()
        Dim customer = txtCustomer.Text.Trim()
        Dim item = txtItem.Text.Trim()
        ' A combo at index 0 means no restriction; otherwise the invoice value must equal the
        ' selected text exactly.
        Dim payment = If(cmbPayment.SelectedIndex > 0, cmbPayment.Text, "")
        Dim status = If(cmbStatus.SelectedIndex > 0, cmbStatus.Text, "")

        ' The result is sorted newest first; undated invoices are rejected inside the predicate,
        ' so every sort key has a value.
        _shown = _invoices.Where(
            Function(i)
                Dim d = InvoiceDate(i)
                ' An invoice whose date cannot be parsed is always excluded, whatever range is
                ' chosen.
                If d Is Nothing OrElse d.Value < fromDate OrElse d.Value >= toDate Then Return False
                ' The invoice number must match exactly after trimming, while the customer text
                ' may be a case-insensitive substring of the name, the phone or customer_ref.
                If invoiceNo <> "" AndAlso Str(i, "no") <> invoiceNo Then Return False
                If customer <> "" AndAlso
                   Not Has(Str(i, "customer"), customer) AndAlso
                   Not Has(Str(i, "phone"), customer) AndAlso
                   Not Has(Str(i, "customer_ref"), customer) Then Return False
                If payment <> "" AndAlso Str(i, "payment") <> payment Then Return False
                If status <> "" AndAlso Str(i, "status") <> status Then Return False
                ' An invoice passes the item filter when any line's name or Arabic name contains
                ' the text, or its code or barcode equals it exactly; an invoice with no items
                ' array never passes.
                If item <> "" Then
                    Dim items = TryCast(i("items"), JArray)
                    Dim match = items IsNot Nothing AndAlso items.OfType(Of JObject)().Any(
                        Function(l) Has(Str(l, "name"), item) OrElse
                                    Has(Str(l, "name_ar"), item) OrElse
                                    Str(l, "code") = item OrElse
                                    Str(l, "barcode") = item)
                    If Not match Then Return False
                End If
                Return True
            End Function).OrderByDescending(Function(i) InvoiceDate(i)).ToList()

        dgvInvoices.SuspendLayout()
        dgvInvoices.Rows.Clear()
        Dim sum As Decimal = 0D
        Dim paidSum As Decimal = 0D
        Dim cancelled As Integer = 0
        For Each inv In _shown
            Dim items = TryCast(inv("items"), JArray)
            ' The yes text appears only when "delivery" is a JSON boolean true; fees above zero
            ' are appended, so fees of 15.5 add " (15.5)".
            Dim deliveryTxt = If(Bool(inv, "delivery"),
                                 "نعم" & If(Num(inv, "delivery_fees") > 0D, " (" & Num(inv, "delivery_fees").ToString("0.##") & ")", ""),
                                 "")
            ' Values are positional and must follow the column order set in BuildLayout; discount
            ' is passed as text, while subtotal, total and paid are decimals.
            Dim idx = dgvInvoices.Rows.Add(
                Str(inv, "no"), Str(inv, "date"), Str(inv, "customer"), Str(inv, "phone"),
                If(items Is Nothing, 0, items.Count),
                Num(inv, "subtotal"), Str(inv, "discount"), Num(inv, "total"), Num(inv, "paid"),
                Str(inv, "payment"), Str(inv, "status"), deliveryTxt, Str(inv, "source"), Str(inv, "notes"))
            ' The row Tag keeps the source JObject, which is how ShowItems finds the lines of the
            ' selected invoice.
            dgvInvoices.Rows(idx).Tag = inv
            ' Cancelled invoices are still listed and counted, coloured red, but left out of the
            ' net total; totals 100 and 250 plus a cancelled 80 give 350 with one cancelled.
            If Str(inv, "status") = "ملغاة" Then
                cancelled += 1
                dgvInvoices.Rows(idx).DefaultCellStyle.ForeColor = Color.Firebrick
            Else
                sum += Num(inv, "total")
                paidSum += Num(inv, "paid")
            End If
        Next
        dgvInvoices.ResumeLayout()

        lblSummary.Text = ((If(_customerTitle <> "", "العميل: " & _customerTitle & "   |   ", "")) _
                           & "عدد الفواتير: " & _shown.Count.ToString("N0") _
                           & "   |   إجمالي الصافي (بدون الملغاة): " & sum.ToString("N2") _
                           & If(cancelled > 0, "   |   ملغاة: " & cancelled.ToString("N0"), "") _
                           & "   |   الفترة: " & dtpFrom.Value.ToString("yyyy/MM/dd") _
                           & " — " & dtpTo.Value.ToString("yyyy/MM/dd"))
        ' Refreshes the item pane from whichever row is current after the rebuild, clearing it
        ' when no invoice matched.
        ShowItems()
    End Sub

    Private Sub ShowItems()
        dgvItems.Rows.Clear()
        ' With no current row, or a row whose Tag is not an invoice, the pane is emptied and the
        ' title reset.
        Dim inv = TryCast(If(dgvInvoices.CurrentRow Is Nothing, Nothing, dgvInvoices.CurrentRow.Tag), JObject)
        If inv Is Nothing Then
            lblItemsTitle.Text = "أصناف الفاتورة"
            Return
        End If
        Dim count = 0
        Dim arr = TryCast(inv("items"), JArray)
        If arr IsNot Nothing Then
            For Each l In arr.OfType(Of JObject)()
                count += 1
                Dim dsc = Num(l, "discount")
                ' Line numbers count only JObject entries; a zero discount shows blank, otherwise
                ' the value followed by discount_type, so 5 and "%" give "5 %".
                dgvItems.Rows.Add(count,
                    Str(l, "code"), Str(l, "barcode"), Str(l, "name"), Str(l, "name_ar"), Str(l, "unit"),
                    Num(l, "qty"), Num(l, "price"),
                    If(dsc = 0D, "", dsc.ToString("0.##") & " " & Str(l, "discount_type")),
                    Num(l, "total"))
            Next
        End If
        lblItemsTitle.Text = "أصناف الفاتورة رقم " & Str(inv, "no") & " — " & count & " صنف — " & Str(inv, "customer")
    End Sub

    Private Sub Export(grid As DataGridView)
        ' Only an empty grid is refused here; otherwise the grid is passed on exactly as
        ' displayed.
        If grid.Rows.Count = 0 Then
            MessageBox.Show("لا توجد بيانات للتصدير.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ExportExcel(grid)
    End Sub

#End Region

#Region "أدوات التحويل"

    ''' <summary>الأرقام فقط من الهاتف (يحذف كود الدولة) لمطابقة آمنة.</summary>
    Public Shared Function NormalizePhone(value As String) As String
        Dim sb As New StringBuilder
        For Each ch In If(value, "")
            ' Char.GetNumericValue turns any Unicode decimal digit, such as Arabic-Indic digits,
            ' into its ASCII equivalent.
            If Char.IsDigit(ch) Then sb.Append(CInt(Char.GetNumericValue(ch)))
        Next
        Dim digits = sb.ToString()
        ' Fewer than eight digits gives "", which the index treats as no phone; more than ten
        ' keeps the last ten, so "+20 100 123 4567" (12 digits) becomes "1001234567".
        If digits.Length < 8 Then Return ""
        If digits.Length > 10 Then digits = digits.Substring(digits.Length - 10)
        Return digits
    End Function

    ''' <summary>اسم مطبّع حروف فقط (إزالة المسافات والرموز والهمزات).</summary>
    Public Shared Function NormalizeName(value As String) As String
        Dim sb As New StringBuilder
        ' Lowercases with the invariant culture, drops spaces and punctuation, and folds alef, teh
        ' marbuta, alef maqsura and waw-hamza variants, so spelling variants of one Arabic name
        ' give one key.
        For Each ch In If(value, "").ToLowerInvariant()
            If Char.IsLetterOrDigit(ch) Then
                Select Case ch
                    Case "آ"c, "أ"c, "إ"c : ch = "ا"c
                    Case "ة"c : ch = "ه"c
                    Case "ى"c : ch = "ي"c
                    Case "ؤ"c : ch = "و"c
                End Select
                sb.Append(ch)
            End If
        Next
        Dim name = sb.ToString()
        ' The two generic walk-in names normalize to "", so they never become index keys and
        ' cannot link unrelated invoices.
        If name = "walkingcustomer" OrElse name = "عميلنقدي" Then Return ""
        Return name
    End Function

    ''' <summary>يبحث عن فواتير بيع السجل الخاصة بعميل معلوم (بدون أي حساب في البرنامج).</summary>
    Public Shared Function FindCustomerInvoices(customerName As String, phones As IEnumerable(Of String)) As List(Of JObject)
        Dim result As New List(Of JObject)
        ' A missing file returns an empty list instead of throwing; a malformed file still throws
        ' from LoadInvoices.
        If Not File.Exists(DataFilePath) Then Return result

        Dim index As Dictionary(Of String, List(Of JObject))
        SyncLock _indexLock
            Dim stamp = File.GetLastWriteTimeUtc(DataFilePath)
            ' The index is rebuilt only when the file's write time differs from the one it was
            ' built for, and the rebuild reuses the invoice cache through LoadInvoices.
            If _customerIndex Is Nothing OrElse stamp <> _customerIndexStamp Then
                ' بناء الفهرس مرة واحدة لكل تعديل للملف.
                Dim built As New Dictionary(Of String, List(Of JObject))(StringComparer.Ordinal)
                For Each inv In LoadInvoices().OfType(Of JObject)()
                    ' Each invoice is filed under up to two keys, "p:" plus its normalized phone
                    ' and "n:" plus its normalized name; a key of length 2 means the normalized
                    ' part was empty, so it is skipped.
                    For Each k In {"p:" & NormalizePhone(Str(inv, "phone")), "n:" & NormalizeName(Str(inv, "customer"))}
                        If k.Length <= 2 Then Continue For
                        Dim list As List(Of JObject) = Nothing
                        If Not built.TryGetValue(k, list) Then
                            list = New List(Of JObject)()
                            built(k) = list
                        End If
                        list.Add(inv)
                    Next
                Next
                _customerIndex = built
                _customerIndexStamp = stamp
            End If
            ' The dictionary reference is taken inside the lock and then read without locking; a
            ' rebuild assigns a new dictionary rather than changing this one.
            index = _customerIndex
        End SyncLock

        Dim keys As New HashSet(Of String)(StringComparer.Ordinal)
        ' Lookups use the same prefixes and normalization as the index, so a phone typed with
        ' spaces or a country code still matches; Nothing for phones searches by name alone.
        Dim tokens = If(phones, Enumerable.Empty(Of String)()).Select(Function(p) "p:" & NormalizePhone(p)).ToList()
        tokens.Add("n:" & NormalizeName(customerName))
        For Each k In tokens.Where(Function(t) t.Length > 2).Distinct()
            Dim hits As List(Of JObject) = Nothing
            If Not index.TryGetValue(k, hits) Then Continue For
            For Each inv In hits
                ' Results are de-duplicated by invoice number, so an invoice matched by both phone
                ' and name appears once; invoices sharing a number, including an empty one,
                ' collapse to the first found.
                If keys.Add(Str(inv, "no")) Then result.Add(inv)
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Missing keys and JSON nulls become "", so callers compare and search without null checks;
    ''' any other token is converted with ToString and trimmed.
    ''' </summary>
    Private Shared Function Str(o As JObject, key As String) As String
        Dim t = o(key)
        If t Is Nothing OrElse t.Type = JTokenType.Null Then Return ""
        Return t.ToString().Trim()
    End Function

    Private Shared Function Num(o As JObject, key As String) As Decimal
        Dim v As Decimal
        ' Parsed with the invariant culture and thousands separators allowed, so "1,250.50" gives
        ' 1250.50; anything unparsable, including an empty value, counts as 0.
        If Decimal.TryParse(Str(o, key), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, v) Then Return v
        Return 0D
    End Function

    Private Shared Function Bool(o As JObject, key As String) As Boolean
        Dim t = o(key)
        ' Only a real JSON boolean true counts; the string "true" or the number 1 gives False.
        Return t IsNot Nothing AndAlso t.Type = JTokenType.Boolean AndAlso t.Value(Of Boolean)()
    End Function

    Private Shared Function InvoiceDate(o As JObject) As Date?
        Dim d As Date
        ' Only these three invariant formats are accepted; "2024-03-10" parses to midnight, while
        ' "10/03/2024" returns Nothing.
        If Date.TryParseExact(Str(o, "date"), {"yyyy-MM-dd HH:mm", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"},
                              Globalization.CultureInfo.InvariantCulture,
                              Globalization.DateTimeStyles.None, d) Then Return d
        Return Nothing
    End Function

    Private Shared Function Has(text As String, part As String) As Boolean
        ' Ordinal, case-insensitive substring match; an empty part matches any text, which is why
        ' callers test for "" before calling.
        Return text.IndexOf(part, StringComparison.OrdinalIgnoreCase) >= 0
    End Function

#End Region

    ''' <summary>
    ''' Async Sub so reading the file does not block the UI; after the await the code resumes on the
    ''' UI thread and can update controls.
    ''' </summary>
    Private Async Sub OnFormShown(sender As Object, e As EventArgs)
        If Not File.Exists(DataFilePath) Then
            lblSummary.Text = "ملف الفواتير السابقة غير موجود: " & DataFilePath
            MessageBox.Show("ملف الفواتير السابقة غير موجود بجوار البرنامج:" & vbCrLf & DataFilePath, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        lblSummary.Text = "جارٍ تحميل الفواتير السابقة..."
        UseWaitCursor = True
        Try
            ' Parsing runs on a thread-pool thread; if the form was closed in the meantime it is
            ' disposed, and nothing else is touched.
            Dim arr = Await Task.Run(Function() LoadInvoices())
            If IsDisposed Then Return
            ' في نموذج العميل: الفواتير التي تخص هذا العميل فقط.
            _invoices = arr.OfType(Of JObject)().Where(
                Function(i) _customerInvoiceNos Is Nothing OrElse _customerInvoiceNos.Contains(Str(i, "no"))).ToList()
            ' Without a customer set every invoice is kept, otherwise only those whose "no" is in
            ' the set; the combos are filled before ResetFilters, which selects index 0 in each
            ' and then runs ApplyFilter on the new data.
            FillCombo(cmbPayment, _invoices.Select(Function(i) Str(i, "payment")))
            FillCombo(cmbStatus, _invoices.Select(Function(i) Str(i, "status")))
            ResetFilters()
        Catch ex As Exception
            ' Any failure from reading or parsing ends up here; the grids stay empty, and Finally
            ' clears the wait cursor either way.
            lblSummary.Text = "تعذر قراءة ملف الفواتير السابقة."
            MessageBox.Show("تعذر قراءة ملف الفواتير السابقة:" & vbCrLf & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            UseWaitCursor = False
        End Try
    End Sub

End Class
